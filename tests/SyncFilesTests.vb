Imports System.Data
Imports System.IO
Imports SPICommonLib
Imports SPIDBLib
Imports SyncAsyncMsgsLib
Imports SyncCommonLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' The job runner SyncFiles, started as the scheduler starts it (/Q /R"relation" /I /D) on a relation between
''' two folders, against the SQL Server stand-in (127.0.0.1, port SPI_SQL_PORT, default 14333).
''' </summary>
Public Class SyncFilesTests
	Private Shared ReadOnly cSPI As New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.cNone)
	Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")
	Private Shared ReadOnly Exe As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(SyncFilesTests).Assembly.Location), "..", "..", "bin", "SyncFiles.exe"))
	Private Shared ReadOnly Old As New Date(2020, 1, 2, 3, 4, 6, DateTimeKind.Utc)

	Private ReadOnly DBName As String = NewDB()
	Private ReadOnly Src As String = Path.Combine(Path.GetTempPath, "sf" & Guid.NewGuid.ToString("N"), "src")
	Private ReadOnly Dst As String = Path.Combine(Path.GetDirectoryName(Src), "dst")
	' RootPaths.Flags of the roots (512: an archive root).
	Private SrcFlags As Integer, DstFlags As Integer
	Private RelName As String = "rel"

	' A database with every table of the schema.
	Private Shared Function NewDB() As String
		Dim Name As String = "syncfiles" & Guid.NewGuid.ToString("N")
		Dim AdoNet As New SPIAdoNet(cSPI)
		AdoNet.SaveConnectionInfo("", Server, Name)
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		For Each Table As DataTable In New DBTables().Tables
			If Table.TableName <> "OEMInfo" Then AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Table, False))
		Next
		AdoNet.Dispose()
		Return Name
	End Function

	Private Function Open() As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(cSPI)
		AdoNet.SaveConnectionInfo("", Server, DBName)
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		Return AdoNet
	End Function

	Private Shared Sub Insert(ByVal AdoNet As SPIAdoNet, ByVal Table As String, ByVal ParamArray NameValues() As Object)
		Dim Names As New List(Of String), Values As New List(Of Object)
		For i As Integer = 0 To UBound(NameValues) Step 2
			Names.Add(CStr(NameValues(i))) : Values.Add(NameValues(i + 1))
		Next
		AdoNet.ExecuteCmd("INSERT INTO " & Table & " (" & String.Join(", ", Names) & ") VALUES (@" & String.Join(", @", Names) & ")", , ,
						  Values.ToArray, Names.Select(Function(n) "@" & n).ToArray)
	End Sub

	' Relation RelName from Src (root 1, the source) to Dst (root 2) with one rule; Rule holds more rule columns.
	Private Sub NewRelation(ByVal Method As SyncCommon.RuleMethods, ByVal ParamArray Rule() As Object)
		Directory.CreateDirectory(Src)
		Directory.CreateDirectory(Dst)
		Dim AdoNet As SPIAdoNet = Open()
		Insert(AdoNet, "RelationRoots", "RelationId", 1, "RelationName", RelName, "DesktopFolderId", 0, "Flags", 0)
		Insert(AdoNet, "RootPaths", "RelationId", 1, "RootNumber", 1, "RootPath", Src, "ServerId", 0, "AgentId", 0, "Flags", SrcFlags)
		Insert(AdoNet, "RootPaths", "RelationId", 1, "RootNumber", 2, "RootPath", Dst, "ServerId", 0, "AgentId", 0, "Flags", DstFlags)
		Insert(AdoNet, "RelationRules", {"RelationId", 1, "RuleNumber", 1, "Method", CShort(Method), "SubDir", "", "FileMask", "*.*", "DoSubs", True}.
			   Concat(Rule).ToArray)
		Insert(AdoNet, "RelationRulePaths", "RelationId", 1, "RuleNumber", 1, "RootNumber", 1, "Action", 4, "Flags", 0)
		Insert(AdoNet, "RelationRulePaths", "RelationId", 1, "RuleNumber", 1, "RootNumber", 2, "Action", 5, "Flags", 1)
		AdoNet.Dispose()
	End Sub

	Private Shared Sub WriteFile(ByVal Name As String, ByVal Text As String, Optional ByVal Written As Date = Nothing)
		Directory.CreateDirectory(Path.GetDirectoryName(Name))
		File.WriteAllText(Name, Text)
		File.SetLastWriteTimeUtc(Name, If(Written = Nothing, Old, Written))
	End Sub

	' The job: the relation, or (Monitor) the monitor "mon", or (Sched) the schedule "sched".
	Private Monitor As Boolean, Sched As Boolean

	Private Function StartSyncFiles(ByVal ParamArray More() As String) As Process
		Return Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" /Q /C""{1}"" {5} /I""{2}"" /D""{3}"" {4}",
																		Exe, Environment.MachineName, Server, DBName, String.Join(" ", More), If(Monitor, "/M""mon""", If(Sched, "/S""sched""", "/R""" & RelName & """")))) With {.UseShellExecute = False})
	End Function

	' Runs SyncFiles as the scheduler starts it and returns its exit code.
	Private Function RunSyncFiles(ByVal ParamArray More() As String) As Integer
		Dim p As Process = StartSyncFiles(More)
		Assert.True(p.WaitForExit(120000), "SyncFiles did not end")
		Return p.ExitCode
	End Function

	' Runs SyncFiles for a preview window (/XP and its agent /2 to /5) that the test plays: once the preview is
	' ready, Window changes the saved actions as the window does; then the job is run from the preview.
	' Returns the exit code.
	Private Function RunFromPreview(ByVal Window As Action) As Integer
		Dim AdoNet As SPIAdoNet = Open()
		Dim Msgs As New SyncAsyncMsgs(cSPI, New SyncCommon(cSPI, False, New SyncDBAccess(cSPI, AdoNet)))
		Dim Ready As New Threading.ManualResetEventSlim, JobAgent As Guid
		AddHandler Msgs.AsyncEventRecord, Sub(s, a, b, r, p)
											  If r.RecType <> SyncAsyncMsgs.AgentMsg_RecType.recPreviewReady Then Exit Sub
											  JobAgent = a.AgentConnect.AgentId.TargetGUID
											  Ready.Set()
										  End Sub
		Dim Agent As SPIAgentSetLib.SPIAgentItem = Msgs.AsyncAgentSet.LocalAgent
		Dim Job As Process = StartSyncFiles("/XP", "/2" & Agent.AgentConnect.AgentId.TargetGUID.ToString("B"), "/3" & Agent.AgentName, "/4127.0.0.1", "/5" & Agent.AgentConnect.AgentPort)
		Assert.True(Ready.Wait(120000), "No preview")
		Window()
		Assert.True(Msgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.recRunFromPreview, IntPtr.Zero, JobAgent))
		Assert.True(Job.WaitForExit(120000), "SyncFiles did not end")
		Msgs.Dispose()
		AdoNet.Dispose()
		Return Job.ExitCode
	End Function

	Private Sub Execute(ByVal Sql As String)
		Dim AdoNet As SPIAdoNet = Open()
		AdoNet.ExecuteCmd(Sql)
		AdoNet.Dispose()
	End Sub

	' The job log of the last run: category and file of each event.
	Private Function LastLog() As List(Of String)
		Dim AdoNet As SPIAdoNet = Open()
		Dim t As DataTable = Nothing
		AdoNet.FillDataTable("SELECT EventSeverity, EventCategory, FileName FROM JobLog WHERE ExecId = (SELECT MAX(ExecId) FROM JobLog) ORDER BY EventNum", t)
		AdoNet.Dispose()
		Return t.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & "/" & r(1).ToString & If(Len(r(2).ToString) > 0, " " & r(2).ToString.Replace("\", "/"), "")).ToList
	End Function

	' The first value of a query.
	Private Function Value(ByVal Sql As String) As Object
		Dim AdoNet As SPIAdoNet = Open()
		Dim t As DataTable = Nothing
		AdoNet.FillDataTable(Sql, t)
		AdoNet.Dispose()
		Return t.Rows(0)(0)
	End Function

	' Waits up to a minute for Done.
	Private Shared Function Until(ByVal Done As Func(Of Boolean)) As Boolean
		Dim Ends As Date = Date.UtcNow.AddMinutes(1)
		Do Until Done()
			If Date.UtcNow > Ends Then Return False
			Threading.Thread.Sleep(250)
		Loop
		Return True
	End Function

	' A column of the relation's row (its last run's statistics, its busy ExecId).
	Private Function RelationValue(ByVal Column As String) As Object
		Return Value("SELECT " & Column & " FROM RelationRoots")
	End Function

	' Seconds from the start of the last run to its first file action (the events that follow the start line).
	Private Function SecondsToFirstAction() As Double
		Dim AdoNet As SPIAdoNet = Open()
		Dim t As DataTable = Nothing
		AdoNet.FillDataTable("SELECT EventTime FROM JobLog WHERE ExecId = (SELECT MAX(ExecId) FROM JobLog) ORDER BY EventNum", t)
		AdoNet.Dispose()
		Return (CDate(t.Rows(1)(0)) - CDate(t.Rows(0)(0))).TotalSeconds
	End Function

	Private Function Listing(ByVal Folder As String) As String()
		Return Directory.GetFileSystemEntries(Folder, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(Folder.Length + 1)).OrderBy(Function(f) f).ToArray
	End Function

	<Fact>
	Public Sub CopyRun_TargetGetsTheSourceAndTheJobLogTheRun()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		WriteFile(Path.Combine(Src, "sub", "b.txt"), "beta")
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt", "sub", Path.Combine("sub", "b.txt")}, Listing(Dst))
		Assert.Equal("beta", File.ReadAllText(Path.Combine(Dst, "sub", "b.txt")))
		Assert.Equal(Old, File.GetLastWriteTimeUtc(Path.Combine(Dst, "a.txt")))
		Dim Log As List(Of String) = LastLog()
		Assert.Equal("20/1", Log.First)
		Assert.Contains("10/5 " & Dst & "/a.txt", Log)
		Assert.Contains("10/5 " & Dst & "/sub/b.txt", Log)
		Assert.StartsWith("50/1", Log.Last)
	End Sub

	' A relation named with a space runs from /R"Rel One" (which Mono's Command() hands back as "/RRel One").
	<Fact>
	Public Sub NameWithASpace_RunsThatRelation()
		RelName = "Rel One"
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt"}, Listing(Dst))
	End Sub

	<Fact>
	Public Sub SecondRun_CopiesOnlyWhatChanged()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		WriteFile(Path.Combine(Src, "b.txt"), "beta")
		Assert.Equal(0, RunSyncFiles())
		WriteFile(Path.Combine(Src, "b.txt"), "beta 2", Old.AddHours(2))
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"10/2 " & Dst & "/b.txt"}, LastLog().Where(Function(l) l.StartsWith("10/")))
		Assert.Equal("beta 2", File.ReadAllText(Path.Combine(Dst, "b.txt")))
	End Sub

	<Fact>
	Public Sub TrialRun_LogsTheActionsAndChangesNothing()
		NewRelation(SyncCommon.RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		WriteFile(Path.Combine(Dst, "old.txt"), "old")
		Assert.Equal(0, RunSyncFiles("/XT"))
		Assert.Equal({"old.txt"}, Listing(Dst))
		Assert.Equal({"10/5 " & Dst & "/a.txt", "10/3 " & Dst & "/old.txt"}, LastLog().Where(Function(l) l.StartsWith("10/")))
	End Sub

	' Started for a preview window (/XP and its agent /2 to /5): the window gets the job's records, the
	' actions go to the relation's file history, and nothing is copied.
	<Fact>
	Public Sub Preview_SendsTheRecordsAndRecordsTheActions()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		Dim AdoNet As SPIAdoNet = Open()
		Dim Msgs As New SyncAsyncMsgs(cSPI, New SyncCommon(cSPI, False, New SyncDBAccess(cSPI, AdoNet)))
		Dim Got As New List(Of SyncAsyncMsgs.AgentMsg_RecType)
		AddHandler Msgs.AsyncEventRecord, Sub(s, a, b, r, p)
											  SyncLock Got
												  Got.Add(r.RecType)
											  End SyncLock
											  ' The window closes: the job ends (it waits for the window to run or cancel it).
											  If r.RecType = SyncAsyncMsgs.AgentMsg_RecType.recPreviewReady Then s.SendDisconnect(a.AgentConnect.AgentId.TargetGUID)
										  End Sub
		Dim Window As SPIAgentSetLib.SPIAgentItem = Msgs.AsyncAgentSet.LocalAgent
		Assert.Equal(0, RunSyncFiles("/XP", "/2" & Window.AgentConnect.AgentId.TargetGUID.ToString("B"), "/3" & Window.AgentName,
									 "/4127.0.0.1", "/5" & Window.AgentConnect.AgentPort))
		Threading.Thread.Sleep(500)
		Msgs.Dispose()
		Assert.Empty(Listing(Dst))
		SyncLock Got
			Assert.Equal({SyncAsyncMsgs.AgentMsg_RecType.Connect, SyncAsyncMsgs.AgentMsg_RecType.recJobHdr, SyncAsyncMsgs.AgentMsg_RecType.recStepHdr,
						  SyncAsyncMsgs.AgentMsg_RecType.recPreviewReady},
						 Got.Where(Function(t) t = 1 OrElse t = 19 OrElse t = 20 OrElse t = 22).ToArray)
		End SyncLock
		Dim Action As Object = Nothing
		AdoNet.ExecuteCmd("SELECT FileAction FROM FileHistory WHERE RootNumber = 2 AND FileName = 'a.txt'", , , , , Action)
		AdoNet.Dispose()
		Assert.Equal(CInt(SyncCommon.SyncActions.cSyncFileToNewer), CInt(Action))
	End Sub

	' Rule branches: the Mirror method deletes what the source lacks; Synchronize leaves it.
	<Theory>
	<InlineData(SyncCommon.RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination, False)>
	<InlineData(SyncCommon.RuleMethods.Synchronize_Clone, True)>
	Public Sub Methods_DeleteExtraFilesOnlyWhenMirroring(ByVal Method As SyncCommon.RuleMethods, ByVal Kept As Boolean)
		NewRelation(Method)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		WriteFile(Path.Combine(Dst, "gone", "old.txt"), "old")
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal(Kept, Directory.Exists(Path.Combine(Dst, "gone")))
		Assert.True(File.Exists(Path.Combine(Dst, "a.txt")))
	End Sub

	' Bidirectional: after a first run, a file changed on one root goes to the other, a file deleted on one is deleted on the other.
	<Fact>
	Public Sub Bidirectional_TakesTheChangeOfTheRootThatChanged()
		NewRelation(SyncCommon.RuleMethods.Bidirectional_hold_on_conflict)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		WriteFile(Path.Combine(Dst, "b.txt"), "beta")
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt", "b.txt"}, Listing(Src))
		WriteFile(Path.Combine(Dst, "a.txt"), "alpha 2", Old.AddDays(1))
		File.Delete(Path.Combine(Src, "b.txt"))
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal("alpha 2", File.ReadAllText(Path.Combine(Src, "a.txt")))
		Assert.Equal({"a.txt"}, Listing(Dst))
	End Sub

	<Fact>
	Public Sub Masks_IncludeAndExcludeFiles()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone, "FileMask", "*.txt | -b*.txt")
		WriteFile(Path.Combine(Src, "a.txt"), "a")
		WriteFile(Path.Combine(Src, "b1.txt"), "b")
		WriteFile(Path.Combine(Src, "c.doc"), "c")
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt"}, Listing(Dst))
	End Sub

	<Fact>
	Public Sub Subfolders_OnlyWhenTheRuleTakesThem()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone, "SubDir", "keep", "DoSubs", False)
		WriteFile(Path.Combine(Src, "top.txt"), "t")
		WriteFile(Path.Combine(Src, "keep", "k.txt"), "k")
		WriteFile(Path.Combine(Src, "keep", "deeper", "d.txt"), "d")
		WriteFile(Path.Combine(Src, "other", "o.txt"), "o")
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"keep", Path.Combine("keep", "k.txt")}, Listing(Dst))
	End Sub

	<Fact>
	Public Sub Dates_LeaveFilesOutsideTheRange()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone, "DateRelative", False, "DateLow", New Date(2021, 1, 1), "DateHigh", #1/1/1900#)
		WriteFile(Path.Combine(Src, "old.txt"), "o")
		WriteFile(Path.Combine(Src, "new.txt"), "n", New Date(2022, 5, 5, 0, 0, 0, DateTimeKind.Utc))
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"new.txt"}, Listing(Dst))
	End Sub

	<Fact>
	Public Sub MissingTarget_IsAnErrorOfTheRun()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		Directory.Delete(Dst)
		Assert.Equal(1, RunSyncFiles())
		Assert.Contains("70/23 " & Dst & "/", LastLog())
		Assert.False(Directory.Exists(Dst))
	End Sub

	' A CancelJob sent to the running job, by its ExecId, as soon as it starts its relation (its step header to the
	' window that follows it, played by the test) ends it before all files are copied.
	<Fact>
	Public Sub CancelJob_StopsTheRun()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		For i As Integer = 1 To 400
			WriteFile(Path.Combine(Src, "f" & i & ".txt"), New String("x"c, 1000))
		Next
		Dim AdoNet As SPIAdoNet = Open()
		Dim Msgs As New SyncAsyncMsgs(cSPI, New SyncCommon(cSPI, False, New SyncDBAccess(cSPI, AdoNet)))
		Dim Sent As Boolean
		AddHandler Msgs.AsyncEventRecord, Sub(s, a, b, r, p)
											  If r.RecType = SyncAsyncMsgs.AgentMsg_RecType.recStepHdr Then Sent = s.SendCancel(Guid.Empty, 0, Runtime.InteropServices.Marshal.ReadInt32(p))
										  End Sub
		Dim Window As SPIAgentSetLib.SPIAgentItem = Msgs.AsyncAgentSet.LocalAgent
		Dim Job As Process = StartSyncFiles("/2" & Window.AgentConnect.AgentId.TargetGUID.ToString("B"), "/3" & Window.AgentName, "/4127.0.0.1", "/5" & Window.AgentConnect.AgentPort)
		Assert.True(Job.WaitForExit(120000))
		Msgs.Dispose()
		AdoNet.Dispose()
		Assert.True(Sent)
		Assert.Equal(2, Job.ExitCode)
		Assert.True(Listing(Dst).Length < 400)
		Assert.Contains("30/1", LastLog())
	End Sub

	' A stop while the job copies many files ends it at once, and the run counts what the target got.
	<Fact>
	Public Sub CancelJob_WhileCopying_EndsSoonWithTrueCounts()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		For i As Integer = 1 To 5000
			WriteFile(Path.Combine(Src, "f" & i & ".txt"), "x")
		Next
		Dim AdoNet As SPIAdoNet = Open()
		Dim Msgs As New SyncAsyncMsgs(cSPI, New SyncCommon(cSPI, False, New SyncDBAccess(cSPI, AdoNet)))
		Dim Job As Process = StartSyncFiles()
		Do Until Directory.EnumerateFiles(Dst).Any OrElse Job.HasExited
			Threading.Thread.Sleep(20)
		Loop
		Assert.True(Msgs.SendCancel(Guid.Empty, 0, CInt(RelationValue("BusyExecId"))))
		Assert.True(Job.WaitForExit(60000), "The job went on after the stop")
		Msgs.Dispose()
		AdoNet.Dispose()
		Assert.Equal(2, Job.ExitCode)
		Dim Copied As Integer = Listing(Dst).Length
		Assert.InRange(Copied, 1, 4999)
		Assert.Equal(Copied, CInt(RelationValue("LastNumFiles")))
	End Sub

	' The second run over many files takes the first run's history at once: it starts copying about as soon as
	' the first run did.
	<Fact>
	Public Sub SecondRun_OverManyFiles_StartsCopyingSoon()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		For i As Integer = 1 To 5000
			WriteFile(Path.Combine(Src, "f" & i & ".txt"), "x")
		Next
		Assert.Equal(0, RunSyncFiles())
		Dim First As Double = SecondsToFirstAction()
		WriteFile(Path.Combine(Src, "f1.txt"), "changed", Old.AddHours(1))
		Assert.Equal(0, RunSyncFiles())
		Assert.InRange(SecondsToFirstAction(), 0, First * 2 + 5)
		Assert.Equal("changed", File.ReadAllText(Path.Combine(Dst, "f1.txt")))
	End Sub

	' A trial run between two runs of a bidirectional relation changes nothing: the second run still takes the
	' deletion made before the trial run.
	<Fact>
	Public Sub TrialRun_BetweenBidirectionalRunsKeepsTheChange()
		NewRelation(SyncCommon.RuleMethods.Bidirectional_hold_on_conflict)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		WriteFile(Path.Combine(Src, "b.txt"), "beta")
		Assert.Equal(0, RunSyncFiles())
		File.Delete(Path.Combine(Src, "b.txt"))
		Assert.Equal(0, RunSyncFiles("/XT"))
		Assert.Equal({"a.txt", "b.txt"}, Listing(Dst))
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt"}, Listing(Dst))
		Assert.Equal({"a.txt"}, Listing(Src))
	End Sub

	' An archive root keeps the prior version of a file it replaces or deletes beside it ("name~NNNNX.~~A"),
	' and the rule's archive rule thins them (here: one version kept).
	<Fact>
	Public Sub ArchiveRoot_KeepsPriorVersionsUnderTheArchiveRule()
		DstFlags = 512
		NewRelation(SyncCommon.RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination, "ArchiveRuleId", 1)
		Dim AdoNet As SPIAdoNet = Open()
		Insert(AdoNet, "ArchiveRules", "ArchiveRuleId", 1, "IntervalEnd", 10000000000.0, "ArchiveRuleName", "one", "MaxVersions", 1, "MaxDailyVersions", 0, "ArchiveRetention", 0.0, "Flags", 1)
		AdoNet.Dispose()
		WriteFile(Path.Combine(Src, "a.txt"), "one")
		WriteFile(Path.Combine(Src, "b.txt"), "bee")
		Assert.Equal(0, RunSyncFiles())
		WriteFile(Path.Combine(Src, "a.txt"), "two", Old.AddHours(2))
		Assert.Equal(0, RunSyncFiles())
		WriteFile(Path.Combine(Src, "a.txt"), "three", Old.AddHours(4))
		File.Delete(Path.Combine(Src, "b.txt"))
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt", "a.txt~0002F.~~A", "b.txt~0001D.~~A"}, Listing(Dst))
		Assert.Equal({"three", "two", "bee"}, Listing(Dst).Select(Function(f) File.ReadAllText(Path.Combine(Dst, f))))
		Assert.Contains("10/7 " & Dst & "/a.txt~0001F.~~A", LastLog())
	End Sub

	' ARCHIVE keeps, beside each file of its roots that is new or changed since the last run, a version of it.
	<Fact>
	Public Sub ArchiveMethod_KeepsAVersionOfEachChange()
		NewRelation(SyncCommon.RuleMethods.ARCHIVE)
		WriteFile(Path.Combine(Src, "a.txt"), "one")
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal(0, RunSyncFiles())
		WriteFile(Path.Combine(Src, "a.txt"), "two", Old.AddHours(2))
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt", "a.txt~0001A.~~A", "a.txt~0002A.~~A"}, Listing(Src))
		Assert.Equal({"two", "one", "two"}, Listing(Src).Select(Function(f) File.ReadAllText(Path.Combine(Src, f))))
		Assert.Empty(Listing(Dst))
	End Sub

	' A restore relation copies from its archive root the version current at the rule's RestoreDate.
	<Fact>
	Public Sub Restore_CopiesTheVersionOfTheRestoreDate()
		SrcFlags = 512
		NewRelation(SyncCommon.RuleMethods.RestoreMS, "RestoreDate", Old.AddMinutes(90))
		WriteFile(Path.Combine(Src, "a.txt~0001F.~~A"), "one")
		WriteFile(Path.Combine(Src, "a.txt~0002F.~~A"), "two", Old.AddHours(1))
		WriteFile(Path.Combine(Src, "a.txt"), "three", Old.AddHours(2))
		WriteFile(Path.Combine(Dst, "a.txt"), "three", Old.AddHours(2))
		Assert.Equal(0, RunSyncFiles())
		Assert.Equal({"a.txt"}, Listing(Dst))
		Assert.Equal("two", File.ReadAllText(Path.Combine(Dst, "a.txt")))
		Assert.Equal(Old.AddHours(1), File.GetLastWriteTimeUtc(Path.Combine(Dst, "a.txt")))
	End Sub

	' A monitor (/M) whose window is open scans, then stays in monitor mode (status M): files added to the source
	' are copied, a rename and a delete carried over as they happen, and its own copies bring no further run (each
	' run of the relation adds a JobStatistics row). SyncCmd /XStop ends it; it waits for its next window.
	<Fact>
	Public Sub Monitor_CarriesOverTheChangesWhileItsWindowIsOpen()
		Monitor = True
		NewRelation(SyncCommon.RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination)
		WriteFile(Path.Combine(Src, "a.txt"), "alpha")
		Dim AdoNet As SPIAdoNet = Open()
		Insert(AdoNet, "Schedules", "ScheduleId", 1, "ScheduleName", "mon", "ScheduleType", 1, "Status", "W", "DesktopFolderId", 0, "SchedInterval", 1,
			   "NextExecution", Date.Now, "ExecId", 0, "Flags", 0)
		Insert(AdoNet, "JobDefinitions", "ScheduleId", 1, "JobStep", 1, "RelationId", 1)
		' Every day, from midnight to the end of the next day: always open.
		Insert(AdoNet, "MonitorIntervals", "ScheduleId", 1, "IntervalId", 1, "Weekdays", "1111111", "StartTime", 0.0, "EndTime", 172799.0, "PriorityId", 0,
			   "FilterFileSize", 0D, "Flags", 0)
		AdoNet.Dispose()
		Dim Job As Process = StartSyncFiles()
		Try
			Assert.True(Until(Function() CStr(Value("SELECT Status FROM Schedules")) = "M"))
			Assert.Equal({"a.txt"}, Listing(Dst))
			WriteFile(Path.Combine(Src, "b.txt"), "beta")
			WriteFile(Path.Combine(Src, "c.txt"), "gamma")
			Assert.True(Until(Function() Listing(Dst).Length = 3))
			Threading.Thread.Sleep(1500)
			Dim Runs As Object = Value("SELECT COUNT(*) FROM JobStatistics")
			Threading.Thread.Sleep(4000)
			Assert.Equal(Runs, Value("SELECT COUNT(*) FROM JobStatistics"))
			File.Move(Path.Combine(Src, "b.txt"), Path.Combine(Src, "b2.txt"))
			File.Delete(Path.Combine(Src, "c.txt"))
			Assert.True(Until(Function() Listing(Dst).SequenceEqual({"a.txt", "b2.txt"})))
			Assert.Equal("beta", File.ReadAllText(Path.Combine(Dst, "b2.txt")))
			Dim Cmd As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" /XStop /M""mon"" /I{1} /D{2}", Path.Combine(Path.GetDirectoryName(Exe), "SyncCmd.exe"),
																						   Server, DBName)) With {.UseShellExecute = False})
			Assert.True(Cmd.WaitForExit(120000))
			Assert.True(Job.WaitForExit(60000))
		Finally
			If Not Job.HasExited Then Job.Kill()
		End Try
		Assert.Equal(2, Job.ExitCode)
		Assert.Equal("W", CStr(Value("SELECT Status FROM Schedules")))
		Assert.Equal(Date.Today.AddDays(1), CDate(Value("SELECT NextExecution FROM Schedules")))
	End Sub

	' A monitor queues an agent's reports of a locked file once: a second locked close of a file whose first close
	' moved it to the expedite queue is rescheduled in that queue, not added to the work queue as well.
	<Fact>
	Public Sub Monitor_SecondLockedClose_KeepsTheItemInOneQueue()
		If Not SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI = cSPI
		Dim Queues As New SyncQMgrLib.TaskQueueManager(cSPI, New SPIAgentSetLib.SPIAgentSet(cSPI, True))
		Dim Request = Function(Close As Boolean, Seconds As Integer)
						  Dim R As New SyncFileTaskLib.FileTaskRequest(cSPI, 1)
						  R.ActionPaths(0) = New SyncFileTaskLib.FileTaskRequest.ActionPath
						  R.TriggerPathIdx = 0 : R.SourcePathIdx = 0 : R.NodeItemId = "n1" : R.PrimaryFileName = "a.txt"
						  R.Flags = SyncFileTaskLib.FileTaskRequest.RequestFlags.LockedReportedByAgent
						  If Close Then R.MonReason = SPIAgentSetLib.SPIAgentItem.USN_ReasonCodes.File_Close
						  R.WhenToProcess = Date.UtcNow.AddSeconds(Seconds)
						  Return R
					  End Function
		Dim Locked As SyncFileTaskLib.FileTaskRequest = Request(False, 30)
		Queues.QueueJrnlWork(Locked)
		Queues.QueueJrnlWork(Request(True, 10))
		Queues.QueueJrnlWork(Request(True, 20))
		Dim Held = Function(Field As String) CType(GetType(SyncQMgrLib.TaskQueueManager).GetField(Field, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Queues),
												   SortedList(Of String, SyncFileTaskLib.FileTaskRequest)).Values.Where(Function(v) v Is Locked).Count
		Assert.Equal(1, Held("m_ExpediteJrnlQueue"))
		Assert.Equal(0, Held("m_JrnlWorkQueue"))
	End Sub

	' The job's file-size filter (bytes; positive skips larger files, negative smaller ones) leaves a file outside it
	' alone and uncounted: a schedule's (Schedules.FilterFileSize), or that of a monitor's open window (MonitorIntervals)
	' for files added during it.
	<Theory>
	<InlineData(1024, "small.txt", False)>
	<InlineData(-1024, "big.txt", False)>
	<InlineData(1024, "small.txt", True)>
	Public Sub FileSizeFilter_SkipsFilesOutsideIt(ByVal Filter As Integer, ByVal Kept As String, ByVal Window As Boolean)
		Monitor = Window : Sched = Not Window
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		Dim AdoNet As SPIAdoNet = Open()
		Insert(AdoNet, "Schedules", "ScheduleId", 1, "ScheduleName", If(Window, "mon", "sched"), "ScheduleType", If(Window, 1, 0), "Status", "W", "DesktopFolderId", 0,
			   "SchedInterval", 0, "NextExecution", Date.Now, "ExecId", 0, "Flags", 0, "FilterFileSize", CDec(If(Window, 0, Filter)))
		Insert(AdoNet, "JobDefinitions", "ScheduleId", 1, "JobStep", 1, "RelationId", 1)
		Insert(AdoNet, "MonitorIntervals", "ScheduleId", 1, "IntervalId", 1, "Weekdays", "1111111", "StartTime", 0.0, "EndTime", 172799.0, "PriorityId", 0,
			   "FilterFileSize", CDec(Filter), "Flags", 0)
		AdoNet.Dispose()
		Dim Job As Process = If(Window, StartSyncFiles(), Nothing)
		Try
			If Window Then Assert.True(Until(Function() CStr(Value("SELECT Status FROM Schedules")) = "M"))
			WriteFile(Path.Combine(Src, "small.txt"), "small!")
			WriteFile(Path.Combine(Src, "big.txt"), New String("x"c, 5000))
			If Window Then
				Assert.True(Until(Function() Listing(Dst).Length > 0))
				Threading.Thread.Sleep(4000)
			Else
				Assert.Equal(0, RunSyncFiles())
			End If
		Finally
			If Job IsNot Nothing Then Job.Kill()
		End Try
		Assert.Equal({Kept}, Listing(Dst))
		Assert.Equal(1, CInt(Value("SELECT SUM(FilesAdded) FROM JobStatistics")))
	End Sub

	' Compare (a preview override) replaces a target only where its contents differ from the source's, as the
	' agents' CRCs tell, whatever the sizes and times say.
	<Fact>
	Public Sub PreviewCompare_CopiesOnlyDifferingContents()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		WriteFile(Path.Combine(Src, "same.txt"), "abc")
		WriteFile(Path.Combine(Dst, "same.txt"), "abc", Old.AddDays(1))
		WriteFile(Path.Combine(Src, "diff.txt"), "abc")
		WriteFile(Path.Combine(Dst, "diff.txt"), "abd")
		Assert.Equal(0, RunFromPreview(Sub()
										   Execute("UPDATE FileHistory SET FileAction = 5 WHERE RootNumber = 1")
										   Execute("UPDATE FileHistory SET FileAction = 22 WHERE RootNumber = 2")
									   End Sub))
		Assert.Equal(Old.AddDays(1), File.GetLastWriteTimeUtc(Path.Combine(Dst, "same.txt")))
		Assert.Equal("abc", File.ReadAllText(Path.Combine(Dst, "diff.txt")))
	End Sub

End Class
