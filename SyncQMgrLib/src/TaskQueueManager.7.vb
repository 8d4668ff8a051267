Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Text
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SPICommonLib
Imports SyncFileTaskLib
Imports SPIAgentSetLib


Partial Public Class TaskQueueManager


	Public Sub GetActiveFileCopyStatus(ByRef StatusList As Dictionary(Of String, StatusRec))

		' A Static local keeps its value between calls on the same instance. It is True when the
		' previous call returned records, so the next call that finds nothing can add one closing
		' record.
		Static _FileStatusReturned As Boolean
		Dim _LockObtained As Boolean
		Dim _StackPtr As Integer

		Try
			m_LockQueues.WaitOne()
			_LockObtained = True
			_StackPtr = cSPI.SPI_RoutinePush("TaskQueueManager.GetActiveFileCopyStatus", SPIErrType.Ignore)

			Dim _AgentRequestList As New Dictionary(Of Integer, AgentToQuery)
			Dim _NextRecFlags As AgentMsgRecordPrefix_Flags = AgentMsgRecordPrefix_Flags.IsFirstRecord

			For Each _FileTask As FileTask In m_FileTaskPool
				If _FileTask.CurrentFileTaskRequest Is Nothing Then
					Continue For
				End If

				'-- If we are not processing the file request until after the
				'-- usual destination copies are made, we may be using an
				'-- alternate path as a source.
				With _FileTask.CurrentFileTaskRequest
					If .FileAction = ActionRequests.CopyFile OrElse
							.FileAction = ActionRequests.MoveFile Then
						' Requests that already hold an exception still get a local record but are
						' not queried from the agent.
						If .ex Is Nothing Then
							Dim _TmpAgentRequest As New AgentToQuery
							_TmpAgentRequest.Agent = _FileTask.AgentSet(.ActionPaths(.SourcePathIdx).AgentIdx)
							' There is one query per source agent. Each query holds at most one
							' FileTask per session GUID, the first one seen.
							If Not _AgentRequestList.ContainsKey(_TmpAgentRequest.Agent.AgentIndex) Then
								_TmpAgentRequest.SessionRequests = New SortedDictionary(Of Guid, FileTask)
								_TmpAgentRequest.SessionRequests.Add(_FileTask.AgentSet.SessionId.TargetGUID, _FileTask)
								_AgentRequestList.Add(_TmpAgentRequest.Agent.AgentIndex, _TmpAgentRequest)
							Else
								Dim _AgentRequest As AgentToQuery = _AgentRequestList(_TmpAgentRequest.Agent.AgentIndex)
								If Not _AgentRequest.SessionRequests.Keys.Contains(_FileTask.AgentSet.SessionId.TargetGUID) Then
									_AgentRequest = _AgentRequestList(_TmpAgentRequest.Agent.AgentIndex)
									_AgentRequest.SessionRequests.Add(_FileTask.AgentSet.SessionId.TargetGUID, _FileTask)
								End If
							End If
						End If
					End If

					Dim _StatusRec As StatusRec
					Dim _SourceFilePath As String
					If StatusList Is Nothing Then
						StatusList = New Dictionary(Of String, StatusRec)
					End If

					'-- Build the file path.
					_SourceFilePath = .Subfolder & .PrimaryFileName

					If .SourcePathIdx >= 0 AndAlso
							Not .HasFtpActionPath Then
						Dim _AgentItem As SPIAgentItem
						_AgentItem = _FileTask.AgentSet(.ActionPaths(.SourcePathIdx).AgentIdx)
						If _AgentItem IsNot Nothing Then
							_SourceFilePath = _AgentItem.DisplayName(True) & .FullPath(.SourcePathIdx, True)
						End If
					End If

					'-- Get a list of the destinations being updated.
					Dim _DestinationFilePaths As New StringBuilder(1024)
					Dim _NumDests As Integer = 0
					For Each _ActionPath As FileTaskRequest.ActionPath In .ActionPaths
						With _ActionPath
							If Not .IsSourcePath Then
								If .ActionResult <> FileTaskRequest.ActionResults.[Error] Then
									_NumDests += 1
									If _DestinationFilePaths.Length > 0 Then
										_DestinationFilePaths.Append(vbCrLf)
									End If
									' FTP destinations are listed without an agent display name.
									If Not _FileTask.CurrentFileTaskRequest.HasFtpActionPath Then
										Dim _DestAgent As SPIAgentItem
										_DestAgent = _FileTask.AgentSet(.AgentIdx)
										_DestinationFilePaths.Append(_DestAgent.DisplayName(True))
									End If
									_DestinationFilePaths.Append(_FileTask.CurrentFileTaskRequest.FullPath(_ActionPath.IdxPath, True))
								End If
							End If
						End With
					Next

					Dim _MsgStatus As New AgentMsg_StatusFileSet
					' This allows two bytes per character plus a terminator. A 20-character path
					' needs (20 + 1) * 2 = 42 bytes.
					Dim _LenSrcFilePath As Integer = (Len(_SourceFilePath) + 1) * 2
					Dim _LenDestMsg As Integer = (_DestinationFilePaths.Length + 1) * 2

					_MsgStatus.FileAction = .FileAction
					_MsgStatus.DestDataBytesWrtn = 0
					' A start time not after 1900 is treated as not started and gives a zero
					' duration.
					If .TaskStartTime > #1/1/1900# Then
						_MsgStatus.DurationSecs = CInt((DateTime.UtcNow - .TaskStartTime).TotalSeconds)
					Else
						_MsgStatus.DurationSecs = 0
					End If
					_MsgStatus.FileSetIdx = 0
					_MsgStatus.Flags = 0
					_MsgStatus.NumDests = _NumDests
					' The record layout is the fixed structure, then the source path, then the
					' destination paths. With a 48-byte structure and a 42-byte source path,
					' offDestPaths is 90.
					_MsgStatus.offSrcPath = Marshal.SizeOf(_MsgStatus)
					_MsgStatus.Reserved1 = 0

					'-- Report only "good" bytes. Ignore bytes written to a temp file.
					_MsgStatus.BytesTransmitted = 0
					'-- For an FTP delete the destination bytes are not written because the deletes
					'-- happen on the destination, not the source and there is not really a comparable
					'-- completion size.
					If .HasFtpActionPath Then
						' For FTP paths the locally counted bytes are reported as both sent and
						' written.
						_MsgStatus.BytesTransmitted = .BytesCopied
						_MsgStatus.DestDataBytesWrtn = .BytesCopied

						'-- If doing an FTP copy the source size has been determined. Report it as part of
						'-- the field taken from changing the file position when the actual copy is happening.
					End If

					_MsgStatus.SrcFileSize = 0
					If .SourcePathIdx >= 0 Then
						If _MsgStatus.FileAction = ActionRequests.CopyFile OrElse
								_MsgStatus.FileAction = ActionRequests.MoveFile Then
							_MsgStatus.SrcFileSize = .ActionPaths(.SourcePathIdx).SuperOpenParams.CurFileSize
						End If
					End If

					_MsgStatus.offDestPaths = _MsgStatus.offSrcPath + _LenSrcFilePath
					_MsgStatus.StructLen = _MsgStatus.offDestPaths + _LenDestMsg

					Dim _ptr As IntPtr = cSPI.SPI_MemoryAllocate(_MsgStatus.StructLen)
					Marshal.StructureToPtr(_MsgStatus, _ptr, False)
					Dim _ptr2 As IntPtr = New IntPtr(_ptr.ToInt64 + _MsgStatus.offSrcPath)
					CopyMemoryString(_ptr2, _SourceFilePath, _LenSrcFilePath)
					_ptr2 = New IntPtr(_ptr.ToInt64 + _MsgStatus.offDestPaths)
					CopyMemoryString(_ptr2, _DestinationFilePaths.ToString, _LenDestMsg)
					_StatusRec = New StatusRec
					' RecLength covers the prefix as well as the record body.
					_StatusRec.RecPrefix.RecLength = _MsgStatus.StructLen + Marshal.SizeOf(_StatusRec.RecPrefix)
					_StatusRec.RecPrefix.RecType = AgentMsg_RecType.SyncQMgr_Status_FileCopy
					_StatusRec.RecPrefix.Flags = _NextRecFlags
					' Only the first record built in this call carries IsFirstRecord, whichever
					' loop builds it.
					_NextRecFlags = AgentMsgRecordPrefix_Flags.None
					_StatusRec.ptrRecord = _ptr

					If cSPI.cSPILog.LogIsActive Then
						cSPI.cSPILog.InsertMsg(_MsgStatus.ToString & "SourcePath=" & _SourceFilePath &
								vbCrLf & "Destination Paths=" & _DestinationFilePaths.ToString, True, True)
					End If

					'-- It is possible two destinations attach to the same source at the same time. If possible
					'-- only report on the source file path once. If the base file path is the same and it's
					'-- action type, agentIdx, and fileIdx are the same the allow only one record to be reported.
					StatusList.Add(_FileTask.TaskId.ToString & "|" & .NodeItemId & .PrimaryFileName.ToUpper, _StatusRec)
				End With
			Next

			' With no copy or move to query, the Finally block still adds the closing record when
			' due and releases the mutex.
			If _AgentRequestList.Count = 0 Then
				Return
			End If

			'-- Now issue the requests for status...
			For Each _KVP As KeyValuePair(Of Integer, AgentToQuery) In _AgentRequestList
				Dim _Agent As SPIAgentItem = _KVP.Value.Agent
				'-- Get any Status

				Dim _SessionRequests As SortedDictionary(Of Guid, FileTask)
				Dim _MinSessionInfo As SPIAgentItem.TargetID

				' Tasks on a detached agent keep the locally built figures.
				If Not _Agent.Attached Then
					Continue For
				End If

				_SessionRequests = _KVP.Value.SessionRequests

				' _MinSessionInfo is passed to the agent on every call. It starts at Guid.Empty
				' and index 0, and below it is advanced to the session of the last file set read,
				' so each repeated call passes on where the previous buffer ended.
				_MinSessionInfo.Idx = 0
				_MinSessionInfo.TargetGUID = Guid.Empty
				' Each pass makes one agent call, so there are at most as many calls as queried
				' sessions. The loop ends early when the agent returns nothing or the result is
				' not flagged incomplete.
				For Each _SessionKVP As KeyValuePair(Of Guid, FileTask) In New List(Of KeyValuePair(Of Guid, FileTask))(_SessionRequests)

					Dim _FileTask As FileTask = _SessionRequests(_SessionKVP.Key)
					' A value of Nothing marks a session whose file sets were already taken.
					If _FileTask Is Nothing Then
						Continue For
					End If

					Dim _StatusPtr As IntPtr
					Dim _Incomplete As Boolean = False
					_StatusPtr = _Agent.SPIAgent_GetActiveFileCopyStatus(_MinSessionInfo, _Incomplete)
					If _StatusPtr = IntPtr.Zero Then
						'-- This can happen if a session closed after the GetActiveFileCopyStatus
						'-- was issued.
						Exit For
					End If

					Dim _StatusHeader As SPIAgentItem.StatusHeader
					_StatusHeader = CType(Marshal.PtrToStructure(_StatusPtr,
							GetType(SPIAgentItem.StatusHeader)), SPIAgentItem.StatusHeader)
					If cSPI.cSPILog.LogIsActive Then
						cSPI.cSPILog.InsertMsg(_StatusHeader.ToString & vbCrLf &
								"Incomplete=" & _Incomplete & ", Requested SessionId=" & _MinSessionInfo.ToString, True, True)
					End If


					' TotDataLen is measured from the start of the buffer, header included. File
					' sets follow the header back to back, and each is stepped over by its own
					' StructLen.
					Dim _MaxPosn As New IntPtr(_StatusPtr.ToInt64 + _StatusHeader.TotDataLen)
					Dim _NextPosn As New IntPtr(_StatusPtr.ToInt64 + Marshal.SizeOf(_StatusHeader))
					While _NextPosn.ToInt64 < _MaxPosn.ToInt64
						Dim _StatusFileSet As SPIAgentItem.StatusFileSet
						_StatusFileSet = CType(Marshal.PtrToStructure(_NextPosn,
								GetType(SPIAgentItem.StatusFileSet)), SPIAgentItem.StatusFileSet)
						' When the file sets move on to another requested session, the previous
						' session's entry is set to Nothing. Later file sets for that session are
						' then skipped as already processed.
						With _StatusFileSet
							'-- So, to know the FileTask we can look at .SessionID.TargetGUID.
							'-- But actually, the agent will process one sessions data at a time right?
							If .SessionID.TargetGUID <> _MinSessionInfo.TargetGUID AndAlso
									_MinSessionInfo.TargetGUID <> Guid.Empty AndAlso
									_SessionRequests.Keys.Contains(_MinSessionInfo.TargetGUID) Then
								'-- Assume max of 1 session in a file live "set".

								'-- We've moved to a new session (we hope).
								'-- We want to treat it as a new FileTask (in our structures).
								_SessionRequests(_MinSessionInfo.TargetGUID) = Nothing

							End If

							'-- Make the current "SessionID" the MinSessionInfo the next time we
							_MinSessionInfo = _StatusFileSet.SessionID

							' File sets for sessions not in this agent's request list are stepped
							' over without producing a record.
							If Not _SessionRequests.Keys.Contains(_StatusFileSet.SessionID.TargetGUID) Then
								If cSPI.cSPILog.LogIsActive Then
									cSPI.cSPILog.InsertMsg(_StatusFileSet.ToString & "Skipped because event is not for a requested session. ", True, True)
								End If

								'-- Skip this event.
								_NextPosn = New IntPtr(_NextPosn.ToInt64 + _StatusFileSet.StructLen)
								Continue While

								'-- If we got an event for a session that we are not "reporting" we should
							ElseIf _SessionRequests(_StatusFileSet.SessionID.TargetGUID) Is Nothing Then
								If cSPI.cSPILog.LogIsActive Then
									cSPI.cSPILog.InsertMsg(_StatusFileSet.ToString & "Skipped because event is for a session already processed. ", True, True)
								End If

								'-- Skip this event (assume multiple events for the same session, with a base event
								'-- having multiple file-sets.
								_NextPosn = New IntPtr(_NextPosn.ToInt64 + _StatusFileSet.StructLen)
								Continue While

								'-- Look up the file task.
							End If

							Dim _FileTask1 As FileTask

							_FileTask1 = _SessionRequests(_StatusFileSet.SessionID.TargetGUID)
							With _FileTask1.CurrentFileTaskRequest

								'-- The initial copy of one or more files are part of a "FileTaskRequest" that has an
								'-- attached Source file and one or more destination files.

								Dim _StatusRec As StatusRec
								Dim _SourceFilePath As String

								'-- Build the file path.
								_SourceFilePath = _Agent.DisplayName(True) & .FullPath(.SourcePathIdx, True)

								'-- Get a list of the destinations being updated.
								Dim _DestinationFilePaths As New StringBuilder(1024)
								Dim _NumDests As Integer = 0
								For Each _ActionPath As FileTaskRequest.ActionPath In .ActionPaths
									With _ActionPath
										If Not .IsSourcePath Then
											If .ActionResult <> FileTaskRequest.ActionResults.[Error] Then
												_NumDests += 1
												If _DestinationFilePaths.Length > 0 Then
													_DestinationFilePaths.Append(vbCrLf)
												End If
												Dim _DestAgent As SPIAgentItem = _FileTask1.AgentSet(.AgentIdx)
												_DestinationFilePaths.Append(_DestAgent.DisplayName(True))
												_DestinationFilePaths.Append(_FileTask1.CurrentFileTaskRequest.FullPath(_ActionPath.IdxPath, True))
											End If
										End If
									End With
								Next

								Dim _SrcFileQueueTaskID As String
								' This must match the key built for StatusList in the first loop.
								' A match updates that record in place; otherwise a new record is
								' built from the agent figures.
								_SrcFileQueueTaskID = _FileTask1.TaskId.ToString & "|" & .NodeItemId & .PrimaryFileName.ToUpper

								If StatusList.ContainsKey(_SrcFileQueueTaskID) Then
									Dim _StatusRecFound As StatusRec
									_StatusRecFound = New StatusRec
									_StatusRecFound = StatusList(_SrcFileQueueTaskID)
									Dim _MsgStatus As AgentMsg_StatusFileSet
									_MsgStatus = CType(Marshal.PtrToStructure(_StatusRecFound.ptrRecord,
										GetType(AgentMsg_StatusFileSet)), AgentMsg_StatusFileSet)
									_MsgStatus.FileAction = .FileAction

									' Bytes written are derived as the source position times the
									' destinations counted. For example, 4,000,000 bytes read with
									' 3 destinations gives 12,000,000.
									_MsgStatus.DestDataBytesWrtn = _StatusFileSet.SrcCurFilePosn * _NumDests
									_MsgStatus.DurationSecs = _StatusFileSet.DurationSecs
									_MsgStatus.FileSetIdx = _StatusFileSet.FileSetIdx
									_MsgStatus.Flags = _StatusFileSet.Flags
									_MsgStatus.BytesTransmitted = _StatusFileSet.TotSrcBytesSent

									Dim _ptr1 As New IntPtr
									_ptr1 = cSPI.SPI_MemoryAllocate(_MsgStatus.StructLen)
									' The whole old record is copied, including the path strings
									' after the fixed part, before the old buffer is freed. Only
									' the fixed part is then overwritten, so the offsets and
									' StructLen stay valid.
									CopyMemory(_ptr1, _StatusRecFound.ptrRecord, _MsgStatus.StructLen)
									cSPI.SPI_MemoryFree(_StatusRecFound.ptrRecord)
									Marshal.StructureToPtr(_MsgStatus, _ptr1, False)
									_StatusRecFound.ptrRecord = _ptr1
									StatusList.Remove(_SrcFileQueueTaskID)
									' The record holding the new pointer is stored back under the
									' same key, so the list no longer refers to the freed buffer.
									StatusList.Add(_SrcFileQueueTaskID, _StatusRecFound)

									If cSPI.cSPILog.LogIsActive Then
										cSPI.cSPILog.InsertMsg("Updated: " & _MsgStatus.ToString & "SourcePath=" & _SourceFilePath &
												vbCrLf & "Destination Paths=" & _DestinationFilePaths.ToString, True, True)
									End If

								Else

									Dim _MsgStatus As New AgentMsg_StatusFileSet
									Dim _LenSrcFilePath As Integer = (Len(_SourceFilePath) + 1) * 2
									Dim _LenDestMsg As Integer = (_DestinationFilePaths.Length + 1) * 2

									_MsgStatus.FileAction = .FileAction
									_MsgStatus.DestDataBytesWrtn = _StatusFileSet.SrcCurFilePosn * _NumDests
									_MsgStatus.DurationSecs = _StatusFileSet.DurationSecs
									_MsgStatus.FileSetIdx = _StatusFileSet.FileSetIdx
									_MsgStatus.Flags = _StatusFileSet.Flags
									_MsgStatus.NumDests = _NumDests
									_MsgStatus.offSrcPath = Marshal.SizeOf(_MsgStatus)
									_MsgStatus.Reserved1 = 0

									'-- Report only "good" bytes. Ignore bytes written to a temp file.
									_MsgStatus.BytesTransmitted = _StatusFileSet.TotSrcBytesSent

									_MsgStatus.SrcFileSize = _StatusFileSet.SrcFileSize

									_MsgStatus.offDestPaths = _MsgStatus.offSrcPath + _LenSrcFilePath
									_MsgStatus.StructLen = _MsgStatus.offDestPaths + _LenDestMsg

									Dim _ptr2 As IntPtr = cSPI.SPI_MemoryAllocate(_MsgStatus.StructLen)
									Marshal.StructureToPtr(_MsgStatus, _ptr2, False)
									Dim _ptr3 As IntPtr = New IntPtr(_ptr2.ToInt64 + _MsgStatus.offSrcPath)
									CopyMemoryString(_ptr3, _SourceFilePath, _LenSrcFilePath)
									_ptr3 = New IntPtr(_ptr2.ToInt64 + _MsgStatus.offDestPaths)
									CopyMemoryString(_ptr3, _DestinationFilePaths.ToString, _LenDestMsg)
									_StatusRec = New StatusRec
									_StatusRec.RecPrefix.RecLength =
										_MsgStatus.StructLen + Marshal.SizeOf(_StatusRec.RecPrefix)
									_StatusRec.RecPrefix.RecType = AgentMsg_RecType.SyncQMgr_Status_FileCopy
									_StatusRec.RecPrefix.Flags = _NextRecFlags
									_NextRecFlags = AgentMsgRecordPrefix_Flags.None
									_StatusRec.ptrRecord = _ptr2

									If cSPI.cSPILog.LogIsActive Then
										cSPI.cSPILog.InsertMsg(_StatusFileSet.ToString & "SourcePath=" & _SourceFilePath & vbCrLf &
												"Destination Paths=" & _DestinationFilePaths.ToString, True, True)
									End If

									'-- It is possible two destinations attach to the same source at the same time. If possible
									'-- only report on the source file path once. If the base file path is the same and it's
									'-- action type, agentIdx, and fileIdx are the same the allow only one record to be reported.
									StatusList.Add(_SrcFileQueueTaskID, _StatusRec)

								End If

							End With

							_NextPosn = New IntPtr(_NextPosn.ToInt64 + _StatusFileSet.StructLen)
						End With
					End While

					'--- Always free memory allocated by the call to the agent.
					cSPI.SPI_MemoryFree(_StatusPtr)

					' Another call is made only while the agent flags the result as incomplete.
					If Not _Incomplete Then
						Exit For
					End If
				Next

			Next
			'-- Release mutex.
			m_LockQueues.ReleaseMutex()
			' This is cleared after the explicit release so the Finally block does not release the
			' mutex a second time. The early Return above leaves it True, so Finally releases the
			' mutex on that path.
			_LockObtained = False
		Catch ex As Exception
			SPI_AssertErrAttach(ex, "", "")
			Throw

		Finally

			'-- NOTE: We want GetActiveFileCopyStatus to return File status records and then have to be executed
			'-- again to return a count of events that follow which actually integrates with the event count
			'-- retrieved by our GetEventStatus routine. To accomplish this GetEventStatus, after getting
			'-- an event count can have NO SQMessages in it's return set and then GetActiveFileCopyStatus can
			'-- be called to get the last set of SyncQueue Status records. This will give the STStatus plugin
			'-- the change to send both records in the same message so that they can both be shown in the
			'-- right place in a reports "Processing" tree grid, descibing events and then file progress that
			'-- happens such that the acutal order the records arrive an be kept that way during display.
			If _FileStatusReturned AndAlso
					(StatusList Is Nothing OrElse StatusList.Count = 0) Then
				' Only the first empty call after a non-empty one adds the closing record. Later
				' empty calls return StatusList as it came in.
				_FileStatusReturned = False
				If StatusList Is Nothing Then
					StatusList = New Dictionary(Of String, StatusRec)
				End If
				Dim _StatusRec As StatusRec
				_StatusRec.RecPrefix.RecLength = Marshal.SizeOf(_StatusRec.RecPrefix)
				_StatusRec.RecPrefix.RecType = AgentMsg_RecType.SyncQMgr_Status_FileCopy
				_StatusRec.RecPrefix.Flags = AgentMsgRecordPrefix_Flags.IsFirstRecord
				_StatusRec.ptrRecord = IntPtr.Zero
				' The closing record has no body: its key is "", ptrRecord is zero and RecLength
				' covers only the prefix.
				StatusList.Add("", _StatusRec)
			Else
				If StatusList IsNot Nothing AndAlso
						StatusList.Count > 0 Then
					_FileStatusReturned = True
				End If
			End If

			cSPI.SPI_RoutinePop(_StackPtr)
			If _LockObtained Then
				m_LockQueues.ReleaseMutex()
			End If
		End Try

	End Sub


	Public Sub GetQueuedEventStatus(
			ByRef StatusList As List(Of StatusRec),
			ByVal AgentSet As SPIAgentSetLib.SPIAgentSet,
			ByRef LastQueueCount As Integer,
			ByRef LastQueuedPath As String)

		Dim _StackPtr As Integer

		Try
			'-- Get lock on the queues.
			m_LockQueues.WaitOne()
			_StackPtr = cSPI.SPI_RoutinePush("TaskQueueManager.GetQueuedEventStatus", SPIErrType.Ignore)

			' Requests for "~~EvriNor.tmp" are left out of this count and of the report.
			Dim _ItemsToReportCount As Integer = (From _FileTaskRequest In m_RequestQueue.Values
					Where _FileTaskRequest.PrimaryFileName <> "~~EvriNor.tmp"
					Select _FileTaskRequest.TaskId).Count()

			If cSPI.cSPILog.LogIsActive Then
				cSPI.cSPILog.InsertMsg(
						String.Format("RequestQueue.Count={0:n0}, CountToReport={1:n0}",
							m_RequestQueue.Count, _ItemsToReportCount),
						True, True)
			End If

			' Records are built only when the queue length or its first entry has changed since
			' the last call. Otherwise StatusList and both ByRef values are left as they came in.
			If LastQueueCount <> m_RequestQueue.Count OrElse
					(m_RequestQueue.Count > 0 AndAlso
						LastQueuedPath <> m_RequestQueue.Values.ElementAtOrDefault(0).NodeItemId &
						m_RequestQueue.Values.ElementAtOrDefault(0).PrimaryFileName) Then

				Dim _NextRecFlags As AgentMsgRecordPrefix_Flags = AgentMsgRecordPrefix_Flags.IsFirstRecord

				For Each _FileTaskRequestKVP As KeyValuePair(Of String, FileTaskRequest) In m_RequestQueue
					Dim _FileTaskRequest As FileTaskRequest = _FileTaskRequestKVP.Value

					If _FileTaskRequest.PrimaryFileName = "~~EvriNor.tmp" Then
						'-- Skip 
						Continue For
					End If

					If StatusList Is Nothing Then
						StatusList = New List(Of StatusRec)
						' The capacity matches the 30-record limit below, or the smaller
						' reportable count.
						If _ItemsToReportCount >= 30 Then
							StatusList.Capacity = 30
						Else
							StatusList.Capacity = _ItemsToReportCount
						End If
					End If


					Dim _EventMsg As String

					If _FileTaskRequest.FileAction = ActionRequests.CopyFile OrElse
							_FileTaskRequest.FileAction = ActionRequests.MoveFile Then

						'-- The initial copy of one or more files are part of a "FileTaskRequest" that has an
						'-- attached Source file and one or more destination files.
						_EventMsg = "(" & _FileTaskRequest.FileAction.ToString & ")" &
								AgentSet(_FileTaskRequest.ActionPaths(_FileTaskRequest.SourcePathIdx).AgentIdx).DisplayName(True) &
								_FileTaskRequest.FullPath(_FileTaskRequest.SourcePathIdx, True)


						_EventMsg &= " (" & cSPI.SPI_ByteCountToString(_FileTaskRequest.ActionPaths(_FileTaskRequest.SourcePathIdx).SuperOpenParams.CurFileSize) & ")"
					Else

						' An out-of-range trigger index falls back to the subfolder and file name.
						If _FileTaskRequest.TriggerPathIdx >= 0 AndAlso
								_FileTaskRequest.TriggerPathIdx <= UBound(_FileTaskRequest.ActionPaths, 1) Then
							_EventMsg = "(" & _FileTaskRequest.FileAction.ToString & ")" &
									AgentSet(_FileTaskRequest.ActionPaths(_FileTaskRequest.TriggerPathIdx).AgentIdx).DisplayName(True) &
									_FileTaskRequest.FullPath(_FileTaskRequest.TriggerPathIdx, True)
						Else
							_EventMsg = "(" & _FileTaskRequest.FileAction.ToString & ")" & _FileTaskRequest.SubFolder & _FileTaskRequest.PrimaryFileName
						End If
					End If

					Dim _MsgQueue As New AgentMsg_QueuedEvent
					Dim _ptr As IntPtr
					Dim _ptr2 As IntPtr
					' A 30-character message takes (30 + 1) * 2 = 62 bytes, written right after
					' the fixed structure.
					_MsgQueue.LenMsg = (Len(_EventMsg) + 1) * 2
					_MsgQueue.IdxRel = _FileTaskRequest.IdxRel
					_MsgQueue.Reserved1 = 0
					_MsgQueue.StructLen = Marshal.SizeOf(_MsgQueue) + _MsgQueue.LenMsg
					_ptr = cSPI.SPI_MemoryAllocate(_MsgQueue.StructLen)
					Marshal.StructureToPtr(_MsgQueue, _ptr, False)
					_ptr2 = New IntPtr(_ptr.ToInt64 + Marshal.SizeOf(_MsgQueue))
					CopyMemoryString(_ptr2, _EventMsg, _MsgQueue.LenMsg)

					Dim _StatusRec As New StatusRec
					_StatusRec.RecPrefix.RecLength = _MsgQueue.StructLen + Marshal.SizeOf(_StatusRec.RecPrefix)
					_StatusRec.RecPrefix.RecType = AgentMsg_RecType.SyncQMgr_Event_Queued
					_StatusRec.RecPrefix.Flags = _NextRecFlags
					_NextRecFlags = AgentMsgRecordPrefix_Flags.None
					_StatusRec.ptrRecord = _ptr

					If cSPI.cSPILog.LogIsActive Then
						cSPI.cSPILog.InsertMsg(_MsgQueue.ToString & vbCrLf &
									"EventMsg=" & _EventMsg,
									True, True)
					End If

					'-- Add an event for each file queue entry. The count in final record sent should equal the .Count of the Request Queue
					StatusList.Add(_StatusRec)

					' At most 30 queued events are sent per call, in queue key order.
					If StatusList.Count >= 30 Then
						Exit For
					End If
				Next

				' When nothing reportable is queued, one record with no body is returned, so an
				' emptied queue still yields a record.
				If StatusList Is Nothing Then
					StatusList = New List(Of StatusRec)
					StatusList.Capacity = 16
					Dim _StatusRec As StatusRec
					_StatusRec.RecPrefix.RecLength = Marshal.SizeOf(_StatusRec.RecPrefix)
					_StatusRec.RecPrefix.RecType = AgentMsg_RecType.SyncQMgr_Event_Queued
					_StatusRec.RecPrefix.Flags = AgentMsgRecordPrefix_Flags.IsFirstRecord
					_StatusRec.ptrRecord = IntPtr.Zero
					StatusList.Add(_StatusRec)
				End If

				' The caller passes these back on the next call, so an unchanged queue produces no
				' records then.
				LastQueueCount = m_RequestQueue.Count
				If LastQueueCount > 0 Then
					LastQueuedPath = m_RequestQueue.Values.ElementAtOrDefault(0).NodeItemId &
							m_RequestQueue.Values.ElementAtOrDefault(0).PrimaryFileName
				Else
					LastQueuedPath = ""
				End If
			End If

		Catch ex As Exception
			' Errors here are attached but not rethrown, so the caller gets whatever records were
			' added before the failure, and the ByRef state is not updated.
			SPI_AssertErrAttach(ex, "", "")
		Finally
			cSPI.SPI_RoutinePop(_StackPtr)
			'-- Release mutex.
			m_LockQueues.ReleaseMutex()
		End Try

	End Sub

End Class
