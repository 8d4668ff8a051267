' Fills and refreshes the sync preview form, which shows pending actions either as a folder tree
' ("By Node" tab) or as a file grid ("By Files" tab). Seven display check boxes and the checked
' rows of the root path list become comma-separated ID lists, and those lists are built into SQL
' IN clauses that load Nodes, FileActions and FileHistory into the shared cSyncDBAccess.Tables
' dataset. The tab handler compares the new lists with the last ones it saved and rebuilds the
' tree only when they differ. Tree children are loaded only when a parent is expanded, through a
' blank placeholder child, and a grid row's history is loaded just before that row expands.
Imports System.Text
Imports SyncAsyncMsgsLib
Imports SyncDBLib
Imports SPICommonLib
Imports SPIDBLib
Imports System.Data.OleDb
Imports ObteLix
Imports QuaroTo
Imports SyncCommonLib
Imports SPIAgentSetLib
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabControl
Imports Microsoft.VisualBasic.Compatibility
Imports Infragistics.Win.UltraWinStatusBar

Partial Friend Class FSyncPreview
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Switching tabs resets or reuses the view. LastTabControlIndex, LastActionListFilter,
  ''' LastRootPathList and LastTreeNode persist between calls, so the tree is rebuilt only when the
  ''' filters actually changed.
  ''' </summary>
  Private Sub TabControl_SelectedTabChanged(ByVal sender As Object, _
                                            ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) _
                                            Handles TabControl.SelectedTabChanged
    Dim intMethID As Integer
    Try
      intMethID = cSPI.SPI_RoutinePush("FSyncPreview.TabControl_SelectedTabChanged", STACK_ONLY)

      ' The relation ID list is built here too, but only the action list and root list are
      ' compared below.
      If TabControl.SelectedTab.Index = 0 Then 'This is the "By Node" tab
        Dim strActionList As String = BuildActionList()
        Dim strRootList As String
        Dim strRelationIdList As String
        strRootList = BuildRootPathList()
        strRelationIdList = BuildRelationIdList()

        ' Constraints stay off while the Nodes table is cleared and reloaded, and are turned back
        ' on once the tree is rebuilt.
        cSyncDBAccess.Tables.EnforceConstraints = False

        ' Coming back from the files tab resets the tree. "-" can never equal a built list,
        ' because those hold only digits and commas, so this forces the rebuild below.
        If LastTabControlIndex = 1 Then
          LastActionListFilter = "-"
          FolderTree.SelectedNodes().Clear()
          LastTreeNode = Nothing
          FolderTree.CollapseAll()
          NeedFileActionsColumnSizing = True
          NeedHistColumnSizing = True
        End If

        ' Example: checking one more display box changes strActionList, so every cached node row
        ' and tree node is discarded and only the roots are reloaded.
        If strActionList <> LastActionListFilter OrElse _
           strRootList <> LastRootPathList Then
          AllNodesLoaded = False
          cSyncDBAccess.Tables.Nodes.Clear()
          FolderTree.Nodes.Clear()
          Call BuildNodeTreeRoots()
          LastActionListFilter = strActionList
          LastRootPathList = strRootList
          LastTreeNode = Nothing
        End If
        ' After a rebuild LastTreeNode is Nothing, so the first root gets selected. Otherwise the
        ' node remembered before the switch is reselected and the memory is cleared.
        If LastTreeNode Is Nothing Then
          If FolderTree.Nodes.Count > 0 Then
            FolderTree.ActiveNode = FolderTree.Nodes(0)
            FolderTree.ActiveNode.Selected = True
          End If
        Else
          FolderTree.ActiveNode = LastTreeNode
          LastTreeNode = Nothing
          FolderTree.ActiveNode.Selected = True
        End If
        LastTabControlIndex = TabControl.SelectedTab.Index
        cSyncDBAccess.Tables.EnforceConstraints = True

      ElseIf TabControl.SelectedTab.Index = 1 Then 'This is the "By Files" Tab
        ' Setting the filter to "-" makes the next return to the node tab rebuild the tree, and
        ' both grids are flagged for column resizing.
        If LastTabControlIndex = 0 Then
          LastActionListFilter = "-"
          NeedFileActionsColumnSizing = True
          NeedHistColumnSizing = True
        End If
        DisplayActionList()
        LastTabControlIndex = TabControl.SelectedTab.Index
      End If

    Catch ex As Exception
      Call cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
    Call cSPI.SPI_RoutinePop(intMethID)
  End Sub

  ''' <summary>
  ''' Maps each checked display box to a fixed group of action codes and joins them with commas.
  ''' Example: only Replaces and Errors checked gives "6,10,11". Code 7 belongs to both the Deletes
  ''' and Source groups, so it can appear twice; an SQL IN list accepts that.
  ''' </summary>
  Private Function BuildActionList() As String
    Dim SBAction As System.Text.StringBuilder

    SBAction = New System.Text.StringBuilder(128)
    If chkDisplayAdds.CheckState = CheckState.Checked Then
      SBAction.Append(5)
      SBAction.Append(",")
      SBAction.Append(16)
      SBAction.Append(",")
      SBAction.Append(20)
      SBAction.Append(",")
    End If
    If chkDisplayReplaces.CheckState = CheckState.Checked Then
      SBAction.Append(6)
      SBAction.Append(",")
    End If
    If chkDisplayDeletes.CheckState = CheckState.Checked Then
      SBAction.Append(8)
      SBAction.Append(",")
      SBAction.Append(7)
      SBAction.Append(",")
      SBAction.Append(15)
      SBAction.Append(",")
      SBAction.Append(19)
      SBAction.Append(",")
    End If
    If chkDisplayAlters.CheckState = CheckState.Checked Then
      SBAction.Append(9)
      SBAction.Append(",")
      SBAction.Append(18)
      SBAction.Append(",")
      SBAction.Append(12)
      SBAction.Append(",")
    End If
    If chkDisplayNoAction.CheckState = CheckState.Checked Then
      SBAction.Append(3)
      SBAction.Append(",")
    End If
    If chkDisplaySource.CheckState = CheckState.Checked Then
      SBAction.Append(4)
      SBAction.Append(",")
      SBAction.Append(7)
      SBAction.Append(",")
      SBAction.Append(17)
      SBAction.Append(",")
    End If
    If chkDisplayErrors.CheckState = CheckState.Checked Then
      SBAction.Append(10)
      SBAction.Append(",")
      SBAction.Append(11)
      SBAction.Append(",")
    End If
    ' With nothing checked, the single code 2 is returned so that callers never build an empty IN
    ' () clause. Otherwise the trailing comma is trimmed.
    If SBAction.Length = 0 Then
      SBAction.Append(2)
    Else
      SBAction.Remove(SBAction.Length - 1, 1)
    End If
    Return SBAction.ToString
  End Function

  ''' <summary>
  ''' Builds a distinct comma list of root numbers from the checked root rows.
  ''' </summary>
  Private Function BuildRootPathList() As String
    Dim objItem As ListViewItem
    Dim SBPath As System.Text.StringBuilder
    Dim strPath As String
    SBPath = New System.Text.StringBuilder(128)
    For Each objItem In lvwRootList.CheckedItems
      ' Each value is wrapped in quotes so the IndexOf test matches whole entries. Without the
      ' quotes, '1' would be found inside '12' and dropped. Example: roots 1, 12, 1 give
      ' "'1','12'", which is returned as "1,12".
      strPath = "'" & objItem.SubItems(lvwColRootNumber).Text & "'"
      'We can have the same folder on a MAC and on a PC in the same job. If we do, then
      'when we build the list it may contain duplicates which will then give
      'us too many rows. This code will make the list distinct.
      If SBPath.ToString.IndexOf(strPath) = -1 Then
        SBPath.Append(strPath)
        SBPath.Append(",")
      End If
    Next

    ' "0" stands in when no rows are checked, so the resulting IN clause is still valid SQL.
    If SBPath.Length = 0 Then
      SBPath.Append("0")
    Else
      SBPath.Remove(SBPath.Length - 1, 1)
    End If

    Return SBPath.ToString.Replace("'", "")
  End Function

  ''' <summary>
  ''' Same distinct-list approach as BuildRootPathList, but it reads the relation ID column of each
  ''' checked row.
  ''' </summary>
  Private Function BuildRelationIdList() As String
    Dim objItem As ListViewItem
    Dim SBId As System.Text.StringBuilder
    Dim strId As String
    SBId = New System.Text.StringBuilder(128)
    For Each objItem In lvwRootList.CheckedItems
      strId = "'" & objItem.SubItems(lvwColRelationId).Text & "'"
      'We can have the same folder on a MAC and on a PC in the same job. If we do, then
      'when we build the relation id list it may contain duplicates which will then give
      'us too many rows. This code will make the list distinct.
      If SBId.ToString.IndexOf(strId) = -1 Then
        SBId.Append(strId)
        SBId.Append(",")
      End If
    Next

    If SBId.Length = 0 Then
      SBId.Append("0")
    Else
      SBId.Remove(SBId.Length - 1, 1)
    End If

    Return SBId.ToString.Replace("'", "")
  End Function

  ''' <summary>
  ''' Adds one top-level tree node for every root node row (ParentNodeId = 0), ordered by RelationId
  ''' then NodeId. Rows come from the database only while AllNodesLoaded is False; otherwise they
  ''' come from the in-memory Nodes table.
  ''' </summary>
  Private Sub BuildNodeTreeRoots()
    Dim intMethId As Integer
    intMethId = cSPI.SPI_RoutinePush("FSyncPreview.BuildNodeTreeRoots", STACK_ONLY)
    Try
      Dim nodTemp As Infragistics.Win.UltraWinTree.UltraTreeNode
      Dim drNodes() As DBTables.NodesRow
      Dim drNode As DBTables.NodesRow
      Dim tvtTemp As CTreeViewTag

      Dim strQuery As String

      ' JobRelations supplies the IN list of relations belonging to this job.
      If AllNodesLoaded = False Then
        strQuery = "Select * From Nodes Where RelationID IN (" & _
                   JobRelations.ToString & ")  and ParentNodeId = 0 Order By RelationId, NodeId"
        cAdoNet.FillDataTable(strQuery, Nothing, CommandType.Text, 600, Nothing, _
                            Nothing, False, cSyncDBAccess.Tables.Nodes, 0, Nothing, Nothing, False)
        cSPI.cSPILog.InsertMsg("Number of Nodes Loaded = " & cSyncDBAccess.Tables.Nodes.Rows.Count, True, True)
      End If
      'Now get all of the Root Nodes in Ascending order.
      drNodes = DirectCast(cSyncDBAccess.Tables.Nodes.Select("ParentNodeId = 0", _
                                "RelationId, NodeId"), DBTables.NodesRow())
      For Each drNode In drNodes
        nodTemp = New Infragistics.Win.UltraWinTree.UltraTreeNode
        tvtTemp = New CTreeViewTag
        ' Key format is "NodeId,RelationId"; for example node 7 in relation 3 gets "7,3". The tag
        ' keeps the same two IDs so BuildNodeTreeSubNodes can query children.
        nodTemp.Key = drNode.NodeId.ToString & "," & drNode.RelationId.ToString
        nodTemp.Text = drNode.RelationRootsRow.RelationName
        nodTemp.Override.NodeAppearance.Image = IconIndexes.Relation
        tvtTemp.RelationId = drNode.RelationId
        tvtTemp.NodeId = drNode.NodeId
        nodTemp.Tag = tvtTemp
        FolderTree.Nodes.Add(nodTemp)
        ' The blank child gives the node an expand indicator before its real children are loaded.
        Call nodTemp.Nodes.Add("", "")
      Next

      ' Roots are expanded only after all of them have been added.
      For Each nodTemp In FolderTree.Nodes
        nodTemp.Expanded = True
      Next

    Catch ex As Exception
      Call cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
    Finally
      Call cSPI.SPI_RoutinePop(intMethId)
    End Try

  End Sub

  ''' <summary>
  ''' Lazily loads the children of ParentNode, using the RelationId and NodeId stored in its tag,
  ''' and adds them with their own blank placeholders so each level can be expanded in turn.
  ''' </summary>
  Private Sub BuildNodeTreeSubNodes(ByVal ParentNode As Infragistics.Win.UltraWinTree.UltraTreeNode)

    Dim intMethId As Integer
    Try
      Dim nodTemp As Infragistics.Win.UltraWinTree.UltraTreeNode
      Dim drNodes() As DBTables.NodesRow
      Dim drNode As DBTables.NodesRow
      Dim tvtChild As CTreeViewTag
      Dim tvtParent As CTreeViewTag

      Dim strQuery As String

      intMethId = cSPI.SPI_RoutinePush("FSyncPreview.BuildNodeTreeSubNodes", STACK_ONLY)

      tvtParent = CType(ParentNode.Tag, CTreeViewTag)

      ' This fill passes True where the root fill passes False. Rows are read back from the table
      ' afterwards, so already-cached children are still shown when the query is skipped.
      If AllNodesLoaded = False Then
        strQuery = "Select * From Nodes Where RelationId=" & tvtParent.RelationId & _
                   " and ParentNodeId=" & tvtParent.NodeId
        cAdoNet.FillDataTable(strQuery, Nothing, CommandType.Text, 600, Nothing, Nothing, _
                              True, cSyncDBAccess.Tables.Nodes, 0, Nothing, Nothing, False)
        cSPI.cSPILog.InsertMsg("Number of Nodes Loaded = " & cSyncDBAccess.Tables.Nodes.Rows.Count, True, True)
      End If

      drNodes = DirectCast(cSyncDBAccess.Tables.Nodes.Select("RelationId=" & tvtParent.RelationId & _
                                  " and ParentNodeId=" & tvtParent.NodeId), DBTables.NodesRow())

      For Each drNode In drNodes
        nodTemp = New Infragistics.Win.UltraWinTree.UltraTreeNode
        tvtChild = New CTreeViewTag
        nodTemp.Key = drNode.NodeId.ToString & "," & drNode.RelationId.ToString
        ' The last character of NodeName is dropped for display; "Docs\" shows as "Docs". An empty
        ' NodeName makes Substring throw, and the Catch below reports that.
        nodTemp.Text = drNode.NodeName.Substring(0, drNode.NodeName.Length - 1)
        nodTemp.Override.NodeAppearance.Image = IconIndexes.FolderClosed
        nodTemp.Override.SelectedNodeAppearance.Image = IconIndexes.FolderOpen
        tvtChild.RelationId = drNode.RelationId
        tvtChild.NodeId = drNode.NodeId
        nodTemp.Tag = tvtChild
        ParentNode.Nodes.Add(nodTemp)
        Call nodTemp.Nodes.Add("", "")
      Next

    Catch ex As Exception
      Call cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
    Finally
      cSPI.SPI_RoutinePop(intMethId)
    End Try
  End Sub

  ''' <summary>
  ''' Loads every node of the given relations (a comma list) into the Nodes table. Errors are
  ''' rethrown to the caller instead of being reported here.
  ''' </summary>
  Private Sub FillNodes(ByVal RelationId As String)

    Dim intMethId As Integer
    Try
      Dim strQuery As String

      intMethId = cSPI.SPI_RoutinePush("FSyncPreview.FillNodes", STACK_ONLY)

      strQuery = "Select Distinct "
      strQuery &= " N.* From "
      strQuery &= "Nodes as N Where N.RelationId IN (" & RelationId & ")"

      cAdoNet.FillDataTable(strQuery, Nothing, CommandType.Text, 600, Nothing, _
                            Nothing, False, cSyncDBAccess.Tables.Nodes, 0, Nothing, Nothing, False)

    Catch ex As Exception
      Throw ex
    Finally
      cSPI.SPI_RoutinePop(intMethId)
    End Try
  End Sub

  ''' <summary>
  ''' Loads FileActions rows for the relations, optionally narrowed to nodes and actions.
  ''' AppendTable decides whether the fill adds to the existing rows.
  ''' </summary>
  Private Sub FillFileActions(ByVal RelationIdList As String, _
                              Optional ByVal NodeId As String = Nothing, _
                              Optional ByVal Actions As String = Nothing, _
                              Optional ByVal AppendTable As Boolean = False)

    Dim strSql As New StringBuilder(512)
    Dim intMethId As Integer

    intMethId = cSPI.SPI_RoutinePush("FSyncPreview.FillFileActions", STACK_ONLY)

    Try
      ' Adapters are set up once and reused. On SQL Server the form's adapter commands get the SQL
      ' connection. Otherwise an OleDb adapter is built by converting each of its four commands
      ' and pointing them at the OleDb connection.
      If cSyncDBAccess.daSQLFileActions Is Nothing Then
        cSyncDBAccess.daSQLFileActions = FdaSQLFileActions
        If cAdoNet.IsSqlServer Then
          cSyncDBAccess.daSQLFileActions.SelectCommand.Connection = cAdoNet.SQLDBConnection
          cSyncDBAccess.daSQLFileActions.UpdateCommand.Connection = cAdoNet.SQLDBConnection
          cSyncDBAccess.daSQLFileActions.InsertCommand.Connection = cAdoNet.SQLDBConnection
          cSyncDBAccess.daSQLFileActions.DeleteCommand.Connection = cAdoNet.SQLDBConnection
        Else
          cSyncDBAccess.daOleFileActions = New OleDbDataAdapter
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileActions.SelectCommand, cSyncDBAccess.daSQLFileActions.SelectCommand)
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileActions.UpdateCommand, cSyncDBAccess.daSQLFileActions.UpdateCommand)
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileActions.InsertCommand, cSyncDBAccess.daSQLFileActions.InsertCommand)
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileActions.DeleteCommand, cSyncDBAccess.daSQLFileActions.DeleteCommand)
          cSyncDBAccess.daOleFileActions.SelectCommand.Connection = cAdoNet.OleDBConnection
          cSyncDBAccess.daOleFileActions.UpdateCommand.Connection = cAdoNet.OleDBConnection
          cSyncDBAccess.daOleFileActions.InsertCommand.Connection = cAdoNet.OleDBConnection
          cSyncDBAccess.daOleFileActions.DeleteCommand.Connection = cAdoNet.OleDBConnection
        End If
      End If

      With strSql

        ' TOP MaxQuerySize caps the rows returned. DISTINCT stops the history join from repeating
        ' a file action once per matching history row.
        .Append("Select Distinct Top ")
        .Append(MaxQuerySize.ToString)
        .Append(" F.* ")
        .Append("FROM FileActions as F ")

        If Not Actions Is Nothing Then
          'We need this join so that we can filter out only those folders that have files
          'in the view that we want to see. 
          .Append("inner join FileHistory as H ON H.RelationId = F.RelationId and H.FileId = F.FileId  ")
        End If
        .Append(" Where F.RelationId IN (")
        .Append(RelationIdList)
        .Append(") ")

        If Not NodeId Is Nothing Then
          .Append(" AND F.NodeId IN (")
          .Append(NodeId.ToString)
          .Append(") ")
        End If

        ' Without a node filter, a file-level action counts only when F.Flags > 0, while a
        ' directory-level action counts regardless of the flags. With a node filter, any of the
        ' four action columns is enough.
        If Not Actions Is Nothing Then
          If NodeId Is Nothing Then
            .Append(" AND (H.DirAction In (")
            .Append(Actions)
            .Append(") OR H.OrigDirAction In (")
            .Append(Actions)
            .Append(") Or (F.Flags > 0 AND (")
            .Append("H.FileAction In (")
            .Append(Actions)
            .Append(") OR H.OrigFileAction IN (")
            .Append(Actions)
            .Append(")))) ")
          Else
            .Append(" AND (H.DirAction In (")
            .Append(Actions)
            .Append(") OR H.OrigDirAction In (")
            .Append(Actions)
            .Append(") OR H.FileAction In (")
            .Append(Actions)
            .Append(") OR H.OrigFileAction IN (")
            .Append(Actions)
            .Append(")) ")
          End If

        End If

        cSPI.cSPILog.InsertMsg("SQL = " & strSql.ToString, True, True)
        cSyncDBAccess.SetSelectCommandText(cSyncDBAccess.Tables.FileActions, strSql.ToString)
      End With
      cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.FileActions, AppendTable, 0)
      ' The count covers the whole table, appended rows included, so reaching the cap warns the
      ' user that the results may be incomplete.
      If cSyncDBAccess.Tables.FileActions.Rows.Count >= MaxQuerySize Then
        cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3585) & SPIMsgManager.SPI_Msg(3586) & SPIMsgManager.SPI_Msg(3587), _
                       MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
      End If

    Catch ex As Exception
      SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
      Throw
    Finally
      cSPI.SPI_RoutinePop(intMethId)
    End Try
  End Sub

  ''' <summary>
  ''' Loads FileHistory rows, ANDing together each filter that was supplied: relations (always), one
  ''' FileId, root numbers, actions and nodes. The adapter is set up once, the same way as in
  ''' FillFileActions.
  ''' </summary>
  Private Sub FillFileHistory(ByVal RelationIdList As String, _
                              Optional ByVal NodeId As String = Nothing, _
                              Optional ByVal RootNumbers As String = Nothing, _
                              Optional ByVal Actions As String = Nothing, _
                              Optional ByVal AppendTable As Boolean = False, _
                              Optional ByVal FileId As Integer = 0)

    Dim strSql As String
    Dim intMethId As Integer
    intMethId = cSPI.SPI_RoutinePush("FSyncPreview.FillFileHistory", STACK_ONLY)

    Try

      If cSyncDBAccess.daSQLFileHistory Is Nothing Then
        cSyncDBAccess.daSQLFileHistory = FdaSqlFileHistory
        If cAdoNet.IsSqlServer Then
          cSyncDBAccess.daSQLFileHistory.SelectCommand.Connection = cAdoNet.SQLDBConnection
          cSyncDBAccess.daSQLFileHistory.UpdateCommand.Connection = cAdoNet.SQLDBConnection
          cSyncDBAccess.daSQLFileHistory.InsertCommand.Connection = cAdoNet.SQLDBConnection
          cSyncDBAccess.daSQLFileHistory.DeleteCommand.Connection = cAdoNet.SQLDBConnection
        Else
          cSyncDBAccess.daOleFileHistory = New OleDbDataAdapter
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileHistory.SelectCommand, cSyncDBAccess.daSQLFileHistory.SelectCommand)
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileHistory.UpdateCommand, cSyncDBAccess.daSQLFileHistory.UpdateCommand)
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileHistory.InsertCommand, cSyncDBAccess.daSQLFileHistory.InsertCommand)
          cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleFileHistory.DeleteCommand, cSyncDBAccess.daSQLFileHistory.DeleteCommand)
          cSyncDBAccess.daOleFileHistory.SelectCommand.Connection = cAdoNet.OleDBConnection
          cSyncDBAccess.daOleFileHistory.UpdateCommand.Connection = cAdoNet.OleDBConnection
          cSyncDBAccess.daOleFileHistory.InsertCommand.Connection = cAdoNet.OleDBConnection
          cSyncDBAccess.daOleFileHistory.DeleteCommand.Connection = cAdoNet.OleDBConnection
        End If
      End If
      ' When the action table is already at the cap, a general history load is skipped. A request
      ' for one specific file still runs, so expanding a grid row works.
      If (cSyncDBAccess.Tables.FileActions.Rows.Count >= MaxQuerySize AndAlso _
          FileId = 0) Then
        Exit Sub
      Else
        strSql = "Select H.* From FileHistory as H "

        strSql &= " Where H.RelationId IN (" & RelationIdList & ") "

        If FileId <> 0 Then
          strSql &= " AND H.FileId=" & FileId.ToString
        End If

        If Not RootNumbers Is Nothing Then
          strSql &= " AND H.RootNumber IN (" & RootNumbers & ")"
        End If

        ' Here an action matches on FileAction or DirAction only; the Orig columns used by
        ' FillFileActions are not checked.
        If Not Actions Is Nothing Then
          strSql &= " AND ((H.FileAction IN (" & Actions & ")) OR " & _
                           "(H.DirAction In (" & Actions & "))) "
        End If

        If Not NodeId Is Nothing Then
          strSql &= " AND H.NodeId IN (" & NodeId & ") "
        End If

        cSPI.cSPILog.InsertMsg("SQL = " & strSql, True, True)
        cSyncDBAccess.SetSelectCommandText(cSyncDBAccess.Tables.FileHistory, strSql)
        cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.FileHistory, AppendTable, 0)
      End If

    Catch ex As Exception
      SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
      Throw
    Finally
      cSPI.SPI_RoutinePop(intMethId)
    End Try
  End Sub

  ''' <summary>
  ''' Fills the root path list with one checked row per root path of each relation that has a loaded
  ''' root node. Sub-items in order are: agent name, root path, relation ID and root number, and the
  ''' two Build*List functions read the last two of these.
  ''' </summary>
  Private Sub BuildRootPathOptionList()

    Dim nodeRow As DBTables.NodesRow
    Dim relationRow As DBTables.RelationRootsRow
    Dim rootRow As DBTables.RootPathsRow

    Dim intMethId As Integer

    Dim formsLib As SPIForms

    Dim rootPaths() As DBTables.RootPathsRow

    Dim objItem As ListViewItem

    Dim Agent As SPIAgentItem
    Dim emptyGuid As Guid

    Try
      intMethId = cSPI.SPI_RoutinePush("FSyncPreview.BuildRootPathOptionList", STACK_ONLY)

      For Each nodeRow In cSyncDBAccess.Tables.Nodes.Rows
        If nodeRow.ParentNodeId = 0 Then
          relationRow = nodeRow.RelationRootsRow
          rootPaths = relationRow.GetRootPathsRows
          For Each rootRow In rootPaths
            ' ArchivePathPresent is only ever set to True here, never cleared, so one archive root
            ' anywhere keeps it True.
            If CBool(rootRow.Flags And RootPathFlag.cIsArchive) _
              = True Then
              ArchivePathPresent = True
            End If
            objItem = New ListViewItem
            objItem.Text = relationRow.RelationName
            ' AgentId 0 shows a fixed message text instead of an agent name.
            If rootRow.AgentId = 0 Then
              objItem.SubItems.Add(SPIMsgManager.SPI_Msg(2258))
            Else
              ' If the agent is not already in AgentSet it is attached by server ID. If that also
              ' fails the row shows "Unknown".
              Agent = AgentSet.FindAgentByServerId((rootRow.ServerId))
              If Agent Is Nothing Then
                Agent = AgentSet.AttachAgent(ServerSet(rootRow.ServerId).ServerName, _
                                             "", _
                                             0, _
                                             rootRow.ServerId, _
                                             System.Guid.Empty, _
                                             False, _
                                             emptyGuid, _
                                             True, _
                                             "", _
                                             "", _
                                             -1, _
                                             Nothing)
              End If
              If Not Agent Is Nothing Then
                objItem.SubItems.Add(Agent.AgentName)
              Else
                objItem.SubItems.Add("Unknown")
              End If
            End If
            objItem.SubItems.Add(rootRow.RootPath)
            objItem.SubItems.Add(rootRow.RelationId.ToString)
            objItem.SubItems.Add(rootRow.RootNumber.ToString)
            ' Every row starts checked, so the first lists built include every root path.
            objItem.Checked = True
            lvwRootList.Items.Add(objItem)
          Next 'rootRow
        End If 'If we got a node with no parent.
      Next 'nodeRow

      formsLib = New SPIForms(cSPI)
      Call formsLib.lvwAutoSizeColumns(lvwRootList, True, True, Nothing)

    Catch ex As Exception
      Call cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
    Finally
      Call cSPI.SPI_RoutinePop(intMethId)
    End Try

  End Sub

  ''' <summary>
  ''' Before a grid row expands, that file's history rows are appended for its relation and file ID,
  ''' filtered by the current display boxes, so the child rows exist when the row opens. Passing the
  ''' FileId also gets past the MaxQuerySize skip in FillFileHistory.
  ''' </summary>
  Private Sub FileGrid_BeforeRowExpanded(ByVal sender As Object, _
                                         ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) _
                                         Handles FileGrid.BeforeRowExpanded
    Dim intMethId As Integer
    Try
      intMethId = cSPI.SPI_RoutinePush("FSyncPreview.FileGrid_BeforeRowExpanded", STACK_ONLY)
      Dim strActionList As String = BuildActionList()
      Call FillFileHistory(e.Row.Cells("RelationId").Value.ToString, Nothing, Nothing, strActionList, True, CInt(e.Row.Cells("FileId").Value))
    Catch ex As Exception
      Call cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
    Finally
      Call cSPI.SPI_RoutinePop(intMethId)
    End Try
  End Sub

End Class
