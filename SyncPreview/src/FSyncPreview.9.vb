' Drives the interactive side of the sync preview window: right-clicks on the file grid or folder
' tree choose which context menu appears and record its source in ContextMenuFromGrid and
' ContextMenuFromTree, and double-clicks either move the tree to a folder or expand a row's
' history. Grid band and column objects are looked up once and cached, and column auto-sizing runs
' only when the NeedFileActionsColumnSizing or NeedHistColumnSizing flag is set. A magenta frame
' bitmap is built once into TheOverrideImage and laid over icons to mark overridden actions. Load
' must create cSPI first because most handlers push and pop routine names on it, and FormClosed
' tears down in a fixed order: cancel the job, dispose the message and agent objects, save
' settings, then stop the log.
Imports Microsoft.VisualBasic.Constants
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports SPIDBLib.SPICore_DBData
Imports Infragistics.Win

Partial Friend Class FSyncPreview
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Signature for handling one agent message record: the agent it came from, the block and
    ''' record prefixes, and a pointer to the raw record data.
    ''' </summary>
    Delegate Sub ProcessAsyncMsgDelegate(Agent As SPIAgentSetLib.SPIAgentItem,
                                         BlkPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix,
                                         RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix,
                                         ptrRec As IntPtr)

    ''' <summary>
    ''' The members carry fixed values 0 to 3, so anything that stores or compares them as integers
    ''' depends on these numbers staying as they are.
    ''' </summary>
    Enum SubFolderMethods
        cSubMethodUnknown = 0
        cSubMethodDontProcess = 1
        cSubMethodProcessAll = 2
        cSubMethodAskUser = 3
    End Enum

    '-----------------------------------------------------------------------------------------------------------------------------------------------
    ' screen sorter class
    '-----------------------------------------------------------------------------------------------------------------------------------------------
    Private Class FileGridItemComparer
        Implements IComparer

        Dim col As Integer

        Sub New()
        End Sub

        ''' <summary>
        ''' Folder rows sort before file rows whatever their names, and rows of the same kind are
        ''' ordered by String.Compare on the cells' text, which is culture-sensitive and
        ''' case-sensitive. Example: folder "Zeta" against file "alpha" gives -1, so the folder
        ''' comes first; files "b.txt" and "a.txt" give a positive result, so "a.txt" comes first.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' A missing cell sorts after a present one, and when both are missing the result is -1
            ' rather than 0.
            If x Is Nothing AndAlso y Is Nothing Then Return -1
            If Not x Is Nothing AndAlso y Is Nothing Then Return -1
            If x Is Nothing AndAlso Not y Is Nothing Then Return 1

            Dim Cell1 As UltraWinGrid.UltraGridCell
            Dim Cell1b As UltraWinGrid.UltraGridCell
            Dim Cell2 As UltraWinGrid.UltraGridCell
            Dim Cell2b As UltraWinGrid.UltraGridCell
            Dim IsFolder1 As Boolean
            Dim IsFolder2 As Boolean

            Cell1 = CType(x, UltraWinGrid.UltraGridCell)
            Cell2 = CType(y, UltraWinGrid.UltraGridCell)
            ' The folder flag is read from the IsFolder cell of each cell's own row, so any column
            ' can be sorted by this comparer. A row without that cell follows the same
            ' missing-value rule as above.
            Cell1b = Cell1.Row.Cells("IsFolder")
            Cell2b = Cell2.Row.Cells("IsFolder")
            If Cell1b Is Nothing AndAlso Cell2b Is Nothing Then
                Return -1
            ElseIf Not Cell1b Is Nothing AndAlso Cell2b Is Nothing Then
                Return -1
            ElseIf Cell1b Is Nothing AndAlso Not Cell2b Is Nothing Then
                Return 1
            End If

            ' True means a folder, and those rows are returned as smaller.
            IsFolder1 = CBool(Cell1b.Value)
            IsFolder2 = CBool(Cell2b.Value)
            If (IsFolder1 = True AndAlso IsFolder2 = True) OrElse
                (IsFolder1 = False AndAlso IsFolder2 = False) Then
                Return String.Compare(Cell1.Value.ToString, Cell2.Value.ToString)
            End If
            If IsFolder1 Then Return -1
            Return 1
        End Function

    End Class

    Private Enum AppIconsIndexes
        appIconBlank = 0
        appIconClosedfolder = 1
        appIconGenericFile = 2
    End Enum

    ''' <summary>
    ''' Each value is a position in an image list. Where an action has a folder variant, that
    ''' variant is the next value, as with Action_Add = 5 and Action_AddFolder = 6, or Action_Move =
    ''' 13 and Action_MoveFolder = 14.
    ''' </summary>
    Public Enum IconIndexes
        FolderClosed = 0                                        'must sync with tree imagelist
        FolderOpen = 1
        DefaultFile = 2
        Relation = 3
        FileAction = 4
        Action_Add = 5
        Action_AddFolder = 6
        Action_Stamp = 7
        Action_StampFolder = 8
        Action_Remove = 9
        Action_RemoveFolder = 10
        Action_Error = 11
        Action_MisMatch = 12
        Action_Move = 13
        Action_MoveFolder = 14
        Action_Multiple = 15
        Action_Replace = 16
        Action_ReplaceFolder = 17
        Action_Source = 18
        Action_SourceFolder = 19
        Action_Unknown = 20
        Action_Flag = 21
        Action_None = 22
        Action_NoneFolder = 23
        Action_ArchAdd = 24
        Action_ArchAttr = 25
        Action_ArchAddDelRec = 26       'REV #5.1 new icon
        Action_ArchSource = 27
        Action_Compare = 28
        Action_CompareFolder = 29
    End Enum

    ''' <summary>
    ''' Only right-clicks on a FileActions row change the context menu. A click over a row in
    ''' another band sets the "Nothing" menu, and a click over no row leaves the menu as it was.
    ''' </summary>
    Private Sub FileGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FileGrid.MouseDown
        Dim Index As Integer
        Dim FileGridElement As Infragistics.Win.UIElement
        Dim Row As Infragistics.Win.UltraWinGrid.UltraGridRow
        Dim GridItem As Object

        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FileGrid_MouseDown")

            Select Case e.Button
                Case Windows.Forms.MouseButtons.Right
                    FileGridElement = FileGrid.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
                    GridItem = FileGridElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridRow))
                    If GridItem Is Nothing = False Then
                        Row = CType(GridItem, Infragistics.Win.UltraWinGrid.UltraGridRow)
                        If Row.Band.Key = "FileActions" Then
                            ' AndAlso binds tighter than OrElse, so this is Row.Selected OrElse
                            ' (Ctrl held AndAlso some rows selected). In either case the existing
                            ' selection is kept and the Override menu is used.
                            If Row.Selected OrElse My.Computer.Keyboard.CtrlKeyDown AndAlso FileGrid.Selected.Rows.Count > 0 Then
                                ContextMenuFromGrid = True
                                ContextMenuFromTree = False
                                menuAbout.SetContextMenuUltra(Me, "Override")
                            ElseIf Not My.Computer.Keyboard.CtrlKeyDown Then
                                FileGrid.Selected.Rows.Clear()
                                Row.Selected = True
                                ContextMenuFromGrid = True
                                ContextMenuFromTree = False
                                menuAbout.SetContextMenuUltra(Me, "Override")
                            Else
                                menuAbout.SetContextMenuUltra(Me, "Nothing")
                            End If
                        Else
                            menuAbout.SetContextMenuUltra(Me, "Nothing")
                        End If
                    End If
            End Select
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, , vbCritical)
        End Try

        ' The pop sits outside the Try so it also runs after a caught exception. If the push
        ' itself threw, Index is still 0.
        cSPI.SPI_RoutinePop(Index)
    End Sub

    ''' <summary>
    ''' Places the bitmaps left to right. The width is the sum of their widths and the height is the
    ''' tallest one, and each bitmap is stretched to that height at its own width. Example: 16x16
    ''' and 16x20 inputs give a 32x20 result with the first stretched to 20 rows. An empty array
    ''' asks for a 0x0 Bitmap, which GDI+ rejects with ArgumentException.
    ''' </summary>
    Private Function CombineBitmaps(ByVal bitmaps As Bitmap()) As Bitmap
        Dim bmp As Bitmap
        Dim g As Graphics
        Dim totalWidth As Integer = 0
        Dim maxHeight As Integer = 0
        Dim i As Integer

        For Each bmp In bitmaps
            totalWidth += bmp.Width
            If maxHeight < bmp.Height Then maxHeight = bmp.Height
        Next
        Dim result As New Bitmap(totalWidth, maxHeight)
        g = Graphics.FromImage(result)
        Try
            i = 0
            For Each bmp In bitmaps
                g.DrawImage(bmp, i, 0, bmp.Width, maxHeight)
                i += bmp.Width
            Next
        Finally
            g.Dispose()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Draws a one-pixel magenta frame around a 16x16 bitmap: the first loop sets the left and
    ''' right columns, the second the top and bottom rows. The corners are set by both loops.
    ''' </summary>
    Private Function BuildOverrideIcon() As Bitmap
        Dim i As Int32

        Dim bmpResult As New Bitmap(16, 16)
        For i = 0 To bmpResult.Height - 1
            bmpResult.SetPixel(0, i, Color.Magenta)
            bmpResult.SetPixel(bmpResult.Width - 1, i, Color.Magenta)
        Next
        For i = 0 To bmpResult.Width - 1
            bmpResult.SetPixel(i, 0, Color.Magenta)
            bmpResult.SetPixel(i, bmpResult.Height - 1, Color.Magenta)
        Next
        bmpResult.MakeTransparent(Color.White)

        Return bmpResult
    End Function

    ''' <summary>
    ''' Works on a new bitmap copied from TheImage, so the source image is left unchanged. The frame
    ''' is drawn scaled to 16x16 at the origin, so on a larger image it covers only the top-left
    ''' 16x16 area.
    ''' </summary>
    Private Function OverrideIcon(ByRef TheImage As Image) As Bitmap
        Dim bmpResult As New Bitmap(TheImage)

        Dim g As Graphics = Graphics.FromImage(bmpResult)
        ' Built lazily so the overlay also works if it is called before Load has built the frame.
        If TheOverrideImage Is Nothing Then TheOverrideImage = BuildOverrideIcon()
        g.DrawImage(TheOverrideImage, 0, 0, 16, 16)
        g.Dispose()

        Return bmpResult
    End Function

    ''' <summary>
    ''' Any right-click on a tree node gives the Override menu with the tree as its source. A
    ''' right-click on empty tree space gives the "Nothing" menu.
    ''' </summary>
    Private Sub FolderTree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FolderTree.MouseDown
        Dim Index As Integer
        Dim Node As UltraWinTree.UltraTreeNode

        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FolderTree_MouseDown")

            Select Case e.Button
                Case Windows.Forms.MouseButtons.Right
                    Node = FolderTree.GetNodeFromPoint(New Point(e.X, e.Y))
                    If Node Is Nothing = False Then
                        menuAbout.SetContextMenuUltra(Me, "Override")
                        ContextMenuFromGrid = False
                        ContextMenuFromTree = True
                    Else
                        menuAbout.SetContextMenuUltra(Me, "Nothing")
                    End If
            End Select
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, , vbCritical)
        End Try

        cSPI.SPI_RoutinePop(Index)
    End Sub

    ''' <summary>
    ''' Caches the band and column objects so later code can index cells by column object instead of
    ''' by key.
    ''' </summary>
    Private Sub FileGridSetReferences()
        Dim Index As Integer

        ' Runs its lookups only while FileGrid_Actions_Band is Nothing. It returns before the
        ' routine push, so no pop is owed.
        If FileGrid_Actions_Band Is Nothing = False Then Exit Sub

        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FileGridSetReferences")

            FileGrid_Actions_Band = FileGrid.DisplayLayout.Bands("FileActions")
            FileGrid_Actions_Column_IsFolder = FileGrid_Actions_Band.Columns("IsFolder")
            FileGrid_Actions_Column_FileName = FileGrid_Actions_Band.Columns("FileName")
            FileGrid_Actions_Column_FileId = FileGrid_Actions_Band.Columns("FileId")
            FileGrid_Actions_Column_RelationId = FileGrid_Actions_Band.Columns("RelationId")
            FileGrid_Actions_Column_SubFolderCalc = FileGrid_Actions_Band.Columns("SubFolderCalc")
            FileGrid_Actions_Column_MethodCalc = FileGrid_Actions_Band.Columns("MethodCalc")
            FileGrid_Actions_Column_Method = FileGrid_Actions_Band.Columns("Method")
            FileGrid_Actions_Column_Flags = FileGrid_Actions_Band.Columns("Flags")
            FileGrid_Actions_Column_NodeId = FileGrid_Actions_Band.Columns("NodeId")

            ' FileGridFileHistoryResize reads FileGrid_Hist_Band without calling this routine, so
            ' this must have run before any history resize.
            FileGrid_Hist_Band = FileGrid.DisplayLayout.Bands("FileActionsFileHistory")
            FileGrid_Hist_Column_DirAction = FileGrid_Hist_Band.Columns("DirAction")
            FileGrid_Hist_Column_FileAction = FileGrid_Hist_Band.Columns("FileAction")
            FileGrid_Hist_Column_FileId = FileGrid_Hist_Band.Columns("FileId")
            FileGrid_Hist_Column_RelationId = FileGrid_Hist_Band.Columns("RelationId")
            FileGrid_Hist_Column_RootNumber = FileGrid_Hist_Band.Columns("RootNumber")
            FileGrid_Hist_Column_AlterDate = FileGrid_Hist_Band.Columns("AlterDate")
            FileGrid_Hist_Column_ModifyDateCalc = FileGrid_Hist_Band.Columns("ModifyDateCalc")
            FileGrid_Hist_Column_CreateDate = FileGrid_Hist_Band.Columns("CreateDate")
            FileGrid_Hist_Column_CreateDateCalc = FileGrid_Hist_Band.Columns("CreateDateCalc")
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, , vbCritical)
        End Try

        cSPI.SPI_RoutinePop(Index)
    End Sub

    ''' <summary>
    ''' Auto-sizes every visible FileActions column once per request. The wait cursor and disabled
    ''' form block input while sizing runs.
    ''' </summary>
    Private Sub FileGridFileActionResize()
        Dim Column As UltraWinGrid.UltraGridColumn
        Dim Index As Integer
        Dim SaveCursor As Cursor
        Dim SaveEnabled As Boolean

        If NeedFileActionsColumnSizing = False Then Exit Sub
        ' Saved before the Try so the Finally block can always restore it.
        SaveCursor = Cursor
        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FileGridFileActionResize")

            SaveEnabled = Enabled
            Cursor = Cursors.WaitCursor
            Enabled = False

            FileGridSetReferences()
            With FileGrid_Actions_Band.Columns.GetEnumerator
                Do While .MoveNext
                    Column = .Current
                    ' Hidden columns are skipped so they are not given widths while out of view.
                    If Column.Hidden Then Continue Do
                    Column.PerformAutoResize()
                Loop
            End With
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            ' The flag is cleared even when sizing failed, so no retry happens until something
            ' sets it again. The cursor and the enabled state are always restored.
            NeedFileActionsColumnSizing = False
            Cursor = SaveCursor
            Enabled = SaveEnabled
            cSPI.SPI_RoutinePop(Index)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes history columns only from the rows currently on screen (VisibleRows), which is cheaper
    ''' than measuring every history row. If FileGrid_Hist_Band is still Nothing, the resulting
    ''' exception is caught and reported, and the flag is still cleared.
    ''' </summary>
    Private Sub FileGridFileHistoryResize()
        Dim Column As UltraWinGrid.UltraGridColumn
        Dim SaveCursor As Cursor
        Dim SaveEnabled As Boolean

        If NeedHistColumnSizing = False Then Exit Sub
        SaveCursor = Cursor
        Try
            SaveEnabled = Enabled
            Cursor = Cursors.WaitCursor
            Enabled = False

            With FileGrid_Hist_Band.Columns.GetEnumerator
                Do While .MoveNext
                    Column = .Current
                    If Column.Hidden Then Continue Do
                    Column.PerformAutoResize(UltraWinGrid.PerformAutoSizeType.VisibleRows)
                Loop
            End With
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            NeedHistColumnSizing = False
            Cursor = SaveCursor
            Enabled = SaveEnabled
        End Try
    End Sub

    ''' <summary>
    ''' A row expansion is the point where history rows first become visible, so the VisibleRows
    ''' sizing has something to measure. The flag makes this sizing happen once.
    ''' </summary>
    Private Sub FileGrid_AfterRowExpanded(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles FileGrid.AfterRowExpanded
        Dim Index As Integer

        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FileGrid_AfterRowExpanded")

            FileGridFileHistoryResize()
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(Index)
        End Try
    End Sub

    Private Sub FSyncPreview_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim Index As Integer

        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FSyncPreview_FormClosed")

            ' Unloading is raised first so code checking it during the teardown below sees that
            ' the form is closing.
            Unloading = True

            ' SyncFired being False means no sync was started from this window, so the pending job
            ' is cancelled. Any error from the cancel is swallowed so the rest of the shutdown
            ' still runs.
            If SyncFired = False Then
                Try
                    SendrecCancelJob()
                Catch ex As Exception
                End Try
            End If

            If cSyncAsyncMsgs Is Nothing = False Then
                cSyncAsyncMsgs.Dispose()
                cSyncAsyncMsgs = Nothing
            End If

            cSPI.SPI_TerminateProgram = True

            ' The local agent's connections are closed before the agent set is disposed, and the
            ' field is cleared so later checks see Nothing.
            If AgentSet Is Nothing = False Then
                AgentSet.LocalAgent.SPIAgent_CloseAll()
                AgentSet.Dispose()
                AgentSet = Nothing
            End If

            If LegendForm Is Nothing = False Then
                LegendForm.Close()
                LegendForm = Nothing
            End If

            ' Settings are saved while cSyncCommon still exists, because it is disposed and
            ' released immediately afterwards.
            RegistryValuesSet()
            cSyncCommon.SyncOptionsSet()
            cSyncCommon.Dispose()
            cSyncCommon = Nothing
            frmSyncPreview = Nothing

            cSPI.SPI_RoutinePop(Index)

            ' Logging stops last, after the routine stack has been popped.
            cSPI.cSPILog.LogStop()

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        End Try
    End Sub

    Private Sub FSyncPreview_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            ' F1 on the form opens help topic "0". Setting Handled stops the event from being
            ' passed on to parent controls.
            Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            hlpevent.Handled = True
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only FileActions rows react. On tab 0, a double-click on a folder row moves the tree to the
    ''' matching child folder. File rows, and rows on any other tab, toggle their expansion to show
    ''' or hide their history rows.
    ''' </summary>
    Private Sub FileGrid_DoubleClickRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles FileGrid.DoubleClickRow
        Dim Index As Integer
        Dim Node As UltraWinTree.UltraTreeNode

        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FileGrid_DoubleClickRow")

            If e.Row.Band.Key = "FileActions" Then
                If TabControl.SelectedTab.Index = 0 Then
                    If CBool(e.Row.Cells(FileGrid_Actions_Column_IsFolder).Value) Then
                        ' Expanding the node first raises BeforeExpand, which replaces a
                        ' placeholder child with the real subfolders, so the loop below has real
                        ' names to match. With no selected node this index throws, and the error
                        ' is reported by the Catch.
                        FolderTree.SelectedNodes(0).Expanded = True
                        With FolderTree.SelectedNodes(0).Nodes.GetEnumerator
                            Do While .MoveNext
                                Node = .Current
                                ' The match ignores case and the first match wins. If no child
                                ' matches, the tree selection stays as it was.
                                If String.Compare(Node.Text, CStr(e.Row.Cells(FileGrid_Actions_Column_FileName).Value), True) = 0 Then
                                    Node.BringIntoView()
                                    FolderTree.ActiveNode = Node
                                    Node.Selected = True
                                    FolderTree.Focus()
                                    Exit Do
                                End If
                            Loop
                        End With
                    Else
                        If e.Row.Expanded = False Then
                            e.Row.Expanded = True
                        Else
                            e.Row.Expanded = False
                        End If
                    End If
                Else
                    If e.Row.Expanded = False Then
                        e.Row.Expanded = True
                    Else
                        e.Row.Expanded = False
                    End If
                End If
            End If
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        End Try

        cSPI.SPI_RoutinePop(Index)
    End Sub

    Private Sub FolderTree_BeforeExpand(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.CancelableNodeEventArgs) Handles FolderTree.BeforeExpand
        Dim Index As Integer

        Try
            Index = cSPI.SPI_RoutinePush("FSyncPreview.FolderTree_BeforeExpand")
            ' A single child with empty text is a placeholder for subfolders not yet loaded. Once
            ' it is removed and the real children are built, the test fails on later expands, so
            ' each node is filled only once.
            If e.TreeNode.Nodes.Count = 1 AndAlso e.TreeNode.Nodes(0).Text = "" Then
                e.TreeNode.Nodes(0).Remove()            'remove the dummy
                BuildNodeTreeSubNodes(e.TreeNode)
            End If
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        End Try

        cSPI.SPI_RoutinePop(Index)
    End Sub

    Private Sub FSyncPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Index As Integer

        Try
            ' cSPI is created before anything else because nearly every routine in the form pushes
            ' and pops its name on it.
            cSPI = New SPICommonLib.SPICommon("EvriNor",
                                              SPICommonLib.SPICommon.ProductIds.cProdSSPreview, SPI_ProductVersion(), SPI_AssemblyVersion(), True,
                                              SPICommonLib.SPICommon.AgentPgmIDs.cSPIAgentDummy)
            ' AppPath is joined to the file name directly, so it must already end with a path
            ' separator. The product is switched to MigratePro only when that executable sits in
            ' the application folder.
            If File.Exists(AppPath & "MigratePro.exe") Then
                cSPI.ProductName = "MigratePro"
                cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.cProdMProPreview
            End If
            ' Prefixing the log file name with the process and thread id keeps logs from
            ' concurrent runs apart.
            cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId() & " SyncPreview"

            '-----------------------------------------------------------------------------------------------------------
            'REV #4.1 Request the form icon be assigned from the resource file.
            '-----------------------------------------------------------------------------------------------------------
            frmSyncPreview = Me
            ' The resource set name is formed from the executing assembly's name followed by
            ' ".SPIResources".
            Dim RM As New Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".SPIResources",
                                                    System.Reflection.Assembly.GetExecutingAssembly)
            Icon = DirectCast(RM.GetObject("SyncPreview"), Icon)

            Dim AppInit As New AppInitialize
            ' When initialization fails, the form closes and Exit Sub leaves at once. The Finally
            ' block below still runs.
            If AppInit.AppInit = False Then
                Close()
                Exit Sub
            End If
            AppInit = Nothing

            Index = cSPI.SPI_RoutinePush("FSyncPreview.FSyncPreview_Load")

            Unloading = False
            SkipEvents = True
            SyncFired = False
            Initialized = False

            menuAbout.Tools("HelpAbout").SharedProps.Caption = String.Format(SPI_Msg(3604), cSPI.ProductName)
            lblPleaseWait.Visible = True

            RegistryValuesGet()

            ' The frame is cached before BuildOverrideIcons runs, so the overlays do not each
            ' trigger the lazy build in OverrideIcon.
            TheOverrideImage = BuildOverrideIcon()
            BuildOverrideIcons()

            cSyncCommon.SyncOptionsGet()
            ' DisplayColors is taken from the toolbar state button after the options are loaded,
            ' so the button's checked state decides whether colouring is used.
            DisplayColors = CType(menuAbout.Tools("DisplayColors"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked

            ' The grid's current fore color becomes the normal text color, and the other states
            ' use fixed dark colors.
            ColorNormal = FileGrid.ForeColor
            ColorMissing = Color.DarkGray
            ColorSource = Color.DarkMagenta
            ColorDest = Color.DarkBlue
            ColorError = Color.DarkRed

            ' Every display filter starts checked, so all kinds of action are shown at first.
            chkDisplayFolders.CheckState = CheckState.Checked
            chkDisplaySource.CheckState = CheckState.Checked
            chkDisplayAdds.CheckState = CheckState.Checked
            chkDisplayReplaces.CheckState = CheckState.Checked
            chkDisplayDeletes.CheckState = CheckState.Checked
            chkDisplayAlters.CheckState = CheckState.Checked
            chkDisplayErrors.CheckState = CheckState.Checked
            chkDisplayNoAction.CheckState = CheckState.Checked

            SetRunNowState(False)
            SetOverrideMenuItemsState(False)
            CurRelationId = 0

            ' The title uses the schedule name when one is set, and otherwise the relation name.
            If ScheduleName.Length > 0 Then
                Text = cSPI.ProductName & " - " & ScheduleName
            Else
                Text = cSPI.ProductName & " - " & RelationName
            End If

            StatusBar.Panels("Status").Text = SPI_Msg(658)

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(Index)
        End Try
    End Sub

    ''' <summary>
    ''' Tabs 0, 1 and 2 map to help topics 81, 82 and 83. With no selected tab, or any other tab,
    ''' topic 0 is shown, the same topic as form-level help.
    ''' </summary>
    Private Sub TabControl_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles TabControl.HelpRequested
        Try
            Dim HelpTopic As Integer = 0

            If TabControl.SelectedTab Is Nothing = False Then
                Select Case TabControl.SelectedTab.Index
                    Case 0 : HelpTopic = 81
                    Case 1 : HelpTopic = 82
                    Case 2 : HelpTopic = 83
                End Select
            End If

            Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, CStr(HelpTopic))
            hlpevent.Handled = True
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Try and no routine push. It stores the new limit and overwrites LastActionListFilter
    ''' with "-", discarding the last filter recorded.
    ''' </summary>
    Private Sub nudMaxActions_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudMaxActions.ValueChanged
        MaxQuerySize = CInt(nudMaxActions.Value)
        LastActionListFilter = "-"
    End Sub

End Class
