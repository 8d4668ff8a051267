Imports SPICommonLib

Public Class RebexCertificateVerifier
    Implements Rebex.Net.ICertificateVerifier

    ''' <summary>
    ''' Supplies the log and the NoUserInterface flag; it must not be Nothing, because Verify reads
    ''' its log even in the Finally block.
    ''' </summary>
    Private m_cspi As SPICommon = Nothing
    Sub New(ByRef cspi As SPICommon)
        m_cspi = cspi
    End Sub
    ''' <summary>
    ''' Verify starts from Bad, accepts the chain if Rebex validation passes, and otherwise maps
    ''' each failure flag to an acceptance value and an explanatory line. It logs the built message
    ''' and, when a user interface is allowed, lets the user override the result to Accept with a
    ''' critical OK/Cancel box.
    ''' </summary>
    Public Function Verify(ByVal socket As Rebex.Net.TlsSocket, ByVal commonName As String, ByVal certificateChain As Rebex.Security.Certificates.CertificateChain) As Rebex.Net.TlsCertificateAcceptance Implements Rebex.Net.ICertificateVerifier.Verify

        ' Starting at Bad means an exception thrown before any assignment still returns Bad.
        Dim acceptance As Rebex.Net.TlsCertificateAcceptance = Rebex.Net.TlsCertificateAcceptance.Bad
        Try
            Try
                ' Validation uses the default checks against the expected common name; the
                ' result's Valid flag alone decides the accept branch.
                Dim validation As Rebex.Security.Certificates.ValidationResult = certificateChain.Validate(commonName, Rebex.Security.Certificates.ValidationOptions.None)

                If validation.Valid Then
                    acceptance = Rebex.Net.TlsCertificateAcceptance.Accept
                Else
                    ' Status can carry several failure flags at once, so every defined enum value
                    ' is tested against it below instead of a single Select on status.
                    Dim status As Rebex.Security.Certificates.ValidationStatus = validation.Status
                    Dim allStatuses() As Rebex.Security.Certificates.ValidationStatus = _
                        [Enum].GetValues(GetType(Rebex.Security.Certificates.ValidationStatus))

                    Dim message As New System.Text.StringBuilder()
                    Dim statusMsg As String = ""

                    ' Only the first certificate of the chain is described to the user, while
                    ' validation covered the whole chain.
                    Dim certificate As Rebex.Security.Certificates.Certificate = certificateChain(0)
                    message.AppendFormat("{0}" & vbCrLf & vbLf, SPI_Msg(4185))
                    message.AppendFormat("{0} {1}" & vbCrLf, "Subject: ", certificate.GetSubjectName)
                    message.AppendFormat("{0} {1}" & vbCrLf, SPI_Msg(4186), certificate.GetIssuerName)
                    message.AppendFormat("{0} {1} - {2}" & vbCrLf & vbLf, SPI_Msg(4187), _
                        certificate.GetEffectiveDate.ToString, certificate.GetExpirationDate.ToString)

                    message.AppendFormat("{0}" & vbCrLf, SPI_Msg(4188))

                    For Each cStatus As Rebex.Security.Certificates.ValidationStatus In allStatuses
                        ' Bitwise test: a member whose value is zero never matches. If two mapped
                        ' flags are set, both lines are appended, but acceptance keeps only the
                        ' value of the last matching flag in GetValues order.
                        If Not (status And cStatus) = 0 Then

                            Select Case cStatus

                                Case Rebex.Security.Certificates.ValidationStatus.TimeNotValid
                                    statusMsg = SPI_Msg(4189)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.Expired

                                Case Rebex.Security.Certificates.ValidationStatus.Revoked
                                    statusMsg = SPI_Msg(4190)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.Revoked

                                Case Rebex.Security.Certificates.ValidationStatus.UnknownCA
                                    statusMsg = SPI_Msg(4191)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.UnknownAuthority

                                Case Rebex.Security.Certificates.ValidationStatus.RootNotTrusted
                                    statusMsg = SPI_Msg(4192)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.UnknownAuthority

                                Case Rebex.Security.Certificates.ValidationStatus.IncompleteChain
                                    statusMsg = SPI_Msg(4193)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.UnknownAuthority

                                Case Rebex.Security.Certificates.ValidationStatus.Malformed
                                    statusMsg = SPI_Msg(4194)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.Other

                                Case Rebex.Security.Certificates.ValidationStatus.CnNotMatch
                                    statusMsg = SPI_Msg(4195)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.Other

                                Case Rebex.Security.Certificates.ValidationStatus.UnknownError
                                    statusMsg = String.Format(SPI_Msg(4196), validation.ErrorCode)
                                    acceptance = Rebex.Net.TlsCertificateAcceptance.Other

                                ' An unmapped flag only adds its enum name to the message and
                                ' leaves acceptance as set by earlier flags, Bad if none matched.
                                Case Else
                                    statusMsg = cStatus.ToString
                            End Select
                            message.AppendFormat("{0}" & vbCrLf, statusMsg)
                        End If
                    Next
                    message.AppendFormat("" & vbLf & "{0}", SPI_Msg(4197))
                    ' The full text shown to the user is also logged before any prompt, so
                    ' unattended runs still record why the certificate failed.
                    If m_cspi.cSPILog.LogIsActive Then m_cspi.cSPILog.InsertMsg(String.Format("Invalid Certificate: {0}", message.ToString), True, True)

                    ' With no user interface the flag-derived value, never Accept, is returned for
                    ' an invalid chain.
                    If Not (m_cspi.NoUserInterface) Then
                        ' Query user whether to proceed
                        Dim Res As MsgBoxResult = MsgBox(message.ToString, _
                            MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2, _
                            SPI_Msg(4198))
                        ' DefaultButton2 makes Cancel the default, so only an explicit OK turns
                        ' the result into Accept.
                        If Res = MsgBoxResult.Ok Then
                            acceptance = Rebex.Net.TlsCertificateAcceptance.Accept
                            If m_cspi.cSPILog.LogIsActive Then m_cspi.cSPILog.InsertMsg("Invalid certifcate was approved by the user.", True, True)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception, whether from validation, message building or the prompt, discards
                ' a partly set value and rejects the certificate.
                acceptance = Rebex.Net.TlsCertificateAcceptance.Bad
            End Try
        Finally
            ' Runs on every path, including after an exception, so each call logs its final
            ' decision when logging is active.
            If m_cspi.cSPILog.LogIsActive Then m_cspi.cSPILog.InsertMsg(String.Format("Validation returning with {0}", acceptance.ToString), True, True)
        End Try
        Return acceptance
    End Function
End Class
