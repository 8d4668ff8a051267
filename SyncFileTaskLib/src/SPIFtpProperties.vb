Imports System.IO
Imports SPICommonLib

''' <summary>
''' Plain holder for FTP or SFTP connection, TLS and proxy settings; setters store values without
''' validation, and ToString renders a log summary that reports passwords only as present or absent.
''' </summary>
Public Class SPIFtpProperties
    Const ModuleName As String = "SPIFtp"

    ''' <summary>
    ''' Explicit values 1 and 2 leave zero unused, so an uninitialised conversion from an integer
    ''' would match neither member.
    ''' </summary>
    Public Enum ConnectionType
        FTP = 1
        SFTP = 2
    End Enum

    Private m_FtpType As ConnectionType = ConnectionType.FTP
    Private m_HostName As String = ""
    ''' <summary>
    ''' Stays 21 when FtpConnectionType is switched to SFTP; callers must set PortNumber themselves.
    ''' </summary>
    Private m_FtpPort As Integer = 21   ' Standard ftp port
    Private m_UserName As String = ""
    Private m_UserPassword As String = ""
    Private m_UsePassive As Boolean = True

    Private m_FTPSecurityType As Rebex.Net.FtpSecurity = Rebex.Net.FtpSecurity.Unsecure
    Private m_UseClearChannelCmds As Boolean = False

    ''' <summary>
    ''' Initial cipher-suite mask comes from a numeric literal cast to the enum, not from named
    ''' members.
    ''' </summary>
    Private m_AllowedTlsSuites As Rebex.Net.TlsCipherSuite = CType(15001156L, Rebex.Net.TlsCipherSuite)
    ''' <summary>
    ''' Both versions are combined with Or into one flags value.
    ''' </summary>
    Private m_AllowedTlsProtocols As Rebex.Net.TlsVersion = Rebex.Net.TlsVersion.SSL30 Or Rebex.Net.TlsVersion.TLS10

    Private m_ProxyType As Rebex.Net.FtpProxyType = Rebex.Net.FtpProxyType.None
    Private m_ProxyHostName As String = ""
    ''' <summary>
    ''' Zero port and empty proxy fields go with the default ProxyType of None.
    ''' </summary>
    Private m_ProxyPort As Integer = 0
    Private m_ProxyUserName As String = ""
    Private m_ProxyPassword As String = ""
    Private m_ProxyBypass As String = ""

    ''' <summary>
    ''' Exposed under the name CanSetModTime rather than a name matching the field.
    ''' </summary>
    Private m_SupportsMFMT As Boolean = True    ' Does the ftp server support the MFMT FTP command
    Private m_UseTempFolder As Boolean = False
    Private m_FtpPathIsAbsolute As Boolean = False  ' When true, the folder name is an absolute path on the server, otherwise the path will be relative to the login directory. 

    Property FtpConnectionType() As ConnectionType
        Get
            Return m_FtpType
        End Get
        Set(ByVal NewVal As ConnectionType)
            m_FtpType = NewVal
        End Set
    End Property

    ''' <summary>
    ''' Derived on each read with no field of its own; true only when the connection type is SFTP.
    ''' </summary>
    Readonly Property IsSftp() As Boolean
        Get
            Return m_FtpType = ConnectionType.SFTP
        End Get
    End Property

    Property HostName() As String
        Get
            Return m_HostName
        End Get
        Set(ByVal NewVal As String)
            m_HostName = NewVal
        End Set
    End Property

    Property PortNumber() As Integer
        Get
            Return m_FtpPort
        End Get
        Set(ByVal NewVal As Integer)
            ' Any integer is accepted, including zero or negatives.
            m_FtpPort = NewVal
        End Set
    End Property

    Property UserName() As String
        Get
            Return m_UserName
        End Get
        Set(ByVal NewVal As String)
            m_UserName = NewVal
        End Set
    End Property

    Property UserPassword() As String
        Get
            Return m_UserPassword
        End Get
        Set(ByVal NewVal As String)
            m_UserPassword = NewVal
        End Set
    End Property

    Property UsePassive() As Boolean
        Get
            Return m_UsePassive
        End Get
        Set(ByVal NewVal As Boolean)
            m_UsePassive = NewVal
        End Set
    End Property

    Property FtpSecurityType() As Rebex.Net.FtpSecurity
        Get
            Return m_FTPSecurityType
        End Get
        Set(ByVal NewVal As Rebex.Net.FtpSecurity)
            m_FTPSecurityType = NewVal
        End Set
    End Property
    Property UseClearChannelCmds() As Boolean
        Get
            Return m_UseClearChannelCmds
        End Get
        Set(ByVal NewVal As Boolean)
            m_UseClearChannelCmds = NewVal
        End Set
    End Property

    Property AllowedTlsCipherSuites() As Rebex.Net.TlsCipherSuite
        Get
            Return m_AllowedTlsSuites
        End Get
        Set(ByVal NewVal As Rebex.Net.TlsCipherSuite)
            m_AllowedTlsSuites = NewVal
        End Set
    End Property

    Property AllowedTlsProtocols() As Rebex.Net.TlsVersion
        Get
            Return m_AllowedTlsProtocols
        End Get
        Set(ByVal NewVal As Rebex.Net.TlsVersion)
            m_AllowedTlsProtocols = NewVal
        End Set
    End Property

    Property ProxyType() As Rebex.Net.FtpProxyType
        Get
            Return m_ProxyType
        End Get
        Set(ByVal NewVal As Rebex.Net.FtpProxyType)
            m_ProxyType = NewVal
        End Set
    End Property

    Property ProxyHostName() As String
        Get
            Return m_ProxyHostName
        End Get
        Set(ByVal NewVal As String)
            m_ProxyHostName = NewVal
        End Set
    End Property

    Property ProxyPortNumber() As Integer
        Get
            Return m_ProxyPort
        End Get
        Set(ByVal NewVal As Integer)
            m_ProxyPort = NewVal
        End Set
    End Property

    Property ProxyUserName() As String
        Get
            Return m_ProxyUserName
        End Get
        Set(ByVal NewVal As String)
            m_ProxyUserName = NewVal
        End Set
    End Property

    Property ProxyPassword() As String
        Get
            Return m_ProxyPassword
        End Get
        Set(ByVal NewVal As String)
            m_ProxyPassword = NewVal
        End Set
    End Property

    Property ProxyBypass() As String
        Get
            Return m_ProxyBypass
        End Get
        Set(ByVal NewVal As String)
            m_ProxyBypass = NewVal
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the MFMT flag that ToString reports as CanSetModTime.
    ''' </summary>
    Property CanSetModTime() As Boolean
        Get
            Return m_SupportsMFMT
        End Get
        Set(ByVal NewVal As Boolean)
            m_SupportsMFMT = NewVal
        End Set
    End Property

    Property UseTempFolder() As Boolean
        Get
            Return m_UseTempFolder
        End Get
        Set(ByVal NewVal As Boolean)
            m_UseTempFolder = NewVal
        End Set
    End Property

    ''' <summary>
    ''' When true, the folder name is an absolute path on the server, otherwise the path will be relative to the login directory. 
    ''' </summary>
    Property FtpPathIsAbsolute() As Boolean
        Get
            Return m_FtpPathIsAbsolute
        End Get
        Set(ByVal NewVal As Boolean)
            m_FtpPathIsAbsolute = NewVal
        End Set
    End Property

    ''' <summary>
    ''' Same as ToString(0): a summary with no leading indentation.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ToString(0)
    End Function
    ''' <summary>
    ''' Builds three lines, each continuation starting with the indent plus seven spaces to line up
    ''' under the text after "SPIFtp ". For example, Indent 2 gives "  SPIFtp HostName=..." and the
    ''' next lines begin with nine spaces.
    ''' </summary>
    Public Overloads Function ToString(ByVal Indent As Integer) As String
        Dim sIndent As String = ""
        ' Zero or negative Indent leaves sIndent empty rather than failing in the String
        ' constructor.
        If Indent > 0 Then sIndent = New String(" "c, Indent)

        ' 1024 is only an initial capacity; the builder grows if long host or proxy strings exceed
        ' it.
        Dim sb As New System.Text.StringBuilder(1024)
        With sb
            .Append(sIndent + "SPIFtp ")
            .Append("HostName=")
            .Append(HostName)
            .Append(", PortNumber=")
            .Append(PortNumber.ToString)
            .Append(", IsSftp=")
            .Append(IsSftp.ToString)
            .Append(", UseClearChannelCmds=")
            ' The Boolean Append overload writes True or False, matching the ToString calls used
            ' for the other flags.
            .Append(UseClearChannelCmds)
            .Append(", UsePassive=")
            .Append(UsePassive.ToString)
            .AppendFormat(", FtpPathIsAbsolute={0}", FtpPathIsAbsolute)
            .Append(", UserName=")
            .Append(UserName)
            .Append(", UserPassword present=")
            ' Reports only whether a password is set: Nothing and empty both print False, so the
            ' secret never reaches the log.
            .Append((Not (String.IsNullOrEmpty(UserPassword))).ToString)
            .Append(vbCrLf)
            .Append(sIndent + "       ")
            .Append("ProxyHostName=")
            .Append(ProxyHostName)
            .Append(", ProxyPortNumber=")
            .Append(ProxyPortNumber.ToString)
            .Append(", ProxyType=")
            .Append(ProxyType.ToString)
            .Append(", ProxyBypass=")
            .Append(ProxyBypass)
            .Append(", ProxyUserName=")
            .Append(ProxyUserName)
            .Append(", ProxyPassword present=")
            ' The proxy password is reported the same way as the user password, as a present flag
            ' only.
            .Append((Not (String.IsNullOrEmpty(ProxyPassword))).ToString)
            .Append(vbCrLf)
            .Append(sIndent + "       ")
            .Append("AllowedTlsCipherSuites=")
            .Append(AllowedTlsCipherSuites.ToString)
            .Append(", AllowedTlsProtocols=")
            .Append(AllowedTlsProtocols.ToString)
            .Append(", FtpConnectionType=")
            .Append(FtpConnectionType.ToString)
            .Append(", FtpSecurityType=")
            .Append(FtpSecurityType.ToString)
            .Append(", CanSetModTime=")
            .Append(CanSetModTime.ToString)
            .Append(", UseTempFolder=")
            ' Reads the field directly; this gives the same value as the UseTempFolder property.
            .Append(m_UseTempFolder.ToString)
        End With

        Return sb.ToString
    End Function
End Class
