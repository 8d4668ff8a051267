' Keeps the in-memory set of known servers and keeps it in step with the Servers table of a
' DBServers dataset; each SPIServerItem sits at the array index equal to its ServerId. Initialize
' loads rows either from a supplied XML dataset or through the SPIAdoNet adapters, builds or
' reuses items through AddServer, and links agents in the SPIAgentSet to their servers. AddServer
' looks items up with FindServer and, when nothing matches, may save pending changes and reload
' the table, at most once per ten-second window. UpdateDatabase has every item write its record
' into its row, then saves the changed rows, or only accepts them in XML mode.
Imports SPIDBLib
Imports SPICommonLib
Imports SPICommonLib.SPIMsgManager
Imports SPIDBDataset
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports SPIDBDataset.DBServersTableAdapters
Imports SPIAgentSetLib
Imports SPILicenseLib.SPICrypto.Symmetric

Public Class SPIServerSet
    Implements IDisposable
    Private Const ModuleName As String = "SPIServerSet"

    ''' <summary>
    ''' Indexed by ServerId. AddServer never fills slot 0 and every loop starts at 1, so the local
    ''' server for id 0 is reached through m_LocalServer in Item. Empty slots stay Nothing after
    ''' Remove or after a detached row is dropped.
    ''' </summary>
    Private m_Servers() As SPIServerItem = {}               'Array for each server type element
    ''' <summary>
    ''' Earliest time at which AddServer may reload the table for a server it cannot find.
    ''' Initialize pushes it ten seconds ahead on every call, so lookups for unknown names cannot
    ''' start back-to-back reloads.
    ''' </summary>
    Private m_NextTableReload As Date = Date.UtcNow.AddSeconds(10)
    ''' <summary>
    ''' Prepared commands for IsAgent, kept across calls so ExecutePreparedCmd can reuse them.
    ''' </summary>
    Private m_CmdSQLRootCountForAgent As SqlClient.SqlCommand
    Private m_CmdOleRootCountForAgent As OleDb.OleDbCommand
    Private m_AgentSet As SPIAgentSet
    ''' <summary>
    ''' True only when the constructor built its own SPIAgentSet. Dispose then disposes that set but
    ''' leaves a set passed in by the caller alone.
    ''' </summary>
    Private m_LocalAgentSet As Boolean
    Private m_cAdoNet As SPIAdoNet
    Private m_daSQLServers As SqlClient.SqlDataAdapter
    Private m_daOLEServers As OleDb.OleDbDataAdapter
    Private m_LocalServer As SPIServerItem
    Friend XMLDataset As Boolean               ' Whether updates go to XML dataset or db
    Friend ServersTables As New DBServers

    Public Event ServerSet_LogEvent(ByVal EventSeverity As SPICommon.EventSeverity, _
                                ByVal EventCategory As SPICommon.EventCategory, _
                                ByVal EventDesc As String, _
                                ByVal FileName As String, _
                                ByVal ForceEntry As Boolean, _
                                ByVal AgentName As String, _
                                ByVal SPIException As SPIException)
    Public Event GettingServerInfo(ByVal ServerName As String)
    Public ServerRecReChecks As Integer

    Public ReadOnly Property LocalServer() As SPIServerItem
        Get
            LocalServer = m_LocalServer
        End Get
    End Property

    Public Sub ClearServerPrivileges()
        Dim s As Integer
        ' Starts at 1 because slot 0 is never filled.
        For s = 1 To UBound(m_Servers)
            If m_Servers(s) IsNot Nothing Then
                m_Servers(s).PrivilegesEnabled = SPIAgentItem.TokenPrivileges.None
            End If
        Next
    End Sub

    Public Sub Initialize(Optional ByVal XMLData As DataSet = Nothing)
        Dim IsOpen As Boolean
        Dim x As Integer
        Dim iReturn As Integer
        Dim srv As SPIServerItem
        Dim row As DataRow

        Try
            ' The returned value goes back to SPI_RoutinePop in Finally, so push and pop stay
            ' paired on every exit path of the Try.
            iReturn = cSPI.SPI_RoutinePush("SPIServerSet.Initialize")
            ' With neither an XML dataset nor a database there is nothing to load, and the set
            ' stays as it was.
            If XMLData Is Nothing AndAlso cAdoNet Is Nothing Then Exit Sub
            If XMLData IsNot Nothing Then
                XMLDataset = True
                ' XML mode: every row becomes an item with its stored ServerId, and AllowReload is
                ' False so AddServer cannot start a database reload in the middle of this load.
                For x = 0 To XMLData.Tables("Servers").Rows.Count - 1
                    row = XMLData.Tables("Servers").Rows(x)
                    srv = AddServer(CType(row("ServerName"), String), _
                                    cSPI.SPI_StringFromObj(row("AgentAccessName")), _
                                    "", _
                                    Nothing, _
                                    Nothing, _
                                    False, _
                                    CInt(row("ServerId")), _
                                    False)
                    With srv
                        .AgentReg1 = ""
                        .AgentReg2 = ""
                        .Flags = CType(row("Flags"), SPIServerItem.ServersFlags)
                        ' Items built from XML data are always marked as having a running agent,
                        ' whatever the stored Flags say.
                        .Flags = .Flags Or SPIServerItem.ServersFlags.AgentRunning
                        .PortNumber = CInt(row("PortNumber"))
                    End With
                Next
                ' Leaves the table with no pending changes, so a later UpdateDatabase in XML mode
                ' starts from a clean state.
                ServersTables.AcceptChanges()
            Else
                ' Old adapters are disposed before DataAdapterInit builds new ones, because a
                ' repeated Initialize call would otherwise leave them behind.
                If m_daOLEServers IsNot Nothing Then m_daOLEServers.Dispose() : m_daOLEServers = Nothing
                If m_daSQLServers IsNot Nothing Then m_daSQLServers.Dispose() : m_daSQLServers = Nothing
                cAdoNet.DataAdapterInit(ServersTables.Servers, True, m_daSQLServers, m_daOLEServers)
                If cAdoNet.IsSqlServer Then
                    With m_daSQLServers.UpdateCommand
                        ' p + 7 keeps the text up to and including " WHERE " (seven characters).
                        ' The generated match on every original column is replaced by a match on
                        ' ServerId alone, so an update fails only when the row itself has gone.
                        Dim p As Integer = .CommandText.IndexOf(" WHERE ")
                        .CommandText = .CommandText.Substring(0, p + 7) & _
                                       "[ServerId] = @Original_ServerId"
                        ' Walks backwards so RemoveAt does not shift parameters that are still to
                        ' be checked. Every @Original_ parameter except @Original_ServerId is
                        ' removed to fit the shortened WHERE clause.
                        For p = .Parameters.Count - 1 To 0 Step -1
                            With .Parameters(p)
                                If .ParameterName.StartsWith("@Original_") _
                                        AndAlso Not .ParameterName = "@Original_ServerId" Then
                                    m_daSQLServers.UpdateCommand.Parameters.RemoveAt(p)
                                End If
                            End With
                        Next
                    End With
                Else
                    With m_daOLEServers.UpdateCommand
                        Dim p As Integer = .CommandText.IndexOf(" WHERE ")
                        .CommandText = .CommandText.Substring(0, p + 7) & _
                                       "[ServerId] = ?"
                        ' OLE DB parameters are positional (?), so they are matched by
                        ' SourceVersion and SourceColumn rather than by name. All original-version
                        ' parameters go, including the null-mapping one for ServerId, which leaves
                        ' exactly the one "[ServerId] = ?" needs.
                        For p = .Parameters.Count - 1 To 0 Step -1
                            With .Parameters(p)
                                If .SourceVersion = DataRowVersion.Original Then
                                    If Not .SourceColumn = "ServerId" _
                                            OrElse .SourceColumnNullMapping Then
                                        m_daOLEServers.UpdateCommand.Parameters.RemoveAt(p)
                                    End If
                                End If
                            End With
                        Next
                    End With
                End If
                Dim dr As DBServers.ServersRow
                ' Fills the Servers table from the database. Each row then goes through AddServer,
                ' which reuses an item found by name, access name or SID and gives it the fresh
                ' row, or else builds a new item at the row's ServerId.
                cAdoNet.DataAdapterFill(ServersTables.Servers, ServersTables, m_daSQLServers, m_daOLEServers)
                For Each dr In ServersTables.Servers
                    With dr
                        ' A row with an empty ServerName takes its AgentAccessName as the name
                        ' before matching.
                        If Len(.ServerName) = 0 Then
                            .ServerName = .AgentAccessName
                        End If
                        AddServer(.ServerName, .AgentAccessName, .SID, dr, Nothing, (.Flags And SPIServerItem.ServersFlags.FTP) <> 0, _
                                  .ServerId, False)
                    End With
                Next
            End If

            ' After a refill, items whose rows are now detached no longer have a table row and are
            ' dropped from the array. Slot 0 is included, even though it is never filled.
            For x = m_Servers.Count() - 1 To 0 Step -1
                If m_Servers(x) IsNot Nothing _
                    AndAlso m_Servers(x).m_ServersRow.RowState = DataRowState.Detached Then
                    m_Servers(x) = Nothing
                End If
            Next
            If m_LocalServer Is Nothing Then
                ' The local machine is added only once, and AddServer is called with ServerId 0,
                ' so it gets the first free slot.
                m_LocalServer = AddServer(cSPI.SPI_GetComputerName(), "", "", Nothing, Nothing, False, 0, False)
            End If
            If XMLData Is Nothing Then
                ' Any changes made while loading, such as renamed rows, are written back straight
                ' away in database mode.
                UpdateDatabase()
                If IsOpen Then cAdoNet.CloseDB()
            End If
            ' Agents that still have ServerId 0 are linked by matching their agent name and access
            ' name against the servers just loaded.
            AgentSet.LocalAgent.ServerId = LocalServer.ServerId
            For x = 0 To AgentSet.Count() - 1
                Dim ai As SPIAgentItem = AgentSet.Item(x)
                If ai IsNot Nothing Then
                    If ai.ServerId = 0 Then
                        Dim si As SPIServerItem = FindServer(ai.AgentName, ai.AgentAccessName, "")
                        If si IsNot Nothing Then
                            ai.ServerId = si.ServerId
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            ' Set in Finally so the ten-second window restarts even if loading failed, which also
            ' limits AddServer to one reload per lookup loop.
            m_NextTableReload = Date.UtcNow.AddSeconds(10)
            cSPI.SPI_RoutinePop(iReturn)
        End Try
    End Sub

    Default Public ReadOnly Property Item(ByVal ServerId As Integer) As SPIServerItem
        Get
            ' Id 0 means the local server. Any other id outside the array bounds throws
            ' IndexOutOfRangeException, and an empty slot returns Nothing.
            If ServerId = 0 Then
                Item = m_LocalServer
            Else
                Item = m_Servers(ServerId)
            End If
        End Get
    End Property
    Public Function Count() As Integer
        ' Returns the highest slot index, so empty slots are counted as well.
        Count = UBound(m_Servers)
    End Function

    '--- IDisposable Support -------------------------------------------------------------
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' False means the call does not come from a finalizer, so the full cleanup below runs.
        Dispose(False)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Overloads Sub Dispose(ByVal FromFinalize As Boolean)
        ' NEVER reference class variables! This routine may be called from the Finalize event.
        Try
            ' From a finalizer the code only logs the call stack and returns. Other managed
            ' objects may already be finalized by then.
            If FromFinalize Then
                cSPI.cSPILog.InsertMsg("SPIServerSet.Finalize called", True, True) 'only get us the call stack
                Exit Sub
            End If
            Dim iReturn As Integer = cSPI.SPI_RoutinePush("SPIServerSet.Dispose")

            If m_Servers IsNot Nothing Then
                Dim x As Integer
                For x = 1 To UBound(m_Servers)
                    If m_Servers(x) IsNot Nothing Then
                        ' The handler is detached before disposing so a disposed item no longer
                        ' raises events into this set.
                        RemoveHandler m_Servers(x).GettingServerInfo, AddressOf m_Server_GettingServerInfo
                        m_Servers(x).Dispose()
                        m_Servers(x) = Nothing
                    End If
                Next
            End If

            If m_daOLEServers IsNot Nothing Then m_daOLEServers.Dispose() : m_daOLEServers = Nothing
            If m_daSQLServers IsNot Nothing Then m_daSQLServers.Dispose() : m_daSQLServers = Nothing
            ' The agent set is disposed only when this instance created it in the constructor.
            If m_LocalAgentSet AndAlso m_AgentSet IsNot Nothing Then m_AgentSet.Dispose() : m_AgentSet = Nothing
            m_LocalServer = Nothing

            GC.SuppressFinalize(Me)
            cSPI.SPI_RoutinePop(iReturn)

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            '--- DO NOT SHOW ERROR --- notification -------------------------------------------
        End Try
    End Sub

    ''' <summary>
    ''' Lookup order: a SID match wins at once when the access name also agrees, or when no access
    ''' name was given. Otherwise an access-name match is preferred over a server-name match.
    ''' Because each later match overwrites the earlier one, the highest-index item of each kind is
    ''' returned. Example: for ("SRVA", "", ""), the access name defaults to "SRVA", and an item
    ''' whose AgentAccessName is "srva" beats another item whose ServerName is "SRVA".
    ''' </summary>
    Public Function FindServer(ByVal ServerName As String, _
                           Optional ByVal AgentAccessName As String = "", Optional ByVal SID As String = "") As SPIServerItem
        Dim x As Integer
        Dim z As SPIServerItem
        Dim FirstMatchAAn, FirstMatchName As SPIServerItem

        Dim iReturn As Integer
        Try
            iReturn = cSPI.SPI_RoutinePush("SPIServerSet.FindServer")
            cSPI.cSPILog.InsertMsg(String.Format("Requesting ServerName={0}, AgentAccessName={1}, SID={2}", _
                                                 ServerName, AgentAccessName, SID), True, True)

            ' An empty access name defaults to the server name, so it stays empty only when both
            ' arguments are empty.
            If Len(AgentAccessName) = 0 Then
                AgentAccessName = ServerName
            End If
            FirstMatchName = Nothing
            FirstMatchAAn = Nothing
            For x = 1 To UBound(m_Servers)
                z = m_Servers(x)
                If z IsNot Nothing Then
                    ' SID and name comparisons ignore case. An empty SID skips the SID branch
                    ' entirely.
                    If Len(SID) <> 0 AndAlso z.SID.Equals(SID, StringComparison.InvariantCultureIgnoreCase) Then
                        If Len(ServerName) > 0 _
                                AndAlso Not ServerName.ToUpper() = z.ServerName.ToUpper() Then
                            cSPI.cSPILog.InsertMsg( _
                                      String.Format("SID={0} is for AgentAccessName={1}, ServerName={2}. " & _
                                                    "It does not match the target AgentAccessName={3}, ServerName={4}.", _
                                                    z.SID, z.AgentAccessName, z.ServerName, _
                                                    AgentAccessName, ServerName), True, True)
                            ' A SID whose item has a different server name is treated as belonging
                            ' to another machine. The item is not checked further by name or
                            ' access name.
                            Continue For
                        End If
                        If z.AgentAccessName.Equals(AgentAccessName, StringComparison.InvariantCultureIgnoreCase) OrElse _
                            Len(AgentAccessName) = 0 Then
                            cSPI.cSPILog.InsertMsg("Matched on SID and maybe AgentAccesName", True, True)
                            FindServer = z
                            Exit Function
                        End If
                        ' The SID matched but the access name differs. The item still goes on to
                        ' the plain name checks below.
                        cSPI.cSPILog.InsertMsg( _
                                  String.Format("SID={0} is for AgentAccessName={1}, ServerName={2}. " & _
                                                "It does not match the target AgentAccessName={3}, ServerName={4}.", _
                                                z.SID, z.AgentAccessName, z.ServerName, _
                                                AgentAccessName, ServerName), True, True)
                    End If
                    If Len(AgentAccessName) > 0 AndAlso z.AgentAccessName.Equals(AgentAccessName, StringComparison.InvariantCultureIgnoreCase) Then
                        FirstMatchAAn = z
                        cSPI.cSPILog.InsertMsg("Matched on AgentAccesName", True, True)
                    End If
                    If Len(ServerName) > 0 AndAlso z.ServerName.Equals(ServerName, StringComparison.InvariantCultureIgnoreCase) Then
                        FirstMatchName = z
                        cSPI.cSPILog.InsertMsg("Matched on ServerName", True, True)
                    End If
                End If
            Next
            If FirstMatchAAn IsNot Nothing Then
                FindServer = FirstMatchAAn
            Else
                FindServer = FirstMatchName
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(iReturn)
        End Try

    End Function

    ''' <summary>
    ''' Returns the existing item when FindServer matches, updating its id, access name and row.
    ''' Otherwise it builds a new item at ServerId, or at the first free slot when ServerId is 0.
    ''' Callers that load the table pass AllowReload = False so a lookup cannot reload the data they
    ''' are iterating.
    ''' </summary>
    Public Function AddServer(ByVal ServerName As String, ByVal AgentAccessName As String, _
           ByVal SID As String, Optional ByVal ServersRow As DataRow = Nothing, _
           Optional ByVal Agent As SPIAgentItem = Nothing, _
           Optional ByVal IsFTP As Boolean = False, _
           Optional ByVal ServerId As Integer = Nothing, _
           Optional ByVal AllowReload As Boolean = True) As SPIServerItem
        Dim i As Integer
        Dim xSI As SPIServerItem = Nothing

        Dim iReturn As Integer
        Try
            iReturn = cSPI.SPI_RoutinePush("SPIServerSet.AddServer " & ServerName)
            ' The name is mapped through the agent set first, so local-machine aliases resolve to
            ' the same item.
            ServerName = AgentSet.MapToLocalMachine(ServerName)
            ' When the access name is longer than 31 characters and the server name is dotted, the
            ' access name becomes the server name. It is also written into the row with its
            ' Security column recomputed through TranslateTo.
            If Len(AgentAccessName) > 31 _
                    AndAlso ServerName.Contains(".") Then
                ServerName = AgentAccessName
                CType(ServersRow, DBServers.ServersRow).ServerName = ServerName
                CType(ServersRow, DBServers.ServersRow).Security = _
                    SPILicenseLib.SPICrypto.Symmetric.TranslateTo(ServerName, 3)
            End If

            Dim FirstPass As Boolean = True
            ' Runs at most twice. A miss while the reload time has passed saves pending changes
            ' and calls Initialize, which pushes m_NextTableReload ahead, so the second miss
            ' leaves the loop and a new item is built.
            While FirstPass
                xSI = FindServer(ServerName, AgentAccessName, SID)
                If xSI IsNot Nothing Then
                    If ServerId <> 0 Then
                        xSI.ServerId = ServerId
                    End If
                    ' Replaces an access name that had only defaulted to the server name (see
                    ' below) with the real one now supplied.
                    If Len(AgentAccessName) > 0 _
                            AndAlso xSI.AgentAccessName.Equals(ServerName, _
                                                        StringComparison.InvariantCultureIgnoreCase) Then
                        xSI.AgentAccessName = AgentAccessName
                    End If
                    If ServersRow IsNot Nothing Then
                        xSI.m_ServersRow = CType(ServersRow, DBServers.ServersRow)
                    End If
                    Exit Function
                ElseIf Date.UtcNow >= m_NextTableReload AndAlso _
                        Not XMLDataset AndAlso AllowReload Then
                    UpdateDatabase()
                    Initialize()
                Else
                    FirstPass = False
                End If
            End While

            If ServerId = 0 Then
                ' With all slots 1..UBound filled, the For loop ends with i = UBound + 1 and the
                ' array grows by one. Example: starting from the empty array (UBound -1), the loop
                ' body never runs, i stays 1, and the array is resized to slots 0 and 1.
                For i = 1 To UBound(m_Servers)
                    If m_Servers(i) Is Nothing Then Exit For
                Next
            Else
                ' An explicit id is used as the slot index as given, replacing any item already
                ' stored there.
                i = ServerId
            End If

            If i > UBound(m_Servers) Then
                ReDim Preserve m_Servers(i)
            End If
            If Len(AgentAccessName) = 0 Then
                AgentAccessName = ServerName
            End If

            xSI = New SPIServerItem(Me, ServerName, AgentAccessName, i, CType(ServersRow, DBServers.ServersRow), Agent, IsFTP)
            ' Each item's GettingServerInfo is forwarded through this set's own event, carrying
            ' the item's display name.
            AddHandler xSI.GettingServerInfo, AddressOf m_Server_GettingServerInfo
            m_Servers(i) = xSI

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            ' Assigned in Finally so the item found or built is returned. On the early Exit
            ' Function it is the existing item.
            AddServer = xSI
            cSPI.SPI_RoutinePop(iReturn)
        End Try
    End Function

    Public Sub Remove(ByVal ServerId As Integer, _
                      Optional ByVal DeleteServerRow As Boolean = False)
        ' The item is always disposed and its slot cleared. The row is deleted and saved only when
        ' DeleteServerRow is True.
        If m_Servers(ServerId) IsNot Nothing Then
            If DeleteServerRow Then
                m_Servers(ServerId).DeleteServer()
                UpdateDatabase()
            ElseIf m_Servers(ServerId).m_ServersRow.RowState = DataRowState.Added Then
                ' A row never saved goes with its item, so the next save does not write it.
                m_Servers(ServerId).m_ServersRow.RejectChanges()
            End If
            RemoveHandler m_Servers(ServerId).GettingServerInfo, AddressOf m_Server_GettingServerInfo
            m_Servers(ServerId).Dispose()
            m_Servers(ServerId) = Nothing
        End If
    End Sub

    Public Function UpdateDatabase() As Boolean
        Dim iResult As Integer
        Dim IsOpen As Boolean
        Dim bWritten As Boolean
        Dim iReturn As Integer
        Try
            iReturn = cSPI.SPI_RoutinePush("SPIServerSet.UpdateDatabase")
            Dim x As Integer
            ' Each item first copies its state into its row. Only then are the table's pending
            ' changes checked and saved.
            For x = 1 To UBound(m_Servers)
                If m_Servers(x) IsNot Nothing Then
                    bWritten = m_Servers(x).WriteServersRecord()
                End If
            Next
            ' Returns False when there is nothing to save.
            If ServersTables.Servers.GetChanges IsNot Nothing Then
                If XMLDataset Then
                    ' In XML mode nothing is written anywhere; the changes are only accepted.
                    ServersTables.AcceptChanges()
                    UpdateDatabase = True
                Else
                    ' The connection is closed afterwards only when OpenDatabase reports through
                    ' IsOpen that it opened it.
                    cAdoNet.OpenDatabase("", IsOpen)
                    iResult = cAdoNet.DataAdapterUpdate(ServersTables.Servers, _
                                                m_daSQLServers, m_daOLEServers)
                    ' True only when the adapter reports at least one affected row.
                    UpdateDatabase = iResult > 0
                    If IsOpen Then cAdoNet.CloseDB()
                End If
            End If

        Catch ex As DBConcurrencyException
            cSPI.cSPILog.InsertMsg(ex.ToString(), True, True)
            ex.Row.RejectChanges()
            LogEvent(SPICommon.EventSeverity.Fatal, SPICommon.EventCategory.Database, _
                     SPI_Msg(2924) & vbNewLine & _
                     SPIException.SPI_ExceptionMessage(ex), "", False)
            If Not cSPI.NoUserInterface Then
                cSPI.SPIMsgBox(SPI_Msg(2925) & _
                               SPI_Msg(2846))
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(iReturn)
        End Try
    End Function

    ''' <summary>
    ''' Counts RootPaths rows that point at AgentId, leaving out one root number and one relation
    ''' id, and returns True for a count above zero. It returns False in XML mode, without a
    ''' database, or when the count comes back null, and AgentId 0 always counts as no reference.
    ''' </summary>
    Public Function IsAgent(ByRef AgentId As Integer, _
                            Optional ByVal ExcludeRootNum As Short = 0, _
                            Optional ByVal ExcludeRelId As Integer = 0) As Boolean
        Dim vCount As Object
        Dim iReturn As Integer
        Try
            iReturn = cSPI.SPI_RoutinePush("SPIServerSet.IsAgent")
            If cAdoNet IsNot Nothing AndAlso Not XMLDataset Then
                vCount = Nothing
                cAdoNet.ExecutePreparedCmd("SELECT Count(RootNumber) AS AgentReferences from RootPaths Where AgentId=@AgentId " &
                      "and AgentId <> 0 " & _
                      " and RootNumber <> @RootNumber" & _
                      " and RelationId <> @RelationId",
                            m_CmdSQLRootCountForAgent, m_CmdOleRootCountForAgent, 60,
                            New Object() {AgentId, ExcludeRootNum, ExcludeRelId}, _
                            New String() {"@AgentId", "@RootNumber", "@RelationId"}, _
                            vCount)
                If vCount IsNot Nothing AndAlso Not IsDBNull(vCount) Then
                    IsAgent = CInt(vCount) > 0
                End If

            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        End Try
        cSPI.SPI_RoutinePop(iReturn)
    End Function

    ''' <summary>
    ''' Decides whether the agent must parse the path or a plain local split is enough. A UNC server
    ''' that is already known and has a nonzero SV_Type, without IsNetwareNet, needs no agent. When
    ''' the server name still has to be looked up, a path part with an underscore followed later by
    ''' a dot puts the agent back in charge.
    ''' </summary>
    Public Sub ParsePath(ByVal Path As String, ByRef PathParts As SPICommon.SPIPathParts, _
                         ByVal AgentItem As SPIAgentItem, Optional ByVal GetServerName As Boolean = False, _
                         Optional ByVal SubVariables As Boolean = True, Optional ByVal ConvertToUNC As Boolean = False, _
                         Optional ByVal RequireAgent As Boolean = True)
        Dim p As Integer
        Dim server As String = ""
        Dim xGetSrvName As Boolean
        Dim iReturn As Integer
        Try
            iReturn = cSPI.SPI_RoutinePush("SPIServerSet.ParsePath")
            ' A null agent falls back to the local agent of the agent set.
            If AgentItem Is Nothing Then AgentItem = AgentSet.LocalAgent
            xGetSrvName = GetServerName
            If Left(Path, 2) = "\\" Then
                ' Example: "\\host\share\f" gives p = 7 and server "host". "\\host" has no further
                ' backslash, so p = Len + 1 = 7 and the server is still "host".
                p = InStr(3, Path, "\")
                If p = 0 Then
                    p = Len(Path) + 1
                End If
                server = Mid(Path, 3, p - 3)
            End If
            If Len(server) > 0 Then
                Dim si As SPIServerItem = FindServer(server, "", "")
                If si IsNot Nothing Then
                    ' A known server already has its name, so the agent is not asked to look it up
                    ' again.
                    xGetSrvName = False
                    If si.SvrInfo.SV_Type <> 0 AndAlso Not si.IsNetwareNet Then
                        RequireAgent = False
                    End If
                End If
            End If
            If xGetSrvName AndAlso Not RequireAgent _
                    AndAlso Left(Path, 2) = "\\" Then
                Dim x As Integer
                Dim parts() As String = Mid(Path, 3).Split("\"c)
                For x = 0 To parts.Length - 1
                    Dim uscore As Integer = parts(x).IndexOf("_"c)
                    ' Example: a part "a_b.c" requires the agent, while "a.b_c" does not, because
                    ' the dot must come after the first underscore.
                    If uscore >= 0 AndAlso parts(x).IndexOf("."c, uscore) >= 0 Then
                        RequireAgent = True
                        Exit For
                    End If
                Next
            End If
            If RequireAgent Then
                AgentItem.SPIAgent_ParsePath(Path, PathParts, xGetSrvName)
            Else
                cSPI.SPI_SplitPath(Path, PathParts)
            End If
            ' When the caller wanted the server name and it came from the known UNC server, that
            ' name is filled in here instead of by the parser.
            If GetServerName AndAlso Not xGetSrvName Then
                PathParts.ServerName = server
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(iReturn)
        End Try

    End Sub

    ''' <summary>
    ''' Pure arithmetic over the given values, so equal inputs always give the same result. Mod
    ''' binds tighter than +, so only Flags, SV_Type and SV_Flags are reduced, each by its own
    ''' modulus. Example: Flags = 9601 adds 1 to the first sum and 28803 in the later Flags * 3
    ''' term.
    ''' </summary>
    Public Shared Function Servers_Security2_Calc(ByVal ServerId As Integer, _
                                           ByVal NetType As Short, _
                                           ByVal NetSubType As Integer, _
                                           ByVal DateChecked As Date, _
                                           ByVal Flags As Integer, _
                                           ByVal VersionMajor As Integer, _
                                           ByVal VersionMinor As Integer, _
                                           ByVal SV_Type As Integer, _
                                           ByVal SV_Flags As Integer) As Integer
        ' Decimal is used so the intermediate products do not overflow Integer before the final
        ' Mod brings the value back down.
        Dim tNumber1, tNumber2 As Decimal
        Try
            'max int = 2147483647
            tNumber1 = ServerId + NetType + NetSubType _
                        + Flags Mod 4800 _
                        + DateChecked.Year + DateChecked.Month + DateChecked.Day _
                        + VersionMajor + VersionMinor + SV_Type Mod 800 _
                        + SV_Flags Mod 613
            tNumber2 = 13 * DateChecked.Year
            While tNumber2 > 2147483647
                tNumber2 -= 2147483626
            End While
            tNumber1 = tNumber1 * ((tNumber2 Mod 37) + DateChecked.Month)
            tNumber1 = tNumber1 + Flags * 3 + DateChecked.Day * ServerId
            tNumber1 += CDec((4 * VersionMinor + SV_Flags * 7) \ 3)
            ' For a non-negative sum, this limits the value to 0..16777215. The result is then at
            ' most 16777215 + 13 + 16, which fits in an Integer for CInt.
            tNumber1 = tNumber1 Mod 16777216
            Servers_Security2_Calc = CInt(tNumber1 + 13 + (tNumber1 Mod 17))

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        End Try
    End Function

    '--- Friends -------------------------------------------------------------------------
    Friend Sub LogEvent(Optional ByVal EventSeverity As SPICommon.EventSeverity = 0, _
                        Optional ByVal EventCategory As SPICommon.EventCategory = 0, _
             Optional ByVal EventDesc As String = "", Optional ByVal FileName As String = "", _
             Optional ByVal ForceEntry As Boolean = False, _
             Optional ByVal AgentName As String = "", _
             Optional ByVal ForceErrUse As Boolean = False, _
             Optional ByVal SPIException As SPIException = Nothing)
        ' Errors (and calls with ForceErrUse) without an explicit exception pick up the last
        ' recorded exception. The comparison relies on Error and the higher severities ordering
        ' above the lower ones.
        If SPIException Is Nothing Then
            If EventSeverity >= SPICommon.EventSeverity.Error _
                    OrElse ForceErrUse Then
                SPIException = cSPI.SPIErr_LastException
            End If
        End If
        If SPIException IsNot Nothing Then
            ' A severity or category left at 0 is taken from the exception.
            If EventSeverity = 0 Then EventSeverity = SPIException.EventSeverity
            If EventCategory = 0 Then EventCategory = SPIException.EventCategory
        End If
        RaiseEvent ServerSet_LogEvent(EventSeverity, EventCategory, EventDesc, FileName, ForceEntry, AgentName, SPIException)
    End Sub

    '--- Friends -------------------------------------------------------------------------
    Friend ReadOnly Property AgentSet() As SPIAgentSet
        Get
            AgentSet = m_AgentSet
        End Get
    End Property

    Friend ReadOnly Property cAdoNet() As SPIAdoNet
        Get
            cAdoNet = m_cAdoNet
        End Get
    End Property
    '--- Private Sub new or re-assigned private module variables -------------------------

    Public Sub New(ByVal clsSPI As SPICommon, ByVal AgentSet As SPIAgentSet, ByVal clsAdo As SPIAdoNet)
        Dim iReturn As Integer
        ' Assigned before Try, because the routine stack push and the error handling both use
        ' cSPI.
        cSPI = clsSPI
        Try
            iReturn = cSPI.SPI_RoutinePush("SPIServerSet.New")
            m_cAdoNet = clsAdo
            m_AgentSet = AgentSet
            ' Without an agent set from the caller, the set builds its own and marks ownership so
            ' Dispose releases it.
            If m_AgentSet Is Nothing Then
                m_LocalAgentSet = True
                m_AgentSet = New SPIAgentSet(cSPI, False, Nothing, , , , , , , , , False)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(iReturn)
        End Try
    End Sub

    Private Sub m_Server_GettingServerInfo(ByVal ServerItem As SPIServerItem)
        ' Listeners get the item's DisplayName rather than the item itself.
        RaiseEvent GettingServerInfo(ServerItem.DisplayName)
    End Sub

End Class
