''' <summary>
''' A modal logon dialog: ShowForm fills the boxes, using a placeholder for an existing password,
''' blocks in ShowDialog, then writes back through its ByRef arguments only if cmdOK_Click cleared
''' m_FormCanceled, which ShowForm resets to True so any other close reports a cancel. Editing the
''' password clears the confirmation box, forcing a retype to match. OK stays open on mismatched
''' passwords, a domain-mode id without a backslash, or an empty id with a password when blank users
''' aren't allowed. A returned ".\bob" becomes the computer name plus "\bob"; an untouched
''' placeholder keeps the caller's Password.
''' </summary>
Public Class FSPIGenericLogon

    Const ModuleName As String = "FSPIGenericLogon"

    Private m_Password As String
    Private m_BlankUserOk As Boolean
    Private m_ValidDomain As Boolean

    Private m_FormCanceled As Boolean = True

    Private Sub cmdClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClear.Click
        Dim I As Integer

        Try

            I = cSPI.SPI_RoutinePush(ModuleName & ".cmdClear_Click", -2)

            txtUserId.Text = ""
            txtPassword.Text = ""
            txtPassword2.Text = ""
            txtUserId.Focus()

        Catch e As Exception
            AssertDebugNotify(e, , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(I)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim I As Integer

        Try
            I = cSPI.SPI_RoutinePush(ModuleName & ".cmdCancel_Click", -2)
            m_FormCanceled = True
            Me.Close()

        Catch e As Exception
            SPI_AssertNotify(e, , , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(I)
        End Try
    End Sub

    Public Sub ShowForm(ByRef UserId As String, ByRef Password As String, Optional ByVal BlankUser As Boolean = False, Optional ByVal Instructions As String = "", Optional ByVal IncludeDomain As Boolean = False)
        Dim I As Integer

        Try
            I = cSPI.SPI_RoutinePush(ModuleName & ".ShowForm", -2)

            txtUserId.Text = Trim(UserId)
            m_Password = Password

            If Len(m_Password) > 0 Then
                txtPassword.Text = "DummyPass"
                txtPassword2.Text = "DummyPass"
            End If

            Me.Icon = fDesktop.Icon
            Me.ToolTip.Active = fDesktop.ToolTip.Active

            m_BlankUserOk = BlankUser
            m_ValidDomain = IncludeDomain

            m_FormCanceled = True ' in case form is closed by user with "X"

            If Len(Instructions) > 0 Then
                lblInstrux.Text = Instructions
                lblInstrux.Visible = True
            Else
                lblInstrux.Text = ""
                lblInstrux.Visible = False
                Me.Height = Me.Height - lblInstrux.Height
            End If

            If m_ValidDomain Then
                lblFtpUserId.Text = SPI_Msg(3973)
                Me.Height = Me.Height + lblInstrux.Height
                lblInstrux.Height = lblInstrux.Height + lblInstrux.Height
            End If

            Me.ShowDialog()

            If Not m_FormCanceled Then
                UserId = Trim(txtUserId.Text)
                If UserId.StartsWith(".\") Then
                    UserId = cSPI.SPI_GetComputerName() & Mid(UserId, 2)
                End If

                If Len(txtPassword.Text) > 0 Then
                    If txtPassword.Text <> "DummyPass" Then
                        Password = txtPassword.Text
                    End If
                Else
                    Password = ""
                End If
            End If
        Catch e As Exception
            AssertDebugNotify(e, , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(I)
        End Try
    End Sub

    Private Sub txtPassword_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.ValueChanged
        txtPassword2.Text = ""
        txtPassword2.Enabled = Len(txtPassword.Text) > 0
        lblPassword2.Enabled = txtPassword2.Enabled
    End Sub

    Private Sub txtPassword_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.Enter
        txtPassword.SelectAll()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim NewPass As String
        Dim I As Integer
        Try

            I = cSPI.SPI_RoutinePush(ModuleName & ".cmdOK_Click", -2)

            If StrComp(txtPassword.Text, txtPassword2.Text) Then
                cSPI.SPIMsgBox(SPI_Msg(1041), MsgBoxStyle.Information, , MsgBoxResult.Cancel)
                txtPassword.Focus()
                Exit Sub
            End If

            If m_ValidDomain Then
                If InStr(txtUserId.Text, "\", CompareMethod.Text) = 0 Then
                    cSPI.SPIMsgBox(SPI_Msg(3974) & SPI_Msg(3132), MsgBoxStyle.Information, , MsgBoxResult.Cancel)
                    txtUserId.Focus()
                    Exit Sub
                End If
            End If

            txtUserId.Text = Trim(txtUserId.Text)

            NewPass = Trim(txtPassword.Text)

            If Not m_BlankUserOk Then
                If Len(txtUserId.Text) = 0 Then
                    If Len(NewPass) > 0 Then
                        cSPI.SPIMsgBox(SPI_Msg(1042), MsgBoxStyle.Information, , MsgBoxResult.Cancel)
                        txtUserId.Focus()
                        Exit Sub
                    End If
                End If
            End If

            m_FormCanceled = False
            Me.Close()

        Catch e As Exception
            AssertDebugNotify(e, , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(I)
        End Try
    End Sub

    Public ReadOnly Property Cancel() As Boolean
        Get
            Cancel = m_FormCanceled
        End Get
    End Property

    Private Sub txtPassword2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword2.Enter
        txtPassword2.SelectAll()
    End Sub

    Private Sub txtUserId_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserId.Enter
        txtUserId.SelectAll()
    End Sub

    Private Sub FSPIGenericLogon_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            hlpevent.Handled = True
        Catch e As Exception
            AssertDebugNotify(e, , MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
