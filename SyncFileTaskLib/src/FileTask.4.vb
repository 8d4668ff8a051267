' Supports FTP and SFTP work for a file task: it asks an FTP server for a file's CRC32, turns
' enabled FTP extensions and TLS settings into readable strings, reduces ftp URLs to server paths,
' creates missing destination folders, tracks Rebex client events, and releases resources on
' dispose. FTP and SFTP clients sit in per-path arrays indexed by the action path's IdxPath, and
' each event handler finds that index again by comparing the sending client by reference, which
' gives it the action path and host name. Methods that need a session call ConnectToFtpSite and
' disconnect afterwards only if that call opened the connection. Dispose releases m_LockThreadTerm
' to tell the main thread that cleanup is finished.
Imports SPICommonLib.SPICommon
Imports Rebex.Net
Imports Rebex.IO
Imports Rebex.Security
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Threading
Imports SyncCommonLib
Imports System.Text
Imports SPIAgentSetLib.SPIAgentSet
Imports SPICommonLib
Imports System.IO
Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Partial Public Class FileTask
    Implements IDisposable

    ''' <summary>
    ''' Holds the last command raised by FtpClient_CommandSent, which sets it whether or not logging
    ''' is active. It starts as an empty string so that FtpClient_ResponseRead can call ToLower
    ''' before any command has been sent.
    ''' </summary>
    Private m_CommandInProcess As String = ""
    Private m_PrimaryAgentSet As SPIAgentSetLib.SPIAgentSet
    ''' <summary>
    ''' Callback that returns the next request for this task; Dispose clears it so the task stops
    ''' referring to the caller.
    ''' </summary>
    Private m_GetNextCallback As GetNextFileTaskRequest
    ''' <summary>
    ''' Completion callback; Dispose clears it together with m_GetNextCallback.
    ''' </summary>
    Private m_FileTaskRequestComplete As FileTaskRequestComplete
    ''' <summary>
    ''' Request is passed ByRef, so the handler can assign a different FileTaskRequest back to the
    ''' caller's variable.
    ''' </summary>
    Public Delegate Sub FileTaskRequestComplete(ByVal clsSPI As SPICommon, ByVal FileTask As FileTask, ByRef Request As FileTaskRequest)
    Public Delegate Function GetNextFileTaskRequest(ByVal clsSPI As SPICommon, ByVal FileTask As FileTask) As FileTaskRequest

''' <summary>
''' Bit flags that can be combined with Or; the values match the Win32 MoveFileEx flag constants.
''' </summary>
<Flags()> Private Enum MoveFileOptions
        MOVEFILE_REPLACE_EXISTING = &H1
        MOVEFILE_COPY_ALLOWED = &H2
        MOVEFILE_DELAY_UNTIL_REBOOT = &H4
        MOVEFILE_WRITE_THROUGH = &H8
    End Enum

#Region " IDisposable Support "
    ''' <summary>
    ''' Set at the end of Dispose(Boolean), so a later call skips the cleanup.
    ''' </summary>
    Private disposedValue As Boolean        ' To detect redundant calls
#End Region

    ''' <summary>
    ''' Shared by every FileTask instance, so only one MakeNestedDirs runs at a time in the process
    ''' and two tasks cannot both try to create the same parent folders. It is created without an
    ''' owner.
    ''' </summary>
    Private Shared FolderCreateLock As New Mutex(False)
    ''' <summary>
    ''' Returns True only when the server supplies a CRC32 for the current action path's file, and
    ''' writes CRCvalue only in that case. SFTP paths, servers that lack the Checksum extension, and
    ''' errors from the checksum request each raise a CRCFailure warning and return False.
    ''' </summary>
    Private Function CalculateCRCViaFtp(ByRef CRCvalue As Integer) As Boolean

        Dim LI As Integer
        Dim ftpStream As IO.Stream = Nothing
        Dim WeConnected As Boolean = False
        Dim bCRCFail As Boolean = False
        ' The result starts as False, so every early Exit Function reports failure.
        CalculateCRCViaFtp = False
        Try
            ' The LI token goes back to SPI_RoutinePop in Finally, so the routine stack is popped
            ' on every exit path.
            LI = SPIMsgManager.cSPI.SPI_RoutinePush("FileTask.CalculateCRCViaFtp", -2)
            Dim FtpPath As String = StripFtpRoot(FullPath(m_CurActionPath, False), m_CurActionPath.FtpProperties.HostName, m_CurActionPath.FtpProperties.FtpPathIsAbsolute)
            If Not ConnectToFtpSite(WeConnected) Then
                CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.Warning, SPICommonLib.SPICommon.EventCategory.CRCFailure, SPIMsgManager.SPI_Msg(389), Nothing)
                Exit Function
            End If

            If Not m_CurActionPath.FtpProperties.IsSftp Then
                Try
                    ' SupportedExtensions is a flag set, and And with Checksum tests only that
                    ' bit.
                    If (m_ftpClients(m_CurActionPath.IdxPath).SupportedExtensions And FtpExtensions.Checksum) Then
                        ' The server's reply must parse as a decimal Integer; any exception from
                        ' the request or the parse is caught below and handled as unsupported.
                        CRCvalue = Integer.Parse(m_ftpClients(m_CurActionPath.IdxPath).GetRemoteChecksum(FtpChecksumType.CRC32, FtpPath))
                    Else
                        bCRCFail = True
                    End If
                Catch ex As Exception
                    bCRCFail = True
                End Try
            Else
                ' SFTP connections never use the checksum route.
                bCRCFail = True
            End If

            If bCRCFail Then
                ' One message covers all three causes: SFTP, a missing extension, and a failed
                ' request or parse.
                CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.Warning, SPICommonLib.SPICommon.EventCategory.CRCFailure, "Ftp server does not support CRC calculation.", Nothing)
                Exit Function
            End If
            CalculateCRCViaFtp = True

        Catch e As Exception
            ' Unexpected errors are filed under CRCCalculation rather than CRCFailure, and the
            ' result stays False.
            CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.Warning, SPICommonLib.SPICommon.EventCategory.CRCCalculation, "", e)
        Finally
            If Not ftpStream Is Nothing Then
                ftpStream.Close()
            End If
            ' WeConnected is set by ConnectToFtpSite. Disconnect only when this call opened the
            ' connection.
            If WeConnected Then
                DisconnectFromFtpSite()
            End If

            SPIMsgManager.cSPI.SPI_RoutinePop(LI)
        End Try
    End Function

    ''' <summary>
    ''' Returns the names of the current FTP client's enabled extensions, separated by commas; for
    ''' example, with only Checksum enabled it returns "Checksum". It returns message 4203 when the
    ''' client is connected but has none enabled, and an empty string when the client is missing,
    ''' disconnected, or an error occurs.
    ''' </summary>
    Private Function GetEnabledExtensions() As String
        Dim sb As New StringBuilder()
        Try
            If Not m_ftpClients(m_CurActionPath.IdxPath) Is Nothing Then
                If Not m_ftpClients(m_CurActionPath.IdxPath).State = FtpState.Disconnected Then
                    ' GetValues lists every named member, composite All included. All is skipped
                    ' so it is not reported next to the single bits, and None always drops out
                    ' because (x And None) equals None.
                    Dim extensions As FtpExtensions() = CType(System.Enum.GetValues(GetType(FtpExtensions)), FtpExtensions())
                    For Each Features As FtpExtensions In extensions
                        'FtpExtensions.All = 2047 = 0x000007FF
                        If Features <> FtpExtensions.All AndAlso (m_ftpClients(m_CurActionPath.IdxPath).EnabledExtensions And Features) <> FtpExtensions.None Then sb.AppendFormat("{0},", Features.ToString())
                    Next
                    ' Removes the trailing comma left by the last AppendFormat.
                    If sb.Length <> 0 Then sb.Remove(sb.Length - 1, 1) Else sb.Append(SPIMsgManager.SPI_Msg(4203))
                End If
            End If
        Catch ex As Exception
        End Try
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' An exact match on All, None or ModernSuites returns that single name. Any other mask returns
    ''' the individual suites it contains, joined by "|". Errors are swallowed, so a failure gives
    ''' an empty or partial string.
    ''' </summary>
    Private Function GetTlsCipherSuites(ByVal AllowedTlsSuites As TlsCipherSuite) As String
        Dim sb As New StringBuilder()
        Try
            If CLng(AllowedTlsSuites) = TlsCipherSuite.All Then
                sb.AppendFormat("{0}", TlsCipherSuite.All.ToString)
            ElseIf AllowedTlsSuites = TlsCipherSuite.None Then
                sb.AppendFormat("{0}", TlsCipherSuite.None.ToString)
            ElseIf CLng(AllowedTlsSuites) = TlsCipherSuite.ModernSuites Then
                sb.AppendFormat("{0}", TlsCipherSuite.ModernSuites.ToString)
            Else
                Dim cipherSuites() As TlsCipherSuite = CType(System.Enum.GetValues(GetType(TlsCipherSuite)), TlsCipherSuite())
                For Each cipherSuite As TlsCipherSuite In cipherSuites
                    ' Composite members are left out of the loop because (Allowed And
                    ' ModernSuites) is non-zero as soon as any one modern suite is set, which
                    ' would list ModernSuites for a partial mask.
                    If CLng(cipherSuite) <> TlsCipherSuite.All AndAlso
                            cipherSuite <> TlsCipherSuite.None AndAlso
                            CLng(cipherSuite) <> TlsCipherSuite.ModernSuites AndAlso
                            (AllowedTlsSuites And cipherSuite) <> TlsCipherSuite.None Then sb.AppendFormat("{0}|", cipherSuite.ToString())
                Next
                If sb.Length <> 0 Then sb.Remove(sb.Length - 1, 1)
            End If

        Catch ex As Exception
        End Try
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' None and the raw value &amp;HFFFF each return one name. Otherwise only the Tls10, Tls11 and
    ''' Tls12 bits are listed, so Tls10 Or Tls12 gives "Tls10|Tls12", and a mask with none of these
    ''' three bits gives an empty string.
    ''' </summary>
    Private Function GetTlsProtocolList(ByVal AllowedTlsProtocols As TlsVersion) As String
        Dim sb As New StringBuilder()
        Try
            If AllowedTlsProtocols = TlsVersion.None Then
                sb.AppendFormat("{0}", TlsVersion.None.ToString)
            ElseIf Convert.ToInt32(AllowedTlsProtocols) = &HFFFF Then
                sb.AppendFormat("{0}", TlsVersion.All.ToString)
            Else
                ' The masked value is converted implicitly to Boolean, so any non-zero result
                ' counts as set.
                If (AllowedTlsProtocols And TlsVersion.Tls10) Then sb.AppendFormat("{0}|", TlsVersion.Tls10.ToString)
                If (AllowedTlsProtocols And TlsVersion.Tls11) Then sb.AppendFormat("{0}|", TlsVersion.Tls11.ToString)
                If (AllowedTlsProtocols And TlsVersion.Tls12) Then sb.AppendFormat("{0}|", TlsVersion.Tls12.ToString)
                If sb.Length <> 0 Then sb.Remove(sb.Length - 1, 1)
            End If
        Catch ex As Exception
        End Try
        Return sb.ToString()
    End Function

    'From the host pointer, find the client path index
    Private Function FindPathIdxForSftpClient(ByVal sFtpClient As Sftp) As Integer
        ' Returns the index of the array slot that holds this exact Sftp instance, or -1 when none
        ' does. Event handlers use this to find their action path.
        Dim i As Integer

        FindPathIdxForSftpClient = -1
        For i = 0 To m_sFtpClients.Length - 1
            If ReferenceEquals(sFtpClient, m_sFtpClients(i)) Then
                Return i
            End If
        Next i
    End Function

    'From the host pointer, find the client path index
    Private Function FindPathIdxForFtpClient(ByVal ftpClient As Ftp) As Integer
        ' Same lookup for Ftp clients; -1 makes callers log the host as "Unknown".
        Dim i As Integer

        FindPathIdxForFtpClient = -1
        For i = 0 To m_ftpClients.Length - 1
            If ReferenceEquals(ftpClient, m_ftpClients(i)) Then
                Return i
            End If
        Next i
    End Function

    Private Function StripFtpRoot(ByVal Path As String, ByVal HostName As String, ByVal PathIsAbsolute As Boolean) As String
        '***************************************************************************
        'Purpose: To Strip off the Ftp:// and hostname from the path
        'Inputs: Path - ActionPath or Full Path
        'Outputs: None
        'Assumptions: None
        'Dependencies: None
        'Effects: Returns Path that has been modified
        'Notes:
        '***************************************************************************
        Dim adjPath As String
        ' The prefix test ignores case, and Left returns the whole string when the path is shorter
        ' than six characters.
        If LCase(Left(Path, 6)) = "ftp://" Then
            adjPath = Mid(Path, 7)
        Else
            adjPath = Path
        End If

        If Not String.IsNullOrEmpty(HostName) AndAlso LCase(Left(adjPath, Len(HostName))) = LCase(HostName) Then
            If Len(adjPath) > Len(HostName) Then
                adjPath = Mid(adjPath, Len(HostName) + 1)
            Else
                ' Nothing follows the host, so the path becomes the server root.
                adjPath = "/"
            End If
        End If

        'Ftp server does not like "/" at the beginning
        If adjPath.StartsWith("/") OrElse adjPath.StartsWith("\") Then
            ' Relative paths lose their leading separator and absolute paths keep it; in both
            ' cases backslashes become forward slashes.
            If Not PathIsAbsolute Then
                adjPath = adjPath.Substring(1).Replace("\", "/")
            Else
                adjPath = adjPath.Replace("\", "/")
            End If
        Else
            adjPath = adjPath.Replace("\", "/")
        End If
        Return adjPath
    End Function
    ''' <summary>
    ''' Creates every missing folder between the deepest existing ancestor and the current action
    ''' path's target folder; for a file request the target is the file's parent. With
    ''' SourceTemplateRoot set, each new folder is passed the folder at the same place under that
    ''' root. Returns True when the folder already existed or every level was created.
    ''' </summary>
    Private Function MakeNestedDirs(Optional ByVal SourceTemplateRoot As String = "") As Boolean
        Dim LI As Integer
        Dim FolderPath As String = ""
        Dim Backslash As Integer
        Dim TopFolder As String = ""
        Dim DestinationRoot As String = ""
        Dim DestinationSubPath As String
        Dim WeConnected As Boolean = False
        MakeNestedDirs = False
        Try
            LI = SPIMsgManager.cSPI.SPI_RoutinePush("FileTask.MakeNestedDirs", -2)

            ' Get the mutex to control the folder create attempts.
            If Not FolderCreateLock.WaitOne() Then
                ' Leaving here still passes through Finally, which releases the mutex and pops the
                ' routine.
                Exit Function
            End If

            DestinationRoot = m_CurActionPath.RootPath
            ' The trailing backslash is removed so that the root's length can be compared with
            ' parent paths during the upward walk.
            DestinationRoot = SPIMsgManager.cSPI.SPI_NoBackslashAtEnd(DestinationRoot, "")
            TopFolder = FullPath(m_CurActionPath, True)

            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("MakeNestedDirs called for path {0}", TopFolder), True, True)

            If Not m_TaskRequest.IsFolder Then
                ' For a file, the file name is cut off: "D:\dest\a\b\x.txt" becomes
                ' "D:\dest\a\b\", and the next step trims it to "D:\dest\a\b".
                Dim BaseFilename As String = SPIMsgManager.cSPI.SPI_GetFileFromPath(TopFolder)
                TopFolder = TopFolder.Substring(0, TopFolder.Length - BaseFilename.Length)
            End If
            TopFolder = SPIMsgManager.cSPI.SPI_NoBackslashAtEnd(TopFolder, "")

            If m_CurActionPath.IsFTP Then
                ' The connection is opened before any existence check. Finally closes it only if
                ' this call opened it.
                If Not ConnectToFtpSite(WeConnected) Then
                    Call CreatePathEvent(m_CurActionPath, SPICommonLib.SPICommon.EventSeverity.Warning, SPICommonLib.SPICommon.EventCategory.CreateDirectory, SPIMsgManager.SPI_Msg(389), Nothing)
                    Exit Function
                End If
                TopFolder = StripFtpRoot(TopFolder, m_CurActionPath.FtpProperties.HostName, m_CurActionPath.FtpProperties.FtpPathIsAbsolute)
                ' FTP paths are switched to backslashes so the backslash-based splitting below
                ' works the same way as for local paths.
                TopFolder = TopFolder.Replace("/", "\")
                DestinationRoot = StripFtpRoot(DestinationRoot, m_CurActionPath.FtpProperties.HostName, m_CurActionPath.FtpProperties.FtpPathIsAbsolute).Replace("/", "\")
            End If

            If FolderExists(TopFolder) Then
                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Folder {0} already exists.", TopFolder), True, True)
                ' The folder already exists, so nothing is created. A folder request on an archive
                ' path is still recorded through ArchiveAddDir, and a failure there is only
                ' logged; the result stays True.
                If m_TaskRequest.IsFolder AndAlso CBool(m_CurActionPath.Flags And FileTaskRequest.ActionPathFlags.IsArchivePath) Then
                    If Not ArchiveAddDir(m_TaskRequest.ActionPaths(m_TaskRequest.SourcePathIdx), SyncCommonLib.SyncCommon.ArchInternalTypes.SupportFolder, TopFolder, False) Then
                        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Error creating B record for {0}", TopFolder), True, True)
                    End If
                End If

                MakeNestedDirs = True
                Exit Function
            Else ' The folder does not exist. -- see how much of the sub folders exist.
                FolderPath = TopFolder
                ' Walks upward one level per pass. For "D:\dest\a\b\c" under root "D:\dest" it
                ' checks "D:\dest\a\b", then "D:\dest\a", and so on, stopping at the first folder
                ' that exists.
                While True
                    FolderPath = SPIMsgManager.cSPI.SPI_GetDirFromPath(FolderPath, False)
                    If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Checking folder {0}", FolderPath), True, True)
                    If FolderExists(FolderPath) Then
                        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Folder {0} already exists.", FolderPath), True, True)
                        Exit While
                    End If

                    ' Existence is checked before length, so an existing root ends the walk
                    ' normally. Reaching the root's length without finding a folder logs "Root
                    ' path is missing" and returns False.
                    If Len(FolderPath) <= Len(DestinationRoot) Then
                        SPIMsgManager.cSPI.SPI_ErrAttach(0, "Root path is missing. ", True, False, 3)
                        Exit Function
                    End If
                End While

            End If
            ' Find the first folder that has to be created and start there.
            DestinationSubPath = Right(TopFolder, Len(TopFolder) - Len(FolderPath)).TrimStart("\"c)
            FolderPath = SPIMsgManager.cSPI.SPI_BackslashAtEnd(FolderPath, "\")

            ' A non-zero length counts as True. Each pass appends one segment: "b\" gives
            ' "D:\dest\a\b\", then "c", which has no backslash, gives "D:\dest\a\b\c\" and ends
            ' the loop.
            While Len(DestinationSubPath)
                ' Find the fist backslash.
                Backslash = InStr(DestinationSubPath, "\")

                ' Did we find one?
                If Backslash = 0 Then
                    FolderPath = FolderPath & DestinationSubPath & "\"
                    DestinationSubPath = ""
                Else
                    ' We found one
                    FolderPath = FolderPath & Left(DestinationSubPath, Backslash)
                    DestinationSubPath = Mid(DestinationSubPath, Backslash + 1)
                End If

                ' The shared error state is cleared before each create, so an error left by an
                ' earlier step is not taken for this one.
                SPIMsgManager.cSPI.SPI_ErrClear()
                Dim SourceFolder As String = ""
                If SourceTemplateRoot.Length Then
                    ' Mid skips the destination root, so with root "D:\dest", template "E:\src"
                    ' and FolderPath "D:\dest\a\b\", SourceFolder is "E:\src\a\b\".
                    SourceFolder = SourceTemplateRoot & Mid(FolderPath, Len(DestinationRoot) + 1)
                End If
                If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Creating folder {0}.", FolderPath), True, True)
                ' The first failure stops the loop, and folders created before it remain.
                If Not CreateFolder(FolderPath, SourceFolder) Then
                    Exit Function
                End If
            End While

            MakeNestedDirs = True
            Exit Function

        Catch ex As Exception
            ' The exception is attached to the error log and the result stays False.
            SPIMsgManager.cSPI.SPI_ErrAttach(0, "", True, False, -1, , , , ex)
        Finally
            ' WeConnected is set by ConnectToFtpSite. The connection is closed only when this call
            ' opened it, so a connection held by the caller stays open.
            If WeConnected Then
                DisconnectFromFtpSite()
            End If
            ' The mutex is released on the thread that acquired it, on every path, so a failure
            ' does not block other tasks' folder creation.
            FolderCreateLock.ReleaseMutex()
            SPIMsgManager.cSPI.SPI_RoutinePop(LI)
        End Try
    End Function
    ''' <summary>
    ''' Attaches the progress handler every time. The debug handlers are attached only if logging is
    ''' active at the moment of the call. Non-FTP paths are skipped, and the client at IdxPath must
    ''' already exist.
    ''' </summary>
    Private Sub RegisterForFtpEvents()
        ' register for events
        If Not m_CurActionPath.IsFTP Then Exit Sub

        Dim ftp As Ftp = m_ftpClients(m_CurActionPath.IdxPath)
        ' register for standard events
        AddHandler ftp.TransferProgress, New FtpTransferProgressEventHandler(AddressOf FtpClient_TransferProgress)

        ' register for debug events
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            AddHandler ftp.CommandSent, New FtpCommandSentEventHandler(AddressOf FtpClient_CommandSent)
            AddHandler ftp.ResponseRead, New FtpResponseReadEventHandler(AddressOf FtpClient_ResponseRead)
            AddHandler ftp.StateChanged, New FtpStateChangedEventHandler(AddressOf FtpClient_StateChanged)
            AddHandler ftp.TlsDebug, New FtpTlsDebugEventHandler(AddressOf FtpClient_TlsDebug)
        End If
        ftp = Nothing
    End Sub

    ''' <summary>
    ''' A new delegate to the same method on the same instance compares equal, so RemoveHandler
    ''' detaches the handler that was added. Debug handlers are removed only while logging is
    ''' active, mirroring RegisterForFtpEvents; removing a handler that was never added has no
    ''' effect.
    ''' </summary>
    Private Sub UnregisterFtpEvents(ByVal ftpClient As Ftp)

        Dim ftp As Ftp = ftpClient
        ' unregister standard events
        RemoveHandler ftp.TransferProgress, New FtpTransferProgressEventHandler(AddressOf FtpClient_TransferProgress)

        ' unregister debug events
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            RemoveHandler ftp.CommandSent, New FtpCommandSentEventHandler(AddressOf FtpClient_CommandSent)
            RemoveHandler ftp.ResponseRead, New FtpResponseReadEventHandler(AddressOf FtpClient_ResponseRead)
            RemoveHandler ftp.StateChanged, New FtpStateChangedEventHandler(AddressOf FtpClient_StateChanged)
            RemoveHandler ftp.TlsDebug, New FtpTlsDebugEventHandler(AddressOf FtpClient_TlsDebug)
        End If
        ftp = Nothing
    End Sub

    ''' <summary>
    ''' Writes each command with its host name to the log and records it in m_CommandInProcess
    ''' whether or not logging is active.
    ''' </summary>
    Private Sub FtpClient_CommandSent(ByVal sender As Object, ByVal e As FtpCommandSentEventArgs)

        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            Dim IdxPath As Integer
            Dim ftpProperties As SPIFtpProperties = Nothing
            IdxPath = FindPathIdxForFtpClient(CType(sender, Ftp))
            If IdxPath <> -1 Then ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            Dim LoggedCommand As String = e.Command
            ' PASS commands are logged as asterisks so the password is never written to the log;
            ' m_CommandInProcess still gets the original command.
            If LoggedCommand IsNot Nothing AndAlso LoggedCommand.StartsWith("PASS ", StringComparison.OrdinalIgnoreCase) Then LoggedCommand = "PASS ********"
            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host: {0}, Command Sent: {1}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), LoggedCommand), True, True)
        End If
        m_CommandInProcess = e.Command
    End Sub

    Private Sub FtpClient_ResponseRead(ByVal sender As Object, ByVal e As FtpResponseReadEventArgs)

        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            Dim IdxPath As Integer
            Dim ftpProperties As SPIFtpProperties = Nothing
            IdxPath = FindPathIdxForFtpClient(CType(sender, Ftp))
            If IdxPath <> -1 Then ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, Response Read: {1}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.Response), True, True)
        End If

        If m_CommandInProcess.ToLower = "feat" Then

        End If
    End Sub

    Private Sub FtpClient_StateChanged(ByVal sender As Object, ByVal e As FtpStateChangedEventArgs)

        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            Dim IdxPath As Integer
            Dim ftpProperties As SPIFtpProperties = Nothing
            IdxPath = FindPathIdxForFtpClient(CType(sender, Ftp))
            If IdxPath <> -1 Then ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, FTP Connection state changed from {1} to {2}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.OldState, e.NewState), True, True)
        End If
    End Sub

    Private Sub FtpClient_TlsDebug(ByVal sender As Object, ByVal e As FtpTlsDebugEventArgs)

        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            Dim IdxPath As Integer
            Dim ftpProperties As SPIFtpProperties = Nothing
            IdxPath = FindPathIdxForFtpClient(CType(sender, Ftp))
            If IdxPath <> -1 Then ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            ' Only the source, group and type of each TLS debug record are logged, not its data.
            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, Tls debug data: Source:{1}, Group{2}, Type{3}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.Source.ToString(), e.Group.ToString(), e.Type.ToString()), True, True)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the action path and the request up to date with this client's progress.
    ''' BytesTransferred is assigned, not added, so each event replaces the previous count. Progress
    ''' from a client that is not in the array is only logged.
    ''' </summary>
    Private Sub FtpClient_TransferProgress(ByVal sender As Object, ByVal e As FtpTransferProgressEventArgs)
        Dim actionpath As FileTaskRequest.ActionPath
        Dim IdxPath As Integer
        Dim ftpProperties As SPIFtpProperties = Nothing
        actionpath = Nothing
        IdxPath = FindPathIdxForFtpClient(CType(sender, Ftp))
        If IdxPath <> -1 Then
            ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            actionpath = m_TaskRequest.ActionPaths(IdxPath)
        End If
        If actionpath IsNot Nothing Then
            actionpath.BytesCopied = e.BytesTransferred
            m_TaskRequest.BytesCopied = e.BytesTransferred
        End If

        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, Transfer Progress: Bytes Transferred:{1}, Bytes since last event:{2}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.BytesTransferred, e.BytesSinceLastEvent), True, True)
        End If
    End Sub

    ''' <summary>
    ''' The IsFTP flag covers SFTP paths too. The SFTP client gets no TLS debug handler.
    ''' </summary>
    Private Sub RegisterForSFtpEvents()
        ' register for events
        If Not m_CurActionPath.IsFTP Then Exit Sub

        Dim sFtp As Sftp = m_sFtpClients(m_CurActionPath.IdxPath)

        ' register for standard events
        AddHandler sFtp.TransferProgress, New SftpTransferProgressEventHandler(AddressOf SFtpClient_TransferProgress)

        ' register for debug events
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            AddHandler sFtp.CommandSent, New SftpCommandSentEventHandler(AddressOf SFtpClient_CommandSent)
            AddHandler sFtp.ResponseRead, New SftpResponseReadEventHandler(AddressOf SFtpClient_ResponseRead)
            AddHandler sFtp.StateChanged, New SftpStateChangedEventHandler(AddressOf SFtpClient_StateChanged)
        End If
        sFtp = Nothing
    End Sub

    ''' <summary>
    ''' Removes what RegisterForSFtpEvents added; the debug handlers follow the same logging-state
    ''' rule as UnregisterFtpEvents.
    ''' </summary>
    Private Sub UnregistersFtpEvents(ByVal sFtpClient As Sftp)
        Dim sFtp As Sftp = sFtpClient
        ' unregister standard events
        RemoveHandler sFtp.TransferProgress, New SftpTransferProgressEventHandler(AddressOf SFtpClient_TransferProgress)

        ' unregister debug events
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            RemoveHandler sFtp.CommandSent, New SftpCommandSentEventHandler(AddressOf SFtpClient_CommandSent)
            RemoveHandler sFtp.ResponseRead, New SftpResponseReadEventHandler(AddressOf SFtpClient_ResponseRead)
            RemoveHandler sFtp.StateChanged, New SftpStateChangedEventHandler(AddressOf SFtpClient_StateChanged)
        End If
        sFtp = Nothing
    End Sub

    ''' <summary>
    ''' Logs the command with its host. Unlike the FTP handler, it does not update
    ''' m_CommandInProcess.
    ''' </summary>
    Private Sub SFtpClient_CommandSent(ByVal sender As Object, ByVal e As SftpCommandSentEventArgs)
        Dim IdxPath As Integer
        Dim ftpProperties As SPIFtpProperties = Nothing
        IdxPath = FindPathIdxForSftpClient(CType(sender, Sftp))
        If IdxPath <> -1 Then ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, Command Sent: {1}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.Command), True, True)
    End Sub

    Private Sub SFtpClient_ResponseRead(ByVal sender As Object, ByVal e As SftpResponseReadEventArgs)
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            Dim IdxPath As Integer
            Dim ftpProperties As SPIFtpProperties = Nothing
            IdxPath = FindPathIdxForSftpClient(CType(sender, Sftp))
            If IdxPath <> -1 Then ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, Response Read: {1}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.Response), True, True)
        End If
    End Sub

    Private Sub SFtpClient_StateChanged(ByVal sender As Object, ByVal e As SftpStateChangedEventArgs)
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
            Dim IdxPath As Integer
            Dim ftpProperties As SPIFtpProperties = Nothing
            IdxPath = FindPathIdxForSftpClient(CType(sender, Sftp))
            If IdxPath <> -1 Then ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, Sftp Connection state changed from {1} to {2}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.OldState, e.NewState), True, True)
        End If
    End Sub

    Private Sub SFtpClient_TransferProgress(ByVal sender As Object, ByVal e As SftpTransferProgressEventArgs)
        Dim actionpath As FileTaskRequest.ActionPath
        Dim IdxPath As Integer
        Dim ftpProperties As SPIFtpProperties = Nothing
        actionpath = Nothing
        IdxPath = FindPathIdxForSftpClient(CType(sender, Sftp))
        If IdxPath <> -1 Then
            ftpProperties = m_TaskRequest.ActionPaths(IdxPath).FtpProperties
            actionpath = m_TaskRequest.ActionPaths(IdxPath)
        End If
        If actionpath IsNot Nothing Then
            actionpath.BytesCopied = e.BytesTransferred
            m_TaskRequest.BytesCopied = e.BytesTransferred
        End If
        ' Also reports whether the transfer has finished.
        If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Host {0}, Transfer Progress: Bytes Transferred:{1}, Bytes since last event:{2}, Finished:{3}", IIf(ftpProperties Is Nothing, "Unknown", ftpProperties.HostName), e.BytesTransferred, e.BytesSinceLastEvent, IIf(e.Finished, "Yes", "No")), True, True)
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Does the managed cleanup, then tells the runtime that no finalizer call is needed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only disposing = True does any work. It closes the current path's stream, unregisters and
    ''' disposes each live client, disposes the agent set, clears references and releases
    ''' m_LockThreadTerm. A failure is logged and rethrown, which skips setting disposedValue, so a
    ''' later call runs the cleanup again.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Dim LI As Integer
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    LI = SPIMsgManager.cSPI.SPI_RoutinePush("FileTask.Dispose", -2)
                    m_FileTaskRequestComplete = Nothing
                    m_GetNextCallback = Nothing

                    ' Only the stream at the current action path's index is closed, so
                    ' m_CurActionPath must still be set when Dispose runs.
                    If m_ftpIOStreams IsNot Nothing AndAlso m_ftpIOStreams.Length <> 0 AndAlso m_ftpIOStreams(m_CurActionPath.IdxPath) IsNot Nothing Then
                        m_ftpIOStreams(m_CurActionPath.IdxPath).Close()
                        m_ftpIOStreams(m_CurActionPath.IdxPath).Dispose()
                        m_ftpIOStreams(m_CurActionPath.IdxPath) = Nothing
                    End If

                    If m_ftpClients IsNot Nothing AndAlso m_ftpClients.Length <> 0 Then
                        For I As Integer = 0 To m_ftpClients.Length - 1
                            ' Clients already in the Disposed state are skipped, so a client is
                            ' never unregistered or disposed twice.
                            If m_ftpClients(I) IsNot Nothing AndAlso
                                    m_ftpClients(I).State <> FtpState.Disposed Then
                                Call UnregisterFtpEvents(m_ftpClients(I))

                                m_ftpClients(I).Dispose()
                                m_ftpClients(I) = Nothing
                            End If
                        Next
                    End If

                    If m_sFtpClients IsNot Nothing AndAlso m_sFtpClients.Length <> 0 Then
                        For I As Integer = 0 To m_sFtpClients.Length - 1
                            If m_sFtpClients(I) IsNot Nothing AndAlso
                                    m_sFtpClients(I).State <> SftpState.Disposed Then
                                Call UnregistersFtpEvents(m_sFtpClients(I))

                                m_sFtpClients(I).Dispose()
                                m_sFtpClients(I) = Nothing
                            End If
                        Next
                    End If

                    If m_AgentSet IsNot Nothing Then
                        m_AgentSet.Dispose()
                        m_AgentSet = Nothing
                    End If

                    ' References are cleared after the clients are disposed; the release that
                    ' follows tells the main thread this task's cleanup is done.
                    SPIMsgManager.cSPI.ThreadLog = False
                    m_Thread = Nothing
                    m_CurActionPath = Nothing
                    m_GetNextCallback = Nothing
                    m_PrimaryAgentSet = Nothing
                    m_TaskRequest = Nothing
                    ' This is to signal the main thread that the file task object has completed its cleanup.
                    m_LockThreadTerm.ReleaseMutex()
                Catch ex As Exception
                    SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
                    Throw
                Finally
                    SPIMsgManager.cSPI.SPI_RoutinePop(LI)
                End Try
            End If
        End If
        Me.disposedValue = True
    End Sub

End Class
