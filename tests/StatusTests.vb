Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports SPICommonLib
Imports SPIDBLib
Imports SyncAsyncMsgsLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports Xunit

' The status programs' records, as their modules take them in without the WPF windows (which Mono cannot load):
' SyncStatusD (020) follows one job, SyncStatus6 (019) the schedules of the schedulers. Their modules are
' Friend, so they are reached by reflection.
Friend Module StatusHost
	Public Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance
	Public ReadOnly Bin As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(StatusHost).Assembly.Location), "..", "..", "bin"))

	Public Function Member(ByVal T As Type, ByVal Name As String) As Object
		Dim F As FieldInfo = T.GetField(Name, AnyMember)
		Return If(F IsNot Nothing, F.GetValue(Nothing), T.GetProperty(Name, AnyMember).GetValue(Nothing))
	End Function

	Public Sub SetMember(ByVal T As Type, ByVal Name As String, ByVal Value As Object)
		Dim F As FieldInfo = T.GetField(Name, AnyMember)
		If F IsNot Nothing Then F.SetValue(Nothing, Value) Else T.GetProperty(Name, AnyMember).SetValue(Nothing, Value)
	End Sub

	Public Function Invoke(ByVal T As Type, ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		Return T.GetMethod(Name, AnyMember).Invoke(Target, Args)
	End Function

	' The program's module with its common objects and a messages object of program PgmId (its handlers attached).
	Public Function Host(ByVal Program As String, ByVal ModuleName As String, ByVal PgmId As SPICommon.AgentPgmIDs, Optional ByVal Access As SyncDBLib.SyncDBAccess = Nothing) As Type
		If Not SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, PgmId)
		SPIMsgManager.cSPI.NoUserInterface = True
		Dim M As Type = Assembly.Load(Program).GetType(Program & "." & ModuleName)
		Dim cSPI As New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, PgmId)
		Dim cSyncCommon As New SyncCommonLib.SyncCommon(cSPI, True, Access)
		SetMember(M, "cSyncCommon", cSyncCommon)
		SetMember(M, "cSyncAsyncMsgs", New SyncAsyncMsgs(cSPI, cSyncCommon))
		Return M
	End Function

	Public Function WaitUntil(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 30) As Boolean
		Dim Until As Date = Date.UtcNow.AddSeconds(Seconds)
		Do Until Condition() OrElse Date.UtcNow > Until
			Threading.Thread.Sleep(200)
		Loop
		Return Condition()
	End Function
End Module

<Collection("ConfigDB")>
Public Class SyncStatusDTests
	Implements IDisposable
	Private ReadOnly M As Type = Host("SyncStatusD", "MSyncStatusD", SPICommon.AgentPgmIDs.AgtSyncStatusD)
	Private ReadOnly Msgs As SyncAsyncMsgs = CType(Member(M, "cSyncAsyncMsgs"), SyncAsyncMsgs)
	Private ReadOnly Rows As DataTable = CType(Member(M, "m_AsyncTables"), DataSet).Tables("FileStatus")

	Public Sub New()
		For Each Name As String In {"JobName", "JobServerName", "SchedulerName"}
			SetMember(M, Name, "")
		Next
		SetMember(M, "JobAgentGUID", Guid.Empty)
		SetMember(M, "g_ViaScheduler", False)
		CType(Member(M, "g_StartCmdOperands"), Text.StringBuilder).Clear()
		Rows.Clear()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Msgs.Dispose()
	End Sub

	Private Function ProcessCommandLine(ByVal CmdLine As String) As String
		Dim Ai As Object = Activator.CreateInstance(M.Assembly.GetType("SyncStatusD.AppInitialize"), True)
		Assert.True(CBool(Invoke(Ai.GetType, Ai, "ProcessCommandLine", CmdLine)))
		Return Member(M, "g_StartCmdOperands").ToString
	End Function

	Private ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")

	' A new configuration database whose relation "rel" copies a folder (a.txt, sub/b.txt) to Dst.
	Private Function RelationDB(ByRef Dst As String) As String
		Dim DBName As String = SyncUtilTests.NewConfigDB("status")
		Dim Src As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "st" & Guid.NewGuid.ToString("N"), "src", "sub")).Parent.FullName
		Dst = Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(Src), "dst")).FullName
		File.WriteAllText(Path.Combine(Src, "a.txt"), "a")
		File.WriteAllText(Path.Combine(Src, "sub", "b.txt"), "b")
		Dim AdoNet As New SPIAdoNet(SPIMsgManager.cSPI)
		AdoNet.SaveConnectionInfo("", Server, DBName)
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		For Each Sql As String In {"INSERT INTO RelationRoots (RelationId, RelationName, DesktopFolderId, Flags) VALUES (1, 'rel', 0, 0)",
		                           "INSERT INTO RootPaths (RelationId, RootNumber, RootPath, ServerId, AgentId, Flags) VALUES (1, 1, @Src, 0, 0, 0)",
		                           "INSERT INTO RootPaths (RelationId, RootNumber, RootPath, ServerId, AgentId, Flags) VALUES (1, 2, @Dst, 0, 0, 0)",
		                           "INSERT INTO RelationRules (RelationId, RuleNumber, Method, SubDir, FileMask, DoSubs) VALUES (1, 1, 1, '', '*.*', 1)",
		                           "INSERT INTO RelationRulePaths (RelationId, RuleNumber, RootNumber, Action, Flags) VALUES (1, 1, 1, 4, 0)",
		                           "INSERT INTO RelationRulePaths (RelationId, RuleNumber, RootNumber, Action, Flags) VALUES (1, 1, 2, 5, 1)"}
			AdoNet.ExecuteCmd(Sql, , , {Src, Dst}, {"@Src", "@Dst"})
		Next
		AdoNet.Dispose()
		Return DBName
	End Function

	' SyncFiles on the relation, started as the status window starts it (InitializeForm hands our agent to it with /2 to /5).
	Private Function StartJob(ByVal DBName As String, Optional ByVal More As String = "") As Process
		Dim Ops As String = ProcessCommandLine(String.Format("/R""rel"" /I""{0}"" /D""{1}"" /C""{2}"" /U""tester"" /Q", Server, DBName, Environment.MachineName))
		Dim Local As SPIAgentSetLib.SPIAgentItem = Msgs.AsyncAgentSet.LocalAgent
		Ops &= String.Format(" /2""{0}"" /3""{1}"" /4""{2}"" /5""{3}""", Local.AgentConnect.AgentId.TargetGUID.ToString("B"), Local.AgentName, Local.AgentAccessName, Local.AgentConnect.AgentPort)
		Return Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Bin, "SyncFiles.exe") & """" & Ops & More) With {.UseShellExecute = False})
	End Function

	' A job started from the status window: the records of the running SyncFiles become the job's values the
	' window shows, and its database the one the window's job log opens.
	<Fact>
	Public Sub RunningJob_ItsRecordsBecomeTheWindowsJobValues()
		Dim Dst As String = Nothing
		Dim DBName As String = RelationDB(Dst)
		Dim p As Process = StartJob(DBName)
		Assert.True(p.WaitForExit(120000))
		Assert.Equal(0, p.ExitCode)
		Assert.True(WaitUntil(Function() CShort(Member(M, "JobPctComplete")) = 100, 10))

		Assert.Equal("rel", Member(M, "JobName"))
		Assert.NotEqual(0, CInt(Member(M, "JobExecId")))
		Assert.Equal(CInt(SyncObjectTypes.SyncObjectRelation), CInt(Member(M, "JobType")))
		Assert.Equal(1, CInt(Member(M, "NumSteps")))
		Assert.Equal("rel", Member(M, "StepName"))
		Dim Counts As AgentMsg_Counters = CType(Member(M, "JobCounts"), AgentMsg_Counters)
		Assert.Equal(2, Counts.NumFiles(0))
		Assert.True(File.Exists(Path.Combine(Dst, "sub", "b.txt")))
		Assert.Equal("", Member(M, "JetDBName"))
		Assert.Equal(Server, Member(M, "SQLDBServer"))
		Assert.Equal(DBName, Member(M, "SQLDBName"))
	End Sub

	' Enterprise Status connects to every running job too (as a scheduler's JobOpenStatus record makes it): it
	' gets the job's database, and the status window that follows the job keeps getting the job's records.
	<Fact>
	Public Sub EnterpriseStatusOnTheJob_GetsItsDatabase_TheStatusStaysWithTheWindow()
		Dim Dst As String = Nothing
		Dim DBName As String = RelationDB(Dst)
		SetMember(M, "JobPctComplete", 0S)
		Dim p As Process = StartJob(DBName, " /XP")
		Dim S6 As Type = Host("SyncStatus6", "MSyncStatus", SPICommon.AgentPgmIDs.SyncStatus)
		Try
			' A preview run: the job shows its actions, then waits for the window to ask it to run them.
			Assert.True(WaitUntil(Function() CShort(Member(M, "JobPctComplete")) = 100, 60))
			Dim Job As Guid = CType(Member(M, "JobAgentGUID"), Guid)
			Dim Status As Object = Activator.CreateInstance(S6.Assembly.GetType("SyncStatus6.StatusCommunication"), True)
			Assert.True(CBool(Invoke(Status.GetType, Status, "StartStatus", Member(M, "JobServerName"), 0, Job, Member(M, "JobAgentPort"), Member(M, "g_JobAgentAccessName"))))
			Dim AdoNet As New SPIAdoNet(SPIMsgManager.cSPI)
			AdoNet.SaveConnectionInfo("", Server, DBName)
			Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
			Dim DBGuid As New Guid(CStr(AdoNet.ControlValueGet("DatabaseGUID", "")))
			AdoNet.Dispose()
			Dim Locations As IDictionary = CType(Member(S6, "m_DBLocations"), IDictionary)
			Assert.True(WaitUntil(Function() Locations.Contains(DBGuid), 10))
			Assert.Equal(DBName, Locations(DBGuid).GetType.GetField("SQLDBName").GetValue(Locations(DBGuid)))

			SetMember(M, "JobPctComplete", 0S)
			Assert.True(Msgs.ASyncMsgSend(AgentMsg_RecType.recRunFromPreview, IntPtr.Zero, Job))
			Assert.True(p.WaitForExit(120000))
			Assert.Equal(0, p.ExitCode)
			Assert.True(WaitUntil(Function() CShort(Member(M, "JobPctComplete")) = 100, 10))
			Assert.True(File.Exists(Path.Combine(Dst, "sub", "b.txt")))
		Finally
			CType(Member(S6, "cSyncAsyncMsgs"), SyncAsyncMsgs).Dispose()
			If Not p.HasExited Then p.Kill()
		End Try
	End Sub

	' A file copy status record as TaskQueueManager builds it: the structure, the source path, the destinations.
	Private Shared Function CopyRecord(ByVal Source As String, ByVal Dest As String, ByVal Written As Long, ByVal First As Boolean) As StatusRec
		Dim Rec As New AgentMsg_StatusFileSet With {.FileAction = ActionRequests.CopyFile, .NumDests = 1, .SrcFileSize = 400, .DestDataBytesWrtn = Written, .DurationSecs = 3}
		Rec.offSrcPath = Marshal.SizeOf(Rec)
		Rec.offDestPaths = Rec.offSrcPath + (Source.Length + 1) * 2
		Rec.StructLen = Rec.offDestPaths + (Dest.Length + 1) * 2
		Dim Result As New StatusRec With {.ptrRecord = Marshal.AllocHGlobal(Rec.StructLen)}
		Marshal.StructureToPtr(Rec, Result.ptrRecord, False)
		Dim Paths() As Byte = System.Text.Encoding.Unicode.GetBytes(Source & ChrW(0) & Dest & ChrW(0))
		Marshal.Copy(Paths, 0, New IntPtr(Result.ptrRecord.ToInt64 + Rec.offSrcPath), Paths.Length)
		Result.RecPrefix = New AgentMsgRecordPrefix With {.RecType = AgentMsg_RecType.SyncQMgr_Status_FileCopy, .RecLength = Rec.StructLen + Marshal.SizeOf(GetType(AgentMsgRecordPrefix)),
		                                                  .Flags = If(First, AgentRecPrefixFlags.AgentRecFlagRecLockInfoNewJob, 0)}
		Return Result
	End Function

	' The files a job copies: each record of a list is a row (percent of the bytes written); a new list drops
	' the copies that are no longer in it and updates those that are.
	<Fact>
	Public Sub FileCopyRecords_BecomeRows_ANewListReplacesTheOldOne()
		Dim JobSPI As New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, CType(12, SPICommon.AgentPgmIDs))
		Dim Job As New SyncAsyncMsgs(JobSPI, New SyncCommonLib.SyncCommon(JobSPI, True))
		Dim Local As SPIAgentSetLib.SPIAgentItem = Msgs.AsyncAgentSet.LocalAgent
		Try
			Assert.True(Job.ConnectToAgentForStatus(Local.AgentName, 0, Local.AgentConnect.AgentId.TargetGUID, Local.AgentConnect.AgentPort, Local.AgentAccessName))
			Assert.True(Job.ASyncRecordsSend(Local.AgentConnect.AgentId.TargetGUID, {CopyRecord("C:\src\one.txt", "D:\dst\one.txt", 100, True),
			                                                                         CopyRecord("C:\src\two.txt", "D:\dst\two.txt", 200, False)}))
			Assert.True(WaitUntil(Function() Rows.Select().Length = 2, 10))
			Dim One As DataRow = Rows.Select("FileName = 'one.txt'")(0)
			Assert.Equal("C:\src\", One("SourcePath"))
			Assert.Equal("CopyFile", One("Action"))
			Assert.Equal("D:\dst\one.txt", One("DestinationFolders"))
			Assert.Equal(0.25F, CSng(One("PercentComplete")))

			Assert.True(Job.ASyncRecordsSend(Local.AgentConnect.AgentId.TargetGUID, {CopyRecord("C:\src\two.txt", "D:\dst\two.txt", 400, True)}))
			Assert.True(WaitUntil(Function() Rows.Select().Length = 1, 10))
			Assert.Equal("two.txt", Rows.Select()(0)("FileName"))
			Assert.True(WaitUntil(Function() CSng(Rows.Select()(0)("PercentComplete")) = 1.0F, 10))
		Finally
			Job.Dispose()
		End Try
	End Sub

	' /L names the scheduler that is to run the job: /2 to /5 are then its agent and the job's switches go to
	' SyncFiles through it; without /L they are the agent of a job already running, to be followed.
	<Fact>
	Public Sub CommandLine_WithL_TheAgentIsTheSchedulers_WithoutItTheJobs()
		Dim Agent As Guid = Guid.NewGuid
		Dim Ops As String = ProcessCommandLine(String.Format("/S""Night ly"" /L""srv"" /2""{0}"" /3""srv"" /4""127.0.0.1"" /5""1234"" /C""pc"" /U""me""", Agent.ToString("B")))
		Assert.True(CBool(Member(M, "g_ViaScheduler")))
		Assert.Equal(Agent, Member(M, "g_SchedGuid"))
		Assert.Equal(1234, Member(M, "g_SchedPort"))
		Assert.Equal(Guid.Empty, Member(M, "JobAgentGUID"))
		Assert.Equal(" /S""Night ly"" /C""pc"" /U""me""", Ops)

		SetMember(M, "g_ViaScheduler", False)
		CType(Member(M, "g_StartCmdOperands"), Text.StringBuilder).Clear()
		Ops = ProcessCommandLine(String.Format("/C""pc"" /U""me"" /2{0} /3""agent"" /4""acc"" /5""99""", Agent))
		Assert.False(CBool(Member(M, "g_ViaScheduler")))
		Assert.Equal(Agent, Member(M, "JobAgentGUID"))
		Assert.Equal(99, Member(M, "JobAgentPort"))
		Assert.Equal("acc", Member(M, "g_JobAgentAccessName"))
		Assert.NotEqual("", Ops)
	End Sub
End Class

<Collection("ConfigDB")>
Public Class SyncStatus6Tests
	Implements IClassFixture(Of SchedulerFixture), IDisposable
	Private ReadOnly Fx As SchedulerFixture
	Private ReadOnly M As Type

	Public Sub New(ByVal Fixture As SchedulerFixture)
		Fx = Fixture
		' The scheduler is found through AgentLogons, so the messages need the configuration database.
		Dim cSPI As SPICommon = SchedulerFixture.NewSPI(SPICommon.AgentPgmIDs.SyncStatus)
		M = Host("SyncStatus6", "MSyncStatus", SPICommon.AgentPgmIDs.SyncStatus, New SyncDBLib.SyncDBAccess(cSPI, Fx.Open(cSPI)))
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		CType(Member(M, "cSyncAsyncMsgs"), SyncAsyncMsgs).Dispose()
	End Sub

	Private ReadOnly Property Jobs As DBGridDataJobs
		Get
			Return New DBGridDataJobs(CType(Member(M, "AsyncTables"), DataSet).Tables("Jobs"), M)
		End Get
	End Property

	' Rows under the table lock, as UpdateDisplay takes them.
	Private Class DBGridDataJobs
		Public ReadOnly Rows() As DataRow
		Public Sub New(ByVal Table As DataTable, ByVal M As Type)
			SyncLock Member(M, "LockTables")
				Rows = Table.Select()
			End SyncLock
		End Sub
		Public Function Row(ByVal ScheduleName As String) As DataRow
			Return Rows.FirstOrDefault(Function(r) CStr(r("ScheduleName")) = ScheduleName)
		End Function
	End Class

	' Enterprise Status connects to a scheduler (as ConnectToSchedulers does) and asks it for status: the
	' schedules it sends become the rows of the grid, with their state, icon and the user's rights, and its database.
	<Fact>
	Public Sub SchedulerRecords_BecomeJobRows()
		Dim Msgs As SyncAsyncMsgs = CType(Member(M, "cSyncAsyncMsgs"), SyncAsyncMsgs)
		Dim Scheduler As Guid = Msgs.ConnectToScheduler(Environment.MachineName, Guid.Empty, 0, "")
		Assert.NotEqual(Guid.Empty, Scheduler)
		Dim Status As Object = Activator.CreateInstance(M.Assembly.GetType("SyncStatus6.StatusCommunication"), True)
		Assert.True(CBool(Invoke(Status.GetType, Status, "StartStatus", Environment.MachineName, 0, Scheduler, 0, "")))
		Assert.True(WaitUntil(Function() Jobs.Row("CmdStart") IsNot Nothing AndAlso Jobs.Row("Held") IsNot Nothing, 60))

		Dim Held As DataRow = Jobs.Row("Held")
		Assert.Equal("H", Held("JobStatus"))
		Assert.Equal("Schedule Held", Held("JobIconType"))
		Assert.Equal(Scheduler, Held("SchedulerGuid"))
		Assert.Equal(Fx.DBGuid, Held("DBGUID"))
		Dim Rights As Integer = CInt(Jobs.Row("CmdStart")("SecGranted"))
		Assert.NotEqual(0, Rights And AgentMsg_SecurityGrantedFlags.CanStartJob)
		Assert.Equal(0, CInt(Jobs.Row("Refused")("SecGranted")) And AgentMsg_SecurityGrantedFlags.CanStartJob)
		' The scheduler's database, which the commands on the rows (start, stop, status, job log) open.
		Dim Location As Object = CType(Member(M, "m_DBLocations"), IDictionary)(Fx.DBGuid)
		Assert.NotNull(Location)
		Assert.Equal(Fx.Server, Location.GetType.GetField("SQLServer").GetValue(Location))
		Assert.Equal(Fx.DBName, Location.GetType.GetField("SQLDBName").GetValue(Location))
	End Sub

	' A scheduler that drops takes its waiting rows with it; its running jobs and other schedulers' rows stay.
	<Fact>
	Public Sub SchedulerDropped_RemovesItsRowsThatAreNotRunning()
		Dim Msgs As SyncAsyncMsgs = CType(Member(M, "cSyncAsyncMsgs"), SyncAsyncMsgs)
		Dim Dropped As SPIAgentSetLib.SPIAgentItem = Msgs.AsyncAgentSet.LocalAgent
		Dim Table As DataTable = CType(Member(M, "AsyncTables"), DataSet).Tables("Jobs")
		For Each r As Object() In {New Object() {"waiting", Dropped.AgentConnect.AgentId.TargetGUID, "W", Guid.Empty},
		                          New Object() {"running", Dropped.AgentConnect.AgentId.TargetGUID, "B", Guid.NewGuid},
		                          New Object() {"elsewhere", Guid.NewGuid, "W", Guid.Empty}}
			Dim Row As DataRow = Table.NewRow
			Invoke(M, Nothing, "InitializeJobsRow", Row)
			Row("DBGUID") = Guid.NewGuid : Row("ScheduleName") = r(0) : Row("SchedulerGuid") = r(1) : Row("JobStatus") = r(2) : Row("AgentGUID") = r(3)
			SyncLock Member(M, "LockTables")
				Table.Rows.Add(Row)
			End SyncLock
		Next
		Invoke(M, Nothing, "SchedulerDropped", Dropped)
		Assert.Null(Jobs.Row("waiting"))
		Assert.NotNull(Jobs.Row("running"))
		Assert.NotNull(Jobs.Row("elsewhere"))
	End Sub
End Class
