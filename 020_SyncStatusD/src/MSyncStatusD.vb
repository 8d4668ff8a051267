Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.SyncDBAccess
Imports System.Runtime.InteropServices
Imports SPICommonLib.SPICommon
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports System.ComponentModel
Imports SPIAgentSetLib.SPIAgentSet

''' <summary>
''' Shared state for the status display. Agent events, the timer-driven forms and the shell helper
''' all read and write these fields directly.
''' </summary>
Friend Module MSyncStatusD
    Private Const ModuleName As String = "MSyncStatusD"

    'SyncCommon variables
    Public cSyncCommon As SyncCommonLib.SyncCommon
    Public cSyncDBAccess As SyncDBLib.SyncDBAccess
    Public cAdoNet As SPIDBLib.SPIAdoNet

    'Asynch messages object used to send commands to the real-time agent
    Public WithEvents cSyncAsyncMsgs As SyncAsyncMsgsLib.SyncAsyncMsgs

    'UI form references
    Public frmStatus As DetailDisplay
    ''' <summary>
    ''' Both fields hold the same form type. Incoming agent records and dropped connections are
    ''' routed only to frmStatus.
    ''' </summary>
    Public frmEntStatus As DetailDisplay

    'Program flags
    Public FromPreview As Boolean
    Public ActiveJob As Boolean
    Public g_ViaScheduler As Boolean    'Set if called from SyncScheduler
    Public SchedulerName As String      'Name of scheduler attached to
    Public g_SchedGuid As Guid          'Guid of scheduler attached to
    Public g_SchedAgentAccessName As String 'Agent name as known to schedulr
    Public g_SchedPort As Integer       'Port number of scheduler attached to
    Public g_HaveSharedLocks As Boolean 'Set if SS has granted shared locks
    Public PermissionsReceived As Boolean
    ''' <summary>
    ''' The zero Date value means no start job is outstanding. cSyncAsyncMsgs_MainThreadCallback
    ''' resets it to that value.
    ''' </summary>
    Public StartJobSent As Date = #12:00:00 AM#    'Used to prevent sending start job multiple times
    Public LastPingTime As Date = #12:00:00 AM# 'Used to queue up ping command

    ''' <summary>
    ''' The group list is fetched once and cached in the Static variable. If GetUserGroups returns
    ''' an empty string, the cache stays empty and the next read queries again.
    ''' </summary>
    Public ReadOnly Property SecurityUserGroups() As String
        Get
            Static strGroups As String
            Dim cSecurity As SyncObjSecurityLib.SyncObjSecurity

            If Len(strGroups) = 0 Then
                cSecurity = New SyncObjSecurityLib.SyncObjSecurity(cSPI, cSyncCommon)
                strGroups = cSecurity.GetUserGroups()
            End If

            Return strGroups
        End Get
    End Property
    'Database filename for support of JET montioring
    Public JetDBName As String
    Public SQLDBName As String
    Public SQLDBServer As String
    Public WrapTracingOn As Boolean
    Public AgentTracingOn As Boolean
    ''' <summary>
    ''' 512 and 1024 below are initial capacities only. The builders grow as text is appended.
    ''' </summary>
    Public g_StartCmdOperands As New Text.StringBuilder(512)

    'Help navigator topic ID
    Public Const HelpNavigator_TopicId As Integer = 15

    'Current active job data
    Public JobAgentGUID As Guid
    Public JobName As String = ""
    Public JobServerName As String
    Public JobAgentPort As Integer
    Public g_JobAgentAccessName As String
    Public JobCurrentFolder As String
    Public JobActiveActions As Integer
    Public JobQueuedActions As Integer
    Public JobCounts As AgentMsg_Counters
    Public JobBytesCopied As Long
    Public JobBytesTransmitted As Long
    Public JobStartTime As Date
    Public JobDuration As TimeSpan
    Public JobPctComplete As Short
    Public StatusLine1 As String
    Public StatusLine2 As String
    Public JobSecurityFlags As Integer
    Public JobExecId As Integer
    Public JobType As SyncObjectTypes
    Public CurRelationId As Integer
    Public StepName As String
    Public StepNumber As Integer
    Public NumSteps As Integer
    ''' <summary>
    ''' The values are powers of two so they can be combined with Or and tested with And, e.g.
    ''' FileCopyStats Or LockedFiles = 3.
    ''' </summary>
    Public Enum RecordSourceFlags As Integer
        FileCopyStats = 1
        LockedFiles = 2
        BlockLevelCopy = 4
    End Enum

    'Variables to queue up commands going to the asynch engine
    Private AsyncCommands() As String

    Public QueuedEventList As New Text.StringBuilder(1024)
    Public QueuedRetryList As New Text.StringBuilder(1024)

    Public Enum SyncCancelChoices As Integer
        IgnoreRequest = 0
        CancelSkipStep = 2
        CancelSkipJob = 3
    End Enum

    ''' <summary>
    ''' For a UI culture of "de" this gives AppPath &amp; "de\" &amp; ProductName &amp; ".de.chm".
    ''' If that file is absent it gives AppPath &amp; ProductName &amp; ".chm". AppPath is
    ''' concatenated without a separator, so it must end with one.
    ''' </summary>
    Public Sub SetHelpNamespace()
        Dim strISOLanguage As String

        'Establish the help namespace to be used (determines user's server runtime language)
        strISOLanguage = System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.ToLower
        cSyncCommon.HelpNamespace = AppPath & strISOLanguage & "\" & cSPI.ProductName & "." & strISOLanguage & ".chm"
        'Check for existence of namespace; if not found use default
        If Not IO.File.Exists(cSyncCommon.HelpNamespace) Then cSyncCommon.HelpNamespace = AppPath & cSPI.ProductName & ".chm"
    End Sub

    ''' <summary>
    ''' Parameters is ByRef, so the caller's string comes back with the database options appended. A
    ''' Jet file name takes precedence over SQL settings. If neither is set, nothing is launched.
    ''' </summary>
    Public Sub ShowJobLog(Optional ByRef Parameters As String = "")

        Dim strProgName As String
        Dim strCmdText As String
        Dim intTrace As Integer

        intTrace = cSPI.SPI_RoutinePush("MSyncStatusD.ShowJobLog", -2)

        Try
            'Compute the name of the base module
            strProgName = "Sync"
            ' Any other program name uses its first four characters, e.g. "AbcdXyz" runs
            ' AbcdLog.exe.
            If cSPI.SPI_ProgramName <> "EvriNor" Then
                strProgName = Left(cSPI.SPI_ProgramName, 4)
            End If
            'Build a command line and execute it
            strCmdText = AppPath & strProgName & "Log.exe"

            If Len(JetDBName) > 0 Then
                If IO.File.Exists(JetDBName) Then
                    Parameters = Parameters & " /J""" & JetDBName & """ "
                    AsyncShell(strCmdText & " " & Parameters)
                Else
                    cSPI.SPIMsgBox(SPI_Msg(4382) & String.Format(SPI_Msg(4383), JetDBName), MsgBoxStyle.OkOnly, SPI_Msg(4384), MsgBoxResult.Cancel)
                End If
            ElseIf Len(SQLDBName) > 0 Then
                Parameters = Parameters & " /D""" & SQLDBName & """ /I""" & SQLDBServer & """ "
                AsyncShell(strCmdText & " " & Parameters)
            End If

        Catch e As Exception
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, True)
        Finally
            cSPI.SPI_RoutinePop(intTrace)

        End Try
    End Sub

    ''' <summary>
    ''' The command is queued under the module lock and a new thread is started for each call. Each
    ''' thread removes exactly one entry, so the queue drains once all threads have run.
    ''' </summary>
    Public Sub AsyncShell(ByVal CmdText As String)
        Try
            'Save the operands in module variables
            cSPI.cSPILog.InsertMsg("AsyncShell is queuing " & CmdText, True, True)
            SyncLock GetType(MSyncStatusD)
                ' ReDim to -1 creates an empty array whose UBound is -1, so the next line grows it
                ' to one element.
                If AsyncCommands Is Nothing Then ReDim AsyncCommands(-1)
                ReDim Preserve AsyncCommands(UBound(AsyncCommands) + 1)
                AsyncCommands(UBound(AsyncCommands)) = CmdText
            End SyncLock
            'create a thread in which to call
            Dim pShell As New Threading.Thread(AddressOf ThreadShell)
            pShell.Name = cSPI.SPI_GetFileFromPath(System.Windows.Forms.Application.ExecutablePath) & "-ThreadShell"
            pShell.Start()
            'go on with this thread; we'll start the other one
        Catch e As Exception
            cSyncCommon.DebugNotify(e, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The newest entry is taken, so with overlapping calls a thread may run a command queued by a
    ''' different caller.
    ''' </summary>
    Private Sub ThreadShell()
        Dim CmdText As String
        Try
            'Extract this command from the queue
            SyncLock GetType(MSyncStatusD)
                'Get the last element in the table, then trim it off the table
                CmdText = AsyncCommands(UBound(AsyncCommands))
                ReDim Preserve AsyncCommands(UBound(AsyncCommands) - 1)
            End SyncLock
            'Invoke the shell
            Shell(CmdText, AppWinStyle.NormalFocus, False, -1)
        Catch e As Exception
            cSPI.SPI_DebugNotify(e, SPI_Msg(2873), MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cSyncAsyncMsgs_AsyncEventRecord(Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal BlkPrefix As AgentMsgBlockPrefix, ByVal RecPrefix As AgentMsgRecordPrefix, ByVal ptrRec As IntPtr) Handles cSyncAsyncMsgs.AsyncEventRecord
        Dim intTrace As Integer

        Try
            intTrace = cSPI.SPI_RoutinePush("MSyncStatusD.cSyncAsyncMsgs_AsyncEventRecord", -2)

            ' Only records from the file agent and the scheduler are handled. Records from any
            ' other application are logged and dropped.
            Select Case BlkPrefix.MsgApp
                Case cSyncCommon.ProgIdSyncFiles
                    'Record from SyncFiles
                    frmStatus.ProcessStatusUpdate(ptrRec, BlkPrefix, RecPrefix, Agent)
                Case cSyncCommon.ProgIdScheduler
                    'Message from SyncScheduler; see if it identifies our assigned agent
                    frmStatus.ProcessSchedUpdate(ptrRec, BlkPrefix, RecPrefix, Agent)
                Case Else
                    cSPI.cSPILog.InsertMsg("Asynchronous event received from unrecognized application was ignored. MsgApp=" & BlkPrefix.MsgApp & ", MsgVersion=" & BlkPrefix.MsgVersion, True, True)
            End Select

        Catch ex As Exception
            cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", ex)

        Finally
            cSPI.SPI_RoutinePop(intTrace)

        End Try
    End Sub


    Private Sub cSyncAsyncMsgs_ConnectionDropped(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal IsPreview As Boolean) Handles cSyncAsyncMsgs.ConnectionDropped
        ' Drops of scheduler connections are not passed to the form.
        If Agent.agPgmID = cSyncCommon.ProgIdSyncFiles Then
            frmStatus.AgentDropped(Agent)
        End If
    End Sub

    Friend Sub cSyncAsyncMsgs_MainThreadCallback()
        StartJobSent = #12:00:00 AM#
    End Sub

End Module
