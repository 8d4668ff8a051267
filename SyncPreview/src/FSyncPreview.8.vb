' Builds the preview form's override and display logic: it carries a folder's changed action up
' through its ancestor folders' history rows, builds override icons, dispatches toolbar commands,
' checks whether root paths of different relations nest, and sets up the file grid layout.
' UpdateParentHistory finds the folder's node, then the folder's entry in its parent's FileActions
' (loading it from the database when it is not in memory), then that entry's FileHistory row. It
' decides whether the parent takes the child's new action, becomes FolderChangesDetail, or stays
' as it is. It then sets the Overridden flag, saves through UpdateFileHistoryAndActions and calls
' itself for the next level up. Toolbar clicks pass override commands to OverrideFiles with a
' method and a flag choosing some paths or all paths.
Option Explicit On 

Imports SPICommonLib.SPIMsgManager
Imports SyncAsyncMsgsLib
Imports SyncCommonLib
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib
Imports SPIDBLib
Imports QuaroTo
Imports SPICommonLib

Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.Printing
Imports ObteLix
Imports SyncDBLib.DBTables
Imports ObteLix.DragDrop
Imports System.Reflection

Partial Friend Class FSyncPreview
    Inherits System.Windows.Forms.Form

#Region "Form Variables"

#End Region

#Region "Form Procedures"

    ''' <summary>
    ''' Works one folder level per call and recurses upward. Each call passes the parent's resulting
    ''' FileAction as the next ModifiedActionForParent. It stops when the node has ParentNodeId 0 or
    ''' when the parent already holds the action. When Action is cUndoOverride, OrigFileAction is
    ''' left alone so an undo does not replace the saved original with the current value.
    ''' </summary>
    Private Sub UpdateParentHistory(ByRef LastRelationId As Integer, ByRef LastNodeId As Integer, ByRef LastRootNumber As Integer, ByRef ModifiedActionForParent As SyncCommon.SyncActions, ByRef Action As OverrideMethods)

        Dim Node As NodesRow
        Dim FileActionRow As FileActionsRow
        Dim FileActionsView As DataView
        Dim LastFileId As Integer
        Dim FileActionsFoundIndex As Integer
        Dim FileHistoryRow As FileHistoryRow
        Dim CalcFileIdCount As Integer
        Dim SelectCommand As String
        Dim dt As DataTable

        Dim LocalConn As System.Data.OleDb.OleDbConnection
        Dim LocalReader As System.Data.OleDb.OleDbDataReader
        Dim LocalCommand As System.Data.OleDb.OleDbCommand

        Dim RemoteConn As System.Data.SqlClient.SqlConnection
        Dim RemoteReader As System.Data.SqlClient.SqlDataReader
        Dim RemoteCommand As System.Data.SqlClient.SqlCommand

        Dim ReadDb As Boolean
        Dim CheckAction, OrigCheckAction As SyncCommon.SyncActions
        Dim OtherFiles As DataView
        ' Every exit path, including each Throw, pops this handle before leaving.
        Dim hPop As Integer = cSPI.SPI_RoutinePush("FSyncPreview.UpdateParentHistory", STACK_ONLY)

        ' Find the parent folder
        Try
            ' The typed table's key lookup covers RelationId and NodeId; a failure here is
            ' attached to the error stack and rethrown unchanged.
            Node = cSyncDBAccess.Tables.Nodes.FindByRelationIdNodeId(LastRelationId, LastNodeId)
        Catch e As Exception
            SPI_AssertErrAttach(e, "", "")
            Throw
        End Try

        ' A missing node is logged and raised to the caller rather than silently ending
        ' propagation.
        If Node Is Nothing Then
            cSPI.cSPILog.InsertMsg("Node not found - RelationId = " & CStr(LastRelationId) & ", NodeId = " & CStr(LastNodeId) & " - ", True, True)
            cSPI.SPI_RoutinePop(hPop)
            Throw New Exception("Node not found - RelationId = " & CStr(LastRelationId) & ", NodeId = " & CStr(LastNodeId) & " - ")
        End If

        ' NodeId is for a RootPath, not a subfolder - do not propagate further
        If Node.ParentNodeId = 0 Then
            cSPI.SPI_RoutinePop(hPop)
            Exit Sub
        End If

        ' Find the parent folder's FileAction in the same RelationId and RootPath
        FileActionsView = cSyncDBAccess.Tables.FileActions.DefaultView
        ' The folder's own entry sits in its parent node's FileActions under its name without the
        ' trailing backslash, so "Docs\" is searched as "Docs". Sorting by FileName is what lets
        ' Find work. This refilters the shared table's DefaultView, so later users of that view
        ' see this filter and sort.
        FileActionsView.RowFilter = "RelationId = " & CStr(LastRelationId) & " AND NodeId = " & CStr(Node.ParentNodeId)
        FileActionsView.Sort = "FileName"
        FileActionsFoundIndex = FileActionsView.Find(Node.NodeName.TrimEnd("\"c))
        If FileActionsFoundIndex > -1 Then
            FileActionRow = DirectCast(FileActionsView(FileActionsFoundIndex).Row, FileActionsRow)
        Else
            FileActionRow = Nothing
        End If

        If FileActionRow Is Nothing Then
            Try
                ' If cached then load fileactions
                SelectCommand = "Select * From FileActions Where RelationId = " & CStr(LastRelationId) & " AND NodeId = " & CStr(Node.ParentNodeId) & " AND FileName = '" & Node.NodeName.TrimEnd("\"c).Replace("'", "''") & "'"
                ' Loads just that one row into the shared FileActions table, with single quotes in
                ' the name doubled for the SQL literal. The Find is then repeated on the same
                ' view, which still has its filter and sort.
                cAdoNet.FillDataTable(SelectCommand, Nothing, CommandType.Text, 600, Nothing, Nothing, True, cSyncDBAccess.Tables.FileActions, 0, Nothing, Nothing, False)
                FileActionsFoundIndex = FileActionsView.Find(Node.NodeName.TrimEnd("\"c))
                If FileActionsFoundIndex > -1 Then
                    FileActionRow = DirectCast(FileActionsView(FileActionsFoundIndex).Row, FileActionsRow)
                Else
                    FileActionRow = Nothing
                End If
                ' Still absent after loading, so the parent entry is missing in the database too.
                ' The Catch below reports it, sets OverrideBeep and rethrows.
                If FileActionRow Is Nothing Then
                    cSPI.cSPILog.InsertMsg("FileAction not found - RelationId = " & CStr(LastRelationId) & ", NodeId = " & CStr(Node.ParentNodeId) & ", FileName = " & Node.NodeName.TrimEnd("\"c), True, True)
                    cSPI.SPI_RoutinePop(hPop)
                    Throw New Exception("FileAction not found - RelationId = " & CStr(LastRelationId) & ", NodeId = " & CStr(Node.ParentNodeId) & ", FileName = " & Node.NodeName.TrimEnd("\"c))
                End If

            Catch e As Exception
                cSyncCommon.DebugNotify(e, SPI_Msg(3588) & SPI_Msg(3589), MsgBoxStyle.Critical)
                OverrideBeep = True
                cSPI.SPI_RoutinePop(hPop)
                Throw e
            End Try

        End If

        ' Runs before the FileHistory lookup below, which keys on this row's FileId together with
        ' the relation and root number.
        CheckAndFillFileHistory(FileActionRow)

        ' Find the parent folder's FileHistory for the same RelationId, FileId, and RootPath
        FileHistoryRow = cSyncDBAccess.Tables.FileHistory.FindByRelationIdFileIdRootNumber(LastRelationId, FileActionRow.FileId, CShort(LastRootNumber))
        ' The parent folder must have a history row for this root number; otherwise the override
        ' cannot be carried upward and an error is raised.
        If FileHistoryRow Is Nothing Then
            OverrideBeep = True
            cSPI.SPI_RoutinePop(hPop)
            Throw New Exception(SPI_Msg(3590))
        End If

        ' If parent FileAction = propagation criteria, exit
        If FileHistoryRow.FileAction = CByte(ModifiedActionForParent) Then
            ' Nothing above can change either, so the recursion ends here.
            cSPI.SPI_RoutinePop(hPop)
            Exit Sub
        End If

        ' A child in FolderChangesDetail always makes the parent FolderChangesDetail without
        ' counting children, so a mixed state anywhere rises to every ancestor.
        If ModifiedActionForParent = SyncCommon.SyncActions.FolderChangesDetail Then
            If Action <> OverrideMethods.cUndoOverride Then
                FileHistoryRow.OrigFileAction = FileHistoryRow.FileAction
            End If
            FileHistoryRow.FileAction = CByte(ModifiedActionForParent)

        Else

            ' Count the number of all child FileHistory for the same RootId
            SelectCommand = "Select Distinct Count(*) As FileIdCount From FileHistory Where FileHistory.RelationId = " & CStr(LastRelationId) & " AND FileHistory.NodeId = " & CStr(LastNodeId) & " AND FileHistory.RootNumber = " & CStr(LastRootNumber)
            dt = New DataTable
            cAdoNet.FillDataTable(SelectCommand, dt, CommandType.Text, 600, Nothing, Nothing, False, Nothing, 0, Nothing, Nothing, False)
            ' Counts every history row stored in the database for the child node and root number.
            ' For example, 3 stored rows and 3 modified in-memory rows that now carry Delete make
            ' the parent Delete.
            CalcFileIdCount = CInt(dt.Rows(0)("FileIdCount"))

            ' Count the changed subfolder FileHistory items for the same RelationId, RootId, and Action
            FileActionsView = New DataView(cSyncDBAccess.Tables.FileHistory)
            ' Only rows in Modified state with the new action are counted. When this equals the
            ' stored child count, every child has been changed to it, and the parent takes the new action.
            FileActionsView.RowStateFilter = DataViewRowState.ModifiedCurrent
            With FileActionsView
                .RowFilter = "RelationId = '" & CStr(LastRelationId) & "' AND NodeId = '" & CStr(LastNodeId) & "' AND RootNumber = '" & CStr(LastRootNumber) & "' AND FileAction = '" & CStr(CInt(ModifiedActionForParent)) & "'"
            End With

            ' If the count = the number of child nodes with ModifiedActionForParent, then set parent to ModifiedActionForParent
            If CalcFileIdCount = FileActionsView.Count Then
                ' Keeps the parent's previous action as its original before replacing it, unless
                ' this is an undo.
                If Action <> OverrideMethods.cUndoOverride Then
                    FileHistoryRow.OrigFileAction = FileHistoryRow.FileAction
                End If
                FileHistoryRow.FileAction = CByte(ModifiedActionForParent)

            ElseIf FileHistoryRow.FileAction <> CByte(SyncCommon.SyncActions.FolderChangesDetail) Then
                ' The counts differ, so not every child carries the new action; a parent not yet
                ' in FolderChangesDetail is moved there.
                If Action <> OverrideMethods.cUndoOverride Then
                    FileHistoryRow.OrigFileAction = FileHistoryRow.FileAction
                End If
                FileHistoryRow.FileAction = SyncCommon.SyncActions.FolderChangesDetail

            Else
                'Determine the actions

                OtherFiles = New DataView(cSyncDBAccess.Tables.FileHistory)
                ' The parent is already FolderChangesDetail, so the children are checked for now
                ' sharing one action. This view holds the modified in-memory rows of the same
                ' relation and root, except the parent's own, sorted by FileId so Find can match
                ' children read from the database.
                OtherFiles.RowStateFilter = DataViewRowState.ModifiedCurrent
                With OtherFiles
                    .RowFilter = "RelationId = '" & CStr(LastRelationId) & "' AND RootNumber = '" & CStr(LastRootNumber) & "' AND FileID <> '" & CStr(FileHistoryRow.FileId) & "'"
                End With
                OtherFiles.Sort = "FileId"

                ' Reads each child's stored action and FileId from the database for the node and
                ' root number.
                SelectCommand = "Select FileAction, FileHistory.FileId From FileHistory Where FileHistory.RelationId = " & CStr(LastRelationId) & " AND FileHistory.NodeId = " & CStr(LastNodeId) & " AND FileHistory.RootNumber = " & CStr(LastRootNumber)

                LocalConn = Nothing
                LocalReader = Nothing
                RemoteConn = Nothing
                RemoteReader = Nothing

                ' A Jet database is read through OleDb and any other through SqlClient, both with
                ' the same connection string and query.
                If cAdoNet.IsJet Then
                    LocalConn = New System.Data.OleDb.OleDbConnection(cAdoNet.DBConnString)
                    LocalCommand = New System.Data.OleDb.OleDbCommand(SelectCommand)
                    LocalCommand.Connection = LocalConn

                    LocalConn.Open()

                    LocalReader = LocalCommand.ExecuteReader
                Else
                    RemoteConn = New System.Data.SqlClient.SqlConnection(cAdoNet.DBConnString)
                    RemoteCommand = New System.Data.SqlClient.SqlCommand(SelectCommand)
                    RemoteCommand.Connection = RemoteConn

                    RemoteConn.Open()

                    RemoteReader = RemoteCommand.ExecuteReader
                End If

                ' Skip marks that no reference action has been taken yet.
                CheckAction = SyncCommon.SyncActions.Skip

                ReadDb = True

                ' Only children not found among the modified in-memory rows are compared, using
                ' their stored action. The first such action whose value is not above Delete
                ' becomes the reference. Any later action that differs ends the scan with
                ' FolderChangesDetail. An action above Delete seen while CheckAction is still
                ' Skip, and not equal to Skip, also gives FolderChangesDetail.
                Do While ReadDb
                    Try
                        If cAdoNet.IsJet Then
                            If LocalReader.Read Then
                                LastFileId = CInt(LocalReader("FileId"))
                                OrigCheckAction = CType(CByte(LocalReader("FileAction")), SyncCommon.SyncActions)
                            Else
                                ReadDb = False
                            End If
                        Else
                            If RemoteReader.Read Then
                                LastFileId = CInt(RemoteReader("FileId"))
                                OrigCheckAction = CType(CByte(RemoteReader("FileAction")), SyncCommon.SyncActions)
                            Else
                                ReadDb = False
                            End If
                        End If
                    Catch ex As Exception
                        ReadDb = False
                    End Try

                    FileActionsFoundIndex = OtherFiles.Find(LastFileId)
                    If FileActionsFoundIndex = -1 Then
                        ' No match so this is the one
                        If CheckAction = SyncCommon.SyncActions.Skip AndAlso CByte(OrigCheckAction) <= CByte(SyncCommon.SyncActions.Delete) Then
                            CheckAction = OrigCheckAction
                        End If

                        If CheckAction <> OrigCheckAction Then
                            ' At least two different actions
                            CheckAction = SyncCommon.SyncActions.FolderChangesDetail
                            ReadDb = False
                        End If
                    End If
                Loop

                ' Each reader is closed before its connection on the branch that opened them.
                If cAdoNet.IsJet Then
                    LocalReader.Close()
                    LocalConn.Close()
                Else
                    RemoteReader.Close()
                    RemoteConn.Close()
                End If
                ' The parent changes only when the scan found one shared action equal to the new
                ' one; otherwise it stays FolderChangesDetail.
                If CheckAction <> SyncCommon.SyncActions.FolderChangesDetail Then
                    If CheckAction = ModifiedActionForParent Then
                        If Action <> OverrideMethods.cUndoOverride Then
                            FileHistoryRow.OrigFileAction = FileHistoryRow.FileAction
                        End If
                        FileHistoryRow.FileAction = CByte(ModifiedActionForParent)
                    End If
                End If
            End If

        End If
        ' An original equal to the current action means no override remains, so the original is
        ' cleared to NotUsed.
        If FileHistoryRow.OrigFileAction = FileHistoryRow.FileAction Then FileHistoryRow.OrigFileAction = SyncCommon.SyncActions.NotUsed

        ' Update parent DirAction to = SyncAction
        If FileHistoryRow.DirAction <> FileHistoryRow.FileAction Then
            ' The original DirAction is saved only once, while it is still NotUsed, so repeated
            ' calls keep the first value.
            If FileHistoryRow.OrigDirAction = SyncCommon.SyncActions.NotUsed Then FileHistoryRow.OrigDirAction = FileHistoryRow.DirAction
            ' A folder whose files differ in action shows FolderChangesFiles as its directory
            ' action.
            If FileHistoryRow.FileAction = SyncCommon.SyncActions.FolderChangesDetail Then FileHistoryRow.DirAction = SyncCommon.SyncActions.FolderChangesFiles
            ' If OverrideMethod = Undo and FileAction = OrigFileAction and OrigDirAction <> Nothing then set DirAction back to OrigDirAction
            If Action = OverrideMethods.cUndoOverride AndAlso FileHistoryRow.OrigFileAction = SyncCommon.SyncActions.NotUsed AndAlso FileHistoryRow.OrigDirAction <> SyncCommon.SyncActions.NotUsed Then
                FileHistoryRow.DirAction = FileHistoryRow.OrigDirAction
                FileHistoryRow.OrigDirAction = SyncCommon.SyncActions.NotUsed
            End If
        End If
        ' Same cleanup for the directory action: an original equal to the current value is not an
        ' override.
        If FileHistoryRow.DirAction = FileHistoryRow.OrigDirAction Then FileHistoryRow.OrigDirAction = SyncCommon.SyncActions.NotUsed

        ' The parent FileActions row is flagged Overridden while either original is kept, and the
        ' flag is cleared once both are NotUsed.
        If FileHistoryRow.OrigDirAction = SyncCommon.SyncActions.NotUsed And FileHistoryRow.OrigFileAction = SyncCommon.SyncActions.NotUsed Then
            FileHistoryRow.FileActionsRowParent.Flags = FileHistoryRow.FileActionsRowParent.Flags And Not CInt(FileActionFlags.Overridden)
        Else
            FileHistoryRow.FileActionsRowParent.Flags = FileHistoryRow.FileActionsRowParent.Flags Or CInt(FileActionFlags.Overridden)
        End If

        ' Saves this level's changes before moving up, so the next call's database counts and
        ' reads include this parent's new state.
        UpdateFileHistoryAndActions(FileHistoryRow)

        ' Climbs to the grandparent, passing this parent's final FileAction as the action to
        ' propagate.
        UpdateParentHistory(LastRelationId, Node.ParentNodeId, LastRootNumber, CType(FileHistoryRow.FileAction, SyncCommon.SyncActions), Action)

        cSPI.SPI_RoutinePop(hPop)

    End Sub

#Region "Icon Handling Procedures"

    ''' <summary>
    ''' Adds one override image for each IconIndexes value, in the ascending value order that
    ''' GetValues returns. ActionOverrideIconIndex stores the image count before the first one is
    ''' added, so the override block starts there. Calling this again would add a second block and
    ''' move that index.
    ''' </summary>
    Private Sub BuildOverrideIcons()

        Dim v As Integer

        ActionOverrideIconIndex = Icons16x16.Images.Count

        For Each v In System.Enum.GetValues(GetType(FSyncPreview.IconIndexes))
            Dim img As Image = OverrideIcon(Icons16x16.Images(v))

            Icons16x16.Images.Add(img)
        Next
    End Sub

    ''' <summary>
    ''' Turns the action code into a SyncActions value and uses GetIconIndex to pick the image from
    ''' the shared 16x16 list, taking folder and override state into account.
    ''' </summary>
    Public Function GetActionImage(ByRef actioncode As Integer, ByRef isfolder As Boolean, ByRef IsOverridden As Boolean) As Image

        Dim index As Integer = GetIconIndex(CType(actioncode, SyncCommon.SyncActions), isfolder, IsOverridden)

        Return Icons16x16.Images(index)

    End Function

#End Region

#Region "Toolbar Handling"

    ''' <summary>
    ''' Dispatches on the clicked tool's key. Keys such as Skip, Delete, File, Help, Override, View
    ''' and ActionsWarning do nothing here. The second argument to OverrideFiles is True for the
    ''' "some paths" and single-selection commands and False for "all paths" and for undo.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles menuAbout.ToolClick

        Dim hPop As Integer
        Dim msg As String

        Try
            ' The handle is pushed inside the Try and popped after it, so it is released whether
            ' or not a command throws.
            hPop = cSPI.SPI_RoutinePush("FSyncPreview.UltraToolbarsManager1_ToolClick", STACK_ONLY)

            Select Case e.Tool.Key
                Case "RunJob"
                    RunSynchronization()

                Case "Cancel"
                    Me.Close()

                Case "JobLog"
                    ' Opens the job log with a /X switch followed by this run's ExecId.
                    cSyncCommon.ShowJobLog(" /X" & CStr(ExecId))

                Case "Legend"
                    ' Only one legend window exists at a time: a new one is made only while
                    ' LegendForm is Nothing, and the Closed handler sets it back to Nothing.
                    If LegendForm Is Nothing Then
                        LegendForm = New FSPIPreviewLegend()
                        LegendForm.PreviewForm = Me
                        LegendForm.Show()
                    Else
                        LegendForm.BringToFront()
                    End If

                Case "DisplayColors"
                    ' The state button's Checked value sets DisplayColors, and refreshing with
                    ' FireInitializeRow lets every row apply or drop the colours again.
                    DisplayColors = DirectCast(e.Tool, StateButtonTool).Checked
                    Me.FileGrid.Rows.Refresh(RefreshRow.FireInitializeRow, True)

                Case "Copy"
                    OverrideFiles(OverrideMethods.cCopy, True)

                Case "Move"
                    OverrideFiles(OverrideMethods.cMove, True)

                Case "FromSomePaths"
                    ' The same tool key sits under more than one menu, so the owning menu decides
                    ' the method: the Delete menu deletes, and any other menu skips.
                    If e.Tool.OwningMenu.Key = "Delete" Then
                        OverrideFiles(OverrideMethods.cDelete, True)
                    Else
                        OverrideFiles(OverrideMethods.cSkip, True)
                    End If

                Case "FromAllPaths"
                    If e.Tool.OwningMenu.Key = "Delete" Then
                        OverrideFiles(OverrideMethods.cDelete, False)
                    Else
                        OverrideFiles(OverrideMethods.cSkip, False)
                    End If

                Case "Skip"

                Case "Delete"

                Case "File"

                Case "Help"

                Case "Override"

                Case "View"

                Case "Compare"
                    OverrideFiles(OverrideMethods.cCompare, True)

                Case "SelectVersion"
                    OverrideFiles(OverrideMethods.cArchiveVersion, True)

                Case "UndoOverride"
                    OverrideFiles(OverrideMethods.cUndoOverride, False)

                Case "HelpAbout"
                    Dim fab As FSPIAbout

                    If cSPI.AgentAppCode = SPICommonLib.SPICommon.AgentPgmIDs.Plus Then
                        msg = SPI_Msg(3994)
                    Else
                        msg = SPI_Msg(3415)
                    End If

                    fab = New FSPIAbout

                    fab.DisplayAbout(Me, cSPI.ProductName, msg, "1997-" & Year(Now).ToString, SPI_ProductVersion() & " (" & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart & ")", "", "", "")
                    fab.Dispose()
                    fab = Nothing

                Case "Contents"
                    Try
                        Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TableOfContents)
                    Catch ex As Exception
                        cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
                    End Try

                Case "ExpandAll"
                    ' The form is disabled and the wait cursor shown while every row expands, then
                    ' the status text is reset.
                    StatusBar.Panels("Status").Text = "Expanding all rows"
                    Enabled = False
                    Application.UseWaitCursor = True
                    FileGrid.Rows.ExpandAll(True)
                    Application.UseWaitCursor = False
                    Enabled = True
                    StatusBar.Panels("Status").Text = SPI_Msg(356)

                Case "CollapseAll"
                    FileGrid.Rows.CollapseAll(True)

                Case "ExpandSelected"
                    Dim r As UltraGridRow
                    For Each r In FileGrid.Selected.Rows
                        r.ExpandAll()
                    Next

                Case "ExpandActions"
                    Dim r As UltraGridRow
                    For Each r In FileGrid.Rows
                        ' Only rows in FileGrid.Rows whose Flags cell has the Subtree bit set are
                        ' expanded, with all their descendants.
                        If (CInt(r.Cells(FileGrid_Actions_Column_Flags).Value) And CInt(FileActionFlags.Subtree)) <> 0 Then
                            r.ExpandAll()
                        End If
                    Next

                Case "ActionsWarning"

                Case Else
                    ' An unrecognised key is only logged, not treated as an error.
                    cSPI.cSPILog.InsertMsg(String.Format("{0} was not recognized as a tool key. ", e.Tool.Key), True, True)

            End Select

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(hPop)

    End Sub

    ''' <summary>
    ''' Clearing the reference lets the Legend command create a new window next time.
    ''' </summary>
    Private Sub LegendForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles LegendForm.Closed
        LegendForm = Nothing
    End Sub

    ''' <summary>
    ''' Compares every pair of root paths once. It returns True when two paths from different
    ''' relations nest, meaning one matches the other followed by a backslash and anything. For
    ''' example, C:\Data under relation 1 and C:\Data\Sub under relation 2 give True. Identical
    ''' paths do not match that pattern, and an empty table gives False.
    ''' </summary>
    Private Function RelationsOverlap() As Boolean
        Dim i, j, iMax As Integer

        Dim hPop As Integer

        Try
            hPop = cSPI.SPI_RoutinePush("FSyncPreview.RelationsOverlap", STACK_ONLY)

            If cSyncDBAccess.Tables.RootPaths.Count Then
                ' Set to True first so that Exit Function on a match returns True; falling through
                ' the loops reaches the False below.
                RelationsOverlap = True

                iMax = cSyncDBAccess.Tables.RootPaths.Count - 1

                For i = 0 To iMax - 1
                    For j = i + 1 To iMax
                        If cSyncDBAccess.Tables.RootPaths(i).RelationId <> cSyncDBAccess.Tables.RootPaths(j).RelationId AndAlso (cSyncDBAccess.Tables.RootPaths(i).RootPath Like cSyncDBAccess.Tables.RootPaths(j).RootPath & "\*" OrElse cSyncDBAccess.Tables.RootPaths(j).RootPath Like cSyncDBAccess.Tables.RootPaths(i).RootPath & "\*") Then
                            Exit Function
                        End If
                    Next
                Next
            End If

            RelationsOverlap = False

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(hPop)
        End Try

    End Function

#End Region

#End Region

#Region "Form Events"

    ''' <summary>
    ''' FileGridSetReferences runs first because the band and column references used below come from
    ''' it. SubFolderCalc is hidden on the first tab and shown on others. Each visible column gets
    ''' FileGridItemComparer for sorting, and ArchiveVersion is shown only while RunningArchive is
    ''' set.
    ''' </summary>
    Private Sub FileGrid_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles FileGrid.InitializeLayout
        Dim hPop As Integer

        Try
            hPop = cSPI.SPI_RoutinePush("FSyncPreview.FileGrid_InitializeLayout", STACK_ONLY)

            Dim column As UltraGridColumn

            FileGridSetReferences()

            If Not TabControl.SelectedTab Is Nothing AndAlso TabControl.SelectedTab.Index = 0 Then
                FileGrid_Actions_Column_SubFolderCalc.Hidden = True
            Else
                FileGrid_Actions_Column_SubFolderCalc.Hidden = False
            End If

            For Each column In FileGrid_Actions_Band.Columns
                If Not column.Hidden Then
                    column.SortComparer = New FileGridItemComparer
                End If
            Next

            If Not RunningArchive Then
                FileGrid_Actions_Band.Columns("ArchiveVersion").Hidden = True
            Else
                FileGrid_Actions_Band.Columns("ArchiveVersion").Hidden = False
            End If

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try


        cSPI.SPI_RoutinePop(hPop)

    End Sub

#End Region

End Class
