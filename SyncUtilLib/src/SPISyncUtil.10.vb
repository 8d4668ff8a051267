' Releases the class's database and helper objects on disposal, and copies file history from an
' older sync database into the current typed tables during an upgrade. CopyHistory reads the old
' FileActions rows and then the old FileHistory rows for one relation, choosing table names and
' columns by the UpgradeFrom level. CopyHistoryByNodes does the same work one node at a time for
' newer schemas. Both methods filter rows by flag bits, strip or convert some fields, and write
' the cSyncDBAccess tables in transactions every 200 rows. GetParentNode builds the Nodes
' hierarchy from a path. Copy_TestCancel and Copy_ResetCounter share RecCount and CancelRequested
' to show progress and handle cancel requests.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Transactions
Imports ADOX
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility
Imports SyncObjSecurityLib

Imports SPIDBLib.SPIAdoNet
Imports SPICommonLib.SPICommon
Imports SPILicenseLib.SPILicensing
Imports SPILicenseLib.SPILicensing.SPILicense
Imports QuaroTo.SPIServerSet
Imports QuaroTo.SPIServerPC.ServerPC
Imports SyncDBLib.DBTables
Imports SyncCommonLib.SyncCommon

Partial Public Class SPISyncUtil
    Implements IDisposable

#Region " IDisposable Support "
    ''' <summary>
    ''' Passes False so the full cleanup branch runs, then suppresses finalization because the owned
    ''' objects have already been released.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        ' Do not change this code.  Put cleanup code in Dispose(ByVal FromFinalize As Boolean).
        Dispose(False)
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' FromFinalize True only logs and returns, so the owned objects are never touched from the
    ''' finalizer thread. On the normal path each object is disposed and then set to Nothing, so a
    ''' second Dispose call skips anything already released.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal FromFinalize As Boolean)

        'Disposal code can get called for normal disposal, or when .NET is
        'finalizing an object.  If this came from a finalize, then do not
        'do anything.
        If FromFinalize Then
            cSPI.cSPILog.InsertMsg("SPISyncUtil finalize called with a Dispose.", True, True)
            Exit Sub
        End If

        Dim MyScope As Integer

        Try

            ' The scope pushed here is popped in Finally, so the routine stack stays balanced even
            ' when a dispose call fails.
            MyScope = cSPI.SPI_RoutinePush("SPISyncUtil.Dispose", SPIMsgManager.RoutinePushNoFlags)

            If cSyncDBAccess IsNot Nothing Then
                ' Adapters are freed before the data access object itself is disposed.
                cSyncDBAccess.DataAdapterFreeAll()
                cSyncDBAccess.Dispose()
                cSyncDBAccess = Nothing
            End If

            If cOldAdoNet IsNot Nothing Then
                cOldAdoNet.Dispose()
                cOldAdoNet = Nothing
            End If

            If cAdoNet IsNot Nothing Then
                cAdoNet.Dispose()
                cAdoNet = Nothing
            End If

            If cSyncCommon IsNot Nothing Then
                cSyncCommon.Dispose()
                cSyncCommon = Nothing
            End If

            If m_AgentSet IsNot Nothing Then
                m_AgentSet.Dispose()
                m_AgentSet = Nothing
            End If

        Catch eX As Exception
            ' Errors are attached and reported rather than rethrown, so Dispose never raises to
            ' its caller.
            SPI_AssertErrAttach(eX)
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(MyScope)
        End Try

    End Sub
#End Region

#Region " Agent Support "
    ''' <summary>
    ''' Declared WithEvents so its events can be handled by this class; it is released last in
    ''' Dispose.
    ''' </summary>
    Private WithEvents m_AgentSet As SPIAgentSetLib.SPIAgentSet

#End Region

#Region "C5 Update Code"

    ''' <summary>
    ''' Copies the old FileActions rows and then the old FileHistory rows for one relation into the
    ''' in-memory tables, flushing every 200 rows. UpgradeFrom selects the schema: at 50 or above
    ''' both tables are shared and filtered by RelationId, and below that each relation has its own
    ''' tables whose names end in the id. ConvertNodePath keeps Nodes rows in memory across flushes.
    ''' BatchCount carries over from the first phase into the second, and rows added after the last
    ''' full batch are still in the tables when the method returns.
    ''' </summary>
    Private Sub CopyHistory(ByVal RelRow As RelationRootsRow, ByVal ConvertNodePath As Boolean, ByVal UpgradeFrom As Integer, ByVal SaveMultiWayHistory As Boolean)

        Dim BatchCount As Integer
        Dim MyScope As Integer
        Dim dr As DbDataReader = Nothing

        Try

            MyScope = cSPI.SPI_RoutinePush("SPISyncUtil.CopyHistory", SPIMsgManager.RoutinePushNoFlags)

            Dim Name As String = SPI_Msg(3271) & RelRow.RelationName & vbNewLine

            WelcomeForm.WelcomeMsg.Text = Name & SPI_Msg(3273)

            ' Restarts the progress count shown on the welcome form for this phase.
            Copy_ResetCounter()
            Dim SQLText As String = ""

            ' For example, RelationId 7 reads "FileActions Where RelationId=7" at level 50 or
            ' above, and the table FileActions7 below it.
            If UpgradeFrom >= 50 Then
                SQLText = "Select * From FileActions Where RelationId=" & RelRow.RelationId
            Else
                SQLText = "Select * From FileActions" & RelRow.RelationId
            End If

            Dim MaxFileId As Integer = 0

            ' The provider follows the old database type, and the matching OldDB connection must
            ' already be open for ExecuteReader to succeed.
            If cOldAdoNet.IsSqlServer Then
                Dim SQLAddCmd As New SqlCommand(SQLText, OldDB_SQLConnection)
                dr = SQLAddCmd.ExecuteReader()
            Else
                Dim SQLAddCmd As New OleDbCommand(SQLText, OldDB_OleConnection)
                dr = SQLAddCmd.ExecuteReader()
            End If

            With dr
                ' Ordinals are looked up once, outside the row loop.
                Dim iFileName As Integer = .GetOrdinal("FileName")
                Dim iNodeId As Integer = .GetOrdinal("NodeId")
                Dim iFileId As Integer = .GetOrdinal("FileId")
                Dim iMethod As Integer = .GetOrdinal("Method")
                Dim iRuleNumber As Integer = .GetOrdinal("RuleNumber")
                Dim iSaveHistory As Integer = .GetOrdinal("SaveHistory")
                Dim iFlags As Integer = .GetOrdinal("Flags")

                Do While dr.Read
                    Dim NodeId As Integer
                    Dim FileId As Integer
                    Dim FileName As String
                    Dim Method As Byte
                    Dim RuleNumber As Short
                    Dim SaveHistory As Boolean
                    Dim Flags As Integer

                    ' Runs before the filter, so skipped rows still count toward progress and
                    ' cancel checks.
                    Copy_TestCancel()

                    Flags = .GetInt32(iFlags)
                    ' A row is copied only when SaveMultiWayHistory is set or Flags has bit 4 set.
                    ' Flags 5 is copied, while Flags 2 is skipped unless SaveMultiWayHistory is
                    ' True.
                    If SaveMultiWayHistory OrElse (Flags And 4) <> 0 Then
                        Dim NewRow As FileActionsRow = cSyncDBAccess.Tables.FileActions.NewFileActionsRow

                        FileName = MaxTextValue(.GetString(iFileName), "File Actions for file=" & .GetString(iFileName), True)
                        NodeId = .GetInt32(iNodeId)
                        FileId = .GetInt32(iFileId)
                        Method = .GetByte(iMethod)
                        RuleNumber = .GetInt16(iRuleNumber)
                        SaveHistory = .GetBoolean(iSaveHistory)

                        NewRow.RelationId = RelRow.RelationId
                        NewRow.FileName = FileName
                        NewRow.NodeId = NodeId
                        NewRow.FileId = FileId
                        NewRow.Method = Method
                        NewRow.RuleNumber = RuleNumber
                        NewRow.SaveHistory = SaveHistory
                        NewRow.ArchiveVersion = 0

                        ' Clears bits 0x40 and 0x100 through 0x1000; for example, Flags &H1F45
                        ' becomes &H5.
                        NewRow.Flags = Flags And Not &H1F40
                        ' For example, &H25 from a pre-50 database becomes &H5.
                        If UpgradeFrom < 50 Then
                            'No longer save a RuleId flag on the FileActions table
                            NewRow.Flags = NewRow.Flags And Not &H20
                        End If

                        cSyncDBAccess.Tables.FileActions.AddFileActionsRow(NewRow)

                        BatchCount += 1

                        ' Only rows that pass the filter raise MaxFileId.
                        If NewRow.FileId > MaxFileId Then MaxFileId = NewRow.FileId

                        ' Nodes, FileActions and FileHistory are written in that order between one
                        ' BeginTransaction and CommitTransaction pair.
                        If BatchCount >= 200 Then

                            cAdoNet.BeginTransaction()
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Nodes)
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
                            cAdoNet.CommitTransaction()

                            ' FileActions is kept in memory for Jet targets below level 53,
                            ' because the history pass below looks up parent FileActions rows with
                            ' FindByRelationIdFileId to fill NodeId. Clearing it would leave those
                            ' NodeIds at 0.
                            cSyncDBAccess.Tables.FileHistory.Clear()

                            If UpgradeFrom >= 53 OrElse cAdoNet.IsSqlServer Then
                                cSyncDBAccess.Tables.FileActions.Clear()
                            End If

                            ' When ConvertNodePath is True, Nodes rows stay in the table across
                            ' flushes rather than being discarded.
                            If ConvertNodePath = False Then
                                cSyncDBAccess.Tables.Nodes.Clear()
                            End If

                            BatchCount = 0

                        End If
                    End If

                Loop
            End With
            ' The reader is closed here so the FileHistory query can open a new reader on the same
            ' old connection.
            If dr IsNot Nothing Then
                dr.Close()
                dr = Nothing
            End If

            ' Stores the highest copied FileId under a key such as "FileId7"; it stays 0 when no
            ' row passed the filter.
            cAdoNet.ControlValueSet("FileId" & RelRow.RelationId, MaxFileId)

            'Now Copy the 5.1 FileHistory
            WelcomeForm.WelcomeMsg.Text = Name & SPI_Msg(3274)

            ' Only the display counter restarts here, not BatchCount.
            Copy_ResetCounter()
            If UpgradeFrom >= 50 Then
                SQLText = "Select * From FileHistory Where RelationId=" & RelRow.RelationId
            Else
                SQLText = " Select * from FileHistory" & RelRow.RelationId
            End If

            If cOldAdoNet.IsSqlServer Then
                Dim SQLAddCmd As New SqlCommand(SQLText, OldDB_SQLConnection)
                dr = SQLAddCmd.ExecuteReader()
            Else
                Dim SQLAddCmd As New OleDbCommand(SQLText, OldDB_OleConnection)
                dr = SQLAddCmd.ExecuteReader()
            End If

            With dr
                Dim iFileId As Integer = .GetOrdinal("FileId")
                Dim iFileName As Integer = .GetOrdinal("FileName")
                Dim iRootNumber As Integer = .GetOrdinal("RootNumber")
                Dim iFileAction As Integer = .GetOrdinal("FileAction")
                Dim iOrigFileAction As Integer = .GetOrdinal("OrigFileAction")
                Dim iDirAction As Integer = .GetOrdinal("DirAction")
                Dim iOrigDirAction As Integer = .GetOrdinal("OrigDirAction")
                Dim iAttributes As Integer = .GetOrdinal("Attributes")
                Dim iOrigAttr As Integer = .GetOrdinal("OrigAttr")
                Dim iFileSize As Integer = .GetOrdinal("FileSize")
                Dim iFlags As Integer = .GetOrdinal("Flags")
                Dim iAlterDate As Integer = .GetOrdinal("AlterDate")
                Dim iOrigDate As Integer = .GetOrdinal("OrigDate")
                Dim iCreateDate As Integer
                ' CreateDate exists only from level 41 and NodeId only from level 53. Below those
                ' levels the ordinals stay 0 and are never read.
                If UpgradeFrom >= 41 Then
                    iCreateDate = .GetOrdinal("CreateDate")
                End If

                Dim iNodeId As Integer
                If UpgradeFrom >= 53 Then
                    iNodeId = .GetOrdinal("NodeId")
                End If

                Do While dr.Read
                    Dim FileName As String
                    Dim Attributes As Integer
                    Dim OrigSize As Decimal      'Temporary, for upgrade from Version < 40
                    Dim NodeIdNull As Boolean

                    Copy_TestCancel()

                    Attributes = .GetInt32(iAttributes)
                    ' History rows are kept only when SaveMultiWayHistory is set or Attributes has
                    ' bit 16 set.
                    If SaveMultiWayHistory OrElse (Attributes And 16) <> 0 Then
                        Dim NewRow As FileHistoryRow = cSyncDBAccess.Tables.FileHistory.NewFileHistoryRow
                        ' A row with a null FileId is skipped after passing the filter; its new
                        ' row was never added, so it leaves no trace in the table.
                        If .IsDBNull(iFileId) Then
                            Continue Do
                        End If
                        FileName = MaxTextValue(.GetString(iFileName), "File History for file=" & .GetString(iFileName), True)
                        ' Before level 41 there is no creation date column, so AlterDate stands in
                        ' for CreateDate.
                        If UpgradeFrom < 41 Then
                            OrigSize = .GetDecimal(iAlterDate)      'No CREATION date available yet back then!
                        Else
                            OrigSize = .GetDecimal(iCreateDate)
                        End If
                        NewRow.RelationId = RelRow.RelationId
                        NewRow.FileName = FileName
                        NewRow.FileId = .GetInt32(iFileId)
                        NewRow.RootNumber = .GetInt16(iRootNumber)
                        NewRow.FileAction = .GetByte(iFileAction)
                        NewRow.OrigFileAction = .GetByte(iOrigFileAction)
                        NewRow.DirAction = .GetByte(iDirAction)
                        NewRow.OrigDirAction = .GetByte(iOrigDirAction)
                        NewRow.Attributes = .GetInt32(iAttributes)
                        NewRow.OrigAttr = .GetInt32(iOrigAttr)
                        NewRow.FileSize = .GetDecimal(iFileSize)

                        'Only keep the relevant flags for this history event. Remove any archive versions
                        NewRow.Flags = .GetInt32(iFlags) And &H885FFF80

                        If UpgradeFrom >= 50 Then
                            NewRow.AlterDate = .GetDecimal(iAlterDate)
                            NewRow.OrigDate = .GetDecimal(iOrigDate)
                            NewRow.CreateDate = OrigSize
                        Else
                            ' Pre-50 date values are scaled by ten, so 1234 is stored as 12340.
                            NewRow.AlterDate = .GetDecimal(iAlterDate) * 10
                            NewRow.OrigDate = .GetDecimal(iOrigDate) * 10
                            NewRow.CreateDate = OrigSize * 10

                            'Prior to version 50, the "onDemandNeeded" flag was between 0x08000000 and 0x10000000
                            NewRow.Flags = NewRow.Flags And Not &H8000000
                        End If

                        ' At level 53 or above the NodeId comes from the row itself, and a null
                        ' NodeId is stored as 0.
                        If UpgradeFrom >= 53 Then
                            If .IsDBNull(iNodeId) Then
                                'Delay setting it, until we have first updated the FileAction record
                                'The 5.2.x Fetch used to Set the FileActions Nodeid, but not the FileHistory
                                NewRow.NodeId = 0
                                NodeIdNull = True
                            Else
                                NewRow.NodeId = .GetInt32(iNodeId)
                            End If
                        Else
                            ' Below 53 the NodeId is taken from the matching in-memory FileActions
                            ' row, and only for a Jet target. Otherwise, or when no match is
                            ' found, it stays 0.
                            Dim RelParentRow As FileActionsRow
                            NewRow.NodeId = 0
                            If cAdoNet.IsJet Then
                                RelParentRow = cSyncDBAccess.Tables.FileActions.FindByRelationIdFileId(NewRow.RelationId, NewRow.FileId)
                                If Not RelParentRow Is Nothing Then
                                    NewRow.NodeId = RelParentRow.NodeId
                                End If
                            End If
                        End If

                        cSyncDBAccess.Tables.FileHistory.AddFileHistoryRow(NewRow)

                        BatchCount += 1

                        If BatchCount >= 200 Then
                            cAdoNet.BeginTransaction()
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Nodes)
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
                            cAdoNet.CommitTransaction()

                            cSyncDBAccess.Tables.FileHistory.Clear()

                            If UpgradeFrom >= 53 OrElse cAdoNet.IsSqlServer Then
                                cSyncDBAccess.Tables.FileActions.Clear()
                            End If

                            If ConvertNodePath = False Then
                                cSyncDBAccess.Tables.Nodes.Clear()
                            End If

                            BatchCount = 0
                        End If
                    End If
                Loop
            End With
            If dr IsNot Nothing Then
                dr.Close()
                dr = Nothing
            End If

            ' Exit Sub still runs the Finally block, which pops the routine scope.
            Exit Sub
        Catch eX As Exception
            ' Rethrown unchanged; Finally still closes any open reader and pops the scope.
            Throw
        Finally
            If dr IsNot Nothing Then
                dr.Close()
                dr = Nothing
            End If
            cSPI.SPI_RoutinePop(MyScope)
        End Try
    End Sub
    ''' <summary>
    ''' Per-node variant of CopyHistory for old databases that already have NodeId and CreateDate
    ''' columns, so it has no schema branches by level. It iterates the in-memory Nodes table and
    ''' runs one FileActions query and one FileHistory query per node, filtered by RelationId and
    ''' NodeId. It applies the same flag filters and masks as CopyHistory. No NodeId lookup through
    ''' FileActions is needed here, so FileActions is cleared at every flush.
    ''' </summary>
    Private Sub CopyHistoryByNodes(ByVal RelRow As RelationRootsRow, ByVal UpgradeFrom As Integer, ByVal SaveMultiWayHistory As Boolean)

        Dim BatchCount As Integer
        Dim MyScope As Integer
        Dim dr As DbDataReader = Nothing

        Try

            MyScope = cSPI.SPI_RoutinePush("SPISyncUtil.CopyHistoryByNodes", SPIMsgManager.RoutinePushNoFlags)

            Dim Name As String = SPI_Msg(3271) & RelRow.RelationName & vbNewLine

            'The nodes table was just built from within the FileActions table
            'We need to force it in order to ensure that all nodes got into the table
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Nodes)

            WelcomeForm.WelcomeMsg.Text = Name & "Copying FileActions and FileHistory tables"

            ' BatchCount keeps counting across nodes, so one flush can span rows from several
            ' nodes.
            Copy_ResetCounter()
            Dim SQLText As String = ""

            Dim MaxFileId As Integer = 0
            ' A Static local in an instance method persists per object, so the indexes are
            ' attempted at most once for each SPISyncUtil instance.
            Static ddDone As Boolean = False

            'This is the one conversion where we know that the Database has the proper schema
            'In order to speed up the conversion for many nodes, work by Node and
            'Add Clustered Indexes to the FileActions and FileHistory Tables
            If cOldAdoNet.IsJet AndAlso UpgradeFrom < 60 AndAlso Not ddDone Then
                ddDone = True

                Dim objAdoXUtility As New SPIAdoXUtility

                ' Index failures are attached but not rethrown, so the copy continues without the
                ' index; the utility is always disposed in Finally.
                Try
                    objAdoXUtility.clsAdoNet = cOldAdoNet

                    ' CreateIndexStart, then one CreateIndexColumn per column in key order, then
                    ' CreateIndexFinish. The key (RelationId, NodeId) matches the WHERE clause of
                    ' the per-node queries below.
                    objAdoXUtility.CreateIndexStart("FileActions", "RelationID_NodeId", False, 0, False, False)
                    objAdoXUtility.CreateIndexColumn("RelationId")
                    objAdoXUtility.CreateIndexColumn("NodeId")
                    objAdoXUtility.CreateIndexFinish()

                    objAdoXUtility.CreateIndexStart("FileHistory", "RelationId_NodeId", False, 0, False, False)
                    objAdoXUtility.CreateIndexColumn("RelationId")
                    objAdoXUtility.CreateIndexColumn("NodeId")
                    objAdoXUtility.CreateIndexFinish()

                Catch eX As Exception
                    cSPI.SPI_ErrAttach(0, "", True, False, -1, False, , , eX)
                Finally
                    objAdoXUtility.Dispose()
                    objAdoXUtility = Nothing
                End Try
            End If


            ' Each node's readers are closed before the next node's query opens a new one on the
            ' same connection.
            For Each xNode As NodesRow In cSyncDBAccess.Tables.Nodes.Rows

                SQLText = "Select * From FileActions Where RelationId=" & RelRow.RelationId & " and NodeId=" & xNode.NodeId

                If cOldAdoNet.IsSqlServer Then
                    Dim SQLAddCmd As New SqlCommand(SQLText, OldDB_SQLConnection)
                    dr = SQLAddCmd.ExecuteReader()
                Else
                    Dim SQLAddCmd As New OleDbCommand(SQLText, OldDB_OleConnection)
                    dr = SQLAddCmd.ExecuteReader()
                End If

                With dr
                    Dim iFileName As Integer = .GetOrdinal("FileName")
                    Dim iNodeId As Integer = .GetOrdinal("NodeId")
                    Dim iFileId As Integer = .GetOrdinal("FileId")
                    Dim iMethod As Integer = .GetOrdinal("Method")
                    Dim iRuleNumber As Integer = .GetOrdinal("RuleNumber")
                    Dim iSaveHistory As Integer = .GetOrdinal("SaveHistory")
                    Dim iFlags As Integer = .GetOrdinal("Flags")

                    Do While dr.Read
                        Dim NodeId As Integer
                        Dim FileId As Integer
                        Dim FileName As String
                        Dim Method As Byte
                        Dim RuleNumber As Short
                        Dim SaveHistory As Boolean
                        Dim Flags As Integer

                        Copy_TestCancel()

                        Flags = .GetInt32(iFlags)
                        If SaveMultiWayHistory OrElse (Flags And 4) <> 0 Then
                            Dim NewRow As FileActionsRow = cSyncDBAccess.Tables.FileActions.NewFileActionsRow

                            FileName = MaxTextValue(.GetString(iFileName), "File Actions for file=" & .GetString(iFileName), True)
                            NodeId = .GetInt32(iNodeId)
                            FileId = .GetInt32(iFileId)
                            Method = .GetByte(iMethod)
                            RuleNumber = .GetInt16(iRuleNumber)
                            SaveHistory = .GetBoolean(iSaveHistory)

                            NewRow.RelationId = RelRow.RelationId
                            NewRow.FileName = FileName
                            NewRow.NodeId = NodeId
                            NewRow.FileId = FileId
                            NewRow.Method = Method
                            NewRow.RuleNumber = RuleNumber
                            NewRow.SaveHistory = SaveHistory
                            NewRow.ArchiveVersion = 0

                            ' Uses the same mask as CopyHistory; the pre-50 RuleId bit is not
                            ' cleared here because this path has no level branches.
                            NewRow.Flags = Flags And Not &H1F40

                            cSyncDBAccess.Tables.FileActions.AddFileActionsRow(NewRow)

                            BatchCount += 1

                            If NewRow.FileId > MaxFileId Then MaxFileId = NewRow.FileId

                            ' Nodes are not written in this flush because they were already
                            ' written before the loop.
                            If BatchCount >= 200 Then

                                cAdoNet.BeginTransaction()
                                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
                                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
                                cAdoNet.CommitTransaction()

                                cSyncDBAccess.Tables.FileHistory.Clear()

                                ' Cleared unconditionally, since no later step looks up
                                ' FileActions rows in memory.
                                cSyncDBAccess.Tables.FileActions.Clear()

                                BatchCount = 0

                            End If
                        End If

                    Loop
                End With
                If dr IsNot Nothing Then
                    dr.Close()
                    dr = Nothing
                End If

                'Now Copy the 5.2.x FileHistory
                SQLText = "Select * From FileHistory Where RelationId=" & RelRow.RelationId & " and NodeId=" & xNode.NodeId

                If cOldAdoNet.IsSqlServer Then
                    Dim SQLAddCmd As New SqlCommand(SQLText, OldDB_SQLConnection)
                    dr = SQLAddCmd.ExecuteReader()
                Else
                    Dim SQLAddCmd As New OleDbCommand(SQLText, OldDB_OleConnection)
                    dr = SQLAddCmd.ExecuteReader()
                End If

                With dr
                    Dim iFileId As Integer = .GetOrdinal("FileId")
                    Dim iFileName As Integer = .GetOrdinal("FileName")
                    Dim iRootNumber As Integer = .GetOrdinal("RootNumber")
                    Dim iFileAction As Integer = .GetOrdinal("FileAction")
                    Dim iOrigFileAction As Integer = .GetOrdinal("OrigFileAction")
                    Dim iDirAction As Integer = .GetOrdinal("DirAction")
                    Dim iOrigDirAction As Integer = .GetOrdinal("OrigDirAction")
                    Dim iAttributes As Integer = .GetOrdinal("Attributes")
                    Dim iOrigAttr As Integer = .GetOrdinal("OrigAttr")
                    Dim iFileSize As Integer = .GetOrdinal("FileSize")
                    Dim iFlags As Integer = .GetOrdinal("Flags")
                    Dim iAlterDate As Integer = .GetOrdinal("AlterDate")
                    Dim iOrigDate As Integer = .GetOrdinal("OrigDate")
                    Dim iCreateDate As Integer = .GetOrdinal("CreateDate")

                    Dim iNodeId As Integer = .GetOrdinal("NodeId")

                    Do While dr.Read
                        Dim FileName As String
                        Dim Attributes As Integer
                        Dim OrigSize As Decimal      'Temporary, for upgrade from Version < 40

                        Copy_TestCancel()

                        Attributes = .GetInt32(iAttributes)
                        If SaveMultiWayHistory OrElse (Attributes And 16) <> 0 Then
                            Dim NewRow As FileHistoryRow = cSyncDBAccess.Tables.FileHistory.NewFileHistoryRow
                            If .IsDBNull(iFileId) Then
                                Continue Do
                            End If
                            FileName = MaxTextValue(.GetString(iFileName), "File History for file=" & .GetString(iFileName), True)
                            ' CreateDate is always present in this schema, so it is read directly.
                            OrigSize = .GetDecimal(iCreateDate)

                            NewRow.RelationId = RelRow.RelationId
                            NewRow.FileName = FileName
                            NewRow.FileId = .GetInt32(iFileId)
                            NewRow.RootNumber = .GetInt16(iRootNumber)
                            NewRow.FileAction = .GetByte(iFileAction)
                            NewRow.OrigFileAction = .GetByte(iOrigFileAction)
                            NewRow.DirAction = .GetByte(iDirAction)
                            NewRow.OrigDirAction = .GetByte(iOrigDirAction)
                            NewRow.Attributes = .GetInt32(iAttributes)
                            NewRow.OrigAttr = .GetInt32(iOrigAttr)
                            NewRow.FileSize = .GetDecimal(iFileSize)

                            'Only keep the relevant flags for this history event. Remove any archive versions
                            NewRow.Flags = .GetInt32(iFlags) And &H885FFF80

                            NewRow.AlterDate = .GetDecimal(iAlterDate)
                            NewRow.OrigDate = .GetDecimal(iOrigDate)
                            NewRow.CreateDate = OrigSize

                            ' NodeId is read without a null check, so the column is expected to
                            ' hold a value for every row this query returns.
                            NewRow.NodeId = .GetInt32(iNodeId)

                            cSyncDBAccess.Tables.FileHistory.AddFileHistoryRow(NewRow)

                            BatchCount += 1

                            ' This flush also writes Nodes, matching the order used in
                            ' CopyHistory.
                            If BatchCount >= 200 Then
                                cAdoNet.BeginTransaction()
                                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Nodes)
                                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileActions)
                                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FileHistory)
                                cAdoNet.CommitTransaction()

                                cSyncDBAccess.Tables.FileHistory.Clear()

                                cSyncDBAccess.Tables.FileActions.Clear()

                                BatchCount = 0
                            End If
                        End If
                    Loop
                End With
                If dr IsNot Nothing Then
                    dr.Close()
                    dr = Nothing
                End If
            Next

            ' MaxFileId covers every node's copied FileActions rows for the relation.
            cAdoNet.ControlValueSet("FileId" & RelRow.RelationId, MaxFileId)

            Exit Sub

        Catch eX As Exception
            Throw
        Finally
            If dr IsNot Nothing Then
                dr.Close()
                dr = Nothing
            End If
            cSPI.SPI_RoutinePop(MyScope)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the NodeId of the parent of the last path component and sets NodeName to that
    ''' component, creating any missing Nodes rows on the way. Each component, including the last,
    ''' must end with a backslash for the loop to reach an empty remainder. For example, "\a\b\"
    ''' finds or adds "\" under parent 0 (X), then "a\" under X (Y), and returns Y with NodeName
    ''' "b\". NumUpdates counts added rows, and MaxId is raised to the highest NodeId added.
    ''' </summary>
    Private Function GetParentNode(ByRef RelationId As Integer, ByRef NodePath As String, ByRef NodeName As String, ByRef NumUpdates As Integer, ByRef MaxId As Integer) As Integer
        Dim Slash As Integer
        Dim ParentNode As Integer
        Dim MyRows() As NodesRow
        Dim MyRow As NodesRow
        Dim StartNode As Integer = 0
        Dim TempPath As String
        Dim CurrentPath As String
        Dim NewNode As Integer
        Dim MyScope As Integer

        Try
            MyScope = cSPI.SPI_RoutinePush("SPISyncUtil.GetParentNode", SPIMsgManager.RoutinePushNoFlags)
            'Handle using the root path for the ParentNode
            If NodePath = "\" Then
                NodeName = "\"
                GetParentNode = 0
                GoTo Exit_Label
            End If
            CurrentPath = "\"

            ParentNode = StartNode
            TempPath = Mid(NodePath, 2)

            Do
                ' Single quotes in the name are doubled so the DataTable Select filter parses
                ' correctly.
                MyRows = cSyncDBAccess.Tables.Nodes.Select("RelationId=" & CStr(RelationId) & " and " & "ParentNodeId=" & ParentNode & " and " & "NodeName='" & Replace(CurrentPath, "'", "''") & "'")
                If MyRows.Length = 0 Then
                    'Add this row
                    NewNode = cOldAdoNet.ControlNumIncrement("NodeId" & RelationId)
                    MyRow = cSyncDBAccess.Tables.Nodes.NewNodesRow

                    MyRow.RelationId = RelationId
                    MyRow.NodeId = NewNode
                    MyRow.ParentNodeId = ParentNode
                    MyRow.NodeName = CurrentPath
                    MyRow.Flags = 0
                    MyRow.NextArchiveThin = #12/31/2099#

                    cSyncDBAccess.Tables.Nodes.AddNodesRow(MyRow)
                    NumUpdates = NumUpdates + 1
                    If MyRow.NodeId > MaxId Then
                        MaxId = MyRow.NodeId
                    End If
                    ParentNode = NewNode
                Else
                    ParentNode = MyRows(0).NodeId
                End If

                'Get the next sub-directory
                Slash = InStr(1, TempPath, "\")
                CurrentPath = Mid(TempPath, 1, Slash)
                TempPath = Mid(TempPath, Slash + 1)
            Loop While Len(TempPath) > 0

            GetParentNode = ParentNode
            NodeName = CurrentPath

        Catch e As Exception
            Throw
        End Try

Exit_Label:
        cSPI.SPI_RoutinePop(MyScope)
        Exit Function

    End Function
    ''' <summary>
    ''' Called once per source row. When a cancel was requested and the user confirms, error 1001 is
    ''' attached. Otherwise the flag is cleared, so the question is not asked again until another
    ''' request. Every 100 rows it updates the progress label and calls DoEvents, so the form
    ''' repaints and cancel clicks are processed.
    ''' </summary>
    Private Sub Copy_TestCancel()

        If CancelRequested Then
            If cSPI.SPIMsgBox(SPI_Msg(984), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                cSPI.SPI_ErrAttach(1001, SPI_Msg(985))
            Else
                CancelRequested = False
            End If
        End If

        RecCount += 1
        If RecCount Mod 100 = 0 Then
            WelcomeForm.lblMsg2.Text = VB6.Format(RecCount, "#,##0")
            Application.DoEvents()
        End If

    End Sub
    ''' <summary>
    ''' Clears the count and label, and calls DoEvents so the cleared label shows before the next
    ''' phase starts reading rows.
    ''' </summary>
    Private Sub Copy_ResetCounter()
        RecCount = 0
        WelcomeForm.lblMsg2.Text = ""
        Application.DoEvents()
    End Sub
#End Region


End Class
