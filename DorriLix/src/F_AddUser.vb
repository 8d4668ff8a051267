''' <summary>
''' Collects a user name, email address and SMTP profile and writes them as alert data, either
''' adding a new row or updating an existing one. On load, the profile combo box is bound to the
''' SmtpProfiles table; in edit mode it then shows the profile of the row at m_rowAlertData. OK runs
''' EditUserInput first and acts on m_UserFunction only when all three fields are filled: Add
''' updates the row if FindAlertUser finds the name and otherwise adds one, Edit updates, and the
''' other codes only show a message. Most handlers push their routine name with SPI_RoutinePush and
''' pop the returned index before leaving.
''' </summary>
Friend Class F_AddUser

    Private Const CurrentModule As String = "F AddUser"

    Private Sub F_AddUser_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim SPIPathIdx As Integer

        Try
            ' The returned index is kept so that the Finally block can pop it even when loading
            ' throws.
            SPIPathIdx = cSPI.SPI_RoutinePush("F AddUser.F_AddUser_Load", -2)
            Dim APPResman As New System.Resources.ResourceManager(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", System.Reflection.Assembly.GetExecutingAssembly)
            Me.Icon = CType(APPResman.GetObject("Alert"), System.Drawing.Icon)

            cmbProfile.DataSource = cSyncDBAccess.Tables.SmtpProfiles
            ' The displayed ProfileId becomes cmbProfile.Text, which is the value passed to the
            ' add and update routines.
            cmbProfile.DisplayMember = "ProfileId"

            If m_UserFunction = eFunction.Edit Then
                ' This runs after binding, so the list already holds the profiles that the stored
                ' value can match.
                cmbProfile.Text = cSyncDBAccess.Tables.AlertData(m_rowAlertData).AlertProfile
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPIPathIdx)
        End Try
    End Sub

    Private Sub F_AddUser_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Dim SPIPathIdx As Integer
        SPIPathIdx = cSPI.SPI_RoutinePush("F AddUser.F_AddUser_Closed", -2)

        cSPI.SPI_RoutinePop(SPIPathIdx)
    End Sub

    Private Sub AddNewRow()
        Dim SPIPathIdx As Integer
        SPIPathIdx = cSPI.SPI_RoutinePush("F AddUser.AddNewRow", -2)

        ' The fields are passed as typed, because EditUserInput has already rejected any empty
        ' one.
        AddNewAlertRow(txtUserName.Text, txtEmailAddr.Text, cmbProfile.Text)

        SPIMsgManager.cSPI.SPI_RoutinePop(SPIPathIdx)

    End Sub

    Private Sub UpdateCurrentRow()
        Dim SPIPathIdx As Integer
        SPIPathIdx = cSPI.SPI_RoutinePush("F AddUser.UpdateCurrentRow", -2)

        ' update or add dataset row
        If Not UpdateAlertRow(txtUserName.Text, txtEmailAddr.Text, cmbProfile.Text) Then
            ' A failed update only shows a warning; btnOK_Click still closes the form afterwards.
            MessageBox.Show(SPI_Msg(eSPIMsg.UPDATE_ERR), _
                            SPI_Msg(eSPIMsg.ALERT_UPDATE), _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If


        SPIMsgManager.cSPI.SPI_RoutinePop(SPIPathIdx)

    End Sub

    Private Function EditUserInput() As Boolean
        Dim SPIPathIdx As Integer
        Dim result As Boolean = False
        SPIPathIdx = cSPI.SPI_RoutinePush("F AddUser.EditUserInput", -2)

        ' Only the first empty field is reported. If both name and email are empty, only the name
        ' message appears.
        If txtUserName.Text.Length = 0 Then
            cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.NM_EMPTY), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
        ElseIf txtEmailAddr.Text.Length = 0 Then
            cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.EM_EMPTY), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
        ElseIf cmbProfile.Text.Length = 0 Then
            cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.PROFILE_ID) & _
                SPI_Msg(eSPIMsg.EMPTY), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
        Else
            result = True
        End If


        SPIMsgManager.cSPI.SPI_RoutinePop(SPIPathIdx)
        Return result
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim SPIPathIdx As Integer
        SPIPathIdx = cSPI.SPI_RoutinePush("F AddUser.btnOK_Click", -2)

        If EditUserInput() Then
            ' Only Add and Edit change data; the remaining cases just show a message.
            Select Case m_UserFunction
                Case eFunction.Copy
                    cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.ALERT_COPY), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

                Case eFunction.Add
                    ' An Add for a name that already exists becomes an update instead of a
                    ' duplicate row.
                    If FindAlertUser(txtUserName.Text) Then ' update row
                        UpdateCurrentRow()

                    Else ' new row
                        AddNewRow()
                    End If

                Case eFunction.Edit
                    ' update the dataset row
                    UpdateCurrentRow()

                Case eFunction.Retry
                    cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.ALERT_RETRY), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

                Case eFunction.Alert
                    cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.ALERT_USER), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

                Case eFunction.Delete
                    cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.ALERT_DELETE), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

                Case Else
                    ' An unknown code is appended to the message as its numeric value.
                    cSPI.SPIMsgBox(SPI_Msg(eSPIMsg.BAD_FUNCTION_CODE) & CStr(m_UserFunction), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

            End Select

            ' Once input is valid, the form closes for every function code. Invalid input leaves
            ' it open for correction.
            Me.Close()
        End If

        SPIMsgManager.cSPI.SPI_RoutinePop(SPIPathIdx)

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Dim SPIPathIdx As Integer
        SPIPathIdx = cSPI.SPI_RoutinePush("F AddUser.btnCancel_Click", -2)


        Me.Close()

        SPIMsgManager.cSPI.SPI_RoutinePop(SPIPathIdx)
    End Sub

    Private Sub F_AddUser_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "38")
            ' Marking the event handled stops the default help processing after the topic is
            ' shown.
            hlpevent.Handled = True

        Catch ex As Exception
            ' Help errors are attached and reported without being rethrown.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
    End Sub

    Private Sub txt_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserName.Enter, txtEmailAddr.Enter
        ' Selecting all the text lets typing replace the whole value when the field gains focus.
        DirectCast(sender, Infragistics.Win.UltraWinEditors.UltraTextEditor).SelectAll()
    End Sub

End Class
