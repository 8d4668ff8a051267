Imports System.Data
Imports System.Windows.Forms
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports SyncUtilLib
Imports Xunit

' Opening, creating, upgrading and copying the configuration database (SyncUtilLib) against the SQL
' Server stand-in (127.0.0.1, port SPI_SQL_PORT, default 14333). Runs under Xvfb: the dialogs the jobs
' open are answered as a user would, through their own buttons.
<Collection("ConfigDB")>
Public Class SyncUtilTests
	Private Shared ReadOnly cSPI As New SPICommon("EvriNor", SPICommon.ProductIds.cNone, "1.0", "1.0", False, SPICommon.AgentPgmIDs.cNone)
	Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")

	' Answers the dialogs while a job runs: Button (cmdContinue or cmdCancel) on the database dialogs, or
	' "Close" as by the title bar; a message box by No where it asks, else by its first button; the path box
	' of the open/create dialog gets the next of Paths (the type dialog keeps the path it proposes). After
	' ten answers a dialog that has Cancel is cancelled.
	Private Class Answers
		Private WithEvents Tmr As New Timer With {.Interval = 200}
		Private ReadOnly Button As String
		Private ReadOnly Paths As Queue(Of String)
		Public Shown As New List(Of String)
		Public Sub New(Optional ByVal Button As String = "cmdContinue", Optional ByVal Paths() As String = Nothing)
			Me.Button = Button
			Me.Paths = New Queue(Of String)(If(Paths, {}))
			Tmr.Start()
		End Sub
		Private Sub Tick(ByVal s As Object, ByVal e As EventArgs) Handles Tmr.Tick
			For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse
				If Not f.Visible OrElse f.GetType.Name = "FSPISyncWelcome" Then Continue For
				Dim b As Control() = f.Controls.Find(If(Shown.Count < 10, Button, "cmdCancel"), True)
				If b.Length = 0 Then b = f.Controls.Find(Button, True)
				If f.GetType.Name = "FSPIDatabaseOpen2" AndAlso Paths.Count > 0 Then f.Controls.Find("txtDBPath", True)(0).Text = Paths.Dequeue
				If b.Length = 0 Then b = f.Controls.OfType(Of Button).OrderBy(Function(x) x.Text <> "No").ToArray
				If b.Length = 0 Then Continue For
				Shown.Add(f.GetType.Name)
				If Button = "Close" Then f.BeginInvoke(New MethodInvoker(AddressOf f.Close)) : Exit Sub
				f.BeginInvoke(New MethodInvoker(AddressOf CType(b(0), Button).PerformClick))
				Exit Sub
			Next
		End Sub
		Public Sub [Stop]()
			Tmr.Dispose()
		End Sub
	End Class

	Private Shared Function Validate(ByVal Name As String, Optional ByVal Button As String = "cmdContinue", Optional ByVal Answer As Answers = Nothing,
									 Optional ByVal JetPath As String = "", Optional ByVal Options As Integer = 0,
									 Optional ByVal Prompt As SPISyncUtil.PromptOptions = SPISyncUtil.PromptOptions.PromptNever) As Integer
		If Answer Is Nothing Then Answer = New Answers(Button)
		Dim Util As New SPISyncUtil(cSPI)
		Try
			Return Util.ValidateDB("", JetPath, Server, Name, Options, Prompt)
		Finally
			Util.Dispose()
			Answer.Stop()
		End Try
	End Function

	Private Shared Function Open(ByVal Name As String) As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(cSPI)
		AdoNet.SaveConnectionInfo("", Server, Name)
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		Return AdoNet
	End Function

	Private Shared Function Tables(ByVal Name As String) As List(Of String)
		Dim AdoNet As SPIAdoNet = Open(Name)
		Dim T As New DataTable
		AdoNet.FillDataTable("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES", Nothing, CommandType.Text, 600, Nothing, Nothing, False, T)
		AdoNet.Dispose()
		Return T.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList
	End Function

	Private Shared Sub Execute(ByVal Name As String, ByVal ParamArray Sql() As String)
		Dim AdoNet As SPIAdoNet = Open(Name)
		For Each s As String In Sql
			AdoNet.ExecuteCmd(s)
		Next
		AdoNet.Dispose()
	End Sub

	' Adds a row as the desktop writes it: every column has a value; Values are name, value pairs.
	Private Shared Sub AddRow(ByVal Access As SyncDBAccess, ByVal Table As String, ByVal ParamArray Values() As Object)
		Dim T As DataTable = Access.Tables.Tables(Table)
		Access.DataAdapterInit(T)
		Dim Row As DataRow = T.NewRow
		For Each Col As DataColumn In T.Columns
			Row(Col) = If(Col.DataType Is GetType(String), "", If(Col.DataType Is GetType(Date), CObj(Now), Convert.ChangeType(0, Col.DataType)))
		Next
		For i As Integer = 0 To Values.Length - 1 Step 2
			Row(CStr(Values(i))) = Values(i + 1)
		Next
		T.Rows.Add(Row)
		Access.DataAdapterUpdate(T)
	End Sub

	''' <summary>A new configuration database, initialised by ValidateDB as the programs do.</summary>
	Friend Shared Function NewConfigDB(ByVal Prefix As String) As String
		Dim Name As String = Prefix & Guid.NewGuid.ToString("N")
		Assert.Equal(0, Validate(Name))
		Return Name
	End Function

	<Fact>
	Public Sub ValidateDB_InitialisesAnEmptyDatabase()
		Dim Name As String = NewConfigDB("suinit")
		Dim Have As List(Of String) = Tables(Name)
		For Each Table As DataTable In New DBTables().Tables
			If Table.TableName <> "OEMInfo" Then Assert.Contains(Table.TableName, Have)
		Next
		Dim AdoNet As SPIAdoNet = Open(Name)
		Assert.Equal(62, CInt(AdoNet.ControlValueGet("DBVersion", 0)))
		Assert.NotEqual("", CStr(AdoNet.ControlValueGet("LockFolder", "")))
		AdoNet.Dispose()
	End Sub

	<Fact>
	Public Sub ValidateDB_RefusesAForeignDatabase()
		Dim Name As String = "suforeign" & Guid.NewGuid.ToString("N")
		Execute(Name, "CREATE TABLE Customers (Id int NOT NULL, Name nvarchar(50))")
		' Refused, the open dialog is shown for another database; cancelling it ends the open.
		Assert.Equal(1001, Validate(Name, "cmdCancel"))
		Assert.Equal({"Customers"}, Tables(Name))
	End Sub

	<Fact>
	Public Sub ValidateDB_DoesNotAcceptAFailedInitialisation()
		Dim Name As String = "suview" & Guid.NewGuid.ToString("N")
		' No table, so the database is taken as empty; the view's name stops the schema half-way.
		Execute(Name, "CREATE VIEW Servers AS SELECT 1 AS ServerId")
		Assert.Equal(1003, Validate(Name))
	End Sub

	<Fact>
	Public Sub ValidateDB_UpgradesVersion60()
		Dim Name As String = NewConfigDB("su60")
		Execute(Name, "ALTER TABLE Queue DROP COLUMN FileRetries", "ALTER TABLE Queue DROP COLUMN OpenRetries",
				"ALTER TABLE Servers DROP COLUMN AgentVerMajor", "ALTER TABLE Servers DROP COLUMN AgentVerMinor",
				"ALTER TABLE Servers DROP COLUMN AgentRelMajor", "ALTER TABLE Servers DROP COLUMN AgentRelMinor",
				"UPDATE SPI_Control SET IntegerValue = 60 WHERE ItemName = 'DBVersion'")
		Assert.Equal(0, Validate(Name))
		Dim AdoNet As SPIAdoNet = Open(Name)
		Assert.Equal(62, CInt(AdoNet.ControlValueGet("DBVersion", 0)))
		AdoNet.ExecuteCmd("SELECT FileRetries, OpenRetries FROM Queue")     ' throws while a column is missing
		AdoNet.ExecuteCmd("SELECT AgentVerMajor, AgentVerMinor, AgentRelMajor, AgentRelMinor FROM Servers")
		AdoNet.Dispose()
	End Sub

	<Fact>
	Public Sub ValidateDB_RefusesAVersion60ThatFailsToConvert()
		Dim Name As String = NewConfigDB("su60bad")
		' The Queue table the conversion changes is gone.
		Execute(Name, "DROP TABLE Queue", "UPDATE SPI_Control SET IntegerValue = 60 WHERE ItemName = 'DBVersion'")
		Assert.Equal(1010, Validate(Name))
	End Sub

	' The open/create dialog takes a rooted path of this machine where it takes C:\...; a relative path
	' gets its message (a message box) and the dialog stays. Opening an existing SQL Server database
	' (Options bit 4) doesn't check the greyed path box, whatever it holds. The last message box is the lock
	' folder dialog's question (No keeps the folder).
	<Fact>
	Public Sub ValidateDB_DialogTakesPathsOfThisMachine()
		Dim Name As String = "supath" & Guid.NewGuid.ToString("N")
		Dim Answer As New Answers(, {"Sync.mdf", IO.Path.Combine(IO.Path.GetTempPath, Name & ".mdf")})
		Assert.Equal(0, Validate(Name, , Answer, "", 0, SPISyncUtil.PromptOptions.PromptAlways))
		Assert.Equal({"FSPIDatabaseOpen2", "MessageBoxForm", "FSPIDatabaseOpen2", "FSPIGetLockPath", "MessageBoxForm"}, Answer.Shown)
		Assert.Contains("RelationRoots", Tables(Name))
		Answer = New Answers
		Assert.Equal(0, Validate(Name, , Answer, "Sync.mdb", 4, SPISyncUtil.PromptOptions.PromptAlways))
		Assert.Equal({"FSPIDatabaseOpen2", "FSPIGetLockPath", "MessageBoxForm"}, Answer.Shown)
	End Sub

	' In create mode, browsing to an existing Jet file (the save box's Save, its overwrite question OK) and then
	' cancelling the dialog leaves the file as it was: no database was created.
	<Fact>
	Public Sub ValidateDB_CreateCancelledAfterBrowseKeepsTheFile()
		Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath, "sukeep" & Guid.NewGuid.ToString("N") & ".mdb"), Jet As String = Path
		IO.File.WriteAllText(Path, "data")
		Dim Browsed As Boolean, Tmr As New Timer With {.Interval = 200}
		AddHandler Tmr.Tick, Sub()
								 Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible AndAlso x.GetType.Name <> "FSPISyncWelcome")
								 If f Is Nothing Then Exit Sub
								 Dim b As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Name = If(Browsed, "cmdCancel", "cmdBrowsePath") OrElse x.Text = "Save" OrElse x.Text = "OK")
								 Browsed = Browsed OrElse f.GetType.Name = "FSPIDatabaseOpen2"
								 If b IsNot Nothing Then f.BeginInvoke(New MethodInvoker(AddressOf b.PerformClick))
							 End Sub
		Tmr.Start()
		Dim Util As New SPISyncUtil(cSPI)
		Try
			Assert.Equal(1001, Util.ValidateDB("", Jet, Server, "", 0, SPISyncUtil.PromptOptions.PromptAlways))
		Finally
			Util.Dispose()
			Tmr.Dispose()
		End Try
		Assert.Equal("data", IO.File.ReadAllText(Path))
	End Sub

	Private Shared Function Copy(ByVal Answer As Answers, ByRef DB As String) As Boolean
		Dim Util As New SPISyncUtil(cSPI)
		Dim Jet As String = "", Srv As String = Server
		cSPI.NoUserInterface = True     ' "Supply your own empty database?" is answered No.
		Try
			Return Util.CopyDatabase("", Jet, Srv, DB)
		Finally
			cSPI.NoUserInterface = False
			Util.Dispose()
			Answer.Stop()
		End Try
	End Function

	<Fact>
	Public Sub CopyDatabase_CopiesIntoANewDatabase()
		Dim Name As String = NewConfigDB("sucopy")
		Dim Source As SPIAdoNet = Open(Name)
		Dim Access As New SyncDBAccess(cSPI, Source)
		AddRow(Access, "RelationRoots", "RelationId", 7, "RelationName", "Docs")
		AddRow(Access, "Schedules", "ScheduleId", 3, "ScheduleName", "Nightly")
		AddRow(Access, "JobDefinitions", "ScheduleId", 3, "JobStep", 1S, "RelationId", 7)
		Source.Dispose()
		Dim Answer As New Answers, DB As String = Name
		Assert.True(Copy(Answer, DB), cSPI.SPIErr_Description)
		Assert.Equal(Name & "_copy", DB)
		Assert.Equal({"FSPIDatabaseType", "FSPIGetLockPath"}, Answer.Shown.Distinct)
		Dim AdoNet As SPIAdoNet = Open(DB)
		Dim T As New DataTable
		AdoNet.FillDataTable("SELECT RelationName, ScheduleName FROM JobDefinitions J INNER JOIN RelationRoots R ON R.RelationId = J.RelationId " &
							 "INNER JOIN Schedules S ON S.ScheduleId = J.ScheduleId", Nothing, CommandType.Text, 600, Nothing, Nothing, False, T)
		AdoNet.Dispose()
		Assert.Equal("Docs/Nightly", String.Join(";", T.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "/" & r(1))))
	End Sub

	<Fact>
	Public Sub CopyDatabase_DialogClosedByItsTitleBarCopiesNothing()
		Dim Name As String = NewConfigDB("suclose")
		Assert.False(Copy(New Answers("Close"), Name))
		Dim AdoNet As SPIAdoNet = Open("master"), T As New DataTable
		AdoNet.FillDataTable("SELECT name FROM sysdatabases", Nothing, CommandType.Text, 600, Nothing, Nothing, False, T)
		AdoNet.Dispose()
		Assert.Contains(Name, T.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
		Assert.DoesNotContain(Name & "_copy", T.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
	End Sub

	' A copy of PriorityDefinitions stopped by a row it can't convert (one without LastAlterUser) closes its
	' reader on the old database and takes its routine off the stack.
	<Fact>
	Public Sub CopyPriorityDefinitions_StoppedByARowReleasesItsReader()
		Dim Name As String = NewConfigDB("suprio")
		Execute(Name, "INSERT INTO PriorityDefinitions (PriorityId, PriorityName) VALUES (90, 'Bulk')")
		Dim Util As New SPISyncUtil(cSPI), Old As SPIAdoNet = Open(Name), Target As SPIAdoNet = Open(Name)
		Dim M As Type = GetType(SPISyncUtil).Assembly.GetType("SyncUtilLib.MSPISyncUtil"), S As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
		Dim I As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
		M.GetField("cOldAdoNet", S).SetValue(Nothing, Old) : M.GetField("OldDB_SQLConnection", S).SetValue(Nothing, Old.SQLDBConnection)
		M.GetField("cAdoNet", S).SetValue(Nothing, Target) : M.GetField("cSyncDBAccess", S).SetValue(Nothing, New SyncDBAccess(cSPI, Target))
		GetType(SPISyncUtil).GetField("WelcomeForm", I).SetValue(Util, Activator.CreateInstance(GetType(SPISyncUtil).Assembly.GetType("SyncUtilLib.FSPISyncWelcome")))
		Dim Depth As Integer = cSPI.SPI_StackEntries
		Try
			Assert.ThrowsAny(Of Exception)(Sub() GetType(SPISyncUtil).GetMethod("CopyPriorityDefinitionsTable", I).Invoke(Util, {60}))
			Assert.Equal(Depth, cSPI.SPI_StackEntries)
			Assert.Equal(1, CInt(New SqlClient.SqlCommand("SELECT 1", Old.SQLDBConnection).ExecuteScalar))
		Finally
			For Each F As String In {"cOldAdoNet", "OldDB_SQLConnection", "cAdoNet", "cSyncDBAccess"}
				M.GetField(F, S).SetValue(Nothing, Nothing)
			Next
			Old.Dispose() : Target.Dispose() : Util.Dispose()
		End Try
	End Sub

	' A drop that fails for good (no such database) gives up at once; only a database in use is retried, for up to five minutes.
	<Fact>
	Public Sub DropSQLDatabase_GivesUpOnAMissingDatabase()
		Dim Util As New SPISyncUtil(cSPI), Watch As Stopwatch = Stopwatch.StartNew
		Try
			Dim Drop As Reflection.MethodInfo = GetType(SPISyncUtil).GetMethod("DropSQLDatabase", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
			Assert.False(CBool(Drop.Invoke(Util, {"sumissing" & Guid.NewGuid.ToString("N"), Server})))
		Finally
			Util.Dispose()
		End Try
		Assert.InRange(Watch.Elapsed.TotalSeconds, 0, 60)
	End Sub
End Class
