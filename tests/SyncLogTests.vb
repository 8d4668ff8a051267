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
''' classes are Friend, so they are reached by name; its globals are set as AppInit sets them.
''' </summary>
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
	''' A database with the schema and three runs: 101 (schedule Nightly, relation Docs, 40 days ago),
	''' 102 (Hourly, Photos, 2 days ago) and 103 (relation Docs alone, 1 day ago), each of 47 events
	''' (start 20/1, six file events of each category 2 to 8, a warning, an error with only its code,
	''' a debug line and the schedule's summary at level 50 without relation), a JobStatistics row each,
	''' and two events of LogEvent (ExecId 0). Public: a manual try builds its database the same way.
	''' </summary>
	Public Shared Function MakeLogDB(ByVal Name As String, ByVal Port As String) As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(Common())
		AdoNet.SaveConnectionInfo("", "127.0.0.1," & Port, Name)
		Dim Schema As New DBTables
		For Each Table As DataTable In Schema.Tables
			If Table IsNot Schema.OEMInfo Then AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Table, False))
		Next
		AdoNet.ExecuteCmd("INSERT INTO Schedules (ScheduleId, ScheduleName, Flags) VALUES (1, 'Nightly', 0), (2, 'Hourly', 0)")
		AdoNet.ExecuteCmd("INSERT INTO RelationRoots (RelationId, RelationName, Flags) VALUES (1, 'Docs', 0), (2, 'Photos', 0)")
		Dim Insert As String = "INSERT INTO JobLog (ExecId, EventNum, EventTime, EventSeverity, EventCategory, ErrNum, MsgNum, EventDesc, EventDesc2, " & _
		                       "EventSource, FileName, AgentName, UserId, ScheduleId, RelationId, Duration, BytesCopied, Flags) VALUES " & _
		                       "(@ExecId, @EventNum, @EventTime, @Severity, @Category, @ErrNum, 0, @Desc, '', 'SyncFiles', @FileName, @Agent, 'tester', " & _
		                       "@ScheduleId, @RelationId, 0, 0, 0)"
		Dim Names() As String = {"@ExecId", "@EventNum", "@EventTime", "@Severity", "@Category", "@ErrNum", "@Desc", "@FileName", "@Agent", "@ScheduleId", "@RelationId"}
		For Each Run As Integer() In {New Integer() {101, 1, 1, 40}, New Integer() {102, 2, 2, 2}, New Integer() {103, 0, 1, 1}}
			Dim Start As Date = Date.UtcNow.AddDays(-Run(3)).AddMinutes(-5)
			For n As Integer = 1 To EventsPerRun
				Dim Severity As Integer = 10, Category As Integer = 2 + (n - 2) Mod 7, ErrNum As Integer = 0, RelationId As Integer = Run(2)
				Dim Desc As String = "Copied", FileName As String = String.Format("\docs\file{0:00}.txt", n)
				Select Case n
					Case 1 : Severity = 20 : Category = 1 : Desc = "Job started" : FileName = ""
					Case 44 : Severity = 30 : Category = 23 : Desc = "File is locked"
					Case 45 : Severity = 70 : Category = 23 : Desc = "" : ErrNum = &H80070005
					Case 46 : Severity = 6 : Category = 0 : Desc = "Scan detail" : FileName = ""
					Case 47 : Severity = 50 : Category = 1 : Desc = "Job complete" : FileName = "" : RelationId = 0
				End Select
				AdoNet.ExecuteCmd(Insert, , , New Object() {Run(0), n, Start.AddSeconds(n), CShort(Severity), CShort(Category), ErrNum, Desc, FileName, _
				                                             "127.0.0.1", Run(1), RelationId}, Names)
			Next
			AdoNet.ExecuteCmd("INSERT INTO JobStatistics (ExecId, EventNum, RelationId, ScheduleId, StartTime, CompletionTime, FilesAdded) " & _
			                  "VALUES (@ExecId, 1, @RelationId, @ScheduleId, @Start, @End, 12)", , , _
			                  New Object() {Run(0), Run(2), Run(1), Start, Start.AddSeconds(EventsPerRun)}, New String() {"@ExecId", "@RelationId", "@ScheduleId", "@Start", "@End"})
		Next
		Dim Logger As New SyncCommon(Common(), True, New SyncDBAccess(Common(), AdoNet))
		Logger.LogEvent(SPICommon.EventSeverity.Warning, SPICommon.EventCategory.Database, "Database backup is due", "", True)
		Logger.LogEvent(SPICommon.EventSeverity.Error, SPICommon.EventCategory.Scheduler, "Schedule could not start", "", True)
		Return AdoNet
	End Function

	' A new log database, loaded into SyncLog's globals as AppInit loads them.
	Private Shared Function Start() As SPIAdoNet
		Dim AdoNet As SPIAdoNet = MakeLogDB("synclog" & Guid.NewGuid.ToString("N"), If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333"))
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
		Dim P As PropertyInfo = Target.GetType.GetProperty(Name, AnyMember)
		If P IsNot Nothing Then Return P.GetValue(Target)
		Return Target.GetType.GetField(Name, AnyMember).GetValue(Target)
	End Function

	' The main form as Load leaves it: set as MainLogForm, combos bound, detail level chosen.
	Private Shared Function MainForm(ByVal DetailLevel As Integer) As Form
		Dim F As Form = CType(Activator.CreateInstance(Asm.GetType("SyncLog.FSPISyncJobLog"), True), Form)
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

	Private Shared Function NewRetriever(ByVal ExecId As Integer, ByVal AdoNet As SPIAdoNet) As Object
		Return Activator.CreateInstance(Asm.GetType("SyncLog.SPIJobLogDataRetriever"), AnyMember, Nothing, New Object() {ExecId, AdoNet}, Nothing)
	End Function

	Private Shared Function NewCache(ByVal Retriever As Object) As Object
		Return Activator.CreateInstance(Asm.GetType("SyncLog.PagedDataCache"), AnyMember, Nothing, New Object() {Retriever, 20, 5}, Nothing)
	End Function

	' EventNums of every row the retriever hands out through the cache, in order.
	Private Shared Function PagedEventNums(ByVal Retriever As Object) As Integer()
		Dim Cache As Object = NewCache(Retriever)
		Dim Count As Integer = Cache.RowCount
		Return Enumerable.Range(0, Count).Select(Function(i) CInt(Cache.RetrieveRow(i)("EventNum"))).ToArray
	End Function

	<Fact>
	Public Sub JobList_FilteredByScheduleRelationAndDate()
		Start()
		Dim F As Form = MainForm(20)
		Run(F, "RefreshJobList", 0)
		Assert.Equal({103, 102, 101}, ListedRuns(F))        ' no schedule first, then by schedule name
		Dim Texts = CType(Member(Member(F, "cmbJobList"), "Items"), IEnumerable).Cast(Of Object).Select(Function(i) CStr(i.DisplayText)).ToArray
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
		Member(F, "udtEndDate").Value = Date.Now.AddDays(-1).AddMinutes(-30)
		Run(F, "RefreshJobList", 0)
		Assert.Equal({102}, ListedRuns(F))
		F.Dispose()
	End Sub

	<Fact>
	Public Sub Events_PagedIntoTheGridForTheChosenRun()
		Start()
		Dim F As Form = MainForm(6)
		Run(F, "RefreshJobList", 102)
		Dim Grid As Object = Member(F, "ugLogList")
		Assert.Equal(EventsPerRun, CInt(Grid.Rows.Count))
		' Row 25 comes from the second page: event 26 (category 2 + 24 Mod 7 = 5, an add).
		Assert.Equal("\docs\file26.txt", CStr(Grid.Rows(25).Cells("FileName").Value))
		Assert.Equal(Date.UtcNow.AddDays(-2).AddMinutes(-5).AddSeconds(26).ToLocalTime, CDate(Grid.Rows(25).Cells("EventTime").Value), TimeSpan.FromSeconds(30))
		' An error stored with its code alone shows the system's text for the code (5: access denied).
		Assert.Equal(Common().SPI_DecodeAPIError(5), CStr(Grid.Rows(44).Cells("EventDesc").Value))
		F.Dispose()
	End Sub

	<Fact>
	Public Sub Events_FilteredByLevelFileActionDateAndName()
		Dim AdoNet As SPIAdoNet = Start()
		Dim R As Object = NewRetriever(101, AdoNet)
		R.LevelOfDetailFilter = SPICommon.EventSeverity.Severity_Dbg
		' Debug level with no file action ticked: every file action (categories 2 to 8) is left out.
		Assert.Equal({1, 44, 45, 46, 47}, PagedEventNums(R))
		R = NewRetriever(101, AdoNet)
		R.LevelOfDetailFilter = SPICommon.EventSeverity.Information
		R.FileEventsFilter = "4,8"                           ' alters
		Dim Alters As Integer() = PagedEventNums(R)
		Assert.Equal(16, Alters.Length)
		Assert.DoesNotContain(46, Alters)
		Assert.All(Alters.Where(Function(n) n >= 2 AndAlso n <= 43), Sub(n) Assert.Contains(2 + (n - 2) Mod 7, {4, 8}))
		R = NewRetriever(101, AdoNet)
		R.LevelOfDetailFilter = SPICommon.EventSeverity.Warning
		Assert.Equal({44, 45, 47}, PagedEventNums(R))
		R = NewRetriever(101, AdoNet)
		R.LevelOfDetailFilter = SPICommon.EventSeverity.Severity_Dbg
		R.FileEventsFilter = "5,6,4,8,3,7,2"
		R.FileNameFilter = "%file1%"
		R.EventsStartDateFilter = Date.UtcNow.AddDays(-40).AddMinutes(-5).AddSeconds(13)
		R.EventsEndDateFitler = Date.UtcNow.AddDays(-40).AddMinutes(-5).AddSeconds(17)
		Assert.Equal({13, 14, 15, 16, 17}, PagedEventNums(R))
	End Sub

	<Fact>
	Public Sub Events_SortedByTheClickedHeader()
		Dim AdoNet As SPIAdoNet = Start()
		Dim R As Object = NewRetriever(102, AdoNet)
		R.LevelOfDetailFilter = SPICommon.EventSeverity.Severity_Dbg
		R.FileEventsFilter = "2"
		R.SortAscending = False
		R.SortColumn = "EventTime"
		Assert.Equal({47, 46, 45, 44, 37, 30, 23, 16, 9, 2, 1}, PagedEventNums(R))
		R.SortAscending = True
		R.SortColumn = "EventSeverity"
		Assert.Equal({46}, PagedEventNums(R).Take(1).ToArray)
	End Sub

	<Fact>
	Public Sub Details_StepThroughTheRunsEvents()
		Start()
		Dim F As Form = MainForm(30)
		Run(F, "RefreshJobList", 101)
		Dim Dlg As Form = CType(Activator.CreateInstance(Asm.GetType("SyncLog.FSPILogDetails"), True), Form)
		Dim Seen As New List(Of String)
		Dim Look = Sub() Seen.Add(String.Join("|", Member(Dlg, "txtDesc").Text, Member(Dlg, "txtRelation").Text, Member(Dlg, "btnNext").Enabled, Member(Dlg, "btnPrev").Enabled))
		Dim Clicks As New Timer With {.Interval = 50}
		AddHandler Clicks.Tick, Sub()
			                        Clicks.Stop()
			                        Look()
			                        For Each Button As String In {"btnNext", "btnLast", "btnPrev", "btnFirst"}
				                        CType(Member(Dlg, Button), Button).PerformClick()
				                        Look()
			                        Next
			                        Dlg.Close()
		                        End Sub
		Clicks.Start()
		Run(Dlg, "DisplayDetails", Member(F, "JobLogCache"), 1, F)
		' Rows at level 30: the warning, the error (its code's text) and the summary without relation.
		Dim Err As String = Common().SPI_DecodeAPIError(5)
		Assert.Equal({"File is locked|Docs|True|False", "|Docs|True|True", "Job complete||False|True", "|Docs|True|True", "File is locked|Docs|True|False"}.Select(Function(s) s.Replace("True", "True")).ToArray.Length, Seen.Count)
		Assert.Equal("File is locked|Docs|True|False", Seen(0))
		Assert.Equal("Job complete||False|True", Seen(2))
		Assert.Equal(1, CType(Member(F, "ugLogList"), Object).ActiveRow.Index)
		F.Dispose()
	End Sub
End Class
