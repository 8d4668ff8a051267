Imports System.Data
Imports System.IO
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports SyncLicenseLib
Imports Xunit

' SyncLicenseLib against the SQL Server stand-in (127.0.0.1, port SPI_SQL_PORT, default 14333), under Xvfb.
' No valid licence exists here: every job starts from the unlicensed state.
<Collection("ConfigDB")>
Public Class SyncLicenseTests
	''' <summary>
	''' The host and port are joined with a comma, the form SQL Server accepts for a non-default
	''' port; GetLicenses receives this string directly, and Open uses it for every database a test
	''' makes.
	''' </summary>
	Private Shared ReadOnly Server As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")

	' Hands the top visible form to Act on each tick; message boxes are answered with their first button.
	Private Class Driver
		''' <summary>
		''' A Windows Forms timer ticks on the UI thread, so it keeps firing while a modal dialog
		''' runs its own message loop inside the code under test.
		''' </summary>
		Private WithEvents Tmr As New Timer With {.Interval = 300}
		Private ReadOnly Act As Action(Of Form)
		Public Boxes As Integer
		Public Sub New(ByVal Act As Action(Of Form))
			Me.Act = Act
			Tmr.Start()
		End Sub
		''' <summary>
		''' OpenForms is reversed so the most recently opened visible form is tried first; Exit Sub
		''' means at most one form is handled per tick, and hidden forms are skipped.
		''' </summary>
		Private Sub Tick(ByVal s As Object, ByVal e As EventArgs) Handles Tmr.Tick
			For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse
				If Not f.Visible Then Continue For
				If f.GetType.Name.Contains("MessageBox") Then
					Boxes += 1
					' The click is queued with BeginInvoke so this tick returns before the box's
					' modal loop ends; the button is chosen when the delegate is built.
					f.BeginInvoke(New MethodInvoker(AddressOf f.Controls.OfType(Of Button).First.PerformClick))
				Else
					Act(f)
				End If
				Exit Sub
			Next
		End Sub
		Public Sub [Stop]()
			' Disposing the timer stops further ticks, so no later dialog in the same test, or in
			' the next one, is driven by a leftover Act.
			Tmr.Dispose()
		End Sub
	End Class

	Private Shared Function Find(Of T As Control)(ByVal f As Form, ByVal Name As String) As T
		' Searches nested containers too and takes the first match; a missing name throws
		' IndexOutOfRangeException.
		Return CType(f.Controls.Find(Name, True)(0), T)
	End Function

	' The process's one SPICommon (the first one assigned stays), with or without a user interface.
	Private Shared Function NewSPI(ByVal UserInterface As Boolean) As SPICommon
		If Not SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.EvriNor)
		' The object is shared across tests, so this flag is set on every call instead of only
		' when the object is first created.
		SPIMsgManager.cSPI.NoUserInterface = Not UserInterface
		Return SPIMsgManager.cSPI
	End Function

	' A database with the configuration tables and the given Licenses rows (serial, text pairs).
	Private Shared Function NewDB(ByVal cSPI As SPICommon, ByVal ParamArray Licenses() As String) As String
		' A fresh name per call ("lic" plus 32 hex digits) keeps each test's rows apart from other
		' tests.
		Dim Name As String = "lic" & Guid.NewGuid.ToString("N")
		Dim AdoNet As SPIAdoNet = Open(cSPI, Name)
		For Each Table As DataTable In CType(New DBTables, DataSet).Tables
			If Table.TableName <> "OEMInfo" Then AdoNet.ExecuteCmd(DBTables.CreateTableDDL(Table, False))
		Next
		' The arguments are read in pairs: serial, then text. An odd count makes Licenses(i + 1)
		' throw on the last pair.
		For i As Integer = 0 To Licenses.Length - 1 Step 2
			AdoNet.ExecuteCmd("INSERT INTO Licenses (Serial, License, Flags, LastAlterDate, LastAlterUser) VALUES (@S, @L, 0, @D, 'test')", , ,
			                  New Object() {Licenses(i), Licenses(i + 1), Date.UtcNow}, New String() {"@S", "@L", "@D"})
		Next
		AdoNet.Dispose()
		Return Name
	End Function

	Private Shared Function Open(ByVal cSPI As SPICommon, ByVal Name As String) As SPIAdoNet
		Dim AdoNet As New SPIAdoNet(cSPI)
		AdoNet.SaveConnectionInfo("", Server, Name)
		Return AdoNet
	End Function

	Private Shared Function Rows(ByVal cSPI As SPICommon, ByVal Name As String) As String()
		Dim T As New DataTable
		Dim AdoNet As SPIAdoNet = Open(cSPI, Name)
		AdoNet.FillDataTable("SELECT Serial, License FROM Licenses ORDER BY Serial", Nothing, CommandType.Text, 600, Nothing, Nothing, False, T)
		AdoNet.Dispose()
		' Only the Serial column is returned, in serial order; an empty array means the Licenses
		' table has no rows.
		Return T.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
	End Function

	' The licence object of the program, built as the desktop builds it.
	Private Shared Function NewLicence(ByVal cSPI As SPICommon, ByVal DB As String) As SyncLicense
		Dim Access As New SyncDBAccess(cSPI, Open(cSPI, DB))
		Return New SyncLicense(cSPI, New SyncCommonLib.SyncCommon(cSPI, True, Access), Nothing)
	End Function

	' A licence claiming five seats, with a signature nobody made.
	Private Shared Function ForgedLicence() As String
		' The public key is escaped with &lt; and &gt; so it sits in PublicKey as text. The
		' "encoded" case in ImportLicense undoes this escaping. A new key is generated on each
		' call.
		Return "<?xml version=""1.0"" encoding=""utf-8""?><SPILicense><License OrgId=""7"" OrgName=""Forged"" PrimaryProductId=""3""><Product Id=""3"" Servers=""5"" " &
		       "Workstations=""5"" Expiration=""2090-01-01""/></License><PublicKey>" & New RSACryptoServiceProvider(1024).ToXmlString(False).Replace("<", "&lt;").Replace(">", "&gt;") &
		       "</PublicKey><Signature>" & Convert.ToBase64String(New Byte(127) {}) & "</Signature></SPILicense>"
	End Function

	<Fact>
	Public Sub LicenceForm_ShowsTheUnlicensedStateOfAnEmptyDatabase()
		Dim cSPI As SPICommon = NewSPI(True)
		Dim DB As String = NewDB(cSPI)
		Dim Licence As SyncLicense = NewLicence(cSPI, DB)
		' The starting values are the opposite of the expected ones (-1 products, Activations
		' True), so the asserts fail if the FSPILicense form was never seen.
		Dim Products As Integer = -1, Activations As Boolean = True, Import As Boolean, Msgs As String = ""
		Dim Run As New Driver(Sub(f)
			                      If f.GetType.Name <> "FSPILicense" Then Return
			                      Products = Find(Of ListView)(f, "listLicenses").Items.Count
			                      Activations = Find(Of Button)(f, "cmdActivations").Enabled
			                      Import = Find(Of Button)(f, "cmdImportLicense").Enabled
			                      Msgs = Find(Of Control)(f, "txtMsgs").Text
			                      f.Close()
		                      End Sub)
		Dim LicMsgs As String = ""
		Try
			' Passing True together with the user interface turned on makes this call show the
			' licence form; Driver reads the form and closes it, and the single message box is
			' answered with its first button.
			Licence.GetLicenses(Nothing, True, "", Server, DB, 0, False, "", LicMsgs)
		Finally
			Run.Stop()
			' Restored in Finally, so a failing test still leaves later tests in the collection
			' without a user interface.
			cSPI.NoUserInterface = True
		End Try
		Assert.Equal(0, Products)
		Assert.False(Activations)
		Assert.True(Import)
		Assert.Contains("SPITrialLicense.lic", Msgs)
		' Exactly one message box must have appeared while the licence was read.
		Assert.Equal(1, Run.Boxes)
		Assert.Empty(Licence.cSPILicense.LicenseSummaries)
		Assert.Equal("", Licence.LicensedCompany)
		Assert.Empty(Rows(cSPI, DB))
	End Sub

	<Fact>
	Public Sub ImportLicense_RefusesWhatIsNotAValidLicence()
		Dim cSPI As SPICommon = NewSPI(False)
		Dim DB As String = NewDB(cSPI)
		Dim Licence As SyncLicense = NewLicence(cSPI, DB)
		Licence.GetLicenses(False, "", Server, DB, 0, False)
		Dim Forged As String = ForgedLicence()
		Dim Cases As New Dictionary(Of String, String) From {{"signature is not valid", Forged},
		                                                      {"encoded", Forged.Replace("&lt;", "<").Replace("&gt;", ">")},
		                                                      {"XML", "SPILicense"}}
		For Each c As KeyValuePair(Of String, String) In Cases
			Dim FileName As String = Path.GetTempFileName
			File.WriteAllText(FileName, c.Value)
			Dim Stage As Integer, StayedOpen As Boolean
			Dim Run As New Driver(Sub(f)
				                      ' Stage 0 chooses the file and clicks Import. Any later tick
				                      ' means the dialog was still open after the refusal, so the
				                      ' step records that and cancels.
				                      If Stage = 0 Then
					                      Find(Of TextBox)(f, "txtPath").Text = FileName
					                      Find(Of Button)(f, "cmdImport").PerformClick()
				                      Else
					                      StayedOpen = True
					                      Find(Of Button)(f, "cmdCancel").PerformClick()
				                      End If
				                      Stage += 1
			                      End Sub)
			' Cleared for each case, so the description checked below comes only from that case's
			' import.
			cSPI.SPI_ErrClear()
			Try
				Dim LicMsgs As String = ""
				Call New FImportLicense().DisplayLicenseImport(Nothing, Licence, LicMsgs)
			Finally
				Run.Stop()
				File.Delete(FileName)
			End Try
			Assert.True(StayedOpen, c.Key)
			' Only the licence itself (not the file checks before it) attaches its refusal.
			Assert.Equal(c.Key.StartsWith("sig"), cSPI.SPIErr_Description.Contains(c.Key))
		Next
		Assert.Empty(Licence.cSPILicense.LicenseSummaries)
		Assert.Empty(Rows(cSPI, DB))
	End Sub

	<Fact>
	Public Sub ExportActivation_WritesTheStoredRequestIntoAnExistingFolder()
		Dim cSPI As SPICommon = NewSPI(False)
		Dim Request As String = "<?xml version=""1.0"" encoding=""utf-8""?><SPITempLicense><Product Id=""3"" Limit1TotalCurrent=""0"" /></SPITempLicense>"
		' The Licenses rows are given as serial–text pairs: "PL" holds the forged licence and "TL"
		' holds the activation request that the export must write out.
		Dim DB As String = NewDB(cSPI, "PL", ForgedLicence(), "TL", Request)
		Dim Licence As SyncLicense = NewLicence(cSPI, DB)
		Licence.GetLicenses(False, "", Server, DB, 0, False)
		Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "licexp" & Guid.NewGuid.ToString("N"))).FullName
		Dim Stage As Integer, StayedOpen As Boolean
		Dim Run As New Driver(Sub(f)
			                      If Stage = 1 Then StayedOpen = True
			                      ' The first Export click points at a folder that does not exist,
			                      ' and the dialog must stay open. The second click uses the real
			                      ' folder, and the export then closes the dialog with OK.
			                      Find(Of TextBox)(f, "txtPath").Text = If(Stage = 0, Path.Combine(Folder, "missing"), Folder)
			                      Find(Of Button)(f, "cmdExport").PerformClick()
			                      Stage += 1
		                      End Sub)
		Dim Export As New FExportActivation
		Try
			Export.ExportRequest(Nothing)
		Finally
			Run.Stop()
		End Try
		Assert.True(StayedOpen)
		Assert.Equal(DialogResult.OK, Export.DialogResult)
		Assert.Equal(Request, File.ReadAllText(Path.Combine(Folder, "SPIActivationRequest.lic")))
		Directory.Delete(Folder, True)
	End Sub

	<Fact>
	Public Sub GetLicenses_AfterADatabaseThatWouldNotOpen_ReadsTheNextOne()
		Dim cSPI As SPICommon = NewSPI(False)
		Dim DB As String = NewDB(cSPI)
		Dim Licence As SyncLicense = NewLicence(cSPI, DB)
		Dim LicMsgs As String = ""
		Licence.GetLicenses(False, "", "127.0.0.1,1", DB, 0, False, "", LicMsgs)
		Licence.GetLicenses(False, "", Server, DB, 0, False, "", LicMsgs)
		Assert.Contains("SPITrialLicense.lic", LicMsgs)
		Assert.Empty(Rows(cSPI, DB))
	End Sub
End Class
