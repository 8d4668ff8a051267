''' <summary>
''' Fills an About dialog with product, version, license and support details and then shows it
''' modally over a parent form. DisplayAbout substitutes the caller's values into placeholder tokens
''' in the label text, hides the license area when there is no license data, and reads the contact
''' details from the first row of the OEM info table. It loads that table first if it is empty. The
''' link-label handlers then open the website or an email client from the text that DisplayAbout
''' placed in those labels.
''' </summary>
Public Class FSPIAbout

    Public Sub DisplayAbout(ByVal ParentForm As Form, ByRef ProdName As String, ByRef ProdDesc As String, _
                                ByRef CopyrightYears As String, ByRef Version As String, ByRef CustName As String, _
                                ByRef OrgId As String, ByRef Expiration As String)
        Try
            Me.Icon = ParentForm.Icon
            Me.frameProduct.Text = ProdName
            ' The label text must contain the %Ver% token; for example "Version %Ver%" with "2.1"
            ' becomes "Version 2.1". The token is consumed, so a second call on the same instance
            ' keeps the first value.
            Me.lblVersion.Text = Replace(lblVersion.Text, "%Ver%", Version)
            Me.lblDescription.Text = ProdDesc
            Me.lblCopyright.Text = Replace(Me.lblCopyright.Text, "%Years%", CopyrightYears)
            Me.lblCustName.Text = CustName
            ' An empty OrgId blanks the label so that the raw %OrgId% token is never shown.
            If Len(OrgId) > 0 Then
                Me.lblOrgId.Text = Replace(Me.lblOrgId.Text, "%OrgId%", OrgId)
            Else
                Me.lblOrgId.Text = String.Empty
            End If
            Me.lblExpiration.Text = Expiration
            ' Without customer or expiration data, the contact group takes over the license
            ' group's space. For example, license Left 10 and contact Left 200, Width 150 give
            ' Width 340, Left 10, and the right edge stays at 350.
            If ((Len(Me.lblCustName.Text) = 0) AndAlso (Len(Me.lblExpiration.Text) = 0)) Then
                Me.groupLicense.Visible = False
                Me.groupContact.Width += Me.groupContact.Left - Me.groupLicense.Left
                Me.groupContact.Left = Me.groupLicense.Left
            End If
            ' Rows(0) is read below, so the table is loaded here if it is missing or empty.
            If cSyncDBAccess.Tables.OEMInfo Is Nothing OrElse cSyncDBAccess.Tables.OEMInfo.Rows.Count <= 0 Then
                cSyncDBAccess.ReadOEMxml()
            End If
            Me.lblEMail.Text = cSyncDBAccess.Tables.OEMInfo.Rows(0).Item("SupportEMail").ToString
            ' Empty addresses hide their links so that no blank clickable label remains.
            If Len(Me.lblEMail.Text) = 0 Then Me.lblEMail.Visible = False
            Me.lblEMailSales.Text = cSyncDBAccess.Tables.OEMInfo.Rows(0).Item("SalesEMail").ToString
            If Len(Me.lblEMailSales.Text) = 0 Then Me.lblEMailSales.Visible = False

            Me.lblPhone.Text = cSyncDBAccess.Tables.OEMInfo.Rows(0).Item("ContactPhone").ToString
            Me.lblWeb.Text = cSyncDBAccess.Tables.OEMInfo.Rows(0).Item("Website").ToString

            ' Removing the gradient lets the high-contrast system background color show through.
            If SystemInformation.HighContrast Then
                Me.frameProduct.ContentAreaAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                Me.frameProduct.ContentAreaAppearance.BackColor = Me.BackColor
            End If
            Me.ShowDialog(ParentForm)
        Catch ex As Exception
            ' Failures are reported through the message manager and are not rethrown to the
            ' caller.
            SPIMsgManager.SPI_AssertErrAttach(ex)
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub lblWeb_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWeb.LinkClicked
        Try
            Me.lblWeb.Links(Me.lblWeb.Links.IndexOf(e.Link)).Visited = True
            System.Diagnostics.Process.Start("http://" & Me.lblWeb.Text)
        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub lblEMail_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblEMail.LinkClicked
        Try
            Me.lblEMail.Links(Me.lblEMail.Links.IndexOf(e.Link)).Visited = True
            ' The mailto: prefix hands the address to the system's default mail handler.
            System.Diagnostics.Process.Start("MailTo:" & Me.lblEMail.Text)
        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub lblEMailSales_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblEMailSales.LinkClicked
        Try
            Me.lblEMailSales.Links(Me.lblEMailSales.Links.IndexOf(e.Link)).Visited = True
            System.Diagnostics.Process.Start("MailTo:" & Me.lblEMailSales.Text)
        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex)
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
