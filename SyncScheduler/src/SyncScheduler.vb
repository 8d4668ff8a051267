Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports SyncDBLib

Partial Public Class SyncScheduler
    Inherits System.ServiceProcess.ServiceBase

#Region " Windows Service Installer generated code "

    ''' <summary>
    ''' Runs the ServiceBase constructor and then InitializeComponent, which builds the schedules
    ''' data adapter, its four SQL commands and their shared connection, and sets the service name
    ''' and pause support. None of the scheduler's runtime objects are created here; OnStart creates
    ''' them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' InitializeComponent maps the source table "Table" onto a "Schedules" table with identically
    ''' named columns. Its select returns every Schedules column. Its delete and update are keyed on
    ''' the row's original ScheduleId, and its update writes back only a subset of columns: Flags,
    ''' the next-execution times, Status, Repeat, SchedInterval, Terminate, LastNumFilesScanned,
    ''' LastStarted and SchedulerUsed.
    ''' </summary>
    Friend WithEvents FdaSQLSchedules As SqlClient.SqlDataAdapter
    Friend WithEvents SqlDeleteCommand1 As SqlClient.SqlCommand
    ''' <summary>
    ''' InitializeComponent attaches this one connection to the select, insert, update and delete
    ''' commands, so a change to its connection string affects all four together.
    ''' </summary>
    Friend WithEvents SqlConnection1 As SqlClient.SqlConnection
    Friend WithEvents SqlInsertCommand1 As SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand1 As SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand1 As SqlClient.SqlCommand
    'Required by the Windows Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Component Designer
    ' It can be modified using the Windows Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SyncScheduler))
        Me.FdaSQLSchedules = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlDeleteCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection
        Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand
        '
        'FdaSQLSchedules
        '
        Me.FdaSQLSchedules.DeleteCommand = Me.SqlDeleteCommand1
        Me.FdaSQLSchedules.InsertCommand = Me.SqlInsertCommand1
        Me.FdaSQLSchedules.SelectCommand = Me.SqlSelectCommand1
        Me.FdaSQLSchedules.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "Schedules", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AlertThreshold", "AlertThreshold"), New System.Data.Common.DataColumnMapping("AlertUserId", "AlertUserId"), New System.Data.Common.DataColumnMapping("BusyAgentId", "BusyAgentId"), New System.Data.Common.DataColumnMapping("BusyMachine", "BusyMachine"), New System.Data.Common.DataColumnMapping("BusyProcessId", "BusyProcessId"), New System.Data.Common.DataColumnMapping("Days", "Days"), New System.Data.Common.DataColumnMapping("Description", "Description"), New System.Data.Common.DataColumnMapping("DesktopFolderId", "DesktopFolderId"), New System.Data.Common.DataColumnMapping("EventLogLevel", "EventLogLevel"), New System.Data.Common.DataColumnMapping("ExecId", "ExecId"), New System.Data.Common.DataColumnMapping("FailCount", "FailCount"), New System.Data.Common.DataColumnMapping("FilterFileSize", "FilterFileSize"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("LastAlterDate", "LastAlterDate"), New System.Data.Common.DataColumnMapping("LastAlterUser", "LastAlterUser"), New System.Data.Common.DataColumnMapping("LastBytesPerSecond", "LastBytesPerSecond"), New System.Data.Common.DataColumnMapping("LastCompleted", "LastCompleted"), New System.Data.Common.DataColumnMapping("LastDuration", "LastDuration"), New System.Data.Common.DataColumnMapping("LastNumFiles", "LastNumFiles"), New System.Data.Common.DataColumnMapping("LastNumFilesScanned", "LastNumFilesScanned"), New System.Data.Common.DataColumnMapping("LastStarted", "LastStarted"), New System.Data.Common.DataColumnMapping("LoggingLevel", "LoggingLevel"), New System.Data.Common.DataColumnMapping("LogPath", "LogPath"), New System.Data.Common.DataColumnMapping("MaxErrorForScript", "MaxErrorForScript"), New System.Data.Common.DataColumnMapping("Months", "Months"), New System.Data.Common.DataColumnMapping("NextExecution", "NextExecution"), New System.Data.Common.DataColumnMapping("NextSchedExec", "NextSchedExec"), New System.Data.Common.DataColumnMapping("NextSecurityId", "NextSecurityId"), New System.Data.Common.DataColumnMapping("PriorityId", "PriorityId"), New System.Data.Common.DataColumnMapping("Repeat", "Repeat"), New System.Data.Common.DataColumnMapping("RepeatInterval", "RepeatInterval"), New System.Data.Common.DataColumnMapping("RepeatUntil", "RepeatUntil"), New System.Data.Common.DataColumnMapping("RetryCount", "RetryCount"), New System.Data.Common.DataColumnMapping("RetryWait", "RetryWait"), New System.Data.Common.DataColumnMapping("RunTime", "RunTime"), New System.Data.Common.DataColumnMapping("SchedInterval", "SchedInterval"), New System.Data.Common.DataColumnMapping("SchedServer", "SchedServer"), New System.Data.Common.DataColumnMapping("ScheduleId", "ScheduleId"), New System.Data.Common.DataColumnMapping("ScheduleName", "ScheduleName"), New System.Data.Common.DataColumnMapping("SchedulerUsed", "SchedulerUsed"), New System.Data.Common.DataColumnMapping("ScheduleType", "ScheduleType"), New System.Data.Common.DataColumnMapping("ScriptOnFinish", "ScriptOnFinish"), New System.Data.Common.DataColumnMapping("ScriptOnStart", "ScriptOnStart"), New System.Data.Common.DataColumnMapping("ScriptWait", "ScriptWait"), New System.Data.Common.DataColumnMapping("StatsResetInterval", "StatsResetInterval"), New System.Data.Common.DataColumnMapping("Status", "Status"), New System.Data.Common.DataColumnMapping("Terminate", "Terminate"), New System.Data.Common.DataColumnMapping("UserId", "UserId"), New System.Data.Common.DataColumnMapping("Weekdays", "Weekdays"), New System.Data.Common.DataColumnMapping("Weeks", "Weeks")})})
        Me.FdaSQLSchedules.UpdateCommand = Me.SqlUpdateCommand1
        '
        'SqlDeleteCommand1
        '
        Me.SqlDeleteCommand1.CommandText = "DELETE FROM Schedules" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WHERE     (ScheduleId = @OriginalSchedu" & _
        "leId)"
        Me.SqlDeleteCommand1.Connection = Me.SqlConnection1
        Me.SqlDeleteCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@OriginalScheduleId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ScheduleId", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "Data Source=dbserver.example\SQLExpress;Initial Catalog=EvriNor;Integrated Security=True"
        Me.SqlConnection1.FireInfoMessageEventOnUserErrors = False
        '
        'SqlInsertCommand1
        '
        Me.SqlInsertCommand1.CommandText = resources.GetString("SqlInsertCommand1.CommandText")
        Me.SqlInsertCommand1.Connection = Me.SqlConnection1
        Me.SqlInsertCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@AlertThreshold", System.Data.SqlDbType.SmallInt, 0, "AlertThreshold"), New System.Data.SqlClient.SqlParameter("@AlertUserId", System.Data.SqlDbType.NVarChar, 0, "AlertUserId"), New System.Data.SqlClient.SqlParameter("@BusyAgentId", System.Data.SqlDbType.NVarChar, 0, "BusyAgentId"), New System.Data.SqlClient.SqlParameter("@BusyMachine", System.Data.SqlDbType.NVarChar, 0, "BusyMachine"), New System.Data.SqlClient.SqlParameter("@BusyProcessId", System.Data.SqlDbType.Int, 0, "BusyProcessId"), New System.Data.SqlClient.SqlParameter("@Days", System.Data.SqlDbType.NVarChar, 0, "Days"), New System.Data.SqlClient.SqlParameter("@Description", System.Data.SqlDbType.NText, 0, "Description"), New System.Data.SqlClient.SqlParameter("@DesktopFolderId", System.Data.SqlDbType.Int, 0, "DesktopFolderId"), New System.Data.SqlClient.SqlParameter("@EventLogLevel", System.Data.SqlDbType.SmallInt, 0, "EventLogLevel"), New System.Data.SqlClient.SqlParameter("@ExecId", System.Data.SqlDbType.Int, 0, "ExecId"), New System.Data.SqlClient.SqlParameter("@FailCount", System.Data.SqlDbType.SmallInt, 0, "FailCount"), New System.Data.SqlClient.SqlParameter("@FilterFileSize", System.Data.SqlDbType.Money, 0, "FilterFileSize"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 0, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 0, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 0, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@LastBytesPerSecond", System.Data.SqlDbType.Float, 0, "LastBytesPerSecond"), New System.Data.SqlClient.SqlParameter("@LastCompleted", System.Data.SqlDbType.DateTime, 0, "LastCompleted"), New System.Data.SqlClient.SqlParameter("@LastDuration", System.Data.SqlDbType.Float, 0, "LastDuration"), New System.Data.SqlClient.SqlParameter("@LastNumFiles", System.Data.SqlDbType.Int, 0, "LastNumFiles"), New System.Data.SqlClient.SqlParameter("@LastNumFilesScanned", System.Data.SqlDbType.Int, 0, "LastNumFilesScanned"), New System.Data.SqlClient.SqlParameter("@LastStarted", System.Data.SqlDbType.DateTime, 0, "LastStarted"), New System.Data.SqlClient.SqlParameter("@LoggingLevel", System.Data.SqlDbType.SmallInt, 0, "LoggingLevel"), New System.Data.SqlClient.SqlParameter("@LogPath", System.Data.SqlDbType.NVarChar, 0, "LogPath"), New System.Data.SqlClient.SqlParameter("@MaxErrorForScript", System.Data.SqlDbType.SmallInt, 0, "MaxErrorForScript"), New System.Data.SqlClient.SqlParameter("@Months", System.Data.SqlDbType.NVarChar, 0, "Months"), New System.Data.SqlClient.SqlParameter("@NextExecution", System.Data.SqlDbType.DateTime, 0, "NextExecution"), New System.Data.SqlClient.SqlParameter("@NextSchedExec", System.Data.SqlDbType.DateTime, 0, "NextSchedExec"), New System.Data.SqlClient.SqlParameter("@NextSecurityId", System.Data.SqlDbType.Int, 0, "NextSecurityId"), New System.Data.SqlClient.SqlParameter("@PriorityId", System.Data.SqlDbType.Int, 0, "PriorityId"), New System.Data.SqlClient.SqlParameter("@Repeat", System.Data.SqlDbType.TinyInt, 0, "Repeat"), New System.Data.SqlClient.SqlParameter("@RepeatInterval", System.Data.SqlDbType.Float, 0, "RepeatInterval"), New System.Data.SqlClient.SqlParameter("@RepeatUntil", System.Data.SqlDbType.Float, 0, "RepeatUntil"), New System.Data.SqlClient.SqlParameter("@RetryCount", System.Data.SqlDbType.SmallInt, 0, "RetryCount"), New System.Data.SqlClient.SqlParameter("@RetryWait", System.Data.SqlDbType.Float, 0, "RetryWait"), New System.Data.SqlClient.SqlParameter("@RunTime", System.Data.SqlDbType.Float, 0, "RunTime"), New System.Data.SqlClient.SqlParameter("@SchedInterval", System.Data.SqlDbType.TinyInt, 0, "SchedInterval"), New System.Data.SqlClient.SqlParameter("@SchedServer", System.Data.SqlDbType.NVarChar, 0, "SchedServer"), New System.Data.SqlClient.SqlParameter("@ScheduleId", System.Data.SqlDbType.Int, 0, "ScheduleId"), New System.Data.SqlClient.SqlParameter("@ScheduleName", System.Data.SqlDbType.NVarChar, 0, "ScheduleName"), New System.Data.SqlClient.SqlParameter("@SchedulerUsed", System.Data.SqlDbType.NVarChar, 0, "SchedulerUsed"), New System.Data.SqlClient.SqlParameter("@ScheduleType", System.Data.SqlDbType.TinyInt, 0, "ScheduleType"), New System.Data.SqlClient.SqlParameter("@ScriptOnFinish", System.Data.SqlDbType.NVarChar, 0, "ScriptOnFinish"), New System.Data.SqlClient.SqlParameter("@ScriptOnStart", System.Data.SqlDbType.NVarChar, 0, "ScriptOnStart"), New System.Data.SqlClient.SqlParameter("@ScriptWait", System.Data.SqlDbType.Float, 0, "ScriptWait"), New System.Data.SqlClient.SqlParameter("@StatsResetInterval", System.Data.SqlDbType.Float, 0, "StatsResetInterval"), New System.Data.SqlClient.SqlParameter("@Status", System.Data.SqlDbType.NVarChar, 0, "Status"), New System.Data.SqlClient.SqlParameter("@Terminate", System.Data.SqlDbType.DateTime, 0, "Terminate"), New System.Data.SqlClient.SqlParameter("@UserId", System.Data.SqlDbType.NVarChar, 0, "UserId"), New System.Data.SqlClient.SqlParameter("@Weekdays", System.Data.SqlDbType.NVarChar, 0, "Weekdays"), New System.Data.SqlClient.SqlParameter("@Weeks", System.Data.SqlDbType.NVarChar, 0, "Weeks")})
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "SELECT     Schedules.*" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FROM         Schedules"
        Me.SqlSelectCommand1.Connection = Me.SqlConnection1
        '
        'SqlUpdateCommand1
        '
        Me.SqlUpdateCommand1.CommandText = resources.GetString("SqlUpdateCommand1.CommandText")
        Me.SqlUpdateCommand1.Connection = Me.SqlConnection1
        Me.SqlUpdateCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@NextExecution", System.Data.SqlDbType.DateTime, 8, "NextExecution"), New System.Data.SqlClient.SqlParameter("@NextSchedExec", System.Data.SqlDbType.DateTime, 8, "NextSchedExec"), New System.Data.SqlClient.SqlParameter("@Status", System.Data.SqlDbType.NVarChar, 1, "Status"), New System.Data.SqlClient.SqlParameter("@Repeat", System.Data.SqlDbType.TinyInt, 1, "Repeat"), New System.Data.SqlClient.SqlParameter("@SchedInterval", System.Data.SqlDbType.TinyInt, 1, "SchedInterval"), New System.Data.SqlClient.SqlParameter("@Terminate", System.Data.SqlDbType.DateTime, 8, "Terminate"), New System.Data.SqlClient.SqlParameter("@LastNumFilesScanned", System.Data.SqlDbType.Int, 4, "LastNumFilesScanned"), New System.Data.SqlClient.SqlParameter("@LastStarted", System.Data.SqlDbType.DateTime, 8, "LastStarted"), New System.Data.SqlClient.SqlParameter("@SchedulerUsed", System.Data.SqlDbType.NVarChar, 254, "SchedulerUsed"), New System.Data.SqlClient.SqlParameter("@Original_ScheduleId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ScheduleId", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SyncScheduler
        '
        Me.CanPauseAndContinue = True
        Me.ServiceName = "SyncScheduler"

    End Sub

#End Region

    Private Const ModuleName As String = "SyncScheduler"
    ''' <summary>
    ''' OnStart creates the database layer first and builds cSyncDBAccess and cSyncCommon on top of
    ''' it, in that order. Terminate closes it and sets the field to Nothing, so code that can run
    ''' after termination must not assume it is set.
    ''' </summary>
    Friend cAdoNet As SPIDBLib.SPIAdoNet
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
    Friend cSyncCommon As SyncCommonLib.SyncCommon

    ''' <summary>
    ''' ServerSet_LogEvent below handles its events. Terminate disposes it and sets the field to
    ''' Nothing, which also detaches the WithEvents handler.
    ''' </summary>
    Friend WithEvents ServerSet As QuaroTo.SPIServerSet
    ''' <summary>
    ''' Raises the agent messaging events handled at the end of the class: records, block
    ''' completion, lock-user list changes, and connections added or dropped. It also holds
    ''' MonitoredAgents, the slot array that the send and lock-status routines iterate, where a
    ''' Nothing slot is unused.
    ''' </summary>
    Friend WithEvents cSyncAsyncMsgs As SyncAsyncMsgsLib.SyncAsyncMsgs
    ''' <summary>
    ''' Manual-reset signal that the service thread waits on. SetNextScanTime, OnStop and OnShutdown
    ''' set it, and ServiceThread resets it after every wait, so each Set is used up by the next
    ''' pass of the wait loop instead of leaving the event permanently signalled.
    ''' </summary>
    Private m_WakeServiceEvent As New System.Threading.ManualResetEvent(False)
    ''' <summary>
    ''' Earliest time at which ServiceThread should run the next scan. ServiceThread reads it, and
    ''' SetNextScanTime replaces it, both under m_LockNextScanTime, because SetNextScanTime is also
    ''' called from the message event handlers.
    ''' </summary>
    Private m_NextScanTime As DateTime
    Private m_LockNextScanTime As New Object()
    ''' <summary>
    ''' Background thread running ServiceThread. OnStop and OnShutdown join it for up to 30 seconds
    ''' after signalling termination.
    ''' </summary>
    Private m_threadService As Threading.Thread

    ''' <summary>
    ''' The /T command-line option sets these switches: plain /T sets paramTrace, /TW sets
    ''' paramTraceWrap, and /TA sets both paramTrace and paramTraceAgent. When neither trace switch
    ''' is set, the SchedTrace control value in the database decides whether tracing starts.
    ''' </summary>
    Private paramTrace As Boolean
    Private paramTraceWrap As Boolean
    Private paramTraceAgent As Boolean
    ''' <summary>
    ''' Number of milliseconds ProcessCommandLine sleeps after parsing the arguments, before it sets
    ''' up the log and opens the database. The /W option replaces the 500 ms default with any
    ''' numeric value.
    ''' </summary>
    Private paramInitialWait As Integer = 500
    ''' <summary>
    ''' OnStop and OnShutdown signal and join the service thread only when this is True. When it is
    ''' False, OnStop writes m_SchedInitException to the event log instead.
    ''' </summary>
    Private m_SchedInitialized As Boolean
    Private m_SchedInitException As Exception

    Private m_OurDBGUID As Guid
    Private m_Paused As Boolean                     'True if service is paused.
    ''' <summary>
    ''' Arguments passed to OnStart, kept until ServiceThread joins them with spaces and hands them
    ''' to ProcessCommandLine.
    ''' </summary>
    Private m_OnStartArgs() As String
    ''' <summary>
    ''' Earliest pending time maintained by SetNextRunTime and pulled forward by IsJustStarted. Its
    ''' default value, midnight of the first day, is the same value as the literal #12:00:00 AM#,
    ''' and SetNextRunTime treats it as "not yet set".
    ''' </summary>
    Private m_NextRun As DateTime
    Private m_TerminationPending As Boolean
    ''' <summary>
    ''' ProcessJobChange drains these paired queues together, dequeuing one entry from each per
    ''' record. Every property-change record must therefore be enqueued together with its object
    ''' name, in the same order, or names end up attached to the wrong records. The argument 5 is
    ''' only the starting capacity.
    ''' </summary>
    Private m_PendingObjChanges As New Queue(Of SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange)(5)
    Private m_PendingNameChanges As New Queue(Of String)(5)
    ''' <summary>
    ''' Number of job starts this scheduler may still make. ComputeSchedulerBalancing sets it, and
    ''' RunJob subtracts one per launch. Zero means another scheduler has fewer active schedules.
    ''' </summary>
    Private m_AllowedSchedules As Integer           'Number of jobs that we are allowed to schedule.
    Private m_optMaxJobs As Integer
    ''' <summary>
    ''' Ids of schedules launched by RunJob. ComputeSchedulerBalancing, IsJustStarted and RunJob all
    ''' scan it with UBound, which fails on Nothing, so it must hold an array before any of them
    ''' runs.
    ''' </summary>
    Private m_StartedScheduleIds() As Integer       'Array of schedule ids for jobs we kicked off recently.
    ''' <summary>
    ''' Jobs that RunJobFromMessage launched on an agent's request. SendToAllSyncStatus drops
    ''' entries whose RequestTime is more than three minutes old, and while any entries remain,
    ''' agents with the StatusD program id also receive status records.
    ''' </summary>
    Private m_StartedJobs As New List(Of StartedJobInfo)
    Private myServiceStatus As SERVICE_STATUS
    Public Enum SchedulerAlarms
        AlarmScanSched = 1
        AlarmInitScheduler = 2
        AlarmAsyncMsgsAvailable = 3
        AlarmTerminateScheduler = 4
    End Enum
    ''' <summary>
    ''' The values match the Win32 service state codes, from stopped (1) through paused (7), so they
    ''' can be placed directly in SERVICE_STATUS.currentState.
    ''' </summary>
    Private Enum ServiceState
        SERVICE_STOPPED = &H1
        SERVICE_START_PENDING = &H2
        SERVICE_STOP_PENDING = &H3
        SERVICE_RUNNING = &H4
        SERVICE_CONTINUE_PENDING = &H5
        SERVICE_PAUSE_PENDING = &H6
        SERVICE_PAUSED = &H7
    End Enum

    ''' <summary>
    ''' Each CopyMemory declaration binds the same kernel32 RtlMoveMemory entry to a different
    ''' source type. ByRef structures are marshalled to unmanaged form so their bytes can be copied
    ''' into the message buffers. The LPWStr overload copies a UTF-16 string. Length is always in
    ''' bytes.
    ''' </summary>
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByVal Source As IntPtr, ByVal Length As Integer)
    ''' <summary>
    ''' Reports a SERVICE_STATUS to the service control manager through the given handle. The
    ''' structure is passed ByVal and marshalled field by field in declaration order.
    ''' </summary>
    Private Declare Auto Function SetServiceStatus Lib "ADVAPI32.DLL" (ByVal hServiceStatus As IntPtr, _
                ByVal lpServiceStatus As SERVICE_STATUS) As Boolean
    Private Declare Sub CopyMemoryString Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)
    Private Declare Sub CopyMemorySPIAsyncInfo Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SPIAgentSetLib.SPIAgentItem.SPIAsyncInfo, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgBlockPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgRecordPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgSchedule Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Schedule, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgJobChange Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_JobChange, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgPropertyChange Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgCmdProcessed Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_CmdProcessed, ByVal Length As Integer)
    Private Declare Function PostMessageAsNum Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' The layout mirrors the Win32 SERVICE_STATUS structure: seven 32-bit fields in the fixed
    ''' order the API expects. Fields must not be reordered or retyped.
    ''' </summary>
    Private Structure SERVICE_STATUS
        Public serviceType As Integer
        Public currentState As Integer
        Public controlsAccepted As Integer
        Public win32ExitCode As Integer
        Public serviceSpecificExitCode As Integer
        Public checkPoint As Integer
        Public waitHint As Integer
    End Structure

    ''' <summary>
    ''' Process entry point. ServiceBase.Run hands the service objects to the service control
    ''' manager and blocks until they stop.
    ''' </summary>
    <MTAThread()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SyncScheduler()}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. The service logic should be placed here.
        Dim intRtnRoutine As Integer

        ' Asks the service control manager for ten more seconds before it treats the start as
        ' hung, to cover constructing the library and database objects below.
        RequestAdditionalTime(10000)

        ' Creates the shared common-library object that every later call in the class goes
        ' through. It must exist before the log prefix, the routine push and the database objects
        ' below, all of which use it.
        SPIMsgManager.cSPI = New SPICommonLib.SPICommon("EvriNor", SPICommonLib.SPICommon.ProductIds.EvriNor, SPIMsgManager.SPI_ProductVersion, _
            SPIMsgManager.SPI_AssemblyVersion, False, SPICommonLib.SPICommon.AgentPgmIDs.Scheduler)
        ' When a second program's executable is in the application folder, the product name and id
        ' are switched before anything reads them, so the registry base key set below follows the
        ' switched name.
        If IO.File.Exists(SPIMsgManager.AppPath & "MigratePro.exe") Then
            SPIMsgManager.cSPI.ProductName = "MigratePro"
            SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.Migratepro
        End If
        ' Prefixing log file names with the process and thread id keeps logs from separate
        ' instances apart.
        SPIMsgManager.cSPI.cSPILog.LogFileNamePrefix = SPIMsgManager.cSPI.ProcessAndThreadId & " SyncScheduler"

        Try
            ' Every routine in the class pairs SPI_RoutinePush with an SPI_RoutinePop of the
            ' returned value, in a Finally or on every exit path. Keep that pairing when moving
            ' code, because the pop is what tells the common library the routine has been left.
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.OnStart") 'Tell SPI Common what Routine we're in
            ' The objects are chained: the database layer takes the common object, the DB access
            ' object takes both, and the sync common object takes the DB access object, so the
            ' creation order cannot change. The database itself is not opened until
            ' ProcessCommandLine runs on the service thread.
            cAdoNet = New SPIDBLib.SPIAdoNet(SPIMsgManager.cSPI)
            cAdoNet.DBInfoFileName = "SchedulerDB.xml"
            cSyncDBAccess = New SyncDBLib.SyncDBAccess(SPIMsgManager.cSPI, cAdoNet)
            cSyncCommon = New SyncCommonLib.SyncCommon(SPIMsgManager.cSPI, True, cSyncDBAccess)

            SPIMsgManager.cSPI.ProductRegBaseKey = "Software\Example Vendor\" & SPIMsgManager.cSPI.ProductName

            m_OnStartArgs = args 'Save this until we get into our other thread.

            'Run most of our code in a separate thread so that the service control manager gets an immediate open for the service when it
            'starts.
            m_threadService = New Threading.Thread(AddressOf ServiceThread)
            ' OnStart returns as soon as this thread starts. Command-line parsing, opening the
            ' database and initialising the scheduler all happen in ServiceThread.
            m_threadService.Name = SPIMsgManager.cSPI.SPI_ProgramName & " Service Thread"
            m_threadService.Start()

        Catch ex As Exception
            ' A failure while creating the objects or starting the thread is reported and the
            ' service stops itself. The Finally still pops the routine.
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
            Me.Stop()
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine) 'Tell SPI Common that we are no longer in this routine.
        End Try

    End Sub

    ''' <summary>
    ''' Signals the service thread to finish and waits for it, so that Terminate, which runs from
    ''' that thread's Finally, can remove this scheduler from the database and close the connection
    ''' before the process ends.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.OnStop")
            Me.RequestAdditionalTime(3000)

            If m_SchedInitialized Then
                ' Both flags are set before the event. ServiceThread checks SPI_TerminateProgram
                ' right after its wait returns, so setting the event first could let it run
                ' another scan instead of exiting.
                m_TerminationPending = True
                SPIMsgManager.cSPI.SPI_TerminateProgram = True
                m_WakeServiceEvent.Set() 'Get our asyncmsgs handler back out of sleep if waiting.

                ' Waits up to 30 seconds for ServiceThread to leave its loop and finish Terminate.
                ' If it has not finished by then, OnStop returns anyway.
                m_threadService.Join(30000)

                Me.ExitCode = 0
            Else
                ' If initialisation never completed there is no running loop to stop, so the
                ' stored initialisation exception is written to the event log instead.
                SPIMsgManager.cSPI.SPI_LogEvent(SPICommonLib.SPIException.SPI_ExceptionMessage(m_SchedInitException), EventLogEntryType.Error, 0)
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try

    End Sub

    ''' <summary>
    ''' Only sets m_Paused. The service thread is not signalled and stays in its wait loop.
    ''' </summary>
    Protected Overrides Sub OnPause()
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.OnPause")

            m_Paused = True

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the pause flag and requests an immediate scan. Passing -1 makes SetNextScanTime
    ''' ignore the interval and use Now as the alarm time. Now is earlier than any future pending
    ''' scan time, so SetNextScanTime stores it and wakes the service thread.
    ''' </summary>
    Protected Overrides Sub OnContinue()
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.OnContinue")

            m_Paused = False
            'Makes sure we process this no later than one minute from now.
            Call SetNextScanTime(-1, Now)

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try

    End Sub
    'Sets the next time that we should scan the schedules. Called when an agent tells us that a schedule
    'has been modified or when we calculate our next scan time because of a scheduled event.
    Private Sub SetNextScanTime(Optional ByVal NewInterval As Integer = -1, Optional ByVal NewAlarmTime As DateTime = Nothing)
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SetNextScanTime")

            ' The lock makes reading, comparing and replacing m_NextScanTime a single step.
            ' Without it, two callers could both compare against the old value and the later one
            ' could overwrite an earlier alarm. ServiceThread reads the field under the same lock.
            SyncLock m_LockNextScanTime
                ' A non-negative interval takes precedence over NewAlarmTime: for example,
                ' SetNextScanTime(1000) at 10:00:00 asks for 10:00:01. With no arguments,
                ' NewAlarmTime stays the default Date, which is earlier than any scan time set
                ' after startup, so the scan is requested at once.
                If NewInterval >= 0 Then
                    'NewInterval is specified in milliseconds
                    NewAlarmTime = Now.AddMilliseconds(NewInterval)
                End If
                'If the new alarm time is before the next pending alarm time or if we have no pending alarm time, then
                'Set the wait event so that our waiting thread will figure out the next wait time.
                If NewAlarmTime < m_NextScanTime OrElse m_NextScanTime = #1/1/1900# Then
                    ' Only an earlier time, or the 1/1/1900 placeholder that ServiceThread sets
                    ' after initialisation, is replaced; a later request leaves the pending scan
                    ' time in place. Example: with 10:05 pending, a request for 10:01 stores 10:01
                    ' and wakes the thread; with 10:01 pending, a request for 10:05 changes
                    ' nothing.
                    m_NextScanTime = NewAlarmTime
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("Next scan time set to " & m_NextScanTime.ToString, True, True)
                    End If
                    ' Setting the event makes ServiceThread leave its current wait and recompute
                    ' the wait from the new m_NextScanTime.
                    m_WakeServiceEvent.Set()
                End If
            End SyncLock
        Catch ex As Exception
            ' Errors are reported but not rethrown, so callers such as the message handlers
            ' continue even when the scan time could not be set.
            cSyncCommon.DebugNotify(ex)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try


    End Sub

    ''' <summary>
    ''' Shuts down in dependency order. The database row for this scheduler is deleted while the
    ''' messaging object and the connection still exist. Then the server set and messaging object
    ''' are disposed, a stop event is logged only if the connection is still open, and finally the
    ''' database and the log are closed. Runs on the service thread from ServiceThread's Finally.
    ''' </summary>
    Private Sub Terminate()
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = cSPI.SPI_RoutinePush("SyncScheduler.Terminate")

            'Remove ourselves from the database
            If cSyncAsyncMsgs IsNot Nothing AndAlso cAdoNet IsNot Nothing AndAlso cAdoNet.SQLDBConnection IsNot Nothing Then
                ' DeleteSelfFromDB needs the messaging object and the connection, which is why it
                ' runs before either is disposed below.
                cSyncAsyncMsgs.DeleteSelfFromDB()
            End If

            ' SPI_TerminateProgram is False only while the server set is being disposed. It is set
            ' back to True straight afterwards, so everything disposed later sees the program as
            ' terminating.
            cSPI.SPI_TerminateProgram = False
            If ServerSet IsNot Nothing Then
                ServerSet.Dispose()
                ServerSet = Nothing
            End If

            SPIMsgManager.cSPI.SPI_TerminateProgram = True

            If cSyncAsyncMsgs IsNot Nothing Then
                cSyncAsyncMsgs.Dispose()
                cSyncAsyncMsgs = Nothing
            End If

            ' The stop event is written through the database-backed logger, so it is attempted
            ' only while the connection is still open, which is before CloseDB below.
            If cAdoNet IsNot Nothing AndAlso cAdoNet.SQLDBConnection IsNot Nothing AndAlso cAdoNet.SQLDBConnection.State = ConnectionState.Open Then
                cSyncCommon.LogEvent(SPICommonLib.SPICommon.EventSeverity.Information, SPICommonLib.SPICommon.EventCategory.None, _
                    SPIMsgManager.SPI_Msg(278, cSPI.SPI_GetComputerName))
            End If
            If cAdoNet IsNot Nothing Then
                cAdoNet.CloseDB()
                cAdoNet = Nothing
            End If

            cSPI.cSPILog.LogStop()

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            ' The Finally always clears the pending flag and asks the Windows Forms message loop
            ' to exit, even when a disposal step threw.
            m_TerminationPending = False
            System.Windows.Forms.Application.Exit()

            cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try

    End Sub

    'Compute how many jobs we may start automatically besides those already running.
    Private Function ComputeSchedulerBalancing() As Integer
        ' Returns the number of scheduler logon rows and, as a side effect, sets
        ' m_AllowedSchedules so that only a scheduler with the fewest active schedules may start
        ' new ones. Example: no job limit, and this machine, B and C hold 1, 3 and 2 active
        ' schedules. This machine is lowest, so the cap becomes the highest count plus one (4),
        ' and subtracting our own 1 leaves 3 starts. Had we held 2, the result would be 0.
        Dim intRtnRoutine As Integer
        Dim lngNumSchedulers As Integer
        Dim dctSchedulers As New Dictionary(Of String, CountsForScheduler)
        Dim NowMinus1 As DateTime
        Dim intLowestNumSchedulesOnAnyScheduler As Integer
        Dim intHighestNumSchedulesOnAnyScheduler As Integer
        Dim dbrSchedules As DBTables.SchedulesRow
        Dim CurrCount As CountsForScheduler
        Dim Pos As Integer
        Dim strSchedulerName As String

        Try
            intRtnRoutine = cSPI.SPI_RoutinePush("SyncScheduler.ComputeSchedulerBalancing")

            'Count the number of schedulers running.
            lngNumSchedulers = 0
            Dim dbrAgentLogons As DBTables.AgentLogonsRow
            ' Only logon rows of the scheduler program are counted. Rows without an agent GUID
            ' (other servers) add to the returned count but get no dictionary entry, so their jobs
            ' play no part in the balancing. Two rows with the same computer name make Add throw;
            ' the Catch reports it and m_AllowedSchedules keeps its previous value.
            For Each dbrAgentLogons In cSyncDBAccess.Tables.AgentLogons.Rows
                With dbrAgentLogons
                    If .AgentPgmID = cSyncCommon.ProgIdScheduler Then
                        lngNumSchedulers = lngNumSchedulers + 1
                        If Len(.AgentGUID) > 0 Then 'No GUID if on a different server
                            CurrCount = New CountsForScheduler
                            dctSchedulers.Add(.Computer.ToLower, CurrCount)
                        End If
                    End If
                End With
            Next
            ' The local computer is always given an entry even if its logon row is missing,
            ' because the balancing at the end looks up the dictionary by our own lower-cased
            ' name.
            If Not dctSchedulers.ContainsKey(cSPI.SPI_GetComputerName.ToLower()) Then
                CurrCount = New CountsForScheduler
                dctSchedulers.Add(cSPI.SPI_GetComputerName.ToLower(), CurrCount)
                Call cSyncAsyncMsgs.IdentifySelfInDB()
            End If

            'Count the number of jobs of each kind that are currently running across the
            'cluster and in total across the cluster.
            NowMinus1 = DateTime.UtcNow.AddMinutes(-1)
            ' LastStarted is compared with a UTC time because RunJob and RunJobFromMessage store
            ' DateTime.UtcNow there. A schedule started within the last minute therefore counts as
            ' active on its SchedulerUsed machine even if its status has not yet changed to B or
            ' M.
            For Each dbrSchedules In cSyncDBAccess.Tables.Schedules.Rows
                With dbrSchedules
                    If .Status = "B" OrElse .Status = "M" OrElse .LastStarted >= NowMinus1 Then
                        'Count only those which are not disabled and are currently in process.
                        If dctSchedulers.ContainsKey(.SchedulerUsed.ToLower) Then
                            ' Keys are lower-cased machine names, so SchedulerUsed matches
                            ' regardless of case. A schedule run by a machine without an entry is
                            ' not counted at all. Every active row adds to NumActiveJobs, but only
                            ' rows of the schedule type add to NumActiveSchedules, which is the
                            ' figure the balancing uses.
                            dctSchedulers(.SchedulerUsed.ToLower).NumActiveJobs += 1
                            If .ScheduleType = SyncCommonLib.SyncCommon.SyncObjType.SyncSched Then
                                dctSchedulers(.SchedulerUsed.ToLower).NumActiveSchedules += 1
                            End If
                        End If
                    ElseIf .Status = "W" OrElse .Status = "R" Then
                        'Not busy, but did we start it recently? Should prevent CPU thrashing until we have 
                        'schedulerbalancedcount jobs in progress.
                        For Pos = 0 To UBound(m_StartedScheduleIds)
                            If .ScheduleId = m_StartedScheduleIds(Pos) Then
                                'Schedule was recently started but we are not sure who started it and may not find out.
                                'Count it against our allowable schedule starts.
                                If dctSchedulers.ContainsKey(cSPI.SPI_GetComputerName.ToLower()) Then
                                    dctSchedulers(cSPI.SPI_GetComputerName.ToLower()).NumActiveJobs += 1
                                    If .ScheduleType = SyncCommonLib.SyncCommon.SyncObjType.SyncSched Then
                                        dctSchedulers(cSPI.SPI_GetComputerName.ToLower()).NumActiveSchedules += 1
                                    End If
                                End If
                                Exit For 'schedule id has already been found. No sense in looking further.
                            End If
                        Next
                    End If
                End With
            Next

            'If we are not the scheduler that has the fewest schedule entries, then don't run any new schedule
            'or monitor entries.
            intLowestNumSchedulesOnAnyScheduler = Integer.MaxValue
            ' One pass finds both the lowest and the highest NumActiveSchedules. The highest
            ' starts at 0 from its declaration and the lowest at Integer.MaxValue, so with a
            ' single entry both end up equal to its count.
            For Each strSchedulerName In dctSchedulers.Keys
                If dctSchedulers(strSchedulerName).NumActiveSchedules < intLowestNumSchedulesOnAnyScheduler Then
                    intLowestNumSchedulesOnAnyScheduler = dctSchedulers(strSchedulerName).NumActiveSchedules
                End If
                If dctSchedulers(strSchedulerName).NumActiveSchedules >= intHighestNumSchedulesOnAnyScheduler Then
                    intHighestNumSchedulesOnAnyScheduler = dctSchedulers(strSchedulerName).NumActiveSchedules
                End If
            Next
            ' Equal lowest counts are ties, so several schedulers can each be allowed to start
            ' jobs in the same round.
            If intLowestNumSchedulesOnAnyScheduler = dctSchedulers(cSPI.SPI_GetComputerName.ToLower).NumActiveSchedules Then
                'We are a possible starter.
                If m_optMaxJobs <= 0 Then
                    m_AllowedSchedules = Integer.MaxValue 'Allow unlimited number of concurrent jobs.
                Else
                    m_AllowedSchedules = m_optMaxJobs 'Allow up to m_optMaxJobs concurrent jobs.
                End If
                ' When other schedulers are present, the cap is lowered to one more than the
                ' busiest scheduler's count, so this scheduler cannot move far ahead of the
                ' others. The result is then reduced by what this scheduler already runs.
                ' Single-scheduler example: a limit of 5 with 2 active gives 3.
                If dctSchedulers.Count > 1 Then
                    If intHighestNumSchedulesOnAnyScheduler < m_AllowedSchedules Then
                        m_AllowedSchedules = intHighestNumSchedulesOnAnyScheduler + 1
                    End If
                End If
                m_AllowedSchedules = m_AllowedSchedules - intLowestNumSchedulesOnAnyScheduler
            Else
                'We may not start any more runs because we are running more than some other schedulers are running.
                m_AllowedSchedules = 0
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            ' The per-machine counts and the resulting allowance are traced even when the
            ' computation failed, so the log shows the figures the decision was based on.
            If cSPI.cSPILog.LogIsActive Then
                For Each dctPair As KeyValuePair(Of String, CountsForScheduler) In dctSchedulers
                    With dctPair.Value
                        cSPI.cSPILog.InsertMsg(String.Format( _
                            "Scheduler '{0}', NumActiveJobs={1:n0}, NumActiveSchedules={2:n0}", _
                            dctPair.Key, .NumActiveJobs, .NumActiveSchedules), True, True)
                    End With
                Next
                cSPI.cSPILog.InsertMsg(String.Format("{0:n0} jobs may be started on the current scheduler. ", m_AllowedSchedules), True, True)
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try

        ' The returned count includes logon rows without an agent GUID, so it can be larger than
        ' the number of schedulers used in the balancing.
        Return lngNumSchedulers
    End Function

    ''' <summary>
    ''' Returns True when a schedule that is due (NextExecution not after local Now) should be
    ''' skipped this round. That happens when this scheduler launched it recently, or when another
    ''' machine recorded a UTC start of it within the last five minutes. In the second case
    ''' m_NextRun is moved to at most one minute from now. A schedule that is not yet due always
    ''' returns False.
    ''' </summary>
    Private Function IsJustStarted(ByVal ScheduleItem As DBTables.SchedulesRow) As Boolean
        Dim blnRtn As Boolean
        Dim lngPos As Integer

        With ScheduleItem
            blnRtn = False
            If .NextExecution <= Now Then
                For lngPos = 0 To UBound(m_StartedScheduleIds)
                    If .ScheduleId = m_StartedScheduleIds(lngPos) Then
                        'Schedule was recently started but we are not sure who started it and may not find out.
                        'Count it against our allowable schedule starts.
                        blnRtn = True
                        Exit For 'schedule id has already been found. No sense in looking further.
                    End If
                Next
                ' The machine comparison uses Environment.MachineName, the same value RunJob and
                ' RunJobFromMessage write into SchedulerUsed.
                If .SchedulerUsed <> Environment.MachineName Then
                    If .LastStarted > DateTime.UtcNow.AddMinutes(-5) Then
                        'A schedule with a 10 minute or less interval may have started very recently on another
                        'computer but we are just receiving the status record.
                        blnRtn = True
                        If m_NextRun > Now.AddMinutes(1) Then
                            m_NextRun = Now.AddMinutes(1)
                        End If
                    End If
                End If
                If blnRtn Then
                    cSPI.cSPILog.InsertMsg(String.Format("Schedule was recently started and will be skipped for now. Schedule={0}, LastStarted={1} on {2}", .ScheduleName, .LastStarted, .SchedulerUsed), True, True)
                End If
            End If
        End With
        Return blnRtn
    End Function

    'A job missed its execution time because it is already running or some other reason.
    Private Function ProcessMissedJobs(ByVal optMissedJob As SyncCommonLib.SyncCommon.JobMissedOptions, ByVal OptMissedJobMax As TimeSpan, ByVal NextExecution As Date, ByVal ScheduleItem As DBTables.SchedulesRow) As Boolean
        ' Handles a schedule whose execution time has passed, according to the missed-job option,
        ' and returns True only when the run was skipped. Skip always calls ScheduleWasMissed and
        ' returns True; Run calls RunJob and returns False; RunIfWithin skips only when more than
        ' OptMissedJobMax has elapsed since NextExecution. Example: due at 08:00, now 10:30, limit
        ' 2 hours: 2:30 exceeds the limit, so the run is skipped. With a 3-hour limit the job
        ' runs.
        Dim blnJobSkipped As Boolean
        Dim intRtnRoutine As Integer

        blnJobSkipped = False
        ' The push is outside the Try and the pop is in the Finally, so the pop always matches a
        ' push that actually happened.
        intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.ProcessMissedJobs")
        Try
            With ScheduleItem

                Select Case optMissedJob
                    Case SyncCommonLib.SyncCommon.JobMissedOptions.EnumSkipMissedJobs
                        ScheduleWasMissed(ScheduleItem)
                        ' ScheduleWasMissed sets Status to D before calling Reschedule, so this
                        ' test sees whatever status is left afterwards. Only a schedule back in W
                        ' has its next time passed to SetNextRunTime as one of our own jobs.
                        If .Status = "W" Then
                            SetNextRunTime(ScheduleItem.NextExecution, True, ScheduleItem)
                        End If
                        blnJobSkipped = True
                    Case SyncCommonLib.SyncCommon.JobMissedOptions.EnumRunMissedJobs
                        RunJob(ScheduleItem)
                    Case SyncCommonLib.SyncCommon.JobMissedOptions.EnumRunIfWithin
                        'Run the job if not more than OptMissedJobMax Hours (24 default)
                        'has elapsed.
                        If Now.Subtract(NextExecution) > OptMissedJobMax Then
                            ScheduleWasMissed(ScheduleItem)
                            ' In this branch the skip is reported only when the status is W;
                            ' otherwise the function returns False although the job was not
                            ' started.
                            If .Status = "W" Then
                                SetNextRunTime(ScheduleItem.NextExecution, True, ScheduleItem)
                                blnJobSkipped = True
                            End If
                        Else
                            RunJob(ScheduleItem)
                        End If
                End Select
            End With
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
        Return blnJobSkipped
    End Function

    ''' <summary>
    ''' Launches the schedule's worker process unless this scheduler already launched it, and
    ''' returns True only after a launch. For a SQL database the command line has the form /Q
    ''' /C"HOST" /S"Name" /U"user" /I"server" /D"db". A monitor uses /M instead of /S, and a Jet
    ''' database uses a single /J"path" instead of /I and /D.
    ''' </summary>
    Private Function RunJob(ByRef ScheduleItem As DBTables.SchedulesRow) As Boolean
        Dim RtnValue As Boolean
        Dim strCmdArgs As System.Text.StringBuilder
        Dim intRtnRoutine As Integer
        Dim lngPos As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.RunJob")
            With ScheduleItem
                ' A match leaves through Exit Try. The Finally still runs, but the function
                ' returns False without launching, reducing the allowance or changing the row.
                For lngPos = 0 To UBound(m_StartedScheduleIds)
                    If .ScheduleId = m_StartedScheduleIds(lngPos) Then
                        'Schedule was recently started but we are not sure who started it and may not find out.
                        'Count it against our allowable schedule starts.
                        cSPI.cSPILog.InsertMsg("Job start skipped because job was recently started. ", True, True)
                        Exit Try
                    End If
                Next
                strCmdArgs = New Text.StringBuilder
                strCmdArgs.Append("/Q") 'Run quietly. We are producing our own event logs and do not need to conflict on writing to the Application log.
                ' Each quoted value has its embedded double quotes doubled, so a value a"b is
                ' written as "a""b" on the command line.
                strCmdArgs.Append(" /C""" & Replace(SPIMsgManager.cSPI.SPI_GetComputerName, """", """""") & """")
                If .ScheduleType = SyncCommonLib.SyncCommon.SyncObjType.SyncSched Then
                    strCmdArgs.Append(" /S""")
                Else
                    strCmdArgs.Append(" /M""")
                End If
                strCmdArgs.Append(Replace(.ScheduleName, """", """"""))
                strCmdArgs.Append("""")
                strCmdArgs.Append(" /U""" & Replace(SPIMsgManager.cSPI.SPI_GetLogonId, """", """""") & """")
                ' The /J and /D values are opened here and closed by the single quote appended
                ' after the If, so both branches end with a terminated quoted value.
                If cAdoNet.IsJet Then
                    strCmdArgs.Append(" /J""" & cAdoNet.DatabasePath)
                Else
                    strCmdArgs.Append(" /I""" & cAdoNet.SQLServerName & """")
                    strCmdArgs.Append(" /D""" & cAdoNet.DatabaseName)
                End If
                strCmdArgs.Append("""")

                ' The UTC start time and this machine's name are saved to the database before the
                ' process starts, so other schedulers' balancing and IsJustStarted checks see the
                ' run immediately.
                .LastStarted = DateTime.UtcNow
                .SchedulerUsed = Environment.MachineName
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)

                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg("SyncScheduler.RunJob: Starting process for SyncFiles - ", True, True)
                    cSPI.cSPILog.InsertMsg("....FileSyncArgs=" & strCmdArgs.ToString, True, True)
                    cSPI.cSPILog.InsertMsg("....AppPath=" & SPIMsgManager.AppPath(), True, True)
                End If
                ' Shell with Wait False returns as soon as the process is created; this method
                ' does not wait for the worker to exit.
                Shell(SPIMsgManager.AppPath() & "SyncFiles.exe " & strCmdArgs.ToString, AppWinStyle.NormalFocus, False)
                ' The allowance and the id list are updated only after Shell succeeded. ReDim
                ' Preserve copies the existing ids into an array one slot longer, and the new id
                ' goes into the last slot.
                m_AllowedSchedules = m_AllowedSchedules - 1
                ReDim Preserve m_StartedScheduleIds(UBound(m_StartedScheduleIds) + 1)
                m_StartedScheduleIds(UBound(m_StartedScheduleIds)) = .ScheduleId
                RtnValue = True
            End With
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
            ' Any failure while building the arguments, saving the row or launching goes to
            ' RescheduleOrHold, which either retries the schedule later or holds it.
            RescheduleOrHold(ScheduleItem)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
        Return RtnValue
    End Function

    ''' <summary>
    ''' Reloads the desktop folders, then fills the Schedules table from the SchedulesNext stored
    ''' procedure. Returns False, and writes an error event, if either load throws; callers use the
    ''' result to decide whether the table can be searched.
    ''' </summary>
    Private Function FillSchedulesTable() As Boolean
        Dim RtnValue As Boolean
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.FillSchedulesTable")
            RtnValue = False

            Call cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.DesktopFolders)

            cAdoNet.FillDataTable("SchedulesNext", Nothing, CommandType.StoredProcedure, 600, Nothing, Nothing, False, cSyncDBAccess.Tables.Schedules)

            RtnValue = True

        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            cSyncCommon.LogEvent(SPICommonLib.SPICommon.EventSeverity.Error, SPICommonLib.SPICommon.EventCategory.None, "Error filling Schedules Table. ")
        End Try

        ' The pop follows the Try instead of a Finally. It still runs on both paths because the
        ' Catch does not rethrow.
        SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        Return (RtnValue)

    End Function
    ''' <summary>
    ''' Marks a schedule as missed. It sets Status to D, lets Reschedule update the row and choose
    ''' any event to log, saves the row, calls QueueChange, and, if configured, sends an alert mail.
    ''' </summary>
    Private Sub ScheduleWasMissed(ByRef ScheduleItem As DBTables.SchedulesRow)
        Dim WhenMissedUTC As DateTime
        Dim rtnValue As Integer
        Dim EventSeverity As SPICommonLib.SPICommon.EventSeverity
        Dim EventCategory As SPICommonLib.SPICommon.EventCategory
        Dim EventDesc As String = ""
        Dim ScheduleName As String

        rtnValue = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.ScheduleWasMissed")
        Try
            ' The missed time is captured before Reschedule runs, so the alert can report both the
            ' missed time and the row's NextExecution after rescheduling.
            WhenMissedUTC = ScheduleItem.NextExecution
            ScheduleItem.Status = "D"
            cSyncCommon.Reschedule(EventSeverity, EventCategory, EventDesc, ScheduleItem, True)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
            Call QueueChange(ScheduleItem)
            ' The event is written only when the severity after Reschedule is something other than
            ' None. The common error state is cleared before the event is logged.
            If EventSeverity <> SPICommonLib.SPICommon.EventSeverity.None Then
                cSPI.SPI_ErrClear()
                cSyncCommon.LogEvent(EventSeverity, EventCategory, EventDesc)
            End If

            ' An alert needs both an alert name and the AlertOnMissed flag. AlertData is loaded
            ' only for this send and freed afterwards. SendEmailAlertByAlertName reports failures
            ' by throwing, and they are caught here, so they do not affect the reschedule already
            ' saved above.
            If Len(ScheduleItem.AlertUserId) > 0 AndAlso (ScheduleItem.Flags And SyncCommonLib.SyncCommon.SchedulesFlags.AlertOnMissed) <> 0 Then
                Try
                    ScheduleName = ScheduleItem.ScheduleName
                    cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AlertData)
                    cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AlertData)

                    If Me.SendEmailAlertByAlertName(ScheduleItem.AlertUserId, String.Format(SPIMsgManager.SPI_Msg(3484), cSPI.ProductName, cSPI.SPI_GetComputerName(), ScheduleName), String.Format(SPIMsgManager.SPI_Msg(3610), ScheduleName, WhenMissedUTC.ToString, ScheduleItem.NextExecution.ToString), "") Then
                        cSPI.cSPILog.InsertMsg("Email Alert sent")
                    Else
                        cSPI.cSPILog.InsertMsg("Email Alert failed")
                    End If
                    cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.AlertData)
                Catch ex As Exception
                    cSyncCommon.DebugNotify(ex, SPIMsgManager.SPI_Msg(3611), MsgBoxStyle.Critical)
                End Try
            End If
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, SPIMsgManager.SPI_Msg(3612), MsgBoxStyle.Critical)
        End Try

        SPIMsgManager.cSPI.SPI_RoutinePop(rtnValue)
    End Sub
    ''' <summary>
    ''' Sends one alert mail to the address registered under AlertName, using the SMTP profile that
    ''' alert row refers to. A user name or password passed as an argument takes precedence over the
    ''' profile's stored value. An unknown alert name, a missing profile or a failed send each
    ''' throw, and the Catch rethrows, so the function either returns True or throws.
    ''' </summary>
    Public Function SendEmailAlertByAlertName(ByVal AlertName As String, ByVal MsgSubject As String, _
                                              ByVal MsgText As String, Optional ByVal strUserName As String = "", _
                                              Optional ByVal strPassword As String = "") As Boolean
        Dim atdAlertData() As DBTables.AlertDataRow
        Dim strSmptUserName As String = ""
        Dim strSmtpPasword As String = ""
        Dim intRtnRoutine As Integer
        Dim RtnValue As Boolean
        Dim dbrSmtpProfiles As DBTables.SmtpProfilesRow
        Dim cEMail As QuameVan.SendEmail
        Dim strSMTPErrMsg As String
        Dim blnRtnFromSend As Boolean

        'Send to alert typed in by user (no lookup)
        intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SendEmailAlertByAlertName")
        Try
            If Len(strUserName) > 0 Then
                strSmptUserName = strUserName
            End If
            If Len(strPassword) > 0 Then
                strSmtpPasword = strPassword
            End If

            ' An empty subject is replaced with a default message formatted with the product name.
            If Len(MsgSubject) = 0 Then
                MsgSubject = String.Format(SPIMsgManager.SPI_Msg(3896), cSPI.ProductName)
            End If

            ' DataTable.Select takes a filter expression, so single quotes in the name are
            ' doubled: an alert named Ops'Desk becomes the filter AlertName='Ops''Desk'. Only the
            ' first matching row is used.
            atdAlertData = cSyncDBAccess.Tables.AlertData.Select("AlertName='" & Replace(AlertName, "'", "''") & "'")
            If atdAlertData.Length > 0 Then
                With atdAlertData(0)
                    cSPI.cSPILog.InsertMsg("Sending alert to: " & .AlertAddress & ", Subject=" & MsgSubject & vbCrLf & "Msg=" & MsgText, True, True)
                    'We have a valid alert name. Now send the email
                    If cSyncDBAccess.Tables.SmtpProfiles.Rows.Count = 0 Then
                        ' SMTP profiles are loaded only when the table is still empty, so later
                        ' alerts reuse the rows already loaded and do not see profile changes made
                        ' since.
                        cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.SmtpProfiles)
                        cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.SmtpProfiles)
                    End If
                    dbrSmtpProfiles = cSyncDBAccess.Tables.SmtpProfiles.FindByProfileId(.AlertProfile)
                    If dbrSmtpProfiles Is Nothing Then
                        Throw New Exception(String.Format(SPIMsgManager.SPI_Msg(3723), .AlertProfile))
                    End If
                    ' Profile credentials fill in only what the caller left empty, and only when
                    ' the profile column is not null.
                    If Len(strSmptUserName) = 0 AndAlso Not dbrSmtpProfiles.IsSmtpRegister1Null Then
                        strSmptUserName = dbrSmtpProfiles.SmtpRegister1
                    End If
                    If Len(strSmtpPasword) = 0 AndAlso Not dbrSmtpProfiles.IsSmtpRegister2Null Then
                        strSmtpPasword = dbrSmtpProfiles.SmtpRegister2
                    End If
                    cEMail = New QuameVan.SendEmail(SPIMsgManager.cSPI)
                    strSMTPErrMsg = ""
                    blnRtnFromSend = cEMail.SendEmail(strSMTPErrMsg, MsgText, .AlertAddress, Nothing, MsgSubject, dbrSmtpProfiles.SenderAddress, dbrSmtpProfiles.SenderName, dbrSmtpProfiles.ReplyAddress, dbrSmtpProfiles.SmtpAddress, strSmptUserName, strSmtpPasword, dbrSmtpProfiles.SmtpPort, "")
                    ' The sender object is disposed before the result is checked. The error text
                    ' from SendEmail is added to the exception message.
                    cEMail.Dispose()
                    If Not blnRtnFromSend Then
                        Throw New Exception(SPIMsgManager.SPI_Msg(3324) & .AlertAddress & vbCrLf & strSMTPErrMsg)
                    End If
                End With
            Else
                Throw New Exception(SPIMsgManager.SPI_Msg(3325) & AlertName)
            End If

            RtnValue = True
        Catch ex As Exception
            Throw
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        Return RtnValue
    End Function
    'Sets the next time that stats should be run.
    Private Sub SetNextRunTime(ByVal NextExecution As DateTime, ByVal OurJob As Boolean, ByVal ScheduleItem As DBTables.SchedulesRow)
        ' Keeps m_NextRun at the earliest known time. Our own jobs lower it to NextExecution
        ' directly; other jobs lower it to NextExecution plus 15 minutes, and only when that is
        ' still earlier. Example: with m_NextRun at 10:30, another job due at 10:05 gives 10:20,
        ' while one due at 10:20 gives 10:35 and leaves 10:30. While m_NextRun is unset, only an
        ' own job can set it, because nothing is earlier than the unset value.
        Dim intRtnRoutine As Integer

        intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SetNextRunTime")

        If cSPI.cSPILog.LogIsActive Then
            cSPI.cSPILog.InsertMsg("Original NextRun = " & m_NextRun.ToString & ", NextExecution = " & NextExecution.ToString, True, True)
        End If

        If m_NextRun = #12:00:00 AM# OrElse NextExecution < m_NextRun Then
            'See if the new execution time is the earliest execution time that we know about.
            'We no longer process statistics for start schedules. Only for actual schedules. 
            'This is because start schedules are run only on demand which may be more frequently than just
            'starting the scheduled start job.
            If OurJob Then
                m_NextRun = NextExecution
            Else
                'Don't run status any more often than every 15 minutes even if we have jobs that run
                'much more often (potentially more than once a second)
                If NextExecution.AddMinutes(15) < m_NextRun Then
                    m_NextRun = NextExecution.AddMinutes(15)
                End If
            End If
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg("New      NextRun = " & m_NextRun.ToString & ", NextExecution = " & NextExecution.ToString, True, True)
            End If
        End If

        cSPI.SPI_RoutinePop(intRtnRoutine)
    End Sub

    ''' <summary>
    ''' Sends every queued property-change record to the attached desktop agents, packed into as few
    ''' 10,240-byte unmanaged buffers as possible. Each buffer holds an async header, a block
    ''' prefix, then records made of a record prefix, the change structure and the UTF-16 object
    ''' name. All records in one call carry the same DBToken, taken from the Token control number.
    ''' The buffer is always freed in the Finally.
    ''' </summary>
    Private Sub ProcessJobChange()
        Dim AsyncHdr As SPIAgentSetLib.SPIAgentItem.SPIAsyncInfo
        Dim BlockPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix
        ' Static, so the combined size of the two headers is computed once per instance and
        ' reused. Records start this many bytes into the buffer, leaving room for AddAsyncHdr and
        ' AddBlockHdr to fill in later.
        Static lngPreHdrLen As Integer = Marshal.SizeOf(AsyncHdr) + Marshal.SizeOf(BlockPrefix)
        Dim MsgRecord As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange
        Dim ptrSendBuff As IntPtr = IntPtr.Zero
        Dim ptrFirstRec As IntPtr
        Dim ptrCurrBuff As IntPtr
        Dim ptrEndOfBuff As IntPtr
        Dim ptrNext As IntPtr
        Dim strNewObjName As String
        Dim intRtnRoutine As Integer
        Dim lngMsgLength As Integer
        Dim AgentMsgRecordPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix
        'Object Change Record
        'We rely on the records being sent in order or the tokens will be out of order. 

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.ProcessJobChange")

            Dim DBToken As Integer = cAdoNet.ControlNumIncrement("Token")

            ptrSendBuff = SPIMsgManager.cSPI.SPI_MemoryAllocate(10240)
            ptrEndOfBuff = ptrSendBuff.ToInt64 + 10240
            ptrFirstRec = ptrSendBuff.ToInt64 + lngPreHdrLen
            ptrNext = ptrFirstRec
            While m_PendingObjChanges.Count > 0
                MsgRecord = m_PendingObjChanges.Dequeue
                MsgRecord.DBToken = DBToken
                strNewObjName = m_PendingNameChanges.Dequeue
                ' The name length is in bytes and includes the terminator: a five-character name
                ' takes (5 + 1) * 2 = 12 bytes.
                MsgRecord.LenObjName = (Len(strNewObjName) + 1) * 2
                'Reserve space for the record prefix. Will set it for real when we know the 
                'record length which we will not know until we insert all the constructed strings.
                AgentMsgRecordPrefix.RecType = SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recAlterObject
                ' RecLength counts the record prefix, the fixed structure and the name bytes, so a
                ' receiver can step from one record to the next by RecLength.
                AgentMsgRecordPrefix.RecLength = Marshal.SizeOf(AgentMsgRecordPrefix) + _
                    Marshal.SizeOf(MsgRecord) + _
                    MsgRecord.LenObjName
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(AgentMsgRecordPrefix.ToString, True, True)
                    cSPI.cSPILog.InsertMsg(MsgRecord.ToString & vbCrLf & "NewObjName=" & strNewObjName, True, True)
                End If
                ' ptrCurrBuff is where this record would end. A record fits only if it ends
                ' strictly before the end of the buffer, so a record that would end exactly on the
                ' last byte goes into the next buffer.
                ptrCurrBuff = ptrNext.ToInt64 + AgentMsgRecordPrefix.RecLength
                If ptrCurrBuff.ToInt64 < ptrEndOfBuff.ToInt64 Then
                    'If we have enough space in the current  send buffer, add it.
                    CopyMemoryAgentMsgRecordPrefix(ptrNext, AgentMsgRecordPrefix, Marshal.SizeOf(AgentMsgRecordPrefix))
                    ptrNext = ptrNext.ToInt64 + Marshal.SizeOf(AgentMsgRecordPrefix)
                    CopyMemoryAgentMsgPropertyChange(ptrNext, MsgRecord, Marshal.SizeOf(MsgRecord))
                    ptrNext = ptrNext.ToInt64 + Marshal.SizeOf(MsgRecord)
                    CopyMemoryString(ptrNext, strNewObjName, MsgRecord.LenObjName)
                    ptrNext = ptrNext.ToInt64 + MsgRecord.LenObjName
                    ' After the three copies, ptrNext already equals the precomputed end of this
                    ' record, so both assignments leave it at the same address.
                    ptrNext = ptrCurrBuff
                Else
                    'Send an incomplete buffer if we would exceed the length.
                    lngMsgLength = ptrNext.ToInt64 - ptrSendBuff.ToInt64
                    ptrCurrBuff = ptrNext
                    ptrNext = ptrSendBuff
                    Call AddAsyncHdr(ptrNext, ptrCurrBuff)
                    Call AddBlockHdr(ptrNext, ptrCurrBuff)
                    Call SendToDesktops(ptrSendBuff, lngMsgLength)
                    ptrNext = ptrFirstRec
                    'This record has not been sent yet.
                    m_PendingObjChanges.Enqueue(MsgRecord)
                    m_PendingNameChanges.Enqueue(strNewObjName)
                End If
            End While
            'Send remnant records
            lngMsgLength = ptrNext.ToInt64 - ptrSendBuff.ToInt64
            ' A buffer that holds only the space reserved for the two headers is not sent.
            If lngMsgLength > lngPreHdrLen Then 'Were new records added to the buffer?
                ptrCurrBuff = ptrNext
                ptrNext = ptrSendBuff
                Call AddAsyncHdr(ptrNext, ptrCurrBuff)
                Call AddBlockHdr(ptrNext, ptrCurrBuff)
                Call SendToDesktops(ptrSendBuff, lngMsgLength)
            End If

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            If ptrSendBuff <> IntPtr.Zero Then
                SPIMsgManager.cSPI.SPI_MemoryFree(ptrSendBuff)
                ptrSendBuff = IntPtr.Zero
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub
    ''' <summary>
    ''' Sends status records to each attached status agent, and to StatusD agents only while
    ''' m_StartedJobs is not empty, then prunes m_StartedJobs. Records is passed to GetStatusRecords
    ''' for each agent's slot and sent with SendStatusToDestination when not empty. The ptrRecord of
    ''' every entry left in Records is freed in the Finally, after all sends.
    ''' </summary>
    Private Sub SendToAllSyncStatus()
        Dim AgentItem As SPIAgentSetLib.SPIAgentItem
        Dim lngPos As Integer, lngPos2 As Integer
        Dim Records As New List(Of StatusRec)
        Dim intRtnRoutine As Integer
        Dim CurrRec As StatusRec

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SendToAllSyncStatus")
            'Send to all Sync Status agents.
            'Send "State" records plus those from 0 for Sync Desktop agents.
            For lngPos = 0 To cSyncAsyncMsgs.MonitoredAgents.Length - 1
                If cSyncAsyncMsgs.MonitoredAgents(lngPos) Is Nothing Then
                    Continue For 'Not in use
                Else
                    AgentItem = cSyncAsyncMsgs.MonitoredAgents(lngPos).Agent
                End If
                If AgentItem Is Nothing Then Continue For
                If AgentItem.Attached Then
                    If AgentItem.agPgmID = cSyncCommon.ProgIdStatus OrElse (AgentItem.agPgmID = cSyncCommon.ProgIdStatusD AndAlso m_StartedJobs.Count > 0) Then
                        GetStatusRecords(Records, lngPos)
                        'Send the GUID status records to the reliable databases.
                        If Records.Count > 0 Then
                            SendStatusToDestination(lngPos, Records)
                        End If
                    End If

                End If
            Next

            'Delete old information about jobs that we kicked off.
            For lngPos2 = m_StartedJobs.Count - 1 To 0 Step -1
                If m_StartedJobs(lngPos2).RequestTime < DateTime.UtcNow.AddMinutes(-3) Then
                    m_StartedJobs.RemoveAt(lngPos2)
                End If
            Next
        Catch ex As Exception
            Throw ex
        Finally
            'Do memory free
            For Each CurrRec In Records
                SPIMsgManager.cSPI.SPI_MemoryFree(CurrRec.ptrRecord)
            Next
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an async header at ptrBuff and moves the caller's pointer past it, since ptrBuff is
    ''' ByRef. StructSize is the full distance to endOfBuff: for a message from P to P + 500 with an
    ''' h-byte header, StructSize is 500 and ptrBuff ends at P + h, which AddBlockHdr then uses as
    ''' its start.
    ''' </summary>
    Private Sub AddAsyncHdr(ByRef ptrBuff As IntPtr, ByRef endOfBuff As IntPtr)
        Dim AsyncHdr As SPIAgentSetLib.SPIAgentItem.SPIAsyncInfo
        Dim intRtnRoutine As Integer

        intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.AddAsyncHdr")
        AsyncHdr.StructVersion = &HEA61S
        AsyncHdr.StructSize = endOfBuff.ToInt64 - ptrBuff.ToInt64
        AsyncHdr.Action = SPIAgentSetLib.SPIAgentItem.SPIAsyncInfo_Action.SendOnly
        CopyMemorySPIAsyncInfo(ptrBuff, AsyncHdr, Marshal.SizeOf(AsyncHdr))
        ptrBuff = ptrBuff.ToInt64 + Marshal.SizeOf(AsyncHdr)
        cSPI.SPI_RoutinePop(intRtnRoutine)
    End Sub

    ''' <summary>
    ''' Same pattern for the block prefix. MsgLength runs from the current pointer to endofbuff, so
    ''' after AddAsyncHdr it covers the block prefix and all records but not the async header.
    ''' ptrbuff is moved past the prefix, and the message version is always 1.
    ''' </summary>
    Private Sub AddBlockHdr(ByRef ptrbuff As IntPtr, ByRef endofbuff As IntPtr)
        Dim BlockPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix
        Dim intRtnRoutine As Integer

        intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.AddBlockHdr")
        BlockPrefix.MsgApp = cSPI.AgentAppCode
        BlockPrefix.MsgVersion = 1
        BlockPrefix.MsgLength = endofbuff.ToInt64 - ptrbuff.ToInt64
        CopyMemoryAgentMsgBlockPrefix(ptrbuff, BlockPrefix, Marshal.SizeOf(BlockPrefix))
        ptrbuff = ptrbuff.ToInt64 + Marshal.SizeOf(BlockPrefix)
        If cSPI.cSPILog.LogIsActive Then
            cSPI.cSPILog.InsertMsg(BlockPrefix.ToString(), True, True)
        End If
        cSPI.SPI_RoutinePop(intRtnRoutine)

    End Sub
    ''' <summary>
    ''' Sends the complete buffer, headers included, to every attached agent whose program id is the
    ''' desktop id. Neither ByRef argument is changed here, and exceptions pass to the caller.
    ''' </summary>
    Private Sub SendToDesktops(ByRef ptrbuffer As IntPtr, ByRef BufferLength As Integer)
        Dim lngPos As Integer
        Dim AgentItem As SPIAgentSetLib.SPIAgentItem
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SendToDesktops")

            For lngPos = 0 To cSyncAsyncMsgs.MonitoredAgents.Length - 1
                If cSyncAsyncMsgs.MonitoredAgents(lngPos) Is Nothing Then
                    Continue For 'Not in use
                Else
                    AgentItem = cSyncAsyncMsgs.MonitoredAgents(lngPos).Agent
                End If
                If AgentItem Is Nothing Then Continue For
                'Send to all Sync Desktop agents.
                If AgentItem.Attached Then
                    If AgentItem.agPgmID = cSyncCommon.ProgIdDesktop Then
                        cSyncAsyncMsgs.ASyncBlockSend(AgentItem, ptrbuffer, BufferLength, lngPos)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw ex
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the program requested in an agent's shell record and always answers with a
    ''' command-processed record. Status, StatusD, desktop and preview requests run without further
    ''' checks. Any other sender must occupy a MonitoredAgents slot and hold the Run right that
    ''' EffectiveRights computes for the named schedule, monitor or relation. The agent lists stay
    ''' locked for the whole method and are unlocked in the Finally.
    ''' </summary>
    Private Sub RunJobFromMessage(ByRef Agent As SPIAgentSetLib.SPIAgentItem, ByRef ptrRecord As IntPtr, _
                                  ByRef PgmId As SPICommonLib.SPICommon.AgentPgmIDs)
        Dim lngPos As Integer
        Dim ShellRec As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Shell
        Dim strCmdOperands As String
        Dim intRtnRoutine As Integer
        Dim blnOkayToRun As Boolean
        Dim blnRtn As Boolean
        Dim ifrLockStatus As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags
        Dim ptrNext As IntPtr
        Dim lngPos2 As Integer
        Dim blnStatusSync As Boolean
        Dim blnPreview As Boolean
        Dim strFileName As String = ""
        Dim blnJobStarted As Boolean = False
        Dim szErr As String = ""
        Dim lngSchedLoc As Integer
        Dim lngRelLoc As Integer
        Dim dbrSchedule As DBTables.SchedulesRow = Nothing
        Dim rowRelation As DBTables.RelationRootsRow
        Dim strJobName As String
        Dim ParentFolderId As Integer
        Dim ScheduleId As Integer
        Dim RelationId As Integer
        Dim IsReadOnly As Boolean

        Try
            intRtnRoutine = cSPI.SPI_RoutinePush("SyncScheduler.RunJobFromMessage")
            cSyncAsyncMsgs.LockLists()
            ShellRec = CType(Marshal.PtrToStructure(ptrRecord, GetType(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Shell)), SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Shell)
            ' The operand string immediately follows the fixed structure. LenCmdOperands is in
            ' bytes, so it is halved to get the UTF-16 character count.
            ptrNext = ptrRecord.ToInt64 + Marshal.SizeOf(ShellRec)
            'cmdmain is either schedname or "monitor"
            strCmdOperands = Marshal.PtrToStringUni(ptrNext, ShellRec.LenCmdOperands / 2)

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(ShellRec.ToString & vbCrLf & "cmdOperands = " & strCmdOperands, True, True)
            End If

            ' Only the SyncFiles program id produces a file name: the first four characters of
            ' this program's name followed by Files.exe. Any other id leaves strFileName empty,
            ' which later skips the launch and logs an error.
            If ShellRec.AgentPgmId = cSyncCommon.ProgIdSyncFiles Then
                strFileName = Left(SPIMsgManager.cSPI.SPI_ProgramName, 4) & "Files.exe"
            End If
            If PgmId = cSyncCommon.ProgIdDesktop OrElse PgmId = cSyncCommon.ProgIdStatus OrElse PgmId = cSyncCommon.ProgIdStatusD Then blnStatusSync = True
            If PgmId = cSyncCommon.ProgIdPreview Then blnPreview = True
            dbrSchedule = Nothing
            If blnStatusSync OrElse blnPreview Then
                blnOkayToRun = True
            Else
                ' The sender is found by reference in MonitoredAgents. If it is not found, the
                ' loop ends with blnOkayToRun still False and nothing is started.
                For lngPos2 = 0 To cSyncAsyncMsgs.MonitoredAgents.Length - 1
                    If cSyncAsyncMsgs.MonitoredAgents(lngPos2) IsNot Nothing AndAlso cSyncAsyncMsgs.MonitoredAgents(lngPos2).Agent Is Agent Then

                        'See which sched, mon or relation was specified.
                        lngSchedLoc = InStr(strCmdOperands, "/S", CompareMethod.Text)
                        ' InStr is 1-based, case-insensitive here, and returns 0 when the text is
                        ' absent. When both /S and /M appear, /S is used. The name is the first
                        ' token that SPI_ParseDelimitedString returns from the text after the
                        ' two-character switch.
                        lngPos = InStr(strCmdOperands, "/M", CompareMethod.Text)
                        lngRelLoc = InStr(strCmdOperands, "/R", CompareMethod.Text)
                        Call cSPI.cSPILog.InsertMsg("schedlog = " & lngSchedLoc & "; monloc = " & lngPos & "; relloc = " & lngRelLoc)
                        Dim lastPart As String
                        If lngSchedLoc > 0 Or lngPos > 0 Then
                            'Sched and mon commands need their command names to look up in the database.
                            If lngSchedLoc > 0 Then
                                lastPart = Mid(strCmdOperands, lngSchedLoc + 2)
                                If Len(lastPart) = 0 Then
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Could not find a sched name to run in the string: " & strCmdOperands, True, True)
                                    blnOkayToRun = False
                                    Exit For
                                Else
                                    strJobName = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lastPart))
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Schedule Name: " & strJobName, True, True)
                                End If
                            Else
                                lastPart = Mid(strCmdOperands, lngPos + 2)
                                If Len(lastPart) = 0 Then
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Could not find a monitor name to run in the string: " & strCmdOperands, True, True)
                                    blnOkayToRun = False
                                    Exit For
                                Else
                                    strJobName = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lastPart))
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Monitor Name: " & strJobName, True, True)
                                End If
                            End If

                            ' The schedules table is reloaded and searched by name, ignoring case.
                            ' The first match supplies the folder, the schedule id, and the
                            ' read-only state taken from bit value 8 of Flags.
                            blnRtn = FillSchedulesTable()
                            If blnRtn Then
                                For Each dbrSchedule In cSyncDBAccess.Tables.Schedules.Rows
                                    If StrComp(dbrSchedule.ScheduleName, strJobName, CompareMethod.Text) = 0 Then
                                        ParentFolderId = dbrSchedule.DesktopFolderId
                                        ScheduleId = dbrSchedule.ScheduleId
                                        RelationId = 0
                                        IsReadOnly = ((dbrSchedule.Flags And 8) <> 0)
                                        Exit For
                                    End If
                                Next
                                ' When no name matched, For Each leaves dbrSchedule on the last
                                ' row, so a ScheduleId still at 0 clears it. Otherwise that
                                ' unrelated row would be stamped as started below.
                                If ScheduleId = 0 Then dbrSchedule = Nothing
                            Else
                                SPIMsgManager.cSPI.cSPILog.InsertMsg("Could not open schedules table.", True, True)
                                blnOkayToRun = False
                                Exit For
                            End If
                        ElseIf lngRelLoc > 0 Then
                            'Relation commands need the relation name to look up in the database.
                            lastPart = Mid(strCmdOperands, lngRelLoc + 2)
                            If Len(lastPart) = 0 Then
                                SPIMsgManager.cSPI.cSPILog.InsertMsg("Could not find a Relation name to run in the string: " & strCmdOperands, True, True)
                                blnOkayToRun = False
                                Exit For
                            Else
                                strJobName = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lastPart))
                                SPIMsgManager.cSPI.cSPILog.InsertMsg("Relation Name: " & strJobName, True, True)
                            End If

                            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRoots)
                            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRoots)

                            ' Every relation is checked with no Exit For, so when several names
                            ' match, the last one sets the ids. The read-only state comes from bit
                            ' value 2048 of the relation's Flags, and ScheduleId is 0, so no
                            ' schedule row is stamped.
                            For Each rowRelation In cSyncDBAccess.Tables.RelationRoots.Rows
                                If StrComp(rowRelation.RelationName, strJobName, CompareMethod.Text) = 0 Then
                                    ParentFolderId = rowRelation.DesktopFolderId
                                    ScheduleId = 0
                                    RelationId = rowRelation.RelationId
                                    IsReadOnly = ((rowRelation.Flags And 2048) <> 0)
                                End If
                            Next
                        Else
                            SPIMsgManager.cSPI.cSPILog.InsertMsg("Could not find a job to run in the string: " & strCmdOperands, True, True)
                            blnOkayToRun = False
                            Exit For
                        End If

                        ' Security rows are reloaded before each check so the rights reflect the
                        ' database as it is now. EffectiveRights combines the folder, the schedule
                        ' or relation, the read-only state and the requesting agent's user groups.
                        ' The job runs only if the Run bit is set in the result.
                        cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Security)
                        cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Security)
                        Dim objSyncObjSecurity As New SyncObjSecurityLib.SyncObjSecurity(SPIMsgManager.cSPI, Me.cSyncCommon)
                        ifrLockStatus = objSyncObjSecurity.EffectiveRights(ParentFolderId, ScheduleId, RelationId, _
                                cSyncDBAccess.Tables.Security, IsReadOnly, Me.cSyncAsyncMsgs.MonitoredAgents(lngPos2).UserGroups)
                        If (CInt(ifrLockStatus) And SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags._Run) <> 0 Then
                            blnOkayToRun = True
                        Else
                            blnOkayToRun = False
                        End If

                        Exit For
                    End If
                Next
            End If

            'If we were unable to find the job or are unable to run it for some other reason, blnOkayToRun will be false.
            If blnOkayToRun Then
                ' As in RunJob, the row gets the UTC start time and this machine's name before the
                ' process starts, so balancing on every scheduler counts it.
                If dbrSchedule IsNot Nothing Then
                    With dbrSchedule
                        .LastStarted = DateTime.UtcNow
                        .SchedulerUsed = Environment.MachineName
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
                    End With
                End If
                ' If the request has no /J or /D, in either case, this scheduler's own database
                ' arguments are appended in the same form RunJob builds.
                If strCmdOperands.IndexOf("/J") = -1 AndAlso strCmdOperands.IndexOf("/j") = -1 AndAlso _
                    strCmdOperands.IndexOf("/D") = -1 AndAlso strCmdOperands.IndexOf("/d") = -1 Then
                    Dim OperandsToAdd As New System.Text.StringBuilder(128) 'There is no path specified when being started by remote
                    'scheduler so give it the path on this scheduler.
                    If cAdoNet.IsJet Then
                        OperandsToAdd.Append(" /J""" & cAdoNet.DatabasePath)
                    Else
                        OperandsToAdd.Append(" /I""" & cAdoNet.SQLServerName & """")
                        OperandsToAdd.Append(" /D""" & cAdoNet.DatabaseName)
                    End If
                    OperandsToAdd.Append("""")
                    strCmdOperands = strCmdOperands & OperandsToAdd.ToString
                End If

                ' /Q is added at the front when the operands do not already contain it.
                If strCmdOperands.IndexOf("/Q") = -1 AndAlso strCmdOperands.IndexOf("/q") = -1 Then
                    'Schedule tasks should not display a message when completed because that can hang the application.
                    strCmdOperands = "/Q " & strCmdOperands
                End If
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg("Starting program: " & AppPath() & strFileName & " Operands: " & strCmdOperands, True, True)
                End If
                ' Each launched request is recorded with the requesting agent, its ids and the UTC
                ' time. SendToAllSyncStatus uses that list to decide whether StatusD agents get
                ' status, and drops entries after three minutes.
                If Len(strFileName) > 0 Then
                    Shell(AppPath() & strFileName & " " & strCmdOperands, AppWinStyle.NormalFocus, False)
                    blnJobStarted = True
                    Dim StartedJob As New StartedJobInfo
                    With StartedJob
                        .RequestorAgent = Agent
                        .ScheduleId = ScheduleId
                        .RelationId = RelationId
                        .RequestTime = DateTime.UtcNow
                    End With
                    Me.m_StartedJobs.Add(StartedJob)
                Else
                    szErr = String.Format("Unexpected Program Name of {0}. ", ShellRec.AgentPgmId) & _
                        "Program will not be started. "
                    cSyncCommon.LogEvent(SPICommonLib.SPICommon.EventSeverity.MsgBoxOnMainThread, SPICommonLib.SPICommon.EventCategory.None, szErr)
                End If
            End If

        Catch ex As Exception
            ' The exception text becomes the message returned to the requester in the completion
            ' record.
            szErr = ex.Message
            cSyncCommon.DebugNotify(ex)
        Finally
            'Send a completion record but do it after the Progress record because we are in a different
            'thread than where we processed the shell command.
            SendCmdProcessed(Agent, blnJobStarted, szErr)
            cSyncAsyncMsgs.UnlockLists()
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try

    End Sub
    ''' <summary>
    ''' Sends one command-processed record to the requester: the fixed structure followed by the
    ''' message as a terminated UTF-16 string. MsgLength is (Len(msg) + 1) * 2, so "Failed" takes 14
    ''' bytes and an empty message still takes 2, the terminator alone. The buffer is freed in the
    ''' Finally.
    ''' </summary>
    Private Sub SendCmdProcessed(ByRef Agent As SPIAgentSetLib.SPIAgentItem, ByVal success As Boolean, _
                                 ByVal msg As String)
        Dim CmdProcessedRec As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_CmdProcessed
        Dim ptrNext As IntPtr
        Dim ptrBuff As IntPtr = IntPtr.Zero
        Dim lngRecSize As Integer
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SendCmdProcessed")
            CmdProcessedRec.Success = success
            CmdProcessedRec.MsgLength = (Len(msg) + 1) * 2
            lngRecSize = Marshal.SizeOf(CmdProcessedRec) + CmdProcessedRec.MsgLength
            ptrBuff = SPIMsgManager.cSPI.SPI_MemoryAllocate(lngRecSize)
            ' fDeleteOld is False because the buffer was just allocated and holds no earlier
            ' structure to release.
            Marshal.StructureToPtr(CmdProcessedRec, ptrBuff, False)
            ptrNext = ptrBuff.ToInt64 + Marshal.SizeOf(CmdProcessedRec)
            If CmdProcessedRec.MsgLength <> 0 Then CopyMemoryString(ptrNext, msg, CmdProcessedRec.MsgLength)

            cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recCmdProcessed, ptrBuff, Agent.AgentConnect.AgentId.TargetGUID, Nothing, 0, "", 0, 0, "", lngRecSize)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            If ptrBuff <> IntPtr.Zero Then
                SPIMsgManager.cSPI.SPI_MemoryFree(ptrBuff)
                ptrBuff = IntPtr.Zero
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Retries or holds a schedule whose launch failed. Bit value 4 of Flags marks that retries are
    ''' being counted, and LastNumFilesScanned holds the count. The first failure sets the bit and a
    ''' count of 1. Each later failure adds 1, sets status W and moves NextExecution ten minutes
    ''' ahead. The failure that finds the count above 14 (the 16th) sets status H instead. Either
    ''' way the row is saved and queued.
    ''' </summary>
    Private Sub RescheduleOrHold(ByRef ScheduleItem As DBTables.SchedulesRow)
        Dim rtnValue As Integer

        Try
            rtnValue = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.RescheduleOrHold")
            With ScheduleItem

                If (.Flags And 4) <> 0 AndAlso .LastNumFilesScanned > 14 Then
                    'A failed schedule is rescheduled only a limited number of times; then it is held.
                    cSPI.SPI_ErrClear()
                    cSyncCommon.LogEvent(SPICommonLib.SPICommon.EventSeverity.MsgBoxOnMainThread, SPICommonLib.SPICommon.EventCategory.Scheduler, _
                        String.Format(SPIMsgManager.SPI_Msg(313), .ScheduleName))
                    .Status = "H"
                Else
                    'If Status = 'B' then it is a fresh start. If Status = 'R' then it is recovering just in case it was interrupted.
                    cSPI.SPI_ErrClear()
                    cSyncCommon.LogEvent(SPICommonLib.SPICommon.EventSeverity.Error, SPICommonLib.SPICommon.EventCategory.Schedule_BusyRetryLimit, _
                        String.Format(SPIMsgManager.SPI_Msg(3614) & SPIMsgManager.SPI_Msg(3615), .ScheduleName))
                    .Status = "W"
                    If (.Flags And 4) = 0 Then
                        .Flags = .Flags Or 4
                        .LastNumFilesScanned = 0
                    End If
                    .LastNumFilesScanned += 1
                    .NextExecution = Now.AddMinutes(10)
                End If
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
                Call QueueChange(ScheduleItem)
            End With
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(rtnValue)
    End Sub
    ''' <summary>
    ''' Parses the service arguments, collecting every error instead of stopping at the first. It
    ''' then sets up tracing, validates and opens the database, and reads the trace settings from
    ''' it. Returns True only if all of that succeeded. Example: "/TW /Dsales /W2000" starts a
    ''' wrapping trace, waits two seconds, and uses SQL database sales on this computer, since no /I
    ''' was given.
    ''' </summary>
    Private Function ProcessCommandLine(ByVal CmdOperands As String) As Boolean
        Dim strToken As String
        Dim strCmd As String
        Dim strRemainder As String
        Dim intRtnRoutine As Integer
        Dim szInitParam As New System.Text.StringBuilder(512)
        Dim lngSchedTrace As Integer
        Dim strDatabasePath As String = ""
        Dim strSqlServerName As String = ""
        Dim strCmdLineOrig As String
        Dim strJetPath As String = ""
        Dim strSqlDBName As String = ""
        Dim strLogFolder As String = ""

        intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.ProcessCommandLine")

        Try
            strCmdLineOrig = CmdOperands

            Do While Len(CmdOperands)
                ' Tokens are split on the default delimiters. Each switch is its first two
                ' characters upper-cased, so /t and /T are the same, and the rest of the token, if
                ' any, is its value.
                strToken = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(CmdOperands)) 'Default delimiters are space and tab
                If Len(strToken) Then
                    strCmd = UCase(Left(strToken, 2))
                    If Len(strToken) > 2 Then
                        strRemainder = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(Mid(strToken, 3)))
                    Else
                        strRemainder = ""
                    End If
                    Select Case strCmd
                        Case "/T"
                            If UCase(strRemainder) = "W" Then
                                'Wrap
                                paramTraceWrap = True
                            ElseIf UCase(strRemainder) = "A" Then
                                'Agent info only
                                paramTrace = True
                                paramTraceAgent = True
                            ElseIf Len(strRemainder) = 0 Then
                                'No wrap
                                paramTrace = True
                            Else
                                'Error
                                szInitParam.Append(String.Format(SPIMsgManager.SPI_Msg(2825), strCmd, strRemainder))
                                szInitParam.Append(vbCrLf)
                            End If
                        ' /J and /D exclude each other, and each may appear only once. A repeat,
                        ' or a /J after /D (or /D after /J), adds an error instead of replacing
                        ' the value.
                        Case "/J"
                            'Jet database path
                            If Len(strJetPath) > 0 Then
                                'Error
                                szInitParam.Append(String.Format(SPIMsgManager.SPI_Msg(2838), strCmd))
                                szInitParam.Append(vbCrLf)
                            ElseIf Len(strSqlDBName) > 0 Then
                                'Error
                                szInitParam.Append(SPIMsgManager.SPI_Msg(2839))
                                szInitParam.Append(vbCrLf)
                            Else
                                'OK
                                strJetPath = SPIMsgManager.cSPI.SPI_UNCPath(strRemainder)
                            End If

                        Case "/D"
                            'SQL Database path
                            If Len(strSqlDBName) > 0 Then
                                'Error
                                szInitParam.Append(String.Format(SPIMsgManager.SPI_Msg(2838), strCmd))
                                szInitParam.Append(vbCrLf)
                            ElseIf Len(strJetPath) > 0 Then
                                'Error
                                szInitParam.Append(SPIMsgManager.SPI_Msg(2839))
                                szInitParam.Append(vbCrLf)
                            ElseIf Len(strRemainder) = 0 Then
                                'Error
                                szInitParam.Append(SPIMsgManager.SPI_Msg(2840))
                                szInitParam.Append(vbCrLf)
                            Else
                                'OK
                                strSqlDBName = strRemainder
                            End If
                        Case "/I"
                            'SQL Server name
                            If Len(strSqlServerName) > 0 Then
                                'Error
                                szInitParam.Append(String.Format(SPIMsgManager.SPI_Msg(2838), strCmd))
                                szInitParam.Append(vbCrLf)
                            Else
                                'OK
                                strSqlServerName = strRemainder
                            End If
                        Case "/P"
                            'Path for trace file
                            If Len(strLogFolder) > 0 Then
                                'Error
                                szInitParam.Append(String.Format(SPIMsgManager.SPI_Msg(2838), strCmd))
                                szInitParam.Append(vbCrLf)
                            Else
                                'OK
                                strLogFolder = strRemainder
                            End If
                        Case "/W"
                            ' /W needs a numeric value; anything else adds an error and keeps the
                            ' 500 ms default.
                            If Len(strRemainder) = 0 OrElse Not IsNumeric(strRemainder) Then
                                szInitParam.Append(String.Format(SPIMsgManager.SPI_Msg(3813), strCmd))
                                szInitParam.Append(vbCrLf)
                            Else
                                paramInitialWait = CInt(strRemainder)
                            End If
                        Case Else
                            szInitParam.Append(String.Format(SPIMsgManager.SPI_Msg(2841), strToken))
                            szInitParam.Append(vbCrLf)
                    End Select

                End If
            Loop

            'Allow the background tasks of the service to start so that an operator can debug the service by
            'attaching to its process. The service startup process may have to detect when it is operating as
            'a console application and give the program longer timeouts.
            SPIMsgManager.cSPI.SPI_Sleep(paramInitialWait, False)
            SPIMsgManager.cSPI.cSPILog.LogFolder = strLogFolder
            ' /TW starts a wrapping log and plain /T a non-wrapping one, passing 1000 or 0 as the
            ' last argument. The command line is logged in either case before any errors are
            ' reported.
            If paramTraceWrap Then
                SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 1000)
            ElseIf paramTrace Then
                SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 0)
            End If
            SPIMsgManager.cSPI.cSPILog.InsertMsg("Command Line: " & strCmdLineOrig)
            ' All argument errors are reported together in one notification. The function then
            ' leaves through Get_Out and returns False without opening the database.
            If szInitParam.Length > 0 Then
                Err.Clear()
                SPIMsgManager.cSPI.SPI_DebugNotify(szInitParam.ToString, MsgBoxStyle.Exclamation, True)
                GoTo Get_Out
            End If

            ' A SQL database name without a server name means the database on this computer.
            If Len(strSqlDBName) > 0 AndAlso Len(strSqlServerName) = 0 Then
                strSqlServerName = SPIMsgManager.cSPI.SPI_GetComputerName()
            End If

            'Says if it is jet, SQL, SQLEXpress, or MSDE.
            'Says the database is an SQL database if either the server name or the database name is used.
            cAdoNet.SaveConnectionInfo(strJetPath, strSqlServerName, strSqlDBName)

            Dim cValidate As New SyncUtilLib.SPISyncUtil(SPIMsgManager.cSPI)
            Dim MsgBoxReturn As String = ""
            Dim intRtnErr As Integer
            ' The database is validated without prompting. A nonzero result throws, and the outer
            ' Catch reports it and returns False.
            intRtnErr = cValidate.ValidateDB(MsgBoxReturn, cAdoNet.JetPath, cAdoNet.SQLServerName, cAdoNet.SQLDBName, 0, SyncUtilLib.SPISyncUtil.PromptOptions.WithoutPrompt)
            If intRtnErr <> 0 Then
                cValidate.Dispose()
                cValidate = Nothing
                Throw New ApplicationException("Database is not valid for this application. " & MsgBoxReturn & vbCrLf & _
                    String.Format("JetPath={0}, SQLDBName={1}, SQLServerName={2}. ", cAdoNet.JetPath, cAdoNet.SQLDBName, cAdoNet.SQLServerName))
            End If
            cValidate.Dispose()
            cValidate = Nothing

            Dim intRtnOpen As Integer
            Dim EndOfRetries As DateTime
            Dim sqlEx As System.Data.SqlClient.SqlException = Nothing
            Dim InnerException As System.Data.SqlClient.SqlException = Nothing
            Dim RetryRequested As Boolean
            Dim RetryCount As Integer
            Try
                ' A SqlException on the first open starts a retry loop that sleeps ten seconds
                ' between attempts. Timeout (number 2 with class 20 or more) is retried with no
                ' time limit. Other errors of class 20 or more, and number 18456 with class 14,
                ' are retried only until five minutes after the first failure. Any other error is
                ' rethrown.
                intRtnOpen = cAdoNet.OpenDatabase("", False, True)
            Catch ex As System.Data.SqlClient.SqlException
                sqlEx = ex
                'Beginning 1/23/09, if we get a 2=TimeoutExpired error, retry the database connection before failing.
                'This allows SQL Express running on the local desktop to start and return the TimeoutExpired
                'exception to us but then to process the database startup request before our retry later.
                EndOfRetries = Now.AddMinutes(5)
                Do
                    RetryRequested = False
                    RetryCount = RetryCount + 1
                    Call cSPI.SPI_Sleep(10000, False)
                    Try
                        intRtnOpen = cAdoNet.OpenDatabase("", False, True)
                        Exit Do 'Success
                    Catch ex2 As System.Data.SqlClient.SqlException
                        InnerException = ex2
                        ' For number 18456 with class 11, an extra explanatory message is appended
                        ' to the common error description, with a separating space when needed.
                        ' That error is not retried and is rethrown below.
                        If InnerException.Number = 18456 AndAlso InnerException.Class = 11 Then
                            'The session may be terminating, probably because it hasn't configured
                            'our database cleanly. Elaborate the error message so that the user has some clue why
                            'it failed.
                            If Not SPIMsgManager.cSPI.SPIErr_Description.EndsWith(" ") Then
                                SPIMsgManager.cSPI.SPIErr_Description = SPIMsgManager.cSPI.SPIErr_Description & " "
                            End If
                            SPIMsgManager.cSPI.SPIErr_Description = SPIMsgManager.cSPI.SPIErr_Description & SPIMsgManager.SPI_Msg(4128)
                        End If
                        'Some errors we may retry
                        If InnerException.Class >= 20 AndAlso InnerException.Number = 2 Then
                            'Underlying provider failed to open 2=Timeout expired.
                            RetryRequested = True
                        ElseIf InnerException.Class >= 20 OrElse (InnerException.Number = 18456 AndAlso InnerException.Class = 14) Then
                            'ClassIdentified Fatal error or Logon denied. We may try logon denied again if it is just that the database is in the process of coming up.
                            'If we have timed out in the loop, then throw the latest error.
                            If Now < EndOfRetries Then
                                RetryRequested = True
                            Else
                                ' A Throw inside a Catch block is not handled by a sibling Catch
                                ' of the same Try, so these rethrows pass to the function's outer
                                ' Try, which reports them and returns False.
                                Throw
                            End If
                        Else 'Nonretryable
                            Throw
                        End If
                    Catch ex2 As System.Exception
                        SPIMsgManager.cSPI.cSPILog.InsertMsg("DatabaseOpen retry failed with something other than a SQL exception. ex.gettype = " & sqlEx.GetType.ToString, True, True)
                        Throw
                    End Try 'OpenDatabase
                Loop While RetryRequested
            Catch ex As System.Exception
                SPIMsgManager.cSPI.cSPILog.InsertMsg("DatabaseOpen failed with something other than a SQL exception. ex.gettype = " & ex.GetType.ToString, True, True)
                Throw
            End Try
            ' A nonzero open result without an exception is reported and ends the function through
            ' Get_Out, returning False.
            If intRtnOpen <> 0 Then
                SPIMsgManager.cSPI.SPI_ErrClear()
                SPIMsgManager.cSPI.SPI_DebugNotify(String.Format(SPIMsgManager.SPI_Msg(2827), SPIMsgManager.cSPI.ProductName), MsgBoxStyle.Exclamation, True)
                GoTo Get_Out
            End If
            'If no incoming trace file specified on command line, then check in database.
            If Len(strLogFolder) = 0 Then SPIMsgManager.cSPI.cSPILog.LogFolder = cAdoNet.ControlValueGet("TraceFolder")
            ' Without /T or /TW, the SchedTrace control value decides: 1 starts a non-wrapping
            ' trace, 2 a wrapping one, and any other value stops the log that ServiceThread
            ' started earlier.
            If Not paramTrace AndAlso Not paramTraceWrap Then
                lngSchedTrace = cAdoNet.ControlValueGet("SchedTrace")
                If lngSchedTrace = 1 Then
                    SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 0)
                ElseIf lngSchedTrace = 2 Then
                    SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 1000)
                Else
                    SPIMsgManager.cSPI.cSPILog.LogStop()
                End If
            End If

            ProcessCommandLine = True
            'No error - fall through to exit


        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            SPIMsgManager.cSPI.SPI_DebugNotify(, MsgBoxStyle.Critical)
        End Try

' Every path reaches Get_Out, so the pop always runs. The function returns False unless the
' assignment of True above was reached.
Get_Out:
        SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)

    End Function

    ''' <summary>
    ''' Main loop of the service. After a one-second delay it starts the log, reads settings, parses
    ''' the arguments and initialises the scheduler. It then loops indefinitely, waiting until
    ''' m_NextScanTime and calling ScanScheduler. Every exit, whether termination, a failed argument
    ''' parse or an exception, goes through the Finally, which runs Terminate on this thread.
    ''' </summary>
    Private Sub ServiceThread()
        Dim dteNow As DateTime
        Dim dteThisScanTime As DateTime
        Dim StatusTriggerTime As System.TimeSpan
        Dim rtnValue As Integer
        Dim cmdLine As String

        Try
            System.Threading.Thread.Sleep(1000) 'Give the service control manager time to see our service is running before we begin reporting back.
            SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 1000)
            rtnValue = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.ServiceThread")

            cSyncDBAccess.ReadOEMxml()

            SPIMsgManager.cSPI.ProductRegBaseKey = "Software\Example Vendor\" & SPIMsgManager.cSPI.ProductName

            cmdLine = Join(m_OnStartArgs, " ")
            If Not ProcessCommandLine(cmdLine) Then
                ' With bad arguments the thread returns before InitializeScheduler, and the
                ' Finally still runs Terminate.
                cSPI.SPI_LogEvent(SPIMsgManager.SPI_Msg(3814), EventLogEntryType.Error)
                Return
            End If

            InitializeScheduler()

            ' The 1900 placeholder is the value SetNextScanTime always replaces, so the first scan
            ' request made after initialisation is always accepted.
            m_NextScanTime = #1/1/1900# 'Setting to some time so that the initialization sets the wait over when it completes.

            Do
                'Wait for the position in the scheduler table change or a new execution time to occur.
                Do
                    ' The time is read under the lock and used outside it. The inner loop reads it
                    ' again after every wake, so a time changed during the wait is picked up on
                    ' the next pass. Example: 10:00:00 pending, read at 09:59:30, gives a
                    ' 30.01-second wait. If SetNextScanTime moves it to 09:59:41 at 09:59:40 and
                    ' sets the event, the loop re-reads it and waits about 1.01 seconds.
                    SyncLock m_LockNextScanTime
                        dteNow = Now()
                        dteThisScanTime = m_NextScanTime
                    End SyncLock
                    If dteNow < dteThisScanTime Then
                        ' The extra 10 ms makes a timed-out wait end slightly after the target, so
                        ' the Now >= test below is met.
                        StatusTriggerTime = dteThisScanTime.AddMilliseconds(10) - dteNow
                        If SPIMsgManager.cSPI.cSPILog.LogIsActive() Then
                            SPIMsgManager.cSPI.cSPILog.InsertMsg("Waiting duration=" & StatusTriggerTime.ToString)
                        End If
                        m_WakeServiceEvent.WaitOne(StatusTriggerTime)
                    End If
                    ' Resetting on every pass clears the signal. A Set that happens between the
                    ' wait and this Reset does not lose the new time, because the time is re-read
                    ' at the top of the loop.
                    m_WakeServiceEvent.Reset()

                    ' Exit Sub runs the Finally, so termination always goes through Terminate.
                    If SPIMsgManager.cSPI.SPI_TerminateProgram Then Exit Sub 'The task is being terminated.

                    If Now >= dteThisScanTime Then Exit Do

                Loop
                ScanScheduler()
            Loop

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            Terminate()

            cSPI.SPI_RoutinePop(rtnValue)
        End Try

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Handles system shutdown much like OnStop, after running the base handler. It then disposes
    ''' the common-library object and sets it to Nothing, after which no routine in the class can
    ''' push or log.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        Dim rtnValue As Integer

        MyBase.OnShutdown()

        Try
            System.Threading.Thread.CurrentThread.Name = "Service Thread"

            ' The common object may not exist if OnStart never ran, so each use of it here is
            ' guarded by IsSPICommonInitialized.
            If SPIMsgManager.IsSPICommonInitialized Then
                rtnValue = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.OnShutdown")

                SPIMsgManager.cSPI.SPI_TerminateProgram = True
            End If
            If m_SchedInitialized Then
                m_TerminationPending = True
                SPIMsgManager.cSPI.SPI_TerminateProgram = True
                m_WakeServiceEvent.Set() 'Get our asyncmsgs handler back out of sleep if waiting.

                ' The join happens before the Finally disposes the common object, because
                ' Terminate on the service thread still uses it.
                m_threadService.Join(30000)
            End If

        Catch ex As Exception
            If (SPIMsgManager.IsSPICommonInitialized) Then
                SPIMsgManager.SPI_AssertErrAttach(ex)
            End If
        Finally
            If SPIMsgManager.IsSPICommonInitialized Then
                'If you do not have an SPI_RoutinePop(rtnValue) in OnShutdown, the close of the thread
                'gets an error so don't do it.
                SPIMsgManager.cSPI.SPI_RoutinePop(rtnValue)
                SPIMsgManager.cSPI.Dispose()
                SPIMsgManager.cSPI = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Forwards server-set log events to the common logger as a single exception object. A new one
    ''' is built when none is passed. Otherwise its severity is replaced by the event's severity
    ''' when its own is lower, its category is filled in only when it is 0, and a non-empty
    ''' description is added as another message.
    ''' </summary>
    Private Sub ServerSet_ServerSet_LogEvent(ByVal EventSeverity As SPICommonLib.SPICommon.EventSeverity, ByVal EventCategory As SPICommonLib.SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException) Handles ServerSet.ServerSet_LogEvent
        If SPIException Is Nothing Then
            SPIException = New SPICommonLib.SPIException(cSPI, SPIException, 0, EventDesc, EventSeverity, EventCategory, "")
        Else
            If SPIException.EventSeverity < EventSeverity Then
                SPIException.EventSeverity = EventSeverity
            End If
            If SPIException.EventCategory = 0 Then
                SPIException.EventCategory = EventCategory
            End If
            If Len(EventDesc) > 0 Then
                SPIException.AddMessage(EventDesc)
            End If
        End If
        cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry)
    End Sub


    ''' <summary>
    ''' Each completed async block triggers SendLockStatus. Failures are reported, not rethrown.
    ''' </summary>
    Private Sub cSyncAsyncMsgs_AsyncBlockComplete(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal OnMainThread As Boolean) Handles cSyncAsyncMsgs.AsyncBlockComplete
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.cSyncAsyncMsgs_AsyncBlockComplete")

            Call SendLockStatus()

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)

        End Try
    End Sub


    'Incoming task messages handler
    Private Sub cSyncAsyncMsgs_AsyncEventRecord(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, _
            ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal BlkPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix, _
            ByVal RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal ptrRec As System.IntPtr) Handles cSyncAsyncMsgs.AsyncEventRecord
        ' Static, so the flag lasts across calls for this instance. A call that arrives while
        ' another is in progress returns immediately, and its record is not processed. The flag is
        ' set inside the Try and cleared in the Finally, so an early Exit Sub also clears it.
        Static IsBusy As Boolean = False 'Is reentrant
        Dim intRtnRoutine As Integer

        'Warning: also processing messages on the status thread. That thread needs to call SendLockUsers before the algorithm in this procedure becomes reentrant.
        'If so, put a SyncLock on SendLock and exit if locked, synclock otherwise in this and the other routine.
        If IsBusy Then Exit Sub
        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.cSyncAsyncMsgs_AsyncEventRecord", SPICommonLib.SPICommon.SPI_NOFLAGS)

            IsBusy = True
            'Incoming tasks message handler
            If SPIMsgManager.cSPI.SPI_TerminateProgram Then Exit Sub

            Select Case RecPrefix.RecType
                ' Connect records from status agents are accepted without checks, and admin agents
                ' are ignored. Any other sender must report this database's GUID (compared in
                ' braced "B" format) and be a desktop, command or SyncFiles agent. Those senders
                ' get DBGUIDVerified, which later shell and cancel requests depend on. All other
                ' senders are disconnected.
                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recConnect
                    Dim ConnectRecord As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Connect
                    ConnectRecord = CType(Marshal.PtrToStructure(ptrRec, GetType(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Connect)), SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Connect)
                    If BlkPrefix.MsgApp <> cSyncCommon.ProgIdStatus AndAlso BlkPrefix.MsgApp <> cSyncCommon.ProgIdStatusD Then
                        If BlkPrefix.MsgApp = SPICommonLib.SPICommon.AgentPgmIDs.Admin Then Exit Sub
                        If ConnectRecord.DBGuid.ToString("B") = cSyncCommon.GetDatabaseGUID(False) Then
                            If BlkPrefix.MsgApp = cSyncCommon.ProgIdDesktop OrElse _
                                    BlkPrefix.MsgApp = cSyncCommon.ProgIdCmd OrElse _
                                    BlkPrefix.MsgApp = cSyncCommon.ProgIdSyncFiles Then
                                Agent.DBGUIDVerified = True
                                ' A Guid.Empty result means connecting to the local agent service
                                ' failed; it is only logged.
                                If Me.cSyncAsyncMsgs.ConnectToAgentService(Me.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentName, Guid.Empty, 0, Me.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentAccessName) = Guid.Empty Then
                                    cSPI.cSPILog.InsertMsg("Unable to connect to agent service. ")
                                End If
                                Exit Sub
                            End If
                        End If
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg("Disconnecting because incorrect database referenced or wrong calling program. ")
                        End If
                        cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID) 'Disconnect
                    End If
                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recDisconnect
                ' Property-change records from desktop or SyncFiles agents must carry this
                ' database's GUID. LenObjName counts bytes including the terminator, so 12 bytes
                ' give (12 \ 2) - 1 = 5 characters, and 2 or less means no name. Records from
                ' SyncFiles are relayed to every attached desktop agent. In every accepted case a
                ' scan is requested one second later.
                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recAlterObject
                    If BlkPrefix.MsgApp = cSyncCommon.ProgIdDesktop OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdSyncFiles Then
                        Dim PropertyChangeRec As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange
                        PropertyChangeRec = CType(Marshal.PtrToStructure(ptrRec, GetType(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange)), SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange)
                        Dim strNewObjName As String = ""
                        If PropertyChangeRec.LenObjName > 2 Then
                            strNewObjName = Marshal.PtrToStringUni(CType((ptrRec.ToInt64 + Marshal.SizeOf(PropertyChangeRec)), IntPtr), _
                                (PropertyChangeRec.LenObjName \ 2) - 1)
                        End If
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(PropertyChangeRec.ToString & vbCrLf & "NewObjName=" & strNewObjName, True, True)
                        End If
                        'If Guid in record matches our database's GUID, the do processing. Otherwise, ignore record.
                        If PropertyChangeRec.DBGuid.ToString("B") = cSyncCommon.GetDatabaseGUID(False) Then
                            ' The record's DBToken is passed to WaitForToken before any relay or
                            ' rescan.
                            cSyncCommon.WaitForToken(PropertyChangeRec.DBToken)
                        Else
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg("Disconnecting because incorrect database referenced. ", True, True)
                            End If
                            cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID)
                            Exit Sub
                        End If

                        'Resend records for only new type record to SyncFiles
                        If BlkPrefix.MsgApp = cSyncCommon.ProgIdSyncFiles Then
                            Dim lngPos As Integer
                            Dim currAgent As SPIAgentSetLib.SPIAgentItem
                            For lngPos = 0 To cSyncAsyncMsgs.MonitoredAgents.Length - 1
                                If cSyncAsyncMsgs.MonitoredAgents(lngPos) Is Nothing Then
                                    Continue For 'Not in use
                                Else
                                    currAgent = cSyncAsyncMsgs.MonitoredAgents(lngPos).Agent
                                End If
                                If currAgent Is Nothing Then Continue For
                                'Send to all Sync Desktop agents.
                                If currAgent.Attached Then
                                    If currAgent.agPgmID = cSyncCommon.ProgIdDesktop Then
                                        ' The relayed length is RecLength minus the record prefix,
                                        ' i.e. the part starting at ptrRec.
                                        cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recAlterObject, ptrRec, currAgent.AgentConnect.AgentId.TargetGUID, Nothing, cSyncCommon.ProgIdDesktop, "", 0, 0, "", RecPrefix.RecLength - Marshal.SizeOf(RecPrefix))
                                    End If
                                End If
                            Next
                        End If

                        Call SetNextScanTime(1000)
                    Else
                        cSPI.cSPILog.InsertMsg("JobChange record received, then ignored, from unexpected source. AgentName=" & Agent.AgentName & _
                            " MsgApp=" & CInt(BlkPrefix.MsgApp) & ", MsgVersion=" & CInt(BlkPrefix.MsgVersion), True, True)
                    End If
                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recShell
                    'Handle Start shell(cmdshell) message
                    'Validate that Desktop is running with the same database that we are.
                    'If it is, validate that the desktop sent us the database GUID in its connect record.
                    If BlkPrefix.MsgApp = cSyncCommon.ProgIdDesktop OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdStatus _
                            OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdStatusD _
                            OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdPreview OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdCmd Then
                        'Validate that the software that sent this record is the right Desktop app with the right database.
                        If Agent.DBGUIDVerified OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdPreview OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdStatus OrElse BlkPrefix.MsgApp = cSyncCommon.ProgIdStatusD Then
                            ' Preview, status and StatusD senders skip the GUID check. Desktop and
                            ' command senders need DBGUIDVerified from their connect record and
                            ' are disconnected otherwise.
                            RunJobFromMessage(Agent, ptrRec, BlkPrefix.MsgApp)
                        Else
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg("Disconnecting because database GUID was not verified. ", True, True)
                            End If
                            cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID) 'Disconnect
                        End If
                    Else
                        cSPI.cSPILog.InsertMsg("AgentMsg_Shell record received, then ignored, from unexpected source. " _
                        & "AgentName=" & Agent.AgentName _
                        & " MsgApp=" & CInt(BlkPrefix.MsgApp) _
                        & ", MsgVersion=" & CInt(BlkPrefix.MsgVersion), True, True)
                    End If

                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recSecurityUser
                    ' Security-user records from status, StatusD or command agents request a scan
                    ' 10 ms later. The condition uses Or, not OrElse, so all three comparisons
                    ' run, with the same result.
                    If BlkPrefix.MsgApp = cSyncCommon.ProgIdStatus Or BlkPrefix.MsgApp = cSyncCommon.ProgIdStatusD Or BlkPrefix.MsgApp = cSyncCommon.ProgIdCmd Then
                        Call SetNextScanTime(10)
                    Else
                        cSPI.cSPILog.InsertMsg("AgentMsg_recSecurityUser record received and ignored, from unexpected source. " _
                        & "AgentName=" & Agent.AgentName _
                        & " MsgApp=" & CInt(BlkPrefix.MsgApp) _
                        & ", MsgVersion=" & CInt(BlkPrefix.MsgVersion), True, True)
                    End If


                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.CancelJob
                    'SyncCmd /XStopAll: stop the jobs running here, for a sender that connected with our database.
                    If BlkPrefix.MsgApp = cSyncCommon.ProgIdCmd AndAlso Agent.DBGUIDVerified Then
                        ' Only a command agent with a verified database GUID may cancel jobs; any
                        ' other sender is disconnected.
                        CancelRunningJobs(Agent)
                    Else
                        cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID)
                    End If

                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recRequestLockStatus
                    'No action required.

                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recLockStatus
                    If BlkPrefix.MsgApp = cSyncCommon.ProgIdSyncFiles Then
                        SaveUpdatedLockStatus(Agent, RecPrefix, ptrRec)
                    End If


                Case Else
                    'Is another agent or something else entirely
                    cSPI.cSPILog.InsertMsg("Unrecognized record type for Scheduler received and ignored. " _
                        & "AgentMsg_RecType=" & CInt(RecPrefix.RecType), True, True)
            End Select
        Catch ex As Exception
            If SPIMsgManager.cSPI.SPI_TerminateProgram Then Exit Sub
            cSyncCommon.DebugNotify(ex)
        Finally
            IsBusy = False
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the in-memory lock table of the admin agents up to date from lock-status records sent
    ''' by SyncFiles. Each admin slot has an UpdateCounter. A start-flagged record raises it, each
    ''' record stamps the entries it matches or adds with the new value, and an end-flagged record
    ''' removes this agent's entries still stamped lower. Example: counter 4 with entries for files
    ''' A, B and C; the start record raises it to 5, records for A and B restamp them, and the end
    ''' record removes C.
    ''' </summary>
    Private Sub SaveUpdatedLockStatus(ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal ptrRec As System.IntPtr)
        Dim lngPos2 As Integer
        Dim lngPos3 As Integer
        Dim strFilePath As String
        Dim strBlockedUser As String
        Dim strLockingUserId As String
        Dim strLookup As String
        Dim AgentMsgLockStatusRec As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_LockStatus
        Dim ptrNext As IntPtr
        Dim intRtnRoutine As Integer
        Dim CurrStatus As KeyValuePair(Of String, SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockStatuses)
        Dim AddIt As SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockStatus
        Dim lngStatusPos As Integer
        Dim AddBlockedUser As SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockUserId
        Dim lngBlockedUserPos As Integer
        Dim AddBlockedUser2 As SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockUserId
        Dim lngStatusesPos As Integer
        Dim lngBlockedUserPos2 As Integer
        Dim CurrBlockedUser As SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockUserId


        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SaveUpdatedLockStatus")
            'Record the locks in memory so that we may send them later to a status table.
            If (RecPrefix.Flags And SyncAsyncMsgsLib.SyncAsyncMsgs.MsgRecordPrefixFlags.MsgFlagStartStructure) <> 0 Then
                For lngPos3 = 0 To cSyncAsyncMsgs.MonitoredAgents.Count - 1
                    If cSyncAsyncMsgs.MonitoredAgents(lngPos3) Is Nothing Then Continue For
                    With cSyncAsyncMsgs.MonitoredAgents(lngPos3)
                        If .Agent.agPgmID = SPICommonLib.SPICommon.AgentPgmIDs.Admin AndAlso _
                                .LockUserIds IsNot Nothing AndAlso .LockUserIds.Count > 0 Then
                            .UpdateCounter += 1
                        End If
                    End With
                Next
            End If
            ' A record no longer than its prefix carries no lock data; only its start and end
            ' flags are acted on.
            If RecPrefix.RecLength > Marshal.SizeOf(RecPrefix) Then
                strFilePath = ""
                strBlockedUser = ""
                strLockingUserId = ""
                AgentMsgLockStatusRec = CType(Marshal.PtrToStructure(ptrRec, GetType(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_LockStatus)), SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_LockStatus)
                ptrNext = ptrRec.ToInt64 + Marshal.SizeOf(AgentMsgLockStatusRec)
                ' The strings follow the structure in order: file path, locking user, then the
                ' blocked user only when its length is nonzero. Each length is in bytes including
                ' the terminator, hence (length \ 2) - 1 characters. User ids are lower-cased to
                ' match the LockUserIds keys.
                strFilePath = Marshal.PtrToStringUni(ptrNext, (AgentMsgLockStatusRec.LenFilePath \ 2) - 1)
                ptrNext = ptrNext.ToInt64 + AgentMsgLockStatusRec.LenFilePath
                strLockingUserId = Marshal.PtrToStringUni(ptrNext, (AgentMsgLockStatusRec.LenLockingUserId \ 2) - 1).ToLower
                If AgentMsgLockStatusRec.LenLockedUserId > 0 Then
                    ptrNext = ptrNext.ToInt64 + AgentMsgLockStatusRec.LenLockingUserId
                    strBlockedUser = Marshal.PtrToStringUni(ptrNext, (AgentMsgLockStatusRec.LenLockedUserId \ 2) - 1).ToLower
                End If

                ' File paths are compared lower-cased, but a stored FilePath keeps the case of the
                ' record that created it.
                strLookup = strFilePath.ToLower
                For lngPos2 = 0 To cSyncAsyncMsgs.MonitoredAgents.Count - 1
                    If cSyncAsyncMsgs.MonitoredAgents(lngPos2) Is Nothing Then Continue For
                    With cSyncAsyncMsgs.MonitoredAgents(lngPos2)
                        If .Agent.agPgmID = SPICommonLib.SPICommon.AgentPgmIDs.Admin AndAlso _
                                .LockUserIds IsNot Nothing AndAlso .LockUserIds.Count > 0 Then
                            'Each monitored agent may have multiple locks pending depending on how many files
                            'it is syncronizing against the safe database. Typically, the list will be clear before
                            'new locks against the same agent are sent so there will normally be only one user.
                            For Each CurrStatus In .LockUserIds
                                ' An entry is updated when either the locking user or the blocked
                                ' user is one of the admin agent's lock users, so the same lock
                                ' can be recorded under more than one user.
                                If CurrStatus.Key = strBlockedUser OrElse CurrStatus.Key = strLockingUserId Then
                                    'Match found on user name. Now find the file path in the list of paths for this
                                    'locking user.
                                    With CurrStatus.Value
                                        'Match found. Now see if the file is locked
                                        'Case 1: If LockingUserId does not match, send the updated status down.
                                        'Case 2: If LockingUserId does not match, remove it and send the updated status down.
                                        'Case 3: If Blocked user is not in the list, add it and send the updated status down.
                                        'Case 4: If Blocked user is already in the list, just update it.
                                        'Case 5: If LockStatus is not in the list, add it and mark it to be sent.
                                        'Case 6: If LockStatus is already in the list, then if blocked user differs, mark it to be sent.
                                        'Case 7: If blocked user does not match, then just update it.

                                        If .StatusList Is Nothing Then .StatusList = New List(Of SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockStatus)
                                        For lngStatusPos = 0 To .StatusList.Count - 1
                                            With .StatusList(lngStatusPos)
                                                If .FilePath.ToLower = strLookup Then
                                                    If .LockingUserId <> strLockingUserId Then
                                                        CurrStatus.Value.NeedToSend = True
                                                        .LockingUserId = strLockingUserId
                                                    End If
                                                    'Scan thru the blocked users looking for the one that changed. Add it if it is not there.
                                                    'Does not need to be deleted when the locking user drops lock because the whole array
                                                    'entry is deleted in that case.
                                                    If Len(strBlockedUser) > 0 Then
                                                        If .BlockedUsers Is Nothing Then .BlockedUsers = New List(Of SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockUserId)
                                                        For lngBlockedUserPos = 0 To .BlockedUsers.Count - 1
                                                            If .BlockedUsers(lngBlockedUserPos).UserId = strBlockedUser Then
                                                                'User is already there but it has to be updated.
                                                                .BlockedUsers(lngBlockedUserPos).UpdateCounter = cSyncAsyncMsgs.MonitoredAgents(lngPos2).UpdateCounter
                                                                Exit For
                                                            End If
                                                        Next
                                                        ' After a For loop runs to completion, its variable
                                                        ' is one past the end, so a value beyond the last
                                                        ' index means no match; an empty list gives 0 > -1.
                                                        ' An Exit For leaves the variable on the matching
                                                        ' index.
                                                        If lngBlockedUserPos > .BlockedUsers.Count - 1 Then
                                                            AddBlockedUser = New SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockUserId
                                                            AddBlockedUser.UpdateCounter = cSyncAsyncMsgs.MonitoredAgents(lngPos2).UpdateCounter
                                                            AddBlockedUser.UserId = strBlockedUser
                                                            .BlockedUsers.Add(AddBlockedUser)
                                                            CurrStatus.Value.NeedToSend = True
                                                        End If
                                                    End If
                                                    'Since we modify an existing one, we have to change it to be current.
                                                    .UpdateCounter = cSyncAsyncMsgs.MonitoredAgents(lngPos2).UpdateCounter
                                                    'Stop scanning for it in the array since we have already found it.
                                                    Exit For
                                                End If
                                            End With
                                        Next
                                        ' The same test for the file: a full run of the loop
                                        ' leaves lngStatusPos at Count, so a new status is added
                                        ' with this sender's GUID and the current counter.
                                        If lngStatusPos > CurrStatus.Value.StatusList.Count - 1 Then
                                            'We couldn't find the file; it is newly locked
                                            AddIt = New SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockStatus
                                            With AddIt
                                                .AgentGuid = Agent.AgentConnect.AgentId.TargetGUID
                                                If Len(strBlockedUser) > 0 Then
                                                    .BlockedUsers = New List(Of SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockUserId)
                                                    AddBlockedUser2 = New SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockUserId
                                                    AddBlockedUser2.UpdateCounter = cSyncAsyncMsgs.MonitoredAgents(lngPos2).UpdateCounter
                                                    AddBlockedUser2.UserId = strBlockedUser
                                                    .BlockedUsers.Add(AddBlockedUser2)
                                                End If
                                                .FilePath = strFilePath
                                                .LockingUserId = strLockingUserId
                                                .UpdateCounter = cSyncAsyncMsgs.MonitoredAgents(lngPos2).UpdateCounter
                                            End With
                                            CurrStatus.Value.StatusList.Add(AddIt)
                                            CurrStatus.Value.NeedToSend = True
                                        End If
                                    End With
                                End If
                            Next
                        End If
                    End With
                Next
            End If

            ' Only entries whose AgentGuid is this sender are dropped for a stale counter.
            ' Continue For then moves to the next status, while the stale blocked-user pruning
            ' below applies to every entry that remains.
            If (RecPrefix.Flags And SyncAsyncMsgsLib.SyncAsyncMsgs.MsgRecordPrefixFlags.MsgFlagEndStructure) <> 0 Then
                'Stop adding new updates for this agent and remove everything where the counter is not current.
                For lngPos2 = 0 To cSyncAsyncMsgs.MonitoredAgents.Count - 1
                    If cSyncAsyncMsgs.MonitoredAgents(lngPos2) Is Nothing Then Continue For
                    With cSyncAsyncMsgs.MonitoredAgents(lngPos2)
                        If .Agent.agPgmID = SPICommonLib.SPICommon.AgentPgmIDs.Admin AndAlso _
                                .LockUserIds IsNot Nothing AndAlso .LockUserIds.Count > 0 Then
                            For Each CurrStatus In .LockUserIds
                                With CurrStatus.Value
                                    If .StatusList Is Nothing Then Continue For
                                    ' Both removal loops run backwards, so RemoveAt does not shift
                                    ' entries that have not been visited yet.
                                    For lngStatusesPos = .StatusList.Count - 1 To 0 Step -1
                                        With .StatusList(lngStatusesPos)
                                            If .AgentGuid = Agent.AgentConnect.AgentId.TargetGUID Then
                                                If .UpdateCounter < cSyncAsyncMsgs.MonitoredAgents(lngPos2).UpdateCounter Then
                                                    'Remove the statuses that do not have current UpdateCounters.
                                                    'This is a safety feature in case we miss an update message.
                                                    CurrStatus.Value.NeedToSend = True
                                                    CurrStatus.Value.StatusList.RemoveAt(lngStatusesPos)
                                                    Continue For
                                                End If
                                            End If
                                            If .BlockedUsers IsNot Nothing AndAlso .BlockedUsers.Count > 0 Then
                                                With .BlockedUsers
                                                    For lngBlockedUserPos2 = .Count - 1 To 0 Step -1
                                                        CurrBlockedUser = .Item(lngBlockedUserPos2)
                                                        If CurrBlockedUser.UpdateCounter < cSyncAsyncMsgs.MonitoredAgents(lngPos2).UpdateCounter Then
                                                            'If we didn't update it to the current update counter above when we added blocked users,
                                                            'then remove it here.
                                                            CurrStatus.Value.NeedToSend = True
                                                            .RemoveAt(lngBlockedUserPos2)
                                                        End If
                                                    Next
                                                End With
                                            End If
                                        End With
                                    Next
                                End With
                            Next
                        End If
                    End With
                Next
            End If
        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            ' After the error is attached, it is rethrown to the record handler, whose Catch
            ' reports it.
            Throw
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' One record ready to be copied into a status buffer: its prefix plus an unmanaged pointer to
    ''' the body, whose length is RecLength minus the prefix size. SendToAllSyncStatus frees
    ''' ptrRecord after sending.
    ''' </summary>
    Private Structure StatusRec
        Public RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix
        Public ptrRecord As IntPtr
    End Structure


    ''' <summary>
    ''' Packs the status records, in order, into as few buffers as MaxControlBufsize allows and
    ''' sends each buffer to the agent in slot IdxStatus. Example: headers of 100 bytes, records of
    ''' 400, 300 and 500 bytes, and a limit of 1000. The first buffer holds 800 bytes with the first
    ''' two records, and the second holds 600 bytes with the third.
    ''' </summary>
    Private Sub SendStatusToDestination(ByVal IdxStatus As Integer, ByVal StatusRecs As List(Of StatusRec))
        Dim AsyncHdr As SPIAgentSetLib.SPIAgentItem.SPIAsyncInfo
        Dim BlockPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix
        Dim RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix
        Dim lngRecSize As Integer = Marshal.SizeOf(RecPrefix)
        Dim lngPos3 As Integer
        Dim lngRecBegin As Integer
        Dim lngBufSize As Integer
        Dim ptrBuff As IntPtr = IntPtr.Zero
        Dim ptrStartNext As IntPtr
        Dim ptrShouldBeAfter As IntPtr
        Dim intRtnRoutine As Integer
        Dim lngLen As Integer
        Dim lngRecordLength As Integer
        Dim CurrStatusRec As StatusRec

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SendStatusToDestination")

            If StatusRecs.Count = 0 Then Exit Sub 'Callers only call this when there are records.

            Do
                'Get the next buffer-full of statuses to be moved to the database.
                lngBufSize = Marshal.SizeOf(AsyncHdr) + Marshal.SizeOf(BlockPrefix)
                'The sub that called us expects us to return with a buffer full of records so go until full.
                For lngPos3 = lngRecBegin To StatusRecs.Count - 1
                    With StatusRecs(lngPos3)
                        lngRecordLength = lngBufSize + .RecPrefix.RecLength
                    End With
                    ' A record that would push the buffer past the limit ends the sizing loop and
                    ' becomes the first record of the next buffer; lngPos3 is left pointing at it.
                    If lngRecordLength > cSyncAsyncMsgs.MaxControlBufsize Then
                        Exit For
                    Else
                        lngBufSize = lngRecordLength
                    End If
                Next
                ptrBuff = SPIMsgManager.cSPI.SPI_MemoryAllocate(lngBufSize)
                ptrStartNext = ptrBuff.ToInt64 + lngBufSize 'Use for testing later
                ptrShouldBeAfter = ptrBuff
                With AsyncHdr
                    .StructVersion = &HEA61S  '-5535
                    .StructSize = lngBufSize
                    .OrigAgentID = cSyncAsyncMsgs.LocalAgentId
                    .Events = 0
                    .Action = SPIAgentSetLib.SPIAgentItem.SPIAsyncInfo_Action.SendOnly
                    Marshal.StructureToPtr(AsyncHdr, ptrShouldBeAfter, False)
                    ptrShouldBeAfter = ptrShouldBeAfter.ToInt64 + Marshal.SizeOf(AsyncHdr)
                End With
                With BlockPrefix
                    .MsgApp = cSyncCommon.ProgIdScheduler
                    ' MsgLength covers everything after the async header: the block prefix and all
                    ' the records.
                    .MsgLength = lngBufSize - Marshal.SizeOf(AsyncHdr)
                    .MsgVersion = 1
                    Marshal.StructureToPtr(BlockPrefix, ptrShouldBeAfter, False)
                    ptrShouldBeAfter = ptrShouldBeAfter.ToInt64 + Marshal.SizeOf(BlockPrefix)
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(BlockPrefix.ToString(), True, True)
                    End If
                End With
                ' The To bound is evaluated once, before lngPos3 is reset to lngRecBegin. It
                ' therefore still holds the index where the sizing loop stopped, so exactly the
                ' measured records are copied.
                For lngPos3 = lngRecBegin To lngPos3 - 1
                    CurrStatusRec = StatusRecs(lngPos3)
                    With CurrStatusRec
                        Marshal.StructureToPtr(.RecPrefix, ptrShouldBeAfter, False)
                        ptrShouldBeAfter = ptrShouldBeAfter.ToInt64 + lngRecSize
                        lngLen = .RecPrefix.RecLength - lngRecSize
                        If lngLen > 0 Then
                            ' Each record is written as its prefix, taken from the structure,
                            ' followed by the body copied byte for byte from ptrRecord. A
                            ' zero-length body copies nothing.
                            CopyMemory(ptrShouldBeAfter, .ptrRecord, lngLen)
                            ptrShouldBeAfter = ptrShouldBeAfter.ToInt64 + lngLen
                        End If
                    End With
                Next
                lngRecBegin = lngPos3
                ' The write position must land exactly on the size computed by the sizing loop.
                ' Any difference means some record's RecLength disagrees with its body, and the
                ' buffer is not sent.
                If ptrStartNext <> ptrShouldBeAfter Then Throw New ApplicationException("Incorrect buffer pointer. ")

                ' A failed send ends the method; the Finally frees the buffer, and the remaining
                ' records are not sent.
                If Not cSyncAsyncMsgs.ASyncBlockSend(cSyncAsyncMsgs.MonitoredAgents(IdxStatus).Agent, ptrBuff, lngBufSize, IdxStatus) Then
                    Exit Sub
                End If
                SPIMsgManager.cSPI.SPI_MemoryFree(ptrBuff)
                ptrBuff = IntPtr.Zero
            Loop While lngRecBegin < StatusRecs.Count

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            If ptrBuff <> IntPtr.Zero Then
                SPIMsgManager.cSPI.SPI_MemoryFree(ptrBuff)
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Per-machine tallies built by ComputeSchedulerBalancing. NumActiveJobs counts every active
    ''' row, NumActiveSchedules only rows of the schedule type, and only NumActiveSchedules drives
    ''' the balancing.
    ''' </summary>
    Private Class CountsForScheduler
        Public NumActiveJobs As Integer
        Public NumActiveSchedules As Integer
    End Class

    ''' <summary>
    ''' One job started by RunJobFromMessage. RequestTime is in UTC, and SendToAllSyncStatus drops
    ''' the entry after three minutes.
    ''' </summary>
    Private Class StartedJobInfo
        Public RequestorAgent As SPIAgentSetLib.SPIAgentItem
        Public ScheduleId As Integer
        Public RelationId As Integer
        Public RequestTime As DateTime
    End Class

    ''' <summary>
    ''' A change to an admin agent's lock-user list is sent on to every SyncFiles agent; changes for
    ''' other program ids are ignored.
    ''' </summary>
    Private Sub cSyncAsyncMsgs_ChangedLockUserList(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal Index As Integer) Handles cSyncAsyncMsgs.ChangedLockUserList
        Dim intRtnRoutine As Integer


        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.cSyncAsyncMsgs_ChangedLockUserList")

            If Agent.agPgmID <> SPICommonLib.SPICommon.AgentPgmIDs.Admin Then Exit Sub
            Call SendLockUsersIdsToJobs()

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Combines the lock user ids of every admin slot into one string array and converts it into an
    ''' unmanaged string-array buffer. The buffer is sent as a lock-status request to every
    ''' SyncFiles agent, or only to JobAgent when one is given. Example: admin slots holding 2 and 3
    ''' ids give one 5-element array in slot order; an id present in both slots appears twice.
    ''' </summary>
    Private Sub SendLockUsersIdsToJobs(Optional ByVal JobAgent As SPIAgentSetLib.SPIAgentItem = Nothing)
        Dim CombinedLists() As String
        Dim lngPos As Integer
        Dim lngTempPos As Integer
        Dim lngLen As Integer
        Dim ptrBuff As IntPtr
        Dim lngMaxBuffSize As Integer
        Dim lngPos2 As Integer
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.SendLockUsersIdsToJobs")
            cSyncAsyncMsgs.LockLists()

            ' ReDim to -1 creates an empty array, so Length is 0 and UBound is -1 before the first
            ' slot. Each slot then grows the array by its count and copies its keys into the new
            ' tail.
            ReDim CombinedLists(-1)
            For lngPos = 0 To cSyncAsyncMsgs.MonitoredAgents.Count - 1
                With cSyncAsyncMsgs.MonitoredAgents(lngPos)
                    If cSyncAsyncMsgs.MonitoredAgents(lngPos) Is Nothing Then
                        Continue For 'Not in use
                    End If
                    If .Agent.agPgmID <> SPICommonLib.SPICommon.AgentPgmIDs.Admin OrElse _
                            .LockUserIds Is Nothing OrElse _
                            .LockUserIds.Count = 0 Then Continue For
                    lngTempPos = CombinedLists.Length
                    ReDim Preserve CombinedLists(UBound(CombinedLists) + .LockUserIds.Count)
                    Array.Copy(.LockUserIds.Keys.ToArray, 0, CombinedLists, lngTempPos, .LockUserIds.Count)
                End With
            Next
            ptrBuff = SPIMsgManager.cSPI.SPI_MemoryAllocateStringArray(CombinedLists, lngLen)
            lngMaxBuffSize = cSyncAsyncMsgs.AsyncAgentSet.SPIAgent_MaxControlBufsize - 1024
            ' The length is capped 1024 bytes below the agent set's maximum control buffer size.
            ' The last two 16-bit characters are overwritten with zeros so the cut buffer still
            ' ends with the terminators the reader looks for.
            If lngLen > lngMaxBuffSize Then
                SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("recRequestLockStatus record size of {0} exceeds maximum record size of {1} and is truncated. ", lngLen, lngMaxBuffSize), True, True)
                lngLen = lngMaxBuffSize
                'If we truncate, we must insert the empty string dividers because the 
                'MyMemorytoStringArry routine relys on the record's double empty string to find the end of the array as well.
                Marshal.WriteInt16(ptrBuff, lngLen - 4, 0)
                Marshal.WriteInt16(ptrBuff, lngLen - 2, 0)
            End If
            For lngPos2 = 0 To cSyncAsyncMsgs.MonitoredAgents.Count - 1
                With cSyncAsyncMsgs.MonitoredAgents(lngPos2)
                    If cSyncAsyncMsgs.MonitoredAgents(lngPos2) Is Nothing Then
                        Continue For 'Not in use
                    Else
                        If .Agent.agPgmID = cSyncCommon.ProgIdSyncFiles Then
                            If JobAgent Is Nothing OrElse JobAgent Is cSyncAsyncMsgs.MonitoredAgents(lngPos2).Agent Then
                                cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.recRequestLockStatus, _
                                        ptrBuff, _
                                        .Agent.AgentConnect.AgentId.TargetGUID, _
                                        Nothing, _
                                        0, _
                                        "", 0, 0, "", lngLen)
                            End If
                        End If
                    End If

                End With
            Next

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            ' The buffer is freed and the lists unlocked in the Finally, even if a send throws.
            If ptrBuff <> IntPtr.Zero Then
                SPIMsgManager.cSPI.SPI_MemoryFree(ptrBuff)
                ptrBuff = IntPtr.Zero
            End If
            cSyncAsyncMsgs.UnlockLists()
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the current lock user ids to the newly connected agent only. SendLockUsersIdsToJobs
    ''' sends nothing unless that agent has the SyncFiles program id.
    ''' </summary>
    Private Sub cSyncAsyncMsgs_ConnectionAdded(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem) Handles cSyncAsyncMsgs.ConnectionAdded
        Dim ptrTemp As IntPtr
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.cSyncAsyncMsgs_ConnectionAdded")

            Call Me.SendLockUsersIdsToJobs(Agent)

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            If ptrTemp <> IntPtr.Zero Then
                Marshal.FreeHGlobal(ptrTemp) 'Allocated using StringToHGlobalUni
                ptrTemp = IntPtr.Zero
            End If

            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every lock status recorded for the disconnected agent from the lists of all admin
    ''' slots, walking backwards so RemoveAt skips nothing, and marks the affected users for resend.
    ''' Slots with other program ids are left alone.
    ''' </summary>
    Private Sub cSyncAsyncMsgs_ConnectionDropped(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal IsPreview As Boolean) Handles cSyncAsyncMsgs.ConnectionDropped
        Dim lngPos As Integer
        Dim lngPos2 As Integer
        Dim CurrMonitoredAgent As SyncAsyncMsgsLib.SyncAsyncMsgs.MonitoredAgent
        Dim CurrStatus As KeyValuePair(Of String, SyncAsyncMsgsLib.SyncAsyncMsgs.InternalLockStatuses)
        Dim intRtnRoutine As Integer

        'Remove all locks for the agent that sent the dropped connection event.
        Try
            intRtnRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SyncScheduler.cSyncAsyncMsgs_ConnectionDropped")

            For lngPos = 0 To cSyncAsyncMsgs.MonitoredAgents.Count - 1
                If cSyncAsyncMsgs.MonitoredAgents(lngPos) Is Nothing Then
                    Continue For 'Not in use
                Else
                    CurrMonitoredAgent = cSyncAsyncMsgs.MonitoredAgents(lngPos)
                End If

                If CurrMonitoredAgent.Agent.agPgmID = SPICommonLib.SPICommon.AgentPgmIDs.Admin AndAlso _
                        CurrMonitoredAgent.LockUserIds IsNot Nothing AndAlso _
                        CurrMonitoredAgent.LockUserIds.Count > 0 Then
                    'Each monitored agent may have multiple locks pending depending on how many files
                    'it is syncronizing against the safe database. Typically, the list will be clear before
                    'new locks against the same agent are sent so there will normally be only one user.
                    For Each CurrStatus In CurrMonitoredAgent.LockUserIds
                        With CurrStatus.Value
                            If .StatusList Is Nothing Then Continue For
                            For lngPos2 = .StatusList.Count - 1 To 0 Step -1
                                If .StatusList(lngPos2).AgentGuid = Agent.AgentConnect.AgentId.TargetGUID Then
                                    'Remove the status for the agent that disconnected.
                                    CurrStatus.Value.NeedToSend = True
                                    .StatusList.RemoveAt(lngPos2)
                                End If
                            Next
                        End With
                    Next
                End If
            Next

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

End Class
