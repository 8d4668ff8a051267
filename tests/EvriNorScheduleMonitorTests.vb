Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree
Imports Xunit

''' <summary>
''' The desktop's schedule, monitor, group folder, archive rule and security jobs (009 EvriNor) against
''' the SQL Server stand-in, under Xvfb, on the database and desktop EvriNorTests makes (relation Docs,
''' schedule Nightly running it, monitor Watch). Pages are driven as a user drives them: their controls
''' are set, then the desktop's own handlers run (tab change, Apply, Cancel, wizard Next, menu items);
''' the dialogs a job opens are answered through their controls.
''' </summary>
<Collection("ConfigDB")>
Public Class EvriNorScheduleMonitorTests
	Private Shared ReadOnly Asm As Assembly = Assembly.Load("EvriNor")
	Private Shared ReadOnly Globals As Type = Asm.GetType("EvriNor.MSPIDesktop")
	Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
	''' <summary>
	''' The bit Flags of a schedule carry while it inherits its rights from the folder, checked
	''' after each Apply in the security test.
	''' </summary>
	Private Const Inherit As Integer = SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY ' rights inherited from the folder

	' While a test runs, each modal dialog is answered: a message box with its first button (Yes, OK),
	' another form by the next action given for its type.
	Private Class Replies
		Implements IDisposable
		''' <summary>
		''' A Windows Forms timer raises Tick on the UI thread, and a modal dialog's message loop
		''' keeps pumping it, so a dialog is answered while the call that showed it is still
		''' blocked.
		''' </summary>
		Private WithEvents Tmr As New Timer With {.Interval = 150}
		Private ReadOnly Actions As New Dictionary(Of String, Queue(Of Action(Of Form)))
		''' <summary>
		''' The dialog answered last, kept so a dialog whose posted reply has not run yet is not
		''' answered twice.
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
			' Newest form first, so the topmost modal dialog comes before any dialog beneath it.
			For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse.ToArray
				If Not f.Visible OrElse Not f.Modal Then Continue For
				If f Is Last Then Exit Sub
				If f.GetType.Name.Contains("MessageBox") Then
					Last = f
					' The click is posted by BeginInvoke so it runs after the tick, inside the
					' message box's own loop.
					f.BeginInvoke(New MethodInvoker(AddressOf Flatten(f).OfType(Of Button).First.PerformClick))
				ElseIf Actions.ContainsKey(f.GetType.Name) AndAlso Actions(f.GetType.Name).Count > 0 Then
					Last = f
					Dim Act As Action(Of Form) = Actions(f.GetType.Name).Dequeue
					f.BeginInvoke(New MethodInvoker(Sub() Act(f)))
				End If
				' Only the topmost visible modal form is looked at on each tick; one without a
				' reply queued is left open.
				Exit Sub
			Next
		End Sub
		''' <summary>
		''' Public so the replies in the tests can find an input box's text box and OK button inside
		''' its panels.
		''' </summary>
		Public Shared Function Flatten(ByVal c As Control) As List(Of Control)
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

	' A field or property of an object, or of a module when Target is its Type.
	Private Shared Function Member(ByVal Target As Object, ByVal Name As String) As Object
		' A Type as Target stands for a module or class whose shared members are read with no
		' instance.
		Dim Obj As Object = If(TypeOf Target Is Type, Nothing, Target)
		Dim T As Type = If(Obj Is Nothing, CType(Target, Type), Target.GetType)
		Do While T IsNot Nothing
			' DeclaredOnly at each level, walking BaseType, finds private members of base classes,
			' which a plain lookup on the derived type does not return. Properties are tried
			' before fields.
			Dim P As PropertyInfo = T.GetProperty(Name, AnyMember Or BindingFlags.DeclaredOnly)
			If P IsNot Nothing Then Return P.GetValue(Obj)
			Dim F As FieldInfo = T.GetField(Name, AnyMember Or BindingFlags.DeclaredOnly)
			If F IsNot Nothing Then Return F.GetValue(Obj)
			T = T.BaseType
		Loop
		' Reaching Object without a match throws MissingMemberException naming the member.
		Throw New MissingMemberException(Name)
	End Function

	Private Shared Function Run(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		' The method is looked up on the object's runtime type, so a handler declared on the form
		' or page class is found even when private.
		Return Target.GetType.GetMethod(Name, AnyMember).Invoke(Target, Args)
	End Function

	' The helpers of EvriNorTests that make the database and the desktop.
	Private Shared Function Harness(ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		' The database and desktop helpers are Private in EvriNorTests, so they are found by name
		' through reflection.
		Return GetType(EvriNorTests).GetMethod(Name, AnyMember).Invoke(Nothing, Args)
	End Function

	' A desktop on a new database; Sql (statements apart by ";") runs on the database before the desktop reads it.
	Private Shared Function NewDesktop(ByVal Root As String, ByRef DB As String, ByRef Relation As Integer, Optional ByVal Sql As String = "") As Form
		Dim Args() As Object = {Root, ""}
		' NewDB returns the id of relation Docs and writes the database name back through its
		' ByRef second parameter into Args(1).
		Relation = CInt(Harness("NewDB", Args))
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

	Private Shared Function Rows(ByVal DB As String, ByVal Sql As String) As DataRow()
		Return CType(Harness("Query", DB, Sql), DataRow())
	End Function

	' Selects the node of the object named Name (the first node when Name is ""), which opens its page.
	Private Shared Sub Pick(ByVal Desk As Form, ByVal Name As String)
		Dim Tree As UltraTree = CType(Member(Desk, "TreeView"), UltraTree)
		' FindNode looks the object up by name in the tree; Pick then makes it the selected node.
		Harness("Pick", Desk, If(Name = "", Tree.Nodes(0), Harness("FindNode", Tree.Nodes, Name)))
	End Sub

	' The handler of the page the desktop (or with Wizard, the wizard) shows.
	Private Shared Function Page(ByVal Desk As Form, Optional ByVal Wizard As Boolean = False) As Object
		' PropClass is the page handler of the desktop's property manager, or of the shared wizard
		' manager while a wizard runs.
		Return Member(If(Wizard, Member(Globals, "WizPropertyMgr"), Member(Desk, "PropertyMgr")), "PropClass")
	End Function

	Private Shared Sub ShowTab(ByVal Desk As Form, ByVal Key As String)
		Dim Tabs As Object = Member(Desk, "TabStrip")
		' Reading Handle gives the tab control its window first, otherwise selecting a tab raises
		' no change and the desktop would not switch pages.
		Dim Window As IntPtr = CType(Tabs, Control).Handle ' a tab control without a window changes its tab silently
		Tabs.SelectedTab = Tabs.Tabs(Key)
	End Sub

	' Opens a wizard from the folder's node (Build is the desktop's routine), names the object and goes on.
	Private Shared Function StartWizard(ByVal Desk As Form, ByVal Build As String, ByVal Name As String) As Object
		' Wizards are started from the desktop folder node.
		Pick(Desk, "")
		Run(Desk, Build)
		Dim Wiz As Object = Page(Desk, True)
		Member(Wiz, "txtName").Text = Name
		' The first Next leaves the name page; the returned handler is on the wizard's second
		' page.
		NextPage(Wiz)
		Return Wiz
	End Function

	Private Shared Sub NextPage(ByVal Wiz As Object)
		Run(Wiz, "StdPropClass_WizardNext")
	End Sub

	Private Shared Sub Click(ByVal Target As Object, ByVal Handler As String)
		' Handlers take sender and EventArgs; the target itself is passed as sender.
		Run(Target, Handler, Target, EventArgs.Empty)
	End Sub

	<Fact>
	Public Sub ScheduleWizard_WritesTheCalendarAndTheJobSteps()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evsw", DB, Rel)
		Using New Replies
			Dim Wiz As Object = StartWizard(Desk, "BuildSchedule", "Weekly")
			' Index 1 of the run choice, then Docs is checked as the only relation.
			Member(Wiz, "optsRun").CheckedIndex = 1
			NextPage(Wiz)
			CType(Member(Wiz, "lstRelations"), CheckedListBox).SetItemChecked(0, True)
			NextPage(Wiz)
			NextPage(Wiz)
			Member(Wiz, "optsFrequency").CheckedIndex = 1
			' Frequency choice 1 with weekdays; index 1 of the weekday list is checked on the next
			' page.
			Member(Wiz, "chkRunByWeekday").Checked = True
			NextPage(Wiz)
			CType(Member(Wiz, "chklistWeekdays"), CheckedListBox).SetItemChecked(1, True)
			NextPage(Wiz)
			' The run date ends the wizard; going back gives Next its caption again.
			Dim NextButton As Control = CType(Member(Member(Globals, "frmWizard"), "cmdNext"), Control)
			' On the run date page Next carries its closing caption; Prior moves back and Next
			' reads "Next" again.
			Assert.NotEqual("Next", NextButton.Text)
			Run(Wiz, "StdPropClass_WizardPrior")
			Assert.Equal("Next", NextButton.Text)
			NextPage(Wiz)
			NextPage(Wiz)
		End Using
		Dim Row As DataRow = Rows(DB, "SELECT * FROM Schedules WHERE ScheduleName = 'Weekly'").Single
		' Weekdays "0100000" has only index 1 set, the one box checked, and NextExecution falling
		' on a Monday shows that index 1 is Monday.
		Assert.Equal({"1", "0100000", "", "", ""}, {"SchedInterval", "Weekdays", "Weeks", "Days", "Months"}.Select(Function(c) CStr(Row(c))))
		Assert.Equal(DayOfWeek.Monday, CDate(Row("NextExecution")).DayOfWeek)
		Dim Steps() As DataRow = Rows(DB, "SELECT JobStep, RelationId FROM JobDefinitions WHERE ScheduleId = " & CInt(Row("ScheduleId")))
		' The new schedule has a single job step, numbered 1, for Docs.
		Assert.Equal({1, Rel}, {CInt(Steps.Single()("JobStep")), CInt(Steps.Single()("RelationId"))})
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub ScheduleDays_ApplyReschedulesAndCancelKeepsTheJobSteps()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evsd", DB, Rel)
		Using New Replies
			Pick(Desk, "Nightly")
			ShowTab(Desk, "Frequency")
			Dim Sched As Object = Page(Desk)
			' Frequency choice 1 with days of the month, replacing Nightly's own setting.
			Member(Sched, "optsFrequency").CheckedIndex = 1
			Member(Sched, "chkRunByDay").Checked = True
			ShowTab(Desk, "Days")
			' Index 14 is day 15. The stored Days string has one character per day: 14 zeros, the
			' "1" for day 15 and 17 more zeros, 32 in all.
			CType(Member(Sched, "chklistSchedDaysOfMth"), CheckedListBox).SetItemChecked(14, True)
			Click(Desk, "cmdApply_Click")
			Dim Row As DataRow = Rows(DB, "SELECT Weekdays, Days, NextExecution FROM Schedules WHERE ScheduleName = 'Nightly'").Single
			Assert.Equal("", CStr(Row("Weekdays")))
			Assert.Equal(New String("0"c, 14) & "1" & New String("0"c, 17), CStr(Row("Days")))
			' The next run moves to the 15th of a month.
			Assert.Equal(15, CDate(Row("NextExecution")).Day)
			' Leaving Contents without Docs takes its step away only until Cancel.
			ShowTab(Desk, "Contents")
			' Docs is unchecked on Contents, then another tab is shown so the page takes in the
			' change before Cancel.
			CType(Member(Page(Desk), "lstRelations"), CheckedListBox).SetItemChecked(0, False)
			ShowTab(Desk, "Options")
			Click(Desk, "cmdCancel_Click")
		End Using
		' Cancel leaves Nightly's one job step for Docs in place.
		Assert.Single(Rows(DB, "SELECT * FROM JobDefinitions WHERE RelationId = " & Rel))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub ScheduleContents_NumbersReorderedStepsFromOne()
		Dim DB As String = "", Rel As Integer
		' Relation Pics, id 99, is added as step 2 of Nightly behind Docs at step 1.
		Dim Desk As Form = NewDesktop("/tmp/evso", DB, Rel, "INSERT INTO RelationRoots (RelationId, RelationName, DesktopFolderId, Flags) VALUES (99, 'Pics', 0, 2048);" &
		                              "INSERT INTO JobDefinitions (ScheduleId, JobStep, RelationId, Flags) SELECT ScheduleId, 2, 99, 0 FROM Schedules WHERE ScheduleName = 'Nightly'")
		Using New Replies
			Pick(Desk, "Nightly")
			ShowTab(Desk, "Contents")
			Dim Sched As Object = Page(Desk)
			' Index 1 is Pics; Up swaps it with Docs.
			CType(Member(Sched, "lstRelations"), CheckedListBox).SelectedIndex = 1
			Run(Sched, "StdPropClass_ControlClick", CType(Member(Sched, "gcmdUp"), Control).Handle)
			Click(Desk, "cmdApply_Click")
		End Using
		Dim Steps() As DataRow = Rows(DB, "SELECT JobStep, RelationId FROM JobDefinitions ORDER BY JobStep")
		' Apply renumbers the steps from 1 in their new order: Pics first, then Docs.
		Assert.Equal({"1:99", "2:" & Rel}, Steps.Select(Function(r) r("JobStep") & ":" & r("RelationId")))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub ScheduleGeneral_KeepsTheChosenRunAndItsTime()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evsg", DB, Rel)
		' Three days from today at 14:30, so the next run is in the future.
		Dim Chosen As Date = Date.Today.AddDays(3).AddHours(14.5)
		Using New Replies
			Pick(Desk, "Nightly")
			Dim Sched As Object = Page(Desk)
			Member(Sched, "pickNextRunDate").Value = Chosen.Date
			' The date picker sets the day and the time picker the time of day; both go into
			' NextExecution.
			Member(Sched, "pickNextRunTime").Value = Chosen
			Click(Desk, "cmdApply_Click")
		End Using
		Dim Row As DataRow = Rows(DB, "SELECT NextExecution, RunTime FROM Schedules WHERE ScheduleName = 'Nightly'").Single
		Assert.Equal(Chosen, CDate(Row("NextExecution")))
		' RunTime is seconds past midnight: 14.5 hours times 3600 is 52200.
		Assert.Equal(52200.0, CDbl(Row("RunTime")))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub ScheduleCopyPasteAndDelete()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evsc", DB, Rel)
		Dim Copy As DataRow
		Using New Replies
			Pick(Desk, "Nightly")
			Run(Desk, "mnuEditCopy")
			Pick(Desk, "")
			' Paste on the folder node makes a copy named "Nightly (2)".
			Run(Desk, "mnuEditPaste")
			Copy = Rows(DB, "SELECT ScheduleId, Status FROM Schedules WHERE ScheduleName = 'Nightly (2)'").Single
			' The copy is saved with status H, and it has its own job step for Docs.
			Assert.Equal("H", CStr(Copy("Status")))
			Assert.Single(Rows(DB, "SELECT * FROM JobDefinitions WHERE RelationId = " & Rel & " AND ScheduleId = " & CInt(Copy("ScheduleId"))))
			Pick(Desk, "Nightly (2)")
			Run(Desk, "mnuEditDelete")
		End Using
		Assert.Empty(Rows(DB, "SELECT * FROM Schedules WHERE ScheduleName = 'Nightly (2)'"))
		' Deleting the copy removes its job steps too.
		Assert.Empty(Rows(DB, "SELECT * FROM JobDefinitions WHERE ScheduleId = " & CInt(Copy("ScheduleId"))))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub MonitorWizard_WritesTheMonitorItsRelationsAndInterval()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evmw", DB, Rel)
		Dim SizeOff As Boolean, SizeOn As Boolean
		Using Reply As New Replies
			Dim Wiz As Object = StartWizard(Desk, "BuildMonitor", "Guard")
			CType(Member(Wiz, "lstRelations"), CheckedListBox).SetItemChecked(0, True)
			NextPage(Wiz)
			' The interval editor: weekdays only, skipping files over 100 KB (the size box opens off).
			Reply.On("FMonitorInterval", Sub(f)
				                             Dim Days As CheckedListBox = CType(Member(f, "chkWeekdays"), CheckedListBox)
				                             Days.SetItemChecked(0, False)
				                             Days.SetItemChecked(6, False)
				                             ' The size box starts disabled and is only enabled
				                             ' once the size choice is given value 1; both states
				                             ' are kept for the check after the wizard.
				                             SizeOff = Not CType(Member(f, "nudFilterFileSize"), Control).Enabled
				                             Member(f, "comboFilterFileSize").Value = 1
				                             SizeOn = CType(Member(f, "nudFilterFileSize"), Control).Enabled
				                             Member(f, "nudFilterFileSize").Value = 100
				                             ' Validating is raised by hand, as a focus change
				                             ' would, so the value is taken before OK.
				                             Run(f, "nudFilterFileSize_Validating", f, New System.ComponentModel.CancelEventArgs)
				                             Click(f, "cmdOK_Click")
			                             End Sub)
			' The reply is queued before the click, which blocks until the interval editor closes.
			Run(Wiz, "StdPropClass_ControlClick", CType(Member(Wiz, "cmdAddInterval"), Control).Handle)
			NextPage(Wiz)
			NextPage(Wiz)
		End Using
		Assert.True(SizeOff AndAlso SizeOn)
		' ScheduleType 1 marks the monitor among the rows of Schedules.
		Dim Id As Integer = CInt(Rows(DB, "SELECT ScheduleId FROM Schedules WHERE ScheduleName = 'Guard' AND ScheduleType = 1").Single()(0))
		Dim Interval As DataRow = Rows(DB, "SELECT Weekdays, FilterFileSize FROM MonitorIntervals WHERE ScheduleId = " & Id).Single
		Assert.Equal("0111110", CStr(Interval("Weekdays")))
		' 100 in the size box is stored in bytes: 100 times 1024 is 102400.
		Assert.Equal(102400.0, CDbl(Interval("FilterFileSize")))
		Assert.Single(Rows(DB, "SELECT * FROM JobDefinitions WHERE ScheduleId = " & Id & " AND RelationId = " & Rel))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub Monitor_RenameHoldApplyThenDelete()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evmd", DB, Rel)
		Using New Replies
			Pick(Desk, "Watch")
			' The rename and the hold box are applied together.
			Member(Desk, "txtObjectName").Text = "Watcher"
			Member(Page(Desk), "chkGenMonitorOnHold").Checked = True
			Click(Desk, "cmdApply_Click")
			Assert.Equal("H", CStr(Rows(DB, "SELECT Status FROM Schedules WHERE ScheduleName = 'Watcher'").Single()(0)))
			Pick(Desk, "Watcher")
			Run(Desk, "mnuEditDelete")
		End Using
		' Watch, now Watcher, was the only monitor, so no monitor rows remain.
		Assert.Empty(Rows(DB, "SELECT * FROM Schedules WHERE ScheduleType = 1"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub GroupFolder_CreateRenameDelete()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evgf", DB, Rel)
		Using Reply As New Replies
			Pick(Desk, "")
			' The folder name is asked for in a plain Form; its first text box and its OK button
			' are used.
			Reply.On("Form", Sub(f) ' the input box
				                      Replies.Flatten(f).OfType(Of TextBox).First.Text = "Team"
				                      Replies.Flatten(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
			                      End Sub)
			Run(Desk, "BuildGroupFolder")
			' Building the folder writes it at once, without an Apply.
			Assert.Single(Rows(DB, "SELECT * FROM DesktopFolders WHERE FolderName = 'Team'"))
			Pick(Desk, "Team")
			Member(Desk, "txtObjectName").Text = "Team B"
			Click(Desk, "cmdApply_Click")
			Assert.Single(Rows(DB, "SELECT * FROM DesktopFolders WHERE FolderName = 'Team B'"))
			Pick(Desk, "Team B")
			Run(Desk, "mnuEditDelete")
		End Using
		Assert.Empty(Rows(DB, "SELECT * FROM DesktopFolders WHERE FolderName LIKE 'Team%'"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub GroupFolders_ThreeInARowEachAppearAndTakeTheirNames()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evgr", DB, Rel)
		Dim Names() As String = {"Team A", "Team B", "Team C"}
		Using Reply As New Replies
			Pick(Desk, "") ' the only folder, last in the tree
			For Each Name As String In Names
				Reply.On("Form", Sub(f)
					                 ' The reply runs while BuildGroupFolder waits on the input
					                 ' box during the same pass, so it takes this pass's name.
					                 Replies.Flatten(f).OfType(Of TextBox).First.Text = Name
					                 Replies.Flatten(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
				                 End Sub)
				Run(Desk, "BuildGroupFolder")
				' Each new folder must show in the tree before the next one is made.
				Assert.NotNull(Harness("FindNode", Member(Desk, "TreeView").Nodes, Name))
			Next
		End Using
		' Ordered by id, the folders come back in the order they were made.
		Assert.Equal(Names, Rows(DB, "SELECT FolderName FROM DesktopFolders WHERE FolderName LIKE 'Team%' ORDER BY DesktopFolderId").Select(Function(r) CStr(r(0))))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub FolderPage_CancelWithAnEmptyNameRestoresTheName()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evgc", DB, Rel)
		' The only folder's name, which Cancel must bring back.
		Dim Saved As String = CStr(Rows(DB, "SELECT FolderName FROM DesktopFolders").Single()(0))
		Dim Name As Control = CType(Member(Desk, "txtObjectName"), Control)
		Dim Cancel As Control = CType(Member(Desk, "cmdCancel"), Control)
		Using New Replies
			Pick(Desk, "")
			' The name box takes the focus before it is emptied, as when a user clears it.
			Desk.ActiveControl = Name
			Name.Text = ""
			' A click on Cancel first takes the focus from the name box, then runs the button.
			Desk.ActiveControl = Cancel
			' The move to Cancel must not be refused by the empty name.
			Assert.Same(Cancel, Desk.ActiveControl)
			Click(Desk, "cmdCancel_Click")
		End Using
		Assert.Equal(Saved, Name.Text)
		Desk.Dispose()
	End Sub

	' A new archive rule Keep, with an interval of two (three versions) and a never-ending one.
	Private Shared Sub NewRuleWithTwoIntervals(ByVal Dlg As Form, ByVal Reply As Replies)
		' The name dialog and the first interval dialog both open during cmdNewRule_Click, so both
		' replies are queued before it.
		Reply.On("FArchiveRuleName", Sub(f)
			                             Member(f, "txtRuleName").Text = "Keep"
			                             Click(f, "cmdSave_Click")
		                             End Sub)
		Reply.On("FArchiveRuleInterval", Sub(f)
			                                 ' Count 2 is stored as 172800 seconds, two days of
			                                 ' 86400, with 3 versions.
			                                 Member(f, "nudCount").Value = 2
			                                 Member(f, "nudMaxVersions").Value = 3
			                                 Click(f, "cmdOK_Click")
		                                 End Sub)
		Click(Dlg, "cmdNewRule_Click")
		' The second interval never ends; it is queued before the click that opens it.
		Reply.On("FArchiveRuleInterval", Sub(f)
			                                 Member(f, "chkNeverEnds").Checked = True
			                                 Click(f, "cmdOK_Click")
		                                 End Sub)
		Click(Dlg, "cmdNewInterval_Click")
	End Sub

	<Fact>
	Public Sub ArchiveRules_NewIntervalsRenameDelete()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evar", DB, Rel)
		Dim Dlg As Form = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FArchiveRule"), True), Form)
		Dim Forever As Boolean
		' Builds a reply that types the given name into the rule name dialog and saves it.
		Dim Name As Func(Of String, Action(Of Form)) = Function(Text) Sub(f)
			                                                          Member(f, "txtRuleName").Text = Text
			                                                          Click(f, "cmdSave_Click")
		                                                          End Sub
		Using Reply As New Replies
			Dlg.Show()
			NewRuleWithTwoIntervals(Dlg, Reply)
			' Each interval is its own ArchiveRules row carrying the rule's name, ordered by where
			' the interval ends.
			Assert.Equal({"172800:3", "5983891200:2"}, Rows(DB, "SELECT IntervalEnd, MaxVersions FROM ArchiveRules WHERE ArchiveRuleName = 'Keep' ORDER BY IntervalEnd").Select(Function(r) CLng(r(0)) & ":" & r(1)))
			' The never-ending interval opens as one and stays one.
			CType(Member(Dlg, "lvwIntervals"), ListView).Items(1).Selected = True
			Reply.On("FArchiveRuleInterval", Sub(f)
				                                 Forever = CType(Member(f, "chkNeverEnds"), CheckBox).Checked
				                                 Click(f, "cmdOK_Click")
			                                 End Sub)
			Click(Dlg, "cmdEditInterval_Click")
			Assert.True(Forever)
			' Opening and closing the never-ending interval leaves its row unchanged.
			Assert.Equal("5983891200:2", Rows(DB, "SELECT IntervalEnd, MaxVersions FROM ArchiveRules WHERE IntervalEnd > 172800").Select(Function(r) CLng(r(0)) & ":" & r(1)).Single)
			Reply.On("FArchiveRuleName", Name("Kept"))
			Click(Dlg, "cmdRenameRule_Click")
			' The retention set on the dialog is stored in seconds: 30 times 86400 is 2592000,
			' written to both interval rows.
			Member(Dlg, "nudArchiveRetention").Value = 30
			Click(Dlg, "cmdSave_Click")
			Assert.Equal(2, Rows(DB, "SELECT * FROM ArchiveRules WHERE ArchiveRuleName = 'Kept' AND ArchiveRetention = 2592000").Length)
			' Deleting the rule removes every interval row.
			Click(Dlg, "cmdDeleteRule_Click")
			Dlg.Close()
		End Using
		Assert.Empty(Rows(DB, "SELECT * FROM ArchiveRules"))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub ArchiveRules_RemoveIntervalOnOpeningTakesTheRowShownSelected()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evai", DB, Rel)
		Dim Dlg As Form = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FArchiveRule"), True), Form)
		Using Reply As New Replies
			Dlg.Show()
			NewRuleWithTwoIntervals(Dlg, Reply)
			' The dialog is closed and a new instance is made, so it reads the rule back from the
			' database.
			Dlg.Close()
			' Opened again, the dialog shows the first interval selected; Remove Interval removes that one.
			Dlg = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FArchiveRule"), True), Form)
			Dlg.Show()
			Assert.True(CType(Member(Dlg, "lvwIntervals"), ListView).Items(0).Selected)
			Click(Dlg, "cmdRemoveInterval_Click")
			Dlg.Close()
		End Using
		' Only the never-ending interval remains.
		Assert.Equal({"5983891200:2"}, Rows(DB, "SELECT IntervalEnd, MaxVersions FROM ArchiveRules").Select(Function(r) CLng(r(0)) & ":" & r(1)))
		Desk.Dispose()
	End Sub

	' A new interval left at its one day, when the rule has a one-day interval already, is refused.
	<Fact>
	Public Sub ArchiveRules_NewIntervalLikeAnotherIsRefused()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evad", DB, Rel)
		Dim Dlg As Form = CType(Activator.CreateInstance(Asm.GetType("EvriNor.FArchiveRule"), True), Form)
		Dim Intervals As Integer
		Dim OneDay As Action(Of Form) = Sub(f)
			                                ' OK is pressed with the interval left at its default;
			                                ' the interval count is read after it, and a dialog
			                                ' still open after OK was refused and is cancelled.
			                                Click(f, "cmdOK_Click")
			                                Intervals = CInt(Member(Member(f, "ArchiveRuleItem"), "NumIntervals"))
			                                If f.Visible Then Click(f, "cmdCancel_Click")
		                                End Sub
		Using Reply As New Replies
			Dlg.Show()
			Reply.On("FArchiveRuleName", Sub(f)
				                             Member(f, "txtRuleName").Text = "Keep"
				                             Click(f, "cmdSave_Click")
			                             End Sub)
			Reply.On("FArchiveRuleInterval", OneDay)
			' The first interval is made while the new rule is being created and is accepted.
			Click(Dlg, "cmdNewRule_Click")
			Reply.On("FArchiveRuleInterval", OneDay)
			Click(Dlg, "cmdNewInterval_Click")
			Dlg.Close()
		End Using
		' Intervals holds the count read by the second reply: still 1, because the same one-day
		' interval was refused.
		Assert.Equal(1, Intervals)
		' One day is 86400 seconds; only that interval is stored.
		Assert.Equal({"86400"}, Rows(DB, "SELECT IntervalEnd FROM ArchiveRules").Select(Function(r) CStr(CLng(r(0)))))
		Desk.Dispose()
	End Sub

	<Fact>
	Public Sub Security_InheritanceOffCopiesTheFolderEntriesAndOnDropsThem()
		Dim DB As String = "", Rel As Integer
		Dim Desk As Form = NewDesktop("/tmp/evsi", DB, Rel)
		Dim Id As Integer = CInt(Rows(DB, "SELECT ScheduleId FROM Schedules WHERE ScheduleName = 'Nightly'").Single()(0))
		' The number of rights entries on the folder itself, which a schedule gets as copies when
		' it stops inheriting.
		Dim Folder As Integer = Rows(DB, "SELECT * FROM Security WHERE ScheduleId = 0 AND RelationId = 0").Length
		Using New Replies
			Pick(Desk, "Nightly")
			' Nightly starts inheriting, so False comes first to copy the entries and True then
			' drops them again.
			For Each Inherited As Boolean In {False, True}
				ShowTab(Desk, "Security")
				' The security panel is made by the property manager once the Security tab is
				' shown, so it is read again on each pass.
				Dim Panel As Object = Member(Member(Desk, "PropertyMgr"), "m_frmSecurity")
				' As a click does: the box takes its new state, then Click is raised.
				Member(Panel, "chkInheritSecurity").Checked = Inherited
				Run(Panel, "chkInheritSecurity_Click", Panel, EventArgs.Empty)
				Click(Desk, "cmdApply_Click")
				' With inheritance off the schedule has as many entries as the folder; with it on
				' it has none.
				Assert.Equal(If(Inherited, 0, Folder), Rows(DB, "SELECT * FROM Security WHERE ScheduleId = " & Id).Length)
				' The inheritance bit in Flags follows the box.
				Assert.Equal(Inherited, (CInt(Rows(DB, "SELECT Flags FROM Schedules WHERE ScheduleId = " & Id).Single()(0)) And Inherit) <> 0)
			Next
		End Using
		Desk.Dispose()
	End Sub
End Class
