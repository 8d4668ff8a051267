' Rebuilds a named query as a view or stored procedure, and copies a whole database into a new or
' user-supplied empty target. CreateStoredProcedure takes the SQL Server path (plain T-SQL
' commands through cAdoNet) or the Jet path (an ADOX Catalog), depending on cAdoNet.IsSqlServer.
' CopyDatabase opens the source in the shared cAdoNet, picks or builds the target, and calls
' CopyDatabasePrepare. It then runs the per-table copy steps in a fixed order and calls
' CopyDatabaseFinish. Its Finally block closes and clears cOldAdoNet, the OldDB connections,
' cAdoNet and the welcome form. Both methods push a routine name on cSPI and pop it in Finally.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Transactions
Imports Microsoft.VisualBasic.FileSystem
Imports ADODB
Imports System.Windows.Forms
Imports ADOX
Imports SPIDBLib
Imports SPIAgentSetLib
Imports SPICommonLib
Imports SyncCommonLib
Imports SyncDBLib
Imports SyncUtilLib.FSPIReadAndMove

Partial Public Class SPISyncUtil : Implements IDisposable

  ''' <summary>
  ''' Drops any view or procedure with this name, then creates one from the SQL text that GetSQL
  ''' builds for SqlStatement. ParamNames and ParamTypes are parallel arrays, and ParamTypes needs
  ''' at least as many entries as ParamNames. ParamNames is changed element by element (given an @
  ''' prefix or brackets), and because an array argument shares its elements, the caller sees those
  ''' changes.
  ''' </summary>
  Private Sub CreateStoredProcedure(ByRef DBCatalog As Catalog, ByVal ProcName As String, ByRef SqlStatement As SyncCommon.EvriNorSQL, Optional ByVal ParamNames() As String = Nothing, Optional ByVal ParamTypes() As String = Nothing)
    Dim i As Integer
    Dim CmdText As String
    Dim DdlText As String
    Dim dt As DataTable
    Dim DBOwner As String

    Dim Cmd As ADODB.Command
    Dim SPIRtn As Integer

    DdlText = ""
    Try
      ' The handle returned here is handed back to SPI_RoutinePop in Finally, so every exit path,
      ' including a rethrow, keeps push and pop balanced.
      SPIRtn = cSPI.SPI_RoutinePush("SPISyncUtil.CreateStoredProcedure")

      SPI_CreateDBStatus(SPI_Msg(1875, {ProcName}))

      If cAdoNet.IsSqlServer Then  '---SQL SERVER DATABASE
        ' The check ignores case, so "Orders" becomes "dbo.Orders" while "DBO.Orders" is left as
        ' it is.
        If LCase(Left(ProcName, 4)) <> "dbo." Then
          ProcName = "dbo." & ProcName
        End If
        If Not IsNothing(ParamNames) Then
          For i = LBound(ParamNames) To UBound(ParamNames)
            ' T-SQL parameters need a leading @, so "CustId" becomes "@CustId"; a name that
            ' already has one is kept.
            If Left(ParamNames(i), 1) <> "@" Then
              ParamNames(i) = "@" & ParamNames(i)
            End If
          Next
        End If
        If IsNothing(ParamNames) Then
          CmdText = cSyncCommon.GetSQL(SqlStatement, True, , cAdoNet)
        Else
          ' The prefixed names go to GetSQL in an Object array of the same length, UBound plus one
          ' elements.
          Dim CmdParams(UBound(ParamNames)) As Object
          Array.Copy(ParamNames, CmdParams, UBound(ParamNames) + 1)
          CmdText = cSyncCommon.GetSQL(SqlStatement, True, CmdParams, cAdoNet)
        End If
        'For a hosted DB, get the owner from dbo.SysUsers
        DdlText = "Select Owner = SysUsers.Name "
        DdlText = DdlText & "From SysObjects "
        DdlText = DdlText & "Inner Join SysUsers on SysUsers.UId = SysObjects.UId "
        DdlText = DdlText & "Where SysObjects.Name = N'" & ProcName & "' "
        dt = New DataTable
        cAdoNet.FillDataTable(DdlText, , , , , , , dt)
        'Delete from server first
        If dt.Rows.Count > 0 Then
          ' Only the first owner row is used; it qualifies the bracketed name so that an object
          ' held by that owner is dropped.
          DBOwner = dt.Rows(0).Item("Owner")
          DdlText = "if exists (select * from dbo.sysobjects where id = object_id(N'" & DBOwner & ".[" & ProcName & "]') and OBJECTPROPERTY(id, N'IsView') = 1) drop view " & DBOwner & ".[" & ProcName & "]"
          cAdoNet.ExecuteCmd(DdlText)
          DdlText = "if exists (select * from dbo.sysobjects where id = object_id(N'" & DBOwner & ".[" & ProcName & "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1) drop procedure " & DBOwner & ".[" & ProcName & "]"
          cAdoNet.ExecuteCmd(DdlText)
        End If
        dt.Dispose(): dt = Nothing
        ' The same drops are repeated with the dbo-qualified name, so a dbo object is removed even
        ' when the owner lookup returned no rows.
        DdlText = "if exists (select * from dbo.sysobjects where id = object_id(N'" & ProcName & "') and OBJECTPROPERTY(id, N'IsView') = 1) drop view " & ProcName
        cAdoNet.ExecuteCmd(DdlText)
        DdlText = "if exists (select * from dbo.sysobjects where id = object_id(N'" & ProcName & "') and OBJECTPROPERTY(id, N'IsProcedure') = 1) drop procedure " & ProcName
        cAdoNet.ExecuteCmd(DdlText)
        ' A view is made only with no parameters, text starting with SELECT after leading spaces,
        ' and no "ORDER BY" anywhere, matched without regard to case. "select * from T" becomes a
        ' view; "SELECT * FROM T ORDER BY A" or any parameterised query becomes a procedure.
        If IsNothing(ParamNames) AndAlso UCase(Left(LTrim(CmdText), 6)) = "SELECT" AndAlso InStr(1, CmdText, "ORDER BY", CompareMethod.Text) = 0 Then
          DdlText = "CREATE VIEW " & ProcName & " "
        Else
          DdlText = "CREATE PROCEDURE " & ProcName & " "
        End If
        Dim strParamTypes() As String
        Dim param As String
        If Not IsNothing(ParamNames) Then
          ReDim strParamTypes(UBound(ParamTypes))
          For i = LBound(ParamNames) To UBound(ParamNames)
            ' Maps on the first four letters, upper-cased. "Text(50)" keeps its text from the
            ' fifth character on, giving "NVarChar(50)"; "NText(20)" keeps its text from the sixth
            ' on, giving "NVarChar(20)". "BIT" matches only a type exactly three characters long.
            ' An unknown type is logged and used unchanged.
            Select Case UCase(Left(ParamTypes(i), 4))
              Case "LONG" : strParamTypes(i) = "Int"
              Case "TEXT" : strParamTypes(i) = "NVarChar" & Mid(ParamTypes(i), 5)
              Case "DATE" : strParamTypes(i) = "DateTime"
              Case "INTE" : strParamTypes(i) = "SmallInt"
              Case "CURR" : strParamTypes(i) = "Money"
              Case "DOUB" : strParamTypes(i) = "Float"
              Case "NTEX" : strParamTypes(i) = "NVarChar" & Mid(ParamTypes(i), 6)
              Case "MEMO" : strParamTypes(i) = "NText"
              Case "BIT" : strParamTypes(i) = "Bit"
              Case Else
                cSPI.cSPILog.InsertMsg(String.Format("Unknown datatype of {0} when creating a stored procedure. ", ParamTypes(i)), True)
                strParamTypes(i) = ParamTypes(i)
            End Select
            DdlText &= ParamNames(i) & " " & strParamTypes(i)
            ' Parameters are joined with ", " and the last one is followed by a space, so the
            ' header reads "CREATE PROCEDURE dbo.X @A Int, @B DateTime".
            If i <> UBound(ParamNames) Then DdlText &= ", " Else DdlText &= " "
          Next
        End If
        DdlText &= vbNewLine & "AS " & vbNewLine
        If Not IsNothing(ParamNames) Then
          For i = LBound(ParamNames) To UBound(ParamNames)
            ' Each parameter named "@T_x" gets a local "@x", declared and set to the parameter
            ' converted to NVarChar, with the length taken from the sixth character of its type.
            ' "@T_Name" with "NText(40)" yields "Declare @Name NVarChar(40)".
            If Left(ParamNames(i), 3) = "@T_" Then
              param = "@" & Mid(ParamNames(i), 4)
              DdlText &= "Declare " & param & " NVarChar" & Mid(ParamTypes(i), 6) & " " & vbNewLine
              DdlText &= "Set " & param & " = Convert(NVarChar" & Mid(ParamTypes(i), 6) & "," & ParamNames(i) & ") " & vbNewLine
            End If
          Next
        End If
        ' The query text goes after AS and after any of these declarations, so the body can use
        ' the converted locals.
        DdlText &= CmdText
        cAdoNet.ExecuteCmd(DdlText)
      Else
        ' Jet path: builds an Access query of the form "PARAMETERS [a] Long, [b] Text(20); SELECT
        ' ...". Dropping the first character turns "NText(20)" into "Text(20)".
        Cmd = New ADODB.Command
        If Not IsNothing(ParamNames) Then
          DdlText = "PARAMETERS "
          For i = LBound(ParamNames) To UBound(ParamNames)
            If UCase(Left(ParamTypes(i), 5)) = "NTEXT" Then
              ParamTypes(i) = Mid(ParamTypes(i), 2)
            End If
            ParamNames(i) = "[" & ParamNames(i) & "]"
            DdlText = DdlText & ParamNames(i) & " " & ParamTypes(i) & ","
          Next
          ' The trailing comma is swapped for "; ", which ends the PARAMETERS clause before the
          ' query text.
          DdlText = Left(DdlText, Len(DdlText) - 1) & "; "
        End If
        If IsNothing(ParamNames) Then
          DdlText = DdlText & cSyncCommon.GetSQL(SqlStatement, True, , cAdoNet)
        Else
          Dim CmdParams(UBound(ParamNames)) As Object
          Array.Copy(ParamNames, CmdParams, UBound(ParamNames) + 1)
          DdlText = DdlText & cSyncCommon.GetSQL(SqlStatement, True, CmdParams, cAdoNet)
        End If

        Cmd.CommandText = DdlText
        ' Unlike the SQL Server path, only a SELECT prefix and the absence of parameters decide on
        ' a view here; ORDER BY does not.
        If IsNothing(ParamNames) AndAlso UCase(Left(LTrim(DdlText), 6)) = "SELECT" Then
          ' The view and the procedure are deleted each on its own. A delete that fails, for
          ' example because no view or no procedure has that name, is logged and ignored.
          Try
            DBCatalog.Views.Delete(ProcName)
          Catch ex As Exception
            Call cSPI.SPI_ErrAttach(, "", True, False, , , , , ex)
          End Try
          Try
            DBCatalog.Procedures.Delete(ProcName)
          Catch ex As Exception
            Call cSPI.SPI_ErrAttach(, "", True, False, , , , , ex)
          End Try
          ' Resets the legacy Err object so that nothing from the ignored delete failures carries
          ' over into the Append.
          Err.Clear()
          DBCatalog.Views.Append(ProcName, Cmd)
        Else
          Try
            DBCatalog.Views.Delete(ProcName)
          Catch ex As Exception
            Call cSPI.SPI_ErrAttach(, "", True, False, , , , , ex)
          End Try
          Try
            DBCatalog.Procedures.Delete(ProcName)
          Catch ex As Exception
            Call cSPI.SPI_ErrAttach(, "", True, False, , , , , ex)
          End Try
          Err.Clear()
          DBCatalog.Procedures.Append(ProcName, Cmd)
        End If
        Cmd = Nothing
      End If
    Catch ex As Exception
      ' Any failure is logged and then rethrown unchanged, so callers still receive the original
      ' exception.
      Call SPI_AssertErrAttach(ex)
      'force the compiler to throw this exception to upper level
      Throw
    Finally
      Call cSPI.SPI_RoutinePop(SPIRtn)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only after a full copy. It returns False after a validation error, an empty
  ''' connection from the open form, a non-empty or unopenable target, or an empty format from the
  ''' type chooser. The ByRef Cur values are updated to the connection in use, and Options is set to
  ''' CopyIsSQL when the target is SQL Server.
  ''' </summary>
  Public Function CopyDatabase(ByRef ErrorMsg As String, ByRef CurJetPath As String, ByRef CurSQLServerName As String, ByRef CurSQLDBName As String, Optional ByRef Options As SyncUtilOptions = Nothing) As Boolean
    ' Creates a whole new database and copies the schema and data to it.
    Dim NewPrefix As String
    Dim NewSQLName As String
    Dim NewSQLServerName As String
    Dim CurDefaultCursor As Cursor
    Dim FrmDBType As FSPIDatabaseType
    Dim SPIRtn As Integer
    Dim SourceAdoNet As SPIDBLib.SPIAdoNet

    CurDefaultCursor = Cursor.Current
    Try
      SPIRtn = cSPI.SPI_RoutinePush("SPISyncUtil.CopyDatabase")
      ' A True result from ValidateDB counts as failure here; message 3621 is put in front of
      ' whatever ErrorMsg already holds.
      If ValidateDB(ErrorMsg, CurJetPath, CurSQLServerName, CurSQLDBName, , PromptOptions.PromptOnError) Then
        ErrorMsg = SPI_Msg(3621) _
                 & ErrorMsg
        Exit Function
      End If
      UtilDialog = UtilDialog_CopyDB
      If WelcomeForm Is Nothing Then WelcomeForm = New FSPISyncWelcome
      WelcomeForm.Show() : Application.DoEvents()
      CancelRequested = False
      If Not cAdoNet Is Nothing Then
        cAdoNet.CloseDB()
        cAdoNet.Dispose()
        cAdoNet = Nothing
      End If
      ' Any earlier cAdoNet is closed and replaced. The ByRef connection values are then refreshed
      ' from what OpenDatabase settled on.
      cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
      cAdoNet.ConnectionPooling = False
      cAdoNet.SaveConnectionInfo(CurJetPath, CurSQLServerName, CurSQLDBName)
      Call cAdoNet.OpenDatabase(, , True)
      CurJetPath = cAdoNet.JetPath
      CurSQLServerName = cAdoNet.SQLServerName
      CurSQLDBName = cAdoNet.SQLDBName
      cSyncDBAccess.SetAdoNet(cAdoNet)
      ' Next, the user decides whether to use a preexisting DB as the copy target
      If cSPI.SPIMsgBox( _
          "Would you like to supply your own empty database to become the database copy? " _
        , vbYesNo) = vbYes Then
        ' The user wants to specify a target database they have already created.
        SourceAdoNet = cAdoNet
        ' The source connection is held in SourceAdoNet while a fresh cAdoNet receives the result
        ' of the open form. The source connection is restored to cAdoNet below.
        cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
        ' After the form closes, the fresh cAdoNet's IsJet and connection names are read as the
        ' target's details before the source is put back.
        Dim frmSPIDatabaseOpen As New FSPIDatabaseOpen2
        frmSPIDatabaseOpen.OpenExistingDB()
        frmSPIDatabaseOpen.Dispose(): frmSPIDatabaseOpen = Nothing
        If cAdoNet.IsJet Then
          NewDBFormat = "Jet"
          NewDataSource = cAdoNet.JetPath
          NewSQLServer = ""
          NewSQLDatabase = ""
        Else
          NewDBFormat = "SQL"
          NewDataSource = ""
          NewSQLServer = cAdoNet.SQLServerName
          NewSQLDatabase = cAdoNet.SQLDBName
        End If
        Dim TargetAdoNet As SPIDBLib.SPIAdoNet = cAdoNet
        cAdoNet = SourceAdoNet
        ' If neither a Jet path nor a SQL database name came back, the function ends and returns
        ' False.
        If Len(NewDataSource) = 0 AndAlso Len(NewSQLDatabase) = 0 Then
          TargetAdoNet.Dispose() : TargetAdoNet = Nothing
          cSPI.cSPILog.InsertMsg("No Connect String returned from form.")
          Exit Function
        End If
        Dim StayMsg As String = ""
        Try
          If TargetAdoNet.IsJet Then
            TargetAdoNet.SaveConnectionInfo(NewDataSource, NewSQLServer, NewSQLDatabase)
            TargetAdoNet.OpenDatabase(, , True)
            ' The fourth OleDb restriction, "TABLE", limits the check to user tables. The SQL
            ' Server check below counts every row of the unrestricted Tables schema, which also
            ' lists views.
            Dim TestIfEmpty As DataTable = TargetAdoNet.OleDBConnection.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "TABLE"})
            ' The target is accepted only if its schema lists no user tables.
            If TestIfEmpty.Rows.Count > 0 Then
              StayMsg = "Unable to use the target database because it is not empty. "
            Else
              CopyToExistingDB = True
            End If
          Else
            Options = SyncUtilOptions.CopyIsSQL
            TargetAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
            TargetAdoNet.OpenDatabase(, , True)
            Dim TestIfEmpty As DataTable = TargetAdoNet.SQLDBConnection.GetSchema("Tables")
            If TestIfEmpty.Rows.Count > 0 Then
              StayMsg = "Unable to use the target database because it is not empty. "
            Else
              CopyToExistingDB = True
            End If
          End If
        Catch ex As Exception
          cSPI.cSPILog.InsertMsg("Unable to use existing database")
          StayMsg = "Unable to open your target database. " & SPIException.SPI_ExceptionMessage(ex)
        Finally
          ' The target connection is always disposed; only its names, kept in the New fields,
          ' reach CopyDatabasePrepare.
          TargetAdoNet.Dispose() : TargetAdoNet = Nothing
        End Try
        If Not CopyToExistingDB Then
          cSPI.SPIMsgBox(StayMsg)
          Exit Function
        End If
        CopyDatabasePrepare("~~New.mdb", NewSQLDatabase, NewSQLServer, NewDataSource)
      Else
        ' The user wants to create a new target database.
        If cAdoNet.IsJet Then
          NewDBFormat = "Jet"
          NewPrefix = cAdoNet.JetPath
          ' The last four characters are treated as the extension: "C:\Data\Sync.mdb" becomes
          ' "C:\Data\Sync_Copy.mdb".
          NewPrefix = Left(NewPrefix, Len(NewPrefix) - 4)
          NewPrefix = NewPrefix & "_Copy.mdb"
          NewSQLServerName = ""
          NewSQLName = ""
        Else
          NewDBFormat = "SQL"
          NewSQLName = cAdoNet.SQLDBName
          ' "SyncDB" becomes "SyncDB_copy" for the proposed SQL Server database name.
          NewSQLName = NewSQLName & "_copy"
          NewSQLServerName = cAdoNet.SQLServerName
          Dim sqlpath As New DataTable
          ' The primary data file (GroupId 1) sets the proposed file path: "D:\SQL\SyncDB.mdf"
          ' becomes "D:\SQL\SyncDB_copy.mdf". With no row, a path under the shared data folder is
          ' used instead.
          cAdoNet.FillDataTable("SELECT Name, Filename FROM sysfiles WHERE GroupId=1", , , , , , , sqlpath)
          If sqlpath.Rows.Count > 0 Then
            NewPrefix = Trim(sqlpath.Rows(0).Item("FileName"))
            Dim DotPos As Integer
            DotPos = InStrRev(NewPrefix, ".", , CompareMethod.Text)
            NewPrefix = Mid(NewPrefix, 1, DotPos - 1) & "_copy.mdf"
          Else
            NewPrefix = cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName & "\" _
              & cSPI.ProductName & ".mdf"
          End If
          sqlpath.Dispose() : sqlpath = Nothing
        End If
        FrmDBType = New FSPIDatabaseType
        FrmDBType.ChooseType(NewDBFormat, NewSQLName, NewSQLServerName, NewPrefix)
        FrmDBType.Dispose()
        FrmDBType = Nothing
        ' An empty NewDBFormat after the chooser counts as a cancel, and the function returns
        ' False.
        If Len(NewDBFormat) = 0 Then
          Exit Function
        End If
        If NewDBFormat = "Jet" Then
          CopyDatabasePrepare("_Copy.mdb", "", "", NewPrefix)
        Else
          Options = SyncUtilOptions.CopyIsSQL
          CopyDatabasePrepare("_Old.mdf", NewSQLName, NewSQLServerName, NewPrefix)
        End If
      End If
      ' Now we copy tables from the original db to the new db
      Cursor.Current = Cursors.AppStarting
      Application.DoEvents()
      ' Tables are copied one at a time in this order, each call passed 60. The relation tables
      ' come next, and default security is created last.
      CopyControlTable(60)
      CopyDesktopFoldersTable(60)
      CopyServersTable(60)
      CopyLicensesTable(60)
      CopyRelationRootsTable(60)
      CopyRootPathsTable(60)
      CopyRelationAgentsTable(60)
      CopyAgentLogonsTable(60)
      CopySecurityTable(60)
      CopySchedulesTable(60)
      CopyJobDefinitionsTable(60)
      CopyQueueTable(60)
      CopyArchiveRulesTable(60)
      CopyRelationRulesTable(60)
      CopyJobLogTable(60)
      CopyAlertDataTable(60)
      CopySmtpProfilesTable(60)
      CopyFtpProfilesTable(60)
      CopyPriorityDefinitionsTable(60)
      CopyMonitorIntervalsTable(60)
      CopyJobStatisticsTable(60)
      CopyRelationTables(False, 60)
      CreateDefaultSecurity()
      ' move linking table rows from old DB to new DB
      CopyDatabaseFinish()
      ' Done with copy process
      CurJetPath = cAdoNet.JetPath
      CurSQLServerName = cAdoNet.SQLServerName
      CurSQLDBName = cAdoNet.SQLDBName
      ' SQL Server asks for a lock folder. For Jet, the folder of the database's UNC path is
      ' stored as the LockFolder control value.
      If cAdoNet.IsSqlServer Then
        Dim frmSPIGetLockPath As New FSPIGetLockPath
        frmSPIGetLockPath.GetLockFolder(cAdoNet)
        frmSPIGetLockPath.Dispose() : frmSPIGetLockPath = Nothing
      Else
        cAdoNet.ControlValueSet("LockFolder", cSPI.SPI_GetDirFromPath(cSPI.SPI_UNCPath(cAdoNet.JetPath), True), "")
      End If
      CopyDatabase = True
    Catch ex As Exception
      AssertDebugNotify(ex)
    Finally
      ' After a failure, a Jet file at NewDataSource is deleted only when both cAdoNet and
      ' cOldAdoNet are still set.
      If CopyDatabase = False Then
        If Not cAdoNet Is Nothing AndAlso Not cOldAdoNet Is Nothing Then
          If NewDBFormat = "Jet" Then
            Kill(NewDataSource)
          End If
        End If
      End If
      ' Every connection is closed and released whatever the outcome, and cAdoNet's data adapters
      ' are freed before it is closed, so cAdoNet is Nothing on return.
      If Not OldDB_OleConnection Is Nothing Then
        If OldDB_OleConnection.State = ConnectionState.Open Then OldDB_OleConnection.Close()
        OldDB_OleConnection.Dispose() : OldDB_OleConnection = Nothing
      End If
      If Not OldDB_SQLConnection Is Nothing Then
        If OldDB_SQLConnection.State = ConnectionState.Open Then OldDB_SQLConnection.Close()
        OldDB_SQLConnection.Dispose() : OldDB_SQLConnection = Nothing
      End If
      If Not cOldAdoNet Is Nothing Then
        cOldAdoNet.CloseDB()
        cOldAdoNet.Dispose()
        cOldAdoNet = Nothing
      End If
      If Not cAdoNet Is Nothing Then
        cSyncDBAccess.DataAdapterFreeAll()
        cAdoNet.CloseDB()
        cAdoNet.Dispose()
        cAdoNet = Nothing
      End If
      If Not WelcomeForm Is Nothing Then
        WelcomeForm.Close()
        WelcomeForm = Nothing
      End If
      ' The cursor saved at entry is restored and the routine handle is popped.
      Cursor.Current = CurDefaultCursor
      Call cSPI.SPI_RoutinePop(SPIRtn)
    End Try
  End Function
End Class
