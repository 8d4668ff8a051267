Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

#Region "Load Tree Nodes"

    ''' <summary>
    ''' Puts the node for Tag in place of the merge position NodeNext: a node with an equal tag is kept
    ''' and only renamed, nodes that sort before it are stale and removed, otherwise a new node is
    ''' inserted. NodeNext then points past the node, which is returned.
    ''' </summary>
    Private Function MergeTreeNode(ByVal Parent As UltraTreeNode, ByRef NodeNext As UltraTreeNode, ByVal Tag As TreeViewTag, ByVal Text As String, ByVal Image As ImageIndexes, ByVal HasChildren As Boolean) As UltraTreeNode
        Dim Node As UltraTreeNode = Nothing
        While NodeNext IsNot Nothing
            Dim PrevTag As TreeViewTag = TryCast(NodeNext.Tag, TreeViewTag)
            ' A node without a TreeViewTag, such as the empty placeholder child, gets order -1 and
            ' is removed like any stale node. So the first real merge under a node clears its
            ' placeholder.
            Dim Order As Integer = If(PrevTag Is Nothing, -1, PrevTag.CompareTo(Tag))
            If Order < 0 Then
                Dim Stale As UltraTreeNode = NodeNext
                ' The next sibling is read before Remove, since a removed node can no longer lead
                ' to the rest of the list.
                NodeNext = NodeNext.GetSibling(NodePosition.Next)
                Stale.Remove()
            ElseIf Order = 0 Then
                Tag.PropTab = PrevTag.PropTab
                Tag.Copy(PrevTag)
                Node = NodeNext
                NodeNext = NodeNext.GetSibling(NodePosition.Next)
                Exit While
            Else
                Exit While
            End If
        End While
        If Node Is Nothing Then
            Node = New UltraTreeNode
            Node.Tag = Tag
            If NodeNext Is Nothing Then
                Parent.Nodes.Add(Node)
            Else
                ' Inserting at NodeNext's index places the new node directly before NodeNext, so
                ' sibling order is kept without sorting.
                Parent.Nodes.Insert(NodeNext.Index, Node)
            End If
        End If
        ' The empty child shows the node as expandable until its children are loaded.
        If HasChildren AndAlso Not Node.HasNodes Then Node.Nodes.Add(String.Empty)
        Node.Text = Text
        Node.Override.NodeAppearance.Image = Image
        Node.Override.SelectedNodeAppearance.Image = Image
        Return Node
    End Function

    ''' <summary>
    ''' A relation or restore node under a folder's Relations or Restores branch, a monitor, or a
    ''' schedule (as the job step JobStep); its rules load when it is expanded.
    ''' </summary>
    Private Sub LoadRelationNode(ByVal Row As SyncDBLib.DBTables.RelationRootsRow, ByVal Parent As UltraTreeNode, ByRef NodeNext As UltraTreeNode, ByVal JobStep As Integer)
        Dim ParentTag As TreeViewTag = CType(Parent.Tag, TreeViewTag)
        Dim Tag As New TreeViewTag
        ' Rows with the BackupJob flag become Restore nodes. All other rows become Relation nodes.
        Tag.PropPageType = If((Row.Flags And SyncCommonLib.SyncCommon.RelationRootFlags.BackupJob) = 0, PropertyPageTypes.Relation, PropertyPageTypes.Restore)
        ' Under a schedule, the relation acts as a job step, so its system page type is Step and
        ' it carries the step number. Elsewhere it takes the parent's page type.
        If ParentTag.PropPageType = PropertyPageTypes.Schedule Then
            Tag.SysPropPageType = PropertyPageTypes.Step
            Tag.StepNumber = JobStep
        Else
            Tag.SysPropPageType = ParentTag.PropPageType
        End If
        Tag.DesktopFolderId = Row.DesktopFolderId
        Tag.ScheduleId = ParentTag.ScheduleId
        Tag.RelationId = Row.RelationId
        Tag.Name = Row.RelationName
        ' Rights are computed for the relation itself, passing schedule id 0. The inherit-security
        ' flag lets folder rights apply.
        Tag.Permissions = cObjSecurity.EffectiveRights(Row.DesktopFolderId, 0, Row.RelationId, cSyncDBAccess.Tables.Security, (Row.Flags And SyncDBLib.dbRelationFlags.Rel_Flags_INHERIT_SECURITY) <> 0, CurUserSecurityGroups)
        Tag.VerifyBusySubnodes = F5Request
        Dim Image As ImageIndexes = If(Tag.PropPageType = PropertyPageTypes.Relation, ImageIndexes.Relation, ImageIndexes.Restore)
        ' IsNull is checked first because reading a null typed column throws. A nonzero busy
        ' schedule shows the Run image for both relations and restores.
        If Not Row.IsNull("BusyScheduleId") AndAlso Row.BusyScheduleId <> 0 Then Image = ImageIndexes.Run
        ' The node gets an expand placeholder only when at least one rule row exists for this
        ' relation.
        Dim HasRules As Boolean = cSyncDBAccess.Tables.RelationRules.Select("RelationId=" & Row.RelationId).Length > 0
        Dim Node As UltraTreeNode = MergeTreeNode(Parent, NodeNext, Tag, Row.RelationName, Image, HasRules)
        ' A kept node whose rules are loaded gets them again, so inserted, pasted or deleted rules show.
        If Node.HasNodes AndAlso Len(Node.Nodes(0).Text) > 0 Then LoadRuleNodes(Node)
    End Sub

    ''' <summary>A schedule or monitor node under a folder's Schedules or Monitors branch, captioned with its state.</summary>
    Private Sub LoadScheduleNode(ByVal Row As SyncDBLib.DBTables.SchedulesRow, ByVal Parent As UltraTreeNode, ByRef NodeNext As UltraTreeNode)
        Dim ParentTag As TreeViewTag = CType(Parent.Tag, TreeViewTag)
        Dim Tag As New TreeViewTag
        ' ScheduleType 1 marks a monitor. Any other value is a schedule.
        Dim IsMonitor As Boolean = (Row.ScheduleType = 1)
        Tag.PropPageType = If(IsMonitor, PropertyPageTypes.Monitor, PropertyPageTypes.Schedule)
        Tag.SysPropPageType = ParentTag.PropPageType
        Tag.DesktopFolderId = Row.DesktopFolderId
        Tag.ScheduleId = Row.ScheduleId
        Tag.Name = Row.ScheduleName
        Tag.Permissions = cObjSecurity.EffectiveRights(Row.DesktopFolderId, Row.ScheduleId, 0, cSyncDBAccess.Tables.Security, (Row.Flags And SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY) <> 0, CurUserSecurityGroups)
        Tag.VerifyBusySubnodes = F5Request

        ' A null status becomes empty. It then falls through to the idle monitor text or the
        ' completed schedule text.
        Dim Status As String = If(Row.IsNull("Status"), "", Row.Status)
        Dim Text As String
        Dim Image As ImageIndexes
        ' The checks run in order, so a monitor with status "W" shows message 772 with
        ' MonitorIdle. A schedule with status "W" and a null NextExecution falls to message 769
        ' with ScheduleComplete.
        If Status = "B" OrElse Status = "M" Then
            Text = If(IsMonitor, SPI_Msg(771, Row.ScheduleName), SPI_Msg(3765, Row.ScheduleName))
            Image = If(IsMonitor, ImageIndexes.Monitor, ImageIndexes.Run)
        ElseIf Status = "H" Then
            Text = SPI_Msg(768, Row.ScheduleName)
            Image = If(IsMonitor, ImageIndexes.MonitorHeld, ImageIndexes.ScheduleHeld)
        ElseIf IsMonitor Then
            Text = SPI_Msg(772, Row.ScheduleName)
            Image = ImageIndexes.MonitorIdle
        ElseIf Status = "W" AndAlso Not Row.IsNull("NextExecution") Then
            ' The "g" format is the current culture's short date and short time pattern, shown in
            ' parentheses after the name.
            Text = String.Format("{0} ({1})", Row.ScheduleName, Row.NextExecution.ToString("g"))
            Image = ImageIndexes.Schedule
        Else
            Text = SPI_Msg(769, Row.ScheduleName)
            Image = ImageIndexes.ScheduleComplete
        End If
        ' Expandability depends on job definition rows for this schedule, not on relation rows.
        Dim HasJobs As Boolean = cSyncDBAccess.Tables.JobDefinitions.Select("ScheduleId=" & Row.ScheduleId).Length > 0
        Dim Node As UltraTreeNode = MergeTreeNode(Parent, NodeNext, Tag, Text, Image, HasJobs)
        ' A kept schedule whose relations were already expanded reloads them, as LoadRelationNode
        ' does for rules.
        If Node.HasNodes AndAlso Len(Node.Nodes(0).Text) > 0 Then LoadRelationNodes(Node)
    End Sub

    ''' <summary>The rules of a relation or restore node, in rule order.</summary>
    Private Sub LoadRuleNodes(ByRef Node As UltraTreeNode)
        Dim RoutineIdx As Integer
        Dim IsUpdating As Boolean
        Try
            RoutineIdx = cSPI.SPI_RoutinePush("FSPIDesktop.LoadRuleNodes", -2)
            IsUpdating = TreeView.IsUpdating
            ' BeginUpdate is called only when no outer update is running, and EndUpdate in Finally
            ' follows the same test. A nested call therefore never ends a caller's update early.
            If IsUpdating = False Then TreeView.BeginUpdate()

            Dim ParentTag As TreeViewTag = CType(Node.Tag, TreeViewTag)
            Dim HasArchivePaths As Boolean = False
            ' Any root path of the relation with the ArchivePath flag sets HasArchivePaths, which
            ' changes how CreateRuleName names every rule.
            For Each PathRow As SyncDBLib.DBTables.RootPathsRow In cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & ParentTag.RelationId)
                If (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.ArchivePath) <> 0 Then HasArchivePaths = True
            Next

            ' The merge walks the existing children from the first one, whether that is the
            ' placeholder or rules from an earlier load.
            Dim NodeNext As UltraTreeNode = If(Node.HasNodes, Node.Nodes(0), Nothing)
            ' Rule rows are sorted by RuleNumber, the order the merge expects among the existing
            ' children.
            For Each RuleRow As SyncDBLib.DBTables.RelationRulesRow In cSyncDBAccess.Tables.RelationRules.Select("RelationId=" & ParentTag.RelationId, "RuleNumber")
                Dim Tag As New TreeViewTag
                Tag.PropPageType = PropertyPageTypes.Rule
                Tag.SysPropPageType = ParentTag.SysPropPageType
                Tag.DesktopFolderId = ParentTag.DesktopFolderId
                Tag.ScheduleId = ParentTag.ScheduleId
                Tag.RelationId = ParentTag.RelationId
                Tag.StepNumber = ParentTag.StepNumber
                Tag.RuleNumber = RuleRow.RuleNumber
                Tag.Name = CreateRuleName(RuleRow, HasArchivePaths)
                ' Rules reuse the parent relation's computed permissions rather than computing
                ' their own.
                Tag.Permissions = ParentTag.Permissions
                MergeTreeNode(Node, NodeNext, Tag, Tag.Name, ImageIndexes.Rule, False)
            Next
            ' Children left after the last rule row are gone from the table. For example, three
            ' rule nodes against two rows leaves the third here, and it is removed. With no rule
            ' rows, this removes the placeholder.
            While NodeNext IsNot Nothing
                Dim Stale As UltraTreeNode = NodeNext
                NodeNext = NodeNext.GetSibling(NodePosition.Next)
                Stale.Remove()
            End While
        Catch ex As Exception
            ' Load errors are reported with the critical style, and the Finally still ends the
            ' update.
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            If IsUpdating = False Then TreeView.EndUpdate()
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A right click selects the node under the mouse and shows the tree's shortcut menu; a left
    ''' click arms a drag of the node once the mouse leaves the drag box.
    ''' </summary>
    Private Sub TreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseDown
        Try
            Dim Node As UltraTreeNode = TreeView.GetNodeFromPoint(e.X, e.Y)
            ' A press on empty tree space neither shows a menu nor arms a drag.
            If Node Is Nothing Then Exit Sub
            If e.Button = MouseButtons.Right Then
                ' The clicked node becomes active before the menu opens, so the menu acts on it.
                ' It is assigned only when it differs from the active node.
                If Not Node Is TreeView.ActiveNode Then TreeView.ActiveNode = Node
                ShowNodePopupMenu(New Point(e.X, e.Y), Node)
            ElseIf e.Button = MouseButtons.Left Then
                ' The tag is kept so TreeView_MouseMove can check the node type and build the drag
                ' key after the mouse moves.
                DragNodeTag = TryCast(Node.Tag, TreeViewTag)
                Dim DragSize As Size = SystemInformation.DragSize
                ' The box is centred on the press point with the system drag size. For example, a
                ' 4 by 4 size at (100, 50) gives a box starting at (98, 48). A drag starts once
                ' the pointer leaves it.
                DragBoxFromMouseDown = New Rectangle(New Point(e.X - DragSize.Width \ 2, e.Y - DragSize.Height \ 2), DragSize)
            End If
        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try
    End Sub

End Class
