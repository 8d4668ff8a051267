''' <summary>
''' Shows a framework-version notice assembled from five localized message strings. The first two
''' strings are joined directly, followed by a blank line, and the last three are separated by
''' single line breaks. OK sets DialogResult to OK and closes the form. The "do not show again"
''' checkbox writes its state to HideFrameworkVersionDialog on every change, so the setting is saved
''' as soon as the box is clicked, even if OK is never pressed.
''' </summary>
Friend Class F_FrameworkVersion

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub F_FrameworkVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtFrameworkMessage.Text = SPIMsgManager.SPI_Msg(SPIMsgManager.eSPIMsgs.MsgFrameworkVersionText1) & _
                                   SPIMsgManager.SPI_Msg(SPIMsgManager.eSPIMsgs.MsgFrameworkVersionText2) & _
                                   ControlChars.NewLine & ControlChars.NewLine & _
                                   SPIMsgManager.SPI_Msg(SPIMsgManager.eSPIMsgs.MsgFrameworkVersionText3) & _
                                   ControlChars.NewLine & _
                                   SPIMsgManager.SPI_Msg(SPIMsgManager.eSPIMsgs.MsgFrameworkVersionText4) & _
                                   ControlChars.NewLine & _
                                   SPIMsgManager.SPI_Msg(SPIMsgManager.eSPIMsgs.MsgFrameworkVersionText5)
    End Sub

    Private Sub chkDoNotShowAgain_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDoNotShowAgain.CheckedChanged
        If chkDoNotShowAgain.Checked Then
            MSPIDesktop.cSyncCommon.HideFrameworkVersionDialog = True
        Else
            MSPIDesktop.cSyncCommon.HideFrameworkVersionDialog = False
        End If
    End Sub
End Class
