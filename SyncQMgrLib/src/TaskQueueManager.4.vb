Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SPICommonLib
Imports System.Threading
Imports SyncFileTaskLib
Imports SyncAsyncMsgsLib

Partial Public Class TaskQueueManager

    ' // Relation journal entries
    ' // *****************************************************************************************
    ' // **** Do not add any other queues unless final relation status updates process moved to
    ' //      run out of the TaskQueueManager.GetNextFileTaskRequest. GetNextFileTaskRequest guarantees
    ' //      that current database records won't be overwritten by queued JrnlWork that hasn't been
    ' //      fully processed yet.
    ' // *****************************************************************************************
    Private m_JrnlWorkQueue As New SortedList(Of String, FileTaskRequest)
    Private m_ExpediteJrnlQueue As New SortedList(Of String, FileTaskRequest)
    Private m_CompletedJrnlWork As New LinkedList(Of FileTaskRequest)
    Private m_JrnlWorkQueueIndexes As New Dictionary(Of String, FileTaskRequest())
    Private m_JrnlWorkQueued As New ManualResetEvent(False)

    ' // File task requests
    Private m_RequestQueue As New SortedDictionary(Of String, FileTaskRequest)
    Private m_RequestQueued As New ManualResetEvent(False)
    Private m_DelayedRequestQueue As New LinkedList(Of FileTaskRequest)
    Private m_CompletedRequestQueue As New Queue(Of FileTaskRequest)(128)
    Private m_CompletedRequestQueued As New ManualResetEvent(False)
    Private m_QueueIndexes As New Dictionary(Of String, Int32)

    ' // This list is used to followup and cross-sync recent file events.
    ' // Each time a self generated change event occurs, the event time and
    ' // event key is added to this list.
    Private m_SelfGenChangeEvents As New Dictionary(Of String, DateTime)(500)
    Private m_SelfGenChangeEventsLock As Object = New Object

    ' // This list is used to prevent other file actions, and secondary folder
    ' // delete actions from running until this delete action completes. This
    ' // solves a problem associated with an in-progress cooperative Sync where
    ' // cloud appears to loose access to a folder tree during a delete, but
    ' // then regains access to the folder tree before the folder delete can
    ' // complete.
    Private m_BusyFolderDeletes As New List(Of String)

    ''' <summary>
    ''' A Mutex is owned by the thread that acquired it, so ReleaseMutex must run on that same
    ''' thread. Nested WaitOne calls on that thread succeed and each needs a matching release.
    ''' </summary>
    Private m_LockQueues As New Mutex(False)
    Private m_FileTaskPool As New List(Of FileTask)(8)
    Private m_DeadFileTasks As New List(Of FileTask)
    Private m_Terminating As Boolean = False
    Private m_TerminatingRelation As Boolean = False


    Public Sub New(ByVal clsSPI As SPICommon, ByVal clsAgentSet As SPIAgentSetLib.SPIAgentSet, Optional ByVal PrivateTracing As Boolean = True)
        Dim SPI_CallerIndex As Integer

        cSPI = clsSPI
        Try
            SPI_CallerIndex = cSPI.SPI_RoutinePush("TaskQueueManager.New", SPIErrType.Ignore)
            cSPI.ProductRegBaseKey = "Software\BravaDor\" & cSPI.ProductName
            Me.MaxThreadPoolSize = 0
            m_PrimaryAgentSet = clsAgentSet
            m_PrivateTracing = PrivateTracing

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(SPI_CallerIndex)
        End Try
    End Sub

    Private Sub FileTaskRequestComplete(ByVal clsSPI As SPICommon, ByVal FileTask As FileTask, ByRef Request As FileTaskRequest)
        Dim completedRequest As FileTaskRequest
        Dim SPI_CallerIndex As Integer

        Try
            m_LockQueues.WaitOne()
            SPI_CallerIndex = clsSPI.SPI_RoutinePush("TaskQueueManager.FileTaskRequestComplete", SPIErrType.Ignore)

            completedRequest = Request
            ' Cleared inside the lock, so the caller's variable no longer refers to the request
            ' once it sits on the completed queue.
            Request = Nothing
            With completedRequest
                For Each ap As FileTaskRequest.ActionPath In .ActionPaths
                    With ap
                        ' // A request to Add a file can be rejected if in the same replication cycle the cloud end has requested to delete the
                        ' // file as we attempt to add the file. When we get a rejection error, remove the file from the RelMgr because we do not
                        ' // want the RelMgr to get out of sync with the cloud file system
                        If .ActionResult = FileTaskRequest.ActionResults.FileAddRejected Then
                            Me.MarkLostPaths(completedRequest.IdxRel, .RootIndex)
                        End If
                    End With
                Next

                .TaskFinishTime = DateTime.UtcNow
                ' Rewrites the filters set when the request was handed out. Paths with an add or
                ' delete result get the completion time, and other results drop their filters.
                SetEventFilter(completedRequest, True)   ' // Throttle events
                If .FileAction = SyncAsyncMsgs.ActionRequests.Add_Update OrElse .FileAction = SyncAsyncMsgs.ActionRequests.Delete_File Then
                    ' // Remove potential blocking folder delete action since the folder has been added back
                    If .IsFolder Then
                        ' This is removed before RequeueDelayedRequests below, so file requests
                        ' held back by this folder can be released in the same pass. List.Remove
                        ' drops one occurrence, matching the one Add per folder request handed
                        ' out.
                        m_BusyFolderDeletes.Remove(.NodeItemId)
                    End If
                End If
                Me.RequeueDelayedRequests()
                m_CompletedRequestQueue.Enqueue(completedRequest)
                m_CompletedRequestQueued.Set()
            End With
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            clsSPI.SPI_RoutinePop(SPI_CallerIndex)
            m_LockQueues.ReleaseMutex()
        End Try

    End Sub

    Public Function GetNextFileTaskRequest(ByVal clsSPI As SPICommon,
            ByVal FileTask As FileTask) As FileTaskRequest
        Dim nextAvailTime As DateTime = #1/1/1900#
        Dim NextFileTask As FileTaskRequest = Nothing
        Dim GetNextTaskExit As DateTime

        Dim fileTaskSearch As FileTask
        Dim sBaseNodeId As String
        Dim SPI_CallerIndex As Integer

        Try
            ' Pushed once. GoTo GetRequestLoop stays inside the outer Try, so the matching pop
            ' runs only on the final exit.
            SPI_CallerIndex = clsSPI.SPI_RoutinePush("TaskQueueManager.GetNextFileTaskRequest", SPIErrType.Ignore)
            ' // Here we set a delay of 30 seconds to prevent looping on a long running lock
            GetNextTaskExit = DateTime.UtcNow.AddSeconds(30)
GetRequestLoop:

            ' // Exit the task notice if there are too many task, or a terminate was signaled
            ' // We don't need to exit when unloading parent relations because
            ' // the next task may belong to a active relation.
            If m_FileTaskPool.Count > Me.MaxThreadPoolSize OrElse
                    m_Terminating OrElse
                    m_TerminatingRelation OrElse
                    DateTime.UtcNow >= GetNextTaskExit Then
                m_LockQueues.WaitOne()
                If m_FileTaskPool.Contains(FileTask) Then m_FileTaskPool.Remove(FileTask)
                m_LockQueues.ReleaseMutex()
                NextFileTask = Nothing
            Else
                Try
                    m_LockQueues.WaitOne()
                    ' The GoTo leaves the inner Try, so its Finally releases the mutex. The loop
                    ' top then drops this worker from the pool and returns Nothing.
                    If m_Terminating OrElse m_TerminatingRelation Then GoTo GetRequestLoop

                    ' // Reset the wait time
                    nextAvailTime = GetNextTaskExit

                    If m_RequestQueue.Count = 0 Then
                        m_RequestQueued.Reset()
                        GoTo TimeToWait
                    Else
                        ' First is the smallest key, so key order decides processing order.
                        With m_RequestQueue.First
                            NextFileTask = .Value
                        End With

                        ' // If the file task is not ready to process then we will ignore it this time
                        If NextFileTask.WhenToProcess > DateTime.UtcNow.AddSeconds(1) Then
                            If NextFileTask.WhenToProcess < GetNextTaskExit Then
                                nextAvailTime = NextFileTask.WhenToProcess
                            End If
                            m_RequestQueued.Reset()
                            NextFileTask = Nothing
                            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Next request scheduled to run at LocalTime={0}", nextAvailTime.ToLocalTime), True, True)
                            GoTo TimeToWait
                        End If

                        ' // Remove the file task from the SortedDictionary list as it is now accessible
                        ' // as a current task (CurrentFileTaskRequest)
                        ' // to the routines that cleanup after task completion.
                        m_RequestQueue.Remove(m_RequestQueue.First.Key)
                        ' The event stays set after a removal, so another waiting worker wakes and
                        ' looks at the new head. It is reset only when a worker finds the queue
                        ' empty or the head not yet due.
                        m_RequestQueued.Set()

                        If NextFileTask.FileAction = SyncAsyncMsgs.ActionRequests.Add_Update OrElse
                                NextFileTask.FileAction = SyncAsyncMsgs.ActionRequests.Delete_File Then
                            If NextFileTask.IsFolder Then

                                ' // For network constraints, don't allow a folder to be added until all child file requests
                                ' // are completed before. We do this because folder deletions are very painful to recover from
                                '// if multiple versions of files exists in the Recycle Bin if child files are removed to
                                ' // Recycle Bin while parent is being restored
                                If ChildItemInUse(NextFileTask) Then
                                    ' Held requests are handed back by RequeueDelayedRequests,
                                    ' which runs each time a request completes and each time a
                                    ' completed request is collected.
                                    m_DelayedRequestQueue.AddLast(NextFileTask)
                                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Child item in use. Placed on DelayedRequestQueue, Count={0:n0}, QID={1}", m_DelayedRequestQueue.Count, NextFileTask.QID), True, True)
                                    NextFileTask = Nothing
                                    GoTo GetRequestLoop
                                End If

                                ' // Make sure that parent folders are not added or deleted while any
                                ' // child file requests are still running. This prevents quick create
                                ' // and delete sequences from occurring.
                                For Each fileTaskSearch In m_FileTaskPool
                                    If fileTaskSearch.CurrentFileTaskRequest IsNot Nothing Then
                                        With fileTaskSearch.CurrentFileTaskRequest
                                            ' This is a prefix match, so an active request on the
                                            ' folder itself or on anything beneath it blocks the
                                            ' folder request.
                                            If .NodeItemId.StartsWith(NextFileTask.NodeItemId) Then
                                                ' // Hold request until active file task completes
                                                m_DelayedRequestQueue.AddLast(NextFileTask)
                                                If cSPI.cSPILog.LogIsActive Then
                                                    cSPI.cSPILog.InsertMsg("FileTaskPool item in use: " & .NodeItemId & vbCrLf &
                                                        "For NodeItemId=" & NextFileTask.NodeItemId & vbCrLf &
                                                        String.Format("Placed on DelayedRequestQueue, Count={0:n0}", m_DelayedRequestQueue.Count), True, True)
                                                End If
                                                NextFileTask = Nothing
                                                GoTo GetRequestLoop
                                            End If
                                        End With
                                    End If
                                Next

                                ' // Now we are free to process the folder delete operation
                                m_BusyFolderDeletes.Add(NextFileTask.NodeItemId)

                                ' // Note: folder adds are allowed before folder file/sub folder deletes complete.
                                ' //       This is necessary to prevent concurrency problems
                                ' //       associated when a budding child relation for the same remote folder
                                ' //       is being added, while the parent relation is being deleted.
                                GoTo returnNextFileTask
                            End If
                        End If

                        ' // Normal file processing begins here

                        ' // Hold a file request until the folder that contains it is
                        ' // is successfully deleted
                        For Each sBaseNodeId In m_BusyFolderDeletes
                            If NextFileTask.NodeItemId.StartsWith(sBaseNodeId) Then
                                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Delaying request because an active folder delete was found for NodeItemId=" & NextFileTask.NodeItemId, True, True)
                                m_DelayedRequestQueue.AddLast(NextFileTask)
                                NextFileTask = Nothing
                                GoTo GetRequestLoop
                            End If
                        Next

                        NextFileTask.TaskStartTime = DateTime.UtcNow
                        GoTo returnNextFileTask
                    End If


                Catch ex As Exception
                    SPI_AssertErrAttach(ex, "", "")
                    Throw
                Finally
                    m_LockQueues.ReleaseMutex()
                End Try
' Every GoTo TimeToWait comes from inside the inner Try, so its Finally has already released
' m_LockQueues. The wait below never holds the queue lock.
TimeToWait:
                Dim waitTime As TimeSpan
                waitTime = nextAvailTime - DateTime.UtcNow
                ' WaitOne throws on a negative timeout other than -1 ms, and -1 ms would wait
                ' forever. A due time already in the past is therefore clamped to 1 ms.
                If waitTime.TotalMilliseconds < 1 Then waitTime = TimeSpan.FromMilliseconds(1)
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("TimeToWait={0}, NextAvailTime.ToLocalTime={1}",
                        waitTime, nextAvailTime.ToLocalTime), True, True)
                End If
                ' Wakes early when m_RequestQueued is set, otherwise at the due time. Either way
                ' the loop starts over and re-reads the head.
                Me.m_RequestQueued.WaitOne(waitTime)
                GoTo GetRequestLoop

            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            ' This Finally also runs when the Try is left by GoTo returnNextFileTask, so every
            ' request handed out gets its start-of-action event filter here, after the queue mutex
            ' is released. Requests that were held back were set to Nothing before jumping back,
            ' so they get no filter.
            If NextFileTask IsNot Nothing Then
                Me.SetEventFilter(NextFileTask, False)
            End If
            clsSPI.SPI_RoutinePop(SPI_CallerIndex)
        End Try

returnNextFileTask:
        Return NextFileTask
    End Function

    ''' <summary>
    ''' This is a snapshot taken under the lock and may be stale as soon as it returns.
    ''' </summary>
    Public ReadOnly Property CompletedRequestAvailable() As Boolean
        Get
            m_LockQueues.WaitOne()
            CompletedRequestAvailable = m_CompletedRequestQueue.Count > 0
            m_LockQueues.ReleaseMutex()
        End Get
    End Property

    ''' <summary>
    ''' This is a manual-reset event that stays set while completed requests remain. A waiter should
    ''' drain with GetCompletedFileTskReq until it returns Nothing.
    ''' </summary>
    Public ReadOnly Property CompletedRequestReady() As ManualResetEvent
        Get
            Return Me.m_CompletedRequestQueued
        End Get
    End Property

    Public Function GetCompletedFileTskReq() As FileTaskRequest

        GetCompletedFileTskReq = Nothing

        Try
            m_LockQueues.WaitOne()
            If m_CompletedRequestQueue.Count = 0 Then
                GoTo Done
            End If
            GetCompletedFileTskReq = m_CompletedRequestQueue.Dequeue()

            With GetCompletedFileTskReq
                If m_QueueIndexes.ContainsKey(.NodeItemId) Then
                    ' m_QueueIndexes counts outstanding requests per NodeItemId, and per
                    ' NodeItemId plus upper-cased file name. Counts only fall here, so a file
                    ' stays in use until its completed request is collected, not merely when its
                    ' task finishes. A key is removed at zero, so ContainsKey means at least one
                    ' request is outstanding.
                    m_QueueIndexes(.NodeItemId) -= 1
                    If m_QueueIndexes(.NodeItemId) = 0 Then
                        m_QueueIndexes.Remove(.NodeItemId)
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Removing QueueIndex for NodeItemId=" & .NodeItemId, True, True)
                    End If
                Else
                    ' // This should never happen
                    cSPI.cSPILog.InsertMsg("QueueIndex NodeItemId not found=" & .NodeItemId, True, True)
                End If

                Dim FileKey As String = .NodeItemId & .PrimaryFileName.ToUpper
                If m_QueueIndexes.ContainsKey(FileKey) Then
                    m_QueueIndexes(FileKey) -= 1
                    If m_QueueIndexes(FileKey) = 0 Then
                        m_QueueIndexes.Remove(FileKey)
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Removing QueueIndex for FileKey=" & FileKey, True, True)
                    End If
                Else
                    ' // This should never happen
                    cSPI.cSPILog.InsertMsg("QueueIndex FileKey not found=" & FileKey, True, True)
                End If
            End With

            ' Reset only once the queue is empty, and under the same lock FileTaskRequestComplete
            ' holds while enqueuing and setting. A waiter on CompletedRequestReady is therefore
            ' never left unsignalled while items remain.
            If m_CompletedRequestQueue.Count = 0 Then
                m_CompletedRequestQueued.Reset()
            End If

            Me.RequeueDelayedRequests()
Done:
            Return GetCompletedFileTskReq
        Catch ex As Exception
            Throw
        Finally
            m_LockQueues.ReleaseMutex()
        End Try

    End Function
#Region "Handle local file system change events"
    ' // Change event filtering requirements
    ' // Both the source and destination directory paths will change when
    ' // a file/folder is renamed
    ' //        Each process generated event can result in several related
    ' //        events occurring. For a file, this results in a file change
    ' //        event and a parent folder (directory updated) change event.
    ' //        A parent and child folder create event result in an
    ' //        additional folder change event.
    ' //****************************************************************************

    Public Sub ClearEventFilter()
        Dim SPI_CallerIndex As Integer

        Try
            SPI_CallerIndex = cSPI.SPI_RoutinePush("TaskQueueManager.ClearEventFilter", SPIErrType.Ignore)

            SyncLock m_SelfGenChangeEventsLock
                m_SelfGenChangeEvents.Clear()
            End SyncLock
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(SPI_CallerIndex)
        End Try
    End Sub

    Public Function SearchEventFilter(RelIdx As Int32,
            Subpath As String,
            AgentIndex As Int32,
            EventTime As DateTime
            ) As Boolean
        Dim SPI_CallerIndex As Integer
        Dim fileKey As String
        Dim foundTime As DateTime

        Try
            SPI_CallerIndex = cSPI.SPI_RoutinePush("TaskQueueManager.SearchEventFilter", SPIErrType.Ignore)

            ' Called outside the SyncLock because it takes the lock itself, once per batch.
            Me.DiscardObsoleteEventFilters(EventTime)

            SyncLock m_SelfGenChangeEventsLock
                ' Must match the keys written by SetEventFilter. Only the path is upper-cased on
                ' both sides.
                fileKey = CStr(AgentIndex) & "|" & CStr(RelIdx) & "|" & Subpath.ToUpper
                ' A filter matches any event stamped at or before its time. For example, with a
                ' completion stamp of 10:00:05, an event at 10:00:04 is discarded (True). An event
                ' at 10:00:06 removes the filter and is reported (False), and so is every later
                ' event for that key.
                If m_SelfGenChangeEvents.TryGetValue(fileKey, foundTime) Then
                    ' // Keep it simple. Even if the agent file system event is an Add operation,
                    ' // if the local file system event is stale, bypass the FileTaskRequest because
                    ' // we already have a file change request for the same file in the queue or in progress.
                    If EventTime > foundTime Then
                        ' // Check the timestamp if there is a match. The time spread gives
                        ' // allowance for time monitoring irregularities. It also acts as
                        ' // to govern the amount of time the log processor has to act after
                        ' // the file change.
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg("Removing obsolete filter for Key=" & fileKey, True, True)
                        End If
                        m_SelfGenChangeEvents.Remove(fileKey)
                    Else
                        ' // The cooperative agent event is obsolete and can be discarded
                        Return True
                    End If
                End If
            End SyncLock
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(SPI_CallerIndex)
        End Try
        Return False
    End Function

    Private Sub SetEventFilter(ftRequest As FileTaskRequest, ForCompletion As Boolean)
        Dim SPI_CallerIndex As Integer

        ' // We add new file system filters when the action completes a cycle of Add, Change,
        ' // Delete. The filters allow the underlying file system to perform in situ the
        ' // primary change actions and three possible embedded change events.
        Try
            SPI_CallerIndex = cSPI.SPI_RoutinePush("TaskQueueManager.SetEventFilter", SPIErrType.Ignore)

            Select Case ftRequest.FileAction
                Case ActionRequests.AddRelationChildPaths, ActionRequests.AddRelationChildSubPaths, ActionRequests.AddRelationParentFile, ActionRequests.AddRelationParentPath
                Case Else
                    ' // New added relation files and folders do not have to be filtered
                    ' // out on the local file system. We want to detect those changes.
                    Dim fileKey As String
                    Dim actionPath As FileTaskRequest.ActionPath
                    Dim filterAction As Boolean
                    Dim timeEntry As DateTime
                    ' UpdateFilterItem takes no lock of its own, so every call to it must be made
                    ' inside this SyncLock.
                    SyncLock m_SelfGenChangeEventsLock
                        For Each actionPath In ftRequest.ActionPaths
                            With actionPath
                                ' Only destination paths are filtered, except that a SymLink
                                ' request filters every path. And binds tighter than OrElse, so
                                ' the flag test is a single operand.
                                If .IsSourcePath = False OrElse ftRequest.Flags And FileAttributes.SymLink Then
                                    filterAction = True

                                    ' // Set filters differently depending on if we are setting the filter at the
                                    ' // beginning of the action, or ending the action.
                                    If ForCompletion Then
                                        ' At completion, Unknown leaves the entries as they stand.
                                        ' Add and delete results restamp them with the completion
                                        ' time, and any other result removes them.
                                        Select Case actionPath.ActionResult
                                            Case FileTaskRequest.ActionResults.Unknown
                                                Continue For
                                            Case FileTaskRequest.ActionResults.FileAddFolderCreate, FileTaskRequest.ActionResults.FileDeleteComplete
                                                ' // Set post-delete or post-add filter
                                            Case Else
                                                filterAction = False
                                        End Select

                                    ' At start, a path is filtered only if its ActionResult
                                    ' already holds FileAddFolderCreate or FileDeleteComplete.
                                    ' That result must be set before the request is handed out.
                                    ElseIf .ActionResult = FileTaskRequest.ActionResults.FileAddFolderCreate OrElse
                                        .ActionResult = FileTaskRequest.ActionResults.FileDeleteComplete Then
                                        ' // Set pre-delete or pre-add filter
                                    Else
                                        Continue For
                                    End If
                                    ' The far-future start time is later than any event, so
                                    ' SearchEventFilter swallows every event for the key while the
                                    ' action runs and never removes the entry.
                                    ' DiscardObsoleteEventFilters never ages it out either. Only a
                                    ' later UpdateFilterItem or ClearEventFilter rewrites or
                                    ' removes it.
                                    timeEntry = If(ForCompletion, DateTime.UtcNow, #12/31/2078#)
                                    fileKey = CStr(.AgentIdx) & "|" & ftRequest.NodeItemId & .FileName.ToUpper
                                    If ftRequest.IsFolder Then fileKey &= "\"   ' // Add an extra \ that would indicate an event in the sub-path
                                    Me.UpdateFilterItem(fileKey, timeEntry, filterAction)

                                    ' // Filter parent folder
                                    fileKey = CStr(.AgentIdx) & "|" & ftRequest.NodeItemId
                                    Me.UpdateFilterItem(fileKey, timeEntry, filterAction)

                                    ' // Filter new name
                                    If Len(.NewFileName) > 0 Then
                                        fileKey = CStr(.AgentIdx) & "|" & CStr(ftRequest.IdxRel) & "|" & .NewFileName.ToUpper
                                        If ftRequest.IsFolder Then fileKey &= "\"   ' // Add an extra \ that would indicate an event in the sub-path
                                        Me.UpdateFilterItem(fileKey, timeEntry, filterAction)

                                        ' // Filter new parent directory
                                        If ftRequest.IsFolder Then
                                            ' For folders the directory is taken from the name
                                            ' without the trailing "\" added above, with the agent
                                            ' index prefixed. For files, the key just built
                                            ' already starts with the agent index.
                                            fileKey = CStr(.AgentIdx) & "|" & cSPI.SPI_GetDirFromPath(CStr(ftRequest.IdxRel) & "|" & .NewFileName.ToUpper, True)
                                        Else
                                            fileKey = cSPI.SPI_GetDirFromPath(fileKey, True)
                                        End If
                                        Me.UpdateFilterItem(fileKey, timeEntry, filterAction)

                                    End If

                                End If
                            End With
                        Next
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg("Total active filters=" & CStr(m_SelfGenChangeEvents.Count), True, True)
                        End If
                    End SyncLock
            End Select
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(SPI_CallerIndex)
        End Try
    End Sub

    ''' <summary>
    ''' The caller must hold m_SelfGenChangeEventsLock. With AllowAddFilter False, an existing key
    ''' is removed and a missing one is left alone. With True, the key is added or its time
    ''' replaced.
    ''' </summary>
    Private Sub UpdateFilterItem(Key As String, EventTime As DateTime, AllowAddFilter As Boolean)
        If m_SelfGenChangeEvents.ContainsKey(Key) Then
            If AllowAddFilter Then
                ' // If the filter time entry is different, update the filter
                If m_SelfGenChangeEvents(Key) <> EventTime Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format(
                            "UpdateFilterItem Updating Filtering key={0}, EventTime.ToLocalTime={1:o}", Key, EventTime.ToLocalTime), True, True)
                    End If
                    m_SelfGenChangeEvents(Key) = EventTime
                End If
            Else
                ' // Removing file system watch item filter
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("UpdateFilterItem Removing Filtering key=" & Key, True, True)
                m_SelfGenChangeEvents.Remove(Key)
            End If
        Else
            If AllowAddFilter = True Then
                ' // Adding file system watch item filter
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("UpdateFilterItem Adding Filtering key={0}, EventTime.ToLocalTime={1:o}",
                        Key, EventTime.ToLocalTime), True, True)
                End If
                m_SelfGenChangeEvents.Add(Key, EventTime)
            End If
        End If


    End Sub

    Private Sub DiscardObsoleteEventFilters(EventTime As DateTime)
        Static m_FilterUpdateTime As DateTime = #1/1/1900#
        Dim SPI_CallerIndex As Integer

        ' // Don't rank/sort and validate this list too often. We will be nice to the CPU and squeeze off
        ' // a couple of percent by CPU utilization by only doing this once every minute.
        If DateTime.UtcNow < m_FilterUpdateTime Then Exit Sub

        Try
            SPI_CallerIndex = cSPI.SPI_RoutinePush("TaskQueueManager.DiscardObsoleteEventFilters", SPIErrType.Ignore)
            m_FilterUpdateTime = DateTime.UtcNow.AddSeconds(60)
            ' Entries stamped two minutes or more before this event are dropped. For example, an
            ' event at 10:05:00 discards filters stamped at or before 10:03:00.
            Dim EventThrottle As DateTime = EventTime.AddMinutes(-2)
            Dim DiscardFilters As Boolean = True

            While DiscardFilters
                DiscardFilters = False
                SyncLock m_SelfGenChangeEventsLock
                    ' Keys are collected first and removed after the For Each, since a Dictionary
                    ' can't be changed while it is being enumerated. The array has 501 slots, but
                    ' a batch stops at 500 keys. A full batch sets DiscardFilters so another pass
                    ' runs, and the lock is released between passes.
                    Dim discardKeyList(500) As String
                    Dim discardEntry As Integer = 0
                    For Each kvp As KeyValuePair(Of String, DateTime) In m_SelfGenChangeEvents
                        If kvp.Value <= EventThrottle Then
                            discardKeyList(discardEntry) = kvp.Key
                            discardEntry += 1
                            If discardEntry >= UBound(discardKeyList) Then
                                DiscardFilters = True
                                Exit For
                            End If
                        End If
                    Next
                    For ii As Integer = 0 To discardEntry - 1
                        If Len(discardKeyList(ii)) = 0 Then
                            ' // Array not fully loaded
                            Exit For
                        End If
                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg("Removing obsolete filter for Key=" & discardKeyList(ii), True, True)
                        End If
                        m_SelfGenChangeEvents.Remove(discardKeyList(ii))
                    Next
                End SyncLock
                ' // Discard old array and see if there is still a backlog to process
            End While
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(SPI_CallerIndex)
        End Try
    End Sub

#End Region

    Public Function FileInUse(NodeItemId As String, FileName As String) As Boolean
        Dim SPI_CallerIndex As Integer

        Try
            m_LockQueues.WaitOne()
            SPI_CallerIndex = cSPI.SPI_RoutinePush("TaskQueueManager.FileInUse", SPIErrType.Ignore)
            ' Same key form as FileKey in GetCompletedFileTskReq: NodeItemId followed directly by
            ' the upper-cased file name.
            FileInUse = m_QueueIndexes.ContainsKey(NodeItemId & FileName.ToUpper)
            If FileInUse Then
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg("FileInUse = True in QueueIndexes for " & NodeItemId & FileName.ToUpper, True, True)
                End If
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(SPI_CallerIndex)
            m_LockQueues.ReleaseMutex()
        End Try
    End Function
End Class
