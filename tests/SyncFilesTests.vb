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

	' Relation "rel" from Src (root 1, the source) to Dst (root 2) with one rule; Rule holds more rule columns.
	Private Sub NewRelation(ByVal Method As SyncCommon.RuleMethods, ByVal ParamArray Rule() As Object)
		Directory.CreateDirectory(Src)
		Directory.CreateDirectory(Dst)
		Dim AdoNet As SPIAdoNet = Open()
		Insert(AdoNet, "RelationRoots", "RelationId", 1, "RelationName", "rel", "DesktopFolderId", 0, "Flags", 0)
		Insert(AdoNet, "RootPaths", "RelationId", 1, "RootNumber", 1, "RootPath", Src, "ServerId", 0, "AgentId", 0, "Flags", 0)
		Insert(AdoNet, "RootPaths", "RelationId", 1, "RootNumber", 2, "RootPath", Dst, "ServerId", 0, "AgentId", 0, "Flags", 0)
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

	' Runs SyncFiles as the scheduler starts it and returns its exit code.
	Private Function RunSyncFiles(ByVal ParamArray More() As String) As Integer
		Dim p As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" /Q /C""{1}"" /R""rel"" /I""{2}"" /D""{3}"" {4}",
																				   Exe, Environment.MachineName, Server, DBName, String.Join(" ", More))) With {.UseShellExecute = False})
		Assert.True(p.WaitForExit(120000), "SyncFiles did not end")
		Return p.ExitCode
	End Function

	' The job log of the last run: category and file of each event.
	Private Function LastLog() As List(Of String)
		Dim AdoNet As SPIAdoNet = Open()
		Dim t As DataTable = Nothing
		AdoNet.FillDataTable("SELECT EventSeverity, EventCategory, FileName FROM JobLog WHERE ExecId = (SELECT MAX(ExecId) FROM JobLog) ORDER BY EventNum", t)
		AdoNet.Dispose()
		Return t.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString & "/" & r(1).ToString & If(Len(r(2).ToString) > 0, " " & r(2).ToString.Replace("\", "/"), "")).ToList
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

	' A CancelJob sent to the running job (found by its ExecId in AgentLogons) ends it before all files are copied.
	<Fact>
	Public Sub CancelJob_StopsTheRun()
		NewRelation(SyncCommon.RuleMethods.Synchronize_Clone)
		For i As Integer = 1 To 400
			WriteFile(Path.Combine(Src, "f" & i & ".txt"), New String("x"c, 1000))
		Next
		Dim Job As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" /Q /R""rel"" /I""{1}"" /D""{2}""", Exe, Server, DBName)) With {.UseShellExecute = False})
		Dim AdoNet As SPIAdoNet = Open()
		Dim Common As New SyncCommon(cSPI, False, New SyncDBAccess(cSPI, AdoNet))
		Dim Msgs As New SyncAsyncMsgs(cSPI, Common)
		Dim ExecId As Object = Nothing
		Do Until Job.HasExited OrElse (ExecId IsNot Nothing AndAlso Not IsDBNull(ExecId))
			Threading.Thread.Sleep(50)
			AdoNet.ExecuteCmd("SELECT MAX(ExecId) FROM AgentLogons WHERE AgentPgmID = 12", , , , , ExecId)
		Loop
		Assert.True(Msgs.SendCancel(Guid.Empty, 0, CInt(ExecId)))
		Assert.True(Job.WaitForExit(120000))
		Msgs.Dispose()
		AdoNet.Dispose()
		Assert.Equal(2, Job.ExitCode)
		Assert.True(Listing(Dst).Length < 400)
		Assert.Contains("30/1", LastLog())
	End Sub

End Class
