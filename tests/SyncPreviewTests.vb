Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports SPICommonLib
Imports SPIDBLib
Imports SyncAsyncMsgsLib
Imports SyncCommonLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' SyncPreview's jobs on a relation "rel" from Src (root 1) to Dst (root 2), against a preview computed by
''' SyncFiles and the SQL Server stand-in (127.0.0.1, port SPI_SQL_PORT, default 14333). The program's module
''' and form are Friend, so they are reached by name; the globals are set as AppInit sets them.
''' </summary>
<Collection("ConfigDB")>
Public Class SyncPreviewTests
	Private Shared ReadOnly Asm As Assembly = Assembly.Load("SyncPreview")
	Private Shared ReadOnly ModuleType As Type = Asm.GetType("SyncPreview.MSPIPreview")
	Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
	Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")
	Private Shared ReadOnly Bin As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(SyncPreviewTests).Assembly.Location), "..", "..", "bin"))

	Private ReadOnly DBName As String = "preview" & Guid.NewGuid.ToString("N")
	Private ReadOnly Src As String = Path.Combine(Path.GetTempPath, "pv" & Guid.NewGuid.ToString("N"), "src")
	Private ReadOnly Dst As String = Path.Combine(Path.GetDirectoryName(Src), "dst")
	Private Job As Process
	Private Form As Form

	' The relation with a.txt to add, c.txt to replace and sub\b.txt to add; Dst also holds old.txt.
	Public Sub New()
		Directory.CreateDirectory(Path.Combine(Src, "sub"))
		Directory.CreateDirectory(Dst)
		File.WriteAllText(Path.Combine(Src, "a.txt"), "alpha")
		File.WriteAllText(Path.Combine(Src, "c.txt"), "gamma 2")
		File.WriteAllText(Path.Combine(Src, "sub", "b.txt"), "beta")
		File.WriteAllText(Path.Combine(Dst, "c.txt"), "gamma")
		File.SetLastWriteTimeUtc(Path.Combine(Dst, "c.txt"), New Date(2020, 1, 2))
		File.WriteAllText(Path.Combine(Dst, "old.txt"), "old")
		Dim AdoNet As SPIAdoNet = OpenDB()
		For Each Table As DataTable In New DBTables().Tables
			If Table.TableName <> "OEMInfo" Then AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Table, False))
		Next
		For Each Row As Object() In {New Object() {"RelationRoots", "RelationId", 1, "RelationName", "rel", "DesktopFolderId", 0, "Flags", 0},
									 New Object() {"RootPaths", "RelationId", 1, "RootNumber", 1S, "RootPath", Src, "ServerId", 0, "AgentId", 0, "Flags", 0},
									 New Object() {"RootPaths", "RelationId", 1, "RootNumber", 2S, "RootPath", Dst, "ServerId", 0, "AgentId", 0, "Flags", 0},
									 New Object() {"RelationRules", "RelationId", 1, "RuleNumber", 1S, "Method", 1S, "SubDir", "", "FileMask", "*.*", "DoSubs", True},
									 New Object() {"RelationRulePaths", "RelationId", 1, "RuleNumber", 1S, "RootNumber", 1S, "Action", 4, "Flags", 0},
									 New Object() {"RelationRulePaths", "RelationId", 1, "RuleNumber", 1S, "RootNumber", 2S, "Action", 5, "Flags", 1},
									 New Object() {"Schedules", "ScheduleId", 7, "ScheduleName", "nightly", "ScheduleType", CByte(0), "DesktopFolderId", 0, "Flags", 0, "SchedServer", Environment.MachineName},
									 New Object() {"JobDefinitions", "ScheduleId", 7, "JobStep", 1S, "RelationId", 1}}
			Dim Names As String() = Row.Skip(1).Where(Function(x, i) i Mod 2 = 0).Cast(Of String).ToArray
			AdoNet.ExecuteCmd("INSERT INTO " & CStr(Row(0)) & " (" & String.Join(", ", Names) & ") VALUES (@" & String.Join(", @", Names) & ")", , ,
							  Row.Skip(1).Where(Function(x, i) i Mod 2 = 1).ToArray, Names.Select(Function(n) "@" & n).ToArray)
		Next
		AdoNet.Dispose()
	End Sub

	Private Shared Function Common() As SPICommon
		If Not SPIMsgManager.IsSPICommonInitialized Then
			SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.cProdSSPreview, "1.0", "1.0", False, SPICommon.AgentPgmIDs.cSPIAgentDummy)
		End If
		SPIMsgManager.cSPI.NoUserInterface = True
		SPIMsgManager.cSPI.SPI_TerminateProgram = False
		Return SPIMsgManager.cSPI
	End Function

	Private Function OpenDB() As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(Common())
		AdoNet.SaveConnectionInfo("", Server, DBName)
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		Return AdoNet
	End Function

	Private Function Query(ByVal Sql As String) As DataRowCollection
		Dim AdoNet As SPIAdoNet = OpenDB()
		Dim t As DataTable = Nothing
		AdoNet.FillDataTable(Sql, t)
		AdoNet.Dispose()
		Return t.Rows
	End Function

	Private Function Member(ByVal Name As String) As Object
		Dim f As FieldInfo = Form.GetType.GetField(Name, AnyMember)
		If f IsNot Nothing Then Return f.GetValue(Form)
		Return Form.GetType.GetProperty(Name, AnyMember).GetValue(Form, Nothing)
	End Function

	Private Function Run(ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		Return Form.GetType.GetMethod(Name, AnyMember).Invoke(Form, Args)
	End Function

	' MSPIPreview.OverrideMethods: 1 copy, 2 skip, 3 delete, 4 move, 6 undo.
	Private Sub Override(ByVal Method As Integer, ByVal AskForPaths As Boolean)
		Run("OverrideFiles", [Enum].ToObject(ModuleType.GetNestedType("OverrideMethods", AnyMember), Method), AskForPaths)
	End Sub

	Private Shared Sub SetGlobal(ByVal Name As String, ByVal Value As Object)
		Dim p As PropertyInfo = ModuleType.GetProperty(Name, AnyMember)
		If p IsNot Nothing Then p.SetValue(Nothing, Value, Nothing) Else ModuleType.GetField(Name, AnyMember).SetValue(Nothing, Value)
	End Sub

	Private Shared Sub PumpUntil(ByVal Done As Func(Of Boolean), ByVal What As String)
		Dim Until As Date = Date.UtcNow.AddSeconds(90)
		Do Until Done()
			Assert.True(Date.UtcNow < Until, What)
			Application.DoEvents()
			Threading.Thread.Sleep(20)
		Loop
	End Sub

	' The preview form with the globals of AppInit, and SyncFiles started with its options (/Q as well: a test
	' can't answer its closing message); returns when the preview is shown.
	Private Sub OpenPreview()
		Dim AdoNet As SPIAdoNet = OpenDB()
		Dim Access As New SyncDBAccess(Common(), AdoNet)
		Access.Tables.EnforceConstraints = False
		Access.DataAdapterFill(Access.Tables.RelationRoots)
		Access.DataAdapterFill(Access.Tables.RootPaths)
		Dim SyncCommon As New SyncCommon(Common(), True, Access)
		Dim AgentSet As New SPIAgentSetLib.SPIAgentSet(Common())
		SetGlobal("cAdoNet", AdoNet)
		SetGlobal("cSyncDBAccess", Access)
		SetGlobal("cSyncCommon", SyncCommon)
		SetGlobal("AgentSet", AgentSet)
		SetGlobal("cSyncAsyncMsgs", New SyncAsyncMsgs(Common(), SyncCommon, Nothing, AgentSet, False))
		SetGlobal("RelationName", "rel")
		SetGlobal("ScheduleName", "")
		Form = CType(Activator.CreateInstance(Asm.GetType("SyncPreview.FSyncPreview"), True), Form)
		Assert.NotEqual(IntPtr.Zero, Form.Handle)
		SetGlobal("frmSyncPreview", Form)
		Job = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" /Q /XP /D""{1}"" /I""{2}"" /R""rel"" /C""{3}"" /U""tester"" /2""{4}"" /3""{3}"" /4""127.0.0.1"" /5""{5}""",
								 Path.Combine(Bin, "SyncFiles.exe"), DBName, Server, Environment.MachineName, AgentSet.LocalAgent.AgentConnect.AgentId.TargetGUID.ToString("B"),
								 AgentSet.LocalAgent.AgentConnect.AgentPort)) With {.UseShellExecute = False})
		PumpUntil(Function() CType(Member("FolderTree"), Infragistics.Win.UltraWinTree.UltraTree).Nodes.Count > 0, "The preview was not shown.")
	End Sub

	Private Function EndJob() As Integer
		PumpUntil(Function() Job.HasExited, "SyncFiles did not end.")
		Dim AgentSet As IDisposable = CType(ModuleType.GetProperty("AgentSet", AnyMember).GetValue(Nothing, Nothing), IDisposable)
		If AgentSet IsNot Nothing Then AgentSet.Dispose()
		' The form's closing ends the program (SPI_TerminateProgram); the tests that follow share cSPI.
		SPIMsgManager.cSPI.SPI_TerminateProgram = False
		Return Job.ExitCode
	End Function

	' The root node's files (what has an action: old.txt has none) and the row of one of them, selected.
	Private Function ShowRoot(Optional ByVal SelectName As String = "") As List(Of String)
		Dim Tree As Infragistics.Win.UltraWinTree.UltraTree = CType(Member("FolderTree"), Infragistics.Win.UltraWinTree.UltraTree)
		Run("ProcessNodeClick", Tree.Nodes(0))
		Dim Grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(Member("FileGrid"), Infragistics.Win.UltraWinGrid.UltraGrid)
		Dim Names As New List(Of String)
		Grid.Selected.Rows.Clear()
		For i As Integer = 0 To Grid.Rows.Count - 1
			Names.Add(CStr(Grid.Rows(i).Cells("FileName").Value))
			If Names(i) = SelectName Then Grid.Rows(i).Selected = True
		Next
		Return Names
	End Function

	Private Function Actions(ByVal FileName As String) As String
		Return String.Join(" ", Query("SELECT FileAction, OrigFileAction FROM FileHistory WHERE FileName = '" & FileName & "' ORDER BY RootNumber").Cast(Of DataRow).Select(Function(r) r(0).ToString & "/" & r(1).ToString))
	End Function

	Private Shared Function Listing(ByVal Folder As String) As String()
		Return Directory.GetFileSystemEntries(Folder, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(Folder.Length + 1)).OrderBy(Function(f) f).ToArray
	End Function

	' The start: the command line names the relation (or schedule), the database and the user; SyncFiles
	' computes the preview with them (its job log names the user) and records the actions as the preview reads
	' them: the source copies (cCopy), the target gets a new copy (cSyncFileToNewer); nothing is copied.
	<Theory>
	<InlineData("/R""rel""", "Relation rel")>
	<InlineData("/S""nightly""", "Schedule nightly")>
	Public Sub Start_ComputesThePreviewOfTheRelationOrSchedule(ByVal JobSwitch As String, ByVal Started As String)
		Dim Preview As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} /I""{2}"" /D""{3}"" /U""tester""",
																						  Path.Combine(Bin, "SyncPreview.exe"), JobSwitch, Server, DBName)) With {.UseShellExecute = False})
		Try
			PumpUntil(Function() Query("SELECT * FROM FileHistory").Count = 10, "No preview was computed.")
			Assert.Equal(Started & " started as a trial run by tester on " & Environment.MachineName & ".", Query("SELECT EventDesc FROM JobLog WHERE EventNum = 1")(0)(0))
			Assert.Equal("5/0 8/0", Actions("a.txt"))
			Assert.Equal("5/0 9/0", Actions("c.txt"))
			Assert.Equal({"c.txt", "old.txt"}, Listing(Dst))
		Finally
			' The preview and its SyncFiles (whose command line names this test's database).
			For Each Id As String In Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)).Where(Function(d) IsNumeric(d))
				Try
					If Id = Preview.Id.ToString OrElse File.ReadAllText("/proc/" & Id & "/cmdline").Contains(DBName) Then Process.GetProcessById(CInt(Id)).Kill()
				Catch ex As Exception
				End Try
			Next
		End Try
	End Sub

	' Shown when ready: the relation's folder tree, its root paths, the totals SyncFiles counted and the files
	' with an action; a file's history gives one row per root path.
	<Fact>
	Public Sub Show_TheTreeRootsTotalsAndFilesOfThePreview()
		OpenPreview()
		Dim Tree As Infragistics.Win.UltraWinTree.UltraTree = CType(Member("FolderTree"), Infragistics.Win.UltraWinTree.UltraTree)
		Assert.Equal("rel", Tree.Nodes(0).Text)
		Assert.Equal({"sub"}, Tree.Nodes(0).Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Text))
		Assert.Equal(2, CType(Member("lvwRootList"), ListView).Items.Count)
		Assert.Equal(3, CInt(Member("NumFilesToCopy")))
		Assert.Equal(5L + 7 + 4, CLng(Member("NumBytesToCopy")))
		Assert.Equal({"a.txt", "c.txt", "sub"}, ShowRoot().OrderBy(Function(n) n))
		Dim Access As SyncDBAccess = CType(ModuleType.GetField("cSyncDBAccess", AnyMember).GetValue(Nothing), SyncDBAccess)
		Run("FillFileHistory", "1", Nothing, Nothing, Nothing, True, 2)
		Assert.Equal(2, Access.Tables.FileActions.FindByRelationIdFileId(1, 2).GetFileHistoryRows.Length)
		Run("FSyncPreview_FormClosed", Form, Nothing)
		EndJob()
	End Sub

	' A file's history is the child band of its row: the "+" of the row shows a row per root path under it, and
	' the relation is no column of the file list.
	<Fact>
	Public Sub FileHistory_ExpandingAFileShowsItsHistoryRows()
		OpenPreview()
		ShowRoot()
		Dim Grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(Member("FileGrid"), Infragistics.Win.UltraWinGrid.UltraGrid)
		Dim View As DataGridView = Grid
		Assert.DoesNotContain("FileActionsFileHistory", View.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name))
		Dim Row As Integer = Enumerable.Range(0, Grid.Rows.Count).First(Function(i) CStr(Grid.Rows(i).Cells("FileName").Value) = "c.txt")
		' A click on the row's "+", its row header.
		Dim Plus As Drawing.Rectangle = View.GetCellDisplayRectangle(-1, Row, False)
		GetType(Control).GetMethod("OnMouseClick", AnyMember).Invoke(Grid, {New MouseEventArgs(MouseButtons.Left, 1, Plus.X + Plus.Width \ 2, Plus.Y + Plus.Height \ 2, 0)})
		Assert.Equal(Grid.Rows.Count + 2, View.RowCount)
		Assert.Equal({Src, Dst}, {1, 2}.Select(Function(i) View.Rows(Row + i).Cells("RootPathCalc").FormattedValue))
		Run("FSyncPreview_FormClosed", Form, Nothing)
		EndJob()
	End Sub

	' An override is saved to the file history (the original action kept for undo) and undone again.
	<Fact>
	Public Sub Override_SkipIsSavedAndUndone()
		OpenPreview()
		ShowRoot("a.txt")
		Override(2, False)
		Assert.Equal("2/5 2/8", Actions("a.txt"))
		Assert.NotEqual(0, CInt(Query("SELECT Flags FROM FileActions WHERE FileName = 'a.txt'")(0)(0)) And &H1000)
		Override(6, False)
		Assert.Equal("5/0 8/0", Actions("a.txt"))
		Run("FSyncPreview_FormClosed", Form, Nothing)
		EndJob()
	End Sub

	' A file whose target errs (28) and whose source copies: the skip resolves its error, the undo counts it again.
	<Fact>
	Public Sub Override_UndoCountsTheErrorAgain()
		OpenPreview()
		Dim AdoNet As SPIAdoNet = OpenDB()
		AdoNet.ExecuteCmd("UPDATE FileHistory SET FileAction = 28 WHERE FileName = 'a.txt' AND RootNumber = 2")
		AdoNet.Dispose()
		ShowRoot("a.txt")
		Dim Errors As Integer = CInt(Member("NumErrors"))
		Override(2, False)
		Assert.Equal(Errors - 1, CInt(Member("NumErrors")))
		Override(6, False)
		Assert.Equal("5/0 28/0", Actions("a.txt"))
		Assert.Equal(Errors, CInt(Member("NumErrors")))
		Run("FSyncPreview_FormClosed", Form, Nothing)
		EndJob()
	End Sub

	' A file whose source (root 1) gets a new copy from the target (root 2, copying): the skip takes it off the
	' file count once, also when the record that counted it comes before the copying one.
	<Fact>
	Public Sub Override_SkipCountsTheFileOffOnce()
		OpenPreview()
		Dim AdoNet As SPIAdoNet = OpenDB()
		AdoNet.ExecuteCmd("UPDATE FileHistory SET FileAction = 8 WHERE FileName = 'a.txt' AND RootNumber = 1")
		AdoNet.ExecuteCmd("UPDATE FileHistory SET FileAction = 5 WHERE FileName = 'a.txt' AND RootNumber = 2")
		AdoNet.Dispose()
		ShowRoot("a.txt")
		Dim Files As Integer = CInt(Member("NumFiles"))
		Override(2, False)
		Assert.Equal(Files - 1, CInt(Member("NumFiles")))
		Run("FSyncPreview_FormClosed", Form, Nothing)
		EndJob()
	End Sub

	' With a second target (root 3) a.txt is copied twice: the skip takes both copies off the bytes to copy, the undo adds both back.
	<Fact>
	Public Sub Override_SkipAndUndoCountEachCopyOnce()
		Dim AdoNet As SPIAdoNet = OpenDB()
		AdoNet.ExecuteCmd("INSERT INTO RootPaths (RelationId, RootNumber, RootPath, ServerId, AgentId, Flags) VALUES (1, 3, @Path, 0, 0, 0)", , , {Dst & "2"}, {"@Path"})
		AdoNet.ExecuteCmd("INSERT INTO RelationRulePaths (RelationId, RuleNumber, RootNumber, Action, Flags) VALUES (1, 1, 3, 5, 1)")
		AdoNet.Dispose()
		Directory.CreateDirectory(Dst & "2")
		OpenPreview()
		ShowRoot("a.txt")
		Dim Bytes As Long = CLng(Member("NumBytesToCopy"))
		Override(2, False)
		Assert.Equal("2/5 2/8 2/8", Actions("a.txt"))
		Assert.Equal(Bytes - 2 * 5, CLng(Member("NumBytesToCopy")))
		Override(6, False)
		Assert.Equal(Bytes, CLng(Member("NumBytesToCopy")))
		Run("FSyncPreview_FormClosed", Form, Nothing)
		EndJob()
	End Sub

	' The override menu of a grid row opened after one of the tree acts on that row alone, not on the node's files.
	<Fact>
	Public Sub Override_FromTheGridAfterTheTreeActsOnTheRow()
		OpenPreview()
		ShowRoot()
		Form.GetType.GetField("ContextMenuFromTree", AnyMember).SetValue(Form, True)
		Dim Grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(Member("FileGrid"), Infragistics.Win.UltraWinGrid.UltraGrid)
		Dim View As DataGridView = Grid
		Dim Row As Integer = Enumerable.Range(0, Grid.Rows.Count).First(Function(i) CStr(Grid.Rows(i).Cells("FileName").Value) = "a.txt")
		Dim Cell As Drawing.Rectangle = View.GetCellDisplayRectangle(View.Columns("FileName").Index, Row, False)
		GetType(Control).GetMethod("OnMouseDown", AnyMember).Invoke(Grid, {New MouseEventArgs(MouseButtons.Right, 1, Cell.X + Cell.Width \ 2, Cell.Y + Cell.Height \ 2, 0)})
		Override(2, False)
		Assert.Equal("2/5 2/8", Actions("a.txt"))
		Assert.Equal("5/0 9/0", Actions("c.txt"))
		Run("FSyncPreview_FormClosed", Form, Nothing)
		EndJob()
	End Sub

	' Run declined (the relations overlap, the question answered No): nothing starts and the routine stack is as before.
	<Fact>
	Public Sub RunFromPreview_DeclinedLeavesTheRoutineStack()
		OpenPreview()
		Dim Access As SyncDBAccess = CType(ModuleType.GetField("cSyncDBAccess", AnyMember).GetValue(Nothing), SyncDBAccess)
		Dim Root As DataRow = Access.Tables.RootPaths.NewRow
		Root("RelationId") = 2 : Root("RootNumber") = 1S : Root("RootPath") = Src & "\sub" : Root("ServerId") = 0 : Root("AgentId") = 0 : Root("Flags") = 0
		Access.Tables.RootPaths.Rows.Add(Root)
		Dim Entries As Integer = SPIMsgManager.cSPI.SPI_StackEntries
		Run("RunSynchronization")
		Assert.Equal(Entries, SPIMsgManager.cSPI.SPI_StackEntries)
		Assert.False(CBool(Member("SyncFired")))
		Run("FSyncPreview_FormClosed", Form, Nothing)
		Assert.Equal(2, EndJob())
	End Sub

	' Run from the preview: SyncFiles carries out the actions with the user's overrides: a.txt moved to the
	' target (the paths asked for, as the dialog offers them), c.txt skipped.
	<Fact>
	Public Sub RunFromPreview_CarriesOutTheOverrides()
		OpenPreview()
		ShowRoot("a.txt")
		Dim Answer As New System.Windows.Forms.Timer With {.Interval = 200}
		AddHandler Answer.Tick, Sub()
									For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList
										If Dialog.GetType.Name = "FSyncOverride" Then CType(Dialog.GetType.GetProperty("cmdOK", AnyMember).GetValue(Dialog, Nothing), Button).PerformClick()
									Next
								End Sub
		Answer.Start()
		Override(4, True)
		Answer.Stop()
		Assert.Equal("6/5 8/0", Actions("a.txt"))
		ShowRoot("c.txt")
		Override(2, False)
		Run("RunSynchronization")
		Assert.Equal(0, EndJob())
		Assert.Equal({"a.txt", "c.txt", "old.txt", "sub", Path.Combine("sub", "b.txt")}, Listing(Dst))
		Assert.Equal({"c.txt", "sub", Path.Combine("sub", "b.txt")}, Listing(Src))
		Assert.Equal("gamma", File.ReadAllText(Path.Combine(Dst, "c.txt")))
		Assert.Contains("rel run from the preview.", Query("SELECT EventDesc FROM JobLog").Cast(Of DataRow).Select(Function(r) CStr(r(0))))
	End Sub

	' Pick an archive version: the window lists the versions SyncFiles finds on the archive root (Src here) for the
	' file, saves the one picked, and the run from the preview copies that version.
	<Fact>
	Public Sub ArchiveVersion_ThePickedVersionIsCopied()
		File.WriteAllText(Path.Combine(Src, "c.txt~0001F.~~A"), "gamma 1")
		File.SetLastWriteTime(Path.Combine(Src, "c.txt~0001F.~~A"), New Date(2021, 3, 4, 5, 6, 7))
		Dim AdoNet As SPIAdoNet = OpenDB()
		AdoNet.ExecuteCmd("UPDATE RootPaths SET Flags = 512 WHERE RootNumber = 1")
		AdoNet.Dispose()
		OpenPreview()
		ShowRoot("c.txt")
		Dim Answer As New System.Windows.Forms.Timer With {.Interval = 200}, Ticks As Integer
		AddHandler Answer.Tick, Sub()
									Ticks += 1
									For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList
										Dim Control As Func(Of String, Object) = Function(n) Dialog.GetType.GetProperty(n, AnyMember).GetValue(Dialog, Nothing)
										If Dialog.GetType.Name = "FSyncOverride" Then CType(Control("cmdOK"), Button).PerformClick()
										If Dialog.GetType.Name <> "FSelectVersion" Then Continue For
										' The list is enabled once the versions came; without them the dialog is cancelled.
										If CType(Control("listVersions"), ListView).Enabled Then
											CType(Control("listVersions"), ListView).Items(0).Selected = True
											CType(Control("cmdSelect"), Button).PerformClick()
										ElseIf Ticks > 300 Then
											CType(Control("cmdCancel"), Button).PerformClick()
										End If
									Next
								End Sub
		Answer.Start()
		Override(8, True)
		Answer.Stop()
		Assert.Equal("10/5 9/0", Actions("c.txt"))
		' The source's history row (as the list shows it) takes the version's own date, to the second.
		Dim Access As SyncDBAccess = CType(ModuleType.GetField("cSyncDBAccess", AnyMember).GetValue(Nothing), SyncDBAccess)
		Assert.Equal(CDec(New Date(2021, 3, 4, 5, 6, 7).ToFileTime) / 1000, Access.Tables.FileHistory.Select("FileName = 'c.txt' AND RootNumber = 1")(0)("AlterDate"))
		Run("RunSynchronization")
		Assert.Equal(0, EndJob())
		Assert.Equal("gamma 1", File.ReadAllText(Path.Combine(Dst, "c.txt")))
	End Sub

	' Cancel: the job ends without copying anything.
	<Fact>
	Public Sub Cancel_EndsTheJob()
		OpenPreview()
		Run("FSyncPreview_FormClosed", Form, Nothing)
		Assert.Equal(2, EndJob())
		Assert.Equal({"c.txt", "old.txt"}, Listing(Dst))
	End Sub

	' The versions SyncFiles lists for a file (recVersionsList): version 0 is the current file and is not listed.
	<Fact>
	Public Sub VersionList_ShowsTheArchivedVersions()
		Common()
		Dim Versions As Form = CType(Activator.CreateInstance(Asm.GetType("SyncPreview.FSelectVersion"), BindingFlags.Instance Or BindingFlags.Public, Nothing, New Object() {"sub\b.txt"}, Nothing), Form)
		Dim Recs = {New SyncAsyncMsgs.AgentMsg_VersionsListRec With {.VersionNumber = 0, .EntryType = "P"c},
					New SyncAsyncMsgs.AgentMsg_VersionsListRec With {.VersionNumber = 3, .EntryType = "P"c, .FileSize = 4, .ModDate = New Date(2021, 3, 4).ToFileTime, .CreateDate = New Date(2021, 3, 4).ToFileTime}}
		Dim RecSize As Integer = Marshal.SizeOf(GetType(SyncAsyncMsgs.AgentMsg_VersionsListRec))
		Dim p As IntPtr = Marshal.AllocHGlobal(4 + 2 * RecSize)
		Try
			Marshal.StructureToPtr(New SyncAsyncMsgs.AgentMsg_VersionsListHdr With {.RecCnt = 2}, p, False)
			For i As Integer = 0 To 1
				Marshal.StructureToPtr(Recs(i), New IntPtr(p.ToInt64 + 4 + i * RecSize), False)
			Next
			Assert.True(CBool(Versions.GetType.GetMethod("SetVersions").Invoke(Versions, {p})))
		Finally
			Marshal.FreeHGlobal(p)
		End Try
		Dim List As ListView = CType(Versions.GetType.GetProperty("listVersions", AnyMember).GetValue(Versions, Nothing), ListView)
		Assert.Equal({"3"}, List.Items.Cast(Of ListViewItem).Select(Function(it) it.Text))
		Assert.Equal(New Date(2021, 3, 4).ToString("g"), List.Items(0).SubItems(2).Text)
	End Sub

	' Every action, of a file or a folder, overridden or not, has an icon of the list (grid, count panels, legend).
	<Fact>
	Public Sub Icons_EveryActionHasOne()
		Common()
		Form = CType(Activator.CreateInstance(Asm.GetType("SyncPreview.FSyncPreview"), True), Form)
		Run("BuildOverrideIcons")
		Dim Count As Integer = CType(Member("Icons16x16"), ImageList).Images.Count
		For Each Action As SyncCommon.SyncActions In [Enum].GetValues(GetType(SyncCommon.SyncActions))
			For Each Folder As Boolean In {False, True}
				Assert.InRange(CInt(Run("GetIconIndex", Action, Folder, True)), 0, Count - 1)
			Next
		Next
	End Sub

End Class
