Option Compare Binary
Option Explicit On
Option Strict On

Imports System.Threading
Imports SPICommonLib
Imports SPIAgentSetLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncFileTaskLib

Partial Public Class TaskQueueManager
    Private Const ModuleName As String = "TaskQueueManager"

    Public ptrReleaseFileLock As ReleaseFileLock

    Private Shared m_FileTaskRequestSuffix As Integer = 0 ' Suffix to be added to a FileTaskRequest so that it will be unique in the m_RequestQueue
    ' Used to assure that the same Request is not queued twice in a journal file!

    ' SyncPool 3.23.00 -- This is a variable that not only indicates if a journal file is active for a Node/Item,
    ' (any value in Node/ItemId) it's also used to get the low Task in the m_RequestQueue. This way, the journal 
    ' processor always process the highest priority for a Node/Item which can degrade performance in the journal
    ' processing, but assures that it works on the highest priority item for any particular Node/Item.

    Private m_MaxThreadPoolSize As Integer
    Private m_PrivateTracing As Boolean

    Private m_PrimaryAgentSet As SPIAgentSet
    Private m_LocalAgentSet As SPIAgentSet

    Private m_JrnlItemNumber As Integer 'SyncFile-only...

    Private m_PendingLockCloses As Integer 'This is the number of CreateFile LockFiles that are pending, in the closing state...

    Private m_CPUCounter As System.Diagnostics.PerformanceCounter

    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByVal Source As IntPtr, ByVal Length As Integer)
    Private Declare Sub CopyMemoryString Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)

    ''' <summary>
    ''' Read under the queue mutex so the value matches queue updates made while holding it.
    ''' </summary>
    Public ReadOnly Property PendingLockCloses() As Integer
        Get
            m_LockQueues.WaitOne()
            Dim PLC As Integer = m_PendingLockCloses
            m_LockQueues.ReleaseMutex()
            Return PLC
        End Get
    End Property

    Public ReadOnly Property SelfGenChangeEventsCount() As Integer
        Get
            Return m_SelfGenChangeEvents.Count
        End Get
    End Property

    Public ReadOnly Property RequestQueueCount() As Integer
        Get
            Try
                m_LockQueues.WaitOne()
                ' Finally releases the mutex after the count is read. If an exception is
                ' caught, the property returns 0.
                Return m_RequestQueue.Count
            Catch ex As Exception

            Finally
                m_LockQueues.ReleaseMutex()
            End Try
        End Get
    End Property

    Public ReadOnly Property Terminating() As Boolean
        Get
            Return m_Terminating
        End Get
    End Property

    ''' <summary>
    ''' Queues a request under the queue mutex. A duplicate of a queued file is merged, or
    ''' failed back as delayed. A folder encryption change whose children are busy is parked in
    ''' the delayed queue. Anything else is keyed by time and may start a worker thread.
    ''' </summary>
    Public Sub QueueFileTaskRequest(ByVal Request As FileTaskRequest)
        Dim SPI_LCS As Integer
        Try
            SPI_LCS = cSPI.SPI_RoutinePush("TaskQueueManager.QueueFileTaskRequest")
            m_LockQueues.WaitOne()

            Request.TaskQueueTime = Date.UtcNow

            Dim Suffix As Integer

            ' SyncPool 3.23.00.4
            ' CREATE THE DICTIONARY KEY IN THIS BLOCK...
            ' Search for a duplicate request action for this file/folder --- If the folder is busy then don't
            ' add this request to the request queue, instead, add it to the DelayedRequestQueue until after the
            ' child work has completed, then add to the RequestQueue.
            Dim BusyFolder As Boolean = False
            With Request
                ' The file name is upper-cased, so names differing only in case map to the
                ' same key.
                Dim FileKey As String = .NodeItemId & .PrimaryFileName.ToUpper ' Used to search RequestQueue for Parent's workid...
                If m_QueueIndexes.ContainsKey(FileKey) Then
                    ' When the merge finishes the work, the request is disposed and never
                    ' queued. The queue index counters are left unchanged in that case.
                    If MergeRequestActions(Request) Then ' Returns true if work is complete!
                        Request.Dispose()   ' Just dispose this request, everything is cool...
                        Exit Sub
                    Else
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Unable to merge duplicate request for FileKey={0}", FileKey))
                        ' Both counters rise even though this request goes to the completed
                        ' queue rather than the request queue.
                        m_QueueIndexes(FileKey) += 1
                        m_QueueIndexes(.NodeItemId) += 1
                        ' We can't handle the request until after the current once has completed!!!!!
                        ' This is because we have a current task on one of the action/paths and can't
                        ' use the current task until the task processing is completed!

                        For Each ap As FileTaskRequest.ActionPath In Request.ActionPaths
                            ' Only actions that succeeded are marked as delayed; failed
                            ' actions keep their result.
                            If ap.ActionResult = FileTaskRequest.ActionResults.ResultOK Then
                                ap.ActionResult = FileTaskRequest.ActionResults.DelayedDueToFolderIsBusy
                            End If
                        Next
                        m_CompletedRequestQueue.Enqueue(Request)
                        m_CompletedRequestQueued.[Set]()
                        Exit Sub
                    End If
                Else
                    ' The NodeItemId entry counts requests across all file keys of that node
                    ' item.
                    m_QueueIndexes.Add(FileKey, 1)
                    If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("QueueIndex created for FileKey={0}", FileKey))
                    If m_QueueIndexes.ContainsKey(.NodeItemId) Then
                        m_QueueIndexes(.NodeItemId) += 1
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("QueueIndex count incremented to {0} for NodeItemId={1}", m_QueueIndexes(.NodeItemId), .NodeItemId))
                    Else
                        m_QueueIndexes.Add(.NodeItemId, 1)   'Use to index the RequestQueue
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("QueueIndex created for NodeItemId={0}", .NodeItemId))
                    End If
                End If
            End With

            ' Only folder encryption changes check for busy child items. Other actions are
            ' never delayed here.
            If Request.FileAction = ActionRequests.UpdatePropertiesAndEncrypt _
            OrElse Request.FileAction = ActionRequests.RemoveEncryption Then
                If Request.IsFolder Then
                    BusyFolder = ChildItemInUse(Request)
                End If
            End If

            If BusyFolder Then
                ' Add file to the DelayedRequestQueue
                m_DelayedRequestQueue.AddLast(Request)
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("DelayedRequestQueue.Count={0}, QID={1}" & vbCrLf &
                                                         "FileAction={2} for {3}",
                                                         m_DelayedRequestQueue.Count, Request.QID,
                                                         Request.FileAction.ToString(), Request.NodeItemId & Request.PrimaryFileName))
                End If
            Else
                ' The counter is Shared, so keys stay unique across every TaskQueueManager
                ' instance. Interlocked makes the increment atomic even outside the queue
                ' mutex.
                Suffix = Interlocked.Increment(m_FileTaskRequestSuffix)
                ' The key is WhenToProcess in round-trip format plus a ten-digit suffix, so
                ' string order follows processing time, and equal times keep arrival order.
                ' For example, suffix 42 becomes "0000000042". The suffix also keeps Add from
                ' throwing when two requests share the same time.
                m_RequestQueue.Add(Request.WhenToProcess.ToString("o") & Suffix.ToString("0000000000"), Request)
                ' Appending to the WhenToProcess will cause the RequestQueue entry to be in alpha order!
                ' This guarentees that a folder entry comes before a containing file object.  This is 
                ' required for some folder related functions like a folder move operation!
                m_RequestQueued.[Set]()
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg( _
                    String.Format("RequestQueue.Count={0:n0}, DelayedRequestQueue={1:n0} FileTaskPool.Count={2:n0}, MaxThreadPoolSize={3:n0}, MaxNetLoad={4}" & vbCrLf &
                     "FileAction={5} for {6}" & vbCrLf &
                     "QID={7}, WhenToProcess={8}",
                     m_RequestQueue.Count, m_DelayedRequestQueue.Count, m_FileTaskPool.Count, MaxThreadPoolSize, Request.MaxNetLoad,
                     Request.FileAction.ToString(), Request.NodeItemId & Request.PrimaryFileName,
                     Request.QID, Request.WhenToProcess.ToLocalTime))

                ' The pool grows only while below the limit and only when no thread is idle. A
                ' thread that is still starting counts as busy. An idle thread picks up the
                ' new request through the m_RequestQueued signal.
                If m_FileTaskPool.Count < MaxThreadPoolSize Then
                    Dim Available As Boolean
                    For Each FileTask As FileTask In m_FileTaskPool
                        If FileTask.CurrentFileTaskRequest Is Nothing AndAlso Not FileTask.FileTaskStarting Then
                            Available = True ' Use existing Task thread...
                            Exit For
                        End If
                    Next
                    If Not Available Then ' Create a new Task thread...
                        Dim FileTask As New FileTask(cSPI, m_PrimaryAgentSet, m_PrivateTracing)
                        m_FileTaskPool.Add(FileTask)    ' Add the new FileTask object to the Pool/Array...
                        FileTask.StartFileTaskThread(cSPI, AddressOf GetNextFileTaskRequest, AddressOf FileTaskRequestComplete)
                        ' Create the FileAction object, bind an outstanding Request to it, send to ThreadPool to process
                    End If
                End If
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            Throw
        Finally
            ' Finally also runs after the early Exit Sub paths, so the mutex is released on
            ' every path. A Mutex must be released by the thread that acquired it.
            m_LockQueues.ReleaseMutex() ' Atomically accessing SortedList object
            cSPI.SPI_RoutinePop(SPI_LCS)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every parked request back into the request queue with the current time, then wakes
    ''' the workers.
    ''' </summary>
    Public Sub PathRestored()
        Dim SPI_LCS As Integer
        Try
            m_LockQueues.WaitOne() ' Atomically accessing SortedList object
            SPI_LCS = cSPI.SPI_RoutinePush("TaskQueueManager.PathRestored")
            ' ****************** Handle items in the RequestQueue --- Files waiting to be processed
            Dim ItemsRemoved As New List(Of FileTaskRequest)
            For I As Integer = m_RequestQueue.Count - 1 To 0 Step -1
                ' Requests parked at or beyond this far-future cutoff are pulled out and given
                ' the current time, so they run at once.
                If m_RequestQueue.Values(I).WhenToProcess >= #1/1/2100# Then
                    ItemsRemoved.Add(m_RequestQueue.Values(I))
                    m_RequestQueue.Remove(m_RequestQueue.Keys(I))
                End If
            Next

            ' Resubmit these urgent requests to be processed...
            For Each Request As FileTaskRequest In ItemsRemoved
                ' The old key holds the parked time and has already been removed. The request
                ' must be re-added under a new key built from the new time.
                Request.WhenToProcess = Date.UtcNow
                Dim Suffix As Integer = Interlocked.Increment(m_FileTaskRequestSuffix)
                m_RequestQueue.Add(Request.WhenToProcess.ToString("o") & Suffix.ToString("0000000000"), Request)
                cSPI.cSPILog.InsertMsg("Re-queued " & Request.ToString())
            Next
            m_RequestQueued.[Set]()

        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(SPI_LCS)
            m_LockQueues.ReleaseMutex() ' Atomically accessing SortedList object
        End Try
        Exit Sub
    End Sub

    Public ReadOnly Property FileThreadsAvailable() As Boolean
        Get
            m_LockQueues.WaitOne()
            ' True means the pool is below its size limit, not that an idle thread exists.
            Dim Result As Boolean = (m_FileTaskPool.Count < MaxThreadPoolSize)
            m_LockQueues.ReleaseMutex()
            Return Result
        End Get
    End Property


    Public ReadOnly Property JrnlWorkQueued() As EventWaitHandle
        Get
            Return m_JrnlWorkQueued
        End Get
    End Property
End Class
