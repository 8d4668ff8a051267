' Answers questions about the queued, running and completed file task requests that this manager
' holds, and throttles how many tasks may run at once. The public members take m_LockQueues, then
' read the request queues, the delayed and completed collections and the FileTask pool. QIDInUse
' and AllRequestsComplete let a caller decide when a journal record can be acknowledged and when
' shutdown may finish. While m_Terminating is set, both give the answer that lets shutdown
' proceed. MergeRequestActions folds a duplicate request into an existing queued, busy or
' completed one, using FindRequest for the queued case; neither of these two takes the lock
' itself.
Option Strict On

Imports System.Text
Imports SyncFileTaskLib
Imports SPIAgentSetLib
Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SPIAgentSetLib.AgentSetConfig
Imports SyncAsyncMsgsLib
Imports SPICommonLib.SPIMsgs

Partial Public Class TaskQueueManager

    ''' <summary>
    ''' Primary mechanism to determine if a QID is still being processed.
    ''' A synthetic QID is asigned to each ChangeJournal record that originates
    ''' from the same server. When the Agent capture a change we also note 
    ''' which Journal record is responsible for generating it.
    ''' When all Agent Actions represented in a Journal Work Request have 
    ''' been completed we can acknowledge the last record.
    ''' </summary>
    ''' <param name="QID">Journal record's synthetic QID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QIDInUse(ByVal QID As Guid) As Boolean
        ' Starts at 0 and is only set after the lock is held, so the pop in Finally receives 0 if
        ' WaitOne fails.
        Dim iToken As Integer

        Try
            ' The lock is held across every scan below, so no queue can change between checks;
            ' Finally releases it on each return path.
            m_LockQueues.WaitOne()
            iToken = cSPI.SPI_RoutinePush("TaskQueueManager.QIDInUse QID=" & QID.ToString, SPIErrType.Ignore)

            ' This test comes before the m_Terminating test, so an empty QID is reported as not in
            ' use even during termination.
            If QID = Guid.Empty Then Return False

            ' During termination every non-empty QID is reported as in use, so no journal record
            ' is seen as finished while queues are being torn down.
            If m_Terminating Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Terminating, so QIDInUse forced True.", True, True)
                Return True
            End If

            ' The queues are checked in a fixed order and the first match returns True. The order
            ' only decides which log line is written. If no collection holds the QID, the function
            ' ends without a Return and yields False, the Boolean default.
            Dim Request As FileTaskRequest
            ' The journal, expedite and request queues are enumerated through .Values because they
            ' are keyed collections; the delayed and completed collections are enumerated
            ' directly.
            For Each Request In m_JrnlWorkQueue.Values
                If Request.QID = QID Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("QID in use in JrnlWorkQueue. ", True, True)
                    End If
                    Return True
                End If
            Next

            For Each Request In m_ExpediteJrnlQueue.Values
                If Request.QID = QID Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("QID in use in ExpediteJrnlQueue. ", True, True)
                    End If
                    Return True
                End If
            Next

            For Each Request In m_RequestQueue.Values
                If Request.QID = QID Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("QID in use in RequestQueue. ", True, True)
                    End If
                    Return True
                End If
            Next

            For Each Request In m_DelayedRequestQueue
                If Request.QID = QID Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("QID in use in DelayedRequestQueue. ", True, True)
                    End If
                    Return True
                End If
            Next

            For Each Request In m_CompletedJrnlWork
                If Request.QID = QID Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("QID in use in CompletedJrnlWork. ", True, True)
                    End If
                    Return True
                End If
            Next

            For Each Request In m_CompletedRequestQueue
                If Request.QID = QID Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg("QID in use in CompletedRequestQueue. ", True, True)
                    End If
                    Return True
                End If
            Next

            Dim FileTask As FileTask
            ' Idle FileTasks have no current request and are skipped; a task that is running still
            ' holds its QID.
            For Each FileTask In m_FileTaskPool
                If FileTask.CurrentFileTaskRequest IsNot Nothing Then
                    With FileTask.CurrentFileTaskRequest
                        If .QID = QID Then
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg("QID in use in active FileTask. ", True, True)
                            End If
                            Return True
                        End If
                    End With
                End If
            Next

        Catch ex As Exception
            ' The error is attached and rethrown, so callers never get a False that hides a failed
            ' scan.
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(iToken)
            m_LockQueues.ReleaseMutex()
        End Try

    End Function

    ''' <summary>
    ''' In order for a Shutdown to complete all active FileTaskRequests must be processed.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AllRequestsComplete() As Boolean
        ' Stays 0 if WaitOne fails, so the pop in Finally then receives 0.
        Dim iToken As Integer
        Dim sbQueueIndex As StringBuilder
        Try
            m_LockQueues.WaitOne()
            iToken = cSPI.SPI_RoutinePush("TaskQueueManager.AllRequestsComplete", SPIErrType.Ignore)

            ' When terminating, the queues are cleared and completion is forced to True, whatever
            ' they held.
            If m_Terminating Then
                ClearQueues(False)
                ' Assigning to the function name sets the return value; in every other path it
                ' stays False unless the final Else is reached.
                AllRequestsComplete = True
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Forcing AllRequestsComplete=True because Terminating=True", True, True)
            Else
                ' Pending queue indexes mean the work is not complete. The result stays False, and
                ' when logging is on the counts and each index key and value are written out for
                ' diagnosis.
                If m_QueueIndexes.Count > 0 Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("QueueIndexes={0}, JrnlWorkQueueIndexes={1}, JrnlWorkQueue={2}, ExpediteJrnlQueue={3}, CompletedJrnlWork={4}",
                               m_QueueIndexes.Count, m_JrnlWorkQueueIndexes.Count, m_JrnlWorkQueue.Count, m_ExpediteJrnlQueue.Count, m_CompletedJrnlWork.Count) _
                             & vbCrLf & String.Format("FileTaskPool={0}, DelayedRequestQueue={1}, RequestQueue={2}, CompletedRequestQueue={3}",
                               m_FileTaskPool.Count, m_DelayedRequestQueue.Count, m_RequestQueue.Count, m_CompletedRequestQueue.Count), True, True)
                        ' 1024 is only a starting capacity; the builder grows if there are many
                        ' index entries.
                        sbQueueIndex = New StringBuilder(1024)
                        With sbQueueIndex
                            Dim kvp As KeyValuePair(Of String, Integer)
                            For Each kvp In m_QueueIndexes
                                .Append("QueueIndex Key=")
                                .Append(kvp.Key)
                                .Append(", Value=")
                                .Append(kvp.Value)
                                .Append(vbCrLf)
                            Next
                        End With
                        If sbQueueIndex.Length > 0 Then
                            cSPI.cSPILog.InsertMsg(sbQueueIndex.ToString, True, True)
                        End If
                    End If
                ElseIf m_JrnlWorkQueueIndexes.Count > 0 Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("JrnlWorkQueue.Count={0}, ExpediteJrnlQueue.Count={1}, CompletedJrnlWork.Count={2} ",
                            m_JrnlWorkQueue.Count, m_ExpediteJrnlQueue.Count, m_CompletedJrnlWork.Count), True, True)
                    End If
                Else
                    ' Completion is judged only by the two index collections being empty; the
                    ' request queues and the FileTask pool are not inspected directly here.
                    AllRequestsComplete = True
                End If


            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(iToken)
            m_LockQueues.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' Returns the first request whose NodeItemId matches exactly and whose PrimaryFileName matches
    ''' without regard to case. It searches RequestQueue before DelayedRequestQueue and returns
    ''' Nothing when neither holds a match. It takes no lock.
    ''' </summary>
    Private Function FindRequest(ByVal NodeItemId As String, ByVal FileName As String) As FileTaskRequest
        'Looking for a matching Fully Qualified Filename
        Dim iToken As Integer

        Try
            iToken = cSPI.SPI_RoutinePush("TaskQueueManager.FindRequest", SPIErrType.Ignore)

            ' A request present in both queues is returned from RequestQueue, because that queue
            ' is searched first.
            For Each Request As FileTaskRequest In m_RequestQueue.Values
                If Request.NodeItemId = NodeItemId AndAlso Request.PrimaryFileName.Equals(FileName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return Request
                End If
            Next
            For Each Request As FileTaskRequest In m_DelayedRequestQueue
                If Request.NodeItemId = NodeItemId AndAlso Request.PrimaryFileName.Equals(FileName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return Request
                End If
            Next


        Catch ex As Exception

            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(iToken)
        End Try
    End Function

    ''' <summary>
    ''' Find a Request matching the NodeItemId and Primary FileName from the ftRequest
    ''' and merge the Action Paths to make the outcome happen for each Agent.
    ''' </summary>
    ''' <param name="ftRequest"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MergeRequestActions(ByVal ftRequest As FileTaskRequest) As Boolean
        ' True means ftRequest was absorbed into an existing request and needs no queueing of its
        ' own; False means it could not be merged. A match is sought in three places in turn: the
        ' queued and delayed requests, the requests that busy FileTasks are running, and the
        ' completed queue. Each place has its own compatibility rules.
        Dim iToken As Integer
        Dim foundRequest As FileTaskRequest

        Try
            iToken = cSPI.SPI_RoutinePush("TaskQueueManager.MergeRequestActions", SPIErrType.Ignore)
            ' look for same Request in Queues or active FileTasks
            foundRequest = FindRequest(ftRequest.NodeItemId, ftRequest.PrimaryFileName)
            ' With no queued match, busy FileTasks are checked next, then the completed queue,
            ' using the same NodeItemId and file name match as FindRequest.
            If foundRequest Is Nothing Then
                Dim Request As FileTaskRequest
                For Each FileTask As FileTask In m_FileTaskPool
                    If FileTask.CurrentFileTaskRequest IsNot Nothing Then
                        With FileTask.CurrentFileTaskRequest
                            If .NodeItemId = ftRequest.NodeItemId AndAlso
                                    .PrimaryFileName.Equals(ftRequest.PrimaryFileName, StringComparison.InvariantCultureIgnoreCase) Then
                                ' check to see if merging is possible.
                                If ftRequest.FileAction <> .FileAction OrElse
                                        ftRequest.SourcePathIdx <> .SourcePathIdx Then
                                    ' A differing FileAction or SourcePathIdx rejects the merge at
                                    ' once; later tasks and the completed queue are not searched.
                                    If cSPI.cSPILog.LogIsActive Then
                                        cSPI.cSPILog.InsertMsg(String.Format("Unable to merge Requests because Action or Source is different. " _
                                          & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                                    End If
                                    Return False
                                End If

                                ' this request takes precedence if any actiopaths succeed.
                                For Each ActionPath As FileTaskRequest.ActionPath In ftRequest.ActionPaths
                                    With ActionPath
                                        ' Only paths that succeeded in the new request are
                                        ' compared, each against the busy request's path at the
                                        ' same IdxPath. Result and current and new attributes must
                                        ' match. For a file, sizes and write times must also
                                        ' match; for a folder these are ignored. For example, a
                                        ' file path with a NewFileSize of 120 against 100 rejects
                                        ' the merge, while a folder with equal attributes passes.
                                        If .ActionResult = FileTaskRequest.ActionResults.Success Then
                                            If .ActionResult <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).ActionResult OrElse
                                                .SuperOpenParams.CurAttributes <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.CurAttributes OrElse
                                                .SuperOpenParams.CurExtAttributes <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.CurExtAttributes OrElse
                                                (Not FileTask.CurrentFileTaskRequest.IsFolder AndAlso
                                                    (.SuperOpenParams.CurFileSize <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.CurFileSize OrElse
                                                    .SuperOpenParams.NewExtAttributes <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.NewExtAttributes OrElse
                                                    .SuperOpenParams.NewFileSize <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.NewFileSize OrElse
                                                    .SuperOpenParams.NewLastWriteTime <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.NewLastWriteTime OrElse
                                                    .SuperOpenParams.CurLastWriteTime <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.CurLastWriteTime)) OrElse
                                                .SuperOpenParams.NewAttributes <> FileTask.CurrentFileTaskRequest.ActionPaths(.IdxPath).SuperOpenParams.NewAttributes Then
                                                If cSPI.cSPILog.LogIsActive Then
                                                    cSPI.cSPILog.InsertMsg(String.Format("Unable to merge Requests because path action is different. " _
                                                      & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                                                End If
                                                Return False
                                            End If
                                        End If
                                    End With
                                Next

                                ' Only the CopyEventNotSupported flag is carried into the busy
                                ' request; its other fields stay as they are.
                                If (ftRequest.Flags And FileTaskRequest.RequestFlags.CopyEventNotSupported) <> 0 Then
                                    FileTask.CurrentFileTaskRequest.Flags = FileTask.CurrentFileTaskRequest.Flags Or FileTaskRequest.RequestFlags.CopyEventNotSupported
                                End If

                                If cSPI.cSPILog.LogIsActive Then
                                    cSPI.cSPILog.InsertMsg(String.Format("Request merged into Busy request. " & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                                End If
                                Return True

                            End If
                        End With
                    End If
                Next
                ' Reached only when no busy FileTask matched. The completed queue is searched
                ' last.
                For Each Request In m_CompletedRequestQueue
                    If Request.NodeItemId = ftRequest.NodeItemId AndAlso Request.PrimaryFileName.Equals(ftRequest.PrimaryFileName, StringComparison.InvariantCultureIgnoreCase) Then
                        ' check to see if merging is possible.
                        If ftRequest.FileAction <> Request.FileAction OrElse
                                ftRequest.SourcePathIdx <> Request.SourcePathIdx Then
                            If cSPI.cSPILog.LogIsActive Then
                                cSPI.cSPILog.InsertMsg(String.Format("Unable to merge Requests because Action or SOurce is different. " _
                                  & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                            End If
                            Return False
                        End If

                        ' this request takes precedence if any actiopaths succeed.
                        For Each ActionPath As FileTaskRequest.ActionPath In ftRequest.ActionPaths
                            With ActionPath
                                If .ActionResult = FileTaskRequest.ActionResults.Success Then
                                    ' The rule differs from the busy case. For each successful
                                    ' path in the new request, the completed request's path at
                                    ' that index must have been Postponed, and its new attributes
                                    ' must match. For a file, the new size and write time must
                                    ' match too. So a success can only fill a path the completed
                                    ' request postponed with the same target state.
                                    If Request.ActionPaths(.IdxPath).ActionResult <> FileTaskRequest.ActionResults.Postponed OrElse
                                        .SuperOpenParams.NewAttributes <> Request.ActionPaths(.IdxPath).SuperOpenParams.NewAttributes OrElse
                                        .SuperOpenParams.NewExtAttributes <> Request.ActionPaths(.IdxPath).SuperOpenParams.NewExtAttributes OrElse
                                        (Not Request.IsFolder AndAlso
                                            (.SuperOpenParams.NewFileSize <> Request.ActionPaths(.IdxPath).SuperOpenParams.NewFileSize OrElse
                                            .SuperOpenParams.NewLastWriteTime <> Request.ActionPaths(.IdxPath).SuperOpenParams.NewLastWriteTime)) Then
                                        If cSPI.cSPILog.LogIsActive Then
                                            cSPI.cSPILog.InsertMsg(String.Format("Unable to merge Requests because path action is different. " _
                                              & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                                        End If
                                        Return False
                                    End If
                                End If
                            End With
                        Next

                        If (ftRequest.Flags And FileTaskRequest.RequestFlags.CopyEventNotSupported) <> 0 Then
                            ' As with a busy request, only this one flag is merged into the
                            ' completed request.
                            Request.Flags = Request.Flags Or FileTaskRequest.RequestFlags.CopyEventNotSupported
                        End If

                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(String.Format("Request merged into Completed request. " & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                        End If
                        Return True

                    End If
                Next
                ' No match anywhere. This message is written without checking LogIsActive, and the
                ' function then falls through to return False.
                cSPI.cSPILog.InsertMsg(String.Format("Failed to find duplicate Request. " & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
            Else
                ' special case is update or create request selected to run and it completes as a failure
                ' and import becomes the appropriate request.
                If ftRequest.FileAction <> foundRequest.FileAction OrElse
                        ftRequest.SourcePathIdx <> foundRequest.SourcePathIdx Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Unable to merge Requests because Action or Source is different. " _
                          & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                    End If
                    Return False
                End If

                ' Agent compression or encryption on either request rules out merging, whichever
                ' side carries it.
                If ftRequest.AgentCompressLevel <> 0 OrElse (ftRequest.Flags And FileTaskRequest.RequestFlags.DoEncryption) <> 0 _
                    OrElse foundRequest.AgentCompressLevel <> 0 OrElse (foundRequest.Flags And FileTaskRequest.RequestFlags.DoEncryption) <> 0 Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Unable to merge Requests due to Agent compression or encryption. " & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                    End If
                    Return False
                End If

                ' An FTP action path on either request also rules out merging.
                If ftRequest.HasFtpActionPath OrElse foundRequest.HasFtpActionPath Then
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Unable to merge Requests due to Ftp Action Path. " & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                    End If
                    Return False
                End If

                ' if Import becomes viable and was not considered before.
                For Each ActionPath As FileTaskRequest.ActionPath In ftRequest.ActionPaths
                    With ActionPath
                        ' Each successful non-source path of the new request marks the queued
                        ' request's path at that index as Success and points it at the queued
                        ' request's primary file name. Source paths and paths that did not succeed
                        ' leave the queued request unchanged.
                        If ftRequest.ActionPaths(.IdxPath).ActionResult = FileTaskRequest.ActionResults.Success Then
                            If Not ftRequest.ActionPaths(.IdxPath).IsSourcePath Then
                                foundRequest.ActionPaths(.IdxPath).ActionResult = FileTaskRequest.ActionResults.Success ' verify results
                                foundRequest.ActionPaths(.IdxPath).FileName = foundRequest.PrimaryFileName
                            End If
                        End If
                    End With
                Next

                ' The CopyEventNotSupported flag is OR-ed in, so merging can set it but never
                ' clears it.
                If (ftRequest.Flags And FileTaskRequest.RequestFlags.CopyEventNotSupported) <> 0 Then
                    foundRequest.Flags = foundRequest.Flags Or FileTaskRequest.RequestFlags.CopyEventNotSupported
                End If

                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("Request merged into queued request. " & "NodeItemId={0}, FileName={1}. ", ftRequest.NodeItemId, ftRequest.PrimaryFileName), True, True)
                End If
                Return True
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(iToken)
        End Try
    End Function

    ''' <summary>
    ''' Counts FileTasks that are running a request or are still starting. The count is taken under
    ''' m_LockQueues, so it reflects one consistent view of the pool.
    ''' </summary>
    Public ReadOnly Property BusyActionCount As Integer
        Get
            Dim ActiveCount As Integer = 0
            m_LockQueues.WaitOne()
            For Each FileTask As FileTask In m_FileTaskPool
                If FileTask.CurrentFileTaskRequest IsNot Nothing OrElse FileTask.FileTaskStarting Then
                    ActiveCount += 1
                End If
            Next
            m_LockQueues.ReleaseMutex()
            Return ActiveCount
        End Get
    End Property

    ''' <summary>
    ''' The getter starts from the configured size and lowers it only on calls that take a CPU
    ''' sample. Calls between samples return the configured value unchanged, not the last throttled
    ''' one.
    ''' </summary>
    Public Property MaxThreadPoolSize As Integer
        Get
            MaxThreadPoolSize = m_MaxThreadPoolSize
            ' A Static local in an instance property is kept per instance. Its initial value lies
            ' in the past, so the first call always samples.
            Static dtCpuCheck As DateTime = #1/1/1900#
            If DateTime.UtcNow >= dtCpuCheck Then
                ' The next check time is moved forward before the Try, so a failing counter is
                ' retried at most once every 10 seconds.
                dtCpuCheck = DateTime.UtcNow.AddSeconds(10)
                Try
                    If m_CPUCounter Is Nothing Then
                        ' The first call only creates and primes the counter, then exits the Try.
                        ' That call returns the unthrottled size, and the first real reading comes
                        ' at least 10 seconds later.
                        m_CPUCounter = New System.Diagnostics.PerformanceCounter("Processor", "% Processor Time", "_Total")
                        Dim NV = m_CPUCounter.NextValue
                        ' first value is not a reliable number.
                        Exit Try
                    End If
                    Dim PCR = m_CPUCounter.NextValue
                    ' Lower thresholds only reduce the size and never raise it. With 8 configured,
                    ' 65% CPU gives 3 and 85% gives 1. With 2 configured, 75% still gives 2.
                    If PCR >= 80 Then
                        MaxThreadPoolSize = 1
                    ElseIf PCR > 70 AndAlso MaxThreadPoolSize > 2 Then
                        MaxThreadPoolSize = 2
                    ElseIf PCR > 60 AndAlso MaxThreadPoolSize > 3 Then
                        MaxThreadPoolSize = 3
                    ElseIf PCR > 50 AndAlso MaxThreadPoolSize > 4 Then
                        MaxThreadPoolSize = 4
                    End If
                    If cSPI.cSPILog.LogIsActive AndAlso MaxThreadPoolSize <> m_MaxThreadPoolSize Then
                        cSPI.cSPILog.InsertMsg(String.Format("MaxThreadPoolSize limited to {0} due to CPU utilization of {1:0}%", MaxThreadPoolSize, PCR), True, True)
                    End If
                Catch ex As Exception
                    ' Counter failures are attached but not rethrown, so the getter then returns
                    ' the configured size.
                    cSPI.SPI_ErrAttach(0, "", True, False, -1, False, Nothing, Nothing, ex, "")
                End Try
            End If
        End Get
        Set(ByVal value As Integer)
            ' 0 selects the machine's processor count. Values from 1 to 16 are stored, and any
            ' other value is ignored, keeping the previous setting.
            If value = 0 Then
                m_MaxThreadPoolSize = Environment.ProcessorCount
            ElseIf value > 0 AndAlso value <= 16 Then
                m_MaxThreadPoolSize = value
            End If
        End Set
    End Property

End Class
