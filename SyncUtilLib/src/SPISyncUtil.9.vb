' Copies job statistics and per-relation node rows from an older database, reached through either
' a SqlClient or an OleDb connection, into the typed tables of cSyncDBAccess, adapting the columns
' read to the UpgradeFrom level. Both routines follow the same pattern: open a data reader,
' resolve column ordinals once, build typed rows, flush them through the data adapters in batches
' of 200 and clear the in-memory table so memory stays bounded. CopyRelationTables also hands each
' relation to CopyHistoryByNodes or CopyHistory and cleans up FileHistory afterwards. Each routine
' pushes a routine marker on entry and pops it in Finally, so the push and pop stay paired even
' when an exception is rethrown.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports SyncDBLib


Partial Public Class SPISyncUtil
    Implements IDisposable

    ' ****************************************************************************
    '
    ' Copy tables from the SPI6 database
    '
    ' ****************************************************************************

    Private RecCount As Integer

    ''' <summary>
    ''' Reads every JobStatistics row from the old database into the new table. UpgradeFrom controls
    ''' the mapping: below 60 the six per-file columns are not read and get fixed defaults, and
    ''' below 50 Duration is read as a DateTime and converted with SPI_DBDuration.
    ''' </summary>
    Private Sub CopyJobStatisticsTable(Optional ByRef UpgradeFrom As Integer = 60)

        Dim me_rtn As Integer

        Dim EventNum As Integer
        Dim ExecId As Integer
        Dim RelationId As Integer
        Dim ScheduleId As Integer
        Dim StartTime As Integer
        Dim CompletionTime As Integer
        Dim BytesCopied As Integer
        Dim BytesDeleted As Integer
        Dim BytesTransmitted As Integer
        Dim DeltaEfficiency As Integer
        Dim FilesAdded As Integer
        Dim FilesAltered As Integer
        Dim FilesRemoved As Integer
        Dim FilesScanned As Integer
        Dim NumErrors As Integer
        Dim NumExceptions As Integer
        Dim Server As Integer
        Dim UserId As Integer
        Dim Flags As Integer
        Dim Duration As Integer
        Dim FoldersAdded As Integer
        Dim FoldersAltered As Integer
        Dim FoldersRemoved As Integer
        Dim FoldersScanned As Integer
        Dim FilesReplaced As Integer
        Dim FileName As Integer
        Dim IsSource As Integer
        Dim RootNum As Integer
        Dim Subfolder As Integer
        Dim UsedDeltas As Integer
        Dim FileAction As Integer
        Dim SourceBytes As Integer
        Dim SourceBytesForDelta As Integer
        Dim LocalDeltaBytes As Integer

        Dim JobStatisticsRow As DBTables.JobStatisticsRow
        Dim JobStatisticsReader As Common.DbDataReader = Nothing
        Try
            ' Paired with the SPI_RoutinePop in Finally, so the routine marker is removed on every
            ' exit path.
            me_rtn = cSPI.SPI_RoutinePush("SPISyncUtil.CopyJobStatisticsTable", -2)

            WelcomeForm.WelcomeMsg.Text = SPI_Msg(3269)

            Copy_ResetCounter()

            ' Clearing before DataAdapterInit keeps leftover rows from an earlier use of the table
            ' from being written with this batch.
            cSyncDBAccess.Tables.JobStatistics.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.JobStatistics, True, False, "")

            Copy_ResetCounter()

            Dim sql As String = "SELECT * from JobStatistics"

            ' The old database's provider picks the command type; both branches yield a
            ' DbDataReader, so the loop below is provider-neutral.
            If cOldAdoNet.IsSqlServer Then
                Dim SqlCommand As New SqlClient.SqlCommand(sql, OldDB_SQLConnection)
                JobStatisticsReader = SqlCommand.ExecuteReader
            Else
                Dim cmd As New OleDb.OleDbCommand(sql, OldDB_OleConnection)
                JobStatisticsReader = cmd.ExecuteReader
            End If

            With JobStatisticsReader
                ' Ordinals are resolved once, outside the loop. GetOrdinal throws when a column is
                ' absent, which is why the per-file columns are only looked up when UpgradeFrom is
                ' 60 or more.
                ExecId = .GetOrdinal("ExecId")
                EventNum = .GetOrdinal("EventNum")
                RelationId = .GetOrdinal("RelationId")
                ScheduleId = .GetOrdinal("ScheduleId")
                StartTime = .GetOrdinal("StartTime")
                CompletionTime = .GetOrdinal("CompletionTime")
                BytesCopied = .GetOrdinal("BytesCopied")
                BytesDeleted = .GetOrdinal("BytesDeleted")
                BytesTransmitted = .GetOrdinal("BytesTransmitted")
                SourceBytes = .GetOrdinal("SourceBytes")
                SourceBytesForDelta = .GetOrdinal("SourceBytesForDelta")
                LocalDeltaBytes = .GetOrdinal("LocalDeltaBytes")
                DeltaEfficiency = .GetOrdinal("DeltaEfficiency")

                FoldersAdded = .GetOrdinal("FoldersAdded")
                FoldersAltered = .GetOrdinal("FoldersAltered")
                FoldersRemoved = .GetOrdinal("FoldersRemoved")
                FoldersScanned = .GetOrdinal("FoldersScanned")

                FilesAdded = .GetOrdinal("FilesAdded")
                FilesReplaced = .GetOrdinal("FilesReplaced")
                FilesAltered = .GetOrdinal("FilesAltered")
                FilesRemoved = .GetOrdinal("FilesRemoved")
                FilesScanned = .GetOrdinal("FilesScanned")

                NumErrors = .GetOrdinal("NumErrors")
                NumExceptions = .GetOrdinal("NumExceptions")
                Server = .GetOrdinal("Server")
                UserId = .GetOrdinal("UserId")
                Flags = .GetOrdinal("Flags")
                Duration = .GetOrdinal("Duration")
                If UpgradeFrom >= 60 Then
                    RootNum = .GetOrdinal("RootNum")
                    Subfolder = .GetOrdinal("Subfolder")
                    FileName = .GetOrdinal("FileName")
                    IsSource = .GetOrdinal("IsSource")
                    UsedDeltas = .GetOrdinal("UsedDeltas")
                    FileAction = .GetOrdinal("FileAction")
                End If
                ' Copy_TestCancel runs once per row, giving a cancel request a chance between
                ' rows.
                While JobStatisticsReader.Read
                    Copy_TestCancel()

                    JobStatisticsRow = cSyncDBAccess.Tables.JobStatistics.NewJobStatisticsRow

                    ' The typed getters need the stored types to match and throw on a NULL value,
                    ' so one NULL in a copied column ends the whole copy through the rethrow
                    ' below.
                    JobStatisticsRow.ExecId = .GetInt32(ExecId)
                    JobStatisticsRow.EventNum = .GetInt32(EventNum)
                    JobStatisticsRow.RelationId = .GetInt32(RelationId)
                    JobStatisticsRow.ScheduleId = .GetInt32(ScheduleId)
                    JobStatisticsRow.StartTime = .GetDateTime(StartTime)
                    JobStatisticsRow.CompletionTime = .GetDateTime(CompletionTime)
                    JobStatisticsRow.BytesCopied = .GetDecimal(BytesCopied)
                    JobStatisticsRow.BytesDeleted = .GetDecimal(BytesDeleted)
                    JobStatisticsRow.BytesTransmitted = .GetDecimal(BytesTransmitted)
                    JobStatisticsRow.SourceBytes = .GetDecimal(SourceBytes)
                    JobStatisticsRow.SourceBytesForDelta = .GetDecimal(SourceBytesForDelta)
                    JobStatisticsRow.LocalDeltaBytes = .GetDecimal(LocalDeltaBytes)
                    ' DeltaEfficiency is read with GetFloat, as a single-precision value, unlike
                    ' the Decimal byte counters above it.
                    JobStatisticsRow.DeltaEfficiency = .GetFloat(DeltaEfficiency)

                    JobStatisticsRow.FoldersAdded = .GetInt32(FoldersAdded)
                    JobStatisticsRow.FoldersAltered = .GetInt32(FoldersAltered)
                    JobStatisticsRow.FoldersRemoved = .GetInt32(FoldersRemoved)
                    JobStatisticsRow.FoldersScanned = .GetInt32(FoldersScanned)

                    JobStatisticsRow.FilesAdded = .GetInt32(FilesAdded)
                    JobStatisticsRow.FilesReplaced = .GetInt32(FilesReplaced)
                    JobStatisticsRow.FilesAltered = .GetInt32(FilesAltered)
                    JobStatisticsRow.FilesRemoved = .GetInt32(FilesRemoved)
                    JobStatisticsRow.FilesScanned = .GetInt32(FilesScanned)

                    JobStatisticsRow.NumErrors = .GetInt32(NumErrors)
                    JobStatisticsRow.NumExceptions = .GetInt32(NumExceptions)
                    JobStatisticsRow.Server = .GetString(Server)
                    JobStatisticsRow.UserId = .GetString(UserId)
                    JobStatisticsRow.Flags = .GetInt32(Flags)
                    ' Example: UpgradeFrom = 55 reads Duration directly with GetDouble, but
                    ' because 55 < 60 the per-file fields take the defaults in the Else branch
                    ' below.
                    If UpgradeFrom >= 50 Then
                        JobStatisticsRow.Duration = .GetDouble(Duration)
                    Else
                        JobStatisticsRow.Duration = cSPI.SPI_DBDuration(.GetDateTime(Duration))
                    End If
                    If UpgradeFrom >= 60 Then
                        JobStatisticsRow.RootNum = .GetInt32(RootNum)
                        JobStatisticsRow.Subfolder = .GetString(Subfolder)
                        JobStatisticsRow.FileName = .GetString(FileName)
                        JobStatisticsRow.IsSource = .GetBoolean(IsSource)
                        JobStatisticsRow.UsedDeltas = .GetBoolean(UsedDeltas)
                        JobStatisticsRow.FileAction = .GetInt32(FileAction)
                    Else
                        JobStatisticsRow.RootNum = 0
                        JobStatisticsRow.Subfolder = ""
                        JobStatisticsRow.FileName = ""
                        JobStatisticsRow.IsSource = False
                        JobStatisticsRow.UsedDeltas = False
                        ' Rows from older databases have no per-file action, so they are recorded
                        ' as DBFileActionENUM.Add.
                        JobStatisticsRow.FileAction = DBFileActionENUM.Add
                    End If

                    cSyncDBAccess.Tables.JobStatistics.AddJobStatisticsRow(JobStatisticsRow)

                    ' Batch flush. For 450 source rows, writes happen at 200 and at 400, and the
                    ' final update after the loop writes the remaining 50.
                    If cSyncDBAccess.Tables.JobStatistics.Rows.Count >= 200 Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobStatistics)
                        cSyncDBAccess.Tables.JobStatistics.Clear()
                    End If
                End While
            End With

            ' Close original reader
            If JobStatisticsReader IsNot Nothing Then JobStatisticsReader.Close() : JobStatisticsReader = Nothing

            ' Writes the last partial batch, which the in-loop check never reaches, then releases
            ' the adapter.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobStatistics)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.JobStatistics)

        Catch ex As Exception
            ' Rethrows unchanged; the Finally block still closes the reader and pops the routine
            ' marker.
            Throw
        Finally

            ' The reader is still open here only if an exception left the loop before the normal
            ' close.
            If JobStatisticsReader IsNot Nothing Then
                JobStatisticsReader.Close()
                JobStatisticsReader = Nothing
            End If

            cSPI.SPI_RoutinePop(me_rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the rows already present in RelationRoots; this method does not fill that table. For
    ''' each relation that is a snapshot or has a snapshot root path, it copies Nodes rows and
    ''' records the highest NodeId as a control value. It then copies history with
    ''' CopyHistoryByNodes or CopyHistory and flushes Nodes, FileActions and FileHistory together in
    ''' one transaction. For older UpgradeFrom levels it also fixes FileHistory.NodeId and deletes
    ''' history rows whose NodeId is 0.
    ''' </summary>
    Private Sub CopyRelationTables(Optional ByVal ConvertNodePath As Boolean = False, Optional ByVal UpgradeFrom As Integer = 60)

        Dim me_rtn As Integer

        Dim ueOK As Boolean
        Dim sql As String
        ueOK = cOldAdoNet.IsSqlServer
        ' ueOK ends up depending only on UpgradeFrom >= 54. It keeps Nodes rows from being cleared
        ' after each batch and, together with the other conditions, selects CopyHistoryByNodes.
        ueOK = (UpgradeFrom >= 54)

        Dim cmd As OleDb.OleDbCommand

        Dim ICnt As Integer
        Dim ParentNodeId As Integer
        Dim ParentNodeIdOrdinal As Integer
        Dim NodeName As String = ""
        Dim NodeNameOrdinal As Integer
        Dim MaxNodeId As Integer
        Dim NodePath As Integer
        Dim ErrMsg As String
        Dim DeletedCount As Integer

        ' gotMulti is declared at method scope, so once one relation sets it, the whole
        ' UpgradeFrom < 60 block below, message box included, is skipped for every later relation.
        Dim gotMulti As Boolean, MultiWayEmpty As Boolean
        Dim gotSnapshot As Boolean

        Dim Node_Row As DBTables.NodesRow
        Dim NodesIDBReader As Common.DbDataReader = Nothing
        Try
            me_rtn = cSPI.SPI_RoutinePush("SPISyncUtil.CopyRelationTables", -2)

            WelcomeForm.WelcomeMsg.Text = "Copying Relation tables..."

            Copy_ResetCounter()

            cSyncDBAccess.Tables.Nodes.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Nodes, True, False, "")
            cSyncDBAccess.Tables.FileActions.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.FileActions, True, False, "")
            cSyncDBAccess.Tables.FileHistory.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.FileHistory, True, False, "")
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RootPaths, True, False, "")
            ' RootPaths is loaded in full once, and each relation then picks its own root paths
            ' from memory with Select.
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RootPaths, False, 0)

            ' RelationRules are loaded only for upgrades below 60, the only case that looks at
            ' them, when checking for saved history.
            If UpgradeFrom < 60 Then
                cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRules, True, False, "")
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRules, False, 0)
                cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRoots, True, False, "")
            End If

            ' Now loop for each Relation and copy the tables
            For Each CurrentRoot As DBTables.RelationRootsRow In cSyncDBAccess.Tables.RelationRoots.Rows

                ErrMsg = SPI_Msg(3271) & CurrentRoot.RelationName & vbNewLine
                Copy_ResetCounter()

                ' Set when the relation's own Snapshot flag is on; gotSnapshot below covers a
                ' snapshot flag on any of its root paths.
                Dim isSnapshot As Boolean = ((CurrentRoot.Flags And DBRelationFlags.Snapshot) <> 0)

                ' This compares server and agent IDs on roots that are all servers.
                Dim AllServers As Boolean = True
                ' gotSnapshot is reset for each relation. AllServers stays True only if every root
                ' path has AgentId equal to ServerId, and also when the relation has no root
                ' paths.
                gotSnapshot = False

                ' DataTable.Select returns plain DataRows matching the filter; the CType gives the
                ' typed RootPathsRow array.
                Dim TableRoots() As DBTables.RootPathsRow = CType(cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & CurrentRoot.RelationId), DBTables.RootPathsRow())
                For Each RootPath_Row As DBTables.RootPathsRow In TableRoots
                    With RootPath_Row
                        If (.Flags And DBRootPathFlags.IsSnapshot) <> 0 Then gotSnapshot = True
                        If .AgentId <> .ServerId Then AllServers = False
                    End With
                Next

                If UpgradeFrom < 60 AndAlso Not gotMulti Then
                    Dim gottaSaveEm() As DBTables.RelationRulesRow
                    ' Relation may be marked as multiOk. We'll check locally also
                    If AllServers AndAlso (CurrentRoot.Flags And DBRelationFlags.History) <> 0 Then
                        ' Looks for rules of this relation with SaveHistory set; finding at least
                        ' one shows the message once and sets gotMulti.
                        gottaSaveEm = CType(cSyncDBAccess.Tables.RelationRules.Select("RelationId=" & CurrentRoot.RelationId & " and SaveHistory <> 0"), DBTables.RelationRulesRow())
                        If gottaSaveEm.Length > 0 Then
                            gotMulti = True
                            cSPI.SPIMsgBox("You have Relations that use multi-way rules that save history in the database. It is no longer a requirement to save this history, although history is required if Change Journals are not available. Saving history in the database may degrade performance if there is high file activity, but it recommended in many situations. You should use history in the database for infrequently run Relations since Change Journal records may not be available. History provides no benefit if you are using Advanced File Locking. " & vbCrLf & vbCrLf & "You can set an option on each Relation indicating if History should be used for multi-way rules. This upgrade preserves existing history and your Relations will continue to use history by default. ", MsgBoxStyle.Information, "", MsgBoxResult.Cancel)
                        End If
                    End If

                    If Not isSnapshot Then
                        CurrentRoot.Flags = CurrentRoot.Flags And Not DBRelationFlags.Snapshot
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRoots)
                    End If
                End If

                ' Relations with neither the relation Snapshot flag nor any snapshot root path get
                ' no nodes or history copied. For example, a relation with two root paths, neither
                ' flagged IsSnapshot, and no Snapshot flag is skipped here.
                If Not isSnapshot AndAlso Not gotSnapshot Then Continue For

                WelcomeForm.WelcomeMsg.Text = ErrMsg & SPI_Msg(3272)
                Copy_ResetCounter()

                ' From 50 up, nodes sit in one Nodes table filtered by RelationId. Below 50 each
                ' relation has its own table, named Nodes followed by the id, ordered by NodePath
                ' when paths are converted through GetParentNode.
                If UpgradeFrom >= 50 Then
                    sql = "Select * From Nodes Where RelationId=" & CurrentRoot.RelationId
                Else
                    If ConvertNodePath Then
                        sql = "Select * From Nodes" & CurrentRoot.RelationId & " Order By NodePath"
                    Else
                        sql = "Select * from Nodes" & CurrentRoot.RelationId
                    End If
                End If

                ' MaxNodeId starts at 0 for each relation, so a relation with no node rows stores
                ' 0 as its control value.
                MaxNodeId = 0

                Copy_ResetCounter()

                If cOldAdoNet.IsSqlServer Then
                    Dim NodesSQLCommand As New SqlClient.SqlCommand(sql, OldDB_SQLConnection)
                    NodesIDBReader = NodesSQLCommand.ExecuteReader
                Else
                    cmd = New OleDb.OleDbCommand(sql, OldDB_OleConnection)
                    NodesIDBReader = cmd.ExecuteReader
                End If

                Dim NodeId As Integer
                Dim Flags As Integer
                Dim NextArchiveThin As Integer

                With NodesIDBReader
                    NodeId = .GetOrdinal("NodeId")
                    Flags = .GetOrdinal("Flags")
                    ' With ConvertNodePath only the NodePath column is read, and the parent id and
                    ' name come from GetParentNode; otherwise they are read directly.
                    If ConvertNodePath Then
                        NodePath = .GetOrdinal("NodePath")
                    Else
                        ParentNodeIdOrdinal = .GetOrdinal("ParentNodeId")
                        NodeNameOrdinal = .GetOrdinal("NodeName")
                    End If
                    If UpgradeFrom >= 50 Then
                        NextArchiveThin = .GetOrdinal("NextArchiveThin")
                    End If

                    While NodesIDBReader.Read
                        Copy_TestCancel()

                        Node_Row = cSyncDBAccess.Tables.Nodes.NewNodesRow

                        If ConvertNodePath Then
                            ' ICnt and MaxNodeId are passed to GetParentNode along with the path;
                            ' NodeName comes back through the call for use on the row.
                            ParentNodeId = GetParentNode(CurrentRoot.RelationId, .GetString(NodePath), NodeName, ICnt, MaxNodeId)
                        Else
                            ParentNodeId = .GetInt32(ParentNodeIdOrdinal)
                            NodeName = .GetString(NodeNameOrdinal)
                        End If
                        NodeName = MaxTextValue(NodeName, "Node record for folder=" & NodeName, True)

                        Node_Row.RelationId = CurrentRoot.RelationId
                        Node_Row.NodeId = .GetInt32(NodeId)
                        Node_Row.ParentNodeId = ParentNodeId
                        Node_Row.NodeName = NodeName
                        Node_Row.Flags = .GetInt32(Flags)
                        If UpgradeFrom >= 50 Then
                            Node_Row.NextArchiveThin = .GetDateTime(NextArchiveThin)
                        Else
                            Node_Row.NextArchiveThin = #1/1/2100#
                        End If

                        cSyncDBAccess.Tables.Nodes.AddNodesRow(Node_Row)

                        ICnt = ICnt + 1

                        ' Tracks the highest NodeId of the relation. Example: nodes 1 to 350 leave
                        ' MaxNodeId = 350, stored under control name NodeId7 for relation 7.
                        If Node_Row.NodeId > MaxNodeId Then
                            MaxNodeId = Node_Row.NodeId
                        End If

                        ' Every 200 rows, Nodes, FileActions and FileHistory are written inside
                        ' one transaction. FileActions and FileHistory are then cleared, but Nodes
                        ' is cleared only when neither ConvertNodePath nor ueOK is set.
                        If ICnt >= 200 Then
                            cAdoNet.BeginTransaction(Transactions.IsolationLevel.Unspecified, -1)
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Nodes)
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
                            cAdoNet.CommitTransaction(False)
                            cSyncDBAccess.Tables.FileHistory.Clear()
                            cSyncDBAccess.Tables.FileActions.Clear()
                            If Not ConvertNodePath AndAlso Not ueOK Then cSyncDBAccess.Tables.Nodes.Clear()
                            ICnt = 0
                        End If
                    End While
                End With

                ' Close original reader
                If NodesIDBReader IsNot Nothing Then NodesIDBReader.Close() : NodesIDBReader = Nothing

                ' Stored after all of the relation's rows have been read, so it reflects the full
                ' maximum and not one batch.
                cAdoNet.ControlValueSet("NodeId" & CurrentRoot.RelationId, MaxNodeId, Integer.MinValue, "")

                ' Tie up loose ends
                ' Copy file histories with Node IDs
                If ueOK AndAlso Not ConvertNodePath AndAlso UpgradeFrom >= 53 Then
                    ' Since ueOK already means UpgradeFrom >= 54, this path is taken for
                    ' UpgradeFrom 54 and up without ConvertNodePath; every other case uses
                    ' CopyHistory.
                    CopyHistoryByNodes(CurrentRoot, UpgradeFrom, isSnapshot)
                Else
                    CopyHistory(CurrentRoot, ConvertNodePath, UpgradeFrom, isSnapshot)
                End If

                cAdoNet.OpenDatabase("", False, True)

                ' Writes whatever the batching and the history copy left buffered for this
                ' relation in one transaction, then clears all three tables before the next
                ' relation.
                cAdoNet.BeginTransaction(Transactions.IsolationLevel.Unspecified, -1)
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Nodes)
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
                cAdoNet.CommitTransaction(False)

                cSyncDBAccess.Tables.FileHistory.Clear()
                cSyncDBAccess.Tables.FileActions.Clear()
                cSyncDBAccess.Tables.Nodes.Clear()

                ICnt = 0


                ' On SQL Server, sets FileHistory.NodeId from the FileActions row with the same
                ' FileId and RelationId where it is missing or differs, with a 600-second timeout.
                If cAdoNet.IsSqlServer Then
                    If UpgradeFrom < 53 OrElse MultiWayEmpty Then
                        WelcomeForm.WelcomeMsg.Text = ErrMsg & SPI_Msg(4182)
                        Copy_ResetCounter()
                        cAdoNet.ExecuteCmd("UPDATE FileHistory SET FileHistory.NodeId = [FileActions].[NodeId] From FileHistory INNER JOIN FileActions ON (FileActions.FileId = FileHistory.FileId) AND (FileActions.RelationId = FileHistory.RelationId) Where (FileHistory.NodeId Is Null or FileHistory.NodeId <> [FileActions].[NodeId]) And FileHistory.RelationId=" & CurrentRoot.RelationId.ToString, CommandType.Text, 600, Nothing, Nothing, Nothing, False)
                    End If
                End If

                ' Removes this relation's FileHistory rows whose NodeId is 0, when UpgradeFrom <
                ' 53 or MultiWayEmpty is set.
                If UpgradeFrom < 53 OrElse MultiWayEmpty Then
                    WelcomeForm.WelcomeMsg.Text = ErrMsg & SPI_Msg(4183)
                    Copy_ResetCounter()
                    ' On Jet the delete runs in chunks. Each pass loads up to 8000 matching rows
                    ' ordered by FileId and deletes those with FileId up to the last one loaded.
                    ' Example: 20000 such rows take three deletes of 8000, 8000 and 4000, and a
                    ' fourth, empty read ends the loop.
                    If cAdoNet.IsJet Then
                        Dim DeleteFileHistory As New DBTables.FileHistoryDataTable
                        Do
                            cAdoNet.FillDataTable("Select top 8000 * from FileHistory WHERE FileHistory.NodeId = 0 And FileHistory.RelationId=" & CurrentRoot.RelationId.ToString & " Order by FileId ", Nothing, CommandType.Text, 600, Nothing, Nothing, False, DeleteFileHistory, 0, Nothing, Nothing, False)
                            If DeleteFileHistory.Rows.Count = 0 Then Exit Do
                            DeletedCount = cAdoNet.ExecuteCmd("DELETE FileHistory.* FROM FileHistory WHERE FileHistory.NodeId = 0 And FileHistory.RelationId=" & CurrentRoot.RelationId.ToString & " and FileId <= " & DeleteFileHistory(DeleteFileHistory.Rows.Count - 1).FileId, CommandType.Text, 600, Nothing, Nothing, Nothing, False)
                            RecCount += DeletedCount - 1
                            Copy_TestCancel()
                        Loop
                    Else
                        ' Other engines delete every matching row for the relation in one
                        ' statement.
                        DeletedCount = cAdoNet.ExecuteCmd("DELETE FROM FileHistory WHERE FileHistory.NodeId = 0 And FileHistory.RelationId=" & CurrentRoot.RelationId.ToString, CommandType.Text, 600, Nothing, Nothing, Nothing, False)
                    End If
                End If

            Next

            ' Final write after the loop, then every adapter this method set up is freed and the
            ' working tables are cleared; RelationRoots is freed but its rows are kept.
            cAdoNet.BeginTransaction(Transactions.IsolationLevel.Unspecified, -1)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Nodes)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
            cAdoNet.CommitTransaction(False)

            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Nodes)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.FileActions)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.FileHistory)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RelationRules)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RootPaths)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RelationRoots)

            cSyncDBAccess.Tables.FileHistory.Clear()
            cSyncDBAccess.Tables.FileActions.Clear()
            cSyncDBAccess.Tables.Nodes.Clear()
            cSyncDBAccess.Tables.RelationRules.Clear()
            cSyncDBAccess.Tables.RootPaths.Clear()

        Catch ue As Exception
            ' Rethrows unchanged so the caller sees the original error, after Finally closes any
            ' open reader.
            Throw
        Finally
            ' A Nodes reader can still be open if an exception happened partway through a
            ' relation.
            If NodesIDBReader IsNot Nothing Then
                NodesIDBReader.Close()
                NodesIDBReader = Nothing
            End If
            cSPI.SPI_RoutinePop(me_rtn)
        End Try
    End Sub

End Class
