' Wraps one row of the Servers table, an in-memory SPI_SERVER_INFO copy of that row (m_SvrInfo),
' and native SID buffers for one server. KeepRowCurrent loads m_SvrInfo from the row once and
' re-attaches a detached row by ServerId. It also checks the row's Security2 value and encoded
' name, voiding the server and stripping licence bits when either does not match. UseServer
' refreshes the information through an agent when it is unknown or stale and recomputes Security2,
' and CopySvrInfoToRecord writes m_SvrInfo back into the row. SIDsEnum and TranslatedSIDs cache
' agent-allocated buffers that ClearSIDsEnum, AppendSPISIDName and Dispose release with the
' matching free call.
Imports SPICommonLib.SPICommon
Imports SPIAgentSetLib
Imports SPIAgentSetLib.SPIAgentItem
Imports SPILicenseLib
Imports SPIDBLib.SPIAdoNet
Imports System.Runtime.InteropServices

Partial Public Class SPIServerItem
    Implements IDisposable

    ''' <summary>
    ''' Prefix for the names pushed with SPI_RoutinePush; the constructor appends the agent access
    ''' name in brackets, so each instance's trace entries carry it.
    ''' </summary>
    Private ModuleName As String = "SPIServerItem"
    ''' <summary>
    ''' Parent collection: supplies the Servers table, the database helper, the agent set, the event
    ''' log and the other server items whose translation caches refer to this one.
    ''' </summary>
    Private m_ServerSet As SPIServerSet

#Region "Servers table definitions"
    ''' <summary>
    ''' Row behind every persisted property; it can become Detached, so KeepRowCurrent looks it up
    ''' again by m_ServerId before each use.
    ''' </summary>
    Friend m_ServersRow As DBServers.ServersRow
#End Region

    ''' <summary>
    ''' Key of the row, and also the slot index other servers use in their m_TransSIDsEnum for
    ''' translations whose source is this server.
    ''' </summary>
    Private m_ServerId As Integer
    ''' <summary>
    ''' Working copy of the server description. StructVersion = -5535 marks it as already loaded
    ''' from the row, and SV_Type = 0 means unknown, which forces a recheck in UseServer.
    ''' </summary>
    Private m_SvrInfo As SPI_SERVER_INFO
    ''' <summary>
    ''' Set when the row fails its Security2 or name check in KeepRowCurrent, or when UseServer
    ''' throws; cleared at the start of each load or recheck.
    ''' </summary>
    Private m_ServerVoid As Boolean
    ''' <summary>
    ''' Native SPI_ENUM_USER_SIDS buffer obtained through the agent and filled lazily by SIDsEnum;
    ''' Zero means not enumerated yet.
    ''' </summary>
    Private m_SIDsEnum As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' One translation per source server, indexed by that server's ServerId. Entries come from the
    ''' agent and are freed with SPIAgentMemFree, while m_SIDsEnum is freed with
    ''' SPI_MemoryFree. Keep each pointer with its own free call.
    ''' </summary>
    Protected m_TransSIDsEnum() As IntPtr
    ''' <summary>
    ''' In-memory copies of AgentReg1/AgentReg2. They are loaded from the row in KeepRowCurrent and
    ''' updated by the row setters even when the row's AgentReg2 is not allowed to change.
    ''' </summary>
    Private m_PathAgentReg1 As String
    Private m_PathAgentReg2 As String

    Private m_ServerActivated As Boolean = True
    Private m_ActivationChecked As Boolean = True

    ''' <summary>
    ''' Raised just before an agent is asked for server information, both in UseServer and in the
    ''' constructor.
    ''' </summary>
    Public Event GettingServerInfo(ByVal ServerItem As SPIServerItem)

    ''' <summary>
    ''' Bit flags stored in the row's Flags column. Several groups below are aliases of the same
    ''' bits, so a combined value can print under any of the alias names.
    ''' </summary>
    <Flags()> _
    Public Enum ServersFlags
        ValidStdLic = &H1               ' Server is licensed for standard ops.
        Workstation = &H2
        ValidBlockLevel = &H4           ' License to use block level mirroring is valid (doesn't mean we use it)
        AgentRunning = &H8
        ValidMProLic = &H10             ' Valid migrationPro license
        DFS_Root = &H20
        FTP = &H40

        ValidAgentLic = &H80
        ValidArchiveLic = &H100         ' License to use SureArchive is valid (doesn't mean we use it)
        TraceControl = &H200            ' Use Control Channel trace
        TraceSession = &H400            ' Use Session Channel trace
        TraceSockets = &H800            ' Use Sockets trace
        QuietAgent = &H2000             ' Agent on this server should suppress it's dialog boxes
        ArchiveSource = &H4000

        ValidLicReserved = &H8000       ' Reserved For Future Use
        HasOpenFileRule = &H10000       ' Server has default rule to include open files
        TraceWrap = &H20000             ' Wrap server traces
        TraceDriver = &H40000           ' Driver Trace (Reserved - Control channel needs to start the trace)
        ValidLocking = &H80000          ' Locking is available in project settings and we have a valid license for it (for any rule in the project)
        UsesBlockLevel = &H100000       ' Server is set to use block level mirroring (doesn't mean we have a license for it)
        UsesLocking = &H200000          ' Server is set to use locking (doesn't mean we have a license for it)
        UsesAgent = &H400000            ' Server is set to use agent (doesn't mean we have a license for it)
        RequiresActivation = &H800000   ' Server requires Sentinel activation

        ''' <summary>
        ''' &amp;H88195 is the sum of ValidStdLic (&amp;H1), ValidBlockLevel (&amp;H4), ValidMProLic
        ''' (&amp;H10), ValidAgentLic (&amp;H80), ValidArchiveLic (&amp;H100), ValidLicReserved
        ''' (&amp;H8000) and ValidLocking (&amp;H80000). Workstation (&amp;H2) is not in it, which
        ''' is why code that strips licences clears Workstation explicitly as well.
        ''' </summary>
        ValidAllLicenses = &H88195      ' All the valid license bits

        ' The names the desktop, its agent import and the status tool use for the same bits.
        fIsWorkStation = Workstation
        fIsSPIAgent = UsesAgent
        UseSvrAgent = UsesAgent
        SERVER_USES_FTP_PROFILE_FOR_AGENT = UsesAgent
        fTraceControl = TraceControl
        fTraceSession = TraceSession
        fTraceSockets = TraceSockets
        fTraceDriver = TraceDriver
        fWrapTrace = TraceWrap
        MiscAgentTraceC = TraceControl
        MiscAgentTraceS = TraceSession
        MiscAgentTraceK = TraceSockets
        MiscAgentTraceD = TraceDriver
        MiscAgentTraceW = TraceWrap
        ''' <summary>
        ''' The members from here to ConnectToServer are not aliases; none of them overlaps a bit
        ''' defined above.
        ''' </summary>
        fIsServer = &H1000
        fIsSPIRestore = &H1000000
        UseSvrAgentAvailable = &H2000000
        UserSpecified = &H4000000
        ConnectToServer = &H8000000

        ' The names the licence scan (SyncLicenseLib) uses: the Valid*/Uses* bits above, and two of its own.
        SvrFlg_EvriNorValid = ValidStdLic
        SvrFlg_WorkstationLicValid = Workstation
        SvrFlg_BlkLvlSyncValid = ValidBlockLevel
        SvrFlg_MProLicKeyValid = ValidMProLic
        SvrFlg_SPIAgentValid = ValidAgentLic
        SvrFlg_ArchiveSourceLicValid = ValidArchiveLic
        SvrFlg_LockingLicValid = ValidLocking
        SvrFlg_BlkLvlSyncUsed = UsesBlockLevel
        SvrFlg_LockingUsed = UsesLocking
        SvrFlg_SPIAgentUsed = UsesAgent
        SvrFlg_VSSDBsetted = ArchiveSource
        SvrFlg_ExpiredTempLic = RequiresActivation
        SvrFlg_Monitoring = &H10000000          ' A monitoring job's source is on this server
        SvrFlg_UsedInScheduledJob = &H20000000
    End Enum

    ''' <summary>
    ''' Single-member enum; eIsAgentType has the same value as ServersFlags.UsesAgent
    ''' (&amp;H400000).
    ''' </summary>
    Public Enum eFlags
        eIsAgentType = ServersFlags.UsesAgent
    End Enum

    Public Property ServerVoid() As Boolean
        Get
            Return m_ServerVoid
        End Get
        Set(ByVal Value As Boolean)
            m_ServerVoid = Value
        End Set
    End Property

    Public ReadOnly Property PlatformId() As Integer
        Get
            Return m_SvrInfo.PlatformId
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return m_SvrInfo.ServerName
        End Get
    End Property

    Public Property ServerId() As Integer
        Get
            Return m_ServerId
        End Get
        Friend Set(ByVal value As Integer)
            m_ServerId = value
        End Set
    End Property

    ''' <summary>
    ''' Upper-cased on every read while m_SvrInfo.SID keeps its stored case; m_SvrInfo.SID must not
    ''' be Nothing here or ToUpper throws.
    ''' </summary>
    Public ReadOnly Property SID() As String
        Get
            Return m_SvrInfo.SID.ToUpper
        End Get
    End Property

    Public ReadOnly Property SIDNameUse() As SID_NAME_USE
        Get
            Return m_SvrInfo.SIDNameUse
        End Get
    End Property

    Public ReadOnly Property NICMAC() As String
        Get
            Dim strMAC As String = ""
            Return strMAC.ToUpper
        End Get
    End Property

    Public ReadOnly Property VersionMajor() As Integer
        Get
            Return m_SvrInfo.VersionMajor
        End Get
    End Property

    Public ReadOnly Property VersionMinor() As Integer
        Get
            Return m_SvrInfo.VersionMinor
        End Get
    End Property

    Public ReadOnly Property ServerType() As SV_Constant
        Get
            Return m_SvrInfo.SV_Type
        End Get
    End Property

    Public ReadOnly Property Comment() As String
        Get
            Return m_SvrInfo.Comment
        End Get
    End Property

    Public ReadOnly Property Domain() As String
        Get
            Return m_SvrInfo.DomainName
        End Get
    End Property
    Public ReadOnly Property Provider() As String
        Get
            Return m_SvrInfo.Provider
        End Get
    End Property

    Public ReadOnly Property NetType() As NetworkTypes
        Get
            Return m_SvrInfo.NetType
        End Get
    End Property

    Public ReadOnly Property ProviderVersion() As Integer
        Get
            Return m_SvrInfo.ProviderVersion
        End Get
    End Property

    ''' <summary>
    ''' Asks the agent to enable PrivilegesNeeded on this server for a user, then logs a warning for
    ''' each privilege that did not come back enabled. The user is PathUserId, else the agent's
    ''' logged-on user, else the current logon id. PreviousAgent and PreviousUser are Static and
    ''' kept per instance between calls, so the agent is called again only when the needed set is
    ''' not fully enabled or the agent or user differs from the last call.
    ''' </summary>
    Public Sub EnablePrivileges(ByVal Agent As SPIAgentSetLib.SPIAgentItem, Optional ByVal PathUserId As String = "")
        Static PreviousAgent As String = ""
        Static PreviousUser As String = ""
        Dim ErrorCode As Integer, Rtn As Integer

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".EnablePrivileges", -2)

            ' Only servers with the SV_TYPE_NT bit in SV_Type take privileges; for any other
            ' server this logs and returns before SaveAgentVersion runs.
            If Not Me.IsWinNT Then
                cSPI.cSPILog.InsertMsg("Not a Windows Server", True, True)
                Exit Sub
            End If

            Dim UserName As String = PathUserId
            If Len(UserName) = 0 Then
                UserName = Agent.LoggedOnUser
                If Len(UserName) = 0 Then UserName = cSPI.SPI_GetLogonId
            End If

            ' Example: Needed = BACKUP Or RESTORE and Enabled = BACKUP gives Needed And Enabled =
            ' BACKUP, which differs from Needed, so the agent is called again even with the same
            ' agent and user. User names are compared ignoring case.
            If ((PrivilegesNeeded And Me.PrivilegesEnabled) <> PrivilegesNeeded) Or _
               (Agent.AgentName <> PreviousAgent) Or _
               (StrComp(UserName, PreviousUser, CompareMethod.Text) <> 0) Then

                ' PrivilegesEnabled is set to the wanted set before the agent call. The checks
                ' below compare it bit by bit with PrivilegesNeeded afterwards, so a warning is
                ' logged only for bits that differ after the call.
                PrivilegesEnabled = PrivilegesNeeded
                PreviousAgent = Agent.AgentName
                PreviousUser = UserName
                Agent.SPIAgent_AdjustPrivileges(ServerName, PrivilegesEnabled, ErrorCode)
                ' Resets the legacy Err object after the agent call; the failures below are
                ' reported through ErrorCode instead.
                Err.Clear()
                ' trace privileges
                cSPI.cSPILog.InsertMsg("Setting privileges. Attempted=" & PrivilegesNeeded & ", Set=" & Me.PrivilegesEnabled & ", ErrorCode=" & ErrorCode & ", Agent=" & Agent.AgentName & ", Server=" & ServerName, True, True)
                ' Each of the following blocks handles one privilege: it attaches ErrorCode and
                ' logs a warning naming the server, agent and user. All six blocks log under the
                ' No_Priv_Manage_Volume category; only the message ids differ.
                If (PrivilegesEnabled And TokenPrivileges.SE_MANAGE_VOLUME) <> (PrivilegesNeeded And TokenPrivileges.SE_MANAGE_VOLUME) Then
                    cSPI.SPI_ErrAttach(0, "", True, False, ErrorCode, False, Nothing, Nothing, Nothing, "")
                    m_ServerSet.LogEvent(EventSeverity.Warning, EventCategory.No_Priv_Manage_Volume, _
                                         SPI_Msg(1995) & ServerName & _
                                         SPI_Msg(1997, ServerName, Agent.AgentName) & _
                                         String.Format(SPI_Msg(1998), SPI_Msg(1999), UserName), "", False, "", True, Nothing)
                End If

                If (PrivilegesEnabled And TokenPrivileges.SE_RESTORE) <> (PrivilegesNeeded And TokenPrivileges.SE_RESTORE) Then
                    cSPI.SPI_ErrAttach(0, "", True, False, ErrorCode, False, Nothing, Nothing, Nothing, "")
                    m_ServerSet.LogEvent(EventSeverity.Warning, EventCategory.No_Priv_Manage_Volume, _
                                         SPI_Msg(1995) & ServerName & _
                                         SPI_Msg(1997, ServerName, Agent.AgentName) & _
                                         String.Format(SPI_Msg(1998), SPI_Msg(2618), UserName), "", False, "", True, Nothing)
                End If

                If (PrivilegesEnabled And TokenPrivileges.SE_TAKE_OWNERSHIP) <> (PrivilegesNeeded And TokenPrivileges.SE_TAKE_OWNERSHIP) Then
                    cSPI.SPI_ErrAttach(0, "", True, False, ErrorCode, False, Nothing, Nothing, Nothing, "")
                    m_ServerSet.LogEvent(EventSeverity.Warning, EventCategory.No_Priv_Manage_Volume, _
                                         SPI_Msg(2002) & ServerName & _
                                         SPI_Msg(1997, ServerName, Agent.AgentName) & _
                                         String.Format(SPI_Msg(2003), SPI_Msg(2621), UserName), "", False, "", True, Nothing)
                End If

                If (PrivilegesEnabled And TokenPrivileges.SE_CHANGE_NOTIFY) <> (PrivilegesNeeded And TokenPrivileges.SE_CHANGE_NOTIFY) Then
                    cSPI.SPI_ErrAttach(0, "", True, False, ErrorCode, False, Nothing, Nothing, Nothing, "")
                    m_ServerSet.LogEvent(EventSeverity.Warning, EventCategory.No_Priv_Manage_Volume, _
                                         SPI_Msg(2004) & ServerName & _
                                         SPI_Msg(1997, ServerName, Agent.AgentName) & _
                                         String.Format(SPI_Msg(2005), SPI_Msg(2622), UserName), "", False, "", True, Nothing)
                End If

                If (PrivilegesEnabled And TokenPrivileges.SE_BACKUP) <> (PrivilegesNeeded And TokenPrivileges.SE_BACKUP) Then
                    cSPI.SPI_ErrAttach(0, "", True, False, ErrorCode, False, Nothing, Nothing, Nothing, "")
                    m_ServerSet.LogEvent(EventSeverity.Warning, EventCategory.No_Priv_Manage_Volume, _
                                         SPI_Msg(2006) & ServerName & _
                                         SPI_Msg(1997, ServerName, Agent.AgentName) & _
                                         String.Format(SPI_Msg(2007), SPI_Msg(2619), UserName), "", False, "", True, Nothing)
                End If

                If (PrivilegesEnabled And TokenPrivileges.SE_SECURITY) <> (PrivilegesNeeded And TokenPrivileges.SE_SECURITY) Then
                    cSPI.SPI_ErrAttach(0, "", True, False, ErrorCode, False, Nothing, Nothing, Nothing, "")
                    m_ServerSet.LogEvent(EventSeverity.Warning, EventCategory.No_Priv_Manage_Volume, _
                                         SPI_Msg(2008) & ServerName & _
                                         SPI_Msg(1997, ServerName, Agent.AgentName) & _
                                         String.Format(SPI_Msg(2009), SPI_Msg(2620), UserName), "", False, "", True, Nothing)
                End If
            End If
            ' Runs whether or not privileges were requested, recording the agent's DLL version on
            ' the row.
            SaveAgentVersion(Agent)
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Rejecting a row that was Added detaches it, and KeepRowCurrent then finds it again by
    ''' ServerId or throws if it is gone. If the row stays attached, m_SvrInfo keeps its values,
    ''' because KeepRowCurrent exits early once they are loaded.
    ''' </summary>
    Public Sub RejectChanges()
        m_ServersRow.RejectChanges()
        KeepRowCurrent()
    End Sub

    ''' <summary>
    ''' Marks the row Deleted. For a database-backed set it also sets ServerId to 0 in every
    ''' RootPaths row that points at this server, with a 600-second command timeout; an XML data set
    ''' gets only the row delete.
    ''' </summary>
    Friend Sub DeleteServer()
        Dim Rtn As Integer

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".DeleteServer", -2)

            m_ServersRow.Delete()

            If Not m_ServerSet.XMLDataset Then
                ' remove link from rootpaths
                Dim RowsAffected As Integer = m_ServerSet.cAdoNet.ExecuteCmd("Update RootPaths Set ServerId=0 Where ServerId=" & m_ServerId, CommandType.Text, 600, Nothing, Nothing, Nothing, False)
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one log line listing the licence bits set in Flags. For example, Flags = ValidStdLic
    ''' Or ValidBlockLevel (&amp;H5) on a server gives the name, " is licensed as a Server for: ",
    ''' then two entries, each ending in ", ". Each Flags read passes through KeepRowCurrent.
    ''' </summary>
    Public Sub TraceLicenses()
        If cSPI.cSPILog.LogIsActive Then
            Dim str As New System.Text.StringBuilder(1024)
            str.Append(ServerName)
            ' Flags And Workstation is converted to Boolean by VB, so any nonzero result counts as
            ' True.
            If Flags And ServersFlags.Workstation Then
                str.Append(" is licensed as a Workstation for: ")
            Else
                str.Append(" is licensed as a Server for: ")
            End If
            If (Me.Flags And ServersFlags.ValidStdLic) <> 0 Then
                str.Append("EvriNor, ")
            End If
            If (Me.Flags And ServersFlags.ValidAgentLic) <> 0 Then
                str.Append("SPIAgent, ")
            End If
            If (Me.Flags And ServersFlags.ValidArchiveLic) <> 0 Then
                str.Append("Archive Source, ")
            End If
            If (Me.Flags And ServersFlags.ValidMProLic) <> 0 Then
                str.Append("MigratePro, ")
            End If
            If (Me.Flags And ServersFlags.ValidBlockLevel) <> 0 Then
                str.Append("Block Level, ")
            End If
            If (Me.Flags And ServersFlags.ValidLocking) <> 0 Then
                str.Append("Locking, ")
            End If

            cSPI.cSPILog.InsertMsg(str.ToString, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Makes sure m_ServersRow is attached and m_SvrInfo is loaded from it. Once the row is
    ''' attached and loaded (StructVersion = -5535) it returns at once, so values set by UseServer
    ''' or the SvrInfo setter survive later property reads.
    ''' </summary>
    Private Sub KeepRowCurrent()
        Dim Rtn As Integer

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".KeepRowCurrent", 0)
            If m_ServersRow.RowState <> DataRowState.Detached AndAlso m_SvrInfo.StructVersion = -5535 Then Exit Try
            If m_ServersRow.RowState = DataRowState.Detached Then
                ' A detached row is replaced by the live row with the same ServerId; if no such
                ' row exists, an exception is thrown.
                m_ServersRow = m_ServerSet.ServersTables.Servers.FindByServerId(m_ServerId)
                If m_ServersRow Is Nothing Then
                    Throw New Exception(SPI_Msg(2879) & m_ServerId)
                End If
            End If

            With m_ServersRow
                ' Marked as loaded before the checks below, so a failed check is not repeated on
                ' the next property read.
                m_SvrInfo.StructVersion = -5535
                m_SvrInfo.ServerName = .ServerName
                m_SvrInfo.Comment = .ServerName
                m_SvrInfo.SV_Type = CType(.SV_Type, SV_Constant)
                m_SvrInfo.SID = .SID
                m_SvrInfo.DomainName = .DomainName
                m_SvrInfo.Provider = .Provider

                m_PathAgentReg1 = .AgentReg1
                m_PathAgentReg2 = .AgentReg2

                m_ServerVoid = False
                ' Security2 is recomputed from ServerId, network types, DateChecked, Flags,
                ' versions and the SV fields. Any mismatch resets DateChecked and sets SV_Type to
                ' 0, so UseServer's NeedCheck is True on its next call, and it strips every
                ' licence bit plus Workstation.
                If SPIServerSet.Servers_Security2_Calc(.ServerId, .NetType, .NetSubType, .DateChecked, .Flags, .VersionMajor, .VersionMinor, .SV_Type, .SV_Flags) <> .Security2 Then
                    ' Date was reset, or Sentinel IDs have changed - server must be retested / wrong machine.
                    .DateChecked = #1/1/1900#
                    m_SvrInfo.SV_Type = 0    'Unknown type
                    ' If any of the new rows get here (from another class), they are voided
                    ' only if they made it to table and changes
                    If m_ServersRow.RowState <> DataRowState.Added Then m_ServerVoid = True
                    m_SvrInfo.SV_Flags = 1
                    ' Example: Flags = &H400095 (UsesAgent plus four licence bits) And Not &H88197
                    ' leaves &H400000.
                    .Flags = .Flags And Not (ServersFlags.ValidAllLicenses Or ServersFlags.Workstation)
                ElseIf SPICrypto.Symmetric.TranslateFrom(.Security, 3) <> .ServerName Then
                    ' Valid Sentinal IDs - Name Change - Probably just the name changing
                    ' The server class function will not allow such a change until it is handled
                    ' still we refuse to use this server unless it is taken care of.
                    m_SvrInfo.SV_Type = 0    'Unknown type
                    m_ServerVoid = True
                    m_SvrInfo.SV_Flags = 1
                    .Flags = .Flags And Not (ServersFlags.ValidAllLicenses Or ServersFlags.Workstation)
                Else
                    ' Only when both checks pass are the versions, network type and SV_Flags
                    ' loaded. NetType packs the row's NetType into the high 16 bits and NetSubType
                    ' into the low 16; for example, NetType 2 and NetSubType 5 give &H20005.
                    m_SvrInfo.VersionMajor = .VersionMajor
                    m_SvrInfo.VersionMinor = .VersionMinor
                    m_SvrInfo.NetType = CType((.NetType << 16) Or .NetSubType, NetworkTypes)
                    m_SvrInfo.ProviderVersion = 0
                    m_SvrInfo.SV_Flags = .SV_Flags
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
        cSPI.SPI_RoutinePop(Rtn)
    End Sub

    ''' <summary>
    ''' Zeroing SV_Type makes the next UseServer call fetch fresh information; until then IsWinNT
    ''' and the other type tests return False.
    ''' </summary>
    Public Sub ForceNewServerInfo()
        Dim Rtn As Integer

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".ForceNewServerInfo", -2)

            m_SvrInfo.SV_Type = 0
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Re-attaches the row and decides whether a recheck is due. If so, it refreshes m_SvrInfo from
    ''' the agent or from FTP defaults, recomputes Security2 and returns True when type, SID or
    ''' Flags changed. On any exception it sets ServerVoid and rethrows.
    ''' </summary>
    Public Function UseServer(ByVal Agent As SPIAgentItem) As Boolean
        Dim Rtn As Integer
        Dim Changed As Boolean = False

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".UseServer", -2)
            KeepRowCurrent()

            Dim dtToday As Date = Today
            ' A recheck is always due when the type is unknown. Without a user interface, it is
            ' also due once DateChecked plus six months lies before today. That second case is
            ' limited to three rechecks counted on the parent set, so the count is shared by all
            ' its servers.
            Dim NeedCheck As Boolean = (m_SvrInfo.SV_Type = 0)
            If Not NeedCheck AndAlso cSPI.NoUserInterface Then
                NeedCheck = (m_ServersRow.DateChecked.AddMonths(6) < dtToday) AndAlso (m_ServerSet.ServerRecReChecks < 3)
            End If

            If NeedCheck Then
                m_ServerVoid = False
                ' The old values are captured to compute Changed at the end.
                Dim OldType As SV_Constant = m_SvrInfo.SV_Type
                Dim OldSID As String = m_SvrInfo.SID
                Dim OldFlags As Integer = m_ServersRow.Flags
                m_ServerSet.ServerRecReChecks += 1

                ' FTP servers are never queried; they get fixed values (type 2, version 1.0,
                ' SV_Flags 1) that are written to the row straight away.
                If (m_ServersRow.Flags And ServersFlags.FTP) <> 0 Then
                    ' FTP server
                    m_SvrInfo.SV_Type = 2
                    m_SvrInfo.VersionMajor = 1
                    m_SvrInfo.VersionMinor = 0
                    m_SvrInfo.SID = ""
                    m_SvrInfo.DomainName = ""
                    m_SvrInfo.Provider = ""
                    m_SvrInfo.NetType = 0
                    m_SvrInfo.SV_Flags = 1
                    m_ServersRow.DateChecked = Date.UtcNow
                    CopySvrInfoToRecord()
                Else
                    RaiseEvent GettingServerInfo(Me)
                    m_SvrInfo.Comment = ServerName
                    Dim strServer As String = ServerName
                    ' The agent fills m_SvrInfo in place and reports failure through its ErrorCode
                    ' field; on error the name is restored from strServer.
                    Agent.SPIAgent_GetServerInfo(m_SvrInfo, False)
                    ' Marks the data as loaded, so the next KeepRowCurrent does not reload it from
                    ' the row.
                    m_SvrInfo.StructVersion = -5535
                    If m_SvrInfo.ErrorCode <> 0 Then
                        m_SvrInfo.ServerName = strServer
                        ' Any error other than 53 replaces the information with the same defaults
                        ' used for FTP servers and writes them to the row; error 53 only stamps
                        ' DateChecked. Both paths return early, with Changed still False and
                        ' Security2 not recomputed.
                        If m_SvrInfo.ErrorCode <> 53 Then
                            m_SvrInfo.SV_Type = 2
                            m_SvrInfo.VersionMajor = 1
                            m_SvrInfo.VersionMinor = 0
                            m_SvrInfo.SID = ""
                            m_SvrInfo.DomainName = ""
                            m_SvrInfo.Provider = ""
                            m_SvrInfo.NetType = 0
                            m_SvrInfo.SV_Flags = 1
                            CopySvrInfoToRecord()
                            Return Changed
                        End If
                        m_ServersRow.DateChecked = Date.UtcNow
                        Return Changed
                    End If
                    m_ServersRow.DateChecked = Date.UtcNow
                End If

                With m_ServersRow
                    ' Whenever the type is known, the Workstation bit is set from the SI_SERVER
                    ' bit of SV_Flags: set when SI_SERVER is clear, cleared when it is set.
                    If m_SvrInfo.SV_Type <> 0 Then
                        If (m_SvrInfo.SV_Flags And SPI_Server_Info_Flags.SI_SERVER) <> 0 Then
                            .Flags = .Flags And Not (ServersFlags.Workstation)
                        Else
                            .Flags = .Flags Or (ServersFlags.Workstation)
                        End If
                    End If
                    ' Security2 is recomputed after Flags and DateChecked have their final values,
                    ' so the next check in KeepRowCurrent compares against them.
                    .Security2 = SPIServerSet.Servers_Security2_Calc(.ServerId, .NetType, .NetSubType, .DateChecked, .Flags, .VersionMajor, .VersionMinor, .SV_Type, .SV_Flags)
                    ' Changed looks only at type, SID and Flags; a version change alone returns
                    ' False.
                    Changed = (OldType <> m_SvrInfo.SV_Type) OrElse (OldSID <> m_SvrInfo.SID) OrElse (OldFlags <> m_ServersRow.Flags)
                End With
            End If

            SaveAgentVersion(Agent)

            ' This dump reads Flags and the agent-version properties, each of which passes through
            ' KeepRowCurrent.
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(String.Format("Domain={0}, ServerName={1}, AgentAccessName={2}, ServerVoid={3}", Domain, ServerName, AgentAccessName, m_ServerVoid) & vbCrLf & _
                    String.Format("PortNumber={0}, Comment={1}, Flags={2}", PortNumber, Comment, Flags.ToString) & vbCrLf & _
                    String.Format("NetType={0}, PlatformId={1}, Version={2}", m_SvrInfo.NetType.ToString, PlatformId, VersionMajor & "." & VersionMinor) & vbCrLf & _
                    String.Format("ServerType={0}, Provider={1}, ProviderVersion={2}", ServerType.ToString, Provider, ProviderVersion) & vbCrLf & _
                    String.Format("IsServer={0}, IsWinNT={1}, IsWin2K={2}, IsNetwareNet={3}", IsServer, IsWinNT, IsWin2K, IsNetwareNet) & vbCrLf & _
                    String.Format("AgentVerMajor={0}, AgentVerMinor={1}, AgentRelMajor={2}, AgentRelMinor={3}", AgentVerMajor, AgentVerMinor, AgentRelMajor, AgentRelMinor), True, True)
                TraceLicenses()
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            m_ServerVoid = True
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
        Return Changed
    End Function

    ''' <summary>
    ''' A nonzero SV_TYPE_NT bit converts to True. With SV_Type 0 (unknown), this and the other
    ''' version tests return False.
    ''' </summary>
    Public ReadOnly Property IsWinNT() As Boolean
        Get
            IsWinNT = m_SvrInfo.SV_Type And SPI_Type_Flags.SV_TYPE_NT
            Exit Property
        End Get
    End Property
    ''' <summary>
    ''' Requires the NT bit and a major version of 5 or higher; for example, 5.0, 5.2 and 6.0 all
    ''' give True.
    ''' </summary>
    Public ReadOnly Property IsWin2K() As Boolean
        Get
            Dim boolVal As Boolean = m_SvrInfo.SV_Type And SPI_Type_Flags.SV_TYPE_NT
            If Not boolVal OrElse m_SvrInfo.VersionMajor < 5 Then
                boolVal = False
            Else
                boolVal = True
            End If
            IsWin2K = boolVal
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' Requires the NT bit and a version of at least 5.2: 5.1 gives False, while 5.2 and 6.0 give
    ''' True.
    ''' </summary>
    Public ReadOnly Property IsWin2003() As Boolean
        Get
            Dim boolVal As Boolean = m_SvrInfo.SV_Type And SPI_Type_Flags.SV_TYPE_NT
            If Not boolVal OrElse m_SvrInfo.VersionMajor < 5 OrElse (m_SvrInfo.VersionMajor = 5 AndAlso m_SvrInfo.VersionMinor < 2) Then
                boolVal = False
            Else
                boolVal = True
            End If
            IsWin2003 = boolVal
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' Requires the NT bit and a major version of 6 or higher.
    ''' </summary>
    Public ReadOnly Property IsVista() As Boolean
        Get
            Dim boolVal As Boolean = m_SvrInfo.SV_Type And SPI_Type_Flags.SV_TYPE_NT
            If Not boolVal OrElse m_SvrInfo.VersionMajor < 6 Then
                boolVal = False
            Else
                boolVal = True
            End If
            IsVista = boolVal
            Exit Property
        End Get
    End Property
    ''' <summary>
    ''' Requires the NT bit and a version of at least 5.1: 5.0 gives False, 5.1 gives True.
    ''' </summary>
    Public ReadOnly Property IsWinXP() As Boolean
        Get
            Dim boolVal As Boolean = m_SvrInfo.SV_Type And SPI_Type_Flags.SV_TYPE_NT
            If Not boolVal OrElse m_SvrInfo.VersionMajor < 5 OrElse (m_SvrInfo.VersionMajor = 5 AndAlso m_SvrInfo.VersionMinor < 1) Then
                boolVal = False
            Else
                boolVal = True
            End If
            IsWinXP = boolVal
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' Reads SI_SERVER from SV_Flags; the constructor and UseServer keep the Workstation flag set
    ''' to its opposite.
    ''' </summary>
    Public ReadOnly Property IsServer() As Boolean
        Get
            IsServer = m_SvrInfo.SV_Flags And SPI_Server_Info_Flags.SI_SERVER
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' NetType is masked with NT_Mask before the comparison, so bits outside the mask do not affect
    ''' the result.
    ''' </summary>
    Public ReadOnly Property IsNetwareNet() As Boolean
        Get
            IsNetwareNet = ((m_SvrInfo.NetType And NetworkTypes.NT_Mask) = NetworkTypes.NT_Netware)
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' True for any of the three NFS network types after masking.
    ''' </summary>
    Public ReadOnly Property IsNFSServer() As Boolean
        Get
            Select Case (m_SvrInfo.NetType And NetworkTypes.NT_Mask)
                Case NetworkTypes.NT_NFS_0, _
                        NetworkTypes.NT_NFS_1, _
                        NetworkTypes.NT_NFS_2
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property IsBanyanNet() As Boolean
        Get
            IsBanyanNet = ((m_SvrInfo.NetType And NetworkTypes.NT_Mask) = NetworkTypes.NT_Banyan)
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' Backed by the row's Flags column. The setter writes only when the value differs, so
    ''' assigning an equal value leaves the row untouched.
    ''' </summary>
    Public Property Flags() As ServersFlags
        Get
            KeepRowCurrent()
            Flags = CType(m_ServersRow.Flags, ServersFlags)
            Exit Property
        End Get
        Set(ByVal NewValue As ServersFlags)
            KeepRowCurrent()
            If m_ServersRow.Flags <> NewValue Then
                m_ServersRow.Flags = NewValue
            End If
        End Set
    End Property

    Public Property AgentAccessName() As String
        Get
            KeepRowCurrent()
            Return m_ServersRow.AgentAccessName
        End Get
        Set(ByVal NewValue As String)
            KeepRowCurrent()
            If m_ServersRow.AgentAccessName <> NewValue Then
                m_ServersRow.AgentAccessName = NewValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike Flags and AgentAccessName, the four agent-version setters assign without comparing
    ''' first.
    ''' </summary>
    Public Property AgentVerMajor() As Short
        Get
            KeepRowCurrent()
            Return m_ServersRow.AgentVerMajor
        End Get
        Set(ByVal NewValue As Short)
            KeepRowCurrent()
            m_ServersRow.AgentVerMajor = NewValue
        End Set
    End Property

    Public Property AgentVerMinor() As Short
        Get
            KeepRowCurrent()
            Return m_ServersRow.AgentVerMinor
        End Get
        Set(ByVal NewValue As Short)
            KeepRowCurrent()
            m_ServersRow.AgentVerMinor = NewValue
        End Set
    End Property

    Public Property AgentRelMajor() As Short
        Get
            KeepRowCurrent()
            Return m_ServersRow.AgentRelMajor
        End Get
        Set(ByVal NewValue As Short)
            KeepRowCurrent()
            m_ServersRow.AgentRelMajor = NewValue
        End Set
    End Property

    Public Property AgentRelMinor() As Short
        Get
            KeepRowCurrent()
            Return m_ServersRow.AgentRelMinor
        End Get
        Set(ByVal NewValue As Short)
            KeepRowCurrent()
            m_ServersRow.AgentRelMinor = NewValue
        End Set
    End Property

    ''' <summary>
    ''' The setter updates both the row and the in-memory copy m_PathAgentReg1.
    ''' </summary>
    Public Property AgentReg1() As String
        Get
            KeepRowCurrent()
            Return m_ServersRow.AgentReg1
        End Get
        Set(ByVal NewValue As String)
            KeepRowCurrent()
            If m_ServersRow.AgentReg1 <> NewValue Then
                m_ServersRow.AgentReg1 = NewValue
            End If
            m_PathAgentReg1 = NewValue
        End Set
    End Property

    Public Property AgentReg2() As String
        Get
            KeepRowCurrent()
            Return m_ServersRow.AgentReg2
        End Get
        Set(ByVal NewValue As String)
            KeepRowCurrent()
            ' The row's AgentReg2 changes at most 10 times between WriteServersRecord calls, which
            ' reset NumPswdChanges to 0; past that, only the in-memory copy changes. For example,
            ' the 11th differing value since the last write leaves the row as it was.
            If (m_ServersRow.AgentReg2 <> NewValue) AndAlso _
               (Me.NumPswdChanges < 10) Then
                m_ServersRow.AgentReg2 = NewValue
                NumPswdChanges += 1
            End If
            m_PathAgentReg2 = NewValue
        End Set
    End Property

    Public Property PortNumber() As Integer
        Get
            KeepRowCurrent()
            Return m_ServersRow.PortNumber
        End Get
        Set(ByVal value As Integer)
            KeepRowCurrent()
            If m_ServersRow.PortNumber <> value Then
                m_ServersRow.PortNumber = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The in-memory copies are not persisted; these setters do not touch the row.
    ''' </summary>
    Public Property PathAgentReg1() As String
        Get
            Return m_PathAgentReg1
        End Get
        Set(ByVal Value As String)
            m_PathAgentReg1 = Value
        End Set
    End Property

    Public Property PathAgentReg2() As String
        Get
            Return m_PathAgentReg2
        End Get
        Set(ByVal Value As String)
            m_PathAgentReg2 = Value
        End Set
    End Property

    Friend ReadOnly Property SvrRowState() As DataRowState
        Get
            Return m_ServersRow.RowState
        End Get
    End Property

    ''' <summary>
    ''' Any state other than Unchanged (Added, Modified, Deleted) is passed to VerifyRowChanged.
    ''' Only a state that is still not Unchanged after that call returns True.
    ''' </summary>
    Public ReadOnly Property ClassChanged() As Boolean
        Get
            Dim boolVal As Boolean
            Try
                If m_ServersRow.RowState <> DataRowState.Unchanged Then
                    VerifyRowChanged(cSPI, m_ServerSet.ServersTables.Servers, m_ServersRow)
                    If m_ServersRow.RowState <> DataRowState.Unchanged Then boolVal = True
                End If
            Catch ex As Exception
                SPI_AssertErrAttach(ex, "", "")
                Throw
            End Try
            Return boolVal
        End Get
    End Property

    ''' <summary>
    ''' Returns True on every path that does not throw: no row, a Deleted row, or after syncing
    ''' m_SvrInfo into the row and checking ClassChanged. NumPswdChanges is reset in Finally on each
    ''' of those paths.
    ''' </summary>
    Friend Function WriteServersRecord() As Boolean
        Dim Rtn As Integer
        Dim AlreadyWritten As Boolean = False

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".WriteServersRecord", 0)

            If m_ServersRow Is Nothing Then
                AlreadyWritten = True
                Return AlreadyWritten
            End If

            If m_ServersRow.RowState = DataRowState.Deleted Then
                AlreadyWritten = True
                Return AlreadyWritten
            End If

            ' The row is re-attached and m_SvrInfo copied into it before ClassChanged, so changes
            ' held only in m_SvrInfo count as row changes.
            KeepRowCurrent()
            CopySvrInfoToRecord()

            If Not Me.ClassChanged Then
                AlreadyWritten = True
                Return AlreadyWritten
            End If

            AlreadyWritten = True
            Return AlreadyWritten
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            If AlreadyWritten Then
                NumPswdChanges = 0
            End If
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Function

    ''' <summary>Writes what m_SvrInfo holds back into the row: the reverse of the load in KeepRowCurrent.</summary>
    Private Sub CopySvrInfoToRecord()
        With m_ServersRow
            ' Each column is assigned only when it differs, so a matching m_SvrInfo leaves the row
            ' untouched. Appending "" turns a Nothing string into an empty one before it is
            ' stored.
            If .SV_Type <> m_SvrInfo.SV_Type Then .SV_Type = m_SvrInfo.SV_Type
            If .SID <> m_SvrInfo.SID Then .SID = m_SvrInfo.SID & ""
            If .DomainName <> m_SvrInfo.DomainName Then .DomainName = m_SvrInfo.DomainName & ""
            If .Provider <> m_SvrInfo.Provider Then .Provider = m_SvrInfo.Provider & ""
            If .VersionMajor <> m_SvrInfo.VersionMajor Then .VersionMajor = m_SvrInfo.VersionMajor
            If .VersionMinor <> m_SvrInfo.VersionMinor Then .VersionMinor = m_SvrInfo.VersionMinor
            ' The packed NetType is split back into its high 16 bits (NetType) and low 16 bits
            ' (NetSubType); for example, &H20005 gives 2 and 5.
            If .NetType <> (m_SvrInfo.NetType >> 16) Then .NetType = CShort(m_SvrInfo.NetType >> 16)
            If .NetSubType <> (m_SvrInfo.NetType And &HFFFF) Then .NetSubType = m_SvrInfo.NetType And &HFFFF
            If .SV_Flags <> m_SvrInfo.SV_Flags Then .SV_Flags = m_SvrInfo.SV_Flags
        End With
    End Sub

    ''' <summary>
    ''' The setter replaces the whole structure and writes it into the row; the StructVersion of the
    ''' new value decides whether KeepRowCurrent later reloads from the row.
    ''' </summary>
    Public Property SvrInfo() As SPI_SERVER_INFO
        Get
            Return m_SvrInfo
        End Get
        Set(ByVal NewValue As SPI_SERVER_INFO)
            m_SvrInfo = NewValue
            CopySvrInfoToRecord()
        End Set
    End Property

    ''' <summary>
    ''' Frees the enumerated SIDs with SPI_MemoryFree, then every translation involving this server,
    ''' so the next SIDsEnum call asks the agent again.
    ''' </summary>
    Public Sub ClearSIDsEnum()
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".ClearSIDsEnum", -2)

            If m_SIDsEnum <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(m_SIDsEnum)
                m_SIDsEnum = IntPtr.Zero
            End If

            ClearTransSIDsEnum()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    Public Sub ClearTransSIDsEnum()
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".ClearTransSIDsEnum", -2)

            ' Frees every translation this server holds, whatever its source.
            For i As Integer = 0 To m_TransSIDsEnum.Length - 1
                If m_TransSIDsEnum(i) <> IntPtr.Zero Then
                    SPIAgentMemFree(m_TransSIDsEnum(i))
                    m_TransSIDsEnum(i) = IntPtr.Zero
                End If
            Next

            ' Frees, in each server of the set (Item is 1-based), the translation whose source is
            ' this server, kept at index ServerId. Servers whose array does not reach that index
            ' are skipped.
            For j As Integer = 1 To m_ServerSet.Count
                If m_ServerSet.Item(j) IsNot Nothing Then
                    With m_ServerSet.Item(j)
                        If Me.ServerId <= UBound(.m_TransSIDsEnum) Then
                            If .m_TransSIDsEnum(Me.ServerId) <> IntPtr.Zero Then
                                SPIAgentMemFree(.m_TransSIDsEnum(Me.ServerId))
                                .m_TransSIDsEnum(Me.ServerId) = IntPtr.Zero
                            End If
                        End If
                    End With
                End If
            Next
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Both declarations bind RtlMoveMemory, whose Length is a byte count. The second marshals the
    ''' String as a UTF-16 pointer, so a name can be copied straight from managed text.
    ''' </summary>
    Private Declare Sub CopyMemory Lib "kernel32" _
    Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, _
    ByVal Source As IntPtr, ByVal Length As Integer)

    Private Declare Sub CopyMemoryString Lib "kernel32" _
    Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, _
            <MarshalAs(UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)


    ''' <summary>
    ''' Add to the end of the Server's global SIDsEnum structure.
    ''' </summary>
    ''' <remarks>Used to add the root folder as an orphan to servers who are not directly reported by their parent root.</remarks>
    Public Function AppendSPISIDName(ByVal newSPISIDName As SPI_SIDName, ByVal newSID As IntPtr, ByVal newName As String) As Boolean
        ' When the SIDs have not been enumerated yet, nothing is appended and the function returns
        ' False.
        Dim Rtn As Integer
        Dim Buffer As IntPtr = IntPtr.Zero
        Dim Success As Boolean = False
        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".AppendSPISIDName", -2)
            If m_SIDsEnum <> IntPtr.Zero Then
                'Create our EnumStruct
                Dim EnumStruct As SPI_ENUM_USER_SIDS = CType(Marshal.PtrToStructure(m_SIDsEnum, GetType(SPI_ENUM_USER_SIDS)), SPI_ENUM_USER_SIDS)

                ' The new buffer holds the old SendSize bytes plus the entry's StructSize. For
                ' example, SendSize 400 and StructSize 76 give 476, with the new entry starting at
                ' offset 400.
                Dim newBufferSize As Integer = EnumStruct.SendSize + newSPISIDName.StructSize
                Buffer = cSPI.SPI_MemoryAllocate(newBufferSize)
                'Copy header 
                CopyMemory(Buffer, m_SIDsEnum, EnumStruct.SendSize)

                'Write the new SID Name header
                Marshal.StructureToPtr(newSPISIDName, CType(Buffer.ToInt64 + EnumStruct.SendSize, IntPtr), False)
                'Do the copies
                CopyMemory(CType(Buffer.ToInt64 + EnumStruct.SendSize + Marshal.SizeOf(newSPISIDName), IntPtr), newSID, newSPISIDName.SIDLength)
                ' Entry layout after the old data: the SPI_SIDName header, then SIDLength
                ' bytes of SID, then the name. StructSize must cover all three, or the copies run
                ' past the end of the new buffer.
                Dim nameStartAddress As IntPtr = CType((Buffer.ToInt64 + EnumStruct.SendSize + Marshal.SizeOf(newSPISIDName) + newSPISIDName.SIDLength), IntPtr)
                CopyMemoryString(nameStartAddress, newName, newSPISIDName.NameLength)

                'Rewrite Header.
                EnumStruct.SendSize = newBufferSize
                ' The header at offset 0 is rewritten last, with the new SendSize and one more
                ' entry, over the copy of the old header.
                EnumStruct.NumEntries = EnumStruct.NumEntries + 1
                Marshal.StructureToPtr(EnumStruct, Buffer, False)

                'Done with our original buffer
                cSPI.SPI_MemoryFree(m_SIDsEnum)

                'And set the reference to point to our new buffer.
                m_SIDsEnum = Buffer

                'Now we must clear the translated version as it is now invalid.
                ClearTransSIDsEnum()
                Success = True
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            ' Frees the new buffer only when the append did not complete; after success,
            ' m_SIDsEnum owns it.
            If ((Not Success) AndAlso (Buffer <> IntPtr.Zero)) Then cSPI.SPI_MemoryFree(Buffer)
            cSPI.SPI_RoutinePop(Rtn)
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Enumerates this server's user SIDs through the given agent, or through the set's local agent
    ''' when none is given, and caches the pointer. Later calls return the cached buffer whatever
    ''' agent is passed.
    ''' </summary>
    Public Function SIDsEnum(ByVal Agent As SPIAgentItem) As IntPtr
        If m_SIDsEnum = IntPtr.Zero Then
            If Agent Is Nothing Then Agent = m_ServerSet.AgentSet.LocalAgent
            Agent.SPIAgent_EnumUserSIDs(m_SIDsEnum, ServerName, True)
        End If
        Return m_SIDsEnum
    End Function

    ''' <summary>
    ''' Returns the cached translation of SourceServer's SIDs onto this server's SIDs, building it
    ''' with the local agent on first use. The cache slot is SourceServer.ServerId, and ReDim
    ''' Preserve grows the array as needed; for example, an empty array (upper bound -1) and
    ''' ServerId 3 give slots 0 to 3. A cache hit ignores the prefixes and suffixes and leaves Flags
    ''' unchanged.
    ''' </summary>
    Public Function TranslatedSIDs(ByVal Agent As SPIAgentItem, _
                                   ByVal SourceAgent As SPIAgentItem, _
                                   ByVal SourceServer As SPIServerItem, _
                                   ByVal UserNamePrefix As String, _
                                   ByVal UserNameSuffix As String, _
                                   ByVal GroupNamePrefix As String, _
                                   ByVal GroupNameSuffix As String, _
                                   ByRef Flags As SPIAgentSIDTransform_Flags _
                                   ) As IntPtr
        If SourceServer.ServerId > UBound(m_TransSIDsEnum) Then
            ReDim Preserve m_TransSIDsEnum(SourceServer.ServerId)
        End If
        If m_TransSIDsEnum(SourceServer.ServerId) <> IntPtr.Zero Then
            Return m_TransSIDsEnum(SourceServer.ServerId)
        End If
        ' Both SID lists are enumerated through their own agents before the translation call.
        m_ServerSet.AgentSet.LocalAgent.SPIAgent_SIDTransPrep( _
            SourceServer.SIDsEnum(SourceAgent), _
            Me.SIDsEnum(Agent), _
            UserNamePrefix, UserNameSuffix, GroupNamePrefix, GroupNameSuffix, _
            m_TransSIDsEnum(SourceServer.ServerId), Flags)
        Return m_TransSIDsEnum(SourceServer.ServerId)
    End Function

    ''' <summary>
    ''' Appends the agent access name in brackets when another server in the set has the same name
    ''' ignoring case. For example, two items named "S1" display as "S1[" plus their own access name
    ''' plus "]".
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            Dim Name As String = ServerName
            For i As Integer = 1 To m_ServerSet.Count
                If m_ServerSet.Item(i) IsNot Nothing AndAlso _
                  m_ServerSet.Item(i).ServerId <> m_ServerId AndAlso _
                  m_ServerSet.Item(i).ServerName.Equals(Me.ServerName, StringComparison.InvariantCultureIgnoreCase) Then
                    Name += "[" + Me.AgentAccessName + "]"
                    Exit For
                End If
            Next
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Token privilege bit sets: EnablePrivileges requests the first and compares the second
    ''' against it.
    ''' </summary>
    Public PrivilegesNeeded, PrivilegesEnabled As TokenPrivileges

    Public Volumes As Object

    Public ShareSet As Object

    ''' <summary>
    ''' Counts the row changes of AgentReg2 since the last WriteServersRecord; the AgentReg2 setter
    ''' caps it at 10.
    ''' </summary>
    Public NumPswdChanges As Integer
    Public UsesBlockLevelMirroring As Boolean
    Public UsesFileLocking As Boolean

    Public RootRefCount As Integer

    Public Sub SaveAgentVersion(ByVal Agent As SPIAgentItem)
        Dim Rtn As Integer
        If Agent Is Nothing OrElse m_ServersRow Is Nothing _
        OrElse Len(Agent.DLL_Version) = 0 Then
            Exit Sub
        End If
        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".SaveAgentVersion", -2)
            Dim strArr() As String = Agent.DLL_Version.Split("."c)
            Dim iMajor As Short, iMinor As Short, iRelM As Short, iRelN As Short
            If strArr Is Nothing OrElse strArr.Length <> 4 _
            OrElse Not Short.TryParse(strArr(0), iMajor) OrElse iMajor = 0 _
            OrElse Not Short.TryParse(strArr(1), iMinor) _
            OrElse Not Short.TryParse(strArr(2), iRelM) _
            OrElse Not Short.TryParse(strArr(3), iRelN) _
            Then
                Exit Sub
            End If
            With Me
                .AgentVerMajor = iMajor
                .AgentVerMinor = iMinor
                .AgentRelMajor = iRelM
                .AgentRelMinor = iRelN
            End With
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the control, sockets and session traces selected in Flags. Each start gets
    ''' &amp;H10000 when TraceWrap is set; for example, TraceControl plus TraceWrap starts only the
    ''' control trace, with the wrap value.
    ''' </summary>
    Public Sub StartNeededTraces(ByVal clsAgent As SPIAgentItem)
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".StartNeededTraces", -2)
            Dim WrapFlag As Integer = 0
            If Flags And ServersFlags.TraceWrap Then
                WrapFlag = &H10000
            End If
            If Flags And ServersFlags.TraceControl Then
                clsAgent.SPIAgent_TraceCtlStart(WrapFlag)
            End If
            If Flags And ServersFlags.TraceSockets Then
                clsAgent.SPIAgent_TraceSocksStart(WrapFlag)
            End If
            If Flags And ServersFlags.TraceSession Then
                clsAgent.SPIAgent_TraceSessionStart(WrapFlag)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' With no row given, adds a new Servers row and fills m_SvrInfo in one of three ways: FTP
    ''' defaults, an unknown-type record when there is no agent, or a query through the agent. The
    ''' Workstation bit is then set from IsServer. With a row given, it only attaches the row and
    ''' loads it through KeepRowCurrent. In every case the agent's version is saved last.
    ''' </summary>
    Friend Sub New(ByVal ParentClass As SPIServerSet, ByVal ServerName As String, ByVal AgentAccessName As String, _
                   ByVal ServerId As Integer, ByVal ServersRow As DBServers.ServersRow, ByVal Agent As SPIAgentItem, ByVal IsFTP As Boolean)
        Dim Rtn As Integer

        Try
            m_ServerSet = ParentClass
            ModuleName = ModuleName & "[" & AgentAccessName & "]"
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".New", -2)
            m_ServerId = ServerId
            ' Starts with an empty array (upper bound -1), so UBound and Length work before any
            ' translation is cached.
            ReDim m_TransSIDsEnum(-1)

            Volumes = Nothing
            With m_SvrInfo
                .ServerName = ServerName
                .Comment = ServerName
            End With

            If ServersRow Is Nothing Then
                m_ServersRow = m_ServerSet.ServersTables.Servers.AddServersRow( _
                                ServerId, ServerName, AgentAccessName, 0, 0, 0, 0, "", _
                                0S, 0, 0, "", 0, #1/1/1900#, "", "", "", "", _
                                0, 0S, 0S, 0S, 0S, 0S)
                With m_ServersRow
                    ' A new row starts with only QuietAgent set.
                    .Flags = ServersFlags.QuietAgent

                    ' clear path completely at new servers record
                    m_PathAgentReg1 = ""
                    m_PathAgentReg2 = ""

                    If IsFTP Then
                        ' Mark this server as FTP
                        m_SvrInfo.SV_Type = 2  '  non-zero value
                        m_SvrInfo.VersionMajor = 1
                        m_SvrInfo.VersionMinor = 0
                        m_SvrInfo.SID = ""
                        m_SvrInfo.DomainName = ""
                        m_SvrInfo.Provider = ""
                        m_SvrInfo.NetType = 0
                        m_SvrInfo.SV_Flags = 1

                        ' Valid FTP server
                        .DateChecked = Date.UtcNow
                        ' The FTP bit is added to QuietAgent, so UseServer takes its FTP branch
                        ' and never queries an agent for this server.
                        .Flags = .Flags Or ServersFlags.FTP
                        ' Loaded here, so KeepRowCurrent keeps these values instead of reloading them.
                        m_SvrInfo.StructVersion = -5535
                    ElseIf Agent Is Nothing Then
                        ' Load empty row, as agent is not ready.  Server class will
                        ' need to figure out how to handle this!
                        m_SvrInfo.SV_Type = 0
                        ' StructVersion is left unset in this branch, so the first KeepRowCurrent
                        ' reloads from the row and runs its Security2 check.
                        m_SvrInfo.VersionMajor = 0
                        m_SvrInfo.VersionMinor = 0
                        m_SvrInfo.SID = ""
                        m_SvrInfo.DomainName = ""
                        m_SvrInfo.Provider = ""
                        m_SvrInfo.NetType = 0
                        m_SvrInfo.SV_Flags = 1
                        .DateChecked = #1/1/1900#
                    Else
                        ' Try to create on this machine
                        RaiseEvent GettingServerInfo(Me)
                        m_SvrInfo.Comment = ServerName
                        Dim strServer As String = Me.ServerName
                        ' Here success comes back as a Boolean, whereas UseServer reads ErrorCode.
                        ' On failure the name is restored, an error is logged and DateChecked
                        ' keeps its initial value.
                        If Agent.SPIAgent_GetServerInfo(m_SvrInfo, False) Then
                            .DateChecked = Date.UtcNow
                        Else
                            m_SvrInfo.ServerName = strServer
                            m_ServerSet.LogEvent(EventSeverity.Error, EventCategory.ServerSet, _
                                                "Error on GetServerInfo. " & _
                                                String.Format("Unable to determine the operating system type for '{0}'. ", ServerName), _
                                                "", False, "", False, Nothing)
                        End If
                        m_SvrInfo.StructVersion = -5535

                    End If

                    ' Verify the server flag information
                    If IsServer Then
                        .Flags = .Flags And Not (ServersFlags.Workstation)
                    Else
                        .Flags = .Flags Or (ServersFlags.Workstation)
                    End If
                End With
            Else
                m_ServersRow = ServersRow
                KeepRowCurrent()
            End If
            ' Runs for both new and existing rows; a Nothing agent makes it return without
            ' changes.
            SaveAgentVersion(Agent)
        Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", True, False, -1, False, Nothing, Nothing, ex, "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Dispose passes False, which selects the path that frees native memory; the True path only
    ''' writes a log line.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(False)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal FromFinalize As Boolean)
        If FromFinalize Then
            cSPI.cSPILog.InsertMsg(ModuleName & ".Finalize called", True, True)
            Exit Sub
        End If
        Dim i As Integer
        Try
            Volumes = Nothing
            ' Each buffer kind is freed with its own allocator. Translations that other servers
            ' hold from this one are not freed here; ClearSIDsEnum does that.
            If m_SIDsEnum <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(m_SIDsEnum)
                m_SIDsEnum = IntPtr.Zero
            End If
            If m_TransSIDsEnum IsNot Nothing Then
                For i = 0 To UBound(m_TransSIDsEnum)
                    If m_TransSIDsEnum(i) <> IntPtr.Zero Then
                        SPIAgentMemFree(m_TransSIDsEnum(i))
                        m_TransSIDsEnum(i) = IntPtr.Zero
                    End If
                Next i
            End If
            GC.SuppressFinalize(Me)
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        End Try
    End Sub


End Class
