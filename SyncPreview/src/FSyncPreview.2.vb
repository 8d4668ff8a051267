Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports SPIDBLib.modGlobals
Imports SPICommonLib
Imports SyncCommonLib
Imports SyncCommonLib.SyncCommon
Imports SPICommonLib.GenerationTree.cGenerationTree
Imports SyncDBLib
Imports SyncDBLib.ModGlobals
Imports SPIWinFormsLib
Imports SPIDBLib

Partial Friend Class FSyncPreview
	Inherits System.Windows.Forms.Form


#Region " Public Functions/Subroutines "

	' --[Private Sub OverrideFiles]---------------------------------------------
	' Determine new folder for files (From dialog), and process all files
	''' <summary>
	''' Command the override 
	''' </summary>
	''' <param name="Action"></param>
	''' <param name="AskForPaths">Determines if we should give the confirmation 
	'''  and possibly ask for the new Header directory (In future, the latter part may happen
	'''   automatically as part of setting global GUI preferences)</param>
	''' <remarks></remarks>
	Private Sub OverrideFiles(ByVal Action As MSPIPreview.OverrideMethods, ByVal AskForPaths As Boolean)

		Dim RowEnum As Infragistics.Win.UltraWinGrid.RowEnumerator
		Dim NodeEnum As Infragistics.Win.UltraWinTree.NodeEnumerator
		Dim LastSyncAction As SyncCommon.SyncActions
		Dim PrevRelationId, PrevNodeId, PrevRootNumber As Integer
		Dim SelectedRelationId, SourceRelationId, TreeNodeId As Integer
		Dim ForceSet As Boolean
		Dim OverrideRow As DBTables.FileActionsRow
		Dim OverrideView As DataRowView
		Dim filteredHistoryView As DataView
		Dim OverrideHistoryRow As DBTables.FileHistoryRow
		Dim OverrideHistoryView As DataRowView
		Dim OverridesView As DataView
		Dim OverridePath As String
		Dim OverrideIsDirectory As Boolean
		Dim DestNewPaths() As Short = Nothing
		Dim DestNumPaths, SourceNumPath, NewSource As Integer
		Dim SelectedRows As Infragistics.Win.UltraWinGrid.SelectedRowsCollection = Nothing
		Dim SelectedNodes As Infragistics.Win.UltraWinTree.SelectedNodesCollection = Nothing
		Dim RoutineNumber As Integer
		Dim UpdateBegun As Boolean

		Try
			RoutineNumber = cSPI.SPI_RoutinePush("FSyncPreview.OverrideFiles", STACK_ONLY)
			'   Display and set status
			StatusBar.Panels("Status").Text = SPI_Msg(3570)
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			' Reset the per-run state so a cancel or warning left over from an earlier call
			' doesn't affect this one.
			SubMethod = SubFolderMethods.cSubMethodUnknown
			CancelOverrides = False
			OverrideBeep = False
			OverrideNesting = 0
			cSPI.cSPILog.InsertMsg("OverrideMethod=" & Action.ToString & ", AskForFolders=" & CStr(AskForPaths), True, True)

			' The grid wins whenever it has selected rows, unless the context menu was opened from
			' the tree. The tree is used only on the first tab.
			If FileGrid.Selected.Rows.Count > 0 AndAlso Not ContextMenuFromTree Then
				'   Grid has focus
				SelectedRows = FileGrid.Selected.Rows
				ForceSet = True
			ElseIf TabControl.SelectedTab.Index = 0 AndAlso FolderTree.SelectedNodes.Count > 0 AndAlso ContextMenuFromTree Then
				'   Tree has focus
				SelectedNodes = FolderTree.SelectedNodes
				ForceSet = True
			Else
				cSPI.SPIMsgBox(SPI_Msg(3571) & SPI_Msg(3572), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
				' Clear the menu origin so the next call doesn't inherit it.
				ContextMenuFromGrid = False
				ContextMenuFromTree = False
				' The pop at the end of the method is skipped by this early return, so it is done
				' here.
				cSPI.SPI_RoutinePop(RoutineNumber)
				Return
			End If

			' ForceSet is cleared at the bottom, so this body runs exactly once.
			Do While ForceSet
				If AskForPaths Then
					'Obtain new path from user
					If Not (SelectedRows Is Nothing) AndAlso SelectedRows.Count = 1 Then
						SourceNumPath = 0
						SourceRelationId = FileGrid.Selected.Rows(0).Cells(FileGrid_Actions_Column_RelationId).Value
					ElseIf Not (SelectedRows Is Nothing) AndAlso SelectedRows.Count > 1 Then
						SourceNumPath = 0
						SourceRelationId = FileGrid.Selected.Rows(0).Cells(FileGrid_Actions_Column_RelationId).Value
					Else
						SourceNumPath = 0
						SourceRelationId = CType(SelectedNodes(0).Tag, CTreeViewTag).RelationId
					End If

					' When paths are not asked for, this stays 0, and the first grid row then
					' decides which relation is processed.
					SelectedRelationId = SourceRelationId


					Dim FSyncOverrideDialog As New FSyncOverride
					FSyncOverrideDialog.Initialize(SourceNumPath, SourceRelationId, Action)

					'Display override dialog, let user specify folders and confirm.
					FSyncOverrideDialog.ShowDialog()


					NewSource = FSyncOverrideDialog.NewSource

					If FSyncOverrideDialog.NumDestPaths > 0 Then
						DestNumPaths = FSyncOverrideDialog.NumDestPaths
						DestNewPaths = FSyncOverrideDialog.NewDestPaths
						' Trim the dialog's array to the count it reports. For example, a 5-slot
						' array with NumDestPaths = 2 keeps only indexes 0 and 1.
						ReDim Preserve DestNewPaths(DestNumPaths - 1)
					ElseIf FSyncOverrideDialog.NumDestPaths = -1 Then
						'   Cancel clicked, return without executing Action(s)
						StatusBar.Panels("Status").Text = SPI_Msg(3589)
						FSyncOverrideDialog.Dispose()
						cSPI.SPI_RoutinePop(RoutineNumber)
						Return
					End If

					FSyncOverrideDialog.Dispose()
				Else
					'   Settings global override folders
					NewSource = 0
					' Without the dialog, use one default destination (path 0) and source 0.
					ReDim DestNewPaths(0)
					DestNewPaths(0) = 0
					DestNumPaths = 1
				End If


				' Establish row enumeration
				FileGrid.BeginUpdate()
				UpdateBegun = True

				'   Confirmed
				If Not (SelectedRows Is Nothing) Then
					' Go thru items selected in grid and process each
					For Each GridRow As Infragistics.Win.UltraWinGrid.UltraGridRow In SelectedRows
						' Only rows sharing the first row's RelationId are overridden. Selected
						' rows of other relations are skipped without notice.
						If SelectedRelationId = 0 Then
							SelectedRelationId = GridRow.Cells(FileGrid_Actions_Column_RelationId).Value
						End If

						If SelectedRelationId = CInt(GridRow.Cells(FileGrid_Actions_Column_RelationId).Value) Then
							OverrideRow = cSyncDBAccess.Tables.FileActions.FindByRelationIdFileId(GridRow.Cells(FileGrid_Actions_Column_RelationId).Value, GridRow.Cells(FileGrid_Actions_Column_FileId).Value)
							If OverrideRow Is Nothing Then
								'   If row didn't show up on the grid, this is an error (Unlikely, but good diagnostics are good)
								cSPI.SPI_DebugNotify(SPI_Msg(3573) & GridRow.Cells(FileGrid_Actions_Column_RelationId).Value.ToString & ", FileId=" & GridRow.Cells(FileGrid_Actions_Column_FileId).Value.ToString, MsgBoxStyle.Critical, True)
							End If

							' Fill in the file history for this file so we can Override it 
							CheckAndFillFileHistory(OverrideRow)

							' Override the file
							OverrideFile(Action, OverrideRow, DestNewPaths, DestNumPaths, NewSource)

							' A cancel raised during OverrideFile stops the remaining rows.
							If CancelOverrides Then Exit For
						End If
					Next
				Else
					' Process tree nodes (Directories)
					For Each treeN As Infragistics.Win.UltraWinTree.UltraTreeNode In SelectedNodes
						Dim tv As CTreeViewTag = CType(treeN.Tag, CTreeViewTag)
						TreeNodeId = tv.NodeId
						SourceRelationId = tv.RelationId
						' remove existing first
						FillFileActions(SourceRelationId.ToString, TreeNodeId.ToString, Nothing, True)

						OverridesView = New DataView(cSyncDBAccess.Tables.FileActions)
						' Sorting by FileId makes the files of a node get overridden in id order.
						OverridesView.RowFilter = "RelationId = '" & SourceRelationId & "' AND NodeId = '" & TreeNodeId & "'"
						OverridesView.Sort = "FileId"

						For Each OverrideView In OverridesView
							OverrideRow = CType(OverrideView.Row, DBTables.FileActionsRow)
							SourceNumPath = OverrideRow.FileId
							OverridePath = OverrideRow.FileName
							' Flag value 4 marks a directory.
							OverrideIsDirectory = (OverrideRow.Flags And 4) <> 0

							' Fill in the file history for this file so we can Override it 
							FillFileHistory(SourceRelationId.ToString, Nothing, Nothing, Nothing, True, SourceNumPath)

							' Override the file
							OverrideFile(Action, OverrideRow, DestNewPaths, DestNumPaths, NewSource)


							If CancelOverrides Then
								' Skip the rest of this node's files, then leave the node loop as
								' well.
								GoTo NodeHasAlreadyBeenFilled
							End If
						Next

NodeHasAlreadyBeenFilled:
						If CancelOverrides Then Exit For
					Next
				End If

				ForceSet = False
			Loop


			filteredHistoryView = New DataView(cSyncDBAccess.Tables.FileHistory)
			filteredHistoryView.Sort = "RootNumber DESC, FileId DESC"
			' Only history rows changed by the overrides above are rolled up to their parents.
			filteredHistoryView.RowStateFilter = System.Data.DataViewRowState.ModifiedCurrent

			For Each OverrideHistoryView In filteredHistoryView
				OverrideHistoryRow = CType(OverrideHistoryView.Row, DBTables.FileHistoryRow)

				' Rows whose node has ParentNodeId 0 are ignored entirely and do not end the
				' current group.
				If OverrideHistoryRow.FileActionsRowParent.NodesRowParent.ParentNodeId = 0 Then
					' For some reason, too many actions generated (Should is SPIx files, which were outside bounds of new PV)
				Else
					'   If File is no longer an SPI file, make sure it's set to Copy new/overwrite and not compare
					If OverrideHistoryRow.FileAction = 0 Then
						' An action of 0 is replaced before it is compared with the group's
						' action.
						OverrideHistoryRow.FileAction = SyncCommon.SyncActions.cCopyNew_or_Overwrite
					End If

					'   When comparing against RootNumber, make sure it includes FolderFromDeletedTree in statement
					If PrevRootNumber = OverrideHistoryRow.RootNumber And PrevNodeId = OverrideHistoryRow.FileActionsRowParent.NodeId And PrevRelationId = OverrideHistoryRow.RelationId Then
						'   If PrevNodeId = 0  then no action is folder in NFTree but not OFTree, we have a deletion
						If OverrideHistoryRow.AlterDate <> 0 OrElse OverrideHistoryRow.FileAction = SyncCommon.SyncActions.cFolderFromNewestTreeDeleted Then
							If LastSyncAction = SyncCommon.SyncActions.cUndetermined Then
								'   Initialize LastSyncAction with first valid file action history (lwriteitem 0) of root- Analogous to refpathstat=-1 in VBS
								'   Don't set if it's > cTotalActions, possible error or synconly merge, if test case compares it is anyways.
								If OverrideHistoryRow.FileAction <= SyncCommon.SyncActions.cTotalActions Then LastSyncAction = OverrideHistoryRow.FileAction
							End If
							' Once the changed files in a group disagree, the group is marked
							' cError.
							If LastSyncAction <> OverrideHistoryRow.FileAction Then
								'   If there are any changes check the nodes folder.
								LastSyncAction = SyncCommon.SyncActions.cError
							End If
						End If

						'If we just entered the root, this makes sure we don't report a problem if there's only one file in the root since the last sync.
						If LastSyncAction = SyncCommon.SyncActions.cUndetermined Then LastSyncAction = SyncCommon.SyncActions.cCopyNew_or_Overwrite
					Else
						' PrevNodeId starts at 0, so 0 here means no group has been collected yet.
						If PrevNodeId <> 0 Then
							Try
								' If a roll-up fails, the remaining groups and the database commit
								' are skipped. The code jumps straight to EndUpdate.
								UpdateParentHistory(PrevRelationId, PrevNodeId, PrevRootNumber, LastSyncAction, Action)
							Catch ex As Exception
								cSyncCommon.DebugNotify(ex, SPI_Msg(3575), MsgBoxStyle.Critical)
								GoTo ReturnedFromOverrideFilesWith_AllDone
							End Try
						End If

						PrevNodeId = OverrideHistoryRow.FileActionsRowParent.NodeId
						PrevRootNumber = OverrideHistoryRow.RootNumber
						PrevRelationId = OverrideHistoryRow.RelationId
						LastSyncAction = OverrideHistoryRow.FileAction
					End If
				End If
			Next

			' Flush the last group, which the loop never closes.
			If PrevNodeId <> 0 Then
				Try
					UpdateParentHistory(PrevRelationId, PrevNodeId, PrevRootNumber, LastSyncAction, Action)
				Catch ex As Exception
					cSyncCommon.DebugNotify(ex, SPI_Msg(3575), MsgBoxStyle.Critical)
					GoTo ReturnedFromOverrideFilesWith_AllDone
				End Try
			End If

			'   Commit file changes to the DB
			Try
				cAdoNet.OpenDatabase("", False, True)
				' FileHistory is written before FileActions. On failure both are rolled back and
				' the user is warned through OverrideBeep.
				cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
				cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
				cAdoNet.CloseDB(False)
			Catch ex As Exception
				cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
				cAdoNet.RollbackTransaction(False)
				cAdoNet.CloseDB(False)
				OverrideBeep = True
			End Try


ReturnedFromOverrideFilesWith_AllDone:
			' Pairs with BeginUpdate and is also reached by the GoTo jumps above.
			FileGrid.EndUpdate()
			UpdateBegun = False

			'   Update counts in status panels
			If TabControl.ActiveTab.Index = 0 Then
				DisplayCountPanels()
				DisplayTotalPanels()
			End If

			If OverrideBeep Then
				cSPI.SPIMsgBox(SPI_Msg(1713), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
			End If

			SetRunNowState(True)
			SetOverrideMenuItemsState(True)
		Catch ex As Exception
			' Report unexpected errors
			If UpdateBegun Then FileGrid.EndUpdate()
			cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
		' Outside the Try, so the routine is popped after a caught exception too.
		cSPI.SPI_RoutinePop(RoutineNumber)
	End Sub
#End Region


End Class
