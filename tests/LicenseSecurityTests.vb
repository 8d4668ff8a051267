Imports System.Data
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports SPILicenseLib
Imports SyncDBLib
Imports SyncObjSecurityLib
Imports Xunit

Public Class LicenseSecurityTests
	<Fact>
	Public Sub StoredCredential_RoundTripsOnlyWithItsKey()
		Dim Stored As String = SPICrypto.Symmetric.TranslateTo("s3cret päss", 2)
		Assert.NotEqual("s3cret päss", Stored)
		Assert.Equal("s3cret päss", SPICrypto.Symmetric.TranslateFrom(Stored, SPICrypto.Symmetric.SymKeys.RegistryKey2))
		' Decoding with the wrong key yields an empty string rather than an exception or some
		' other text, and an empty plaintext encodes to an empty string.
		Assert.Equal("", SPICrypto.Symmetric.TranslateFrom(Stored, 1))
		Assert.Equal("", SPICrypto.Symmetric.TranslateTo("", 1))
	End Sub

	<Fact>
	Public Sub EffectiveRights_GrantedAndDeniedBySecurityRows()
		' The cast to DataSet takes the Security table with its schema, so the rows AddRow builds
		' have every column it assigns.
		Dim Security As DataTable = CType(New DBTables(), DataSet).Tables("Security")
		' Both constructor arguments are Nothing; this object is used only for EncryptSID and
		' EffectiveRights.
		Dim ObjSecurity As New SyncObjSecurity(Nothing, Nothing)
		AddRow(ObjSecurity, Security, "HOST/editors", SecurityPermissionBits.SecurityGranted_ReadData Or SecurityPermissionBits.SecurityGranted_Modify)
		AddRow(ObjSecurity, Security, "HOST/guests", SecurityPermissionBits.SecurityDenied_Modify)
		Dim Tampered As DataRow = AddRow(ObjSecurity, Security, "HOST/others", SecurityPermissionBits.SecurityGranted_ReadData)
		' Permissions is changed after AddRow computed the SID over the row, so this row no longer
		' matches its SID; EffectiveRights then gives HOST/others nothing, not even the ReadData
		' first stored.
		Tampered("Permissions") = SecurityPermissionBits.SecurityGranted_FullControl

		' The last argument is the caller's groups separated by semicolons; HOST/me matches no row
		' and adds nothing, leaving exactly the editors' grant.
		Dim Editor As SecurityPermissionBits = ObjSecurity.EffectiveRights(1, 0, 0, Security, False, "HOST/me;HOST/editors")
		Assert.Equal(SecurityPermissionBits.SecurityGranted_ReadData Or SecurityPermissionBits.SecurityGranted_Modify, Editor)
		' A deny outweighs a grant: editors grant ReadData and Modify, guests deny Modify, so
		' ReadData alone remains.
		Dim Denied As SecurityPermissionBits = ObjSecurity.EffectiveRights(1, 0, 0, Security, False, "HOST/editors;HOST/guests")
		Assert.Equal(SecurityPermissionBits.SecurityGranted_ReadData, Denied)
		Assert.Equal(0, CInt(ObjSecurity.EffectiveRights(1, 0, 0, Security, False, "HOST/others")))
		' A relation of folder 1 sees the folder's rows only when it inherits them.
		Assert.Equal(0, CInt(ObjSecurity.EffectiveRights(1, 0, 7, Security, False, "HOST/editors")))
		' With the inherit flag True, relation 7 gets exactly the folder-level rights computed for
		' Editor.
		Assert.Equal(Editor, ObjSecurity.EffectiveRights(1, 0, 7, Security, True, "HOST/editors"))
	End Sub

	<Fact>
	Public Sub Licence_ExpiredTamperedOrForeignIsRefused()
		' The message must name a different reason for each licence: the expired one is correctly
		' signed, the altered one fails its signature, and the intact, unexpired one still fails
		' because its key was made here rather than being the licence key.
		AssertRefused(SignedLicence("2001-01-01", False), "expired")
		AssertRefused(SignedLicence("2090-01-01", True), "signature")
		AssertRefused(SignedLicence("2090-01-01", False), "licence key")
	End Sub

	Private Shared Function AddRow(ByVal ObjSecurity As SyncObjSecurity, ByVal Security As DataTable, ByVal Group As String, ByVal Bits As SecurityPermissionBits) As DataRow
		Dim Row As DataRow = Security.NewRow
		Row("DesktopFolderId") = 1
		Row("ScheduleId") = 0
		Row("RelationId") = 0
		' Count plus one numbers the rows 1, 2, 3 in the order they are added.
		Row("SecurityId") = Security.Rows.Count + 1
		Row("GroupName") = Group
		Row("Permissions") = Bits
		Row("Flags") = 0
		Row("LastAlterDate") = Date.UtcNow
		Row("LastAlterUser") = "test"
		' EncryptSID is given the row once every other column is set, which is why the later
		' change to Permissions shows up as a mismatch.
		Row("SID") = ObjSecurity.EncryptSID("", Row)
		Security.Rows.Add(Row)
		Return Row
	End Function

	' A licence signed with a key made here (never the product's), optionally altered after signing.
	Private Shared Function SignedLicence(ByVal Expiration As String, ByVal AlterAfterSigning As Boolean) As String
		' A new 2048-bit key pair on each call, so the embedded public key is never one the
		' licence code knows.
		Using Rsa As New RSACryptoServiceProvider(2048)
			' PreserveWhitespace keeps the License element's text unchanged, so the OuterXml
			' signed here is what the loader reads back.
			Dim Doc As New XmlDocument With {.PreserveWhitespace = True}
			Doc.LoadXml("<SPILicense><License OrgId=""7"" OrgName=""Test"" PrimaryProductId=""3""><Product Id=""3"" Servers=""2"" Workstations=""1"" Expiration=""" & Expiration & """/></License><PublicKey/><Signature/></SPILicense>")
			Dim Data As XmlElement = Doc.DocumentElement("License")
			' The signature covers the UTF-8 bytes of the License element's OuterXml, hashed with
			' SHA-256 and padded with PKCS#1.
			Doc.DocumentElement("Signature").InnerText = Convert.ToBase64String(Rsa.SignData(Encoding.UTF8.GetBytes(Data.OuterXml), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
			' ToXmlString(False) exports only the public half of the key pair.
			Doc.DocumentElement("PublicKey").InnerText = Rsa.ToXmlString(False)
			' OrgId is changed after signing, so the signature still covers the old text.
			If AlterAfterSigning Then Data.SetAttribute("OrgId", "8")
			' The root's OuterXml carries no declaration, so one naming UTF-8 is put in front.
			Return "<?xml version=""1.0"" encoding=""utf-8""?>" & Doc.DocumentElement.OuterXml
		End Using
	End Function

	Private Shared Sub AssertRefused(ByVal LicenceXml As String, ByVal Reason As String)
		Dim Licence As New SPILicense(Nothing)
		' ThrowsAny accepts any exception type, so only the message text ties the refusal to its
		' reason.
		Dim Refusal As Exception = Assert.ThrowsAny(Of Exception)(Sub() Licence.LoadLicenseString(LicenceXml))
		Assert.Contains(Reason, Refusal.Message)
		' A refused licence must leave no summaries behind.
		Assert.Empty(Licence.LicenseSummaries)
	End Sub
End Class
