Imports SyncDBLib.DBTables
Imports SPICommonLib.SPICommon
Imports SyncCommonLib.SyncCommon

Partial Friend Class FSyncPreview
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recursively applies one override to a file or folder row and to its history records (one
    ''' per root), then adjusts NumFiles, NumBytesToCopy, NumBytesToDelete and NumErrors. Source
    ''' is the root number whose record guides the action; 0 means there is none. A Destinations
    ''' entry of 0 means every history record of the file that is still skipped.
    ''' </summary>
    Private Sub OverrideFile(ByVal Action As OverrideMethods, ByVal FileActionsRow As FileActionsRow, ByVal Destinations() As Short, ByVal NumDestPaths As Integer, ByVal Source As Integer)

        Dim ParentPath As String
        Dim ChildFileName As String
        Dim ThisHistRec As FileHistoryRow = Nothing
        Dim NumChildFiles As Integer

        Dim IsFolder As Boolean
        Dim AllFilesSkipped As Boolean
        Dim ArchiveSource As Boolean

        Dim FileSize As Long
        Dim NodeRow As NodesRow
        Dim FileIndex As Integer
        Dim CollectionReference As Integer
        Dim UpdateIncoming As Boolean
        Dim IsTree As Boolean
        Dim ChildNode As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim FileActionsView As DataView
        Dim NodesView As DataView
        Const RoutineName As String = "FSyncPreview.OverrideFile"
        Dim CurrentRoutine As Integer

        ' Every push needs the pop at the end; the GoTo exits below jump to LOverrideFileEnd
        ' so that they still reach it.
        CurrentRoutine = cSPI.SPI_RoutinePush(RoutineName, STACK_ONLY)

        'Get the source file, destination file, and action of the incoming file
        IsFolder = Not ((FileActionsRow.Flags And FileActionsFlag.cIsAdsZeroBit) = 0)
        ChildFileName = FileActionsRow.FileName

        'Let's get the folder name relative to the root node.  This will strip off the description and "(Root)" that is used for root nodes in the treeview.
        ChildNode = FolderTree.GetNodeByKey(FileActionsRow.NodeId & "," & FileActionsRow.RelationId)

        ' This check runs before OverrideNesting is raised, so the throw leaves the nesting
        ' count unchanged.
        If Not ChildNode Is Nothing Then
            'Let's find which tree node and file is being overridden.  The path and filename in Results and CollectResults
            'must match the path and filename in the treeview, and we didn't know what the path was back when the collection
            'was run.  So now we have to use the treeview to determine what it is.
            ParentPath = cSPI.SPI_BackslashAtEnd(Mid(ChildNode.FullPath, 1 + ChildNode.RootNode.Text.Length), "\")
        Else
            'This file's node was deleted from the tree.  So, the path doesn't matter anymore, since we won't be syncing it this time.
            Throw (New Exception(SPI_Msg(3576)))
        End If

        ' Nesting depth 1 is the row the user picked and deeper levels are children reached by
        ' recursion. Every exit after this line must pass LOverrideFileEnd, which undoes the
        ' increment.
        OverrideNesting += 1

        'Let's mark the files on the destination for sync
        Dim DestString As String
        DestString = ","
        For FileIndex = 0 To NumDestPaths - 1
            DestString = DestString & CStr(Destinations(CollectionReference)) & ","
        Next

        cSPI.cSPILog.InsertMsg("Overriding '" & ParentPath & ChildFileName & "' with Action=" & [Action].ToString, True, True)

        If IsFolder Then
            ' Only nested folders prompt; the children of the folder the user picked always
            ' take Action.
            If OverrideNesting > 1 Then
                'We are within a subdirectory, so let's ask the user if they want to resolve this subdirectory.
                UpdateIncoming = AskAboutSubdirectories(Action, ParentPath, ChildFileName)
            Else
                'We are within the first level, so process any subdirectories
                UpdateIncoming = True
            End If
            ' ChildNode cannot be Nothing here, because a missing node throws above.
            ChildNode.Expanded = True

            'Let's find the node that corresponds to this file action, so we can process its children
            NodesView = cSyncDBAccess.Tables.Nodes.DefaultView()
            ' Apostrophes are doubled for the RowFilter literal. Folder nodes are matched with
            ' a trailing backslash on their name.
            NodesView.RowFilter = "NodeName = '" & Replace(FileActionsRow.FileName, "'", "''") & "\' AND ParentNodeId = " & FileActionsRow.NodeId
            If NodesView.Count <> 0 Then
                NodeRow = CType(NodesView.Item(0).Row, NodesRow)
                ' Loads the child rows into the FileActions table, which the view below reads.
                Call FillFileActions(FileActionsRow.RelationId.ToString, NodeRow.NodeId.ToString, Nothing, True)
                FileActionsView = New DataView(cSyncDBAccess.Tables.FileActions())

                FileActionsView.RowFilter = "RelationId = '" & NodeRow.RelationId & "' AND NodeId = '" & NodeRow.NodeId & "'"

                ' Sorting by FileId makes the children process in a fixed order.
                FileActionsView.Sort = "FileId"

                NumChildFiles = 0
                For Each FileActionRowView As DataRowView In FileActionsView
                    Dim FileActionRow As FileActionsRow = CType(FileActionRowView.Row, FileActionsRow)
                    IsTree = Not ((FileActionRow.Flags And FileActionsFlag.cIsAdsZeroBit) = 0)

                    'Now, let's read the history records for each file.  This will put the history in the HistView collection
                    'so we can easily process the file history of the child nodes in the file action loop.
                    Call FillFileHistory(FileActionsRow.RelationId.ToString, vbNullString, vbNullString, vbNullString, True, FileActionRow.FileId)

                    ' Declined children still recurse with cIgnoreOverride so their
                    ' destination actions are reset as well.
                    If UpdateIncoming Then
                        OverrideFile(Action, FileActionRow, Destinations, NumDestPaths, Source)
                    Else
                        'We don't need to override this file, so just modify its history record so it doesn't get archived/saved/synced.
                        OverrideFile(OverrideMethods.cIgnoreOverride, FileActionRow, Destinations, NumDestPaths, Source)
                    End If
                Next
            End If
        End If
        Try
            'Let's modify the DirAction and FileAction so that all the files on the destination are modified
            Dim ThisHistArray() As FileHistoryRow
            Dim AnyModified As Boolean
            Dim SourceHistRec As FileHistoryRow
            Dim Dest As System.Int16
            Dim CurrFileAction As SyncActions
            Dim CurrDirAction As SyncActions
            Dim ErrorResolved As Boolean
            Dim AnyCopies As Boolean
            Dim NumCopies As Integer
            Dim ColnByteCount As Long
            Dim ColnBytesCounted As Long
            Dim BytesCounted As Long
            Dim ColnFileCount As Integer
            Dim ColnDone As Boolean

            AnyCopies = False

            'First, let's start with a clean slate
            ThisHistArray = FileActionsRow.GetFileHistoryRows()
            ' Clean slate: every record is set to skip. Orig* is stored only while it is
            ' cNone, so repeated overrides keep the very first planned action, which undo
            ' restores.
            For Each ThisHistRec In ThisHistArray
                If FileActionsRow.Method = SyncMethods.cSyncKeepFilesInSync Then
                    ' AnyCopies notes an error record under keep-in-sync, so the error counter
                    ' is rechecked at the end.
                    If (ThisHistRec.FileAction = SyncActions.cError) OrElse (Action = OverrideMethods.cUndoOverride AndAlso ThisHistRec.OrigFileAction = SyncActions.cError) Then
                        AnyCopies = True
                    End If
                End If
                If IsFolder Then
                    If ThisHistRec.OrigDirAction = SyncActions.cNone Then ThisHistRec.OrigDirAction = ThisHistRec.DirAction
                    ThisHistRec.DirAction = SyncActions.cSkipFile
                End If

                If ThisHistRec.OrigFileAction = SyncActions.cNone Then ThisHistRec.OrigFileAction = ThisHistRec.FileAction
                ThisHistRec.FileAction = SyncActions.cSkipFile
            Next

            'Now, let's take care of the source
            AnyModified = False
            ColnDone = False
            NumCopies = 0
            FileSize = 0
            SourceHistRec = Nothing

            'If we are overriding a version, let's find the version selected by the user
            If Source <> 0 AndAlso Action <> OverrideMethods.cIgnoreOverride Then
                SourceHistRec = cSyncDBAccess.Tables.FileHistory.FindByRelationIdFileIdRootNumber(FileActionsRow.RelationId, FileActionsRow.FileId, Source)

                If SourceHistRec Is Nothing Then
                    ' CancelOverrides is a form field. It is set back to False only after the
                    ' version dialog closes with OK. While it is True, later calls skip the
                    ' destination and counter updates.
                    CancelOverrides = True
                    cSPI.SPI_DebugNotify(SPI_Msg(3577) & FileActionsRow.RelationId & ", FileId=" & FileActionsRow.FileId & ", RootNumber=" & Source, MsgBoxStyle.Critical, True)
                Else
                    'There is possibly a version that was selected by the user. 
                    'Let's store the NewCreateDate, NewAlterDate, FileSize, NewAttr, and Version from the frmVersion form into the fields above
                    'so that we can then update the history record accordingly.
                    If Action = OverrideMethods.cArchiveVersion Then
                        ' NewVersion starts as the current archive version and the dialog may
                        ' change the New* fields through CPreview. A 0 afterwards means no
                        ' version was picked.
                        NewVersion = FileActionsRow.ArchiveVersion
                        frmVersion = New FSelectVersion(ParentPath + ChildFileName)
                        frmVersion.CPreview = Me
                        Call SendrecRequestVersions(FileActionsRow.RelationId, Source, ParentPath + ChildFileName)
                        If frmVersion.ShowDialog() = DialogResult.Cancel Then
                            CancelOverrides = True
                        Else
                            CancelOverrides = False
                        End If
                        frmVersion.Dispose()
                        frmVersion = Nothing
                        ' These exits leave this row's records as the clean slate set them,
                        ' all skipped.
                        If CancelOverrides = True Then GoTo LOverrideFileEnd
                        If NewVersion = 0 Then GoTo LOverrideFileEnd
                        ArchiveSource = True
                        SourceHistRec.AlterDate = NewAlterDate
                        SourceHistRec.CreateDate = NewCreateDate
                        SourceHistRec.Attributes = NewAttr
                        SourceHistRec.FileSize = NewFileSize
                        SourceHistRec.FileActionsRowParent.ArchiveVersion = NewVersion
                    Else
                        'Let's determine if any (other than the root path) file needs to be archived
                        ArchiveSource = Not ((SourceHistRec.RootPathsRowParent.RelationRootsRow.Flags And RelationRootsFlag.cArchive_RootBit) = 0)
                    End If

                    'OK, we've found the historical record in the Update Destinations that has the action we want to use as a guide (i.e. CopyAction or DeleteAction).
                    If ArchiveSource = False And SourceHistRec.AlterDate = 0 Then
                        'Source doesn't exist! So, all other files should be skipped since "Update Incoming" has no files.
                        Call SetNewAction(SourceHistRec, SyncActions.cSkipFile, IsFolder)
                        AllFilesSkipped = True
                    Else
                        'Source file exists, or the source is archived.  So, perform the necessary "Update Destination" action to the rest of the files
                        If Action = OverrideMethods.cMove Then
                            Call SetNewAction(SourceHistRec, SyncActions.cMove, IsFolder)
                        Else
                            If ArchiveSource = True Then
                                Call SetNewAction(SourceHistRec, SyncActions.cArchive, IsFolder)
                            Else
                                Call SetNewAction(SourceHistRec, SyncActions.cCopy, IsFolder)
                            End If
                        End If
                    End If
                End If
            End If

            ' AllFilesSkipped is set when the source is absent, when a destination is
            ' excluded, or when a destination record is missing.
            If CancelOverrides = False And AllFilesSkipped = False Then

                For Each Dest In Destinations
                    ' The source record already got its own action above, so it is no longer
                    ' cSkipFile and is left alone here.
                    If Dest = 0 Then
                        'Let's change any files that are currently skipped
                        For Each ThisHistRec In ThisHistArray
                            If ThisHistRec.FileAction = SyncActions.cSkipFile Then
                                ' SourceExists is True only when a source record was found and
                                ' its AlterDate is nonzero.
                                Call UpdateDestinationFileAction(ThisHistRec, Action, ArchiveSource, IsFolder, AllFilesSkipped, ((Not SourceHistRec Is Nothing) AndAlso (SourceHistRec.AlterDate <> 0)))
                            End If
                            ' UpdateDestinationFileAction sets AllFilesSkipped through its
                            ' ByRef parameter when a destination is excluded.
                            If AllFilesSkipped = True Then Exit For
                        Next
                    Else
                        ThisHistRec = cSyncDBAccess.Tables.FileHistory.FindByRelationIdFileIdRootNumber(FileActionsRow.RelationId, FileActionsRow.FileId, Dest)
                        If Not ThisHistRec Is Nothing Then
                            Call UpdateDestinationFileAction(ThisHistRec, Action, ArchiveSource, IsFolder, AllFilesSkipped, ((Not SourceHistRec Is Nothing) AndAlso (SourceHistRec.AlterDate <> 0)))
                        Else
                            AllFilesSkipped = True
                            cSPI.SPI_DebugNotify(SPI_Msg(3579) & FileActionsRow.RelationId & ", FileId=" & FileActionsRow.FileId & ", RootNumber=" & Source, MsgBoxStyle.Critical, True)
                        End If
                    End If
                    If AllFilesSkipped = True Then Exit For
                Next
            End If

            'Now, if a file on a destination has since been modified and cannot be overridden, let's skip the entire file.
            If AllFilesSkipped = True Then
                'Let's skip any files that need to be overridden
                For Each ThisHistRec In ThisHistArray
                    Call SetNewAction(ThisHistRec, SyncActions.cSkipFile, IsFolder)
                Next
            End If

            'Update the DirOrig or FileOrig depending on the row's state
            If CancelOverrides = False Then
                For Each ThisHistRec In ThisHistArray
                    ' Counters first remove the contribution of the record's Original row
                    ' version, then add that of its current action. Only Modified rows count,
                    ' because unchanged rows keep their totals.
                    If IsFolder = False And ThisHistRec.RowState = DataRowState.Modified Then
                        'if this historical record has already been modified, let's adjust the byte count
                        ColnDone = False
                        Select Case CType(ThisHistRec("FileAction", DataRowVersion.Original), Byte)
                            Case SyncActions.cCopy, SyncActions.cArchive
                                ColnByteCount = CLng(ThisHistRec.FileSize)
                            Case SyncActions.cMove
                                NumBytesToDelete -= CLng(ThisHistRec.FileSize)
                            Case SyncActions.cSyncFileToNewer, SyncActions.cSyncFileToOlder, SyncActions.cArchiveCopy
                                ColnFileCount += 1
                                ColnDone = True
                            Case SyncActions.cSkipDelete
                                ColnDone = True
                            Case SyncActions.cDelete
                                NumBytesToDelete -= CLng(ThisHistRec.FileSize)
                                ColnDone = True
                            Case SyncActions.cSkipCopy, SyncActions.cSkipArchive
                                ColnDone = True
                            Case SyncActions.cLinkToFileInDestDir, SyncActions.cLinkToFileInArchiveDir
                                ColnDone = True
                        End Select
                        ' NumFiles counts records with a real destination action, so each one
                        ' is removed here and added back below if it still has one.
                        If ColnDone Then NumFiles -= 1
                        NumBytesToCopy -= ColnByteCount * ColnFileCount - ColnBytesCounted
                        ColnBytesCounted = ColnByteCount * ColnFileCount

                        'Now, let's count the record's current action
                        If ThisHistRec.FileAction = SyncActions.cNone Then
                            CurrFileAction = CType(ThisHistRec.OrigFileAction, SyncActions)
                        Else
                            CurrFileAction = CType(ThisHistRec.FileAction, SyncActions)
                        End If
                        Select Case CurrFileAction
                            Case SyncActions.cCopy, SyncActions.cArchive
                                FileSize = CLng(ThisHistRec.FileSize)
                            Case SyncActions.cMove
                                NumBytesToDelete += CLng(ThisHistRec.FileSize)
                            Case SyncActions.cSyncFileToNewer, SyncActions.cSyncFileToOlder, SyncActions.cArchiveCopy
                                NumCopies += 1
                                NumFiles += 1
                                AnyModified = True
                            Case SyncActions.cSkipDelete
                                NumFiles += 1
                                AnyModified = True
                            Case SyncActions.cDelete
                                NumBytesToDelete += CLng(ThisHistRec.FileSize)
                                NumFiles += 1
                                AnyModified = True
                            Case SyncActions.cSkipCopy, SyncActions.cSkipArchive
                                NumFiles += 1
                                AnyModified = True
                            Case SyncActions.cLinkToFileInDestDir, SyncActions.cLinkToFileInArchiveDir
                                NumFiles += 1
                                AnyModified = True
                            Case SyncActions.cError
                                If ThisHistRec.FileActionsRowParent.Method = SyncMethods.cSyncKeepFilesInSync AndAlso (ThisHistRec.Flags And 6) <> 0 Then
                                    AnyModified = True
                                End If
                        End Select
                        ' FileSize comes from a copy or archive record and NumCopies counts
                        ' the sync records of the same file. Both are running values within
                        ' this file's loop, so only what their product grew since the last
                        ' record is added (as above for the original actions).
                        NumBytesToCopy += FileSize * NumCopies - BytesCounted
                        BytesCounted = FileSize * NumCopies
                    ElseIf IsFolder = True And ThisHistRec.RowState = DataRowState.Modified Then
                        'if this historical record has been modified, let's check whether the folder still has an action
                        If ThisHistRec.DirAction = SyncActions.cNone Then
                            CurrDirAction = CType(ThisHistRec.OrigDirAction, SyncActions)
                        Else
                            CurrDirAction = CType(ThisHistRec.DirAction, SyncActions)
                        End If
                        Select Case CurrDirAction
                            Case SyncActions.cSyncFileToNewer, SyncActions.cSyncFileToOlder, SyncActions.cArchiveCopy, SyncActions.cLinkToFileInDestDir, SyncActions.cLinkToFileInArchiveDir
                                AnyModified = True
                            Case SyncActions.cDelete
                                AnyModified = True
                            Case SyncActions.cSkipCopy
                                AnyModified = True
                            Case SyncActions.cSkipArchive
                                AnyModified = True
                            Case SyncActions.cSkipDelete
                                AnyModified = True
                        End Select
                    End If
                    If AllFilesSkipped = False Then
                        ' On archive roots, the file and folder actions are translated through
                        ' ArchiveAction; the second argument marks the folder action.
                        If (ThisHistRec.RootPathsRowParent.Flags And RootPathFlag.cIsArchive) <> 0 Then
                            ThisHistRec.FileAction = ArchiveAction(CType(ThisHistRec.FileAction, SyncActions), False)
                            ThisHistRec.DirAction = ArchiveAction(CType(ThisHistRec.DirAction, SyncActions), True)
                        End If

                        'if a history record's dir action or file action is no longer OrigDirAction or OrigFileAction (respectively)
                        If ThisHistRec.DirAction = ThisHistRec.OrigDirAction Then
                            ThisHistRec.OrigDirAction = SyncActions.cNone
                        End If
                        If ThisHistRec.FileAction = ThisHistRec.OrigFileAction Then
                            ThisHistRec.OrigFileAction = SyncActions.cNone
                        End If

                        ' cNoFileAction is stored as cSkipFile after an override.
                        If ThisHistRec.FileAction = SyncActions.cNoFileAction Then
                            ThisHistRec.FileAction = SyncActions.cSkipFile
                        End If

                        'if a history record's UserAction is UndoOverride, then let's delete the OrigFileAction
                        If Action = OverrideMethods.cUndoOverride Then
                            ThisHistRec.OrigFileAction = SyncActions.cNone
                        End If
                    End If
                Next

                'Update the file actions record with whether any files have been updated or not
                If AnyModified Then
                    ' Every record in ThisHistArray belongs to FileActionsRow, so the last
                    ' record's parent is that row.
                    ThisHistRec.FileActionsRowParent.Flags = ThisHistRec.FileActionsRowParent.Flags Or FileActionsFlag.cModified
                Else
                    ThisHistRec.FileActionsRowParent.Flags = ThisHistRec.FileActionsRowParent.Flags And Not FileActionsFlag.cModified
                End If
            End If

            'if the action is UndoOverride, let's set FileAction (bit flag) to No again
            If Action = OverrideMethods.cUndoOverride Then
                FileActionsRow.Flags = FileActionsRow.Flags And Not FileActionsFlag.cOverridden
            Else
                FileActionsRow.Flags = FileActionsRow.Flags Or FileActionsFlag.cOverridden
            End If

            'let's reset the errors count
            If AnyCopies Then
                ErrorResolved = True
                For Each ThisHistRec In FileActionsRow.GetFileHistoryRows()
                    If ThisHistRec.FileAction = SyncActions.cError Then
                        ErrorResolved = False
                    End If
                Next
                If ErrorResolved Then
                    NumErrors -= 1
                ElseIf Action = OverrideMethods.cUndoOverride Then
                    NumErrors += 1
                End If
            End If
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, SPI_Msg(3580), MsgBoxStyle.Critical)
        End Try
LOverrideFileEnd:
        OverrideNesting -= 1

        cSPI.SPI_RoutinePop(CurrentRoutine)
    End Sub

    ''' <summary>
    ''' Maps the override method to one destination record's action. An AlterDate of 0 means the
    ''' file is absent on that destination. Setting AbortThisFile makes the caller skip the
    ''' whole file.
    ''' </summary>
    Private Sub UpdateDestinationFileAction(ByVal FileHistoryRow As FileHistoryRow, ByVal OverrideMethod As OverrideMethods, ByVal ArchiveSource As Boolean, ByVal IsFolder As Boolean, ByRef AbortThisFile As Boolean, ByVal SourceExists As Boolean)
        Const RoutineName As String = "FSyncPreview.UpdateDestinationFileAction"
        Dim CurrentRoutine As Integer

        Try
            CurrentRoutine = cSPI.SPI_RoutinePush(RoutineName, STACK_ONLY)
            ' When the program is terminating, the form closes and the record is left as it
            ' is.
            If cSPI.SPI_TerminateProgram Then Close() : Exit Try

            Select Case OverrideMethod
                Case OverrideMethods.cUndoOverride
                    If IsFolder Then
                        If FileHistoryRow.OrigDirAction <> SyncActions.cNone Then
                            FileHistoryRow.DirAction = FileHistoryRow.OrigDirAction
                            FileHistoryRow.OrigDirAction = SyncActions.cNone
                        End If
                    Else
                        If FileHistoryRow.OrigFileAction <> SyncActions.cNone Then Call SetNewAction(FileHistoryRow, FileHistoryRow.OrigFileAction, IsFolder)
                    End If

                Case OverrideMethods.cSkip
                    Call SetNewAction(FileHistoryRow, SyncActions.cSkipFile, IsFolder)

                Case OverrideMethods.cCopy, OverrideMethods.cMove, OverrideMethods.cArchiveVersion
                    ' An excluded destination cannot take a copy, so the whole file is aborted
                    ' instead of only this destination.
                    If FileHistoryRow.FileAction = SyncActions.cExcludeFile Then
                        'Abort the file!
                        AbortThisFile = True
                        Call SetNewAction(FileHistoryRow, SyncActions.cSkipFile, IsFolder)
                        Exit Try
                    End If

                    If ((FileHistoryRow.RootPathsRowParent.Flags And RootPathFlag.cIsArchive) <> 0) Then
                        If IsFolder Then
                            If SourceExists Then
                                Call SetNewAction(FileHistoryRow, SyncActions.cLinkToFileInArchiveDir, IsFolder)
                            Else
                                Call SetNewAction(FileHistoryRow, SyncActions.cLinkToFileInDestDir, IsFolder)
                            End If
                        Else
                            If SourceExists Then
                                Call SetNewAction(FileHistoryRow, SyncActions.cSyncFileToNewer, IsFolder)
                            Else
                                Call SetNewAction(FileHistoryRow, SyncActions.cSkipDelete, IsFolder)
                            End If
                        End If
                    Else
                        ' The source is archived and not live, so existing destination copies
                        ' are deleted and absent ones need nothing.
                        If ArchiveSource = True AndAlso SourceExists = False Then
                            If FileHistoryRow.AlterDate <> 0 Then
                                Call SetNewAction(FileHistoryRow, SyncActions.cDelete, IsFolder)
                            Else
                                'The directory doesn't exist in the archive dir and we don't want to create a copy of the archive,
                                'so there is nothing to do.
                            End If
                        ElseIf FileHistoryRow.AlterDate = 0 Then
                            ' Absent destinations get cSyncFileToNewer; existing ones get
                            ' cSyncFileToOlder.
                            Call SetNewAction(FileHistoryRow, SyncActions.cSyncFileToNewer, IsFolder)
                        Else
                            Call SetNewAction(FileHistoryRow, SyncActions.cSyncFileToOlder, IsFolder)
                        End If
                    End If

                Case OverrideMethods.cCompare
                    If FileHistoryRow.FileAction = SyncActions.cExcludeFile Then
                        'Abort the file!
                        AbortThisFile = True
                        Call SetNewAction(FileHistoryRow, SyncActions.cSkipFile, IsFolder)
                        Exit Try
                    End If

                    If FileHistoryRow.AlterDate = 0 Then
                        'Since the file brought into the preview screen did exist at that time, and now the file doesn't exist, we
                        'cannot compare the files, so set to skip instead
                        Call SetNewAction(FileHistoryRow, SyncActions.cSkipFile, IsFolder)
                    Else
                        'Since the file exists, let's compare it.
                        Call SetNewAction(FileHistoryRow, SyncActions.cOverrideCompare, IsFolder)
                    End If

                Case OverrideMethods.cDelete
                    If ((FileHistoryRow.RootPathsRowParent.Flags And RootPathFlag.cIsArchive) <> 0) Then
                        If IsFolder Then
                            Call SetNewAction(FileHistoryRow, SyncActions.cLinkToFileInDestDir, IsFolder)
                        Else
                            Call SetNewAction(FileHistoryRow, SyncActions.cSkipDelete, IsFolder)
                        End If
                    Else
                        If FileHistoryRow.AlterDate = 0 Then
                            Call SetNewAction(FileHistoryRow, SyncActions.cSkipFile, IsFolder)
                        Else
                            Call SetNewAction(FileHistoryRow, SyncActions.cDelete, IsFolder)
                        End If
                    End If

                Case OverrideMethods.cIgnoreOverride
                    ' cNone makes the counting in OverrideFile fall back to the record's
                    ' original action.
                    Call SetNewAction(FileHistoryRow, SyncActions.cNone, IsFolder)

            End Select
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CurrentRoutine)
    End Sub

    ''' <summary>
    ''' SubMethod is a form field, so the subfolder choice is made once and reused by every
    ''' nested folder. Returns True only for ProcessAll or a Yes answer. Cancel switches to
    ''' DontProcess, which suppresses further prompts. No affects only this folder.
    ''' </summary>
    Private Function AskAboutSubdirectories(ByRef Action As OverrideMethods, ByRef CurrDir As String, ByRef CurrFile As String) As Boolean
        Dim Answer As Integer

        Const RoutineName As String = "FSyncPreview.AskAboutSubdirectories"
        Dim CurrentRoutine As Integer

        Try
            CurrentRoutine = cSPI.SPI_RoutinePush(RoutineName, STACK_ONLY)

            ' Delete never shows the dialog, because the subfolders are processed anyway.
            If SubMethod = SubFolderMethods.cSubMethodUnknown Then
                Select Case Action
                    Case OverrideMethods.cDelete
                        'if this user's delete request, then let's just automatically process the sub-dirs' files as the user will see the subdirs as well, making this dialog superfluous and redundant
                        SubMethod = SubFolderMethods.cSubMethodProcessAll
                    Case Else
                        Dim frmSubfolders As New FSPISubfolders
                        SubMethod = frmSubfolders.GetResponse(Me, Action)
                        If frmSubfolders.Cancel Then SubMethod = SubFolderMethods.cSubMethodDontProcess
                        frmSubfolders.Dispose()
                        frmSubfolders = Nothing
                End Select
            End If

            Select Case SubMethod
                Case SubFolderMethods.cSubMethodProcessAll
                    AskAboutSubdirectories = True
                Case SubFolderMethods.cSubMethodAskUser
                    Select Case Action
                        Case OverrideMethods.cSkip
                            Answer = CInt(cSPI.SPIMsgBox(SPI_Msg(1714, CurrDir, CurrFile), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, SPI_Msg(1715), MsgBoxResult.Cancel))
                        Case OverrideMethods.cUndoOverride
                            Answer = CInt(cSPI.SPIMsgBox(SPI_Msg(1716, CurrDir, CurrFile), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, SPI_Msg(1715), MsgBoxResult.Cancel))
                        Case OverrideMethods.cCompare
                            Answer = CInt(cSPI.SPIMsgBox(SPI_Msg(2194) & vbCrLf & vbCrLf & CurrDir & CurrFile, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, SPI_Msg(1715), MsgBoxResult.Cancel))
                        Case Else
                            Answer = CInt(cSPI.SPIMsgBox(SPI_Msg(1717, CurrDir, CurrFile), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, SPI_Msg(1715), MsgBoxResult.Cancel))
                    End Select
                    If Answer = MsgBoxResult.Cancel Then SubMethod = SubFolderMethods.cSubMethodDontProcess
                    AskAboutSubdirectories = (Answer = MsgBoxResult.Yes)
                Case Else
                    AskAboutSubdirectories = False
            End Select

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CurrentRoutine)
    End Function

    ''' <summary>
    ''' Sets a record's action and saves the first original before changing it. When the action
    ''' is already NewAction, nothing is saved, so Orig* stays cNone. For folders, both actions
    ''' change only when the file action is no-action, skip or equal to NewAction. Otherwise
    ''' only DirAction becomes skip and the file action is kept.
    ''' </summary>
    Private Sub SetNewAction(ByRef HistRec As FileHistoryRow, ByVal NewAction As SyncActions, ByRef IsDir As Boolean)

        If IsDir Then
            If HistRec.DirAction = CByte(NewAction) Then
                'There is nothing to do as there are no changes
            ElseIf HistRec.FileAction = SyncActions.cNoFileAction OrElse HistRec.FileAction = SyncActions.cSkipFile OrElse CByte(NewAction) = HistRec.FileAction Then
                If HistRec.OrigDirAction = SyncActions.cNone Then HistRec.OrigDirAction = HistRec.DirAction
                HistRec.DirAction = CByte(NewAction)

                If HistRec.OrigFileAction = SyncActions.cNone Then HistRec.OrigFileAction = HistRec.FileAction
                HistRec.FileAction = CByte(NewAction)
            Else
                If HistRec.OrigDirAction = SyncActions.cNone Then HistRec.OrigDirAction = HistRec.DirAction
                HistRec.DirAction = SyncActions.cSkipFile
            End If
        Else
            If HistRec.FileAction = CByte(NewAction) Then
                'There is nothing to do as there are no changes
            Else
                If HistRec.OrigFileAction = SyncActions.cNone Then HistRec.OrigFileAction = HistRec.FileAction
                HistRec.FileAction = CByte(NewAction)
            End If
        End If
    End Sub
End Class
