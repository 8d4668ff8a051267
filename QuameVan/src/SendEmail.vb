' Builds and sends one SMTP e-mail through System.Net.Mail, logging each step through the shared
' cSPI framework object. Callers set properties (or pass the same values as optional arguments to
' SendEmail), optionally add attachments, then call SendEmail. SendEmail normalises and validates
' the sender and recipient addresses, picks a plain, HTML or dual-part body, sets credentials and
' sends synchronously. One MailMessage lives for the whole instance and is reused across sends,
' while a new SmtpClient is made for each send. Dispose releases the attachments and the message,
' so it must be the last call.
Imports System.Text
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports SPICommonLib.SPICommon
Imports SPICommonLib.SPIException
Imports SPILicenseLib.SPICrypto
Imports System.Net
Imports System.Net.Mail
Imports System.Text.RegularExpressions

''' <summary>
''' Holds all message settings between calls; values given to SendEmail are written back into the
''' same fields, so they stay in effect for later sends on this instance.
''' </summary>
Public Class SendEmail
	Implements IDisposable
	Private Const ModuleName As String = "SendEmail"

	''' <summary>
	''' Replaced with a new SmtpClient on every SendEmail call that gets past the To and From
	''' checks; declared WithEvents so SendCompleted is routed to m_SmtpClient_SendCompleted.
	''' </summary>
	Private WithEvents m_SmtpClient As SmtpClient
	''' <summary>
	''' Created once in New and reused for every send; SendEmail clears its recipients, Reply-To
	''' header and alternate views, but attachments stay until Dispose.
	''' </summary>
	Private m_MailMsg As Net.Mail.MailMessage
	Private m_SMTPServer As String = ""
	''' <summary>
	''' Applied only when SMTPServer is non-empty; with no server name the parameterless SmtpClient
	''' takes host and port from the application configuration.
	''' </summary>
	Private m_SMTPPort As Integer = 25
	Private m_MsgFrom As String = ""
	Private m_MsgFromName As String = ""
	Private m_MsgTo As String = ""
	Private m_MsgToName As String = ""
	Private m_MsgBCC As String = ""
	Private m_MsgReplyTo As String = ""
	Private m_MsgSubject As String = ""
	Private m_MsgText As String = ""
	Private m_HTMLText As String = ""
	''' <summary>
	''' Consulted only when HTMLText is empty; with HTML text present the body type is decided by
	''' whether MsgText is also set.
	''' </summary>
	Private m_IsBodyHtml As Boolean = False
	''' <summary>
	''' Kept as given; the private getters pass them through SPICrypto.Symmetric.TranslateFrom
	''' before they become the SMTP user name and password.
	''' </summary>
	Private m_Register1 As String = ""
	Private m_Register2 As String = ""
	''' <summary>
	''' Copied to the SmtpClient on each send; when true and no credentials are set, the logged-on
	''' user's default credentials are used.
	''' </summary>
	Public Property EnableSsl As Boolean

	Public Property SMTPServer() As String
		Get
			Return m_SMTPServer
		End Get
		Set(ByVal Value As String)
			m_SMTPServer = Value
		End Set
	End Property

	Public Property SMTPPort() As Integer
		Get
			Return m_SMTPPort
		End Get
		Set(ByVal Value As Integer)
			m_SMTPPort = Value
		End Set
	End Property

	Public Property MsgFrom() As String
		Get
			Return m_MsgFrom
		End Get
		Set(ByVal Value As String)
			m_MsgFrom = Value
		End Set
	End Property

	Public Property MsgFromName() As String
		Get
			Return m_MsgFromName
		End Get
		Set(ByVal Value As String)
			m_MsgFromName = Value
		End Set
	End Property

	Public Property MsgTo() As String
		Get
			Return m_MsgTo
		End Get
		Set(ByVal Value As String)
			m_MsgTo = Value
			If LCase(Left(m_MsgTo, 5)) = "smtp:" Then
				m_MsgTo = Mid(m_MsgTo, 6)
			End If
		End Set
	End Property

	Public Property MsgToName() As String
		Get
			Return m_MsgToName
		End Get
		Set(ByVal Value As String)
			m_MsgToName = Value
		End Set
	End Property

	Public Property MsgBCC() As String
		Get
			Return m_MsgBCC
		End Get
		Set(ByVal Value As String)
			m_MsgBCC = Value
			If LCase(Left(m_MsgBCC, 5)) = "smtp:" Then
				m_MsgBCC = Mid(m_MsgBCC, 6)
			End If
		End Set
	End Property

	Public Property MsgReplyTo() As String
		Get
			Return m_MsgReplyTo
		End Get
		Set(ByVal Value As String)
			m_MsgReplyTo = Value
			If LCase(Left(m_MsgReplyTo, 5)) = "smtp:" Then
				m_MsgReplyTo = Mid(m_MsgReplyTo, 6)
			End If
		End Set
	End Property

	Public Property MsgSubject() As String
		Get
			Return m_MsgSubject
		End Get
		Set(ByVal Value As String)
			m_MsgSubject = Value
		End Set
	End Property

	Public Property MsgText() As String
		Get
			Return m_MsgText
		End Get
		Set(ByVal Value As String)
			m_MsgText = Value
		End Set
	End Property

	Public Property HTMLText() As String
		Get
			Return m_HTMLText
		End Get

		Set(ByVal Value As String)
			m_HTMLText = Value
		End Set
	End Property

	Public Property MsgIsBodyHtml() As Boolean
		Get
			Return m_IsBodyHtml
		End Get
		Set(ByVal Value As Boolean)
			m_IsBodyHtml = Value
		End Set
	End Property

	Public Property Register1() As String
		Private Get
			' Readable only inside this class; the translated value, not the stored one, is what
			' SendEmail tests for length and hands to NetworkCredential as the user name.
			Register1 = SPILicenseLib.SPICrypto.Symmetric.TranslateFrom(m_Register1, 1)
		End Get
		Set(ByVal Value As String)
			m_Register1 = Value
		End Set
	End Property

	Public Property Register2() As String
		Private Get
			' Translated with argument 2 and passed to NetworkCredential as the password.
			Register2 = SPILicenseLib.SPICrypto.Symmetric.TranslateFrom(m_Register2, 2)
		End Get
		Set(ByVal Value As String)
			m_Register2 = Value
		End Set
	End Property

	''' <summary>
	''' Returns True only after SmtpClient.Send completes. ErrorMessage can still hold text on
	''' success, because invalid To, Bcc or Reply-To addresses are reported and skipped rather than
	''' stopping the send.
	''' </summary>
	Public Function SendEmail(ByRef ErrorMessage As String, _
		Optional ByVal MsgText As String = Nothing, _
		Optional ByVal MsgTo As String = Nothing, _
		Optional ByVal MsgToName As String = Nothing, _
		Optional ByVal MsgSubject As String = Nothing, _
		Optional ByVal MsgFrom As String = Nothing, _
		Optional ByVal MsgFromName As String = Nothing, _
		Optional ByVal MsgReplyTo As String = Nothing, _
		Optional ByVal SMTPServer As String = Nothing, _
		Optional ByVal Register1 As String = Nothing, _
		Optional ByVal Register2 As String = Nothing, _
		Optional ByVal SMTPPort As Integer = 25, _
		Optional ByVal MsgBCC As String = "", _
		Optional ByRef NumMsgsSent As Integer = 0 _
		) As Boolean

		Dim l As Integer
		Dim lResults As Boolean

		Dim lRetVal As Boolean = False
		Dim lAddr As String = ""
		Dim lDisp As String = ""

		Try
			' The value returned here is handed back to SPI_RoutinePop in Finally, so the routine
			' trace stays balanced on every exit path, including Exit Try.
			l = cSPI.SPI_RoutinePush("SendEmail.SendEmail", SPI_RoutinePush_Flags.SPI_RoutinePush_BasicRoutine)
			ErrorMessage = ""
			lResults = False
			NumMsgsSent = 0

			' An argument replaces the stored property only when it is non-empty, so omitted
			' arguments fall back to property values and new values persist for later calls; To,
			' Bcc and Reply-To go through their setters to drop an "smtp:" prefix.
			If Len(MsgText) > 0 Then m_MsgText = MsgText
			If Len(MsgTo) > 0 Then Me.MsgTo = MsgTo
			If Len(MsgToName) > 0 Then m_MsgToName = MsgToName
			If Len(MsgBCC) > 0 Then Me.MsgBCC = MsgBCC
			If Len(MsgReplyTo) > 0 Then Me.MsgReplyTo = MsgReplyTo
			If Len(MsgSubject) > 0 Then m_MsgSubject = MsgSubject
			If Len(MsgFrom) > 0 Then Me.MsgFrom = MsgFrom
			If Len(MsgFromName) > 0 Then m_MsgFromName = MsgFromName
			If Len(SMTPServer) > 0 Then m_SMTPServer = SMTPServer
			' Because 25 is also the default, passing 25 cannot reset a port set earlier; e.g.
			' after SMTPPort = 587, SendEmail(..., SMTPPort:=25) still uses 587.
			If Not SMTPPort = 25 Then m_SMTPPort = SMTPPort
			If Len(Register1) > 0 Then m_Register1 = Register1
			If Len(Register2) > 0 Then m_Register2 = Register2

			'Check Properties
			If Len(m_MsgTo) = 0 Then
				'Error Message 4416=No To email address provided
				ErrorMessage = SPI_Msg(4416)
				Exit Try
			End If

			If Len(m_MsgFrom) = 0 Then
				'Error Message 4417=No From email address provided
				ErrorMessage = SPI_Msg(4417)
				Exit Try
			End If

			If Len(m_SMTPServer) = 0 Then
				m_SmtpClient = New SmtpClient()
			Else
				m_SmtpClient = New SmtpClient(m_SMTPServer)
				m_SmtpClient.Port = m_SMTPPort
			End If

			m_SmtpClient.EnableSsl = Me.EnableSsl

			' Strips smtp: or mailto: prefixes and splits a "Name <address>" form, so the From
			' display name may be replaced by the name found in the address text.
			FixEMailAddress(m_MsgFrom, m_MsgFromName)
			'Verify Mail from is valid
			If Not Regex.IsMatch(m_MsgFrom, "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*") Then
				'Error Message 4418=Invalid From email address provided
				ErrorMessage = SPI_Msg(4418)
				Exit Try
			End If

			' m_MailMsg is created once per instance, so the recipients, Reply-To, body type and
			' alternate views of an earlier call are cleared before this call adds its own.
			m_MailMsg.To.Clear() : m_MailMsg.Bcc.Clear() : m_MailMsg.Headers.Remove("Reply-To") : m_MailMsg.AlternateViews.Clear() : m_MailMsg.IsBodyHtml = False
			' MailAddress throws on a malformed address; that exception lands in the general Catch
			' and ends the send with its message appended.
			m_MailMsg.From = New MailAddress(m_MsgFrom, m_MsgFromName)

			cSPI.cSPILog.InsertMsg(String.Format("From: <{0}>{1}", m_MailMsg.From.DisplayName, m_MailMsg.From.Address), , True)

			' Semicolons become commas so either separator works in the To list; display names
			' stay ';'-separated in m_MsgToName, and one is read for each address parsed.
			m_MsgTo = Replace(m_MsgTo, ";", ",")
			'Parse and add each To recipient
			Do
				lAddr = cSPI.SPI_ParseDelimitedString(m_MsgTo, ",")
				lAddr.Trim()
				lDisp = cSPI.SPI_ParseDelimitedString(m_MsgToName, ";")
				FixEMailAddress(lAddr, lDisp)
				' The loop ends at the first address that is empty after parsing and
				' FixEMailAddress.
				If lAddr.Length <= 0 Then
					Exit Do
				End If
				'Verify To is valid
				If Not Regex.IsMatch(lAddr, "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*") Then
					'Error Message 4419=Invalid From email address provided lAddr
					ErrorMessage = ErrorMessage & String.Format(SPI_Msg(4419), lAddr, lDisp) & vbCrLf

				Else
					Try
						' With an empty display name the one-argument MailAddress constructor is
						' used, so the header carries only the address.
						If lDisp.Length > 0 Then
							cSPI.cSPILog.InsertMsg("Recipient TO: " & lAddr & ", DisplayName=" & lDisp, , True)
							m_MailMsg.To.Add(New MailAddress(lAddr, lDisp))
						Else
							cSPI.cSPILog.InsertMsg("Recipient TO: " & lAddr, , True)
							m_MailMsg.To.Add(New MailAddress(lAddr))
						End If
					Catch ex As Exception
						cSPI.SPI_ErrAttach(, , True, , , , , , ex)
						'Error Message 4420=Could not add recipient: lAddr
						ErrorMessage = ErrorMessage & String.Format(SPI_Msg(4420), lAddr) & vbCrLf
					End Try
				End If
			Loop

			m_MsgBCC = Replace(m_MsgBCC, ";", ",")
			'Parse and BCC
			Do
				lAddr = cSPI.SPI_ParseDelimitedString(m_MsgBCC, ",")
				lAddr.Trim()
				' Bcc entries never carry a display name; a name found in "Name <address>" text is
				' logged but not put on the address.
				lDisp = ""
				FixEMailAddress(lAddr, lDisp)
				If lAddr.Length <= 0 Then
					Exit Do
				End If
				'Verify To is valid
				If Not Regex.IsMatch(lAddr, "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*") Then
					'Error Message 4419=Invalid From email address provided lAddr
					ErrorMessage = ErrorMessage & String.Format(SPI_Msg(4419), lAddr, lDisp) & vbCrLf

				Else
					Try
						cSPI.cSPILog.InsertMsg("Recipient BCC: " & lAddr & ", Name=" & lDisp, , True)
						m_MailMsg.Bcc.Add(New MailAddress(lAddr))
					Catch ex As Exception
						cSPI.cSPILog.InsertMsg("Recipient exception caught", , True)
						cSPI.SPI_ErrAttach(, , True, , , , , , ex)
						'Error Message 4420=Could not add recipient: lAddr
						ErrorMessage = ErrorMessage & String.Format(SPI_Msg(4420), lAddr) & vbCrLf
					End Try
				End If
			Loop

			'Any recipients?
			If m_MailMsg.To.Count = 0 AndAlso m_MailMsg.Bcc.Count = 0 Then
				' Reached only when every To and Bcc entry was empty or rejected; the 4415 text is
				' appended after any per-address errors gathered above.
				ErrorMessage = ErrorMessage & SPI_Msg(4415)
				Exit Try
			End If

			' An invalid Reply-To only adds an error line, and the message is still sent without
			' the header. FixEMailAddress is called without a name, so any display name in the
			' text is dropped.
			If Len(m_MsgReplyTo) > 0 Then
				Me.FixEMailAddress(m_MsgReplyTo)
				'Verify ReplyTo is valid
				If Not Regex.IsMatch(m_MsgReplyTo, "\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*") Then
					'Error Message 4421=Invalid Reply To: m_MsgReplyTo
					ErrorMessage = ErrorMessage & String.Format(SPI_Msg(4421), m_MsgReplyTo) & vbCrLf
				Else
					m_MailMsg.Headers.Add("Reply-To", m_MsgReplyTo)
				End If
				cSPI.cSPILog.InsertMsg(String.Format("Reply To: {0}", m_MsgReplyTo), , True)
			End If

			m_MailMsg.Subject = m_MsgSubject
			cSPI.cSPILog.InsertMsg(String.Format("Subject: {0}", m_MsgSubject), , True)
			'This line should be UTF8 to avoid problems with email hijacking and cross-site scripting. To avoid painting yourself into a hole with obsolete client
			'software that does not support UTF8 you need to support multiple charsets automatically. Some HTML coding to perform content negotiation is required.
			'The Content-Type headers (in mail or HTML) should identify the correct charset.
			m_MailMsg.BodyEncoding = Encoding.UTF8
			m_MailMsg.SubjectEncoding = Encoding.UTF8

			' Body choice: HTMLText empty gives MsgText with the MsgIsBodyHtml flag; HTMLText
			' alone becomes the body with IsBodyHtml forced on; with both set, MsgText is the body
			' and the HTML goes into a UTF-8 text/html alternate view wrapped in a full document.
			If Len(HTMLText) = 0 Then
				m_MailMsg.IsBodyHtml = m_IsBodyHtml
				m_MailMsg.Body = m_MsgText
			Else
				If Len(m_MsgText) = 0 Then
					m_MailMsg.IsBodyHtml = True
					m_MailMsg.Body = HTMLText
				Else
					Dim avHTML As AlternateView = _
					AlternateView.CreateAlternateViewFromString("<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN""><HTML><HEAD><META http-equiv=Content-Type content=""text/html; charset=utf-8""></HEAD><BODY>" & HTMLText & "</BODY></HTML>")
					' Sets the view's type explicitly so clients read it as UTF-8 HTML, matching
					' the meta tag in the wrapper and the message's body encoding.
					avHTML.ContentType = New Net.Mime.ContentType("text/html; charset=utf-8")
					m_MailMsg.AlternateViews.Add(avHTML)
					m_MailMsg.Body = m_MsgText
				End If
			End If

			cSPI.cSPILog.InsertMsg(String.Format("SMTP Server: {0}", m_SMTPServer), , True)
			' Turned off first so that, when neither credential branch below applies, the send
			' goes without credentials unless the SSL rule further down switches default
			' credentials back on.
			m_SmtpClient.UseDefaultCredentials = False

			' Both translated values must be non-empty; if only one is set, no credentials are
			' attached.
			If Len(Me.Register1) > 0 AndAlso Len(Me.Register2) > 0 Then
				cSPI.cSPILog.InsertMsg("Setting credentials", , True)
				m_SmtpClient.Credentials = New NetworkCredential(Me.Register1, Me.Register2)
			Else
				If Len(m_SMTPServer) > 0 Then
					cSPI.cSPILog.InsertMsg("Anonymous Credential will be used. ", , True)
				End If
			End If

			If EnableSsl AndAlso m_SmtpClient.Credentials Is Nothing Then
				cSPI.cSPILog.InsertMsg("Forcing Default Credential of currently logged on user. ", , True)
				m_SmtpClient.UseDefaultCredentials = True
			End If
			' 120000 milliseconds, two minutes, for the synchronous Send below.
			m_SmtpClient.Timeout = 120000
			m_SmtpClient.Send(m_MailMsg)

			' Counts recipients of the one message, e.g. two To and one Bcc give 3; it stays 0
			' when Send throws.
			NumMsgsSent = m_MailMsg.To.Count + m_MailMsg.Bcc.Count

			lResults = True

		Catch ex As SmtpException
			cSPI.SPI_ErrAttach(0, "StatusCode=" & ex.StatusCode.ToString, True, , , , , , ex)
			ErrorMessage &= ex.SPI_ExceptionMessage() & vbCrLf & "StatusCode=" & ex.StatusCode.ToString()
		Catch ex As Exception
			cSPI.SPI_ErrAttach(, , True, , , , , , ex)
			ErrorMessage &= ex.SPI_ExceptionMessage()
		Finally
			' Logs the recipient count together with all accumulated error text, whether the send
			' succeeded, failed validation or threw.
			If cSPI.cSPILog.LogIsActive Then
				cSPI.cSPILog.InsertMsg(String.Format("Message sent to {0} recipients. ", NumMsgsSent) & ErrorMessage, , True)
			End If
			cSPI.SPI_RoutinePop(l)
		End Try

		Return lResults
	End Function

	Private Sub FixEMailAddress(ByRef EMailAddress As String, Optional ByRef DisplayName As String = "")
		If UCase(Left(EMailAddress, 5)) = "SMTP:" Then
			EMailAddress = Mid(EMailAddress, 6)
		End If
		If UCase(Left(EMailAddress, 7)) = "MAILTO:" Then
			EMailAddress = Mid(EMailAddress, 8)
		End If

		Dim lFirst As Integer = 0
		Dim lLast As Integer = 0
		lFirst = EMailAddress.IndexOf("<"c)
		If Not lFirst = -1 Then
			lLast = EMailAddress.IndexOf(">"c)
			' Only a ">" after the "<" counts; otherwise the text is left whole as the address.
			' When "<" is the first character, the caller's DisplayName is kept.
			If lLast > lFirst Then
				If lFirst > 0 Then
					DisplayName = EMailAddress.Substring(0, lFirst)
				End If
				EMailAddress = EMailAddress.Substring(lFirst + 1, lLast - lFirst - 1)
			End If
		End If

		Dim l1 As Integer
		DisplayName = Trim(DisplayName)
		' Double quotes are removed before single quotes, so a name in both layers, such as
		' "'Ann'", loses both.
		If DisplayName.StartsWith(""""c) AndAlso DisplayName.EndsWith(""""c) Then
			l1 = DisplayName.Length
			DisplayName = Trim(DisplayName.Substring(1, l1 - 2))
		End If
		If DisplayName.StartsWith("'"c) AndAlso DisplayName.EndsWith("'"c) Then
			l1 = DisplayName.Length
			DisplayName = Trim(DisplayName.Substring(1, l1 - 2))
		End If

		EMailAddress = Trim(EMailAddress)
		If EMailAddress.StartsWith(""""c) AndAlso EMailAddress.EndsWith(""""c) Then
			l1 = EMailAddress.Length
			EMailAddress = Trim(EMailAddress.Substring(1, l1 - 2))
		End If
		If EMailAddress.StartsWith("'"c) AndAlso EMailAddress.EndsWith("'"c) Then
			l1 = EMailAddress.Length
			EMailAddress = Trim(EMailAddress.Substring(1, l1 - 2))
		End If
	End Sub

	''' <summary>
	''' Attachments accumulate on the shared message and go out with every later SendEmail on this
	''' instance; returns False only once Dispose has cleared the message.
	''' </summary>
	Public Function AddAttachment(ByVal AttachmentPath As String) As Boolean
		Dim l As Integer
		l = cSPI.SPI_RoutinePush("SendEmail.AddAttachment", SPI_RoutinePush_Flags.SPI_RoutinePush_BasicRoutine)
		AddAttachment = False

		If Not m_MailMsg Is Nothing Then
			cSPI.cSPILog.InsertMsg("Creating Attachment " & AttachmentPath, , True)
			m_MailMsg.Attachments.Add(New Attachment(AttachmentPath))
			AddAttachment = True
		End If

		cSPI.SPI_RoutinePop(l)
	End Function

	''' <summary>
	''' Returns False for a Nothing attachment or after Dispose; the attachment is disposed by this
	''' class's Dispose along with the message.
	''' </summary>
	Public Function AddAttachment(ByVal Attachment As Attachment) As Boolean
		Dim l As Integer
		l = cSPI.SPI_RoutinePush("SendEmail.AddAttachment", SPI_RoutinePush_Flags.SPI_RoutinePush_BasicRoutine)
		AddAttachment = False

		If Not m_MailMsg Is Nothing AndAlso Not Attachment Is Nothing Then
			m_MailMsg.Attachments.Add(Attachment)
			AddAttachment = True
		End If

		cSPI.SPI_RoutinePop(l)
	End Function

	' #####################################################################################################################################################
	' Purpose:					Dispose (Destroy) of the class
	' #####################################################################################################################################################
	Public Sub Dispose() Implements IDisposable.Dispose
		'Dispose of us but do not let the Garbage Collector tromp on us
		Dispose(False)
		' Dispose(False) takes the full cleanup branch; the True path only logs and returns.
		GC.SuppressFinalize(Me)
	End Sub

	' #####################################################################################################################################################
	' Purpose:					Dispose (Destroy) of the class
	' #####################################################################################################################################################
	Protected Overridable Sub Dispose(ByVal FromFinalize As Boolean)
		Dim l As Integer
		Try
			If FromFinalize Then cSPI.cSPILog.InsertMsg("SendEmail.Finalize called",, True) : Return
			l = cSPI.SPI_RoutinePush("SendEmail.Dispose", SPI_RoutinePush_Flags.SPI_RoutinePush_BasicRoutine)

			' Each attachment is disposed before the message, then the message reference is
			' cleared, so any AddAttachment afterwards returns False.
			If Not m_MailMsg Is Nothing AndAlso Not m_MailMsg.Attachments Is Nothing Then
				For Each at1 As System.Net.Mail.Attachment In m_MailMsg.Attachments
					If Not at1 Is Nothing Then at1.Dispose()
				Next
			End If

			If Not m_MailMsg Is Nothing Then
				m_MailMsg.Dispose()
				m_MailMsg = Nothing
			End If
			m_SmtpClient = Nothing

			cSPI.SPI_RoutinePop(l)

		Catch ex As Exception
			SPI_AssertErrAttach(ex)
			' Errors during cleanup are reported through the framework instead of being thrown out
			' of Dispose.
			cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
		End Try
	End Sub

	''' <summary>
	''' Only records entry and exit in the routine trace.
	''' </summary>
	Private Sub m_SmtpClient_SendCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles m_SmtpClient.SendCompleted
		Dim l As Integer
		Try
			l = cSPI.SPI_RoutinePush("SendEmail.m_SmtpClient_SendCompleted", SPI_RoutinePush_Flags.SPI_RoutinePush_BasicRoutine)

		Catch ex As Exception
			SPI_AssertNotify(ex)
		Finally
			cSPI.SPI_RoutinePop(l)
		End Try

	End Sub

	' #####################################################################################################################################################
	' Purpose:					Create an instance of this class
	' #####################################################################################################################################################
	Public Sub New(ByVal clsSPI As SPICommonLib.SPICommon)
		'Create the main framework class
		cSPI = clsSPI
		' cSPI must be assigned before this line because logging goes through it; the MailMessage
		' created here is the one reused by every send and attachment call.
		cSPI.cSPILog.InsertMsg("Creating MailMessage class", , True)
		m_MailMsg = New MailMessage

	End Sub

End Class
