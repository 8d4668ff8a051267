Imports System.Runtime.InteropServices
Imports SPICommonLib

''' <summary>What an agent tells of its server: type, version, accounts, privileges, paths, tracing.</summary>
Partial Public Class SPIAgentItem

#Region "Types"
    ''' <summary>Server type bits (SV_TYPE_*); 0 means the type is not known yet.</summary>
    <Flags()> Public Enum SV_Constant As Integer
        SV_Undefined = 0
        SV_Unknown = 0
        SV_TYPE_WORKSTATION = &H1
        SV_TYPE_SERVER = &H2
        SV_TYPE_NT = &H1000
    End Enum

    <Flags()> Public Enum SPI_Server_Info_Flags As Integer
        SI_SERVER = 1
    End Enum

    <Flags()> Public Enum eSV_FlagConstants As Integer
        eSV_OK = 1
    End Enum

    Public Enum SID_NAME_USE As Integer
        SidTypeUnknown = 0
        SidTypeUser = 1
        SidTypeGroup = 2
        SidTypeDomain = 3
        SidTypeComputer = 9
    End Enum

    ''' <summary>What an agent reports of its server. StructVersion -5535 marks a loaded record; ErrorCode 53 is an unreachable server.</summary>
    Public Structure SPI_SERVER_INFO
        Public StructVersion As Short
        Public ServerName As String
        Public Comment As String
        Public SV_Type As SV_Constant
        Public SV_Flags As Integer
        Public SID As String
        Public SIDNameUse As SID_NAME_USE
        Public DomainName As String
        Public Provider As String
        Public ProviderVersion As Integer
        Public NetType As SPICommon.NetworkTypes
        Public PlatformId As Integer
        Public VersionMajor As Integer
        Public VersionMinor As Integer
        Public ErrorCode As Integer
    End Structure

    ''' <summary>Header of a list of users and groups: SPI_SIDName entries (each with its SID and name) follow up to SendSize bytes.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SPI_ENUM_USER_SIDS
        Public SendSize As Integer
        Public NumEntries As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure SPI_SIDName
        Public StructSize As Integer
        Public SIDNameUse As SID_NAME_USE
        Public SIDLength As Integer
        Public NameLength As Integer
    End Structure

    <Flags()> Public Enum SPIAgentSIDTransform_Flags As Integer
        None = 0
    End Enum

    <Flags()> Public Enum TokenPrivileges As Integer
        None = 0
        WPR_NONE = 0
        SE_BACKUP = &H4
        SE_RESTORE = &H8
        SE_SECURITY = &H8000
        SE_TAKE_OWNERSHIP = &H10000
        SE_CHANGE_NOTIFY = &H200000
        SE_MANAGE_VOLUME = &H400000
    End Enum
    ''' <summary>Counters of an agent's file-locking driver, as sent to status programs.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_DriverStats
        Public NumOpenFiles As Integer
        Public NumLockedFiles As Integer
        Public NumAccessFails As Integer
        Public Overrides Function ToString() As String
            Return "NumOpenFiles=" & NumOpenFiles & ", NumLockedFiles=" & NumLockedFiles & ", NumAccessFails=" & NumAccessFails
        End Function
    End Structure

    ''' <summary>A file the driver holds locked; the user name and path (UTF-16) follow. StartTime is seconds since 1 Jan 2004.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_DriverLockedFile
        Public StartTime As Integer
        Public NumAccessFails As Integer
        Public LenUserName As Integer
        Public LenPath As Integer
        Public Overrides Function ToString() As String
            Return "StartTime=" & StartTime & ", NumAccessFails=" & NumAccessFails
        End Function
    End Structure
#End Region

    ''' <summary>
    ''' Values stored by agents of versions before 4 were encrypted by the agent itself; that format is not
    ''' known here, so such a value cannot be read back and has to be entered again.
    ''' </summary>
    Public Function DecryptString(ByVal Text As String, ByVal ItemType As Integer) As String
        Throw New AgentException(50, "A value stored in the format of agents before version 4 cannot be read; enter it again.")
    End Function


    ''' <summary>The agent's server as SPI_SERVER_INFO; an agent that does not answer gives ErrorCode 53.</summary>
    Public Function SPIAgent_GetServerInfo(ByRef ServerInfo As SPI_SERVER_INFO, Optional ByVal Refresh As Boolean = True) As Boolean
        Dim Err As Integer
        Dim r As Object() = TryInvoke(Err, "Info")
        If r Is Nothing Then
            ServerInfo.ErrorCode = 53
            Return False
        End If
        With ServerInfo
            .ErrorCode = 0
            .ServerName = CStr(r(0))
            If Len(.Comment) = 0 Then .Comment = .ServerName
            .SV_Type = SV_Constant.SV_TYPE_WORKSTATION Or SV_Constant.SV_TYPE_SERVER
            .SV_Flags = SPI_Server_Info_Flags.SI_SERVER
            .SID = ""
            .SIDNameUse = SID_NAME_USE.SidTypeComputer
            .DomainName = ""
            .Provider = ""
            .VersionMajor = CInt(r(3))
            .VersionMinor = CInt(r(4))
            .PlatformId = CInt(r(5))
        End With
        Return True
    End Function

    ''' <summary>There are no token privileges to adjust on this host: the privileges asked for stand as granted.</summary>
    Public Function SPIAgent_AdjustPrivileges(ByVal ServerName As String, ByRef Privileges As TokenPrivileges, ByRef ErrorCode As Integer) As Boolean
        ErrorCode = 0
        Return True
    End Function

    ''' <summary>The users and groups of the server as an SPI_ENUM_USER_SIDS list (freed with SPIAgentMemFree). This host has no Windows accounts, so the list is empty.</summary>
    Public Function SPIAgent_EnumUserSIDs(ByRef ptrList As IntPtr, ByVal ServerName As String, Optional ByVal IncludeGroups As Boolean = True) As Boolean
        ptrList = EmptySIDList()
        Return True
    End Function

    ''' <summary>Maps the users and groups of one list onto another by name; with no Windows accounts the result is empty.</summary>
    Public Function SPIAgent_SIDTransPrep(ByVal SourceList As IntPtr, ByVal DestList As IntPtr, ByVal UserNamePrefix As String, ByVal UserNameSuffix As String,
                                          ByVal GroupNamePrefix As String, ByVal GroupNameSuffix As String, ByRef ptrResult As IntPtr,
                                          ByRef Flags As SPIAgentSIDTransform_Flags) As Boolean
        ptrResult = EmptySIDList()
        Return True
    End Function

    Private Shared Function EmptySIDList() As IntPtr
        Dim Head As New SPI_ENUM_USER_SIDS With {.SendSize = Marshal.SizeOf(GetType(SPI_ENUM_USER_SIDS)), .NumEntries = 0}
        Dim p As IntPtr = Marshal.AllocHGlobal(Head.SendSize)
        Marshal.StructureToPtr(Head, p, False)
        Return p
    End Function

    ''' <summary>Splits Path as the agent's machine sees it; a local path names the agent's server.</summary>
    Public Sub SPIAgent_ParsePath(ByVal Path As String, ByRef PathParts As SPICommon.SPIPathParts, Optional ByVal GetServerName As Boolean = False,
                                  Optional ByVal Reserved1 As Boolean = False, Optional ByVal Reserved2 As Boolean = False)
        m_Set.cSPI.SPI_SplitPath(Path, PathParts)
        If Not PathParts.IsUNC AndAlso Not PathParts.IsFTP AndAlso Not IsLocal Then PathParts.ServerName = AgentName
    End Sub

    Public Sub SPIAgent_TraceCtlStart(Optional ByVal Wrap As Boolean = False)
        m_Set.TraceOn()
    End Sub

    Public Sub SPIAgent_TraceSocksStart(Optional ByVal Wrap As Boolean = False)
        m_Set.TraceOn()
    End Sub

    Public Sub SPIAgent_TraceSessionStart(Optional ByVal Wrap As Boolean = False)
        m_Set.TraceOn()
    End Sub
End Class
