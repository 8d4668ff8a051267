' Runs a fixed sequence of command actions: clearing license counters, adding default security,
' starting services, launching or cancelling sync jobs through a scheduler agent, copying agent
' files to another server, and stopping services. For a job action, the code finds a scheduler
' agent in the AgentLogons table, attaches to it, sends Connect and then a Shell or CancelJob
' record, and waits on MyEvent. The async message handlers set MyEvent after writing the reply
' into CmdResponse and ResponseMsg. FirstFile and FindNextElement share a module-level cursor over
' the agent's find buffer. cAdoNet is created on demand and closed by each routine.
Imports SyncDBLib.DBTables
Imports SyncDBLib.SyncDBAccess
Imports SPICommonLib.SPICommon
Imports SPICommonLib.SPIException
Imports System.Text
Imports System.Runtime.InteropServices
Imports SPIAgentSetLib
Imports QuaroTo
Imports SyncAsyncMsgsLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports System.ServiceProcess
Imports System.IO
Imports Microsoft.Win32

Module MSyncCmd
    Private Const ModuleName As String = "MSyncCmd" '''' Used for SPI_Err handling
    Friend cSyncCommon As SyncCommonLib.SyncCommon
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
    ''' <summary>
    ''' Shared helper objects used by every routine. cAdoNet is created lazily by the job routines
    ''' and may be Nothing between them, so Main's cleanup checks it before closing.
    ''' </summary>
    Friend cAdoNet As SPIDBLib.SPIAdoNet

    ''' <summary>
    ''' Cursor over the find buffer the agent returns. m_ptrFindMember is the next unread member,
    ''' m_ptrFindBufferEnd is one past its last byte, and m_ReleasePtr is the buffer start, whose
    ''' SPI_FIND_DATA header holds BufSize. Only FirstFile and FindNextElement use them, so only one
    ''' folder listing can be in progress at a time.
    ''' </summary>
    Private m_ptrFindMember, m_ptrFindBufferEnd, m_ReleasePtr As IntPtr

    ''' <summary>
    ''' Buffer size passed by reference to the agent's find calls and reused unchanged for each
    ''' following call.
    ''' </summary>
    Private m_FindBuffSize As Integer
    ''' <summary>
    ''' When non-empty, Main passes it to AddDefaultSecurity, which accepts "?", a braced GUID with
    ''' an optional date, "SPI", or a numeric key.
    ''' </summary>
    Public m_SecurityAddKey As String = ""

    Friend WithEvents AgentSet As SPIAgentSetLib.SPIAgentSet '''' SPI_AgentSet object
    Friend WithEvents ServerSet As QuaroTo.SPIServerSet '''' SPI_ServerSet object

    Friend WithEvents cSyncAsyncMsgs As SyncAsyncMsgs '''' Customized messages
    ''' <summary>
    ''' Precedence among these names differs by routine. DesignatedScheduler checks schedule,
    ''' monitor, then relation; FindRunningJob checks relation first; LaunchJobViaSched and
    ''' StopRunningJob check monitor first. If more than one is set, the lookup and the message text
    ''' can refer to different objects.
    ''' </summary>
    Friend m_RelationName As String
    Friend m_ScheduleName As String
    Friend m_MonitorName As String
    ''' <summary>
    ''' Machine name given to the ServiceController in ServicesStart and ServicesStop.
    ''' </summary>
    Friend m_ServiceServer As String
    ''' <summary>
    ''' Computer of the preferred scheduler. DesignatedScheduler fills it from the schedule row and
    ''' replaces it with the fallback agent's computer when it falls back.
    ''' </summary>
    Friend m_SchedServer As String

    ''' <summary>
    ''' Last command reply. The async handlers write it, and LaunchJobViaSched and StopRunningJob
    ''' read it once MyEvent is signalled.
    ''' </summary>
    Private CmdResponse As AgentMsg_CmdProcessed
    ''' <summary>
    ''' Text that came with the last CmdProcessedStatus record. It is cleared on Disconnect and on a
    ''' dropped connection.
    ''' </summary>
    Private ResponseMsg As String
    Private HiddenThread As System.Threading.Thread
    Private HiddenHandle As IntPtr
    Private Const WM_CLOSE As Integer = &H10

    Friend paramTrace As Boolean
    Friend paramTraceWrap As Boolean
    ''' <summary>
    ''' Pause in seconds, multiplied by 1000 before SPI_Sleep, so 5 gives a 5000 ms wait. Zero or a
    ''' negative value skips the pause.
    ''' </summary>
    Friend parmWaitSeconds As Integer
    ''' <summary>
    ''' Manual-reset event: it stays signalled until Reset. Each sender therefore resets it before
    ''' sending, so a signal left from an earlier reply is not taken as the new one.
    ''' </summary>
    Private MyEvent As New System.Threading.ManualResetEvent(False)
    ''' <summary>
    ''' Re-entry guard for the async handlers. A record or drop that arrives while it is True is
    ''' discarded, not queued.
    ''' </summary>
    Private BusyWithMessages As Boolean = False
    Friend m_UpdateAgent As Boolean
    ''' <summary>
    ''' Action switches read by Main. Start and stop are each either-or, with All taking priority
    ''' over Job, but a start and a stop can both run in one invocation, start first.
    ''' </summary>
    Friend m_StartJob As Boolean = False
    Friend m_StartAll As Boolean = False
    Friend m_StopJob As Boolean = False
    Friend m_StopAll As Boolean = False
    Friend m_ServicesStart As Boolean = False
    Friend m_ServicesStop As Boolean = False
    Friend m_ClearKey As String = ""
    Friend m_UpdateSourceAgent As String = ""
    Friend m_UpdateDestAgent As String = ""

    Private Declare Sub CopyMemorySPIAsyncInfo Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As SPIAgentItem.SPIAsyncInfo, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgBlockPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsgBlockPrefix, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgRecordPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsg_Connect Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsg_Connect, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsg_Shell Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsg_Shell, ByVal Length As Integer)
    ''' <summary>
    ''' Length is in bytes. With LPWStr marshalling, a caller passing character count times two
    ''' copies the UTF-16 text without its terminator.
    ''' </summary>
    Private Declare Sub CopyMemoryString Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsg_SecurityUser Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsg_SecurityUser, ByVal Length As Integer)
    Public Declare Function PostMessageAsNum Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    <Flags()> _
    Private Enum MoveFileOptions As Integer '''' Allow combinations 
        MOVEFILE_REPLACE_EXISTING = &H1
        MOVEFILE_COPY_ALLOWED = &H2
        MOVEFILE_DELAY_UNTIL_REBOOT = &H4
        MOVEFILE_WRITE_THROUGH = &H8
    End Enum
    ''' <summary>
    ''' Keys each member by cFileName using the default string comparer. Names therefore match
    ''' case-sensitively, and adding a second member with the same name throws ArgumentException.
    ''' </summary>
    Private Class FileDataCollection '' Required to make collection KeyedCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, SPIAgentItem.SPI_FIND_DATA_MEMBER)
        Protected Overrides Function GetKeyForItem(ByVal item As SPIAgentItem.SPI_FIND_DATA_MEMBER) As String
            Return item.cFileName
        End Function
    End Class

    ' Start of the program
    Sub Main()
        Dim AppInit As New SyncCmd.AppInitialize '''' Handles initialization and termination
        Try
            ' Product defaults come first. If a particular executable exists in AppPath, the
            ' product name and id switch, which later decides the Options.xml folder and the
            ' scheduler service name.
            cSPI = New SPICommonLib.SPICommon("EvriNor", ProductIds.SyncAll, SPI_ProductVersion(), SPI_AssemblyVersion(), False, AgentPgmIDs.SyncNT)
            If File.Exists(AppPath & "MigratePro.exe") Then
                cSPI.ProductName = "MigratePro"
                cSPI.SPI_ProductId = ProductIds.MigratePro
            End If
            ' The process and thread id in the prefix keeps log files from concurrent runs apart.
            cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId & " SyncCmd"
            If Not AppInit.AppInit() Then Exit Sub '''' Perform the initialization of the agent, set routine & global errors if it fails
            ' Actions run in a fixed order: counters, security, service start, job start, job
            ' stop, agent update, service stop. Each one is skipped unless its key or switch is
            ' set.
            If Len(m_ClearKey) > 0 Then '''' If Clear module specified, execute it here
                ClearSerialCounters(m_ClearKey)
            End If
            If Len(m_SecurityAddKey) > 0 Then '''' If security module specified, execute it here
                AddDefaultSecurity(m_SecurityAddKey)
            End If
            If m_ServicesStart Then
                ServicesStart()
            End If
            If m_StartAll Then
                StartAllMonitors()
            ElseIf m_StartJob Then
                ' For a start the pause comes before the scheduler lookup; for a stop it comes
                ' after the cancel request.
                If parmWaitSeconds > 0 Then cSPI.SPI_Sleep(parmWaitSeconds * 1000)  '''' Wait if /W was specified
                ' Nothing here means no scheduler could be reached during the 30-second lookup, so
                ' nothing is sent.
                Dim SchedAgent As SPIAgentItem = DesignatedScheduler()
                If Not SchedAgent Is Nothing Then
                    Threading.Thread.Sleep(1000)
                    ' SendConnect only logs a failure, so the launch request is still attempted
                    ' after a failed connect.
                    SendConnect(SchedAgent) '''' Send a Connect message for the Scheduler Agent
                    LaunchJobViaSched(SchedAgent) '''' Find Scheduler Agent, tell it to launch job, and wait for response
                End If
            End If
            If m_StopAll Then
                StopAllJobs() '''' Stop all currently running sync jobs
            ElseIf m_StopJob Then
                ' The agent is located by the job's ExecId, not by the scheduler preference used
                ' for starting.
                Dim SchedAgent As SPIAgentItem = FindRunningJob()
                If Not SchedAgent Is Nothing Then
                    Threading.Thread.Sleep(1000)
                    SendConnect(SchedAgent) '''' Send a Connect message for the Scheduler Agent
                    StopRunningJob(SchedAgent, "") '''' Find Scheduler Agent, tell it to kill job, and wait for response
                End If
                If parmWaitSeconds > 0 Then cSPI.SPI_Sleep(parmWaitSeconds * 1000)  '''' Wait if /W was specified
            End If
            If m_UpdateAgent Then
                UpdateAgentService()
            End If
            If m_ServicesStop Then
                ServicesStop()
            End If

        Catch ex As Exception
            ' Any exception skips the remaining actions. The error is attached and shown as
            ' critical before cleanup runs.
            SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)
        Finally

            If Not cSyncAsyncMsgs Is Nothing Then
                cSyncAsyncMsgs.Dispose()
                cSyncAsyncMsgs = Nothing
            End If
            ' Set before the agent objects are disposed, so async handlers that still fire return
            ' at once: both handlers check this flag.
            cSPI.SPI_TerminateProgram = True

            If Not AgentSet Is Nothing Then '''' Free SPIAgentSet object
                AgentSet.Dispose()
                AgentSet = Nothing
            End If
            If Not ServerSet Is Nothing Then '''' Free ServerSet object
                ServerSet.Dispose()
                ServerSet = Nothing
            End If
            ' Releases the AgentLogons adapter that the job routines initialise.
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.AgentLogons)

            cSyncCommon.Dispose()
            cSyncCommon = Nothing
            If Not cAdoNet Is Nothing Then
                cAdoNet.CloseDB()
                cAdoNet.Dispose()
                cAdoNet = Nothing
            End If
            If Not HiddenThread Is Nothing Then
                HiddenThread.Abort()
                HiddenThread = Nothing
            End If
            If Not AppInit Is Nothing Then
                AppInit = Nothing
            End If
            cSPI.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sends CancelJob to every scheduler agent listed in AgentLogons, reusing an existing
    ''' attachment or attaching anew. An agent that cannot be attached is logged and skipped.
    ''' JobCount counts requests sent, not confirmed stops, and Finally logs it even when an
    ''' exception is rethrown to Main.
    ''' </summary>
    Private Sub StopAllJobs()
        Dim RoutineId As Integer
        Dim JobCount As Integer
        Dim SchedAgent As SPIAgentSetLib.SPIAgentItem
        Dim OutGuid As System.Guid
        Dim AgentGuid As System.Guid
        Dim AgentLogonRow As SyncDBLib.DBTables.AgentLogonsRow
        Dim ConnectFailure As Exception
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.StopAllJobs", -2)
            ' Created on first use. Finally sets it back to Nothing, so the next routine builds a
            ' fresh object.
            If cAdoNet Is Nothing Then '''' Create a new SPI_AdoNet object
                cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
                cAdoNet.SaveConnectionInfo() '''' Save Current Connection Information
            End If
            With cAdoNet
                .OpenDatabase("") '''' Open the Database
            End With
            ' With constraints off, a single table can be filled without its related tables,
            ' avoiding foreign-key or unique-key failures.
            cSyncDBAccess.Tables.EnforceConstraints = False
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons, True)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)
            For Each AgentLogonRow In cSyncDBAccess.Tables.AgentLogons.Rows
                ' Here scheduler rows are picked by AgentPgmIDs.SyncSched in code, whereas the
                ' other lookups filter on cSyncCommon.ProgIdScheduler with Select.
                If AgentLogonRow.AgentPgmID = AgentPgmIDs.SyncSched Then
                    AgentGuid = New System.Guid(AgentLogonRow.AgentGUID)
                    SchedAgent = AgentSet.FindAgentByGUID(AgentGuid)
                    If SchedAgent Is Nothing Then
                        SchedAgent = AgentSet.AttachAgent(AgentLogonRow.Computer, AgentLogonRow.AgentIPAddr, _
                                                AgentLogonRow.AgentPort, 0, AgentGuid, OutGuid, True)
                        ' A non-empty OutGuid from AttachAgent counts as failure, and the returned
                        ' item is discarded.
                        If Not SchedAgent Is Nothing AndAlso OutGuid <> Guid.Empty Then SchedAgent = Nothing
                        If SchedAgent Is Nothing Then cSPI.cSPILog.InsertMsg( _
                            String.Format(SPI_Msg(3984), AgentLogonRow.AgentIPAddr & "on " & AgentLogonRow.Computer) _
                            & SPI_Msg(3364), True, True)
                    End If
                    If SchedAgent Is Nothing Then Continue For
                    Threading.Thread.Sleep(1000)
                    SendConnect(SchedAgent) '''' Send a Connect message for the Scheduler Agent
                    ' The row's GUID text is passed so StopRunningJob has a label when no monitor,
                    ' schedule or relation name is set.
                    StopRunningJob(SchedAgent, AgentLogonRow.AgentGUID)
                    JobCount += 1
                End If
            Next
            If parmWaitSeconds > 0 Then cSPI.SPI_Sleep(parmWaitSeconds * 1000)  '''' Wait if /W was specified
        Catch ConnectFailure
            SPI_AssertErrAttach(ConnectFailure)
            Throw
        Finally
            ' The single-line If runs both statements only when cAdoNet exists. The job count is
            ' logged in Finally even after an exception.
            If Not cAdoNet Is Nothing Then cAdoNet.CloseDB() : cAdoNet = Nothing
            cSPI.cSPILog.InsertMsg(String.Format("{0} jobs stopped. ", JobCount), True, True)
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub
    ''' <summary>
    ''' For each monitor-type schedule, finds and attaches a scheduler agent, then sends Connect and
    ''' a launch request with m_MonitorName set to that schedule's name. A schedule that names a
    ''' server waits for that computer only when its SPI_SchedDesignated bit is clear; otherwise any
    ''' running scheduler is used.
    ''' </summary>
    Private Sub StartAllMonitors()
        Dim RoutineId As Integer
        Dim JobCount As Integer
        Dim LookupTimeout As DateTime
        Dim SchedAgent As SPIAgentSetLib.SPIAgentItem
        Dim OutGuid As System.Guid
        Dim AgentGuid As System.Guid
        Dim AgentLogonRow As SyncDBLib.DBTables.AgentLogonsRow
        Dim AgentLogonRows() As SyncDBLib.DBTables.AgentLogonsRow
        Dim AgentLogonRow1 As SyncDBLib.DBTables.AgentLogonsRow
        Dim ScheduleRow As SyncDBLib.DBTables.SchedulesRow
        Dim ConnectFailure As Exception
        Dim TimeoutMsg As String
        Dim SchedulerRequired As Boolean
        Dim WorkDateTime As Date
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.StartAllMonitors", -2)
            If parmWaitSeconds > 0 Then cSPI.SPI_Sleep(parmWaitSeconds * 1000)  '''' Wait if /W was specified
            If cAdoNet Is Nothing Then '''' Create a new SPI_AdoNet object
                cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
                cAdoNet.SaveConnectionInfo() '''' Save Current Connection Information
            End If
            With cAdoNet
                .OpenDatabase("") '''' Open the Database
            End With
            cSyncDBAccess.Tables.EnforceConstraints = False
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons, True)
            WorkDateTime = DateTime.UtcNow
            ' The 30-second deadline is set once for all monitors, not per schedule. Once it
            ' passes, each remaining monitor reaches the timeout branch on its first pass and is
            ' skipped after a message.
            LookupTimeout = WorkDateTime.AddSeconds(30)
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Schedules, True)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Schedules)
            For Each ScheduleRow In cSyncDBAccess.Tables.Schedules.Rows
                If ScheduleRow.ScheduleType = SyncObjType.SyncMon Then
                    SchedAgent = Nothing '''' Initialize the agent object.
                    ' A non-zero Len counts as True. Example: SchedServer "SRV1" with the bit
                    ' clear requires SRV1; with the bit set, or with an empty name, any scheduler
                    ' will do.
                    If Len(ScheduleRow.SchedServer) Then '''' If a specific agent is to be used
                        SchedulerRequired = (ScheduleRow.Flags And ScheduleItemFlags.SPI_SchedDesignated) = 0
                    Else
                        SchedulerRequired = False
                    End If
                    TimeoutMsg = ""

                    Do While True '''' Find a scheduling agent to use 
                        If DateTime.UtcNow > LookupTimeout Then '''' If timeout period up 
                            ' Shows the reason recorded by the last failed pass, then leaves
                            ' SchedAgent as the last attempt left it.
                            cSPI.SPIMsgBox(TimeoutMsg, , , MsgBoxResult.Cancel)
                            Exit Do
                        End If
                        ' Refilled on every pass, so schedulers that log on during the wait are
                        ' found.
                        cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)
                        ' Only scheduler rows with a non-empty GUID are candidates, since the GUID
                        ' text is parsed into a Guid below.
                        AgentLogonRows = CType(cSyncDBAccess.Tables.AgentLogons.Select( _
                            "AgentPgmID = " & cSyncCommon.ProgIdScheduler & " and AgentGUID <> ''", "", DataViewRowState.CurrentRows), SyncDBLib.DBTables.AgentLogonsRow())
                        AgentLogonRow = Nothing
                        If Len(ScheduleRow.SchedServer) > 0 Then '''' Look for the desired agent
                            For Each AgentLogonRow1 In AgentLogonRows
                                ' Computer names match without regard to case.
                                If StrComp(AgentLogonRow1.Computer, ScheduleRow.SchedServer, CompareMethod.Text) = 0 Then
                                    AgentLogonRow = AgentLogonRow1
                                    Exit For
                                End If
                            Next
                            If SchedulerRequired AndAlso AgentLogonRow Is Nothing Then
                                TimeoutMsg = String.Format(SPI_Msg(3982), ScheduleRow.ScheduleName) & _
                                String.Format(SPI_Msg(3361), ScheduleRow.SchedServer)
                                cSPI.SPI_Sleep(5000)
                                Continue Do
                            End If
                        End If
                        If AgentLogonRow Is Nothing Then '''' Look for one that is running
                            If AgentLogonRows.Length > 0 Then '''' At least one scheduler agent is running on workstation server
                                AgentLogonRow = AgentLogonRows(0)
                                ' The fallback computer is written into the in-memory schedule
                                ' row, so later passes for this schedule look for that same
                                ' computer first.
                                ScheduleRow.SchedServer = AgentLogonRows(0).Computer
                            Else
                                TimeoutMsg = String.Format(SPI_Msg(3982), ScheduleRow.ScheduleName) & SPI_Msg(3362)
                                cSPI.SPI_Sleep(5000)
                                Continue Do
                            End If
                        End If
                        AgentGuid = New System.Guid(AgentLogonRow.AgentGUID)
                        SchedAgent = AgentSet.FindAgentByGUID(AgentGuid)
                        If Not SchedAgent Is Nothing Then Exit Do '''' See if we are already logged onto this agent
                        SchedAgent = AgentSet.AttachAgent(AgentLogonRow.Computer, AgentLogonRow.AgentIPAddr, AgentLogonRow.AgentPort, 0, AgentGuid, OutGuid, True)
                        ' AttachAgent can return an item that is not attached; only an attached
                        ' one ends the search.
                        If Not SchedAgent Is Nothing AndAlso SchedAgent.Attached Then Exit Do

                        TimeoutMsg = String.Format(SPI_Msg(3982), ScheduleRow.ScheduleName) & SPI_Msg(3983)
                        ' Retries every five seconds, so about six passes fit before the 30-second
                        ' deadline.
                        cSPI.SPI_Sleep(5000)
                    Loop '' Find scheduler in ReadReady state
                    If SchedAgent Is Nothing Then
                        Continue For
                    End If
                    SendConnect(SchedAgent) '''' Send a Connect message for the Scheduler Agent
                    ' LaunchJobViaSched takes the job name from m_MonitorName, so it is set before
                    ' the call. It keeps the last monitor's name afterwards.
                    m_MonitorName = ScheduleRow.ScheduleName
                    LaunchJobViaSched(SchedAgent) '''' Find Scheduler Agent, tell it to launch job, and wait for response
                    JobCount += 1
                End If
            Next
        Catch ConnectFailure
            SPI_AssertErrAttach(ConnectFailure)
            Throw
        Finally
            If Not cAdoNet Is Nothing Then cAdoNet.CloseDB() : cAdoNet = Nothing
            cSPI.cSPILog.InsertMsg(String.Format("{0} jobs started. ", JobCount), True, True)
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Picks and attaches the scheduler agent for the job named by the options, retrying every five
    ''' seconds for up to 30 seconds and showing the last reason on timeout. Errors are shown, not
    ''' thrown. The result is the agent that ended the loop or, after a timeout, whatever the last
    ''' attempt left, possibly Nothing.
    ''' </summary>
    Private Function DesignatedScheduler() As SPIAgentItem
        Dim AgentLogonRows() As AgentLogonsRow = Nothing
        Dim WorkSchedName As String = ""
        Dim SchedulerRequired As Boolean
        Dim DesignatedAgent As SPIAgentItem = Nothing
        Dim LookupTimeout As DateTime
        Dim AgentLogonRow As AgentLogonsRow
        Dim RoutineId As Integer
        Dim SchedServerFound As Boolean
        Dim AgentGuid As Guid
        Dim OutGuid As Guid
        Dim ConnectFailure As Exception
        Dim TimeoutMsg As String
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.DesignatedScheduler", -2)
            If cAdoNet Is Nothing Then '''' Create a new SPI_AdoNet object
                cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
                cAdoNet.SaveConnectionInfo() '''' Save Current Connection Information
            End If
            With cAdoNet
                .OpenDatabase("") '''' Open the Database
            End With
            cSyncDBAccess.Tables.EnforceConstraints = False
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.DesktopFolders, False)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Schedules, True)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Schedules)
            If Len(m_ScheduleName) > 0 Then
                WorkSchedName = m_ScheduleName
                ' Single quotes are doubled for the DataTable filter: a name A'B becomes 'A''B'.
                Dim Schedules() As SyncDBLib.DBTables.SchedulesRow = CType(cSyncDBAccess.Tables.Schedules. _
                                Select("ScheduleName = '" & m_ScheduleName.Replace("'", "''") & "'"), SyncDBLib.DBTables.SchedulesRow())
                ' Both assignments are inside the single-line If, so neither runs when no schedule
                ' matches. m_SchedServer then keeps its previous value and SchedulerRequired stays
                ' False.
                If Schedules.Length > 0 Then m_SchedServer = Schedules(0).SchedServer : SchedulerRequired = Len(m_SchedServer) <> 0 AndAlso _
                    (Schedules(0).Flags And ScheduleItemFlags.SPI_SchedDesignated) = 0
            ElseIf Len(m_MonitorName) > 0 Then
                WorkSchedName = m_MonitorName '''' Initialize the name for possible error message
                Dim Schedules() As SyncDBLib.DBTables.SchedulesRow = CType(cSyncDBAccess.Tables.Schedules. _
                                Select("ScheduleName = '" & m_MonitorName.Replace("'", "''") & "'"), SyncDBLib.DBTables.SchedulesRow())
                If Schedules.Length > 0 Then m_SchedServer = Schedules(0).SchedServer : SchedulerRequired = Len(m_SchedServer) <> 0 AndAlso _
                    (Schedules(0).Flags And ScheduleItemFlags.SPI_SchedDesignated) = 0
            ElseIf Len(m_RelationName) > 0 Then
                WorkSchedName = m_RelationName '''' Initialize the name for possible error message
                ' A relation has no schedule row, so no server is preferred and any scheduler is
                ' accepted.
                m_SchedServer = ""
                SchedulerRequired = False
            End If
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons, True)
            LookupTimeout = DateTime.UtcNow.AddSeconds(30)
            TimeoutMsg = ""
            Do While True '''' Find a scheduling agent to use 
                If DateTime.UtcNow > LookupTimeout Then
                    cSPI.SPIMsgBox(TimeoutMsg, , , MsgBoxResult.Cancel)
                    Exit Do
                End If
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)
                ' The empty-string concatenation yields the filter AgentGUID <> '', the same
                ' filter as in StartAllMonitors.
                AgentLogonRows = CType(cSyncDBAccess.Tables.AgentLogons. _
                    Select("AgentPgmID = " & cSyncCommon.ProgIdScheduler & " and AgentGUID <> '" & "" & "'", "", DataViewRowState.CurrentRows), SyncDBLib.DBTables.AgentLogonsRow())
                AgentLogonRow = Nothing
                SchedServerFound = False
                If Len(m_SchedServer) > 0 Then '''' Look for the desired agent
                    ' On a match, Exit For leaves AgentLogonRow on the matching row, which the
                    ' attach code below uses.
                    For Each AgentLogonRow In AgentLogonRows
                        If StrComp(AgentLogonRow.Computer, m_SchedServer, CompareMethod.Text) = 0 Then
                            SchedServerFound = True
                            Exit For
                        End If
                    Next
                    If SchedulerRequired AndAlso Not SchedServerFound Then
                        TimeoutMsg = String.Format(SPI_Msg(3982), WorkSchedName) & String.Format(SPI_Msg(3361), m_SchedServer)
                        cSPI.SPI_Sleep(5000)
                        Continue Do
                    End If
                End If
                ' Covers both the case with no preference and a preferred server that is absent
                ' but not required. The first scheduler row is used, and its computer replaces
                ' m_SchedServer.
                If Not SchedServerFound Then '''' Look for one that is running
                    If AgentLogonRows.Length > 0 Then '''' At least one scheduler agent is running on workstation server
                        AgentLogonRow = AgentLogonRows(0)
                        m_SchedServer = AgentLogonRows(0).Computer
                    Else
                        TimeoutMsg = String.Format(SPI_Msg(3982), WorkSchedName) & SPI_Msg(3362)
                        cSPI.SPI_Sleep(5000)
                        Continue Do
                    End If
                End If
                AgentGuid = New Guid(AgentLogonRow.AgentGUID)
                ' An agent already attached under this GUID is reused without attaching again.
                DesignatedAgent = AgentSet.FindAgentByGUID(AgentGuid)
                If Not DesignatedAgent Is Nothing Then '''' See if we are already logged onto this agent
                    Exit Do
                End If
                DesignatedAgent = AgentSet.AttachAgent(AgentLogonRow.Computer, AgentLogonRow.AgentIPAddr, _
                            AgentLogonRow.AgentPort, 0, AgentGuid, OutGuid, True)
                If Not DesignatedAgent Is Nothing AndAlso DesignatedAgent.Attached Then Exit Do
                TimeoutMsg = String.Format(SPI_Msg(3982), WorkSchedName) & SPI_Msg(3983)
                cSPI.SPI_Sleep(5000)
            Loop '' Find scheduler in ReadReady state
        Catch ConnectFailure
            SPI_AssertErrAttach(ConnectFailure)
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)
        Finally
            ' Only CloseDB here. cAdoNet is kept, and LaunchJobViaSched later reads its IsJet flag
            ' and database location from it.
            cAdoNet.CloseDB()
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
        Return DesignatedAgent
    End Function

    ''' <summary>
    ''' Finds the one agent logged on with the ExecId of the named running job and attaches to it.
    ''' ExecId comes from RelationRoots.BusyExecId for a relation, otherwise from Schedules.ExecId,
    ''' and 0 means not running. Zero or several matching logon rows give a message and return
    ''' Nothing. Errors are shown, not thrown.
    ''' </summary>
    Private Function FindRunningJob() As SPIAgentItem
        Dim AgentLogonRows() As AgentLogonsRow = Nothing
        Dim AgentLogonRow As AgentLogonsRow = Nothing
        Dim ExecID As Integer
        Dim RoutineId As Integer
        Dim AgentGguid As Guid
        Dim ProcessAgent As SPIAgentItem = Nothing
        Dim WorkSchedName As String = ""
        Dim GuidOut As Guid
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.FindRunningJob", -2)
            If cAdoNet Is Nothing Then '''' Create a new SPI_AdoNet object
                cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
                cAdoNet.SaveConnectionInfo() '''' Save Current Connection Information
            End If
            With cAdoNet
                .OpenDatabase("") '''' Open the Database
            End With
            cSyncDBAccess.Tables.EnforceConstraints = False
            If Len(m_RelationName) > 0 Then
                WorkSchedName = m_RelationName '''' Initialize the name for possible error message
                cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRoots, True)
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRoots)
                Dim RelationRoots() As SyncDBLib.DBTables.RelationRootsRow = CType(cSyncDBAccess.Tables.RelationRoots. _
                                Select("RelationName = '" & WorkSchedName.Replace("'", "''") & "'"), SyncDBLib.DBTables.RelationRootsRow())
                If RelationRoots.Length > 0 Then ExecID = RelationRoots(0).BusyExecId
            Else
                ' With no schedule or monitor name, WorkSchedName stays empty and the filter
                ' matches only a schedule with an empty name.
                If Len(m_ScheduleName) > 0 Then
                    WorkSchedName = m_ScheduleName
                ElseIf Len(m_MonitorName) > 0 Then
                    WorkSchedName = m_MonitorName
                End If
                cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Schedules, True)
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Schedules)
                Dim Schedules() As SyncDBLib.DBTables.SchedulesRow = CType(cSyncDBAccess.Tables.Schedules. _
                                Select("ScheduleName = '" & WorkSchedName.Replace("'", "''") & "'"), SyncDBLib.DBTables.SchedulesRow())
                If Schedules.Length > 0 Then ExecID = Schedules(0).ExecId
            End If
            ' Exit Try jumps to Finally, so the database is still closed and Nothing is returned.
            If ExecID = 0 Then
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3363), WorkSchedName) + SPI_Msg(3364), , , MsgBoxResult.Cancel)
                Exit Try
            End If
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons, True)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)
            ' The filter is on ExecId alone, not on program id, so any agent row carrying that id
            ' counts.
            AgentLogonRows = CType(cSyncDBAccess.Tables.AgentLogons. _
                Select("ExecId = " & ExecID, "", DataViewRowState.CurrentRows), SyncDBLib.DBTables.AgentLogonsRow())
            If AgentLogonRows.Length > 0 Then '''' At least one scheduler agent is running on workstation server
                ' Two or more rows with the same ExecId are refused rather than picking one.
                If AgentLogonRows.Length = 1 Then
                    AgentLogonRow = AgentLogonRows(0)
                Else
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3365), WorkSchedName), , , MsgBoxResult.Cancel)
                    Exit Try
                End If
            Else
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3984), WorkSchedName) + SPI_Msg(3364), , , MsgBoxResult.Cancel)
                Exit Try
            End If
            AgentGguid = New Guid(AgentLogonRow.AgentGUID)
            ProcessAgent = AgentSet.FindAgentByGUID(AgentGguid)
            If ProcessAgent Is Nothing Then '''' See if we are already logged onto this agent
                ProcessAgent = AgentSet.AttachAgent(AgentLogonRow.Computer, AgentLogonRow.AgentIPAddr, _
                            AgentLogonRow.AgentPort, 0, AgentGguid, GuidOut, True)
                ' As in StopAllJobs, a non-empty returned GUID counts as failure.
                If Not ProcessAgent Is Nothing AndAlso GuidOut <> Guid.Empty Then ProcessAgent = Nothing
                If ProcessAgent Is Nothing Then cSPI.SPIMsgBox(String.Format(SPI_Msg(3984), WorkSchedName) _
                    + SPI_Msg(3364), , , MsgBoxResult.Cancel)
            End If
        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cAdoNet.CloseDB()
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
        Return ProcessAgent
    End Function

    ''' <summary>
    ''' Builds a command line for the job and sends it to SchedAgent as a Shell record for program
    ''' id ProgIdSyncFiles, then waits up to 60 seconds for the reply. Returns True only when a
    ''' reply arrives with Success set. It needs cAdoNet to exist, because the database location is
    ''' read from it, and it relies on cSyncAsyncMsgs being connected by SendConnect.
    ''' </summary>
    Public Function LaunchJobViaSched(ByVal SchedAgent As SPIAgentItem) As Boolean
        Dim Parms As New Text.StringBuilder
        Dim WorkMessage As String = ""
        Dim ObjName As String = ""
        Dim AdjUserAccount As String
        Dim ShellParms As SyncAsyncMsgs.AgentMsg_Shell
        Dim RoutineId As Integer
        Dim ptrShellParms As IntPtr
        Dim ptrOperands As IntPtr
        RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.LaunchJobViaSched", -2)
        Try
            LaunchJobViaSched = False

            WorkMessage = SPI_Msg(3367) '''' Gathering job information
            ' Example for a monitor on SQL Server: /C"PC1" /U"user1" /M"Mon A" /I"SQL1"
            ' /D"SyncDB", preceded by /Q when silent. Without /Q the text starts with a space.
            If cSPI.NoUserInterface Then '''' If designated to be silent
                Parms.Append("/Q")
            End If
            Parms.Append(" /C""" & cSPI.SPI_GetComputerName & """")
            Parms.Append(" /U""" & cSPI.SPI_GetLogonId & """")
            If Len(m_MonitorName) > 0 Then
                Parms.Append(" /M""")
                Parms.Append(m_MonitorName & """")
                ObjName = "Monitor """ & m_MonitorName & """"
            ElseIf Len(m_ScheduleName) > 0 Then
                Parms.Append(" /S""")
                Parms.Append(m_ScheduleName & """")
                ObjName = "Schedule """ & m_ScheduleName & """"
            ElseIf Len(m_RelationName) > 0 Then
                Parms.Append(" /R""")
                Parms.Append(m_RelationName & """")
                ObjName = "Relation """ & m_RelationName & """"
            End If
            ' A Jet database passes its file path; any other database passes server and database
            ' names.
            If cAdoNet.IsJet Then '''' If Jet database
                Parms.Append(" /J""")
                Parms.Append(cAdoNet.DatabasePath & """")
            Else
                Parms.Append(" /I""")
                Parms.Append(cAdoNet.SQLServerName & """")
                Parms.Append(" /D""")
                Parms.Append(cAdoNet.DatabaseName & """")
            End If
            WorkMessage = SPI_Msg(3369)
            AdjUserAccount = cSPI.SPI_GetLogonId
            ShellParms.AgentPgmId = cSyncCommon.ProgIdSyncFiles
            ShellParms.Flags = 0
            ' Byte count of the UTF-16 operands without a terminator: a 40-character command line
            ' gives 80.
            ShellParms.LenCmdOperands = Len(Parms.ToString) * 2
            ' One block holds the fixed structure followed directly by the operand text. Its total
            ' size is also the length given to ASyncMsgSend.
            ptrShellParms = cSPI.SPI_MemoryAllocate(Marshal.SizeOf(ShellParms) + ShellParms.LenCmdOperands)
            ' fDeleteOld is False because the block is newly allocated and holds no earlier
            ' structure.
            Marshal.StructureToPtr(ShellParms, ptrShellParms, False)
            ' The operands start immediately after the structure.
            ptrOperands = New IntPtr(ptrShellParms.ToInt64 + Marshal.SizeOf(ShellParms))
            CopyMemoryString(ptrOperands, Parms.ToString, Len(Parms.ToString) * 2)
            WorkMessage = SPI_Msg(3370)

            ' Reset happens before the send, so a signal left from an earlier reply cannot end
            ' this wait.
            MyEvent.Reset()

            cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.Shell, ptrShellParms, , _
                                SchedAgent, , , 0, 0, , Marshal.SizeOf(ShellParms) + ShellParms.LenCmdOperands)
            ' The wait ends on a CmdProcessedStatus record, a Disconnect record (a refusal) or a
            ' dropped connection, which sets Success to True. Sixty seconds with none of these is
            ' reported as no response.
            If MyEvent.WaitOne(60000, False) Then
                ' CmdResponse and ResponseMsg were written by the handler that set MyEvent.
                If CmdResponse.Success Then
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3866), ObjName, SchedAgent.AgentName), , , MsgBoxResult.Cancel)
                    LaunchJobViaSched = True
                Else
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3927) & SPI_Msg(3928), ObjName, SchedAgent.AgentName, ResponseMsg), , , MsgBoxResult.Cancel)
                End If
            Else
                ' A timeout shows a no-response message and the function keeps its False result.
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3929) & SPI_Msg(3930), ObjName), , , MsgBoxResult.Cancel)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSyncCommon.DebugNotify(WorkMessage & " ErrNum = " & cSPI.SPIErr_Number & ", Err Description = " & cSPI.SPIErr_Description)
        Finally
            ' Freed on every path. The check skips the free when allocation never happened.
            If ptrShellParms <> IntPtr.Zero Then cSPI.SPI_MemoryFree(ptrShellParms) : ptrShellParms = IntPtr.Zero
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Function

    ''' <summary>
    ''' Sends CancelJob addressed to the job agent's target GUID and waits up to 60 seconds for the
    ''' reply, which the same handlers deliver. AgentGuid only labels the messages and is replaced
    ''' by any monitor, schedule or relation name that is set.
    ''' </summary>
    Public Sub StopRunningJob(ByVal JobAgent As SPIAgentItem, ByVal AgentGuid As String)
        Dim ObjName As String = ""
        Dim RoutineId As Integer
        RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.StopRunningJob", -2)
        Try
            If Len(AgentGuid) > 0 Then ObjName = "AgentGuid=" & AgentGuid.ToString
            If Len(m_MonitorName) > 0 Then
                ObjName = "Monitor """ & m_MonitorName & """"
            ElseIf Len(m_ScheduleName) > 0 Then
                ObjName = "Schedule """ & m_ScheduleName & """"
            ElseIf Len(m_RelationName) > 0 Then
                ObjName = "Relation """ & m_RelationName & """"
            End If
            ' Reset before the send so an earlier signal cannot satisfy this wait.
            MyEvent.Reset()
            ' A failed send is only logged, and no wait follows.
            If Not cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.CancelJob, , JobAgent.AgentConnect.AgentId.TargetGUID, , , , , , , 0) Then '''' Cancel the sync job
                cSPI.cSPILog.InsertMsg("Error sending cancel job request.", True, True)
            Else
                If MyEvent.WaitOne(60000, False) Then
                    If CmdResponse.Success Then
                        cSPI.SPIMsgBox(String.Format(SPI_Msg(3867), ObjName, JobAgent.AgentName), , , MsgBoxResult.Cancel)
                    Else
                        cSPI.SPIMsgBox(String.Format(SPI_Msg(3931) & SPI_Msg(3928), ObjName, JobAgent.AgentName, ResponseMsg), , , MsgBoxResult.Cancel)
                    End If
                Else
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3932) & SPI_Msg(3930), ObjName, JobAgent.AgentName), , , MsgBoxResult.Cancel)
                End If
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            ' The agent name and braced target GUID are included so the failing agent can be
            ' identified.
            cSyncCommon.DebugNotify(SPI_Msg(3371) & "[" & JobAgent.AgentName & "] " & JobAgent.AgentConnect.AgentId.TargetGUID.ToString("B") _
                & ". " & SPI_Msg(3372) & cSPI.SPIErr_Number & SPI_Msg(3373) & cSPI.SPIErr_Description)

        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Checks ClearKey against a code derived from Options.xml. On a match it stores that code
    ''' back, shows the active license and rewrites the file. A non-numeric key or a mismatch shows
    ''' a message, and a missing Options.xml does nothing.
    ''' </summary>
    Private Sub ClearSerialCounters(ByVal ClearKey As String)
        Dim IdleCount As Integer
        Dim OptionFile As String
        Dim XmlDataSet As System.Data.DataTable
        Dim FoundRow As System.Data.DataRow
        Dim KeyCode As Integer
        Dim cLicense As SyncLicenseLib.SyncLicense
        Try
            IdleCount = cSPI.SPI_RoutinePush("MSyncCmd.ClearSerialCounters", -2)

            If Not IsNumeric(ClearKey) Then
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3981), ClearKey), , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            ' The options file lives under the shared data folder, in a subfolder named after the
            ' product, which Main may have switched.
            OptionFile = cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName & "\Options.xml"
            If File.Exists(OptionFile) Then
                XmlDataSet = New DataTable("Options") '''' Create a datatable to hold the XML options
                With XmlDataSet
                    .Columns.Add("MaxWarnErrors", GetType(Integer)) '''' Create the columns
                    .Columns.Add("MaxSevereErrors", GetType(Integer))
                    .Columns.Add("UITraceFolder", GetType(String))
                    .Columns.Add("TraceUserInterface", GetType(Boolean))
                    .Columns.Add("ProductId", GetType(Integer))
                    .Columns.Add("Register5", GetType(String))
                    .Columns.Add("Register7", GetType(Integer))
                    ' Keying by ProductId lets Rows.Find(0) fetch the row for product id 0.
                    .PrimaryKey = New DataColumn() {.Columns("ProductId")} '''' Alter the primary key
                    .ReadXml(OptionFile) '''' Read in the XML formatted options
                    FoundRow = .Rows.Find(0)
                    ' Starting value used when there is no row or Register7 is empty.
                    KeyCode = 387265
                    If Not FoundRow Is Nothing Then
                        If Not IsDBNull(FoundRow("Register7")) Then
                            KeyCode = CType(FoundRow("Register7"), Integer)
                            ' Example: Register7 = 123456 gives 246912 plus Mid("123456", 3, 3) =
                            ' 345, so KeyCode = 247257. A Register7 of fewer than three digits
                            ' makes Mid return an empty string, and converting that throws, which
                            ' the Catch reports.
                            KeyCode = KeyCode * 2 + CType(Mid(KeyCode.ToString, 3, 3), Integer)
                        End If
                    Else
                        ' Without a row for product 0, one is added so Register7 can be written
                        ' below.
                        FoundRow = .NewRow
                        FoundRow("ProductId") = 0
                        .Rows.Add(FoundRow)
                    End If

                    If CType(ClearKey, Integer) <> KeyCode Then
                        cSPI.SPIMsgBox(String.Format(SPI_Msg(3981), ClearKey), , , MsgBoxResult.Cancel)
                        Exit Sub
                    End If
                    ' Storing the accepted code means the next required key derives from it. With
                    ' 247257 stored, the next is 494514 + 725 = 495239.
                    FoundRow("Register7") = KeyCode
                    cAdoNet.CloseDB()
                    cLicense = New SyncLicenseLib.SyncLicense(cSPI, cSyncCommon, AgentSet)
                    cLicense.DisplayActive()
                    cLicense.Dispose()
                    cLicense = Nothing
                    ' AcceptChanges, then WriteXml with the schema, saves the table including the
                    ' updated Register7.
                    .AcceptChanges()
                    .WriteXml(OptionFile, System.Data.XmlWriteMode.WriteSchema)
                End With
                XmlDataSet.Dispose()
                XmlDataSet = Nothing
                cSPI.SPIMsgBox(SPI_Msg(3868), , , MsgBoxResult.Cancel)
            End If

        Catch ex As Exception
            ' Failures, including a bad conversion or an unreadable file, are reported as critical
            ' and not rethrown.
            cSyncCommon.DebugNotify(ex,,MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(IdleCount)
        End Try
    End Sub

    ''' <summary>
    ''' Validates Key and, when accepted, inserts default security records and verifies them. "?"
    ''' shows and copies the database GUID. A key starting with "{" generates and copies the key for
    ''' that GUID and an optional date. Any other key must match one computed from the database
    ''' GUID, except "SPI", which skips the match.
    ''' </summary>
    Private Sub AddDefaultSecurity(ByVal Key As String)
        Dim IdleCount As Integer
        Dim GuidValue As Guid
        Dim GuidString As String
        Dim TodayDate As Date = Date.Today
        Dim SyncObjSecurity As SyncObjSecurityLib.SyncObjSecurity = _
            New SyncObjSecurityLib.SyncObjSecurity(cSPI, cSyncCommon)
        Dim RetKey As Integer

        Dim ByteAr() As Byte
        Dim R1 As UInt32
        Dim R2 As UInt16
        Dim R3 As UInt16
        Dim R4 As UInt64

        Try
            IdleCount = cSPI.SPI_RoutinePush("MSyncCmd.AddDefaultSecurity", -2)
            ' Key generation and the key "SPI", in any case, require membership in the named group.
            If String.Equals(Key, "SPI", StringComparison.OrdinalIgnoreCase) OrElse Key.StartsWith("{") Then
                ' Group names are lower-cased so the membership test ignores case.
                Dim Groups As String = SyncObjSecurity.GetUserGroups.ToLower
                If Groups.IndexOf("spi-intranet/evrinor tech") < 0 Then
                    cSPI.SPIMsgBox(SPI_Msg(3749), , , MsgBoxResult.Cancel)
                    Exit Sub
                End If
            End If

            If Key = "?" Then
                GuidString = cSyncCommon.GetDatabaseGUID
                Clipboard.SetText(GuidString)
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3750), GuidString) & SPI_Msg(3751) & SPI_Msg(3752), , , MsgBoxResult.Cancel)
                Exit Sub
            ElseIf Key.StartsWith("{") Then
                ' In the {guid}date form, the text before the first } plus the } is the GUID. Any
                ' text after it must parse as a date, which then replaces today's date.
                Dim KeyParts() As String = Split(Key, "}")
                GuidString = KeyParts(0) + "}"
                If KeyParts.Length > 1 AndAlso Len(KeyParts(1)) > 0 Then
                    If Not IsDate(KeyParts(1)) Then
                        cSPI.SPIMsgBox(KeyParts(1) & SPI_Msg(3753), , , MsgBoxResult.Cancel)
                        Exit Sub
                    End If
                    TodayDate = CType(KeyParts(1), DateTime)
                End If
            Else
                GuidString = cSyncCommon.GetDatabaseGUID
            End If
            ' A malformed GUID string makes New Guid throw FormatException, which the Catch
            ' reports.
            GuidValue = New Guid(GuidString)
            ByteAr = GuidValue.ToByteArray
            ' ToByteArray bytes are assembled little-endian: R1 from bytes 0 to 3, R2 from 4 and
            ' 5, R3 from 6 and 7, and R4 from 8 to 15.
            R1 = ByteAr(0) Or CUInt(ByteAr(1)) << 8 Or CUInt(ByteAr(2)) << (2 * 8) Or CUInt(ByteAr(3)) << (3 * 8)
            R2 = CType(ByteAr(4), UInt16) Or CType(ByteAr(5), UInt16) << 8
            R3 = CType(ByteAr(6), UInt16) Or CType(ByteAr(7), UInt16) << 8
            R4 = ByteAr(8) Or CULng(ByteAr(9)) << 8 Or CULng(ByteAr(10)) << (2 * 8) _
                Or CULng(ByteAr(11)) << (3 * 8) Or CULng(ByteAr(12)) << (4 * 8) Or CULng(ByteAr(13)) << (5 * 8) Or CULng(ByteAr(14)) << (6 * 8) _
                Or CULng(ByteAr(15)) << (7 * 8)
            ' Combines date terms with the GUID-derived values, using integer division (\)
            ' evaluated left to right. The loop below repeats the same expression, and the two
            ' must stay identical or valid keys will not match.
            RetKey = TodayDate.Year * TodayDate.Day * 1017 \ TodayDate.Month \ _
                ((TodayDate.Month + TodayDate.Day) Mod 7 + 13) - 213 + _
                Convert.ToInt32(System.Math.Abs(R4) Mod 5773) + CInt(Math.Abs(R1) Mod 458926) - Math.Abs(R2) - Math.Abs(R3) * TodayDate.Month + TodayDate.Day Mod 13

            ' In generate mode, the key is copied and shown without touching the database.
            If Key.StartsWith("{") Then
                Clipboard.SetText(CStr(RetKey))
                cSPI.SPIMsgBox(SPI_Msg(3754) & CStr(RetKey) & vbCrLf & SPI_Msg(3752), , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            Dim Direction As Integer
            ' Each pass compares the current key, then steps back one day and recomputes. Pass 1
            ' tests today and pass 7 tests six days back. The key computed after pass 7 is never
            ' compared: Direction ends at 8 and the key is rejected.
            For Direction = 1 To 7
                If CStr(RetKey) = Key Then Exit For
                ' "SPI" in any case exits on the first pass; group membership was already checked
                ' above.
                If Key.ToLower = "spi" Then Exit For
                TodayDate = TodayDate.AddDays(-1)
                RetKey = TodayDate.Year * TodayDate.Day * 1017 \ TodayDate.Month \ _
                    ((TodayDate.Month + TodayDate.Day) Mod 7 + 13) - 213 + _
                    Convert.ToInt32(System.Math.Abs(R4) Mod 5773) + CInt(Math.Abs(R1) Mod 458926) - Math.Abs(R2) - Math.Abs(R3) * TodayDate.Month + TodayDate.Day Mod 13
            Next
            If Direction > 7 Then
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3755), Key), , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            ' The Security table is filled first so the insertion and verification work against
            ' current rows.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Security, True)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Security)
            SyncObjSecurity.AddDefaultSecurity() '''' Do the insertion
            SyncObjSecurity.VerifySecurityRecords() '''' Clean up the database

            cSPI.SPIMsgBox(SPI_Msg(3756), , , MsgBoxResult.Cancel)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex,,MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(IdleCount)
        End Try
    End Sub
    ''' <summary>
    ''' Copies an agent's files from a source server into the Updates folder of a destination agent,
    ''' asks the destination to update its service, then reconnects and compares versions. The
    ''' source is the named server, or the local one if none is named; the destination is added to
    ''' ServerSet by name. A file is copied when it is absent at the destination, newer by more than
    ''' four seconds, or a different size.
    ''' </summary>
    Private Sub UpdateAgentService()
        Dim TempPath As String = ""
        Dim SourceFiles As New FileDataCollection
        Dim DestFiles As New FileDataCollection
        Dim SourceAgent As SPIAgentItem = Nothing
        Dim DestAgent As SPIAgentItem = Nothing
        Dim SourcePath As String = ""
        Dim SourceServerName As String = ""
        Dim DestServerName As String = ""
        Dim DestServer As SPIServerItem
        Dim SourceServer As SPIServerItem
        Dim DestFileData As SPIAgentItem.SPI_FIND_DATA_MEMBER
        Dim DestNextFile As SPIAgentItem.SPI_FIND_DATA_MEMBER
        Dim SourceFile As SPIAgentItem.SPI_FIND_DATA_MEMBER
        Dim FileRequest As SPIAgentItem.SPI_FILE_REQUEST2
        Dim ConnectSucceeded As Boolean
        Dim RoutineId As Integer
        Dim AgentInfo As SPIAgentItem.SPI_AGENT_INFO
        Dim AttachedAgentGuid As Guid

        Try
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.UpdateAgentService", -2)
            ' A non-zero Len counts as True, meaning a source name was given.
            If Len(m_UpdateSourceAgent) Then '''' If a source agent was specified
                SourceServer = ServerSet.FindServer(m_UpdateSourceAgent)
                SourceServerName = m_UpdateSourceAgent
            Else
                SourceServer = ServerSet.LocalServer
                SourceServerName = SourceServer.ServerName
            End If
            If SourceServer Is Nothing Then
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3933), SourceServerName), , , MsgBoxResult.Cancel)
                Exit Sub
            End If

            AgentSet.LocalAgent.SPIAgent_SetBlocksize(AgentSet.SPIAgent_MaxDataBuffer) '''' Set the local block size.

            cSPI.cSPILog.InsertMsg("Connecting to source agent.")
            With SourceServer '''' Attach the source server
                SourceAgent = AgentSet.AttachAgent(.ServerName, .AgentAccessName, .PortNumber, .ServerId, Guid.Empty, AttachedAgentGuid, True, .AgentReg1, .AgentReg2, -1, Nothing)
            End With
            If SourceAgent Is Nothing Then
                cSPI.SPIMsgBox(SPI_Msg(3934) & cSPI.SPIErr_Description, , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            AgentSet.ConnectAgentToSession(SourceAgent, ConnectSucceeded, , True)
            If Not SourceAgent.LoggedOntoAgent Then
                cSPI.SPIMsgBox(SPI_Msg(3934) & cSPI.SPIErr_Description, , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            ' A remote source reports its folder through GetAgentInfo. For the local source, the
            ' folder comes from the agent service's ImagePath in the registry.
            If Not SourceServer Is ServerSet.LocalServer Then
                cSPI.cSPILog.InsertMsg(String.Format("Destination agent level {0}", SourceAgent.DLL_Version))
                AgentInfo = Nothing
                SourceAgent.SPIAgent_GetAgentInfo(AgentInfo)
                ' SourcePath holds the folder that files are read from on SourceAgent.
                ' Surrounding spaces and quotes in the reported path are removed.
                SourcePath = AgentInfo.AgentPath.Trim.Trim(Chr(34))
            Else
                ' Example: an ImagePath of "C:\Agent\agent.exe" gives C:\Agent\ once the quotes
                ' are trimmed and the file name is removed.
                Dim Val1 As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\System\CurrentControlSet\Services\SPIAgent6", "ImagePath", Nothing)
                If Not Val1 Is Nothing Then
                    SourcePath = Path.GetDirectoryName(Val1.ToString.Trim.Trim(Chr(34))) & "\"
                Else
                    cSPI.SPIMsgBox(SPI_Msg(3935), , , MsgBoxResult.Cancel)
                    Exit Sub
                End If
            End If
            ' Guarantees a trailing backslash, since file names are appended directly to
            ' SourcePath.
            SourcePath = cSPI.SPI_BackslashAtEnd(SourcePath)
            SourceAgent.CanSend = True
            Dim JobFlags As Integer
            DestServer = ServerSet.AddServer(m_UpdateDestAgent, "", "", Nothing, Nothing, False, 0, True)
            DestServerName = m_UpdateDestAgent
            If DestServer Is Nothing Then
                cSPI.SPIMsgBox(String.Format(SPI_Msg(3938), DestServerName), , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            cSPI.cSPILog.InsertMsg("Connecting to destination agent.")
            With DestServer '''' Attach the destination server
                DestAgent = AgentSet.AttachAgent(.ServerName, .AgentAccessName, .PortNumber, .ServerId, Guid.Empty, AttachedAgentGuid, True, .AgentReg1, .AgentReg2, -1, Nothing)
            End With
            If DestAgent Is Nothing Then
                cSPI.SPIMsgBox(SPI_Msg(3939) & cSPI.SPIErr_Description, , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            AgentSet.ConnectAgentToSession(DestAgent, ConnectSucceeded, , True)
            If Not DestAgent.LoggedOntoAgent Then
                cSPI.SPIMsgBox(SPI_Msg(3939) & cSPI.SPIErr_Description, , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            cSPI.cSPILog.InsertMsg(String.Format("Destination agent level {0}", DestAgent.DLL_Version))
            AgentInfo = Nothing
            DestAgent.SPIAgent_GetAgentInfo(AgentInfo)
            ' Updates\ is appended directly to AgentPath, and file names are later appended to
            ' TempPath.
            TempPath = AgentInfo.AgentPath & "Updates\"

            If Not SourceAgent.SPIAgent_DirExists(SourcePath) Then
                cSPI.SPIMsgBox(SPI_Msg(3941), , , MsgBoxResult.Cancel)
                Exit Sub
            End If
            If Not DestAgent.SPIAgent_DirExists(TempPath) Then
                If Not DestAgent.SPIAgent_CreateDirectory(TempPath, , JobFlags) Then
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3942), TempPath), , , MsgBoxResult.Cancel)
                    Exit Sub
                End If
            End If
            ' Listings use the shared find cursor, so the source listing is completed before the
            ' destination listing starts.
            SourceFile = FirstFile(SourcePath, SourceAgent)
            ' An empty cFileName is the end marker returned by FirstFile and FindNextElement.
            If Len(SourceFile.cFileName) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(3943), , , MsgBoxResult.Cancel)
                Exit Sub
            End If

            cSPI.cSPILog.InsertMsg("Enumerating source folder", True, True)
            Do While Len(SourceFile.cFileName)
                SourceFiles.Add(SourceFile)
                SourceFile = FindNextElement(SourceAgent)
            Loop

            DestNextFile = FirstFile(TempPath, DestAgent)
            ' An empty destination folder only shows a message; every source file is then copied.
            If Len(DestNextFile.cFileName) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(3944), , , MsgBoxResult.Cancel)
            End If

            cSPI.cSPILog.InsertMsg("Enumerating destination folder", True, True)
            Do While Len(DestNextFile.cFileName)
                DestFiles.Add(DestNextFile)
                DestNextFile = FindNextElement(DestAgent)
            Loop
            For Each SourceFile In SourceFiles
                ' Log, temporary and batch files, and any directory, are skipped. The And with the
                ' Directory attribute gives a non-zero Integer, which counts as True.
                If SourceFile.cFileName.EndsWith(".log", StringComparison.OrdinalIgnoreCase) OrElse _
                SourceFile.cFileName.EndsWith(".spi_log", StringComparison.OrdinalIgnoreCase) OrElse _
                SourceFile.cFileName.EndsWith(".tmp", StringComparison.OrdinalIgnoreCase) OrElse _
                SourceFile.cFileName.EndsWith(".bat", StringComparison.OrdinalIgnoreCase) OrElse _
                (SourceFile.dwFileAttributes And FileAttributes.Directory) Then

                    cSPI.cSPILog.InsertMsg("Bypassing file " & SourceFile.cFileName & ".")
                    Continue For
                End If
                Dim DoCopy As Boolean = False
                If DestFiles.Contains(SourceFile.cFileName) Then
                    DestFileData = DestFiles(SourceFile.cFileName)
                    ' Write times are compared as raw file times, and the TimeSpan must then
                    ' exceed four seconds. Example: a source at 10:00:06 against a staged file at
                    ' 10:00:00 is 6 s, so the file is copied and GoTo skips the size check. A 3 s
                    ' lead falls through to the size comparison.
                    If SourceFile.ftLastWriteTime > DestFileData.ftLastWriteTime Then
                        Dim TimeDifference As TimeSpan = DateTime.FromFileTime(SourceFile.ftLastWriteTime) - DateTime.FromFileTime(DestFileData.ftLastWriteTime)
                        If TimeDifference.TotalSeconds > 4 Then
                            DoCopy = True
                            GoTo LoopExit
                        End If

                    End If
                    ' Sizes are rebuilt from their high and low parts, and any difference forces a
                    ' copy even when the staged file is newer.
                    Dim SourceFileSize As Long = SPI_IntegersToLong(SourceFile.nFileSizeHigh, SourceFile.nFileSizeLow)
                    Dim StagedFileSize As Long = SPI_IntegersToLong(DestFileData.nFileSizeHigh, DestFileData.nFileSizeLow)
                    If SourceFileSize <> StagedFileSize Then DoCopy = True
                Else
                    DoCopy = True
                End If
LoopExit:
                If DoCopy Then
                    JobFlags = 0 '''' Job control
                    cSPI.cSPILog.InsertMsg("Opening Source file " & SourceFile.cFileName)
                    ' The source file is opened with first argument 0 and the destination with 1,
                    ' and the CloseFile calls below pass the same numbers.
                    FileRequest.CurAttributes = SourceFile.dwFileAttributes
                    FileRequest.CurExtAttributes = 0
                    FileRequest.CurFileSize = SourceFile.nFileSizeLow
                    FileRequest.CurLastWriteTime = SourceFile.ftLastWriteTime
                    FileRequest.Flags = SPIAgentItem.SPI_File_Request_Flags2.DoBlockCRC Or _
                        SPIAgentItem.SPI_File_Request_Flags2.UseFileCRCCache
                    Dim SourceFile1 As IntPtr = SourceAgent.SPIAgent_OpenFile(0, SourceServer.ServerName, SourcePath & SourceFile.cFileName, "", _
                    SPIAgentItem.AccessFlags.genericread, SPIAgentItem.ShareFlags.Read, _
                    SPIAgentItem.CreationFlags.Open_Existing, SPIAgentItem.FileFlags.DeviceTranslation Or SPIAgentItem.FileFlags.BackupRestore, _
                    IntPtr.Zero, SPIAgentItem.SPI_File_Request_Flags.DoCopy, FileRequest, _
                    IntPtr.Zero, , , , , JobFlags)

                    If Not cSPI.SPI_ValidHandle(SourceFile1) Then
                        cSPI.SPI_ErrClear()
                        cSPI.SPI_ErrAttach(, , , , JobFlags)
                        cSPI.SPIMsgBox("Error opening source file " & SourcePath & SourceFile.cFileName _
                            & " - " & cSPI.SPIErr_Description, , , MsgBoxResult.Cancel)
                        Exit Sub
                    End If
                    cSPI.cSPILog.InsertMsg("Opening Destination file " & SourceFile.cFileName)
                    FileRequest.CurAttributes = DestFileData.dwFileAttributes
                    FileRequest.CurExtAttributes = 0
                    FileRequest.CurFileSize = DestFileData.nFileSizeLow
                    FileRequest.CurLastWriteTime = DestFileData.ftLastWriteTime
                    FileRequest.Flags = SPIAgentItem.SPI_File_Request_Flags2.UseFileCRCCache Or _
                        SPIAgentItem.SPI_File_Request_Flags2.DontOpenForBackupRestore
                    ' A non-zero current write time counts as True and adds UseLastWriteTime.
                    If FileRequest.CurLastWriteTime Then FileRequest.Flags = FileRequest.Flags Or SPIAgentItem.SPI_File_Request_Flags2.UseLastWriteTime
                    FileRequest.NewAttributes = 0
                    FileRequest.NewCreationTime = 0
                    FileRequest.NewFileSize = SourceFile.nFileSizeLow
                    ' The copy takes the source write time, so the next run's four-second test
                    ' finds it unchanged.
                    FileRequest.NewLastWriteTime = SourceFile.ftLastWriteTime
                    Dim DestFile As IntPtr = DestAgent.SPIAgent_OpenFile(1, DestServer.ServerName, _
                         TempPath & SourceFile.cFileName, "", _
                    SPIAgentItem.AccessFlags.genericwrite, SPIAgentItem.ShareFlags.None, _
                    SPIAgentItem.CreationFlags.Create_Always, CType(SourceFile.dwFileAttributes Or _
                    SPIAgentItem.FileFlags.BackupRestore, SPIAgentItem.FileFlags), _
                    IntPtr.Zero, SPIAgentItem.SPI_File_Request_Flags.DoCopy Or SPIAgentItem.SPI_File_Request_Flags.LocalFileCache Or _
                    SPIAgentItem.SPI_File_Request_Flags.DestinationFile, _
                    FileRequest, _
                    IntPtr.Zero, , , , , JobFlags)

                    If Not cSPI.SPI_ValidHandle(DestFile) Then
                        cSPI.SPI_ErrClear()
                        cSPI.SPI_ErrAttach(, , , , JobFlags)
                        cSPI.SPIMsgBox("Error opening destination file " & TempPath & SourceFile.cFileName _
                         & " - " & cSPI.SPIErr_Description, , , MsgBoxResult.Cancel)
                        Exit Sub
                    End If
                    ' A single throttle group with zero latency, for the destination's subnet and
                    ' upper-cased server name.
                    Dim atThrottles As New List(Of SPIAgentItem.SPI_THROTTLE_GROUP)
                    Dim ThrottleGroup As New SPIAgentItem.SPI_THROTTLE_GROUP
                    ThrottleGroup.StructLen = Marshal.SizeOf(ThrottleGroup)
                    ThrottleGroup.Latency = 0
                    ThrottleGroup.DestSubnet = DestAgent.Subnet
                    ThrottleGroup.ServerName = DestServer.ServerName.ToUpper
                    atThrottles.Add(ThrottleGroup)
                    Dim pSPIException As SortedList(Of Integer, SPIException) = Nothing
                    SourceAgent.SPIAgent_CopyFile(0, 100, 0, , atThrottles, pSPIException, 0, SourceFile.nFileSizeLow)
                    ' The first exception reported by the copy is thrown, which ends the update
                    ' through the Catch.
                    If Not pSPIException Is Nothing Then Throw pSPIException(0)
                    SourceAgent.SPIAgent_CloseFile(0, False, True, , 0, , 0, , , , , , , , True)

                    DestAgent.SPIAgent_CloseFile(1, False, True, , 0, , 0, , , , , , , , True)
                    AgentSet.LocalAgent.SPIAgent_CloseFiles(0)

                Else
                    cSPI.cSPILog.InsertMsg("File " & SourceFile.cFileName & " matches, not copied.")
                End If
            Next
            ' After all copies, a temporary folder under Updates is removed before the service
            ' update is requested.
            DestAgent.SPIAgent_DeleteDir(TempPath & "~~EvriNor.tmp", JobFlags)
            DestAgent.SPIAgent_UpdateService()
            ' After the update request, the item is marked detached and reconnected after a
            ' 15-second pause. A failed logon afterwards is reported as an error.
            DestAgent.Attached = False
            cSPI.SPI_Sleep(15000)
            cSPI.cSPILog.InsertMsg("Re-connecting to destination agent.")
            AgentSet.ConnectAgentToSession(DestAgent, ConnectSucceeded, , True)
            If Not DestAgent.LoggedOntoAgent Then
                cSPI.SPIMsgBox( _
                    String.Format(SPI_Msg(3949) & SPI_Msg(3950), DestServerName), , , MsgBoxResult.Cancel)
                Exit Sub
            End If

            ' Equal DLL versions count as success; otherwise both levels are shown with a warning.
            If DestAgent.DLL_Version = SourceAgent.DLL_Version Then
                cSPI.SPIMsgBox( _
                    String.Format("Agent {0} has been updated to {1}.", DestServerName, DestAgent.DLL_Version), , , MsgBoxResult.Cancel)
            Else
                cSPI.SPIMsgBox( _
                    String.Format("Agent {0} is now at level {1}.", DestServerName, DestAgent.DLL_Version) + vbCrLf + _
                    String.Format("Source Agent {0} is at level {1}.", SourceServerName, SourceAgent.DLL_Version) + vbCrLf + _
                    "The update may have failed.", , , MsgBoxResult.Cancel)
            End If


        Catch ex As Exception '''' Handle unexpected exceptions
            SPI_AssertNotify(ex,,, MsgBoxStyle.Critical)
            ' On error, any files the source agent has open are closed, and failures during that
            ' close are ignored.
            Try
                If Not SourceAgent Is Nothing Then SourceAgent.SPIAgent_CloseFiles()
            Catch ex1 As Exception

            End Try
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a listing of Directory &amp; SearchString on Agent and returns its first member, or a
    ''' member with an empty cFileName when nothing is found. It sets the shared cursor that
    ''' FindNextElement continues from, so it must be called first, and Directory must end with a
    ''' backslash. Errors are rethrown.
    ''' </summary>
    Private Function FirstFile(ByVal Directory As String, ByVal Agent As SPIAgentItem, Optional ByVal SearchString As String = "*") _
        As SPIAgentItem.SPI_FIND_DATA_MEMBER
        Dim NextFile As SPIAgentItem.SPI_FIND_DATA_MEMBER = Nothing
        Dim RoutineId As Integer
        Dim SPI_FIND_DATA_Ptr As SPIAgentItem.SPI_FIND_DATA
        NextFile.cFileName = ""
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.FirstFile", -2)
            m_ptrFindMember = Agent.SPIAgent_FindFirstFile(Directory & SearchString, m_ReleasePtr, 0, m_FindBuffSize)
            If m_ptrFindMember <> IntPtr.Zero Then
                SPI_FIND_DATA_Ptr = CType(Marshal.PtrToStructure(m_ReleasePtr, _
                    GetType(SPIAgentItem.SPI_FIND_DATA)), SPIAgentItem.SPI_FIND_DATA)

                ' BufSize, taken from the header at the buffer start, marks where the members end.
                m_ptrFindBufferEnd = New IntPtr(m_ReleasePtr.ToInt64 + SPI_FIND_DATA_Ptr.BufSize)
                If m_ptrFindMember <> IntPtr.Zero Then
                    NextFile = FindNextElement(Agent)
                End If
            End If
        Catch ex As Exception '''' Handle unexpected exceptions
            cSPI.SPI_ErrAttach()
            SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
            Throw ex
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
        Return NextFile
    End Function

    ''' <summary>
    ''' Returns the member at the cursor and advances the cursor by that member's StructSize, since
    ''' members vary in length. When the cursor reaches the buffer end, it asks the agent for the
    ''' next buffer. No further buffer, or any error, yields an empty cFileName, which callers treat
    ''' as the end.
    ''' </summary>
    Private Function FindNextElement(ByVal Agent As SPIAgentItem) As SPIAgentItem.SPI_FIND_DATA_MEMBER
        Dim NextElement As SPIAgentItem.SPI_FIND_DATA_MEMBER = Nothing
        Dim RoutineId As Integer
        Dim SPI_FIND_DATA_Ptr As SPIAgentItem.SPI_FIND_DATA
        NextElement.cFileName = ""
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.FindNextElement", -2)
            ' Example: a buffer at 1000 with BufSize 600 ends at 1600. Members of 200, 180 and 220
            ' bytes move the cursor to 1600, so the next call fetches a new buffer.
            If m_ptrFindMember.ToInt64 >= m_ptrFindBufferEnd.ToInt64 Then
                m_ptrFindMember = Agent.SPIAgent_FindNextFile(m_ReleasePtr, m_FindBuffSize)
                SPI_FIND_DATA_Ptr = CType(Marshal.PtrToStructure(m_ReleasePtr, _
                    GetType(SPIAgentItem.SPI_FIND_DATA)), SPIAgentItem.SPI_FIND_DATA)

                m_ptrFindBufferEnd = New IntPtr(m_ReleasePtr.ToInt64 + SPI_FIND_DATA_Ptr.BufSize)
                If m_ptrFindMember = IntPtr.Zero Then
                    Exit Try
                End If
                ' A new buffer that contains no member raises error 1010, which the Catch reports.
                If m_ptrFindMember.ToInt64 >= m_ptrFindBufferEnd.ToInt64 Then Err.Raise(1010, , SPI_Msg(392))
            End If
            NextElement = CType(Marshal.PtrToStructure(m_ptrFindMember, _
                GetType(SPIAgentItem.SPI_FIND_DATA_MEMBER)), SPIAgentItem.SPI_FIND_DATA_MEMBER)
            m_ptrFindMember = New IntPtr(m_ptrFindMember.ToInt64 + NextElement.StructSize)
        Catch ex As Exception '''' Handle unexpected exceptions
            ' Errors are reported and swallowed, so the empty result ends the caller's loop.
            SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
        Return NextElement
    End Function

    ''' <summary>
    ''' Opens the status connection to OtherAgent through cSyncAsyncMsgs, passing the current user's
    ''' groups. A failure is only logged, so callers continue, and the problem surfaces later as a
    ''' failed send or a timed-out wait.
    ''' </summary>
    Private Sub SendConnect(ByVal OtherAgent As SPIAgentItem)
        Dim RoutineId As Integer
        Dim SyncObjSecurity As New SyncObjSecurityLib.SyncObjSecurity(cSPI, cSyncCommon)

        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.SendConnect", -2)
            cSPI.cSPILog.InsertMsg("Other Agent Name = " & OtherAgent.AgentName & ", Other Agent GUID = " & OtherAgent.AgentConnect.AgentId.TargetGUID.ToString("B"), True, True)
            If Not cSyncAsyncMsgs.ConnectToAgentForStatus( _
            OtherAgent.AgentName, OtherAgent.ServerId, OtherAgent.AgentConnect.AgentId.TargetGUID, _
                OtherAgent.AgentConnect.AgentPort, OtherAgent.AgentAccessName, SyncObjSecurity.GetUserGroups) Then
                cSPI.cSPILog.InsertMsg("Unable to connect to agent" & OtherAgent.AgentName, True, True)
                Exit Sub
            End If
        Catch ex As Exception '''' Handle unexpected exceptions
            SPI_AssertErrAttach(ex)
            cSyncCommon.DebugNotify(String.Format(SPI_Msg(3416) _
                & SPI_Msg(3654), cSPI.SPIErr_Number, cSPI.SPIErr_Description))
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Takes no action beyond pushing and popping the routine context.
    ''' </summary>
    Private Sub AgentSet_AgentConnectionLost(ByVal Agent As SPIAgentSetLib.SPIAgentItem) Handles AgentSet.AgentConnectionLost
        Dim RoutineId As Integer
        Try ' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.AgentSet_AgentConnectionLost", -2)

        Catch ex As Exception ' Handle unexpected exceptions
            cSPI.SPI_DebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Merges the event into one SPIException and forwards it to cSyncCommon.LogEvent. When none is
    ''' passed, a new one is built. Otherwise its severity is raised to at least EventSeverity, a
    ''' zero category is filled in, and a non-empty description is appended.
    ''' </summary>
    Private Sub AgentSet_AgentSet_LogEvent(ByVal EventSeverity As SPICommonLib.SPICommon.EventSeverity, ByVal EventCategory As SPICommonLib.SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException) Handles AgentSet.AgentSet_LogEvent
        If SPIException Is Nothing Then
            SPIException = New SPICommonLib.SPIException(cSPI, SPIException, 0, EventDesc, EventSeverity, EventCategory, "")
        Else
            If SPIException.EventSeverity < EventSeverity Then SPIException.EventSeverity = EventSeverity
            If SPIException.EventCategory = 0 Then SPIException.EventCategory = EventCategory
            If Len(EventDesc) > 0 Then SPIException.AddMessage(EventDesc)
        End If
        cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry)
    End Sub

    ''' <summary>
    ''' Same merge as the AgentSet handler, applied to ServerSet events.
    ''' </summary>
    Private Sub ServerSet_ServerSet_LogEvent(ByVal EventSeverity As SPICommonLib.SPICommon.EventSeverity, ByVal EventCategory As SPICommonLib.SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException) Handles ServerSet.ServerSet_LogEvent
        If SPIException Is Nothing Then
            SPIException = New SPICommonLib.SPIException(cSPI, SPIException, 0, EventDesc, EventSeverity, EventCategory, "")
        Else
            If SPIException.EventSeverity < EventSeverity Then SPIException.EventSeverity = EventSeverity
            If SPIException.EventCategory = 0 Then SPIException.EventCategory = EventCategory
            If Len(EventDesc) > 0 Then SPIException.AddMessage(EventDesc)
        End If
        cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry)
    End Sub

    ''' <summary>
    ''' Turns records from the scheduler into the shared reply. CmdProcessedStatus copies the
    ''' structure and its text and signals MyEvent. Disconnect marks failure with no text and
    ''' signals. Connect and ProgressInfo are ignored, and any other type is logged.
    ''' </summary>
    Private Sub cSyncAsyncMsgs_AsyncEvent(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal BlkPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix, ByVal RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal ptrRec As System.IntPtr) Handles cSyncAsyncMsgs.AsyncEventRecord
        If BusyWithMessages Then Exit Sub '''' No reentry

        Dim RoutineId As Integer
        Dim StringPointer As IntPtr
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.cSyncAsyncMsgs_AsyncEvent", -2)
            BusyWithMessages = True '''' No reentry
            ' Exit Sub inside the Try still runs Finally, so the guard is cleared.
            If cSPI.SPI_TerminateProgram Then Exit Sub
            Select Case RecPrefix.RecType
                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.CmdProcessedStatus
                    CmdResponse = CType(Marshal.PtrToStructure(ptrRec, _
                        GetType(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_CmdProcessed)), _
                        SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_CmdProcessed)
                    ' The message text follows the AgentMsg_CmdProcessed structure in the same
                    ' record. MsgLength counts bytes of UTF-16 text with its terminator.
                    StringPointer = New IntPtr(ptrRec.ToInt64 + Marshal.SizeOf(CmdResponse))
                    ' Example: a MsgLength of 12 bytes is six UTF-16 units, five characters plus
                    ' the terminator. A value of 2 or less is just the terminator, so there is no
                    ' text.
                    If CmdResponse.MsgLength > 2 Then
                        ResponseMsg = Marshal.PtrToStringUni(StringPointer, CmdResponse.MsgLength \ 2 - 1)
                    Else
                        ResponseMsg = ""
                    End If
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(CmdResponse.ToString & vbCrLf & "ResponseMsg=" & ResponseMsg)
                    ' Set only after CmdResponse and ResponseMsg are written, so the waiting
                    ' sender reads complete values.
                    MyEvent.Set()
                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.Connect

                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.Disconnect
                    ' Only Success changes; the other CmdResponse fields keep the previous reply's
                    ' values.
                    CmdResponse.Success = False
                    ResponseMsg = ""
                    MyEvent.Set()
                Case SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.ProgressInfo
                Case Else
                    cSPI.cSPILog.InsertMsg("Unrecognized record type for Scheduler received and ignored. AgentMsg_RecType=" & RecPrefix.RecType, True, True)
            End Select
        Catch ex As Exception
            If cSPI.SPI_TerminateProgram Then Exit Sub
            cSyncCommon.DebugNotify(ex,,MsgBoxStyle.Critical)
        Finally
            BusyWithMessages = False '''' No reentry
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Signals the waiting sender with Success True and no text. It is skipped entirely while the
    ''' record handler is busy.
    ''' </summary>
    Private Sub cSyncAsyncMsgs_ConnectionDropped(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal IsPreview As Boolean) Handles cSyncAsyncMsgs.ConnectionDropped
        If BusyWithMessages Then Exit Sub '''' No reentry
        Dim RoutineId As Integer
        Try '''' Set the SPI_Err parms for the current routine.
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.cSyncAsyncMsgs_ConnectionDropped", -2)
            CmdResponse.Success = True
            ResponseMsg = ""
            MyEvent.Set()
        Catch ex As Exception '''' Handle unexpected exceptions
            If cSPI.SPI_TerminateProgram Then Exit Sub
            cSyncCommon.DebugNotify(ex,,MsgBoxStyle.Critical)
        Finally
            BusyWithMessages = False '''' No reentry
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the three services on m_ServiceServer in the order shown, with the scheduler last.
    ''' ServicesStop uses the reverse order. One controller is reused by changing its ServiceName.
    ''' </summary>
    Private Sub ServicesStart()
        Dim RoutineId As Integer
        Dim SchedCtl As ServiceController = Nothing
        Try
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.ServicesStart", -2)
            SchedCtl = New ServiceController
            SchedCtl.MachineName = m_ServiceServer
            ServiceStart("SpiVssSvc", SchedCtl)
            ServiceStart("SPIAgent6", SchedCtl)
            ' The scheduler service name is built from the product name, which Main may have
            ' switched.
            ServiceStart(cSPI.ProductName & "Scheduler", SchedCtl)
        Catch ex As Exception
            SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
        Finally
            If Not SchedCtl Is Nothing Then SchedCtl.Dispose() : SchedCtl = Nothing
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Polls the service until it reports Running. A paused service is continued, a stopped one is
    ''' started, and a start-pending one is checked again every 500 ms. Any other state shows a
    ''' message and polls again. Returns True on reaching Running; an exception returns the default
    ''' False.
    ''' </summary>
    Private Function ServiceStart(ByVal ServiceName As String, ByVal SchedCtl As ServiceController) As Boolean
        Dim Waited As Boolean
        Try
            SchedCtl.ServiceName = ServiceName
            Do While True
                SchedCtl.Refresh()
                If SchedCtl.Status = ServiceControllerStatus.Paused Then
                    SchedCtl.Continue()
                ElseIf SchedCtl.Status = ServiceControllerStatus.Running Then
                    cSPI.cSPILog.InsertMsg(SchedCtl.ServiceName & " service successfully started. ", True, True)
                    Exit Do
                ElseIf SchedCtl.Status = ServiceControllerStatus.StartPending Then
                    cSPI.SPI_Sleep(500)
                ElseIf SchedCtl.Status = ServiceControllerStatus.Stopped Then
                    SchedCtl.Start()
                    Waited = True
                Else
                    cSPI.SPIMsgBox(SchedCtl.ServiceName & " service is in a state that cannot execute a Start command. ", , , MsgBoxResult.Cancel)
                End If
            Loop
            ' An extra 1.5 seconds of settling time, only when this call issued Start.
            If Waited Then cSPI.SPI_Sleep(1500)
            Return True
        Catch ex As System.InvalidOperationException
            cSPI.SPI_ErrAttach(, , True, False, , , , , ex)
            ' Other InvalidOperationException text is only attached to the error state, with no
            ' message box.
            If ex.Message.Contains("Cannot open Service Control Manager") Then
                cSPI.SPIMsgBox(String.Format("Error attempting to start service={0} on {1}", SchedCtl.ServiceName, SchedCtl.MachineName) _
                    & vbNewLine & SPI_ExceptionMessage(ex), , , MsgBoxResult.Cancel)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "Error attempting to start service=" & SchedCtl.ServiceName)
            cSPI.SPIMsgBox(String.Format("Error attempting to start service={0} on {1}", SchedCtl.ServiceName, SchedCtl.MachineName) _
                & vbNewLine & SPI_ExceptionMessage(ex), , , MsgBoxResult.Cancel)
        End Try
    End Function
    ''' <summary>
    ''' Reverse of ServicesStart: the scheduler stops first, then the agent, then the remaining
    ''' service.
    ''' </summary>
    Private Sub ServicesStop()
        Dim RoutineId As Integer
        Dim SchedCtl As ServiceController = Nothing
        Try
            RoutineId = cSPI.SPI_RoutinePush("MSyncCmd.ServicesStop", -2)
            SchedCtl = New ServiceController
            SchedCtl.MachineName = m_ServiceServer
            ServiceStop(cSPI.ProductName & "Scheduler", SchedCtl)
            ServiceStop("SPIAgent6", SchedCtl)
            ServiceStop("SpiVssSvc", SchedCtl)
        Catch ex As Exception
            SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
        Finally
            If Not SchedCtl Is Nothing Then SchedCtl.Dispose() : SchedCtl = Nothing
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Polls until the service reports Stopped. Stop-pending is checked again every 500 ms, and any
    ''' other state, including Running or Paused, gets a Stop call on that pass. Returns True on
    ''' reaching Stopped; an exception returns the default False.
    ''' </summary>
    Private Function ServiceStop(ByVal ServiceName As String, ByVal SchedCtl As ServiceController) As Boolean
        Dim Waited As Boolean
        Try
            SchedCtl.ServiceName = ServiceName
            Do While True
                SchedCtl.Refresh()
                If SchedCtl.Status = ServiceControllerStatus.Stopped Then
                    cSPI.cSPILog.InsertMsg(SchedCtl.ServiceName & " service successfully stopped. ", True, True)
                    Exit Do
                End If
                If SchedCtl.Status = ServiceControllerStatus.StopPending Then
                    cSPI.SPI_Sleep(500)
                Else
                    SchedCtl.Stop()
                    Waited = True
                End If
            Loop
            ' An extra 1.5 seconds of settling time, only when this call issued Stop.
            If Waited Then cSPI.SPI_Sleep(1500)
            Return True
        Catch ex As System.InvalidOperationException
            cSPI.SPI_ErrAttach(, , True, False, , , , , ex)
            If ex.Message.Contains("Cannot open Service Control Manager") Then
                cSPI.SPIMsgBox(String.Format("Error attempting to stop service={0} on {1}", SchedCtl.ServiceName, SchedCtl.MachineName) _
                    & vbNewLine & SPI_ExceptionMessage(ex), , , MsgBoxResult.Cancel)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "Error attempting to stop service=" & SchedCtl.ServiceName)
            cSPI.SPIMsgBox(String.Format("Error attempting to stop service={0} on {1}", SchedCtl.ServiceName, SchedCtl.MachineName) _
                & vbNewLine & SPI_ExceptionMessage(ex), , , MsgBoxResult.Cancel)
        End Try
    End Function


End Module
