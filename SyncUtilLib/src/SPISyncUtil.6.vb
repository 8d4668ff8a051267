' Copies the SPI_Control and Servers tables from an older database into a new one during an
' upgrade, then rebuilds the connection used by the rest of the sync utility. Each copy method
' opens a data reader on the old connection (SQL Server or OLE DB, chosen by
' cOldAdoNet.IsSqlServer), builds rows in the in-memory DBTables held by cSyncDBAccess, saves them
' through DataAdapterUpdate during and after the loop, then frees the adapter and clears the
' table. The UpgradeFrom argument decides which source columns are read and which translations
' apply. CopyDatabaseFinish commits, disposes the shared cAdoNet and replaces it with a non-pooled
' connection to the same database.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Imports System.Collections
Imports System.Data.Common
Imports System.Diagnostics
Imports System.Security
Imports System.Security.Cryptography
Imports System.Transactions
Imports System.Windows.Forms
Imports System.Linq

Imports SPIDBLib
Imports QuaroTo
Imports SPILicenseLib
Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SyncCommonLib
Imports SyncDBLib

Partial Class SPISyncUtil
    '================================================
    Implements IDisposable
#Region "Form components"
#End Region
#Region "Local variables"
    ''' <summary>
    ''' Checked by CopyDatabaseFinish; when it holds any text, a truncation message is shown at the
    ''' end of the copy.
    ''' </summary>
    Private TruncatedText As String              'Contains any increasing column lengths

#End Region
#Region "Upgrade functions"

    ''' <summary>
    ''' Re-enables constraint checking, commits the pending transaction on the current connection,
    ''' and rebinds cSyncDBAccess to a new non-pooled SPIAdoNet that points at the same Jet path and
    ''' SQL Server database. Finally it warns the user if any text was truncated.
    ''' </summary>
    Private Sub CopyDatabaseFinish()
        '--------------------------------------------------
        'Do completion code after copying data
        '--------------------------------------------------
        'Turn the constraints back on
        cSyncDBAccess.Tables.EnforceConstraints = True

        'Do a commit to clear the pending transaction since the SetAdo will work in the background
        Dim JetPath As String
        Dim SQLServer As String
        Dim SQLDBName As String
        ' The connection details are read before CommitTransaction, CloseDB and Dispose, because
        ' cAdoNet is replaced afterwards and the new instance needs the same JetPath, server and
        ' database name.
        JetPath = cAdoNet.JetPath
        SQLServer = cAdoNet.SQLServerName
        SQLDBName = cAdoNet.SQLDBName

        ' Commit comes before CloseDB so pending work is written before the connection closes;
        ' after Dispose the old instance is not used again, only the saved strings are.
        cAdoNet.CommitTransaction(True)
        cAdoNet.CloseDB(False)
        cAdoNet.Dispose()

        ' Adapters tied to the disposed connection are released before the table set is replaced
        ' and the new connection is bound.
        cSyncDBAccess.DataAdapterFreeAll()

        'Since the new database does not have constraints, this is safe
        cSyncDBAccess.Tables = New DBTables

        'Create a new connection without pooling
        cAdoNet = New SPIAdoNet(cSPI)
        cAdoNet.ConnectionPooling = False
        cAdoNet.SaveConnectionInfo(JetPath, SQLServer, SQLDBName)

        'Reset the cSyncDBAccess table
        cSyncDBAccess.SetAdoNet(cAdoNet)

        ' Len treats Nothing as zero, so a TruncatedText that was never set shows no message.
        If Len(TruncatedText) > 0 Then
            Call cSPI.SPIMsgBox(SPI_Msg(3816) & SPI_Msg(3817) & vbCrLf & vbCrLf)
        End If

    End Sub
    ''' <summary>
    ''' Copies SPI_Control rows from the old database, dropping unwanted items, renaming NTLogLevel,
    ''' capping JobLogLevel and, for sources older than 60, rewriting USN and Jrnl items from
    ''' per-schedule names to per-relationship names. Rows are read in ItemName order, which both
    ''' the log-level handling and the per-schedule cache rely on. UpgradeFrom is declared ByRef but
    ''' is only read here.
    ''' </summary>
    Private Sub CopyControlTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim Dr As DBTables.SPI_ControlRow
        Dim ItemName As String
        Dim Ord_ItemName As Integer
        Dim Ord_ItemDescription As Integer
        Dim Ord_IntegerValue As Integer
        Dim Ord_CurrencyValue As Integer
        Dim Ord_DateValue As Integer
        Dim Ord_FloatValue As Integer
        Dim Ord_StringValue As Integer
        Dim Ord_LastUser As Integer
        Dim Ord_LastAltered As Integer
        Dim NotSchedule As Boolean

        Dim Dr_Reader As DbDataReader = Nothing
        Dim ScheduleId As String
        ScheduleId = ""

        Dim Column_SQLCmd As SqlCommand
        Dim Column_OleDbCmd As OleDbCommand

        Dim IdComponents() As String

        'Translate USN, JournalGUID, QMainId into a structure tied to ScheduleId and Relationship, etc
        'Save off details for translation
        Dim ScheduleRelationshipServer As Dictionary(Of String, Integer())
        ' Maps a lowercased 'ServerId.drive' key to the distinct RelationIds of one schedule.
        ' Together with ScheduleId and QueueExists it carries state from one loop iteration to the
        ' next, and it is rebuilt only when a USN or Jrnl item names a different ScheduleId than
        ' the one before.
        ScheduleRelationshipServer = Nothing

        Dim RoutineId As Integer
        Dim QueueExists As Boolean

        '----------------------------------------------------------
        'All entries for Background and ArchiveRuleID will just be dropped
        '----------------------------------------------------------

        'Use primitives to transfer the records
        '----------------------------------------------------------
        Try
            ' The id returned here is passed to SPI_RoutinePop in the Finally block, so push and
            ' pop stay paired whether the copy succeeds or throws.
            RoutineId = cSPI.SPI_RoutinePush("SPISyncUtil.CopyControlTable", _
                                             -2)
            WelcomeForm.WelcomeMsg.Text = SPI_Msg(965)

            '----------------------------------------------------------
            'Copy table over electronically
            '----------------------------------------------------------
            Copy_ResetCounter()
            ' The in-memory table is emptied before the adapter is set up, so only rows read from
            ' the old database are saved.
            cSyncDBAccess.Tables.SPI_Control.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.SPI_Control,
                                          True)

            '------------------------------
            'Get a DataReader
            '------------------------------
            Copy_ResetCounter()

            ' Both commands return a DbDataReader, so the loop below is the same for either source
            ' type. ORDER BY ItemName makes items with the same prefix and schedule arrive one
            ' after another.
            If cOldAdoNet.IsSqlServer Then
                Column_SQLCmd = New SqlCommand("SELECT * from SPI_Control Order by ItemName",
                                           OldDB_SQLConnection)
                Dr_Reader = Column_SQLCmd.ExecuteReader
            Else
                Column_OleDbCmd = New OleDbCommand("SELECT * from SPI_Control Order by ItemName",
                                           OldDB_OleConnection)
                Dr_Reader = Column_OleDbCmd.ExecuteReader
            End If

            '----------------------------------------------------------
            'Get the relative location of the columns
            '----------------------------------------------------------
            With Dr_Reader
                ' Ordinals are looked up once by column name, so the reads below do not depend on
                ' the column order of SELECT *; a missing column throws here before any row is
                ' read.
                Ord_ItemName = .GetOrdinal("ItemName")
                Ord_ItemDescription = .GetOrdinal("ItemDescription")
                Ord_IntegerValue = .GetOrdinal("IntegerValue")
                Ord_CurrencyValue = .GetOrdinal("CurrencyValue")
                Ord_DateValue = .GetOrdinal("DateValue")
                Ord_FloatValue = .GetOrdinal("FloatValue")
                Ord_StringValue = .GetOrdinal("StringValue")
                Ord_LastUser = .GetOrdinal("LastUser")
                Ord_LastAltered = .GetOrdinal("LastAltered")

                'Read the first record populating those fields that are the same
                While Dr_Reader.Read
                    ' Called once per row, before any work is done on it.
                    Copy_TestCancel()

                    ' ItemName is read without a null check, so each source row is expected to
                    ' have one.
                    ItemName = .GetString(Ord_ItemName)

                    'Skip records that we no longer want
                    Select Case Left$(ItemName, 6)
                        ' Items are dropped by prefix first: any name whose first six characters
                        ' match one of these cases is not copied.
                        Case "DBVers" : Continue While
                        Case "AppLow" : Continue While
                        Case "FileId" : Continue While
                        Case "NodeId" : Continue While
                        Case Else
                            ' The QID test is case sensitive, while the TEST test uppercases
                            ' first, so 'test1', 'Test1' and 'TEST1' are all dropped.
                            If Left$(ItemName, 3) = "QID" Then Continue While
                            If Left$(ItemName, 4).ToUpper = "TEST" Then Continue While

                            'Skip bad values
                            Select Case ItemName
                                ' These exact-name matches are case sensitive, which is why both
                                ' IntervalID and IntervalId are listed.
                                Case "AppLowVersion" : Continue While
                                Case "DBVersion" : Continue While
                                Case "PriorityId" : Continue While
                                Case "RelationId" : Continue While
                                Case "ScheduleId" : Continue While
                                Case "ServerId" : Continue While
                                Case "Token" : Continue While
                                Case "IntervalID" : Continue While
                                Case "IntervalId" : Continue While
                                Case "LicRTSerial" : Continue While
                                Case "LicSerial" : Continue While
                                Case "Background" : Continue While
                                Case "CopyPriority" : Continue While
                                Case "DisableFileCache" : Continue While
                                Case "ArchiveRuleId" : Continue While
                                Case "FileCopy" : Continue While
                                Case "DatabaseGUID" : Continue While
                                Case "ProductName" : Continue While
                                Case "LicFileDate" : Continue While
                                Case Else
                                    ' For sources older than 60, USN and Jrnl items are rewritten
                                    ' rather than copied as they are; from 60 on they fall through
                                    ' to the ordinary copy below like any other item.
                                    If UpgradeFrom < 60 Then
                                        'Translate USN.234, JRNL, etc into various other ItemNames.
                                        'Update old journal scan pos
                                        If Left(ItemName, 3) = "USN" OrElse Left(ItemName, 4) = "Jrnl" Then
                                            'Extract ScheduleId 
                                            IdComponents = ItemName.Split(CChar("."))
                                            ' The prefix is stripped from the first dot-separated
                                            ' part, leaving the ScheduleId. Example: 'USN12.5.C:'
                                            ' splits into 'USN12', '5' and 'C:', giving ScheduleId
                                            ' '12'.
                                            If Left(ItemName, 3) = "USN" Then
                                                IdComponents(0) = IdComponents(0).Substring(3)
                                            Else
                                                IdComponents(0) = IdComponents(0).Substring(4)
                                            End If

                                            'Build up the translation table
                                            If IdComponents(0) <> ScheduleId Then
                                                ' A new ScheduleId resets the map and queries the
                                                ' old database again; later items for the same
                                                ' schedule reuse both the map and the QueueExists
                                                ' value from this pass.
                                                ScheduleRelationshipServer = New Dictionary(Of String, Integer())
                                                ScheduleId = IdComponents(0)

                                                'See if we have the Queue, if not do not save the USN otherwise we get the Queue being rebuilt.
                                                Try
                                                    Dim QueueCount As Object = Nothing
                                                    QueueExists = False
                                                    ' The count query appends ScheduleId to the table
                                                    ' name, and it runs only when ScheduleId is a
                                                    ' non-empty run of the digits 0 to 9; otherwise
                                                    ' QueueExists stays False and the item is dropped
                                                    ' further down.
                                                    If ScheduleId.Length > 0 AndAlso ScheduleId.All(Function(c) c >= "0"c AndAlso c <= "9"c) Then
                                                        cOldAdoNet.ExecuteCmd("Select count(*) from Queue" & ScheduleId, CommandType.Text, 600, Nothing, Nothing, QueueCount, True)
                                                        QueueExists = CInt(QueueCount) = 0
                                                    End If
                                                Catch ex As Exception
                                                    ' A failed count is recorded through SPI_ErrAttach
                                                    ' and treated as QueueExists False, so the item is
                                                    ' dropped rather than the whole copy stopping.
                                                    cSPI.SPI_ErrAttach(0, "", True, , , , , , ex)
                                                    QueueExists = False
                                                End Try

                                                If QueueExists Then

                                                    Dim RelDt As New DataTable
                                                    ' Lists each relationship of this schedule with its
                                                    ' server and root path, ordered by ServerId so the
                                                    ' rows of one server are adjacent for the grouping
                                                    ' loop below.
                                                    Call cOldAdoNet.FillDataTable("Select Distinct JD.RelationId, RP.ServerId, RP.RootPath From JobDefinitions as JD left " &
                                                                                        "Join RootPaths as RP on RP.RelationId = JD.RelationId " &
                                                                                        "Where JD.ScheduleId=" & ScheduleId & " Order by RP.ServerId", , , , , , , RelDt)

                                                    ' Server starts empty, so the first row opens a new
                                                    ' group without storing anything.
                                                    Dim RelationIDAry() As Integer = New Integer() {}
                                                    Dim Server As String = String.Empty
                                                    Dim ServerIdAndPath As String
                                                    For I As Integer = 0 To RelDt.Rows.Count - 1
                                                        ' The key is ServerId, a dot and the first two
                                                        ' characters of RootPath, lowercased; ServerId 5
                                                        ' with RootPath 'C:\Data' gives '5.c:'.
                                                        ServerIdAndPath = CStr(RelDt.Rows(I)("ServerId")) & "." & CStr(RelDt.Rows(I)("RootPath")).Substring(0, 2)
                                                        ServerIdAndPath = ServerIdAndPath.ToLower
                                                        ' When the key changes, the group collected for the
                                                        ' previous key is stored, and only the first group
                                                        ' for a key is kept. Example: rows (10, 5, C:\a),
                                                        ' (11, 5, C:\b), (12, 5, D:\x) give '5.c:' mapped to
                                                        ' {10, 11} and '5.d:' mapped to {12}.
                                                        If ServerIdAndPath <> Server Then
                                                            If Len(Server) > 0 AndAlso RelationIDAry.Length > 0 AndAlso Not ScheduleRelationshipServer.Keys.Contains(Server) Then
                                                                ScheduleRelationshipServer.Add(Server, RelationIDAry)
                                                            End If
                                                            Server = ServerIdAndPath
                                                            RelationIDAry = New Integer() {}
                                                        End If
                                                        Dim RelationId As Integer = CInt(RelDt.Rows(I)("RelationId"))
                                                        ' RelationIds stay distinct within a group; the
                                                        ' array grows by one with ReDim Preserve for each
                                                        ' new id.
                                                        If Not RelationIDAry.Contains(RelationId) Then
                                                            ReDim Preserve RelationIDAry(UBound(RelationIDAry) + 1)
                                                            RelationIDAry(UBound(RelationIDAry)) = RelationId
                                                        End If
                                                    Next

                                                    ' The loop stores a group only when the key changes,
                                                    ' so the last group is added here under the same
                                                    ' conditions.
                                                    If Len(Server) > 0 AndAlso RelationIDAry.Length > 0 AndAlso Not ScheduleRelationshipServer.Keys.Contains(Server) Then
                                                        ScheduleRelationshipServer.Add(Server, RelationIDAry)
                                                    End If
                                                End If
                                            End If

                                            If QueueExists Then
                                                'Find the matching server and process journey/journal info
                                                Dim Server As String = (IdComponents(1) & "." & IdComponents(2)).ToLower
                                                ' The item's key is built from its second and third
                                                ' dot-separated parts in the same way as the map
                                                ' keys, so 'USN12.5.C:' looks up '5.c:'. With no
                                                ' match nothing is added, and the Continue While
                                                ' below drops the item.
                                                If ScheduleRelationshipServer.Keys.Contains(Server) Then
                                                    Dim pAry() As Integer = ScheduleRelationshipServer.Item(Server)
                                                    ' One row is produced per RelationId in the group,
                                                    ' named by the source prefix, the RelationId and the
                                                    ' key; RelationId 10 with key '5.c:' gives
                                                    ' 'USN.10.5.c:' for a USN item or 'Jrnl.10.5.c:' for
                                                    ' a Jrnl item.
                                                    For Each RelationId As Integer In pAry
                                                        'Copy over relevant data
                                                        Dim NewItemName As String = "Jrnl."
                                                        If Left(ItemName, 3) = "USN" Then
                                                            NewItemName = "USN."
                                                        End If
                                                        NewItemName &= RelationId.ToString & "." & Server
                                                        Dr = cSyncDBAccess.Tables.SPI_Control.FindByItemName(NewItemName)
                                                        If Not Dr Is Nothing Then
                                                            'Since we get duplicates from 50 to 60 (plus one Journal scan per schedule) just remove any dupes
                                                            cSyncDBAccess.Tables.SPI_Control.Rows.Remove(Dr)
                                                        Else
                                                            'ItemName is unique input
                                                            Dr = cSyncDBAccess.Tables.SPI_Control.NewSPI_ControlRow
                                                            Dr.ItemName = NewItemName
                                                            Dim NewItemDescription As String = ""
                                                            ' Null description, string value and last user
                                                            ' become empty strings, null CurrencyValue and
                                                            ' FloatValue become 0, and null DateValue becomes
                                                            ' 1/1/1900; IntegerValue and LastAltered are read
                                                            ' without a null check. The ordinary copy below
                                                            ' applies the same rules.
                                                            If Not Dr_Reader.IsDBNull(Ord_ItemDescription) Then NewItemDescription = .GetString(Ord_ItemDescription)
                                                            Dr.ItemDescription = MaxTextValue(NewItemDescription, "SPI_Control description for: " & NewItemName, False)
                                                            Dr.IntegerValue = .GetInt32(Ord_IntegerValue)
                                                            If Dr_Reader.IsDBNull(Ord_CurrencyValue) Then
                                                                Dr.CurrencyValue = 0
                                                            Else
                                                                Dr.CurrencyValue = .GetDecimal(Ord_CurrencyValue)
                                                            End If
                                                            If Dr_Reader.IsDBNull(Ord_DateValue) Then
                                                                Dr.DateValue = #1/1/1900#
                                                            Else
                                                                Dr.DateValue = SPI_UseDBDateZero(.GetValue(Ord_DateValue), False)
                                                            End If
                                                            If Dr_Reader.IsDBNull(Ord_FloatValue) Then
                                                                Dr.FloatValue = 0
                                                            Else
                                                                Dr.FloatValue = .GetDouble(Ord_FloatValue)
                                                            End If
                                                            Dim NewStringValue As String = ""
                                                            If Not Dr_Reader.IsDBNull(Ord_StringValue) Then NewStringValue = .GetString(Ord_StringValue)
                                                            Dr.StringValue = MaxTextValue(NewStringValue, "SPI_Control string value for: " & ItemName, False)
                                                            Dim NewLastUser As String = ""
                                                            If Not Dr_Reader.IsDBNull(Ord_LastUser) Then NewLastUser = .GetString(Ord_LastUser)
                                                            Dr.LastUser = NewLastUser
                                                            Dr.LastAltered = .GetDateTime(Ord_LastAltered)

                                                            ' These rows get no 200-row save check; they are
                                                            ' written with the rest of the table after the loop.
                                                            cSyncDBAccess.Tables.SPI_Control.AddSPI_ControlRow(Dr)
                                                        End If
                                                    Next
                                                End If
                                            End If
                                            ' Every USN or Jrnl item of a pre-60 source stops
                                            ' here, whether or not it was translated, so its
                                            ' source name is never copied.
                                            Continue While
                                        End If
                                    End If

                                    'Translate legacy names to current names
                                    If ItemName = "NTLogLevel" Then
                                        ' The first of NTLogLevel and WinLogLevel that the reader
                                        ' returns sets NotSchedule and is kept under the name
                                        ' WinLogLevel; any later one is skipped. In ItemName order
                                        ' NTLogLevel comes first, so its value is stored as
                                        ' WinLogLevel and the source WinLogLevel row is dropped.
                                        If NotSchedule Then
                                            Continue While
                                        Else
                                            ItemName = "WinLogLevel"
                                            NotSchedule = True
                                        End If
                                    ElseIf ItemName = "WinLogLevel" Then
                                        If NotSchedule Then
                                            Continue While
                                        Else
                                            NotSchedule = True
                                        End If
                                    End If

                                    'ItemName is unique input
                                    Dr = cSyncDBAccess.Tables.SPI_Control.NewSPI_ControlRow
                                    Dr.ItemName = ItemName
                                    Dim ItemDescription As String = ""
                                    If Not Dr_Reader.IsDBNull(Ord_ItemDescription) Then ItemDescription = .GetString(Ord_ItemDescription)
                                    Dr.ItemDescription = MaxTextValue(ItemDescription, "SPI_Control description for: " & ItemName, False)
                                    Dr.IntegerValue = .GetInt32(Ord_IntegerValue)
                                    ' JobLogLevel values above 30 are lowered to 30; for example,
                                    ' 50 is stored as 30 while 20 is kept.
                                    If ItemName = "JobLogLevel" Then
                                        If Dr.IntegerValue > 30 Then
                                            Dr.IntegerValue = 30
                                        End If
                                    End If
                                    If Dr_Reader.IsDBNull(Ord_CurrencyValue) Then
                                        Dr.CurrencyValue = 0
                                    Else
                                        Dr.CurrencyValue = .GetDecimal(Ord_CurrencyValue)
                                    End If
                                    If Dr_Reader.IsDBNull(Ord_DateValue) Then
                                        Dr.DateValue = #1/1/1900#
                                    Else
                                        Dr.DateValue = SPI_UseDBDateZero(.GetValue(Ord_DateValue), False)
                                    End If
                                    If Dr_Reader.IsDBNull(Ord_FloatValue) Then
                                        Dr.FloatValue = 0
                                    Else
                                        Dr.FloatValue = .GetDouble(Ord_FloatValue)
                                    End If
                                    Dim StringValue As String = ""
                                    If Not Dr_Reader.IsDBNull(Ord_StringValue) Then StringValue = .GetString(Ord_StringValue)
                                    Dr.StringValue = MaxTextValue(StringValue, "SPI_Control string value for: " & ItemName, False)
                                    Dim LastUser As String = ""
                                    If Not Dr_Reader.IsDBNull(Ord_LastUser) Then LastUser = .GetString(Ord_LastUser)
                                    Dr.LastUser = LastUser
                                    Dr.LastAltered = .GetDateTime(Ord_LastAltered)

                                    cSyncDBAccess.Tables.SPI_Control.AddSPI_ControlRow(Dr)
                                    ' Once the in-memory table holds 200 or more rows,
                                    ' DataAdapterUpdate is called after each added row; whatever
                                    ' remains is saved after the loop.
                                    If cSyncDBAccess.Tables.SPI_Control.Rows.Count >= 200 Then
                                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SPI_Control)
                                    End If
                            End Select
                    End Select
                End While
            End With

            '----------------------------------------------------------
            'Release any connections
            '----------------------------------------------------------
            If Not Dr_Reader Is Nothing Then
                ' The reader is closed before the final save so the old connection is free for
                ' other commands; the Finally block repeats this check for the error path.
                Dr_Reader.Close()
                Dr_Reader = Nothing
            End If

            '----------------------------------------------------------
            'Save out last remaining records
            '----------------------------------------------------------
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SPI_Control)
            ' After the final save the adapter is freed and the in-memory rows are cleared,
            ' leaving the table empty for the next step.
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.SPI_Control)
            cSyncDBAccess.Tables.SPI_Control.Clear()

        Catch ex As Exception
            ' The exception is rethrown unchanged; the Finally block still closes the reader and
            ' pops the routine.
            Throw
        Finally
            If Not Dr_Reader Is Nothing Then
                Dr_Reader.Close()
                Dr_Reader = Nothing
            End If
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Sub
    ''' <summary>
    ''' Copies the Servers table from the old database, filling in columns the source version lacks,
    ''' giving duplicate AgentAccessName values a numeric prefix, and computing Security and
    ''' Security2 for each row. At the end it sets the ServerId control value to the highest
    ''' ServerId copied.
    ''' </summary>
    Private Sub CopyServersTable(Optional ByRef UpgradeFrom As Integer = 60)
        'Read the first record populating those fields that are the same
        Dim Ord_ServerName As Integer
        Dim Ord_Flags As Integer
        Dim Ord_ServerId As Integer
        Dim Ord_AgentAccessName As Integer
        Dim Ord_Provider As Integer
        Dim Ord_NetType As Integer
        Dim Ord_NetSubType As Integer
        Dim Ord_SV_Type As Integer
        Dim Ord_VersionMajor As Integer
        Dim Ord_VersionMinor As Integer
        Dim Ord_Security2 As Integer
        Dim Ord_DateChecked As Integer
        Dim Ord_AgentReg1 As Integer
        Dim Ord_AgentReg2 As Integer
        Dim Ord_SID As Integer
        Dim Ord_DomainName As Integer
        Dim Ord_SV_Flags As Integer
        Dim Ord_PortNumber As Integer
        Dim Ord_EventLogLevel As Integer
        Dim Ord_AgentVerMajor As Integer
        Dim Ord_AgentVerMinor As Integer
        Dim Ord_AgentRelMajor As Integer
        Dim Ord_AgentRelMinor As Integer
        Dim Ord_Usage As Integer
        Dim Ord_NAUsage As Integer
        Dim RoutineId As Integer
        Dim Dr_Reader As DbDataReader = Nothing      'This variable needed to release the datareader
        Try
            RoutineId = cSPI.SPI_RoutinePush("SPISyncUtil.CopyServersTable", _
                                             -2)
            Dim sSQL As String
            Dim Dt As DataTable

            WelcomeForm.WelcomeMsg.Text = SPI_Msg(966)

            '----------------------------------------------------------
            'Copy table over electronically
            '----------------------------------------------------------
            Copy_ResetCounter()
            cSyncDBAccess.Tables.Servers.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Servers,
                                          True)

            '------------------------------
            'Get a DataReader
            '------------------------------
            Copy_ResetCounter()
            sSQL = _
                "SELECT * from Servers"

            '------------------------------
            'Get a DataReader
            '------------------------------
            If cOldAdoNet.IsSqlServer Then
                ' Servers is read without ORDER BY, so rows arrive in source order, and that order
                ' decides which server keeps a duplicated AgentAccessName and which one gets a
                ' numeric prefix.
                Dim Column_SQLCmd As New SqlCommand(sSQL, _
                                           OldDB_SQLConnection)
                Dr_Reader = Column_SQLCmd.ExecuteReader
            Else
                Dim Column_OleDbCmd As New OleDbCommand(sSQL, _
                                           OldDB_OleConnection)
                Dr_Reader = Column_OleDbCmd.ExecuteReader
            End If

            '------------------------------
            'Get the relative location of the columns
            '------------------------------
            With Dr_Reader
                Ord_ServerName = .GetOrdinal("ServerName")
                Ord_Flags = .GetOrdinal("Flags")

                ' Sources of 32 or below have only ServerName and Flags; from 33 the detail
                ' columns exist, from 50 PortNumber and EventLogLevel, and from 62 the agent
                ' version columns. Ordinals that are not looked up stay 0 and are read only in
                ' branches guarded by the same version tests.
                If UpgradeFrom > 32 Then
                    Ord_ServerId = .GetOrdinal("ServerId")
                    Ord_AgentAccessName = .GetOrdinal("AgentAccessName")
                    Ord_Provider = .GetOrdinal("Provider")
                    Ord_NetType = .GetOrdinal("NetType")
                    Ord_NetSubType = .GetOrdinal("NetSubType")
                    Ord_SV_Type = .GetOrdinal("SV_Type")
                    Ord_VersionMajor = .GetOrdinal("VersionMajor")
                    Ord_VersionMinor = .GetOrdinal("VersionMinor")
                    Ord_Security2 = .GetOrdinal("Security2")
                    Ord_DateChecked = .GetOrdinal("DateChecked")
                    Ord_AgentReg1 = .GetOrdinal("AgentReg1")
                    Ord_AgentReg2 = .GetOrdinal("AgentReg2")
                    Ord_SID = .GetOrdinal("SID")
                    Ord_DomainName = .GetOrdinal("DomainName")
                    Ord_SV_Flags = .GetOrdinal("SV_Flags")
                    If UpgradeFrom >= 50 Then
                        Ord_PortNumber = .GetOrdinal("PortNumber")
                        Ord_EventLogLevel = .GetOrdinal("EventLogLevel")
                    Else
                        Ord_Usage = .GetOrdinal("Usage")
                        Ord_NAUsage = .GetOrdinal("NAUsage")
                    End If
                    If UpgradeFrom >= 62 Then
                        Ord_AgentVerMajor = .GetOrdinal("AgentVerMajor")
                        Ord_AgentVerMinor = .GetOrdinal("AgentVerMinor")
                        Ord_AgentRelMajor = .GetOrdinal("AgentRelMajor")
                        Ord_AgentRelMinor = .GetOrdinal("AgentRelMinor")
                    End If

                End If

                Dim NewServerId As Integer
                Dim NewRow As DBTables.ServersRow
                While Dr_Reader.Read
                    Copy_TestCancel()

                    '----------------------------------------------------------
                    'Copy data from one row to the other
                    '----------------------------------------------------------
                    NewRow = cSyncDBAccess.Tables.Servers.NewServersRow
                    NewRow.ServerName = _
                            .GetString(Ord_ServerName)
                    ' Bit value 8192 is set in the Flags of every copied server, whatever the
                    ' source value.
                    NewRow.Flags = _
                            .GetInt32(Ord_Flags) _
                            Or 8192
                    ' A source of 32 or below has no ServerId column. A fresh id is taken from the
                    ' ServerId counter of the new database, and the other columns get defaults.
                    If UpgradeFrom <= 32 Then
                        'Add in added fields needed
                        'Add in new server Id
                        NewServerId = cAdoNet.ControlNumIncrement("ServerId", 1)
                        NewRow.Flags = NewRow.Flags Or 8192
                        NewRow.ServerId = NewServerId
                        NewRow.AgentAccessName = ""
                        NewRow.Provider = ""
                        NewRow.NetType = 0
                        NewRow.NetSubType = 0
                        NewRow.SV_Type = 0
                        NewRow.VersionMajor = 0
                        NewRow.VersionMinor = 0
                        NewRow.DomainName = ""
                        NewRow.SV_Flags = 0
                        NewRow.DateChecked = #1/1/1900#
                        NewRow.AgentReg1 = ""
                        NewRow.AgentReg2 = ""
                        NewRow.SID = ""
                        NewRow.PortNumber = 0
                        NewRow.EventLogLevel = 0
                    Else
                        ' Here ServerId and the other detail columns come straight from the
                        ' source; the reads without a null test expect those columns to be
                        ' non-null.
                        NewRow.ServerId = _
                                .GetInt32(Ord_ServerId)
                        NewRow.AgentAccessName = _
                                .GetString(Ord_AgentAccessName)
                        NewRow.Provider = _
                                .GetString(Ord_Provider)
                        NewRow.NetType = _
                                .GetInt16(Ord_NetType)
                        NewRow.NetSubType = _
                                .GetInt32(Ord_NetSubType)
                        NewRow.SV_Type = _
                                .GetInt32(Ord_SV_Type)
                        NewRow.VersionMajor = _
                                .GetInt32(Ord_VersionMajor)
                        NewRow.VersionMinor = _
                                .GetInt32(Ord_VersionMinor)
                        NewRow.Security2 = _
                                .GetInt32(Ord_Security2)
                        NewRow.DateChecked = _
                                SPI_UseDBDateZero(.GetValue(Ord_DateChecked), False)
                        ' AgentReg1 and AgentReg2 pass through UpgradeTranslations, with selector
                        ' 1 or 2, only when they hold text; null or empty values become empty
                        ' strings.
                        If Dr_Reader.IsDBNull(Ord_AgentReg1) OrElse
                          Len(.GetString(Ord_AgentReg1)) = 0 Then
                            NewRow.AgentReg1 = ""
                        Else
                            NewRow.AgentReg1 = _
                                    UpgradeTranslations(.GetString(Ord_AgentReg1), 1)
                        End If
                        If Dr_Reader.IsDBNull(Ord_AgentReg2) OrElse
                          Len(.GetString(Ord_AgentReg2)) = 0 Then
                            NewRow.AgentReg2 = ""
                        Else
                            NewRow.AgentReg2 = _
                                    UpgradeTranslations(.GetString(Ord_AgentReg2), 2)
                        End If
                        NewRow.SID = _
                                .GetString(Ord_SID)
                        NewRow.DomainName = _
                                .GetString(Ord_DomainName)
                        NewRow.SV_Flags = _
                                .GetInt32(Ord_SV_Flags)

                        ' Sources from 33 to 49 have no PortNumber or EventLogLevel columns, so
                        ' both are set to 0.
                        If UpgradeFrom >= 50 Then
                            NewRow.PortNumber = _
                                    .GetInt32(Ord_PortNumber)
                            NewRow.EventLogLevel = _
                                    .GetInt16(Ord_EventLogLevel)
                        Else
                            NewRow.PortNumber = 0
                            NewRow.EventLogLevel = 0
                        End If
                    End If

                    '----------------------------------------------------------
                    'Address any changes due from upgrades
                    '----------------------------------------------------------
                    If UpgradeFrom < 60 Then
                        'Kill the SID as this new for the 62 release on 620
                        If (NewRow.Flags And 2) = 0 Then
                            ' For sources older than 60, SV_Type is kept only when bit value 2 of
                            ' Flags is set, and SID is emptied in every case.
                            NewRow.SV_Type = 0
                        End If
                        NewRow.SID = ""
                    End If

                    ' The four agent version columns are read only from 62 on; older sources get 0
                    ' for each of them.
                    If UpgradeFrom >= 62 Then
                        NewRow.AgentVerMajor = .GetInt16(Ord_AgentVerMajor)
                        NewRow.AgentVerMinor = .GetInt16(Ord_AgentVerMinor)
                        NewRow.AgentRelMajor = .GetInt16(Ord_AgentRelMajor)
                        NewRow.AgentRelMinor = .GetInt16(Ord_AgentRelMinor)
                    Else
                        NewRow.AgentVerMajor = 0
                        NewRow.AgentVerMinor = 0
                        NewRow.AgentRelMajor = 0
                        NewRow.AgentRelMinor = 0
                    End If

                    'If Agent access name is blank then use the server name instead.
                    If Len(NewRow.AgentAccessName) = 0 Then
                        NewRow.AgentAccessName = NewRow.ServerName
                    End If
                    ' AgentAccessName must be unique among the rows already in the in-memory
                    ' Servers table. The loop tries the name, then '1.' plus the name, '2.' plus
                    ' the name and so on until Select finds no match; a second server named 'host'
                    ' becomes '1.host'. The user is told about any change.
                    Dim ind As Integer = 0
                    Dim agentAccessName As String = NewRow.AgentAccessName
                    While True
                        ' Single quotes are doubled so the name can sit inside the quoted
                        ' DataTable filter expression.
                        Dim Drows() As DBTables.ServersRow = cSyncDBAccess.Tables.Servers.Select("AgentAccessName='" & Replace(NewRow.AgentAccessName, "'", "''") & "'")
                        If Drows.Length = 0 Then
                            Exit While
                        End If
                        ind += 1
                        NewRow.AgentAccessName = ind.ToString & "." & agentAccessName
                    End While
                    If ind <> 0 Then
                        cSPI.SPIMsgBox(String.Format("Server Name={0} specified a duplicate DNS/IP address of '{1}'. This has been changed to '{2}' to keep the value unique. ", NewRow.ServerName, agentAccessName, NewRow.AgentAccessName))

                    End If

                    ' Security is computed from the source ServerName with TranslateTo and
                    ' selector 3 rather than copied. Security2 is then recalculated from the final
                    ' ServerId, NetType, NetSubType, DateChecked, Flags, version and SV values, so
                    ' it must come after every adjustment above.
                    NewRow.Security = SPICrypto.Symmetric.TranslateTo(.GetString(Ord_ServerName), 3)

                    'Calculate the Security2 value
                    NewRow.Security2 = SPIServerSet.Servers_Security2_Calc(NewRow.ServerId, NewRow.NetType, NewRow.NetSubType,
                                                          NewRow.DateChecked, NewRow.Flags, NewRow.VersionMajor,
                                                          NewRow.VersionMinor, NewRow.SV_Type, NewRow.SV_Flags)

                    cSyncDBAccess.Tables.Servers.AddServersRow(NewRow)
                    ' Same rule as for SPI_Control: once 200 rows are held, every added row
                    ' triggers a save.
                    If cSyncDBAccess.Tables.Servers.Rows.Count >= 200 Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Servers)
                    End If
                End While
            End With

            '----------------------------------------------------------
            'Save out last remaining records and release connections
            '----------------------------------------------------------
            If Not Dr_Reader Is Nothing Then
                Dr_Reader.Close()
                Dr_Reader = Nothing
            End If

            ' The reader is closed before this final save and before the ServerId query below runs
            ' on the new database.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Servers)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Servers)
            cSyncDBAccess.Tables.Servers.Clear()

            '----------------------------------------------------------
            'Reset the ServerId control value
            '----------------------------------------------------------
            Dim NewValue As Integer = cAdoNet.ControlNumIncrement("ServerId", 1)
            ' The ServerId control value ends up as the highest ServerId now in Servers, or 0 when
            ' the query returns no row or a null; servers 3, 7 and 12 give 12. The value from
            ' ControlNumIncrement just above is replaced.
            Dt = Nothing
            Call cAdoNet.FillDataTable("SELECT Max(ServerId) as MaxServerId FROM Servers ", Dt)
            If Dt Is Nothing OrElse Dt.Rows.Count = 0 Then
                NewValue = 0
            ElseIf IsDBNull(Dt.Rows(0).Item("MaxServerId")) Then
                NewValue = 0
            Else
                NewValue = CInt(Dt.Rows(0).Item("MaxServerId"))
            End If
            cAdoNet.ControlValueSet("ServerId", NewValue)

        Catch ex As Exception
            ' On failure the error is attached, and RejectChanges drops rows not yet accepted from
            ' the in-memory table before the exception is rethrown.
            SPI_AssertErrAttach(ex)
            cSyncDBAccess.Tables.Servers.RejectChanges()
            Throw
        Finally
            If Not Dr_Reader Is Nothing Then
                Dr_Reader.Close()
                Dr_Reader = Nothing
            End If
            ' The routine id from SPI_RoutinePush is popped whether the copy ends normally or by
            ' an exception.
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Sub
#End Region
End Class
