Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports System
Imports Infragistics.Win.Misc
Imports System.Windows.Forms
Imports System.Data
Imports System.Threading
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADODB
Imports ADOX
Imports SyncDBLib

Partial Public Class SPISyncUtil
    Implements System.IDisposable

    Private NewDataSource As String
    Private NewSQLServer As String
    Private NewSQLDatabase As String
    ''' <summary>
    ''' When True, no Jet rename happens and the "target database populated" message is shown
    ''' instead.
    ''' </summary>
    Private CopyToExistingDB As Boolean
    ''' <summary>
    ''' Shown in the Jet result message, and used with "_old" appended as the SQL database name to
    ''' drop.
    ''' </summary>
    Private BackupDBPath As String

    ''' <summary>
    ''' These two flags only change the message shown after the version 32 upgrade.
    ''' </summary>
    Private MonitorUpgrade As Boolean
    Private MonitorHeld As Boolean

    ''' <summary>
    ''' Shown in the SQL result message only.
    ''' </summary>
    Private BakDatabasePath As String

    ''' <summary>
    ''' Upgrades a version 32 database. Every table is copied into a freshly prepared database, the
    ''' connections are swapped and the outcome is reported. Returns False on failure, after the
    ''' original database has been restored where possible.
    ''' </summary>
    Private Function ConvertDatabase32ToCurrent() As Boolean

        Dim Result As Boolean = False
        Dim RoutineName As Integer

        Try
            RoutineName = cSPI.SPI_RoutinePush("SPISyncUtil.ConvertDatabase32ToCurrent", -2)

            'initialize the new database and open it
            CopyDatabasePrepare("~~New.mdb", NewSQLDatabase, NewSQLServer, NewDataSource)



            '****************************************************************************
            '*****************    Begin copy of the database tables        **************
            '****************************************************************************
            '** Note: The Relation sub-tables (anything besides RelationRootsTable,     **
            '**       RootPathsTable, JobDefinitions and JobLogTable) are created and   **
            '**       copied in a call to CopyRelationTables().                         **
            '****************************************************************************

            CopyControlTable(32)
            ' Kept after the control table, as in the 4x path, because folder generation depends
            ' on it.
            CreateDesktopFoldersTable()
            CopyServersTable(32)                        ' copy servers table
            CopyRelationRootsTable(32)                  ' copy relationroots
            CopyRootPathsTable(32)                      ' copy rootpaths
            CopySchedulerTable(32)
            CopySchedulesTable(32)
            CopyJobDefinitionsTable(32)                 ' copy jobdefinitionstable
            CopyRelationRulesTable(32)                  ' copy relationrules table
            CopyJobLogTable(32)                         ' copy joblog table
            CopyAlertDataTable(32)
            CopySmtpProfilesTable(32)
            CopyFtpProfilesTable(32)
            CopyPriorityDefinitionsTable(32)
            CopyMonitorIntervalsTable(32)

            CopyRelationTables(True, 32)                ' copy the RelateTo tables as a group.

            ' Security and the finish step run only after every table, including the relation
            ' group, has been copied.
            CreateDefaultSecurity()                     ' Create default security objects
            CopyDatabaseFinish()                        ' Complete database copy

            WelcomeForm.WelcomeMsg.Text = SPI_Msg(944)

            'clear any messages in the welcome message...
            Copy_ResetCounter()

            'release all the existing adapters
            cSyncDBAccess.DataAdapterFreeAll()

            'reinit the dataset
            cSyncDBAccess.Tables = New DBTables

            'ok close this database if open
            cAdoNet.CloseDB(True)

            ' The Finally block repeats these closes so an exception earlier still releases them.
            ' Setting each to Nothing makes the second pass do nothing on success.
            If OldDB_OleConnection IsNot Nothing Then
                If (OldDB_OleConnection.State = ConnectionState.Open) Then
                    OldDB_OleConnection.Close()
                End If
                OldDB_OleConnection.Dispose()
                OldDB_OleConnection = Nothing
            End If
            If OldDB_SQLConnection IsNot Nothing Then
                If (OldDB_SQLConnection.State = ConnectionState.Open) Then
                    OldDB_SQLConnection.Close()
                End If
                OldDB_SQLConnection.Dispose()
                OldDB_SQLConnection = Nothing
            End If
            'close the old old database if open
            If cOldAdoNet IsNot Nothing Then
                ' This reads cOldAdoNet's path and names, so it must run before cOldAdoNet is
                ' closed and disposed below.
                If NewDBFormat = "Jet" Then
                    cAdoNet.SaveConnectionInfo(cOldAdoNet.JetPath, cOldAdoNet.SQLServerName, cOldAdoNet.SQLDBName)
                End If

                cOldAdoNet.CloseDB(False)
                cOldAdoNet.Dispose()
                cOldAdoNet = Nothing
            End If

            ' Only a fresh Jet target is renamed into place. An existing target or a SQL database
            ' keeps its location.
            If CopyToExistingDB = False AndAlso NewDBFormat = "Jet" Then
                'we have the new one ready to rename
                If RenameJetDatabase() = False Then
                    ' A failed rename returns False. The old connection is already released
                    ' above, so the Finally block neither restores it nor deletes the copied file.
                    Result = False
                    Return Result
                End If
            End If

            'now open the new database
            cAdoNet.OpenDatabase("", False, True)

            Result = True 'we succeeded.

            ' The monitor notice is shown before the final result message. Text 948 is appended
            ' only when MonitorHeld is set.
            If MonitorUpgrade Then
                Dim sMsg As String
                sMsg = SPI_Msg(945)
                sMsg &= SPI_Msg(946)
                sMsg &= SPI_Msg(947)
                If MonitorHeld Then
                    sMsg &= vbCrLf & vbCrLf & SPI_Msg(948)
                End If
                cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If

            ' Exactly one closing message is shown. It is chosen by existing target first, then
            ' Jet, otherwise SQL.
            If CopyToExistingDB Then
                cSPI.SPIMsgBox("Your target database has been populated with your data and is ready for use. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            ElseIf NewDBFormat = "Jet" Then
                cSPI.SPIMsgBox(SPI_Msg(949) &
                                String.Format(SPI_Msg(3235), BackupDBPath, cSPI.ProductName), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            Else
                cSPI.SPIMsgBox(SPI_Msg(949) & _
                               String.Format(SPI_Msg(3253),
                                             BakDatabasePath, cSPI.ProductName), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                ' Only in the SQL branch is the database named BackupDBPath plus "_old" dropped,
                ' after the user has been told.
                DropSQLDatabase(BackupDBPath & "_old", cAdoNet.SQLServerName)
            End If

        Catch errAttach As System.Exception
            SPI_AssertErrAttach(errAttach, "", "")
            ' Error 1001 is still recorded by the assert above but is not raised as a critical
            ' notification.
            If cSPI.SPIErr_Number <> 1001 Then
                cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
            End If
        Finally
            ' Errors during cleanup are swallowed so they cannot replace the original exception or
            ' change Result.
            Try

                ' Restoring needs cOldAdoNet to still hold the original. Once the success path has
                ' disposed it, later failures skip this block and the new database stays in place.
                If Result = False AndAlso cAdoNet IsNot Nothing AndAlso cOldAdoNet IsNot Nothing Then
                    'we are failing out without completing the conversion
                    'restore the original converting database.
                    cAdoNet.CloseDB(False)
                    cAdoNet.Dispose()
                    cAdoNet = cOldAdoNet
                    cOldAdoNet = Nothing

                    'reset the syncdbaccess to the original database
                    cSyncDBAccess.SetAdoNet(cAdoNet)

                    'if the DB we failed on is a jet database then delete it 
                    'so the original is again active.
                    If NewDBFormat = "Jet" Then
                        Kill(NewDataSource)
                    End If
                End If

                If OldDB_OleConnection IsNot Nothing Then
                    If (OldDB_OleConnection.State = ConnectionState.Open) Then
                        OldDB_OleConnection.Close()
                    End If
                    OldDB_OleConnection.Dispose()
                    OldDB_OleConnection = Nothing
                End If
                If OldDB_SQLConnection IsNot Nothing Then
                    If (OldDB_SQLConnection.State = ConnectionState.Open) Then
                        OldDB_SQLConnection.Close()
                    End If
                    OldDB_SQLConnection.Dispose()
                    OldDB_SQLConnection = Nothing
                End If
                If cOldAdoNet IsNot Nothing Then
                    cOldAdoNet.CloseDB(False)
                    cOldAdoNet.Dispose()
                    cOldAdoNet = Nothing
                End If
                cSPI.SPI_RoutinePop(RoutineName)
            Catch errFinally As Exception
            End Try
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Same flow as the version 32 path, driven by UpgradeFrom. Licenses and relation agents are
    ''' copied here only. Archive rules and job statistics are copied only from 41 upward.
    ''' </summary>
    Private Function ConvertDatabase4xToCurrent(ByRef UpgradeFrom As Integer) As Boolean

        Dim Result As Boolean = False
        Dim RoutineName As Integer

        Try
            RoutineName = cSPI.SPI_RoutinePush("SPISyncUtil.ConvertDatabase4xToCurrent", -2)

            'initialize the new database and open it
            CopyDatabasePrepare("~~New.mdb", NewSQLDatabase, NewSQLServer, NewDataSource)

            'copy the control table - add the first control records
            CopyControlTable(UpgradeFrom)

            'must be called after the control table creation since it generates folders.
            CreateDesktopFoldersTable()

            'copy the tables
            CopyServersTable(UpgradeFrom)
            CopyLicensesTable(UpgradeFrom)

            'note that the relation tables are created and copied in the call at the end.
            CopyRelationRootsTable(UpgradeFrom)   'add to relationroots
            CopyRootPathsTable(UpgradeFrom)       'add to rootpathstable
            CopyRelationAgentsTable(UpgradeFrom)    'copy the legacy relate to table
            CopySchedulerTable(UpgradeFrom)
            CopySchedulesTable(UpgradeFrom)
            CopyJobDefinitionsTable(UpgradeFrom)
            ' Archive rules are only copied when upgrading from 41 or later.
            If UpgradeFrom >= 41 Then
                CopyArchiveRulesTable(UpgradeFrom)
            End If
            CopyRelationRulesTable(UpgradeFrom)
            CopyJobLogTable(UpgradeFrom)
            CopyAlertDataTable(UpgradeFrom)
            CopySmtpProfilesTable(UpgradeFrom)
            CopyFtpProfilesTable(UpgradeFrom)
            CopyPriorityDefinitionsTable(UpgradeFrom)
            CopyMonitorIntervalsTable(UpgradeFrom)
            ' Job statistics are only copied when upgrading from 41 or later.
            If UpgradeFrom >= 41 Then
                CopyJobStatisticsTable(UpgradeFrom)
            End If

            CopyRelationTables(False, UpgradeFrom)          ' copy the RelateTo tables as a group.
            'Do not convert the schedule for the new Monitor Interval method.  Prior acts as an active schedule if no interval active.
            CreateDefaultSecurity()                         ' Create default security objects
            CopyDatabaseFinish()                            ' Complete database copy

            WelcomeForm.WelcomeMsg.Text = SPI_Msg(944)

            'clear any messages in the welcome message...
            Copy_ResetCounter()

            'release all the existing adapters
            cSyncDBAccess.DataAdapterFreeAll()

            'reinit the dataset
            cSyncDBAccess.Tables = New DBTables

            'ok close this database if open
            cAdoNet.CloseDB(True)

            ' The Finally block repeats these closes so an exception earlier still releases them.
            ' Setting each to Nothing makes the second pass do nothing on success.
            If OldDB_OleConnection IsNot Nothing Then
                If (OldDB_OleConnection.State = ConnectionState.Open) Then
                    OldDB_OleConnection.Close()
                End If
                OldDB_OleConnection.Dispose()
                OldDB_OleConnection = Nothing
            End If
            If OldDB_SQLConnection IsNot Nothing Then
                If (OldDB_SQLConnection.State = ConnectionState.Open) Then
                    OldDB_SQLConnection.Close()
                End If
                OldDB_SQLConnection.Dispose()
                OldDB_SQLConnection = Nothing
            End If
            'close the old old database if open
            If cOldAdoNet IsNot Nothing Then
                ' This reads cOldAdoNet's path and names, so it must run before cOldAdoNet is
                ' closed and disposed below.
                If NewDBFormat = "Jet" Then
                    cAdoNet.SaveConnectionInfo(cOldAdoNet.JetPath, cOldAdoNet.SQLServerName, cOldAdoNet.SQLDBName)
                End If
                cOldAdoNet.CloseDB(False)
                cOldAdoNet.Dispose()
                cOldAdoNet = Nothing
            End If

            If CopyToExistingDB = False AndAlso NewDBFormat = "Jet" Then
                'we have the new one ready to rename
                If RenameJetDatabase() = False Then
                    ' A failed rename returns False. The old connection is already released
                    ' above, so the Finally block neither restores it nor deletes the copied file.
                    Result = False
                    Return Result
                End If
            End If

            'now open the new database
            cAdoNet.OpenDatabase("", False, True)
            cAdoNet.CloseDB(False)

            Result = True 'we succeeded.

            If CopyToExistingDB Then
                cSPI.SPIMsgBox("Your target database has been populated with your data and is ready for use. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            ElseIf NewDBFormat = "Jet" Then
                cSPI.SPIMsgBox(SPI_Msg(949) &
                                String.Format(SPI_Msg(3235), BackupDBPath, cSPI.ProductName), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            Else
                cSPI.SPIMsgBox(SPI_Msg(949) & _
                               String.Format(SPI_Msg(3253),
                                             BakDatabasePath, cSPI.ProductName), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                ' Only in the SQL branch is the database named BackupDBPath plus "_old" dropped,
                ' after the user has been told.
                DropSQLDatabase(BackupDBPath & "_old", cAdoNet.SQLServerName)
            End If

        Catch errAttach As System.Exception
            SPI_AssertErrAttach(errAttach, "", "")
            If cSPI.SPIErr_Number <> 1001 Then
                cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
            End If
        Finally
            ' Restoring needs cOldAdoNet to still hold the original. Once it has been disposed,
            ' this block is skipped.
            If Result = False AndAlso cAdoNet IsNot Nothing AndAlso cOldAdoNet IsNot Nothing Then
                'we are failing out without completing the conversion
                'restore the original converting database.
                cAdoNet.CloseDB(False)
                cAdoNet.Dispose()
                cAdoNet = cOldAdoNet
                cOldAdoNet = Nothing

                'reset the syncdbaccess to the original database
                cSyncDBAccess.SetAdoNet(cAdoNet)

                'if the DB we failed on is a jet database then delete it 
                'so the original is again active.
                If NewDBFormat = "Jet" Then
                    Kill(NewDataSource)
                End If
            End If

            If OldDB_OleConnection IsNot Nothing Then
                If (OldDB_OleConnection.State = ConnectionState.Open) Then
                    OldDB_OleConnection.Close()
                End If
                OldDB_OleConnection.Dispose()
                OldDB_OleConnection = Nothing
            End If
            If OldDB_SQLConnection IsNot Nothing Then
                If (OldDB_SQLConnection.State = ConnectionState.Open) Then
                    OldDB_SQLConnection.Close()
                End If
                OldDB_SQLConnection.Dispose()
                OldDB_SQLConnection = Nothing
            End If
            If cOldAdoNet IsNot Nothing Then
                cOldAdoNet.CloseDB(False)
                cOldAdoNet.Dispose()
                cOldAdoNet = Nothing
            End If
            cSPI.SPI_RoutinePop(RoutineName)
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Seeds Low, Normal and High priorities, but only when the loaded PriorityDefinitions table is
    ''' empty.
    ''' </summary>
    Private Sub SetDefaultPriorities()
        Dim StartupTraceID As Integer
        Try
            ' **** Set us up the DB ****
            StartupTraceID = cSPI.SPI_RoutinePush("SPISyncUtil.SetDefaultPriorities", -2)


            ' Exit Try jumps past End Try, so the routine pop at the end still runs. Existing rows
            ' are never overwritten or added to.
            If cSyncDBAccess.Tables.PriorityDefinitions.Rows.Count > 0 Then
                Exit Try ' Already set them
            End If
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.PriorityDefinitions, True, False, "")
            Dim PriorityRow As DBTables.PriorityDefinitionsRow
            PriorityRow = cSyncDBAccess.Tables.PriorityDefinitions.NewPriorityDefinitionsRow
            With PriorityRow
                .PriorityName = "Low"
                ' Each row takes its id from the PriorityId control counter, in Low, Normal, High
                ' order.
                .PriorityId = cAdoNet.ControlNumIncrement("PriorityId", 1, False, 0, 0)
                .MaxNetLoad = 50
                .EventDelay = 180 'every 3 minutes
                .TaskPriority = 0
                .NumThreads = 0
                .UseQOS = False
                .DelayVariation = -1
                .Latency = -1
                .MaxSduSize = 0
                .MinPolicedSize = -1
                .PeakBandwidth = 0
                .ServiceType = 2
                .TokenBucketSize = 8192
                ' 8192 * 160 = 1,310,720. It is the same for all three priorities, as are the
                ' bucket size and service type.
                .TokenRate = (8192 * 160)
                .LastAlterDate = System.DateTime.UtcNow
                .LastAlterUser = "System"
                .Flags = 0
            End With
            cSyncDBAccess.Tables.PriorityDefinitions.AddPriorityDefinitionsRow(PriorityRow)

            PriorityRow = cSyncDBAccess.Tables.PriorityDefinitions.NewPriorityDefinitionsRow
            With PriorityRow
                .PriorityName = "Normal"
                .PriorityId = cAdoNet.ControlNumIncrement("PriorityId", 1, False, 0, 0)
                Dim Reslt As Boolean
                ' This reads .PriorityId, so it must follow the id assignment above. The Normal
                ' row becomes the default priority.
                Reslt = cAdoNet.ControlValueSet("DefaultPriorityId", .PriorityId, Integer.MinValue, "") '30 second is the initially set default - seems very reasonable
                .MaxNetLoad = 100
                .EventDelay = 30 'every one half minute
                .TaskPriority = 2
                .NumThreads = 0
                .UseQOS = False
                .DelayVariation = -1
                .Latency = -1
                .MaxSduSize = 0
                .MinPolicedSize = -1
                .PeakBandwidth = 0
                .ServiceType = 2
                .TokenBucketSize = 8192
                .TokenRate = (8192 * 160)
                .LastAlterDate = System.DateTime.UtcNow
                .LastAlterUser = "System"
                .Flags = 0
            End With
            cSyncDBAccess.Tables.PriorityDefinitions.AddPriorityDefinitionsRow(PriorityRow)

            PriorityRow = cSyncDBAccess.Tables.PriorityDefinitions.NewPriorityDefinitionsRow
            With PriorityRow
                .PriorityName = "High"
                .PriorityId = cAdoNet.ControlNumIncrement("PriorityId", 1, False, 0, 0)
                .MaxNetLoad = 100
                .EventDelay = 5 ' every 5 seconds
                .TaskPriority = 3
                .NumThreads = 0
                .UseQOS = False
                .DelayVariation = -1
                .Latency = -1
                .MaxSduSize = 0
                .MinPolicedSize = -1
                .PeakBandwidth = 0
                .ServiceType = 2
                .TokenBucketSize = 8192
                .TokenRate = (8192 * 160)
                .LastAlterDate = System.DateTime.UtcNow
                .LastAlterUser = "System"
                .Flags = 0
            End With
            cSyncDBAccess.Tables.PriorityDefinitions.AddPriorityDefinitionsRow(PriorityRow)
            ' One update writes all three new rows. Clear then empties the local table so later
            ' code reloads from the database.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.PriorityDefinitions)
            cSyncDBAccess.Tables.PriorityDefinitions.Clear()
        Catch ex As Exception
            Throw
        End Try
        cSPI.SPI_RoutinePop(StartupTraceID)
    End Sub


End Class
