' Accepts journaling file-task requests and either parks each one as a new timed item in
' m_JrnlWorkQueue or folds it into an item already waiting there or in m_ExpediteJrnlQueue.
' Earlier items are found through m_JrnlWorkQueueIndexes, which maps two kinds of key (node id
' plus upper-cased file name, and IdxRel~VolumeKey~FRN) to arrays of requests. Merging pairs
' rename-old with rename-new events, reconciles agent lock reports with their closes, and moves
' items between the two queues with new process times. Every method holds the m_LockQueues mutex
' for its whole body and releases it in Finally. Every method sets m_JrnlWorkQueued after adding
' an item so that whatever waits on it wakes.
Option Explicit On
Imports System.Text
Imports System.Threading
Imports SPICommonLib.SPIExtensionsCls
Imports SyncFileTaskLib.FileTaskRequest
Imports SPIAgentSetLib.SPIAgentItem

Partial Public Class TaskQueueManager

    '''''''''''''''''''''
    Public Function QueueJrnlWork(ByVal Request As SyncFileTaskLib.FileTaskRequest _
                                  , Optional ByRef RenameMatched As Boolean = False _
                                  , Optional ByVal ClearFRN As Boolean = False) As Boolean
        Dim Msg As StringBuilder = Nothing
        Dim ActionPath As SyncFileTaskLib.FileTaskRequest.ActionPath
        Dim ExistingQueueItem As SyncFileTaskLib.FileTaskRequest = Nothing
        Dim TaskRequest As SyncFileTaskLib.FileTaskRequest
        Dim TaskQueueKey As String
        Dim Index As Integer
        ' Keys used to find the matched item in whichever queue holds it, computed before any
        ' field that feeds JrnlItemKey is changed.
        Dim CloseJrnlItemKey As String, LockJrnlItemKey As String
        Dim TaskRequestArray() As SyncFileTaskLib.FileTaskRequest
        Dim RoutineLevel As Integer

        Try
            ' Taken before any queue or index is touched; the Finally block releases it on every
            ' exit, including Exit Function, the GoTo exits and a rethrown exception.
            m_LockQueues.WaitOne()

            ' The returned level is kept so the Finally block can pop back to exactly this depth.
            RoutineLevel = SPIMsgManager.cSPI.SPI_RoutinePush("TaskQueueManager.QueueJrnlWork", SPIErrType.Ignore)

            ' Reset first so the caller sees True only when this call pairs a rename-new with a
            ' queued rename-old under a different name.
            RenameMatched = False
            ' Thrown inside the Try, so it passes through the Catch (logged, rethrown) and the
            ' mutex is still released.
            If Request Is Nothing Then Throw New ApplicationException("FileTaskRequest is nothing.")
            If (Request.ActionPaths Is Nothing) Then
                SPIMsgManager.cSPI.cSPILog.InsertMsg( _
                    "FileTaskRequest ActionPaths is nothing. " & ControlChars.NewLine & Request.ToString(), True, True)
                ' No paths means there is no trigger path to key on, so nothing is queued and the
                ' function returns its default False.
                Exit Function
            End If
            ' With every FRN zeroed no FRN key is built or matched below, so only the name key is
            ' used.
            If ClearFRN Then
                For Each ActionPath In Request.ActionPaths
                    ActionPath.FRN = 0
                Next
            End If
            ' Update the Journaling timestamp
            With Request
                .FileAction = SyncAsyncMsgsLib.SyncAsyncMsgs.ActionRequests.JournalingRequest
                .JrnlStartTime = Date.UtcNow
                ' An agent lock report drops the trigger path's FRN, so the lookup below falls
                ' back to the name key.
                If .Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent Then
                    .ActionPaths(.TriggerPathIdx).FRN = 0
                End If
                ' Add/update our dual-key FRN Index
                Dim TaskRequestLockClose() As SyncFileTaskLib.FileTaskRequest = Nothing
                ' Name key, for example NodeItemId "N7" and file "Report.txt" give "N7REPORT.TXT";
                ' the upper-casing makes the lookup ignore case.
                TaskQueueKey = (.NodeItemId + .PrimaryFileName.ToUpper())
                ' The FRN key is only built when the trigger path has an FRN; otherwise Msg stays
                ' Nothing and only the name key is used.
                If .ActionPaths(.TriggerPathIdx).FRN <> 0 Then
                    Msg = New StringBuilder(256)
                    Msg.Append(.IdxRel.ToString())
                    Msg.Append("~"c)
                    Msg.Append(.ActionPaths(.TriggerPathIdx).VolumeKey)
                    Msg.Append("~"c)
                    ' The finished FRN key reads like "3~V1~12345" for IdxRel 3, VolumeKey "V1"
                    ' and FRN 12345, and it is looked up before the name key.
                    Msg.Append(.ActionPaths(.TriggerPathIdx).FRN.ToString())
                    ' TryGetValue leaves TaskRequestLockClose Nothing on a miss, which drives the
                    ' fallback below.
                    m_JrnlWorkQueueIndexes.TryGetValue(Msg.ToString, TaskRequestLockClose)
                    If SPIMsgManager.cSPI.cSPILog.LogIsActive AndAlso Not (TaskRequestLockClose Is Nothing) Then
                        SPIMsgManager.cSPI.cSPILog.InsertMsg("Matched on FRN Key=" & Msg.ToString(), True, True)
                    End If
                End If

                If (TaskRequestLockClose Is Nothing) Then
                    ' Falls back to the name key when there was no FRN or no FRN match.
                    m_JrnlWorkQueueIndexes.TryGetValue(TaskQueueKey, TaskRequestLockClose)

                    ' A locked close with no queued match is not treated as locked
                    If (.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent) _
                            AndAlso (.MonReason And SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close) _
                            AndAlso TaskRequestLockClose Is Nothing Then
                        ' Clearing the flag lets this close be handled as an ordinary close
                        ' instead of one completing a lock.
                        .Flags = .Flags And (Not SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent)
                    End If
                End If

                If Not (TaskRequestLockClose Is Nothing) Then
                    ' An index array can hold several requests; the first one on the same trigger
                    ' path, with the same locked state and still present in either queue, is taken
                    ' as the item to merge into.
                    For Each TaskRequest In TaskRequestLockClose
                        ' Be sure the triggering action-path is the same
                        If (.TriggerPathIdx = TaskRequest.TriggerPathIdx) Then
                            ' Index arrays can still list requests that have left both queues, so
                            ' presence in a queue is checked under the item's own key.
                            LockJrnlItemKey = JrnlItemKey(TaskRequest)
                            ' For each match still waiting on its own delay time
                            If (m_JrnlWorkQueue.ContainsKey(LockJrnlItemKey)) AndAlso ((.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent) = (TaskRequest.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent)) Then
                                ExistingQueueItem = TaskRequest
                                Exit For
                            ElseIf m_ExpediteJrnlQueue.ContainsKey(LockJrnlItemKey) AndAlso ((.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent) = (TaskRequest.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent)) Then
                                ExistingQueueItem = TaskRequest
                                Exit For
                            End If
                        End If
                    Next
                    ' Index entries exist but none is live, so the request is queued as new and
                    ' appended to the existing arrays.
                    If (ExistingQueueItem Is Nothing) Then GoTo QueueThisRequest

                    If (.TriggerPathIdx <> ExistingQueueItem.TriggerPathIdx) Then
                        .ActionPaths(.TriggerPathIdx).FRN = 0 ' FRN will be unknown on close
                        If (.ActionPaths(.TriggerPathIdx).USN <> 0) AndAlso (ExistingQueueItem.ActionPaths(ExistingQueueItem.TriggerPathIdx).USN <> 0) Then
                            ExistingQueueItem.Flags = ExistingQueueItem.Flags Or SyncFileTaskLib.FileTaskRequest.RequestFlags.CircularRename
                        End If
                    End If

                    ' Same path and FRN, queued rename-old and incoming rename-new: this request
                    ' supplies the new name for the queued rename.
                    If (.TriggerPathIdx = ExistingQueueItem.TriggerPathIdx) AndAlso _
                        (ExistingQueueItem.ActionPaths(.TriggerPathIdx).FRN = .ActionPaths(.TriggerPathIdx).FRN) AndAlso _
                        ExistingQueueItem.ChangeEvent = SPIAgentSetLib.SPIAgentItem.MonitorChangeEvents.ReNameOld AndAlso _
                        .ChangeEvent = SPIAgentSetLib.SPIAgentItem.MonitorChangeEvents.ReNameNew Then
                        ' We have the new name for the queued rename
                        If Not .Subfolder.Equals(ExistingQueueItem.Subfolder, StringComparison.InvariantCultureIgnoreCase) _
                            OrElse Not .PrimaryFileName.Equals(ExistingQueueItem.PrimaryFileName, StringComparison.InvariantCultureIgnoreCase) Then
                            ' Rename
                            RenameMatched = True
                            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                SPIMsgManager.cSPI.cSPILog.InsertMsg("Matched for full rename. NewName=" & .Subfolder & .PrimaryFileName, True, True)
                            End If
                        ElseIf SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                            ' Case change
                            SPIMsgManager.cSPI.cSPILog.InsertMsg("Matched for case change rename. NewName=" & .Subfolder & .PrimaryFileName, True, True)
                        End If
                        ' Both reason sets are kept on the queued item, and the incoming request
                        ' itself is not queued, so the function returns False.
                        ExistingQueueItem.MonReason = ExistingQueueItem.MonReason Or .MonReason
                        ' Each action path of the queued item gets the new subfolder and file
                        ' name, not just the trigger path.
                        For Index = 0 To UBound(.ActionPaths)
                            ExistingQueueItem.ActionPaths(Index).NewFileName = .Subfolder & .PrimaryFileName
                        Next
                        ' An item not yet due is pulled forward to one second from now; it is
                        ' removed under its old key before WhenToProcess changes and re-added
                        ' under the new one. An item already due is left as it is.
                        If Date.Compare(ExistingQueueItem.WhenToProcess, Date.UtcNow) >= 0 Then
                            'not yet ready to process - update delay
                            m_JrnlWorkQueue.Remove(JrnlItemKey(ExistingQueueItem))
                            ExistingQueueItem.WhenToProcess = Date.UtcNow.AddSeconds(1)
                            m_JrnlWorkQueue.Add(JrnlItemKey(ExistingQueueItem), ExistingQueueItem)
                        End If
                        GoTo QueueThisRequestExit
                    End If

                    ' Reverse order: a rename-new is already queued and the matching rename-old
                    ' arrives on the same path and FRN.
                    If (.TriggerPathIdx = ExistingQueueItem.TriggerPathIdx) AndAlso _
                        (ExistingQueueItem.ActionPaths(.TriggerPathIdx).FRN = .ActionPaths(.TriggerPathIdx).FRN) AndAlso _
                        ExistingQueueItem.ChangeEvent = SPIAgentSetLib.SPIAgentItem.MonitorChangeEvents.ReNameNew AndAlso _
                        .ChangeEvent = SPIAgentSetLib.SPIAgentItem.MonitorChangeEvents.ReNameOld Then
                        'Throw out the stale Rename New before saving the Rename Old
                        SPIMsgManager.cSPI.cSPILog.InsertMsg("Discarding old Rename New so we can keep a Rename Old. ", True, True)
                        ' After the stale item is released and cleared, control leaves this block
                        ' and falls through to QueueThisRequest, so the incoming rename-old is
                        ' queued as a new item.
                        ReleaseJrnlWorkItem(ExistingQueueItem)
                        ExistingQueueItem = Nothing
                    Else
                        ' Update the queued Change-Event to ReNameOld
                        If (ExistingQueueItem.ChangeEvent = SPIAgentSetLib.SPIAgentItem.MonitorChangeEvents.FileClose OrElse _
                                ExistingQueueItem.ChangeEvent = SPIAgentSetLib.SPIAgentItem.MonitorChangeEvents.LockClose) Then
                            ' A queued close or lock-close takes on the rename-old event, so the
                            ' rename is not lost behind the close.
                            If .ChangeEvent = SPIAgentSetLib.SPIAgentItem.MonitorChangeEvents.ReNameOld Then
                                ' ReNameOld gets priority
                                ExistingQueueItem.ChangeEvent = .ChangeEvent
                                SPIMsgManager.cSPI.cSPILog.InsertMsg("ChangeEvent altered to " & .ChangeEvent.ToString(), True, True)
                            End If
                        End If

                        ' Missing USN or FRN values on the queued trigger path are filled in from
                        ' the incoming request, and existing non-zero values are kept.
                        If ExistingQueueItem.ActionPaths(.TriggerPathIdx).USN = 0 Then
                            ExistingQueueItem.ActionPaths(.TriggerPathIdx).USN = .ActionPaths(.TriggerPathIdx).USN
                        End If
                        ' Zero FRN converts to False, so this runs only when the queued item lacks
                        ' an FRN and the incoming one has it; Msg was built earlier because that
                        ' FRN is non-zero.
                        If (ExistingQueueItem.ActionPaths(.TriggerPathIdx).FRN = 0) AndAlso (.ActionPaths(.TriggerPathIdx).FRN) Then
                            ExistingQueueItem.ActionPaths(.TriggerPathIdx).FRN = .ActionPaths(.TriggerPathIdx).FRN
                            ' Indexing the queued item under the FRN key lets later events that
                            ' carry only the FRN find it; an existing array grows by one slot,
                            ' otherwise a one-element array is added.
                            If m_JrnlWorkQueueIndexes.ContainsKey(Msg.ToString) Then
                                ReDim Preserve m_JrnlWorkQueueIndexes(Msg.ToString)(UBound(m_JrnlWorkQueueIndexes(Msg.ToString())) + 1)
                                m_JrnlWorkQueueIndexes(Msg.ToString)(UBound(m_JrnlWorkQueueIndexes(Msg.ToString()))) = _
                                    ExistingQueueItem
                                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes array item added for JrnlItemNumber={0}, Key={1}", ExistingQueueItem.JrnlItemNumber, Msg.ToString), True, True)
                                End If
                            Else
                                m_JrnlWorkQueueIndexes.Add(Msg.ToString, New SyncFileTaskLib.FileTaskRequest() {ExistingQueueItem})
                                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes entry added for JrnlItemNumber={0}, Key={1}", ExistingQueueItem.JrnlItemNumber, Msg.ToString), True, True)
                                End If
                            End If
                        End If

                        ' A lock report without a close event
                        If (.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent) _
                            AndAlso ((.MonReason And SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close) = 0) Then
                            ' A second lock report for an already locked item is dropped. If the
                            ' item carried a close, that close is stripped and
                            ' m_PendingLockCloses, which counts locked items holding a close, is
                            ' lowered by one.
                            If (ExistingQueueItem.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent) Then
                                If (ExistingQueueItem.MonReason And SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close) Then
                                    ExistingQueueItem.MonReason = ExistingQueueItem.MonReason And Not SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close
                                    m_PendingLockCloses -= 1
                                End If
                                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Ignoring duplicate lock and removing Close event for a Lock for JrnlItemNumber=" & ExistingQueueItem.JrnlItemNumber, True, True)
                                End If
                                ' Nothing new is queued, so the function returns False.
                                GoTo QueueThisRequestExit
                            Else
                                ' First appearance for lock, mark ExistingQueueItem as locked and requeue it
                                ExistingQueueItem.Flags = (ExistingQueueItem.Flags Or SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent)
                                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Updating existing entry to mark it as locked for JrnlItemNumber=" & ExistingQueueItem.JrnlItemNumber, True, True)
                                End If
                                ' Remove the file-task from the current queue bucket
                                LockJrnlItemKey = JrnlItemKey(ExistingQueueItem)
                                If (m_JrnlWorkQueue.ContainsKey(LockJrnlItemKey)) Then
                                    m_JrnlWorkQueue.Remove(LockJrnlItemKey)
                                Else
                                    m_ExpediteJrnlQueue.Remove(LockJrnlItemKey)
                                End If
                                ' Hold in the work queue until the close arrives
                                ExistingQueueItem.TriggerPathIdx = .TriggerPathIdx
                                ' A fixed far-future time keeps the locked item parked in the work
                                ' queue until a matching close moves it to the expedite queue.
                                ExistingQueueItem.WhenToProcess = #6/1/2059#
                                ' A fresh JrnlItemNumber is assigned while the item is out of both
                                ' queues, then it is re-added under its new key.
                                m_JrnlItemNumber += 1
                                ExistingQueueItem.JrnlItemNumber = m_JrnlItemNumber
                                m_JrnlWorkQueue.Add(JrnlItemKey(ExistingQueueItem), ExistingQueueItem)
                                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Added JrnlItemNumber=" & ExistingQueueItem.JrnlItemNumber, True, True)
                                End If
                                m_JrnlWorkQueued.Set()
                                GoTo QueueThisRequestExit
                            End If
                        End If
                        ' If the close follows a lock on the queued item, add the close
                        ' to the queued item and queue it for expedite processing
                        If (.MonReason And SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close) Then
                            ' The close is treated as ending a lock when the incoming request is a
                            ' lock report or the queued item was marked as a folder event.
                            If ((.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent) OrElse (ExistingQueueItem.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.FolderEvent)) Then
                                ' Applies only while the queued item is locked and has not yet
                                ' taken a close.
                                If (ExistingQueueItem.Flags And SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent) AndAlso _
                                        ((ExistingQueueItem.MonReason And SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close) = 0) Then

                                    ' The agent set is cloned on first use and kept in
                                    ' m_LocalAgentSet for later lock checks.
                                    If m_LocalAgentSet Is Nothing Then m_LocalAgentSet = m_PrimaryAgentSet.Clone(SPIMsgManager.cSPI, True, True, False, Nothing)

                                    ' After 4 seconds, ignore the unlock close while the file is still locked
                                    If (Date.UtcNow - ExistingQueueItem.WhenCreated).TotalSeconds > 4 AndAlso IsFileAccessLocked(Request, m_LocalAgentSet) Then
                                        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Ignoring unlock close for JrnlItemNumber={0}", Request.JrnlItemNumber), True, True)

                                        ' Marking the queued item as a folder event makes later
                                        ' closes for it pass the check above again. The incoming
                                        ' request is rewritten in place as a basic close with lock
                                        ' and folder flags cleared, and the function returns
                                        ' False.
                                        ExistingQueueItem.Flags = ExistingQueueItem.Flags Or SyncFileTaskLib.FileTaskRequest.RequestFlags.FolderEvent
                                        ExistingQueueItem.MonReason = ExistingQueueItem.MonReason And (Not SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close)
                                        Request.Flags = Request.Flags And (Not (SyncFileTaskLib.FileTaskRequest.RequestFlags.FolderEvent Or SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent))
                                        Request.MonReason = SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.BasicClose
                                        QueueJrnlWork = False
                                        GoTo QueueThisRequestExit
                                    End If

                                    If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg("Replacing Lock request with Close Event for JrnlItemNumber=" & ExistingQueueItem.JrnlItemNumber, True, True)
                                    ' The close is merged into the locked item, which now counts
                                    ' as one more pending lock close; that counter is lowered
                                    ' again if a later duplicate lock strips this close.
                                    ExistingQueueItem.MonReason = ExistingQueueItem.MonReason Or .MonReason
                                    m_PendingLockCloses += 1
                                    ' Remove the file-task from the current queue bucket
                                    CloseJrnlItemKey = JrnlItemKey(ExistingQueueItem)
                                    If (m_JrnlWorkQueue.ContainsKey(CloseJrnlItemKey)) Then
                                        m_JrnlWorkQueue.Remove(CloseJrnlItemKey)
                                    Else
                                        m_ExpediteJrnlQueue.Remove(CloseJrnlItemKey)
                                    End If
                                    ' Queue for expedite processing
                                    If .OpenRetriesAttempted > 0 OrElse .FileRetriesAttempted > 0 Then
                                        If .OpenRetriesAttempted > ExistingQueueItem.OpenRetriesAttempted Then ExistingQueueItem.OpenRetriesAttempted = .OpenRetriesAttempted
                                        If .FileRetriesAttempted > ExistingQueueItem.FileRetriesAttempted Then ExistingQueueItem.FileRetriesAttempted = .FileRetriesAttempted
                                        ExistingQueueItem.WhenToProcess = .WhenToProcess
                                    Else
                                        ' Give a little time to look for concurrent events before processing this request.
                                        ExistingQueueItem.WhenToProcess = Date.UtcNow.AddSeconds(3)
                                    End If
                                    m_JrnlItemNumber += 1
                                    ExistingQueueItem.JrnlItemNumber = m_JrnlItemNumber
                                    ' Moved to the expedite queue with a new JrnlItemNumber; the
                                    ' function still returns False.
                                    m_ExpediteJrnlQueue.Add(JrnlItemKey(ExistingQueueItem), ExistingQueueItem)
                                    If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                        SPIMsgManager.cSPI.cSPILog.InsertMsg("Added JrnlItemNumber=" & ExistingQueueItem.JrnlItemNumber, True, True)
                                    End If
                                    m_JrnlWorkQueued.Set()
                                    GoTo QueueThisRequestExit
                                End If
                            End If
                        End If
                        ' Default merge: the queued item gains the incoming reason bits and stays
                        ' in its current queue.
                        ExistingQueueItem.MonReason = ExistingQueueItem.MonReason Or .MonReason

                        ' If new time to process
                        If Date.Compare(.WhenToProcess, ExistingQueueItem.WhenToProcess) <> 0 AndAlso (ExistingQueueItem.MonReason And (SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.ConRename Or SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.EnRename)) = 0 Then
                            ' Can't update queued items once key values are being used
                            If m_ExpediteJrnlQueue.ContainsKey(JrnlItemKey(ExistingQueueItem)) Then
                                m_ExpediteJrnlQueue.Remove(JrnlItemKey(ExistingQueueItem))
                                ExistingQueueItem.WhenToProcess = .WhenToProcess
                                m_ExpediteJrnlQueue.Add(JrnlItemKey(ExistingQueueItem), ExistingQueueItem)
                            Else
                                m_JrnlWorkQueue.Remove(JrnlItemKey(ExistingQueueItem))
                                ExistingQueueItem.WhenToProcess = .WhenToProcess
                                m_JrnlWorkQueue.Add(JrnlItemKey(ExistingQueueItem), ExistingQueueItem)
                            End If
                            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Existing entry updated, JrnlItemNumber={0}, WhenToProcess.ToLocalTime={1}", ExistingQueueItem.JrnlItemNumber, ExistingQueueItem.WhenToProcess.ToLocalTime()), True, True)
                            End If
                        Else
                            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Existing entry updated, JrnlItemNumber={0}", ExistingQueueItem.JrnlItemNumber), True, True)
                            End If
                        End If
                        GoTo QueueThisRequestExit
                    End If
                End If
QueueThisRequest:
                ' Each new queue entry gets the next JrnlItemNumber before its key is computed.
                m_JrnlItemNumber += 1
                .JrnlItemNumber = m_JrnlItemNumber
                m_JrnlWorkQueue.Add(JrnlItemKey(Request), Request)
                ' TaskRequestLockClose is Nothing only when both lookups that were tried missed,
                ' so plain Add cannot hit an existing name or FRN key here.
                If (TaskRequestLockClose Is Nothing) Then
                    m_JrnlWorkQueueIndexes.Add(TaskQueueKey, New SyncFileTaskLib.FileTaskRequest() {Request})
                    If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                        SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes entry added for JrnlItemNumber={0}, Key={1}", Request.JrnlItemNumber, TaskQueueKey), True, True)
                    End If
                    ' FRN is tested as a number, so any non-zero FRN also indexes the request
                    ' under the FRN key built into Msg.
                    If .ActionPaths(.TriggerPathIdx).FRN Then
                        m_JrnlWorkQueueIndexes.Add(Msg.ToString, New SyncFileTaskLib.FileTaskRequest() {Request})
                        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes entry added for JrnlItemNumber={0}, Key={1}", Request.JrnlItemNumber, Msg.ToString), True, True)
                        End If
                    End If
                Else
                    ' Index entries existed but none matched; the hit may have come from the FRN
                    ' key alone, so the name key is checked again.
                    TaskRequestArray = Nothing
                    m_JrnlWorkQueueIndexes.TryGetValue(TaskQueueKey, TaskRequestArray)
                    If (TaskRequestArray Is Nothing) Then
                        m_JrnlWorkQueueIndexes.Add(TaskQueueKey, New SyncFileTaskLib.FileTaskRequest() {Request})
                        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes entry added for JrnlItemNumber={0}, Key={1}", Request.JrnlItemNumber, TaskQueueKey), True, True)
                        End If
                    Else
                        ' ReDim Preserve grows the stored array by one, for example from UBound 1
                        ' to UBound 2, and the new last slot holds this request.
                        ReDim Preserve m_JrnlWorkQueueIndexes(TaskQueueKey)(UBound(TaskRequestArray) + 1)
                        m_JrnlWorkQueueIndexes(TaskQueueKey)(UBound(TaskRequestArray) + 1) = Request
                        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes array item added for JrnlItemNumber={0}, Key={1}", m_JrnlItemNumber, TaskQueueKey), True, True)
                        End If
                    End If
                    If .ActionPaths(.TriggerPathIdx).FRN Then
                        ' The FRN key gets the same append-or-create treatment.
                        If m_JrnlWorkQueueIndexes.ContainsKey(Msg.ToString) Then
                            ReDim Preserve m_JrnlWorkQueueIndexes(Msg.ToString)(UBound(m_JrnlWorkQueueIndexes(Msg.ToString())) + 1)
                            m_JrnlWorkQueueIndexes(Msg.ToString)(UBound(m_JrnlWorkQueueIndexes(Msg.ToString()))) = _
                                Request
                            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes array item added for JrnlItemNumber={0}, Key={1}", m_JrnlItemNumber, Msg.ToString), True, True)
                            End If
                        Else
                            m_JrnlWorkQueueIndexes.Add(Msg.ToString, New SyncFileTaskLib.FileTaskRequest() {Request})
                            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                                SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueueIndexes entry added for JrnlItemNumber={0}, Key={1}", Request.JrnlItemNumber, Msg.ToString), True, True)
                            End If
                        End If
                    End If
                End If
                ' Only this path returns True; every merge exit returns False to show the request
                ' was folded into an existing item.
                m_JrnlWorkQueued.Set()
                QueueJrnlWork = True
                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg( _
                    String.Format("Queued JrnlItemNumber={0}, IdxRel={1}, QID={2}, WhenToProcess.ToLocalTime={3}" _
                        & ControlChars.NewLine & "Path={4}", .JrnlItemNumber, .IdxRel, .QID.ToString(), .WhenToProcess.ToLocalTime(), .NodeItemId + .PrimaryFileName), True, True)
            End With
' Target of every GoTo after a merge or a dropped request, skipping the new-item queueing.
QueueThisRequestExit:
        Catch xError As Exception
            ' Both requests are logged to help trace the failure, and the exception is rethrown
            ' after the Finally block releases the mutex.
            SPIMsgManager.SPI_AssertErrAttach(xError, "", "")
            If (Request IsNot Nothing) Then SPIMsgManager.cSPI.cSPILog.InsertMsg("Request=" & Request.ToString(), True, True)
            If (ExistingQueueItem IsNot Nothing) Then SPIMsgManager.cSPI.cSPILog.InsertMsg("ExistingQueueItem=" & ExistingQueueItem.ToString(), True, True)
            Throw
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(RoutineLevel)
            m_LockQueues.ReleaseMutex()
        End Try
    End Function

    ''''''''''''''''''''''
    Public Sub ReQueueJrnlWork(ByVal Request As SyncFileTaskLib.FileTaskRequest)
        Dim RoutineLevel As Integer

        Try
            m_LockQueues.WaitOne()

            RoutineLevel = SPIMsgManager.cSPI.SPI_RoutinePush("TaskQueueManager.ReQueueJrnlWork", SPIErrType.Ignore)

            With Request
                ' The request goes back in with its current JrnlItemNumber and WhenToProcess and
                ' no index update; Add throws if an entry with the same key is still queued.
                m_JrnlWorkQueue.Add(JrnlItemKey(Request), Request)
                m_JrnlWorkQueued.Set()
                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg( _
                    String.Format("Re-Queued JrnlItemNumber={0}, IdxRel={1}, QID={2}, WhenToProcess.ToLocalTime={3}" _
                    & ControlChars.NewLine & "Path={4}", .JrnlItemNumber, .IdxRel, .QID.ToString(), .WhenToProcess.ToLocalTime(), .NodeItemId + .PrimaryFileName), True, True)
            End With
        Catch xError As Exception
            ' Errors are attached and rethrown, and the Finally block still pops the routine and
            ' releases the mutex.
            SPIMsgManager.SPI_AssertErrAttach(xError, "", "")
            Throw
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(RoutineLevel)
            m_LockQueues.ReleaseMutex()
        End Try
    End Sub

    '''''''''''''''''''''''''''''''
    Public Function ReQueueCompeletedJrnl(ByVal QID As Guid, ByVal WhenToProcess As Date) As Boolean

        Dim Request As SyncFileTaskLib.FileTaskRequest
        Dim RoutineLevel As Integer

        Try
            m_LockQueues.WaitOne()

            RoutineLevel = SPIMsgManager.cSPI.SPI_RoutinePush("TaskQueueManager.ReQueueCompeletedJrnl", SPIErrType.Ignore)

            ' The completed collection is scanned item by item for the QID, so the cost grows with
            ' the number of completed items.
            For Each Request In m_CompletedJrnlWork
                ' Can't find the QID with the dictionary sorted by JrnlItem.id
                With Request
                    If .QID = QID Then
                        ' The item is removed while the loop is enumerating; the Exit For below
                        ' ends the loop at once, so enumeration never resumes over the changed
                        ' collection.
                        m_CompletedJrnlWork.Remove(Request)
                        ReQueueCompeletedJrnl = True
                        ' The new time is set before JrnlItemKey is computed, so the item is keyed
                        ' under its new process time.
                        .WhenToProcess = WhenToProcess
                        m_JrnlWorkQueue.Add(JrnlItemKey(Request), Request)
                        m_JrnlWorkQueued.Set()
                        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg( _
                            String.Format("Re-Queued JrnlItemNumber={0}, IdxRel={1}, QID={2}, WhenToProcess.ToLocalTime={3}" _
                            & ControlChars.NewLine & "Path={4}", .JrnlItemNumber, .IdxRel, .QID.ToString(), .WhenToProcess.ToLocalTime(), .NodeItemId + .PrimaryFileName), True, True)
                        ' Only the first match is requeued; if none matches, the function returns
                        ' its default False.
                        Exit For
                    End If
                End With
            Next
        Catch xError As Exception
            SPIMsgManager.SPI_AssertErrAttach(xError, "", "")
            Throw
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(RoutineLevel)
            m_LockQueues.ReleaseMutex()
        End Try
    End Function
End Class
