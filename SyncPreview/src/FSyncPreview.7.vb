' Populates the computed display columns of a two-band file grid on a sync preview form, loads
' per-root file history rows on demand, drives the display-filter check boxes and maps sync
' actions to 16x16 icons. FileGrid_InitializeRow fills the action band from flags and the folder
' tree, and fills the history band from the shared FileHistory and RootPaths tables, picking icons
' through GetIconIndex. CheckAndFillFileHistory tops up that shared FileHistory table with rows
' for one file, so history cells can only resolve a root path once those rows are present. All
' routines share the cSyncDBAccess tables and adapters and push and pop a routine name on the cSPI
' stack.
Option Strict Off
Option Explicit On

Imports SPINameSpace
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Text
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Misc
Imports SPIDBLib.SPIAdoNet
Imports SPICommonLib
Imports SyncCommonLib
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib
Imports SyncDBLib.SyncDBAccess
Imports SyncDBLib.DBTables
Imports ServerSetLib
Imports ServerSetLib.ServerSet
Imports System.IO


Imports SPIMsgManager


Partial Friend Class FSyncPreview
    Inherits System.Windows.Forms.Form

    #Region "Windows Form Designer generated code "
#Disable Warning IDE0051 ' Remove unused private members
#Enable Warning IDE0051 ' Remove unused private members

#End Region

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Runs for each grid row as it is initialized and fills calculated cells; rows whose band key
    ''' is "FileActions" are handled in the first branch, and every other band is handled as a
    ''' history row.
    ''' </summary>
    Private Sub FileGrid_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles FileGrid.InitializeRow
#Enable Warning IDE1006 ' Naming Styles

        Dim Routine As String = "FSyncPreview.FileGrid_InitializeRow"
        Dim RoutineIndex As Integer

        Try

            ' The matching pop sits after End Try, so it runs even when the body throws and the
            ' exception is caught below.
            RoutineIndex = cSPI.SPI_RoutinePush(Routine, STACK_ONLY)

            If e.Row.Band.Key = "FileActions" Then
                ' The stored method code is narrowed to Short and cast to RuleMethods before being
                ' turned into display text.
                e.Row.Cells(Me.FileGrid_Actions_Column_MethodCalc).Value = cSyncCommon.MethodName(CType(CShort(e.Row.Cells(Me.FileGrid_Actions_Column_Method).Value), RuleMethods), False)
                Dim BMP As Bitmap
                ' The read-only flag picks the Unknown base icon, otherwise None; the
                ' DiffSubfolder flag passes either one through OverrideIcon, giving four possible
                ' base images.
                If (CInt(e.Row.Cells(Me.FileGrid_Actions_Column_Flags).Value) And SyncActionFlags.SyncFlag_ReadOnly) <> 0 Then
                    If (CInt(e.Row.Cells(Me.FileGrid_Actions_Column_Flags).Value) And SyncActionFlags.SyncFlag_DiffSubfolder) = 0 Then
                        BMP = New Bitmap(Me.Icons16x16.Images(IconIndexes.Action_Unknown))
                    Else
                        BMP = OverrideIcon(New Bitmap(Me.Icons16x16.Images(IconIndexes.Action_Unknown)))
                    End If
                Else
                    If (CInt(e.Row.Cells(Me.FileGrid_Actions_Column_Flags).Value) And SyncActionFlags.SyncFlag_DiffSubfolder) = 0 Then
                        BMP = New Bitmap(Me.Icons16x16.Images(IconIndexes.Action_None))
                    Else
                        BMP = OverrideIcon(New Bitmap(Me.Icons16x16.Images(IconIndexes.Action_None)))
                    End If
                End If
                ' Nonzero flag bits convert to True under Option Strict Off, so any row with the
                ' IsFolder bit set takes the folder branch and gets a closed-folder icon combined
                ' with the action icon.
                If (CInt(e.Row.Cells(Me.FileGrid_Actions_Column_Flags).Value) And SyncActionFlags.SyncFlag_IsFolder) Then
                    e.Row.Cells(Me.FileGrid_Actions_Column_IsFolder).Value = True
                    e.Row.Cells(Me.FileGrid_Actions_Column_FileName).Appearance.Image = CombineBitmaps({BMP, New Bitmap(Me.Icons16x16.Images(IconIndexes.FolderClosed))})
                Else
                    e.Row.Cells(Me.FileGrid_Actions_Column_IsFolder).Value = False
                    e.Row.Cells(Me.FileGrid_Actions_Column_FileName).Appearance.Image = CombineBitmaps({BMP, New Bitmap(Me.Icons16x16.Images(IconIndexes.DefaultFile))})
                End If
                ' The subfolder column is only filled while the second tab is selected, because it
                ' is derived from nodes in FolderTree.
                If Me.TabControl.SelectedTab.Index = 1 Then
                    ' Tree node keys take the form "NodeId,RelationId"; for example node 12 in
                    ' relation 3 is looked up under "12,3".
                    Dim Node As UltraTreeNode = Me.FolderTree.GetNodeByKey(e.Row.Cells(Me.FileGrid_Actions_Column_NodeId).Value.ToString & "," & e.Row.Cells(Me.FileGrid_Actions_Column_RelationId).Value.ToString)
                    If Node IsNot Nothing Then
                        ' Strips the root node text from the full path; with root text "Root" and
                        ' full path "Root\Docs", Mid starts at position 5 and yields "\Docs".
                        Dim SubFolder As String = Mid(Node.FullPath, Node.RootNode.Text.Length + 1)
                        ' With more than one relation root the root name is kept in braces so rows
                        ' stay distinguishable, giving "{Root}\Docs" in the example above.
                        If cSyncDBAccess.Tables.RelationRoots.Rows.Count > 1 Then
                            SubFolder = "{" & Node.RootNode.Text & "}" & SubFolder
                        End If
                        e.Row.Cells(Me.FileGrid_Actions_Column_SubFolderCalc).Value = SubFolder
                    End If
                End If
            Else

                Dim ThisIsFolder As Boolean
                Dim DirAction As SyncActions = CType(e.Row.Cells(Me.FileGrid_Hist_Column_DirAction).Value, SyncActions)
                Dim FileAction As SyncActions = CType(e.Row.Cells(Me.FileGrid_Hist_Column_FileAction).Value, SyncActions)
                Dim FolderIconIndex As Integer
                Dim FileIconIndex As Integer

                ' A zero AlterDate is shown as a single space rather than a date.
                If CDbl(e.Row.Cells(Me.FileGrid_Hist_Column_AlterDate).Value) = 0 Then
                    e.Row.Cells(Me.FileGrid_Hist_Column_ModifyDateCalc).Value = " "
                Else
                    ' The stored value is multiplied by 1000 before Date.FromFileTime, which
                    ' expects 100-nanosecond ticks, so a stored value of 1 becomes 1000 ticks.
                    e.Row.Cells(Me.FileGrid_Hist_Column_ModifyDateCalc).Value = Date.FromFileTime(CDbl(e.Row.Cells(Me.FileGrid_Hist_Column_AlterDate).Value) * 1000)
                End If
                If CDbl(e.Row.Cells(Me.FileGrid_Hist_Column_CreateDate).Value) = 0 Then
                    e.Row.Cells(Me.FileGrid_Hist_Column_CreateDateCalc).Value = " "
                Else
                    e.Row.Cells(Me.FileGrid_Hist_Column_CreateDateCalc).Value = Date.FromFileTime(CDbl(e.Row.Cells(Me.FileGrid_Hist_Column_CreateDate).Value) * 1000)
                End If
                ' Zero-length entries show an empty size instead of a formatted byte count.
                If CLng(e.Row.Cells("FileSize").Value) = 0 Then
                    e.Row.Cells("FileSizeCalc").Value = ""
                Else
                    e.Row.Cells("FileSizeCalc").Value = SPIMsgManager.cSPI.SPI_FormatByteCount(CLng(e.Row.Cells("FileSize").Value), False, False, False)
                End If
                e.Row.Cells("AttributesCalc").Value = SPIMsgManager.cSPI.SPI_FormatFileAttr(CInt(e.Row.Cells("Attributes").Value))

                ' Looks up the history row by its composite key of relation, file and root number;
                ' it can be Nothing when that row is not in the table, and then RootPathCalc is
                ' left untouched.
                Dim FH As SyncDBLib.DBTables.FileHistoryRow = cSyncDBAccess.Tables.FileHistory.FindByRelationIdFileIdRootNumber(CInt(e.Row.Cells(Me.FileGrid_Hist_Column_RelationId).Value), CInt(e.Row.Cells(Me.FileGrid_Hist_Column_FileId).Value), CShort(e.Row.Cells(Me.FileGrid_Hist_Column_RootNumber).Value))
                If FH IsNot Nothing Then
                    ' AgentId 0 shows the bare root path; any other agent prefixes the server name
                    ' in brackets, for example "[Server1] D:\Data".
                    If FH.RootPathsRowParent.AgentId = 0 Then
                        e.Row.Cells("RootPathCalc").Value = FH.RootPathsRowParent.RootPath
                    Else
                        Dim ServerDisplayNode As String = "[" & MSPIPreview.ServerSet(FH.RootPathsRowParent.ServerId).ServerName & "] "
                        e.Row.Cells("RootPathCalc").Value = ServerDisplayNode & FH.RootPathsRowParent.RootPath
                    End If
                End If

                ' Folder status comes from the Directory attribute bit, so Attributes 0x30
                ' (Directory plus Archive) counts as a folder and 0x20 does not.
                ThisIsFolder = (CInt(e.Row.Cells("Attributes").Value) And FileAttributes.Directory) <> 0
                If Me.DisplayColors Then

                    ' A zero AlterDate marks an entry missing on this root; its colour follows the
                    ' folder action for folders and the file action otherwise, with only
                    ' DeletedDest using the destination colour.
                    If CDbl(e.Row.Cells(Me.FileGrid_Hist_Column_AlterDate).Value) = 0 Then
                        Dim FileAction2Color As SyncActions = FileAction
                        If ThisIsFolder Then FileAction2Color = DirAction
                        If FileAction2Color = SyncActions.SyncAction_DeletedDest Then
                            e.Row.CellAppearance.ForeColor = Me.ColorDest
                        Else
                            e.Row.CellAppearance.ForeColor = Me.ColorMissing
                        End If
                    Else

                        ' The file action decides the colour first; only when it is None,
                        ' ListingAgain or UnresolvableMissingFolder does the folder action decide
                        ' it.
                        Select Case FileAction

                            Case SyncActions.SyncAction_None, SyncActions.SyncAction_ListingAgain, SyncActions.SyncAction_UnresolvableMissingFolder
                                Select Case DirAction
                                    Case SyncActions.SyncAction_None, SyncActions.SyncAction_ListingAgain, SyncActions.SyncAction_UnresolvableMissingFolder
                                        e.Row.CellAppearance.ForeColor = Me.ColorNormal
                                    Case SyncActions.SyncAction_AddToDest, SyncActions.SyncAction_SuspiciousNewSource
                                        e.Row.CellAppearance.ForeColor = Me.ColorSource
                                    Case Else
                                        e.Row.CellAppearance.ForeColor = Me.ColorDest
                                End Select

                            Case SyncActions.SyncAction_AddToDest, SyncActions.SyncAction_SuspiciousNewSource
                                e.Row.CellAppearance.ForeColor = Me.ColorSource

                            Case SyncActions.SyncAction_Add_Error, SyncActions.SyncAction_Delete_Error
                                e.Row.CellAppearance.ForeColor = Me.ColorError

                            ' Any action not named above, including replaces and deletes, is drawn
                            ' in the destination colour.
                            Case Else
                                e.Row.CellAppearance.ForeColor = Me.ColorDest

                        End Select

                    End If

                Else
                    ' With colours turned off every row uses the normal colour, whatever its
                    ' action.
                    e.Row.CellAppearance.ForeColor = Me.ColorNormal
                End If

                ' Folder rows show two icons side by side, one for the folder action and one for
                ' the file action, and their action text comes from the folder action.
                If (CInt(e.Row.Cells("Attributes").Value) And FileAttributes.Directory) <> 0 Then
                    'There is no file component, only folder
                    ThisIsFolder = True
                    e.Row.Cells("IsFolder").Value = True
                    ' An icon is marked as overridden when the original action stored in the row
                    ' differs from None.
                    FolderIconIndex = GetIconIndex(DirAction, True, (CByte(e.Row.Cells("OrigDirAction").Value) <> SyncActions.SyncAction_None))
                    FileIconIndex = GetIconIndex(FileAction, True, (CByte(e.Row.Cells("OrigFileAction").Value) <> SyncActions.SyncAction_None))
                    ' The display text is the enum name without its prefix, so
                    ' SyncAction_AddToDest is shown as "AddToDest".
                    e.Row.Cells("ActionCalc").Value = DirAction.ToString.Replace("SyncAction_", "")
                    e.Row.Cells("RootPathCalc").Appearance.Image = CombineBitmaps({New Bitmap(Me.Icons16x16.Images(FolderIconIndex)), New Bitmap(Me.Icons16x16.Images(FileIconIndex))})
                Else
                    FileIconIndex = GetIconIndex(FileAction, False, (CByte(e.Row.Cells("OrigFileAction").Value) <> SyncActions.SyncAction_None))
                    e.Row.Cells("IsFolder").Value = False
                    e.Row.Cells("ActionCalc").Value = FileAction.ToString.Replace("SyncAction_", "")
                    e.Row.Cells("RootPathCalc").Appearance.Image = FileIconIndex
                End If

            End If

        Catch ex As Exception

            ' Errors are reported and swallowed, so one failing row does not stop the grid from
            ' initializing the rest.
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)

        End Try

        cSPI.SPI_RoutinePop(RoutineIndex)

    End Sub

    ''' <summary>
    ''' Depth-first search below Node for the child whose tag matches both ParentNodeId and
    ''' RelationId; it returns Nothing when no node matches or when an exception is caught.
    ''' </summary>
    Private Function FindParentTreeNode(ByVal ParentNodeId As Integer, ByVal RelationId As Integer, ByRef Node As UltraTreeNode) As Infragistics.Win.UltraWinTree.UltraTreeNode

        Dim Routine As String = "FSyncPreview.FindParentTreeNode"
        Dim RoutineIndex As Integer

        Dim ReturnNode As UltraTreeNode = Nothing

        Try

            RoutineIndex = cSPI.SPI_RoutinePush(Routine, STACK_ONLY)

            Dim ChildNode As UltraTreeNode
            ' Each direct child is tested first, then each of its children is tested and searched
            ' recursively before moving on to the next grandchild.
            For Each X As UltraTreeNode In Node.Nodes
                ' Every node visited must carry a CTreeViewTag; any other tag makes the cast
                ' throw, which is caught below and ends the search with Nothing.
                If CType(X.Tag, CTreeViewTag).RelationId = RelationId And CType(X.Tag, CTreeViewTag).NodeId = ParentNodeId Then
                    ReturnNode = X
                    ' Exit Try jumps past End Try, so the routine pop and the return still run
                    ' with the node found.
                    Exit Try
                Else
                    For Each Y As UltraTreeNode In X.Nodes
                        If CType(Y.Tag, CTreeViewTag).RelationId = RelationId And CType(Y.Tag, CTreeViewTag).NodeId = ParentNodeId Then
                            ReturnNode = Y
                            Exit Try
                        End If
                        ChildNode = FindParentTreeNode(ParentNodeId, RelationId, Y)
                        If ChildNode IsNot Nothing Then
                            ReturnNode = ChildNode
                            Exit Try
                        End If
                    Next
                End If
            Next

        Catch ex As Exception

            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)

        End Try

        cSPI.SPI_RoutinePop(RoutineIndex)

        Return ReturnNode

    End Function


    'This is used when an item is selected in the file grid so we only bring in the FileHistory
    'records that are needed because of the record limitation.
    Private Sub CheckAndFillFileHistory(ByVal FileActionsRow As FileActionsRow)

        'The FileHistory table is limited to having only one root path per relationship.  The FileActions
        'table can include up to 255 root paths.  To avoid tying up a whole lot of memory by loading
        'every file history on the same relationship, loading this table will only happen for records which
        'are actually looked at.
        Dim Routine As String = "FSyncPreview.CheckAndFillFileHistory"
        ' The routine is pushed before the Try and popped in Finally, so the stack stays balanced
        ' even when the exception is rethrown.
        Dim RoutineIndex As Integer = cSPI.SPI_RoutinePush(Routine, STACK_ONLY)
        Dim FilteredFileHistory As DataView
        Dim RecIndex As Integer
        ' The capacity of 10 is only a starting size; the builder grows as root numbers are
        ' appended.
        Dim IDList As New StringBuilder(10)
        Dim DataRowView As DataRowView
        Dim RootPathsView As DataView
        Try
            'Set up the OLEDB connection if not already done.
            If cSyncDBAccess.daSQLFileHistory Is Nothing Then
                cSyncDBAccess.daSQLFileHistory = Me.FdaSqlFileHistory
                'The fdaSQLFileHistory dataadapter would point to the current SQL connection.  If we've changed
                'the dataadpRootPaths above to OLEDB, the insert command would point to OLEDB.  Make it point to
                'SQL always unless it's an Access database
                If cAdoNet.IsSqlServer Then
                    cSyncDBAccess.daSQLFileHistory.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLFileHistory.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLFileHistory.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLFileHistory.DeleteCommand.Connection = cAdoNet.SQLDBConnection
                Else
                    cSyncDBAccess.daOleFileHistory = New System.Data.OleDb.OleDbDataAdapter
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

            ' The view holds the rows already loaded for this relation and file.
            FilteredFileHistory = New DataView(cSyncDBAccess.Tables.FileHistory)
            With FilteredFileHistory
                .RowFilter = "RelationId = '" & CStr(FileActionsRow.RelationId) & "' AND FileId = '" & CStr(FileActionsRow.FileId) & "'"
                ' Sorting by RootNumber is required, because DataView.Find below searches on the
                ' sort column and would fail without a sort.
                .Sort = "RootNumber"
            End With
            'We now have the file history records for this relationship for the specific file.
            'We now need to find what root paths we don't have in the file history.
            'To do this we need to get all of the expected root numbers from that root paths table
            'find those that are missing from the filehistory, build a query to retrieve those missing and
            'perform that query.
            RootPathsView = cSyncDBAccess.Tables.RootPaths.DefaultView
            ' The filter is set on the table's DefaultView, so it stays in place for any other
            ' user of that view after this call.
            RootPathsView.RowFilter = "RelationId = '" & CStr(FileActionsRow.RelationId) & "'"
            ' Equal counts mean every root of the relation already has a history row for this
            ' file, so no query is run.
            If FilteredFileHistory.Count < RootPathsView.Count Then
                'We don't have all of the root numbers.  Find those that are not present
                For Each DataRowView In RootPathsView
                    ' Find returns -1 when no loaded history row has this root number, and only
                    ' those roots are queued for loading.
                    RecIndex = FilteredFileHistory.Find((CType(DataRowView.Row, RootPathsRow)).RootNumber)
                    If RecIndex = -1 Then
                        IDList.Append(CInt(CType(DataRowView.Row, RootPathsRow).RootNumber) & ",")
                    End If
                Next
                If IDList.Length > 0 Then
                    'build the select statement to get all of the missing records.
                    IDList.Remove(IDList.Length - 1, 1)
                    Dim SelectStatement As String = "Select *  From FileHistory  Where RelationId = " & CStr(FileActionsRow.RelationId) & " AND" & _
                                  " FileId = " & CStr(FileActionsRow.FileId) & " AND RootNumber IN " & _
                                  "(" & IDList.ToString & ")"
                    cSyncDBAccess.SetSelectCommandText(cSyncDBAccess.Tables.FileHistory, SelectStatement)
                    ' The fetched rows go into the same shared FileHistory table that
                    ' FileGrid_InitializeRow reads from.
                    cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.FileHistory, True, 0)
                End If
            End If

        Catch ex As Exception

            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
            ' After reporting, the exception is passed on to the caller, unlike the grid and tree
            ' routines, which swallow it.
            Throw ex

        Finally

            cSPI.SPI_RoutinePop(RoutineIndex)

        End Try

    End Sub

    ''' <summary>
    ''' Checks each display filter box that is enabled and unchecks any that is disabled, so a
    ''' disabled filter never stays checked.
    ''' </summary>
    Private Sub cmdSetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetAll.Click
        Me.chkDisplayFolders.CheckState = CType(IIf(Me.chkDisplayFolders.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
        Me.chkDisplaySource.CheckState = CType(IIf(Me.chkDisplaySource.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
        Me.chkDisplayNoAction.CheckState = CType(IIf(Me.chkDisplayNoAction.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
        Me.chkDisplayAdds.CheckState = CType(IIf(Me.chkDisplayAdds.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
        Me.chkDisplayReplaces.CheckState = CType(IIf(Me.chkDisplayReplaces.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
        Me.chkDisplayDeletes.CheckState = CType(IIf(Me.chkDisplayDeletes.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
        Me.chkDisplayAlters.CheckState = CType(IIf(Me.chkDisplayAlters.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
        Me.chkDisplayErrors.CheckState = CType(IIf(Me.chkDisplayErrors.Enabled, CheckState.Checked, CheckState.Unchecked), CheckState)
    End Sub

    ''' <summary>
    ''' Unchecks all eight display filter boxes, whether or not they are enabled.
    ''' </summary>
    Private Sub cmdClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClearAll.Click
        Me.chkDisplayFolders.CheckState = CheckState.Unchecked
        Me.chkDisplaySource.CheckState = CheckState.Unchecked
        Me.chkDisplayNoAction.CheckState = CheckState.Unchecked
        Me.chkDisplayAdds.CheckState = CheckState.Unchecked
        Me.chkDisplayReplaces.CheckState = CheckState.Unchecked
        Me.chkDisplayDeletes.CheckState = CheckState.Unchecked
        Me.chkDisplayAlters.CheckState = CheckState.Unchecked
        Me.chkDisplayErrors.CheckState = CheckState.Unchecked
    End Sub


    ''' <summary>
    ''' Maps a sync action to an index in the 16x16 image list, choosing folder variants where a
    ''' case provides one; any action not listed gets the None icon or its folder form.
    ''' </summary>
    Private Function GetIconIndex(ActionCode As SyncActions, IsFolder As Boolean, IsOverridden As Boolean) As Integer

        ' The icon of each action, and its folder icon where there is one.
        Dim IconIndex As IconIndexes
        Select Case ActionCode
            Case SyncActions.cCopy, SyncActions.cArchive, SyncActions.SyncAction_AddToSource : IconIndex = If(IsFolder, IconIndexes.Action_SourceFolder, IconIndexes.Action_Source)
            Case SyncActions.cSyncFileToNewer, SyncActions.cLinkToFileInDestDir, SyncActions.cLinkToFileInArchiveDir : IconIndex = If(IsFolder, IconIndexes.Action_AddFolder, IconIndexes.Action_Add)
            Case SyncActions.cSyncFileToOlder, SyncActions.cArchiveOverwritten : IconIndex = If(IsFolder, IconIndexes.Action_ReplaceFolder, IconIndexes.Action_Replace)
            Case SyncActions.cDelete, SyncActions.cDeleteToArchive, SyncActions.cArchiveIgnoredDelete, SyncActions.cFolderFromNewestTreeDeleted : IconIndex = If(IsFolder, IconIndexes.Action_RemoveFolder, IconIndexes.Action_Remove)
            Case SyncActions.cMove, SyncActions.cMoveToArchive : IconIndex = If(IsFolder, IconIndexes.Action_MoveFolder, IconIndexes.Action_Move)
            Case SyncActions.cOverrideCompare : IconIndex = If(IsFolder, IconIndexes.Action_CompareFolder, IconIndexes.Action_Compare)
            ' These cases and the ones below return the same icon for files and folders, because
            ' IsFolder is not consulted.
            Case SyncActions.cArchiveCopy, SyncActions.cCopyIgnored : IconIndex = IconIndexes.Action_ArchAdd
            Case SyncActions.cSkipDelete, SyncActions.cSkipCopy, SyncActions.cSkipArchive : IconIndex = IconIndexes.Action_ArchAttr
            Case SyncActions.cExcludeFile : IconIndex = IconIndexes.Action_Flag
            Case SyncActions.FolderChangesFiles, SyncActions.FolderChangesDetail : IconIndex = IconIndexes.Action_Multiple
            Case SyncActions.SyncAction_SuspiciousNewSource : IconIndex = IconIndexes.Action_MisMatch
            Case SyncActions.cError, SyncActions.SyncAction_Delete_Error : IconIndex = IconIndexes.Action_Error
            Case SyncActions.SyncAction_UnresolvableMissingFolder, SyncActions.cUndetermined : IconIndex = IconIndexes.Action_Unknown
            Case Else : IconIndex = If(IsFolder, IconIndexes.Action_NoneFolder, IconIndexes.Action_None)
        End Select

        ' Overridden actions shift the index by ActionOverrideIconIndex, so the caller draws the
        ' image list entry that many places further on.
        If IsOverridden Then
            IconIndex += ActionOverrideIconIndex
        End If
        Return IconIndex

    End Function

End Class
