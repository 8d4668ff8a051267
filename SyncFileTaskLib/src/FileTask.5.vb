Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports SPIAgentSetLib
Imports SPIAgentSetLib.SPIAgentItem
Imports SyncAsyncMsgsLib

''' <summary>
''' The worker of a FileTask: its thread takes requests from the queue manager (GetNextFileTaskRequest),
''' carries out each (copy, delete, rename, alter) on its action paths through its own copy of the agent
''' set or through FTP/SFTP, and hands it back (FileTaskRequestComplete) with a result on every path.
''' </summary>
Partial Public Class FileTask

    ''' <summary>
    ''' Declares the Windows RtlMoveMemory routine under the name CopyMemory; it copies Length bytes
    ''' from the lpSource address to the lpDest address.
    ''' </summary>
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal lpDest As IntPtr, ByVal lpSource As IntPtr, ByVal Length As Integer)

    ''' <summary>
    ''' Shared by every FileTask instance, so each new task draws the next number from one counter.
    ''' </summary>
    Private Shared m_LastTaskId As Integer
    Private m_TaskId As Integer
    Private m_Starting As Boolean
    Private m_PrivateTracing As Boolean

    Public Sub New(ByVal clsSPI As SPICommon, ByVal AgentSet As SPIAgentSet, Optional ByVal PrivateTracing As Boolean = True)
        SPIMsgManager.cSPI = clsSPI
        ' Interlocked.Increment keeps ids unique even when tasks are built on several threads at
        ' once; the first task gets 1.
        m_TaskId = Interlocked.Increment(m_LastTaskId)
        ' The task id doubles as the file set index passed to agent calls, so the files this task
        ' opens are kept apart from those of other tasks.
        m_FileSetIdx = m_TaskId
        m_PrivateTracing = PrivateTracing
        m_PrimaryAgentSet = AgentSet
        ' The thread works through this clone, while the set it was made from is kept in
        ' m_PrimaryAgentSet.
        m_AgentSet = AgentSet.Clone(clsSPI, True, True, False, Nothing)
        ' The mutex is created unowned; the thread takes it just before it disposes the task.
        m_LockThreadTerm = New Mutex(False)
    End Sub

    Public ReadOnly Property TaskId() As Integer
        Get
            Return m_TaskId
        End Get
    End Property

    ''' <summary>The agents this task works through; their indexes are those of the set it was made from.</summary>
    Public ReadOnly Property AgentSet() As SPIAgentSet
        Get
            Return m_AgentSet
        End Get
    End Property

    Public ReadOnly Property CurrentFileTaskRequest() As FileTaskRequest
        Get
            Return m_TaskRequest
        End Get
    End Property

    ''' <summary>True from StartFileTaskThread until the thread first asks for work.</summary>
    Public ReadOnly Property FileTaskStarting() As Boolean
        Get
            Return m_Starting
        End Get
    End Property

    Public Sub StartFileTaskThread(ByVal clsSPI As SPICommon, ByVal GetNext As GetNextFileTaskRequest, ByVal Complete As FileTaskRequestComplete)
        m_GetNextCallback = GetNext
        m_FileTaskRequestComplete = Complete
        ' Set before the thread exists, so FileTaskStarting already reads True while the new
        ' thread is still being scheduled.
        m_Starting = True
        m_Thread = New Thread(AddressOf FileTaskThread)
        ' As a background thread it does not keep the process alive while it waits for work.
        m_Thread.IsBackground = True
        m_Thread.Name = "FileTask " & m_TaskId
        m_Thread.Start()
    End Sub

    Private Sub FileTaskThread()
        Try
            SPIMsgManager.cSPI.ThreadLog = m_PrivateTracing
            Do
                ' Cleared on every pass, so it turns False the first time the thread asks for a
                ' request.
                m_Starting = False
                ' The callback decides what to hand out; a Nothing result is the only normal way
                ' out of the loop and ends the thread.
                Dim Request As FileTaskRequest = m_GetNextCallback(SPIMsgManager.cSPI, Me)
                If Request Is Nothing Then Exit Do
                ' Reset for each request, so a cancel aimed at the previous request cannot stop
                ' this one.
                m_CancelAction = False
                m_TaskRequest = Request
                Request.TaskId = m_TaskId
                ProcessRequest()
                ' Cleared before the completion callback, so nothing in this task still points at
                ' a path of the request being handed back.
                m_CurActionPath = Nothing
                m_FileTaskRequestComplete(SPIMsgManager.cSPI, Me, m_TaskRequest)
                ' Between requests CurrentFileTaskRequest returns Nothing.
                m_TaskRequest = Nothing
            Loop
        Catch ex As Exception
            ' Exceptions thrown inside ProcessRequest are caught there; this handler sees those
            ' from the callbacks, and after it the thread ends.
            SPIMsgManager.SPI_AssertErrAttach(ex)
        Finally
            ' TerminateThread waits for this exit; Dispose releases the lock again.
            m_LockThreadTerm.WaitOne()
            ' The thread is finishing anyway, so a failure in Dispose is only logged.
            Try
                Dispose()
            Catch ex As Exception
                SPIMsgManager.cSPI.cSPILog.InsertMsg("FileTask " & m_TaskId & " ended with: " & ex.Message, True, True)
            End Try
        End Try
    End Sub

    ''' <summary>Carries out the request; every path still Busy afterwards succeeded.</summary>
    Private Sub ProcessRequest()
        ' The value returned by the push is handed back to SPI_RoutinePop in the Finally block, so
        ' the pop happens on every way out.
        Dim rtn As Integer = SPIMsgManager.cSPI.SPI_RoutinePush("FileTask.ProcessRequest", -2)
        Try
            m_TaskRequest.TaskStartTime = DateTime.UtcNow
            Select Case m_TaskRequest.FileAction
                Case SyncAsyncMsgs.ActionRequests.CopyFile
                    ' A copy request for a folder only creates the folder on each destination;
                    ' there is no data to move.
                    If m_TaskRequest.IsFolder Then ProcessFolderCreate() Else ProcessCopy()
                Case SyncAsyncMsgs.ActionRequests.DeleteFile
                    ProcessDelete()
                Case SyncAsyncMsgs.ActionRequests.MoveFile
                    ProcessRename()
                Case SyncAsyncMsgs.ActionRequests.UpdatePropertiesAndEncrypt
                    ProcessAlter()
                Case Else
                    ' An unknown action fails every Busy path through CreateTaskException.
                    CreateTaskException(New ApplicationException("Unsupported file action " & m_TaskRequest.FileAction.ToString))
            End Select
            ' The order matters: after a cancel the remaining Busy paths become Failure first, so
            ' the next line finds none of them to mark as Success.
            If m_CancelAction Then MarkAllBusyPathsAction(FileTaskRequest.ActionResults.Failure)
            MarkAllBusyPathsAction(FileTaskRequest.ActionResults.Success)
        Catch ex As Exception
            ' Any Busy path fails here, so every path still ends with a result.
            CreateTaskException(ex)
        Finally
            ' The FTP streams of the request were closed with its paths.
            m_ftpIOStreams = Nothing
            ' Set in Finally, so a request that threw still has a finish time.
            m_TaskRequest.TaskFinishTime = DateTime.UtcNow
            SPIMsgManager.cSPI.SPI_RoutinePop(rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Yields only destinations that are still Busy and is evaluated lazily; callers take ToList to
    ''' fix the set of paths before the loop starts changing their results.
    ''' </summary>
    Private Iterator Function BusyDestinations() As IEnumerable(Of FileTaskRequest.ActionPath)
        For Each ap As FileTaskRequest.ActionPath In m_TaskRequest.ActionPaths
            If Not ap.IsSourcePath AndAlso ap.ActionResult = FileTaskRequest.ActionResults.Busy Then Yield ap
        Next
    End Function

    ''' <summary>The path as FTP commands take it, or the full path for an agent.</summary>
    Private Function TransferPath(ByVal ap As FileTaskRequest.ActionPath) As String
        If Not ap.IsFTP Then Return FullPath(ap)
        ' FTP commands take the path without the host's root part, so the same full path is
        ' stripped according to the host name and whether the FTP path is absolute.
        Return StripFtpRoot(FullPath(ap), ap.FtpProperties.HostName, ap.FtpProperties.FtpPathIsAbsolute)
    End Function

    Private Sub ProcessFolderCreate()
        ' A path on which MakeNestedDirs succeeds stays Busy, and ProcessRequest then marks it as
        ' Success.
        For Each ap As FileTaskRequest.ActionPath In BusyDestinations().ToList
            ' m_CurActionPath is the path that MakeNestedDirs and the other helpers work on, so it
            ' is set before each call.
            m_CurActionPath = ap
            If Not MakeNestedDirs() Then CreatePathEvent(ap, SPICommon.EventSeverity.Error, SPICommon.EventCategory.CreateDirectory, "", SPIMsgManager.cSPI.SPIErr_LastException)
        Next
    End Sub

    ''' <summary>
    ''' Opens the source and every Busy destination in this task's file set and moves the data: agent to
    ''' agent with SPIAgent_CopyFile, block by block through ReadFileData when an FTP path takes part.
    ''' Destinations get the source's time and attributes when they are closed.
    ''' </summary>
    Private Sub ProcessCopy()
        Dim Src As FileTaskRequest.ActionPath = m_TaskRequest.ActionPaths(m_TaskRequest.SourcePathIdx)
        ' Every path that opened is added here, the source first, so the Finally block closes each
        ' one exactly once.
        Dim Opened As New List(Of FileTaskRequest.ActionPath)
        Dim Handle As IntPtr, Fetch As Boolean
        Dim Buffer As IntPtr = IntPtr.Zero
        Try
            ' A single FTP path anywhere in the request sends the whole copy down the
            ' block-by-block route.
            m_CopyingWithFtp = m_TaskRequest.HasFtpActionPath
            m_CurActionPath = Src
            Fetch = True
            ' If the source cannot be opened, nothing can be copied, so every Busy destination
            ' fails at once.
            If Not OpenFile(Handle, Fetch, TransferPath(Src), AccessFlags.genericread, IntPtr.Zero, IntPtr.Zero, ShareFlags.Read, CreationFlags.Open_Existing, FileFlags.None, SPI_File_Request_Flags.DoCopy) Then
                MarkAllBusyPathsAction(FileTaskRequest.ActionResults.Failure)
                Exit Sub
            End If
            Opened.Add(Src)
            Dim Compare As Boolean = (m_TaskRequest.Flags And FileTaskRequest.RequestFlags.CompareOneCRC) <> 0
            Dim SrcCrc As Integer
            ' If the source CRC cannot be worked out, comparing is switched off and every
            ' destination is written.
            If Compare AndAlso Not CalculateFileCRC(SrcCrc, 0) Then Compare = False
            For Each ap As FileTaskRequest.ActionPath In BusyDestinations().ToList
                m_CurActionPath = ap
                ' A compared destination that holds the same data is left as it is.
                If Compare AndAlso SameContents(SrcCrc) Then
                    ' NoAction takes the path out of Busy, so it is not written and is not later
                    ' marked as Success.
                    ap.ActionResult = FileTaskRequest.ActionResults.NoAction
                    Continue For
                End If
                If ap.DestinationTypeFlag = FileTaskRequest.DestinationTypeFlags.IsArchive Then
                    ' An archive copy in place: the source's next version beside it.
                    Dim VersionName As String = NextArchiveName(FullPath(Src), SyncCommonLib.SyncCommon.ArchInternalTypes.ArchAsIs)
                    ' When no free version name is found, the path is passed over without being
                    ' opened.
                    If Len(VersionName) = 0 Then Continue For
                    ' From here on the destination's file name is that of the version, so the copy
                    ' is written as the new version file.
                    ap.FileName = SPIMsgManager.cSPI.SPI_GetFileFromPath(VersionName)
                ElseIf (ap.Flags And FileTaskRequest.ActionPathFlags.IsArchivePath) <> 0 AndAlso Not ArchivePriorVersion(SyncCommonLib.SyncCommon.ArchInternalTypes.ArchFile) Then
                    Continue For
                End If
                If Not MakeNestedDirs() Then
                    CreatePathEvent(ap, SPICommon.EventSeverity.Error, SPICommon.EventCategory.CreateDirectory, "", SPIMsgManager.cSPI.SPIErr_LastException)
                    Continue For
                End If
                ap.SuperOpenParams.NewLastWriteTime = Src.SuperOpenParams.CurLastWriteTime
                ' The source's attributes are used when it has any; when they are zero, the
                ' destination keeps whatever attributes it was given.
                ap.SuperOpenParams.NewAttributes = If(Src.SuperOpenParams.CurAttributes <> 0, Src.SuperOpenParams.CurAttributes, ap.SuperOpenParams.NewAttributes)
                Fetch = True
                ' Create_Always replaces an existing destination file; only a destination that
                ' opens joins Opened and takes part in the transfer.
                If OpenFile(Handle, Fetch, TransferPath(ap), AccessFlags.genericwrite Or AccessFlags.WriteOnly, IntPtr.Zero, ap.SecurityDescriptor, ShareFlags.None, CreationFlags.Create_Always, FileFlags.None, SPI_File_Request_Flags.DestinationFile) Then Opened.Add(ap)
            Next
            ' With fewer than two entries no destination opened; Exit Try still runs the Finally
            ' block, which closes the source.
            If Opened.Count < 2 Then Exit Try

            m_CopyBusy = True
            If Not m_CopyingWithFtp Then
                Dim Errors As SortedList(Of Integer, SPIException) = Nothing
                ' One call copies from the source to the files open in this task's file set; any
                ' errors come back keyed by action path index and are recorded on those paths.
                m_AgentSet(Src.AgentIdx).SPIAgent_CopyFile(Src.IdxPath, 100, 0, 0, Nothing, Errors, m_FileSetIdx, Src.SuperOpenParams.CurFileSize)
                If Errors IsNot Nothing Then
                    For Each kv As KeyValuePair(Of Integer, SPIException) In Errors
                        CreatePathEvent(m_TaskRequest.ActionPaths(kv.Key), SPICommon.EventSeverity.Error, SPICommon.EventCategory.OpenFileAccess, "", kv.Value)
                    Next
                End If
            Else
                Dim BufSize As Integer, Read As Integer, Written As Integer, Posn As Long
                ' The cancel flag is checked between blocks, so a cancel stops the copy at a block
                ' boundary.
                Do Until m_CancelAction
                    m_CurActionPath = Src
                    ' For an agent source, the agent is asked to read the next block before
                    ' ReadFileData takes it.
                    If Not Src.IsFTP Then m_AgentSet(Src.AgentIdx).SPIAgent_ReadFile(Src.IdxPath, m_FileSetIdx)
                    ' The loop stops when a read fails or returns zero bytes, which is the end of
                    ' the file.
                    If Not ReadFileData(Buffer, BufSize, 65536, Read, Written, m_FileSetIdx, Posn) OrElse Read = 0 Then Exit Do
                    For Each ap As FileTaskRequest.ActionPath In Opened
                        ' The source and any destination that has already failed are skipped, so
                        ' one bad destination does not stop the others.
                        If ap Is Src OrElse ap.ActionResult <> FileTaskRequest.ActionResults.Busy Then Continue For
                        Try
                            If ap.IsFTP Then
                                ' FTP streams take a managed array, so the unmanaged block is
                                ' copied into one; for example, Read = 1000 gives Data(999), which
                                ' holds 1000 bytes.
                                Dim Data(Read - 1) As Byte
                                Marshal.Copy(Buffer, Data, 0, Read)
                                m_ftpIOStreams(ap.IdxPath).Write(Data, 0, Read)
                            ElseIf Not m_AgentSet(ap.AgentIdx).SPIAgent_WriteFile(ap.IdxPath, Buffer, Read, m_FileSetIdx) Then
                                CreatePathEvent(ap, SPICommon.EventSeverity.Error, SPICommon.EventCategory.OpenFileAccess, "", SPIMsgManager.cSPI.SPIErr_LastException)
                            End If
                            ap.BytesCopied += Read
                        Catch ex As Exception
                            ' An exception on one destination fails only that path; the loop goes
                            ' on with the rest.
                            CreatePathEvent(ap, SPICommon.EventSeverity.Error, SPICommon.EventCategory.OpenFileAccess, "", ex)
                        End Try
                    Next
                    ' Counted once per block read, so with 3 destinations and a 1000-byte block
                    ' the task total grows by 1000.
                    m_TaskRequest.BytesCopied += Read
                Loop
            End If
        Finally
            m_CopyBusy = False
            For Each ap As FileTaskRequest.ActionPath In Opened
                m_CurActionPath = ap
                Dim BytesWritten As Long, CloseSuccess As Boolean
                ' The first argument is True only for destinations of a cancelled copy; the source
                ' is always closed with False.
                CloseFile(m_CancelAction AndAlso Not ap.IsSourcePath, True, m_FileSetIdx, CloseSuccess, , , BytesWritten)
                ' An agent destination takes the byte count reported at close, in place of its
                ' running count; FTP paths keep the count built up in the loop.
                If Not ap.IsFTP AndAlso Not ap.IsSourcePath Then ap.BytesCopied = BytesWritten
            Next
            ' The buffer filled by ReadFileData is freed once here, whether or not the copy
            ' finished.
            If Buffer <> IntPtr.Zero Then SPIMsgManager.cSPI.SPI_MemoryFree(Buffer)
        End Try
        ' Set from the source's size even when the copy stopped early or no destination opened.
        m_TaskRequest.BytesTransmitted = Src.SuperOpenParams.CurFileSize
    End Sub

    ''' <summary>Deletes the file or folder on every Busy destination.</summary>
    Private Sub ProcessDelete()
        For Each ap As FileTaskRequest.ActionPath In BusyDestinations().ToList
            m_CurActionPath = ap
            If m_TaskRequest.IsFolder Then
                ' RemoveDirectory works on m_CurActionPath, so the folder of this path is removed.
                RemoveDirectory()
                Continue For
            End If
            ' On an archive path the file is kept as its deleted version.
            If (ap.Flags And FileTaskRequest.ActionPathFlags.IsArchivePath) <> 0 AndAlso Not ap.IsFTP Then
                ArchivePriorVersion(SyncCommonLib.SyncCommon.ArchInternalTypes.ArchDeleted)
                Continue For
            End If
            Try
                Dim lErr As Integer
                If ap.IsFTP Then
                    Dim WeConnected As Boolean
                    ' A destination whose FTP site cannot be reached is passed over.
                    If Not ConnectToFtpSite(WeConnected) Then Continue For
                    ' FTP and SFTP clients are both kept per path index, so each path uses its own
                    ' connection.
                    If ap.FtpProperties.IsSftp Then m_sFtpClients(ap.IdxPath).DeleteFile(TransferPath(ap)) Else m_ftpClients(ap.IdxPath).DeleteFile(TransferPath(ap))
                ElseIf Not m_AgentSet(ap.AgentIdx).SPIAgent_DeleteFile(FullPath(ap), lErr) AndAlso lErr <> WindowsAPIs.ERROR_FILE_NOT_FOUND Then
                    CreatePathEvent(ap, SPICommon.EventSeverity.Error, SPICommon.EventCategory.DeleteCategory, "", SPIMsgManager.cSPI.SPIErr_LastException)
                End If
            Catch ex As Exception
                CreatePathEvent(ap, SPICommon.EventSeverity.Error, SPICommon.EventCategory.DeleteCategory, "", ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Records an event on a path as its ResultEx (the most severe event stays); from Error up a Busy path
    ''' has failed.
    ''' </summary>
    Private Sub CreatePathEvent(ByVal ActionPath As FileTaskRequest.ActionPath, ByVal Severity As SPICommon.EventSeverity, ByVal Category As SPICommon.EventCategory,
                                Optional ByVal Desc As String = "", Optional ByVal ex As Exception = Nothing)
        If ActionPath Is Nothing Then
            ' With no path, the event becomes an error of the whole request, and Desc is wrapped
            ' in an exception when none was given.
            CreateTaskException(If(ex, New ApplicationException(Desc)))
            Exit Sub
        End If
        ' An equal severity replaces the stored event. For example, a Warning followed by an Error
        ' keeps the Error, and an Error followed by a Warning also keeps the Error.
        If ActionPath.ResultEx Is Nothing OrElse Severity >= ActionPath.ResultEx.EventSeverity Then
            ActionPath.ResultEx = New SPIException(SPIMsgManager.cSPI, ex, 0, Desc, Severity, Category, "")
        End If
        ' Only a Busy path changes its result; a path that is already NoAction, Success or Failure
        ' keeps its result.
        If Severity >= SPICommon.EventSeverity.Error AndAlso ActionPath.ActionResult = FileTaskRequest.ActionResults.Busy Then
            ActionPath.ActionResult = FileTaskRequest.ActionResults.Failure
        End If
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Path event {0}/{1} on {2}: {3}", Severity, Category, ActionPath.RootPath, ActionPath.ResultEx.Message), True, True)
    End Sub

    ''' <summary>An error of the whole request: every path still Busy has failed.</summary>
    Private Sub CreateTaskException(ByVal ex As Exception)
        ' The exception is logged even when no request is in progress.
        SPIMsgManager.cSPI.cSPILog.InsertMsg("FileTask exception: " & SPIException.SPI_ExceptionMessage(ex), True, True)
        If m_TaskRequest Is Nothing Then Exit Sub
        ' Stored on the request as a SeriousError, apart from any events on its paths.
        m_TaskRequest.ex = New SPIException(SPIMsgManager.cSPI, ex, 0, "", SPICommon.EventSeverity.SeriousError, SPICommon.EventCategory.UnexpectedException, "")
        MarkAllBusyPathsAction(FileTaskRequest.ActionResults.Failure)
    End Sub

    Private Function AlterFileAttributes(ByVal FileName As String, ByVal Attributes As Integer, ByVal ExtAttributes As Integer, ByVal CanSetCompression As Boolean) As Boolean
        ' FTP paths have no attributes to set here, and that counts as success.
        If m_CurActionPath.IsFTP Then Return True
        Dim lErr As Integer
        If m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_SetFileInfo(FileName, Attributes, 0, 0, lErr) Then Return True
        ' A failure to set the attributes fails the current path and is also reported to the
        ' caller.
        CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Error, SPICommon.EventCategory.AlterCategory, "", SPIMsgManager.cSPI.SPIErr_LastException)
        Return False
    End Function

    ''' <summary>The agents carry no access lists, so there is nothing to copy.</summary>
    Private Function CopyFileSecurity(ByVal SourceName As String, ByVal DestName As String, ByVal CopyFlags As CopySecFlags, ByVal SrcFlags As SPI_SecurityDescriptor_Flags,
                                      ByVal DestFlags As SPI_SecurityDescriptor_Flags, ByVal ptrSecurity As IntPtr, ByVal LenSecurity As Integer,
                                      ByVal SrcActionPath As FileTaskRequest.ActionPath, ByVal Reserved As Boolean) As Boolean
        SPIMsgManager.cSPI.cSPILog.InsertMsg("No security copied from " & SourceName & " to " & DestName, True, True)
        Return True
    End Function

    Private Function GetFileFindData(ByRef FindData As SPI_FIND_DATA_MEMBER) As Boolean
        ' FTP paths give no find data, so the caller sees False.
        If m_CurActionPath.IsFTP Then Return False
        Return m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_GetFileFindData(FullPath(m_CurActionPath), FindData)
    End Function

    Private Function CreateFolder(ByVal FolderPath As String, ByVal SourceFolder As String) As Boolean
        ' FTP folders are made through the site; agent folders are made through the agent of the
        ' path.
        If m_CurActionPath.IsFTP Then Return CreateFolderViaFtp(FolderPath)
        Dim lErr As Integer
        If m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_CreateDirectory(FolderPath, IntPtr.Zero, lErr) Then Return True
        CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Error, SPICommon.EventCategory.CreateDirectory, "", SPIMsgManager.cSPI.SPIErr_LastException)
        Return False
    End Function

    ''' <summary>True when the file of the current path holds the data whose CRC the source has.</summary>
    Private Function SameContents(ByVal SrcCrc As Integer) As Boolean
        Dim Handle As IntPtr, Fetch As Boolean, Crc As Integer
        ' A destination that cannot be opened counts as different, so it is copied.
        If Not OpenFile(Handle, Fetch, TransferPath(m_CurActionPath), AccessFlags.genericread, IntPtr.Zero, IntPtr.Zero, ShareFlags.Read, CreationFlags.Open_Existing, FileFlags.None, SPI_File_Request_Flags.DoCopy) Then Return False
        Try
            Return CalculateFileCRC(Crc, 0) AndAlso Crc = SrcCrc
        Finally
            ' The destination is closed in Finally, even when working out its CRC fails.
            CloseFile(False, True)
        End Try
    End Function

    ''' <summary>
    ''' The full name of the next free version of SourcePath on the current (agent) path, or "". Its number
    ''' goes to ArchiveVersion (the one before to ArchiveVersionPrior), its name to ArchAttrFileName.
    ''' </summary>
    Private Function NextArchiveName(ByVal SourcePath As String, ByVal ArchiveType As SyncCommonLib.SyncCommon.ArchInternalTypes) As String
        ' Counting starts from the version the path already holds. Version is handed to
        ' ArchiveBuildUniqueName, and whatever it holds afterward is stored as the new version.
        Dim Version As Integer = m_CurActionPath.ArchiveVersion
        Dim Name As String = ArchiveBuildUniqueName(SourcePath, ArchiveType, Version)
        ' A path that has already failed gets no version name, even when a name was built.
        If Len(Name) = 0 OrElse m_CurActionPath.ActionResult = FileTaskRequest.ActionResults.Failure Then Return ""
        ' The old number is saved before it is overwritten, so both the new version and the one
        ' before it are kept.
        m_CurActionPath.ArchiveVersionPrior = m_CurActionPath.ArchiveVersion
        m_CurActionPath.ArchiveVersion = Version
        m_CurActionPath.ArchAttrFileName = SPIMsgManager.cSPI.SPI_GetFileFromPath(Name)
        Return Name
    End Function

    ''' <summary>Before the file of the current archive path is replaced or deleted, it becomes its next version.</summary>
    Private Function ArchivePriorVersion(ByVal ArchiveType As SyncCommonLib.SyncCommon.ArchInternalTypes) As Boolean
        Dim Name As String = FullPath(m_CurActionPath)
        ' Nothing is archived when the path is on FTP or the file does not exist yet; the result
        ' is True, so the copy or delete goes ahead.
        If m_CurActionPath.IsFTP OrElse Not m_AgentSet(m_CurActionPath.AgentIdx).SPIAgent_FileExists(Name) Then Return True
        Dim VersionName As String = NextArchiveName(Name, ArchiveType)
        ' The current file is renamed to the version name, which frees its own name for the new
        ' copy.
        Return Len(VersionName) > 0 AndAlso RenameFile(Name, VersionName)
    End Function

    ''' <summary>Archive paths keep no folder records here.</summary>
    Private Function ArchiveAddDir(ByVal SourcePath As FileTaskRequest.ActionPath, ByVal ArchiveType As SyncCommonLib.SyncCommon.ArchInternalTypes, ByVal Folder As String, ByVal Reserved As Boolean) As Boolean
        Return True
    End Function

    Private Function RemoveDirectoryViaFtp(ByVal FolderPath As String) As Boolean
        Dim WeConnected As Boolean
        Try
            If Not ConnectToFtpSite(WeConnected) Then Return False
            ' The folder path is stripped of the host root in the same way TransferPath does it.
            Dim p As String = StripFtpRoot(FolderPath, m_CurActionPath.FtpProperties.HostName, m_CurActionPath.FtpProperties.FtpPathIsAbsolute)
            If m_CurActionPath.FtpProperties.IsSftp Then m_sFtpClients(m_CurActionPath.IdxPath).RemoveDirectory(p) Else m_ftpClients(m_CurActionPath.IdxPath).RemoveDirectory(p)
            Return True
        Catch ex As Exception
            ' A failure to remove the folder fails the current path.
            CreatePathEvent(m_CurActionPath, SPICommon.EventSeverity.Error, SPICommon.EventCategory.DeleteCategory, "", ex)
            Return False
        End Try
    End Function

    Private Function RenameFileViaFtp(ByVal ExistingName As String, ByVal NewName As String) As Boolean
        Dim WeConnected As Boolean
        Try
            If Not ConnectToFtpSite(WeConnected) Then Return False
            With m_CurActionPath.FtpProperties
                ' Both names are stripped with the same host settings, so the rename stays within
                ' one site.
                Dim OldP As String = StripFtpRoot(ExistingName, .HostName, .FtpPathIsAbsolute), NewP As String = StripFtpRoot(NewName, .HostName, .FtpPathIsAbsolute)
                If .IsSftp Then m_sFtpClients(m_CurActionPath.IdxPath).Rename(OldP, NewP) Else m_ftpClients(m_CurActionPath.IdxPath).Rename(OldP, NewP)
            End With
            Return True
        Catch ex As Exception
            ' Unlike the other FTP helpers, a failure here is attached as an error and not as a
            ' path event, so the path's result does not change in this method.
            SPIMsgManager.cSPI.SPI_ErrAttach(0, "", True, False, -1, False, , , ex)
            Return False
        End Try
    End Function

End Class
