Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTree
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' The desktop's main-window jobs (009 EvriNor) against the SQL Server stand-in (127.0.0.1, port
''' SPI_SQL_PORT, default 14333), under Xvfb. AppInit takes its switches from the process's own command
''' line, so the database is opened as ProcessCommandLine opens it (ValidateDB, then SPIAdoNet) and the
''' globals are made as AppInit makes them, licence check included. The module and forms are Friend and
''' are reached by name; the main form is made but not shown (its Load runs AppInit).
''' </summary>
<Collection("ConfigDB")>
Public Class EvriNorTests
	Private Shared ReadOnly Asm As Assembly = Assembly.Load("EvriNor")
	Private Shared ReadOnly Globals As Type = Asm.GetType("EvriNor.MSPIDesktop")
	Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
	Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")
	Private Const RelFlags As Integer = SyncDBLib.DBRelationFlags.Rel_Flags_INHERIT_SECURITY ' rights inherited from the folder
	Private Const SchedFlags As Integer = SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY

	' While a job runs: a message box gets its first button (Yes, OK), a file dialog the file File.
	Private Class Answers
		Implements IDisposable
		Private WithEvents Tmr As New Timer With {.Interval = 200}
		Public File As String = ""
		Public Boxes As Integer
		Public Sub New()
			Tmr.Start()
		End Sub
		Private Sub Tick(ByVal s As Object, ByVal e As EventArgs) Handles Tmr.Tick
			For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse
				If Not f.Visible Then Continue For
				Dim All As List(Of Control) = Flatten(f)
				If f.GetType.Name = "DialogForm" Then
					All.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso Not c.GetType.Name.Contains("Dir")).Text = File
					f.BeginInvoke(New MethodInvoker(AddressOf All.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Save" OrElse b.Text.Replace("&", "") = "Open").PerformClick))
				ElseIf f.GetType.Name.Contains("MessageBox") Then
					Boxes += 1
					f.BeginInvoke(New MethodInvoker(AddressOf All.OfType(Of Button).First.PerformClick))
				End If
				Exit Sub
			Next
		End Sub
		Private Shared Function Flatten(ByVal c As Control) As List(Of Control)
			Dim L As New List(Of Control)
			For Each Child As Control In c.Controls
				L.Add(Child)
				L.AddRange(Flatten(Child))
			Next
			Return L
		End Function
		Public Sub Dispose() Implements IDisposable.Dispose
			Tmr.Dispose()
		End Sub
	End Class

	Private Shared Sub SetGlobal(ByVal Name As String, ByVal Value As Object)
		Dim Prop As PropertyInfo = Globals.GetProperty(Name, AnyMember)
		If Prop IsNot Nothing Then Prop.SetValue(Nothing, Value) Else Globals.GetField(Name, AnyMember).SetValue(Nothing, Value)
	End Sub

	Private Shared Function Invoke(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		Return Target.GetType.GetMethod(Name, AnyMember).Invoke(Target, Args)
	End Function

	Private Shared Function Tree(ByVal Desk As Form) As UltraTree
		Return CType(Desk.GetType.GetProperty("TreeView", AnyMember).GetValue(Desk), UltraTree)
	End Function

	' The first node of the object named Name, expanding branches on the way as a user does.
	Private Shared Function FindNode(ByVal Nodes As TreeNodesCollection, ByVal Name As String) As UltraTreeNode
		For Each Node As UltraTreeNode In Nodes
			If Node.Tag IsNot Nothing AndAlso CStr(CallByName(Node.Tag, "Name", CallType.Get)) = Name Then Return Node
			Node.Expanded = True
			Dim Found As UltraTreeNode = FindNode(Node.Nodes, Name)
			If Found IsNot Nothing Then Return Found
		Next
		Return Nothing
	End Function

	' A row as the desktop writes it: every column has a value; Values are name, value pairs.
	Private Shared Sub AddRow(ByVal Access As SyncDBAccess, ByVal Table As String, ByVal ParamArray Values() As Object)
		Dim T As DataTable = Access.Tables.Tables(Table)
		Access.DataAdapterInit(T)
		Dim Row As DataRow = T.NewRow
		For Each Col As DataColumn In T.Columns
			Row(Col) = If(Col.DataType Is GetType(String), "", If(Col.DataType Is GetType(Date), CObj(#1/1/1900#), Convert.ChangeType(0, Col.DataType)))
		Next
		For i As Integer = 0 To Values.Length - 1 Step 2
			Row(CStr(Values(i))) = Values(i + 1)
		Next
		T.Rows.Add(Row)
		Access.DataAdapterUpdate(T)
	End Sub

	Private Shared Function Open(ByVal DB As String) As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(SPIMsgManager.cSPI)
		AdoNet.SaveConnectionInfo("", Server, DB)
		Assert.Equal(0, AdoNet.OpenDatabase("", False, False))
		Return AdoNet
	End Function

	Private Shared Function Query(ByVal DB As String, ByVal Sql As String) As DataRow()
		Dim AdoNet As SPIAdoNet = Open(DB)
		Dim T As New DataTable
		AdoNet.FillDataTable(Sql, Nothing, CommandType.Text, 600, Nothing, Nothing, False, T)
		AdoNet.Dispose()
		Return T.Rows.Cast(Of DataRow).ToArray
	End Function

	' A new database holding relation Docs (two roots, one rule), schedule Nightly running it and monitor
	' Watch; their ids are taken from the counters as the desktop takes them. Returns the relation's id.
	Private Shared Function NewDB(ByVal Root As String, ByRef DB As String) As Integer
		DB = SyncUtilTests.NewConfigDB("ev")
		Dim Access As New SyncDBAccess(SPIMsgManager.cSPI, Open(DB))
		Dim Rel As Integer = Access.AdoNet.ControlNumIncrement("RelationId")
		Dim Sched As Integer = Access.AdoNet.ControlNumIncrement("ScheduleId")
		AddRow(Access, "RelationRoots", "RelationId", Rel, "RelationName", "Docs", "Flags", RelFlags, "RetryFileCount", 3)
		AddRow(Access, "RootPaths", "RelationId", Rel, "RootNumber", 1S, "RootPath", Root & "/a", "ServerId", 1)
		AddRow(Access, "RootPaths", "RelationId", Rel, "RootNumber", 2S, "RootPath", Root & "/b", "ServerId", 1)
		AddRow(Access, "RelationRules", "RelationId", Rel, "RuleNumber", 1S, "Method", 1, "SubDir", "\", "FileMask", "*.*")
		AddRow(Access, "RelationRulePaths", "RelationId", Rel, "RuleNumber", 1S, "RootNumber", 1S, "Action", 4)
		AddRow(Access, "RelationRulePaths", "RelationId", Rel, "RuleNumber", 1S, "RootNumber", 2S, "Action", 5)
		AddRow(Access, "Schedules", "ScheduleId", Sched, "ScheduleName", "Nightly", "Status", "W", "Flags", SchedFlags, "SchedInterval", 1, "NextExecution", Date.Today.AddDays(1))
		AddRow(Access, "JobDefinitions", "ScheduleId", Sched, "JobStep", 1S, "RelationId", Rel)
		AddRow(Access, "Schedules", "ScheduleId", Access.AdoNet.ControlNumIncrement("ScheduleId"), "ScheduleName", "Watch", "ScheduleType", 1, "Status", "W", "Flags", SchedFlags)
		Access.AdoNet.Dispose()
		Return Rel
	End Function

	' The desktop on DB with its globals made as AppInit makes them and its tree loaded.
	Private Shared Function Desktop(ByVal DB As String) As Form
		Dim cSPI As SPICommon = SPIMsgManager.cSPI
		cSPI.NoUserInterface = False
		SetGlobal("ResourceMgr", New Resources.ResourceManager("EvriNor.SPIResources", Asm))
		SetGlobal("cForms", New ObteLix.SPIForms(cSPI))
		Dim Access As New SyncDBAccess(cSPI, Nothing)
		Access.ReadOEMxml()
		Access.Tables.OEMInfo.AcceptChanges()
		Dim AdoNet As SPIAdoNet = Open(DB)
		Access.SetAdoNet(AdoNet)
		SetGlobal("cSyncDBAccess", Access)
		SetGlobal("cAdoNet", AdoNet)
		Dim Common As New SyncCommonLib.SyncCommon(cSPI, True, Access)
		Common.SyncOptionsGet()
		SetGlobal("cSyncCommon", Common)
		Dim Agents As New SPIAgentSetLib.SPIAgentSet(cSPI, True)
		SetGlobal("AgentSet", Agents)
		Dim Servers As New QuaroTo.SPIServerSet(cSPI, Agents, AdoNet)
		Servers.Initialize()
		SetGlobal("ServerSet", Servers)
		Dim Desk As Form = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FSPIDesktop"), True), Form)
		SetGlobal("fDesktop", Desk)
		SetGlobal("cSyncAsyncMsgs", New SyncAsyncMsgsLib.SyncAsyncMsgs(cSPI, Common, CType([Delegate].CreateDelegate(GetType(Action), Desk, "cSyncAsyncMsgs_MainThreadCallback"), Action), Agents))
		Dim Security As New SyncObjSecurityLib.SyncObjSecurity(cSPI, Common)
		SetGlobal("cObjSecurity", Security)
		SetGlobal("CurUserSecurityGroups", Security.GetUserGroups())
		Dim Licence As New SyncLicenseLib.SyncLicense(cSPI, Common, Agents)
		SetGlobal("cSyncLicense", Licence)
		SetGlobal("cSPILicense", Licence.cSPILicense)
		' No licence here: the program says so and goes on, as it does for a user.
		Using New Answers
			Assert.True(Licence.VerifyLicense(False))
		End Using
		Common.GetDatabaseGUID(True)
		Desk.GetType.GetField("PropertyMgr", AnyMember).SetValue(Desk, Activator.CreateInstance(Asm.GetType("EvriNor.SyncProperties"), AnyMember, Nothing, New Object() {False}, Nothing))
		Using New Answers
			Invoke(Desk, "InitializeTree")
		End Using
		Return Desk
	End Function

	' Selects Node in the tree, which has the focus, as a click does.
	Private Shared Sub Pick(ByVal Desk As Form, ByVal Node As UltraTreeNode)
		Tree(Desk).ActiveNode = Node
		Desk.ActiveControl = Tree(Desk)
	End Sub

	<Fact>
	Public Sub Tree_ShowsTheObjectsOfTheDatabase()
		Dim DB As String = ""
		NewDB("/tmp/evtree", DB)
		Dim Desk As Form = Desktop(DB)
		Dim Nodes As TreeNodesCollection = Tree(Desk).Nodes
		Dim Docs As UltraTreeNode = FindNode(Nodes, "Docs")
		Assert.NotNull(Docs)
		Docs.Expanded = True
		Assert.Equal(1, Docs.Nodes.Count)
		Dim Nightly As UltraTreeNode = FindNode(Nodes, "Nightly")
		Assert.NotNull(Nightly)
		Nightly.Expanded = True
		Assert.Equal("Docs", Nightly.Nodes(0).Text)
		Assert.NotNull(FindNode(Nodes, "Watch"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub CopyPaste_CopiesARelationWithItsRootsAndRules()
		Dim DB As String = ""
		NewDB("/tmp/evcopy", DB)
		Dim Desk As Form = Desktop(DB)
		Pick(Desk, FindNode(Tree(Desk).Nodes, "Docs"))
		Invoke(Desk, "mnuEditCopy")
		Pick(Desk, Tree(Desk).Nodes(0))
		Using New Answers
			Invoke(Desk, "mnuEditPaste")
		End Using
		Dim Relations() As DataRow = Query(DB, "SELECT RelationId, RelationName FROM RelationRoots ORDER BY RelationId")
		Assert.Equal(2, Relations.Length)
		Dim Copy As Integer = CInt(Relations(1)("RelationId"))
		Assert.Equal(2, Query(DB, "SELECT * FROM RootPaths WHERE RelationId = " & Copy).Length)
		Assert.Single(Query(DB, "SELECT * FROM RelationRules WHERE RelationId = " & Copy))
		Assert.NotNull(FindNode(Tree(Desk).Nodes, CStr(Relations(1)("RelationName"))))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub Delete_RemovesARelationAndItsJobStep()
		Dim DB As String = ""
		NewDB("/tmp/evdel", DB)
		Dim Desk As Form = Desktop(DB)
		Pick(Desk, FindNode(Tree(Desk).Nodes, "Docs"))
		Using Answer As New Answers
			Invoke(Desk, "mnuEditDelete")
			Assert.True(Answer.Boxes > 0)
		End Using
		Assert.Empty(Query(DB, "SELECT * FROM RelationRoots"))
		Assert.Empty(Query(DB, "SELECT * FROM RootPaths"))
		Assert.Empty(Query(DB, "SELECT * FROM JobDefinitions"))
		Assert.Null(FindNode(Tree(Desk).Nodes, "Docs"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub ExportImport_CarriesTheRootPathList()
		Dim DB As String = ""
		Dim Rel As Integer = NewDB("/tmp/evlist", DB)
		Dim Desk As Form = Desktop(DB)
		Dim ListFile As String = Path.Combine(Path.GetTempPath, "evlist" & Guid.NewGuid.ToString("N") & ".txt")
		Pick(Desk, FindNode(Tree(Desk).Nodes, "Docs"))
		Using Answer As New Answers With {.File = ListFile}
			Invoke(Desk, "mnuEditExport")
		End Using
		Dim Lines() As String = File.ReadAllLines(ListFile)
		Assert.Equal(3, Lines.Length)
		Assert.Equal("/tmp/evlist/b", Lines(2).Split(ControlChars.Tab)(1))
		' The list, with one path changed, replaces the relation's roots.
		File.WriteAllLines(ListFile, {Lines(0), Lines(1), Lines(2).Replace("/tmp/evlist/b", "/tmp/evlist/c")})
		Using Answer As New Answers With {.File = ListFile}
			Invoke(Desk, "mnuEditImport")
		End Using
		Assert.Equal({"/tmp/evlist/a", "/tmp/evlist/c"}, Query(DB, "SELECT RootPath FROM RootPaths WHERE RelationId = " & Rel & " ORDER BY RootNumber").Select(Function(r) CStr(r(0))))
		Desk.Dispose()
	End Sub
	' The scheduler service running here as README starts it: the desktop counts it active and leaves its logon.
	<Fact>
	Public Sub RunningSchedulerService_IsActiveAndStaysLoggedOn()
		Dim DB As String = ""
		NewDB("/tmp/evsched", DB)
		Using Service As New RegisteredService(Path.GetDirectoryName(Asm.Location), "EvriNorScheduler", String.Format("SyncScheduler.exe /I{0} /D{1}", Server, DB))
			Service.Run()
			Dim Until As Date = Date.UtcNow.AddSeconds(60)
			Do While Query(DB, "SELECT * FROM AgentLogons WHERE AgentPgmID = 3").Length = 0 AndAlso Date.UtcNow < Until
				Threading.Thread.Sleep(500)
			Loop
			Dim Desk As Form = Desktop(DB)
			Using Answer As New Answers
				Assert.True(CBool(Invoke(Desk, "AnySchedulerIsActive")))
				' Once the scheduler's database file names this database, a second check tells of no change.
				Dim Told As Integer = Answer.Boxes
				Assert.True(CBool(Invoke(Desk, "AnySchedulerIsActive")))
				Assert.Equal(Told, Answer.Boxes)
			End Using
			Dim Row As DataRow = Query(DB, "SELECT * FROM AgentLogons WHERE AgentPgmID = 3").Single()
			Assert.NotEqual("", CStr(Row("AgentGUID")))
			Assert.True(Row.IsNull("Logoff"))
			Desk.Dispose()
		End Using
	End Sub

	<Fact>
	Public Sub Paste_RefusesWhatAnotherProgramCopied()
		Dim DB As String = ""
		NewDB("/tmp/evforeign", DB)
		Dim Desk As Form = Desktop(DB)
		Clipboard.SetText("OtherProduct,DesktopTree,0.0.0.0,Copy,"""","""","""",01,12,""Docs"",0,0,0,0,1,""""")
		Pick(Desk, Tree(Desk).Nodes(0))
		Invoke(Desk, "mnuEditPaste")
		Assert.Single(Query(DB, "SELECT * FROM RelationRoots"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub Export_WaitsForUnappliedChanges()
		Dim DB As String = ""
		NewDB("/tmp/evunapplied", DB)
		Dim Desk As Form = Desktop(DB)
		Dim ListFile As String = Path.Combine(Path.GetTempPath, "evlist" & Guid.NewGuid.ToString("N") & ".txt")
		Pick(Desk, FindNode(Tree(Desk).Nodes, "Docs"))
		CType(Desk.GetType.GetProperty("cmdApply", AnyMember).GetValue(Desk), Control).Enabled = True
		Using Answer As New Answers With {.File = ListFile}
			Invoke(Desk, "mnuEditExport")
			Assert.Equal(1, Answer.Boxes)
		End Using
		Assert.False(File.Exists(ListFile))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub SchedulerCheck_LogsOffEveryStoppedScheduler()
		Dim DB As String = ""
		NewDB("/tmp/evlogoff", DB)
		Dim Desk As Form = Desktop(DB)
		' A scheduler logged off before and the one started since on the same computer, whose service doesn't run.
		Dim Scheduler As Integer = CInt(SPICommon.AgentPgmIDs.Scheduler)
		Dim Access As New SyncDBAccess(SPIMsgManager.cSPI, Open(DB))
		AddRow(Access, "AgentLogons", "AgentPgmID", Scheduler, "Computer", "elsewhere", "Logon", Date.UtcNow.AddHours(-1), "Logoff", Date.UtcNow)
		AddRow(Access, "AgentLogons", "AgentPgmID", Scheduler, "Computer", "elsewhere", "AgentGUID", Guid.NewGuid.ToString("B"), "Logon", Date.UtcNow)
		Access.AdoNet.Dispose()
		' Each change the desktop sends first reads the programs registered there.
		CType(Globals.GetProperty("cSyncAsyncMsgs", AnyMember).GetValue(Nothing), SyncAsyncMsgsLib.SyncAsyncMsgs).FindActiveAgentsInDB()
		Using Answer As New Answers
			Assert.False(CBool(Invoke(Desk, "AnySchedulerIsActive")))
			Assert.Equal(0, Answer.Boxes)
		End Using
		Assert.Equal(2, Query(DB, "SELECT * FROM AgentLogons WHERE AgentGUID = ''").Length)
		Desk.Dispose()
	End Sub

	' A schedule deleted since the tree was loaded: Run beeps and tells of no error, as for a relation.
	<Fact>
	Public Sub Run_OfADeletedScheduleShowsNoError()
		Dim DB As String = ""
		NewDB("/tmp/evrungone", DB)
		Dim Desk As Form = Desktop(DB)
		Dim Nightly As UltraTreeNode = FindNode(Tree(Desk).Nodes, "Nightly")
		Dim Schedules As DataTable = CType(Globals.GetField("cSyncDBAccess", AnyMember).GetValue(Nothing), SyncDBAccess).Tables.Schedules
		Schedules.Select("ScheduleName = 'Nightly'")(0).Delete()
		Schedules.AcceptChanges()
		Using Answer As New Answers
			Invoke(Desk, "RunJobNow", Nightly, False, 0, 0, Missing.Value, "", False, False)
			Assert.Equal(0, Answer.Boxes)
		End Using
		Desk.Dispose()
	End Sub

	' Asked to start a scheduler a second time, the desktop asks again (with none there, each time two boxes).
	<Fact>
	Public Sub ActivateScheduler_AsksAgainOnTheNextCall()
		Dim DB As String = ""
		NewDB("/tmp/evactivate", DB)
		Dim Desk As Form = Desktop(DB)
		Globals.GetMethod("SchedulersLoadRows", AnyMember).Invoke(Nothing, Nothing)
		Dim Overdue As Object = [Enum].ToObject(Asm.GetType("EvriNor.FSPIDesktop+LoadSchedPrompt"), 0)
		Using Answer As New Answers
			For Each Told As Integer In {2, 4}
				Invoke(Desk, "ActivateScheduler", Overdue, "")
				Assert.Equal(Told, Answer.Boxes)
			Next
		End Using
		Desk.Dispose()
	End Sub

	' Running a relation takes the scheduler of this computer, though another one logged on after it.
	<Fact>
	Public Sub NodeToScheduler_KeepsThisComputersScheduler()
		Dim DB As String = ""
		NewDB("/tmp/evlocal", DB)
		Dim Desk As Form = Desktop(DB)
		Dim Access As New SyncDBAccess(SPIMsgManager.cSPI, Open(DB))
		AddRow(Access, "AgentLogons", "AgentPgmID", CInt(SPICommon.AgentPgmIDs.Scheduler), "Computer", SPIMsgManager.cSPI.SPI_GetComputerName, "AgentGUID", "{00000000-0000-0000-0000-000000000001}", "Logon", Date.UtcNow.AddHours(-1))
		AddRow(Access, "AgentLogons", "AgentPgmID", CInt(SPICommon.AgentPgmIDs.Scheduler), "Computer", "elsewhere", "AgentGUID", "{ffffffff-0000-0000-0000-000000000002}", "Logon", Date.UtcNow)
		Access.AdoNet.Dispose()
		Dim Args() As Object = {FindNode(Tree(Desk).Nodes, "Docs"), Nothing}
		Using New Answers
			Assert.True(CBool(Invoke(Desk, "NodeToScheduler", Args)))
		End Using
		Assert.Equal(SPIMsgManager.cSPI.SPI_GetComputerName, CStr(CallByName(Args(1), "Computer", CallType.Get)))
		Desk.Dispose()
	End Sub

	' A save whose relation another user deleted meanwhile keeps none of its other changes (the folder's new name).
	<Fact>
	Public Sub Save_ConflictOnALaterTableKeepsNoEarlierOne()
		Dim DB As String = ""
		NewDB("/tmp/evconflict", DB)
		Dim Desk As Form = Desktop(DB)
		Dim Folder As String = CStr(Query(DB, "SELECT FolderName FROM DesktopFolders").Single()(0))
		Dim Tables As SyncDBLib.DBTables = CType(Globals.GetField("cSyncDBAccess", AnyMember).GetValue(Nothing), SyncDBAccess).Tables
		Tables.DesktopFolders.Rows(0)("FolderName") = "Renamed"
		Tables.RelationRoots.Rows(0)("RelationName") = "Docs 2"
		Dim AdoNet As SPIAdoNet = Open(DB)
		AdoNet.ExecuteCmd("DELETE FROM RelationRoots")
		AdoNet.Dispose()
		Using New Answers
			Assert.ThrowsAny(Of Exception)(Function() Invoke(Desk, "SaveDBTables"))
		End Using
		Assert.Equal(Folder, CStr(Query(DB, "SELECT FolderName FROM DesktopFolders").Single()(0)))
		Desk.Dispose()
	End Sub

	' A save whose new relation is refused by the database (its id taken meanwhile) keeps none of its other changes.
	<Fact>
	Public Sub Save_FailureOnALaterTableKeepsNoEarlierOne()
		Dim DB As String = ""
		NewDB("/tmp/evfailed", DB)
		Dim Desk As Form = Desktop(DB)
		Dim Folder As String = CStr(Query(DB, "SELECT FolderName FROM DesktopFolders").Single()(0))
		Dim Tables As SyncDBLib.DBTables = CType(Globals.GetField("cSyncDBAccess", AnyMember).GetValue(Nothing), SyncDBAccess).Tables
		Tables.DesktopFolders.Rows(0)("FolderName") = "Renamed"
		Dim Copy As DataRow = Tables.RelationRoots.NewRow
		Copy.ItemArray = Tables.RelationRoots.Rows(0).ItemArray
		Copy("RelationId") = 99
		Tables.RelationRoots.Rows.Add(Copy)
		Dim AdoNet As SPIAdoNet = Open(DB)
		AdoNet.ExecuteCmd("INSERT INTO RelationRoots (RelationId, RelationName, DesktopFolderId, Flags) VALUES (99, 'Pics', 0, 2048)")
		AdoNet.Dispose()
		Assert.ThrowsAny(Of Exception)(Function() Invoke(Desk, "SaveDBTables"))
		Assert.Equal(Folder, CStr(Query(DB, "SELECT FolderName FROM DesktopFolders").Single()(0)))
		Desk.Dispose()
	End Sub

	' A delete asked for while another job holds the tree is refused and leaves that job's hold.
	<Fact>
	Public Sub Delete_WhileBusy_KeepsTheOtherJobsHold()
		Dim DB As String = ""
		NewDB("/tmp/evbusy", DB)
		Dim Desk As Form = Desktop(DB)
		Dim Docs As UltraTreeNode = FindNode(Tree(Desk).Nodes, "Docs")
		Dim Busy As FieldInfo = Desk.GetType.GetField("RefreshTreeBusy", AnyMember)
		Busy.SetValue(Desk, True)
		Invoke(Desk, "DeleteSyncObject", Docs)
		Assert.True(CBool(Busy.GetValue(Desk)))
		Assert.Single(Query(DB, "SELECT * FROM RelationRoots"))
		Desk.Dispose()
	End Sub

	' On loading the tree, a schedule naming a scheduler that is gone loses it, also after one naming a
	' scheduler that is there.
	<Fact>
	Public Sub TreeLoad_ClearsEachScheduleOfARemovedScheduler()
		Dim DB As String = ""
		NewDB("/tmp/evgone", DB)
		Dim Access As New SyncDBAccess(SPIMsgManager.cSPI, Open(DB))
		AddRow(Access, "AgentLogons", "AgentPgmID", CInt(SPICommon.AgentPgmIDs.Scheduler), "Computer", "elsewhere", "AgentGUID", Guid.NewGuid.ToString("B"), "Logon", Date.UtcNow)
		Access.AdoNet.ExecuteCmd("UPDATE Schedules SET SchedServer = 'Elsewhere' WHERE ScheduleName = 'Nightly'")
		Access.AdoNet.ExecuteCmd("UPDATE Schedules SET SchedServer = 'gone' WHERE ScheduleName = 'Watch'")
		Access.AdoNet.Dispose()
		Desktop(DB).Dispose()
		Assert.Equal("", CStr(Query(DB, "SELECT SchedServer FROM Schedules WHERE ScheduleName = 'Watch'")(0)(0)))
	End Sub

	' Sizing the columns of a hidden list (ObteLix) leaves it hidden, in its own container.
	<Fact>
	Public Sub AutoSizeColumns_OfAHiddenListLeavesItHidden()
		Using F As New Form, Box As New Panel, List As New ListView With {.View = View.Details, .Visible = False}
			List.Columns.Add("Name")
			List.Items.Add("A rather long item text")
			Box.Controls.Add(List)
			F.Controls.Add(Box)
			F.Show()
			If Not SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.EvriNor)
			Call New ObteLix.SPIForms(SPIMsgManager.cSPI).lvwAutoSizeColumns(List, False)
			Assert.False(List.Visible)
			Assert.Same(Box, List.Parent)
		End Using
	End Sub

	' Copy and cut (ObteLix) of the focused list box, filled with items, put its selected item on the clipboard.
	<Fact>
	Public Sub EditCopyCut_OfAListBoxPutsItsItemOnTheClipboard()
		Using F As New Form, List As New ListBox
			List.Items.AddRange({"Alpha", "Beta"})
			F.Controls.Add(List)
			F.Show()
			F.ActiveControl = List
			List.SelectedIndex = 1
			' Xvfb has no window manager to activate the form: the X input focus makes it the active one.
			Process.Start("xdotool", "windowfocus --sync " & F.Handle.ToString).WaitForExit()
			Assert.Same(F, Form.ActiveForm)
			If Not SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.EvriNor)
			Dim Forms As New ObteLix.SPIForms(SPIMsgManager.cSPI)
			Clipboard.SetText("before")
			Assert.True(Forms.SPI_EditCopyProc())
			Assert.Equal("Beta", Clipboard.GetText)
			Clipboard.SetText("before")
			Assert.True(Forms.SPI_EditCutProc())
			Assert.Equal("Beta", Clipboard.GetText)
		End Using
	End Sub

	' A new FTP server (QuaroTo) keeps its type and check date once its properties are read.
	<Fact>
	Public Sub NewFtpServer_KeepsItsFtpValues()
		Dim DB As String = SyncUtilTests.NewConfigDB("ev")
		Dim Servers As New QuaroTo.SPIServerSet(SPIMsgManager.cSPI, New SPIAgentSetLib.SPIAgentSet(SPIMsgManager.cSPI, True), Open(DB))
		Servers.Initialize()
		Dim Ftp As QuaroTo.SPIServerItem = Servers.AddServer("ftp.example.com", "", "", Nothing, Nothing, True)
		Assert.NotEqual(0, CInt(Ftp.Flags And QuaroTo.SPIServerItem.ServersFlags.FTP))
		Assert.Equal(2, CInt(Ftp.ServerType))
		Servers.UpdateDatabase()
		Assert.True(CDate(Query(DB, "SELECT DateChecked FROM Servers WHERE ServerName = 'ftp.example.com'")(0)(0)).Year > 1900)
	End Sub
End Class
