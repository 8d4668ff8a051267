Imports System.Runtime.InteropServices
Imports SyncDBLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

Partial Public Class SyncScheduler

    Private m_optMissedJob As SyncCommonLib.SyncCommon.JobMissedOptions
    Private m_optMissedJobMax As TimeSpan

    ''' <summary>
    ''' mono-service keeps no start or stop timeout and its ServiceBase does not implement this request,
    ''' so there it is dropped.
    ''' </summary>
    Private Shadows Sub RequestAdditionalTime(ByVal milliseconds As Integer)
        Try
            MyBase.RequestAdditionalTime(milliseconds)
        Catch ex As NotImplementedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the scheduler's options from SPI_Control (MaxJobs: concurrent jobs, 0 for no limit;
    ''' RunMissedJobs: a JobMissedOptions; RunMissedJobsMax: minutes, for EnumRunIfWithin), opens the
    ''' message channel and registers it in AgentLogons, where the other programs find the scheduler.
    ''' </summary>
    Private Sub InitializeScheduler()
        Dim intRtnRoutine As Integer

        Try
            intRtnRoutine = cSPI.SPI_RoutinePush("SyncScheduler.InitializeScheduler")
            m_StartedScheduleIds = New Integer() {}
            m_OurDBGUID = New Guid(cSyncCommon.GetDatabaseGUID(True))
            m_optMaxJobs = cSyncCommon.SyncControlValueGet("MaxJobs", 0)
            m_optMissedJob = CType(cSyncCommon.SyncControlValueGet("RunMissedJobs", 0), SyncCommonLib.SyncCommon.JobMissedOptions)
            m_optMissedJobMax = TimeSpan.FromMinutes(cSyncCommon.SyncControlValueGet("RunMissedJobsMax", 24 * 60))
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Schedules)

            cSyncAsyncMsgs = New SyncAsyncMsgsLib.SyncAsyncMsgs(cSPI, cSyncCommon, , , paramTraceAgent)
            ServerSet = New QuaroTo.SPIServerSet(cSPI, cSyncAsyncMsgs.AsyncAgentSet, cAdoNet)
            ServerSet.Initialize(Nothing)
            cSyncAsyncMsgs.IdentifySelfInDB()
            m_SchedInitialized = True
            cSyncCommon.LogEvent(SPICommon.EventSeverity.Information, SPICommon.EventCategory.Scheduler, "Scheduler started on " & cSPI.SPI_GetComputerName & ". ")
        Catch ex As Exception
            m_SchedInitException = ex
            Throw
        Finally
            cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' One pass over the schedules and monitors. One that waits (W) and whose NextExecution has come, or
    ''' that was interrupted (R), is started when the balancing leaves room for it; one whose time passed
    ''' more than a minute ago missed its run and goes to ProcessMissedJobs. The next scan is at the next
    ''' execution, at most a minute away, or five seconds while a status window waits for a job it asked for.
    ''' </summary>
    Private Sub ScanScheduler()
        Dim intRtnRoutine As Integer
        Dim dbrSchedule As DBTables.SchedulesRow
        Dim NextScan As DateTime = Now.AddMinutes(1)

        Try
            intRtnRoutine = cSPI.SPI_RoutinePush("SyncScheduler.ScanScheduler")
            SyncLock m_LockNextScanTime
                m_NextScanTime = #1/1/1900#
            End SyncLock
            If m_Paused Then Exit Try
            cSyncAsyncMsgs.LockLists()
            Try
                m_NextRun = #12:00:00 AM#
                cSyncDBAccess.Tables.Schedules.Clear()
                If Not FillSchedulesTable() Then Exit Try
                'A schedule the desktop made has not yet run anywhere.
                For Each dbrSchedule In cSyncDBAccess.Tables.Schedules.Rows
                    If dbrSchedule.IsNull("LastStarted") Then dbrSchedule("LastStarted") = #1/1/1900#
                    If dbrSchedule.IsNull("SchedulerUsed") Then dbrSchedule("SchedulerUsed") = ""
                Next
                cSyncDBAccess.Tables.Schedules.AcceptChanges()
                cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons, False)
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)
                'A job we started counts as just started until it shows up busy or has finished, for five minutes at most.
                m_StartedScheduleIds = (From Row As DBTables.SchedulesRow In cSyncDBAccess.Tables.Schedules.Rows
                                        Where m_StartedScheduleIds.Contains(Row.ScheduleId) AndAlso (Row.Status = "W" OrElse Row.Status = "R") _
                                              AndAlso Row.LastStarted > DateTime.UtcNow.AddMinutes(-5) _
                                              AndAlso (Row.IsNull("LastCompleted") OrElse Row.LastCompleted < Row.LastStarted) Select Row.ScheduleId).ToArray
                ComputeSchedulerBalancing()

                For Each dbrSchedule In cSyncDBAccess.Tables.Schedules.Rows
                    Try
                        With dbrSchedule
                            If .Status = "R" OrElse (.Status = "W" AndAlso .NextExecution <= Now) Then
                                If IsJustStarted(dbrSchedule) OrElse m_AllowedSchedules <= 0 Then Continue For
                                If .Status = "W" AndAlso .ScheduleType <> SyncCommonLib.SyncCommon.SyncObjType.SyncSched AndAlso cSyncCommon.MonitorWindowEnd(dbrSchedule, Now) = Date.MinValue Then
                                    'A monitor runs inside its windows only; outside them it waits for the next to open.
                                    MonitorWindowClosed(dbrSchedule)
                                ElseIf .Status = "W" AndAlso .ScheduleType = SyncCommonLib.SyncCommon.SyncObjType.SyncSched AndAlso Now.Subtract(.NextExecution).TotalMinutes > 1 Then
                                    ProcessMissedJobs(m_optMissedJob, m_optMissedJobMax, .NextExecution, dbrSchedule)
                                Else
                                    RunJob(dbrSchedule)
                                End If
                            ElseIf .Status = "W" Then
                                SetNextRunTime(.NextExecution, True, dbrSchedule)
                            End If
                        End With
                    Catch ex As Exception
                        cSyncCommon.DebugNotify(ex)
                    End Try
                Next

                If m_PendingObjChanges.Count > 0 Then ProcessJobChange()
                SendToAllSyncStatus()
            Finally
                cSyncAsyncMsgs.UnlockLists()
            End Try
            If m_NextRun <> #12:00:00 AM# AndAlso m_NextRun < NextScan Then NextScan = m_NextRun
            If m_StartedJobs.Exists(Function(Job) Job.RequestorAgent.agPgmID = cSyncCommon.ProgIdStatusD) AndAlso Now.AddSeconds(5) < NextScan Then NextScan = Now.AddSeconds(5)

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            SetNextScanTime(-1, NextScan)
            cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' A monitor due while none of its windows is open waits for the next to open: it missed its run when it
    ''' was due more than a minute ago, else (as the desktop makes it: due at once) it is only moved on.
    ''' </summary>
    Private Sub MonitorWindowClosed(ByVal Monitor As DBTables.SchedulesRow)
        If Now.Subtract(Monitor.NextExecution).TotalMinutes > 1 Then
            ScheduleWasMissed(Monitor)
        Else
            cSyncCommon.Reschedule(Nothing, Nothing, Nothing, Monitor)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
            QueueChange(Monitor)
        End If
        If Monitor.Status = "W" Then SetNextRunTime(Monitor.NextExecution, True, Monitor)
    End Sub

    ''' <summary>Queues a changed schedule row for the desktops; ProcessJobChange sends the queue after the scan.</summary>
    Private Sub QueueChange(ByVal ScheduleItem As DBTables.SchedulesRow)
        Dim Change As AgentMsg_PropertyChange

        With ScheduleItem
            Change.DBGuid = m_OurDBGUID
            Change.PropertyType = If(.ScheduleType = SyncCommonLib.SyncCommon.SyncObjType.SyncSched, PropertyPageTypes.Schedule, PropertyPageTypes.Monitor)
            Change.Flags = SyncPropFlags.spFlagsChanged
            Change.FolderId = .DesktopFolderId
            Change.ScheduleId = .ScheduleId
            Change.NextExecution = .NextExecution
            m_PendingObjChanges.Enqueue(Change)
            m_PendingNameChanges.Enqueue(.ScheduleName)
        End With
    End Sub

    ''' <summary>
    ''' Sends each Admin program whose users' lock statuses changed all the statuses of its users: one
    ''' recLockStatus record per file and locked-out user, the first flagged MsgFlagStartStructure, the last
    ''' MsgFlagEndStructure. No status at all is one record without a body carrying both flags.
    ''' </summary>
    Private Sub SendLockStatus()
        Dim intRtnRoutine As Integer
        Dim Records As New List(Of StatusRec)
        Dim lngPos As Integer
        Dim Monitored As MonitoredAgent
        Dim Edge As StatusRec

        Try
            intRtnRoutine = cSPI.SPI_RoutinePush("SyncScheduler.SendLockStatus")
            cSyncAsyncMsgs.LockLists()
            For lngPos = 0 To cSyncAsyncMsgs.MonitoredAgents.Length - 1
                Monitored = cSyncAsyncMsgs.MonitoredAgents(lngPos)
                If Monitored Is Nothing OrElse Monitored.Agent.agPgmID <> SPICommon.AgentPgmIDs.Admin OrElse Monitored.LockUserIds Is Nothing Then Continue For
                If Not Monitored.LockUserIds.Values.Any(Function(Statuses) Statuses.NeedToSend) Then Continue For
                For Each Statuses As InternalLockStatuses In Monitored.LockUserIds.Values
                    Statuses.NeedToSend = False
                    If Statuses.StatusList Is Nothing Then Continue For
                    For Each Status As InternalLockStatus In Statuses.StatusList
                        If Status.BlockedUsers Is Nothing OrElse Status.BlockedUsers.Count = 0 Then
                            Records.Add(LockStatusRecord(Status.FilePath, Status.LockingUserId, Nothing))
                        Else
                            For Each Blocked As InternalLockUserId In Status.BlockedUsers
                                Records.Add(LockStatusRecord(Status.FilePath, Status.LockingUserId, Blocked.UserId))
                            Next
                        End If
                    Next
                Next
                If Records.Count = 0 Then Records.Add(NewStatusRec(AgentMsg_RecType.recLockStatus, Nothing))
                Edge = Records(0)
                Edge.RecPrefix.Flags = Edge.RecPrefix.Flags Or MsgRecordPrefixFlags.MsgFlagStartStructure
                Records(0) = Edge
                Edge = Records(Records.Count - 1)
                Edge.RecPrefix.Flags = Edge.RecPrefix.Flags Or MsgRecordPrefixFlags.MsgFlagEndStructure
                Records(Records.Count - 1) = Edge
                SendStatusToDestination(lngPos, Records)
                FreeStatusRecs(Records)
            Next
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            FreeStatusRecs(Records)
            cSyncAsyncMsgs.UnlockLists()
            cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

    Private Function LockStatusRecord(ByVal FilePath As String, ByVal LockingUserId As String, ByVal LockedUserId As String) As StatusRec
        Dim Rec As AgentMsg_LockStatus
        Rec.LenFilePath = StringBytes(FilePath)
        Rec.LenLockingUserId = StringBytes(LockingUserId)
        Rec.LenLockedUserId = StringBytes(LockedUserId)
        Return NewStatusRec(AgentMsg_RecType.recLockStatus, Rec, FilePath, LockingUserId, LockedUserId)
    End Function

    ''' <summary>
    ''' The status records for the status window MonitoredAgents(IdxStatus): first a DatabaseInfo record with our
    ''' database (Jet path, SQL server, database name), which the window's commands open; then the JobOpenStatus
    ''' records: for one that asked us to start jobs, those jobs once they run (their SyncFiles found in
    ''' AgentLogons by ExecId); for any other, every schedule and monitor. Each holds the schedule's state and
    ''' times (seconds since 1 Jan 2004), the user's rights on it and the agent of its running job.
    ''' </summary>
    Private Sub GetStatusRecords(ByVal Records As List(Of StatusRec), ByVal IdxStatus As Integer)
        Dim Requestor As MonitoredAgent = cSyncAsyncMsgs.MonitoredAgents(IdxStatus)
        Dim Requested As List(Of StartedJobInfo) = m_StartedJobs.FindAll(Function(Job) Job.RequestorAgent Is Requestor.Agent)
        Dim objSyncObjSecurity As New SyncObjSecurityLib.SyncObjSecurity(cSPI, cSyncCommon)
        Dim Rec As AgentMsg_Schedule
        Dim Logons() As DataRow
        Dim DBInfo As New AgentMsg_DatabaseInfo With {.DBGuid = m_OurDBGUID, .JetPathLen = StringBytes(cAdoNet.JetPath),
            .SQLServerLen = StringBytes(cAdoNet.SQLServerName), .SQLDBNameLen = StringBytes(cAdoNet.SQLDBName)}

        Records.Add(NewStatusRec(AgentMsg_RecType.DatabaseInfo, DBInfo, cAdoNet.JetPath, cAdoNet.SQLServerName, cAdoNet.SQLDBName))
        cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Security, False)
        cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Security)
        For Each Schedule As DBTables.SchedulesRow In cSyncDBAccess.Tables.Schedules.Rows
            Logons = cSyncDBAccess.Tables.AgentLogons.Select("AgentPgmID = " & CInt(cSyncCommon.ProgIdSyncFiles) & " AND ExecId = " & Schedule.ExecId)
            If Requested.Count > 0 AndAlso (Schedule.ExecId = 0 OrElse Logons.Length = 0 OrElse Not Requested.Exists(Function(Job) Job.ScheduleId = Schedule.ScheduleId)) Then Continue For
            Rec = New AgentMsg_Schedule With {.DBGuid = m_OurDBGUID, .ScheduleId = Schedule.ScheduleId, .SchedType = Schedule.ScheduleType,
                .Status = CChar(Schedule.Status), .LastExecId = Schedule.ExecId, .LastStarted = Seconds2004(Schedule, "LastStarted"),
                .LastCompleted = Seconds2004(Schedule, "LastCompleted"), .NextExecution = Seconds2004(Schedule, "NextExecution"),
                .LastDuration = If(Schedule.IsNull("LastDuration"), 0, Schedule.LastDuration),
                .SecGranted = objSyncObjSecurity.EffectiveRights(Schedule.DesktopFolderId, Schedule.ScheduleId, 0, cSyncDBAccess.Tables.Security, (Schedule.Flags And 8) <> 0, Requestor.UserGroups)}
            Dim AgentName As String = "", AgentAccess As String = ""
            If Logons.Length > 0 Then
                Dim Logon As DBTables.AgentLogonsRow = CType(Logons(0), DBTables.AgentLogonsRow)
                Rec.AgentGUID = New Guid(Logon.AgentGUID)
                Rec.AgentPort = Logon.AgentPort
                AgentName = Logon.Computer
                AgentAccess = Logon.AgentIPAddr
            End If
            Rec.LenSchedName = StringBytes(Schedule.ScheduleName)
            Rec.LenAgentName = StringBytes(AgentName)
            Rec.LenAgentAccess = StringBytes(AgentAccess)
            Records.Add(NewStatusRec(AgentMsg_RecType.JobOpenStatus, Rec, Schedule.ScheduleName, AgentName, AgentAccess))
        Next
    End Sub

    Private Shared Function Seconds2004(ByVal Row As DataRow, ByVal Column As String) As Integer
        If Row.IsNull(Column) OrElse CDate(Row(Column)) < #1/1/2004# Then Return 0
        Return CInt(CDate(Row(Column)).Subtract(#1/1/2004#).TotalSeconds)
    End Function

    ''' <summary>Bytes of a string as the records carry it: UTF-16 with its terminator; none for Nothing.</summary>
    Private Shared Function StringBytes(ByVal Text As String) As Integer
        Return If(Text Is Nothing, 0, (Len(Text) + 1) * 2)
    End Function

    ''' <summary>A record of RecType: the structure Rec (none when Nothing), then the strings, in memory of its own.</summary>
    Private Function NewStatusRec(ByVal RecType As AgentMsg_RecType, ByVal Rec As Object, ByVal ParamArray Strings() As String) As StatusRec
        Dim NewRec As StatusRec
        Dim lngLen As Integer = If(Rec Is Nothing, 0, Marshal.SizeOf(Rec)) + Strings.Sum(Function(Text) StringBytes(Text))
        Dim ptrNext As IntPtr

        NewRec.RecPrefix.RecType = RecType
        NewRec.RecPrefix.RecLength = Marshal.SizeOf(NewRec.RecPrefix) + lngLen
        If lngLen = 0 Then Return NewRec
        NewRec.ptrRecord = cSPI.SPI_MemoryAllocate(lngLen)
        Marshal.StructureToPtr(Rec, NewRec.ptrRecord, False)
        ptrNext = NewRec.ptrRecord.ToInt64 + Marshal.SizeOf(Rec)
        For Each Text As String In Strings
            If Text Is Nothing Then Continue For
            CopyMemoryString(ptrNext, Text, StringBytes(Text))
            ptrNext = ptrNext.ToInt64 + StringBytes(Text)
        Next
        Return NewRec
    End Function

    Private Sub FreeStatusRecs(ByVal Records As List(Of StatusRec))
        For Each CurrRec As StatusRec In Records
            If CurrRec.ptrRecord <> IntPtr.Zero Then cSPI.SPI_MemoryFree(CurrRec.ptrRecord)
        Next
        Records.Clear()
    End Sub

    ''' <summary>
    ''' CancelJob from SyncCmd (/XStopAll): asks every job running on this computer (a SyncFiles with an
    ''' ExecId in AgentLogons) to cancel, then answers with the number asked.
    ''' </summary>
    Private Sub CancelRunningJobs(ByVal Agent As SPIAgentSetLib.SPIAgentItem)
        Dim intRtnRoutine As Integer
        Dim Count As Integer

        Try
            intRtnRoutine = cSPI.SPI_RoutinePush("SyncScheduler.CancelRunningJobs")
            cSyncAsyncMsgs.LockLists()
            cSyncAsyncMsgs.FindActiveAgentsInDB()
            For Each Logon As DBTables.AgentLogonsRow In cSyncDBAccess.Tables.AgentLogons.Select("AgentPgmID = " & CInt(cSyncCommon.ProgIdSyncFiles) & " AND ExecId <> 0")
                If StrComp(Logon.Computer, cSPI.SPI_GetComputerName, CompareMethod.Text) = 0 AndAlso _
                        cSyncAsyncMsgs.SendCancel(New Guid(Logon.AgentGUID), 0, Logon.ExecId) Then Count += 1
            Next
            SendCmdProcessed(Agent, True, String.Format("{0} jobs asked to cancel. ", Count))
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
            SendCmdProcessed(Agent, False, ex.Message)
        Finally
            cSyncAsyncMsgs.UnlockLists()
            cSPI.SPI_RoutinePop(intRtnRoutine)
        End Try
    End Sub

End Class
