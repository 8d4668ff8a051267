' Handles the desktop form's save path, its tree and tab navigation, its custom window messages
' and its recent-database menu. SaveDBTables writes every changed table inside one transaction. On
' failure it either reloads from the database or rejects the pending edits. The tree fills in on
' demand: each expand replaces a placeholder child with loaded nodes. SelectTreeNodeByTag relies
' on this by expanding nodes in turn until it reaches a target. The tab handler records the chosen
' tab on the node's tag, and SelectTreeNodeByTag reads it back through PropTab. Most handlers pair
' SPI_RoutinePush with SPI_RoutinePop around their work.
Imports System.ComponentModel
Imports System.Data
Imports Microsoft.Win32.Registry
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic
Imports System.Text
Imports SPIDBLib.cADOHandler
Imports System.Data.SqlClient
Imports System.Transactions
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Shared
Imports Infragistics.Win

Imports System.Runtime.InteropServices

Imports SPIDBLib
Imports SPICommonLib.SPICommon
Imports SyncCommonLib.SyncCommon
Imports SyncUtilLib.SyncUtil
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sends all pending DataSet edits to the database and returns early when nothing has changed.
    ''' A concurrency conflict shows a message, reloads the tree and rethrows the original
    ''' exception. Any other failure gathers row errors, discards every pending change and throws a
    ''' new exception that carries those errors and wraps the cause.
    ''' </summary>
    Public Sub SaveDBTables()
        Dim iHr As Integer, bExit As Boolean
        Dim oDS As DataTable
        Dim oRow As DataRow
        Dim oRows() As DataRow
        Dim iRowNo As Integer

        Try
            ' The handle returned here is given to SPI_RoutinePop in Finally, so the pop also runs
            ' after the early Return and after either rethrow.
            iHr = cSPI.SPI_RoutinePush("FSPIDesktop.SaveDBTables", -2)

            'Validate if we have any errors on any table
            If cSyncDBAccess.Tables.HasErrors Then
            End If

            'Do we need to do an update on the tables?
            If Not cSyncDBAccess.Tables.HasChanges Then
                'Do not need to update
                Return
            End If

            'Open database, short term.
            cAdoNet.OpenDatabase("", bExit, True)

            'begin database work
            cAdoNet.BeginTransaction(System.Transactions.IsolationLevel.Unspecified, -1)

            'Now update the tables, one by one
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SPI_Control)
            ' The tables are written one adapter at a time in this fixed order, all within the
            ' transaction opened above. A failure at any step leaves nothing committed, because
            ' both Catch blocks roll back.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Security)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobDefinitions)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationAgents)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.MonitorIntervals)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRoots)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RootPaths)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRules)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRulePaths)

            ' Committed only after all eleven adapters have succeeded.
            cAdoNet.CommitTransaction(False)

            ' bExit comes back from OpenDatabase, and the connection is closed only when it is
            ' set. The same test is repeated in both Catch blocks.
            If bExit Then
                cAdoNet.CloseDB(False)
            End If

        Catch ex As System.Data.DBConcurrencyException
            ' The log gets the full exception before the rollback. A Throw inside this block goes
            ' to the caller, not to the general Catch below.
            cSPI.cSPILog.InsertMsg(ex.ToString, True, True)
            cAdoNet.RollbackTransaction()
            If bExit Then
                cAdoNet.CloseDB(False)
            End If
            ' The concurrency message is built from two message-table entries joined together.
            cSPI.SPIMsgBox(SPI_Msg(2845) & SPI_Msg(2846), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            'Replace existing data with databse data
            PropertyMgr.FormChanged = False
            RefreshTree(False, True, False)
            'and exit
            Throw
        Catch ex As Exception
            ' Row indexes 0 to iRowRep are reported, so each table adds at most four messages. For
            ' example, a table with six rows in error appends rows 0 to 3 and leaves the loop at
            ' index 4.
            Const iRowRep As Integer = 3
            Dim sRowErrors As StringBuilder
            'reject changes on all tables
            sRowErrors = New StringBuilder

            ' Only tables that report errors are scanned. The rows in error are reverted and their
            ' errors cleared even when their messages were cut off by the limit above.
            If cSyncDBAccess.Tables.HasErrors() Then
                For Each oDS In cSyncDBAccess.Tables.Tables

                    If oDS.HasErrors Then
                        oRows = oDS.GetErrors
                        'Show first error and the next iRowRep rows
                        For iRowNo = 0 To oRows.GetLength(0) - 1
                            If iRowNo > iRowRep Then
                                Exit For
                            End If
                            sRowErrors.Append(oRows(iRowNo).RowError)
                            sRowErrors.Append(vbCrLf)
                        Next

                        For Each oRow In oRows
                            oRow.RejectChanges()
                            oRow.ClearErrors()
                        Next
                    End If
                Next
            End If

            ' Rejecting at DataSet level also drops pending changes on rows that had no error, so
            ' the DataSet returns to its last accepted state.
            cSyncDBAccess.Tables.RejectChanges()

            'Roll back the transaction, so no table is saved in part
            cAdoNet.RollbackTransaction()
            If bExit Then
                cAdoNet.CloseDB(False)
            End If

            ' When no table had row errors, the message is empty and the details live only in the
            ' inner exception.
            Throw New Exception(sRowErrors.ToString, ex)

        Finally
            cSPI.SPI_RoutinePop(iHr)
        End Try

    End Sub


#Region " Event Handlers "

    ''' <summary>
    ''' Shows the property page for the newly selected tab. It ignores the event while the form is
    ''' disabled, during initialisation, or when no tab, PropClass or PropertyMgr is present.
    ''' </summary>
    Private Sub TabStrip_SelectedTabChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles TabStrip.SelectedTabChanged
        Dim iHR As Integer
        Try
            iHR = cSPI.SPI_RoutinePush("FSPIDesktop.TabStrip_SelectedTabChanged.", -2)

            'disallow event if disabled
            If Not Me.Enabled Then
                cSPI.cSPILog.InsertMsg("Ignoring event because form is disabled. ", True, True)
                Exit Try
            End If

            'don't process event during init
            If PropClass Is Nothing OrElse PropClass.SkipEvents Then
                cSPI.cSPILog.InsertMsg("Ignoring event because form is being initialized. ", True, True)
                Exit Try
            End If
            If Me.TabStrip.SelectedTab Is Nothing Then
                cSPI.cSPILog.InsertMsg("Ignoring event because form is being initialized. ", True, True)
                Exit Try
            End If
            If PropertyMgr Is Nothing Then
                cSPI.cSPILog.InsertMsg("Ignoring event because form is being initialized. ", True, True)
                Exit Try
            End If
            If cSPI.cSPILog.LogIsActive Then
                ' Both this line and the two after the log block assume the tree has an active
                ' node whose Tag is a TreeViewTag.
                cSPI.cSPILog.InsertMsg(String.Format("Selecting Tab={0} for Node Key={1}", Me.TabStrip.SelectedTab.Key, CType(Me.TreeView.ActiveNode.Tag, TreeViewTag).Key), True, True)
            End If

            ' The tab key is saved on the node's tag, so a later SelectTreeNodeByTag on that tag
            ' can reopen the same tab. LastPropGroup keeps the key at form level as well.
            Call PropertyMgr.DisplayProperties(Me.TabStrip.SelectedTab.Key, PropClass)
            CType(Me.TreeView.ActiveNode.Tag, TreeViewTag).PropTab = Me.TabStrip.SelectedTab.Key
            Me.LastPropGroup = Me.TabStrip.SelectedTab.Key

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(iHR)
        End Try
    End Sub

    ''' <summary>
    ''' Runs an empty BeginUpdate/EndUpdate pair after each expand so the tree lays itself out
    ''' again. It is skipped while an update batch is already open, leaving that batch to the code
    ''' that opened it.
    ''' </summary>
    Private Sub TreeView_AfterExpand(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles TreeView.AfterExpand
        Dim iHr As Integer

        Try
            iHr = cSPI.SPI_RoutinePush("FSPIDesktop.TreeView_AfterExpand", -2)

            'This is to force the treeview to remove the first space
            If Not TreeView.IsUpdating Then
                TreeView.BeginUpdate()
                TreeView.EndUpdate()
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        ' The pop comes after the Try block rather than in Finally; the Catch swallows every
        ' exception, so the pop still runs.
        cSPI.SPI_RoutinePop(iHr)
    End Sub

    ''' <summary>
    ''' Loads a node's children on first expand. An unloaded node holds a single child with empty
    ''' text as a placeholder. That child is removed and the real children are loaded according to
    ''' the node's page type.
    ''' </summary>
    Private Sub TreeView_BeforeExpand(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs) Handles TreeView.BeforeExpand
        Dim iHr As Integer
        ' Starts as the current Enabled state, so Finally puts back the same state when no branch
        ' below disables the form.
        Dim bEnable As Boolean = Me.Enabled

        Try
            iHr = cSPI.SPI_RoutinePush("FSPIDesktop.TreeView_BeforeExpand", -2)

            'make treeview has focus, so it scrolls properly
            TreeView.Focus()

            'Remove dummy node
            If e.TreeNode.HasNodes Then
                ' A first child that has text means the children are already loaded, so the expand
                ' goes ahead without loading anything.
                If Len(e.TreeNode.Nodes(0).Text) = 0 Then
                    e.TreeNode.Nodes.RemoveAt(0)
                Else
                    Exit Try
                End If
            Else
                Exit Try
            End If

            'Check which tree node we are trying to expand
            Dim TreeNodeInfo As TreeViewTag
            TreeNodeInfo = CType(e.TreeNode.Tag, TreeViewTag)
            Select Case TreeNodeInfo.PropPageType
                Case PropertyPageTypes.ClientsFolder
                    'do nothing

                Case PropertyPageTypes.SchedulesFolder
                    ' The form is disabled while loading, and the value NewFormEnabled returns is
                    ' kept so Finally can pass it back. Rule and SMTP folders load without this
                    ' step.
                    bEnable = NewFormEnabled(False)
                    LoadScheduleNodes(e.TreeNode)

                Case PropertyPageTypes.JobsFolder
                    bEnable = NewFormEnabled(False)
                    ' Jobs folders are filled by the same loader as schedule folders.
                    LoadScheduleNodes(e.TreeNode)

                Case PropertyPageTypes.Schedule, PropertyPageTypes.ScheduleThatRuns, PropertyPageTypes.Relations, PropertyPageTypes.JobRelation
                    bEnable = NewFormEnabled(False)
                    LoadRelationNodes(e.TreeNode)

                Case PropertyPageTypes.RulesFolder, PropertyPageTypes.SMTPFolder
                    LoadRuleNodes(e.TreeNode)

                Case Else
                    'Do nothing
            End Select

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            'Cancel the expansion if there is nothing to show
            If Not e.TreeNode.HasNodes Then
                ' Cancels the expand when loading produced no children, including a node whose
                ' only child was the removed placeholder.
                e.Cancel = True
            End If
            NewFormEnabled(bEnable)
            cSPI.SPI_RoutinePop(iHr)
        End Try

    End Sub

    ''' <summary>
    ''' Handles a new selection by running ProcessNodeClick. Afterwards, for any selected node that
    ''' is not a root, it makes that node active and focuses the tree held by MSPIDesktop.fDesktop.
    ''' </summary>
    Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles TreeView.AfterSelect
        Dim iHr As Integer
        Try
            iHr = cSPI.SPI_RoutinePush("FSPIDesktop.TreeView_AfterSelect", -2)

            If Me.Enabled = False Then Exit Try
            If e.NewSelections.Count > 0 Then

                ProcessNodeClick()


                'Nothing is selected if we are just expending a client
                If Me.TreeView.SelectedNodes.Count > 0 Then
                    ' Root nodes have no Parent and are left without changing the active node or
                    ' focus.
                    If Not Me.TreeView.SelectedNodes(0).Parent Is Nothing Then
                        MSPIDesktop.fDesktop.TreeView.ActiveNode = MSPIDesktop.fDesktop.TreeView.SelectedNodes(0)
                        MSPIDesktop.fDesktop.TreeView.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(iHr)
    End Sub

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the name box while PropClass rejects the value. Nothing is
    ''' checked when there is no PropClass.
    ''' </summary>
    Private Sub txtObjectName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtObjectName.Validating
        Dim iHr As Integer
        Try
            iHr = cSPI.SPI_RoutinePush("FSPIDesktop.txtObjectName_Validating", -2)

            If PropClass Is Nothing = False Then
                If Not PropClass.ValidProperties(CType(sender, UltraTextEditor).Handle, False) Then e.Cancel = True
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(iHr)
    End Sub

    ''' <summary>
    ''' Reports each edit to PropClass through the text box's window handle. Unlike most handlers
    ''' here, it does not push a routine frame.
    ''' </summary>
    Private Sub txtObjectName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtObjectName.TextChanged
        Try
            If PropClass Is Nothing = False Then
                PropClass.ControlChange(Me.txtObjectName.Handle)
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only after confirming the current edits may close and finding that neither the
    ''' wizard form nor its property manager exists. It then creates both, shows the wait cursor and
    ''' disables this form. In every other case, including an exception, the function returns the
    ''' Boolean default of False.
    ''' </summary>
    Private Function CreateWizard() As Boolean
        Try
            If PropertyMgr.ConfirmClose() AndAlso _
                    MSPIDesktop.frmWizard Is Nothing AndAlso _
                    MSPIDesktop.WizPropertyMgr Is Nothing Then

                MSPIDesktop.WizPropertyMgr = New SyncProperties(True)
                MSPIDesktop.frmWizard = New FSyncWizard

                Me.Cursor = Cursors.WaitCursor
                NewFormEnabled(False)
                Return True
            End If

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

    End Function

    ''' <summary>
    ''' Walks down the tree to the node described by TargetInfo, expanding each level so children
    ''' load through BeforeExpand. It then selects that node, restores the tab, scroll position and
    ''' enabled state, and settles on the nearest ancestor found when there is no exact match.
    ''' </summary>
    Private Sub SelectTreeNodeByTag(ByVal TargetInfo As TreeViewTag)
        Dim iHr As Integer
        Dim node As UltraTreeNode
        Dim node1 As UltraTreeNode
        Dim node2 As UltraTreeNode
        Dim node3 As UltraTreeNode
        Dim node4 As UltraTreeNode
        Dim OldTop As UltraTreeNode
        Dim TopBeforeUpdate As UltraTreeNode
        Dim NodeInfo As TreeViewTag
        Dim NodeInfo1 As TreeViewTag
        Dim NodeInfo2 As TreeViewTag
        Dim NodeInfo3 As TreeViewTag
        Dim bRelationFound As Boolean
        Dim bEnable As Boolean = Me.Enabled


        Try
            iHr = cSPI.SPI_RoutinePush("FSPIDesktop.SelectTreeNodeByTag", -2)

            'the validate should catch this.
            If TreeView.Nodes.Count = 0 Then Exit Try
            ' The form is enabled during the search, and the value NewFormEnabled returns is
            ' restored in Finally.
            bEnable = NewFormEnabled(True)
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Trying to select TargetKey=" & TargetInfo.Key, True, True)

            OldTop = TreeView.TopNode
            ' The first root node acts as a marker. While ActiveNode is still Nodes(0), no deeper
            ' level has matched, and the checks after each inner loop rely on this.
            TreeView.ActiveNode = TreeView.Nodes(0)


            'Force a node click once the target node has been selected
            LastNodeInfo.DesktopFolderId = -1
            For Each node In TreeView.Nodes
                ' Roots are matched by DesktopFolderId. Only a ClientsFolder target stops at the
                ' root level.
                If CType(node.Tag, TreeViewTag).DesktopFolderId = TargetInfo.DesktopFolderId Then
                    If TargetInfo.PropPageType = PropertyPageTypes.ClientsFolder Then
                        'We have found target node already. 
                        TreeView.ActiveNode = node
                        Exit For
                    Else
                        'expand the node and search children
                        node.Expanded = True
                        For Each node1 In node.Nodes
                            NodeInfo = CType(node1.Tag, TreeViewTag)
                            ' Second-level nodes are matched against the target's SysPropPageType,
                            ' which names the folder that holds the target.
                            If NodeInfo.PropPageType = TargetInfo.SysPropPageType Then
                                If TargetInfo.PropPageType = NodeInfo.PropPageType Then
                                    TreeView.ActiveNode = node1
                                    Exit For
                                Else
                                    'expand the node and search children (Folders)
                                    node1.Expanded = True
                                    For Each node2 In node1.Nodes
                                        NodeInfo1 = CType(node2.Tag, TreeViewTag)
                                        'find match on the schedule or the relation
                                        If (TargetInfo.ScheduleId = NodeInfo1.ScheduleId AndAlso TargetInfo.ScheduleId <> 0) OrElse _
                                                (TargetInfo.RelationId = NodeInfo1.RelationId AndAlso TargetInfo.RelationId <> 0) Then

                                            If TargetInfo.PropPageType = NodeInfo1.PropPageType Then
                                                TreeView.ActiveNode = node2
                                                Exit For
                                            End If

                                            'The rest of the object is not loaded, so we need to expand node first
                                            node2.Expanded = True

                                            'Need to force load of relations in here.
                                            If TargetInfo.ScheduleId <> 0 AndAlso TargetInfo.RelationId <> 0 Then
                                                'This is a relation/rule search
                                                node3 = Nothing
                                                For Each node3 In node2.Nodes
                                                    NodeInfo2 = CType(node3.Tag, TreeViewTag)
                                                    If TargetInfo.RelationId = NodeInfo2.RelationId Then
                                                        bRelationFound = True
                                                        If TargetInfo.PropPageType = NodeInfo2.PropPageType Then
                                                            'We have found target node already. 
                                                            TreeView.ActiveNode = node3
                                                            Exit For
                                                        Else
                                                            node3.Expanded = True
                                                            node2 = node3
                                                            Exit For
                                                        End If
                                                    End If
                                                Next

                                                If Not bRelationFound Then
                                                    'We have a problem finding the relation, settle on schedule level.
                                                    TreeView.ActiveNode = node2
                                                    Exit For
                                                ElseIf Not node2 Is node3 Then
                                                    Exit For
                                                End If
                                                'Ok, work has been done on loading up relations under the schedule.
                                            End If
                                            ' Picks the first child of the target type whose
                                            ' RuleNumber is at least the target's. For example, a
                                            ' target rule 5 among rules 2, 4 and 7 selects rule 7.
                                            For Each node4 In node2.Nodes
                                                'We try to match the rule
                                                NodeInfo3 = CType(node4.Tag, TreeViewTag)
                                                If TargetInfo.PropPageType = NodeInfo3.PropPageType _
                                                        AndAlso NodeInfo3.RuleNumber >= TargetInfo.RuleNumber Then

                                                    TreeView.ActiveNode = node4
                                                    Exit For
                                                End If
                                            Next
                                            If Not TreeView.ActiveNode Is TreeView.Nodes(0) Then
                                                Exit For
                                            End If

                                            ' No rule matched, so selection falls back to the last
                                            ' child, or to node2 itself when it has no children.
                                            If node2.HasNodes Then
                                                TreeView.ActiveNode = node2.Nodes(node2.GetNodeCount(False) - 1)
                                            Else
                                                TreeView.ActiveNode = node2
                                            End If
                                            Exit For
                                        End If

                                    Next
                                    ' This exit, and the matching one after the next loop, carry a
                                    ' deeper match outward. If nothing deeper matched, selection
                                    ' settles on the current level's node.
                                    If Not TreeView.ActiveNode Is TreeView.Nodes(0) Then
                                        Exit For
                                    End If
                                    'Settle on the folder level
                                    TreeView.ActiveNode = node1
                                    Exit For
                                End If
                            End If
                        Next
                        If Not TreeView.ActiveNode Is TreeView.Nodes(0) Then
                            Exit For
                        End If
                        'In case there is no info loaded...
                        TreeView.ActiveNode = node
                        Exit For
                    End If
                End If

            Next

            ' Display adjustments are wrapped in their own Try so a failure here does not abort
            ' the selection already made.
            Try
                'Highlight the selected node.
                TreeView.ActiveNode.Selected = True

                If LastNodeInfo.DesktopFolderId = -1 Then
                    ProcessNodeClick()
                End If

                'Select the right property page
                If Len(TargetInfo.PropTab) > 0 Then Me.TabStrip.SelectedTab = Me.TabStrip.Tabs(TargetInfo.PropTab)

                'Set the top node back to where it was
                If Not OldTop Is Nothing AndAlso OldTop.IsSelectable Then
                    TreeView.TopNode = OldTop
                End If

                If Not TreeView.ActiveNode.IsInView Then TreeView.ActiveNode.BringIntoView()

                ' When the active node's bottom lies within three node heights of the tree's
                ' bottom edge, the view scrolls down three visible nodes. For example, with a
                ' height of 300 and nodes of 20, the threshold is 240, so a node ending at 250
                ' triggers the scroll. If fewer than three nodes follow the top, TopNode stays
                ' where it is.
                If TreeView.ActiveNode.Bounds.Bottom > ((Me.TreeView.Height - (3 * TreeView.ActiveNode.Bounds.Height))) Then
                    TopBeforeUpdate = TreeView.TopNode.NextVisibleNode
                    If Not TopBeforeUpdate Is Nothing Then
                        TopBeforeUpdate = TopBeforeUpdate.NextVisibleNode
                        If Not TopBeforeUpdate Is Nothing Then
                            TopBeforeUpdate = TopBeforeUpdate.NextVisibleNode
                            If Not TopBeforeUpdate Is Nothing Then
                                TreeView.TopNode = TopBeforeUpdate
                            End If
                        End If
                    End If
                    TreeView.ActiveNode.BringIntoView()
                End If

            Catch ex As Exception
                'Do nothing here. This is more a convenience thing. It is not vital functionality
            End Try


            'Make sure a property page is selected
            If TabStrip.SelectedTab Is Nothing Then
                If TabStrip.Tabs.Count > 0 Then
                    TabStrip.SelectedTab = TabStrip.Tabs(0)
                End If
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            NewFormEnabled(bEnable)
            If cSPI.cSPILog.LogIsActive Then
                If TreeView.ActiveNode Is Nothing Then
                    cSPI.cSPILog.InsertMsg("No node was selected. ", True, True)
                Else
                    cSPI.cSPILog.InsertMsg("Selected Node Key=" & CType(TreeView.ActiveNode.Tag, TreeViewTag).Key, True, True)
                End If
            End If
            cSPI.SPI_RoutinePop(iHr)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the form's custom window messages before passing every message, handled or not, on
    ''' to the base WndProc.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        'check to see if we are shutting down Windows
        If m.Msg = 17 Then
            'notice: if handling this message, try to handle the Shutdown in 20 seconds
            MSPIDesktop.SystemShutdown = True
        ElseIf m.Msg = Me.SPI_MapiUserUpdateMsg Then
            ' The alert table is refilled, and the open property page is refreshed only when it
            ' shows a relation or a job relation.
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Got message from the alert program.", True, True)
            'Make sure the alert table is updated
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AlertData, False, 0)


            'Update the MAPI interface for live users
            If Not PropClass Is Nothing Then
                If PropClass.PropType = PropertyPageTypes.JobRelation OrElse PropClass.PropType = PropertyPageTypes.Relation Then
                    PropClass.Refresh()
                End If
            End If

        ElseIf m.Msg = Me.SPI_SchedulersUpdateMsg Then
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Got message from the scheduler management program.", True, True)
            ' A scheduler update reloads the tree with the same arguments used after a concurrency
            ' conflict in SaveDBTables.
            RefreshTree(False, True, False)
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub txtObjectName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtObjectName.Enter
        Try
            ' Selects the whole name when the box gains focus, so typing replaces it.
            Me.txtObjectName.SelectAll()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Loads the MRU database list from the registry
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MRUDatabaseLoad()
        ' Rebuilds the MRUList tool from values DBMRU0 to DBMRU7 under the product's Options key,
        ' creating that key if it is missing.
        Dim iHr As Integer
        Dim i As Integer
        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim ListItemsCollection As ListToolItemsCollection
        Dim MRUListObj As ListToolItem
        Dim strMRU As String

        Try
            iHr = cSPI.SPI_RoutinePush("FSPIDesktop.MRUDatabaseLoad", -2)

            'Make sure we have a MRU key
            RegKey = CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Options", True)
            If RegKey Is Nothing Then
                ' The key is opened writable and created when absent. If creation also fails, an
                ' error is attached and raised, and the Catch below reports it.
                RegKey = CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Options")

                'Check fo create key failure
                If RegKey Is Nothing Then
                    cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\Options", True, False, -1, False, EventSeverity.None, EventCategory.None, Nothing, "")
                    cSPI.SPI_ErrRaise()
                End If
            End If

            'List of 1
            ListItemsCollection = CType(ToolBarMgr.Tools.Item("MRUList"), Infragistics.Win.UltraWinToolbars.ListTool).ListToolItems
            ' The list is cleared first, so a reload never keeps stale entries.
            ListItemsCollection.Clear()

            'Load up MRU list
            i = 0
            Do
                ' Reading stops at the first missing or empty value, so a gap hides later entries.
                ' For example, with DBMRU0 and DBMRU1 set and DBMRU2 empty, two items appear: "1 -
                ' path" and "2 - path". At most eight items load, because the loop ends after i
                ' reaches 7.
                strMRU = RegKey.GetValue("DBMRU" & i.ToString(), "")
                If Len(strMRU) <= 0 Then Exit Do
                ' Each item is keyed by its zero-based index, holds the database string as its
                ' Value, and shows a one-based number before it.
                MRUListObj = ListItemsCollection.Add(i.ToString())
                MRUListObj.Value = strMRU
                MRUListObj.Text = (i + 1).ToString() + " - " + strMRU

                i = i + 1
            Loop While (i <= 7)

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            ' The registry key is closed on every path, including when the raised error leaves the
            ' Try.
            If Not RegKey Is Nothing Then RegKey.Close() : RegKey = Nothing
            cSPI.SPI_RoutinePop(iHr)
        End Try
    End Sub


#End Region


End Class
