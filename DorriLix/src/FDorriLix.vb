Imports SPILicenseLib.SPICrypto

''' <summary>
''' This is the main settings form. It has one tab for alert users and one for SMTP profiles, each
''' list is filled from its cSyncDBAccess table, and toolbar, context menu, key and double-click
''' actions all route to the handlers below.
''' </summary>
Friend Class FDorriLix
	Inherits System.Windows.Forms.Form
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Const ModuleName As String = "FDorriLix"
    ''' <summary>
    ''' Declare marshals strings as ANSI, which matches the A entry point.
    ''' </summary>
    Private Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer
    Public Declare Function SendMessageAsNum Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function SendNotifyMessageAsNum Lib "user32" Alias "SendNotifyMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Sub FDorriLix_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Dim SPI_methodHandle As Int32
        Dim msgid As Integer
        Dim HwndBroadcast As New IntPtr(&HFFFF)

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.FDorriLix_FormClosed", -2)

            cSPI.cSPILog.InsertMsg("About to register Windows message.", True, True)
            ' The same string always yields the same message id in every process, so any window
            ' that registered this name can recognise the broadcast.
            msgid = RegisterWindowMessage("SPI_MapiUserUpdateMsg")

            cSPI.cSPILog.InsertMsg("About to send Windows message.", True, True)
            ' HWND_BROADCAST (&HFFFF) sends to all top-level windows. SendNotifyMessage does not
            ' wait for windows on other threads to process the message, so closing is not held up
            ' by them.
            SendNotifyMessageAsNum(HwndBroadcast, msgid, 0, 0)


            cSPI.cSPILog.InsertMsg("About to free data adapters.", True, True)
            ' The data adapters and the connection are released only after the broadcast has been
            ' sent.
            cSyncDBAccess.DataAdapterFreeAll()
            ' cAdoNet is skipped when it is Nothing and set to Nothing after disposal, so this
            ' block never closes it twice.
            If Not cAdoNet Is Nothing Then
                cAdoNet.CloseDB(False)
                cAdoNet.Dispose()
                cAdoNet = Nothing
            End If

        Catch ex As Exception
            ' After an error is reported here, the routine pop and log shutdown below still run.
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        End Try

        ' -----------
        ' Pop the Routine stack (for debugging).
        cSPI.SPI_RoutinePop(SPI_methodHandle)
        ' -----------

        cSPI.cSPILog.InsertMsg("End of SPIAgent trace entries.", False, True)
        ' Logging stops last, after the final trace entry has been written.
        cSPI.cSPILog.LogStop()
    End Sub

    Private Sub FDorriLix_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SPI_methodHandle As Int32
        Dim retstat As Boolean

        Try
            ' cSPI must exist before anything else here, because the log, AppInit and every
            ' routine push use it.
            SPIMsgManager.cSPI = New SPICommonLib.SPICommon("EvriNor", SPICommonLib.SPICommon.ProductIds.SPISync, SPIMsgManager.SPI_ProductVersion, SPIMsgManager.SPI_AssemblyVersion, True, SPICommonLib.SPICommon.AgentPgmIDs.DorriLix)
            ' AppPath is joined to the file name without a separator, so it must already end with
            ' one. When MigratePro.exe is present, the product name and id switch to the
            ' MigratePro values.
            If System.IO.File.Exists(SPIMsgManager.AppPath & "MigratePro.exe") Then
                SPIMsgManager.cSPI.ProductName = "MigratePro"
                SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPIMigrate
            End If
            ' Each log file name starts with the process and thread id, followed by " DorriLix".
            SPIMsgManager.cSPI.cSPILog.LogFileNamePrefix = CStr(SPIMsgManager.cSPI.ProcessAndThreadId()) & " DorriLix"

            Dim objAppInitialize As New AppInitialize

            Dim imgResourceManager As System.Resources.ResourceManager
            ' The resource name is the assembly name plus ".SPIResources". Renaming either the
            ' assembly or the resource file breaks the icon lookup.
            imgResourceManager = New System.Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly().GetName().Name + ".SPIResources", System.Reflection.Assembly.GetExecutingAssembly())
            Me.Icon = CType(imgResourceManager.GetObject("Alert"), System.Drawing.Icon)

            If objAppInitialize.AppInit() Then
                retstat = True
            End If
            objAppInitialize = Nothing

            ' When AppInit fails the form closes and no routine is pushed, so the pop below
            ' receives 0.
            If Not retstat Then
                Me.Close()
                Exit Try
            End If

            ' Push Load level topic onto stack after error message is displayed.
            ' -----------
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.FDorriLix_Load", -2)
            ' -----------
            ShowAlertData()
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    ''' <summary>
    ''' The list is rebuilt from cSyncDBAccess.Tables.AlertData in table order, so a list item's
    ''' Index equals its table row index. Edit, delete and test send all rely on this, so sorting or
    ''' filtering the list would make them act on the wrong row.
    ''' </summary>
    Private Sub ShowAlertData()
        Dim SPI_methodHandle As Int32
        Dim iAlertItem As System.Windows.Forms.ListViewItem

        ' If an error occurs at or below this level then an error message
        ' has been posted by the error handler and no further action
        ' should be taken.  Therefore, errors are not logged.
        SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.ShowAlertData", -2)

        lvwAlertUsers.BeginUpdate()
        lvwAlertUsers.Items.Clear()

        ' m_rowAlertData is a shared field used here as the loop counter and left equal to
        ' Rows.Count. Every caller sets it again before using it as a row index.
        m_rowAlertData = 0
        While m_rowAlertData < cSyncDBAccess.Tables.AlertData.Rows.Count
            With cSyncDBAccess.Tables.AlertData(m_rowAlertData)
                iAlertItem = lvwAlertUsers.Items.Add(.AlertName, 0)
                iAlertItem.SubItems.Add(.AlertAddress)
                iAlertItem.SubItems.Add(.AlertProfile)
            End With
            m_rowAlertData += 1
        End While

        lvwAlertUsers.EndUpdate()
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    ''' <summary>
    ''' The list is rebuilt from cSyncDBAccess.Tables.SmtpProfiles in table order, so a list item's
    ''' Index equals its table row index. Edit and delete rely on this, so the list must not be
    ''' sorted or filtered.
    ''' </summary>
    Private Sub ShowSMTPProfiles()
        Dim SPI_methodHandle As Int32
        Dim iListItem As System.Windows.Forms.ListViewItem

        ' If an error occurs at or below this level then an error message
        ' has been posted by the error handler and no further action
        ' should be taken.  Therefore, errors are not logged.
        SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.ShowSMTPProfiles", -2)

        lvwSMTPProfiles.BeginUpdate()
        lvwSMTPProfiles.Items.Clear()

        ' m_rowSMTPProfiles is a shared field used here as the loop counter and left equal to
        ' Rows.Count. Callers set it again before use.
        m_rowSMTPProfiles = 0
        While m_rowSMTPProfiles < cSyncDBAccess.Tables.SmtpProfiles.Rows.Count
            With cSyncDBAccess.Tables.SmtpProfiles(m_rowSMTPProfiles)
                iListItem = lvwSMTPProfiles.Items.Add(.ProfileId)
                iListItem.SubItems.Add(.SmtpAddress)
                iListItem.SubItems.Add(.SmtpPort.ToString)
                iListItem.SubItems.Add(.SenderName)
                iListItem.SubItems.Add(.SenderAddress)
                iListItem.SubItems.Add(.ReplyAddress)
                ' The user name column shows SmtpRegister1 translated with 1, the same call the
                ' edit dialog uses.
                iListItem.SubItems.Add(Symmetric.TranslateFrom(.SmtpRegister1, 1))
            End With
            m_rowSMTPProfiles += 1
        End While

        lvwSMTPProfiles.EndUpdate()
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    ''' <summary>
    ''' Index 0 is the users tab and every other index is treated as SMTP profiles. Each tab switch
    ''' reloads that page from its table.
    ''' </summary>
    Private Sub tabAlertConfig_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabAlertConfig.SelectedIndexChanged
        Dim SPI_methodHandle As Int32

        ' If an error occurs at or below this level then an error message
        ' has been posted by the error handler and no further action
        ' should be taken.  Therefore, errors are not logged.
        SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.tabAlertConfig_SelectedIndexChanged", -2)

        If tabAlertConfig.SelectedIndex = 0 Then
            ShowAlertData()
        Else
            ShowSMTPProfiles()
        End If
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub AlertUsersAdd()
        Dim frmAddUser As New F_AddUser
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.AlertUsersAdd", -2)

            ' The mode is set before ShowDialog so it is in place while the modal dialog runs. The
            ' list is reloaded afterwards whatever the dialog result.
            m_UserFunction = FromFunc.frmAlert_AddButton
            frmAddUser.ShowDialog()

            ShowAlertData()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub AlertUsersDelete()
        Dim iRow As Int32
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.AlertUsersDelete", -2)
            ' The mode is set even when nothing is selected. The list is refreshed on every path,
            ' including No and no selection.
            m_UserFunction = FromFunc.frmAlert_Delete

            If lvwAlertUsers.SelectedItems.Count > 0 Then
                m_rowAlertData = lvwAlertUsers.SelectedItems(0).Index
                iRow = m_rowAlertData
                If DialogResult.Yes = MessageBox.Show(SPI_Msg(msgid.DeleteAlertUser) & cSyncDBAccess.Tables.AlertData(iRow).AlertName, "DorriLix", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                    ' ShowAlertData and the other handlers overwrite m_rowAlertData, so it is
                    ' restored from iRow just before DeleteAlertRow is called.
                    m_rowAlertData = iRow
                    If Not DeleteAlertRow() Then
                        MessageBox.Show(SPI_Msg(msgid.ErrDeleteAlertCurr), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            Else
                MessageBox.Show(SPI_Msg(msgid.ErrAlertNoSel), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            ShowAlertData()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub AlertUsersEdit()
        Dim frmAddUser As F_AddUser
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.AlertUsersEdit", -2)

            If lvwAlertUsers.SelectedItems.Count > 0 Then
                frmAddUser = New F_AddUser
                m_UserFunction = FromFunc.frmAlert_Edit

                With frmAddUser

                    .Text = SPI_Msg(msgid.EditAlertUserCaption)

                    ' The selected item's Index is used directly as the AlertData row, which
                    ' relies on the list matching the table order.
                    m_rowAlertData = lvwAlertUsers.SelectedItems(0).Index

                    .txtUserName.Text = cSyncDBAccess.Tables.AlertData(m_rowAlertData).AlertName
                    .txtEmailAddr.Text = cSyncDBAccess.Tables.AlertData(m_rowAlertData).AlertAddress

                    .ShowDialog()
                End With
            Else
                MessageBox.Show(SPI_Msg(msgid.ErrAlertNoSel), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            ShowAlertData()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub lvwAlertUsers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwAlertUsers.DoubleClick
        Dim SPI_methodHandle As Int32

        ' If an error occurs at or below this level then an error message
        ' has been posted by the error handler and no further action
        ' should be taken.  Therefore, errors are not logged.
        SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.lvwAlertUsers_DoubleClick", -2)

        AlertUsersEdit()
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub SendTestMsg()
        Dim SPI_methodHandle As Int32
        Dim iRow As Integer

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.SendTestMsg", -2)

            If lvwAlertUsers.SelectedItems.Count > 0 Then
                ' The form is disabled and DoEvents runs so the wait cursor and the disabled state
                ' are painted before the send blocks the UI thread. The Finally block re-enables
                ' the form on every path, including errors.
                Me.UseWaitCursor = True
                Me.Enabled = False
                Application.DoEvents()

                m_rowAlertData = lvwAlertUsers.SelectedItems(0).Index

                ' The list can be out of step with the table if the table changed since the last
                ' refresh. The index is checked against the row count, and the warning reports
                ' both numbers, e.g. index 4 against a total of 3.
                If m_rowAlertData < cSyncDBAccess.Tables.AlertData.Rows.Count Then
                    With cSyncDBAccess.Tables.AlertData(m_rowAlertData)

                        ' Save the profile name
                        Dim ProfileName As String = .AlertProfile

                        ' Get a current reference to the db profile data
                        Dim dbRow As SyncDBLib.DBTables.SmtpProfilesRow = cSyncDBAccess.Tables.SmtpProfiles.FindByProfileId(ProfileName)

                        If dbRow IsNot Nothing Then
                            Dim SendEmail As New QuameVan.SendEmail(SPIMsgManager.cSPI)
                            Dim msTextOut As String = ""

                            ' SmtpRegister1 and SmtpRegister2 are passed as stored, without
                            ' TranslateFrom. msTextOut starts empty and is appended to the failure
                            ' message.
                            If SendEmail.SendEmail(msTextOut, _
                                                   SPIMsgManager.SPI_Msg(msgid.InfoTestMsgFrom), _
                                                    .AlertAddress, _
                                                    Nothing, _
                                                    "DorriLix Test message", _
                                                    dbRow.SenderAddress, _
                                                    dbRow.SenderName, _
                                                    dbRow.ReplyAddress, _
                                                    dbRow.SmtpAddress, _
                                                    dbRow.SmtpRegister1, _
                                                    dbRow.SmtpRegister2, _
                                                    dbRow.SmtpPort, _
                                                    "", _
                                                    0) Then
                                cSPI.SPIMsgBox(SPI_Msg(msgid.InfoTestMsgSent), MsgBoxStyle.OkOnly, "", Microsoft.VisualBasic.MsgBoxResult.Cancel)
                            Else
                                cSPI.SPIMsgBox("Error sending test message. " & msTextOut, MsgBoxStyle.OkOnly, "", Microsoft.VisualBasic.MsgBoxResult.Cancel)
                            End If

                            SendEmail.Dispose()
                            SendEmail = Nothing
                        Else
                            MessageBox.Show(SPI_Msg(msgid.ErrAlertNoProfFnd) & ProfileName, "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End With
                Else
                    MessageBox.Show(SPI_Msg(msgid.ErrAlertNoItem) & CStr(m_rowAlertData) & ". " & SPI_Msg(msgid.ErrAlertNoTotal) & CStr(cSyncDBAccess.Tables.AlertData.Rows.Count), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                MessageBox.Show(SPI_Msg(msgid.ErrAlertNoSel), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        Finally
            Me.UseWaitCursor = False
            Me.Enabled = True
            SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
        End Try
    End Sub

    Private Sub SMTPProfileAdd()
        Dim frmAddProfile As New F_AddProfile
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.SMTPProfileAdd", -2)

            ' The mode is set before the modal dialog opens, and the profile list is reloaded
            ' afterwards whatever the result.
            m_UserFunction = FromFunc.frmAlert_AddProfile
            frmAddProfile.ShowDialog()

            ShowSMTPProfiles()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub SMTPProfileEdit()
        Dim SPI_methodHandle As Int32
        Dim frmAddProfile As F_AddProfile

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.SMTPProfileEdit", -2)

            If lvwSMTPProfiles.SelectedItems.Count > 0 Then
                frmAddProfile = New F_AddProfile
                m_UserFunction = FromFunc.frmAlert_EditProfile

                With frmAddProfile

                    .Text = SPI_Msg(msgid.EditProfileCaption)

                    m_rowSMTPProfiles = lvwSMTPProfiles.SelectedItems(0).Index

                    With cSyncDBAccess.Tables.SmtpProfiles(m_rowSMTPProfiles)

                        frmAddProfile.txtProfileName.Text = .ProfileId
                        frmAddProfile.txtReplyAddress.Text = .ReplyAddress
                        frmAddProfile.txtSenderAddress.Text = .SenderAddress
                        frmAddProfile.txtSenderName.Text = .SenderName
                        frmAddProfile.txtSMTPServer.Text = .SmtpAddress
                        ' NumericUpDown.Value throws ArgumentOutOfRangeException when the stored
                        ' port is outside the control's Minimum to Maximum. The Catch below
                        ' reports it and the dialog is not shown.
                        frmAddProfile.nudSMTPPort.Value = .SmtpPort
                        ' The user name is translated with 1 and the password with 2. This matches
                        ' the user name column in ShowSMTPProfiles.
                        frmAddProfile.txtUserName.Text = Symmetric.TranslateFrom(.SmtpRegister1, 1)
                        frmAddProfile.txtPassword.Text = Symmetric.TranslateFrom(.SmtpRegister2, 2)
                        ' The confirm field is filled with the same decoded text, so the two
                        ' fields match when the dialog opens.
                        frmAddProfile.txtConfirmPswd.Text = frmAddProfile.txtPassword.Text
                    End With

                    .ShowDialog()
                End With
            Else
                MessageBox.Show(SPI_Msg(msgid.ErrProfileNoSel), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ShowSMTPProfiles()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub lvwSMTPProfiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSMTPProfiles.DoubleClick
        Dim SPI_methodHandle As Int32

        ' If an error occurs at or below this level then an error message
        ' has been posted by the error handler and no further action
        ' should be taken.  Therefore, errors are not logged.
        SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.lvwSMTPProfiles_DoubleClick", -2)

        SMTPProfileEdit()
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub SMTPProfileDelete()
        Dim iRow As Int32
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.SMTPProfileDelete", -2)
            m_UserFunction = FromFunc.frmAlert_DeleteProfile

            If lvwSMTPProfiles.SelectedItems.Count > 0 Then
                m_rowSMTPProfiles = lvwSMTPProfiles.SelectedItems(0).Index
                iRow = m_rowSMTPProfiles
                If DialogResult.Yes = MessageBox.Show(SPI_Msg(msgid.DeleteSMTPProfile) & cSyncDBAccess.Tables.SmtpProfiles(iRow).ProfileId, "DorriLix", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
                    ' m_rowSMTPProfiles is shared with ShowSMTPProfiles and the other handlers, so
                    ' it is restored from iRow just before DeleteProfileRow is called.
                    m_rowSMTPProfiles = iRow
                    If Not DeleteProfileRow() Then
                        MessageBox.Show(SPI_Msg(msgid.ErrDeleteProfileCurr), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            Else
                MessageBox.Show(SPI_Msg(msgid.ErrProfileNoSel), "DorriLix", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            ShowSMTPProfiles()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
    End Sub

    Private Sub ToolbarMgr_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles ToolbarMgr.ToolClick
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.ToolBarMgr_ToolClick", -2)
            ' Keys must match the tool keys set in InitializeComponent. Any unmatched key is
            ' reported through Case Else.
            Select Case e.Tool.Key
                Case "HelpAbout"
                    mnuHelpAbout()

                Case "HelpContents"
                    mnuHelpContents()

                Case "NewSMTPProfile"
                    SMTPProfileAdd()

                Case "DeleteSMTPProfile"
                    SMTPProfileDelete()

                Case "EditSMTPProfile"
                    SMTPProfileEdit()

                Case "NewUser"
                    AlertUsersAdd()

                Case "DeleteUser"
                    AlertUsersDelete()

                Case "EditUser"
                    AlertUsersEdit()

                Case "Exit"
                    Me.Close()

                Case "Refresh"
                    ' Refresh is shared by both menus and bound to F5, so it acts on whichever tab
                    ' is selected.
                    If tabAlertConfig.SelectedIndex = 0 Then
                        ShowAlertData()
                    Else
                        ShowSMTPProfiles()
                    End If

                Case "SendTestMsg"
                    SendTestMsg()

                Case Else
                    SPIMsgManager.cSPI.SPI_ErrClear()
                    SPIMsgManager.cSPI.SPI_DebugNotify(SPI_Msg(msgid.frmAlert_BarClickError) & e.Tool.Key, MsgBoxStyle.Critical, True)


            End Select
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
        End Try
    End Sub

    Private Sub mnuHelpAbout()
        Dim SPI_methodHandle As Int32
        Dim envCalled As String
        Dim frmAbout As FSPIAbout

        ' If an error occurs at or below this level then an error message
        ' has been posted by the error handler and no further action
        ' should be taken.  Therefore, errors are not logged.
        SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.mnuHelpAbout_Click", -2)

        ' This routine uses On Error instead of Try. Resume SPI_Resume makes both the normal and
        ' the error path pop the routine exactly once.
        On Error GoTo SPI_ErrorHandler
        If SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPIMigrate Then
            envCalled = SPIMsgManager.SPI_Msg(msgid.MigratePro)
        Else
            envCalled = SPIMsgManager.SPI_Msg(msgid.frmMainCaption)
        End If

        frmAbout = New FSPIAbout

        frmAbout.DisplayAbout(Me, _
                      cSPI.ProductName, _
                      envCalled, _
                      "1997-" & Year(Now).ToString(), _
                      SPI_ProductVersion() & " (" & FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart & ")", _
                      "", _
                      "", _
                      "")

SPI_Resume:
        cSPI.SPI_RoutinePop(SPI_methodHandle)
        Exit Sub

SPI_ErrorHandler:
        cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, True)

        Resume SPI_Resume
    End Sub

    Public Sub mnuHelpContents()
        Try
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TableOfContents)
        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub lvwAlertUsers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwAlertUsers.KeyDown
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.lvwAlertUsers_KeyDown", -2)

            ' Only the Delete key is acted on; other keys keep their normal list behaviour.
            If e.KeyCode = Keys.Delete Then
                AlertUsersDelete()
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
        End Try
    End Sub

    Private Sub lvwSMTPProfiles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwSMTPProfiles.KeyDown
        Dim SPI_methodHandle As Int32

        Try
            ' If an error occurs at or below this level then an error message
            ' has been posted by the error handler and no further action
            ' should be taken.  Therefore, errors are not logged.
            SPI_methodHandle = SPIMsgManager.cSPI.SPI_RoutinePush("FDorriLix.lvwSMTPProfiles_KeyDown", -2)

            If e.KeyCode = Keys.Delete Then
                SMTPProfileDelete()
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPI_methodHandle)
        End Try
    End Sub

    Private Sub FDorriLix_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            ' Setting Handled stops the default help processing after the topic is shown.
            hlpevent.Handled = True
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
    End Sub

    ''' <summary>
    ''' If the selected tab is neither 0 nor 1, Handled stays False and the request bubbles to the
    ''' form's handler, which opens topic 0.
    ''' </summary>
    Private Sub tabAlertConfig_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles tabAlertConfig.HelpRequested
        Try
            Select Case tabAlertConfig.SelectedIndex
                Case 0
                    Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "38")
                    hlpevent.Handled = True

                Case 1
                    Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "80")
                    hlpevent.Handled = True

            End Select
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
    End Sub

End Class
