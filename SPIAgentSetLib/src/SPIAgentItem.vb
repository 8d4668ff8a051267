Imports System.IO
Imports System.Runtime.InteropServices
Imports SPICommonLib

''' <summary>
''' One agent of a set. The local agent works on this machine; any other forwards each call over its session
''' to the agent set it is attached to, which does the work on its machine (AgentFileOps). Files opened
''' through agents are kept by the set under (FileSetIdx, slot); CopyFile moves the data of a source slot to
''' every destination slot of the same file set.
''' </summary>
Partial Public Class SPIAgentItem

#Region "Types"
    ''' <summary>
    ''' Sequential layout keeps the fields in declared order (an Integer then a Guid), so the struct
    ''' can be written into unmanaged buffers such as the StatusFileSet entries that
    ''' SPIAgent_GetActiveFileCopyStatus builds.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure TargetID
        Public Idx As Integer
        Public TargetGUID As Guid
        Public Overrides Function ToString() As String
            ' The "B" format writes the GUID in braces, e.g. "Idx=0, TargetGUID={…}".
            Return "Idx=" & Idx & ", TargetGUID=" & TargetGUID.ToString("B")
        End Function
    End Structure

    ''' <summary>The address of an agent: its id, listen port and the clock difference to this machine.</summary>
    Public Class SPIAgentConnect
        ''' <summary>
        ''' The constructor sets this from the agent's Guid with Idx 0.
        ''' </summary>
        Public AgentId As TargetID
        Public AgentPort As Integer
        Public AgentTimeDiff As TimeSpan
    End Class

    Public Enum SPIAsyncInfo_Action As Integer
        None = 0
        SendOnly = 2
    End Enum

    ''' <summary>Header of every message block: StructSize counts the whole block, this header included.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SPIAsyncInfo
        ''' <summary>
        ''' Sequential layout fixes the field order of this header, which leads every block
        ''' SPIAgent_AsyncMsgSend sends.
        ''' </summary>
        Public StructVersion As Short
        Public Action As SPIAsyncInfo_Action
        Public StructSize As Integer
        Public OrigAgentID As Guid
        Public Events As Integer
    End Structure

    Public Enum SPIAgentRequestFlags As Integer
        None = 0
    End Enum

    <StructLayout(LayoutKind.Sequential)>
    Public Structure SPI_FIND_DATA
        ''' <summary>
        ''' FillFindBuffer sets BufSize to the header plus NumEntries members, and NumEntries to the
        ''' members in that buffer alone, not to the whole listing.
        ''' </summary>
        Public BufSize As Integer
        Public NumEntries As Integer
    End Structure

    ''' <summary>
    ''' CharSet Unicode with ByValTStr makes cFileName an inline array of 260 UTF-16 characters. A
    ''' longer name is cut when the struct is marshaled.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure SPI_FIND_DATA_MEMBER
        ''' <summary>
        ''' ToFindMember sets this to the marshaled size of the struct. The size is split across
        ''' nFileSizeHigh and nFileSizeLow.
        ''' </summary>
        Public StructSize As Integer
        Public dwFileAttributes As Integer
        Public dwExtAttributes As Integer
        Public ftCreationTime As Long
        Public ftLastAccessTime As Long
        Public ftLastWriteTime As Long
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public cFileName As String
    End Structure

    ''' <summary>
    ''' SPIAgent_OpenFile fills the Cur* fields only for a source. SPIAgent_CloseFile reads
    ''' NewAttributes, NewCreationTime and NewLastWriteTime only for a destination.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SPI_FILE_REQUEST2
        Public Flags As SPI_File_Request_Flags2
        Public CurAttributes As Integer
        Public CurExtAttributes As Integer
        Public CurFileSize As Long
        Public CurLastWriteTime As Long
        Public NewAttributes As Integer
        Public NewExtAttributes As Integer
        Public NewCreationTime As Long
        Public NewFileSize As Long
        Public NewLastWriteTime As Long
        Public NetType As Integer
        Public LenSecurity As Integer
    End Structure

    ''' <summary>
    ''' DestinationFile decides two things: which open files SPIAgent_CopyFile writes to, and
    ''' whether SPIAgent_CloseFile applies the New* values of the request.
    ''' </summary>
    <Flags()> Public Enum SPI_File_Request_Flags As Integer
        None = 0
        DoCopy = &H1
        LocalFileCache = &H2
        DestinationFile = &H4
    End Enum

    <Flags()> Public Enum SPI_File_Request_Flags2 As Integer
        None = 0
        DoBlockCRC = &H1
        UseFileCRCCache = &H2
        DontOpenForBackupRestore = &H4
        UseLastWriteTime = &H8
        UseFindNext = &H10
    End Enum

    ''' <summary>
    ''' WriteOnly and genericwrite share one bit. genericread is the sign bit of the Integer.
    ''' SPIAgent_OpenFile tests the write bit first and then the read bit.
    ''' </summary>
    <Flags()> Public Enum AccessFlags As Integer
        [WriteOnly] = &H40000000
        genericwrite = &H40000000
        genericread = &H80000000
    End Enum

    ''' <summary>
    ''' These values equal FileShare Read, Write and Delete. SPIAgent_OpenFile masks them with 7 and
    ''' casts them straight to FileShare.
    ''' </summary>
    <Flags()> Public Enum ShareFlags As Integer
        None = 0
        Read = 1
        Write = 2
        Delete = 4
    End Enum

    ''' <summary>
    ''' SPIAgent_OpenFile maps these to FileMode values. Open_Existing has no case of its own and
    ''' reaches FileMode.Open through Case Else.
    ''' </summary>
    Public Enum CreationFlags As Integer
        Create_New = 1
        Create_Always = 2
        Open_Existing = 3
        Open_Always = 4
        Truncate_Existing = 5
    End Enum

    ''' <summary>
    ''' Both values lie outside the &amp;H1A7 attribute mask in SPIAgent_OpenFile. Only the
    ''' attribute bits passed with them are kept for the close.
    ''' </summary>
    <Flags()> Public Enum FileFlags As Integer
        None = 0
        DeviceTranslation = &H100000
        BackupRestore = &H2000000
    End Enum

    ''' <summary>
    ''' ByValTStr with CharSet Unicode stores ServerName inline as 64 UTF-16 characters.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure SPI_THROTTLE_GROUP
        Public StructLen As Integer
        Public Latency As Integer
        Public DestSubnet As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public ServerName As String
    End Structure

    ''' <summary>
    ''' SPIAgent_GetAgentInfo fills these from the first three values of the agent's "Info" reply,
    ''' in this order.
    ''' </summary>
    Public Structure SPI_AGENT_INFO
        Public AgentName As String
        Public AgentPath As String
        Public Version As String
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure StatusHeader
        ''' <summary>
        ''' SPIAgent_GetActiveFileCopyStatus sets this to the header plus NumFileSets entries of
        ''' StatusFileSet.
        ''' </summary>
        Public TotDataLen As Integer
        Public NumFileSets As Integer
        Public Overrides Function ToString() As String
            Return "TotDataLen=" & TotDataLen & ", NumFileSets=" & NumFileSets
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure StatusFileSet
        Public StructLen As Integer
        Public SessionID As TargetID
        ''' <summary>
        ''' Together with the slot, this forms the key of the set's OpenFiles table (see SetKey).
        ''' </summary>
        Public FileSetIdx As Integer
        Public Flags As Integer
        Public SrcCurFilePosn As Long
        Public SrcFileSize As Long
        Public TotSrcBytesSent As Long
        Public DurationSecs As Integer
        Public Overrides Function ToString() As String
            Return "SessionID=" & SessionID.ToString & ", FileSetIdx=" & FileSetIdx & ", SrcCurFilePosn=" & SrcCurFilePosn &
                ", SrcFileSize=" & SrcFileSize & ", DurationSecs=" & DurationSecs & ". "
        End Function
    End Structure

    ''' <summary>
    ''' The flags combine by Or. The aliases share the value of the name beside them. BasicClose is
    ''' BASIC_INFO_CHANGE Or CLOSE (&amp;H8000 Or &amp;H80000000). AgentMonitor ORs the reasons seen
    ''' for one item, e.g. CREATE then DATA_OVERWRITE gives &amp;H80000101.
    ''' </summary>
    <Flags()> Public Enum USN_ReasonCodes As Integer
        USN_REASON_DATA_OVERWRITE = &H1
        USN_REASON_DATA_EXTEND = &H2
        USN_REASON_DATA_TRUNCATION = &H4
        USN_REASON_FILE_CREATE = &H100
        USN_REASON_FILE_DELETE = &H200
        USN_REASON_RENAME_OLD_NAME = &H1000
        ConRename = &H1000
        USN_REASON_RENAME_NEW_NAME = &H2000
        EnRename = &H2000
        USN_REASON_BASIC_INFO_CHANGE = &H8000
        USN_REASON_CLOSE = &H80000000
        File_Close = &H80000000
        BasicClose = &H80008000
    End Enum

    ''' <summary>
    ''' AgentMonitor raises FileClose for a created, written or deleted item, and
    ''' ReNameOld/ReNameNew for the two names of a rename.
    ''' </summary>
    Public Enum MonitorChangeEvents As Integer
        None = 0
        FileClose = 1
        LockClose = 2
        ReNameOld = 3
        ReNameNew = 4
    End Enum

    ''' <summary>A change below a folder the agent monitors (SPIAgent_MonitorPath), as its file-system monitoring reports it.</summary>
    Public Class MonitorChange
        ''' <summary>
        ''' The root the monitoring was started for. SubPath is relative to it.
        ''' </summary>
        Public RootPath As String
        ''' <summary>The item below the monitored folder, with "\" between its folders.</summary>
        Public SubPath As String
        Public ChangeEvent As MonitorChangeEvents
        Public Reason As USN_ReasonCodes
        ''' <summary>The file reference number: the old and the new name of a rename carry the same one (0: none).</summary>
        Public FRN As Long
        ''' <summary>
        ''' AgentMonitor tests this with Directory.Exists when it builds the change. For a deleted
        ''' folder the test is already False.
        ''' </summary>
        Public IsFolder As Boolean
        ''' <summary>When the change was seen (UTC).</summary>
        Public EventTime As Date
    End Class

    <Flags()> Public Enum CopySecFlags As Integer
        None = 0
        Owner = 1
        Group = 2
        Dacl = 4
        Sacl = 8
    End Enum

    <Flags()> Public Enum SPI_SecurityDescriptor_Flags As Integer
        None = 0
        IgnoreDestinationServerType = &H1
    End Enum
#End Region

    ''' <summary>A file this set has open through an agent.</summary>
    Friend Class OpenFileEntry
        ''' <summary>
        ''' The agent whose machine holds the file. Reads, writes, the CRC and the close go through
        ''' it, whichever agent of the set is called.
        ''' </summary>
        Public Agent As SPIAgentItem
        ''' <summary>
        ''' The handle from the agent's "Open" reply. Every later operation on the file passes it
        ''' back to that agent.
        ''' </summary>
        Public Handle As Integer
        Public Slot As Integer
        Public FileSetIdx As Integer
        Public Flags As SPI_File_Request_Flags
        Public Request As SPI_FILE_REQUEST2
        ''' <summary>
        ''' The open-time attributes masked with &amp;H1A7. SPIAgent_CloseFile falls back to them
        ''' when the request's NewAttributes is 0.
        ''' </summary>
        Public FileAttributes As Integer
        Public FileSize As Long
        ''' <summary>
        ''' ReadBlock and WriteBlock advance this by each block's length. Nothing here seeks.
        ''' </summary>
        Public Position As Long
        Public BytesRead As Long
        Public BytesWritten As Long
        Public BlocksRead As Integer
        Public BlocksWritten As Integer
    End Class

    Private m_Set As SPIAgentSet
    Friend Connection As AgentConnection
    Friend Inbound As Boolean
    ''' <summary>
    ''' An unmanaged buffer owned by this agent. Each FillFindBuffer frees it and allocates a new
    ''' one, so a pointer from an earlier find call no longer points into live memory.
    ''' </summary>
    Private m_FindBuffer As IntPtr
    ''' <summary>
    ''' The rows of the last "Find" reply, one Object() per entry in the layout ToFindMember reads.
    ''' </summary>
    Private m_FindEntries As Object()
    ''' <summary>
    ''' The index of the first row of m_FindEntries not yet handed out.
    ''' </summary>
    Private m_FindNext As Integer
    Private m_ReqBuffer As IntPtr
    Private m_ReqBufferSize As Integer
    ''' <summary>
    ''' The bytes asked for in each "Read". SPIAgent_SetBlocksize caps it at the set's
    ''' SPIAgent_MaxDataBuffer.
    ''' </summary>
    Private m_BlockSize As Integer = 65536
    ''' <summary>
    ''' AbortOperation sets this and SPIAgent_OpenFile clears it. SPIAgent_CopyFile tests it before
    ''' each block.
    ''' </summary>
    Private m_Abort As Boolean

    Public AgentName As String = ""
    Public AgentAccessName As String = ""
    Public AgentIndex As Integer
    Public ServerId As Integer
    Public ReadOnly AgentConnect As New SPIAgentConnect
    Public agPgmID As SPICommon.AgentPgmIDs
    Public DLL_Version As String = SPIAgentSet.AgentVersion
    Public DBGUIDVerified As Boolean
    Public CanSend As Boolean
    Public Subnet As Integer
    ''' <summary>Bytes of the last block read through this agent, at ReqBlk_ptrBuffer.</summary>
    Public ReqBlk_BufferLen As Integer

    ''' <summary>
    ''' Conn is Nothing for an agent that runs on this machine. The agent's Idx is always 0.
    ''' </summary>
    Friend Sub New(ByVal AgentSet As SPIAgentSet, ByVal Conn As AgentConnection, ByVal AgentGuid As Guid)
        m_Set = AgentSet
        Connection = Conn
        AgentConnect.AgentId = New TargetID With {.Idx = 0, .TargetGUID = AgentGuid}
    End Sub

    Private ReadOnly Property IsLocal() As Boolean
        Get
            ' A set with no local agent runs every agent's calls on this machine.
            Return m_Set.LocalAgent Is Me OrElse m_Set.LocalAgent Is Nothing
        End Get
    End Property

    ''' <summary>True while the session to the agent is open (always for the local agent). Setting False drops the session.</summary>
    Public Property Attached() As Boolean
        Get
            ' A local agent counts as attached without any session.
            Return IsLocal OrElse (Connection IsNot Nothing AndAlso Connection.IsOpen)
        End Get
        Set(ByVal value As Boolean)
            ' Setting True does nothing. Only a session that is already open makes the agent
            ' attached.
            If Not value Then Detach()
        End Set
    End Property

    Public ReadOnly Property LoggedOntoAgent() As Boolean
        Get
            Return Attached
        End Get
    End Property

    Public ReadOnly Property Connected() As Boolean
        Get
            Return Attached
        End Get
    End Property

    Public ReadOnly Property LoggedOnUser() As String
        Get
            ' The user this process runs as on this machine, not a user on the agent's machine.
            Return Environment.UserName
        End Get
    End Property

    Public ReadOnly Property AgentTimeDiff() As TimeSpan
        Get
            Return AgentConnect.AgentTimeDiff
        End Get
    End Property

    Public ReadOnly Property ReqBlk_ptrBuffer() As IntPtr
        Get
            Return m_ReqBuffer
        End Get
    End Property

    Public Function DisplayName(Optional ByVal AsPathPrefix As Boolean = False) As String
        Return If(AsPathPrefix, AgentName & ": ", AgentName)
    End Function

    Friend Sub Detach()
        ' Connection is read once, so the null test and the Close act on the same object even if
        ' the field changes in between.
        Dim c As AgentConnection = Connection
        If c IsNot Nothing Then c.Close()
    End Sub

    ''' <summary>Runs an operation on the agent's machine and returns its results.</summary>
    Private Function Invoke(ByVal Op As String, ByVal ParamArray Args As Object()) As Object()
        ' A local call runs in this process with no session (Nothing). A remote call packs Op and
        ' Args, waits up to RequestTimeoutMs for the reply, and unpacks it.
        If IsLocal Then Return AgentFileOps.RunLocal(m_Set, Nothing, Op, Args)
        Dim c As AgentConnection = Connection
        ' Error number 64 reports a missing or closed session before anything is sent.
        If c Is Nothing OrElse Not c.IsOpen Then Throw New AgentException(64, "The session to agent " & AgentName & " is closed.")
        Return AgentFileOps.UnpackReply(c.Request(AgentFileOps.PackRequest(Op, Args), SPIAgentSet.RequestTimeoutMs))
    End Function

    ''' <summary>Runs an operation whose failure callers test as False, leaving the error in cSPI and ErrCode.</summary>
    Private Function TryInvoke(ByRef ErrCode As Integer, ByVal Op As String, ByVal ParamArray Args As Object()) As Object()
        ' ErrCode is cleared first, so a success always leaves it 0. Callers tell failure by the
        ' Nothing reply, not by an empty result.
        Try
            ErrCode = 0
            Return Invoke(Op, Args)
        Catch ex As Exception
            ErrCode = AgentFileOps.ErrorNumber(ex)
            m_Set.AttachError(ex)
            Return Nothing
        End Try
    End Function

#Region "Folders and names"
    Public Function SPIAgent_DirExists(ByVal Path As String, Optional ByVal NetType As Integer = 0, Optional ByVal ServerName As String = "",
                                       Optional ByRef ErrCode As Integer = 0, Optional ByVal UseGetFindData As Boolean = False) As Boolean
        ' The agent's answer is the first value of the reply. A failed call reads as False, the
        ' same as "no folder".
        Dim r As Object() = TryInvoke(ErrCode, "DirExists", Path)
        Return r IsNot Nothing AndAlso CBool(r(0))
    End Function

    Public Function SPIAgent_FileExists(ByVal Path As String) As Boolean
        ' ErrCode gets a literal 0 here, so the error number is dropped. Only the set's
        ' AttachError keeps it.
        Dim r As Object() = TryInvoke(0, "FileExists", Path)
        Return r IsNot Nothing AndAlso CBool(r(0))
    End Function

    Public Function SPIAgent_CreateDirectory(ByVal Path As String, Optional ByVal ptrSecurityDesc As IntPtr = Nothing, Optional ByRef ErrCode As Integer = 0) As Boolean
        ' This call and the following callers of TryInvoke report success as soon as any reply
        ' came back; they use none of its values.
        Return TryInvoke(ErrCode, "CreateDir", Path) IsNot Nothing
    End Function

    Public Function SPIAgent_DeleteDir(ByVal Path As String, Optional ByVal DeleteContents As Boolean = False, Optional ByRef ErrCode As Integer = 0) As Boolean
        Return TryInvoke(ErrCode, "DeleteDir", Path, DeleteContents) IsNot Nothing
    End Function

    Public Function SPIAgent_DeleteFile(ByVal Path As String, Optional ByRef ErrCode As Integer = 0) As Boolean
        Return TryInvoke(ErrCode, "DeleteFile", Path) IsNot Nothing
    End Function

    ''' <summary>Renames a file or folder; Flags 1 replaces an existing file of the new name.</summary>
    Public Function SPIAgent_RenameFile(ByVal ExistingName As String, ByVal NewName As String, Optional ByVal Flags As Integer = 0, Optional ByRef ErrCode As Integer = 0) As Boolean
        Return TryInvoke(ErrCode, "Rename", ExistingName, NewName, Flags) IsNot Nothing
    End Function

    ''' <summary>Sets attributes (-1 keeps them) and the creation and last write times (FILETIME, 0 keeps).</summary>
    Public Function SPIAgent_SetFileInfo(ByVal Path As String, ByVal Attributes As Integer, ByVal CreationTime As Long, ByVal LastWriteTime As Long, Optional ByRef ErrCode As Integer = 0) As Boolean
        Return TryInvoke(ErrCode, "SetInfo", Path, Attributes, CreationTime, LastWriteTime) IsNot Nothing
    End Function

    Public Function SPIAgent_GetFileFindData(ByVal Path As String, ByRef FindData As SPI_FIND_DATA_MEMBER, Optional ByRef ErrCode As Integer = 0) As Boolean
        Dim r As Object() = TryInvoke(ErrCode, "FindData", Path)
        If r Is Nothing Then Return False
        FindData = ToFindMember(r)
        Return True
    End Function

    ''' <summary>
    ''' A row holds the name, attributes, creation, last access and last write times (FILETIME), and
    ''' the size as one Long.
    ''' </summary>
    Private Shared Function ToFindMember(ByVal e As Object()) As SPI_FIND_DATA_MEMBER
        Dim m As SPI_FIND_DATA_MEMBER
        m.cFileName = CStr(e(0))
        m.dwFileAttributes = CInt(e(1))
        m.ftCreationTime = CLng(e(2))
        m.ftLastAccessTime = CLng(e(3))
        m.ftLastWriteTime = CLng(e(4))
        ' The high 32 bits of the size, e.g. 5,368,709,120 bytes (&H140000000) gives 1.
        m.nFileSizeHigh = CInt(CLng(e(5)) >> 32)
        ' The low 32 bits are reinterpreted as a signed Integer so CInt cannot overflow.
        ' 5,368,709,120 gives &H40000000. 3,000,000,000 has bit 31 set, so the Xor sign-extends it
        ' to -1,294,967,296, whose bits are &HB2D05E00.
        m.nFileSizeLow = CInt(CLng(e(5)) And &HFFFFFFFFL Xor If((CLng(e(5)) And &H80000000L) <> 0, &HFFFFFFFF00000000L, 0L))
        m.StructSize = Marshal.SizeOf(GetType(SPI_FIND_DATA_MEMBER))
        Return m
    End Function

    ''' <summary>
    ''' Lists Pattern (a folder and a wildcard name) into a buffer owned by this agent: an SPI_FIND_DATA
    ''' header (BufSize counts the whole buffer) followed by SPI_FIND_DATA_MEMBER entries. Returns the first
    ''' entry, or Zero when nothing matched; ReleasePtr is the buffer, valid until the next find call.
    ''' </summary>
    Public Function SPIAgent_FindFirstFile(ByVal Pattern As String, ByRef ReleasePtr As IntPtr, Optional ByVal Flags As Integer = 0, Optional ByRef BuffSize As Integer = 0) As IntPtr
        Dim Err As Integer
        ' A failed "Find" is treated as an empty listing. The buffer then has a header with
        ' NumEntries 0 and Zero is returned, and the error number in Err goes unused.
        m_FindEntries = TryInvoke(Err, "Find", Pattern)
        If m_FindEntries Is Nothing Then m_FindEntries = New Object() {}
        m_FindNext = 0
        Return FillFindBuffer(ReleasePtr, BuffSize)
    End Function

    Public Function SPIAgent_FindNextFile(ByRef ReleasePtr As IntPtr, Optional ByRef BuffSize As Integer = 0) As IntPtr
        ' This carries on from m_FindNext in the same listing. Once every row has been handed out,
        ' it returns Zero with an empty header.
        If m_FindEntries Is Nothing Then m_FindEntries = New Object() {}
        Return FillFindBuffer(ReleasePtr, BuffSize)
    End Function

    Private Function FillFindBuffer(ByRef ReleasePtr As IntPtr, ByRef BuffSize As Integer) As IntPtr
        Dim HeadSize As Integer = Marshal.SizeOf(GetType(SPI_FIND_DATA))
        Dim EntrySize As Integer = Marshal.SizeOf(GetType(SPI_FIND_DATA_MEMBER))
        ' At most the rows left, and at most as many as fit in SPIAgent_MaxDataBuffer after the
        ' header, but never fewer than one while rows remain. Example: 10 rows with room for 3
        ' come out as 3, 3, 3, 1, then 0.
        Dim n As Integer = Math.Min(m_FindEntries.Length - m_FindNext, Math.Max(1, (m_Set.SPIAgent_MaxDataBuffer - HeadSize) \ EntrySize))
        ' The previous buffer is freed here, which is why ReleasePtr from the last call stops
        ' being valid.
        If m_FindBuffer <> IntPtr.Zero Then Marshal.FreeHGlobal(m_FindBuffer)
        m_FindBuffer = Marshal.AllocHGlobal(HeadSize + n * EntrySize)
        Dim Head As SPI_FIND_DATA
        Head.BufSize = HeadSize + n * EntrySize
        Head.NumEntries = n
        ' fDeleteOld is False because the memory was just allocated and holds no structure to
        ' release.
        Marshal.StructureToPtr(Head, m_FindBuffer, False)
        For i As Integer = 0 To n - 1
            ' Member i sits at the header size plus i member sizes. The address is computed
            ' through ToInt64 so it also works on 64-bit pointers.
            Marshal.StructureToPtr(ToFindMember(CType(m_FindEntries(m_FindNext + i), Object())), New IntPtr(m_FindBuffer.ToInt64 + HeadSize + i * EntrySize), False)
        Next
        m_FindNext += n
        ReleasePtr = m_FindBuffer
        BuffSize = Head.BufSize
        ' The return points at the first member. ReleasePtr points at the header, and BuffSize
        ' counts both.
        Return If(n = 0, IntPtr.Zero, New IntPtr(m_FindBuffer.ToInt64 + HeadSize))
    End Function

    Public Shared Sub SPIAgentMemFree(ByVal ptr As IntPtr)
        ' Zero is ignored. The pointer must come from Marshal.AllocHGlobal, as the status buffer
        ' of SPIAgent_GetActiveFileCopyStatus does.
        If ptr <> IntPtr.Zero Then Marshal.FreeHGlobal(ptr)
    End Sub
#End Region

#Region "Open, read, write, copy and close"
    Private Shared Function SetKey(ByVal FileSetIdx As Integer, ByVal Slot As Integer) As Long
        ' Packs a set and a slot into one key, e.g. set 2, slot 3 gives 2 × 65536 + 3 = 131075.
        ' Keys stay distinct only while Slot is in 0..65535.
        Return CLng(FileSetIdx) * 65536L + Slot
    End Function

    ''' <summary>
    ''' The table is shared by every agent of the set, so any agent finds a slot another agent
    ''' opened. The lock guards the lookup only.
    ''' </summary>
    Private Function FindOpen(ByVal Slot As Integer, ByVal FileSetIdx As Integer) As OpenFileEntry
        Dim e As OpenFileEntry = Nothing
        SyncLock m_Set.OpenFiles
            m_Set.OpenFiles.TryGetValue(SetKey(FileSetIdx, Slot), e)
        End SyncLock
        ' Error number 6 reports a slot with nothing open. Callers catch it like any agent
        ' failure.
        If e Is Nothing Then Throw New AgentException(6, "No file is open in slot " & Slot & " of file set " & FileSetIdx & ".")
        Return e
    End Function

    ''' <summary>
    ''' Opens Path on the agent's machine into slot IdxPath of file set FileSetIdx and returns a handle
    ''' (IntPtr(-1) when it fails, with ErrCode set). FileRequest gets the file's current size, time and
    ''' attributes; for a destination its New* values are applied when the file is closed.
    ''' </summary>
    Public Function SPIAgent_OpenFile(ByVal IdxPath As Integer, ByVal ServerName As String, ByVal Path As String, ByVal TempFile As String,
                                      ByVal DesiredAccess As AccessFlags, ByVal ShareMode As ShareFlags, ByVal CreationDisposition As CreationFlags,
                                      ByVal FlagsAndAttributes As FileFlags, ByVal hTemplate As IntPtr, ByVal Flags As SPI_File_Request_Flags,
                                      ByRef FileRequest As SPI_FILE_REQUEST2, ByVal ptrSecurityDesc As IntPtr,
                                      Optional ByRef TotalDataBytes As Long = 0, Optional ByRef NumStreams As Integer = 0,
                                      Optional ByRef HasNonDataStreams As Boolean = False, Optional ByRef EAStreams As Boolean = False,
                                      Optional ByRef ErrCode As Integer = 0, Optional ByVal DeltaFileName As String = "",
                                      Optional ByVal FileSetIdx As Integer = 0, Optional ByVal UseSuperOpen As Boolean = True,
                                      Optional ByVal FileRecoverSize As Long = 0, Optional ByVal FileLastWriteTime As Date = Nothing) As IntPtr
        Dim Mode As FileMode
        Select Case CreationDisposition
            Case CreationFlags.Create_New : Mode = FileMode.CreateNew
            Case CreationFlags.Create_Always : Mode = FileMode.Create
            Case CreationFlags.Open_Always : Mode = FileMode.OpenOrCreate
            Case CreationFlags.Truncate_Existing : Mode = FileMode.Truncate
            Case Else : Mode = FileMode.Open
        End Select
        ' The write bit gives Write, or ReadWrite if the read bit is also set. Anything else,
        ' including 0, gives Read.
        Dim Access As FileAccess = If((DesiredAccess And AccessFlags.genericwrite) <> 0,
            If((DesiredAccess And AccessFlags.genericread) <> 0, FileAccess.ReadWrite, FileAccess.Write), FileAccess.Read)
        Dim Share As FileShare = CType(CInt(ShareMode) And 7, FileShare)
        ' The set's session GUID and the file set go with the request. The reply holds the handle
        ' at index 0 and a find-data row at index 1.
        Dim r As Object() = TryInvoke(ErrCode, "Open", Path, CInt(Mode), CInt(Access), CInt(Share), m_Set.SessionId.TargetGUID, FileSetIdx)
        If r Is Nothing Then Return New IntPtr(-1)
        Dim Found As SPI_FIND_DATA_MEMBER = ToFindMember(CType(r(1), Object()))
        ' FileSize is taken from the row's Long directly rather than rebuilt from the split high
        ' and low fields.
        Dim e As New OpenFileEntry With {.Agent = Me, .Handle = CInt(r(0)), .Slot = IdxPath, .FileSetIdx = FileSetIdx, .Flags = Flags,
                                         .FileSize = CLng(CType(r(1), Object())(5)), .FileAttributes = CInt(FlagsAndAttributes) And &H1A7}
        ' Only a source reports its current size, time and attributes back to the caller. A
        ' destination's request is kept as the caller passed it.
        If (Flags And SPI_File_Request_Flags.DestinationFile) = 0 Then
            FileRequest.CurAttributes = Found.dwFileAttributes
            FileRequest.CurFileSize = e.FileSize
            FileRequest.CurLastWriteTime = Found.ftLastWriteTime
            TotalDataBytes = e.FileSize
            NumStreams = 1
        End If
        ' SPI_FILE_REQUEST2 is a structure, so the entry holds a copy. Later changes to the
        ' caller's variable do not reach the close.
        e.Request = FileRequest
        SyncLock m_Set.OpenFiles
            ' A slot already in the table is replaced; the old entry is dropped without a "Close".
            m_Set.OpenFiles(SetKey(FileSetIdx, IdxPath)) = e
        End SyncLock
        ' A new open clears an earlier abort, so the next SPIAgent_CopyFile through this agent
        ' runs.
        m_Abort = False
        Return New IntPtr(e.Handle)
    End Function

    ''' <summary>Prepares the request buffer that SPIAgent_ReadFile fills (ReqBlk_ptrBuffer).</summary>
    Public Sub SPIAgent_OpenMessageOutput(Optional ByVal FileSetIdx As Integer = 0)
        ' The buffer only grows, when the block size has risen above its current size. It never
        ' shrinks.
        If m_ReqBuffer = IntPtr.Zero OrElse m_ReqBufferSize < m_BlockSize Then
            If m_ReqBuffer <> IntPtr.Zero Then Marshal.FreeHGlobal(m_ReqBuffer)
            m_ReqBuffer = Marshal.AllocHGlobal(m_BlockSize)
            m_ReqBufferSize = m_BlockSize
        End If
        ReqBlk_BufferLen = 0
    End Sub

    Public Sub SPIAgent_SetBlocksize(ByVal BlockSize As Integer)
        ' Zero or negative sizes are ignored.
        If BlockSize > 0 Then m_BlockSize = Math.Min(BlockSize, m_Set.SPIAgent_MaxDataBuffer)
    End Sub

    ''' <summary>Reads the next block of the file in slot IdxPath into ReqBlk_ptrBuffer; False at the end of the file.</summary>
    Public Function SPIAgent_ReadFile(ByVal IdxPath As Integer, Optional ByVal FileSetIdx As Integer = 0, Optional ByRef ErrCode As Integer = 0) As Boolean
        Try
            Dim e As OpenFileEntry = FindOpen(IdxPath, FileSetIdx)
            Dim Data As Byte() = ReadBlock(e)
            ' Called after the read so the buffer is at least m_BlockSize bytes before the copy
            ' into it.
            SPIAgent_OpenMessageOutput(FileSetIdx)
            Marshal.Copy(Data, 0, m_ReqBuffer, Data.Length)
            ReqBlk_BufferLen = Data.Length
            ' The end of the file (an empty block) and a failure both return False. Only a failure
            ' sets ErrCode.
            Return Data.Length > 0
        Catch ex As Exception
            ErrCode = AgentFileOps.ErrorNumber(ex)
            m_Set.AttachError(ex)
            Return False
        End Try
    End Function

    Public Function SPIAgent_WriteFile(ByVal IdxPath As Integer, ByVal ptrBuffer As IntPtr, ByVal Length As Integer, Optional ByVal FileSetIdx As Integer = 0, Optional ByRef ErrCode As Integer = 0) As Boolean
        Try
            ' With Length 0 this declares an empty array. The empty write is still sent and
            ' counted as a block.
            Dim Data(Length - 1) As Byte
            If Length > 0 Then Marshal.Copy(ptrBuffer, Data, 0, Length)
            WriteBlock(FindOpen(IdxPath, FileSetIdx), Data)
            Return True
        Catch ex As Exception
            ErrCode = AgentFileOps.ErrorNumber(ex)
            m_Set.AttachError(ex)
            Return False
        End Try
    End Function

    Private Function ReadBlock(ByVal e As OpenFileEntry) As Byte()
        ' The "Read" goes to the agent that opened the file, but asks for this agent's
        ' m_BlockSize.
        Dim Data As Byte() = CType(e.Agent.Invoke("Read", e.Handle, m_BlockSize)(0), Byte())
        e.Position += Data.Length
        e.BytesRead += Data.Length
        ' An empty block marks the end of the file and is not counted.
        If Data.Length > 0 Then e.BlocksRead += 1
        Return Data
    End Function

    Private Sub WriteBlock(ByVal e As OpenFileEntry, ByVal Data As Byte())
        e.Agent.Invoke("Write", e.Handle, Data)
        e.Position += Data.Length
        e.BytesWritten += Data.Length
        e.BlocksWritten += 1
    End Sub

    ''' <summary>
    ''' Copies the file in slot SourceIdx to every destination file (opened with DestinationFile) of the same
    ''' file set, block by block. A destination that fails gets its exception in Exceptions under its slot.
    ''' </summary>
    Public Function SPIAgent_CopyFile(ByVal SourceIdx As Integer, Optional ByVal MaxPercent As Integer = 100, Optional ByVal CopyFlags As Integer = 0,
                                      Optional ByVal StartOffset As Long = 0, Optional ByVal Throttles As List(Of SPI_THROTTLE_GROUP) = Nothing,
                                      Optional ByRef Exceptions As SortedList(Of Integer, SPIException) = Nothing,
                                      Optional ByVal FileSetIdx As Integer = 0, Optional ByVal FileSize As Long = 0) As Boolean
        ' Destinations are gathered once, before copying, from every agent of the set. A file
        ' opened in the set afterwards gets no data from this copy.
        Dim Src As OpenFileEntry = FindOpen(SourceIdx, FileSetIdx)
        Dim Dests As New List(Of OpenFileEntry)
        SyncLock m_Set.OpenFiles
            For Each e As OpenFileEntry In m_Set.OpenFiles.Values
                If e.FileSetIdx = FileSetIdx AndAlso e IsNot Src AndAlso (e.Flags And SPI_File_Request_Flags.DestinationFile) <> 0 Then Dests.Add(e)
            Next
        End SyncLock
        Do
            ' An abort takes effect between blocks. The destinations keep whatever has been
            ' written so far.
            If m_Abort Then Exit Do
            ' A failed read of the source is not caught here, so it leaves the method as an
            ' exception.
            Dim Data As Byte() = ReadBlock(Src)
            If Data.Length = 0 Then Exit Do
            ' The loop walks a snapshot because a failing destination is removed from Dests inside
            ' it.
            For Each d As OpenFileEntry In Dests.ToArray
                Try
                    WriteBlock(d, Data)
                Catch ex As Exception
                    If Exceptions Is Nothing Then Exceptions = New SortedList(Of Integer, SPIException)
                    ' Exceptions is created only on the first failure and stays Nothing otherwise.
                    ' The failed destination is removed from Dests, so later blocks skip it while
                    ' the rest go on.
                    Exceptions(d.Slot) = New SPIException(m_Set.cSPI, ex, AgentFileOps.ErrorNumber(ex), ex.Message, SPICommon.EventSeverity.Error, SPICommon.EventCategory.None, "")
                    Dests.Remove(d)
                End Try
            Next
        Loop
        ' False only after an abort. Destination failures still return True and are reported in
        ' Exceptions alone.
        Return Not m_Abort
    End Function

    ''' <summary>Stops a copy in progress through this agent.</summary>
    Public Sub AbortOperation()
        ' The flag belongs to this agent. SPIAgent_CopyFile reads the flag of the agent it was
        ' called on.
        m_Abort = True
    End Sub

    ''' <summary>
    ''' Closes the file in slot IdxPath. A destination gets the New* time and attributes of its request; Delete
    ''' removes the file instead. The counters report the data moved through the slot.
    ''' </summary>
    Public Function SPIAgent_CloseFile(ByVal IdxPath As Integer, Optional ByVal Delete As Boolean = False, Optional ByVal DropFileIO As Boolean = True,
                                       Optional ByRef BlocksRead As Integer = 0, Optional ByRef BytesRead As Long = 0,
                                       Optional ByRef BlocksWritten As Integer = 0, Optional ByRef BytesWritten As Long = 0,
                                       Optional ByRef DeltaBlocks As Integer = 0, Optional ByRef DataBlocks As Integer = 0,
                                       Optional ByRef DeltaReSyncs As Integer = 0, Optional ByRef DeltaBytes As Long = 0,
                                       Optional ByRef DataBytes As Long = 0, Optional ByRef BytesFromLocal As Long = 0,
                                       Optional ByVal FileSetIdx As Integer = 0, Optional ByRef CloseSuccess As Boolean = False,
                                       Optional ByRef RecType As SPICommon.EventCategory = Nothing) As Boolean
        CloseSuccess = False
        Try
            Dim e As OpenFileEntry = FindOpen(IdxPath, FileSetIdx)
            SyncLock m_Set.OpenFiles
                ' The slot is freed before the agent is asked to close. A failed "Close" still
                ' leaves the slot free, and the counters below are still returned.
                m_Set.OpenFiles.Remove(SetKey(FileSetIdx, IdxPath))
            End SyncLock
            BlocksRead = e.BlocksRead : BytesRead = e.BytesRead
            BlocksWritten = e.BlocksWritten : BytesWritten = e.BytesWritten
            ' Only plain data moves through a slot, so the data counts equal the write counts. The
            ' delta outputs are not set.
            DataBlocks = e.BlocksWritten : DataBytes = e.BytesWritten
            Dim Attr As Integer = -1, Created As Long, Written As Long
            If (e.Flags And SPI_File_Request_Flags.DestinationFile) <> 0 Then
                ' NewAttributes wins if it is nonzero, then the open-time attributes, else -1.
                ' Example: NewAttributes 0 with &H20 kept at open gives &H20. A source stays at -1
                ' with both times 0.
                Attr = If(e.Request.NewAttributes <> 0, e.Request.NewAttributes, If(e.FileAttributes <> 0, e.FileAttributes, -1))
                Created = e.Request.NewCreationTime
                Written = e.Request.NewLastWriteTime
            End If
            e.Agent.Invoke("Close", e.Handle, Delete, Attr, Created, Written)
            CloseSuccess = True
            Return True
        Catch ex As Exception
            m_Set.AttachError(ex)
            Return False
        End Try
    End Function

    ''' <summary>Closes every file of the set opened through this agent in FileSetIdx (all file sets when omitted).</summary>
    Public Sub SPIAgent_CloseFiles(Optional ByVal FileSetIdx As Integer = -1)
        Dim Mine As New List(Of OpenFileEntry)
        ' The entries are collected under the lock and closed after it, because SPIAgent_CloseFile
        ' removes them from the same table.
        SyncLock m_Set.OpenFiles
            For Each e As OpenFileEntry In m_Set.OpenFiles.Values
                ' -1 means every file set. For the local agent this takes the open files of every
                ' agent of the set.
                If (FileSetIdx = -1 OrElse e.FileSetIdx = FileSetIdx) AndAlso (e.Agent Is Me OrElse IsLocal) Then Mine.Add(e)
            Next
        End SyncLock
        For Each e As OpenFileEntry In Mine
            ' Passes the entry's own file set as the fourteenth argument. Each file is closed
            ' through the agent that opened it.
            SPIAgent_CloseFile(e.Slot, False, True, , , , , , , , , , , e.FileSetIdx)
        Next
    End Sub

    ''' <summary>Closes every file open through the set, and every file this agent's machine holds open for others.</summary>
    Public Sub SPIAgent_CloseAll()
        SPIAgent_CloseFiles()
        ' A remote failure is only recorded through AttachError.
        If IsLocal Then m_Set.CloseHandles(Nothing, True) Else TryInvoke(0, "CloseAll")
    End Sub

    ''' <summary>CRC-32 of the file in slot IdxPath; ret is 0 when it was computed.</summary>
    Public Function SPIAgent_RecomputeCRC(ByVal IdxPath As Integer, ByRef ret As Integer, Optional ByVal FileSetIdx As Integer = 0) As Integer
        Try
            Dim e As OpenFileEntry = FindOpen(IdxPath, FileSetIdx)
            ' ret is cleared before the call. A failure returns 0 with the error in ret, so 0
            ' alone does not tell a CRC of 0 from a failure.
            ret = 0
            Return CInt(e.Agent.Invoke("CRC", e.Handle)(0))
        Catch ex As Exception
            ret = AgentFileOps.ErrorNumber(ex)
            m_Set.AttachError(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Copy status of the source files this agent's machine has open for sessions after MinSession: a
    ''' StatusHeader then one StatusFileSet each. The caller frees the buffer; Zero when there is none.
    ''' </summary>
    Public Function SPIAgent_GetActiveFileCopyStatus(ByRef MinSession As TargetID, ByRef Incomplete As Boolean) As IntPtr
        ' Nothing here ever sets Incomplete to True.
        Incomplete = False
        Dim r As Object() = TryInvoke(0, "Status", MinSession.TargetGUID)
        ' A failed request and an empty reply both give Zero.
        If r Is Nothing OrElse r.Length = 0 Then Return IntPtr.Zero
        Dim HeadSize As Integer = Marshal.SizeOf(GetType(StatusHeader)), SetSize As Integer = Marshal.SizeOf(GetType(StatusFileSet))
        Dim Buffer As IntPtr = Marshal.AllocHGlobal(HeadSize + r.Length * SetSize)
        Marshal.StructureToPtr(New StatusHeader With {.TotDataLen = HeadSize + r.Length * SetSize, .NumFileSets = r.Length}, Buffer, False)
        For i As Integer = 0 To r.Length - 1
            Dim s As Object() = CType(r(i), Object())
            ' A row holds the session GUID, the file set, the position, the size and the seconds.
            ' The position also fills TotSrcBytesSent, and Idx and Flags stay 0.
            Dim fs As New StatusFileSet With {.StructLen = SetSize, .SessionID = New TargetID With {.TargetGUID = CType(s(0), Guid)}, .FileSetIdx = CInt(s(1)),
                .SrcCurFilePosn = CLng(s(2)), .SrcFileSize = CLng(s(3)), .TotSrcBytesSent = CLng(s(2)), .DurationSecs = CInt(s(4))}
            Marshal.StructureToPtr(fs, New IntPtr(Buffer.ToInt64 + HeadSize + i * SetSize), False)
        Next
        ' The caller frees this with SPIAgentMemFree.
        Return Buffer
    End Function
#End Region

#Region "The agent itself"
    Public Function SPIAgent_GetAgentInfo(ByRef AgentInfo As SPI_AGENT_INFO) As Boolean
        Dim r As Object() = TryInvoke(0, "Info")
        If r Is Nothing Then Return False
        AgentInfo.AgentName = CStr(r(0))
        AgentInfo.AgentPath = CStr(r(1))
        AgentInfo.Version = CStr(r(2))
        Return True
    End Function

    ''' <summary>
    ''' Starts (Start True) or stops monitoring the folder Path and everything below it on the agent's machine: while
    ''' it is monitored, the agent set raises MonitorChanged for each change there.
    ''' </summary>
    Public Function SPIAgent_MonitorPath(ByVal Path As String, ByVal Start As Boolean, Optional ByRef ErrCode As Integer = 0) As Boolean
        ' True means only that the request was answered. The changes arrive later, apart from this
        ' call.
        Return TryInvoke(ErrCode, "Monitor", Path, Start) IsNot Nothing
    End Function

    ''' <summary>Starts SPIServiceUpdate.exe beside the agent on its machine, which installs the files staged in its Updates folder.</summary>
    Public Function SPIAgent_UpdateService() As Boolean
        Return TryInvoke(0, "Update") IsNot Nothing
    End Function

    ''' <summary>Sends a whole message block (SPIAsyncInfo header first) to the agent's program.</summary>
    Public Function SPIAgent_AsyncMsgSend(ByVal ptrBlock As IntPtr, ByVal Length As Integer, Optional ByVal WaitForSend As Boolean = True, Optional ByVal Reserved As Boolean = False) As SPIException
        Try
            ' Exactly Length bytes are copied from ptrBlock; with Length 0 an empty block is sent.
            Dim Block(Length - 1) As Byte
            Marshal.Copy(ptrBlock, Block, 0, Length)
            If IsLocal Then
                ' A local agent hands the block straight to the set, with this agent as its
                ' source.
                m_Set.OnAsyncBlock(Me, Block)
            Else
                Dim c As AgentConnection = Connection
                If c Is Nothing OrElse Not c.IsOpen Then Throw New AgentException(64, "The session to agent " & AgentName & " is closed.")
                ' Error number 64 again marks a closed session. The block goes over it as one
                ' frame.
                c.SendFrame(AgentConnection.KindAsync, 0, Block)
            End If
            Return Nothing
        Catch ex As Exception
            ' Failures come back as the result instead of being thrown, and Nothing means the
            ' block was passed on.
            Return New SPIException(m_Set.cSPI, ex, AgentFileOps.ErrorNumber(ex), ex.Message, SPICommon.EventSeverity.Error, SPICommon.EventCategory.None, "")
        End Try
    End Function
#End Region
End Class
