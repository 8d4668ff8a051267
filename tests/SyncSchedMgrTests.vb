Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' SyncSchedMgr's jobs against the SQL Server stand-in (127.0.0.1, port SPI_SQL_PORT, default 14333), on
''' a database holding the scheduler alpha and a job runner's logon. The program's module and forms are
''' Friend, so they are reached by name; its globals are set as AppInit sets them. Runs under Xvfb.
''' </summary>
<Collection("ConfigDB")>
Public Class SyncSchedMgrTests

	''' <summary>
	''' Every type the tests reach by reflection is resolved from this assembly, and ModuleType is
	''' the module whose shared fields SetGlobal writes and the tests read back.
	''' </summary>
	Private Shared ReadOnly Asm As Assembly = Assembly.Load("SyncSchedMgr")
	Private Shared ReadOnly ModuleType As Type = Asm.GetType("SyncSchedMgr.MSyncSchedMgr")
	''' <summary>
	''' One set of flags serves GetField, GetMethod and GetProperty alike, so the same helpers reach
	''' the module's shared members and a form's instance members.
	''' </summary>
	Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
	Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")

	''' <summary>
	''' The shared SPICommon is built only once per process, but NoUserInterface is set again on
	''' every call, so each caller gets it set.
	''' </summary>
	Private Shared Function Common() As SPICommon
		If Not SPIMsgManager.IsSPICommonInitialized Then
			SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.cNone)
		End If
		SPIMsgManager.cSPI.NoUserInterface = True
		Return SPIMsgManager.cSPI
	End Function

	''' <summary>
	''' Each call opens a new SPIAdoNet of its own; MakeDB and ReadBack dispose it, while Start
	''' hands it to the program's globals.
	''' </summary>
	Private Shared Function Open(ByVal DBName As String) As SyncDBAccess
		Dim AdoNet As New SPIAdoNet(Common())
		AdoNet.SaveConnectionInfo("", Server, DBName)
		Return New SyncDBAccess(Common(), AdoNet)
	End Function

	' A configuration database with the scheduler alpha (10.0.0.1:5000) and a job runner on alpha.
	Private Shared Function MakeDB() As String
		Dim Name As String = SyncUtilTests.NewConfigDB("schedmgr")
		Dim Access As SyncDBAccess = Open(Name)
		Access.DataAdapterFill(Access.Tables.AgentLogons)
		' Only the first row has AgentPgmID 3, which is what ReadBack and the scheduler list
		' select; the second row (AgentPgmID 12) is why the list is expected to show 1, not 2.
		Access.Tables.AgentLogons.Rows.Add(3, "alpha", "", "10.0.0.1", 5000, 0, Now, DBNull.Value, 0)
		Access.Tables.AgentLogons.Rows.Add(12, "alpha", "{job}", "10.0.0.1", 5001, 7, Now, DBNull.Value, 0)
		Access.DataAdapterUpdate(Access.Tables.AgentLogons)
		Access.AdoNet.Dispose()
		Return Name
	End Function

	' The database loaded into SyncSchedMgr's globals as AppInit loads them.
	Private Shared Function Start() As String
		Dim Name As String = MakeDB()
		Dim Access As SyncDBAccess = Open(Name)
		SetGlobal("cAdoNet", Access.AdoNet)
		SetGlobal("cSyncDBAccess", Access)
		' SyncCommon is built on the same Access that was just stored, so the module and
		' SyncCommon share one connection.
		SetGlobal("cSyncCommon", New SyncCommonLib.SyncCommon(Common(), True, Access))
		SetGlobal("fDesktop", NewForm("FSPISchedMgr"))
		' SyncCommonLib.fDesktop is read back from the module field so both refer to the one form
		' instance created above.
		SyncCommonLib.fDesktop = ModuleType.GetField("fDesktop", AnyMember).GetValue(Nothing)
		Return Name
	End Function

	' The scheduler rows the database holds now, read on a connection of its own.
	Private Shared Function ReadBack(ByVal DBName As String) As DataRow()
		Dim Access As SyncDBAccess = Open(DBName)
		Access.DataAdapterFill(Access.Tables.AgentLogons)
		Access.AdoNet.Dispose()
		' On a database from MakeDB this gives one row, and none once that row has been deleted on
		' another connection.
		Return Access.Tables.AgentLogons.Select("AgentPgmID = 3")
	End Function

	Private Shared Sub SetGlobal(ByVal Name As String, ByVal Value As Object)
		ModuleType.GetField(Name, AnyMember).SetValue(Nothing, Value)
	End Sub

	Private Shared Function Run(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		' A Type means a shared (module) method, invoked with no instance; anything else is
		' invoked as an instance method. GetMethod looks the name up alone, so it needs a name
		' that is not overloaded.
		Dim T As Type = If(TypeOf Target Is Type, CType(Target, Type), Target.GetType)
		Return T.GetMethod(Name, AnyMember).Invoke(If(TypeOf Target Is Type, Nothing, Target), Args)
	End Function

	Private Shared Function Member(ByVal Target As Object, ByVal Name As String) As Object
		Return Target.GetType.GetProperty(Name, AnyMember).GetValue(Target)
	End Function

	Private Shared Function NewForm(ByVal Name As String) As Form
		' The True lets Activator use a non-public constructor.
		Return CType(Activator.CreateInstance(Asm.GetType("SyncSchedMgr." & Name), True), Form)
	End Function

	' The messages shown while Action runs (SPIMsgBox writes each into the trace).
	Private Shared Function Shown(ByVal Action As Action) As String()
		Dim Log As SPILog = Common().cSPILog
		' A fresh folder per call, so the log read below holds only the lines written while Action
		' ran.
		Dim Folder As String = Path.Combine(Path.GetTempPath(), "schedmgr" & Guid.NewGuid.ToString("N"))
		Dim OldFolder As String = Log.LogFolder, OldPrefix As String = Log.LogFileNamePrefix
		Log.LogFolder = Folder & "/" : Log.LogFileNamePrefix = "schedmgr"
		Log.LogStart(False, False)
		Try
			Action()
		Finally
			' Stopping and restoring in Finally puts the shared log back even when Action throws;
			' the file is only read afterwards.
			Log.LogStop()
			Log.LogFolder = OldFolder : Log.LogFileNamePrefix = OldPrefix
		End Try
		Return File.ReadAllLines(Path.Combine(Folder, "schedmgr.log")).Where(Function(l) l.Contains(" MsgBox: ")).ToArray
	End Function

	<Fact>
	Public Sub Start_ListsTheSchedulersOfTheDatabase()
		Dim Name As String = MakeDB()
		' SyncSchedMgr.exe runs as its own process under mono, given the server after /I and the
		' database after /D; its redirected standard output is where the trace lines are read.
		Dim Info As New ProcessStartInfo("mono", String.Format("""{0}"" /I{1} /D{2} /T", Path.Combine(Path.GetDirectoryName(Asm.Location), "SyncSchedMgr.exe"), Server, Name)) With {
			.UseShellExecute = False, .RedirectStandardOutput = True}
		Dim Found As String = Nothing
		Using Program As Process = Process.Start(Info)
			' The form shows the list once AppInit and the load are through; the trace says how many.
			Dim Reader As Task = Task.Run(Sub()
				                              ' The loop stops at end of output (Nothing) or at
				                              ' the count line. Reading on a task lets the wait
				                              ' below give up after 90 seconds; Found then holds
				                              ' the last line read, and the assertions fail on it.
				                              Do
					                              Found = Program.StandardOutput.ReadLine()
				                              Loop Until Found Is Nothing OrElse Found.EndsWith(" Schedulers found.")
			                              End Sub)
			Reader.Wait(TimeSpan.FromSeconds(90))
			' The program keeps running with its form open, so it is killed once the line has been
			' read or the wait has run out.
			If Not Program.HasExited Then Program.Kill()
		End Using
		Assert.NotNull(Found)
		Assert.EndsWith(" 1 Schedulers found.", Found)
	End Sub

	<Fact>
	Public Sub EditedRow_IsSavedFromTheList()
		Dim Name As String = Start()
		Dim F As Form = NewForm("FSPISchedMgr")
		Run(F, "LoadSchedulers")
		Dim Grid As DataGridView = CType(Member(F, "grdSchedulers"), DataGridView)
		Assert.Equal(1, Grid.Rows.Count)
		Assert.Equal("alpha", Grid(0, 0).Value)
		Grid(1, 0).Value = "10.0.0.2"
		' Setting Value from code raises no CellEndEdit, so the handler is called by hand as the
		' grid would call it.
		Run(F, "grdSchedulers_CellEndEdit", Grid, New DataGridViewCellEventArgs(1, 0))
		Run(F, "cmdSave_Click", F, EventArgs.Empty)
		' ReadBack uses a connection of its own, so this proves the save reached the database and
		' not just the form's table.
		Assert.Equal("10.0.0.2", ReadBack(Name).Single()("AgentIPAddr"))
		Assert.Equal("10.0.0.2", Grid(1, 0).Value)
	End Sub

	<Fact>
	Public Sub Save_OfARowDeletedElsewhere_RevertsTheRow()
		Dim Name As String = Start()
		Run(ModuleType, "SchedulersLoadRows")
		Dim Row As DBTables.AgentLogonsRow = CType(ModuleType.GetField("SchedulerRows").GetValue(Nothing), DBTables.AgentLogonsRow()).Single()
		Dim Other As SyncDBAccess = Open(Name)
		Other.DataAdapterFill(Other.Tables.AgentLogons)
		' The row is deleted on another connection after SchedulersLoadRows, so the program's copy
		' still holds it when the edit is saved.
		Other.Tables.AgentLogons.Select("AgentPgmID = 3").Single().Delete()
		Other.DataAdapterUpdate(Other.Tables.AgentLogons)
		Row.AgentIPAddr = "10.0.0.3"
		' One message, the row back to Unchanged with its loaded address, and still no row in the
		' database: the failed save neither keeps the edit nor inserts the row again.
		Assert.Single(Shown(Sub() Run(ModuleType, "SchedulersSaveUpdates")))
		Assert.Equal(DataRowState.Unchanged, Row.RowState)
		Assert.Equal("10.0.0.1", Row.AgentIPAddr)
		Assert.Empty(ReadBack(Name))
	End Sub

	' A save and a reload that fail (the table is gone) close the connection, and the failed reload
	' keeps none of the rows it cleared.
	<Fact>
	Public Sub FailedSaveAndReload_CloseTheConnection_AndListNoClearedRows()
		Dim Name As String = Start()
		Run(ModuleType, "SchedulersLoadRows")
		CType(ModuleType.GetField("SchedulerRows").GetValue(Nothing), DBTables.AgentLogonsRow()).Single().AgentIPAddr = "10.0.0.3"
		Dim Other As SyncDBAccess = Open(Name)
		Other.AdoNet.ExecuteCmd("DROP TABLE AgentLogons")
		Other.AdoNet.Dispose()
		' The connection object is taken before the calls, so both checks look at the one the
		' program uses.
		Dim Conn As Data.SqlClient.SqlConnection = CType(ModuleType.GetField("cAdoNet", AnyMember).GetValue(Nothing), SPIAdoNet).SQLDBConnection
		Run(ModuleType, "SchedulersSaveUpdates")
		Assert.Equal(ConnectionState.Closed, Conn.State)
		Run(ModuleType, "SchedulersLoadRows")
		Assert.Equal(ConnectionState.Closed, Conn.State)
		Assert.Empty(CType(ModuleType.GetField("SchedulerRows").GetValue(Nothing), DBTables.AgentLogonsRow()))
	End Sub

	' The scheduler service registered here: Start brings it up (it logs on to its database), Status shows
	' it running, Stop ends its process and Status shows it stopped.
	<Fact>
	Public Sub ServiceCommands_StartStopAndShowTheScheduler()
		Start()
		Dim DB As String = SyncUtilTests.NewConfigDB("schedsvc")
		' Reflection writes ByRef results back into the array, so StatusArgs(2) holds the status
		' text after each call.
		Dim StatusArgs() As Object = {Environment.MachineName, Nothing, ""}
		Using Service As New RegisteredService(Path.GetDirectoryName(Asm.Location), "EvriNorScheduler", String.Format("SyncScheduler.exe /I{0} /D{1}", Server, DB))
			Assert.Empty(Shown(Sub() Assert.True(CBool(Run(ModuleType, "SchedulerStart", Environment.MachineName, Nothing)))))
			' As the assertions require, SchedulerStatus returns 4 while the service runs and 1
			' once it is stopped.
			Assert.Equal(4, CInt(Run(ModuleType, "SchedulerStatus", StatusArgs)))
			Assert.Equal(SPIMsgManager.SPI_Msg(2854), StatusArgs(2))
			Dim Until As Date = Date.UtcNow.AddSeconds(60)
			' Up to 60 seconds, in 500 ms steps, for the started scheduler to write its own row
			' into DB.
			Do While ReadBack(DB).Length = 0 AndAlso Date.UtcNow < Until
				Threading.Thread.Sleep(500)
			Loop
			Assert.Equal(Environment.MachineName, ReadBack(DB).Single()("Computer"))
			' The process id is taken before Stop so Ended can check afterwards that that very
			' process is gone.
			Dim Pid As Integer = Service.Pid()
			Assert.True(CBool(Run(ModuleType, "SchedulerStop", Environment.MachineName, Nothing)))
			Assert.True(RegisteredService.Ended(Pid))
			Assert.Equal(1, CInt(Run(ModuleType, "SchedulerStatus", StatusArgs)))
		End Using
	End Sub

	' Another machine's services can't be reached: each command reports that and returns.
	<Fact>
	Public Sub ServiceCommands_OnAnotherMachine_ReportTheFailure()
		Start()
		Dim Args() As Object = {"otherhost", Nothing}
		Dim StatusArgs() As Object = {"otherhost", Nothing, ""}
		Dim Messages() As String = Shown(Sub()
			                                 Assert.False(CBool(Run(ModuleType, "SchedulerStart", Args)))
			                                 Assert.False(CBool(Run(ModuleType, "SchedulerStop", Args)))
			                                 Assert.Equal(-1, CInt(Run(ModuleType, "SchedulerStatus", StatusArgs)))
		                                 End Sub)
		' The three calls show two messages between them, and the second of those carries message
		' 2850, while Status hands its text back through StatusArgs(2).
		Assert.Equal(2, Messages.Length)
		Assert.Contains(SPIMsgManager.SPI_Msg(2850), Messages(1))
		Assert.Equal(SPIMsgManager.SPI_Msg(1851), StatusArgs(2))
	End Sub

	<Fact>
	Public Sub BrowseComputer_WithoutAShellAnswersCancelled()
		Start()
		Dim Browse As Object = Activator.CreateInstance(Asm.GetType("SyncSchedMgr.SPIBrowse"), True)
		Dim Result As String = Nothing
		' With no shell to browse in, the call shows no message and answers an empty string.
		Assert.Empty(Shown(Sub() Result = CStr(Run(Browse, "SPI_BrowseComputer", Nothing, ""))))
		Assert.Equal("", Result)
	End Sub

	' Domain mode: a user id without a domain is refused; ".\" stands for this computer, and the
	' password left as shown is the one handed in.
	<Fact>
	Public Sub Logon_AsksForADomainUserAndKeepsTheOldPassword()
		Start()
		' "tester" has no domain and is refused, so the form stays open; the next tick then enters
		' ".\tester".
		Dim Tries As New Queue(Of String)({"tester", ".\tester"})
		Dim Tmr As New Timer With {.Interval = 200}
		AddHandler Tmr.Tick, Sub()
			                     ' Each tick answers the visible logon form once, and stops
			                     ' answering once both tries are used.
			                     Dim F As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Visible AndAlso o.Name = "FSPIGenericLogon")
			                     If F Is Nothing OrElse Tries.Count = 0 Then Exit Sub
			                     F.Controls("txtUserId").Text = Tries.Dequeue()
			                     CType(F.Controls("cmdOK"), Button).PerformClick()
		                     End Sub
		Tmr.Start()
		Dim Args() As Object = {"", "old", False, "", True}
		Using Logon As New SyncCommonLib.FSPIGenericLogon
			' The timer's ticks come while ShowForm is still running, so the form's own message
			' loop drives the answers; the ByRef user id and password come back in Args(0) and
			' Args(1).
			Run(Logon, "ShowForm", Args)
			Tmr.Dispose()
			Assert.False(CBool(Member(Logon, "Cancel")))
		End Using
		Assert.Equal(0, Tries.Count)
		' ".\" is replaced by this computer's name, while the password stays the "old" one handed
		' in.
		Assert.Equal(Environment.MachineName & "\tester", Args(0))
		Assert.Equal("old", Args(1))
	End Sub

End Class
