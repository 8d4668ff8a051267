<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_AddProfile
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_AddProfile))
        Me.lblProfileName = New System.Windows.Forms.Label()
        Me.lblSMTPServer = New System.Windows.Forms.Label()
        Me.lblSMTPPort = New System.Windows.Forms.Label()
        Me.lblSenderName = New System.Windows.Forms.Label()
        Me.lblSenderAddress = New System.Windows.Forms.Label()
        Me.lblReplyAddress = New System.Windows.Forms.Label()
        Me.btnOK = New Infragistics.Win.Misc.UltraButton()
        Me.btnCancel = New Infragistics.Win.Misc.UltraButton()
        Me.nudSMTPPort = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.txtProfileName = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtSMTPServer = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtSenderName = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtSenderAddress = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtReplyAddress = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUserName = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtPassword = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.grpbxAuth = New System.Windows.Forms.GroupBox()
        Me.txtConfirmPswd = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.lblConfirmPswd = New System.Windows.Forms.Label()
        CType(Me.nudSMTPPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProfileName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSMTPServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSenderName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSenderAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReplyAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpbxAuth.SuspendLayout()
        CType(Me.txtConfirmPswd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblProfileName
        '
        Me.lblProfileName.AccessibleDescription = Nothing
        Me.lblProfileName.AccessibleName = Nothing
        resources.ApplyResources(Me.lblProfileName, "lblProfileName")
        Me.lblProfileName.BackColor = System.Drawing.Color.Transparent
        Me.lblProfileName.Font = Nothing
        Me.lblProfileName.Name = "lblProfileName"
        '
        'lblSMTPServer
        '
        Me.lblSMTPServer.AccessibleDescription = Nothing
        Me.lblSMTPServer.AccessibleName = Nothing
        resources.ApplyResources(Me.lblSMTPServer, "lblSMTPServer")
        Me.lblSMTPServer.BackColor = System.Drawing.Color.Transparent
        Me.lblSMTPServer.Font = Nothing
        Me.lblSMTPServer.Name = "lblSMTPServer"
        '
        'lblSMTPPort
        '
        Me.lblSMTPPort.AccessibleDescription = Nothing
        Me.lblSMTPPort.AccessibleName = Nothing
        resources.ApplyResources(Me.lblSMTPPort, "lblSMTPPort")
        Me.lblSMTPPort.BackColor = System.Drawing.Color.Transparent
        Me.lblSMTPPort.Font = Nothing
        Me.lblSMTPPort.Name = "lblSMTPPort"
        '
        'lblSenderName
        '
        Me.lblSenderName.AccessibleDescription = Nothing
        Me.lblSenderName.AccessibleName = Nothing
        resources.ApplyResources(Me.lblSenderName, "lblSenderName")
        Me.lblSenderName.BackColor = System.Drawing.Color.Transparent
        Me.lblSenderName.Font = Nothing
        Me.lblSenderName.Name = "lblSenderName"
        '
        'lblSenderAddress
        '
        Me.lblSenderAddress.AccessibleDescription = Nothing
        Me.lblSenderAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.lblSenderAddress, "lblSenderAddress")
        Me.lblSenderAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblSenderAddress.Font = Nothing
        Me.lblSenderAddress.Name = "lblSenderAddress"
        '
        'lblReplyAddress
        '
        Me.lblReplyAddress.AccessibleDescription = Nothing
        Me.lblReplyAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.lblReplyAddress, "lblReplyAddress")
        Me.lblReplyAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblReplyAddress.Font = Nothing
        Me.lblReplyAddress.Name = "lblReplyAddress"
        '
        'btnOK
        '
        Me.btnOK.AccessibleDescription = Nothing
        Me.btnOK.AccessibleName = Nothing
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackgroundImage = Nothing
        Me.btnOK.Font = Nothing
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleDescription = Nothing
        Me.btnCancel.AccessibleName = Nothing
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackgroundImage = Nothing
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = Nothing
        Me.btnCancel.Name = "btnCancel"
        '
        'nudSMTPPort
        '
        Me.nudSMTPPort.AccessibleDescription = Nothing
        Me.nudSMTPPort.AccessibleName = Nothing
        resources.ApplyResources(Me.nudSMTPPort, "nudSMTPPort")
        Me.nudSMTPPort.BackgroundImage = Nothing
        Me.nudSMTPPort.Font = Nothing
        Me.nudSMTPPort.MaskInput = "{LOC}nn,nnn,nnn"
        Me.nudSMTPPort.MaxValue = CType(65000, Object)
        Me.nudSMTPPort.MinValue = CType(1, Object)
        Me.nudSMTPPort.Name = "nudSMTPPort"
        Me.nudSMTPPort.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudSMTPPort.SpinButtonDisplayStyle = CType(2, Infragistics.Win.ButtonDisplayStyle)
        Me.nudSMTPPort.Value = CType(25, Object)
        '
        'txtProfileName
        '
        Me.txtProfileName.AccessibleDescription = Nothing
        Me.txtProfileName.AccessibleName = Nothing
        resources.ApplyResources(Me.txtProfileName, "txtProfileName")
        Me.txtProfileName.BackgroundImage = Nothing
        Me.txtProfileName.Font = Nothing
        Me.txtProfileName.Name = "txtProfileName"
        '
        'txtSMTPServer
        '
        Me.txtSMTPServer.AccessibleDescription = Nothing
        Me.txtSMTPServer.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSMTPServer, "txtSMTPServer")
        Me.txtSMTPServer.BackgroundImage = Nothing
        Me.txtSMTPServer.Font = Nothing
        Me.txtSMTPServer.Name = "txtSMTPServer"
        '
        'txtSenderName
        '
        Me.txtSenderName.AccessibleDescription = Nothing
        Me.txtSenderName.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSenderName, "txtSenderName")
        Me.txtSenderName.BackgroundImage = Nothing
        Me.txtSenderName.Font = Nothing
        Me.txtSenderName.Name = "txtSenderName"
        '
        'txtSenderAddress
        '
        Me.txtSenderAddress.AccessibleDescription = Nothing
        Me.txtSenderAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSenderAddress, "txtSenderAddress")
        Me.txtSenderAddress.BackgroundImage = Nothing
        Me.txtSenderAddress.Font = Nothing
        Me.txtSenderAddress.Name = "txtSenderAddress"
        '
        'txtReplyAddress
        '
        Me.txtReplyAddress.AccessibleDescription = Nothing
        Me.txtReplyAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.txtReplyAddress, "txtReplyAddress")
        Me.txtReplyAddress.BackgroundImage = Nothing
        Me.txtReplyAddress.Font = Nothing
        Me.txtReplyAddress.Name = "txtReplyAddress"
        '
        'lblUserName
        '
        Me.lblUserName.AccessibleDescription = Nothing
        Me.lblUserName.AccessibleName = Nothing
        resources.ApplyResources(Me.lblUserName, "lblUserName")
        Me.lblUserName.BackColor = System.Drawing.Color.Transparent
        Me.lblUserName.Font = Nothing
        Me.lblUserName.Name = "lblUserName"
        '
        'lblPassword
        '
        Me.lblPassword.AccessibleDescription = Nothing
        Me.lblPassword.AccessibleName = Nothing
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblPassword.Font = Nothing
        Me.lblPassword.Name = "lblPassword"
        '
        'txtUserName
        '
        Me.txtUserName.AccessibleDescription = Nothing
        Me.txtUserName.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUserName, "txtUserName")
        Me.txtUserName.BackgroundImage = Nothing
        Me.txtUserName.Font = Nothing
        Me.txtUserName.Name = "txtUserName"
        '
        'txtPassword
        '
        Me.txtPassword.AccessibleDescription = Nothing
        Me.txtPassword.AccessibleName = Nothing
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.BackgroundImage = Nothing
        Me.txtPassword.Font = Nothing
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'grpbxAuth
        '
        Me.grpbxAuth.AccessibleDescription = Nothing
        Me.grpbxAuth.AccessibleName = Nothing
        resources.ApplyResources(Me.grpbxAuth, "grpbxAuth")
        Me.grpbxAuth.BackgroundImage = Nothing
        Me.grpbxAuth.Controls.Add(Me.txtConfirmPswd)
        Me.grpbxAuth.Controls.Add(Me.lblConfirmPswd)
        Me.grpbxAuth.Controls.Add(Me.txtUserName)
        Me.grpbxAuth.Controls.Add(Me.txtPassword)
        Me.grpbxAuth.Controls.Add(Me.lblPassword)
        Me.grpbxAuth.Controls.Add(Me.lblUserName)
        Me.grpbxAuth.Font = Nothing
        Me.grpbxAuth.Name = "grpbxAuth"
        Me.grpbxAuth.TabStop = False
        '
        'txtConfirmPswd
        '
        Me.txtConfirmPswd.AccessibleDescription = Nothing
        Me.txtConfirmPswd.AccessibleName = Nothing
        resources.ApplyResources(Me.txtConfirmPswd, "txtConfirmPswd")
        Me.txtConfirmPswd.BackgroundImage = Nothing
        Me.txtConfirmPswd.Font = Nothing
        Me.txtConfirmPswd.Name = "txtConfirmPswd"
        Me.txtConfirmPswd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'lblConfirmPswd
        '
        Me.lblConfirmPswd.AccessibleDescription = Nothing
        Me.lblConfirmPswd.AccessibleName = Nothing
        resources.ApplyResources(Me.lblConfirmPswd, "lblConfirmPswd")
        Me.lblConfirmPswd.BackColor = System.Drawing.Color.Transparent
        Me.lblConfirmPswd.Font = Nothing
        Me.lblConfirmPswd.Name = "lblConfirmPswd"
        '
        'F_AddProfile
        '
        Me.AcceptButton = Me.btnOK
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        Me.AllowDrop = True
        resources.ApplyResources(Me, "$this")
        Me.BackgroundImage = Nothing
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.grpbxAuth)
        Me.Controls.Add(Me.txtReplyAddress)
        Me.Controls.Add(Me.txtSenderAddress)
        Me.Controls.Add(Me.txtSenderName)
        Me.Controls.Add(Me.txtSMTPServer)
        Me.Controls.Add(Me.txtProfileName)
        Me.Controls.Add(Me.nudSMTPPort)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblReplyAddress)
        Me.Controls.Add(Me.lblSenderAddress)
        Me.Controls.Add(Me.lblSenderName)
        Me.Controls.Add(Me.lblSMTPPort)
        Me.Controls.Add(Me.lblSMTPServer)
        Me.Controls.Add(Me.lblProfileName)
        Me.Font = Nothing
        Me.Icon = Nothing
        Me.Name = "F_AddProfile"
        CType(Me.nudSMTPPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProfileName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSMTPServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSenderName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSenderAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReplyAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpbxAuth.ResumeLayout(False)
        Me.grpbxAuth.PerformLayout()
        CType(Me.txtConfirmPswd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblProfileName As System.Windows.Forms.Label
    Friend WithEvents lblSMTPServer As System.Windows.Forms.Label
    Friend WithEvents lblSMTPPort As System.Windows.Forms.Label
    Friend WithEvents lblSenderName As System.Windows.Forms.Label
    Friend WithEvents lblSenderAddress As System.Windows.Forms.Label
    Friend WithEvents lblReplyAddress As System.Windows.Forms.Label
    Friend WithEvents btnOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents nudSMTPPort As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents txtProfileName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtSMTPServer As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtSenderName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtSenderAddress As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtUserName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtPassword As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents grpbxAuth As System.Windows.Forms.GroupBox
    Friend WithEvents lblConfirmPswd As System.Windows.Forms.Label
    Friend WithEvents txtConfirmPswd As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtReplyAddress As Infragistics.Win.UltraWinEditors.UltraTextEditor
End Class
