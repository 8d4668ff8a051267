#Region " MODULE HEADER "

'**************************************************************
'*
'* FileName: F_ADDPROFILE.VB
'*
'* Purpose:  contains all form methods for the AddProfile form
'*
'**************************************************************
#End Region

Option Explicit On
Option Strict On

Imports System.Windows.Forms

''' <summary>
''' Dialog for creating or editing an SMTP profile, the settings used to send mail. Clicking OK
''' first runs EditUserInput, which checks the text boxes. M_DorriLix.m_UserFunction then decides
''' whether the values are added as a new profile row or written over an existing one. Renaming a
''' profile also renames the profile reference in every matching AlertData row, so alerts stay
''' linked to it. Each routine pairs SPI_RoutinePush with SPI_RoutinePop, and the ErrCode from the
''' push is handed to the pop.
''' </summary>
Friend Class F_AddProfile
    Inherits System.Windows.Forms.Form

#Region "Global Variables"
    ''' <summary>
    ''' Prefix for every SubName handed to SPI_RoutinePush, giving names such as "F
    ''' AddProfile.AddNewRow".
    ''' </summary>
    Private Const ModuleName = "F AddProfile"
#End Region

    Private Sub AddNewRow()
        Const SubName As String = ModuleName & ".AddNewRow"
        Dim ErrCode As Integer = SPIMsgManager.cSPI.SPI_RoutinePush(SubName)

        ' CInt on the Decimal spinner value rounds to the nearest Integer before the port is
        ' stored with the new row.
        M_DorriLix.AddNewProfileRow(txtProfileName.Text, txtReplyAddress.Text, txtSenderAddress.Text, txtSenderName.Text, _
           txtSMTPServer.Text, CInt(nudSMTPPort.Value), txtUserName.Text, txtPassword.Text)

        SPIMsgManager.cSPI.SPI_RoutinePop(ErrCode)
    End Sub

    Private Sub UpdateCurrentRow(ByVal ProfileRow As DBTables.SmtpProfilesRow)
        Dim ProfileNameChanged As Boolean = False
        Dim OldName As String = ""
        Const SubName As String = ModuleName & ".UpdateCurrentRow"
        Dim ErrCode As Integer = SPIMsgManager.cSPI.SPI_RoutinePush(SubName)

        Dim indx As Integer
        ' The profile name is the row key, so any difference from the typed name counts as a
        ' rename and the old name is kept for relinking alerts.
        If ProfileRow.ProfileId <> txtProfileName.Text Then
            ProfileNameChanged = True
            OldName = ProfileRow.ProfileId
        End If
        ' If the update fails, the alert relinking below is skipped, so AlertData rows keep the
        ' old profile name.
        If Not M_DorriLix.UpdateProfileRow(ProfileRow, txtProfileName.Text, txtReplyAddress.Text, txtSenderAddress.Text, _
         txtSenderName.Text, txtSMTPServer.Text, CInt(nudSMTPPort.Value), txtUserName.Text, txtPassword.Text) Then
            MessageBox.Show(SPIMsgManager.SPI_Msg(eSPIMsg.UPDATE_ERR), SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GoTo bye
        End If

        If ProfileNameChanged Then
            ' The scan moves the shared m_rowAlertData cursor itself, so its value is saved here
            ' and put back afterwards; callers find the cursor where they left it.
            indx = M_DorriLix.m_rowAlertData
            If M_DorriLix.cSyncDBAccess.Tables.AlertData.Rows.Count <> 0 Then
                M_DorriLix.m_rowAlertData = 0
                While M_DorriLix.m_rowAlertData < M_DorriLix.cSyncDBAccess.Tables.AlertData.Rows.Count
                    ' For example, after renaming "Office" to "Main", every AlertData row whose
                    ' AlertProfile is "Office" is rewritten with its own name and address and
                    ' "Main" as its profile.
                    If OldName = M_DorriLix.cSyncDBAccess.Tables.AlertData(M_DorriLix.m_rowAlertData).AlertProfile Then
                        M_DorriLix.UpdateAlertRow(M_DorriLix.cSyncDBAccess.Tables.AlertData(M_DorriLix.m_rowAlertData).AlertName, _
                            M_DorriLix.cSyncDBAccess.Tables.AlertData(M_DorriLix.m_rowAlertData).AlertAddress, txtProfileName.Text)
                    End If
                    M_DorriLix.m_rowAlertData += 1
                End While
            End If
            M_DorriLix.m_rowAlertData = indx
        End If

bye:    SPIMsgManager.cSPI.SPI_RoutinePop(ErrCode)
    End Sub

    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first failure: it shows a message, moves
    ''' focus to the field at fault and returns False. True is returned only when every check
    ''' passes.
    ''' </summary>
    Private Function EditUserInput() As Boolean
        EditUserInput = False
        Const SubName As String = ModuleName & ".EditUserInput"
        Dim ErrCode As Integer = SPIMsgManager.cSPI.SPI_RoutinePush(SubName)

        If (txtProfileName.Text.Length = 0) Then
            MessageBox.Show(SPIMsgManager.SPI_Msg(2541), SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
            txtProfileName.Focus()
            GoTo bye
        End If

        If (txtSMTPServer.Text.Length = 0) Then
            MessageBox.Show(SPIMsgManager.SPI_Msg(2542), SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
            txtSMTPServer.Focus()
            GoTo bye
        End If

        If (txtSenderName.Text.Length = 0) Then
            MessageBox.Show(SPIMsgManager.SPI_Msg(2544), SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
            txtSenderName.Focus()
            GoTo bye
        End If

        If (txtSenderAddress.Text.Length = 0) Then
            MessageBox.Show(SPIMsgManager.SPI_Msg(2545), SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
            txtSenderAddress.Focus()
            GoTo bye
        End If
        ' An empty reply address is filled with the sender address. This happens even when a later
        ' check fails, so the filled value stays on screen.
        If (txtReplyAddress.Text.Length = 0) Then
            txtReplyAddress.Text = txtSenderAddress.Text
        End If
        ' Credentials go together: a user name needs a password, and a password needs a user name
        ' plus a matching confirmation. Leaving both blank skips the whole credential check.
        If txtUserName.Text.Length > 0 AndAlso txtPassword.Text.Length = 0 Then
            MessageBox.Show(SPIMsgManager.SPI_Msg(3779), _
            SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
            txtPassword.Focus()
            GoTo bye
        End If
        If txtPassword.Text.Length > 0 Then
            If txtUserName.Text.Length = 0 Then
                MessageBox.Show(SPIMsgManager.SPI_Msg(3780), SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
                txtUserName.Focus()
                GoTo bye
            End If
            If txtConfirmPswd.Text.Length = 0 Then
                MessageBox.Show(SPIMsgManager.SPI_Msg(3781), _
                SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
                txtConfirmPswd.Focus()
                GoTo bye
            End If
            ' For example, password "x" with confirmation "y" clears both boxes and returns False,
            ' so the user must type both again.
            If txtPassword.Text <> txtConfirmPswd.Text Then
                MessageBox.Show(SPIMsgManager.SPI_Msg(3782), _
                SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_UPDATE), MessageBoxButtons.OK)
                txtPassword.Text = ""
                txtConfirmPswd.Text = ""
                txtPassword.Focus()
                GoTo bye
            End If
        End If

        EditUserInput = True

bye:    SPIMsgManager.cSPI.SPI_RoutinePop(ErrCode)
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Const SubName As String = ModuleName & ".btnOK_Click"
        Dim ErrCode As Integer = SPIMsgManager.cSPI.SPI_RoutinePush(SubName)

        ' If validation fails, the form stays open for correction. Once it passes, the form closes
        ' in every branch, including when UpdateCurrentRow reports a failed update.
        If EditUserInput() Then
            Dim NewRow As DBTables.SmtpProfilesRow

            ' m_UserFunction selects the action. Only AddProfile and EditProfile save anything; the
            ' other values show a message, and the form still closes afterwards.
            Select Case M_DorriLix.m_UserFunction

                Case 1
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_COPY), , , MsgBoxResult.Cancel)

                Case 2
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_RETRY), , , MsgBoxResult.Cancel)

                Case 3
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_USER), , , MsgBoxResult.Cancel)

                Case 4
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(eSPIMsg.ALERT_DELETE), , , MsgBoxResult.Cancel)

                Case FromFunc.frmAlert_AddProfile
                    ' In add mode, typing the name of an existing profile updates that profile's
                    ' row instead of adding a second row with the same key.
                    NewRow = M_DorriLix.cSyncDBAccess.Tables.SmtpProfiles.FindByProfileId(txtProfileName.Text)
                    If Not (NewRow Is Nothing) Then
                        UpdateCurrentRow(NewRow)

                    Else
                        AddNewRow()
                    End If

                Case FromFunc.frmAlert_EditProfile
                    ' In edit mode, the row is picked by the shared m_rowSMTPProfiles index, which
                    ' must already point at the profile being edited.
                    UpdateCurrentRow(M_DorriLix.cSyncDBAccess.Tables.SmtpProfiles(M_DorriLix.m_rowSMTPProfiles))

                Case Else
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(eSPIMsg.BAD_FUNCTION_CODE) & CStr(M_DorriLix.m_UserFunction), , , MsgBoxResult.Cancel)

            End Select
            Me.Close()
        End If

        SPIMsgManager.cSPI.SPI_RoutinePop(ErrCode)
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Const SubName As String = ModuleName & ".btnCancel_Click"
        Dim ErrCode As Integer = SPIMsgManager.cSPI.SPI_RoutinePush(SubName)

        Me.Close()

        SPIMsgManager.cSPI.SPI_RoutinePop(ErrCode)
    End Sub

    ''' <summary>
    ''' Opens help topic "80" from the application's help namespace. Setting Handled stops the event
    ''' from reaching parent controls. Any exception is reported instead of being raised.
    ''' </summary>
    Private Sub F_AddProfile_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles MyBase.HelpRequested
        Try
            Help.ShowHelp(Me, M_DorriLix.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "80")

            hlpevent.Handled = True

        Catch excError As Exception
            ' Error Logging info:
            SPIMsgManager.SPI_AssertErrAttach(excError, "", "")
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)

        End Try
    End Sub

    ''' <summary>
    ''' Selects the whole contents when a field gets focus, so typing replaces the old value. The
    ''' cast assumes every listed control is an UltraTextEditor.
    ''' </summary>
    Private Sub txt_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtProfileName.Enter, txtSenderAddress.Enter, _
        txtSenderName.Enter, txtSMTPServer.Enter, txtUserName.Enter, txtPassword.Enter, txtReplyAddress.Enter
        CType(sender, Infragistics.Win.UltraWinEditors.UltraTextEditor).SelectAll()
    End Sub

    Private Sub F_AddProfile_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim Resources As System.Resources.ResourceManager

        Const SubName As String = ModuleName & ".F_AddProfile_Load"
        ' ErrCode is declared outside the Try so that Finally can pop it. If the push itself
        ' throws, the pop receives the default 0.
        Dim ErrCode As Integer

        Try
            ErrCode = SPIMsgManager.cSPI.SPI_RoutinePush(SubName)
            ' The icon comes from the "SPIResources" resource set named after the executing
            ' assembly. If loading fails, the error is reported and the form opens with its
            ' default icon.
            Resources = New System.Resources.ResourceManager( _
               System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", _
               System.Reflection.Assembly.GetExecutingAssembly)
            Me.Icon = CType(Resources.GetObject("Alert"), System.Drawing.Icon)
        Catch e1 As Exception
            '   Handle exception from resource loading...
            SPIMsgManager.SPI_AssertNotify(e1, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(ErrCode)
        End Try
    End Sub
End Class
