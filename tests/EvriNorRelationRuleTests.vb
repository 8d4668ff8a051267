Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTree
Imports Xunit

''' <summary>
''' The desktop's relation, rule and folder-browser jobs (009 EvriNor) against the SQL Server stand-in,
''' under Xvfb, on the database and desktop EvriNorTests makes (relation Docs: roots a and b, rule 1
''' "*.*" from a to b; schedule Nightly running it). Pages are driven as a user drives them: controls
''' set, then the desktop's own handlers (tab change, Apply, Cancel, wizard Next, menu items); dialogs
''' are answered through their controls.
''' </summary>
<Collection("ConfigDB")>
Public Class EvriNorRelationRuleTests
	Private Shared ReadOnly Asm As Assembly = Assembly.Load("EvriNor")
	Private Shared ReadOnly Globals As Type = Asm.GetType("EvriNor.MSPIDesktop")
	Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
	' A second rule of Docs, "*.doc" to both roots.
	Private Const Rule2 As String = "INSERT INTO RelationRules (RelationId, RuleNumber, Method, SubDir, FileMask, DoSubs, Flags, Flags2) SELECT RelationId, 2, 2, '\', '*.doc', 1, 0, 0 FROM RelationRoots;" &
	                                "INSERT INTO RelationRulePaths (RelationId, RuleNumber, RootNumber, Action, Flags) SELECT RelationId, 2, RootNumber, 5, 1 FROM RootPaths"

	' While a test runs each modal dialog is answered: a message box by the next button named in
	' Buttons (else its first: Yes, OK), another form by the next action given for its type.
	Private Class Replies
		Implements IDisposable
		''' <summary>
		''' A Windows Forms timer raises Tick on the UI thread, and a modal dialog's own message
		''' loop keeps pumping it. Replies can therefore answer a dialog while the test's call is
		''' still blocked inside the desktop code that showed it; 150 ms is how often it looks.
		''' </summary>
		Private WithEvents Tmr As New Timer With {.Interval = 150}
		''' <summary>
		''' Form type name to the replies still waiting for forms of that type, taken in the order
		''' On queued them, one per dialog shown.
		''' </summary>
		Private ReadOnly Actions As New Dictionary(Of String, Queue(Of Action(Of Form)))
		''' <summary>
		''' One name is taken for each message box, in the order the boxes appear; the comparison
		''' drops the "&amp;" that marks a button's access key.
		''' </summary>
		Public ReadOnly Buttons As New Queue(Of String)
		''' <summary>
		''' The dialog answered last. It is kept so a dialog whose BeginInvoke'd reply has not run
		''' yet is not answered a second time on the next tick.
		''' </summary>
		Private Last As Form
		Public Sub New()
			Tmr.Start()
		End Sub
		Public Sub [On](ByVal Name As String, ByVal Act As Action(Of Form))
			If Not Actions.ContainsKey(Name) Then Actions(Name) = New Queue(Of Action(Of Form))
			Actions(Name).Enqueue(Act)
		End Sub
		Private Sub Tick(ByVal s As Object, ByVal e As EventArgs) Handles Tmr.Tick
			' Newest form first, so the topmost modal dialog is looked at before any dialog
			' beneath it.
			For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse.ToArray
				If Not f.Visible OrElse Not f.Modal Then Continue For
				' The topmost modal form already has its reply pending, so nothing beneath it is
				' looked at either.
				If f Is Last Then Exit Sub
				If f.GetType.Name.Contains("MessageBox") Then
					Last = f
					Dim Name As String = If(Buttons.Count > 0, Buttons.Dequeue, "")
					Dim Button As Button = Flatten(f).OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = Name)
					' BeginInvoke posts the click so it runs after this tick returns, inside the
					' dialog's own loop, and not nested in the timer handler.
					f.BeginInvoke(New MethodInvoker(AddressOf If(Button, Flatten(f).OfType(Of Button).First).PerformClick))
				ElseIf Actions.ContainsKey(f.GetType.Name) AndAlso Actions(f.GetType.Name).Count > 0 Then
					Last = f
					Dim Act As Action(Of Form) = Actions(f.GetType.Name).Dequeue
					' A modal form with no reply queued for its type is left open, and the loop
					' stops at it, so forms below it wait as well.
					f.BeginInvoke(New MethodInvoker(Sub() Act(f)))
				End If
				Exit Sub
			Next
		End Sub
		Private Shared Function Flatten(ByVal c As Control) As List(Of Control)
			' Depth first with each parent before its children, so First finds the first button in
			' control order even inside panels.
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

	' The helpers EvriNorScheduleMonitorTests drives the pages with.
	Private Shared Function Pages(ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		' The helpers are Private in EvriNorScheduleMonitorTests, so they are found by reflection.
		' GetMethod by name alone throws AmbiguousMatchException if the name is overloaded there.
		Return GetType(EvriNorScheduleMonitorTests).GetMethod(Name, AnyMember).Invoke(Nothing, Args)
	End Function

	Private Shared Function Member(ByVal Target As Object, ByVal Name As String) As Object
		' Reads a property or field, also a non-public one declared in a base class, by the Member
		' helper of the other test class.
		Return Pages("Member", Target, Name)
	End Function

	Private Shared Function Run(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		' With a Type as Target the method is static and is invoked with no instance, as for
		' BrowseRootPath of MPropertyPages.
		Dim T As Type = If(TypeOf Target Is Type, CType(Target, Type), Target.GetType)
		Return T.GetMethod(Name, AnyMember).Invoke(If(TypeOf Target Is Type, Nothing, Target), Args)
	End Function

	Private Shared Function Harness(ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		' Each database and desktop helper lives in EvriNorTests and is reached by name in the
		' same way.
		Return GetType(EvriNorTests).GetMethod(Name, AnyMember).Invoke(Nothing, Args)
	End Function

	' A desktop on a new database; Sql (statements apart by ";") runs on it before the desktop reads it.
	Private Shared Function NewDesktop(ByVal Root As String, ByRef DB As String, Optional ByVal Sql As String = "") As Form
		Dim Args() As Object = {Root, ""}
		' NewDB writes the new database's name back through its ByRef second parameter; reflection
		' copies it into Args(1).
		Harness("NewDB", Args)
		DB = CStr(Args(1))
		If Sql <> "" Then
			Dim AdoNet As SPIDBLib.SPIAdoNet = CType(Harness("Open", DB), SPIDBLib.SPIAdoNet)
			' Statements are split on every ";", so no statement may hold a ";" inside a string
			' literal.
			For Each Statement As String In Sql.Split(";"c)
				AdoNet.ExecuteCmd(Statement)
			Next
			AdoNet.Dispose()
		End If
		Return CType(Harness("Desktop", DB), Form)
	End Function

	Private Shared Function Rows(ByVal DB As String, ByVal Sql As String) As String()
		' Each row becomes its column values joined by ":", so a test can compare whole rows as
		' strings, such as "1:*.doc".
		Return CType(Harness("Query", DB, Sql), DataRow()).Select(Function(r) String.Join(":", r.ItemArray.Select(Function(v) CStr(v)))).ToArray
	End Function

	' The node of relation Docs, or with Rule its rule of that place (0 is the first).
	Private Shared Function Node(ByVal Desk As Form, Optional ByVal Rule As Integer = -1) As UltraTreeNode
		Dim Docs As UltraTreeNode = CType(Harness("FindNode", CType(Member(Desk, "TreeView"), UltraTree).Nodes, "Docs"), UltraTreeNode)
		If Rule < 0 Then Return Docs
		' The rule nodes under Docs are only reliably there once the node is expanded.
		Docs.Expanded = True
		Return Docs.Nodes(Rule)
	End Function

	Private Shared Sub Pick(ByVal Desk As Form, ByVal Target As UltraTreeNode)
		' Nothing picks the tree's first root node, the desktop folder that holds Docs, where
		' paste and the wizards act.
		Harness("Pick", Desk, If(Target, CType(Member(Desk, "TreeView"), UltraTree).Nodes(0)))
	End Sub

	Private Shared Function Page(ByVal Desk As Form, Optional ByVal Wizard As Boolean = False) As Object
		Return Pages("Page", Desk, Wizard)
	End Function

	Private Shared Sub ShowTab(ByVal Desk As Form, ByVal Key As String)
		Pages("ShowTab", Desk, Key)
	End Sub

	Private Shared Sub Click(ByVal Target As Object, ByVal Handler As String)
		Pages("Click", Target, Handler)
	End Sub

	Private Shared Sub ClickOn(ByVal Handler As Object, ByVal Name As String)
		' The page handler tells controls apart by window handle. Reading Handle also creates the
		' control's window if it has none yet.
		Run(Handler, "StdPropClass_ControlClick", CType(Member(Handler, Name), Control).Handle)
	End Sub

	' The folder browser: Path typed (in the product's form, "\" for "/"), then OK.
	Private Shared Function TypePath(ByVal Path As String) As Action(Of Form)
		Return Sub(f)
			       ' Stores the path in the browser's text box, changing each "/" to "\".
			       Member(f, "txtPath").Text = Path.Replace("/", "\")
			       Click(f, "cmdOK_Click")
		       End Sub
	End Function

	' The agent service (the browser lists folders through it), on a port of its own; returns its lock file.
	Private Shared Function StartAgent() As String
		' Port 0 lets the system choose a free port; the listener is stopped at once so the agent
		' can bind that port.
		Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
		Probe.Start()
		Dim Port As Integer = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
		Probe.Stop()
		Dim Lock As String = Path.Combine(Path.GetTempPath, "evrbagent" & Port & ".lock")
		' mono-service gets the bin folder two levels above the test assembly as its directory,
		' and the lock file by -l. Start returns once the service has gone to the background, so
		' WaitForExit does not wait for the agent to end.
		Dim Start As New ProcessStartInfo("mono-service", "-d:""" & Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(EvriNorRelationRuleTests).Assembly.Location), "..", "..", "bin")) & """ -l:" & Lock & " SPIAgentService.exe") With {.UseShellExecute = False}
		' The port is given to the agent in its environment, then set in this process as well so
		' the desktop's folder browser reaches the same agent.
		Start.EnvironmentVariables("SPI_AGENT_PORT") = CStr(Port)
		Process.Start(Start).WaitForExit()
		Environment.SetEnvironmentVariable("SPI_AGENT_PORT", CStr(Port))
		Dim Until As Date = Date.UtcNow.AddSeconds(30)
		' Connects every half second until the agent accepts, for at most 30 seconds. A timeout
		' raises nothing; the later browser steps are what fail.
		Do
			Threading.Thread.Sleep(500)
			Try
				Using New Net.Sockets.TcpClient("127.0.0.1", Port)
				End Using
				Exit Do
			Catch ex As Net.Sockets.SocketException
			End Try
		Loop While Date.UtcNow < Until
		Return Lock
	End Function

	Private Shared Sub StopAgent(ByVal Lock As String)
		' Clears the port first so no later test in this process reaches the stopped agent.
		Environment.SetEnvironmentVariable("SPI_AGENT_PORT", Nothing)
		' The lock file holds the service's process id, which kill ends; a missing lock file is
		' skipped.
		If File.Exists(Lock) Then Process.Start("kill", File.ReadAllText(Lock).Trim).WaitForExit()
	End Sub

	Private Shared Function Row(ByVal DB As String, ByVal Sql As String) As DataRow
		' Single throws unless the query returns exactly one row.
		Return CType(Harness("Query", DB, Sql), DataRow()).Single
	End Function

	<Fact>
	Public Sub RelationWizard_RefusesOverlappingRootsThenWritesTheRelation()
		Dim DB As String = ""
		' A fresh folder under the temp path, so the roots the browser picks exist on disk and no
		' two runs share them.
		Dim Root As String = Path.Combine(Path.GetTempPath, "evrw" & Guid.NewGuid.ToString("N"))
		Directory.CreateDirectory(Path.Combine(Root, "src", "sub"))
		Directory.CreateDirectory(Path.Combine(Root, "dst"))
		Dim Lock As String = StartAgent()
		Dim Desk As Form = NewDesktop(Root, DB)
		Try
			Using Reply As New Replies
				' The wizard is opened from the desktop folder node.
				Pick(Desk, Nothing)
				Run(Desk, "BuildRelation")
				Dim Wiz As Object = Page(Desk, True)
				Member(Wiz, "txtName").Text = "Mail"
				' The first Next leaves the name page for the roots page, where cmdAddPath opens
				' the folder browser.
				Run(Wiz, "StdPropClass_WizardNext")
				For Each Folder As String In {"/src", "/dst", "/src/sub"}
					' The reply is queued before the click that opens the browser, since the click
					' blocks until the browser closes.
					Reply.On("FSPIBrowseFolder", TypePath(Root & Folder))
					ClickOn(Wiz, "cmdAddPath")
				Next
				' The user does not allow the third root inside the first: the roots stay on screen.
				Reply.Buttons.Enqueue("No")
				' OverlappingRoots(False) shows the overlap question, answered by the queued No,
				' and returns the message text 1257 as its result.
				Assert.Equal(SPICommonLib.SPIMsgManager.SPI_Msg(1257), Run(Wiz, "OverlappingRoots", False))
				' Next checks the roots again; these two No answers are for the message boxes that
				' check raises, and refusing keeps the wizard on its Roots group.
				Reply.Buttons.Enqueue("No")
				Reply.Buttons.Enqueue("No")
				Run(Wiz, "StdPropClass_WizardNext")
				Assert.Equal("Roots", Member(Member(Globals, "WizPropertyMgr"), "LastPropGroup"))
				' Items(2) is the third root, /src/sub; removing it ends the overlap, so the next
				' Next goes on.
				CType(Member(Wiz, "listPaths"), ListView).Items(2).Selected = True
				ClickOn(Wiz, "cmdRemovePath")
				Run(Wiz, "StdPropClass_WizardNext")
				Member(Wiz, "chkMaxDeletedWarn").Checked = True
				Member(Wiz, "nudMaxDelWarning").Value = 100
				Member(Wiz, "nudRetryFileCount").Value = 5
				' The last Next finishes the wizard and writes the relation.
				Run(Wiz, "StdPropClass_WizardNext")
			End Using
			' A single row "Id:100:5" is expected: the warning limit and retry count set on the
			' options page, with the id split off for the next query.
			Dim Id As String = Rows(DB, "SELECT RelationId, MaxDeletesWarning, RetryFileCount FROM RelationRoots WHERE RelationName = 'Mail'").Single
			Assert.EndsWith(":100:5", Id)
			' Roots come back in RootNumber order in the stored form with "\" separators, only
			' /src and /dst, because the removed root is not written.
			Assert.Equal({"\src", "\dst"}.Select(Function(f) (Root & f).Replace("/", "\")), Rows(DB, "SELECT RootPath FROM RootPaths WHERE RelationId = " & Id.Split(":"c)(0) & " ORDER BY RootNumber"))
		Finally
			' The desktop is closed before the agent is stopped and the folders are deleted, so no
			' browser is still using them.
			Desk.Dispose()
			StopAgent(Lock)
			Directory.Delete(Root, True)
		End Try
	End Sub

	<Fact>
	Public Sub RelationPages_ApplyWritesAndCancelKeeps()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evrp", DB)
		Using New Replies
			Pick(Desk, Node(Desk))
			Dim Rel As Object = Page(Desk)
			' The name box is the desktop's own and not the page's, so it is reached through Desk.
			Member(Desk, "txtObjectName").Text = "Docs 2"
			Member(Rel, "mtxtGenDescription").Text = "papers"
			' Each tab is shown before its controls are set, as a user would, so the page handler
			' sees the tab change.
			ShowTab(Desk, "Options")
			Member(Rel, "chkMaxDelCancel").Checked = True
			Member(Rel, "nudMaxDelCancel").Value = 500
			ShowTab(Desk, "Performance")
			Member(Rel, "chkCRCValidation").Checked = True
			ShowTab(Desk, "Preview")
			Member(Rel, "optsPreview").CheckedIndex = 0
			ShowTab(Desk, "Schedules")
			Assert.Equal("Nightly", CType(Member(Rel, "listSchedulesUsing"), ListView).Items(0).Text)
			Click(Desk, "cmdApply_Click")
			' Apply writes one row with the new name, description, cancel limit and the flags of
			' the options set here, added to the inheritance bit.
			Assert.Equal({"Docs 2:papers:500:" & (SyncDBLib.DBRelationFlags.Rel_Flags_INHERIT_SECURITY Or 8 Or 1)}, Rows(DB, "SELECT RelationName, RelationDesc, MaxDeletesCancel, Flags FROM RelationRoots"))
			' Leaving for the folder node and coming back makes the page reload Docs 2 from the
			' database before the next edit.
			Pick(Desk, Nothing)
			Pick(Desk, CType(Harness("FindNode", CType(Member(Desk, "TreeView"), UltraTree).Nodes, "Docs 2"), UltraTreeNode))
			Member(Page(Desk), "mtxtGenDescription").Text = "scraps"
			Click(Desk, "cmdCancel_Click")
		End Using
		' Cancel dropped the "scraps" edit; only the applied description remains.
		Assert.Equal({"papers"}, Rows(DB, "SELECT RelationDesc FROM RelationRoots"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub RelationRules_UpMovesTheRuleWithItsPaths()
		Dim DB As String = ""
		' Rule2 adds rule 2, "*.doc", with action 5 on both roots, beside rule 1 "*.*" with
		' actions 4 and 5.
		Dim Desk As Form = NewDesktop("/tmp/evro", DB, Rule2)
		Using New Replies
			Pick(Desk, Node(Desk))
			ShowTab(Desk, "Rules")
			Dim Rel As Object = Page(Desk)
			Dim Rules As ListView = CType(Member(Rel, "listRules"), ListView)
			Dim Window As IntPtr = Rules.Handle ' a list without a window keeps no selection
			' Items(1) is rule 2; moving it up swaps the two rule numbers.
			Rules.Items(1).Selected = True
			ClickOn(Rel, "gcmdUp")
			Click(Desk, "cmdApply_Click")
		End Using
		Assert.Equal({"1:*.doc", "2:*.*"}, Rows(DB, "SELECT RuleNumber, FileMask FROM RelationRules ORDER BY RuleNumber"))
		' Paths follow their rule: the new rule 1 (*.doc) keeps actions 5 and 5, and the new rule
		' 2 (*.*) keeps 4 and 5.
		Assert.Equal({"1:1:5", "1:2:5", "2:1:4", "2:2:5"}, Rows(DB, "SELECT RuleNumber, RootNumber, Action FROM RelationRulePaths ORDER BY RuleNumber, RootNumber"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub RelationCopyPasteAndDelete()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evrc", DB)
		Using New Replies
			Pick(Desk, Node(Desk))
			' Copy is taken from the Docs node; paste on the folder node makes a relation named
			' "Docs (2)".
			Run(Desk, "mnuEditCopy")
			Pick(Desk, Nothing)
			Run(Desk, "mnuEditPaste")
			Dim Copy As String = Rows(DB, "SELECT RelationId FROM RelationRoots WHERE RelationName = 'Docs (2)'").Single
			For Each Table As String In {"RootPaths", "RelationRules", "RelationRulePaths"}
				' Only Docs and its copy exist, so "RelationId <> Copy" counts the original's
				' rows; each table must have as many rows for the copy.
				Assert.Equal(Rows(DB, "SELECT COUNT(*) FROM " & Table & " WHERE RelationId <> " & Copy), Rows(DB, "SELECT COUNT(*) FROM " & Table & " WHERE RelationId = " & Copy))
			Next
			Pick(Desk, CType(Harness("FindNode", CType(Member(Desk, "TreeView"), UltraTree).Nodes, "Docs (2)"), UltraTreeNode))
			Run(Desk, "mnuEditDelete")
			' Deleting the copy also removes its rule paths, the deepest of its tables.
			Assert.Empty(Rows(DB, "SELECT * FROM RelationRulePaths WHERE RelationId = " & Copy))
		End Using
		Assert.Equal({"Docs"}, Rows(DB, "SELECT RelationName FROM RelationRoots"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub RestoreWizard_IsRefusedWithoutAnArchiveLicence()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evrr", DB)
		Pick(Desk, Node(Desk))
		' The desktop's licence object reports no archive licence in this database.
		Assert.False(CBool(Member(Member(Globals, "cSyncLicense"), "ArchiveLicense")))
		Dim Tools As Object = Member(Member(Desk, "ToolBarMgr"), "Tools")
		' The restore wizard's tool is hidden while the relation wizard's tool stays shown; tools
		' are looked up by key through late binding.
		Assert.False(CBool(Tools("RestoreWiz").SharedProps.Visible))
		Assert.True(CBool(Tools("RelationWiz").SharedProps.Visible))
		Desk.Dispose()
	End Sub

	' The rule wizard's first pages: method Synchronize_Clone, to the first target.
	Private Sub CloneToFirstTarget(ByVal Wiz As Object)
		Dim Methods As ListBox = CType(Member(Wiz, "listRuleMethod"), ListBox)
		' MethodName gives the list's text for method 2, so FindStringExact selects that method
		' whatever its wording.
		Methods.SelectedIndex = Methods.FindStringExact(Member(Globals, "cSyncCommon").MethodName(CType(2, SyncCommonLib.SyncCommon.RuleMethods), False))
		' The click tells the page the selection changed, since setting SelectedIndex from code is
		' not a user's click.
		ClickOn(Wiz, "listRuleMethod")
		Run(Wiz, "StdPropClass_WizardNext")
		' Items(0) is the first destination root listed.
		CType(Member(Wiz, "lvwDestinationPaths"), ListView).Items(0).Checked = True
	End Sub

	<Fact>
	Public Sub RuleWizard_InsertsBeforeTheFirstRule()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evri", DB, Rule2)
		Using New Replies
			Pick(Desk, Node(Desk, 0))
			' InsertRule at place 0 puts the new rule in front of rule 1.
			Run(Desk, "InsertRule", Node(Desk, 0), 0)
			Dim Wiz As Object = Page(Desk, True)
			CloneToFirstTarget(Wiz)
			Run(Wiz, "StdPropClass_WizardNext")
			Run(Wiz, "StdPropClass_WizardNext")
			Member(Wiz, "mtxtFileMasks").Text = "*.txt"
			' This Next is Finish; the wizard writes the rule and the desktop reads the relation's
			' rules again.
			Run(Wiz, "StdPropClass_WizardNext")
		End Using
		' The relation's rules in the tree are read again right after Finish.
		Assert.Equal({"*.txt", "*.*", "*.doc"}, Node(Desk).Nodes.Cast(Of UltraTreeNode).Select(Function(n) n.Text.Split("\"c).Last))
		' The new rule takes number 1 with method 2, and the two old rules move to 2 and 3.
		Assert.Equal({"1:2:*.txt", "2:1:*.*", "3:2:*.doc"}, Rows(DB, "SELECT RuleNumber, Method, FileMask FROM RelationRules ORDER BY RuleNumber"))
		' Each moved rule keeps its own actions: the old rule 1, now 2, keeps 4 and 5, and the old
		' rule 2, now 3, keeps 5 and 5.
		Assert.Equal({"2:1:4", "2:2:5", "3:1:5", "3:2:5"}, Rows(DB, "SELECT RuleNumber, RootNumber, Action FROM RelationRulePaths WHERE RuleNumber > 1 ORDER BY RuleNumber, RootNumber"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub RulePages_ApplyWritesEveryPageAndCancelKeeps()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evrg", DB)
		Using New Replies
			Pick(Desk, Node(Desk, 0))
			Dim Rule As Object = Page(Desk)
			Dim Combo As Object = Member(Rule, "comboGenRuleMethod")
			For Each Item As Object In Combo.Items
				' The combo's items carry their method in DataValue; the one with method 2 is
				' selected, matched by value and not by text.
				If CInt(Item.DataValue) = 2 Then Combo.SelectedItem = Item
			Next
			ShowTab(Desk, "File Masks")
			Member(Rule, "mtxtFileMasks").Text = "*.txt | -*.tmp"
			ShowTab(Desk, "Dates")
			' The absolute date choice is cleared first so the relative choice takes effect.
			Member(Rule, "optsDates").CheckedIndex = -1
			Member(Rule, "optsDateRelative").CheckedIndex = 0
			Member(Rule, "nudRelativeFromDays").Value = 7
			ShowTab(Desk, "Attributes")
			Member(Rule, "chkIncludeHidden").Checked = True
			Member(Rule, "chkUseFolderAttr").Checked = True
			ShowTab(Desk, "Options")
			Member(Rule, "chkFileMustExist").Checked = True
			Member(Rule, "chkOptDeleteFiles").Checked = True
			Member(Rule, "nudDeleteFileSize").Value = 10
			ShowTab(Desk, "Copy Security")
			Member(Rule, "chkPermissions").Checked = True
			ShowTab(Desk, "Open Files")
			Member(Rule, "chkCopyOpen").Checked = True
			Member(Rule, "nudRetryBusyCount").Value = 3
			Click(Desk, "cmdApply_Click")
			Dim Saved As DataRow = Row(DB, "SELECT * FROM RelationRules")
			' Decimal columns go through CDbl so trailing decimal zeros do not reach the string.
			' The DeleteFileSize of 10 set on the page comes back as 10240, 10 times 1024.
			Assert.Equal({"2", "*.txt | -*.tmp", "2", CStr(SyncDBLib.RelRuleFlags.MustExist Or SyncDBLib.eRule.Permissions Or SyncDBLib.eRule.CopyOpen), "1048576", "10240", "3"},
			             {"Method", "FileMask", "IncludeAttr", "Flags", "Flags2", "DeleteFileSize", "RetryBusyCount"}.Select(Function(c) If(TypeOf Saved(c) Is Decimal, CStr(CDbl(Saved(c))), CStr(Saved(c)))))
			' Only the date part of DateLow is compared, so a time stored with it does not matter.
			Assert.Equal(#1/8/1900#, CDate(Saved("DateLow")).Date)
			' Picking the rule again reloads its page from the saved row before the Cancel edit.
			Pick(Desk, Node(Desk, 0))
			ShowTab(Desk, "File Masks")
			Member(Page(Desk), "mtxtFileMasks").Text = "*.zip"
			Click(Desk, "cmdCancel_Click")
		End Using
		' Cancel kept the applied masks; "*.zip" was not written.
		Assert.Equal({"*.txt | -*.tmp"}, Rows(DB, "SELECT FileMask FROM RelationRules"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub RuleCopyPasteAndDelete_KeepTheOtherRulesInOrder()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evrd", DB, Rule2)
		Using New Replies
			' Node(Desk, 1) is rule 2, "*.doc".
			Pick(Desk, Node(Desk, 1))
			Run(Desk, "mnuEditCopy")
			Pick(Desk, Node(Desk, 0))
			' Paste on rule 1 puts the copy in front of it as rule 1, and the old rules move to 2
			' and 3.
			Run(Desk, "mnuEditPaste")
			Assert.Equal({"1:*.doc", "2:*.*", "3:*.doc"}, Rows(DB, "SELECT RuleNumber, FileMask FROM RelationRules ORDER BY RuleNumber"))
			' The tree shows the pasted rule as well as the database.
			Assert.Equal(3, Node(Desk).Nodes.Count)
			Pick(Desk, Node(Desk, 0))
			Run(Desk, "mnuEditDelete")
		End Using
		Assert.Equal({"1:*.*", "2:*.doc"}, Rows(DB, "SELECT RuleNumber, FileMask FROM RelationRules ORDER BY RuleNumber"))
		' After the pasted rule is deleted the rules are numbered from 1 again, and each keeps its
		' own paths: 4 and 5 for *.*, 5 and 5 for *.doc.
		Assert.Equal({"1:1:4", "1:2:5", "2:1:5", "2:2:5"}, Rows(DB, "SELECT RuleNumber, RootNumber, Action FROM RelationRulePaths ORDER BY RuleNumber, RootNumber"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub RuleNewCancelAndDelete_KeepTheTreeOnTheRule()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evrt", DB, Rule2)
		' The tree is read once; its nodes are looked up again after each change.
		Dim Tree As UltraTree = CType(Member(Desk, "TreeView"), UltraTree)
		Using New Replies
			Pick(Desk, Node(Desk))
			Run(Desk, "BuildRule", Node(Desk), 32767) ' File > New > Rule
			Dim Wiz As Object = Page(Desk, True)
			' Three Nexts follow and the last one finishes the wizard.
			CloneToFirstTarget(Wiz)
			For i As Integer = 1 To 3
				Run(Wiz, "StdPropClass_WizardNext")
			Next
			' The new rule, the third, is selected under its expanded relation; Cancel stays on it.
			Assert.True(Node(Desk).Expanded)
			' Node(Desk, 2) is the third rule, after the two rules the database already had.
			Assert.Same(Node(Desk, 2), Tree.ActiveNode)
			Click(Desk, "cmdCancel_Click")
			Assert.Same(Node(Desk, 2), Tree.ActiveNode)
			' A deleted rule gives way to the next one.
			Pick(Desk, Node(Desk, 0))
			Run(Desk, "mnuEditDelete")
			' After the first rule is deleted, the rule that followed it is now at place 0 and is
			' the active node.
			Assert.Same(Node(Desk, 0), Tree.ActiveNode)
		End Using
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub FolderBrowser_PicksARootPathAndRuleSubfolders()
		Dim DB As String = ""
		' A fresh folder under the temp path holds src with sub1 and sub2, and dst, for the agent
		' to list.
		Dim Root As String = Path.Combine(Path.GetTempPath, "evrb" & Guid.NewGuid.ToString("N"))
		For Each Folder As String In {"src/sub1", "src/sub2", "dst"}
			Directory.CreateDirectory(Path.Combine(Root, Folder))
		Next
		Dim Lock As String = StartAgent()
		Try
			Dim Desk As Form = NewDesktop(Root, DB)
			Dim Picked As String = "", Masks As String = ""
			Using Reply As New Replies
				Pick(Desk, Node(Desk))
				' Typed, then found in the tree by Expand, then chosen there.
				Reply.On("FSPIBrowseFolder", Sub(f)
					                             ' The path goes through the text box, with "\"
					                             ' separators, then Expand finds the folder in the
					                             ' browser's tree and selects it.
					                             Member(f, "txtPath").Text = Path.Combine(Root, "src").Replace("/", "\")
					                             Click(f, "cmdExpand_Click")
					                             ' The selected node's text is read before OK closes
					                             ' the browser.
					                             Picked = CType(Member(f, "TreeView"), UltraTree).SelectedNodes(0).Text
					                             Click(f, "cmdOK_Click")
				                             End Sub)
				' BrowseRootPath is static on MPropertyPages and returns the root's new row.
				Dim Added As DataRow = CType(Run(Asm.GetType("EvriNor.MPropertyPages"), "BrowseRootPath", 1, Nothing, Desk), DataRow)
				Assert.Equal("src", Picked)
				Assert.Equal(Path.Combine(Root, "src").Replace("/", "\"), CStr(Added("RootPath")))
				' Rule subfolders: sub2 of the first root is unchecked in the tree.
				Dim Browser As Form = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FSPIBrowseFolder"), True), Form)
				Reply.On("FSPIBrowseFolder", Sub(f)
					                             Dim Tree As UltraTree = CType(Member(f, "TreeView"), UltraTree)
					                             ' Nodes(1) is taken as the first root, src; its
					                             ' Nodes(1) is sub2, after sub1.
					                             Tree.Nodes(1).Expanded = True
					                             Tree.Nodes(1).Nodes(1).CheckedState = CheckState.Unchecked
					                             Click(f, "cmdOK_Click")
				                             End Sub)
				' Args(0) is the mask in and out, "\" for the whole tree. The roots list holds
				' both roots after an unused first entry, with a matching array of zeros.
				Dim Args() As Object = {"\", New String() {"", Path.Combine(Root, "src"), Path.Combine(Root, "dst")}, New Integer() {0, 0, 0}, Desk, True}
				' Invoked through reflection, GetSubFolders writes its ByRef mask result back into
				' Args(0).
				Run(Browser, "GetSubFolders", Args)
				Masks = CStr(Args(0))
				Browser.Dispose()
			End Using
			' The whole tree is included and sub2 is excluded, in the rule mask form.
			Assert.Equal("\ | -\sub2\", Masks)
			Desk.Dispose()
		Finally
			StopAgent(Lock)
			Directory.Delete(Root, True)
		End Try
	End Sub

	' A machine added in the server settings (the folder browser opens them) and closed with No to saving
	' is not written by the next save of the servers.
	<Fact>
	Public Sub ServerSettings_ANewMachineNotSavedStaysOutOfTheDatabase()
		Dim DB As String = ""
		Dim Desk As Form = NewDesktop("/tmp/evrm", DB)
		' The settings form is shown non-modally, so only its inner dialogs go through Replies.
		Using Reply As New Replies, Settings As Form = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FSPIServerSettings"), True), Form)
			' The input box for a new machine is a plain Form; its first text box gets the name
			' and the accept button closes it.
			Reply.On("Form", Sub(f)
				                 f.Controls.OfType(Of TextBox).First.Text = "newhost"
				                 f.AcceptButton.PerformClick()
			                 End Sub)
			' A second reply of the same type is queued, because filling the list again opens the
			' same input box once more, and this one is cancelled.
			Reply.On("Form", Sub(f) f.CancelButton.PerformClick()) ' the list, filled again, asks once more
			Settings.Show()
			Dim Machines As ComboBox = CType(Member(Settings, "comboMachineName"), ComboBox)
			' The machine typed in has no DataValue yet, which tells it apart from the saved
			' machines.
			Machines.SelectedIndex = Machines.Items.Cast(Of Object).ToList.FindIndex(Function(i) i.DataValue Is Nothing)
			Assert.Equal("newhost", Machines.Text)
			' No is the answer to the question about saving when the form closes.
			Reply.Buttons.Enqueue("No")
			Click(Settings, "cmdClose_Click")
		End Using
		' A later save of the desktop's server list must not write the machine that was not saved.
		CType(Member(Globals, "ServerSet"), QuaroTo.SPIServerSet).UpdateDatabase()
		Assert.Empty(Rows(DB, "SELECT * FROM Servers WHERE ServerName = 'newhost'"))
		Desk.Dispose()
	End Sub

	' Roots a and a/sub of Docs overlap; with b removed, the quiet check made before the page closes asks nothing.
	<Fact>
	Public Sub RelationGeneral_QuietCheckOfOverlappingRootsAsksNothing()
		Dim DB As String = ""
		' Root 1 becomes \tmp\evrq\a and a third root \tmp\evrq\a\sub is added inside it; root 2
		' stays /tmp/evrq/b.
		Dim Desk As Form = NewDesktop("/tmp/evrq", DB, "UPDATE RootPaths SET RootPath = '\tmp\evrq\a' WHERE RootNumber = 1;INSERT INTO RootPaths (RelationId, RootNumber, RootPath, ServerId, AgentId, Flags) SELECT RelationId, 3, '\tmp\evrq\a\sub', 1, 0, 0 FROM RelationRoots")
		Using Reply As New Replies
			Pick(Desk, Node(Desk))
			Dim Rel As Object = Page(Desk)
			Dim Paths As ListView = CType(Member(Rel, "listGenPaths"), ListView)
			' Reading Handle gives the list its window; a list without one keeps no selection.
			Dim Window As IntPtr = Paths.Handle
			' Roots are found by the path in each item's row, because the display order is not
			' relied on.
			Paths.Items.Cast(Of ListViewItem).First(Function(i) CStr(CType(i.Tag, DataRow)("RootPath")) = "/tmp/evrq/b").Selected = True
			ClickOn(Rel, "cmdGenRemovePath")
			Reply.Buttons.Enqueue("No")
			' With its second argument True, MonitorFormChange makes the check that runs before
			' the page closes.
			Run(Rel, "MonitorFormChange", IntPtr.Zero, True)
			' The queued No is still there, so no message box was shown and none consumed it.
			Assert.Single(Reply.Buttons)
		End Using
		Desk.Dispose()
	End Sub

	' Tools > Import with no template updates relation Docs: its roots, agents and rule paths are replaced.
	<Fact>
	Public Sub TemplateImport_ReplacesTheRootsOfAnExistingRelation()
		Dim DB As String = ""
		' One agent row is added for Docs, so the import has agents to replace.
		Dim Desk As Form = NewDesktop("/tmp/evrj", DB, "INSERT INTO RelationAgents (RelationId, AgentId, AgentReg1, AgentReg2, Flags) SELECT RelationId, 0, '', '', 0 FROM RelationRoots")
		Dim List As String = Path.Combine(Path.GetTempPath, "evrj" & Guid.NewGuid.ToString("N") & ".txt")
		' The import file is tab separated: a header, then two rows with no template for Docs with
		' roots c and d.
		File.WriteAllLines(List, {"Template" & vbTab & "Relation Name" & vbTab & "Root Path", vbTab & "Docs" & vbTab & "/tmp/evrj/c", vbTab & "Docs" & vbTab & "/tmp/evrj/d"})
		Using Dlg As Form = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FTemplateJobs"), True), Form), Reply As New Replies
			Member(Dlg, "txtImportPath").Text = List
			' Import returns True when it succeeded; it runs without showing the dialog.
			Assert.True(CBool(Run(Dlg, "Import")))
		End Using
		Assert.Equal({"1:/tmp/evrj/c", "2:/tmp/evrj/d"}, Rows(DB, "SELECT RootNumber, RootPath FROM RootPaths ORDER BY RootNumber"))
		' One agent row remains after the import.
		Assert.Single(Rows(DB, "SELECT * FROM RelationAgents"))
		' Rule 1 has a path for each of the two new roots.
		Assert.Equal({"1:1", "1:2"}, Rows(DB, "SELECT RuleNumber, RootNumber FROM RelationRulePaths ORDER BY RootNumber"))
		File.Delete(List)
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub RuleMasks_ARejectedExclusionLeavesTheNextMaskIncluded()
		Dim Masks As Object = New SyncCommonLib.SPIRuleMasks
		' "-a:b" is an exclusion with a colon and is reported among the bad masks, while "*.doc"
		' after it is still read as an include.
		Masks.Initialize("\", "-a:b | *.doc", True, False, False, False)
		Assert.Equal("a:b", Masks.BadFileMasks)
		Assert.Equal("*.doc", Masks.AllFileMasks)
		Assert.True(Masks.TestFileMasks("x.doc"))
	End Sub
End Class
