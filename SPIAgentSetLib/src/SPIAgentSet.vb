Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading
Imports SPICommonLib

''' <summary>
''' The agents a program works with. LocalAgent does file work on this machine; every other item is a
''' TCP session to another agent set (the agent service of a server, or another program of the suite),
''' whose file work runs on that set's machine. Each set listens on 127.0.0.1: the agent service on the
''' agent port (environment variable SPI_AGENT_PORT, default DefaultAgentPort), every other program on a
''' port the system chooses, which it records in AgentLogons.
''' </summary>
Public Class SPIAgentSet
    Implements IDisposable

    ''' <summary>
    ''' Sent to each peer as the last field of the hello block (see LocalHelloBytes), where the
    ''' receiving side keeps it as the item's DLL_Version.
    ''' </summary>
    Public Const AgentVersion As String = "6.0.0.0"
    Public Const DefaultAgentPort As Integer = 6110
    ''' <summary>
    ''' Applies both to the TCP connect and to the handshake that follows it in Connect, and to the
    ''' handshake of each accepted session in ListenLoop.
    ''' </summary>
    Private Const ConnectTimeoutMs As Integer = 10000
    Friend Const RequestTimeoutMs As Integer = 300000

    ''' <summary>
    ''' Shared with the items, which call cSPI.SPI_SplitPath and receive errors through AttachError.
    ''' </summary>
    Friend cSPI As SPICommon
    ''' <summary>
    ''' Index 0 is always the local agent, because the constructor adds it first. Every other
    ''' entry's AgentIndex equals its position in this list.
    ''' </summary>
    Private m_Agents As New List(Of SPIAgentItem)
    Private m_LocalAgent As SPIAgentItem
    Private m_Listener As TcpListener
    Private m_ListenThread As Thread
    Private m_Disposed As Boolean
    ''' <summary>
    ''' Last id handed out by AddHandle. It is only changed under the OpenHandles lock, so ids start
    ''' at 1 and are not reused within one set.
    ''' </summary>
    Private m_NextHandle As Integer
    Private m_PgmId As Integer
    Private m_Trace As Boolean
    ''' <summary>
    ''' Files opened on this machine for other agents, keyed by the id that AddHandle returns.
    ''' </summary>
    Friend OpenHandles As New Dictionary(Of Integer, OpenHandle)
    ''' <summary>Files this set has open through its agents, keyed by FileSetIdx * 65536 + slot.</summary>
    Friend OpenFiles As New Dictionary(Of Long, SPIAgentItem.OpenFileEntry)

    ''' <summary>
    ''' One file opened here for a session. Conn lets CloseHandles find every file a closing session
    ''' left open.
    ''' </summary>
    Friend Class OpenHandle
        Public Stream As FileStream
        Public Conn As AgentConnection
        Public Session As Guid
        Public FileSetIdx As Integer
        Public Opened As DateTime
    End Class

    Public Event AgentConnectionLost(ByVal Agent As SPIAgentItem)
    Public Event AgentSet_LogEvent(ByVal EventSeverity As SPICommon.EventSeverity, ByVal EventCategory As SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPIException)
    ''' <summary>A message block arrived from Agent. ptrBlock holds Length bytes and is valid during the event only.</summary>
    Public Event AsyncMessage(ByVal Agent As SPIAgentItem, ByVal ptrBlock As IntPtr, ByVal Length As Integer)
    ''' <summary>A change below a folder monitored through Agent (SPIAgentItem.SPIAgent_MonitorPath).</summary>
    Public Event MonitorChanged(ByVal Agent As SPIAgentItem, ByVal Change As SPIAgentItem.MonitorChange)
    ''' <summary>The folders this machine monitors, for this set (Conn Nothing) or for the sessions that asked.</summary>
    Private ReadOnly m_Monitors As New List(Of AgentMonitor)

    Public Sub New(ByVal clsSPI As SPICommon, Optional ByVal AllowSessions As Boolean = False, Optional ByVal AgentId As Guid = Nothing,
                   Optional ByVal Reserved0 As Boolean = False, Optional ByVal RequestFlags As SPIAgentItem.SPIAgentRequestFlags = SPIAgentItem.SPIAgentRequestFlags.None,
                   Optional ByVal TraceCtl As Boolean = False, Optional ByVal TraceSocks As Boolean = False, Optional ByVal TraceSessions As Boolean = False,
                   Optional ByVal Reserved As Object = Nothing, Optional ByVal MemoryStats As Boolean = False, Optional ByVal Reserved2 As Boolean = False,
                   Optional ByVal Reserved3 As Boolean = False)
        cSPI = clsSPI
        ' Tracing is on from the start if TraceCtl or TraceSocks is set. TraceOn can switch it on
        ' later, and nothing here switches it off.
        m_Trace = TraceCtl OrElse TraceSocks
        m_PgmId = CInt(clsSPI.AgentAppCode)
        ' An empty AgentId gives the local agent a fresh id, so two sets made without an id never
        ' share one.
        m_LocalAgent = New SPIAgentItem(Me, Nothing, If(AgentId = Guid.Empty, Guid.NewGuid, AgentId))
        m_LocalAgent.AgentName = Environment.MachineName
        m_LocalAgent.AgentAccessName = Environment.MachineName
        m_LocalAgent.agPgmID = CType(m_PgmId, SPICommon.AgentPgmIDs)
        m_Agents.Add(m_LocalAgent)
        ' The agent service takes the agent port; any other program takes a free one.
        Dim Port As Integer = If(m_PgmId = CInt(SPICommon.AgentPgmIDs.SPIAgent), AgentServicePort, 0)
        ' Binding to the loopback address means only programs on this machine can reach the
        ' listener.
        m_Listener = New TcpListener(IPAddress.Loopback, Port)
        m_Listener.Start()
        ' When Port was 0, the system has chosen the port only now, so the real value is read back
        ' from the bound endpoint. It is stored so that LocalHelloBytes can send it to peers.
        m_LocalAgent.AgentConnect.AgentPort = CType(m_Listener.LocalEndpoint, IPEndPoint).Port
        m_ListenThread = New Thread(AddressOf ListenLoop)
        ' A background thread does not keep the process alive. It ends in ListenLoop once Dispose
        ' stops the listener.
        m_ListenThread.IsBackground = True
        m_ListenThread.Name = "SPIAgentSet listener"
        m_ListenThread.Start()
        Trace("Agent set listening on " & m_Listener.LocalEndpoint.ToString & ", agent " & m_LocalAgent.AgentConnect.AgentId.TargetGUID.ToString("B"))
    End Sub

    ''' <summary>The port of the agent service: SPI_AGENT_PORT if set, else DefaultAgentPort.</summary>
    Public Shared ReadOnly Property AgentServicePort() As Integer
        Get
            Dim s As String = Environment.GetEnvironmentVariable("SPI_AGENT_PORT")
            ' For example, SPI_AGENT_PORT=6200 gives 6200. An unset, empty or non-numeric value
            ' gives DefaultAgentPort.
            If Not String.IsNullOrEmpty(s) AndAlso IsNumeric(s) Then Return CInt(s)
            Return DefaultAgentPort
        End Get
    End Property

    ''' <summary>The address this set listens on, as other programs record it (AgentLogons.AgentIPAddr).</summary>
    Public ReadOnly Property ListenAddress() As String
        Get
            Return CType(m_Listener.LocalEndpoint, IPEndPoint).Address.ToString
        End Get
    End Property

    ''' <summary>Leaves an agent error in cSPI's error state, with its Win32-style number.</summary>
    Friend Sub AttachError(ByVal ex As Exception)
        If cSPI IsNot Nothing Then cSPI.SPI_ErrAttach(AgentFileOps.ErrorNumber(ex), , , True, , , , , ex)
    End Sub

    Friend Sub TraceOn()
        m_Trace = True
    End Sub

    ''' <summary>
    ''' Does nothing unless tracing is on and a common object exists, so callers may trace freely.
    ''' </summary>
    Friend Sub Trace(ByVal Msg As String)
        If m_Trace AndAlso cSPI IsNot Nothing Then cSPI.cSPILog.InsertMsg(Msg, True, True)
    End Sub

    Public ReadOnly Property LocalAgent() As SPIAgentItem
        Get
            Return m_LocalAgent
        End Get
    End Property

    Public ReadOnly Property SessionId() As SPIAgentItem.TargetID
        Get
            Return m_LocalAgent.AgentConnect.AgentId
        End Get
    End Property

    Public ReadOnly Property SPIAgent_MaxDataBuffer() As Integer
        Get
            Return 262144
        End Get
    End Property

    Public ReadOnly Property SPIAgent_MaxControlBufsize() As Integer
        Get
            Return 65536
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            SyncLock m_Agents
                Return m_Agents.Count
            End SyncLock
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As SPIAgentItem
        Get
            SyncLock m_Agents
                ' An index outside the list gives Nothing instead of throwing.
                If Index < 0 OrElse Index >= m_Agents.Count Then Return Nothing
                Return m_Agents(Index)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Agents(ByVal Index As Integer) As SPIAgentItem
        Get
            Return Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' The hello block written by this side: the 16-byte GUID, the program id as Int32, the name
    ''' and access name as length-prefixed strings, the port as Int32, and the version string. A
    ''' peer has to read the fields in exactly this order.
    ''' </summary>
    Friend ReadOnly Property LocalHelloBytes() As Byte()
        Get
            Dim m As New MemoryStream
            Dim w As New BinaryWriter(m)
            w.Write(m_LocalAgent.AgentConnect.AgentId.TargetGUID.ToByteArray)
            w.Write(m_PgmId)
            w.Write(m_LocalAgent.AgentName)
            w.Write(m_LocalAgent.AgentAccessName)
            w.Write(m_LocalAgent.AgentConnect.AgentPort)
            w.Write(AgentVersion)
            Return m.ToArray
        End Get
    End Property

    Public Function FindAgentByGUID(ByVal AgentGuid As Guid) As SPIAgentItem
        SyncLock m_Agents
            For Each a As SPIAgentItem In m_Agents
                ' Detached items are skipped on purpose. For those, AttachAgent opens a new
                ' session, and AddConnection then reuses the detached item.
                If a.AgentConnect.AgentId.TargetGUID = AgentGuid AndAlso (a.Attached OrElse a Is m_LocalAgent) Then Return a
            Next
        End SyncLock
        Return Nothing
    End Function

    Public Function FindAgentByServerId(ByVal ServerId As Integer) As SPIAgentItem
        SyncLock m_Agents
            For Each a As SPIAgentItem In m_Agents
                If a.ServerId = ServerId Then Return a
            Next
        End SyncLock
        Return Nothing
    End Function

    Public Function FindAgentByServerName(ByVal ServerName As String) As SPIAgentItem
        SyncLock m_Agents
            For Each a As SPIAgentItem In m_Agents
                If String.Equals(a.AgentName, ServerName, StringComparison.OrdinalIgnoreCase) Then Return a
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>Every server is reached on this machine: a name of this machine (or empty, ".", localhost) becomes its own name.</summary>
    Public Function MapToLocalMachine(ByVal ServerName As String) As String
        If IsLocalName(ServerName) Then Return Environment.MachineName
        Return ServerName
    End Function

    Friend Shared Function IsLocalName(ByVal Name As String) As Boolean
        ' Surrounding spaces and leading backslashes are removed, so "\\localhost" and "  \\MYPC"
        ' are treated like "localhost" and "MYPC".
        Name = If(Name, "").Trim.TrimStart("\"c)
        Return Name.Length = 0 OrElse Name = "." OrElse String.Equals(Name, "localhost", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(Name, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function ResolveAddress(ByVal AccessName As String, ByVal ServerName As String) As IPAddress
        Dim Addr As IPAddress = Nothing
        ' An empty access name falls back to the server name.
        If Len(AccessName) = 0 Then AccessName = ServerName
        If IsLocalName(AccessName) Then Return IPAddress.Loopback
        If IPAddress.TryParse(AccessName, Addr) Then Return Addr
        ' Only an IPv4 address is taken, because Connect creates its TcpClient for
        ' AddressFamily.InterNetwork. A host with IPv6 addresses only ends in the "not found"
        ' error.
        For Each a As IPAddress In Dns.GetHostAddresses(AccessName)
            If a.AddressFamily = AddressFamily.InterNetwork Then Return a
        Next
        Throw New AgentException(53, "The agent " & AccessName & " could not be found.")
    End Function

    ''' <summary>
    ''' Opens a session to the agent at AgentAccessName:PortNumber (port 0 is the agent service).
    ''' When AgentGuid is given and the agent found there is another one, OutGuid returns that agent's id.
    ''' Returns Nothing when no agent answers; the reason is left in cSPI's error state.
    ''' </summary>
    Public Function AttachAgent(ByVal ServerName As String, ByVal AgentAccessName As String, ByVal PortNumber As Integer, ByVal ServerId As Integer,
                                ByVal AgentGuid As Guid, ByRef OutGuid As Guid, Optional ByVal WaitForAttach As Boolean = True,
                                Optional ByVal AgentReg1 As String = "", Optional ByVal AgentReg2 As String = "",
                                Optional ByVal Reserved As Integer = -1, Optional ByVal Reserved2 As Object = Nothing) As SPIAgentItem
        ' OutGuid stays empty unless a different agent than the one asked for answers.
        OutGuid = Guid.Empty
        If AgentGuid <> Guid.Empty Then
            ' An attached or local agent with that id is returned without any network traffic.
            Dim Known As SPIAgentItem = FindAgentByGUID(AgentGuid)
            If Known IsNot Nothing Then Return Known
        End If
        Dim Agent As SPIAgentItem = Nothing
        Try
            Dim Conn As AgentConnection = Connect(AgentAccessName, ServerName, PortNumber)
            Dim Hello As AgentConnection.HelloInfo = Conn.RemoteHello
            ' The session is kept even when the GUID differs. The caller learns of the mismatch
            ' through OutGuid.
            If AgentGuid <> Guid.Empty AndAlso Hello.AgentGuid <> AgentGuid Then OutGuid = Hello.AgentGuid
            ' Two access names can lead to the same agent, or to this set itself. Such a duplicate
            ' session is closed, and the existing item is returned.
            Agent = FindAgentByGUID(Hello.AgentGuid)
            If Agent IsNot Nothing Then
                ' A session to this agent is open already (or the agent is our own).
                Conn.Close()
                Return Agent
            End If
            Agent = AddConnection(Conn, False)
            ' A ServerId of 0, or an empty name, leaves the value taken from the hello block
            ' unchanged.
            If ServerId <> 0 Then Agent.ServerId = ServerId
            If Len(ServerName) > 0 Then Agent.AgentName = ServerName
            Agent.AgentAccessName = If(Len(AgentAccessName) > 0, AgentAccessName, Agent.AgentAccessName)
        Catch ex As Exception
            AttachError(ex)
            Trace("Attach to " & AgentAccessName & ":" & PortNumber & " failed: " & ex.Message)
            Return Nothing
        End Try
        Return Agent
    End Function

    Public Function AttachAgent(ByVal ServerName As String, ByVal AgentAccessName As String, ByVal PortNumber As Integer, ByVal ServerId As Integer,
                                ByVal AgentGuid As Guid, ByVal UseServerAgent As Boolean, ByRef OutGuid As Guid, ByVal WaitForAttach As Boolean,
                                ByVal AgentReg1 As String, ByVal AgentReg2 As String, ByVal Reserved As Integer, ByVal Reserved2 As Object) As SPIAgentItem
        Return AttachAgent(ServerName, AgentAccessName, PortNumber, ServerId, AgentGuid, OutGuid, WaitForAttach, AgentReg1, AgentReg2, Reserved, Reserved2)
    End Function

    Private Function Connect(ByVal AccessName As String, ByVal ServerName As String, ByVal Port As Integer) As AgentConnection
        ' Port 0 stands for the agent service, whose port can be changed through SPI_AGENT_PORT.
        If Port = 0 Then Port = AgentServicePort
        Dim Client As New TcpClient(AddressFamily.InterNetwork)
        Dim ar As IAsyncResult = Client.BeginConnect(ResolveAddress(AccessName, ServerName), Port, Nothing, Nothing)
        ' The wait is bounded. If the host never answers, the client is closed and error 121 is
        ' raised instead of blocking for the system's own timeout.
        If Not ar.AsyncWaitHandle.WaitOne(ConnectTimeoutMs, False) Then
            Client.Close()
            Throw New AgentException(121, "The agent at port " & Port & " did not answer.")
        End If
        Client.EndConnect(ar)
        Dim Conn As New AgentConnection(Me, Client)
        ' A connection is accepted only after both sides have exchanged hello blocks. If that
        ' fails within the timeout, the socket is closed and error 64 is raised.
        If Not Conn.Handshake(ConnectTimeoutMs) Then
            Client.Close()
            Throw New AgentException(64, "The agent at port " & Port & " closed the session.")
        End If
        Return Conn
    End Function

    ''' <summary>Binds a session to an item (a known one of the same agent when it is detached) and starts reading.</summary>
    Private Function AddConnection(ByVal Conn As AgentConnection, ByVal Inbound As Boolean) As SPIAgentItem
        Dim Hello As AgentConnection.HelloInfo = Conn.RemoteHello
        Dim Agent As SPIAgentItem = Nothing
        SyncLock m_Agents
            For Each a As SPIAgentItem In m_Agents
                ' A detached item with the same GUID is reused, so the agent keeps its AgentIndex
                ' and any references callers hold to it.
                If a IsNot m_LocalAgent AndAlso Not a.Attached AndAlso a.AgentConnect.AgentId.TargetGUID = Hello.AgentGuid Then Agent = a : Exit For
            Next
            If Agent Is Nothing Then
                Agent = New SPIAgentItem(Me, Conn, Hello.AgentGuid)
                ' The count is read before the add, so the new item's index equals its position in
                ' m_Agents.
                Agent.AgentIndex = m_Agents.Count
                Agent.AgentConnect.AgentId = New SPIAgentItem.TargetID With {.Idx = Agent.AgentIndex, .TargetGUID = Hello.AgentGuid}
                Agent.AgentName = Hello.Computer
                Agent.AgentAccessName = Hello.AccessName
                m_Agents.Add(Agent)
            End If
            ' These fields are refreshed on every (re)connection, because a reused item may meet a
            ' restarted agent on a new port or in a new version.
            Agent.Connection = Conn
            Agent.AgentConnect.AgentPort = Hello.Port
            Agent.agPgmID = CType(Hello.PgmId, SPICommon.AgentPgmIDs)
            Agent.DLL_Version = Hello.Version
            Agent.Inbound = Inbound
        End SyncLock
        ' Conn.Item is set before Start so that anything the session handles after it starts
        ' already belongs to this item.
        Conn.Item = Agent
        Conn.Start()
        Trace(If(Inbound, "Session from ", "Session to ") & Agent.DisplayName(False) & " " & Hello.AgentGuid.ToString("B") & " port " & Hello.Port)
        Return Agent
    End Function

    Private Sub ListenLoop()
        Do While Not m_Disposed
            Dim Client As TcpClient
            Try
                ' Dispose stops the listener, which makes this call throw, so the loop ends there.
                Client = m_Listener.AcceptTcpClient
            Catch ex As Exception
                Exit Do
            End Try
            ' The handshake runs on a pool thread, so a peer that connects but stays silent cannot
            ' hold up accepting others. A failed handshake or any exception closes only that
            ' client.
            ThreadPool.QueueUserWorkItem(Sub()
                                             Try
                                                 Dim Conn As New AgentConnection(Me, Client)
                                                 If Conn.Handshake(ConnectTimeoutMs) Then AddConnection(Conn, True) Else Client.Close()
                                             Catch ex As Exception
                                                 Client.Close()
                                             End Try
                                         End Sub)
        Loop
    End Sub

    ''' <summary>Logs onto an attached agent; a detached one (Attached set False) gets a new session first.</summary>
    Public Function ConnectAgentToSession(ByVal Agent As SPIAgentItem, ByRef ConnectSucceeded As Boolean, Optional ByVal Quiet As Boolean = False,
                                          Optional ByVal WaitForConnect As Boolean = True, Optional ByVal Password As String = "") As SPIException
        ConnectSucceeded = False
        ' The local agent and an agent that is already attached need nothing. Nothing is returned
        ' while ConnectSucceeded stays False.
        If Agent Is Nothing OrElse Agent Is m_LocalAgent OrElse Agent.Attached Then Return Nothing
        Try
            Dim Conn As AgentConnection = Connect(Agent.AgentAccessName, Agent.AgentName, Agent.AgentConnect.AgentPort)
            ' The id is set to the GUID that answered before AddConnection searches by GUID. That
            ' way this detached item takes the new session even if a restarted agent now has
            ' another id, and no second item is added.
            Agent.AgentConnect.AgentId = New SPIAgentItem.TargetID With {.Idx = Agent.AgentIndex, .TargetGUID = Conn.RemoteHello.AgentGuid}
            AddConnection(Conn, False)
            ConnectSucceeded = True
            Return Nothing
        Catch ex As Exception
            ' A failure comes back as an SPIException rather than being thrown. The item stays
            ' detached and can be retried.
            Return New SPIException(cSPI, ex, AgentFileOps.ErrorNumber(ex), ex.Message, SPICommon.EventSeverity.Error, SPICommon.EventCategory.None, "")
        End Try
    End Function

    Public Sub DeleteAllNonLocalAgents()
        Dim Others As List(Of SPIAgentItem)
        SyncLock m_Agents
            ' Items are removed under the lock so lookups stop finding them. They are detached
            ' afterwards, outside the lock.
            Others = m_Agents.FindAll(Function(a) a IsNot m_LocalAgent)
            m_Agents.RemoveAll(Function(a) a IsNot m_LocalAgent)
        End SyncLock
        For Each a As SPIAgentItem In Others
            a.Detach()
        Next
    End Sub

    ''' <summary>A new set of the same program with sessions to the same agents, in the same order.</summary>
    Public Function Clone(ByVal clsSPI As SPICommon, Optional ByVal AllowSessions As Boolean = False, Optional ByVal Reserved1 As Boolean = False,
                          Optional ByVal Reserved2 As Boolean = False, Optional ByVal Reserved3 As Object = Nothing) As SPIAgentSet
        ' The new set gets the same tracing state through TraceCtl and TraceSocks, and a fresh
        ' local agent id.
        Dim NewSet As New SPIAgentSet(clsSPI, AllowSessions, Guid.Empty, False, SPIAgentItem.SPIAgentRequestFlags.None, m_Trace, m_Trace)
        ' The loop starts at 1 because index 0 is the local agent, which the new set made for
        ' itself.
        For i As Integer = 1 To Count - 1
            Dim a As SPIAgentItem = Item(i)
            Dim g As Guid
            Dim c As SPIAgentItem = NewSet.AttachAgent(a.AgentName, a.AgentAccessName, a.AgentConnect.AgentPort, a.ServerId, Guid.Empty, g)
            ' A session that failed (Nothing) leaves its position empty. Any later agent is then
            ' moved to its original index by Reindex.
            If c IsNot Nothing AndAlso c.AgentIndex <> a.AgentIndex Then NewSet.Reindex(c, a.AgentIndex)
        Next
        Return NewSet
    End Function

    ''' <summary>
    ''' Moves Agent to position Index, padding the gaps with empty items that have no session and an
    ''' empty id. For example, list [local, X, c] with c moved to index 4: c is removed (count 2),
    ''' two placeholders take indexes 2 and 3, c is inserted at 4, and every item is renumbered 0 to
    ''' 4.
    ''' </summary>
    Private Sub Reindex(ByVal Agent As SPIAgentItem, ByVal Index As Integer)
        SyncLock m_Agents
            m_Agents.Remove(Agent)
            Do While m_Agents.Count < Index
                m_Agents.Add(New SPIAgentItem(Me, Nothing, Guid.Empty) With {.AgentIndex = m_Agents.Count})
            Loop
            m_Agents.Insert(Index, Agent)
            For i As Integer = 0 To m_Agents.Count - 1
                m_Agents(i).AgentIndex = i
            Next
        End SyncLock
    End Sub

#Region "Handles of files opened here for other agents"
    Friend Function AddHandle(ByVal fs As FileStream, ByVal Conn As AgentConnection, ByVal Session As Guid, ByVal FileSetIdx As Integer) As Integer
        SyncLock OpenHandles
            m_NextHandle += 1
            OpenHandles(m_NextHandle) = New OpenHandle With {.Stream = fs, .Conn = Conn, .Session = Session, .FileSetIdx = FileSetIdx, .Opened = DateTime.UtcNow}
            Return m_NextHandle
        End SyncLock
    End Function

    Friend Sub RemoveHandle(ByVal Id As Integer)
        SyncLock OpenHandles
            OpenHandles.Remove(Id)
        End SyncLock
    End Sub

    ''' <summary>Closes the files a session left open (all files when Conn is Nothing and All is set).</summary>
    Friend Sub CloseHandles(ByVal Conn As AgentConnection, Optional ByVal All As Boolean = False)
        SyncLock OpenHandles
            ' A copy of the entries is walked, because entries are removed from the dictionary
            ' during the loop.
            For Each kv As KeyValuePair(Of Integer, OpenHandle) In OpenHandles.ToArray
                If All OrElse kv.Value.Conn Is Conn Then
                    Try
                        ' A file that fails to close is still removed, and the others are still
                        ' closed.
                        kv.Value.Stream.Close()
                    Catch ex As Exception
                    End Try
                    OpenHandles.Remove(kv.Key)
                End If
            Next
        End SyncLock
    End Sub
#End Region

    Friend Sub OnAsyncBlock(ByVal Agent As SPIAgentItem, ByVal Block As Byte())
        ' At least one byte is allocated, so an empty block still gets a valid pointer, with
        ' Length 0.
        Dim ptr As IntPtr = Marshal.AllocHGlobal(Math.Max(Block.Length, 1))
        Try
            Marshal.Copy(Block, 0, ptr, Block.Length)
            RaiseEvent AsyncMessage(Agent, ptr, Block.Length)
        Finally
            Marshal.FreeHGlobal(ptr)
        End Try
    End Sub

    Friend Sub MonitorPath(ByVal Conn As AgentConnection, ByVal RootPath As String, ByVal Folder As String, ByVal Start As Boolean)
        SyncLock m_Monitors
            ' A monitor is identified by session and RootPath only, so a second start for the same
            ' root with another Folder is ignored.
            Dim Known As AgentMonitor = m_Monitors.Find(Function(m) m.Conn Is Conn AndAlso m.RootPath = RootPath)
            ' True when starting a root that is already monitored, or stopping one that is not.
            ' Both cases do nothing.
            If Start = (Known IsNot Nothing) Then Exit Sub
            If Start Then
                m_Monitors.Add(New AgentMonitor(Me, Conn, RootPath, Folder))
            Else
                m_Monitors.Remove(Known)
                Known.Dispose()
            End If
        End SyncLock
    End Sub

    Friend Sub OnMonitorChange(ByVal Agent As SPIAgentItem, ByVal Change As SPIAgentItem.MonitorChange)
        RaiseEvent MonitorChanged(Agent, Change)
    End Sub

    ''' <summary>Stops monitoring for the session Conn (every folder when All is set).</summary>
    Private Sub StopMonitors(ByVal Conn As AgentConnection, Optional ByVal All As Boolean = False)
        SyncLock m_Monitors
            ' FindAll returns a separate list, so removing from m_Monitors inside the loop is
            ' allowed.
            For Each m As AgentMonitor In m_Monitors.FindAll(Function(x) All OrElse x.Conn Is Conn)
                m_Monitors.Remove(m)
                m.Dispose()
            Next
        End SyncLock
    End Sub

    Friend Sub OnConnectionClosed(ByVal Conn As AgentConnection)
        ' Files and monitors of the session are released first, whether or not an item still owns
        ' it.
        CloseHandles(Conn)
        StopMonitors(Conn)
        Dim Agent As SPIAgentItem = Conn.Item
        ' A session that an item no longer uses must not clear that item. The item may already
        ' have a newer session from a reconnect.
        If Agent Is Nothing OrElse Agent.Connection IsNot Conn Then Exit Sub
        Agent.Connection = Nothing
        Trace("Session closed: " & Agent.DisplayName(False))
        ' During Dispose, closed sessions are expected, so no loss is reported.
        If Not m_Disposed Then RaiseEvent AgentConnectionLost(Agent)
    End Sub

    Friend Sub RaiseLogEvent(ByVal ex As Exception, ByVal Agent As SPIAgentItem)
        RaiseEvent AgentSet_LogEvent(SPICommon.EventSeverity.Error, SPICommon.EventCategory.None, ex.Message, "", False,
                                     If(Agent Is Nothing, "", Agent.AgentName), Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Disposed Then Exit Sub
        ' The flag is set before anything else. ListenLoop then exits, and the sessions closed
        ' below do not raise AgentConnectionLost.
        m_Disposed = True
        Try
            m_Listener.Stop()
        Catch ex As Exception
        End Try
        Dim All As SPIAgentItem()
        SyncLock m_Agents
            ' A copy is taken so that no item is detached while the lock is held.
            All = m_Agents.ToArray
        End SyncLock
        For Each a As SPIAgentItem In All
            a.Detach()
        Next
        ' Everything left is closed last, including files and monitors of sessions that did not
        ' report their closing.
        CloseHandles(Nothing, True)
        StopMonitors(Nothing, True)
    End Sub
End Class
