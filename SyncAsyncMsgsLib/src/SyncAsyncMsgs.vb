Imports System.Runtime.InteropServices
Imports System.Threading
Imports SPICommonLib
Imports SPIAgentSetLib

''' <summary>
''' Message records between the programs of the suite. Each program has an agent set that listens on
''' 127.0.0.1 and registers it in AgentLogons (IdentifySelfInDB); records go out over a session of that set
''' to the other program's set and reach its AsyncEventRecord handler with the same bytes.
''' </summary>
Partial Public Class SyncAsyncMsgs
    Implements IDisposable

    Private cSPI As SPICommon
    Private cSyncCommon As SyncCommonLib.SyncCommon
    Private WithEvents m_AgentSet As SPIAgentSet
    ''' <summary>
    ''' True only when the constructor built the agent set itself. Dispose uses it so that a set
    ''' passed in by the caller is never disposed here.
    ''' </summary>
    Private m_OwnAgentSet As Boolean
    ''' <summary>
    ''' Invoked after every received block, right after AsyncBlockComplete and on the same thread
    ''' that delivered the block.
    ''' </summary>
    Private m_MainThreadCallback As Action
    ''' <summary>
    ''' Guards MonitoredAgents. LockLists and UnlockLists take the same object, so a caller can hold
    ''' it across several reads of the array.
    ''' </summary>
    Private m_ListLock As New Object
    ''' <summary>
    ''' Rows of AgentLogons, read through the columns AgentGUID, AgentPgmID, Computer, AgentIPAddr
    ''' and AgentPort. Every loop over this list holds SyncLock on the list itself.
    ''' </summary>
    Private m_Logons As New List(Of DataRow)

    ''' <summary>Programs that sent a Connect record; a slot is Nothing when not in use.</summary>
    Public MonitoredAgents() As MonitoredAgent = New MonitoredAgent() {}

    ''' <summary>
    ''' Raised once per record, after TrackRecord has updated MonitoredAgents. ptrRec points at the
    ''' record body just past its AgentMsgRecordPrefix, inside the received block.
    ''' </summary>
    Public Event AsyncEventRecord(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal BlkPrefix As AgentMsgBlockPrefix, ByVal RecPrefix As AgentMsgRecordPrefix, ByVal ptrRec As IntPtr)
    ''' <summary>
    ''' In the code shown, OnMainThread is always False, since the event is raised from the agent
    ''' set's message handler.
    ''' </summary>
    Public Event AsyncBlockComplete(ByVal Sender As SyncAsyncMsgs, ByVal OnMainThread As Boolean)
    Public Event ConnectionAdded(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentItem)
    ''' <summary>
    ''' IsPreview is True when the agent's program id equals ProgIdPreview.
    ''' </summary>
    Public Event ConnectionDropped(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal IsPreview As Boolean)
    ''' <summary>
    ''' Index is the agent's slot in MonitoredAgents, found by Array.IndexOf.
    ''' </summary>
    Public Event ChangedLockUserList(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal Index As Integer)

    ''' <summary>AgentSet is the program's own set when it has one; otherwise a set is made for the messages.</summary>
    Public Sub New(ByVal clsSPI As SPICommon, ByVal clsSyncCommon As SyncCommonLib.SyncCommon, Optional ByVal MainThreadCallback As Action = Nothing,
                   Optional ByVal AgentSet As SPIAgentSet = Nothing, Optional ByVal TraceAgents As Boolean = False)
        cSPI = clsSPI
        cSyncCommon = clsSyncCommon
        m_MainThreadCallback = MainThreadCallback
        ' When no set is supplied, one is built with an empty product GUID. TraceAgents is passed
        ' for both trace arguments, and the set is marked as owned.
        If AgentSet Is Nothing Then
            AgentSet = New SPIAgentSet(clsSPI, True, Guid.Empty, False, SPIAgentItem.SPIAgentRequestFlags.None, TraceAgents, TraceAgents)
            m_OwnAgentSet = True
        End If
        m_AgentSet = AgentSet
    End Sub

    Public ReadOnly Property AsyncAgentSet() As SPIAgentSet
        Get
            Return m_AgentSet
        End Get
    End Property

    Public ReadOnly Property LocalAgentId() As Guid
        Get
            ' Written as OrigAgentID into every block sent, and skipped when a record is broadcast
            ' by program id.
            Return m_AgentSet.LocalAgent.AgentConnect.AgentId.TargetGUID
        End Get
    End Property

    Public ReadOnly Property MaxControlBufsize() As Integer
        Get
            Return m_AgentSet.SPIAgent_MaxControlBufsize
        End Get
    End Property

    ''' <summary>
    ''' Each call must be matched by UnlockLists on the same thread, because Monitor.Exit throws
    ''' when the thread does not hold the lock.
    ''' </summary>
    Public Sub LockLists()
        Monitor.Enter(m_ListLock)
    End Sub

    Public Sub UnlockLists()
        Monitor.Exit(m_ListLock)
    End Sub

#Region "Sending"
    ''' <summary>
    ''' Sends one record of type RecType whose body (RecLength bytes) is at ptrRec. The target is Agent, else
    ''' the agent with TargetGUID (attached at AgentAccessName:AgentPort when given), else every attached
    ''' program with the program id AgentPgmId. False when it reached nobody.
    ''' </summary>
    Public Function ASyncMsgSend(ByVal RecType As AgentMsg_RecType, Optional ByVal ptrRec As IntPtr = Nothing, Optional ByVal TargetGUID As Guid = Nothing,
                                 Optional ByVal Agent As SPIAgentItem = Nothing, Optional ByVal AgentPgmId As SPICommon.AgentPgmIDs = 0,
                                 Optional ByVal ComputerName As String = "", Optional ByVal ServerId As Integer = 0, Optional ByVal AgentPort As Integer = 0,
                                 Optional ByVal AgentAccessName As String = "", Optional ByVal RecLength As Integer = 0) As Boolean
        ' A RecLength of 0 or less gives an empty array (upper bound -1), so only the prefix is
        ' sent. A RecLength of 12 gives 12 bytes. Those bytes stay zero when ptrRec is
        ' IntPtr.Zero.
        Dim Body(Math.Max(RecLength, 0) - 1) As Byte
        If RecLength > 0 AndAlso ptrRec <> IntPtr.Zero Then Marshal.Copy(ptrRec, Body, 0, RecLength)
        ' ServerId is accepted but not passed on.
        Return SendRecord(RecType, Body, TargetGUID, Agent, AgentPgmId, ComputerName, AgentPort, AgentAccessName)
    End Function

    ''' <summary>Sends a block its caller built (SPIAsyncInfo header first) to Agent.</summary>
    Public Function ASyncBlockSend(ByVal Agent As SPIAgentItem, ByVal ptrBlock As IntPtr, ByVal Length As Integer, Optional ByVal Index As Integer = -1) As Boolean
        ' Agent must not be Nothing. Its GUID is looked up in our own set, and the agent is
        ' attached again from its name, address and port when it is missing. The block goes out as
        ' the caller built it.
        Dim Target As SPIAgentItem = OurAgent(Agent.AgentConnect.AgentId.TargetGUID, Agent, "", 0, "")
        Return Target IsNot Nothing AndAlso SendBlock(Target, ptrBlock, Length)
    End Function

    Private Function SendBlock(ByVal Target As SPIAgentItem, ByVal ptrBlock As IntPtr, ByVal Length As Integer) As Boolean
        ' A failure comes back as a returned SPIException, not a thrown one. It is logged and
        ' turned into False.
        Dim ex As SPIException = Target.SPIAgent_AsyncMsgSend(ptrBlock, Length, True, False)
        If ex IsNot Nothing Then cSPI.cSPILog.InsertMsg("Message to " & Target.AgentName & " not sent: " & ex.Message, True, True)
        Return ex Is Nothing
    End Function

    Private Function SendRecord(ByVal RecType As AgentMsg_RecType, ByVal Body As Byte(), ByVal TargetGUID As Guid, ByVal Agent As SPIAgentItem,
                                ByVal AgentPgmId As SPICommon.AgentPgmIDs, ByVal ComputerName As String, ByVal AgentPort As Integer,
                                ByVal AgentAccessName As String) As Boolean
        Dim Targets As New List(Of SPIAgentItem)
        ' The target is chosen in this order: an explicit Agent, then TargetGUID, then the program
        ' id. With none of them, Targets stays empty and the result is False. A Nothing from
        ' OurAgent is kept in the list and skipped when sending.
        If Agent IsNot Nothing OrElse TargetGUID <> Guid.Empty Then
            Targets.Add(OurAgent(If(Agent Is Nothing, TargetGUID, Agent.AgentConnect.AgentId.TargetGUID), Agent, ComputerName, AgentPort, AgentAccessName))
        ElseIf AgentPgmId <> 0 Then
            ' Attached programs are preferred. AgentLogons is read only when none of that program
            ' id is attached.
            Targets = AttachedPrograms(AgentPgmId)
            If Targets.Count = 0 Then
                ' None attached yet: every program of that id registered in AgentLogons.
                FindActiveAgentsInDB()
                SyncLock m_Logons
                    For Each Row As DataRow In m_Logons
                        Dim g As New Guid(CStr(Row("AgentGUID")))
                        ' The local agent is excluded, so a program never sends a broadcast to
                        ' itself.
                        If CInt(Row("AgentPgmID")) = CInt(AgentPgmId) AndAlso g <> LocalAgentId Then Targets.Add(OurAgent(g, Nothing, "", 0, ""))
                    Next
                End SyncLock
            End If
        End If
        ' The block layout is SPIAsyncInfo, then the block prefix, then the record prefix, then
        ' the body. With sizes I, B and R and a 12-byte body, Total is I+B+R+12.
        Dim InfoSize As Integer = Marshal.SizeOf(GetType(SPIAgentItem.SPIAsyncInfo))
        Dim BlkSize As Integer = Marshal.SizeOf(GetType(AgentMsgBlockPrefix))
        Dim RecSize As Integer = Marshal.SizeOf(GetType(AgentMsgRecordPrefix))
        Dim Total As Integer = InfoSize + BlkSize + RecSize + Body.Length
        Dim p As IntPtr = Marshal.AllocHGlobal(Total)
        Dim Sent As Boolean
        Try
            WriteBlockHeader(p, Total)
            ' RecLength counts the prefix plus the body (R+12 in that example); the receiver
            ' advances by exactly this amount. A single record is always flagged as the first.
            Marshal.StructureToPtr(New AgentMsgRecordPrefix With {.RecType = RecType, .RecLength = RecSize + Body.Length,
                .Flags = AgentMsgRecordPrefix_Flags.IsFirstRecord}, New IntPtr(p.ToInt64 + InfoSize + BlkSize), False)
            Marshal.Copy(Body, 0, New IntPtr(p.ToInt64 + InfoSize + BlkSize + RecSize), Body.Length)
            ' The same buffer goes to every target. The result is True if at least one send
            ' succeeded.
            For Each t As SPIAgentItem In Targets
                If t IsNot Nothing AndAlso SendBlock(t, p, Total) Then Sent = True
            Next
        Finally
            ' Freed in Finally, so neither a failed send nor an exception leaves the unmanaged
            ' buffer allocated.
            Marshal.FreeHGlobal(p)
        End Try
        Return Sent
    End Function

    ''' <summary>
    ''' StructSize is the whole buffer. MsgLength leaves out the SPIAsyncInfo header, and the
    ''' receiver adds that header back when bounding its record loop. Every block built here carries
    ''' the SendOnly action and this fixed version value.
    ''' </summary>
    Private Sub WriteBlockHeader(ByVal p As IntPtr, ByVal Total As Integer)
        Dim InfoSize As Integer = Marshal.SizeOf(GetType(SPIAgentItem.SPIAsyncInfo))
        Marshal.StructureToPtr(New SPIAgentItem.SPIAsyncInfo With {.StructVersion = &HEA61S, .StructSize = Total,
            .Action = SPIAgentItem.SPIAsyncInfo_Action.SendOnly, .OrigAgentID = LocalAgentId}, p, False)
        Marshal.StructureToPtr(New AgentMsgBlockPrefix With {.MsgApp = cSPI.AgentAppCode, .MsgVersion = 1, .MsgLength = Total - InfoSize}, New IntPtr(p.ToInt64 + InfoSize), False)
    End Sub

    ''' <summary>
    ''' Sends records their maker built (each prefix with its own flags, the body at ptrRecord) in one block to
    ''' TargetGUID, in order; the first record's flags then apply to the whole set (e.g. a new list of file copies).
    ''' </summary>
    Public Function ASyncRecordsSend(ByVal TargetGUID As Guid, ByVal Records As IEnumerable(Of StatusRec)) As Boolean
        Dim Target As SPIAgentItem = OurAgent(TargetGUID, Nothing, "", 0, "")
        ' Records is enumerated three times (Any, Sum and For Each), so it must yield the same
        ' items each time.
        If Target Is Nothing OrElse Not Records.Any Then Return False
        Dim Posn As Integer = Marshal.SizeOf(GetType(SPIAgentItem.SPIAsyncInfo)) + Marshal.SizeOf(GetType(AgentMsgBlockPrefix))
        Dim RecSize As Integer = Marshal.SizeOf(GetType(AgentMsgRecordPrefix))
        ' Each RecLength already includes its prefix. Two records of R+8 and R bytes give Total =
        ' headers + 2R + 8.
        Dim Total As Integer = Posn + Records.Sum(Function(r) r.RecPrefix.RecLength)
        Dim p As IntPtr = Marshal.AllocHGlobal(Total)
        Try
            WriteBlockHeader(p, Total)
            For Each r As StatusRec In Records
                Marshal.StructureToPtr(r.RecPrefix, New IntPtr(p.ToInt64 + Posn), False)
                ' The body size is RecLength minus the prefix size, so RecLength must be at least
                ' the prefix size. A record of exactly that size carries no body. The body is
                ' copied into the block through a managed array.
                Dim Body(r.RecPrefix.RecLength - RecSize - 1) As Byte
                If Body.Length > 0 Then Marshal.Copy(r.ptrRecord, Body, 0, Body.Length) : Marshal.Copy(Body, 0, New IntPtr(p.ToInt64 + Posn + RecSize), Body.Length)
                Posn += r.RecPrefix.RecLength
            Next
            ' Unlike SendRecord, the block goes to the single agent TargetGUID only.
            Return SendBlock(Target, p, Total)
        Finally
            Marshal.FreeHGlobal(p)
        End Try
    End Function

    ''' <summary>The item of our own set for the agent TargetGUID, attaching to it when needed.</summary>
    Private Function OurAgent(ByVal TargetGUID As Guid, ByVal Known As SPIAgentItem, ByVal ComputerName As String, ByVal AgentPort As Integer, ByVal AgentAccessName As String) As SPIAgentItem
        ' An item already in the set is returned as it is, without attaching again.
        Dim a As SPIAgentItem = m_AgentSet.FindAgentByGUID(TargetGUID)
        If a IsNot Nothing Then Return a
        ' The address comes from the first of these that applies: the Known item, then the
        ' AgentLogons row when no port was given, else the caller's name, address and port. No
        ' logon row means Nothing.
        If Known IsNot Nothing Then
            ComputerName = Known.AgentName : AgentAccessName = Known.AgentAccessName : AgentPort = Known.AgentConnect.AgentPort
        ElseIf AgentPort = 0 Then
            Dim Row As DataRow = FindLogon(TargetGUID)
            If Row Is Nothing Then Return Nothing
            ComputerName = CStr(Row("Computer")) : AgentAccessName = CStr(Row("AgentIPAddr")) : AgentPort = CInt(Row("AgentPort"))
        End If
        Dim OutGuid As Guid
        a = m_AgentSet.AttachAgent(ComputerName, AgentAccessName, AgentPort, 0, TargetGUID, OutGuid, True)
        ' An attach that reports a non-empty OutGuid gives Nothing, as does a failed attach.
        If a IsNot Nothing AndAlso OutGuid <> Guid.Empty Then Return Nothing
        Return a
    End Function

    Private Function AttachedPrograms(ByVal AgentPgmId As SPICommon.AgentPgmIDs) As List(Of SPIAgentItem)
        Dim l As New List(Of SPIAgentItem)
        ' Index 0 is not examined. Only attached items whose program id matches are taken.
        For i As Integer = 1 To m_AgentSet.Count - 1
            Dim a As SPIAgentItem = m_AgentSet(i)
            If a IsNot Nothing AndAlso a.Attached AndAlso a.agPgmID = AgentPgmId Then l.Add(a)
        Next
        Return l
    End Function

    ''' <summary>
    ''' UTF-16LE with a terminating null, so "ab" gives 6 bytes and Nothing gives 2. The Len fields
    ''' of the records carry these byte counts, terminator included.
    ''' </summary>
    Private Shared Function Utf16(ByVal s As String) As Byte()
        Return Text.Encoding.Unicode.GetBytes(If(s, "") & ChrW(0))
    End Function

    ''' <summary>
    ''' The array is pinned so that StructureToPtr can write into it. The handle is released in
    ''' Finally.
    ''' </summary>
    Private Shared Function StructBytes(ByVal Rec As Object) As Byte()
        Dim b(Marshal.SizeOf(Rec) - 1) As Byte
        Dim h As GCHandle = GCHandle.Alloc(b, GCHandleType.Pinned)
        Try
            Marshal.StructureToPtr(Rec, h.AddrOfPinnedObject, False)
        Finally
            h.Free()
        End Try
        Return b
    End Function

    ''' <summary>
    ''' The parts are joined in argument order, which fixes the layout the receiver parses: the
    ''' fixed struct first, then the strings.
    ''' </summary>
    Private Shared Function Concat(ByVal ParamArray Parts As Byte()()) As Byte()
        Return Parts.SelectMany(Function(p) p).ToArray
    End Function

    ''' <summary>
    ''' Attaches to the program at AgentAccessName:AgentPort whose agent is TargetGUID and sends it a Connect
    ''' record with this database's GUID, the user and the user's groups.
    ''' </summary>
    Public Function ConnectToAgentForStatus(ByVal AgentName As String, ByVal ServerId As Integer, ByVal TargetGUID As Guid, ByVal AgentPort As Integer,
                                            ByVal AgentAccessName As String, Optional ByVal UserGroups As String = "") As Boolean
        Dim UserId As String = cSPI.SPI_GetLogonId
        ' The Connect body is the struct, the user id, then the groups. The receiver finds the
        ' groups LenUserId bytes after the user id starts. "bob" gives a LenUserId of 8.
        Dim Rec As New AgentMsg_Connect With {.DBGuid = DatabaseGuid(), .LenUserId = Utf16(UserId).Length, .LenUserGroups = Utf16(UserGroups).Length}
        Dim a As SPIAgentItem = OurAgent(TargetGUID, Nothing, AgentName, AgentPort, AgentAccessName)
        If a Is Nothing Then Return False
        ' ServerId is overwritten only when it is non-zero.
        If ServerId <> 0 Then a.ServerId = ServerId
        ' The target is added to our own MonitoredAgents before the record is sent.
        AddMonitored(a, UserId, UserGroups)
        Return SendRecord(AgentMsg_RecType.Connect, Concat(StructBytes(Rec), Utf16(UserId), Utf16(UserGroups)), TargetGUID, a, 0, "", 0, "")
    End Function

    ''' <summary>Attaches to the agent service of a server (port 0 is the agent port) and returns its agent id.</summary>
    Public Function ConnectToAgentService(ByVal AgentName As String, ByVal TargetGUID As Guid, ByVal AgentPort As Integer, ByVal AgentAccessName As String) As Guid
        Dim OutGuid As Guid
        ' Unlike OurAgent, there is no lookup of an existing item and OutGuid is not checked.
        ' Guid.Empty means the attach failed.
        Dim a As SPIAgentItem = m_AgentSet.AttachAgent(AgentName, AgentAccessName, AgentPort, 0, TargetGUID, OutGuid, True)
        If a Is Nothing Then Return Guid.Empty
        Return a.AgentConnect.AgentId.TargetGUID
    End Function

    ''' <summary>Attaches to the scheduler running on ServerName (found in AgentLogons) and returns its agent id.</summary>
    Public Function ConnectToScheduler(ByVal ServerName As String, ByVal TargetGUID As Guid, ByVal AgentPort As Integer, ByVal AgentAccessName As String) As Guid
        ' With no GUID, the scheduler row for ServerName is searched for, ignoring case. The last
        ' matching row wins. AgentPort is then reset to 0 so that OurAgent takes the address from
        ' AgentLogons.
        If TargetGUID = Guid.Empty Then
            FindActiveAgentsInDB()
            SyncLock m_Logons
                For Each Row As DataRow In m_Logons
                    If CInt(Row("AgentPgmID")) = CInt(cSyncCommon.ProgIdScheduler) AndAlso String.Equals(CStr(Row("Computer")), ServerName, StringComparison.OrdinalIgnoreCase) Then
                        TargetGUID = New Guid(CStr(Row("AgentGUID")))
                    End If
                Next
            End SyncLock
            If TargetGUID = Guid.Empty Then Return Guid.Empty
            AgentPort = 0
        End If
        Dim a As SPIAgentItem = OurAgent(TargetGUID, Nothing, ServerName, AgentPort, AgentAccessName)
        Return If(a Is Nothing, Guid.Empty, a.AgentConnect.AgentId.TargetGUID)
    End Function

    Public Function SendDisconnect(ByVal TargetGUID As Guid) As Boolean
        ' The Disconnect record has no body. The entry is removed whether or not the send
        ' succeeded, and no ConnectionDropped event is raised here.
        Dim Sent As Boolean = ASyncMsgSend(AgentMsg_RecType.Disconnect, IntPtr.Zero, TargetGUID)
        Dim a As SPIAgentItem = m_AgentSet.FindAgentByGUID(TargetGUID)
        If a IsNot Nothing Then RemoveMonitored(a)
        Return Sent
    End Function

    ''' <summary>Asks the job ExecId (its agent TargetGUID when known, else found in AgentLogons) to cancel; RelationId 0 cancels the whole job.</summary>
    Public Function SendCancel(ByVal TargetGUID As Guid, ByVal RelationId As Integer, ByVal ExecId As Integer, Optional ByVal Reserved1 As String = "", Optional ByVal Reserved2 As String = "") As Boolean
        ' The lookup is tried once on the current logons and once more after AgentLogons is read
        ' again. The result is False when both fail.
        If TargetGUID = Guid.Empty Then TargetGUID = AgentGuidFromExecId(ExecId)
        If TargetGUID = Guid.Empty Then
            FindActiveAgentsInDB()
            TargetGUID = AgentGuidFromExecId(ExecId)
            If TargetGUID = Guid.Empty Then Return False
        End If
        Dim Rec As New AgentMsg_CancelJob With {.RelationId = RelationId, .ExecId = ExecId}
        Return SendRecord(AgentMsg_RecType.CancelJob, StructBytes(Rec), TargetGUID, Nothing, 0, "", 0, "")
    End Function

    ''' <summary>Tells the job ExecId (or TargetGUID) the user's groups, so that it re-checks the user's rights.</summary>
    Public Function SendSecurityUser(Optional ByVal TargetGUID As Guid = Nothing, Optional ByVal UserGroups As String = "", Optional ByVal ExecId As Integer = 0) As Boolean
        ' Here AgentLogons is always read again before the single lookup by ExecId.
        If TargetGUID = Guid.Empty Then
            FindActiveAgentsInDB()
            TargetGUID = AgentGuidFromExecId(ExecId)
            If TargetGUID = Guid.Empty Then Return False
        End If
        ' The body is the struct followed by the UTF-16 groups. LenUserGroups is their byte count,
        ' terminator included.
        Dim Rec As New AgentMsg_SecurityUser With {.ExecId = ExecId, .LenUserGroups = Utf16(UserGroups).Length}
        Return SendRecord(AgentMsg_RecType.recSecurityUser, Concat(StructBytes(Rec), Utf16(UserGroups)), TargetGUID, Nothing, 0, "", 0, "")
    End Function
#End Region

#Region "Receiving"
    Private Sub m_AgentSet_AsyncMessage(ByVal Agent As SPIAgentItem, ByVal ptrBlock As IntPtr, ByVal Length As Integer) Handles m_AgentSet.AsyncMessage
        Dim InfoSize As Integer = Marshal.SizeOf(GetType(SPIAgentItem.SPIAsyncInfo))
        Dim BlkSize As Integer = Marshal.SizeOf(GetType(AgentMsgBlockPrefix))
        Dim RecSize As Integer = Marshal.SizeOf(GetType(AgentMsgRecordPrefix))
        ' A block too short for both headers is dropped entirely, and neither AsyncBlockComplete
        ' nor the callback runs.
        If Length < InfoSize + BlkSize Then Exit Sub
        Dim Blk As AgentMsgBlockPrefix = CType(Marshal.PtrToStructure(New IntPtr(ptrBlock.ToInt64 + InfoSize), GetType(AgentMsgBlockPrefix)), AgentMsgBlockPrefix)
        Dim Posn As Integer = InfoSize + BlkSize
        ' MsgLength is counted from after SPIAsyncInfo, so InfoSize is added back. Taking the
        ' minimum keeps reads within Length: with Length 100, InfoSize 40 and MsgLength 50,
        ' BlockEnd is 90.
        Dim BlockEnd As Integer = Math.Min(Length, InfoSize + Blk.MsgLength)
        Do While Posn + RecSize <= BlockEnd
            Dim Rec As AgentMsgRecordPrefix = CType(Marshal.PtrToStructure(New IntPtr(ptrBlock.ToInt64 + Posn), GetType(AgentMsgRecordPrefix)), AgentMsgRecordPrefix)
            ' A record shorter than its prefix, or one running past BlockEnd, ends the whole
            ' block. Records before it have already been delivered. The first test also guarantees
            ' that Posn always moves forward.
            If Rec.RecLength < RecSize OrElse Posn + Rec.RecLength > BlockEnd Then Exit Do
            Dim ptrRec As New IntPtr(ptrBlock.ToInt64 + Posn + RecSize)
            ' An exception in tracking or in a handler is reported, and parsing continues with the
            ' next record.
            Try
                TrackRecord(Agent, Blk, Rec, ptrRec)
                RaiseEvent AsyncEventRecord(Me, Agent, Blk, Rec, ptrRec)
            Catch ex As Exception
                cSPI.SPI_ErrAttach(0, , , , , , , , ex)
            End Try
            Posn += Rec.RecLength
        Loop
        ' Raised even when no record was valid.
        RaiseEvent AsyncBlockComplete(Me, False)
        If m_MainThreadCallback IsNot Nothing Then m_MainThreadCallback()
    End Sub

    ''' <summary>Keeps MonitoredAgents in step with the Connect, Disconnect, security and lock-user records.</summary>
    Private Sub TrackRecord(ByVal Agent As SPIAgentItem, ByVal Blk As AgentMsgBlockPrefix, ByVal Rec As AgentMsgRecordPrefix, ByVal ptrRec As IntPtr)
        Select Case Rec.RecType
            Case AgentMsg_RecType.Connect
                ' Marshal.SizeOf(Rec) is the record-prefix size. Only the fixed part is checked,
                ' not the strings that follow.
                If Rec.RecLength < Marshal.SizeOf(Rec) + Marshal.SizeOf(GetType(AgentMsg_Connect)) Then Exit Sub
                Dim c As AgentMsg_Connect = CType(Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_Connect)), AgentMsg_Connect)
                Dim p As New IntPtr(ptrRec.ToInt64 + Marshal.SizeOf(c))
                ' Characters are bytes/2 minus the terminator, so a LenUserId of 8 gives 3
                ' characters. Math.Max keeps a length of 0 or 1 from going negative.
                Dim UserId As String = Marshal.PtrToStringUni(p, Math.Max(c.LenUserId \ 2 - 1, 0))
                Dim Groups As String = Marshal.PtrToStringUni(New IntPtr(p.ToInt64 + c.LenUserId), Math.Max(c.LenUserGroups \ 2 - 1, 0))
                ' ConnectionAdded is raised only for a new entry. A repeated Connect just
                ' refreshes the user and groups.
                If AddMonitored(Agent, UserId, Groups) Then RaiseEvent ConnectionAdded(Me, Agent)
            Case AgentMsg_RecType.Disconnect
                ' The event is raised only when the agent had an entry.
                If RemoveMonitored(Agent) Then RaiseEvent ConnectionDropped(Me, Agent, Agent.agPgmID = cSyncCommon.ProgIdPreview)
            Case AgentMsg_RecType.recSecurityUser
                ' Here the groups string follows AgentMsg_SecurityUser.
                Dim s As AgentMsg_SecurityUser = CType(Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_SecurityUser)), AgentMsg_SecurityUser)
                Dim m As MonitoredAgent = FindMonitored(Agent)
                If m IsNot Nothing Then m.UserGroups = Marshal.PtrToStringUni(New IntPtr(ptrRec.ToInt64 + Marshal.SizeOf(s)), Math.Max(s.LenUserGroups \ 2 - 1, 0))
            Case AgentMsg_RecType.recRequestLockStatus
                ' An Admin program names the users whose locks it follows, as a list of strings ending in an empty one.
                If Agent.agPgmID <> SPICommon.AgentPgmIDs.Admin Then Exit Sub
                Dim m As MonitoredAgent = FindMonitored(Agent)
                If m Is Nothing Then Exit Sub
                Dim Users As New Dictionary(Of String, InternalLockStatuses)
                ' RecEnd is the end of the body, which is RecLength minus the prefix size.
                Dim Posn As Long = ptrRec.ToInt64, RecEnd As Long = ptrRec.ToInt64 + Rec.RecLength - Marshal.SizeOf(Rec)
                Do While Posn < RecEnd
                    Dim u As String = Marshal.PtrToStringUni(New IntPtr(Posn))
                    If u.Length = 0 Then Exit Do
                    ' Each name advances (length + 1) * 2 bytes, so "ann" moves 8 bytes.
                    Posn += (u.Length + 1) * 2
                    ' Keys are lower case, so names that differ only in case collapse into one. A
                    ' user still listed keeps the lock statuses it had. Users no longer listed are
                    ' dropped when the dictionary is replaced.
                    If Not Users.ContainsKey(u.ToLower) Then
                        Users(u.ToLower) = If(m.LockUserIds IsNot Nothing AndAlso m.LockUserIds.ContainsKey(u.ToLower), m.LockUserIds(u.ToLower), New InternalLockStatuses)
                    End If
                Loop
                m.LockUserIds = Users
                RaiseEvent ChangedLockUserList(Me, Agent, Array.IndexOf(MonitoredAgents, m))
        End Select
    End Sub

    ''' <summary>
    ''' A lost connection is handled like a Disconnect record.
    ''' </summary>
    Private Sub m_AgentSet_AgentConnectionLost(ByVal Agent As SPIAgentItem) Handles m_AgentSet.AgentConnectionLost
        If RemoveMonitored(Agent) Then RaiseEvent ConnectionDropped(Me, Agent, Agent.agPgmID = cSyncCommon.ProgIdPreview)
    End Sub

    Private Function FindMonitored(ByVal Agent As SPIAgentItem) As MonitoredAgent
        ' SyncLock is reentrant, so AddMonitored can call this while it already holds the lock.
        SyncLock m_ListLock
            For Each m As MonitoredAgent In MonitoredAgents
                If m IsNot Nothing AndAlso m.Agent Is Agent Then Return m
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>Adds Agent to MonitoredAgents (a free slot first); False when it was there already.</summary>
    Private Function AddMonitored(ByVal Agent As SPIAgentItem, ByVal UserId As String, ByVal UserGroups As String) As Boolean
        SyncLock m_ListLock
            Dim m As MonitoredAgent = FindMonitored(Agent)
            If m IsNot Nothing Then
                m.UserId = UserId : m.UserGroups = UserGroups
                Return False
            End If
            m = New MonitoredAgent With {.Agent = Agent, .UserId = UserId, .UserGroups = UserGroups}
            ' The first free slot is reused, so other entries keep their indices. {A, Nothing, C}
            ' places the new entry at 1, while {A, C} grows to length 3 and uses slot 2.
            Dim Slot As Integer = Array.IndexOf(MonitoredAgents, Nothing)
            If Slot < 0 Then
                Slot = MonitoredAgents.Length
                ReDim Preserve MonitoredAgents(Slot)
            End If
            MonitoredAgents(Slot) = m
            Return True
        End SyncLock
    End Function

    Private Function RemoveMonitored(ByVal Agent As SPIAgentItem) As Boolean
        SyncLock m_ListLock
            For i As Integer = 0 To MonitoredAgents.Length - 1
                If MonitoredAgents(i) IsNot Nothing AndAlso MonitoredAgents(i).Agent Is Agent Then
                    ' The slot is cleared rather than removed, so the indices of the remaining
                    ' entries do not change.
                    MonitoredAgents(i) = Nothing
                    Return True
                End If
            Next
        End SyncLock
        Return False
    End Function

    Public Function IsAgentAttached(ByVal TargetGUID As Guid) As Boolean
        ' An unknown GUID gives False.
        Dim a As SPIAgentItem = m_AgentSet.FindAgentByGUID(TargetGUID)
        Return a IsNot Nothing AndAlso a.Attached
    End Function
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only a set built in the constructor is disposed. The reference is cleared in either
        ' case.
        If m_OwnAgentSet AndAlso m_AgentSet IsNot Nothing Then m_AgentSet.Dispose()
        m_AgentSet = Nothing
    End Sub
End Class
