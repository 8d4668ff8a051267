Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' DorriLix's jobs (alert recipients, SMTP profiles, the test mail) against the SQL Server stand-in
''' (127.0.0.1, port SPI_SQL_PORT, default 14333) and an SMTP sink started here. The program's
''' module and forms are Friend, so they are reached by name; its globals are set as AppInit sets them.
''' </summary>
Public Class DorriLixTests

	Private Shared ReadOnly Asm As Assembly = Assembly.Load("DorriLix")
	Private Shared ReadOnly ModuleType As Type = Asm.GetType("DorriLix.M_DorriLix")
	''' <summary>
	''' These flags cover every access level and both shared and instance members, so one lookup
	''' finds Friend and Private fields, methods and properties.
	''' </summary>
	Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
	''' <summary>
	''' Root is two folders above the test assembly's folder; StartSink finds the sink script below
	''' it.
	''' </summary>
	Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(DorriLixTests).Assembly.Location), "..", ".."))

	Private Shared Function Common() As SPICommon
		If Not SPIMsgManager.IsSPICommonInitialized Then
			SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.SPISync, "1.0", "1.0", False, SPICommon.AgentPgmIDs.DorriLix)
		End If
		' Every call sets NoUserInterface, whichever test created the shared instance.
		SPIMsgManager.cSPI.NoUserInterface = True
		Return SPIMsgManager.cSPI
	End Function

	Private Shared Function OpenDB(ByVal Name As String) As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(Common())
		AdoNet.SaveConnectionInfo("", "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333"), Name)
		' The test stops here unless OpenDatabase returns 0.
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		Return AdoNet
	End Function

	' A new database with the two tables, loaded into DorriLix's globals as AppInit loads them.
	Private Shared Function Start() As String
		Dim Name As String = "dorrilix" & Guid.NewGuid.ToString("N")
		Dim AdoNet As SPIAdoNet = OpenDB(Name)
		Dim Access As New SyncDBAccess(Common(), AdoNet)
		' Each table is created from DDL generated from its typed DataTable, then its adapter is
		' prepared and filled, which leaves it empty.
		For Each Table As DataTable In {Access.Tables.AlertData, Access.Tables.SmtpProfiles}
			AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Table, False))
			Access.DataAdapterInit(Table)
			Access.DataAdapterFill(Table, False, 0)
		Next
		' The connection and the table access go into the module's fields, where the dialogs and
		' module routines below read them.
		SetGlobal("cAdoNet", AdoNet)
		SetGlobal("cSyncDBAccess", Access)
		Return Name
	End Function

	' The table as the database holds it now, read on a connection of its own.
	Private Shared Function ReadBack(ByVal DBName As String, ByVal TableName As String) As DataRowCollection
		' A separate connection reads what was written to the database, not the rows held in the
		' globals.
		Dim AdoNet As SPIAdoNet = OpenDB(DBName)
		Dim Access As New SyncDBAccess(Common(), AdoNet)
		Dim Table As DataTable = Access.Tables.Tables(TableName)
		Access.DataAdapterFill(Table, False, 0)
		AdoNet.Dispose()
		' The rows stay in the DataTable after the connection is disposed.
		Return Table.Rows
	End Function

	Private Shared Sub SetGlobal(ByVal Name As String, ByVal Value As Object)
		' The target is Nothing because the module's fields are shared.
		ModuleType.GetField(Name, AnyMember).SetValue(Nothing, Value)
	End Sub

	Private Shared Function Run(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
		' With no target the module's shared method is called; otherwise the form's own method is.
		Dim T As Type = If(Target Is Nothing, ModuleType, Target.GetType)
		Return T.GetMethod(Name, AnyMember).Invoke(Target, Args)
	End Function

	' The dialog mode as FDorriLix sets it (FromFunc.frmAlert_*).
	Private Shared Sub SetMode(ByVal FromFuncMember As String)
		' The member name is parsed against the nested UserFunctionCodes enum, and its integer
		' value is stored in the field the dialogs are given before they load.
		SetGlobal("m_UserFunction", CInt([Enum].Parse(ModuleType.GetNestedType("UserFunctionCodes"), FromFuncMember)))
	End Sub

	Private Shared Function NewForm(ByVal Name As String) As Form
		' True allows a non-public constructor.
		Dim F As Form = CType(Activator.CreateInstance(Asm.GetType("DorriLix." & Name), True), Form)
		' The Load handler is called directly because the form is never shown, and Load does not
		' fire until a form is shown.
		Run(F, Name & "_Load", F, EventArgs.Empty)
		Return F
	End Function

	Private Shared Function Ctl(ByVal F As Form, ByVal Name As String) As Control
		' Controls are read as properties of the form.
		Return CType(F.GetType.GetProperty(Name, AnyMember).GetValue(F), Control)
	End Function

	Private Shared Sub Fill(ByVal F As Form, ByVal ParamArray NamesAndTexts() As String)
		' Names and texts come in pairs, so an odd count would index past the end.
		For i As Integer = 0 To NamesAndTexts.Length - 1 Step 2
			Ctl(F, NamesAndTexts(i)).Text = NamesAndTexts(i + 1)
		Next
	End Sub

	Private Shared Sub AddProfile(ByVal Name As String, ByVal Port As Integer, ByVal User As String, ByVal Password As String)
		' The arguments are positional: the profile name, an empty value, the sender address and
		' name, the loopback server, the port, the user and the password.
		Run(Nothing, "AddNewProfileRow", Name, "", "alerts@example.com", "Alerts", "127.0.0.1", Port, User, Password)
	End Sub

	<Fact>
	Public Sub AlertRecipient_AddedEditedAndDeletedThroughTheDialog()
		Dim DBName As String = Start()
		AddProfile("Office", 25, "", "")

		SetMode("frmAlert_AddButton")
		Dim Dlg As Form = NewForm("F_AddUser")
		Fill(Dlg, "txtUserName", "Ann", "txtEmailAddr", "ann@example.com", "cmbProfile", "Office")
		Run(Dlg, "btnOK_Click", Dlg, EventArgs.Empty)
		Dim Rows As DataRowCollection = ReadBack(DBName, "AlertData")
		Assert.Equal(1, Rows.Count)
		' LastAlterUser is stamped with the logon id of the current user.
		Assert.Equal({"Ann", "ann@example.com", "Office", Common().SPI_GetLogonId()},
		             {Rows(0)("AlertName"), Rows(0)("AlertAddress"), Rows(0)("AlertProfile"), Rows(0)("LastAlterUser")})

		' Adding a name that is there already changes that recipient.
		SetMode("frmAlert_AddButton")
		Dlg = NewForm("F_AddUser")
		Fill(Dlg, "txtUserName", "Ann", "txtEmailAddr", "ann@example.org", "cmbProfile", "Office")
		Run(Dlg, "btnOK_Click", Dlg, EventArgs.Empty)
		Rows = ReadBack(DBName, "AlertData")
		Assert.Equal(1, Rows.Count)
		Assert.Equal("ann@example.org", Rows(0)("AlertAddress"))

		SetMode("frmAlert_Edit")
		' Row 0 is the recipient the edit dialog opens on.
		SetGlobal("m_rowAlertData", 0)
		Dlg = NewForm("F_AddUser")
		' On load, the edit dialog fills the profile box from the existing row.
		Assert.Equal("Office", Ctl(Dlg, "cmbProfile").Text)
		Fill(Dlg, "txtUserName", "Anna", "txtEmailAddr", "anna@example.com")
		Run(Dlg, "btnOK_Click", Dlg, EventArgs.Empty)
		Rows = ReadBack(DBName, "AlertData")
		' The name itself was changed from Ann to Anna, and the change is written to the same row.
		Assert.Equal({"Anna", "anna@example.com"}, {Rows(0)("AlertName"), Rows(0)("AlertAddress")})

		SetGlobal("m_rowAlertData", 0)
		' DeleteAlertRow deletes row 0 and returns True.
		Assert.True(CBool(Run(Nothing, "DeleteAlertRow")))
		Assert.Equal(0, ReadBack(DBName, "AlertData").Count)
	End Sub

	<Fact>
	Public Sub SmtpProfile_CredentialsEncrypted_RenameCarriedToRecipients_Deleted()
		Dim DBName As String = Start()

		SetMode("frmAlert_AddProfile")
		Dim Dlg As Form = NewForm("F_AddProfile")
		Fill(Dlg, "txtProfileName", "Office", "txtSMTPServer", "127.0.0.1", "txtSenderName", "Alerts",
		     "txtSenderAddress", "alerts@example.com", "txtUserName", "mailer", "txtPassword", "s3cret", "txtConfirmPswd", "s3cret")
		Run(Dlg, "btnOK_Click", Dlg, EventArgs.Empty)
		Dim Profile As DataRow = ReadBack(DBName, "SmtpProfiles")(0)
		Assert.Equal("alerts@example.com", Profile("ReplyAddress"))
		' Both credentials are stored encrypted, and each is translated back with the same second
		' argument it was written with, 1 for the user and 2 for the password.
		Assert.NotEqual("mailer", Profile("SmtpRegister1"))
		Assert.NotEqual("s3cret", Profile("SmtpRegister2"))
		Assert.Equal("mailer", SPILicenseLib.SPICrypto.Symmetric.TranslateFrom(CStr(Profile("SmtpRegister1")), 1))
		Assert.Equal("s3cret", SPILicenseLib.SPICrypto.Symmetric.TranslateFrom(CStr(Profile("SmtpRegister2")), 2))

		Run(Nothing, "AddNewAlertRow", "Ann", "ann@example.com", "Office")
		' Bob names a profile that has no row, so the rename below must leave him alone.
		Run(Nothing, "AddNewAlertRow", "Bob", "bob@example.com", "Other")
		SetMode("frmAlert_EditProfile")
		SetGlobal("m_rowSMTPProfiles", 0)
		Dlg = NewForm("F_AddProfile")
		' The edit leaves the user and password boxes untouched and changes only the profile name,
		' which is the key.
		Fill(Dlg, "txtProfileName", "Head office", "txtSMTPServer", "127.0.0.1", "txtSenderName", "Alerts",
		     "txtSenderAddress", "alerts@example.com")
		Run(Dlg, "btnOK_Click", Dlg, EventArgs.Empty)
		Dim Profiles As DataRowCollection = ReadBack(DBName, "SmtpProfiles")
		Assert.Equal({"Head office"}, Profiles.Cast(Of DataRow).Select(Function(r) CStr(r("ProfileId"))).ToArray)
		Dim Alerts As DataRowCollection = ReadBack(DBName, "AlertData")
		' The rename is carried to recipients of the old name only.
		Assert.Equal("Head office", Alerts.Find("Ann")("AlertProfile"))
		Assert.Equal("Other", Alerts.Find("Bob")("AlertProfile"))

		SetGlobal("m_rowSMTPProfiles", 0)
		Assert.True(CBool(Run(Nothing, "DeleteProfileRow")))
		Assert.Equal(0, ReadBack(DBName, "SmtpProfiles").Count)
		' With the table already empty, a second delete returns False.
		Assert.False(CBool(Run(Nothing, "DeleteProfileRow")))
	End Sub

	' An SMTP sink on a free port, storing mails in Folder.
	Private Shared Function StartSink(ByVal Folder As String, ByRef Port As Integer) As Process
		' Port 0 lets the system choose a free port; the listener is stopped so the sink can bind
		' to that port.
		Dim Probe As New TcpListener(IPAddress.Loopback, 0)
		Probe.Start()
		Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
		Probe.Stop()
		Dim Sink As Process = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" {1} ""{2}""",
		                      Path.Combine(Root, "stubs", "smtpsink", "smtpsink.py"), Port, Folder)) With {.UseShellExecute = False})
		' The loop polls up to 50 times, 100 ms apart (about 5 seconds), until a connection
		' succeeds; if none does, the sink is returned anyway and the test fails later.
		For i As Integer = 1 To 50
			Try
				Using C As New TcpClient("127.0.0.1", Port)
				End Using
				Exit For
			Catch ex As SocketException
				Threading.Thread.Sleep(100)
			End Try
		Next
		Return Sink
	End Function

	<Fact>
	Public Sub SendTestMsg_DeliversTheComposedMailThroughTheRecipientsProfile()
		Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "dorrilix" & Guid.NewGuid.ToString("N"))).FullName
		Dim Port As Integer
		Dim Sink As Process = StartSink(Folder, Port)
		Try
			Start()
			AddProfile("Office", Port, "mailer", "s3cret")
			Run(Nothing, "AddNewAlertRow", "Ann", "ann@example.com", "Office")
			' The main form is created without its Load handler; ShowAlertData alone fills the
			' recipient list.
			Dim Main As Form = CType(Activator.CreateInstance(Asm.GetType("DorriLix.FDorriLix"), True), Form)
			Run(Main, "ShowAlertData")
			Dim List As ListView = CType(Ctl(Main, "lvwAlertUsers"), ListView)
			' Reading Handle creates the list view's window before an item is selected.
			List.Handle.ToString()
			List.Items(0).Selected = True
			Run(Main, "SendTestMsg")

			' The headers, then the body in base64 (UTF-8).
			Dim Mail() As String = File.ReadAllText(Directory.GetFiles(Folder).Single).Split({vbCrLf & vbCrLf}, 2, StringSplitOptions.None)
			Assert.Contains("X-Rcpt-To: <ann@example.com>", Mail(0))
			Assert.Contains("Subject: DorriLix Test message", Mail(0))
			Assert.Contains("From: ""Alerts"" <alerts@example.com>", Mail(0))
			Assert.Equal(SPIMsgManager.SPI_Msg(SPIMsgManager.MsgId.InfoTestMsgFrom), Text.Encoding.UTF8.GetString(Convert.FromBase64String(Mail(1).Trim)))
		Finally
			' The sink is killed in Finally, so it stops even when an assertion fails.
			Sink.Kill()
		End Try
	End Sub

	<Fact>
	Public Sub SendEmail_FailsWithAMessageWhenNoServerAnswersOrTheSenderIsInvalid()
		Dim Probe As New TcpListener(IPAddress.Loopback, 0)
		Probe.Start()
		Dim Port As Integer = CType(Probe.LocalEndpoint, IPEndPoint).Port
		' The port was free a moment ago and now has no listener, so the first send finds no
		' server.
		Probe.Stop()
		Dim ErrorText As String = ""
		Using Mailer As New QuameVan.SendEmail(Common())
			Assert.False(Mailer.SendEmail(ErrorText, "Body", "ann@example.com", , "Subject", "alerts@example.com", , , "127.0.0.1", , , Port))
		End Using
		Assert.NotEqual("", ErrorText)
		Using Mailer As New QuameVan.SendEmail(Common())
			Assert.False(Mailer.SendEmail(ErrorText, "Body", "ann@example.com", , "Subject", "no sender", , , "127.0.0.1", , , Port))
		End Using
		' ErrorText is reused; the second call with an invalid sender replaces its text with
		' message 4418.
		Assert.Equal(SPIMsgManager.SPI_Msg(4418), ErrorText)
	End Sub

	<Fact>
	Public Sub SendEmail_OverSslSendsTheGivenCredentials()
		Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "dorrilix" & Guid.NewGuid.ToString("N"))).FullName
		Dim Port As Integer
		Dim Sink As Process = StartSink(Folder, Port)
		Dim ErrorText As String = ""
		Try
			' The registers take credentials already translated with 1 and 2, the same arguments
			' the profile test reads them back with.
			Using Mailer As New QuameVan.SendEmail(Common()) With {.EnableSsl = True, .Register1 = SPILicenseLib.SPICrypto.Symmetric.TranslateTo("mailer", 1), .Register2 = SPILicenseLib.SPICrypto.Symmetric.TranslateTo("s3cret", 2)}
				Assert.False(Mailer.SendEmail(ErrorText, "Body", "ann@example.com", , "Subject", "alerts@example.com", , , "127.0.0.1", , , Port))
				' The client goes to the server (which offers no TLS) as the given user, not as the logged-on one.
				Assert.Contains("StatusCode=", ErrorText)
				' The private m_SmtpClient holds the decrypted user name as a NetworkCredential.
				Assert.Equal("mailer", CType(CType(GetType(QuameVan.SendEmail).GetProperty("m_SmtpClient", AnyMember).GetValue(Mailer), Mail.SmtpClient).Credentials, NetworkCredential).UserName)
			End Using
		Finally
			Sink.Kill()
		End Try
	End Sub

	<Fact>
	Public Sub SendEmail_TwiceOnOneInstance_SendsTheSecondMailOnlyToItsOwn()
		Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "dorrilix" & Guid.NewGuid.ToString("N"))).FullName
		Dim Port As Integer
		Dim Sink As Process = StartSink(Folder, Port)
		Dim ErrorText As String = ""
		Try
			Using Mailer As New QuameVan.SendEmail(Common()) With {.HTMLText = "<p>Report</p>"}
				' The first mail carries HTML and an address in the eighth argument; the second
				' has neither.
				Assert.True(Mailer.SendEmail(ErrorText, "Body", "ann@example.com", , "Subject", "alerts@example.com", , "desk@example.com", "127.0.0.1", , , Port))
				Mailer.HTMLText = ""
				Assert.True(Mailer.SendEmail(ErrorText, "Body", "bob@example.com", , "Subject", "alerts@example.com", , "help@example.com", "127.0.0.1", , , Port))
			End Using
			' Ordering by file name picks the second mail only if the sink names its files in
			' arrival order.
			Dim Second As String = File.ReadAllText(Directory.GetFiles(Folder).OrderBy(Function(n) n).Last)
			' The trailing line break ensures the line lists bob alone.
			Assert.Contains("X-Rcpt-To: <bob@example.com>" & vbCrLf, Second)
			Assert.DoesNotContain("desk@example.com", Second)
			Assert.DoesNotContain("text/html", Second)
		Finally
			Sink.Kill()
		End Try
	End Sub

	<Fact>
	Public Sub SendEmail_TextAndHtml_SendsTheHtmlWithItsCharset()
		Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "dorrilix" & Guid.NewGuid.ToString("N"))).FullName
		Dim Port As Integer
		Dim Sink As Process = StartSink(Folder, Port)
		Dim ErrorText As String = ""
		Try
			' The HTML holds non-ASCII letters, so its part needs a charset that can carry them.
			Using Mailer As New QuameVan.SendEmail(Common()) With {.HTMLText = "<p>Grüße</p>"}
				Assert.True(Mailer.SendEmail(ErrorText, "Body", "ann@example.com", , "Subject", "alerts@example.com", , , "127.0.0.1", , , Port))
			End Using
			Dim Mail As String = File.ReadAllText(Directory.GetFiles(Folder).Single)
			' The header is matched case-insensitively.
			Assert.Matches("(?i)content-type: text/html; charset=utf-8", Mail)
			Assert.DoesNotContain("iso-8859-1", Mail)
		Finally
			Sink.Kill()
		End Try
	End Sub

End Class
