Imports System.Data
Imports System.IO
Imports SPICommonLib
Imports SPIDBLib
Imports SyncCommonLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' SyncCommonLib: the desktop's reset of stale busy marks (against the SQL Server stand-in at
''' 127.0.0.1, port SPI_SQL_PORT, default 14333) and the starting of the suite's programs.
''' </summary>
Public Class SyncCommonTests

	''' <summary>
	''' SPICommon shared by most tests here; the options test builds its own with a unique product
	''' name so that its options folder is its own.
	''' </summary>
	Private Shared ReadOnly cSPI As New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.EvriNor)

	' A new database with the desktop's tables, opened.
	Private Shared Function NewDB() As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(cSPI)
		' The database name carries a new GUID, so each call gets an empty database of its own and
		' tests do not see one another's rows.
		AdoNet.SaveConnectionInfo("", "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333"), "synccommon" & Guid.NewGuid.ToString("N"))
		Dim Schema As New DBTables
		' Only these five tables are created from the schema;
		' GetSQL_LogDeletesRemoveOnlyTheChosenEntries adds JobLog and JobStatistics itself.
		For Each Table As DataTable In {Schema.RelationRoots, Schema.Schedules, Schema.AgentLogons, Schema.SPI_Control, Schema.MonitorIntervals}
			AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Table, False))
		Next
		Return AdoNet
	End Function

	' The id of a process that has ended.
	Private Shared Function EndedProcessId() As Integer
		' /bin/true exits at once, so after WaitForExit the returned Id belongs to a process that
		' is no longer running, which the reset tests use as a job that is gone.
		Dim Ended As Process = Process.Start(New ProcessStartInfo("/bin/true") With {.UseShellExecute = False})
		Ended.WaitForExit()
		Return Ended.Id
	End Function

	''' <summary>
	''' Four busy relations cover the cases: an ended process on this machine, the test's own
	''' running process on this machine, and two on another machine whose AgentLogons rows (ExecId
	''' 73 and 74) differ only in having a Logoff.
	''' </summary>
	<Fact>
	Public Sub RelationResetBusy_ClearsOnlyRelationsWhoseJobIsGone()
		Dim AdoNet As SPIAdoNet = NewDB()
		Dim Here As String = cSPI.SPI_GetComputerName
		Dim Busy As String = "INSERT INTO RelationRoots (RelationId, RelationName, Flags, BusyScheduleId, BusyExecId, BusyProcessId, BusyMachine, BusyAgentId) " & _
		                     "VALUES (@Id, 'R', 0, 5, @ExecId, @Pid, @Machine, '')"
		Dim Names() As String = {"@Id", "@ExecId", "@Pid", "@Machine"}
		AdoNet.ExecuteCmd(Busy, , , New Object() {1, 71, EndedProcessId(), Here}, Names)                  ' here, process gone
		AdoNet.ExecuteCmd(Busy, , , New Object() {2, 72, Process.GetCurrentProcess.Id, Here}, Names)     ' here, process running
		AdoNet.ExecuteCmd(Busy, , , New Object() {3, 73, 4242, "OTHERHOST"}, Names)                      ' elsewhere, logon open
		AdoNet.ExecuteCmd(Busy, , , New Object() {4, 74, 4242, "OTHERHOST"}, Names)                      ' elsewhere, logged off
		Dim Logon As String = "INSERT INTO AgentLogons (AgentPgmID, Computer, Logon, Logoff, Flags, ExecId, AgentGUID, AgentIPAddr, AgentPort) " & _
		                      "VALUES (12, 'OTHERHOST', @On, @Off, 0, @ExecId, @Guid, '127.0.0.1', 0)"
		Names = {"@On", "@Off", "@ExecId", "@Guid"}
		' Relation 3's logon keeps a DBNull Logoff and relation 4's has one, and the expected
		' results reset relation 4 but not relation 3.
		AdoNet.ExecuteCmd(Logon, , , New Object() {Date.UtcNow, DBNull.Value, 73, "a"}, Names)
		AdoNet.ExecuteCmd(Logon, , , New Object() {Date.UtcNow, Date.UtcNow, 74, "b"}, Names)

		Dim Access As New SyncDBAccess(cSPI, AdoNet)
		Access.DataAdapterFill(Access.Tables.RelationRoots)
		Dim SyncBusy As New SPISyncBusy(New SyncCommon(cSPI, True, Access))
		Dim Refresh As Boolean
		' Rows are ordered by RelationId so the results line up with relations 1 to 4; ToArray
		' runs every RelationResetBusy call before the asserts read Refresh.
		Dim Reset = Access.Tables.RelationRoots.Rows.Cast(Of DBTables.RelationRootsRow).OrderBy(Function(R) R.RelationId) _
		            .Select(Function(R) SyncBusy.RelationResetBusy(R, Refresh)).ToArray
		Assert.Equal({True, False, False, True}, Reset)
		' Refresh is still False after all four calls, since each reset found the database holding
		' what was loaded.
		Assert.False(Refresh)
		Dim Row1 As DBTables.RelationRootsRow = Access.Tables.RelationRoots.FindByRelationId(1)
		Assert.Equal(0, Row1.BusyScheduleId)
		' The loaded row is cleared as well and left Unchanged, so a later DataAdapter update has
		' nothing to write for it.
		Assert.Equal(DataRowState.Unchanged, Row1.RowState)

		Dim Stored As DataTable = Nothing
		AdoNet.FillDataTable("SELECT RelationId, BusyScheduleId, BusyExecId, BusyMachine FROM RelationRoots ORDER BY RelationId", Stored)
		' Relations 1 and 4 are cleared to 0 in the database, while relations 2 and 3 keep
		' BusyScheduleId 5 and BusyExecId 72 and 73.
		Assert.Equal({0, 5, 5, 0}, Stored.Rows.Cast(Of DataRow).Select(Function(R) CInt(R("BusyScheduleId"))).ToArray)
		Assert.Equal({0, 72, 73, 0}, Stored.Rows.Cast(Of DataRow).Select(Function(R) CInt(R("BusyExecId"))).ToArray)

		' A row that the database no longer holds as loaded is left alone, and the tree is to be reloaded.
		AdoNet.ExecuteCmd("UPDATE RelationRoots SET BusyExecId = 99 WHERE RelationId = 4")
		' The loaded row is put back to the busy values 5 and 74 it held before the first reset,
		' so only the stored BusyExecId of 99 disagrees with it.
		Access.Tables.RelationRoots.FindByRelationId(4).BusyScheduleId = 5
		Access.Tables.RelationRoots.FindByRelationId(4).BusyExecId = 74
		Assert.False(SyncBusy.RelationResetBusy(Access.Tables.RelationRoots.FindByRelationId(4), Refresh))
		Assert.True(Refresh)
		AdoNet.Dispose()
	End Sub

	''' <summary>
	''' Schedule 7 is busy ('B') with an ended process on this machine, and relation 1 is held by it
	''' with the same ExecId 81; the reset must set the schedule to 'W' and free the relation.
	''' </summary>
	<Fact>
	Public Sub ScheduleResetBusy_SetsAStaleScheduleWaitingAndFreesItsRelations()
		Dim AdoNet As SPIAdoNet = NewDB()
		AdoNet.ExecuteCmd("INSERT INTO Schedules (ScheduleId, ScheduleName, Status, ExecId, BusyProcessId, BusyMachine) VALUES (7, 'S', 'B', 81, @Pid, @Machine)", _
		                  , , New Object() {EndedProcessId(), cSPI.SPI_GetComputerName}, New String() {"@Pid", "@Machine"})
		AdoNet.ExecuteCmd("INSERT INTO RelationRoots (RelationId, RelationName, Flags, BusyScheduleId, BusyExecId, BusyProcessId, BusyMachine) VALUES (1, 'R', 0, 7, 81, 0, '')")
		Dim Access As New SyncDBAccess(cSPI, AdoNet)
		Access.DataAdapterFill(Access.Tables.Schedules)
		Dim Refresh As Boolean
		Assert.True(New SPISyncBusy(New SyncCommon(cSPI, True, Access)).ScheduleResetBusy(Access.Tables.Schedules.FindByScheduleId(7), False, Refresh))
		' Refresh comes back True after this reset, unlike the relation resets in the test above.
		Assert.True(Refresh)
		Dim Status As Object = Nothing, RelationBusy As Object = Nothing
		AdoNet.ExecuteCmd("SELECT Status FROM Schedules WHERE ScheduleId = 7", , , , , Status, True)
		AdoNet.ExecuteCmd("SELECT BusyScheduleId FROM RelationRoots WHERE RelationId = 1", , , , , RelationBusy, True)
		Assert.Equal("W", CStr(Status))
		Assert.Equal(0, CInt(RelationBusy))
		AdoNet.Dispose()
	End Sub

	' A monitor's window runs past midnight when its EndTime is beyond 86400: the window of yesterday's weekday is
	' still open today, closes at its end, and the monitor's next run is that window's opening next week.
	<Fact>
	Public Sub MonitorWindow_RunsPastMidnightIntoTheNextDay()
		Dim AdoNet As SPIAdoNet = NewDB()
		Dim Yesterday As Date = Date.Today.AddDays(-1)
		' Weekday numbers Sunday as 1 through Saturday as 7, so Days has a '1' only at yesterday's
		' position; for a Tuesday yesterday it is "0010000".
		Dim Days As String = String.Concat(Enumerable.Range(1, 7).Select(Function(d) If(d = Weekday(Yesterday), "1", "0")))
		' EndTime counts seconds from the window day's midnight: 86400 carries it into today, then
		' the current time of day plus an hour; at 10:00:00 it is 86400 + 36000 + 3600 = 126000,
		' closing at 11:00 today.
		Dim EndTime As Double = 86400 + Math.Floor(Date.Now.TimeOfDay.TotalSeconds) + 3600
		AdoNet.ExecuteCmd("INSERT INTO MonitorIntervals (ScheduleId, IntervalId, Weekdays, StartTime, EndTime, PriorityId, FilterFileSize, Flags) " & _
		                  "VALUES (7, 1, @Days, 0, @EndTime, 0, 0, 0)", , , New Object() {Days, EndTime}, New String() {"@Days", "@EndTime"})
		Dim Access As New SyncDBAccess(cSPI, AdoNet)
		Dim Common As New SyncCommon(cSPI, False, Access)
		Dim Monitor As DBTables.SchedulesRow = Access.Tables.Schedules.NewSchedulesRow
		Monitor.ScheduleId = 7
		Monitor.ScheduleName = "M"
		Monitor.ScheduleType = 1
		Monitor.Status = "W"
		Monitor.NextExecution = Date.Now
		Access.Tables.Schedules.AddSchedulesRow(Monitor)
		' While the window is open its end is yesterday plus EndTime; asked at that very instant,
		' MonitorWindowEnd gives Date.MinValue, so the window counts as closed at its end.
		Assert.Equal(Yesterday.AddSeconds(EndTime), Common.MonitorWindowEnd(Monitor, Date.Now))
		Assert.Equal(Date.MinValue, Common.MonitorWindowEnd(Monitor, Yesterday.AddSeconds(EndTime)))
		Assert.True(Common.Reschedule(Nothing, Nothing, Nothing, Monitor))
		' With StartTime 0, the next opening of the only window is yesterday's midnight a week on.
		Assert.Equal(Yesterday.AddDays(7), Monitor.NextExecution)
		AdoNet.Dispose()
	End Sub

	<Fact>
	Public Sub GetSQL_LogDeletesRemoveOnlyTheChosenEntries()
		Dim AdoNet As SPIAdoNet = NewDB()
		Dim Schema As New DBTables
		AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Schema.JobLog, False))
		AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Schema.JobStatistics, False))
		' Old is 40 days back, past the 30-day cutoff set below; ExecId 8 is dated now, so no
		' date-based delete reaches it.
		Dim Old As Date = Date.UtcNow.AddDays(-40)
		' ExecId, ScheduleId (0 = started without a schedule), severity, age
		For Each Entry As Object() In {New Object() {5, 1, 10, Old}, New Object() {5, 1, 70, Old}, New Object() {6, 1, 10, Old},
		                               New Object() {7, 0, 10, Old}, New Object() {8, 2, 10, Date.UtcNow}}
			AdoNet.ExecuteCmd("INSERT INTO JobLog (ExecId, EventNum, EventTime, EventSeverity, EventCategory, ScheduleId, RelationId) VALUES (@E, 1, @T, @S, 0, @Sched, 0)",
			                  , , New Object() {Entry(0), Entry(3), Entry(2), Entry(1)}, New String() {"@E", "@T", "@S", "@Sched"})
		Next
		AdoNet.ExecuteCmd("INSERT INTO JobStatistics (ExecId, EventNum, RelationId, ScheduleId, StartTime) VALUES (5, 1, 0, 1, @T)", , , New Object() {Old}, New String() {"@T"})
		Dim Common As New SyncCommon(cSPI, True, New SyncDBAccess(cSPI, AdoNet))
		Dim Cutoff As Date = Date.UtcNow.AddDays(-30)

		' The log viewer's deletes: one run below a level, then older entries of scheduled runs, then old statistics.
		AdoNet.ExecuteCmd(Common.GetSQL(SyncCommon.EvriNorSQL.DeleteLogByExecId, False, New Object() {6, 20}), , , , , , False)
		' Old entries below severity 70 of scheduled runs go: ExecId 5's severity 10 is removed,
		' 5:70 stays, and ExecId 7 stays because its ScheduleId is 0.
		AdoNet.ExecuteCmd(Common.GetSQL(SyncCommon.EvriNorSQL.DeleteLogBeforeDateExclude, False, New Object() {Cutoff, 70}), , , , , , False)
		' The only JobStatistics row is dated 40 days back, so the COUNT(*) below reads 0.
		AdoNet.ExecuteCmd(Common.GetSQL(SyncCommon.EvriNorSQL.DeleteExecBeforeDate, False, New Object() {Cutoff}), , , , , , False)
		Dim Left As DataTable = Nothing
		AdoNet.FillDataTable("SELECT ExecId, EventSeverity FROM JobLog ORDER BY ExecId", Left)
		Assert.Equal({"5:70", "7:10", "8:10"}, Left.Rows.Cast(Of DataRow).Select(Function(R) R("ExecId") & ":" & R("EventSeverity")).ToArray)
		Dim Stats As Object = Nothing
		AdoNet.ExecuteCmd("SELECT COUNT(*) FROM JobStatistics", , , , , Stats, True)
		Assert.Equal(0, CInt(Stats))

		' The same statement with parameter names is the text of a stored procedure.
		Assert.Equal("DELETE FROM JobLog WHERE ExecId = @paramExecId AND EventSeverity < @paramEventSeverity",
		             Common.GetSQL(SyncCommon.EvriNorSQL.SQL_OPER_DELETEFILTERBY_EVENT, True, New Object() {"@paramExecId", "@paramEventSeverity"}, AdoNet))
		AdoNet.Dispose()
	End Sub

	<Fact>
	Public Sub SyncOptionsSet_KeepsTheOptionsForTheNextProgramAndTheOtherSettings()
		' A product name with a fresh GUID gives the test its own folder under SharedDataFolder,
		' which it deletes at the end.
		Dim Product As New SPICommon("SyncCommonTest" & Guid.NewGuid.ToString("N"), SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.EvriNor)
		Dim Folder As String = Path.Combine(Product.SharedDataFolder, "BravaDor", Product.ProductName)
		' The options file as SyncCmd keeps it, with a licence counter in row 0.
		Dim Kept As New DataTable("Options")
		Kept.Columns.Add("ProductId", GetType(Integer))
		Kept.Columns.Add("Register7", GetType(Integer))
		Kept.PrimaryKey = New DataColumn() {Kept.Columns("ProductId")}
		' This row (ProductId 0, Register7 123456) is not one of SyncCommon's options; the Find(0)
		' at the end checks that SyncOptionsSet kept it in the file.
		Kept.Rows.Add(0, 123456)
		Directory.CreateDirectory(Folder)
		' WriteSchema stores the column types and the primary key, so the table read back later
		' can be searched with Rows.Find(0).
		Kept.WriteXml(Path.Combine(Folder, "Options.xml"), XmlWriteMode.WriteSchema)

		Dim Desktop As New SyncCommon(Product, True)
		Desktop.SyncOptionsGet()
		Desktop.optSmallButtons = True
		Desktop.optConfirmDelete = False
		Desktop.OptUITraceFolder = "/tmp/ui trace"
		Desktop.SyncOptionsSet()
		Dim NextProgram As New SyncCommon(Product, True)
		NextProgram.SyncOptionsGet()
		Assert.True(NextProgram.optSmallButtons)
		Assert.False(NextProgram.optConfirmDelete)
		' optConfirmCancel is not set in this test, yet it reads True after the round trip.
		Assert.True(NextProgram.optConfirmCancel)
		Assert.Equal("/tmp/ui trace", NextProgram.OptUITraceFolder)
		Dim Read As New DataTable
		Read.ReadXml(Path.Combine(Folder, "Options.xml"))
		Assert.Equal(123456, CInt(Read.Rows.Find(0)("Register7")))
		Directory.Delete(Folder, True)
	End Sub

	<Fact>
	Public Sub AsyncShell_StartsTheQuotedProgramWithItsSwitches()
		' A stand-in for a program of the suite: it writes the switches it was given.
		Dim Folder As String = Path.Combine(Path.GetTempPath, "sync common " & Guid.NewGuid.ToString("N"))
		Directory.CreateDirectory(Folder)
		Dim Program As String = Path.Combine(Folder, "SyncLog.exe")
		Dim Output As String = Path.Combine(Folder, "switches.txt")
		' The script writes each argument it gets on its own line, showing how AsyncShell split
		' and unquoted the command; the folder name holds a space to test a program path with
		' spaces.
		File.WriteAllText(Program, "#!/bin/sh" & vbLf & "for a in ""$@""; do echo ""$a""; done > '" & Output & "'" & vbLf)
		Process.Start("chmod", "+x """ & Program & """").WaitForExit()

		Dim Common As New SyncCommon(cSPI, True)
		' The quoted path is taken whole as the program, and /D"Sync DB" arrives as the single
		' argument /DSync DB with its quotes removed.
		Dim Started As Process = Common.AsyncShell("""" & Program & """ /X5 /D""Sync DB"" /I""127.0.0.1,14333""")
		Assert.NotNull(Started)
		Assert.True(Started.WaitForExit(10000))
		Assert.Equal({"/X5", "/DSync DB", "/I127.0.0.1,14333"}, File.ReadAllLines(Output))
		' Without quotes the program ends at ".exe".
		Assert.True(Common.AsyncShell(Program & " /X0").WaitForExit(10000))
		' The same file gets only /X0, so the spaces in the unquoted path did not split the
		' program name into extra arguments.
		Assert.Equal({"/X0"}, File.ReadAllLines(Output))
		Directory.Delete(Folder, True)
	End Sub

End Class
