Imports System.Text
Imports System.Threading
Imports SPICommonLib.SPIMsgManager
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SPIAgentSetLib.SPIAgentItem
Imports SyncFileTaskLib

Partial Public Class TaskQueueManager
#Region "Declarations"


    'Journal work Usn work management considerations
    '   JrnlWorkQueue
    'When new journal items occur they are joined with the prior work entry when possible. 
    'That includes ActionPaths and USN ranges. The entire new entry is discarded if there is 
    'an existing item containing the same USN range. Note that provisions have been made to 
    'allow some WatchDirs to bypass all journal processing.
    'Multiples of the same file update are merged. Rename cycles are preserved. Legacy Rename
    'Rename_Old_Name + Rename_New_Name can turn into a legacy rename or delete and create depending
    'on relation options and the final file state. A new temp file rename sequence creates and deletes 
    'the old file if the temp file exists and the original file both exist in the source location. 
    'This could be handled by having Trigger Create detect if the associated temp file is in use and 
    'triggering it's delete at the end of the file update.
    '   JrnlWorkQueueIndexes
    'Relationship and node relationship indexes make it possible to find the possible 
    'existing entity when joining a new journal item with the prior work entry. We can
    'never be certain until we get the FRN but an associated item is usually found when 
    'appropriate.
    '   Actions
    'Journal monitoring occurs in a background thread after reading all Journal items 
    'during startup. The monitoring thread also acts as a background thread performing 
    'CRC, Attributes and security checks during idle periods.

    'for tasks with FileTaskRequest.ActionType = ActionRequests.Queue_Files
    'Journal entries are sorted by JournalItemNumber so the resulting order is sure to be by USN across all nodes

    'folders must be created in the queue Target for child queues
    'and they must be deleted at the source as well.
    'To delete a folder at the source, you must first delete all the items inside it.
    'To handle this, you need to keep a list of folders that need to be deleted at the 
    'source, but are busy.
    'These are put at the end of the delete queue with dependance upon all items being 
    'deleted within them.
    'Once all items are deleted, the parent folder can be deleted.

#End Region

#Region "Journal Work"
    ''' <summary>
    ''' Promotes every due expedite entry into m_JrnlWorkQueue, then removes and returns the
    ''' lowest-keyed due entry. Otherwise it returns Nothing with NextAvailTime set. AllEntries
    ''' ignores due times in both steps.
    ''' </summary>
    Public Function GetJrnlWork(ByRef NextAvailTime As Date, Optional ByVal AllEntries As Boolean = False) As FileTaskRequest
        Dim ftRequest As FileTaskRequest = Nothing
        Dim FoundID As Integer
        Dim ThisVolumeKey As String
        Dim IndexFileTaskRequests() As FileTaskRequest
        Dim IndexKey As String
        Dim RenameOldRequest As FileTaskRequest
        Dim FoundLock As Boolean
        Dim ReleaseFailed As Boolean
        Dim JrnlItemNumStr As String

        Try
            Dim JrnlRebaseMask As USN_ReasonCodes = USN_ReasonCodes.USN_REASON_RENAME_OLD_NAME Or _
             USN_ReasonCodes.USN_REASON_RENAME_NEW_NAME

            m_LockQueues.WaitOne()
            FoundID = cSPI.SPI_RoutinePush("TaskQueueManager.GetJrnlWork", SPIErrType.Ignore)

            ' 1/1/1900 marks "not set". The test on the m_JrnlWorkQueue head treats it as
            ' replaceable, and it is what gets logged when nothing is queued.
            NextAvailTime = #1/1/1900#    'Will force next available time to be set below
            'Get all the processable Expedite Journal entries
            'When multiple requests exist, the most recent will get processed with old ones deleted if a USN ranges or PathList is subset 
            'exist. Multiple file times can change though because access time changes don't update the USN. We only know for sure that
            'a file is complete if it has a USN easily resolvable, ie. - closed and has a PathList. Some subfolder with a WatchDir Trigger asynchronous
            'Lock removal can cause a lot of unnecessary processing unless we know we have done processing based on some previous USN, or 
            'WatchAll journal monitoring is used.
            'File time processing must handle errors created when lock re-activation shows up after lock closure when file has finished processing.
            Do While m_ExpediteJrnlQueue.Count > 0
                Dim RemList As KeyValuePair(Of String, FileTaskRequest)

                RemList = m_ExpediteJrnlQueue.First
                ftRequest = RemList.Value
                With ftRequest

                    ' Only the head is tested. A head that is not due yet stops promotion of every
                    ' entry behind it, even due ones, unless AllEntries is set.
                    If AllEntries = False AndAlso .WhenToProcess > Date.UtcNow Then
                        'Next entry in queue isn't available now. Set delay time
                        NextAvailTime = .WhenToProcess
                        Exit Do
                    End If

                    ThisVolumeKey = .PrimaryFileName.ToUpper
                    ' This has the same shape as the primary key removed in ReleaseJrnlWorkItem,
                    ' NodeItemId followed by the upper-cased file name, so lookups and removals
                    ' hit the same entry.
                    IndexKey = .NodeItemId & ThisVolumeKey

                    'Remove any Delete_File actions when Create_File actions were performed
                    'after the delete for the same file in the same Journal, and there are no
                    'Trigger_Close ActionPaths locks still active.
                    'A Delete_File generally cannot be resolved until the old file is actually
                    'deleted. That can't change until a create file action or its equivalent
                    'finally brings the file out of its closed state. Then the file_delete 
                    'lock generally is not used.
                    If m_JrnlWorkQueueIndexes.TryGetValue(IndexKey, IndexFileTaskRequests) Then
                        'See if we should be delaying process
                        RenameOldRequest = Nothing
                        FoundLock = False
                        ReleaseFailed = False
                        For Each LastRequest In IndexFileTaskRequests
                            'If a close event exists and we are not trying to create the trigger, 
                            If LastRequest.Flags And JrnlFlags.JrnlCloseState_Pending AndAlso _
                             (LastRequest.MonReason And USN_ReasonCodes.USN_REASON_CLOSE) = 0 Then
                                FoundLock = True
                                'reference to pending lock exists so don't return this journal item yet
                                Exit For
                            End If
                            'If we find a relavant rename old name, it implies there was a traditional rename
                            'We force the delete/create order to occur by delaying final rename processing until 
                            'after the delete is completed.
                            If (LastRequest.MonReason And JrnlRebaseMask) = JrnlRebaseMask Then
                                JrnlItemNumStr = JrnlItemKey(LastRequest)
                                ' The index entry counts as a rename only while it is still queued
                                ' in m_JrnlWorkQueue, not once it has been taken for processing or
                                ' completed.
                                If m_JrnlWorkQueue.ContainsKey(JrnlItemNumStr) Then
                                    RenameOldRequest = LastRequest
                                End If
                            End If
                        Next

                        'FoundLock is a result of an active lock that's likely to be remvoed momentarily
                        If FoundLock Then
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg( _
                                 String.Format("Active lock found triggering lock release for JrnlItemNumber={0}, Path={1}", _
                                 .JrnlItemNumber, .FullPath(.TriggerPathIdx, False)), True, True)
                            End If
                            ' A True release removed the item from the expedite queue, so the loop
                            ' restarts on the new head. On False the item stays at the head and
                            ' falls through without another release attempt.
                            If ReleaseJrnlWorkItem(RemList.Value) Then Continue Do
                            ReleaseFailed = True
                        End If

                        If (.Flags And JrnlFlags.JrnlCloseState_Pending) AndAlso Not RenameOldRequest Is Nothing AndAlso Not ReleaseFailed Then
                            ' The two creation times must fall within five seconds in either
                            ' order. For example, 10:00:01 and 10:00:04 differ by 3 seconds and
                            ' trigger a release, while a 6 second gap does not.
                            If Math.Abs((.WhenCreated - RenameOldRequest.WhenCreated).TotalSeconds) < 5 Then
                                If cSPI.cSPILog.LogIsActive Then
                                    cSPI.cSPILog.InsertMsg( _
                                     String.Format("Rename found triggering lock release for JrnlItemNumber={0}, Path={1}", _
                                     .JrnlItemNumber, .FullPath(.TriggerPathIdx, False)), True, True)
                                End If
                                If ReleaseJrnlWorkItem(RemList.Value) Then Continue Do
                                ReleaseFailed = True
                            End If
                        End If

                        If RenameOldRequest Is Nothing Then
                            'A rename might have occured within the same journal set. See if we can find it based on USN.
                            For Each MatchRequest In m_JrnlWorkQueue
                                With MatchRequest.Value
                                    If (.MonReason And JrnlRebaseMask) = JrnlRebaseMask AndAlso _
                                     .IdxRel.ToString & "|" & .ActionPaths(.TriggerPathIdx).NewFileName.ToUpper = IndexKey Then
                                        RenameOldRequest = MatchRequest.Value
                                        Exit For
                                    End If
                                End With
                            Next
                        End If

                        'Items found triggered by lock release that occur within five seconds of each other
                        If (.Flags And JrnlFlags.JrnlCloseState_Pending) AndAlso Not RenameOldRequest Is Nothing AndAlso Not ReleaseFailed Then
                            If Math.Abs((.WhenCreated - RenameOldRequest.WhenCreated).TotalSeconds) < 5 Then
                                If cSPI.cSPILog.LogIsActive Then
                                    cSPI.cSPILog.InsertMsg( _
                                     String.Format("Rename found triggering lock release for JrnlItemNumber={0}, Path={1}", _
                                     .JrnlItemNumber, .FullPath(.TriggerPathIdx, False)), True, True)
                                End If
                                If ReleaseJrnlWorkItem(RemList.Value) Then Continue Do
                            End If
                        End If
                    End If

                    'remember that journal processing doesn't know when a file is actually renamed. It looks like
                    'a file change to create trigger processing in the JrnlWork thread. When create file detects that there
                    'is an associated temp file (with the same FRN), it assume it is the file that should act as the template
                    'for future file updates and it deletes the target, if needed, to rename the temp file to the filename 
                    'it is triggering on. Both files must live on the same device to maintain the same FRN.
                    'Tests show that the creation of the temp file makes the old file active again.
                    'The temp file must be the one slated for closure, not the original file.
                    'If we terminate early and subsequently reactivate processing the temp file, the journal item has to resolve the 
                    'entries where create processing failed back to what was detected in the Journal.

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg( _
                         String.Format("Expediting lock close request for JrnlItemNumber={0}, Path={1}", _
                         .JrnlItemNumber, .FullPath(.TriggerPathIdx, False)), True, True)
                    End If

                    'It's going to be processed now. Move it to m_JrnlWorkQueue.
                    'should it also update WhenToProcess to a non-zero time for m_JrnlWorkQueue sort purposes?
                    'No we want to know original time so that if a new entry is found with a lower USN
                    'this this one, the current one is effectively delayed. Processing a lower USN earlier
                    'has no value, but can be counter productive since a delay could always allow for
                    'the work to be combined with the follow up entry and avoid another pass.
                    'A true solution should probably create a temp work item with the lower USN then 
                    'progressively migrate the work items to the lower USN item as they complete their USN
                    'ranges. 
                    'Lower USN entries can exist over multiple relations when used for file system alerts.
                    'It's then also possible for file system alerts to have a delay after lock release.

                    'Remove from ExpediteJrnlQueue and update time before adding to JournalQueue
                    Dim ExpediteRemove As KeyValuePair(Of String, FileTaskRequest)
                    ' The head is still the item read above. Every release path that removes it
                    ' continues the loop instead of reaching here, and a False release leaves the
                    ' expedite queue untouched.
                    ExpediteRemove = m_ExpediteJrnlQueue.First
                    If Not m_ExpediteJrnlQueue.Remove(ExpediteRemove.Key) Then
                        Throw New ApplicationException("Failed to remove journal item from m_ExpediteJrnlQueue. Key=" & _
                         m_ExpediteJrnlQueue.First.Key)
                    End If

                    'This is so the JrnlItem WhenToProcess is not available to be returned for processing again,
                    'but is available when searched by path or to be moved back to the JrnlWorkQueue when a prior entry
                    'is combined with this one.
                    'If the prior JrnlWorkQueue item does not cover this USN range, processing can simply continue.
                    'See if the prior JrnlWorkQueue item isn't available until after the Reprocess . For late bloomers,
                    'the prior entry should be moved to the ExpediteJrnlQueue if not already there and when this
                    'one is completed so the one with the greatest USN range is the one that is left in the JrnlWorkQueue.
                    'The earlier one is either merged into the current one (when the USN range matches and The USNHighPending
                    'is moved down to the prior item's USNHighPending) or it's ranges discarded and when the entry ends up in
                    'either the CompletedJrnlWork or the resulting ranges match the prior item in ExpediteJrnlQueue, the prior item is merged
                    'with the completed one.
                    .WhenToProcess = #1/1/2000#

                    ' SortedList.Add throws on a duplicate key. By this point the item is already
                    ' out of m_ExpediteJrnlQueue, so the exception leaves it in neither queue.
                    m_JrnlWorkQueue.Add(JrnlItemKey(RemList.Value), RemList.Value)
                End With

            Loop

            If m_JrnlWorkQueue.Count > 0 Then
                ftRequest = m_JrnlWorkQueue.First.Value
                'Don't take a location WhenToProcess into account if getting all entries regardless of when they can be processed
                If AllEntries OrElse ftRequest.WhenToProcess <= Date.UtcNow Then

                    If m_JrnlWorkQueue.Remove(m_JrnlWorkQueue.First.Key) = False Then
                        Throw New ApplicationException("Failed to remove journal item from queue. Key=" & m_JrnlWorkQueue.First.Key & vbCrLf & ftRequest.ToString)
                    End If

                    With ftRequest
                        'Prevent another processor from finding an item during processing by setting the fileaction
                        .JrnlStartTime = Date.UtcNow
                        ' The item is now out of both queues but is still listed in
                        ' m_JrnlWorkQueueIndexes. Lookups by path or FRN find it marked as being
                        ' processed.
                        .FileAction = ActionRequests.Processing_Local
                    End With

                    ' The event is manual-reset, so it stays signalled until reset. It is set only
                    ' when more work remains after this take.
                    If m_JrnlWorkQueue.Count > 0 Then
                        m_JrnlWorkQueued.Set()
                    Else
                        m_JrnlWorkQueued.Reset()
                    End If
                Else
                    'next item is available but scheduled for the future. 
                    'Set next available time, but leave available to sort if more items are added before it is called next
                    If ftRequest.WhenToProcess < NextAvailTime OrElse NextAvailTime = #1/1/1900# Then
                        NextAvailTime = ftRequest.WhenToProcess
                    End If
                    ' Future-dated work leaves the event reset. Callers must wait using
                    ' NextAvailTime rather than the event.
                    m_JrnlWorkQueued.Reset()
                    ftRequest = Nothing
                End If
            Else
                'No work queued so clear work available event, unless other processors exist and are processing work.
                If m_JrnlWorkQueueIndexes.Count <> 0 AndAlso m_CompletedJrnlWork.Count = 0 AndAlso m_ExpediteJrnlQueue.Count = 0 _
                    AndAlso m_JrnlWorkQueue.Count = 0 Then
                    cSPI.cSPILog.InsertMsg("JrnlWorkQueueIndexes exist when no Journal entries exist. ", True, True)
                    For Each KVP In m_JrnlWorkQueueIndexes
                        cSPI.cSPILog.InsertMsg(String.Format("Key={0}, TaskCount={1}, JrnlItemNumber={2}", KVP.Key, KVP.Value.Count, KVP.Value(0).JrnlItemNumber), True, True)
                    Next
                End If
                m_JrnlWorkQueued.Reset()
                ftRequest = Nothing
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            If cSPI.cSPILog.LogIsActive Then
                If Not ftRequest Is Nothing Then
                    cSPI.cSPILog.InsertMsg("Returning JrnlItemNumber=" & ftRequest.JrnlItemNumber, True, True)
                Else
                    cSPI.cSPILog.InsertMsg("NextAvailTime.ToLocalTime=" & NextAvailTime.ToLocalTime, True, True)
                End If
            End If
            cSPI.SPI_RoutinePop(FoundID)
            m_LockQueues.ReleaseMutex()
        End Try

        Return ftRequest
    End Function


    ''' <summary>
    ''' Releases index entries, removes the item from the queues and disposes it. Close-pending
    ''' items also have their file lock released. Returns False when the item is kept because its
    ''' QID is still in use.
    ''' </summary>
    Public Function ReleaseJrnlWorkItem(ByVal JrnlWorkItem As FileTaskRequest) As Boolean
        Dim FoundID As Integer
        Try
            m_LockQueues.WaitOne()

            FoundID = cSPI.SPI_RoutinePush("TaskQueueManager.ReleaseJrnlWorkItem", SPIErrType.Ignore)
            ' ActionPaths of Nothing is taken to mean already disposed. The item is reported as
            ' released so callers move on.
            If JrnlWorkItem.ActionPaths Is Nothing Then
                cSPI.cSPILog.InsertMsg("JrnlWorkItem already disposed. " & vbCrLf & JrnlWorkItem.ToString, True, True)
                JrnlWorkItem.Dispose()
                Return True
            End If

            ' False means the QID is still in use and the item was parked in m_CompletedJrnlWork.
            ' It is then not disposed and its file lock is not released. Exit Function returns the
            ' default False, and the Finally still pops the routine and releases the mutex.
            If Not ReleaseJrnlWorkItem(JrnlWorkItem, True) Then Exit Function

            'Release pending close locks and move item to queue
            If JrnlWorkItem.Flags And JrnlFlags.JrnlCloseState_Pending Then

                ' Only close-reason items were counted as pending lock closes, so only they
                ' decrement the count.
                If JrnlWorkItem.MonReason And USN_ReasonCodes.USN_REASON_CLOSE Then
                    m_PendingLockCloses -= 1
                End If

                'These file opens are waiting for user space complete 
                'and are unaffected by jounal actions.
                'It's ok for the decision on which live open journal an event 
                'pertains to matter, as these changes occur in user space and
                'will be registered as a new open once the process is complete
                'with another future journal event
                'Add this even if terminated because we can't delete it until
                'the file properties are restored.
                ptrReleaseFileLock.Invoke(JrnlWorkItem)
            End If

            ' Disposal comes after the lock callback so the callback sees the item intact.
            JrnlWorkItem.Dispose()
            Return True
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(FoundID)
            m_LockQueues.ReleaseMutex()
        End Try

    End Function

    ''' <summary>
    ''' Callers must already hold m_LockQueues, because this overload does not take it. During
    ''' relation or queue termination the QID check is skipped, so items are always released.
    ''' </summary>
    Private Function ReleaseJrnlWorkItem(ByVal JrnlWorkItem As FileTaskRequest, ByVal RemoveFromJrnlQueue As Boolean) As Boolean
        Dim FoundID As Integer
        Dim PrimaryKey As String
        Dim ThisEntry As FileTaskRequest.ActionPath
        Dim IndexKey As StringBuilder
        Dim JrnlItemNumStr As String

        Try
            FoundID = cSPI.SPI_RoutinePush("TaskQueueManager.ReleaseJrnlWorkItem", SPIErrType.Ignore)

            If JrnlWorkItem.ActionPaths Is Nothing Then
                cSPI.cSPILog.InsertMsg("JrnlWorkItem already disposed. " & vbCrLf & JrnlWorkItem.ToString, True, True)
                JrnlWorkItem.Dispose()
                Return True
            End If

            'It's possible the rest of the index entry is still pending
            If Not m_TerminatingRelation AndAlso Not m_Terminating Then
                'Avoid releasing pending directory delete locks until the pending delete item is completed
                'We should no longer see dir closures after the delete though,  until more locks are needed for recreation and removal.
                'But, relation change processing and reset for incremental processing must be halted before the delete is processed because
                'if those closures come through before the deletes, the in process queues will come unglued. 
                'Those actions can delay a pending delete lock release or completely unblock them if the items are no longer present.
                'When a dir is closed, its children elements must also complete processing first.
                'The quickest way to get those locks closed and to keep tabs on them when they will need to open again is to leave the
                'lock handles open and just release the mapped objects. The mapped lock objects will be open and ready to be reopened
                'with all the opens after the delete when the mapped lock occurs.
                'If there are two mapped locks, then just one will remain.
                If (JrnlWorkItem.Flags And JrnlFlags.JrnlCloseState_Pending) = 0 _
                    OrElse Not JrnlWorkItem.IsFolder Then
                    If QIDInUse(JrnlWorkItem) Then
                        'This lock is still needed. Leave it and refresh it in the reference queue with the current jrnlitem
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(String.Format("JrnlItemNumber={0}, QID={1} not released. Placed in CompletedJrnlWork. ", _
                             JrnlWorkItem.JrnlItemNumber, JrnlWorkItem.QID.ToString), True, True)
                        End If
                        m_CompletedJrnlWork.AddLast(JrnlWorkItem)
                        Return False
                    End If
                End If
            End If

            With JrnlWorkItem
                'Remove references at the QID/Path level where possible.
                'File monitoring uses file handles but does not use the USN Journal to watch for activity.
                'This routine is to release journal/USN monitoring items.

                'Remove any lock (journal/USN) references in the node queue if QID is not being watched. 
                PrimaryKey = .NodeItemId & .PrimaryFileName.ToUpper
                RemoveJrnlReferenceInIndex(PrimaryKey, .JrnlItemNumber)

                'Remove references directly accessible from the JrnlItem itself
                For Each ThisEntry In .ActionPaths
                    With ThisEntry
                        ' Only entries with a non-zero FRN have an FRN index key. The key is
                        ' IdxRel~VolumeKey~FRN; for example, relation 3 with FRN 12345 gives
                        ' "3~<VolumeKey>~12345".
                        If .FRN Then
                            'A deletion with no folder reference of the same name 
                            'could have created an index for the focal point of the JrnlItem.
                            'Find both the primary filename based JrnlIndex, and the FRN based
                            'reference to determine if an index has been created. It's possible
                            'it was deleted earlier and recreated and replaced in the index.

                            'Remove by file reference number
                            IndexKey = New StringBuilder(256)
                            IndexKey.Append(JrnlWorkItem.IdxRel.ToString)
                            IndexKey.Append("~"c)
                            IndexKey.Append(.VolumeKey)
                            IndexKey.Append("~"c)
                            IndexKey.Append(.FRN.ToString)
                            RemoveJrnlReferenceInIndex(IndexKey.ToString, JrnlWorkItem.JrnlItemNumber)
                            ' Zeroing the FRN means a repeated release of this item skips the FRN
                            ' index removal for this entry.
                            .FRN = 0
                        End If
                    End With
                Next

                'remove from queue
                If RemoveFromJrnlQueue Then
                    JrnlItemNumStr = JrnlItemKey(JrnlWorkItem)
                    If m_JrnlWorkQueue.ContainsKey(JrnlItemNumStr) Then
                        m_JrnlWorkQueue.Remove(JrnlItemNumStr)
                    ElseIf m_ExpediteJrnlQueue.ContainsKey(JrnlItemNumStr) Then
                        m_ExpediteJrnlQueue.Remove(JrnlItemNumStr)
                    End If
                End If
            End With
            Return True
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(FoundID)
        End Try
    End Function


    'When a item is !locked, it can be removed from the journal index.
    Private Sub RemoveJrnlReferenceInIndex(ByVal Key As String, ByVal JrnlItemNumber As Integer)
        'For first processed item, discards of folder level actions with item actions
        'Note that folder create/delete should occur before item create/delete and rename occurs separately.
        'The best thing to do appears to be to put the folder first in the execution queue ensuring it is
        'complete before anything within is done. When it is created or the actions on it are terminated,
        'all the references to it at all levels should be removed from the queue so actions within it would
        'not be released for processing. In this way, action is delayed on items pending reprocess in the
        'subfolder. When it is first encountered, it's index should be removed from the folder index.
        'Add both the primary filename based JrnlIndex, and the FRN based
        'reference to determine if an index has been created. It's possible
        'it was deleted earlier and recreated and replaced in the index.


        'The index is removed when a delete occurs and no folder reference exists,
        'so we're not sure there is an index to the prior or folder level unless we
        'look. We must be sure we don't remove a subsequent folder index and only
        'remove the index for this Journal App entry.
        Dim FoundTaskRequests() As FileTaskRequest = Nothing
        m_JrnlWorkQueueIndexes.TryGetValue(Key, FoundTaskRequests)
        If FoundTaskRequests Is Nothing Then
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg( _
                 String.Format("RemoveJrnlReferenceInIndex failed to find JrnlWorkQueueIndexes for JrnlItemNumber={0}, Key={1}", _
                 JrnlItemNumber, Key), True, True)
            End If
        ElseIf FoundTaskRequests.Length = 1 Then
            m_JrnlWorkQueueIndexes.Remove(Key)
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg( _
                 String.Format("JrnlWorkQueueIndexes deleted for JrnlItemNumber={0}, Key={1}", _
                 JrnlItemNumber, Key), True, True)
            End If
        Else
            Dim SearchIndex As Integer = -1
            For ThisIndex As Integer = 0 To FoundTaskRequests.Count - 1
                If FoundTaskRequests(ThisIndex).JrnlItemNumber = JrnlItemNumber Then
                    SearchIndex = ThisIndex
                    Exit For
                End If
            Next

            ' With several entries under a key, one of them must carry this JrnlItemNumber, or the
            ' index is treated as corrupt.
            If SearchIndex < 0 Then Throw New ApplicationException("Journal item not found in JrnlWorkQueueIndexes value array. ")

            'Move all the entries except it up in the TaskRequest array for each key
            Dim NextAvailIdx As Integer
            ' UBound minus one gives a new array one element shorter. For example, a 3-element
            ' array has UBound 2, so the new array has bounds 0..1.
            Dim NewTaskRequests(UBound(FoundTaskRequests) - 1) As FileTaskRequest
            For ThisIndex As Integer = 0 To UBound(FoundTaskRequests)
                If ThisIndex <> SearchIndex Then
                    NewTaskRequests(NextAvailIdx) = FoundTaskRequests(ThisIndex)
                    NextAvailIdx += 1
                End If
            Next
            ' A new array replaces the old one rather than editing it, so anything still holding
            ' the old array keeps seeing the removed request.
            m_JrnlWorkQueueIndexes.Item(Key) = NewTaskRequests
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg( _
                String.Format("JrnlWorkQueueIndexes single item removed for JrnlItemNumber={0}, Key={1}", _
                JrnlItemNumber, Key), True, True)
            End If
        End If

        Return

    End Sub


    'Check to see if any work based on current activities has been done.
    'May need to add special processing to ensure scans can't find a file after the lock has 
    'closed but before this event has finished processing 
    Public Function JrnlWorkHasOlderUSN(ByVal RelationIdx As Integer, ByVal VolumeKey As String, ByVal USN As Long) As Boolean
        Dim FoundID As Integer
        Try
            m_LockQueues.WaitOne()
            FoundID = cSPI.SPI_RoutinePush("TaskQueueManager.JrnlWorkHasOlderUSN", SPIErrType.Ignore)
            ' A Return inside the loops still runs the Finally, so the mutex is released on every
            ' exit.
            JrnlWorkHasOlderUSN = False

            'convert to standard case to search index
            VolumeKey = VolumeKey.ToUpper

            For Each JrnlWork In m_JrnlWorkQueue
                With JrnlWork.Value
                    If .IdxRel = RelationIdx Then
                        ' A disposed request in any of these collections is treated as corrupt
                        ' state and throws.
                        If .ActionPaths Is Nothing Then
                            cSPI.cSPILog.InsertMsg("Disposed request found in JrnlWorkQueue. " & vbCrLf & .ToString, True, True)
                            Throw New ApplicationException("Disposed request found in JrnlWorkQueue. ")
                        End If
                        For Each Entry In .ActionPaths
                            With Entry
                                If .VolumeKey = VolumeKey AndAlso .USN Then
                                    'Possibly USNHighPending is greater than USN because the USN Ranges are set to merge.
                                    'jrnl entry merging occurs when folder deletes wait for item work completion before processing.
                                    If .USN < USN Then
                                        'error(s) exist in delayed lock release when jrnl work not complete unless always performed initially.
                                        Return True
                                    End If
                                End If
                            End With
                        Next
                    End If
                End With
            Next

            For Each JrnlWork In m_ExpediteJrnlQueue
                With JrnlWork.Value
                    If .IdxRel = RelationIdx Then
                        If .ActionPaths Is Nothing Then
                            cSPI.cSPILog.InsertMsg("Disposed request found in m_ExpediteJrnlQueue. " & vbCrLf & .ToString, True, True)
                            Throw New ApplicationException("Disposed request found in m_ExpediteJrnlQueue. ")
                        End If
                        For Each Entry In .ActionPaths
                            With Entry
                                If .VolumeKey = VolumeKey AndAlso .USN Then
                                    'Possibly USNHighPending is greater than USN because the USN Ranges are set to merge.
                                    'jrnl entry merging occurs when folder deletes wait for item work completion before processing.
                                    If .USN < USN Then
                                        'error(s) exist in delayed lock release when jrnl work not complete unless always performed initially.
                                        Return True
                                    End If
                                End If
                            End With
                        Next
                    End If
                End With
            Next
            'See if a point in the future has already been processed
            For Each JrnlWork In m_CompletedJrnlWork
                With JrnlWork
                    If .IdxRel = RelationIdx Then
                        If .ActionPaths Is Nothing Then
                            cSPI.cSPILog.InsertMsg("Disposed request found in JrnlWorkQueue. " & vbCrLf & .ToString, True, True)
                            Throw New ApplicationException("Disposed request found in JrnlWorkQueue. ")
                        End If
                        For Each Entry In .ActionPaths
                            With Entry
                                If .VolumeKey = VolumeKey AndAlso .USN Then
                                    If .USN < USN Then
                                        'error(s) exist in delayed lock release when jrnl work not complete unless always performed initially.
                                        Return True
                                    End If
                                End If
                            End With
                        Next
                    End If
                End With
            Next
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(FoundID)
            m_LockQueues.ReleaseMutex()
        End Try

    End Function

    'When a queue is terminated, cleanup should escape any USN locks.
    'so that when we come back online, any changes will be picked up
    'via scan rules and processing that may have already covered this area
    Public Function JrnlWorkQueueCount(ByRef LowJrnlDate As Date) As Integer
        m_LockQueues.WaitOne()
        JrnlWorkQueueCount = m_JrnlWorkQueue.Count + m_ExpediteJrnlQueue.Count

        ' 1/1/2100 is returned when nothing is queued.
        LowJrnlDate = #1/1/2100#
        If JrnlWorkQueueCount > 0 Then
            If m_JrnlWorkQueue.Count > 0 Then LowJrnlDate = m_JrnlWorkQueue.First.Value.WhenToProcess
            Dim ExpediteJrnlDate As Date
            If m_ExpediteJrnlQueue.Count > 0 Then
                ExpediteJrnlDate = m_ExpediteJrnlQueue.First.Value.WhenToProcess
                If ExpediteJrnlDate < LowJrnlDate Then
                    LowJrnlDate = ExpediteJrnlDate
                End If
            End If
        End If

        If cSPI.cSPILog.LogIsActive Then
            cSPI.cSPILog.InsertMsg( _
            String.Format("JrnlWorkQueue.Count={0}, ExpediteJrnlQueue.Count={1}, CompletedJrnlWork.Count={2}, BusyFolderDeletes.Count={3} ", _
            m_JrnlWorkQueue.Count, m_ExpediteJrnlQueue.Count, m_CompletedJrnlWork.Count, m_BusyFolderDeletes.Count) & vbCrLf & _
            String.Format("PendingLockCloses={0}, RequestQueue.Count={1}, DelayedRequestQueue.Count={2}, CompletedRequestQueue.Count={3}", _
            m_PendingLockCloses, m_RequestQueue.Count, m_DelayedRequestQueue.Count, m_CompletedRequestQueue.Count) & vbCrLf & _
            String.Format("LowJrnlDate.ToLocalTime={0}", LowJrnlDate.ToLocalTime), _
            True, True)
        End If
        m_LockQueues.ReleaseMutex()
    End Function

    ''' <summary>
    ''' Only m_JrnlWorkQueue is purged. The request itself and close-pending entries, which still
    ''' hold locks, are never removed. Returns the number purged, including items parked in
    ''' m_CompletedJrnlWork because their QID is still in use.
    ''' </summary>
    Public Function JrnlPurgeForFolder(ByVal ftRequest As FileTaskRequest) As Integer
        Dim FoundID As Integer

        Try
            JrnlPurgeForFolder = 0
            m_LockQueues.WaitOne()
            FoundID = cSPI.SPI_RoutinePush("TaskQueueManager.JrnlPurgeForFolder", SPIErrType.Ignore)

            Dim SearchPath As String
            ' A trailing "*" means a folder-wide request. Entries of the same relation whose
            ' upper-cased Subfolder matches the pattern are purged. Otherwise, non-wildcard
            ' entries with the same NodeItemId are purged.
            If ftRequest.PrimaryFileName.EndsWith("*") Then
                SearchPath = cSPI.SPI_RemoveLikeCharacters(ftRequest.Subfolder).ToUpper & "*"
                ' The loop walks backward so RemoveAt does not shift entries still to be visited.
                For ThisIndex As Integer = m_JrnlWorkQueue.Count - 1 To 0 Step -1
                    With m_JrnlWorkQueue.Values(ThisIndex)
                        If .IdxRel = ftRequest.IdxRel AndAlso _
                         m_JrnlWorkQueue.Values(ThisIndex) IsNot ftRequest AndAlso _
                         .Subfolder.ToUpper Like SearchPath AndAlso _
                         (.Flags And JrnlFlags.JrnlCloseState_Pending) = 0 Then
                            Dim ftKeep As FileTaskRequest = m_JrnlWorkQueue.Values(ThisIndex)
                            ' The entry is removed before release, so the release finds nothing
                            ' left to remove. The public release re-enters the mutex this thread
                            ' already owns.
                            m_JrnlWorkQueue.RemoveAt(ThisIndex)
                            ReleaseJrnlWorkItem(ftKeep)
                            JrnlPurgeForFolder += 1
                        End If
                    End With
                Next
            Else
                For ThisIndex As Integer = m_JrnlWorkQueue.Count - 1 To 0 Step -1
                    With m_JrnlWorkQueue.Values(ThisIndex)
                        If .NodeItemId = ftRequest.NodeItemId AndAlso _
                         m_JrnlWorkQueue.Values(ThisIndex) IsNot ftRequest AndAlso _
                         Not .PrimaryFileName.EndsWith("*") AndAlso _
                         (.Flags And JrnlFlags.JrnlCloseState_Pending) = 0 Then
                            Dim ftKeep As FileTaskRequest = m_JrnlWorkQueue.Values(ThisIndex)
                            m_JrnlWorkQueue.RemoveAt(ThisIndex)
                            ReleaseJrnlWorkItem(ftKeep)
                            JrnlPurgeForFolder += 1
                        End If
                    End With
                Next
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(FoundID)
            m_LockQueues.ReleaseMutex()
        End Try


    End Function

    Public Function JrnlPurgeSubfolders(ByVal IdxRel As Integer, ByVal Subfolder As String) As Integer
        Dim FoundID As Integer

        Try
            JrnlPurgeSubfolders = 0
            m_LockQueues.WaitOne()
            FoundID = cSPI.SPI_RoutinePush("TaskQueueManager.JrnlPurgeSubfolders", SPIErrType.Ignore)
            ' The pattern is the relation index, "|", the upper-cased folder, then "*". NodeItemId
            ' values of this relation that start with that text are purged from m_JrnlWorkQueue
            ' only.
            Dim SearchPath As String = IdxRel.ToString & "|" & cSPI.SPI_RemoveLikeCharacters(cSPI.SPI_BackslashAtEnd(Subfolder, "\")).ToUpper & "*"

            For ThisIndex As Integer = m_JrnlWorkQueue.Count - 1 To 0 Step -1
                With m_JrnlWorkQueue.Values(ThisIndex)
                    If .IdxRel = IdxRel AndAlso _
                     .NodeItemId Like SearchPath Then
                        Dim ftKeep As FileTaskRequest = m_JrnlWorkQueue.Values(ThisIndex)
                        m_JrnlWorkQueue.RemoveAt(ThisIndex)
                        ReleaseJrnlWorkItem(ftKeep)
                        JrnlPurgeSubfolders += 1
                    End If
                End With
            Next
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(FoundID)
            m_LockQueues.ReleaseMutex()
        End Try
    End Function
#End Region

End Class
