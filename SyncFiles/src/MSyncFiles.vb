Imports System.Runtime.InteropServices
Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SPIAgentSetLib
Imports SyncAsyncMsgsLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncDBLib
Imports SyncQMgrLib

''' <summary>
''' SyncFiles, the job runner. Started by the scheduler, SyncStatusD, SyncPreview or the desktop with
''' /Q /C"computer" /U"user" /S"schedule" | /M"monitor" | /R"relation" /J"jet" | /I"server" /D"database"
''' [/XT trial run] [/XP preview] [/2"agent" /3"name" /4"address" /5"port" of the window that follows the job]
''' [/P"log folder"] [/T|/TW]. It registers its ExecId, runs the relations of the job through
''' TaskQueueManager and FileTask, and writes the job log. The exit code is 0 when every action succeeded,
''' 1 when some failed, 2 when the job was cancelled, 3 when it could not run.
''' </summary>
Module MSyncFiles

    Friend cAdoNet As SPIDBLib.SPIAdoNet
    Friend cSyncDBAccess As SyncDBAccess
    Friend cSyncCommon As SyncCommonLib.SyncCommon
    ''' <summary>The agents of the relations' root paths; the FileTasks work through copies of it.</summary>
    Friend AgentSet As SPIAgentSet
    Friend WithEvents cSyncAsyncMsgs As SyncAsyncMsgs
    Friend QMgr As TaskQueueManager

    Friend ExecId As Integer
    Friend ScheduleId As Integer
    ''' <summary>/XT or /XP: the actions are worked out and logged, not carried out.</summary>
    Friend TrialRun As Boolean
    Friend Preview As Boolean
    ''' <summary>Set when a CancelJob for the whole job arrives.</summary>
    Friend CancelRequested As Boolean
    ''' <summary>The relation a CancelJob asked to skip (0: none).</summary>
    Friend SkipRelationId As Integer
    ''' <summary>The preview window asked to run the job with the actions it shows (recRunFromPreview).</summary>
    Friend RunFromPreview As Boolean

    Private m_JobKind As String = ""
    Private m_JobName As String = ""
    Private m_UserId As String = ""
    Private m_Computer As String = ""
    Private m_EventNum As Integer
    Private m_StatusAgent As Guid
    Private m_DBGuid As Guid
    Private m_StatusName As String = "", m_StatusAccess As String = "", m_StatusPort As Integer

    Public Function Main() As Integer
        cSPI = New SPICommon("EvriNor", ProductIds.EvriNor, SPI_ProductVersion(), SPI_AssemblyVersion(), True, CType(12, AgentPgmIDs))
        Dim Result As Integer = 3
        Try
            If Not ProcessCommandLine(Command()) Then Return 3
            cSyncDBAccess = New SyncDBAccess(cSPI, cAdoNet)
            cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True, cSyncDBAccess)
            AgentSet = New SPIAgentSet(cSPI, True, Guid.Empty, False, SPIAgentItem.SPIAgentRequestFlags.None)
            cSyncAsyncMsgs = New SyncAsyncMsgs(cSPI, cSyncCommon)
            QMgr = New TaskQueueManager(cSPI, AgentSet, False)
            ExecId = cAdoNet.ControlNumIncrement("ExecId")
            m_DBGuid = New Guid(cSyncCommon.GetDatabaseGUID)
            cSyncAsyncMsgs.IdentifySelfInDB(ExecId)
            ConnectToScheduler()
            If m_StatusAgent <> Guid.Empty AndAlso
                Not cSyncAsyncMsgs.ConnectToAgentForStatus(m_StatusName, 0, m_StatusAgent, m_StatusPort, m_StatusAccess) Then m_StatusAgent = Guid.Empty
            Result = RunJob()
        Catch ex As Exception
            cSPI.cSPILog.InsertMsg("SyncFiles failed: " & SPIException.SPI_ExceptionMessage(ex), True, True)
            If ExecId <> 0 Then LogJob(EventSeverity.Fatal, EventCategory.UnexpectedException, SPIException.SPI_ExceptionMessage(ex))
            Result = 3
        Finally
            Terminate()
        End Try
        Return Result
    End Function

    ''' <summary>The switches of the command line; False (with the reason logged) when the job can't run.</summary>
    Private Function ProcessCommandLine(ByVal CmdLine As String) As Boolean
        Dim JetPath As String = "", Server As String = "", DBName As String = "", Errors As New Text.StringBuilder
        Do While Len(CmdLine) <> 0
            Dim Element As String = Trim(cSPI.SPI_ParseDelimitedString(CmdLine))
            If Len(Element) = 0 Then Continue Do
            Dim Keyword As String = UCase(Left(Element, 2))
            Dim Value As String = If(Len(Element) > 2, Trim(cSPI.SPI_ParseDelimitedString(Mid(Element, 3))), "")
            Select Case Keyword
                Case "/Q" : cSPI.NoUserInterface = True
                Case "/C" : m_Computer = Value
                Case "/U" : m_UserId = Value
                Case "/S", "/M", "/R"
                    If Len(m_JobKind) > 0 Then Errors.Append("Only one of /S, /M and /R may be given. ")
                    m_JobKind = Keyword.Substring(1)
                    m_JobName = Value
                Case "/J" : JetPath = Value
                Case "/I" : Server = Value
                Case "/D" : DBName = Value
                Case "/P" : cSPI.cSPILog.LogFolder = Value
                Case "/T" : cSPI.cSPILog.LogStart(False, UCase(Value) = "W", If(UCase(Value) = "W", 1000, 0))
                Case "/X"
                    If UCase(Value) = "T" Then TrialRun = True
                    If UCase(Value) = "P" Then TrialRun = True : Preview = True
                Case "/2"
                    Guid.TryParse(Value, m_StatusAgent)
                Case "/3" : m_StatusName = Value
                Case "/4" : m_StatusAccess = Value
                Case "/5" : Integer.TryParse(Value, m_StatusPort)
                Case Else : cSPI.cSPILog.InsertMsg("Switch ignored: " & Element, True, True)
            End Select
        Loop
        If Len(m_JobKind) = 0 OrElse Len(m_JobName) = 0 Then Errors.Append("No job: /S, /M or /R with its name is required. ")
        If Len(JetPath) = 0 AndAlso Len(DBName) = 0 Then Errors.Append("No database: /J or /I and /D are required. ")
        If Errors.Length = 0 Then
            cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
            cAdoNet.SaveConnectionInfo(JetPath, If(Len(Server) = 0 AndAlso Len(DBName) > 0, cSPI.SPI_GetComputerName, Server), DBName)
            If cAdoNet.OpenDatabase("", False, True) <> 0 Then Errors.Append("The database could not be opened: " & cSPI.SPIErr_Description)
        End If
        If Errors.Length = 0 Then Return True
        cSPI.cSPILog.InsertMsg("SyncFiles " & Command() & vbCrLf & Errors.ToString, True, True)
        Notify(Errors.ToString, MsgBoxStyle.Critical)
        Return False
    End Function

    ''' <summary>Lets the scheduler of this computer know the job's agent (it relays lock status and changes).</summary>
    Private Sub ConnectToScheduler()
        Try
            Dim Scheduler As Guid = cSyncAsyncMsgs.ConnectToScheduler(If(Len(m_Computer) > 0, m_Computer, cSPI.SPI_GetComputerName), Guid.Empty, 0, "")
            If Scheduler <> Guid.Empty Then cSyncAsyncMsgs.ConnectToAgentForStatus("", 0, Scheduler, 0, "")
        Catch ex As Exception
            cSPI.cSPILog.InsertMsg("No scheduler reached: " & ex.Message, True, True)
        End Try
    End Sub

    ''' <summary>Finds the job's relations, marks the job busy, runs each relation and records the run.</summary>
    Private Function RunJob() As Integer
        Dim Started As DateTime = DateTime.UtcNow
        Dim Schedule As DBTables.SchedulesRow = Nothing
        Dim Relations As New List(Of DBTables.RelationRootsRow)
        Dim Tables As DBTables = cSyncDBAccess.Tables
        cAdoNet.FillDataTable("SELECT * FROM RelationRoots", Nothing, , , , , False, Tables.RelationRoots)
        If m_JobKind = "R" Then
            Relations.AddRange(Tables.RelationRoots.Where(Function(r) String.Equals(r.RelationName, m_JobName, StringComparison.OrdinalIgnoreCase)).Take(1))
        Else
            cSyncDBAccess.DataAdapterInit(Tables.Schedules)
            cSyncDBAccess.DataAdapterFill(Tables.Schedules)
            Schedule = Tables.Schedules.FirstOrDefault(Function(s) String.Equals(s.ScheduleName, m_JobName, StringComparison.OrdinalIgnoreCase) AndAlso
                                                                   (s.ScheduleType = 0) = (m_JobKind = "S"))
            If Schedule IsNot Nothing Then
                ScheduleId = Schedule.ScheduleId
                cAdoNet.FillDataTable("SELECT * FROM JobDefinitions WHERE ScheduleId = @ScheduleId ORDER BY JobStep, RelationId", Nothing, , ,
                                      {ScheduleId}, {"@ScheduleId"}, False, Tables.JobDefinitions)
                For Each JobStep As DBTables.JobDefinitionsRow In Tables.JobDefinitions
                    Dim Row As DBTables.RelationRootsRow = Tables.RelationRoots.FindByRelationId(JobStep.RelationId)
                    If Row IsNot Nothing Then Relations.Add(Row)
                Next
            End If
        End If
        LogJob(EventSeverity.Severity_Lev2, EventCategory.Synchronization,
               String.Format("{0} {1} started{2} by {3} on {4}.", If(m_JobKind = "R", "Relation", If(m_JobKind = "S", "Schedule", "Monitor")), m_JobName,
                             If(TrialRun, " as a trial run", ""), If(Len(m_UserId) > 0, m_UserId, cSPI.SPI_GetLogonId), cSPI.SPI_GetComputerName),
               , If(m_JobKind = "R" AndAlso Relations.Count > 0, Relations(0).RelationId, 0))
        If Relations.Count = 0 Then
            LogJob(EventSeverity.Error, EventCategory.UserInput, "The job " & m_JobName & " has no relation to run.")
            Return 3
        End If
        MarkScheduleBusy(Schedule, True)
        Dim Monitor As MonitorJob = If(m_JobKind = "M" AndAlso Not TrialRun, New MonitorJob(Schedule, Relations), Nothing)
        SendStatus(AgentMsg_RecType.SPIAgtMsgJob, New AgentMsg_JobHdr With {.ExecId = ExecId,
                   .JobType = If(m_JobKind = "S", SyncObjectTypes.SyncObjectSchedule, If(m_JobKind = "M", SyncObjectTypes.SyncObjectMonitor, SyncObjectTypes.SyncObjectRelation)),
                   .NumSteps = Relations.Count, .StartTime = Seconds2004(Started), .CurTime = Seconds2004(DateTime.UtcNow)}, m_JobName)

        Dim Files As Integer, Scanned As Integer, Errors As Integer, Bytes As Long
        Dim Counts As AgentMsg_Counters
        Do
            Files = 0 : Scanned = 0 : Errors = 0 : Bytes = 0
            Counts = New AgentMsg_Counters With {.NumFiles = New Integer(4) {}, .NumDirs = New Integer(4) {}}
            For IdxRel As Integer = 0 To Relations.Count - 1
                If CancelRequested Then Exit For
                SendStatus(AgentMsg_RecType.SPIAgtMsgSynchRelation, New AgentMsg_RelationHdr With {.IdxRel = IdxRel}, Relations(IdxRel).RelationName)
                SendStatus(AgentMsg_RecType.SPIAgtMsgSynchStep, New AgentMsg_StepHdr With {.ExecId = ExecId, .RelationId = Relations(IdxRel).RelationId,
                           .StepNum = IdxRel + 1}, Relations(IdxRel).RelationName)
                Dim Sync As New RelationSync(Relations(IdxRel), IdxRel)
                Sync.Run()
                Files += Sync.FilesDone : Scanned += Sync.FilesScanned : Errors += Sync.NumErrors : Bytes += Sync.BytesCopied
                For i As Integer = 0 To 4
                    Counts.NumFiles(i) += Sync.Counts(False)(i) : Counts.NumDirs(i) += Sync.Counts(True)(i)
                Next
            Next
            Counts.NumErrors = Errors
            If Not Preview Then Exit Do
            ' The preview window shows the actions (and saves the user's overrides to the file history); the
            ' job then runs them when the window asks, or ends.
            SendStatus(AgentMsg_RecType.SPIAgtMsgProgress, New AgentMsg_Progress With {.PctComplete = 100, .BytesCopied = Bytes})
            SendStatus(AgentMsg_RecType.SPIAgtMsgCounters, Counts)
            SendStatus(AgentMsg_RecType.recPreviewReady, New AgentMsg_PreviewReady With {.DBToken = cAdoNet.ControlNumIncrement("Token")})
            If Not WaitForPreview() Then Exit Do
            Preview = False : TrialRun = False
            LogJob(EventSeverity.Severity_Lev2, EventCategory.Synchronization, m_JobName & " run from the preview.")
            MarkScheduleBusy(Schedule, True)
        Loop
        If Monitor IsNot Nothing Then
            Monitor.Run(Files, Scanned, Errors, Bytes)
            Monitor.Dispose()
        End If

        Dim Duration As Double = (DateTime.UtcNow - Started).TotalSeconds
        MarkScheduleBusy(Schedule, False, Duration, Files, Scanned, Bytes)
        If Not Preview Then SendStatus(AgentMsg_RecType.SPIAgtMsgProgress, New AgentMsg_Progress With {.PctComplete = 100, .Duration = CInt(Duration), .BytesCopied = Bytes, .BytesTransmitted = Bytes})
        If Not Preview Then SendStatus(AgentMsg_RecType.SPIAgtMsgCounters, Counts)
        LogJob(EventSeverity.Severity_Stat, EventCategory.Synchronization,
               String.Format("{0} {1}: {2} items {3}, {4} errors, {5} items scanned.", m_JobName, If(CancelRequested, "cancelled", "completed"), Files,
                             If(TrialRun, "to act on", "acted on"), Errors, Scanned), , , , Bytes, Duration)
        Notify(String.Format("{0}: {1} items, {2} errors.", m_JobName, Files, Errors), MsgBoxStyle.Information)
        If CancelRequested Then Return 2
        Return If(Errors > 0, 1, 0)
    End Function

    ''' <summary>
    ''' Waits for the preview window's answer: True when it asks to run the job, False when it cancels it,
    ''' disconnects or goes away.
    ''' </summary>
    Private Function WaitForPreview() As Boolean
        Do Until RunFromPreview OrElse CancelRequested OrElse m_StatusAgent = Guid.Empty OrElse Not cSyncAsyncMsgs.IsAgentAttached(m_StatusAgent)
            Threading.Thread.Sleep(200)
        Loop
        Return RunFromPreview
    End Function

    ''' <summary>Tells the user (not with /Q, which the scheduler passes: no one would answer).</summary>
    Private Sub Notify(ByVal Text As String, ByVal Style As MsgBoxStyle)
        Try
            cSPI.SPIMsgBox(Text, Style)
        Catch ex As Exception
            cSPI.cSPILog.InsertMsg("No message shown: " & ex.Message, True, True)
        End Try
    End Sub

    ''' <summary>A schedule or monitor is busy (B) with this ExecId while it runs; afterwards it waits (W) for its next run.</summary>
    Private Sub MarkScheduleBusy(ByVal Schedule As DBTables.SchedulesRow, ByVal Busy As Boolean, Optional ByVal Duration As Double = 0,
                                 Optional ByVal Files As Integer = 0, Optional ByVal Scanned As Integer = 0, Optional ByVal Bytes As Long = 0)
        If Schedule Is Nothing OrElse TrialRun Then Exit Sub
        With Schedule
            If Busy Then
                .Status = "B" : .ExecId = ExecId : .BusyMachine = cSPI.SPI_GetComputerName
                .BusyProcessId = Process.GetCurrentProcess.Id : .BusyAgentId = cSyncAsyncMsgs.LocalAgentId.ToString("B")
            Else
                .Status = "W" : .BusyProcessId = 0 : .BusyMachine = "" : .BusyAgentId = ""
                .LastCompleted = DateTime.UtcNow : .LastDuration = Duration : .LastNumFiles = Files : .LastNumFilesScanned = Scanned
                .LastBytesPerSecond = If(Duration > 0, Bytes / Duration, 0)
                cSyncCommon.Reschedule(Nothing, Nothing, Nothing, Schedule)
            End If
        End With
        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
    End Sub

    ''' <summary>Adds a row to the job log of this run (ExecId); EventNum 1 is the start line.</summary>
    Friend Sub LogJob(ByVal Severity As EventSeverity, ByVal Category As EventCategory, ByVal Desc As String, Optional ByVal FileName As String = "",
                      Optional ByVal RelationId As Integer = 0, Optional ByVal ErrNum As Integer = 0, Optional ByVal BytesCopied As Long = 0,
                      Optional ByVal Duration As Double = 0, Optional ByVal AgentName As String = "")
        m_EventNum += 1
        cSPI.cSPILog.InsertMsg(String.Format("Job log {0}/{1}: {2} {3}", Severity, Category, Desc, FileName), True, True)
        cAdoNet.ExecuteCmd("INSERT INTO JobLog (ExecId, EventNum, EventTime, EventSeverity, EventCategory, ErrNum, MsgNum, EventDesc, EventDesc2, EventSource, " &
                           "FileName, FileName2, AgentName, UserId, ScheduleId, RelationId, Duration, BytesCopied, Flags) VALUES (@ExecId, @EventNum, @EventTime, " &
                           "@EventSeverity, @EventCategory, @ErrNum, 0, @EventDesc, '', @EventSource, @FileName, '', @AgentName, @UserId, @ScheduleId, " &
                           "@RelationId, @Duration, @BytesCopied, @Flags)", , ,
                           {ExecId, m_EventNum, DateTime.UtcNow, CShort(Severity), CShort(Category), ErrNum, Desc, cSPI.SPI_ProgramName, FileName,
                            If(Len(AgentName) > 0, AgentName, cSPI.SPI_GetComputerName), If(Len(m_UserId) > 0, m_UserId, cSPI.SPI_GetLogonId),
                            ScheduleId, RelationId, Duration, CDec(BytesCopied), If(TrialRun, 1, 0)},
                           {"@ExecId", "@EventNum", "@EventTime", "@EventSeverity", "@EventCategory", "@ErrNum", "@EventDesc", "@EventSource",
                            "@FileName", "@AgentName", "@UserId", "@ScheduleId", "@RelationId", "@Duration", "@BytesCopied", "@Flags"})
    End Sub

#Region "Messages"
    Private Function Seconds2004(ByVal Time As DateTime) As Integer
        Return CInt((Time - New DateTime(2004, 1, 1)).TotalSeconds)
    End Function

    ''' <summary>
    ''' Sends a status record (its structure followed by its strings, UTF-16 with terminators, whose byte
    ''' lengths go into the structure's Len* fields in order) to the window that follows the job. Rec is a
    ''' ValueType: VB hands an Object holding a structure on as a copy, which would lose the lengths set.
    ''' </summary>
    Friend Sub SendStatus(ByVal RecType As AgentMsg_RecType, ByVal Rec As ValueType, ParamArray Texts() As String)
        SendStatusTo(m_StatusAgent, RecType, Rec, Texts)
    End Sub

    ''' <summary>Sends a status record as SendStatus does, to the window Target.</summary>
    Private Sub SendStatusTo(ByVal Target As Guid, ByVal RecType As AgentMsg_RecType, ByVal Rec As ValueType, ByVal Texts() As String)
        If Target = Guid.Empty Then Exit Sub
        Try
            Dim Lens = Rec.GetType.GetFields.Where(Function(f) f.Name.StartsWith("Len")).ToArray
            For i As Integer = 0 To Math.Min(Lens.Length, Texts.Length) - 1
                Lens(i).SetValue(Rec, (Len(Texts(i)) + 1) * 2)
            Next
            Dim Size As Integer = Marshal.SizeOf(Rec)
            Dim Body As New List(Of Byte)(New Byte(Size - 1) {})
            For Each t As String In Texts
                Body.AddRange(Text.Encoding.Unicode.GetBytes(If(t, "") & ChrW(0)))
            Next
            Dim h As GCHandle = GCHandle.Alloc(Body.ToArray, GCHandleType.Pinned)
            Try
                Marshal.StructureToPtr(Rec, h.AddrOfPinnedObject, False)
                cSyncAsyncMsgs.ASyncMsgSend(RecType, h.AddrOfPinnedObject, Target, , , , , , , Body.Count)
            Finally
                h.Free()
            End Try
        Catch ex As Exception
            cSPI.cSPILog.InsertMsg("Status not sent: " & ex.Message, True, True)
        End Try
    End Sub

    Private m_LastQueueCount As Integer = -1, m_LastQueuedPath As String = ""

    ''' <summary>Progress of the running relation (every 2 seconds while it copies, which also tells the window the job is alive).</summary>
    Friend Sub SendProgress(ByVal Active As Integer, ByVal Queued As Integer, ByVal Status1 As String, ByVal Status2 As String,
                            ByVal PctComplete As Integer, ByVal Started As DateTime, ByVal Bytes As Long)
        If m_StatusAgent = Guid.Empty Then Exit Sub
        SendStatus(AgentMsg_RecType.SPIAgtMsgTaskName, New AgentMsg_TaskHdr With {.NumActiveTasks = Active, .NumItemsQueued = Queued}, Status1, Status2)
        SendStatus(AgentMsg_RecType.SPIAgtMsgProgress, New AgentMsg_Progress With {.PctComplete = PctComplete,
                   .Duration = CInt((DateTime.UtcNow - Started).TotalSeconds), .BytesCopied = Bytes, .BytesTransmitted = Bytes})
        ' The files being copied now (a new list each time), for the rows of the status window, and the
        ' queued events when the queue has changed.
        Dim FileStatus As Dictionary(Of String, SyncAsyncMsgs.StatusRec) = Nothing
        Dim QueuedEvents As List(Of SyncAsyncMsgs.StatusRec) = Nothing
        Try
            QMgr.GetActiveFileCopyStatus(FileStatus)
            If FileStatus IsNot Nothing Then cSyncAsyncMsgs.ASyncRecordsSend(m_StatusAgent, FileStatus.Values)
            QMgr.GetQueuedEventStatus(QueuedEvents, AgentSet, m_LastQueueCount, m_LastQueuedPath)
            If QueuedEvents IsNot Nothing Then cSyncAsyncMsgs.ASyncRecordsSend(m_StatusAgent, QueuedEvents)
        Catch ex As Exception
            cSPI.cSPILog.InsertMsg("File status not sent: " & ex.Message, True, True)
        Finally
            For Each r As SyncAsyncMsgs.StatusRec In If(FileStatus?.Values, Enumerable.Empty(Of SyncAsyncMsgs.StatusRec)).Concat(If(QueuedEvents, Enumerable.Empty(Of SyncAsyncMsgs.StatusRec)))
                If r.ptrRecord <> IntPtr.Zero Then cSPI.SPI_MemoryFree(r.ptrRecord)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' CancelJob: RelationId 0 (or no body, as SyncCmd and the preview send it) cancels the job, another relation
    ''' id skips that relation. The preview window asks to run the job (recRunFromPreview) or for the versions of
    ''' a file (recRequestVersions). A window that connects gets the job's database (DatabaseInfo), and the one
    ''' that follows the job (the status window started from the preview) the status, until it disconnects;
    ''' Enterprise Status (SyncStatus6) connects to every running job and takes only the database from it.
    ''' </summary>
    Private Sub cSyncAsyncMsgs_AsyncEventRecord(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal BlkPrefix As AgentMsgBlockPrefix,
                                                ByVal RecPrefix As AgentMsgRecordPrefix, ByVal ptrRec As IntPtr) Handles cSyncAsyncMsgs.AsyncEventRecord
        Select Case RecPrefix.RecType
            Case AgentMsg_RecType.recRunFromPreview : RunFromPreview = True
            Case AgentMsg_RecType.recRequestVersions : SendVersions(Sender, Agent, ptrRec)
            Case AgentMsg_RecType.Connect
                If Agent.agPgmID <> cSyncCommon.ProgIdStatus Then m_StatusAgent = Agent.AgentConnect.AgentId.TargetGUID
                Dim DB() As String = {cAdoNet.JetPath, cAdoNet.SQLServerName, cAdoNet.SQLDBName}
                SendStatusTo(Agent.AgentConnect.AgentId.TargetGUID, AgentMsg_RecType.DatabaseInfo, New AgentMsg_DatabaseInfo With {.DBGuid = m_DBGuid,
                             .JetPathLen = (Len(DB(0)) + 1) * 2, .SQLServerLen = (Len(DB(1)) + 1) * 2, .SQLDBNameLen = (Len(DB(2)) + 1) * 2}, DB)
            Case AgentMsg_RecType.Disconnect
                If Agent.AgentConnect.AgentId.TargetGUID = m_StatusAgent Then m_StatusAgent = Guid.Empty
        End Select
        If RecPrefix.RecType <> AgentMsg_RecType.CancelJob Then Exit Sub
        Dim Cancel As New AgentMsg_CancelJob
        If RecPrefix.RecLength >= Marshal.SizeOf(RecPrefix) + Marshal.SizeOf(Cancel) Then Cancel = CType(Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_CancelJob)), AgentMsg_CancelJob)
        If Cancel.ExecId <> 0 AndAlso Cancel.ExecId <> ExecId Then Exit Sub
        cSPI.cSPILog.InsertMsg(String.Format("CancelJob from {0}: RelationId={1}", Agent.AgentName, Cancel.RelationId), True, True)
        If Cancel.RelationId = 0 Then CancelRequested = True Else SkipRelationId = Cancel.RelationId
        Dim Reply As New AgentMsg_CmdProcessed With {.Success = True}
        Dim p As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(Reply))
        Try
            Marshal.StructureToPtr(Reply, p, False)
            Sender.ASyncMsgSend(AgentMsg_RecType.CmdProcessedStatus, p, , Agent, , , , , , Marshal.SizeOf(Reply))
        Finally
            Marshal.FreeHGlobal(p)
        End Try
    End Sub

    ''' <summary>Answers recRequestVersions: the versions of the file on the root (recVersionsList, a header and a record a version).</summary>
    Private Sub SendVersions(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal ptrRec As IntPtr)
        Dim Request As AgentMsg_RequestVersions = CType(Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_RequestVersions)), AgentMsg_RequestVersions)
        Dim FilePath As String = Marshal.PtrToStringUni(New IntPtr(ptrRec.ToInt64 + Marshal.SizeOf(Request)))
        Dim Relation As DBTables.RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(Request.RelationId)
        If Relation Is Nothing Then Exit Sub
        Dim Versions As List(Of RelationSync.Version) = New RelationSync(Relation, 0).ListVersions(Request.RootNumber, FilePath)
        Dim HdrSize As Integer = Marshal.SizeOf(GetType(AgentMsg_VersionsListHdr)), RecSize As Integer = Marshal.SizeOf(GetType(AgentMsg_VersionsListRec))
        Dim p As IntPtr = Marshal.AllocHGlobal(HdrSize + Versions.Count * RecSize)
        Try
            Marshal.StructureToPtr(New AgentMsg_VersionsListHdr With {.RecCnt = Versions.Count}, p, False)
            For i As Integer = 0 To Versions.Count - 1
                Dim v As RelationSync.Version = Versions(i)
                Marshal.StructureToPtr(New AgentMsg_VersionsListRec With {.VersionNumber = v.Number, .EntryType = v.Letter, .Attributes = v.State.Attributes,
                                       .FileSize = v.State.Size, .CreateDate = v.State.Time, .ModDate = v.State.Time}, New IntPtr(p.ToInt64 + HdrSize + i * RecSize), False)
            Next
            Sender.ASyncMsgSend(AgentMsg_RecType.recVersionsList, p, , Agent, , , , , , HdrSize + Versions.Count * RecSize)
        Finally
            Marshal.FreeHGlobal(p)
        End Try
    End Sub
#End Region

    Private Sub Terminate()
        Try
            If QMgr IsNot Nothing Then QMgr.CancelJob(False)
            If cSyncAsyncMsgs IsNot Nothing Then
                If m_StatusAgent <> Guid.Empty Then cSyncAsyncMsgs.SendDisconnect(m_StatusAgent)
                cSyncAsyncMsgs.DeleteSelfFromDB()
                cSyncAsyncMsgs.Dispose()
            End If
            If AgentSet IsNot Nothing Then AgentSet.Dispose()
            If cAdoNet IsNot Nothing Then cAdoNet.CloseDB()
        Catch ex As Exception
            cSPI.cSPILog.InsertMsg("Ending SyncFiles: " & ex.Message, True, True)
        End Try
        cSPI.cSPILog.LogStop()
    End Sub

End Module
