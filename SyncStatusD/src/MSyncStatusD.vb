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
    Public frmStatus As Object
    ''' <summary>
    ''' Both fields hold the same form, typed Object so that this module (and the records it takes in)
    ''' also loads where WPF is absent.
    ''' </summary>
    Public frmEntStatus As Object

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
                    ProcessStatusUpdate(ptrRec, BlkPrefix, RecPrefix, Agent)
                Case cSyncCommon.ProgIdScheduler
                    'Message from SyncScheduler; see if it identifies our assigned agent
                    ProcessSchedUpdate(ptrRec, BlkPrefix, RecPrefix, Agent)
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
            AgentDropped(Agent)
        End If
    End Sub

    Friend Sub cSyncAsyncMsgs_MainThreadCallback()
        StartJobSent = #12:00:00 AM#
    End Sub

    ' Used to hold the Cumulative Driver Statistics from the SPIAgent
    Private Structure CumDriverStats
        Dim AgentName As String
        Dim AgentGUID As Guid
        Dim Stats As SPIAgentItem.AgentMsg_DriverStats
    End Structure
    Private m_DriverStats As CumDriverStats

    Friend m_LockStatusDetail As New Threading.Mutex(False)
    Friend m_AsyncTables As New DBStatusDetail       ' Data tables updated from the SyncAsyncMsgs thread.
    Friend m_AsyncLockTables As New DBStatusDetail   ' Holds lock information accessed only by the SyncAsyncMsgs thread.

    Friend m_NumActiveLocks As Integer

    Friend Sub ProcessStatusUpdate(ByVal DataPtr As IntPtr, ByVal BlkPrefix As AgentMsgBlockPrefix, ByVal RecPrefix As AgentMsgRecordPrefix, ByVal Agent As SPIAgentItem)
        Dim lc As New StatusCommunication
        Static g_JobRelList As New Dictionary(Of Integer, String)
        Static g_JobRelMax As Integer = -1
        Dim ioRtn As Integer
        Dim MsgSecurityGranted As AgentMsg_SecurityGranted
        Dim MsgJob As AgentMsg_JobHdr
        Dim MsgRelation As AgentMsg_RelationHdr
        Dim MsgStep As AgentMsg_StepHdr
        Dim MsgTask As AgentMsg_TaskHdr
        Dim MsgProgress As AgentMsg_Progress
        Dim MsgFileSet As AgentMsg_StatusFileSet
        Dim MsgLockedFile As SPIAgentItem.AgentMsg_DriverLockedFile
        Dim MsgDatabaseInfo As AgentMsg_DatabaseInfo
        Dim MsgQueuedEvent As AgentMsg_QueuedEvent
        Dim MsgQueuedRetry As AgentMsg_QueuedEvent

        Try
            Dim TmpPtr As IntPtr
            Dim CrntStr As String, SrcPath As String, DestPath As String
            Dim PctDone As Single
            Dim DetailRow As DBStatusDetail.FileStatusRow, CrntRow As DBStatusDetail.FileStatusRow

            ioRtn = cSPI.SPI_RoutinePush("DetailDisplay.ProcessStatusUpdate", cSPI.SPI_NOFLAGS)


            ' If a specific job was requested, make sure this message is for that Job.
            If MSyncStatusD.JobAgentGUID <> Guid.Empty Then
                If Agent.AgentConnect.AgentId.TargetGUID <> MSyncStatusD.JobAgentGUID Then
                    Exit Sub
                End If
            End If

            ' Remember when we last had contact with the SyncFiles program we are monitoring.
            MSyncStatusD.LastPingTime = DateTime.UtcNow

            ' Determine the type of information message was received.
            Select Case RecPrefix.RecType

                Case AgentMsg_RecType.SPIAgtMsgStartStatus

                    lc.StartStatus(Agent.AgentName, Agent.ServerId, Agent.AgentConnect.AgentId.TargetGUID, Agent.AgentConnect.AgentPort, Agent.AgentAccessName)

                    ' New in v3.51 - We must now process data from the Cmd Client thread in a different order than before.
                    ' Data from the Cmd Client thread can be processed via this procedure in any order. Some of the data is
                    ' retained for processing when we find out which specific Job we are actually going to monitor, other
                    ' poertions are ready right away. This is similar to the way data coming from the SyncFiles process
                    ' is processed. The only thing we have to be careful about is to not request SyncFiles from the Cmd
                    ' thread until after we make sure we are monitoring the right job data as described above.

                Case AgentMsg_RecType.SPIAgtMsgPing
                    ' This message is recieved every 10 seconds to allow us to know if SyncFiles is still around.

                    ' NOP

                Case AgentMsg_RecType.SPIAgtMsgSecurity

                    MsgSecurityGranted = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_SecurityGranted))
                    MSyncStatusD.JobSecurityFlags = MsgSecurityGranted.Flags

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MsgSecurityGranted.ToString)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgJob

                    ' v5.00 (Converted) - Previously was SyncStatusMsgType.DATA_TYPE_JOB
                    MsgJob = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_JobHdr))
                    TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgJob)
                    MSyncStatusD.JobServerName = Agent.AgentName
                    MSyncStatusD.JobName = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgJob.LenJobName)
                    If MSyncStatusD.JobAgentGUID = Guid.Empty Then
                        MSyncStatusD.JobAgentGUID = Agent.AgentConnect.AgentId.TargetGUID
                    End If
                    MSyncStatusD.JobAgentPort = Agent.AgentConnect.AgentPort
                    MSyncStatusD.g_JobAgentAccessName = Agent.AgentAccessName
                    MSyncStatusD.JobExecId = MsgJob.ExecId
                    MSyncStatusD.JobType = MsgJob.JobType
                    MSyncStatusD.NumSteps = MsgJob.NumSteps

                    ' Save the difference between the start time and the local time on the remote server.
                    ' Then use that difference on all further time calculations. We cannot use Now()
                    ' in the code that calculates the Duration and Start Time.
                    Agent.AgentConnect.AgentTimeDiff = New DateTime(2004, 1, 1).AddSeconds(MsgJob.CurTime) - DateTime.UtcNow
                    MSyncStatusD.JobStartTime = New DateTime(2004, 1, 1).AddSeconds(MsgJob.StartTime - Agent.AgentTimeDiff.TotalSeconds)

                    ' Clear out the small status message in case we are looking at the same remote agent again.
                    ' We don't want an ancient status message remaining on the screen when a new job is run.
                    ' We check against the localized "Not Active" message in that case.
                    If StrComp(MSyncStatusD.StatusLine1, SPIMsgManager.SPI_Msg(cSyncStatMsgs.NotActive), vbTextCompare) = 0 Then
                        MSyncStatusD.StatusLine1 = ""
                    End If

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MsgJob.ToString & vbCrLf & "JobName=" & MSyncStatusD.JobName)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgSynchRelation

                    MsgRelation = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_RelationHdr))
                    TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgRelation)
                    CrntStr = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgRelation.LenRelName)
                    If MsgRelation.IdxRel < 0 Then Throw New ArgumentOutOfRangeException("IdxRel")
                    If MsgRelation.IdxRel > g_JobRelMax Then g_JobRelMax = MsgRelation.IdxRel
                    g_JobRelList(MsgRelation.IdxRel) = CrntStr
                    ' Handle Relation Name info here
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MsgRelation.ToString & ", RelationName=" & CrntStr)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgSynchStep

                    ' v5.00 (Converted)
                    MsgStep = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_StepHdr))
                    TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgStep)
                    MSyncStatusD.CurRelationId = MsgStep.RelationId
                    MSyncStatusD.StepNumber = MsgStep.StepNum
                    If MsgStep.LenStepName > 0 Then
                        MSyncStatusD.StepName = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgStep.LenStepName)
                    Else
                        MSyncStatusD.StepName = ""
                    End If
                    ' Handle Step Name info here
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MsgStep.ToString & vbCrLf & "StepName=" & MSyncStatusD.StepName)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgTaskName

                    ' v5.00 (Converted)
                    MsgTask = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_TaskHdr))
                    TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgTask)
                    MSyncStatusD.JobActiveActions = MsgTask.NumActiveTasks
                    MSyncStatusD.JobQueuedActions = MsgTask.NumItemsQueued
                    CrntStr = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgTask.LenStatus1)
                    TmpPtr = (TmpPtr.ToInt64 + MsgTask.LenStatus1)
                    If CrntStr.StartsWith("\") Then
                        MSyncStatusD.JobCurrentFolder = CrntStr
                        MSyncStatusD.StatusLine1 = ""
                    Else
                        MSyncStatusD.JobCurrentFolder = ""
                        MSyncStatusD.StatusLine1 = CrntStr
                    End If
                    MSyncStatusD.StatusLine2 = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgTask.LenStatus2)

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MsgTask.ToString)
                        cSPI.cSPILog.InsertMsg("Status Line 1=" & MSyncStatusD.StatusLine1)
                        cSPI.cSPILog.InsertMsg("Status Line 2=" & MSyncStatusD.StatusLine2)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgProgress

                    ' v5.00 (Converted)
                    MsgProgress = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_Progress))
                    MSyncStatusD.JobBytesCopied = MsgProgress.BytesCopied
                    MSyncStatusD.JobBytesTransmitted = MsgProgress.BytesTransmitted
                    MSyncStatusD.JobDuration = TimeSpan.FromSeconds(MsgProgress.Duration)
                    MSyncStatusD.JobPctComplete = MsgProgress.PctComplete

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MsgProgress.ToString)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgFileStatus

                    ' v5.00
                    ' This is the old way. We will accept this message type, 
                    ' but will realy just start getting new Status Information.

                Case AgentMsg_RecType.SPIAgtMsgFileSummary

                    ' v5.00
                    ' This is the old way. We will accept this message type, 
                    ' but will realy just start getting new Status Information.

                Case AgentMsg_RecType.SPIAgtMsgCounters

                    ' Job Counters have been reset at the beginning of a run.
                    MSyncStatusD.JobCounts.Initialize()

                    ' Request type is SPIAgtMsgCounters.
                    MSyncStatusD.JobCounts = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_Counters))

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MSyncStatusD.JobCounts.ToString)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgSuspended

                    ' We are pausing a job.
                    ' NOP

                Case AgentMsg_RecType.SPIAgtMsgLockInfo

                    Try

                        m_LockStatusDetail.WaitOne()

                        If (RecPrefix.Flags And AgentRecPrefixFlags.AgentRecFlagRecLockInfoNewJob) <> 0 Then
                            ' We are just starting a new job. Mark any copy entries for deletion.
                            Dim Arows() As DBStatusDetail.FileStatusRow = m_AsyncTables.FileStatus.Select
                            For Idx As Integer = 0 To UBound(Arows)
                                With Arows(Idx)
                                    If .RowState = DataRowState.Deleted Then Continue For
                                    If (.RecordSource And RecordSourceFlags.FileCopyStats) = 0 Then Continue For
                                    If .RecordSource = RecordSourceFlags.FileCopyStats Then
                                        .Delete()
                                    Else
                                        .RecordSource = .RecordSource And (Not RecordSourceFlags.FileCopyStats)
                                    End If
                                End With
                            Next
                        End If

                        If RecPrefix.RecLength = Marshal.SizeOf(RecPrefix) Then
                            ' This is just a new job status message.
                            Exit Sub
                        End If

                        CrntRow = Nothing
                        SrcPath = ""

                        MsgFileSet = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_StatusFileSet))
                        TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgFileSet)
                        If MsgFileSet.offSrcPath > 0 Then
                            SrcPath = cSPI.SPI_MarshalString(DataPtr.ToInt64 + MsgFileSet.offSrcPath)
                        End If
                        If MsgFileSet.offDestPaths > 0 Then
                            DestPath = cSPI.SPI_MarshalString(DataPtr.ToInt64 + MsgFileSet.offDestPaths)
                        Else
                            DestPath = ""
                        End If
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(MsgFileSet.ToString &
                                            "SourcePath=" & SrcPath & vbCrLf &
                                            "DestPaths=" & DestPath)
                        End If

                        For Each DetailRow In m_AsyncTables.FileStatus
                            With DetailRow
                                If .RowState = DataRowState.Deleted Then Continue For

                                If StrComp(SrcPath, .SourcePath & .FileName, vbTextCompare) <> 0 Then
                                    Continue For
                                End If

                                CrntRow = DetailRow
                                Exit For

                            End With
                        Next

                        If CrntRow Is Nothing Then
                            CrntRow = m_AsyncTables.FileStatus.NewFileStatusRow
                            With CrntRow
                                .RecordId = Guid.NewGuid
                                .BytesCopied = 0
                                .BytesTransmitted = 0
                                .DestinationFolders = ""
                                .DisplayBytesCopied = ""
                                .Duration = TimeSpan.FromSeconds(0)
                                .FileName = ""
                                .FileSize = 0
                                .LockingUser = ""
                                .Lockouts = 0
                                .NumDests = 0
                                .NumLocks = 0
                                .PercentComplete = 0
                                .RecordSource = 0
                                .SourcePath = ""
                            End With
                        End If

                        With CrntRow

                            ' Store the information about the copy
                            .Duration = TimeSpan.FromSeconds(MsgFileSet.DurationSecs)
                            .BytesCopied = MsgFileSet.DestDataBytesWrtn
                            .BytesTransmitted = MsgFileSet.BytesTransmitted
                            .FileSize = MsgFileSet.SrcFileSize
                            .NumDests = MsgFileSet.NumDests

                            Dim SubtotalToCopy As Long = (.FileSize * .NumDests)
                            .DisplayBytesCopied = BytesCopiedForDisplay(.BytesCopied, SubtotalToCopy)
                            If SubtotalToCopy > 0 Then
                                If SubtotalToCopy > .BytesCopied Then
                                    PctDone = .BytesCopied / SubtotalToCopy
                                Else
                                    PctDone = 1
                                End If
                            Else
                                PctDone = 0
                            End If

                            .PercentComplete = Math.Round(PctDone, 2)
                            .FileName = cSPI.SPI_GetFileFromPath(SrcPath)
                            .SourcePath = cSPI.SPI_GetDirFromPath(SrcPath, True)
                            .DestinationFolders = DestPath
                            .RecordSource = .RecordSource Or RecordSourceFlags.FileCopyStats
                            If .RecordSource = RecordSourceFlags.FileCopyStats Then
                                .Action = MsgFileSet.FileAction.ToString
                            ElseIf .RecordSource = RecordSourceFlags.BlockLevelCopy Then
                                .Action = "Block Copy"
                            ElseIf .RecordSource = RecordSourceFlags.LockedFiles Then
                                .Action = "Lock"
                            Else
                                .Action = MsgFileSet.FileAction.ToString & " and Lock"
                            End If

                            If .RowState = DataRowState.Detached Then
                                m_AsyncTables.FileStatus.AddFileStatusRow(CrntRow)
                            End If

                        End With

                    Catch ex As Exception
                        Throw

                    Finally
                        m_LockStatusDetail.ReleaseMutex()

                    End Try

                Case AgentMsg_RecType.SPIAgtMsgDriverStats

                    ' Save the new Driver information.
                    m_DriverStats.AgentName = Agent.AgentName
                    m_DriverStats.AgentGUID = Agent.AgentConnect.AgentId.TargetGUID
                    m_DriverStats.Stats = Marshal.PtrToStructure(DataPtr, GetType(SPIAgentItem.AgentMsg_DriverStats))
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(m_DriverStats.Stats.ToString)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgDriverLockedFile

                    ' v5.00
                    ' NOP

                Case AgentMsg_RecType.SPIAgtMsgDriverLockedFileSet

                    Try
                        Dim Idx As Integer

                        m_LockStatusDetail.WaitOne()

                        If (RecPrefix.Flags And AgentRecPrefixFlags.AgentRecFlagRecLockInfoNewJob) <> 0 Then
                            ' We are just starting a new sampling of locked files. Mark any locked entries for deletion.
                            m_NumActiveLocks = 0
                            Dim Arows() As DBStatusDetail.FileStatusRow = m_AsyncLockTables.FileStatus.Select
                            For Idx = 0 To UBound(Arows)
                                With Arows(Idx)
                                    If .RowState = DataRowState.Deleted Then Continue For
                                    If (.RecordSource And RecordSourceFlags.LockedFiles) = 0 Then Continue For
                                    If .RecordSource = RecordSourceFlags.LockedFiles Then
                                        .Delete()
                                    Else
                                        .RecordSource = .RecordSource And (Not RecordSourceFlags.LockedFiles)
                                    End If
                                End With
                            Next
                        End If

                        If RecPrefix.RecLength = Marshal.SizeOf(RecPrefix) Then
                            ' This is just a new job status message.
                            Exit Sub
                        End If

                        Dim Row As DBStatusDetail.FileStatusRow
                        CrntRow = Nothing

                        ' Process each open file and send the information to the grid.
                        MsgLockedFile = Marshal.PtrToStructure(DataPtr, GetType(SPIAgentItem.AgentMsg_DriverLockedFile))
                        TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgLockedFile)
                        Dim LockUser As String = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgLockedFile.LenUserName)
                        TmpPtr = (TmpPtr.ToInt64 + MsgLockedFile.LenUserName)
                        Dim FullPath As String = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgLockedFile.LenPath)
                        Dim StartTime As DateTime = New DateTime(2004, 1, 1).AddSeconds(MsgLockedFile.StartTime) - Agent.AgentTimeDiff
                        Dim Duration As TimeSpan = RoundSeconds(DateTime.UtcNow - StartTime)

                        ' Lock Info applies only to RecordSourceFlags.LockedFiles record source entries.
                        For Each Row In m_AsyncLockTables.FileStatus
                            With Row
                                If .RowState = DataRowState.Deleted Then Continue For

                                If StrComp(FullPath, .SourcePath & .FileName, vbTextCompare) <> 0 Then
                                    Continue For
                                End If

                                ' If We already have a lock on this file from this user, log an additional lock.
                                If .LockingUser.Equals(LockUser, StringComparison.InvariantCultureIgnoreCase) Then
                                    CrntRow = Row
                                    CrntRow.NumLocks += 1
                                End If

                            End With
                        Next

                        If CrntRow Is Nothing Then
                            CrntRow = m_AsyncLockTables.FileStatus.NewFileStatusRow
                            With CrntRow
                                .RecordId = Guid.NewGuid
                                .BytesCopied = 0
                                .BytesTransmitted = 0
                                .DestinationFolders = ""
                                .DisplayBytesCopied = ""
                                .Duration = TimeSpan.FromSeconds(0)
                                .FileName = ""
                                .FileSize = 0
                                .LockingUser = ""
                                .Lockouts = 0
                                .NumDests = 0
                                .NumLocks = 1
                                .PercentComplete = 0
                                .RecordSource = 0
                                .SourcePath = ""
                            End With
                        End If

                        With CrntRow
                            .Lockouts = MsgLockedFile.NumAccessFails
                            .StartTime = StartTime
                            .Duration = Duration
                            .LockingUser = LockUser
                            .FileName = cSPI.SPI_GetFileFromPath(FullPath)
                            .SourcePath = cSPI.SPI_GetDirFromPath(FullPath, True)
                            ' If we already had an active lock on this entry, leave the number of Active Locks alone. Otherwise increment it.
                            If (CrntRow.RecordSource And RecordSourceFlags.LockedFiles) = 0 Then
                                m_NumActiveLocks += 1
                            End If

                            .RecordSource = .RecordSource Or RecordSourceFlags.LockedFiles
                            If .RecordSource = RecordSourceFlags.FileCopyStats Then
                                .Action = "Copy"
                            ElseIf .RecordSource = RecordSourceFlags.BlockLevelCopy Then
                                .Action = "Block Copy"
                            ElseIf .RecordSource = RecordSourceFlags.LockedFiles Then
                                .Action = "Lock"
                            Else
                                .Action = "Lock and Copy"
                            End If

                            If .RowState = DataRowState.Detached Then
                                m_AsyncLockTables.FileStatus.AddFileStatusRow(CrntRow)
                            End If

                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg(MsgLockedFile.ToString & vbCrLf & "UserName=" & .LockingUser & ", FullPath=" & FullPath)
                            End If

                        End With

                    Catch ex As Exception
                        Throw

                    Finally
                        m_LockStatusDetail.ReleaseMutex()

                    End Try

                Case AgentMsg_RecType.SPIAgtMsgDatabaseInfo

                    MsgDatabaseInfo = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_DatabaseInfo))
                    TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgDatabaseInfo)
                    MSyncStatusD.JetDBName = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgDatabaseInfo.JetPathLen)
                    TmpPtr = TmpPtr.ToInt64 + MsgDatabaseInfo.JetPathLen
                    MSyncStatusD.SQLDBServer = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgDatabaseInfo.SQLServerLen)
                    TmpPtr = TmpPtr.ToInt64 + MsgDatabaseInfo.SQLServerLen
                    MSyncStatusD.SQLDBName = RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgDatabaseInfo.SQLDBNameLen)
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(MsgDatabaseInfo.ToString &
                                    vbCrLf & "JetDBName=" & MSyncStatusD.JetDBName &
                                    ", SQLDBName=" & MSyncStatusD.SQLDBName &
                                    ", SQLDBServer=" & MSyncStatusD.SQLDBServer)
                    End If

                Case AgentMsg_RecType.SPIAgtMsgCmdProcessed

                    ' v5.00 We must handle commands here, to determine when the command has been processed.
                    ' In the case of Stop, we can use this information to inform the user when the job has been stopped
                    ' and they (or the scheduler) can then restart it. For the Verbose command this isn't as important,
                    ' but we are using it so the display won't confuse the user by displaying the information that
                    ' was being returned as the dialog box was being filled out.
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("recCmdProcessed received")
                    End If

                Case AgentMsg_RecType.SPIAgtMsgQueuedEvents

                    ' v5.00
                    ' Replaces the old Reset Status call with the Queued Events call.

                    ' If this record asks that we clear the old list, clear it now.
                    If (RecPrefix.Flags And AgentRecPrefixFlags.AgentRecFlagRecQueuedEventsClear) <> 0 Then
                        If MSyncStatusD.QueuedEventList.Length > 0 Then
                            MSyncStatusD.QueuedEventList.Remove(0, MSyncStatusD.QueuedEventList.Length)
                        End If
                    End If

                    ' If we have a new Queued Event Message to add, do so now.
                    If RecPrefix.RecLength > Marshal.SizeOf(RecPrefix) Then

                        MsgQueuedEvent = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_QueuedEvent))
                        TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgQueuedEvent)

                        If MSyncStatusD.QueuedEventList.Length > 0 Then MSyncStatusD.QueuedEventList.Append(vbCrLf)
                        If (g_JobRelMax > 1) AndAlso (MsgQueuedEvent.IdxRel <= g_JobRelMax) Then
                            Dim RelName As String = Nothing
                            g_JobRelList.TryGetValue(MsgQueuedEvent.IdxRel, RelName)
                            MSyncStatusD.QueuedEventList.Append("("c)
                            MSyncStatusD.QueuedEventList.Append(RelName)
                            MSyncStatusD.QueuedEventList.Append(") ")
                        End If
                        MSyncStatusD.QueuedEventList.Append(RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgQueuedEvent.LenMsg))
                    End If

                Case AgentMsg_RecType.SPIAgtMsgQueuedRetries

                    ' v5.00
                    ' Replaces the old Reset Status call with the Queued Retries call.

                    ' If this record asks that we clear the old list, clear it now.
                    If (RecPrefix.Flags And AgentRecPrefixFlags.AgentRecFlagRecQueuedEventsClear) <> 0 Then
                        If MSyncStatusD.QueuedRetryList.Length > 0 Then
                            MSyncStatusD.QueuedRetryList.Remove(0, MSyncStatusD.QueuedRetryList.Length)
                        End If
                    End If

                    ' If we have a new Retry Messages to add, do so now.
                    If RecPrefix.RecLength > Marshal.SizeOf(RecPrefix) Then

                        MsgQueuedRetry = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_QueuedEvent))
                        TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(MsgQueuedRetry)

                        If MSyncStatusD.QueuedRetryList.Length > 0 Then MSyncStatusD.QueuedRetryList.Append(vbCrLf)
                        If (g_JobRelMax > 1) AndAlso (MsgQueuedRetry.IdxRel <= g_JobRelMax) Then
                            Dim RelName As String = Nothing
                            g_JobRelList.TryGetValue(MsgQueuedRetry.IdxRel, RelName)
                            MSyncStatusD.QueuedRetryList.Append("("c)
                            MSyncStatusD.QueuedRetryList.Append(RelName)
                            MSyncStatusD.QueuedRetryList.Append(") ")
                        End If
                        MSyncStatusD.QueuedRetryList.Append(RecordStringUni(DataPtr, RecPrefix, TmpPtr, MsgQueuedRetry.LenMsg))
                    End If

            End Select

        Catch ex As Exception
            ' We errored in the background thread. Log the information just no worries.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_LogEvent(SPIMsgManager.SPI_Msg(3399) & vbCrLf & SPIException.SPI_ExceptionMessage(ex), EventLogEntryType.Warning)

        Finally
            cSPI.SPI_RoutinePop(ioRtn)

        End Try

    End Sub

    ' ----------------------------------------------------------------------------------------------------------------------
    '   Name: ProcessSchedUpdate
    '   Inputs:
    '
    '   Description:
    '     This is called asynchronously when a SchedFiles message arrives for this window.
    '
    ' ----------------------------------------------------------------------------------------------------------------------
    Friend Sub ProcessSchedUpdate(ByVal DataPtr As IntPtr, ByVal BlkPrefix As AgentMsgBlockPrefix, ByVal RecPrefix As AgentMsgRecordPrefix, ByVal Agent As SPIAgentItem)
        Dim lc As Integer
        Dim Sched As AgentMsg_Schedule

        Try
            Dim TmpPtr As IntPtr, SchedName As String
            Dim StatusClient As StatusCommunication
            lc = cSPI.SPI_RoutinePush("DetailDisplay.ProcessSchedUpdate", SPICommon.SPI_NOFLAGS)

            Select Case RecPrefix.RecType

                Case AgentMsg_RecType.SPIAgtMsgStartStatus

                    ' No Operation
                    ' This message type is not sent from Scheduler to the Status Detail process.
                    ' It is only sent from the Cmd Process to the Status Detail Process.

                Case AgentMsg_RecType.SPIAgtMsgPing
                    ' This message is recieved when we are receiving status from SyncFiles and no one has pressed a button lately.
                    ' This tells us that SyncFiles is still active.
                    ' Scheduler will not be sending any status unless (and until) SyncFiles starts up.
                    ' NOP


                Case AgentMsg_RecType.SPIAgtMsgSchedule

                    ' Since we no longer start the job via the Cmd window, we have to change this
                    ' type of message to change from Scheduler following to Job following.
                    Sched = Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_Schedule))
                    TmpPtr = DataPtr.ToInt64 + Marshal.SizeOf(Sched)
                    SchedName = RecordStringUni(DataPtr, RecPrefix, TmpPtr, Sched.LenSchedName)
                    TmpPtr = (TmpPtr.ToInt64 + Sched.LenSchedName)
                    MSyncStatusD.JobServerName = RecordStringUni(DataPtr, RecPrefix, TmpPtr, Sched.LenAgentName)
                    TmpPtr = (TmpPtr.ToInt64 + Sched.LenAgentName)
                    MSyncStatusD.g_JobAgentAccessName = RecordStringUni(DataPtr, RecPrefix, TmpPtr, Sched.LenAgentAccess)
                    TmpPtr = (TmpPtr.ToInt64 + Sched.LenAgentAccess)
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(Sched.ToString &
                              "ScheduleName=" & SchedName &
                              ", AgentName=" & MSyncStatusD.JobServerName &
                              ", AgentAccessName=" & MSyncStatusD.g_JobAgentAccessName)
                    End If
                    MSyncStatusD.JobAgentGUID = Sched.AgentGUID
                    MSyncStatusD.JobAgentPort = Sched.AgentPort

                    StatusClient = New SyncStatusD.StatusCommunication
                    StatusClient.StopStatus(Agent.AgentConnect.AgentId.TargetGUID)

                Case AgentMsg_RecType.SPIAgtMsgCmdProcessed

                    ' We are acknowledging a Command.

                Case Else

                    ' NOP

            End Select

        Catch ex As Exception
            ' We errored in the background thread. Log the information just no worries.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_LogEvent("Error receiving status information from SyncScheduler. " & vbCrLf & SPIException.SPI_ExceptionMessage(ex), EventLogEntryType.Warning)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Function BytesCopiedForDisplay(ByVal BytesCopied As Long, ByVal FileSize As Long) As String
        Dim lc As Integer

        lc = cSPI.SPI_RoutinePush("DetailDisplay.BytesCopiedForDisplay", cSPI.SPI_NOFLAGS)

        BytesCopiedForDisplay = ""

        Try

            If FileSize = 0 AndAlso BytesCopied = 0 Then
                BytesCopiedForDisplay = ""

            ElseIf FileSize >= BytesCopied Then
                BytesCopiedForDisplay = cSPI.SPI_FormatByteCount(BytesCopied, False, False, False) & " of " & cSPI.SPI_FormatByteCount(FileSize, False, False, False)

            Else
                BytesCopiedForDisplay = cSPI.SPI_FormatByteCount(BytesCopied, False, False, False) & " of " & cSPI.SPI_FormatByteCount(BytesCopied, False, False, False)

            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Function

    ' Reads a Unicode string of ByteLen bytes at StrPtr, which must lie within the record data that starts at DataPtr.
    Private Function RecordStringUni(ByVal DataPtr As IntPtr, ByVal RecPrefix As AgentMsgRecordPrefix, ByVal StrPtr As IntPtr, ByVal ByteLen As Long) As String
        Dim RecDataLen As Long = CLng(RecPrefix.RecLength) - Marshal.SizeOf(RecPrefix)
        Dim StrOffset As Long = StrPtr.ToInt64 - DataPtr.ToInt64
        If ByteLen < 0 OrElse StrOffset < 0 OrElse StrOffset + ByteLen > RecDataLen Then
            Throw New ArgumentOutOfRangeException("ByteLen")
        End If
        Return Marshal.PtrToStringUni(StrPtr, CInt((ByteLen \ 2) - 1))
    End Function

    Friend Function RoundSeconds(ByVal Duration As TimeSpan, Optional ByVal NumSeconds As Integer = 1) As TimeSpan
        If NumSeconds < 1 OrElse NumSeconds > 60 Then NumSeconds = 1
        Dim TotalSeconds As Integer = CInt((Duration.Minutes * 60 + Duration.Seconds) / NumSeconds) * NumSeconds
        Return TimeSpan.FromDays(Duration.Days).Add(TimeSpan.FromHours(Duration.Hours)).Add(TimeSpan.FromSeconds(TotalSeconds))
    End Function
    Friend Sub AgentDropped(Agent As SPIAgentItem)
        Dim lc As Integer

        Try

            lc = cSPI.SPI_RoutinePush("DetailDisplay.AgentDropped", cSPI.SPI_NOFLAGS)

            If MSyncStatusD.JobPctComplete <> 100 Then
                MSyncStatusD.StatusLine1 = SPIMsgManager.SPI_Msg(cSyncStatMsgs.CommFault)
                cSPI.cSPILog.InsertMsg("Communications lost with SyncFiles. Dropped Agent GUID = " & Agent.AgentConnect.AgentId.TargetGUID.ToString)
            Else
                ' If we dropped communications after 100% complete, that's OK.
                cSPI.cSPILog.InsertMsg("SyncFiles is complete. Dropped Agent GUID = " & Agent.AgentConnect.AgentId.TargetGUID.ToString)
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

End Module
