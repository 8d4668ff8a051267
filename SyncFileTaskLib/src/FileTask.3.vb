Imports System.IO
Imports System.Threading
Imports System.Text.RegularExpressions

Imports Rebex.Net
Imports Rebex.Security.Certificates
Imports SpiAgentSetLib.AgentSetState
Imports SPICommonLib.SPICommon
Imports SPILicenseLib.SPICrypto
Imports SyncCommonLib.SyncCommon

Imports SyncAsyncMsgsLib.AsyncMsgs


Partial Public Class FileTask
    Implements IDisposable


#Region "----- Private Data Member Specifications -----"

    ''' <summary>
    ''' The TLS connection parameters for each of the specified Action Paths
    ''' </summary>
    Private m_TlsParameters() As TlsParameters


#End Region


#Region "----- Private Properties and Methods -----"

    ''' <summary>
    ''' Build a name to be used for the archived file
    ''' </summary>
    ''' <param name="FileName">Original name of the file</param>
    ''' <param name="Version">Version level of the file being archived</param>
    ''' <param name="ArchiveCode">Archive code that identifies the type of archived copy</param>
    Private Function ArchiveBuildName(FileName As String, Version As Int32,
                                      ArchiveCode As ArchInternalTypes) As String

        Dim buff As String
        ' Stays empty when ArchiveCode matches none of the cases below.
        Dim wkStr As String = ""

        'Identify an ID character to be used in the Archive File Name to 
        'distinguish between the types of Archive action
        Select Case ArchiveCode
            Case ArchInternalTypes.ArchFile
                wkStr = "F"
            Case ArchInternalTypes.ArchAsIs
                wkStr = "A"
            Case ArchInternalTypes.ArchDeleted
                wkStr = "D"
            Case ArchInternalTypes.ArchCopied
                wkStr = "C"
            Case ArchInternalTypes.ArchBefore
                wkStr = "B"
            Case ArchInternalTypes.ArchRestored
                wkStr = "R"
            Case ArchInternalTypes.ArchPreExec
                wkStr = "P"
        End Select

        ' Example: FileName "report.txt", Version 7, ArchDeleted gives "report.txt~0007D.~~A".
        ' D4 pads to at least four digits, so 12345 stays five digits. An unmatched
        ' ArchiveCode adds no letter: "report.txt~0007.~~A".
        buff = String.Format("{0}~{1:D4}{2}.~~A", FileName, Version, wkStr)
        Return buff

    End Function


    ''' <summary>
    ''' Make the fully qualified path for the specified file
    ''' </summary>
    ''' <param name="ActnPath">ActionPath object that identifies the new file path</param>
    Private Function FullPath(ActnPath As FileTaskRequest.ActionPath, _
                              Optional UseSourceFileName As Boolean = False) As String
        ' The flag is inverted before passing, so the default False passes True.
        Return m_TaskRequest.FullPath(ActnPath.IdxPath, Not UseSourceFileName)
    End Function


    ''' <summary>
    ''' Establish an FTP connection to the FTP Server 
    ''' </summary>
    ''' <remarks>
    ''' This routine must not leave an error trap active when it exits
    ''' </remarks>
    Private Function ConnectToFtpSite(Optional ByRef WeConnected As Boolean = False) As Boolean

        Const cstrProcName As String = "FileTask.ConnectToFtpSite"
        Dim FSE As Integer
        Dim Props As SPIFtpProperties = Nothing             'Get pointer to the Ftp Properties for passive/active
        Dim FProxy As FtpProxy
        Dim WProxy As Proxy

        Dim BOOL_RTN As Boolean = False

        Try
            ' Pushed inside the Try so the Finally pops it on every exit, including Exit
            ' Function and Return. This keeps the routine stack balanced as the remarks
            ' require.
            FSE = cSPI.SPI_RoutinePush(cstrProcName)

            'Make sure we are pointing to the Action Path that describes the source archive
            If (m_CurActionPath Is Nothing) OrElse (String.IsNullOrEmpty(m_CurActionPath.FtpProperties.HostName)) Then
                CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.FtpConnection,
                                 SPI_Msg(4201))
                ' Exit Function inside the Try still runs the Finally pop and returns False.
                ' OrElse keeps FtpProperties from being read when m_CurActionPath is Nothing;
                ' in that case the event is raised against a Nothing path.
                Exit Function
            End If

            Props = m_CurActionPath.FtpProperties
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(String.Format("Establishing {0} connection to server {1}",
                                                     Props.FtpConnectionType.ToString(), Props.HostName),
                                       , , True)
                If Not Props.IsSftp Then
                    cSPI.cSPILog.InsertMsg(String.Format("..... Port:{0}, Passive:{1}, Security:{2}, Suites:{3}, Versions:{4}, ClearChannelCmds:{5} ",
                                                         Props.PortNumber, Props.UsePassive, _
                                                         Props.FtpSecurityType.ToString(),
                                                         GetTlsCipherSuites(Props.AllowedTlsCipherSuites), _
                                                         GetTlsProtocolList(Props.AllowedTlsProtocols), _
                                                         IIf(Props.UseClearChannelCmds, "Yes", "No")), , , True)
                Else
                    cSPI.cSPILog.InsertMsg(String.Format("..... Port:{0} ", Props.PortNumber), , , True)
                End If
                ' ProxyUserName is logged as stored, before TranslateFrom.
                cSPI.cSPILog.InsertMsg(String.Format("..... ProxyType:{0}, ProxyHost:{1}, ProxyPort:{2}, ProxyUserName:{3}",
                                                     Props.ProxyType.ToString(), Props.ProxyHostName,
                                                     Props.ProxyPortNumber, Props.ProxyUserName),
                                       , , True)
            End If

            'Define the variables needed to establish an Ftp Login
            If Not Props.IsSftp Then
                ' FTP Protocol process
                If (m_ftpClients Is Nothing) OrElse (m_ftpClients.Length = 0) Then
                    ' The client arrays are sized once, from ActionPaths at the first connect,
                    ' and indexed by IdxPath. If ActionPaths grows later, a higher IdxPath
                    ' falls outside the array and the call ends in the Catch below.
                    ReDim m_ftpClients(m_TaskRequest.ActionPaths.Length - 1)
                End If

                ' A missing or Disconnected client is replaced by a new instance, so the
                ' connect below runs on a fresh Ftp object with no proxy, TLS settings or
                ' event handlers from an earlier session. Only LoggedIn reuses the existing
                ' object.
                If (m_ftpClients(m_CurActionPath.IdxPath) Is Nothing) OrElse
                   (m_ftpClients(m_CurActionPath.IdxPath).State = FtpState.Disconnected) Then
                    If m_ftpClients(m_CurActionPath.IdxPath) IsNot Nothing Then
                        UnregisterFtpEvents(m_ftpClients(m_CurActionPath.IdxPath))
                        m_ftpClients(m_CurActionPath.IdxPath).Dispose()
                    End If
                    m_ftpClients(m_CurActionPath.IdxPath) = New Ftp()

                Else
                    Select Case m_ftpClients(m_CurActionPath.IdxPath).State
                        Case FtpState.LoggedIn
                            ' Reuses the logged-in session and leaves WeConnected False, so
                            ' callers that disconnect only when WeConnected is True will not
                            ' close a session opened elsewhere.
                            Return True

                        Case FtpState.Disconnected
                            'We will establish a new Connection
                        Case Else
                            'We should never get here...
                            CreatePathEvent(m_CurActionPath, _
                                            EventSeverity.Fatal, EventCategory.FtpConnection, _
                                            String.Format(SPI_Msg(4324), _
                                                          m_ftpClients(m_CurActionPath.IdxPath).State))
                            ' Any other state, such as connected but not logged in, returns
                            ' False without disconnecting or replacing the client.
                            Exit Function
                    End Select
                End If

                If Props.ProxyType <> FtpProxyType.None Then
                    ' Then Ftp proxy has been specified, set it up before the connect below.
                    FProxy = New FtpProxy()

                    With FProxy
                        If String.IsNullOrEmpty(Props.ProxyHostName) Then
                            ' Goes to the Catch below, which records the event and tears down
                            ' the half-built client.
                            Throw New Exception(String.Format(SPI_Msg(4202), Props.HostName))
                        End If

                        .Host = Props.ProxyHostName
                        .Port = Props.ProxyPortNumber
                        .ProxyType = Props.ProxyType
                        ' Proxy credentials are stored encoded. Selector 1 is used for user
                        ' names and 2 for passwords, the same as for the server login.
                        .UserName = Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.ProxyUserName, 1)
                        .Password = Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.ProxyPassword, 2)
                    End With

                    m_ftpClients(m_CurActionPath.IdxPath).Proxy = FProxy

                End If

                'Indicate whether we are using Passive or Active FTP
                m_ftpClients(m_CurActionPath.IdxPath).Passive = Props.UsePassive

                If (m_TlsParameters Is Nothing) OrElse (m_TlsParameters.Length = 0) Then
                    ' An element is filled only when FtpSecurityType is not None. Otherwise it
                    ' stays Nothing and Connect receives that Nothing.
                    ReDim m_TlsParameters(m_TaskRequest.ActionPaths.Length - 1)
                End If

                ' Enable RebexTLS debugging logging to be written to same destination as of FlexSyncPro
                m_ftpClients(m_CurActionPath.IdxPath).TlsDebugLevel = _
                    CType(IIf(cSPI.cSPILog.LogIsActive, TlsDebugLevel.Verbose, TlsDebugLevel.None), _
                          Rebex.Net.TlsDebugLevel)

                'Check whether we need to establish a Secure FTP session
                If Props.FtpSecurityType <> Rebex.Net.FtpSecurity.None Then

                    ' A new TlsParameters is built on every connect. CommonName is the
                    ' configured server host name, not the proxy host.
                    m_TlsParameters(m_CurActionPath.IdxPath) = New Rebex.Net.TlsParameters()
                    With m_TlsParameters(m_CurActionPath.IdxPath)
                        .AllowedSuites = Props.AllowedTlsCipherSuites
                        .CommonName = Props.HostName
                        .Version = Props.AllowedTlsProtocols
                        ' the following Rebex code will disconnect the calling thread when ALWAYS is called once,
                        ' hence we need to ALWAYS create a new instance of this each time Rebex .Connect is called.
                        .CertificateVerifier = New RebexCertificateVerifier(cSPI)
                    End With
                End If

                ' Register Rebex FTP message capture
                RegisterForFtpEvents()

                'Establish an FTP session with the target server
                m_ftpClients(m_CurActionPath.IdxPath).Connect(Props.HostName,
                                                              Props.PortNumber,
                                                              m_TlsParameters(m_CurActionPath.IdxPath),
                                                              Props.FtpSecurityType)
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("Connection to {0} has been established.",
                                                         Props.HostName), , , True)
                    cSPI.cSPILog.InsertMsg(String.Format("     Enabled extensions: {0}",
                                                         GetEnabledExtensions()),
                                           , , True)
                End If

                'Log into the Host server and start an FTP Session
                m_ftpClients(m_CurActionPath.IdxPath).Login(Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.UserName, 1),
                                                            Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.UserPassword, 2))
                'So the routine that called us knows we logged in
                WeConnected = True
            Else
                ' SFtp Protocol here
                If (m_sFtpClients Is Nothing) OrElse (m_sFtpClients.Length = 0) Then
                    ReDim m_sFtpClients(m_TaskRequest.ActionPaths.Length - 1)
                End If

                If (m_sFtpClients(m_CurActionPath.IdxPath) Is Nothing) OrElse
                   (m_sFtpClients(m_CurActionPath.IdxPath).State = SftpState.Disconnected) Then
                    If m_sFtpClients(m_CurActionPath.IdxPath) IsNot Nothing Then
                        UnregistersFtpEvents(m_sFtpClients(m_CurActionPath.IdxPath))
                        m_sFtpClients(m_CurActionPath.IdxPath).Dispose()
                    End If
                    m_sFtpClients(m_CurActionPath.IdxPath) = New Sftp()

                Else
                    Select Case m_sFtpClients(m_CurActionPath.IdxPath).State
                        Case SftpState.Connected
                            ' As for FTP, a Connected session is reused and WeConnected stays
                            ' False, so the caller leaves it open.
                            Return True

                        ' For these states the existing Sftp instance is kept and connected
                        ' again, not replaced.
                        Case SftpState.Disconnected, SftpState.SubsystemActive, _
                            SftpState.Connecting       'Rebex specifics: Connecting shouldn't occur, but anyway
                            'We will establish a new Connection

                        Case Else
                            'We should never get here...
                            CreatePathEvent(m_CurActionPath, _
                                            EventSeverity.Fatal, EventCategory.SftpConnection, _
                                            String.Format(SPI_Msg(4324), _
                                                          m_sFtpClients(m_CurActionPath.IdxPath).State))
                            Exit Function
                    End Select
                End If

                ' Obtain connection to SFtp host ...
                If m_sFtpClients(m_CurActionPath.IdxPath).State <> Rebex.Net.SftpState.Connected Then
                    ' Then create proxy if one is to be used ...

                    If Props.ProxyType <> FtpProxyType.None Then
                        ' Then Ftp proxy has been specified, set it up before the connect below.
                        WProxy = New Proxy()

                        With WProxy
                            If String.IsNullOrEmpty(Props.ProxyHostName) Then
                                Throw New Exception(String.Format(SPI_Msg(4202), Props.HostName))
                            End If

                            .Host = Props.ProxyHostName
                            .Port = Props.ProxyPortNumber
                            .ProxyType = Props.ProxyType
                            .UserName = Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.ProxyUserName, 1)
                            .Password = Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.ProxyPassword, 2)
                        End With

                        m_sFtpClients(m_CurActionPath.IdxPath).Proxy = WProxy

                    End If

                    ' Connecting to and/or through SFtp is straight forward for SSH device ...
                    RegisterForSFtpEvents()
                    ' WeConnected is set only after both Connect and Login succeed. If either
                    ' throws, the Catch closes the client and WeConnected stays False.
                    m_sFtpClients(m_CurActionPath.IdxPath).Connect(Props.HostName,
                                                                  Props.PortNumber)

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Connection to {0} has been established.",
                                                             Props.HostName), , , True)
                    End If

                    ' ... except for login ... Sftp's login is same as that of Ftp.Login:
                    m_sFtpClients(m_CurActionPath.IdxPath).Login(Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.UserName, 1),
                                                                Symmetric.TranslateFrom(m_CurActionPath.FtpProperties.UserPassword, 2))

                    ' So the routine that called us knows we logged in
                    WeConnected = True

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Login to {0} has completed.",
                                                             Props.HostName), , , True)
                    End If
                End If
            End If

            'All done establishing the connection
            BOOL_RTN = True

        Catch ex As Exception
            ' Every failure here is recorded under FtpConnection, SFTP included. The current
            ' path's client is then disconnected, disposed and cleared, so the next call
            ' starts with a new one.
            CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.FtpConnection, , ex)
            Call DisconnectFromFtpSite()

        Finally
            cSPI.SPI_RoutinePop(FSE)
        End Try

        Return BOOL_RTN

    End Function



    ''' <summary>
    ''' Close the FTP connection to the server
    ''' </summary>
    Private Function DisconnectFromFtpSite() As Boolean

        Const cstrProcName As String = "FileTask.DisconnectFromFtpSite"
        Dim FSE As Integer

        DisconnectFromFtpSite = False

        Try
            FSE = cSPI.SPI_RoutinePush(cstrProcName)

            'First see if there is an active FTP Connection
            '------------------------------------------------
            If Not m_ftpClients Is Nothing AndAlso Not m_ftpClients(m_CurActionPath.IdxPath) Is Nothing Then
                m_ftpClients(m_CurActionPath.IdxPath).Disconnect()
                UnregisterFtpEvents(m_ftpClients(m_CurActionPath.IdxPath))
                m_ftpClients(m_CurActionPath.IdxPath).Dispose()
                ' Clearing the slot makes the next ConnectToFtpSite create a new client
                ' instead of reusing a disposed one.
                m_ftpClients(m_CurActionPath.IdxPath) = Nothing

            ElseIf Not m_sFtpClients Is Nothing AndAlso Not m_sFtpClients(m_CurActionPath.IdxPath) Is Nothing Then
                m_sFtpClients(m_CurActionPath.IdxPath).Disconnect()
                UnregistersFtpEvents(m_sFtpClients(m_CurActionPath.IdxPath))
                m_sFtpClients(m_CurActionPath.IdxPath).Dispose()
                m_sFtpClients(m_CurActionPath.IdxPath) = Nothing
            End If

            ' True whenever no exception was raised, including when neither array held a
            ' client for this path.
            DisconnectFromFtpSite = True

        Catch ex As Exception
            CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.UnknownCategory, "", ex)

        Finally
            cSPI.SPI_RoutinePop(FSE)
        End Try

    End Function


    ''' <summary>
    ''' Create the specified folder on an FTP site
    ''' </summary>
    ''' <param name="FolderPath">Name of the folder to be created</param>
    ''' <returns>
    ''' True - folder was created successfully
    ''' False - folder creation failed
    ''' </returns>
    ''' <remarks>
    ''' If the folder already exists this routine will silently eat the Error Response and
    ''' report a successful creation
    ''' </remarks>
    Private Function CreateFolderViaFtp(FolderPath As String) As Boolean

        Const cstrProcName As String = "FileTask.CreateFolderViaFtp"
        Dim fse As Integer
        Dim fldr As String
        Dim WeConnected As Boolean = False

        CreateFolderViaFtp = False

        Try
            fse = cSPI.SPI_RoutinePush(cstrProcName)

            ' An empty FolderPath falls back to the current action path's full path, built
            ' with UseSourceFileName False.
            If (String.IsNullOrEmpty(FolderPath)) Then
                fldr = StripFtpRoot(FullPath(m_CurActionPath), _
                                    m_CurActionPath.FtpProperties.HostName, _
                                    m_CurActionPath.FtpProperties.FtpPathIsAbsolute)
            Else
                fldr = StripFtpRoot(FolderPath, _
                                    m_CurActionPath.FtpProperties.HostName, _
                                    m_CurActionPath.FtpProperties.FtpPathIsAbsolute)
            End If

            'The following command does an implied Logon
            If Not ConnectToFtpSite(WeConnected) Then
                CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.FtpConnection, _
                                SPI_Msg(389), Nothing)
                Exit Function
            End If

            If Not m_CurActionPath.FtpProperties.IsSftp Then
                'Ftp process
                m_ftpClients(m_CurActionPath.IdxPath).CreateDirectory(fldr)
            Else
                'Sftp Process
                m_sFtpClients(m_CurActionPath.IdxPath).CreateDirectory(fldr)
            End If

            'Everything has worked
            CreateFolderViaFtp = True

        Catch ex As SftpException
            'It's probable that the Folder Already Exists; an SFTP version 3 server reports it only as "Failure"
            If ex.Message.ToLower().Contains("already exists") OrElse
               ex.Message.ToLower().Contains("file exists") OrElse
               m_sFtpClients(m_CurActionPath.IdxPath).DirectoryExists(fldr) Then
                CreateFolderViaFtp = True
            Else
                CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.InitializingDirectory,
                                "", ex)
            End If

        Catch ex As FtpException
            'It's probable that the Folder Already Exists
            If (ex.Response IsNot Nothing AndAlso ex.Response.Code = 521) OrElse
               ex.Message.ToLower().Contains("already exists") OrElse
               ex.Message.ToLower().Contains("file exists") Then

                ' Reply code 521 or either message phrase is taken to mean the folder already
                ' exists. This is reported as success with no event. The message is lowercased
                ' first, so the match ignores case.
                CreateFolderViaFtp = True

            Else
                'Fell through, we have an Error here
                CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.InitializingDirectory,
                                "", ex)
            End If

        Catch ex As Exception
            'Fell through, we have an Error here
            CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.InitializingDirectory,
                            "", ex)

        Finally
            'Log out if the folder is remote
            If WeConnected Then
                Call DisconnectFromFtpSite()
            End If

            cSPI.SPI_RoutinePop(fse)        'Pop the error stack
        End Try

        ' After a failed connect, Exit Function returns False once the Finally has run.
        Return CreateFolderViaFtp

    End Function


    ''' <summary>
    ''' Determine if the specified file exists on an FTP site
    ''' </summary>
    ''' <param name="filePath">Full path of the file to be checked</param>
    ''' <returns>Boolean True - the file exists
    '''          Boolean False - the file does not exist</returns>
    ''' <remarks>
    ''' This routine MUST be called when the FileTask was requested to connect to an Ftp site
    ''' </remarks>
    Private Function FileExistsViaFtp(FilePath As String) As Boolean

        Const cstrProcName As String = "FileTask.FileExistsViaFtp"
        Dim FSE As Integer
        Dim fpath As String = ""
        Dim WeConnected As Boolean = False

        FileExistsViaFtp = False

        Try
            FSE = cSPI.SPI_RoutinePush(cstrProcName)

            'see if the file is in a folder on an Ftp site
            fpath = StripFtpRoot(FilePath, m_CurActionPath.FtpProperties.HostName,
                                  m_CurActionPath.FtpProperties.FtpPathIsAbsolute)

            ' A failed connect and a lookup error both return False, the same as a missing
            ' file. Only the recorded event tells them apart.
            If Not ConnectToFtpSite(WeConnected) Then
                CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.FileLookup,
                                SPI_Msg(389), Nothing)
                Exit Function
            End If

            If Not m_CurActionPath.FtpProperties.IsSftp Then
                'Ftp process
                FileExistsViaFtp = m_ftpClients(m_CurActionPath.IdxPath).FileExists(fpath)
            Else
                'Sftp process
                FileExistsViaFtp = m_sFtpClients(m_CurActionPath.IdxPath).FileExists(fpath)
            End If

        Catch ex As Exception
            'Fell through, we have an Error here
            CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.InitializingDirectory, "", ex)

        Finally
            'Log out if the folder is remote
            If WeConnected Then
                Call DisconnectFromFtpSite()
            End If
            cSPI.SPI_RoutinePop(FSE)
        End Try

        'Return whether the file exists
        Return FileExistsViaFtp

    End Function


    ''' <summary>
    ''' Determine if the specified folder exists on an FTP site
    ''' </summary>
    ''' <param name="FolderPath">Full path of the folder to be checked</param>
    ''' <returns>Boolean True - the folder exists
    ''' Boolean False - the folder does not exist</returns>
    ''' <remarks>
    ''' This routine MUST be called when the FileTask was requested to connect to an Ftp site
    ''' </remarks>
    Private Function FolderExistsViaFtp(FolderPath As String) As Boolean

        Const cstrProcName As String = "FileTask.FolderExistsViaFtp"

        Dim FSE As Integer
        Dim fold As String
        Dim WeConnected As Boolean = False

        FolderExistsViaFtp = False

        Try
            FSE = cSPI.SPI_RoutinePush(cstrProcName)

            'see if the folder exists on an Ftp site
            fold = StripFtpRoot(FolderPath, _
                                   m_CurActionPath.FtpProperties.HostName,
                                   m_CurActionPath.FtpProperties.FtpPathIsAbsolute)
            If Not ConnectToFtpSite(WeConnected) Then
                CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.FileLookup,
                                SPI_Msg(389), Nothing)
                Exit Function
            End If

            ' An empty path after StripFtpRoot is reported as existing without asking the
            ' server. The session has already been opened above.
            If String.IsNullOrEmpty(fold) Then
                FolderExistsViaFtp = True
            ElseIf Not m_CurActionPath.FtpProperties.IsSftp Then
                'Ftp process
                FolderExistsViaFtp = m_ftpClients(m_CurActionPath.IdxPath).DirectoryExists(fold)
            Else
                'Sftp process
                FolderExistsViaFtp = m_sFtpClients(m_CurActionPath.IdxPath).DirectoryExists(fold)
            End If

        Catch ex As Exception
            'Fell through, we have an Error here
            CreatePathEvent(m_CurActionPath, EventSeverity.Fatal, EventCategory.InitializingDirectory,
                            "", ex)

        Finally
            'Disconnect from the Ftp site if we connected
            If WeConnected Then
                Call DisconnectFromFtpSite()
            End If

            cSPI.SPI_RoutinePop(FSE)        'Done with the error stack this routine pushed
        End Try

        'Return whether the folder exists
        Return FolderExistsViaFtp

    End Function

#End Region

End Class
