Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTabControl
Imports SPICommonLib
Imports SPIDBLib
Imports SPILicenseLib.SPICrypto
Imports SyncCommonLib
Imports SyncDBLib
Imports SyncOptionsLib
Imports Xunit

' The Options dialog (SyncOptionsLib) against the SQL Server stand-in (127.0.0.1, port SPI_SQL_PORT,
' default 14333), opened as the desktop opens it and worked through its own controls. Runs under Xvfb.
<Collection("ConfigDB")>
Public Class SyncOptionsTests
	Implements IDisposable
	''' <summary>
	''' The host and port are joined with a comma, the form SQL Server accepts for a non-default
	''' port; Desktop and Query both connect with this value.
	''' </summary>
	Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")
	' The dialog saves the options into the suite's shared options file, which the desktop's tests
	' read too (a delete confirms only while ConfirmDelete is on); each test leaves it as it was.
	Private Shared ReadOnly OptionsFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "BravaDor", "EvriNor", "Options.xml")
	''' <summary>
	''' xUnit creates a new instance of the class for each test, so this snapshot is taken just
	''' before each test. Nothing means there was no file, and Dispose then deletes any file the
	''' test created.
	''' </summary>
	Private ReadOnly KeptOptions As Byte() = If(File.Exists(OptionsFile), File.ReadAllBytes(OptionsFile), Nothing)

	Public Sub Dispose() Implements IDisposable.Dispose
		If KeptOptions IsNot Nothing Then
			File.WriteAllBytes(OptionsFile, KeptOptions)
		ElseIf File.Exists(OptionsFile) Then
			File.Delete(OptionsFile)
		End If
	End Sub

	' A new configuration database, opened as the desktop opens it; the user confirms no deletes.
	Private Shared Function Desktop() As SyncCommon
		If Not SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.SPISync, "1.0", "1.0", False, SPICommon.AgentPgmIDs.cNone)
		SPIMsgManager.cSPI.NoUserInterface = True
		Dim AdoNet As New SPIAdoNet(SPIMsgManager.cSPI)
		AdoNet.SaveConnectionInfo("", Server, SyncUtilTests.NewConfigDB("opt"))
		' The test stops here unless OpenDatabase returns 0.
		Assert.Equal(0, AdoNet.OpenDatabase("", False, False))
		Dim Access As New SyncDBAccess(SPIMsgManager.cSPI, Nothing)
		Access.SetAdoNet(AdoNet)
		Dim Common As New SyncCommon(SPIMsgManager.cSPI, True, Access)
		' ShowOptions only works the FSyncOptions form, so turning these off means no other dialog
		' is opened that nobody would answer.
		Common.optConfirmDelete = False
		Common.optConfirmCancel = False
		Return Common
	End Function

	' Shows the dialog as the desktop does (New SyncOptions(cSPI, cSyncCommon).DisplayOptionsForm) and
	' works it with Steps, one a timer tick.
	Private Shared Sub ShowOptions(ByVal Common As SyncCommon, ByVal ParamArray Steps() As Action(Of Form))
		Dim Queue As New Queue(Of Action(Of Form))(Steps)
		' An exception inside the Tick handler would escape into the dialog's message loop. It is
		' stored here, the form is closed, and the exception is rethrown once DisplayOptionsForm
		' returns.
		Dim Failure As Exception = Nothing
		Using Tmr As New Timer With {.Interval = 100}
			AddHandler Tmr.Tick, Sub()
									 ' Ticks do nothing while no visible FSyncOptions form exists,
									 ' and they do nothing after a step has failed.
									 Dim F As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Name = "FSyncOptions" AndAlso x.Visible)
									 If F Is Nothing OrElse Failure IsNot Nothing Then Exit Sub
									 Try
										 ' Steps are consumed one per tick, in order. If no step
										 ' is left while the dialog is still visible, that counts
										 ' as a failure.
										 If Queue.Count = 0 Then Throw New Exception("The dialog stayed open.")
										 Queue.Dequeue()(F)
									 Catch ex As Exception
										 Failure = ex
										 F.Close()
									 End Try
								 End Sub
			Tmr.Start()
			' Runs while the timer drives the dialog. Using then disposes the timer, so its ticks
			' cannot reach a later test.
			Call New SyncOptions(SPIMsgManager.cSPI, Common).DisplayOptionsForm()
		End Using
		If Failure IsNot Nothing Then Throw New Exception("Step failed", Failure)
		' Steps left over mean something, such as an OK that succeeded too early, closed the
		' dialog before every step had run.
		Assert.True(Queue.Count = 0, "The dialog closed before its last " & Queue.Count & " steps.")
	End Sub

	Private Shared Function Ctl(ByVal F As Form, ByVal Name As String) As Control
		Return F.Controls.Find(Name, True)(0)
	End Function

	Private Shared Function Tab(ByVal Index As Integer) As Action(Of Form)
		Return Sub(F) CType(Ctl(F, "TabStrip"), UltraTabStripControl).SelectedTab = CType(Ctl(F, "TabStrip"), UltraTabStripControl).Tabs(Index)
	End Function

	Private Shared Function Click(ByVal Name As String) As Action(Of Form)
		Return Sub(F) CType(Ctl(F, Name), Button).PerformClick()
	End Function

	Private Shared Function Pick(ByVal Name As String, ByVal Text As String) As Action(Of Form)
		Return Sub(F)
				   Dim Combo As UltraComboEditor = CType(Ctl(F, Name), UltraComboEditor)
				   ' Selects by display text; when no item matches, First throws, and ShowOptions
				   ' reports this as a failed step.
				   Combo.SelectedIndex = Enumerable.Range(0, Combo.Items.Count).First(Function(i) Combo.Items(i).DisplayText = Text)
			   End Sub
	End Function

	Private Shared Function Type(ByVal Name As String, ByVal Text As String) As Action(Of Form)
		Return Sub(F) Ctl(F, Name).Text = Text
	End Function

	' The rows of a query, read on a connection of its own.
	Private Shared Function Query(ByVal Common As SyncCommon, ByVal Sql As String) As DataRowCollection
		Dim AdoNet As New SPIAdoNet(SPIMsgManager.cSPI)
		AdoNet.SaveConnectionInfo("", Server, Common.cAdoNet.SQLDBName)
		Dim T As New DataTable
		AdoNet.FillDataTable(Sql, Nothing, CommandType.Text, 600, Nothing, Nothing, False, T)
		' The rows stay readable after Dispose because they belong to the filled DataTable, not to
		' the connection.
		AdoNet.Dispose()
		Return T.Rows
	End Function

	''' <summary>
	''' Every row of the three tables is joined into one string, so comparing two dumps detects any
	''' write to those tables.
	''' </summary>
	Private Shared Function Dump(ByVal Common As SyncCommon) As String
		Dim Text As New Text.StringBuilder
		For Each Table As String In {"SPI_Control", "PriorityDefinitions", "FtpProfiles"}
			For Each Row As DataRow In Query(Common, "SELECT * FROM " & Table)
				Text.AppendLine(String.Join("|", Row.ItemArray))
			Next
		Next
		Return Text.ToString
	End Function

	Private Shared Function PriorityId(ByVal Common As SyncCommon, ByVal Name As String) As Integer
		Dim Rows As DataRowCollection = Query(Common, "SELECT PriorityId FROM PriorityDefinitions WHERE PriorityName = '" & Name & "'")
		' Returns 0 when no priority has that name, which the tests use to check that a priority
		' is absent.
		Return If(Rows.Count = 0, 0, CInt(Rows(0)(0)))
	End Function

	<Fact>
	Public Sub OK_SavesOptionsPriorityAndProfileTogether()
		Dim Common As SyncCommon = Desktop()
		' Options, a new priority and a new FTP profile are all changed in one session, so the
		' single OK must save all three.
		ShowOptions(Common, Tab(3), Sub(F) CType(Ctl(F, "nudMaxJobs"), UltraNumericEditor).Value = 4,
					Sub(F) CType(Ctl(F, "optReschedule"), UltraOptionSet).CheckedIndex = 1,
					Tab(4), Pick("comboPriorityList", "(New)"), Type("txtPriorityName", "Night"),
					Tab(5), Pick("comboFTPProfile", "(New)"), Pick("comboFTPConnectionType", "FTP / FTPS"), Type("txtProfileName", "Site"),
					Click("cmdOK"))
		' What the scheduler reads.
		Assert.Equal(4, Common.SyncControlValueGet("MaxJobs", 0))
		Assert.Equal(1, Common.SyncControlValueGet("RunMissedJobs", 0))
		Assert.NotEqual(0, PriorityId(Common, "Night"))
		Dim Profile As DataRow = Query(Common, "SELECT ProfileName, ConnectionType, Port, Passive FROM FtpProfiles")(0)
		' Only a name was entered for the profile; the connection type 1, port 21 and passive mode
		' shown here are what the dialog filled in for "FTP / FTPS".
		Assert.Equal({"Site", "1", "21", "True"}, Profile.ItemArray.Select(Function(v) CStr(v)).ToArray)
	End Sub

	<Fact>
	Public Sub Cancel_LeavesTheDatabaseAsItWas()
		Dim Common As SyncCommon = Desktop()
		Dim Before As String = Dump(Common)
		' The enabled Apply button shows that the dialog registered the changes as pending. Cancel
		' must still write nothing, and it must leave optConfirmDelete False in memory.
		ShowOptions(Common, Sub(F) CType(Ctl(F, "chkConfirmDeletes"), CheckBox).Checked = True,
					Tab(3), Sub(F) CType(Ctl(F, "nudMaxJobs"), UltraNumericEditor).Value = 7,
					Tab(4), Pick("comboPriorityList", "(New)"), Type("txtPriorityName", "Night"),
					Sub(F) Assert.True(Ctl(F, "cmdApply").Enabled), Click("cmdCancel"))
		Assert.Equal(Before, Dump(Common))
		Assert.False(Common.optConfirmDelete)
	End Sub

	<Fact>
	Public Sub Priority_AddedThenRemoved_OnlyWithAnotherDefault()
		Dim Common As SyncCommon = Desktop()
		ShowOptions(Common, Tab(4), Pick("comboPriorityList", "(New)"), Type("txtPriorityName", "Night"),
					Sub(F) CType(Ctl(F, "chkDefaultPriority"), CheckBox).Checked = True, Click("cmdOK"))
		Dim Night As Integer = PriorityId(Common, "Night")
		Assert.Equal(Night, Common.SyncControlValueGet("DefaultPriorityId", 0))
		' Removing the default priority: OK is refused until another one is the default.
		ShowOptions(Common, Tab(4), Pick("comboPriorityList", "Night"), Click("cmdRemove"), Click("cmdOK"),
					Sub(F) Assert.Equal(Night, PriorityId(Common, "Night")),
					Pick("comboPriorityList", "Low"), Sub(F) CType(Ctl(F, "chkDefaultPriority"), CheckBox).Checked = True, Click("cmdOK"))
		Assert.Equal(0, PriorityId(Common, "Night"))
		Assert.Equal(PriorityId(Common, "Low"), Common.SyncControlValueGet("DefaultPriorityId", 0))
	End Sub

	<Fact>
	Public Sub FtpProfile_ProxyCredentialsAreStoredEncrypted()
		Dim Common As SyncCommon = Desktop()
		ShowOptions(Common, Tab(5), Pick("comboFTPProfile", "(New)"), Pick("comboFTPConnectionType", "SFTP"), Type("txtProfileName", "Backup"),
					Pick("comboProxyType", "Socks5"), Type("txtProxyHostName", "127.0.0.1"), Type("txtProxyLoginName", "proxyuser"),
					Type("txtProxyPassword", "secret"), Click("cmdOK"))
		Dim Profile As DataRow = Query(Common, "SELECT ConnectionType, Port, ProxyType, ProxyPort, ProxyUserName, ProxyPassword FROM FtpProfiles")(0)
		' Choosing SFTP and Socks5 filled in the ports, 22 for the server and 1080 for the proxy;
		' the connection type and proxy type are stored as 2 and 3.
		Assert.Equal({2, 22, 3, 1080}, {Profile(0), Profile(1), Profile(2), Profile(3)}.Select(Function(v) CInt(v)).ToArray)
		Assert.DoesNotContain("proxyuser", CStr(Profile(4)))
		' The user name decodes with argument 1 and the password with argument 2.
		Assert.Equal({"proxyuser", "secret"}, {Symmetric.TranslateFrom(CStr(Profile(4)), 1), Symmetric.TranslateFrom(CStr(Profile(5)), 2)})
		' Reopened, the dialog shows them plain; removed, the profile is gone.
		ShowOptions(Common, Tab(5), Sub(F) Assert.Equal("proxyuser", Ctl(F, "txtProxyLoginName").Text), Click("cmdFTPRemove"), Click("cmdOK"))
		Assert.Equal(0, Query(Common, "SELECT * FROM FtpProfiles").Count)
	End Sub

	<Fact>
	Public Sub FtpProfile_StoresModernTlsBesidesTheTickedOldOnes()
		Dim Common As SyncCommon = Desktop()
		ShowOptions(Common, Tab(5), Pick("comboFTPProfile", "(New)"), Pick("comboFTPConnectionType", "FTP / FTPS"), Type("txtProfileName", "Site"),
					Sub(F) CType(Ctl(F, "ckbSSL30"), CheckBox).Checked = False, Click("cmdOK"))
		' TLS 1.0 (2), 1.1 (4) and 1.2 (8); SSL 3.0 (1) is not ticked.
		Assert.Equal(14, CInt(Query(Common, "SELECT TlsProtocols FROM FtpProfiles")(0)(0)))
	End Sub

	<Fact>
	Public Sub FailedSave_WritesNoTable()
		Dim Common As SyncCommon = Desktop()
		' Another desktop saves a profile under the id this dialog gives its new one, so the second
		' table of the save fails after the first (the priorities) was written.
		ShowOptions(Common, Tab(4), Pick("comboPriorityList", "(New)"), Type("txtPriorityName", "Night"),
					Tab(5), Pick("comboFTPProfile", "(New)"), Pick("comboFTPConnectionType", "FTP / FTPS"),
					Sub(F) Common.cAdoNet.ExecuteCmd("INSERT INTO FtpProfiles (FtpProfileID, ProfileName) VALUES (1, 'Other')"),
					Click("cmdOK"), Sub(F) Assert.True(F.Visible), Click("cmdCancel"))
		' The priority written first is gone as well, so a failing save leaves no part of it
		' behind.
		Assert.Equal(0, PriorityId(Common, "Night"))
		Assert.Equal("Other", CStr(Query(Common, "SELECT ProfileName FROM FtpProfiles")(0)(0)))
	End Sub

	<Fact>
	Public Sub ResetTracing_ClearsTheTraceFlagsOfSchedulesAndServers()
		Dim Common As SyncCommon = Desktop()
		' The & operator writes the hex Integer as decimal text, 20353 here and 396805 below.
		Common.cAdoNet.ExecuteCmd("INSERT INTO Schedules (ScheduleId, ScheduleName, Flags) VALUES (1, 'Nightly', " & &H4F81 & ")")
		Common.cAdoNet.ExecuteCmd("INSERT INTO Servers (ServerId, ServerName, Flags) VALUES (1, 'Here', " & &H60E05 & ")")
		' The flags are checked after Cancel, so Reset Tracing writes to the database at once
		' instead of waiting for OK; it also unticks chkTraceJobs in the dialog.
		ShowOptions(Common, Tab(1), Sub(F) CType(Ctl(F, "chkTraceJobs"), CheckBox).Checked = True, Click("cmdResetTracing"),
					Sub(F) Assert.False(CType(Ctl(F, "chkTraceJobs"), CheckBox).Checked), Click("cmdCancel"))
		' Of the stored values, the schedule keeps only bit 0 (1), and the server keeps bits 0 and
		' 2 (5).
		Assert.Equal(1, CInt(Query(Common, "SELECT Flags FROM Schedules")(0)(0)))
		Assert.Equal(5, CInt(Query(Common, "SELECT Flags FROM Servers")(0)(0)))
	End Sub
End Class
