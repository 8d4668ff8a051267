Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports SPICommonLib
Imports SPIDBLib
Imports SyncCommonLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' SyncLog's jobs against the SQL Server stand-in (127.0.0.1, port SPI_SQL_PORT, default 14333), on
''' log rows as the job runner and SyncCommon.LogEvent write them. The program's module, forms and
''' classes are Friend, so they are reached by name; its globals are set as AppInit sets them. Runs
''' under Xvfb: the dialogs a job opens are answered through their own controls.
''' </summary>
<Collection("ConfigDB")>
Public Class SyncLogTests

	Private Shared ReadOnly Asm As Assembly = Assembly.Load("SyncLog")
	Private Shared ReadOnly ModuleType As Type = Asm.GetType("SyncLog.MSPISyncJobLog")
	Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
	Private Const EventsPerRun As Integer = 47

	Private Shared Function Common() As SPICommon
		If Not SPIMsgManager.IsSPICommonInitialized Then
			SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.cNone)
		End If
		SPIMsgManager.cSPI.NoUserInterface = True
		If Len(SPIMsgManager.cSPI.ProductRegBaseKey) = 0 Then SPIMsgManager.cSPI.ProductRegBaseKey = "Software\BravaDor\" & SPIMsgManager.cSPI.ProductName
		Return SPIMsgManager.cSPI
	End Function

	''' <summary>
	''' A configuration database (made by ValidateDB as the programs make it) holding three runs: 101
	''' (schedule Nightly, relation Docs, 40 days ago), 102 (Hourly, Photos, 2 days ago) and 103
	''' (relation Docs alone, 1 day ago). Each has 47 events: the start (20/1), six file events of each
	''' category 2 to 8, a warning, an error stored with its code alone, a debug line and the summary
	''' (50) without relation; and a JobStatistics row. Two events come from LogEvent (ExecId 0).
	''' Public: a manual try builds its database the same way.
	''' </summary>
	Public Shared Function MakeLogDB(ByVal Prefix As String) As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(Common())
		AdoNet.SaveConnectionInfo("", "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333"), SyncUtilTests.NewConfigDB(Prefix))
		AdoNet.ExecuteCmd("INSERT INTO Schedules (ScheduleId, ScheduleName, Flags) VALUES (1, 'Nightly', 0), (2, 'Hourly', 0)")
		AdoNet.ExecuteCmd("INSERT INTO RelationRoots (RelationId, RelationName, Flags) VALUES (1, 'Docs', 0), (2, 'Photos', 0)")
		Dim Insert As String = "INSERT INTO JobLog (ExecId, EventNum, EventTime, EventSeverity, EventCategory, ErrNum, MsgNum, EventDesc, EventDesc2, " &
		                       "EventSource, FileName, AgentName, UserId, ScheduleId, RelationId, Duration, BytesCopied, Flags) VALUES " &
		                       "(@ExecId, @EventNum, @EventTime, @Severity, @Category, @ErrNum, 0, @Desc, '', 'SyncFiles', @FileName, '127.0.0.1', 'tester', " &
		                       "@ScheduleId, @RelationId, 0, 0, 0)"
		Dim Names() As String = {"@ExecId", "@EventNum", "@EventTime", "@Severity", "@Category", "@ErrNum", "@Desc", "@FileName", "@ScheduleId", "@RelationId"}
		For Each Run As Integer() In {New Integer() {101, 1, 1, 40}, New Integer() {102, 2, 2, 2}, New Integer() {103, 0, 1, 1}}
			For n As Integer = 1 To EventsPerRun
				Dim Severity As Integer = 10, Category As Integer = Cat(n), ErrNum As Integer = 0, RelationId As Integer = Run(2)
				Dim Desc As String = "Copied", FileName As String = String.Format("\docs\file{0:00}.txt", n)
				Select Case n
					Case 1 : Severity = 20 : Category = 1 : Desc = "Job started" : FileName = ""
					Case 44 : Severity = 30 : Category = 23 : Desc = "File is locked"
					Case 45 : Severity = 70 : Category = 23 : Desc = "" : ErrNum = &H80070005
					Case 46 : Severity = 6 : Category = 0 : Desc = "Scan detail" : FileName = ""
					Case 47 : Severity = 50 : Category = 1 : Desc = "Job complete" : FileName = "" : RelationId = 0
				End Select
				AdoNet.ExecuteCmd(Insert, , , New Object() {Run(0), n, EventTime(Run(3), n), CShort(Severity), CShort(Category), ErrNum, Desc, FileName, Run(1), RelationId}, Names)
			Next
			AdoNet.ExecuteCmd("INSERT INTO JobStatistics (ExecId, EventNum, RelationId, ScheduleId, StartTime, CompletionTime, FilesAdded) " &
			                  "VALUES (@ExecId, 1, @RelationId, @ScheduleId, @Start, @End, 12)", , ,
			                  New Object() {Run(0), Run(2), Run(1), EventTime(Run(3), 0), EventTime(Run(3), EventsPerRun)}, New String() {"@ExecId", "@RelationId", "@ScheduleId", "@Start", "@End"})
		Next
		Dim Logger As New SyncCommon(Common(), True, New SyncDBAccess(Common(), AdoNet))
		Logger.LogEvent(SPICommon.EventSeverity.Warning, SPICommon.EventCategory.Database, "Database backup is due", "", True)
		Logger.LogEvent(SPICommon.EventSeverity.Error, SPICommon.EventCategory.Scheduler, "Schedule could not start", "", True)
		Return AdoNet
	End Function

	' The file action category of file event n (2 to 43): 2 to 8 in turn.
	Private Shared Function Cat(ByVal n As Integer) As Integer
		Return 2 + (n - 2) Mod 7
	End Function

	' When event n of a run DaysAgo days ago happened (UTC, as stored).
	Private Shared Function EventTime(ByVal DaysAgo As Integer, ByVal n As Integer) As Date
		Return Date.UtcNow.Date.AddDays(-DaysAgo).AddHours(-2).AddSeconds(n)
	End Function

	' A new log database, loaded into SyncLog's globals as AppInit loads them.
	Private Shared Function Start() As SPIAdoNet
		Dim AdoNet As SPIAdoNet = MakeLogDB("synclog")
		Dim Access As New SyncDBAccess(Common(), AdoNet)
		Access.Tables.EnforceConstraints = False
		SetGlobal("cAdoNet", AdoNet)
		SetGlobal("cSyncDBAccess", Access)
		SetGlobal("cSyncCommon", New SyncCommon(Common(), True, Access))
		SetGlobal("ExecId", -1)
		Return AdoNet
	End Function

	Private Shared Sub SetGlobal(ByVal Name As String, ByVal Value As Object)
		ModuleType.GetField(Name, AnyMember).SetValue(Nothing, Value)
	End Sub

	Private Shared Function Run(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		Return Target.GetType.GetMethod(Name, AnyMember).Invoke(Target, Args)
	End Function

	Private Shared Function Member(ByVal Target As Object, ByVal Name As String) As Object
		Dim P As PropertyInfo = If(Target.GetType.GetProperty(Name, AnyMember Or BindingFlags.DeclaredOnly), Target.GetType.GetProperty(Name, AnyMember))
		If P IsNot Nothing Then Return P.GetValue(Target)
		Return Target.GetType.GetField(Name, AnyMember).GetValue(Target)
	End Function

	Private Shared Function NewForm(ByVal Name As String) As Form
		Return CType(Activator.CreateInstance(Asm.GetType("SyncLog." & Name), True), Form)
	End Function

	' The main form as Load leaves it: set as MainLogForm, combos bound, detail level chosen.
	Private Shared Function MainForm(ByVal DetailLevel As Integer) As Form
		Dim F As Form = NewForm("FSPISyncJobLog")
		SetGlobal("MainLogForm", F)
		Run(F, "MRUDatabaseUpdate")
		Dim Levels As Object = Member(F, "uosLevelOfDetail")
		Levels.CheckedItem = Levels.Items.ValueList.FindByDataValue(DetailLevel)
		Return F
	End Function

	' The job list's runs (ExecIds, without the leading entry 0).
	Private Shared Function ListedRuns(ByVal F As Form) As Integer()
		Dim Items As IEnumerable = CType(Member(Member(F, "cmbJobList"), "Items"), IEnumerable)
		Return Items.Cast(Of Object).Select(Function(i) CInt(i.DataValue)).Where(Function(v) v <> 0).ToArray
	End Function

	Private Shared Function NewRetriever(ByVal ExecId As Integer, ByVal AdoNet As SPIAdoNet, ByVal Level As SPICommon.EventSeverity) As Object
		Dim R As Object = Activator.CreateInstance(Asm.GetType("SyncLog.SPIJobLogDataRetriever"), AnyMember, Nothing, New Object() {ExecId, AdoNet}, Nothing)
		R.LevelOfDetailFilter = Level
		Return R
	End Function

	' EventNums of every row the retriever hands out through the grid's cache, in order.
	Private Shared Function PagedEventNums(ByVal Retriever As Object) As Integer()
		Dim Cache As Object = Activator.CreateInstance(Asm.GetType("SyncLog.PagedDataCache"), AnyMember, Nothing, New Object() {Retriever, 20, 5}, Nothing)
		Dim Count As Integer = Cache.RowCount
		Assert.Null(Cache.RetrieveRow(Count))
		Return Enumerable.Range(0, Count).Select(Function(i) CInt(Cache.RetrieveRow(i)("EventNum"))).ToArray
	End Function

	' Runs Answer once the message loop of a dialog the job opens is running.
	Private Shared Sub WhenShown(ByVal Answer As Action)
		Dim Tmr As New Timer With {.Interval = 100}
		AddHandler Tmr.Tick, Sub()
			                     Tmr.Dispose()
			                     Answer()
		                     End Sub
		Tmr.Start()
	End Sub

	Private Shared Function JobLogRows(ByVal AdoNet As SPIAdoNet, ByVal Where As String) As Integer
		Dim Count As Object = Nothing
		AdoNet.ExecuteCmd("SELECT COUNT(*) FROM JobLog WHERE " & Where, , , , , Count)
		Return CInt(Count)
	End Function

	<Fact>
	Public Sub JobList_FilteredByScheduleRelationAndDate()
		Start()
		Dim F As Form = MainForm(20)
		Run(F, "RefreshJobList", 0)
		Assert.Equal({103, 102, 101}, ListedRuns(F))        ' the run without schedule first, then by schedule name
		Dim Texts As String() = CType(Member(Member(F, "cmbJobList"), "Items"), IEnumerable).Cast(Of Object).Select(Function(i) CStr(i.DisplayText)).ToArray
		Assert.StartsWith("Docs (Relation)  (", Texts(1))
		Assert.StartsWith("Hourly  (", Texts(2))

		Member(F, "ucSchedules").Value = 2
		Run(F, "RefreshJobList", 0)
		Assert.Equal({102}, ListedRuns(F))
		Member(F, "ucSchedules").Value = 0
		Member(F, "ucRelations").Value = 1
		Run(F, "RefreshJobList", 0)
		Assert.Equal({103, 101}, ListedRuns(F))
		Member(F, "ucRelations").Value = 0
		Member(F, "udtStartDate").Value = Date.Now.AddDays(-10)
		Member(F, "udtEndDate").Value = EventTime(1, 0).ToLocalTime
		Run(F, "RefreshJobList", 0)
		Assert.Equal({102}, ListedRuns(F))
		F.Dispose()
	End Sub

	<Fact>
	Public Sub Events_PagedIntoTheGridForTheChosenRun()
		Dim AdoNet As SPIAdoNet = Start()
		Dim F As Form = MainForm(6)
		Run(F, "RefreshJobList", 102)
		Dim Rows As Object = Member(Member(F, "ugLogList"), "Rows")
		Assert.Equal(EventsPerRun, CInt(Rows.Count))
		' Row 25 comes from the second page; times are shown in local time.
		Assert.Equal("\docs\file26.txt", CStr(Rows(25).Cells("FileName").Value))
		Assert.Equal(EventTime(2, 26).ToLocalTime, CDate(Rows(25).Cells("EventTime").Value))
		' An error stored with its code alone shows the system's text of the code (5, access denied).
		Assert.Equal(Common().SPI_DecodeAPIError(5), CStr(Rows(44).Cells("EventDesc").Value))
		' View, Refresh shows an event the run wrote since.
		AdoNet.ExecuteCmd("INSERT INTO JobLog (ExecId, EventNum, EventTime, EventSeverity, EventCategory, ErrNum, EventDesc, EventDesc2, ScheduleId, RelationId) " &
		                  "VALUES (102, 48, @Time, 30, 23, 0, 'Late', '', 2, 2)", , , New Object() {Date.UtcNow}, New String() {"@Time"})
		Run(F, "menuViewRefresh")
		Assert.Equal(EventsPerRun + 1, CInt(Member(Member(F, "ugLogList"), "Rows").Count))
		F.Dispose()
	End Sub

	<Fact>
	Public Sub Events_FilteredByLevelFileActionDateAndName()
		Dim AdoNet As SPIAdoNet = Start()
		' The debug level with no file action ticked leaves every file action (categories 2 to 8) out.
		Assert.Equal({1, 44, 45, 46, 47}, PagedEventNums(NewRetriever(101, AdoNet, SPICommon.EventSeverity.Severity_Dbg)))
		Dim R As Object = NewRetriever(101, AdoNet, SPICommon.EventSeverity.Information)
		R.FileEventsFilter = "4,8"                                       ' alters
		Assert.Equal({1}.Concat(Enumerable.Range(2, 42).Where(Function(n) Cat(n) = 4 OrElse Cat(n) = 8)).Concat({44, 45, 47}), PagedEventNums(R))
		Assert.Equal({44, 45, 47}, PagedEventNums(NewRetriever(101, AdoNet, SPICommon.EventSeverity.Warning)))
		R = NewRetriever(101, AdoNet, SPICommon.EventSeverity.Severity_Dbg)
		R.FileEventsFilter = "5,6,4,8,3,7,2"
		R.FileNameFilter = "%file1%"
		R.EventsStartDateFilter = EventTime(40, 13)
		R.EventsEndDateFitler = EventTime(40, 17)
		Assert.Equal({13, 14, 15, 16, 17}, PagedEventNums(R))
	End Sub

	<Fact>
	Public Sub Events_SortedByTheClickedHeader()
		Dim AdoNet As SPIAdoNet = Start()
		Dim R As Object = NewRetriever(102, AdoNet, SPICommon.EventSeverity.Severity_Dbg)
		R.FileEventsFilter = "2"
		' As AfterSortChange sets them: the direction first, then the column.
		R.SortAscending = False
		R.SortColumn = "EventTime"
		Assert.Equal({47, 46, 45, 44, 37, 30, 23, 16, 9, 2, 1}, PagedEventNums(R))
		R.SortColumn = "EventSeverity"
		Assert.Equal({45, 47, 44, 1}, PagedEventNums(R).Take(4).ToArray)
	End Sub

	<Fact>
	Public Sub Events_DescendingOnTheDefaultColumns()
		Dim AdoNet As SPIAdoNet = Start()
		Dim R As Object = NewRetriever(102, AdoNet, SPICommon.EventSeverity.Severity_Dbg)
		R.FileEventsFilter = "2"
		R.SortAscending = False                                          ' no column set: EventTime, EventNum
		Assert.Equal({47, 46, 45, 44, 37, 30, 23, 16, 9, 2, 1}, PagedEventNums(R))
	End Sub

	<Fact>
	Public Sub Details_StepsThroughTheShownEvents()
		Start()
		Dim F As Form = MainForm(30)
		Run(F, "RefreshJobList", 101)
		Dim Dlg As Form = NewForm("FSPILogDetails")
		Dim Seen As New List(Of String)
		Dim Look As Action = Sub() Seen.Add(String.Join("|", Member(Dlg, "txtDesc").Text, Member(Dlg, "txtRelation").Text, Member(Dlg, "txtSchedule").Text,
		                                                Member(Dlg, "btnPrev").Enabled, Member(Dlg, "btnNext").Enabled))
		WhenShown(Sub()
			          Look()
			          For Each Button As String In {"btnNext", "btnPrev", "btnLast", "btnFirst"}
				          CType(Member(Dlg, Button), Button).PerformClick()
				          Look()
			          Next
			          Dlg.Close()
		          End Sub)
		Run(Dlg, "DisplayDetails", Member(F, "JobLogCache"), 1, F)
		' At level 30 the run shows the warning, the error and the summary (no relation). The grid follows.
		Assert.Equal({"|Docs|Nightly|True|True", "Job complete||Nightly|True|False", "|Docs|Nightly|True|True",
		              "Job complete||Nightly|True|False", "File is locked|Docs|Nightly|False|True"}, Seen)
		Assert.Equal(0, CInt(Member(F, "ugLogList").ActiveRow.Index))
		F.Dispose()
	End Sub

	' An event the details can't show (no user stored) is reported, not shown as if it were the one before.
	<Fact>
	Public Sub Details_ReportsAnEventItCannotShow()
		Dim AdoNet As SPIAdoNet = Start()
		AdoNet.ExecuteCmd("UPDATE JobLog SET UserId = NULL WHERE ExecId = 101 AND EventNum = 45")
		Dim F As Form = MainForm(30)
		Run(F, "RefreshJobList", 101)
		Dim Dlg As Form = NewForm("FSPILogDetails")
		Common().SPI_ErrClear()
		WhenShown(Sub() Dlg.Close())
		Run(Dlg, "DisplayDetails", Member(F, "JobLogCache"), 1, F)
		Assert.Contains("UserId", Common().SPIErr_Description)
		Common().SPI_ErrClear()
		F.Dispose()
	End Sub

	<Fact>
	Public Sub Delete_OlderThanDaysBelowTheChosenLevel()
		Dim AdoNet As SPIAdoNet = Start()
		Dim F As Form = MainForm(20)
		Dim Dlg As Form = NewForm("FSPIDeleteLog")
		Dlg.Show()
		Member(Dlg, "optsDelete").CheckedIndex = 2
		Member(Dlg, "nudOlderDays").Value = 30
		Dim Levels As Object = Member(Dlg, "cmbDetailLevel")
		Levels.SelectedItem = Levels.Items.ValueList.FindByDataValue(SPICommon.EventSeverity.Error)
		Run(Dlg, "cmdDelete_Click", Dlg, EventArgs.Empty)
		' Run 101 (40 days old) keeps only its error; its statistics go; the newer runs stay whole.
		Assert.Equal(1, JobLogRows(AdoNet, "ExecId = 101"))
		Assert.Equal(1, JobLogRows(AdoNet, "ExecId = 101 AND EventSeverity = 70"))
		Assert.Equal(2 * EventsPerRun + 2, JobLogRows(AdoNet, "ExecId <> 101"))
		Dim Stats As DataTable = Nothing
		AdoNet.FillDataTable("SELECT ExecId FROM JobStatistics ORDER BY ExecId", Stats)
		Assert.Equal({102, 103}, Stats.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray)
		' The dialog refreshed the job list: run 101 has no start any more.
		Assert.Equal({103, 102}, ListedRuns(F))
		F.Dispose()
	End Sub

	<Fact>
	Public Sub Delete_ThisRunOrAllRunsLeavingUnscheduled()
		Dim AdoNet As SPIAdoNet = Start()
		Dim F As Form = MainForm(20)
		SetGlobal("ExecId", 102)
		Dim Dlg As Form = NewForm("FSPIDeleteLog")
		Dlg.Show()
		Member(Dlg, "optsDelete").CheckedIndex = 0
		Dim Levels As Object = Member(Dlg, "cmbDetailLevel")
		Levels.SelectedItem = Levels.Items.ValueList.FindByDataValue(SPICommon.EventSeverity.Warning)
		Run(Dlg, "cmdDelete_Click", Dlg, EventArgs.Empty)
		Assert.Equal({44, 45, 47}, PagedEventNums(NewRetriever(102, AdoNet, SPICommon.EventSeverity.Severity_Dbg)).Where(Function(n) n > 1).ToArray)
		Assert.Equal(2 * EventsPerRun + 2, JobLogRows(AdoNet, "ExecId <> 102"))

		' All logs, excluding what no schedule ran: run 103 and LogEvent's rows stay.
		Dlg = NewForm("FSPIDeleteLog")
		Dlg.Show()
		Member(Dlg, "optsDelete").CheckedIndex = 1
		Member(Dlg, "chkExclude").Checked = True
		Levels = Member(Dlg, "cmbDetailLevel")
		Levels.SelectedItem = Levels.Items.ValueList.FindByDataValue(SPICommon.EventSeverity.Fatal)
		Run(Dlg, "cmdDelete_Click", Dlg, EventArgs.Empty)
		Assert.Equal(EventsPerRun + 2, JobLogRows(AdoNet, "1 = 1"))
		Assert.Equal(0, JobLogRows(AdoNet, "ScheduleId <> 0"))
		F.Dispose()
	End Sub

	<Fact>
	Public Sub Export_WritesTheShownRunsRowsToCsv()
		Dim AdoNet As SPIAdoNet = Start()
		Dim F As Form = MainForm(30)
		Run(F, "RefreshJobList", 102)
		Dim Target As String = Path.Combine(Path.GetTempPath, "synclog" & Guid.NewGuid.ToString("N") & ".csv")
		' The save dialog is answered through its own name box and Save button.
		WhenShown(Sub()
			          Dim Dialog As Form = Application.OpenForms.Cast(Of Form).Last
			          Dim All As IEnumerable(Of Control) = Descendants(Dialog)
			          All.OfType(Of ComboBox).First(Function(c) c.Text = Common().SPI_ProgramName).Text = Target
			          All.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
		          End Sub)
		Run(F, "menuFileExport")
		Dim Lines As String() = File.ReadAllLines(Target)
		File.Delete(Target)
		Assert.Equal("""ExecId"",""EventNum"",""UTCEventTime"",""EventSeverity"",""EventCategory"",""EventDesc"",""AgentName"",""FileName"",""ErrNum"",""ScheduleId"",""RelationId"",""EventSource"",""UserId"",""Flags""", Lines(0))
		Assert.Equal(4, Lines.Length)
		Assert.Equal(String.Format("102,44,""{0}"",30,23,""File is locked"",""127.0.0.1"",""\docs\file44.txt"",0,2,2,""SyncFiles"",""tester"",0", EventTime(2, 44).ToString("G")), Lines(1))
		Assert.StartsWith("102,45,", Lines(2))
		Assert.StartsWith("102,47,", Lines(3))
		F.Dispose()
	End Sub

	Private Shared Function Descendants(ByVal Parent As Control) As IEnumerable(Of Control)
		Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
	End Function
End Class
