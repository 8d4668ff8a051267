' Tracks whether paths and request identifiers are still referenced by pending or running work,
' and tears down queued work and worker tasks on cancellation. Path checks scan four places by
' prefix: the request queue, the delayed queue, the requests held by pooled file tasks, and the
' completed queue. A folder therefore counts as busy while anything beneath it is. Delayed folder
' deletes and moves return to the request queue only once no descendant is busy. Cancellation sets
' a terminating flag and signals m_RequestQueued, drains the task pool one task at a time, then
' clears the queues under m_LockQueues, which ChildItemInUse and RequeueDelayedRequests do not
' take themselves.
Imports System.Collections
Imports System.Threading
Imports SPICommonLib
Imports SPIAgentSetLib.SPIAgentSet
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncFileTaskLib
Imports SyncFileTaskLib.FileTask
Imports SyncFileTaskLib.FileTaskRequest
Imports SyncQMgrLib.TaskQueueManager

Partial Public Class TaskQueueManager


   'Request for folder create and delete operations. File operations are determined by the journal entries.

   'Queue for file operations that have been delayed, such as on Move.
   Dim d As Date

   ''' <summary>
   ''' Returns True when any queued, delayed, running or completed request lies below the folder
   ''' that Request names, so a folder delete or move can wait for its contents. The prefix is the
   ''' request's NodeItemId plus its upper-cased file name and a backslash: NodeItemId "A\" with
   ''' PrimaryFileName "b" gives "A\B\", which matches an item with NodeItemId "A\B\C\".
   ''' StartsWith(String) compares case-sensitively, so only NodeItemIds carrying the upper-cased
   ''' name match.
   ''' </summary>
   Private Function ChildItemInUse(Request As FileTaskRequest) As Boolean
		Dim RtnCode As Integer
		Try
			RtnCode = SPIMsgManager.cSPI.SPI_RoutinePush("TaskQueueManager.ChildItemInUse", SPIErrType.Ignore)
			'If the NodeItemId is in use, check that this request is not for a child.
			Dim NodeItemId As String = Request.NodeItemId & Request.PrimaryFileName.ToUpper & "\"
			For Each qdRequest As FileTaskRequest In m_RequestQueue.Values
				If qdRequest.NodeItemId.StartsWith(NodeItemId) Then
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Child request in queue: " & qdRequest.FileAction.ToString &
																									 " for " & qdRequest.NodeItemId & qdRequest.PrimaryFileName &
																									 vbCrLf & "New request: " & Request.FileAction.ToString & " for " & NodeItemId, True, True)
					Return True
				End If
			Next

			For Each qdRequest As FileTaskRequest In m_DelayedRequestQueue
				' Compared by reference so the request being tested is skipped, since
				' RequeueDelayedRequests calls this while the request still sits in
				' m_DelayedRequestQueue.
				If Not qdRequest Is Request AndAlso qdRequest.NodeItemId.StartsWith(NodeItemId) Then
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("DelayedRequestQueue item in use: " & qdRequest.FileAction.ToString &
																									 " for " & qdRequest.NodeItemId & qdRequest.PrimaryFileName &
																									 vbCrLf & "New request: " & Request.FileAction.ToString & " for " & NodeItemId, True, True)
					Return True
				End If
			Next

			' Only tasks that currently hold a request are checked; an idle task has
			' CurrentFileTaskRequest set to Nothing.
			For Each ftTask As FileTask In m_FileTaskPool
				If Not ftTask.CurrentFileTaskRequest Is Nothing Then
					With ftTask.CurrentFileTaskRequest
						If .NodeItemId.StartsWith(NodeItemId) Then
							If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("FileTaskPool item in use: " & .FileAction.ToString &
																											" for " & .NodeItemId & .PrimaryFileName &
																											vbCrLf & "New request: " & Request.FileAction.ToString & " for " & NodeItemId, True, True)
							Return True
						End If
					End With
				End If
			Next

			' Completed requests still count, so a folder stays busy until its children have also
			' left m_CompletedRequestQueue.
			For Each cFTR As FileTaskRequest In m_CompletedRequestQueue
				If cFTR.NodeItemId.StartsWith(NodeItemId) Then
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(" CompletedRequestQueue item in use: " & cFTR.FileAction.ToString &
																									" for " & cFTR.NodeItemId & cFTR.PrimaryFileName &
																									vbCrLf & "New request: " & Request.FileAction.ToString & " for " & NodeItemId, True, True)
					Return True
				End If
			Next

			' Reached only when none of the four collections holds a descendant.
			Return False
		Catch exError As Exception
			' The error is attached to the SPI trace and rethrown unchanged; the Finally pops the
			' pushed routine on every path, including early returns.
			SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
			Throw

		Finally
			cSPI.SPI_RoutinePop(RtnCode)
		End Try
	End Function

	''' <summary>
	''' Returns True when NodeItemId is an exact key in m_QueueIndexes or is a prefix of any queued,
	''' delayed, running or completed request's NodeItemId. Unlike ChildItemInUse, the argument is
	''' used as given, with no name or backslash added, so "A\B" also matches "A\BX\". The function
	''' result defaults to False, which is returned when every scan finds nothing.
	''' </summary>
	Public Function NodeInUse(NodeItemId As String) As Boolean
		Dim RtnCode As Integer
		Try
			' Held for all the scans so no other thread reshapes the queues mid-enumeration; the
			' Finally releases it even on the early Exit Function paths.
			m_LockQueues.WaitOne()
			RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.NodeInUse", SPIErrType.Ignore)
			' A single key lookup; a hit skips the four scans.
			NodeInUse = m_QueueIndexes.ContainsKey(NodeItemId)
			If NodeInUse Then
				If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("NodeInUse=True on QueueIndexes for " & NodeItemId, True, True)
				Exit Function
			End If

			For Each qdRequest As FileTaskRequest In m_RequestQueue.Values
				If qdRequest.NodeItemId.StartsWith(NodeItemId) Then
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("RequestQueue item in use: " & qdRequest.NodeItemId &
																									 vbCrLf & "For NodeItemId=" & NodeItemId, True, True)
					NodeInUse = True
					Exit Function
				End If
			Next

			For Each qdRequest As FileTaskRequest In m_DelayedRequestQueue
				If qdRequest.NodeItemId.StartsWith(NodeItemId) Then
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("DelayedRequestQueue item in use: " & qdRequest.NodeItemId &
																									 vbCrLf & "For NodeItemId=" & NodeItemId, True, True)
					NodeInUse = True
					Exit Function
				End If
			Next

			For Each ftTask As FileTask In m_FileTaskPool
				If Not ftTask.CurrentFileTaskRequest Is Nothing Then
					With ftTask.CurrentFileTaskRequest
						If .NodeItemId.StartsWith(NodeItemId) Then
							If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("FileTaskPool item in use: " & .NodeItemId &
																											vbCrLf & "For NodeItemId=" & NodeItemId, True, True)
							NodeInUse = True
							Exit Function
						End If
					End With
				End If
			Next

			For Each cFTR As FileTaskRequest In m_CompletedRequestQueue
				If cFTR.NodeItemId.StartsWith(NodeItemId) Then
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("CompletedRequestQueue item in use: " & cFTR.NodeItemId &
																									vbCrLf & "For NodeItemId=" & NodeItemId, True, True)
					NodeInUse = True
					Exit Function
				End If
			Next

		Catch exError As Exception
			SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
			Throw

		Finally
			cSPI.SPI_RoutinePop(RtnCode)
			m_LockQueues.ReleaseMutex()
		End Try

	End Function

	''' <summary>
	''' Moves delayed requests back into m_RequestQueue, except folder deletes and moves whose
	''' descendants ChildItemInUse still finds busy; those stay for a later call. Each requeued item
	''' gets a new key, and m_RequestQueued is set to wake the consumer.
	''' </summary>
	Private Sub RequeueDelayedRequests()
		Dim RtnCode As Integer
		Try
			RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.RequeueDelayedRequests", SPIErrType.Ignore)

			If m_DelayedRequestQueue.Count > 0 Then
				If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("DelayedRequestQueue.Count={0:n0}", m_DelayedRequestQueue.Count), True, True)
			End If

			' Walks backwards so removing the current item only shifts entries already visited; a
			' forward walk would skip the item after each removal.
			For idx As Integer = m_DelayedRequestQueue.Count - 1 To 0 Step -1
				Dim ftRequest As FileTaskRequest = m_DelayedRequestQueue(idx)
				With ftRequest
					' Only folder deletes and moves wait on children; file actions and other
					' folder actions are requeued at once.
					If .FileAction = ActionRequests.DeleteFile OrElse .FileAction = ActionRequests.MoveFile Then
						'Wait until child items have been deleted before processing a folder delete or move.
						If .IsFolder AndAlso ChildItemInUse(ftRequest) Then Continue For
					End If

					m_DelayedRequestQueue.Remove(ftRequest)
					' A folder delete is postponed to two seconds from now, overwriting its
					' previous WhenToProcess.
					If .IsFolder AndAlso .FileAction = ActionRequests.DeleteFile Then
						.WhenToProcess = Date.UtcNow.AddSeconds(2)
					End If
					' Interlocked.Increment gives each key a distinct suffix even when two
					' requests share a WhenToProcess, so Add does not hit a duplicate key. With
					' suffix 42 the key is the round-trip "o" timestamp followed by "0000000042".
					' Both parts are fixed width, so for UTC times string order follows time, then
					' suffix.
					Dim Suffix As Integer = Interlocked.Increment(m_FileTaskRequestSuffix)
					m_RequestQueue.Add(.WhenToProcess.ToString("o") & Suffix.ToString("0000000000"), ftRequest)
					' Wakes whatever waits on m_RequestQueued so the requeued item is picked up
					' without waiting for another signal.
					m_RequestQueued.Set()
					If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("Re-Queued to RequestQueue: FileAction={0}, WhenToProcess.ToLocalTime={1}, Path={2}",
																								 .FileAction.ToString, .WhenToProcess.ToLocalTime, .NodeItemId & .PrimaryFileName), True, True)
				End With
			Next

		Catch exError As Exception
			SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
			Throw

		Finally
			cSPI.SPI_RoutinePop(RtnCode)
		End Try
	End Sub

   ''' <summary>
   ''' Stops work either for the current relation only or for the whole job. The flag is set and
   ''' m_RequestQueued signalled before any task is stopped, so workers waiting on the event wake
   ''' and can see the flag. Each task is taken from the pool under m_LockQueues, and the lock is
   ''' released before TerminateThread, so waiting on a thread never happens while the queues are
   ''' locked.
   ''' </summary>
   Public Sub CancelJob(CancelRelationOnly As Boolean)
      Dim RtnCode As Integer
      Try
         RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.CancelJob", SPIErrType.Ignore)
         If CancelRelationOnly Then
            m_TerminatingRelation = True
         Else
            m_Terminating = True
         End If

         m_RequestQueued.Set()

         ' Repeats until the pool is empty; each pass removes exactly one task, from index 0.
         Do
            Dim FTTask As FileTask = Nothing
            m_LockQueues.WaitOne()
            If m_FileTaskPool.Count > 0 Then

               FTTask = m_FileTaskPool.First
               m_FileTaskPool.RemoveAt(0)
            End If
            m_LockQueues.ReleaseMutex()
            If FTTask Is Nothing Then Exit Do
            ' Signalled again per task, so a worker that went back to waiting after the first Set
            ' is woken before it is terminated.
            m_RequestQueued.Set()
            ' A task whose thread will not stop is logged with a trace dump and kept in
            ' m_DeadFileTasks; it is already out of the pool either way.
            If Not FTTask.TerminateThread(cSPI) Then
               cSPI.cSPILog.InsertMsg("*** Failed to terminate SPIFileTask", True, True)
               cSPI.cSPILog.DumpWrapTrace(False)
               m_DeadFileTasks.Add(FTTask)
            End If
         Loop
         ' Runs only after the pool is empty, so no pooled task still holds a request when the
         ' queues are cleared.
         ClearQueues(CancelRelationOnly)
         ' ClearQueues leaves m_TerminatingRelation True; resetting it here lets later relation
         ' work proceed, while m_Terminating, if set, stays set.
         m_TerminatingRelation = False

      Catch exError As Exception
         SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
         Throw

      Finally
         cSPI.SPI_RoutinePop(RtnCode)
      End Try
   End Sub

   ''' <summary>
   ''' Stops the file tasks whose current request still has a not-yet-started source path on agent
   ''' IdxAgent; scan requests are never chosen. Each pass under the lock picks one matching task
   ''' and removes it from the pool. The task is terminated after the lock is released, and the loop
   ''' ends when a pass finds no match.
   ''' </summary>
   Public Sub AgentDropped(IdxAgent As Integer)
      Dim RtnCode As Integer
      Try
         RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.AgentDropped", SPIErrType.Ignore)
         m_RequestQueued.Set()
         Do
            Dim ftTask As FileTask = Nothing
            m_LockQueues.WaitOne()
            For Each ftTrxTsk In m_FileTaskPool
               If ftTrxTsk.CurrentFileTaskRequest IsNot Nothing Then
                  Select Case ftTrxTsk.CurrentFileTaskRequest.FileAction
                     Case ActionRequests.ScanRequest, ActionRequests.ScanFile

                     Case Else
                        For Each ActionPath In ftTrxTsk.CurrentFileTaskRequest.ActionPaths
                           With ActionPath
                              If .AgentIdx = IdxAgent AndAlso
                                 .ActionResult = FileTaskRequest.ActionResults.YetToStart AndAlso
                                 .IsSourcePath Then
                                 ' Exit For leaves only the ActionPaths loop; the outer scan goes
                                 ' on, so when several tasks match, the last one in the pool is
                                 ' the one taken this pass.
                                 ftTask = ftTrxTsk
                                 Exit For
                              End If
                           End With
                        Next
                  End Select
               End If
            Next
            ' Removed under the same lock as the search, so no other thread can take that task out
            ' of the pool in between.
            If Not ftTask Is Nothing Then m_FileTaskPool.Remove(ftTask)
            m_LockQueues.ReleaseMutex()
            If ftTask Is Nothing Then Exit Sub
            m_RequestQueued.Set()
            ftTask.TerminateThread(cSPI)

         Loop

      Catch exError As Exception
         SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
         Throw

      Finally
         cSPI.SPI_RoutinePop(RtnCode)
      End Try
   End Sub

   ''' <summary>
   ''' Empties the request, delayed, index and busy-folder collections and both journal queues, then
   ''' signals m_RequestQueued. m_CompletedRequestQueue and m_FileTaskPool are left as they are.
   ''' m_TerminatingRelation always ends True here; m_Terminating is set only for a full cancel.
   ''' </summary>
   Private Sub ClearQueues(CancelRelationOnly As Boolean)
      Dim RtnCode As Integer
      Try
         m_LockQueues.WaitOne()
         RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.ClearQueues", SPIErrType.Ignore)

         ' ClearJrnlQueue waits on m_LockQueues again; a Mutex can be re-acquired by the thread
         ' that owns it, and each WaitOne has its own ReleaseMutex, so this nesting does not
         ' block.
         ClearJrnlQueue()
         If Not CancelRelationOnly Then m_Terminating = True
         m_TerminatingRelation = True
         m_RequestQueue.Clear()
         m_DelayedRequestQueue.Clear()
         m_QueueIndexes.Clear()
         m_BusyFolderDeletes.Clear()
         ' Set after clearing, so woken workers find empty queues and see the terminating flags.
         m_RequestQueued.Set()

      Catch exError As Exception
         SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
         Throw

      Finally
         cSPI.SPI_RoutinePop(RtnCode)
         m_LockQueues.ReleaseMutex()
      End Try
   End Sub

   ''' <summary>
   ''' Releases and disposes items in the normal and expedited journal queues, then empties both and
   ''' resets JrnlWorkQueued so no waiter is signalled for work that is gone.
   ''' </summary>
   Private Sub ClearJrnlQueue()
      Dim RtnCode As Integer
      Try
         m_LockQueues.WaitOne()
         RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.ClearJrnlQueue", SPIErrType.Ignore)

         For Each ftrItem In m_JrnlWorkQueue
            ' Only items for which ReleaseJrnlWorkItem returns True get their target lock released
            ' and are disposed; the rest are still dropped by the Clear below.
            If ReleaseJrnlWorkItem(ftrItem.Value, False) Then
               ' FileLockAppliedToTarget is a bit flag tested with And, so the lock is released
               ' only for items where it was applied, whatever other flags are set.
               If (ftrItem.Value.Flags And FileTaskRequest.Flgs.FileLockAppliedToTarget) <> 0 Then ptrReleaseFileLock(ftrItem.Value)
               ftrItem.Value.Dispose()
            End If
         Next
         m_JrnlWorkQueue.Clear()

         ' Same handling for the expedited queue.
         For Each ftrItem In m_ExpediteJrnlQueue
            If ReleaseJrnlWorkItem(ftrItem.Value, False) Then
               If (ftrItem.Value.Flags And FileTaskRequest.Flgs.FileLockAppliedToTarget) <> 0 Then ptrReleaseFileLock(ftrItem.Value)
               ftrItem.Value.Dispose()
            End If
         Next
         m_ExpediteJrnlQueue.Clear()
         JrnlWorkQueued.Reset()

      Catch exError As Exception
         SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
         Throw

      Finally
         cSPI.SPI_RoutinePop(RtnCode)
         m_LockQueues.ReleaseMutex()
      End Try
   End Sub

   ''' <summary>
   ''' Drops journal work scheduled more than five seconds ahead; an item due in ten seconds is
   ''' released, one due in three seconds stays. The loop ends only after a full pass finds no item
   ''' past WhenFuture, so each pass must take the item it found out of m_JrnlWorkQueue.
   ''' </summary>
   Public Sub ClearFutureJrnlItems()
      Dim RtnCode As Integer
      Try
         m_LockQueues.WaitOne()
         RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.ClearFutureJrnlItems", SPIErrType.Ignore)
         ' Fixed once, so every pass judges items against the same moment.
         Dim WhenFuture As Date = Date.UtcNow.AddSeconds(5)

         Dim DeleteItem As Boolean
         ' The scan restarts after each release because the enumerator cannot go on once the queue
         ' changes. An item whose QID is still in use stays parked in m_CompletedJrnlWork and
         ' leaves m_JrnlWorkQueue as well.
         Do
            DeleteItem = False
            For Each ftrItem In m_JrnlWorkQueue
               If ftrItem.Value.WhenToProcess > WhenFuture Then
                  If Not ReleaseJrnlWorkItem(ftrItem.Value) Then m_JrnlWorkQueue.Remove(ftrItem.Key)
                  DeleteItem = True
                  Exit For
               End If
            Next
         Loop While DeleteItem

      Catch exError As Exception
         SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
         Throw

      Finally
         cSPI.SPI_RoutinePop(RtnCode)
         m_LockQueues.ReleaseMutex()
      End Try
   End Sub

   ''' <summary>
   ''' Reports whether another request with the same QID is still journalled, queued, delayed,
   ''' completed or running. An empty QID is never in use, and while m_Terminating is set every
   ''' other QID reads as in use. Queue entries match only when they are a different object from
   ''' ftRequest.
   ''' </summary>
   Public Function QIDInUse(ftRequest As FileTaskRequest) As Boolean
      Dim RtnCode As Integer
      Try
         m_LockQueues.WaitOne()
         RtnCode = cSPI.SPI_RoutinePush("TaskQueueManager.QIDInUse QID=" & ftRequest.QID.ToString, SPIErrType.Ignore)

         ' Tested before the terminating flag, so an empty QID gives False even during
         ' termination.
         If ftRequest.QID = Guid.Empty Then
            Return False
         End If

         If m_Terminating Then
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Terminating, so QIDInUse forced True.", True, True)
            Return True
         End If

         With ftRequest
            For Each ftRqst In m_JrnlWorkQueue.Values
               If ftRqst.QID = ftRequest.QID AndAlso ftRqst IsNot ftRequest Then
                  If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("QID in use in JrnlWorkQueue. ", True, True)
                  Return True
               End If
            Next

            For Each ftRqst In m_ExpediteJrnlQueue.Values
               If ftRqst.QID = ftRequest.QID AndAlso ftRqst IsNot ftRequest Then
                  If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("QID in use in ExpediteJrnlQueue. ", True, True)
                  Return True
               End If
            Next

            For Each ftRqst In m_RequestQueue.Values
               If ftRqst.QID = ftRequest.QID AndAlso ftRqst IsNot ftRequest Then
                  If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("QID in use in RequestQueue. ", True, True)
                  Return True
               End If
            Next

            For Each ftRqst In m_DelayedRequestQueue
               If ftRqst.QID = ftRequest.QID AndAlso ftRqst IsNot ftRequest Then
                  If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("QID in use in DelayedRequestQueue. ", True, True)
                  Return True
               End If
            Next

            For Each CompletedRequest In m_CompletedRequestQueue
               If CompletedRequest.QID = ftRequest.QID AndAlso CompletedRequest IsNot ftRequest Then
                  If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("QID in use in CompletedRequestQueue. ", True, True)
                  Return True
               End If
            Next

            ' Unlike the queue scans, this check does not exclude ftRequest itself, so a request
            ' held by a running task reports its own QID as in use.
            For Each ftTask In m_FileTaskPool
               If ftTask.CurrentFileTaskRequest IsNot Nothing Then
                  With ftTask.CurrentFileTaskRequest
                     If .QID = ftRequest.QID Then
                        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("QID in use in active FileTask. ", True, True)
                        Return True
                     End If
                  End With
               End If
            Next

         End With

      Catch exError As Exception
         SPIMsgManager.SPI_AssertErrAttach(exError, "", "")
         Throw

      Finally
         cSPI.SPI_RoutinePop(RtnCode)
         m_LockQueues.ReleaseMutex()
      End Try

   End Function


End Class
