Imports System.IO

''' <summary>
''' The file work an agent does on its own machine, and the packing of the requests that carry it
''' between agent sets. A request is [String op][Int32 n][n values]; a reply is
''' [Int32 error number][String error text][Int32 n][n values].
''' </summary>
Friend Module AgentFileOps

    ''' <summary>
    ''' Every packed value starts with one of these tag bytes. ReadValue maps each tag back to a
    ''' type, so the two sides must stay in step.
    ''' </summary>
    Private Const TagNothing As Byte = 0, TagInt As Byte = 1, TagLong As Byte = 2, TagBool As Byte = 3,
        TagString As Byte = 4, TagBytes As Byte = 5, TagGuid As Byte = 6, TagArray As Byte = 7

    ''' <summary>
    ''' The checks run in this order. Anything not matched earlier (Integer, Short, Byte, or enums
    ''' such as FileMode) goes out as an Int32 via CInt and so comes back as Integer. For example, 5
    ''' is written as tag 1 followed by 05 00 00 00.
    ''' </summary>
    Private Sub WriteValue(ByVal w As BinaryWriter, ByVal v As Object)
        If v Is Nothing Then
            w.Write(TagNothing)
        ElseIf TypeOf v Is Boolean Then
            w.Write(TagBool) : w.Write(CBool(v))
        ElseIf TypeOf v Is Long Then
            w.Write(TagLong) : w.Write(CLng(v))
        ElseIf TypeOf v Is String Then
            w.Write(TagString) : w.Write(CStr(v))
        ElseIf TypeOf v Is Byte() Then
            Dim b As Byte() = CType(v, Byte())
            ' The length is written first, then the raw bytes; ReadValue reads them back with
            ' ReadInt32 and ReadBytes.
            w.Write(TagBytes) : w.Write(b.Length) : w.Write(b)
        ElseIf TypeOf v Is Guid Then
            w.Write(TagGuid) : w.Write(CType(v, Guid).ToByteArray)
        ElseIf TypeOf v Is Object() Then
            Dim a As Object() = CType(v, Object())
            ' Arrays nest, and each element carries its own tag, so arguments can mix types and
            ' include inner arrays such as find entries.
            w.Write(TagArray) : w.Write(a.Length)
            For Each x As Object In a
                WriteValue(w, x)
            Next
        Else
            w.Write(TagInt) : w.Write(CInt(v))
        End If
    End Sub

    Private Function ReadValue(ByVal r As BinaryReader) As Object
        ' Both TagNothing and an unknown tag give Nothing, and no further bytes are read for that
        ' value.
        Select Case r.ReadByte
            Case TagInt : Return r.ReadInt32
            Case TagLong : Return r.ReadInt64
            Case TagBool : Return r.ReadBoolean
            Case TagString : Return r.ReadString
            Case TagBytes : Return r.ReadBytes(r.ReadInt32)
            Case TagGuid : Return New Guid(r.ReadBytes(16))
            Case TagArray
                ' A count of 0 gives Dim a(-1), which is an empty array, so an empty array comes
                ' back as empty rather than as Nothing.
                Dim a(r.ReadInt32 - 1) As Object
                For i As Integer = 0 To a.Length - 1
                    a(i) = ReadValue(r)
                Next
                Return a
            Case Else : Return Nothing
        End Select
    End Function

    Friend Function PackRequest(ByVal Op As String, ByVal Args As Object()) As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        w.Write(Op)
        ' The arguments go out as a single array value. Nothing therefore arrives at Execute as
        ' Nothing, and any argument access there fails into an error reply.
        WriteValue(w, Args)
        Return m.ToArray
    End Function

    Friend Function PackReply(ByVal ErrNumber As Integer, ByVal ErrText As String, ByVal Results As Object()) As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        w.Write(ErrNumber)
        ' BinaryWriter.Write throws on a Nothing string, so a missing error text is sent as an
        ' empty one.
        w.Write(If(ErrText, ""))
        WriteValue(w, Results)
        Return m.ToArray
    End Function

    ''' <summary>Reads a reply; an error reply is thrown as an AgentException carrying its number.</summary>
    Friend Function UnpackReply(ByVal Body As Byte()) As Object()
        ' A Nothing body is what Request gives on a timeout or a dropped session. It is reported
        ' as error 59, like any other agent error.
        If Body Is Nothing Then Throw New AgentException(59, "The agent did not answer (connection lost or timed out).")
        Dim r As New BinaryReader(New MemoryStream(Body))
        Dim ErrNumber As Integer = r.ReadInt32
        Dim ErrText As String = r.ReadString
        ' The results are read before the error check. For an error reply packed by Execute, the
        ' results read here are Nothing.
        Dim Results As Object() = CType(ReadValue(r), Object())
        If ErrNumber <> 0 Then Throw New AgentException(ErrNumber, ErrText)
        Return Results
    End Function

    Friend Function PackChange(ByVal Change As SPIAgentItem.MonitorChange) As Byte()
        Dim m As New MemoryStream
        With Change
            ' Seven values go out in a fixed order, and UnpackChange reads them back by index 0 to
            ' 6, so both must change together. The time is sent as UTC ticks.
            WriteValue(New BinaryWriter(m), New Object() {.RootPath, .SubPath, CInt(.ChangeEvent), CInt(.Reason), .FRN, .IsFolder, .EventTime.Ticks})
        End With
        Return m.ToArray
    End Function

    Friend Function UnpackChange(ByVal Body As Byte()) As SPIAgentItem.MonitorChange
        Dim v As Object() = CType(ReadValue(New BinaryReader(New MemoryStream(Body))), Object())
        ' EventTime is rebuilt from the ticks with Kind Utc, whatever kind the sender's date had.
        Return New SPIAgentItem.MonitorChange With {.RootPath = CStr(v(0)), .SubPath = CStr(v(1)), .ChangeEvent = CType(v(2), SPIAgentItem.MonitorChangeEvents),
                                                    .Reason = CType(v(3), SPIAgentItem.USN_ReasonCodes), .FRN = CLng(v(4)), .IsFolder = CBool(v(5)),
                                                    .EventTime = New Date(CLng(v(6)), DateTimeKind.Utc)}
    End Function

    ''' <summary>Serves one request that arrived on Conn: runs it here and packs the answer.</summary>
    Friend Function Execute(ByVal AgentSet As SPIAgentSet, ByVal Conn As AgentConnection, ByVal Body As Byte()) As Byte()
        ' Every failure, including a malformed body, becomes an error reply. The requester
        ' therefore always gets an answer rather than waiting out its timeout.
        Try
            Dim r As New BinaryReader(New MemoryStream(Body))
            Dim Op As String = r.ReadString
            Dim Args As Object() = CType(ReadValue(r), Object())
            Return PackReply(0, "", RunLocal(AgentSet, Conn, Op, Args))
        Catch ex As Exception
            Return PackReply(ErrorNumber(ex), ex.Message, Nothing)
        End Try
    End Function

    ''' <summary>Win32-style error numbers that callers test (2 not found, 3 no path, 5 denied, 32 in use, 183 exists).</summary>
    Friend Function ErrorNumber(ByVal ex As Exception) As Integer
        ' The order matters: FileNotFoundException and DirectoryNotFoundException derive from
        ' IOException, so they are tested first. For example, a missing folder gives 3, a plain
        ' IOException such as a sharing violation gives 32, and an ArgumentException gives 1010.
        If TypeOf ex Is AgentException Then Return CType(ex, AgentException).Number
        If TypeOf ex Is FileNotFoundException Then Return 2
        If TypeOf ex Is DirectoryNotFoundException Then Return 3
        If TypeOf ex Is UnauthorizedAccessException Then Return 5
        If TypeOf ex Is IOException Then Return 32
        Return 1010
    End Function

    ''' <summary>The folder of the agent's programs (every program of the suite sits beside this library), with a separator at the end.</summary>
    Private Function AgentFolder() As String
        Return Path.GetDirectoryName(GetType(AgentFileOps).Assembly.Location) & Path.DirectorySeparatorChar
    End Function

    ''' <summary>The attributes a file takes over: read-only, hidden, system, archive, normal, temporary.</summary>
    Private Const FileAttrMask As Integer = &H1A7

    ''' <summary>
    ''' Strips the long-path prefix and, where the separator is "/", turns backslashes into it. For
    ''' example, "\\?\C:\Data\a.txt" becomes "C:\Data\a.txt", and Nothing becomes "".
    ''' </summary>
    Private Function NativePath(ByVal Path As String) As String
        If Path Is Nothing Then Return ""
        If Path.StartsWith("\\?\") Then Path = Path.Substring(4)
        If IO.Path.DirectorySeparatorChar = "/"c Then Path = Path.Replace("\"c, "/"c)
        Return Path
    End Function

    ''' <summary>One find entry: name, attributes, creation, last access and last write as FILETIME, size.</summary>
    Friend Function FindEntry(ByVal fsi As FileSystemInfo) As Object()
        ' Folders report a size of 0. The three times are FILETIME values, counted in 100-ns ticks
        ' since 1601 UTC.
        Dim Size As Long = If(TypeOf fsi Is FileInfo, CType(fsi, FileInfo).Length, 0L)
        Return New Object() {fsi.Name, CInt(fsi.Attributes), fsi.CreationTimeUtc.ToFileTimeUtc, fsi.LastAccessTimeUtc.ToFileTimeUtc,
                             fsi.LastWriteTimeUtc.ToFileTimeUtc, Size}
    End Function

    ''' <summary>
    ''' Looks up an Open handle id under the OpenHandles lock. An id that was never handed out, or
    ''' that is already closed, raises error 6.
    ''' </summary>
    Private Function Handle(ByVal AgentSet As SPIAgentSet, ByVal Id As Object) As FileStream
        Dim h As SPIAgentSet.OpenHandle = Nothing
        SyncLock AgentSet.OpenHandles
            If Not AgentSet.OpenHandles.TryGetValue(CInt(Id), h) Then Throw New AgentException(6, "Invalid file handle " & CInt(Id) & ".")
        End SyncLock
        Return h.Stream
    End Function

    Friend Function Crc32(ByVal s As Stream) As Integer
        ' On the first call this builds the 256-entry table for the reflected polynomial EDB88320
        ' (standard CRC-32) and keeps it in the Static variable.
        Static Table As UInteger() = Nothing
        If Table Is Nothing Then
            Dim t(255) As UInteger
            For n As UInteger = 0 To 255
                Dim c As UInteger = n
                For k As Integer = 0 To 7
                    c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
                Next
                t(CInt(n)) = c
            Next
            Table = t
        End If
        ' The checksum starts from all ones and covers the stream from its current position to its
        ' end, so callers must set the position first.
        Dim crc As UInteger = &HFFFFFFFFUI
        Dim buf(65535) As Byte
        Dim n2 As Integer = s.Read(buf, 0, buf.Length)
        Do While n2 > 0
            For i As Integer = 0 To n2 - 1
                crc = Table(CInt((crc Xor buf(i)) And &HFFUI)) Xor (crc >> 8)
            Next
            n2 = s.Read(buf, 0, buf.Length)
        Loop
        ' The final value is inverted and its 32 bits are reinterpreted as an Int32, so a CRC
        ' above 7FFFFFFF comes out negative instead of overflowing CInt.
        Return BitConverter.ToInt32(BitConverter.GetBytes(crc Xor &HFFFFFFFFUI), 0)
    End Function

    ''' <summary>Runs one file operation on this machine. Conn is the session that asked (Nothing for the local agent).</summary>
    Friend Function RunLocal(ByVal AgentSet As SPIAgentSet, ByVal Conn As AgentConnection, ByVal Op As String, ByVal a As Object()) As Object()
        ' Each case reads its arguments by position from a and answers an Object array. Errors are
        ' thrown, and Execute turns them into reply numbers.
        Select Case Op
            Case "Info"
                Return New Object() {AgentSet.LocalAgent.AgentName, AgentFolder(), SPIAgentSet.AgentVersion,
                                     Environment.OSVersion.Version.Major, Environment.OSVersion.Version.Minor, CInt(Environment.OSVersion.Platform)}
            Case "DirExists"
                Return New Object() {Directory.Exists(NativePath(CStr(a(0))))}
            Case "FileExists"
                Return New Object() {File.Exists(NativePath(CStr(a(0))))}
            Case "CreateDir"
                Directory.CreateDirectory(NativePath(CStr(a(0))))
                AgentMonitor.RecordOwnChange(NativePath(CStr(a(0))))
                Return New Object() {True}
            Case "DeleteDir"
                Dim p As String = NativePath(CStr(a(0)))
                ' A file at the path is deleted as well, and a missing path gives error 3. a(1) is
                ' the recursive flag passed to Directory.Delete.
                If Directory.Exists(p) Then
                    Directory.Delete(p, CBool(a(1)))
                ElseIf File.Exists(p) Then
                    File.Delete(p)
                Else
                    Throw New AgentException(3, "The path " & CStr(a(0)) & " was not found.")
                End If
                AgentMonitor.RecordOwnChange(p)
                Return New Object() {True}
            Case "DeleteFile"
                Dim p As String = NativePath(CStr(a(0)))
                If Not File.Exists(p) Then Throw New AgentException(2, "The file " & CStr(a(0)) & " was not found.")
                ' The attributes are reset first because File.Delete refuses a read-only file.
                File.SetAttributes(p, FileAttributes.Normal)
                File.Delete(p)
                AgentMonitor.RecordOwnChange(p)
                Return New Object() {True}
            Case "Rename"
                Dim OldP As String = NativePath(CStr(a(0))), NewP As String = NativePath(CStr(a(1)))
                If Directory.Exists(OldP) Then
                    Directory.Move(OldP, NewP)
                Else
                    ' Bit 1 of a(2) asks to replace an existing target. The target is not deleted
                    ' when the two names differ only by case, because on a case-insensitive file
                    ' system it is the source itself: renaming "A.txt" to "a.txt" must not delete
                    ' the file.
                    If (CInt(a(2)) And 1) <> 0 AndAlso File.Exists(NewP) AndAlso Not String.Equals(OldP, NewP, StringComparison.OrdinalIgnoreCase) Then File.Delete(NewP)
                    File.Move(OldP, NewP)
                End If
                AgentMonitor.RecordOwnChange(OldP)
                AgentMonitor.RecordOwnChange(NewP)
                Return New Object() {True}
            Case "Find"
                ' The pattern is a folder plus a wildcard name, as FindFirstFile takes it.
                Dim p As String = NativePath(CStr(a(0)))
                ' For example, "C:\Data\*.log" gives the folder "C:\Data" and the pattern "*.log".
                ' "C:\Data\" gives an empty pattern, which becomes "*", and a bare "*.txt" gives
                ' the current folder ".".
                Dim Dir As String = Path.GetDirectoryName(p), Pattern As String = Path.GetFileName(p)
                If String.IsNullOrEmpty(Dir) Then Dir = "."
                If String.IsNullOrEmpty(Pattern) Then Pattern = "*"
                Dim di As New DirectoryInfo(Dir)
                If Not di.Exists Then Throw New AgentException(3, "The path " & CStr(a(0)) & " was not found.")
                Dim Entries As New List(Of Object)
                ' An empty folder, or a pattern that matches nothing, gives an empty array rather
                ' than an error.
                For Each fsi As FileSystemInfo In di.GetFileSystemInfos(Pattern)
                    Entries.Add(FindEntry(fsi))
                Next
                Return Entries.ToArray
            Case "FindData"
                Dim p As String = NativePath(CStr(a(0)))
                ' A folder at the path is checked first; otherwise the path is treated as a file,
                ' and a missing file gives error 2.
                Dim fsi As FileSystemInfo = If(Directory.Exists(p), CType(New DirectoryInfo(p), FileSystemInfo), New FileInfo(p))
                If Not fsi.Exists Then Throw New AgentException(2, "The file " & CStr(a(0)) & " was not found.")
                Return FindEntry(fsi)
            Case "SetInfo"
                ' Path, attributes (-1 keeps), creation and last write as FILETIME (0 keeps).
                Dim p As String = NativePath(CStr(a(0)))
                If CLng(a(2)) <> 0 Then File.SetCreationTimeUtc(p, DateTime.FromFileTimeUtc(CLng(a(2))))
                If CLng(a(3)) <> 0 Then File.SetLastWriteTimeUtc(p, DateTime.FromFileTimeUtc(CLng(a(3))))
                ' The attributes are masked before they are set. For example, 0x31 (read-only,
                ' directory, archive) sets 0x21, because the directory bit is dropped.
                If CInt(a(1)) <> -1 Then File.SetAttributes(p, CType(CInt(a(1)) And FileAttrMask, FileAttributes))
                AgentMonitor.RecordOwnChange(p)
                Return New Object() {True}
            Case "Open"
                ' Path, FileMode, FileAccess, FileShare; answers the handle and the file's find entry.
                Dim p As String = NativePath(CStr(a(0)))
                ' Any mode other than Open may write to or replace the file. An existing read-only
                ' flag is therefore cleared first, since otherwise the FileStream would be
                ' refused.
                If CInt(a(1)) <> FileMode.Open AndAlso File.Exists(p) AndAlso (File.GetAttributes(p) And FileAttributes.ReadOnly) <> 0 Then
                    File.SetAttributes(p, File.GetAttributes(p) And Not FileAttributes.ReadOnly)
                End If
                Dim Dir As String = Path.GetDirectoryName(p)
                ' For modes that may create the file, a missing parent folder is created as well.
                If CInt(a(1)) <> FileMode.Open AndAlso Not String.IsNullOrEmpty(Dir) AndAlso Not Directory.Exists(Dir) Then
                    Directory.CreateDirectory(Dir)
                    AgentMonitor.RecordOwnChange(Dir)
                End If
                Dim fs As New FileStream(p, CType(a(1), FileMode), CType(a(2), FileAccess), CType(a(3), FileShare))
                ' a(4) is a session Guid and a(5) a file set index. Both are stored with the
                ' stream and Conn; Status reports them, and CloseAll closes handles by Conn.
                Dim Id As Integer = AgentSet.AddHandle(fs, Conn, CType(a(4), Guid), CInt(a(5)))
                ' The entry is read after opening, so a file just created or truncated reports a
                ' size of 0.
                Return New Object() {Id, FindEntry(New FileInfo(p))}
            Case "Read"
                Dim fs As FileStream = Handle(AgentSet, a(0))
                ' a(1) is the number of bytes wanted, and the answer is cut to what was actually
                ' read. For example, asking for 65536 with 1000 left gives 1000 bytes, and at end
                ' of file the answer is an empty array.
                Dim buf(CInt(a(1)) - 1) As Byte
                Dim n As Integer = fs.Read(buf, 0, buf.Length)
                If n < buf.Length Then ReDim Preserve buf(n - 1)
                Return New Object() {buf}
            Case "Write"
                Dim fs As FileStream = Handle(AgentSet, a(0))
                Dim buf As Byte() = CType(a(1), Byte())
                fs.Write(buf, 0, buf.Length)
                ' The whole buffer is written, so the count answered is always its length.
                Return New Object() {buf.Length}
            Case "Close"
                ' Handle, delete after close, attributes (-1 keeps), creation and last write FILETIME (0 keeps).
                Dim fs As FileStream = Handle(AgentSet, a(0))
                ' The file name is taken before the stream closes. The handle is removed from the
                ' table first, so no other request can reach it once closing has started.
                Dim p As String = fs.Name
                AgentSet.RemoveHandle(CInt(a(0)))
                fs.Close()
                If CBool(a(1)) Then
                    File.Delete(p)
                    AgentMonitor.RecordOwnChange(p)
                Else
                    ' Reuses SetInfo with the same argument positions, so -1 and 0 keep values
                    ' just as they do there. The times are applied only after the stream is
                    ' closed.
                    RunLocal(AgentSet, Conn, "SetInfo", New Object() {p, a(2), a(3), a(4)})
                End If
                Return New Object() {True}
            Case "Monitor"
                ' Path, start (False stops): the changes below it go to Conn (the agent set itself when Nothing).
                If CBool(a(1)) AndAlso Not Directory.Exists(NativePath(CStr(a(0)))) Then Throw New AgentException(3, "The path " & CStr(a(0)) & " was not found.")
                AgentSet.MonitorPath(Conn, CStr(a(0)), NativePath(CStr(a(0))), CBool(a(1)))
                Return New Object() {True}
            Case "CloseAll"
                ' Closes only the handles tied to this session.
                AgentSet.CloseHandles(Conn)
                Return New Object() {True}
            Case "CRC"
                ' By handle (Int32) or by path (String).
                If TypeOf a(0) Is String Then
                    ' The file is opened read-only with FileShare.ReadWrite, so a file that
                    ' another handle has open for writing can still be checked.
                    Using fs As New FileStream(NativePath(CStr(a(0))), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Return New Object() {Crc32(fs)}
                    End Using
                End If
                Dim h As FileStream = Handle(AgentSet, a(0))
                ' The position is saved and restored around the checksum, so later Read or Write
                ' calls on the handle continue where they left off.
                Dim Posn As Long = h.Position
                h.Position = 0
                Dim Crc As Integer = Crc32(h)
                h.Position = Posn
                Return New Object() {Crc}
            Case "Status"
                ' Source files open here, by session from the given one on: session, file set, position, size, seconds open.
                Dim Sets As New List(Of Object)
                SyncLock AgentSet.OpenHandles
                    For Each h As SPIAgentSet.OpenHandle In AgentSet.OpenHandles.Values
                        ' Only streams that cannot write are listed, and only for sessions that do
                        ' not order before a(0) under Guid.CompareTo. The list is then sorted by
                        ' session.
                        If h.Stream.CanWrite OrElse h.Session.CompareTo(CType(a(0), Guid)) < 0 Then Continue For
                        ' The seconds open are rounded by CInt.
                        Sets.Add(New Object() {h.Session, h.FileSetIdx, h.Stream.Position, h.Stream.Length, CInt((DateTime.UtcNow - h.Opened).TotalSeconds)})
                    Next
                End SyncLock
                Sets.Sort(Function(x, y) CType(CType(x, Object())(0), Guid).CompareTo(CType(CType(y, Object())(0), Guid)))
                Return Sets.ToArray
            Case "Update"
                ' SPIServiceUpdate stops the agent service, copies the staged Updates folder over the agent's folder and restarts it.
                Dim Dir As String = AgentFolder()
                Dim Exe As String = Path.Combine(Dir, "SPIServiceUpdate.exe")
                If Not File.Exists(Exe) Then Throw New AgentException(2, "The file " & Exe & " was not found.")
                ' Builds the /N service name, the /U source folder and the /D target folder, each
                ' quoted. The trailing separator that AgentFolder adds is trimmed from /D.
                Dim Args As String = "/N""SPIAgent6"" /U""" & Path.Combine(Dir, "Updates") & """ /D""" & Dir.TrimEnd(Path.DirectorySeparatorChar) & """"
                ' The type Mono.Runtime exists only under Mono, where the exe is started through
                ' the mono command. Process.Start does not wait, so True means the updater was
                ' started, not that the update has finished.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then
                    Process.Start("mono", """" & Exe & """ " & Args)
                Else
                    Process.Start(Exe, Args)
                End If
                Return New Object() {True}
            Case Else
                ' An unknown op name gives error 50.
                Throw New AgentException(50, "The agent does not support the request " & Op & ".")
        End Select
    End Function
End Module

''' <summary>An error reported by an agent, with its Win32-style number.</summary>
Public Class AgentException
    Inherits Exception
    ''' <summary>
    ''' ErrorNumber passes this number through unchanged. An AgentException thrown while serving a
    ''' request therefore reaches the requester through UnpackReply with the same number.
    ''' </summary>
    Public ReadOnly Number As Integer
    Public Sub New(ByVal Number As Integer, ByVal Message As String)
        MyBase.New(Message)
        Me.Number = Number
    End Sub
End Class
