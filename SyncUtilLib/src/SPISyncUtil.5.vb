' Prepares the target database that the current sync database is copied into, handling Jet-to-Jet,
' Jet-to-SQL Server, SQL Server-to-Jet and SQL Server-to-SQL Server moves. The routine first
' offers to empty an oversized JobLog. It then moves the current connection into cOldAdoNet, opens
' a raw OleDb or SqlClient connection beside it, and builds a fresh cAdoNet for the target.
' Depending on NewDBFormat and CopyToExistingDB, it opens an existing database, reuses an empty
' one, or creates a new file or SQL Server database, deriving names from the source's file path.
' When a SQL Server database is converted onto itself, the source is backed up, restored under an
' "_old" name, dropped and recreated, and the old side is repointed at the restored copy. Finally
' the new connection is handed to cSyncDBAccess and its tables are initialized with constraint
' checking off.
Option Strict Off
Option Explicit On 
Imports ADOX
Imports ADODB
Imports vb = Microsoft.VisualBasic
Imports SPICommonLib
Imports SPIDBLib
Imports SPIAgentSetLib
Imports SyncDBLib
Imports System.Data
Imports System.Data.SqlClient
Imports SyncObjSecurityLib
Imports System.IO
Imports SPILicenseLib

Partial Public Class SPISyncUtil
    Implements IDisposable

    ''' <summary>
    ''' The optional parameters override derived values: DBName and DBServer pick the SQL Server
    ''' target (an empty server means "(local)"), DBFilePath replaces the derived data file path,
    ''' and DBSuffix is appended to the source path minus its extension for a Jet target. Results
    ''' are left in class-level fields (NewDataSource, NewSQLDatabase, NewSQLServer, BackupDBPath,
    ''' BakDatabasePath and the old and new connections) for the copy steps that follow.
    ''' </summary>
    Private Sub CopyDatabasePrepare(Optional ByVal DBSuffix As String = "~~New.mdb", Optional ByVal DBName As String = "", _
            Optional ByVal DBServer As String = "", Optional ByVal DBFilePath As String = "")
        Dim i As Object
        Dim lStackPos As Integer
        Dim lPos As Integer
        Dim lPos2 As Integer
        Dim vbResponse As MsgBoxResult
        Dim Success As Boolean
        Dim catDB As ADOX.Catalog
        Dim SyncConnection As SqlConnection
        Dim NewDB_TablesDT As DataTable
        Dim sLogFileIn As String
        Dim logicalName As String
        Dim logicalName_log As String
        Dim svrDBS As DataTable
        Dim drCur As DataRow
        Dim FileListDT As DataTable
        Dim sLogicalNames() As String
        Dim drTempRow As DataRow
        Dim SQLCmd As String
        Dim new_svrDBS As DataRow
        Dim new_DB_TablesDT As DataTable
        Dim SyncDBCmd As SqlCommand
        Dim sDBName As String
        Dim sServer As String

        Dim newFileName As String
        Dim newLogFileName As String
        Dim ConnectionsExist As Boolean
        Dim cancelled As Boolean

        ' Success starts True, meaning a target still has to be created. It is set False only when
        ' an existing target with no tables is found and opened, which skips creation and keeps
        ' that connection.
        Success = True
        newLogFileName = ""
        SyncConnection = Nothing
        Try
            lStackPos = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyDatabasePrepare", -2)

            ' Clears any earlier cancel request and the copy counter so a new run starts from
            ' zero.
            CancelRequested = False
            Copy_ResetCounter()

            ' The table cache is disposed and replaced with an empty DBTables so nothing from a
            ' previous copy carries into the new schema.
            If cSyncDBAccess.Tables IsNot Nothing Then
                cSyncDBAccess.Tables.Dispose()
                cSyncDBAccess.Tables = Nothing
            End If
            cSyncDBAccess.Tables = New DBTables


            SQLCmd = "Select count(*) as NumLogRecs from JobLog"
            i = Nothing
            ' The row count comes back through the by-reference argument i. If the query returns
            ' no scalar it stays Nothing, and the size check is skipped.
            cAdoNet.ExecuteCmd(SQLCmd, CommandType.Text, 600, Nothing, Nothing, i, True)
            If i IsNot Nothing Then
                ' Above 500000 rows the user gets a Yes/No/Cancel prompt. Cancel raises error 1001
                ' through SPI_ErrAttach, Yes empties JobLog before copying, and No leaves JobLog
                ' untouched.
                If CInt(i) > 500000 Then
                    vbResponse = cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(4008), CInt(i).ToString) & SPIMsgManager.SPI_Msg(4009) & _
                        SPIMsgManager.SPI_Msg(4010) & vbCrLf & vbCrLf & SPIMsgManager.SPI_Msg(4011) & SPIMsgManager.SPI_Msg(4012) & _
                        SPIMsgManager.SPI_Msg(4013), MsgBoxStyle.YesNoCancel, "", MsgBoxResult.Cancel)
                    If vbResponse = MsgBoxResult.Cancel Then
                        cSPI.SPI_ErrAttach(1001, SPIMsgManager.SPI_Msg(3239), True, True)
                    ElseIf vbResponse = MsgBoxResult.Yes Then
                        ' Jet has no TRUNCATE TABLE, so it uses DELETE. SQL Server tries TRUNCATE
                        ' first because it removes the rows without logging each one.
                        If cAdoNet.IsJet Then
                            SQLCmd = "Delete * from JobLog"
                        Else
                            SQLCmd = "truncate table JobLog"
                        End If
                        SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3240))
                        Try

                            cAdoNet.ExecuteCmd(SQLCmd, CommandType.Text, 600)
                        Catch ex As Exception
                            SPIMsgManager.SPI_AssertErrAttach(ex)
                            ' On Jet the DELETE is the only option, so its failure is rethrown. On
                            ' SQL Server a failed TRUNCATE, for example on a table referenced by a
                            ' foreign key, falls back to a row-by-row DELETE.
                            If cAdoNet.IsJet Then Throw
                            cAdoNet.ExecuteCmd("Delete From JobLog", CommandType.Text, 600)
                        End Try
                    End If

                End If
            End If


            'connect to database that is going to be copied
            cOldAdoNet = cAdoNet
            ' The current connection becomes the source side; a new source connection is built
            ' here only when none was open.
            If cOldAdoNet Is Nothing Then
                cOldAdoNet = New SPIAdoNet(cSPI)
                cOldAdoNet.ConnectionPooling = False
                cOldAdoNet.SaveConnectionInfo(cAdoNet.JetPath, cAdoNet.SQLServerName, cAdoNet.SQLDBName)
                cOldAdoNet.OpenDatabase("", False)
            End If

            ' A second, raw provider connection to the source is opened alongside cOldAdoNet and
            ' kept in a field for the copy routines that follow.
            If cOldAdoNet.IsSqlServer Then
                OldDB_SQLConnection = New SqlConnection(cOldAdoNet.SQLDBConnection.ConnectionString)
                OldDB_SQLConnection.Open()
            Else
                OldDB_OleConnection = New OleDb.OleDbConnection(cOldAdoNet.OleDBConnection.ConnectionString)
                OldDB_OleConnection.Open()

            End If
            'connect to copied database
            cAdoNet = Nothing
            ' From here cAdoNet refers to the target database. It is given connection details only
            ' in the branches below.
            cAdoNet = New SPIAdoNet(cSPI)
            ' The logical file names stay empty unless the SQL Server in-place path reads them
            ' from the backup.
            logicalName = "" : logicalName_log = ""

            If cOldAdoNet.IsJet Then
                OldDataSource = cOldAdoNet.JetPath
                ' lPos is the position of the last dot in the source path, or 0 if there is none.
                ' It is the base for the derived file names below.
                lPos = InStrRev(OldDataSource, ".", -1, CompareMethod.Text)
                If NewDBFormat = "Jet" Then
                    If Len(DBFilePath) = 0 Then
                        ' Example: source C:\Data\Sync.mdb gives lPos 13, so with the default
                        ' suffix the target is C:\Data\Sync~~New.mdb.
                        NewDataSource = Left(OldDataSource, lPos - 1) & DBSuffix
                    Else
                        NewDataSource = DBFilePath
                    End If

                    If Not CopyToExistingDB Then
                        ' The backup path drops the last four characters, so it assumes a
                        ' three-letter extension: C:\Data\Sync.mdb becomes C:\Data\Sync.bak.
                        BackupDBPath = Left(OldDataSource, Len(OldDataSource) - 4) & ".bak"

                        ' An existing backup file is checked only with the default suffix. The
                        ' user may refuse, which raises error 1001; otherwise the old backup is
                        ' deleted.
                        If DBSuffix = "~~New.mdb" Then
                            If File.Exists(BackupDBPath) Then
                                If cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(962, BackupDBPath), MsgBoxStyle.YesNo, , MsgBoxResult.Cancel) = MsgBoxResult.No Then
                                    cSPI.SPI_ErrAttach(1001, _
                                        SPIMsgManager.SPI_Msg(963), True, True)
                                End If
                                Kill(BackupDBPath)
                            End If
                        End If
                        If File.Exists(NewDataSource) Then
                            Try
                                ' A target file left from an earlier run is removed so the catalog
                                ' can create it fresh. If the first delete fails, the message is
                                ' logged and the delete is tried once more, letting a second
                                ' failure propagate.
                                Kill(NewDataSource)
                            Catch ex As Exception
                                cSPI.cSPILog.InsertMsg("Unable to use existing database", True, True)
                                Kill(NewDataSource)
                            End Try

                        End If
                        SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3241)) '"Creating new Jet database")
                    End If
                    cAdoNet.SaveConnectionInfo(NewDataSource)
                    catDB = New ADOX.Catalog
                    ' ADOX creates the empty Jet file from the connection string. The string the
                    ' catalog actually used is stored back and its connection closed, so
                    ' OpenDatabase opens the new file through cAdoNet alone.
                    catDB.Create(cAdoNet.DBConnString)
                    cAdoNet.DBConnString = CType(catDB.ActiveConnection, ADODB.Connection).ConnectionString
                    CType(catDB.ActiveConnection, ADODB.Connection).Close()
                    cAdoNet.OpenDatabase("", False)

                Else 'new is sql server
                    If CopyToExistingDB Then
                        ConnectionsExist = False
                        ' Copying into an existing SQL Server database only needs a connection; no
                        ' file names are derived and nothing is created.
                        NewSQLDatabase = DBName
                        If Len(DBServer) = 0 Then
                            NewSQLServer = "(local)"
                        Else
                            NewSQLServer = DBServer
                        End If
                        cAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
                        cAdoNet.OpenDatabase("", False)

                    Else
                        If lPos > 0 Then
                            If Len(DBName) = 0 Then
                                ' The database name is the source file name without folder or
                                ' extension: C:\Data\Sync.mdb gives Sync, with files
                                ' C:\Data\Sync.mdf and C:\Data\Sync_log.ldf.
                                NewSQLDatabase = Left(OldDataSource, lPos - 1)
                                lPos2 = InStrRev(NewSQLDatabase, "\", -1, CompareMethod.Text)
                                If lPos2 > 0 Then NewSQLDatabase = Mid(NewSQLDatabase, lPos2 + 1)
                            Else
                                NewSQLDatabase = DBName
                            End If
                            If Len(DBFilePath) = 0 Then
                                NewDataSource = Left(OldDataSource, lPos - 1) & ".mdf"
                                newLogFileName = Left(OldDataSource, lPos - 1) & "_log.ldf"
                            Else
                                NewDataSource = DBFilePath
                                ' A supplied file path also decides the log file: D:\Db\New.mdf
                                ' gives D:\Db\New_log.ldf, and a path with no dot simply gets
                                ' _log.ldf appended.
                                lPos = InStrRev(NewDataSource, ".", -1, CompareMethod.Text)
                                If lPos > 0 Then
                                    newLogFileName = Left(NewDataSource, lPos - 1) & "_log.ldf"
                                Else
                                    newLogFileName = NewDataSource & "_log.ldf"
                                End If
                            End If
                        Else
                            ' Without a dot in the source path, the whole path is the base, so the
                            ' .mdf and _log.ldf suffixes are appended directly.
                            If Len(DBName) = 0 Then
                                NewSQLDatabase = OldDataSource
                                lPos2 = InStrRev(NewSQLDatabase, "\", -1, CompareMethod.Text)
                                If lPos2 > 0 Then NewSQLDatabase = Mid(NewSQLDatabase, lPos2 + 1)
                            Else
                                NewSQLDatabase = DBName
                            End If
                            If Len(DBFilePath) = 0 Then
                                NewDataSource = OldDataSource & ".mdf"
                                newLogFileName = OldDataSource & "_log.ldf"
                            Else
                                NewDataSource = DBFilePath
                                lPos = InStrRev(NewDataSource, ".", -1, CompareMethod.Text)
                                If lPos > 0 Then
                                    newLogFileName = Left(NewDataSource, lPos - 1) & "_log.ldf"
                                Else
                                    newLogFileName = NewDataSource & "_log.ldf"
                                End If
                            End If
                        End If
                        If Len(DBServer) = 0 Then
                            NewSQLServer = "(local)"
                        Else
                            NewSQLServer = DBServer
                        End If
                        SPI_CreateDBStatus(String.Format(SPIMsgManager.SPI_Msg(3624), NewSQLServer))
                        ' Connects to Master with the login of the database layer,
                        ' so databases can be listed and created.
                        SyncConnection = New SqlConnection((New SPIAdoNet(cSPI) With {.SQLServerName = NewSQLServer, .SQLDBName = "Master"}).DBConnString)

                        ' The master connection is opened before listing databases. It is disposed
                        ' in each branch below, and again in Finally if an error leaves it open.
                        SyncConnection.Open()
                        svrDBS = SyncConnection.GetSchema("DataBases")

                        ' The target name is compared case-insensitively with each database on the
                        ' server. At most one match is examined, because both the success and
                        ' failure paths leave the loop.
                        For Each drCur In svrDBS.Rows
                            If StrComp(cSPI.SPI_StringFromObj(drCur.Item("database_name")), NewSQLDatabase, CompareMethod.Text) = 0 Then
                                Try 'utilize existing database if able
                                    cAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
                                    cAdoNet.OpenDatabase("", False)
                                    NewDB_TablesDT = cAdoNet.SQLDBConnection.GetSchema("Tables")
                                    ' An existing database with no tables is taken over as the
                                    ' target with its connection already open, so Success is
                                    ' cleared to skip CREATE DATABASE.
                                    If NewDB_TablesDT.Rows.Count <= 0 Then
                                        Success = False
                                    End If
                                    Exit For
                                Catch ex As Exception
                                    cSPI.cSPILog.InsertMsg("Unable to use existing database", True, True)
                                    Exit For
                                End Try
                            End If
                        Next
                        If Success Then
                            SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3242))
                            ' Identifiers are bracket-quoted with ] doubled, and string literals
                            ' have ' doubled, so names containing those characters still form
                            ' valid T-SQL. The primary file starts at 10 MB and grows by 5 MB; the
                            ' log starts at 2 MB and grows by 10%.
                            SQLCmd = "CREATE DATABASE [" & Replace(NewSQLDatabase, "]", "]]") & "] ON PRIMARY (NAME = '" & _
                                Replace(NewSQLDatabase, "'", "''") & "', FILENAME = '" & Replace(NewDataSource, "'", "''") & _
                                "', SIZE = 10, FILEGROWTH = 5MB) LOG ON (NAME = '" & Replace(NewSQLDatabase, "'", "''") & _
                                "_log', FILENAME = '" & Replace(newLogFileName, "'", "''") & "', SIZE = 2, FILEGROWTH = 10%) COLLATE Latin1_General_CI_AS_WS"

                            SyncDBCmd = New SqlCommand(SQLCmd, SyncConnection)
                            SyncDBCmd.ExecuteNonQuery()
                            SyncConnection.Dispose()
                            SyncConnection = Nothing
                            '"Creating new Microsoft SQL Server database")

                            SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3623))

                            ' The target connection is opened only after the database exists, on
                            ' the new database rather than master.
                            cAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
                            cAdoNet.OpenDatabase("", False)

                        Else
                            SyncConnection.Dispose()
                            SyncConnection = Nothing

                        End If

                    End If
                End If
            Else 'old db is sql server
                ' The source's own name and server are captured before cOldAdoNet is reconnected
                ' later, because they drive the in-place check and the backup commands.
                sDBName = cOldAdoNet.SQLDBName
                sServer = cOldAdoNet.SQLServerName
                'get filename and database id
                FileListDT = New DataTable


                If CopyToExistingDB Then
                Else

                    ' sysfiles rows with GroupId 1 are files of the primary filegroup, and the
                    ' first row's physical file name becomes OldDataSource. When copying into an
                    ' existing database this lookup is skipped and lPos stays 0.
                    cOldAdoNet.FillDataTable("SELECT Name, Filename FROM sysfiles WHERE GroupId=1", , 1, 600, , , False, FileListDT)
                    If FileListDT.Rows.Count > 0 Then
                        OldDataSource = Trim(CStr(FileListDT.Rows(0).Item("FileName")))
                    End If

                    FileListDT.Dispose()
                    FileListDT = Nothing
                    lPos = InStrRev(OldDataSource, ".", -1, CompareMethod.Text)

                End If
                If NewDBFormat = "Jet" Then
                    If Len(DBFilePath) = 0 Then
                        ' Example: source file D:\SQL\Sync.mdf gives target D:\SQL\Sync.mdb.
                        NewDataSource = Left(OldDataSource, lPos - 1) & ".mdb"
                    Else
                        NewDataSource = DBFilePath

                    End If

                    If File.Exists(NewDataSource) Then
                        Try
                            cAdoNet.SaveConnectionInfo(NewDataSource)
                            cAdoNet.OpenDatabase("", False)
                            If Not CopyToExistingDB Then
                                ' The schema query restricted to TABLE counts user tables only. A
                                ' file that already has tables is deleted and recreated, while an
                                ' empty one is kept open and Success is cleared so it is reused.
                                If cAdoNet.OleDBConnection.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "TABLE"}).Rows.Count > 0 Then
                                    cAdoNet.CloseDB()
                                    Kill(NewDataSource)
                                Else
                                    'used in later code that copies tables from existing database - so have the connection already set
                                    Success = False

                                End If
                            End If
                        Catch ex As Exception
                            cSPI.cSPILog.InsertMsg("Unable to use existing database", True, True)
                            ' A file that cannot be opened is logged and deleted so a new one can
                            ' be created below.
                            Kill(NewDataSource)
                        End Try
                    End If
                    If Not CopyToExistingDB Then
                        If Success Then
                            SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3241))  'creating jet db
                            ' Any connection opened while probing the existing file is closed
                            ' before the catalog creates a file at the same path.
                            cAdoNet.CloseDB()
                            cAdoNet.SaveConnectionInfo(NewDataSource)
                            catDB = New ADOX.Catalog
                            catDB.Create(cAdoNet.DBConnString)
                            CType(catDB.ActiveConnection, ADODB.Connection).Close()
                            cAdoNet.OpenDatabase("", False)
                        End If
                    End If
                    'end create new database if not copy to already existing database
                Else
                    'new database type is sql server
                    If CopyToExistingDB Then
                        ConnectionsExist = False
                        NewSQLDatabase = DBName
                        If Len(DBServer) = 0 Then
                            NewSQLServer = "(local)"
                        Else
                            NewSQLServer = DBServer
                        End If
                        cAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
                        cAdoNet.OpenDatabase("", False)
                    Else 'need to create new database
                        ' The raw source connection is closed here because the source may be
                        ' backed up, restored and dropped below. It is reopened at the end of this
                        ' branch.
                        OldDB_SQLConnection.Close()
                        OldDB_SQLConnection.Dispose()
                        OldDB_SQLConnection = Nothing
                        BakDatabasePath = OldDataSource
                        ' cancelled is True when no target name is given, or when the target name
                        ' and server both match the source case-insensitively; either case means
                        ' the database is converted onto itself.
                        If Len(DBName) = 0 Then
                            cancelled = True
                        ElseIf StrComp(sDBName, DBName, CompareMethod.Text) = 0 And StrComp(sServer, DBServer, CompareMethod.Text) = 0 Then
                            cancelled = True
                        Else
                            cancelled = False
                        End If
                        ' For an in-place conversion, the paths become the new locations for the
                        ' restored copy: D:\SQL\Sync.mdf gives D:\SQL\SyncOld.mdf and
                        ' D:\SQL\Sync_LogOld.ldf, and the backup goes to D:\SQL\Sync.bak.
                        If lPos > 0 Then
                            If cancelled Then
                                newFileName = Mid(BakDatabasePath, 1, lPos - 1) & "Old.mdf"
                                newLogFileName = Mid(BakDatabasePath, 1, lPos - 1) & "_LogOld.ldf"

                            Else
                                newFileName = OldDataSource
                                newLogFileName = Mid(BakDatabasePath, 1, lPos - 1) & "_Log.ldf"

                            End If
                            BakDatabasePath = Mid(BakDatabasePath, 1, lPos - 1) & ".bak"
                        Else
                            If cancelled Then
                                newFileName = BakDatabasePath & "Old.mdf"
                                newLogFileName = BakDatabasePath & "_LogOld.ldf"

                            Else
                                newFileName = OldDataSource & ".mdf"
                                newLogFileName = BakDatabasePath & "_Log.ldf"

                            End If
                            BakDatabasePath = BakDatabasePath & ".bak"
                        End If

                        ' Copy_TestCancel runs here, after the paths are worked out and before the
                        ' long backup and restore work begins.
                        Copy_TestCancel()

                        If cancelled Then
                            'backup database
                            sLogicalNames = cOldAdoNet.SQLServerName.Split("\"c)
                            sLogFileIn = BakDatabasePath
                            If sLogicalNames(0).ToLower <> cSPI.SPI_GetComputerName.ToLower Then
                                ' For a remote server the local path is turned into an
                                ' administrative share: D:\SQL\Sync.bak on server SRV becomes
                                ' \\SRV\D$\SQL\Sync.bak. This form is used only for the existence
                                ' check and the delete.
                                sLogFileIn = "\\" & sLogicalNames(0) & "\" & Left(BakDatabasePath, 1) & "$" & Mid(BakDatabasePath, 3)
                            End If
                            ' An existing backup file is overwritten only after the user agrees;
                            ' refusing raises error 1001.
                            If File.Exists(sLogFileIn) Then
                                If cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(962, sLogFileIn), MsgBoxStyle.YesNo, , MsgBoxResult.Cancel) = MsgBoxResult.No Then
                                    cSPI.SPI_ErrAttach(1001, _
                                        SPIMsgManager.SPI_Msg(963), True, True)
                                End If
                                Kill(sLogFileIn)
                            End If


                            SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3244) & vbCrLf & "Large databases can take a long time to process. ") '"SQL Server is backing up the existing database")
                            ' WITH INIT overwrites any backup sets already in the file. The backup
                            ' and restore commands get a 14400-second (four-hour) timeout.
                            SQLCmd = "BACKUP DATABASE [" & Replace(sDBName, "]", "]]") & "] TO DISK = '" & Replace(BakDatabasePath, "'", "''") & "' WITH INIT"
                            cOldAdoNet.ExecuteCmd(SQLCmd, CommandType.Text, 14400)

                            SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3245))    '"Establishing existing SQL database into a new SQL database")

                            ' RESTORE FILELISTONLY lists the logical file names in the backup.
                            ' Rows of Type D are data files and rows of Type L are log files; when
                            ' several exist, the last of each kind wins.
                            SQLCmd = "RESTORE FILELISTONLY FROM DISK = '" & Replace(BakDatabasePath, "'", "''") & "'"

                            FileListDT = New DataTable
                            cOldAdoNet.FillDataTable(SQLCmd, , 1, 600, , , False, FileListDT)
                            For Each drTempRow In FileListDT.Rows
                                Dim sType As String = drTempRow.Item("Type")
                                If sType = "D" Then
                                    logicalName = drTempRow.Item("LogicalName")
                                ElseIf sType = "L" Then
                                    logicalName_log = drTempRow.Item("LogicalName")
                                End If
                            Next
                            FileListDT.Dispose()
                            FileListDT = Nothing
                            ' Both logical names are needed for the MOVE clauses. If either is
                            ' missing, the user is told and error 1010 is raised.
                            If Len(logicalName) = 0 Or Len(logicalName_log) = 0 Then
                                cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3257), MsgBoxStyle.OkOnly, , MsgBoxResult.Cancel)
                                cSPI.SPI_ErrAttach(1010, SPIMsgManager.SPI_Msg(3257), True, True)
                            End If
                            SPI_CreateDBStatus(String.Format(SPIMsgManager.SPI_Msg(3332), sDBName & "_Old") & vbCrLf & "Large databases can take a long time to process. ")
                            ' The backup is restored as a second database with an _old suffix.
                            ' MOVE places its files at the Old.mdf and _LogOld.ldf paths so they
                            ' do not collide with the live files.
                            SQLCmd = "RESTORE DATABASE [" & Replace(sDBName, "]", "]]") & "_old] FROM DISK = '" & Replace(BakDatabasePath, "'", "''") & "' "
                            SQLCmd = SQLCmd & "With Move '" & Replace(logicalName, "'", "''") & "' TO '" & Replace(newFileName, "'", "''") & "', "
                            SQLCmd = SQLCmd & "Move '" & Replace(logicalName_log, "'", "''") & "' TO '" & Replace(newLogFileName, "'", "''") & "'"
                            cOldAdoNet.ExecuteCmd(SQLCmd, CommandType.Text, 14400)
                            Try
                                ' When the logical data file name differs from the database name,
                                ' the original database's logical names are set to the database
                                ' name and name_log. A failure here is only logged as a warning.
                                If LCase(logicalName) <> LCase(sDBName) Then
                                    'change new db names so that they are not confused
                                    SQLCmd = "Alter Database [" & Replace(sDBName, "]", "]]") & "] "
                                    SQLCmd = SQLCmd & "Modify File(Name='" & Replace(logicalName, "'", "''") & "', NewName='" & Replace(sDBName, "'", "''") & "') "
                                    cOldAdoNet.ExecuteCmd(SQLCmd, CommandType.Text, 600)
                                    SQLCmd = "Alter Database [" & Replace(sDBName, "]", "]]") & "] "
                                    SQLCmd = SQLCmd & "Modify File(Name='" & Replace(logicalName_log, "'", "''") & "', NewName='" & Replace(sDBName, "'", "''") & "_log') "
                                    cOldAdoNet.ExecuteCmd(SQLCmd, CommandType.Text, 600)
                                End If
                            Catch ex As Exception
                                cSPI.SPI_LogEvent(SPIMsgManager.SPI_Msg(3956) & ex.Message, EventLogEntryType.Warning, 0)
                                cSPI.cSPILog.InsertMsg("Warning: Unable to change database logical name. " & ex.Message, True, True)

                            End Try
                            ' In this path BackupDBPath holds the source database name rather than
                            ' a file path.
                            BackupDBPath = sDBName
                        End If
                        ' For an in-place conversion the target takes over the original name,
                        ' server and data file path, while the source is repointed at the restored
                        ' _old copy. The log name is built from the .bak path, which shares the
                        ' source base, so D:\SQL\Sync.bak gives D:\SQL\Sync_log.ldf.
                        If cancelled Then
                            NewDataSource = OldDataSource
                            NewSQLDatabase = sDBName
                            newLogFileName = Mid(BakDatabasePath, 1, lPos - 1) & "_log.ldf"
                            NewSQLServer = sServer
                            OldDataSource = newFileName
                            sDBName = sDBName & "_old"
                        Else
                            NewSQLDatabase = DBName
                            If Len(DBServer) = 0 Then
                                NewSQLServer = "(local)"
                            Else
                                NewSQLServer = DBServer
                            End If
                            If Len(DBFilePath) = 0 Then
                                ' Without a supplied path, the new files go in the source file's
                                ' folder under the target name: D:\SQL\Sync.mdf with DBName Copy
                                ' gives D:\SQL\Copy.mdf and D:\SQL\Copy_log.ldf.
                                lPos2 = InStrRev(OldDataSource, "\", -1, CompareMethod.Text)
                                If lPos2 > 0 Then
                                    NewDataSource = Mid(OldDataSource, 1, lPos2)
                                    NewDataSource = NewDataSource & DBName & ".mdf"
                                End If
                                lPos = InStrRev(NewDataSource, ".", -1, CompareMethod.Text)
                                If lPos > 0 Then
                                    newLogFileName = Mid(NewDataSource, 1, lPos - 1) & "_log.ldf"
                                Else
                                    newLogFileName = NewDataSource & "_log.ldf"
                                End If
                            Else
                                NewDataSource = DBFilePath
                                lPos = InStrRev(NewDataSource, ".", -1, CompareMethod.Text)
                                If lPos > 0 Then
                                    newLogFileName = Left(NewDataSource, lPos - 1) & "_log.ldf"
                                Else
                                    newLogFileName = NewDataSource & "_log.ldf"
                                End If
                            End If

                        End If
                        ' The source connection is closed so it does not hold the original
                        ' database open while it is dropped.
                        cOldAdoNet.CloseDB()

                        ' In an in-place conversion the original database is dropped so it can be
                        ' recreated under the same name. If DropSQLDatabase returns False, an
                        ' ApplicationException is thrown with the last recorded exception as its
                        ' inner exception.
                        If cancelled AndAlso DropSQLDatabase(NewSQLDatabase, NewSQLServer) = False Then
                            Throw New System.ApplicationException(SPIMsgManager.SPI_Msg(3815), cSPI.SPIErr_LastException) ''"Unable to drop the existing database. It may be offline.")
                        End If

                        SPI_CreateDBStatus(String.Format(SPIMsgManager.SPI_Msg(3625), NewSQLServer))
                        SyncConnection = New SqlConnection((New SPIAdoNet(cSPI) With {.SQLServerName = NewSQLServer, .SQLDBName = "Master"}).DBConnString)
                        SyncConnection.Open()
                        svrDBS = SyncConnection.GetSchema("DataBases")

                        ' This is the same reuse check as the Jet-source path: an existing target
                        ' with no tables is kept open and Success is cleared to skip creation.
                        For Each new_svrDBS In svrDBS.Rows
                            If StrComp(cSPI.SPI_StringFromObj(new_svrDBS.Item("database_name")), NewSQLDatabase, CompareMethod.Text) = 0 Then
                                'utilize existing database 
                                Try
                                    cAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
                                    cAdoNet.OpenDatabase("", False)
                                    new_DB_TablesDT = cAdoNet.SQLDBConnection.GetSchema("Tables")
                                    If new_DB_TablesDT.Rows.Count <= 0 Then
                                        Success = False
                                    End If
                                    Exit For
                                Catch ex As Exception
                                    cSPI.cSPILog.InsertMsg("Unable to use existing database", True, True)
                                    Exit For
                                End Try
                            End If
                        Next

                        If Success Then
                            '"Creating new Microsoft SQL Server database")
                            SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3242))
                            ' This is the same statement as the Jet-source path, using the files
                            ' worked out above. For an in-place conversion these are the original
                            ' data file path and the derived _log.ldf.
                            SQLCmd = "CREATE DATABASE [" & Replace(NewSQLDatabase, "]", "]]") & "] ON PRIMARY (NAME = '" & _
                                Replace(NewSQLDatabase, "'", "''") & "', FILENAME = '" & Replace(NewDataSource, "'", "''") & _
                                "', SIZE = 10, FILEGROWTH = 5MB) LOG ON (NAME = '" & Replace(NewSQLDatabase, "'", "''") & _
                                "_log', FILENAME = '" & Replace(newLogFileName, "'", "''") & "', SIZE = 2, FILEGROWTH = 10%) COLLATE Latin1_General_CI_AS_WS"
                            SyncDBCmd = New SqlCommand(SQLCmd, SyncConnection)
                            SyncDBCmd.ExecuteNonQuery()
                            SyncConnection.Dispose()
                            SyncConnection = Nothing
                            SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3623)) 'creating new sql db
                            cAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
                            cAdoNet.OpenDatabase("", False)
                        Else
                            SyncConnection.Dispose()
                            SyncConnection = Nothing
                        End If
                        SPI_CreateDBStatus(SPIMsgManager.SPI_Msg(3260)) '"Creating new SPI internal tables")


                        ' The source side is reopened on sDBName, which for an in-place conversion
                        ' now names the restored _old database. A fresh raw SqlConnection is
                        ' opened beside it for the copy.
                        cOldAdoNet.SaveConnectionInfo("", sServer, sDBName)
                        cOldAdoNet.OpenDatabase("", False)
                        'open database
                        OldDB_SQLConnection = New SqlConnection(cOldAdoNet.SQLDBConnection.ConnectionString)
                        OldDB_SQLConnection.Open()
                    End If

                End If 'new db type
            End If 'end old db is sql server

            Copy_TestCancel()

            ' The data access layer is switched to the target connection before InitializeNewDB
            ' runs, so the following steps work against the target.
            cSyncDBAccess.SetAdoNet(cAdoNet)

            ' A False result from InitializeNewDB raises error 1003.
            If InitializeNewDB(False) = False Then
                cSPI.SPI_ErrAttach(1003, SPIMsgManager.SPI_Msg(964), True, True)
            End If
            cSyncDBAccess.Tables.EnforceConstraints = False ' decreases copy time
        Catch ex As Exception
            ' Errors are recorded and rethrown unchanged, so the caller sees the original
            ' exception.
            SPIMsgManager.SPI_AssertErrAttach(ex)
            Throw
        Finally
            ' The master connection is disposed here if an exception left it open; in the normal
            ' paths it has already been set to Nothing.
            If SyncConnection IsNot Nothing Then
                SyncConnection.Dispose()
                SyncConnection = Nothing
            End If
            ' Pops the routine entry pushed at the start, balancing SPI_RoutinePush whether or not
            ' an error occurred.
            cSPI.SPI_RoutinePop(lStackPos)
        End Try
    End Sub

End Class
