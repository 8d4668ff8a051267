' Code-behind for a synchronization preview form, which fills and filters a grid of planned file
' actions and a folder tree, then either starts the synchronization or closes. PreviewIsReady runs
' once the analysis has finished: it loads the job roots, sets the display check boxes and shows
' the tab control. After that, DisplayActionList fills the grid with the actions of all jobs, and
' ProcessNodeClick narrows it to one folder. Both rebuild the per-action counts through
' DisplayCountPanels. The routines share the SkipEvents flag, which each one saves, sets and
' restores so that control events raised during a refresh are ignored. Every routine except
' StartJob pairs cSPI.SPI_RoutinePush with SPI_RoutinePop on its main paths.
Imports System.Drawing.Bitmap
Imports System.Windows.Forms.DialogResult

Imports QuaroTo.SPIServerSet
Imports SPIAgentSetLib.SPIAgentSet
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncDBLib.SyncDB
Imports SyncDBLib.DBTables
Imports SPIMsgManager
Imports SPIError.SPIErrorHandler
Imports SPIDBLib.SPIAdoNet
Imports SyncCommonLib.SyncCommon
Imports SPICommonLib.SPICommon
Imports ObteLix.SPIForms
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinStatusBar

Partial Friend Class FSyncPreview
    Inherits System.Windows.Forms.Form


#Region " FUNCTIONS AND SUBROUTINES "

#Region " LOCAL FUNCTIONS AND SUBROUTINES "

    ''' <summary>
    ''' Sets or clears FLAGS_ROWVISIBLE on the parent FileActions row from the history row's
    ''' actions, and remaps some action codes for mirror roots. The visibility decision is made from
    ''' the action values as they were on entry, before any mirror remap.
    ''' </summary>
    Private Sub UpdateFileHistoryAndActions(ByRef FileHistoryRow As FileHistoryRow)

        '*** Updates the corresponding row in FileActions, and FileHistory

        Dim NewFileAction As Integer
        Dim NewDirAction As Integer
        Dim NewOrigFileAction As Integer
        Dim NewOrigDirAction As Integer

        Dim RoutineId As Integer

        RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.UpdateFileHistoryAndActions", STACK_ONLY)

        Dim bAllNoAction As Boolean

        ' bAllNoAction becomes True, which makes the row visible, when either original action
        ' differs from FA_None or the file action is above FA_NoAction.
        If CType(FileHistoryRow.OrigDirAction, SyncActions) <> SyncCommonLib.SyncCommon.SyncActions.FA_None OrElse _
            CType(FileHistoryRow.OrigFileAction, SyncActions) <> SyncCommonLib.SyncCommon.SyncActions.FA_None OrElse _
            CType(FileHistoryRow.FileAction, SyncActions) > SyncCommonLib.SyncCommon.SyncActions.FA_NoAction Then
            bAllNoAction = True
        End If

        ' check copy of this statment in ExecGoThroughLogs
        If (FileHistoryRow.Attributes And FILE_ATTRIBUTE_DIRECTORY) <> 0 _
            AndAlso CType(FileHistoryRow.DirAction, SyncCommonLib.SyncCommon.SyncActions) > SyncCommonLib.SyncCommon.SyncActions.FA_NoAction Then
            ' A directory entry is also made visible when its folder action is above FA_NoAction.
            bAllNoAction = True
        End If

        ' Each Select below tests the value saved here rather than the live field. As a result, a
        ' row field is remapped at most once, and only from its value on entry.
        NewFileAction = FileHistoryRow.FileAction
        NewDirAction = FileHistoryRow.DirAction
        NewOrigFileAction = FileHistoryRow.OrigFileAction
        NewOrigDirAction = FileHistoryRow.OrigDirAction

        '*** Special case for mirror archives: we swap ADD with DELETE and account for the
        '*** fact that all REPLACE are now DELETE

        If CBool(FileHistoryRow.RootPathsRowParent.Flags And SyncDB.FLAGS_MIRROR) Then
            Select Case NewFileAction
                Case 16 : FileHistoryRow.FileAction = 5
                Case 17 : FileHistoryRow.FileAction = 4
            End Select
            Select Case NewDirAction
                Case 17 : FileHistoryRow.DirAction = 4
            End Select
            Select Case NewOrigFileAction
                Case 16 : FileHistoryRow.OrigFileAction = 5
                Case 17 : FileHistoryRow.OrigFileAction = 4
            End Select
            Select Case NewOrigDirAction
                Case 17 : FileHistoryRow.OrigDirAction = 4
            End Select
        End If

        ' check FA_ tests in BuildActionList

        If bAllNoAction Then
            ' ByRef only matters for the row reference. The flag change is made on the shared
            ' parent FileActions row itself.
            FileHistoryRow.FileActionsRowParent.Flags = FileHistoryRow.FileActionsRowParent.Flags Or SyncDB.FLAGS_ROWVISIBLE
        Else
            FileHistoryRow.FileActionsRowParent.Flags = FileHistoryRow.FileActionsRowParent.Flags And Not SyncDB.FLAGS_ROWVISIBLE
        End If

        cSPI.SPI_RoutinePop(RoutineId)

    End Sub


    ''' <summary>
    ''' Asks for confirmation when relations overlap, then hands off to SendrecRunFromPreview and
    ''' closes the form.
    ''' </summary>
    Private Sub RunSynchronization()

        'Purpose: Starts the synchronization.

        Dim Msg As String
        Dim RoutineId As Integer

        ' Re-entry guard: nothing runs while another routine has SkipEvents set.
        If SkipEvents Then Exit Sub

        Try

            RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.RunSynchronization", STACK_ONLY)

            If RelationsOverlap() Then
                Msg = SPI_Msg(3581) & SPI_Msg(757) & SPI_Msg(758) & vbCrLf & vbCrLf & SPI_Msg(759) & SPI_Msg(760)
                ' Only an explicit Yes continues, and the second button (No) is the default. Exit
                ' Try skips the run and the Close, but the routine stack is still popped below.
                If cSPI.SPIMsgBox(Msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Critical, SPI_Msg(1751), MsgBoxResult.Cancel) <> MsgBoxResult.Yes Then
                    Exit Try
                End If
            End If

            SendrecRunFromPreview()

            ' This is set before Close, so the flag is already True while the form is closing.
            SyncFired = True

            ' Lets queued window messages be handled before the form closes.
            System.Windows.Forms.Application.DoEvents()

            Close()

        Catch Ex As System.Exception

            ' Exceptions are reported, and the form then stays open because Close was not reached.
            cSyncCommon.DebugNotify(Ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(RoutineId)

    End Sub


    ''' <summary>
    ''' Shows the file actions of a single tree node in the grid on the first tab page, moving the
    ''' grid there from the all-actions page if needed.
    ''' </summary>
    Private Sub ProcessNodeClick(ByVal Node As Infragistics.Win.UltraWinTree.UltraTreeNode)

        Dim ActionList As String
        Dim bPrevSkipEvents As Boolean
        Dim RoutineId As Integer
        Dim NodeName As String

        Try

            RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.ProcessNodeClick", STACK_ONLY)

            bPrevSkipEvents = SkipEvents
            SkipEvents = True
            FileGridSetReferences()

            ' The grid may still be hosted on the second tab page by DisplayActionList. Page 1 is
            ' cleared and rebuilt, and the order of the Add calls sets the z-order that WinForms
            ' docking uses to lay out the grid, status bar, splitter and tree.
            If FileGrid.Parent IsNot UltraTabPageControl1 Then
                UltraTabPageControl2.Controls.Remove(FileGrid)

                UltraTabPageControl1.Controls.Clear()

                UltraTabPageControl1.Controls.Add(FileGrid)
                UltraTabPageControl1.Controls.Add(FileListStatus)
                UltraTabPageControl1.Controls.Add(Splitter1)
                UltraTabPageControl1.Controls.Add(FolderTree)

                ' The subfolder column and single-row selection belong to the all-actions view, so
                ' this reverts them.
                FileGrid_Actions_Column_SubFolderCalc.Hidden = True

                FileGrid.DisplayLayout.Override.SelectTypeRow = SelectType.Default

            End If

            ' Clicking the node that is already shown does no reload. SkipEvents and the routine
            ' stack are restored here because this exit bypasses the common ending.
            If Node Is LastTreeNode Then
                cSPI.SPI_RoutinePop(RoutineId)
                SkipEvents = bPrevSkipEvents
                Exit Sub
            End If

            LastTreeNode = Node


            ' define the action list
            FolderTree.Enabled = False
            ' The tree is disabled while it reloads, and it is re-enabled after the Try, even if
            ' an exception occurs.
            StatusBar.Panels("Status").Text = SPI_Msg(1752)

            ' Strips the root caption from the full path; Mid is 1-based, so Length + 1 starts
            ' just after it. For example, with a FullPath of "Job\Docs" and a root of "Job", the
            ' result is "\Docs".
            NodeName = Mid(Node.FullPath, Node.RootNode.Text.Length + 1)

            ' When more than one relation root is loaded, the root is kept as a "{root}" prefix so
            ' paths from different jobs can be told apart.
            If cSyncDBAccess.Tables.RelationRoots.Rows.Count > 1 Then NodeName = "{" & Node.RootNode.Text & "}" & NodeName

            FileGrid.Text = NodeName

            If chkDisplayFolders.CheckState = CheckState.Unchecked Then
                ' When folders are not displayed, rows whose IsFolder column is True are filtered
                ' out of the grid; otherwise the filter is removed.
                FileGrid_Actions_Band.ColumnFilters(FileGrid_Actions_Column_IsFolder).FilterConditions.Add(FilterComparisionOperator.Equals, False)
            Else
                FileGrid_Actions_Band.ColumnFilters(FileGrid_Actions_Column_IsFolder).FilterConditions.Clear()
            End If

            ActionList = BuildActionList()
            ' Both tables are emptied, and the grid reloads before the refill so it does not keep
            ' rows from the cleared tables.
            cSyncDBAccess.Tables.FileHistory.Clear()
            cSyncDBAccess.Tables.FileActions.Clear()


            FileGrid.Rows.Refresh(RefreshRow.ReloadData, True)

            ' get the history & files
            FillFileActions(CType(Node.Tag, CTreeViewTag).RelationId.ToString, CType(Node.Tag, CTreeViewTag).NodeId.ToString, ActionList, False)

            ' The view is created once over FileActions and is reused by DisplayActionList and
            ' DisplayCountPanels.
            If FileActionsGridView Is Nothing Then FileActionsGridView = New DataView(cSyncDBAccess.Tables.FileActions)

            ' Restricts the shared view to the relation and node ids stored in the node's tag,
            ' which are the same ids passed to FillFileActions.
            FileActionsGridView.RowFilter = "RelationId = '" & CType(Node.Tag, CTreeViewTag).RelationId.ToString & "'" & " AND NodeId = '" & CType(Node.Tag, CTreeViewTag).NodeId.ToString & "'"
            FileActionsGridView.RowStateFilter = DataViewRowState.CurrentRows

            ' create and bind or refresh with new count
            If FileGridBindingSource Is Nothing Then

                ' set references since some might have been selected in table mode
                FileGridSetReferences()

                ' initialize the Grid binding source
                FileGridBindingSource = New BindingSource
                ' The binding is created only on first use. Later calls just reload the grid,
                ' since it is already bound to the same view.
                FileGridBindingSource.DataSource = FileActionsGridView

                FileGrid.DataSource = FileGridBindingSource

                ' order columns and compute widths
                FileGridFileActionResize()

            Else

                ' The grid is already bound, so a reload picks up the new rows and filter.
                FileGrid.Rows.Refresh(RefreshRow.ReloadData, True)

            End If

        Catch Ex As System.Exception
            cSyncCommon.DebugNotify(Ex, "", MsgBoxStyle.Critical)
        End Try

        ' update counts
        DisplayCountPanels()

        ' The lines below run even after an exception, so the tree, status text and SkipEvents are
        ' always restored.
        FolderTree.Enabled = True

        ' update status bar
        StatusBar.Panels("Status").Text = SPI_Msg(356)
        ' Focus returns to the tree so keyboard navigation can continue from the clicked node.
        FolderTree.Focus()

        cSPI.SPI_RoutinePop(RoutineId)

        SkipEvents = bPrevSkipEvents

    End Sub


    ''' <summary>
    ''' Shows the actions of all selected jobs in the grid on the second tab page, reloading data
    ''' only when the filters have changed since the last call.
    ''' </summary>
    Private Sub DisplayActionList()

        Dim bPrevSkipEvents As Boolean
        Dim RootPathList As String
        Dim ActionList As String
        Dim RelationIdList As String

        Dim RoutineId As Integer

        RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.DisplayActionList", STACK_ONLY)

        Try

            bPrevSkipEvents = SkipEvents
            SkipEvents = True

            Cursor = Cursors.WaitCursor
            ' The form is disabled and shows a wait cursor during the fill. The Finally block
            ' undoes both.
            Enabled = False

            FileGridSetReferences()

            ' Moves the grid to the all-actions page and switches it to the layout for that view:
            ' the subfolder column is shown and single-row selection is used.
            If FileGrid.Parent IsNot UltraTabPageControl2 Then

                FileGrid.Parent = UltraTabPageControl2

                FileGrid_Actions_Column_SubFolderCalc.Hidden = False

                FileGrid.DisplayLayout.Override.SelectTypeRow = SelectType.Single

                FileGrid.Dock = DockStyle.Fill

            End If

            FileGrid.Text = SPI_Msg(3582)

            ActionList = BuildActionList()

            RootPathList = BuildRootPathList()
            ' These lists are compared below with the values saved from the previous call, to
            ' decide what to reload.
            RelationIdList = BuildRelationIdList()


            ' clear the temporary dataset
            cSyncDBAccess.Tables.EnforceConstraints = False

            ' fill dataset for those jobs
            If Not AllNodesLoaded Then

                cSyncDBAccess.Tables.Nodes.Clear()
                ' Nodes for every relation are loaded only once. The tree is then rebuilt, and
                ' LastTreeNode is reset so the next node click is not treated as a repeat.
                FillNodes(RelationIdList)

                AllNodesLoaded = True

                FolderTree.Nodes.Clear()
                LastTreeNode = Nothing

                BuildNodeTreeRoots()

                FolderTree.ExpandAll()

            End If

            ' FileActions is refilled for all relations only when the action filter changed. This
            ' test must come before LastActionListFilter is updated below.
            If ActionList <> LastActionListFilter Then
                cSyncDBAccess.Tables.FileActions.Clear()
                FillFileActions(RelationIdList, Nothing, ActionList, False)
            End If

            ' FileHistory is discarded when either the action filter or the root path list
            ' changed, and both values are remembered for the next call.
            If ActionList <> LastActionListFilter OrElse RootPathList <> LastRootPathList Then
                cSyncDBAccess.Tables.FileHistory.Clear()
                LastActionListFilter = ActionList
                LastRootPathList = RootPathList
            End If

            If FileActionsGridView Is Nothing Then FileActionsGridView = New DataView(cSyncDBAccess.Tables.FileActions)

            ' An empty filter removes any node restriction left by ProcessNodeClick, so all loaded
            ' rows are shown.
            FileActionsGridView.RowFilter = ""
            FileActionsGridView.RowStateFilter = DataViewRowState.CurrentRows


            ' create and bind or refresh with new count
            If FileGridBindingSource Is Nothing Then

                ' set references since some might have been selected in table mode
                FileGridSetReferences()

                ' initialize the Grid binding source
                FileGridBindingSource = New BindingSource
                FileGridBindingSource.DataSource = FileActionsGridView

                FileGrid.DataSource = FileGridBindingSource

                ' order columns and compute widths
                FileGridFileActionResize()

            End If

            ' Turning constraints back on validates the rows filled above. A violation raises the
            ' ConstraintException handled below.
            cSyncDBAccess.Tables.EnforceConstraints = True

            ' Records that the all-actions pane has been filled at least once.
            SinglePaneInitialized = True


        Catch exConstr As System.Data.ConstraintException

            ' When logging is active, the whole dataset is written to the log before the error is
            ' reported.
            If cSPI.cSPILog.LogIsActive Then
                Dim DatasetParams As String

                DatasetParams = DisplayDatasetRows(cSyncDBAccess.Tables, True)
                cSPI.cSPILog.InsertMsg("*****Full dataset*****" & vbCrLf & DatasetParams, True, True)
            End If

            cSyncCommon.DebugNotify(exConstr, "", MsgBoxStyle.Critical)

        Catch Ex As System.Exception

            cSyncCommon.DebugNotify(Ex, "", MsgBoxStyle.Critical)

        Finally

            Cursor = Cursors.Default

            Enabled = True

            cSPI.SPI_RoutinePop(RoutineId)
            ' SkipEvents is restored to its value on entry, not simply set to False, so callers
            ' that had it set keep it set.
            SkipEvents = bPrevSkipEvents

        End Try

    End Sub


    ''' <summary>
    ''' Writes the totals of the analysis to the form's status bar. Each count is formatted with
    ''' "#,##0", so 12345 is shown as "12,345".
    ''' </summary>
    Private Sub DisplayTotalPanels()

        Dim RoutineId As Integer

        RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.DisplayTotalPanels", STACK_ONLY)
        Try
            If NumErrors > 0 Then
                StatusBar.Panels("Errors").Text = SPI_Msg(1785) & NumErrors.ToString("#,##0")
                StatusBar.Panels("Errors").Visible = True
            Else
                ' With no errors, only the text is cleared, and the panel keeps whatever
                ' visibility it already had. The same applies to the Exceptions and ToDelete
                ' panels.
                StatusBar.Panels("Errors").Text = ""
            End If

            If NumExceptions > 0 Then
                StatusBar.Panels("Exceptions").Text = SPI_Msg(3583) & NumExceptions.ToString("#,##0")
                StatusBar.Panels("Exceptions").Visible = True
            Else
                StatusBar.Panels("Exceptions").Text = ""
            End If

            StatusBar.Panels("Files").Text = SPI_Msg(1778) & NumFiles.ToString("#,##0")
            StatusBar.Panels("Files").Visible = True

            ' SPI_FormatByteCount produces the byte text for the Bytes panel.
            StatusBar.Panels("Bytes").Text = SPI_Msg(1779, cSPI.SPI_FormatByteCount(NumBytesToCopy, False, False, False))
            StatusBar.Panels("Bytes").Visible = True

            If NumBytesToDelete > 0 Then
                StatusBar.Panels("ToDelete").Text = SPI_Msg(3584) & cSPI.SPI_FormatByteCount(NumBytesToDelete, False, False, False)
                StatusBar.Panels("ToDelete").Visible = True
            Else
                StatusBar.Panels("ToDelete").Text = ""
            End If

            StatusBar.Panels("Scanned").Text = SPI_Msg(1786) & NumFilesScanned.ToString("#,##0")
            StatusBar.Panels("Scanned").Visible = True

        Catch Ex As System.Exception

            cSyncCommon.DebugNotify(Ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Sub


    ''' <summary>
    ''' Counts the FileHistory rows for each action code across the rows visible in the grid, and
    ''' shows one status panel per code with its icon.
    ''' </summary>
    Private Sub DisplayCountPanels()

        'Purpose: Displays counts in the Status bar

        Dim ActionsCount(SyncCommonLib.SyncCommon.SyncActions.FA_DestinationError) As Integer
        Dim DataRowView As DataRowView
        Dim DestIndex As Integer
        Dim Index As Integer
        Dim NewPanel As UltraStatusPanel
        Dim Rows() As FileHistoryRow
        Dim FileHistoryRow As FileHistoryRow

        Dim RoutineId As Integer

        Try

            RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.DisplayCountPanels", STACK_ONLY)

            ' Iterates the shared view, so the counts follow its current node filter and row state
            ' filter.
            For Each DataRowView In FileActionsGridView
                Rows = CType(DataRowView.Row, FileActionsRow).GetFileHistoryRows
                For Each FileHistoryRow In Rows
                    ' Codes above MaxActions are skipped; they are never used as array indexes.
                    If FileHistoryRow.FileAction <= SyncCommonLib.SyncCommon.SyncActions.MaxActions Then
                        ActionsCount(FileHistoryRow.FileAction) += 1
                    End If
                Next
            Next

            Dim istatusPanel As Infragistics.Win.UltraWinStatusBar.UltraStatusPanelsCollection
            istatusPanel = FileListStatus.Panels

            For Each OldPanel As UltraStatusPanel In istatusPanel
                ' Each panel owns a Bitmap copied from the image list, so it is disposed before
                ' the panels are cleared.
                If TypeOf OldPanel.Appearance.Image Is System.Drawing.Image Then CType(OldPanel.Appearance.Image, System.Drawing.Image).Dispose()
            Next
            istatusPanel.Clear()
            NewPanel = New UltraStatusPanel
            NewPanel.SizingMode = PanelSizingMode.Spring

            ' The total panel uses message 1780 for exactly one row and message 1781 for any other
            ' count.
            If FileActionsGridView.Count = 1 Then
                NewPanel.Text = SPI_Msg(1780, 1)
                istatusPanel.Add(NewPanel)
            Else
                NewPanel.Text = SPI_Msg(1781, FileActionsGridView.Count)
                istatusPanel.Add(NewPanel)
            End If

            ' Icon panels are added from index 5 up to just below FA_DestinationError, and only
            ' for codes with a nonzero count.
            For DestIndex = 5 To SyncCommonLib.SyncCommon.SyncActions.FA_DestinationError - 1

                If ActionsCount(DestIndex) > 0 Then
                    Index = GetIconIndex(CType(DestIndex, SyncCommonLib.SyncCommon.SyncActions), False, False)
                    NewPanel = New UltraStatusPanel
                    NewPanel.Text = ActionsCount(DestIndex).ToString
                    ' A new Bitmap copy is made for each panel, and it is disposed on the next
                    ' call.
                    NewPanel.Appearance.Image = New System.Drawing.Bitmap(Icons16x16.Images(Index))
                    NewPanel.SizingMode = PanelSizingMode.Adjustable
                    istatusPanel.Add(NewPanel)

                End If

            Next DestIndex
            istatusPanel = Nothing

        Catch Ex As System.Exception

            cSyncCommon.DebugNotify(Ex, "", MsgBoxStyle.Critical)

        End Try

        cSPI.SPI_RoutinePop(RoutineId)

    End Sub

#End Region


#Region " FUNCTIONS AND SUBROUTINES CALLED FROM CLIENT "

    ''' <summary>
    ''' Marks the job as started and enables the Cancel tool. It does nothing once the form is
    ''' unloading.
    ''' </summary>
    Private Sub StartJob()

        If Unloading Then Exit Sub

        'Purpose: Make the menu and toolbar items for the detailed analysis of the job
        '       Available. Those are visible, but not enabled, once a
        '       Send/Receive analysis has been completed.

        JobStarted = True

        menuAbout.Tools("Cancel").SharedProps.Enabled = True

    End Sub


    ''' <summary>
    ''' Runs once the preview analysis has completed. It loads the job data, picks the default
    ''' display filters, enables menus, shows the results and offers the job log if errors occurred.
    ''' </summary>
    Private Sub PreviewIsReady()

        'Purpose: Sets the state of all the menus and toolbar buttons now that the Preview has been
        '         completed. Prepares the status bar display and the marks that will be scrolled
        '         on in all the lists. Makes the analyzing panes visible by hiding the pleasewait
        '         label and displaying the tabcontrol.

        Dim StartToFindNext As Integer
        Dim AllJobs As Boolean
        Dim strJobs As String
        Dim dtr As RelationRootsRow
        Dim RoutineId As Integer

        If Unloading Then Exit Sub

        Try

            RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.PreviewIsReady", STACK_ONLY)

            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.DesktopFolders)

            ' JobRelations is inserted as text into the IN list, so it must already hold the
            ' relation ids in SQL list form.
            strJobs = "SELECT * FROM RelationRoots WHERE RelationId IN (" & JobRelations.ToString & ")"
            cAdoNet.FillDataTable(strJobs, cSyncDBAccess.Tables.RelationRoots)

            ' uncheck all actions in some scheduling modes
            AllJobs = False

            ' AllJobs becomes True as soon as any root lacks FLAGS_NORUN. Only when every root has
            ' that flag is the view restricted to actions and errors.
            For Each dtr In cSyncDBAccess.Tables.RelationRoots.Rows
                If (dtr.Flags And SyncDB.FLAGS_NORUN) = 0 Then
                    AllJobs = True
                    Exit For
                End If
            Next dtr


            If AllJobs Then

                ' enable changeable display options
                chkDisplayFolders.CheckState = CheckState.Checked

                chkDisplaySource.CheckState = CheckState.Checked
                chkDisplayNoAction.CheckState = CheckState.Checked

                chkDisplayAdds.CheckState = CheckState.Checked
                chkDisplayReplaces.CheckState = CheckState.Checked
                chkDisplayDeletes.CheckState = CheckState.Checked
                chkDisplayAlters.CheckState = CheckState.Checked
                chkDisplayErrors.CheckState = CheckState.Checked

            Else

                ' only actions and errors
                chkDisplaySource.CheckState = CheckState.Unchecked
                chkDisplayNoAction.CheckState = CheckState.Unchecked
                ' In the restricted mode, no-action rows cannot be re-enabled, and a warning
                ' caption is shown in the menu.
                chkDisplayNoAction.Enabled = False

                OnlyActionsAndErrorsAvailable = True
                menuAbout.Tools("ActionsWarning").SharedProps.Caption = SPI_Msg(3971)
                menuAbout.Tools("ActionsWarning").SharedProps.AppearancesSmall.Appearance.BackColor = Color.LemonChiffon

                chkDisplayFolders.CheckState = CheckState.Checked
                chkDisplayAdds.CheckState = CheckState.Checked
                chkDisplayReplaces.CheckState = CheckState.Checked
                chkDisplayDeletes.CheckState = CheckState.Checked
                chkDisplayAlters.CheckState = CheckState.Checked
                chkDisplayErrors.CheckState = CheckState.Checked

            End If

            If Not AllNodesLoaded Then
                ' Tree roots are built here only if DisplayActionList has not already loaded all
                ' nodes.
                BuildNodeTreeRoots()
            End If

            BuildRootPathOptionList()

            StartToFindNext = -1

            menuAbout.Tools("JobLog").SharedProps.Enabled = True

            SetRunNowState(True)
            SetOverrideMenuItemsState(True)

            DisplayTotalPanels()

            menuAbout.Tools("SelectVersion").SharedProps.Visible = ArchivePathPresent
            menuAbout.Tools("Override").SharedProps.Enabled = True

            ' Events raised while the tab control becomes visible are suppressed by SkipEvents.
            SkipEvents = True
            lblPleaseWait.Visible = False
            TabControl.Visible = True

            SkipEvents = False

            ' The form may have started unloading while it was being made visible, so this check
            ' comes after that step.
            If Unloading Then Exit Try

            ' Lets the newly shown panes paint before the modal error prompt appears.
            System.Windows.Forms.Application.DoEvents()

            If NumErrors > 0 Then
                If cSPI.SPIMsgBox(SPI_Msg(1787, NumErrors.ToString), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, SPI_Msg(1788), MsgBoxResult.Cancel) = MsgBoxResult.Yes Then
                    ' On Yes, the job log opens with " /X" followed by the execution id, and the
                    ' status text is left unchanged.
                    cSyncCommon.ShowJobLog(" /X" & ExecId)
                    Exit Try
                End If
            Else
                StatusBar.Panels("Status").Text = SPI_Msg(356)
            End If

        Catch Ex As System.Exception

            cSyncCommon.DebugNotify(Ex, "", MsgBoxStyle.Critical)

        End Try

        cSPI.SPI_RoutinePop(RoutineId)

    End Sub

#End Region


#Region " FUNCTIONS AND SUBROUTINES CALLED FROM FORMS LOAD OR UNLOAD "


#Region " FORMS LOAD "

    ''' <summary>
    ''' Restores the window size and position, the splitter position, the colour option and the
    ''' selected tab from the user's registry key. The key is created if it is missing.
    ''' </summary>
    Private Sub RegistryValuesGet()

        'Purpose: Reads values stored in the registry when FSyncPreview was last closed.

        Dim PreviewRegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim ScreenWorkArea As System.Drawing.Rectangle
        Dim SplitXPct As Integer
        Dim RoutineId As Integer

        Try
            RoutineId = cSPI.SPI_RoutinePush("FSyncPreview.RegistryValuesGet", STACK_ONLY)

            ' get registry values for form
            PreviewRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Preview", False)

            ' create key if doesn't exist
            If PreviewRegKey Is Nothing Then
                PreviewRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Preview")
                If PreviewRegKey Is Nothing Then
                    ' If the key can be neither opened nor created, an error is attached and
                    ' raised. The Catch block below reports it.
                    cSPI.SPI_ErrAttach(ERR_UNABLE_TO_OPEN_REGISTRY_KEY, "Unable to open registry key: " & cSPI.ProductRegBaseKey & "\Preview", True)
                    cSPI.SPI_ErrRaise()
                End If
            End If


            ' SplitXPct is the tree width as a percentage of the form width.
            SplitXPct = CInt(PreviewRegKey.GetValue("SplitXPct", 0))

            ' 0 (missing) becomes 20, anything above 60 becomes 50, and anything below 10 becomes
            ' 10. For example, 75 gives 50, 60 stays 60, and 5 gives 10.
            If SplitXPct = 0 Then
                SplitXPct = 20
            ElseIf SplitXPct > 60 Then
                SplitXPct = 50
            ElseIf SplitXPct < 10 Then
                SplitXPct = 10
            End If

            Dim TabSelected As Integer = CInt(PreviewRegKey.GetValue("TabSelected", 0))

            ' The current size and position are the defaults, so missing values leave the form as
            ' designed.
            Width = CInt(PreviewRegKey.GetValue("FormWidth", Width))
            Height = CInt(PreviewRegKey.GetValue("FormHeight", Height))
            Top = CInt(PreviewRegKey.GetValue("FormTop", Top))
            Left = CInt(PreviewRegKey.GetValue("FormLeft", Left))

            ' make sure window is viewable by moving and resizing, if necessary
            ScreenWorkArea = Screen.FromHandle(Handle).WorkingArea
            ' If the window is as tall as the working area or taller, it is pinned to the top at
            ' full height; otherwise it is centred. For example, with area top 0 and height 1040,
            ' Height 800 and Top 400, the bottom at 1200 exceeds 1040, so Top becomes (1040 - 800) \ 2 = 120.
            If (Top + Height) > ScreenWorkArea.Bottom _
                OrElse Top < ScreenWorkArea.Top Then
                If Height >= ScreenWorkArea.Height Then
                    Top = ScreenWorkArea.Top
                    Height = ScreenWorkArea.Height
                Else
                    Top = ScreenWorkArea.Top + (ScreenWorkArea.Height - Height) \ 2
                End If
            End If
            ' Horizontal check: a form strictly wider than the area is pinned to its left edge at
            ' full width; otherwise it is centred. For example, with an area at left 0 and width
            ' 1920, and a form with Width 1000 and Left 1500, the right edge at 2500 exceeds 1920,
            ' so Left becomes 460.
            If (Left + Width) > ScreenWorkArea.Right _
                OrElse Left < ScreenWorkArea.Left Then
                If Width > ScreenWorkArea.Width Then
                    Left = ScreenWorkArea.Left
                    Width = ScreenWorkArea.Width
                Else
                    Left = ScreenWorkArea.Left + (ScreenWorkArea.Width - Width) \ 2
                End If
            End If

            ' Maximizing is applied after the bounds are corrected, so the stored normal bounds
            ' stay within the screen.
            If CInt(PreviewRegKey.GetValue("FormMax", 0)) <> 0 Then WindowState = FormWindowState.Maximized

            CType(menuAbout.Tools("DisplayColors"), StateButtonTool).Checked = CBool(PreviewRegKey.GetValue("DisplayColors", True))

            ' calculate split position for tree view
            If SplitXPct > 0 Then Splitter1.SplitPosition = CInt(Me.Width * SplitXPct / 100.0)  ' set width to percent

            ' TabSelected is used directly as an index into the tab collection, and it defaults to
            ' the first tab.
            TabControl.SelectedTab = TabControl.Tabs(TabSelected)

        Catch Ex As System.Exception

            cSyncCommon.DebugNotify(Ex, "", MsgBoxStyle.Critical)

        Finally
            ' The key is closed in Finally, so it is released even when reading a value fails.
            If PreviewRegKey IsNot Nothing Then
                PreviewRegKey.Close()
                PreviewRegKey = Nothing
            End If
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Sub

#End Region

#End Region

#End Region


End Class
