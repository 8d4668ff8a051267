' Builds and refreshes the desktop tree of this form. The top level holds folders. Under each
' folder sit category nodes for Relations, Restores, Schedules and Monitors, and those categories
' hold relation or schedule nodes read from the in-memory DataTables of cSyncDBAccess. Each
' refresh merges rather than rebuilds: a cursor walks the existing child nodes alongside rows
' sorted by name, matching nodes are kept, new rows are inserted, and nodes left beyond the cursor
' are removed. The loaders pair SPI_RoutinePush with SPI_RoutinePop and batch tree changes with
' BeginUpdate/EndUpdate, but only when no batch is already open. UpdateNodeNameAndIcon maps
' property-change flags to a caption and icon and refreshes the open property page when it shows
' the same object.
Option Strict Off
Option Explicit On

#Region "Imports statements"

Imports System.Text
Imports System.Threading
Imports SPICommonLib.SPICommon
Imports SPILicenseLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib
Imports SyncUtilLib.SyncUtil

#End Region

Partial Friend Class FSPIDesktop
	Inherits System.Windows.Forms.Form
	
#Region "Public Variables"
	
#End Region 'Public Variables

#Region "Private Variables"
	'This flag restricts unnecessary I/O.
#End Region

#Region "Controls"
	
#End Region 'Controls

#Region "Load Tree Nodes"
	
	'For the user's assigned Desktop folders, does the function return all sub-nodes (that are visible)?
	Private Sub LoadRelationNodes(ByRef Node As Infragistics.Win.UltraWinTree.UltraTreeNode)
		
		' Fills one category, schedule or monitor node with relation children. NodeNext starts at
		' the first existing child and is handed to LoadRelationNode with each loaded row.
		' Whatever NodeNext refers to once loading ends is removed at RemoveOldNodes, along with
		' every sibling after it.
		Dim DView As DataView = Nothing
		Dim RoutineIdx As Integer
		Dim IsUpdating As Boolean
		
		Try 'To load the nodes...
			RoutineIdx = cSPI.SPI_RoutinePush("FSPIDesktop.LoadRelationNodes", -2)
			
			' The caller may already have opened an update batch, so the Finally block calls
			' EndUpdate only when this method opened the batch itself.
			IsUpdating = TreeView.IsUpdating
			If IsUpdating = False Then TreeView.BeginUpdate()
			
			Dim ObjProps As TreeViewTag = CType(Node.Tag, TreeViewTag)
			
			Dim NodeNext As Infragistics.Win.UltraWinTree.UltraTreeNode
			If Node.HasNodes = True Then
				NodeNext = Node.Nodes(0)
			Else
				NodeNext = Nothing
			End If
			
			'Read objects under this object (if any).
			If ObjProps.ScheduleId = 0 Then 'We have relations.
				Dim sb As New StringBuilder
				sb.Append("DesktopFolderId=")
				sb.Append(ObjProps.DesktopFolderId.ToString)
				DView = New DataView(cSyncDBAccess.Tables.RelationRoots, sb.ToString, "RelationName", DataViewRowState.CurrentRows)
				Dim Count As Integer = 0
				For Each DRowView As DataRowView In DView
					Dim DRow As DBTables.RelationRootsRow = CType(DRowView.Row, DBTables.RelationRootsRow)
					Try 'Update the node's child elements by catching any errors that occur...
						' Rows with the BackupJob flag go under Restores, and rows without it go
						' under Relations, so each row is loaded under only one of the two. Count
						' counts just the loaded rows, and that number goes into the caption.
						If (ObjProps.PropPageType = PropertyPageTypes.Relations And (DRow.Flags And RelationRootFlags.BackupJob) = 0) Or (ObjProps.PropPageType = PropertyPageTypes.Restores And (DRow.Flags And RelationRootFlags.BackupJob) <> 0) Then
							Count = Count + 1
							LoadRelationNode(DRow, Node, NodeNext, 0)
						End If
					Catch ex As Exception
						' Rethrowing sends the error to the outer handler, which reports it. The
						' remaining rows are then not loaded, and no stale nodes are removed.
						Throw
					End Try
				Next
				' Message 3180 is formatted with the loaded count and appended to the category
				' name.
				Node.Text = (ObjProps.Name & String.Format(SPI_Msg(3180), Count)) 'Sub Relations (n)
				' Relation categories have no job definitions, so the schedule branch is skipped
				' and control goes straight to removing leftover nodes.
				GoTo RemoveOldNodes
			End If 'We have relations.
			
			'We have schedule/monitor.
			Dim ViewJobs As New DataView(cSyncDBAccess.Tables.JobDefinitions, "ScheduleId=" & ObjProps.ScheduleId, "JobStep", DataViewRowState.CurrentRows)
			
			'Are there any child nodes?
			If ViewJobs.Count = 0 Then
				'No child nodes. Remove all subnodes.
				Dim n As Infragistics.Win.UltraWinTree.UltraTreeNode
				' A schedule or monitor with no job definitions loses all its children. Exit Sub
				' still runs the Finally block, so the batch is ended and the routine popped.
				While Node.HasNodes
					n = Node.Nodes(0)
					n.Remove() 'Erase node.
				End While
				Exit Sub
			End If 'No child nodes.
			
			' A monitor lists its relations sorted by name, using one filter built from all job
			' rows. For example, jobs with RelationIds 4 and 9 give "RelationId In(4,9)". Every
			' relation gets job step 0.
			If ObjProps.PropPageType = PropertyPageTypes.Monitor Then
				'We display rules for a given monitor.
				If ViewJobs.Count > 0 Then
					'At least one rule has been assigned to this monitor.
					Dim sb As New System.Text.StringBuilder(512)
					sb.Append("RelationId In(")
					Dim nJob As Integer
					For nJob = 0 To ViewJobs.Count - 1
						If nJob <> 0 Then
							sb.Append(",")
						End If
						sb.Append(CStr(ViewJobs.Item(nJob).Item("RelationId")))
					Next
					sb.Append(")")
					DView = New DataView(cSyncDBAccess.Tables.RelationRoots, sb.ToString, "RelationName", DataViewRowState.CurrentRows)
					
					For Each DRowView As DataRowView In DView
						Dim DRow As DBTables.RelationRootsRow = CType(DRowView.Row, DBTables.RelationRootsRow)
						LoadRelationNode(DRow, Node, NodeNext, 0) 'Load relation.
					Next
				End If
			Else
				' A schedule keeps the JobStep order of ViewJobs and passes each job's JobStep
				' along. If no relation row matches a job, Item(0) throws, the outer handler
				' reports the error, and the later jobs are not loaded.
				For nJob As Integer = 0 To ViewJobs.Count - 1
					DView = New DataView(cSyncDBAccess.Tables.RelationRoots, "RelationId=" & CStr(ViewJobs.Item(nJob).Item("RelationId")), "", DataViewRowState.CurrentRows)
					Dim DRow As DBTables.RelationRootsRow = CType(DView.Item(0).Row, DBTables.RelationRootsRow)
					LoadRelationNode(DRow, Node, NodeNext, CInt(ViewJobs.Item(nJob).Item("JobStep"))) 'Load relation.
				Next
			End If
			
			ViewJobs.Dispose()
			ViewJobs = Nothing
			
RemoveOldNodes:
			'Now remove any nodes that are no longer displayed.
			While NodeNext IsNot Nothing
				Dim NodeX As Infragistics.Win.UltraWinTree.UltraTreeNode = NodeNext
				NodeNext = NodeNext.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
				NodeX.Remove()
			End While
			
		Catch ex As Exception
			' Errors are reported here and not rethrown, so the caller carries on with a partly
			' loaded node.
			AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		Finally
			If IsUpdating = False Then TreeView.EndUpdate()
			If DView IsNot Nothing Then DView.Dispose()
			cSPI.SPI_RoutinePop(RoutineIdx)
		End Try
	End Sub
	
	'This function is responsible for loading the desktop folders
	'into the tree view.
	Private Sub LoadDesktopFolderNodes()
		
		' Merges the top-level nodes with the DesktopFolders rows sorted by FolderName. Node is
		' the cursor over the existing top-level nodes.
		Dim RoutineIdx As Integer
		
		Try 'To handle errors reading objects.
			RoutineIdx = cSPI.SPI_RoutinePush("FSPIDesktop.LoadDesktopFolderNodes", -2)
			
			'Mark all first level nodes for possible deletion.
			Dim Node As Infragistics.Win.UltraWinTree.UltraTreeNode
			If TreeView.Nodes.Count = 0 Then
				Node = Nothing
			Else
				Node = TreeView.Nodes(0)
			End If
			
			Dim DViewFolders As New DataView(cSyncDBAccess.Tables.DesktopFolders, "", "FolderName", DataViewRowState.CurrentRows)
			
			Dim FoundFolders As Boolean = False
			For Each DRowView As DataRowView In DViewFolders
				Dim DRow As DBTables.DesktopFoldersRow = CType(DRowView.Row, DBTables.DesktopFoldersRow)
				
				'Does the user have rights to "read" this object's metadata?
				Dim EffectiveRights As AgentMsg_SecurityGrantedFlags = cObjSecurity.EffectiveRights(DRow.DesktopFolderId, 0, 0, cSyncDBAccess.Tables.Security, False, CurUserSecurityGroups)
				If (EffectiveRights And AgentMsg_SecurityGrantedFlags.Read) <> 0 Then FoundFolders = True
				'Hmm... I should check for "Create/Run Schedule/Monitor" rights but if
				'there are none, the user will have still have read-only rights.
				
				Dim ObjProps As New TreeViewTag
				ObjProps.PropPageType = PropertyPageTypes.DesktopFolder
				ObjProps.SysPropPageType = PropertyPageTypes.DesktopFolder
				ObjProps.DesktopFolderId = DRow.DesktopFolderId
				ObjProps.Name = DRow.FolderName
				ObjProps.Permissions = EffectiveRights
				ObjProps.VerifyBusySubnodes = F5Request
				
				' Merge step driven by CompareTo. A negative result means the existing node is
				' stale, so it is removed and the cursor moves on. Zero means the node is reused:
				' its caption is updated, the cursor advances and no node is created. A positive
				' result means the new folder belongs before the cursor, so the loop exits and the
				' folder is inserted there. This works only if the tree order and the FolderName
				' order agree with CompareTo.
				While Node IsNot Nothing
					Dim ObjPropsPrev As TreeViewTag = CType(Node.Tag, TreeViewTag)
					ObjProps.PropTab = ObjPropsPrev.PropTab
					Select Case ObjPropsPrev.CompareTo(ObjProps)
						Case Is < 0 'Outdated/deleted node.
							Dim NodeX As Infragistics.Win.UltraWinTree.UltraTreeNode = Node
							Node = Node.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
							NodeX.Remove()
						Case 0 'Match. This folder exists.
							ObjProps.Copy(ObjPropsPrev) 'Copy tab info.
							'Update node caption.
							Node.Text = ObjProps.Name 'Update text caption.
							Node = Node.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next) 'Flag up as good.
							GoTo SkipThisFolder
						Case Else
							Exit While
					End Select
				End While
				
				'New folder.
				Dim NodeNew As New Infragistics.Win.UltraWinTree.UltraTreeNode
				NodeNew.Text = DRow.FolderName
				NodeNew.Tag = ObjProps
				NodeNew.Override.NodeAppearance.Image = ImageIndexes.FolderClosed
				NodeNew.Override.SelectedNodeAppearance.Image = ImageIndexes.FolderOpen
				
				' Inserting at the cursor's index keeps the tree sorted, and the cursor still
				' points at the next existing node for the following row.
				If Node Is Nothing Then
					TreeView.Nodes.Add(NodeNew)
				Else
					TreeView.Nodes.Insert(Node.Index, NodeNew)
				End If
				
				' Category sub-nodes are created only for readable folders, so a folder the user
				' cannot read appears empty. A reused folder keeps the sub-nodes it already has.
				If (EffectiveRights And AgentMsg_SecurityGrantedFlags.Read) <> 0 Then
					
					'Create the Relations sub-node.
					Dim NewSubNode As New Infragistics.Win.UltraWinTree.UltraTreeNode
					NewSubNode.Text = SPI_Msg(652) 'Relations
					
					ObjProps = New TreeViewTag
					ObjProps.PropPageType = PropertyPageTypes.Relations
					ObjProps.SysPropPageType = PropertyPageTypes.Relations
					ObjProps.DesktopFolderId = DRow.DesktopFolderId
					ObjProps.Name = NewSubNode.Text 'Relations
					ObjProps.Permissions = EffectiveRights
					ObjProps.VerifyBusySubnodes = F5Request
					
					NewSubNode.Tag = ObjProps
					NewSubNode.Override.NodeAppearance.Image = ImageIndexes.FolderRelations
					NewSubNode.Override.SelectedNodeAppearance.Image = ImageIndexes.FolderRelations
					NewSubNode.Nodes.Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
					NodeNew.Nodes.Add(NewSubNode)
					' The empty placeholder child lets the category show an expander before its
					' real children are loaded.
					NewSubNode.Nodes.Add(String.Empty)
					
					' The Restores category needs an archive license. Further down, the Monitors
					' category is skipped when the product is spidExchange.
					If cSyncLicense.ArchiveLicense Then
						'Create the Restores sub-node.
						NewSubNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
						NewSubNode.Text = SPI_Msg(2581) 'Restores
						
						ObjProps = New TreeViewTag
						ObjProps.PropPageType = PropertyPageTypes.Restores
						ObjProps.SysPropPageType = PropertyPageTypes.Restores
						ObjProps.DesktopFolderId = DRow.DesktopFolderId
						ObjProps.Name = NewSubNode.Text 'Restores
						ObjProps.Permissions = EffectiveRights
						ObjProps.VerifyBusySubnodes = F5Request
						
						NewSubNode.Tag = ObjProps
						NewSubNode.Override.NodeAppearance.Image = ImageIndexes.FolderRestores
						NewSubNode.Override.SelectedNodeAppearance.Image = ImageIndexes.FolderRestores
						NewSubNode.Nodes.Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
						NodeNew.Nodes.Add(NewSubNode)
						NewSubNode.Nodes.Add(String.Empty)
					End If
					
					'Create the Schedules sub-node.
					NewSubNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
					NewSubNode.Text = SPI_Msg(653) 'Schedules
					
					ObjProps = New TreeViewTag
					ObjProps.PropPageType = PropertyPageTypes.Schedules
					ObjProps.SysPropPageType = PropertyPageTypes.Schedules
					ObjProps.DesktopFolderId = DRow.DesktopFolderId
					ObjProps.Name = NewSubNode.Text 'Schedules
					ObjProps.Permissions = EffectiveRights
					ObjProps.VerifyBusySubnodes = F5Request
					
					NewSubNode.Tag = ObjProps
					NewSubNode.Override.NodeAppearance.Image = ImageIndexes.FolderSchedules
					NewSubNode.Override.SelectedNodeAppearance.Image = ImageIndexes.FolderSchedules
					NewSubNode.Nodes.Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
					NodeNew.Nodes.Add(NewSubNode)
					NewSubNode.Nodes.Add(String.Empty)
					
					If cSPI.SPI_ProductId <> ProductIds.spidExchange Then
						'Create the Monitors sub-node.
						NewSubNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
						NewSubNode.Text = SPI_Msg(3009) 'Monitors
						
						ObjProps = New TreeViewTag
						ObjProps.PropPageType = PropertyPageTypes.Monitors
						ObjProps.SysPropPageType = PropertyPageTypes.Monitors
						ObjProps.DesktopFolderId = DRow.DesktopFolderId
						ObjProps.Name = NewSubNode.Text 'Monitors
						ObjProps.Permissions = EffectiveRights
						ObjProps.VerifyBusySubnodes = F5Request
						
						NewSubNode.Tag = ObjProps
						NewSubNode.Override.NodeAppearance.Image = ImageIndexes.FolderMonitors
						NewSubNode.Override.SelectedNodeAppearance.Image = ImageIndexes.FolderMonitors
						NewSubNode.Nodes.Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
						NodeNew.Nodes.Add(NewSubNode)
						NewSubNode.Nodes.Add(String.Empty)
					End If
				End If
SkipThisFolder:
			Next
			
			DViewFolders.Dispose()
			DViewFolders = Nothing
			
			'Remove any desktop folders that are no longer accessible by user
			'Note: This situation is highly unlikely since only an admin could
			'change folder rights and an active user is passive enough to where
			'this situation would not arise.
			While Node IsNot Nothing
				Dim Node2 As Infragistics.Win.UltraWinTree.UltraTreeNode = Node
				Node = Node.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
				Node2.Remove()
			End While
			
			' When no folder is readable, the message shown includes the user's logon id.
			If FoundFolders = False Then
				cSPI.SPIMsgBox(SPI_Msg(3711) & SPI_Msg(3712) & String.Format(SPI_Msg(4257), cSPI.SPI_GetLogonId), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
			End If
			
		Catch ex As Exception
			AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
		
		' The pop sits after the Try block. Because the Catch does not rethrow, it runs on both
		' success and error.
		cSPI.SPI_RoutinePop(RoutineIdx)
	End Sub
	
	''' <summary>
	''' Loads the schedules or monitors of one folder category, using the same cursor-and-remove
	''' merge as LoadRelationNodes.
	''' </summary>
	Private Sub LoadScheduleNodes(ByRef Node As Infragistics.Win.UltraWinTree.UltraTreeNode)
		
		Dim DView As DataView = Nothing
		Dim RoutineIdx As Integer
		Dim IsUpdating As Boolean
		
		Try 'To load the nodes...
			RoutineIdx = cSPI.SPI_RoutinePush("FSPIDesktop.LoadScheduleNodes", -2)
			
			IsUpdating = TreeView.IsUpdating
			If IsUpdating = False Then TreeView.BeginUpdate()
			
			Dim ObjProps As TreeViewTag = CType(Node.Tag, TreeViewTag)
			
			Dim NodeNext As Infragistics.Win.UltraWinTree.UltraTreeNode
			If Node.HasNodes = True Then
				NodeNext = Node.Nodes(0)
			Else
				NodeNext = Nothing
			End If
			
			' The filter selects ScheduleType 0 for a Schedules node and 1 for any other node. For
			' example, a Monitors node in folder 3 gives "DesktopFolderId=3 and ScheduleType=1".
			Dim sb As New System.Text.StringBuilder
			sb.Append("DesktopFolderId=")
			sb.Append(ObjProps.DesktopFolderId.ToString)
			sb.Append(" and ScheduleType=")
			If ObjProps.PropPageType = PropertyPageTypes.Schedules Then
				sb.Append("0"c)
			Else
				sb.Append("1"c)
			End If
			DView = New DataView(cSyncDBAccess.Tables.Schedules, sb.ToString, "ScheduleName", DataViewRowState.CurrentRows)
			
			' The caption count is DView.Count, meaning every filtered row, and it is set before
			' any node is loaded.
			Node.Text = (ObjProps.Name & String.Format(SPI_Msg(3180), DView.Count)) 'Sub Schedules/Monitors (n)
			
			For Each DRowView As DataRowView In DView
				Dim DRow As DBTables.SchedulesRow = CType(DRowView.Row, DBTables.SchedulesRow)
				
				' This test repeats the filter. A Monitors node takes only type 1 and a Schedules
				' node takes anything but 1, so any other node type loads nothing.
				If (ObjProps.PropPageType = PropertyPageTypes.Monitors AndAlso DRow.ScheduleType = 1) OrElse _
				   (ObjProps.PropPageType = PropertyPageTypes.Schedules AndAlso DRow.ScheduleType <> 1) Then
					LoadScheduleNode(DRow, Node, NodeNext)
				End If
			Next
			
			'Now remove any nodes that are no longer displayed.
			While NodeNext IsNot Nothing
				Dim NodeX As Infragistics.Win.UltraWinTree.UltraTreeNode = NodeNext
				NodeNext = NodeNext.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
				NodeX.Remove()
			End While
			
		Catch ex As Exception
			AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		Finally
			If IsUpdating = False Then TreeView.EndUpdate()
			If DView IsNot Nothing Then DView.Dispose()
			cSPI.SPI_RoutinePop(RoutineIdx)
		End Try
	End Sub
	
	''' <summary>
	''' Applies a property change to one node: it stores the flags, sets the caption and icon by
	''' object type, and then decides whether the open property page needs refreshing.
	''' </summary>
	Private Function UpdateNodeNameAndIcon(ByVal Node As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal ObjChanges As AgentMsg_PropertyChange, ByVal NewObjName As String) As Boolean
		
		Dim ObjProps As TreeViewTag = CType(Node.Tag, TreeViewTag)
		
		ObjProps.PropFlags = ObjChanges.Flags
		Node.Text = NewObjName
		ObjProps.Name = NewObjName
		' Relations and restores keep their plain name as the caption, and only the icon changes:
		' bit 16 gives the Run icon, otherwise the type's own icon is used.
		If ObjProps.PropPageType = PropertyPageTypes.Relation Then
			If (ObjChanges.Flags And 16) <> 0 Then
				Node.Override.NodeAppearance.Image = ImageIndexes.Run
			Else
				Node.Override.NodeAppearance.Image = ImageIndexes.Relation
			End If
		ElseIf ObjProps.PropPageType = PropertyPageTypes.Restore Then 
			If (ObjChanges.Flags And 16) <> 0 Then
				Node.Override.NodeAppearance.Image = ImageIndexes.Run
			Else
				Node.Override.NodeAppearance.Image = ImageIndexes.Restore
			End If
		ElseIf ObjProps.PropPageType = PropertyPageTypes.Monitor_Rules Then 
			Node.Override.NodeAppearance.Image = ImageIndexes.Rule
		ElseIf ObjProps.PropPageType = PropertyPageTypes.DesktopFolder Then 
			Node.Override.NodeAppearance.Image = ImageIndexes.FolderClosed
			'Must be Monitor/Schedule.
		ElseIf ObjProps.PropPageType = PropertyPageTypes.Schedule Then 
			If (ObjChanges.Flags And 16) <> 0 Then
				Node.Text = String.Format(SPI_Msg(3765), ObjProps.Name) 'New String: "{0} (Running)"
				Node.Override.NodeAppearance.Image = ImageIndexes.Run
			ElseIf (ObjChanges.Flags And 32) <> 0 Then 
				Node.Text = SPI_Msg(768, ObjProps.Name) 'New String: "{0} (Held)"
				Node.Override.NodeAppearance.Image = ImageIndexes.ScheduleHeld
			ElseIf (ObjChanges.Flags And 3) <> 0 Then 
				Node.Text = String.Format("{0} ({1})", ObjProps.Name, ObjChanges.NextExecution.ToString("g")) 'MM/dd/yyyy (hh:mm AM/PM)
				Node.Override.NodeAppearance.Image = ImageIndexes.Schedule
			Else
				Node.Text = SPI_Msg(769, ObjProps.Name) 'New String: "{0} (Completed)"
				Node.Override.NodeAppearance.Image = ImageIndexes.ScheduleComplete
			End If
		Else
			If (ObjChanges.Flags And 16) <> 0 Then
				Node.Text = SPI_Msg(771, ObjProps.Name) 'New String: "{0} (Running)"
				Node.Override.NodeAppearance.Image = ImageIndexes.Monitor
			ElseIf (ObjChanges.Flags And 32) <> 0 Then 
				Node.Text = SPI_Msg(768, ObjProps.Name) 'New String: "{0} (Held)"
				Node.Override.NodeAppearance.Image = ImageIndexes.MonitorHeld
			ElseIf (ObjChanges.Flags And 16384) <> 0 Then 
				Node.Text = SPI_Msg(773, ObjProps.Name) 'New String: "{0} (Instant Sync process complete)"
				Node.Override.NodeAppearance.Image = ImageIndexes.MonitorIdle
			Else
				Node.Text = SPI_Msg(772, ObjProps.Name) 'New String: "{0} (Idle)"
				Node.Override.NodeAppearance.Image = ImageIndexes.MonitorIdle
			End If
		End If
		' The selected image copies the normal image, so selecting the node does not change its
		' icon.
		Node.Override.SelectedNodeAppearance.Image = Node.Override.NodeAppearance.Image
		
		' Returns True unless this node is the active node, the open property page shows the same
		' object, and the Apply button is enabled; in that case it returns False. The page is
		' refreshed in both the True and False cases whenever it matches.
		UpdateNodeNameAndIcon = True
		If Not TreeView.ActiveNode Is Nothing Then '...does a node (still) exist?
			'Is a PSP for an object open?
			If Not PropClass Is Nothing Then
				'Is this the open one?
				If Node Is TreeView.ActiveNode Then
					If (ObjProps.PropPageType = PropClass.PropType) Then
						' A page ScheduleId of zero matches any schedule. The relation id and rule
						' number must still match exactly.
						If ObjProps.ScheduleId = PropClass.ScheduleId OrElse PropClass.ScheduleId = 0 Then
							If ObjProps.RelationId = PropClass.RelationId AndAlso ObjProps.RuleNumber = PropClass.RuleNum Then
								'Yes...then refresh it.
								cSPI.cSPILog.InsertMsg("Refreshing the current node. ", True, True)
								
								If cmdApply.Enabled Then
									'Don't clear the PSP list when async msgs are read.
									UpdateNodeNameAndIcon = False
									cSPI.cSPILog.InsertMsg("Node is busy being updated by user. Key=" & ObjProps.Key, True, True)
								End If
								PropClass.Refresh()
							End If
						End If
					End If
				End If
			End If
		End If
	End Function
	
#End Region 'Load Tree Nodes
	
#Region "Public Functions"
	
	''' <summary>
	''' Joins message 736 formatted with the rule number, the method name, a comma, and then SubDir
	''' and FileMask. Nothing is added between the sub-directory and the mask.
	''' </summary>
	Public Function CreateRuleName(ByVal RuleRow As DBTables.RelationRulesRow, ByVal HasArchivePaths As Boolean) As String
		
		CreateRuleName = String.Concat(SPI_Msg(736, RuleRow.RuleNumber.ToString), cSyncCommon.MethodName(RuleRow.Method, HasArchivePaths), ", ", RuleRow.SubDir, RuleRow.FileMask)
		
	End Function ' "Rule # 1: Clone, **.*"
	
#End Region 'Public Functions

End Class
