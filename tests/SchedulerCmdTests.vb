Imports System.Collections.Concurrent
Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports SyncAsyncMsgsLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports Xunit

' The scheduler service (018) under mono-service against the SQL Server stand-in (port SPI_SQL_PORT), with the
' schedules its first scans meet; its missed-run option is "run if at most 30 minutes late".
Public Class SchedulerFixture
	Implements IDisposable
	''' <summary>
	''' Programs, stubs and the copies RegisteredService runs all come from bin, two levels above
	''' the test assembly's folder.
	''' </summary>
	Public Shared ReadOnly Bin As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(SchedulerFixture).Assembly.Location), "..", "..", "bin"))
	''' <summary>
	''' Host and port are joined with a comma, SQL Server's form for a port; 14333 is used when the
	''' variable is unset.
	''' </summary>
	Public ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")
	Public ReadOnly DBName As String = SyncUtilTests.NewConfigDB("sched")
	''' <summary>
	''' A unique temp folder per fixture; it holds the scheduler's lock file and the mail folder,
	''' and is passed to the scheduler and SyncCmd as /P.
	''' </summary>
	Public ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "sched" & Guid.NewGuid.ToString("N"))).FullName
	''' <summary>
	''' StartedRow accepts a LastStarted only from one second before this instant onward, so any
	''' start stamped before this fixture does not count.
	''' </summary>
	Public ReadOnly Began As Date = Date.UtcNow
	Public ReadOnly MonitorOpens As Date
	Private ReadOnly Sink As Process

	Public Sub New()
		Dim cSPI As SPICommon = NewSPI(SPICommon.AgentPgmIDs.EvriNor)
		Dim AdoNet As SPIAdoNet = Open(cSPI)
		Dim Access As New SyncDBAccess(cSPI, AdoNet)
		AdoNet.ControlValueSet("RunMissedJobs", 2)
		AdoNet.ControlValueSet("RunMissedJobsMax", 30)
		' The mail sink listens on this port, and the SmtpProfiles row below points the scheduler
		' at it.
		Dim SmtpPort As Integer = FreePort()
		' The stub writes each mail it receives under Folder/mail, where the missed-run test reads
		' it; Sink is kept so Dispose can kill it.
		Sink = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" {1} ""{2}""", Path.Combine(Bin, "..", "stubs", "smtpsink", "smtpsink.py"),
		                                                                   SmtpPort, Path.Combine(Folder, "mail"))) With {.UseShellExecute = False})
		Fill(Access, "SmtpProfiles", "ProfileId", "Local", "SmtpAddress", "127.0.0.1", "SmtpPort", SmtpPort, "SenderName", "Scheduler",
		     "SenderAddress", "sched@example.com", "ReplyAddress", "sched@example.com")
		' This alert's name is what the LateBeyond schedule gives as AlertUserId, tying its
		' missed-run alert to this address and the Local profile.
		Fill(Access, "AlertData", "AlertName", "Ops", "AlertAddress", "ops@example.com", "AlertProfile", "Local")
		' Local time, because the tests compare NextExecution with Date.Now; Began and LastStarted
		' are UTC instead.
		Dim Now As Date = Date.Now
		' Each row is id, name, status, NextExecution: Due comes 8 s ahead so only the timed scan
		' can start it, LateWithin is 10 minutes late (inside 30), LateBeyond 2 hours late, Held
		' is overdue but has status H, Interrupted (R) is a day off yet expected to start, and
		' Asked, Refused and CmdStart are a day off so only requests start them.
		Dim Rows()() As Object = {New Object() {1, "Due", "W", Now.AddSeconds(8)}, New Object() {2, "Future", "W", Now.AddDays(1)},
		                          New Object() {3, "Held", "H", Now.AddSeconds(-10)}, New Object() {4, "Interrupted", "R", Now.AddDays(1)},
		                          New Object() {5, "LateWithin", "W", Now.AddMinutes(-10)}, New Object() {6, "LateBeyond", "W", Now.AddHours(-2)},
		                          New Object() {7, "Asked", "W", Now.AddDays(1)}, New Object() {8, "Refused", "W", Now.AddDays(1)}, New Object() {9, "CmdStart", "W", Now.AddDays(1)}}
		For Each s As Object() In Rows
			' Only LateBeyond gets the AlertOnMissed flag and an alert recipient, so at most one
			' mail is expected.
			Fill(Access, "Schedules", "ScheduleId", s(0), "ScheduleName", s(1), "ScheduleType", 0, "Status", s(2), "DesktopFolderId", 0, "SchedInterval", 1, "SchedServer", "",
			     "NextExecution", s(3), "RunTime", 0.0, "ExecId", 0, "Flags", If(s(1) = "LateBeyond", CInt(SyncCommonLib.SyncCommon.SchedulesFlags.AlertOnMissed), 0),
			     "AlertUserId", If(s(1) = "LateBeyond", "Ops", ""))
		Next
		' Monitors, both long due: MonOpen's window (every day, to the end of the next) is open, MonClosed's opens in two hours.
		Dim Opens As Double = Math.Floor(Now.AddHours(2).TimeOfDay.TotalSeconds)
		' Opens is the whole seconds past midnight of the moment two hours on, and MonitorOpens
		' that day's date plus Opens: at 22:30:15.7, Opens is 1815 and MonitorOpens is 00:30:15
		' the next day.
		MonitorOpens = Now.AddHours(2).Date.AddSeconds(Opens)
		' Each entry is id, name, window start and end in seconds: MonOpen covers 0 to 172799 (two
		' days less a second), MonClosed only the minute from Opens.
		For Each m As Object() In New Object()() {New Object() {10, "MonOpen", 0.0, 172799.0}, New Object() {11, "MonClosed", Opens, Opens + 60}}
			' ScheduleType 1 here against 0 above; NextExecution two hours back makes both long
			' due.
			Fill(Access, "Schedules", "ScheduleId", m(0), "ScheduleName", m(1), "ScheduleType", 1, "Status", "W", "DesktopFolderId", 0, "SchedInterval", 1, "SchedServer", "",
			     "NextExecution", Now.AddHours(-2), "ExecId", 0, "Flags", 0, "AlertUserId", "")
			' Weekdays "1111111" puts the window on all seven days.
			Fill(Access, "MonitorIntervals", "ScheduleId", m(0), "IntervalId", 1, "Weekdays", "1111111", "StartTime", m(2), "EndTime", m(3), "PriorityId", 0,
			     "FilterFileSize", 0D, "Flags", 0)
		Next
		' Everyone may run Asked and CmdStart, and only read Refused.
		Dim Security As New SyncObjSecurityLib.SyncObjSecurity(cSPI, Nothing)
		' Each pair is schedule id and permission bits; the rows get SecurityIds 107, 108 and 109.
		For Each g As Integer() In New Integer()() {New Integer() {7, SecurityPermissionBits.SecurityGranted_FileOrFolderExec},
		                                            New Integer() {8, SecurityPermissionBits.SecurityGranted_ReadData}, New Integer() {9, SecurityPermissionBits.SecurityGranted_FileOrFolderExec}}
			Dim Row As DataRow = Fill(Access, "Security", "SecurityId", 100 + g(0), "DesktopFolderId", 0, "ScheduleId", g(0), "RelationId", 0,
			                          "GroupName", "Everyone", "Permissions", g(1), "Flags", 0, "SID", "")
			' The SID is set only after Fill has saved the other columns, since EncryptSID is
			' given the filled row, and the row is then saved again with it; S-1-1-0 is the
			' well-known Everyone SID.
			Row("SID") = Security.EncryptSID("S-1-1-0", Row)
			Access.DataAdapterUpdate(Access.Tables.Security)
		Next
		AdoNet.Dispose()
		' mono-service runs SyncScheduler.exe with Bin as its directory and writes the service's
		' process id to the lock file that Dispose reads; once it returns, readiness is polled
		' below.
		Process.Start(New ProcessStartInfo("mono-service", String.Format("-d:""{0}"" -l:""{1}"" SyncScheduler.exe /I{2} /D{3} /T /P""{4}""",
		                                                                 Bin, Path.Combine(Folder, "sched.lock"), Server, DBName, Folder)) With {.UseShellExecute = False}).WaitForExit()
		' Up to 60 s for the scheduler's AgentLogons row, which SchedPeer reads to find the
		' scheduler's address and GUID.
		Dim Until As Date = Date.UtcNow.AddSeconds(60)
		Do While Scheduler() Is Nothing AndAlso Date.UtcNow < Until
			Threading.Thread.Sleep(500)
		Loop
		Assert.NotNull(Scheduler())
	End Sub

	Public Shared Function FreePort() As Integer
		' Port 0 lets the system choose a free port; it is released again on Stop so the sink can
		' bind it.
		Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
		Probe.Start()
		FreePort = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
		Probe.Stop()
	End Function

	Public Shared Function NewSPI(ByVal PgmId As SPICommon.AgentPgmIDs) As SPICommon
		Return New SPICommon("EvriNor", SPICommon.ProductIds.cNone, "1.0", "1.0", False, PgmId)
	End Function

	Public Function DBGuid() As Guid
		Dim AdoNet As SPIAdoNet = Open(NewSPI(SPICommon.AgentPgmIDs.cNone))
		' The database's own GUID from its control values; the AlterObject test puts it in the
		' record it sends.
		DBGuid = New Guid(CStr(AdoNet.ControlValueGet("DatabaseGUID", "")))
		AdoNet.Dispose()
	End Function

	Public Function Open(ByVal cSPI As SPICommon, Optional ByVal DB As String = Nothing) As SPIAdoNet
		Open = New SPIAdoNet(cSPI)
		' A given DB overrides the fixture's database.
		Open.SaveConnectionInfo("", Server, If(DB, DBName))
		' OpenDatabase must return 0, so a failed connection stops the caller right here.
		Assert.Equal(0, Open.OpenDatabase("", False, True))
	End Function

	' Adds a row to Table and saves it; Values are name, value pairs.
	Public Shared Function Fill(ByVal Access As SyncDBAccess, ByVal Table As String, ByVal ParamArray Values() As Object) As DataRow
		Dim T As DataTable = Access.Tables.Tables(Table)
		' The table's adapter is set up before the row is made and saved.
		Access.DataAdapterInit(T)
		Dim Row As DataRow = T.NewRow
		' Values alternate column name and value: ("AlertName", "Ops", "AlertAddress", …) sets
		' AlertName to Ops and so on.
		For i As Integer = 0 To Values.Length - 1 Step 2
			Row(CStr(Values(i))) = Values(i + 1)
		Next
		T.Rows.Add(Row)
		' The row is saved at once, so everything is in the database before the scheduler starts.
		Access.DataAdapterUpdate(T)
		Return Row
	End Function

	' The schedule's row as the database (DB, else the fixture's) holds it now.
	Public Function Schedule(ByVal Id As Integer, Optional ByVal DB As String = Nothing) As DataRow
		Dim AdoNet As SPIAdoNet = Open(NewSPI(SPICommon.AgentPgmIDs.cNone), DB)
		Dim T As New DataTable
		' The value array and the name array are paired by position, binding Id to @Id.
		AdoNet.FillDataTable("SELECT * FROM Schedules WHERE ScheduleId = @Id", Nothing, CommandType.Text, 600, {Id}, {"@Id"}, False, T)
		AdoNet.Dispose()
		' Rows(0) throws when no schedule has this id.
		Return T.Rows(0)
	End Function

	' The scheduler's row in AgentLogons (of DB, else the fixture's database), Nothing while it has none.
	Public Function Scheduler(Optional ByVal DB As String = Nothing) As DataRow
		Dim AdoNet As SPIAdoNet = Open(NewSPI(SPICommon.AgentPgmIDs.cNone), DB)
		Dim T As New DataTable
		AdoNet.FillDataTable("SELECT * FROM AgentLogons WHERE AgentPgmID = @Pgm", Nothing, CommandType.Text, 600, {3}, {"@Pgm"}, False, T)
		AdoNet.Dispose()
		' Nothing when no row exists yet, so callers can poll until the scheduler logs on.
		Return If(T.Rows.Count = 0, Nothing, T.Rows(0))
	End Function

	Public Sub Dispose() Implements IDisposable.Dispose
		Dim Lock As String = Path.Combine(Folder, "sched.lock")
		' The lock file holds the service's process id; kill sends it the default termination
		' signal.
		If File.Exists(Lock) Then Process.Start("kill", File.ReadAllText(Lock).Trim).WaitForExit()
		If Not Sink.HasExited Then Sink.Kill()
	End Sub
End Class

' A service of the suite registered here as README says: <ServiceName>.cmdline beside the programs (Folder) holds
' its command line, and it runs under mono-service with the lock file <ServiceName>.lock in the temp folder.
' Dispose ends it and takes the registration away.
Public Class RegisteredService
	Implements IDisposable
	''' <summary>
	''' The command-line file and the lock file are both named after the service, so two services
	''' need different names.
	''' </summary>
	Private ReadOnly Folder As String, CmdLine As String, Lock As String

	Public Sub New(ByVal Folder As String, ByVal Name As String, ByVal Line As String)
		Me.Folder = Folder
		CmdLine = Path.Combine(Folder, Name & ".cmdline")
		Lock = Path.Combine(Path.GetTempPath, Name & ".lock")
		' The registration exists from construction on; Dispose deletes it.
		File.WriteAllText(CmdLine, Line)
	End Sub

	' The service's process named in the lock file, 0 while there is none.
	Public Function Pid() As Integer
		Dim Id As Integer
		' TryParse leaves 0 on an empty or partly written file, which reads as not up yet.
		If File.Exists(Lock) Then Integer.TryParse(File.ReadAllText(Lock).Trim, Id)
		Return Id
	End Function

	' Started as README starts it, with Port as the agent port; returns once its process is up.
	Public Sub Run(Optional ByVal Port As Integer = 0)
		' The command line is read back from the .cmdline file, with Folder as the service's
		' directory.
		Dim Start As New ProcessStartInfo("mono-service", String.Format("-d:""{0}"" -l:""{1}"" {2}", Folder, Lock, File.ReadAllText(CmdLine))) With {.UseShellExecute = False}
		' SPI_AGENT_PORT is set only for a positive Port.
		If Port > 0 Then Start.EnvironmentVariables("SPI_AGENT_PORT") = CStr(Port)
		Process.Start(Start).WaitForExit()
		' Polls up to 300 times 100 ms, 30 s in all; on timeout it returns without error, and
		' callers that care check Pid themselves.
		For i As Integer = 1 To 300
			If Pid() <> 0 Then Exit Sub
			Threading.Thread.Sleep(100)
		Next
	End Sub

	Public Shared Function Ended(ByVal Id As Integer) As Boolean
		Try
			' GetProcessById throws ArgumentException when no process has this id, which counts as
			' ended.
			Return Process.GetProcessById(Id).HasExited
		Catch ex As ArgumentException
			Return True
		End Try
	End Function

	' A service killed before mono-service has set up its signals leaves its lock file behind.
	Public Sub Dispose() Implements IDisposable.Dispose
		File.Delete(CmdLine)
		Dim Id As Integer = Pid()
		' Waits up to 100 times 100 ms for the process to end; with no process id it stops at
		' once.
		If Id <> 0 Then Process.Start("kill", CStr(Id)).WaitForExit()
		For i As Integer = 1 To 100
			If Id = 0 OrElse Ended(Id) Then Exit For
			Threading.Thread.Sleep(100)
		Next
		' Deleted in any case, whether or not the process removed it itself.
		File.Delete(Lock)
	End Sub
End Class

' A program of the suite as the scheduler meets it (SyncCmd, a desktop, a job, an Admin program): its
' messages, and the records it receives.
Public Class SchedPeer
	Implements IDisposable
	''' <summary>
	''' WithEvents lets Msgs_AsyncEventRecord handle Msgs' records.
	''' </summary>
	Public WithEvents Msgs As SyncAsyncMsgs
	''' <summary>
	''' Filled by the event handler as records arrive and emptied by WaitFor on the test's thread.
	''' </summary>
	Public ReadOnly Received As New BlockingCollection(Of Tuple(Of AgentMsg_RecType, Byte()))
	Private ReadOnly AdoNet As SPIAdoNet
	''' <summary>
	''' Every Send addresses the scheduler by this GUID, read from its AgentLogons row.
	''' </summary>
	Private SchedulerGuid As Guid

	Public Sub New(ByVal fx As SchedulerFixture, ByVal PgmId As SPICommon.AgentPgmIDs)
		Dim cSPI As SPICommon = SchedulerFixture.NewSPI(PgmId)
		AdoNet = fx.Open(cSPI)
		Msgs = New SyncAsyncMsgs(cSPI, New SyncCommonLib.SyncCommon(cSPI, True, New SyncDBAccess(cSPI, AdoNet)))
		Dim Row As DataRow = fx.Scheduler()
		SchedulerGuid = New Guid(CStr(Row("AgentGUID")))
		' Connect carries this database's GUID and the user's groups: Everyone only.
		Assert.True(Msgs.ConnectToAgentForStatus(CStr(Row("Computer")), 0, SchedulerGuid, CInt(Row("AgentPort")), CStr(Row("AgentIPAddr")), "Everyone"))
		Threading.Thread.Sleep(500)
	End Sub

	Public Sub Send(ByVal RecType As AgentMsg_RecType, ByVal ParamArray Parts() As Object)
		' Strings go as UTF-16 with a terminating NUL, other parts as their marshalled structure:
		' "Future" becomes 7 × 2 = 14 bytes and "/data/a.doc" 12 × 2 = 24, the lengths the tests
		' put in their records.
		Dim Body() As Byte = Parts.SelectMany(Function(p) If(TypeOf p Is String, Text.Encoding.Unicode.GetBytes(CStr(p) & ChrW(0)), Bytes(p))).ToArray
		' The buffer stays pinned while ASyncMsgSend reads it through the address and is freed
		' after.
		Dim h As GCHandle = GCHandle.Alloc(Body, GCHandleType.Pinned)
		Assert.True(Msgs.ASyncMsgSend(RecType, h.AddrOfPinnedObject, SchedulerGuid, , , , , , , Body.Length))
		h.Free()
	End Sub

	Public Shared Function Bytes(ByVal Rec As Object) As Byte()
		' The buffer is sized from the structure's marshalled layout; StructureToPtr passes False
		' because the buffer is new and holds nothing to release.
		Dim b(Marshal.SizeOf(Rec) - 1) As Byte
		Dim h As GCHandle = GCHandle.Alloc(b, GCHandleType.Pinned)
		Marshal.StructureToPtr(Rec, h.AddrOfPinnedObject, False)
		h.Free()
		Return b
	End Function

	' The body of the next record of RecType; Nothing after 30 s.
	Public Function WaitFor(ByVal RecType As AgentMsg_RecType) As Byte()
		Dim Rec As Tuple(Of AgentMsg_RecType, Byte()) = Nothing
		' Records of other types are taken and dropped; each such record restarts the 30 s wait,
		' so one call can wait longer in all.
		Do While Received.TryTake(Rec, 30000)
			If Rec.Item1 = RecType Then Return Rec.Item2
		Loop
		Return Nothing
	End Function

	Public Shared Function Struct(Of T)(ByVal Body() As Byte) As T
		Dim h As GCHandle = GCHandle.Alloc(Body, GCHandleType.Pinned)
		Struct = CType(Marshal.PtrToStructure(h.AddrOfPinnedObject, GetType(T)), T)
		h.Free()
	End Function

	Private Sub Msgs_AsyncEventRecord(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal BlkPrefix As AgentMsgBlockPrefix,
	                                  ByVal RecPrefix As AgentMsgRecordPrefix, ByVal ptrRec As IntPtr) Handles Msgs.AsyncEventRecord
		' RecLength counts the record prefix, so the body is the remainder: a RecLength equal to
		' the prefix size gives an empty body and no copy.
		Dim Body(RecPrefix.RecLength - Marshal.SizeOf(RecPrefix) - 1) As Byte
		If Body.Length > 0 Then Marshal.Copy(ptrRec, Body, 0, Body.Length)
		Received.Add(Tuple.Create(RecPrefix.RecType, Body))
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' Msgs is disposed before the connection its SyncDBAccess was built on.
		Msgs.Dispose()
		AdoNet.Dispose()
	End Sub
End Class

''' <summary>
''' Tests in one xunit collection do not run in parallel with each other.
''' </summary>
<Collection("ConfigDB")>
Public Class SchedulerCmdTests
	Implements IClassFixture(Of SchedulerFixture)
	Private ReadOnly fx As SchedulerFixture
	''' <summary>
	''' The same program id ShellRecord puts in its record's AgentPgmId.
	''' </summary>
	Private Const JobPgm As SPICommon.AgentPgmIDs = CType(12, SPICommon.AgentPgmIDs)

	Public Sub New(ByVal Fixture As SchedulerFixture)
		fx = Fixture
	End Sub

	' The schedule's row once the scheduler has stamped its start (LastStarted, UTC); Nothing after Seconds.
	Private Function StartedRow(ByVal Id As Integer, Optional ByVal Seconds As Integer = 60) As DataRow
		Dim Until As Date = Date.UtcNow.AddSeconds(Seconds)
		Do
			Dim Row As DataRow = fx.Schedule(Id)
			' LastStarted is UTC like Began; the one second of slack admits a start stamped just
			' as the fixture began.
			If Not Row.IsNull("LastStarted") AndAlso CDate(Row("LastStarted")) >= fx.Began.AddSeconds(-1) Then Return Row
			Threading.Thread.Sleep(500)
		Loop While Date.UtcNow < Until
		Return Nothing
	End Function

	Private Function ShellRecord(ByVal Name As String) As Object()
		Dim Operands As String = String.Format("/C""{0}"" /U""{1}"" /S""{2}""", Environment.MachineName, Environment.UserName, Name)
		' LenCmdOperands is the operands' UTF-16 length without the NUL that Send appends:
		' /C"HOST" /U"u" /S"Asked" has 28 characters and gives 56.
		Return {New AgentMsg_Shell With {.AgentPgmId = 12, .LenCmdOperands = Operands.Length * 2}, Operands}
	End Function

	<Fact>
	Public Sub TimedScan_StartsTheScheduleDueInAFewSecondsByItself()
		' Due comes 8 s after setup and nothing asks for it, so only the scheduler's own scan can
		' start it within the 60 s.
		Dim Row As DataRow = StartedRow(1)
		Assert.NotNull(Row)
		Assert.Equal(Environment.MachineName, CStr(Row("SchedulerUsed")))
	End Sub

	<Fact>
	Public Sub DueTime_StartsWaitingSchedulesWhoseTimeCameAndInterruptedOnes()
		' Interrupted starts though its time is a day off; Future and Held must not, checked
		' briefly as the wait for Interrupted has already passed.
		Assert.NotNull(StartedRow(4))
		Assert.Null(StartedRow(2, 1))
		Assert.Null(StartedRow(3, 1))
	End Sub

	<Fact>
	Public Sub MissedRun_WithinTheLimitRuns_BeyondItIsRescheduledAndMailed()
		Assert.NotNull(StartedRow(5))
		Dim Late As DataRow = fx.Schedule(6)
		' Late was read before this brief check; LateBeyond must stay waiting with NextExecution
		' moved into the future.
		Assert.Null(StartedRow(6, 1))
		Assert.Equal("W", CStr(Late("Status")))
		Assert.True(CDate(Late("NextExecution")) > Date.Now)
		Dim Mail As String = Path.Combine(fx.Folder, "mail")
		' Single requires exactly one mail in the folder, the alert for LateBeyond.
		Assert.Contains("ops@example.com", File.ReadAllText(Directory.GetFiles(Mail).Single))
	End Sub

	' A monitor runs while a window of its MonitorIntervals is open, however long due; outside its windows it is not
	' started but waits for the next to open.
	<Fact>
	Public Sub Monitor_StartsInsideItsWindowAndWaitsOutsideIt()
		Assert.NotNull(StartedRow(10))
		Assert.Null(StartedRow(11, 1))
		' An exact match, so the scheduler must place the next run on the window's start in whole
		' seconds, as MonitorOpens does.
		Assert.Equal(fx.MonitorOpens, CDate(fx.Schedule(11)("NextExecution")))
	End Sub

	<Fact>
	Public Sub Request_FromSyncCmd_StartsTheJobAndIsAnswered()
		Using Cmd As New SchedPeer(fx, SPICommon.AgentPgmIDs.SyncNT)
			Cmd.Send(AgentMsg_RecType.Shell, ShellRecord("Asked"))
			Dim Reply() As Byte = Cmd.WaitFor(AgentMsg_RecType.CmdProcessedStatus)
			Assert.NotNull(Reply)
			' The job starts when the job runner is there.
			Assert.Equal(File.Exists(Path.Combine(SchedulerFixture.Bin, "SyncFiles.exe")), SchedPeer.Struct(Of AgentMsg_CmdProcessed)(Reply).Success)
			Assert.NotNull(StartedRow(7, 1))
		End Using
	End Sub

	<Fact>
	Public Sub Request_WithoutTheRunRight_IsRefused()
		Using Cmd As New SchedPeer(fx, SPICommon.AgentPgmIDs.SyncNT)
			Cmd.Send(AgentMsg_RecType.Shell, ShellRecord("Refused"))
			Dim Reply() As Byte = Cmd.WaitFor(AgentMsg_RecType.CmdProcessedStatus)
			' A schedule with only ReadData for Everyone is refused, and does not start.
			Assert.False(SchedPeer.Struct(Of AgentMsg_CmdProcessed)(Reply).Success)
			Assert.Null(StartedRow(8, 1))
		End Using
	End Sub

	<Fact>
	Public Sub AlterObject_FromAJob_IsForwardedToTheDesktops()
		Using Desktop As New SchedPeer(fx, SPICommon.AgentPgmIDs.EvriNor), Job As New SchedPeer(fx, JobPgm)
			' LenObjName 14 is "Future" with its NUL; ScheduleId 2 is the Future schedule.
			Job.Send(AgentMsg_RecType.recAlterObject, New AgentMsg_PropertyChange With {.DBGuid = fx.DBGuid, .ScheduleId = 2, .LenObjName = 14}, "Future")
			' The record the job sent must reach the desktop peer.
			Dim Forwarded() As Byte = Desktop.WaitFor(AgentMsg_RecType.recAlterObject)
			Assert.Equal(2, SchedPeer.Struct(Of AgentMsg_PropertyChange)(Forwarded).ScheduleId)
		End Using
	End Sub

	<Fact>
	Public Sub CancelJob_FromSyncCmd_ReachesTheJobsRunningHere()
		Using Job As New SchedPeer(fx, JobPgm), Cmd As New SchedPeer(fx, SPICommon.AgentPgmIDs.SyncNT)
			' The job registers itself with ExecId 777; Finally removes it so later tests do not
			' meet it (XStopAll uses 778).
			Job.Msgs.IdentifySelfInDB(777)
			Try
				' CancelJob is sent with no body.
				Cmd.Send(AgentMsg_RecType.CancelJob)
				Assert.Equal(777, SchedPeer.Struct(Of AgentMsg_CancelJob)(Job.WaitFor(AgentMsg_RecType.CancelJob)).ExecId)
				Assert.True(SchedPeer.Struct(Of AgentMsg_CmdProcessed)(Cmd.WaitFor(AgentMsg_RecType.CmdProcessedStatus)).Success)
			Finally
				Job.Msgs.DeleteSelfFromDB()
			End Try
		End Using
	End Sub

	<Fact>
	Public Sub LockStatus_FromAJob_ReachesTheAdminFollowingItsUser()
		Using Admin As New SchedPeer(fx, SPICommon.AgentPgmIDs.Admin)
			' The Admin peer asks to follow the locks of bob; the job connects only afterwards and
			' must still be told.
			Admin.Send(AgentMsg_RecType.recRequestLockStatus, "bob", "")
			Threading.Thread.Sleep(500)
			Using Job As New SchedPeer(fx, JobPgm)
				' The job learns whose locks are followed, and reports one.
				Assert.StartsWith("bob", Text.Encoding.Unicode.GetString(Job.WaitFor(AgentMsg_RecType.recRequestLockStatus)))
				' LenFilePath 24 and LenLockingUserId 8 are the UTF-16 lengths of the two strings
				' with their NULs.
				Job.Send(AgentMsg_RecType.recLockStatus, New AgentMsg_LockStatus With {.LenFilePath = 24, .LenLockingUserId = 8}, "/data/a.doc", "bob")
				Dim Status() As Byte = Admin.WaitFor(AgentMsg_RecType.recLockStatus)
				Assert.Contains("/data/a.doc", Text.Encoding.Unicode.GetString(Status))
			End Using
		End Using
	End Sub

	Private Function SyncCmd(ByVal Operands As String) As Integer
		' SyncCmd.exe runs under mono with the same /I, /D, /T and /P as the fixture's scheduler;
		' its exit code is returned.
		Dim Run As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} /I{2} /D{3} /T /P""{4}""", Path.Combine(SchedulerFixture.Bin, "SyncCmd.exe"),
		                                                                               Operands, fx.Server, fx.DBName, fx.Folder)) With {.UseShellExecute = False})
		Run.WaitForExit()
		Return Run.ExitCode
	End Function

	<Fact>
	Public Sub SyncCmd_XStart_HasTheSchedulerStartTheJob()
		Assert.Equal(0, SyncCmd("/XStart /S""CmdStart"""))
		Assert.NotNull(StartedRow(9, 1))
	End Sub

	' /A starts the services registered here and /B stops them: the scheduler comes up on its own database,
	' logs on there, and its process ends again.
	<Fact>
	Public Sub SyncCmd_AStartsAndBStopsTheSchedulerService()
		Dim DB As String = SyncUtilTests.NewConfigDB("svc")
		' The cmdline points the service at its own new database, so its logon can be told apart
		' from the fixture's scheduler.
		Using Service As New RegisteredService(SchedulerFixture.Bin, "EvriNorScheduler", String.Format("SyncScheduler.exe /I{0} /D{1}", fx.Server, DB))
			SyncCmd("/A")
			' Read as soon as SyncCmd returns, so /A must have started the service by then.
			Dim Pid As Integer = Service.Pid()
			Assert.NotEqual(0, Pid)
			Dim Until As Date = Date.UtcNow.AddSeconds(60)
			Do While fx.Scheduler(DB) Is Nothing AndAlso Date.UtcNow < Until
				Threading.Thread.Sleep(500)
			Loop
			Assert.NotNull(fx.Scheduler(DB))
			SyncCmd("/B")
			' After /B the lock file names no process and the old process has ended.
			Assert.Equal(0, Service.Pid())
			Assert.True(RegisteredService.Ended(Pid))
		End Using
	End Sub

	<Fact>
	Public Sub SyncCmd_XStopAll_HasTheSchedulerCancelTheJobs()
		Using Job As New SchedPeer(fx, JobPgm)
			Job.Msgs.IdentifySelfInDB(778)
			Try
				Assert.Equal(0, SyncCmd("/XStopAll"))
				Assert.Equal(778, SchedPeer.Struct(Of AgentMsg_CancelJob)(Job.WaitFor(AgentMsg_RecType.CancelJob)).ExecId)
			Finally
				Job.Msgs.DeleteSelfFromDB()
			End Try
		End Using
	End Sub

	' A scheduler without the job runner beside it fails again to start a schedule whose first failure set the
	' retry flag (4): the schedule is counted (LastNumFilesScanned) and rescheduled ten minutes on.
	<Fact>
	Public Sub StartFailure_AfterTheRetryFlag_IsCountedAndRescheduled()
		' A separate database, so only the scheduler started below works on this schedule.
		Dim DB As String = SyncUtilTests.NewConfigDB("retry")
		Dim cSPI As SPICommon = SchedulerFixture.NewSPI(SPICommon.AgentPgmIDs.EvriNor)
		Dim AdoNet As SPIAdoNet = fx.Open(cSPI, DB)
		' Flags 4 is the retry flag, and LastNumFilesScanned starts at 1 so the poll below can see
		' it change.
		SchedulerFixture.Fill(New SyncDBAccess(cSPI, AdoNet), "Schedules", "ScheduleId", 1, "ScheduleName", "Retried", "ScheduleType", 0, "Status", "W", "DesktopFolderId", 0,
		                      "SchedInterval", 1, "SchedServer", "", "NextExecution", Date.Now, "RunTime", 0.0, "ExecId", 0, "Flags", 4, "LastNumFilesScanned", 1, "AlertUserId", "")
		AdoNet.Dispose()
		Dim Folder As String = Directory.CreateDirectory(Path.Combine(fx.Folder, "nojobrunner")).FullName
		For Each f As String In Directory.GetFiles(SchedulerFixture.Bin)
			' Every file of bin but SyncFiles.exe is copied, so this scheduler runs without the
			' job runner.
			If Path.GetFileName(f) <> "SyncFiles.exe" Then File.Copy(f, Path.Combine(Folder, Path.GetFileName(f)))
		Next
		Using Service As New RegisteredService(Folder, "RetryScheduler", String.Format("SyncScheduler.exe /I{0} /D{1}", fx.Server, DB))
			Service.Run()
			Dim Until As Date = Date.UtcNow.AddSeconds(60)
			' Polls up to 60 s until the counter moves off 1.
			Do While CInt(fx.Schedule(1, DB)("LastNumFilesScanned")) = 1 AndAlso Date.UtcNow < Until
				Threading.Thread.Sleep(500)
			Loop
		End Using
		' Read after the service has been stopped by Dispose.
		Dim Row As DataRow = fx.Schedule(1, DB)
		Assert.Equal(2, CInt(Row("LastNumFilesScanned")))
		' More than five minutes ahead accepts the ten-minute reschedule.
		Assert.True(CDate(Row("NextExecution")) > Date.Now.AddMinutes(5))
	End Sub
End Class
