#Region "Imports statements"
Imports System.IO
Imports System.Runtime.InteropServices
Imports Rebex
Imports SPIAgentSetLib
Imports SPICommonLib
Imports SyncAsyncMsgsLib
Imports SyncCommonLib

#End Region

Partial Public Class FileTask
	Implements IDisposable

#Region "FileTask Constants, declares, enums, types and class-level variables"

#Region "FileTask constants"

	'Minimum data block size
	Const m_MinDataBlksize As Integer = 4096

#End Region
#Region "FileTask declares"

	Const FILE_FLAG_OPEN_REPARSE_POINT As Integer = 2097152

#End Region
#Region "FileTask class-level variables"

	'Agent set used for the file operations

	'Array to store current Rebex.Net.Ftp objects by ftp group arrays

	'Array to store current IOStream object by ftp group arrays

	'LookAhead Cancel variable
	Private m_CancelAction As Boolean

	'Indicates whether a copy operation is in progress or has just terminated
	Private m_CopyBusy As Boolean
	Private m_CopyingWithFtp As Boolean 'Creates copy from and/or to ftp

	'sets the index into the m_TaskRequest.FileSetIdx

	'Thread worker per instance globals
	Private m_ProcessingArchive As Boolean
	Private m_Thread As Threading.Thread
	Private m_LockThreadTerm As Threading.Mutex

#End Region

#End Region
#Region "CloseFile (one side of the copy operation)"

	Private Function CloseFile(
							   Optional ByRef Delete As Boolean = False,
							   Optional ByRef DropFileIO As Boolean = False,
							   Optional ByRef FileSetIdx As Integer = 0,
							   Optional ByRef CloseSuccess As Boolean = False,
							   Optional ByRef BytesRead As Long = 0,
							   Optional ByRef BlocksRead As Integer = 0,
							   Optional ByRef BytesWritten As Long = 0,
							   Optional ByRef BlocksWritten As Integer = 0,
							   Optional ByRef DeltaBlocks As Integer = 0,
							   Optional ByRef DeltaReSyncs As Integer = 0,
							   Optional ByRef DeltaBytes As Long = 0,
							   Optional ByRef DataBlocks As Integer = 0,
							   Optional ByRef DataBytes As Long = 0,
							   Optional ByRef BytesFromLocal As Long = 0) As Boolean

		Dim lErr As Integer

		Dim lResult As Boolean
		Dim leRecType As SPICommon.EventCategory
		Dim leCategory As SPICommon.EventCategory
		Dim ex As Exception

		lResult = False
		Try

			lErr = cSPI.SPI_RoutinePush("FileTask.CloseFile " & AgentSet.Agents(m_CurActionPath.AgentIdx).DisplayName(True) & m_TaskRequest(m_CurActionPath.IdxPath, True), -2)

			If 0 = FileSetIdx Then
				'Default to internal thread-worker global
				FileSetIdx = m_FileSetIdx
			End If

			If m_CurActionPath.IsFTP Then
				If m_ftpIOStreams IsNot Nothing AndAlso m_ftpIOStreams.Length <> 0 Then
					If m_ftpIOStreams(m_CurActionPath.IdxPath) IsNot Nothing Then
						' The transfer stream is closed before the client disconnects. The Delete,
						' DropFileIO and counter arguments are not touched on FTP paths.
						m_ftpIOStreams(m_CurActionPath.IdxPath).Close()
						m_ftpIOStreams(m_CurActionPath.IdxPath).Dispose()
						m_ftpIOStreams(m_CurActionPath.IdxPath) = Nothing
					End If
				End If

				' The FTP client takes precedence; the SFTP client of the same slot is
				' disconnected only when no FTP client is set.
				If m_ftpClients(m_CurActionPath.IdxPath) IsNot Nothing Then
					m_ftpClients(m_CurActionPath.IdxPath).Disconnect()
				Else
					If m_sFtpClients(m_CurActionPath.IdxPath) IsNot Nothing Then
						m_sFtpClients(m_CurActionPath.IdxPath).Disconnect()
					End If
				End If

			Else
				If Not m_AgentSet.Agents(m_CurActionPath.AgentIdx).SPIAgent_CloseFile(
						m_CurActionPath.IdxPath, Delete, DropFileIO, BlocksRead, BytesRead, BlocksWritten,
						BytesWritten, DeltaBlocks, DataBlocks, DeltaReSyncs, DeltaBytes, DataBytes, BytesFromLocal,
						FileSetIdx, CloseSuccess, leRecType) Then

					If cSPI.SPIErr_LastException IsNot Nothing Then
						leCategory = SPICommon.EventCategory.OpenFileAccess
						' A record type of 0 falls back to OpenFileAccess.
						If 0 <> leRecType Then
							leCategory = leRecType
						End If

						If cSPI.SPIErr_Number = 5 Then
							cSPI.SPIErr_Description &= " The file may in use by another process or you may lack permissions to access the file. "
						End If

						CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Error, leCategory, "", cSPI.SPIErr_LastException)
					Else
						If cSPI.SPIErr_Number = 5 Then
							cSPI.SPIErr_Description &= " The file may in use by another process or you may lack permissions to access the file. "
						End If


						CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Failure, leRecType, String.Format(SPI_Msg(4322), Me.FullPath(m_CurActionPath, False)), Nothing)
					End If

					' Leaves the result False after the event is logged.
					Exit Try

				End If
			End If

			lResult = True

		Catch ex
			CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Failure, SPICommon.EventCategory.OpenFileAccess, "", ex)
		Finally
			cSPI.SPI_RoutinePop(lErr)
		End Try

		Return lResult
	End Function

#End Region
#Region "ReadFileData (reads data from the source)"

	Private Function ReadFileData(ByRef Buffer As IntPtr, ByRef BufferSize As Integer, ByVal NumberOfBytesToRead As Integer, ByRef NumberOfBytesRead As Integer, ByRef DataBytesWritten As Integer, ByVal FileSetIdx As Integer, ByRef CurFilePosition As Long, Optional ByRef BlockOffset As Long = 0, Optional ByRef BlockType As Integer = 0, Optional ByRef DataBytes As Integer = 0) As Boolean
		Dim lErr As Integer
		Dim lCount As Integer
		Dim lOffSet As Long
		Dim lAddress As Long
		Dim lByte As Byte()
		Dim lResult As Boolean = False

		Try
			lErr = cSPI.SPI_RoutinePush("FileTask.ReadFileData", -2)

			' A FileSetIdx of 0 always means the worker's m_FileSetIdx, so set 0 cannot be
			' requested explicitly.
			If 0 = FileSetIdx Then
				'Default to internal thread-worker global
				FileSetIdx = m_FileSetIdx
			End If

			NumberOfBytesRead = 0
			DataBytesWritten = 0

			ReDim lByte(0)

			If m_CurActionPath.IsFTP Then
				If m_ftpIOStreams Is Nothing OrElse m_ftpIOStreams(m_CurActionPath.IdxPath) Is Nothing Then
					CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Error, SPICommon.EventCategory.FtpConnection, String.Format(SPI_Msg(4323), m_CurActionPath.FtpProperties.HostName), Nothing)
					Exit Try
				Else
					' The stream is read into a managed array and copied to Buffer, which grows when
					' it is smaller than the request.
					If Buffer = IntPtr.Zero OrElse NumberOfBytesToRead > BufferSize Then
						If Buffer <> IntPtr.Zero Then cSPI.SPI_MemoryFree(Buffer)
						Buffer = cSPI.SPI_MemoryAllocate(NumberOfBytesToRead)
						BufferSize = NumberOfBytesToRead
					End If
					ReDim lByte(NumberOfBytesToRead - 1)

					NumberOfBytesRead = m_ftpIOStreams(m_CurActionPath.IdxPath).Read(lByte, 0, NumberOfBytesToRead)
					CurFilePosition += NumberOfBytesRead

					'Store the new bytes in the buffer.
					Runtime.InteropServices.Marshal.Copy(lByte, 0, Buffer, NumberOfBytesRead)

					BlockType = 2
					DataBytes = NumberOfBytesRead
					' Stream.Read returns 0 at the end of the stream, so the FTP read then reports
					' False.
					lResult = (NumberOfBytesRead > 0)
				End If

				Exit Try
			End If

			'Always set these values when leaving the routine.
			NumberOfBytesRead = 0
			DataBytesWritten = 0

			'The block may not contain file data.
			If 0 = (BlockType And m_MinDataBlksize) Then
				'Not data block
				'The current file position must be the blockoffset parameter value; if not 0. 
				BlockType = 0
				' This is reached when BlockType lacks the &H1000 bit; the block is then treated
				' as non-data.
				BlockOffset = CurFilePosition
			End If

			'Set the return number of bytes read to the intended size
			NumberOfBytesRead = m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_BufferLen

			'Set CurFilePosition to blockoffset even though this size part of block may not contain data for
			'this global file. 
			CurFilePosition = BlockOffset

			If m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_BufferLen > 0 Then
				If m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_ptrBuffer <> IntPtr.Zero Then 'only copy if something is there
					' The buffer only grows; a smaller request reuses the existing allocation.
					If m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_BufferLen > BufferSize Then
						'Test the buffer.  If it's not big enough, free and reallocate.
						If Buffer <> IntPtr.Zero Then
							' Buffer is ByRef and may be freed and replaced here, so the caller
							' must keep using the returned pointer.
							cSPI.SPI_MemoryFree(Buffer)
							Buffer = cSPI.SPI_MemoryAllocate(m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_BufferLen)
						Else
							Buffer = cSPI.SPI_MemoryAllocate(m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_BufferLen)
						End If
					End If

					' BufferSize now records the length just copied, which can be less than the
					' allocation.
					BufferSize = m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_BufferLen
					cSPI.cSPILog.InsertMsg("Disk I/O: New BufferSize = " & BufferSize, True, True)

					CopyMemory(Buffer, m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_ptrBuffer, m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_BufferLen)
				End If

			End If

			DataBytes = NumberOfBytesRead    '.. default total buffersize

			If m_AgentSet.Agents(m_CurActionPath.AgentIdx).ReqBlk_ptrBuffer <> IntPtr.Zero Then
				If (BlockType And 4) <> 0 Then
					' Each extended record is 8 bytes, with its data length as an Int32 at offset
					' 4. For example, a 24-byte buffer holds three records, and DataBytes is the
					' sum of their three lengths.
					lOffSet = Buffer.ToInt64
					lAddress = lOffSet + NumberOfBytesRead
					DataBytes = 0 'Count the data bytes of each extended record
					Do While lOffSet < lAddress
						lCount = Runtime.InteropServices.Marshal.ReadInt32(CType(lOffSet + 4, IntPtr))
						DataBytes += lCount

						'pt to next block
						lOffSet += 8
					Loop
				End If
			End If

			' The next block starts at BlockOffset + DataBytes; for example, 8192 + 4096 gives
			' 12288.
			CurFilePosition += DataBytes    ' Starting location for next write.
			lResult = (NumberOfBytesRead > 0)

		Catch ex As Exception
			CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Failure, SPICommon.EventCategory.OpenFileAccess, "", ex)
		Finally
			cSPI.SPI_RoutinePop(lErr)
		End Try

		Return lResult
	End Function

#End Region
#Region "CalculateFileCRC for CRC Copy option"

	Private Function CalculateFileCRC(ByRef CRCValue As Integer, ByVal FilesetIdx As Integer) As Boolean
		Dim lErr As Integer
		Dim lResult As Boolean
		Dim lReturnValue As Integer
		Dim ex As Exception

		Try
			lErr = cSPI.SPI_RoutinePush("FileTask.CalculateFileCRC", -2)

			If 0 = FilesetIdx Then
				'Default to internal thread-worker global
				FilesetIdx = m_FileSetIdx
			End If

			' FilesetIdx is not used for FTP paths.
			If m_CurActionPath.IsFTP Then
				lResult = CalculateCRCViaFtp(CRCValue)
			Else

				'Recalc the file at the end of the copy. 
				CRCValue = m_AgentSet.Agents(m_CurActionPath.AgentIdx).SPIAgent_RecomputeCRC(m_CurActionPath.IdxPath, lReturnValue, FilesetIdx)

				Select Case lReturnValue
					' Return codes 0 and 38 both count as success; any other code logs a failure
					' and sets CRCValue to -1.
					Case 0, 38
						lResult = True
					Case Else
						'Attach the grief from the agent.
						cSPI.SPI_ErrAttach(0, "", True, False, lReturnValue, False)
						CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Failure, SPICommon.EventCategory.OpenFileAccess, "", cSPI.SPIErr_LastException)
						CRCValue = -1
				End Select
			End If

		Catch ex
			CRCValue = -1
			CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Failure, SPICommon.EventCategory.OpenFileAccess, "", ex)
		Finally
			cSPI.SPI_RoutinePop(lErr)
		End Try

		Return lResult
	End Function

#End Region
#Region "Validate source file"

	Private Function ValidateFileAttributes(ByVal ActionPath As FileTaskRequest.ActionPath) As Boolean

		Dim lErr As Integer
		Dim OriginalActionPath As FileTaskRequest.ActionPath = Nothing
		Dim lResult As Boolean = False
		Dim newFindData As SPIAgentItem.SPI_FIND_DATA_MEMBER
		Dim ex As Exception

		Try
			lErr = cSPI.SPI_RoutinePush("FileTask.FileCopyValidateSource", -2)

			' m_CurActionPath is swapped so that GetFileFindData and CreatePathEvent act on
			' ActionPath. It is restored in Finally only when a path was current on entry.
			OriginalActionPath = m_CurActionPath
			m_CurActionPath = ActionPath

			'Bypass the change file attributes dialog when archiving
			If 0 <> m_CurActionPath.ArchiveVersion Then
				' Archive versions skip the change check.
				lResult = True
				Exit Try
			End If

			newFindData = Nothing
			If GetFileFindData(newFindData) Then
				' A one-hour shift in write time is accepted as unchanged.
				If CompareFileTimes(newFindData.ftLastWriteTime, m_CurActionPath.SuperOpenParams.CurLastWriteTime, True) = 0 Then
					' Size is ignored while processing an archive. Attributes are compared with
					' the defaults, so archive and compression changes do not count.
					If (m_ProcessingArchive OrElse SPICommon.SPI_IntegersToLong(newFindData.nFileSizeHigh, newFindData.nFileSizeLow) = m_CurActionPath.SuperOpenParams.CurFileSize) AndAlso
					 (CompareAttr(AttrCombine(newFindData.dwFileAttributes, newFindData.dwExtAttributes), AttrCombine(m_CurActionPath.SuperOpenParams.CurAttributes, m_CurActionPath.SuperOpenParams.CurExtAttributes)) = 0) Then
						lResult = True
						Exit Try 'no change; everything is fine.
					End If
				End If

				' Any change marks the path for retry and returns False. If find data cannot be
				' read, the method returns False without marking the path.
				m_CurActionPath.ActionResult = FileTaskRequest.ActionResults.NeedsRetry
			End If

		Catch ex
			CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Failure, SPICommon.EventCategory.OpenFileAccess, "", ex)
		Finally
			If OriginalActionPath IsNot Nothing Then
				m_CurActionPath = OriginalActionPath
			End If
			cSPI.SPI_RoutinePop(lErr)
		End Try

		Return lResult
	End Function

#End Region
#Region "File Attribute Routines"

#Region "AttrWindowsOnly"

	''' <summary>
	''' Takes a complete attribute and removes the extended attribute component so we can compare just the
	''' windows component.
	''' </summary>
	''' <param name="Attr"></param>
	''' <returns></returns>
	Private Function AttrWindowsOnly(ByRef Attr As WindowsAPIs.FileAttributes) As WindowsAPIs.FileAttributes
		' Keeps the low 16 bits; for example, &H40010020 becomes &H0020.
		AttrWindowsOnly = CType(CType(Attr, Integer) And &HFFFF, WindowsAPIs.FileAttributes)
	End Function

#End Region
#Region "AttrExtendedOnly"

	''' <summary>
	''' Takes a complete attribute, determines if there is a extended attribute component, and if so,
	''' strips out the win32 component, transforms and returns the extended component which is a subset of
	''' the native NW server.
	''' </summary>
	''' <param name="Attr"></param>
	''' <returns></returns>
	Private Function AttrExtendedOnly(ByRef Attr As WindowsAPIs.FileAttributes) As WindowsAPIs.NWExtendedAttibutes

		Dim lExtAttr As WindowsAPIs.NWExtendedAttibutes = 0

		' This is the reverse of the AttrCombine mapping, applied only when the &H40000000 marker
		' is present.
		If 0 <> (Attr And &H40000000) Then
			If 0 <> (Attr And &H10000) Then
				Const ExFileSystemAttrArchiveBit As Integer = 128
				lExtAttr = lExtAttr Or ExFileSystemAttrArchiveBit
			End If
			If 0 <> (Attr And &H20000) Then
				' Uses m_MinDataBlksize as the bit value &H1000, matching AttrCombine.
				lExtAttr = lExtAttr Or m_MinDataBlksize
			End If
			If 0 <> (Attr And &H40000) Then
				Const ExFileSystemAttrAuditBits As Integer = &H10000
				lExtAttr = lExtAttr Or ExFileSystemAttrAuditBits
			End If
			If 0 <> (Attr And &H80000) Then
				Const ExFileSystemAttrFileDeletedWhileOpen As Integer = &H20000
				lExtAttr = lExtAttr Or ExFileSystemAttrFileDeletedWhileOpen
			End If
			If 0 <> (Attr And &H100000) Then
				Const ExFileSystemAttrVolumeSupportsEA As Integer = &H40000
				lExtAttr = lExtAttr Or ExFileSystemAttrVolumeSupportsEA
			End If
			If 0 <> (Attr And &H200000) Then
				Const ExFileSystemAttrVolumeSupportsEnvlps As Integer = &H80000
				lExtAttr = lExtAttr Or ExFileSystemAttrVolumeSupportsEnvlps
			End If
			If 0 <> (Attr And &H400000) Then
				Const ExFileSystemAttrMigrating As Integer = &H2000000
				lExtAttr = lExtAttr Or ExFileSystemAttrMigrating
			End If
			If 0 <> (Attr And &H800000) Then
				Const ExFileSystemAttrNotBackedUp As Integer = &H8000000
				lExtAttr = lExtAttr Or ExFileSystemAttrNotBackedUp
			End If

		Else
			' Without the marker, -1 is returned, which AttrCombine treats as having no extended
			' component.
			lExtAttr = -1
		End If

		AttrExtendedOnly = lExtAttr
	End Function

#End Region
#Region "AttrCombine"

	''' <summary>
	''' Combines an attribute and extended attribute as if they were one. 
	''' </summary>
	''' <param name="Attr"></param>
	''' <param name="ExtAttr"></param>
	''' <returns></returns>
	Private Function AttrCombine(ByRef Attr As WindowsAPIs.FileAttributes, ByRef ExtAttr As Integer) As WindowsAPIs.FileAttributes

		' -1 means no extended component, and Attr is returned unchanged. Otherwise each extended
		' bit is moved into the high word: &H80 to &H10000, &H1000 to &H20000, &H10000 to &H40000,
		' &H20000 to &H80000, &H40000 to &H100000, &H80000 to &H200000, &H2000000 to &H400000,
		' &H8000000 to &H800000.
		If ExtAttr = -1 Then
			AttrCombine = Attr
		Else
			If 0 <> (ExtAttr And &H80S) Then
				' Attr is ByRef, so the merged bits are also written back into the caller's
				' argument.
				Attr = CType(Attr Or &H10000, WindowsAPIs.FileAttributes)
			End If

			If 0 <> (ExtAttr And m_MinDataBlksize) Then
				' m_MinDataBlksize serves here only as the bit value &H1000, so changing that
				' constant changes this mapping.
				Attr = CType(Attr Or &H20000, WindowsAPIs.FileAttributes)
			End If

			If 0 <> (ExtAttr And &H10000) Then
				Attr = CType(Attr Or &H40000, WindowsAPIs.FileAttributes)
			End If
			If 0 <> (ExtAttr And &H20000) Then
				Attr = CType(Attr Or &H80000, WindowsAPIs.FileAttributes)
			End If
			If 0 <> (ExtAttr And &H40000) Then
				Attr = CType(Attr Or &H100000, WindowsAPIs.FileAttributes)
			End If
			If 0 <> (ExtAttr And &H80000) Then
				Attr = CType(Attr Or &H200000, WindowsAPIs.FileAttributes)
			End If
			If 0 <> (ExtAttr And &H2000000) Then
				Attr = CType(Attr Or &H400000, WindowsAPIs.FileAttributes)
			End If
			If 0 <> (ExtAttr And &H8000000) Then
				Attr = CType(Attr Or &H800000, WindowsAPIs.FileAttributes)
			End If

			' &H40000000 marks that the high word carries extended bits; AttrExtendedOnly and
			' CompareAttr test for it.
			AttrCombine = CType(Attr Or &H40000000, WindowsAPIs.FileAttributes)
		End If

	End Function

#End Region
#Region "CompareAttr"

	''' <summary>
	''' Compare attributes ignoring ArchiveBit transitions if CompareArchive is false.
	''' Compare attributes ignoring Compression transitions if CompareCompression is false.
	''' Handle situation when one side is not reporting extended attributes.
	''' </summary>
	''' <param name="Attr1"></param>
	''' <param name="Attr2"></param>
	''' <param name="CompareArchive"></param>
	''' <returns></returns>
	Private Function CompareAttr(ByVal Attr1 As WindowsAPIs.FileAttributes, ByVal Attr2 As WindowsAPIs.FileAttributes, Optional ByRef CompareArchive As Boolean = False, Optional ByRef CompareCompression As Boolean = False) As Integer
		Dim lResult As Integer

		'Bypass ARCHIVE bits if CompareArchive is false.
		If CompareArchive AndAlso CompareCompression Then
			' The low word always compares &H17, which covers read-only, hidden, system and
			' directory. &H20 (archive) and &H800 (compressed) are added only when requested. The
			' whole high word is always compared. A result of 0 means equal; any other value is
			' the set of differing bits, not a sign.
			lResult = (Attr1 Xor Attr2) And &HFFFF0837
		ElseIf CompareArchive Then
			lResult = (Attr1 Xor Attr2) And &HFFFF0037
		ElseIf CompareCompression Then
			lResult = (Attr1 Xor Attr2) And &HFFFF0817
		Else
			lResult = (Attr1 Xor Attr2) And &HFFFF0017
		End If

		'Determine whether either attribute does not contain extended space.
		'If one has extended space and the other does not, then compare the lower word only.
		'If they both contain extended space, then do nothing, allow the higher word to compared.
		If (Attr1 And &H40000000) <> (Attr2 And &H40000000) Then
			' When only one side has extended bits, the high words cannot be matched.
			lResult = lResult And &HFFFF 'compare just the lower word of the given attribute. 
		End If

		Return lResult
	End Function

#End Region

#End Region
#Region "CompareFileTimes"

	''' <summary>
	''' Little routine to compare file times. Times within two seconds of each other are the same;
	''' times about one hour apart are the same when OneHourIsEqual is set; otherwise they are compared.
	''' </summary>
	''' <param name="Date1"></param>
	''' <param name="Date2"></param>
	''' <returns>
	''' 0-Date1 is equal to Date2
	''' 1-Date1 is greater than Date2
	''' -1-Date1 is less than Date2
	''' </returns>
	Public Shared Function CompareFileTimes(ByRef Date1 As Long, ByRef Date2 As Long, _
	 Optional ByRef OneHourIsEqual As Boolean = False) As Integer
		Dim lDiff As Long

		' Times are FILETIME ticks of 100 ns: 20000000 is 2 s, 36000000000 is one hour, and
		' 35980000000 to 36020000000 is one hour plus or minus 2 s. For example, times 1.5 s apart
		' are always equal, while times 3600.5 s apart are equal only when OneHourIsEqual is set.
		' Any other difference returns -1 or 1 from CompareTo.
		lDiff = System.Math.Abs(Date1 - Date2)

		'Check within two seconds
		If lDiff >= 0 AndAlso lDiff <= 20000000L Then
			CompareFileTimes = 0
		ElseIf lDiff >= 35980000000L AndAlso lDiff <= 36000000000L Then
			'Check within one hour (actually up to two seconds less than one hour, since the cSPI download may not have 
			' download the exact file time. 
			If OneHourIsEqual Then
				CompareFileTimes = 0
			Else
				CompareFileTimes = Date1.CompareTo(Date2)
			End If
		ElseIf lDiff >= 36000000000L AndAlso lDiff <= 36020000000L Then
			'Check within one hour (so the cSPI download may be off by up to 2 seconds.
			If OneHourIsEqual Then
				CompareFileTimes = 0
			Else
				CompareFileTimes = Date1.CompareTo(Date2)
			End If
		Else
			CompareFileTimes = Date1.CompareTo(Date2)
		End If
	End Function

#End Region

#Region "MarkAllBusyPathsAction"

	Private Sub MarkAllBusyPathsAction(ByVal withAction As FileTaskRequest.ActionResults)
		Dim p As FileTaskRequest.ActionPath
		Dim lErr As Integer
		lErr = cSPI.SPI_RoutinePush("FileTask.MarkAllBusyPathsAction", -2)

		For Each p In m_TaskRequest.ActionPaths
			' Only Busy paths are changed; all other results are kept.
			If p.ActionResult = FileTaskRequest.ActionResults.Busy Then
				p.ActionResult = withAction
			End If
		Next

		cSPI.SPI_RoutinePop(lErr)
	End Sub

#End Region
#Region "Cancel_Task & TerminateThread code"

	''' <summary>
	''' Code to terminate a FileTask with Busy status. 
	''' Raised from outside this class w/o lock or in lock by entity within. 
	''' </summary>
	''' <param name="clsSPI"></param>
	Public Sub CancelAction(ByVal clsSPI As SPICommon)
		Dim errNum As Integer
		Dim p As FileTaskRequest.ActionPath
		Try
			errNum = clsSPI.SPI_RoutinePush("FileTask.CancelAction", -2)

			' A Mutex can be re-entered by the thread that owns it, so this also works when called
			' from inside the lock. Each WaitOne here is matched by the ReleaseMutex in Finally.
			m_LockThreadTerm.WaitOne()

			If m_Thread IsNot Nothing Then
				' Only a thread that is running or blocked is cancelled; other states are left
				' alone.
				If m_Thread.ThreadState = Threading.ThreadState.Running OrElse (m_Thread.ThreadState And Threading.ThreadState.WaitSleepJoin) <> 0 Then
					If cSPI.cSPILog.LogIsActive Then
						cSPI.cSPILog.InsertMsg(String.Format("Terminating ThreadId={0}, Name={1}.", m_Thread.ManagedThreadId, m_Thread.Name), True, True)
					End If

					' The flag is set before the transfers are aborted so the worker can see the
					' cancellation.
					m_CancelAction = True

					If m_TaskRequest IsNot Nothing Then
						If m_CopyBusy AndAlso _
						 (m_TaskRequest.FileAction = SyncAsyncMsgs.ActionRequests.syncaarCopy OrElse _
						  m_TaskRequest.FileAction = SyncAsyncMsgs.ActionRequests.syncaarMove) Then
							If Not m_CopyingWithFtp Then
								For Each p In m_TaskRequest.ActionPaths
									If p.IsSourcePath Then
										If m_AgentSet.Agents(p.AgentIdx).LoggedOntoAgent Then
											If clsSPI.cSPILog.LogIsActive Then
												clsSPI.cSPILog.InsertMsg("Aborting agent file copy", True, True)
											End If
											' When logged on, closing the file set ends the agent
											' copy; otherwise the pending agent operation is
											' aborted.
											m_AgentSet.Agents(p.AgentIdx).SPIAgent_CloseFiles(Me.m_FileSetIdx)
										Else
											m_AgentSet.Agents(p.AgentIdx).AbortOperation()
										End If
									End If
								Next
							Else
								For Each p In m_TaskRequest.ActionPaths
									If p.IsFTP Then
										If clsSPI.cSPILog.LogIsActive Then
											clsSPI.cSPILog.InsertMsg("Aborting ftp file copy", True, True)
										End If
										' Clients are indexed by the path's IdxPath, the same slot
										' used when the file is opened and closed.
										If p.FtpProperties.IsSftp Then
											m_sFtpClients(p.IdxPath).AbortTransfer()
										Else
											m_ftpClients(p.IdxPath).Abort()
										End If
									End If
								Next
							End If
						Else
							' Outside a copy, only busy agent paths are aborted.
							For Each p In m_TaskRequest.ActionPaths
								If Not p.IsFTP AndAlso p.ActionResult = FileTaskRequest.ActionResults.Busy Then
									m_AgentSet.Agents(p.AgentIdx).AbortOperation()
								End If
							Next
						End If
					End If
				End If
			End If

		Catch ex As Exception
			clsSPI.SPI_ErrAttach(, , True, False, -1, False, , , ex)
			Throw
		Finally
			If m_LockThreadTerm IsNot Nothing Then m_LockThreadTerm.ReleaseMutex()
			clsSPI.SPI_RoutinePop(errNum)
		End Try

	End Sub

	Public Function TerminateThread(ByVal clsSPI As SPICommon) As Boolean
		Dim errNum As Integer
		Dim lLockReleased As Boolean = False
		Dim lExitState As Boolean

		Try
			errNum = clsSPI.SPI_RoutinePush("FileTask.TerminateThread", -2)

			'Cancel this action if thread is actively being processed. 
			Me.CancelAction(clsSPI)

			m_LockThreadTerm.WaitOne()
			lLockReleased = True
			lExitState = True

			If m_Thread IsNot Nothing Then
				' The thread is still alive only when none of Stopped, Aborted or Unstarted is
				' set.
				If (m_Thread.ThreadState And (Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted Or Threading.ThreadState.Unstarted)) = 0 Then

					'The thread exit sub will try to get this lock so we must release in order to hold our thread until it completes.
					m_LockThreadTerm.ReleaseMutex()
					' The thread exit code takes this mutex, so it must be released before the
					' Join, or the thread can never finish. While lLockReleased is True, the
					' Finally block releases the mutex.
					lLockReleased = False

					' Waits at most 5 * 60 * 1000 = 300000 ms; on timeout the result is False and
					' the thread is left running.
					If Not m_Thread.Join(5 * 60 * 1000) Then
						'Report this error
						cSPI.cSPILog.InsertMsg("Thread failed to terminate.", True, True)
						lExitState = False
					End If
				End If
			End If

		Catch ex As Exception
			clsSPI.SPI_ErrAttach(, , True, False, -1, False, , , ex)
			Throw
		Finally
			If lLockReleased Then m_LockThreadTerm.ReleaseMutex()

			clsSPI.SPI_RoutinePop(errNum)
		End Try

		Return lExitState
	End Function

	Private Sub m_AgentSet_AgentConnectionLost(ByVal Agent As SPIAgentSetLib.SPIAgentItem) Handles m_AgentSet.AgentConnectionLost
		Dim lErr As Integer
		Dim p As FileTaskRequest.ActionPath
		Dim ex As Exception

		Try
			lErr = cSPI.SPI_RoutinePush("FileTask.m_AgentSet_AgentConnectionLost", -2)

			For Each p In Me.m_TaskRequest.ActionPaths
				If p.AgentIdx = Agent.AgentIndex Then
					' Only Busy or Failure paths of the lost agent become PathLost; completed
					' results are kept.
					If p.ActionResult = FileTaskRequest.ActionResults.Busy OrElse p.ActionResult = FileTaskRequest.ActionResults.Failure Then
						p.ActionResult = FileTaskRequest.ActionResults.PathLost
					End If
				End If
			Next p
		Catch ex
			CreateTaskException(ex)
		Finally
			cSPI.SPI_RoutinePop(lErr)
		End Try

	End Sub

	Private Sub m_AgentSet_AgentSet_LogEvent(ByVal EventSeverity As SPICommon.EventSeverity, ByVal EventCategory As SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPIException) Handles m_AgentSet.AgentSet_LogEvent
		Dim lErr As Integer

		Try
			lErr = cSPI.SPI_RoutinePush("FileTask.m_AgentSet_AgentSet_LogEvent", -2)

			' Events need a current path; the exception is passed to CreateTaskException instead
			' of back to the agent set.
			If m_CurActionPath Is Nothing Then
				Throw New ApplicationException("Event signaled and path is not set. ")
			End If

			Me.CreatePathEvent(m_CurActionPath, EventSeverity, EventCategory, EventDesc, SPIException)

		Catch ex As Exception
			CreateTaskException(ex)
		Finally
			cSPI.SPI_RoutinePop(lErr)
		End Try

	End Sub

#End Region

#Region "Generate internal archive name"

	Private Function ArchiveBuildUniqueName(ByVal SourcePath As String, ByVal ArchiveType As SyncCommon.ArchInternalTypes, ByRef NewVersionNum As Integer) As String
		Dim lResult As String = ""

		Do
			' Versions cycle from 1 to 9999. The first candidate is NewVersionNum + 1, and 9999
			' wraps to 1; for example, 9998 tries 9999, then 1, then 2.
			If NewVersionNum >= 9999 Then
				NewVersionNum = 1
			Else
				NewVersionNum += 1
			End If

			' Reaching the path's own ArchiveVersion means the whole cycle was used. A failure
			' event is raised and the loop stops without a free name.
			If m_CurActionPath.ArchiveVersion = NewVersionNum Then
				'snapshot overlap detected (9999 overlaps a 1 since NewVersion is not incremented.). 
				CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Failure, SPICommon.EventCategory.UserInput, SPI_Msg(2473, CShort(9999).ToString()), Nothing)
				Exit Do
			End If

			'Build the internal name from internal constant strings and NewVersion 
			lResult = Me.ArchiveBuildName(SourcePath, NewVersionNum, ArchiveType)

			'Check for the existence of the archive name.
			If Not m_AgentSet.Agents(m_CurActionPath.AgentIdx).SPIAgent_FileExists(lResult) Then
				' NewVersionNum is ByRef, so the caller receives the version number of the
				' returned name.
				Exit Do
			End If
		Loop

		Return lResult
	End Function

#End Region
End Class
