' Opens the product database (Jet file or SQL Server), makes sure it holds this product's tables,
' and checks and upgrades its stored version. ValidateDB rebuilds the shared cAdoNet,
' cSyncDBAccess and cSyncCommon objects and resolves the connection paths. It may create an empty
' Jet file or initialize an empty database, then calls IsValidDatabaseVersion. When a user
' interface is allowed, a failed attempt loops back to the open/create dialog.
' IsValidDatabaseVersion reads the version from the Control table, records the format in
' NewDBFormat, and runs the conversion steps behind a welcome form. ValidateDB always closes and
' disposes cAdoNet before returning, so callers get back paths and an error code, not an open
' connection.
Imports SPILicenseLib
Imports SPICommonLib
Imports SPIDBLib
Imports SyncCommonLib
Imports SyncDBLib
Imports System.Diagnostics
Imports System.Data.SqlClient
Imports QuaroTo
Imports SPIAgentSetLib


Partial Public Class SPISyncUtil
    Implements IDisposable


    ''' <summary>
    ''' Cleared by ValidateDB before each open attempt. If it is set after the version check,
    ''' ValidateDB returns 1001. ValidateDB also sets it when the version is invalid and there is no
    ''' user interface, which makes the Finally block skip copying the paths back.
    ''' </summary>
    Private AbortSyncOpen As Boolean
    ''' <summary>
    ''' When set, an invalid version clears JetPath and SQLDBName, so the next loop pass starts the
    ''' dialog with no database selected.
    ''' </summary>
    Private ChangeSyncOpen As Boolean
    ''' <summary>
    ''' Created on first use during an upgrade. Failure paths close it and set it to Nothing. The
    ''' Finally block only closes it, and ValidateDB drops the reference at the end.
    ''' </summary>
    Private WelcomeForm As FSPISyncWelcome
    ''' <summary>
    ''' Holds "Jet" or "SQL", taken from cAdoNet.IsJet, whenever a database is about to be upgraded
    ''' or initialized.
    ''' </summary>
    Private NewDBFormat As String

#Region "Class Procedures"
#Region "Database Version and Upgrading"
  

    ''' <summary>
    ''' Returns True when the stored version can be used as is or was upgraded successfully.
    ''' Versions are compared as ten times the release number, so a stored 3.2 becomes 32, and
    ''' anything below 31 is rejected with message 3230.
    ''' </summary>
    Private Function IsValidDatabaseVersion() As Boolean
        Dim Major As Integer

        Dim OldCurs As Cursor

        OldCurs = Cursor.Current

        Try
            cAdoNet.OpenDatabase("", False, True)
            Try
                ' Major (0) is passed as the default, so a missing DBVersion value returns 0 and
                ' triggers the floating-point fallbacks.
                Major = cAdoNet.ControlValueGet("DBVersion", Major)
                If Major = 0 Then
                    'Try for older version which stored value in a floating point 
                    Dim DBVerDbl As Double
                    ' Older databases kept the version as a double. Assigning the product to an
                    ' Integer rounds it, for example 6.1 * 10 becomes 61.
                    DBVerDbl = cAdoNet.ControlValueGet("DBVersion", 1.0)
                    Major = DBVerDbl * 10
                End If
            Catch ex As Exception
                'Ok for error, control table may not be present
            End Try
            ' Last fallback: reads Control.CurrencyValue directly. Any error here leaves Major at
            ' 0, which later counts as invalid.
            If Major = 0 Then
                'Try Old table that used floating point value
                Try
                    Dim Tbl As New DataTable
                    cAdoNet.FillDataTable("Select CurrencyValue from Control Where ItemCode='DBVersion'", Nothing, CommandType.Text, 600, Nothing, Nothing, False, Tbl, 0, Nothing, Nothing, False)
                    If Tbl.Rows.Count > 0 Then
                        Major = CDbl(Tbl.Rows(0)("CurrencyValue")) * 10
                    End If
                    Tbl.Dispose()
                Catch ex As Exception
                    'Continue
                End Try
            End If

            ' Versions 62 and above are current. Versions 60 and 61 are converted with no prompt.
            ' Without a user interface, versions 31 to 59 return True here without any conversion.
            If Major >= 31 Then
                If cAdoNet.IsJet Then
                    NewDBFormat = "Jet"
                Else
                    NewDBFormat = "SQL"
                End If
                IsValidDatabaseVersion = True
                If Major >= 62 Then
                    Exit Function
                ElseIf Major = 60 OrElse Major = 61 Then
                    IsValidDatabaseVersion = ConvertDatabase6xtoCurrent(Major)
                    Exit Function
                ElseIf cSPI.NoUserInterface Then
                    Exit Function
                End If
                ' UtilDialog is set to the upgrade dialog before the welcome form is shown and the
                ' user is asked. If the user declines, control falls through to the
                ' invalid-version message and the function returns False.
                UtilDialog = UtilDialog_UpgradeDB
                If WelcomeForm Is Nothing Then
                    WelcomeForm = New FSPISyncWelcome
                End If
                WelcomeForm.Show()
                Cursor.Current = Cursors.AppStarting
                Application.DoEvents()
                If AskToUpgrade(True) Then
                    ' The branches are checked from highest to lowest. For example, 55 uses the 5x
                    ' converter, 45 uses the 4x converter, and 31 first converts to 32 and then
                    ' runs the 32-to-current converter.
                    If Major >= 50 Then
                        If Not ConvertDatabase5xToCurrent(Major) Then
                            WelcomeForm.Close()
                            WelcomeForm = Nothing
                            cSPI.SPIMsgBox(String.Format(SPI_Msg(3231), cSPI.ProductName) & SPI_Msg(921), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                            IsValidDatabaseVersion = False
                        End If
                    ElseIf Major >= 40 Then
                        If Not ConvertDatabase4xToCurrent(Major) Then
                            WelcomeForm.Close()
                            WelcomeForm = Nothing
                            cSPI.SPIMsgBox(String.Format(SPI_Msg(3231), cSPI.ProductName) & SPI_Msg(921), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                            IsValidDatabaseVersion = False
                        End If
                    ElseIf Major >= 31 Then
                        If Major = 31 Then
                            If Not ConvertDatabase31to32() Then
                                WelcomeForm.Close()
                                WelcomeForm = Nothing
                                cSPI.SPIMsgBox(String.Format(SPI_Msg(3231), cSPI.ProductName) & SPI_Msg(921), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                                IsValidDatabaseVersion = False
                                Exit Function
                            End If
                        End If
                        If Not ConvertDatabase32ToCurrent() Then
                            WelcomeForm.Close()
                            WelcomeForm = Nothing
                            cSPI.SPIMsgBox(String.Format(SPI_Msg(3231), cSPI.ProductName) & SPI_Msg(921), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                            IsValidDatabaseVersion = False
                            Exit Function
                        End If
                    End If
                    ' Reached after any upgrade attempt. Failed branches have already set the
                    ' result to False and shown message 3231.
                    Exit Function

                End If
            End If
            'Version invalid
            IsValidDatabaseVersion = False
            If WelcomeForm IsNot Nothing Then
                WelcomeForm.Close()
                WelcomeForm = Nothing
            End If

            cSPI.SPIMsgBox(String.Format(SPI_Msg(3230), cSPI.ProductName) & SPI_Msg(921), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)

        Catch ex As Exception
            ' Any unexpected error is reported and the function returns False, which ValidateDB
            ' treats as an invalid version.
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify(ex, SPI_Msg(1922), MsgBoxStyle.Information)
            IsValidDatabaseVersion = False
        Finally

            ' Runs on success too, so the welcome form is closed even when the upgrade worked.
            ' Failure paths set the field to Nothing first, so it is not closed twice.
            If WelcomeForm IsNot Nothing Then
                WelcomeForm.Close()
            End If
            Cursor.Current = OldCurs
            Application.DoEvents()
        End Try

    End Function


#End Region

   

#Region "Open and Validate Database"

    ''' <summary>
    ''' Open and validate the database connection and validate version.
    ''' </summary>
    ''' <param name="ErrorMsg">  Any Error Message changed to string, blank returned if none.</param>
    ''' <param name="JetPath"></param>
    ''' <param name="SQLServerName"></param>
    ''' <param name="SQLDBName"></param>
    ''' <param name="Prompt"></param>
    ''' <param name="Options">Options to control behavior. Optional.</param>
    ''' <returns>Return Error number. >=1000 are problems with Validating the Database 0 if successful or error number.</returns>
    ''' <remarks></remarks>
    Public Function ValidateDB(ByRef ErrorMsg As String, ByRef JetPath As String, ByRef SQLServerName As String, _
                               ByRef SQLDBName As String, _
                               Optional ByRef Options As Integer = 0, Optional ByVal Prompt As PromptOptions = PromptOptions.PromptNever) As Integer
        ' Return codes seen in this method: 0 for success, 1001 when the user cancels or the open
        ' is aborted, 1003 when a new database cannot be initialized, and 1010 for an open or
        ' version failure without a user interface.
        Dim newCat As ADOX.Catalog = Nothing
        Dim Tbl As ADOX.Table
        Dim DBOpenForm As FSPIDatabaseOpen2
        Dim DBForceInitialized As Boolean
        Dim Msg As String
        Dim ShowGetLogPathDlg As Boolean
        Dim GetLogPath As FSPIGetLockPath
        Dim OpenAnswer As MsgBoxResult
        Dim OriginalOptions As Integer
        Dim RoutineItem As Integer
        Dim SaveNoUI As Boolean
        Dim TableFound As Boolean


        Dim ErrNum As Integer = 6 '.acOpenDatabasePathInvalidError
        Dim Result As Integer

        Try
            ' Paired with SPI_RoutinePop at the end of the outer Finally.
            RoutineItem = cSPI.SPI_RoutinePush("SPISyncUtil.ValidateDB", SPICommon.SPI_DebugLevels.debug_interface)
            SaveNoUI = cSPI.NoUserInterface
            ' With PromptNever the method runs without any UI. The caller's setting is saved in
            ' SaveNoUI and restored in the Finally block.
            cSPI.NoUserInterface = (Prompt = PromptOptions.PromptNever)
            'If the user selects form NO, then if an error occurs, they are asked again.
            'Max two times through, 1.= try opening or create db, 2.= PromptAlways so user can cancel.
            ErrNum = 1010
            ' The loop changes only this copy. The ByRef Options argument is never written back.
            OriginalOptions = Options
            ' Any earlier connection object is closed and disposed so that no connections stay
            ' open before a new SPIAdoNet is built.
            If cAdoNet IsNot Nothing Then
                'Kill any connections
                cAdoNet.CloseDB(False)
                cAdoNet.Dispose()
                cAdoNet = Nothing
            End If
            If Not IO.Directory.Exists(cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName) Then
                IO.Directory.CreateDirectory(cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName)
            End If
            cAdoNet = New SPIAdoNet(cSPI)
            'this next line will pick up the registry value.  If they set the registry value wrong, we will display an error
            'and make them resolve it in the Open DB dialog to go forward.
            cAdoNet.SaveConnectionInfo(JetPath, SQLServerName, SQLDBName)

            ' SaveConnectionInfo may replace the passed values, so the ByRef parameters take the
            ' resolved ones.
            JetPath = cAdoNet.JetPath
            SQLServerName = cAdoNet.SQLServerName
            SQLDBName = cAdoNet.SQLDBName

            'Must create and open database before we can get to the evriNorRelationControl table.
            If cSyncCommon IsNot Nothing Then
                ' The sync helpers are rebuilt on the new cAdoNet so that none of them keeps a
                ' reference to the disposed one.
                cSyncCommon.Dispose()
                cSyncCommon = Nothing
            End If
            If cSyncDBAccess IsNot Nothing Then
                cSyncDBAccess.Dispose()
                cSyncDBAccess = Nothing
            End If
            cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, cAdoNet)
            cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True, cSyncDBAccess)
            ' OEM and help setup failures are only reported. They do not stop validation.
            Try
                cSyncDBAccess.ReadOEMxml()
                cSPI.ProductRegBaseKey = "Software\BravaDor\" & cSPI.ProductName
                cSyncCommon.SetHelpNamespace()
            Catch ex As Exception
                AssertDebugNotify(ex)
            End Try


            ' On first sign on with no stored connection, a Jet database is presumed at
            ' SharedDataFolder\BravaDor\ProductName\ProductName.mdb. It is created there if
            ' missing.
            If (Len(JetPath) = 0 AndAlso Len(SQLDBName) = 0) AndAlso Prompt <> PromptOptions.PromptAlways Then
                'presume Jet Database for initial sign on
                JetPath = cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName
                ' If the folder or file cannot be created, JetPath is cleared and PromptAlways
                ' forces the dialog on the first loop pass.
                Try
                    If Not IO.Directory.Exists(JetPath) Then
                        IO.Directory.CreateDirectory(JetPath)
                    End If
                    JetPath = JetPath & "\" & cSPI.ProductName & ".mdb"
                    cAdoNet.JetPath = JetPath
                    'Add the database file (if it doesn't exist)
                    If Not IO.File.Exists(JetPath) Then
                        'It does not exist; Create it.
                        cSPI.cSPILog.InsertMsg("About to create a database.", True, True)
                        ' Pooling is on only while ADOX creates the empty .mdb. The catalog's
                        ' connection is closed and released afterward so the new file is not held
                        ' open.
                        cAdoNet.ConnectionPooling = True
                        newCat = New ADOX.Catalog
                        newCat.Create(cAdoNet.DBConnString)
                        CType(newCat.ActiveConnection, ADODB.Connection).Close()
                        newCat.ActiveConnection = Nothing
                        newCat = Nothing
                        cAdoNet.ConnectionPooling = False
                    End If
                Catch ex As Exception
                    SPI_AssertErrAttach(ex, "", "")
                    'database directory not created.
                    JetPath = ""
                    Prompt = PromptOptions.PromptAlways
                End Try
            End If

            ' Each pass closes the database, prompts if needed, opens, and validates. The loop
            ' ends only through Exit Do on a valid version, or by leaving the function. Each
            ' recoverable failure sets PromptAlways so the next pass shows the dialog.
            Do
                cAdoNet.CloseDB(True)
                ' The dialog is shown when no database is known and prompting is allowed, or
                ' whenever PromptAlways is set.
                If (Len(JetPath) = 0 AndAlso Len(SQLDBName) = 0 AndAlso Prompt <> PromptOptions.PromptNever) _
                        OrElse Prompt = PromptOptions.PromptAlways Then
                    ' Yes clears OpenExistingDB so a new database is created, No sets it so an
                    ' existing one is opened, and Cancel returns 1001.
                    If (OriginalOptions And SyncUtilOptions.AskDBOpenType) <> 0 Then
                        OpenAnswer = cSPI.SPIMsgBox(SPI_Msg(3233) & vbCrLf & vbCrLf & _
                                         SPI_Msg(3234), MsgBoxStyle.YesNoCancel, "", MsgBoxResult.Cancel)
                        If OpenAnswer = MsgBoxResult.Cancel Then
                            ErrNum = 1001
                            ValidateDB = 1001
                            Exit Function
                        ElseIf OpenAnswer = MsgBoxResult.Yes Then
                            OriginalOptions = OriginalOptions And (Not SyncUtilOptions.OpenExistingDB)
                        Else
                            OriginalOptions = OriginalOptions Or SyncUtilOptions.OpenExistingDB
                        End If
                    End If
                    cSPI.cSPILog.InsertMsg("Getting reference to form to open/create a database.", True, True)
                    DBOpenForm = New FSPIDatabaseOpen2
                    ' Any time the dialog is shown, the lock-folder step after the loop also runs.
                    ShowGetLogPathDlg = True
                    Cursor.Current = Cursors.Default
                    If (OriginalOptions And SyncUtilOptions.OpenExistingDB) = 0 Then
                        DBOpenForm.CreateNewDB()
                    Else
                        DBOpenForm.OpenExistingDB()
                    End If
                    DBOpenForm.Dispose()
                    DBOpenForm = Nothing
                    System.Windows.Forms.Application.DoEvents()
                    ' The dialog reports the chosen database only through cAdoNet's paths. Both
                    ' paths empty means the user backed out.
                    If Len(cAdoNet.JetPath) = 0 AndAlso Len(cAdoNet.SQLDBName) = 0 Then
                        'Database not opened so do not Sign in, just quit.
                        cSPI.cSPILog.InsertMsg("No Connect String returned from form.", True, True)
                        ErrNum = 1001
                        ValidateDB = 1001

                        Exit Function
                    End If
                End If
                ' Reset on each attempt so that only the current pass's version check can abort.
                AbortSyncOpen = False


                cSPI.SPI_ErrClear()
                ' ErrNum is 1010 here. Without a UI that value is returned at once. With a UI the
                ' error is shown, and the next pass asks again with AskDBOpenType.
                Result = cAdoNet.OpenDatabase("", False, False)
                ErrorMsg = cSPI.SPIErr_Description
                If Result <> 0 Then
                    cSPI.SPI_LogEvent(String.Format(SPI_Msg(2827), cSPI.ProductName) & ErrorMsg, EventLogEntryType.Warning, 0)
                    If cSPI.NoUserInterface Then
                        ValidateDB = ErrNum
                        Exit Function
                    End If
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(2827), cSPI.ProductName) & vbCrLf & _
                            ErrorMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    Prompt = PromptOptions.PromptAlways
                    OriginalOptions = OriginalOptions Or SyncUtilOptions.AskDBOpenType
                Else
                    JetPath = cAdoNet.JetPath
                    SQLServerName = cAdoNet.SQLServerName
                    SQLDBName = cAdoNet.SQLDBName
                    'verify we have plugged in a valid database or create a new EvriNor database if not
                    cSPI.cSPILog.InsertMsg("Testing if this is a EvriNor database.", True, True)
                    Try
                        ' This probe query fails on a database without this product's
                        ' RelationRoots table, which leads to the table check below.
                        cAdoNet.ExecuteCmd("select top 1 RelationId from RelationRoots", CommandType.Text, 600, Nothing, Nothing, Nothing, False)
                    Catch ex2 As Exception
                        cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex2, "")
                        ' A separate ADODB connection lets ADOX list the tables. SQL Server uses
                        ' integrated security. If any user table (Type "TABLE") exists, the
                        ' database belongs to something else and is refused. If there is none, the
                        ' database is initialized.
                        newCat = New ADOX.Catalog
                        Dim ADOConn As ADODB.Connection = New ADODB.Connection
                        If cAdoNet.IsSqlServer Then
                            ADOConn.ConnectionString = "Provider=SQLOLEDB;Trusted_Connection=Yes;" & _
                                        "UID=;PWD=;Server=" & cAdoNet.SQLServerName & _
                                        ";Database=" & cAdoNet.SQLDBName & ";"
                        Else
                            ADOConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
                                        cAdoNet.JetPath & ";"
                        End If
                        ADOConn.Open()
                        newCat.ActiveConnection = ADOConn
                        TableFound = False
                        For Each Tbl In newCat.Tables
                            If Tbl.Type = "TABLE" Then
                                TableFound = True
                                Exit For
                            End If
                        Next
                        If newCat IsNot Nothing Then
                            newCat.ActiveConnection = Nothing
                            newCat = Nothing
                        End If
                        ADOConn.Close()
                        Tbl = Nothing
                        If Not TableFound Then
                            If cAdoNet.IsJet Then
                                NewDBFormat = "Jet"
                            Else
                                NewDBFormat = "SQL"
                            End If
                            ' A fresh DBTables is installed before InitializeNewDB(True) creates
                            ' the schema. If that fails, 1003 is returned through the Finally
                            ' block, which logs the failure and clears the paths.
                            If cSyncDBAccess.Tables IsNot Nothing Then
                                cSyncDBAccess.Tables.Dispose()
                                cSyncDBAccess.Tables = Nothing
                            End If
                            cSyncDBAccess.Tables = New DBTables
                            'create tables
                            DBForceInitialized = InitializeNewDB(True)
                            If Not DBForceInitialized Then
                                ErrNum = 1003
                                Return ErrNum
                            End If


                            ' These run only for a newly initialized database, after its tables
                            ' exist.
                            CreateDesktopFoldersTable()
                            CreateDefaultSecurity()
                        Else
                            ' Continue Do restarts the loop, which shows the dialog because
                            ' PromptAlways is now set.
                            cSPI.SPIMsgBox(String.Format(SPI_Msg(3252), cSPI.ProductName) & SPI_Msg(931), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Prompt = PromptOptions.PromptAlways
                            OriginalOptions = OriginalOptions Or SyncUtilOptions.AskDBOpenType
                            Continue Do
                        End If
                    End Try


                    Dim DBName As String
                    ' The ProductName stored in the Control table is stamped with the running
                    ' product whenever it is missing or different.
                    DBName = cAdoNet.ControlValueGet("ProductName", "")
                    If Len(DBName) = 0 OrElse DBName <> cSPI.ProductName Then
                        cAdoNet.ControlValueSet("ProductName", cSPI.ProductName, "", "")
                    End If


                    Tbl = Nothing

                    'NOW check the Database version
                    DBForceInitialized = IsValidDatabaseVersion()
                    If AbortSyncOpen Then
                        ErrNum = 1001
                        ValidateDB = 1001
                        Exit Function
                    ElseIf DBForceInitialized Then
                        Exit Do
                    End If
                    'Version invalid
                    ErrNum = 1010
                    ' Without a UI, setting AbortSyncOpen makes the Finally block skip copying the
                    ' paths back.
                    If cSPI.NoUserInterface Then
                        AbortSyncOpen = True
                        ValidateDB = ErrNum
                        Exit Function
                    End If
                    cSPI.cSPILog.InsertMsg("Database was not the proper version.", True, True)
                    Prompt = PromptOptions.PromptAlways
                    OriginalOptions = OriginalOptions Or SyncUtilOptions.AskDBOpenType
                    If ChangeSyncOpen Then
                        JetPath = String.Empty
                        SQLDBName = String.Empty
                    End If
                End If
            Loop
            ' When no dialog was shown, the lock-folder step still runs if LockFolder is empty or
            ' begins with the common application data path.
            If Not ShowGetLogPathDlg Then
                'If the LogFolder is blank then show it because this is a new database.
                Msg = cAdoNet.ControlValueGet("LockFolder", "")
                If Len(Msg) = 0 OrElse Msg.ToUpper.StartsWith(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)) Then
                    ShowGetLogPathDlg = True
                End If
            End If
            ' The AskLockFilePath option forces the lock-folder step.
            If (OriginalOptions And SyncUtilOptions.AskLockFilePath) > 0 Then
                ShowGetLogPathDlg = True
            End If
            If ShowGetLogPathDlg Then
                ' For SQL Server the user picks the lock folder in a form. For Jet it is set to
                ' the directory of the UNC form of the .mdb path.
                If cAdoNet.IsSqlServer Then
                    GetLogPath = New FSPIGetLockPath
                    GetLogPath.GetLockFolder(cAdoNet)
                    GetLogPath.Dispose()
                    GetLogPath = Nothing
                Else
                    cAdoNet.ControlValueSet("LockFolder", cSPI.SPI_GetDirFromPath(cSPI.SPI_UNCPath(cAdoNet.JetPath), True), "", "")
                End If
            End If

            ErrNum = 0
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            ' Builds the message from the current error number and description, and adds the
            ' connection string.
            ErrorMsg = String.Format(SPI_Msg(2827), cSPI.ProductName) & SPI_Msg(1871) & cSPI.SPIErr_Number & ", " & cSPI.SPIErr_Description & _
                    "  Connection=" & cAdoNet.DBConnString
        Finally
            Try
                ' On any error the ByRef paths are cleared. A 1001 cancel is logged without an
                ' error description.
                If ErrNum <> 0 AndAlso cAdoNet IsNot Nothing Then
                    If ErrNum = 1001 Then
                        cSPI.cSPILog.InsertMsg("Error on the DatabaseOpen. ErrNum = " & CStr(ErrNum) & ", JetPath='" & cAdoNet.JetPath & _
                            ", SQLServerName=" & cAdoNet.SQLServerName & _
                            ", SQLDBName=" & cAdoNet.SQLDBName, True, True)
                    Else
                        cSPI.cSPILog.InsertMsg("Error on the DatabaseOpen. ErrNum = " & CStr(ErrNum) & ", Desc=" & cSPI.SPIErr_Description & _
                            ", JetPath='" & cAdoNet.JetPath & _
                            ", SQLServerName=" & cAdoNet.SQLServerName & _
                            ", SQLDBName=" & cAdoNet.SQLDBName, True, True)
                    End If
                    JetPath = ""
                    SQLServerName = ""
                    SQLDBName = ""
                End If
                'close all database connections in data adapters
                If Not AbortSyncOpen AndAlso ErrNum <> 1001 Then
                    If cAdoNet IsNot Nothing Then
                        'Get the current database attributes
                        JetPath = cAdoNet.JetPath
                        SQLServerName = cAdoNet.SQLServerName
                        SQLDBName = cAdoNet.SQLDBName
                        ' The connection info file is written only with a UI and only when it does
                        ' not already exist.
                        If Not cSPI.NoUserInterface AndAlso Not System.IO.File.Exists(cAdoNet.DBInfoFolder & cAdoNet.DBInfoFileName) Then
                            cAdoNet.WriteConnectionInfo("", "")
                        End If
                    End If
                End If
                ' Adapters are freed and the connection is closed and disposed on every exit, so
                ' cAdoNet is Nothing after this method.
                cSyncDBAccess.DataAdapterFreeAll()
                If cAdoNet IsNot Nothing Then
                    cAdoNet.CloseDB(False)
                    cAdoNet.Dispose()
                    cAdoNet = Nothing
                End If
                If newCat IsNot Nothing Then
                    newCat.ActiveConnection = Nothing
                    newCat = Nothing
                End If
                WelcomeForm = Nothing
                cSPI.NoUserInterface = SaveNoUI
            Catch ex As Exception
                SPI_AssertErrAttach(ex, "", "")
                ' Errors during cleanup are rethrown after being attached.
                Throw
            End Try
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try

        ' Reached after normal completion or a caught exception. Exit Function paths return the
        ' value already assigned to ValidateDB, and an exception leaves ErrNum at its last value,
        ' such as 1010.
        ValidateDB = ErrNum
    End Function

#End Region

#End Region

End Class
