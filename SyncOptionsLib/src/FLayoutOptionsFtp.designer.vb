<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutOptionsFtp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents lblProfileName As System.Windows.Forms.Label
    Public WithEvents FTPLine2 As System.Windows.Forms.Label
    Public WithEvents FTPLine1 As System.Windows.Forms.Label
    Public WithEvents lblFTPProfile As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents comboFTPProfile As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents txtProfileName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Public WithEvents lblConnectionType As System.Windows.Forms.Label
    Private WithEvents gbFTPSettings As System.Windows.Forms.GroupBox
    Private WithEvents lblFTPPort As System.Windows.Forms.Label
    Friend WithEvents comboFTPConnectionType As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private WithEvents gbProxySettings As System.Windows.Forms.GroupBox
    Private WithEvents lblProxyPassword As System.Windows.Forms.Label
    Private WithEvents lblProxyLoginName As System.Windows.Forms.Label
    Private WithEvents lblProxyType As System.Windows.Forms.Label
    Private WithEvents lblProxyPort As System.Windows.Forms.Label
    Private WithEvents lblProxyHost As System.Windows.Forms.Label
    Private WithEvents lblAllowedSuites As System.Windows.Forms.Label
    Private WithEvents ckbSSL30 As System.Windows.Forms.CheckBox
    Private WithEvents ckbTLS10 As System.Windows.Forms.CheckBox
    Private WithEvents lblAllowedProtocols As System.Windows.Forms.Label
    Friend WithEvents nudFTPPort As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents nudProxyPort As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents comboProxyType As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboAllowedCipherSuites As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents txtProxyPassword As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtProxyLoginName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtProxyHostName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ckbUseClearCommandChannel As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboSecurity As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private WithEvents lblSecurity As System.Windows.Forms.Label
    Friend WithEvents txtProxyBypass As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private WithEvents lblProxyBypass As System.Windows.Forms.Label
    Friend WithEvents ckbUsePassive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents cmdFTPRemove As Infragistics.Win.Misc.UltraButton
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutOptionsFtp))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblProfileName = New System.Windows.Forms.Label
        Me.FTPLine2 = New System.Windows.Forms.Label
        Me.FTPLine1 = New System.Windows.Forms.Label
        Me.lblFTPProfile = New System.Windows.Forms.Label
        Me.comboFTPProfile = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.cmdFTPRemove = New Infragistics.Win.Misc.UltraButton
        Me.txtProfileName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lblConnectionType = New System.Windows.Forms.Label
        Me.gbFTPSettings = New System.Windows.Forms.GroupBox
        Me.ckbUseClearCommandChannel = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ckbUsePassive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ckbSSL30 = New System.Windows.Forms.CheckBox
        Me.comboAllowedCipherSuites = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.ckbTLS10 = New System.Windows.Forms.CheckBox
        Me.comboSecurity = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.lblAllowedProtocols = New System.Windows.Forms.Label
        Me.lblAllowedSuites = New System.Windows.Forms.Label
        Me.lblSecurity = New System.Windows.Forms.Label
        Me.nudFTPPort = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.lblFTPPort = New System.Windows.Forms.Label
        Me.comboFTPConnectionType = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.gbProxySettings = New System.Windows.Forms.GroupBox
        Me.txtProxyBypass = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lblProxyBypass = New System.Windows.Forms.Label
        Me.txtProxyPassword = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtProxyLoginName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtProxyHostName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.comboProxyType = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.nudProxyPort = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.lblProxyPassword = New System.Windows.Forms.Label
        Me.lblProxyLoginName = New System.Windows.Forms.Label
        Me.lblProxyType = New System.Windows.Forms.Label
        Me.lblProxyPort = New System.Windows.Forms.Label
        Me.lblProxyHost = New System.Windows.Forms.Label
        CType(Me.comboFTPProfile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProfileName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFTPSettings.SuspendLayout()
        CType(Me.comboAllowedCipherSuites, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboSecurity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudFTPPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboFTPConnectionType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbProxySettings.SuspendLayout()
        CType(Me.txtProxyBypass, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProxyPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProxyLoginName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProxyHostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboProxyType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudProxyPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblProfileName
        '
        resources.ApplyResources(Me.lblProfileName, "lblProfileName")
        Me.lblProfileName.BackColor = System.Drawing.Color.Transparent
        Me.lblProfileName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProfileName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProfileName.Name = "lblProfileName"
        '
        'FTPLine2
        '
        resources.ApplyResources(Me.FTPLine2, "FTPLine2")
        Me.FTPLine2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.FTPLine2.Name = "FTPLine2"
        '
        'FTPLine1
        '
        resources.ApplyResources(Me.FTPLine1, "FTPLine1")
        Me.FTPLine1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.FTPLine1.Name = "FTPLine1"
        '
        'lblFTPProfile
        '
        resources.ApplyResources(Me.lblFTPProfile, "lblFTPProfile")
        Me.lblFTPProfile.BackColor = System.Drawing.Color.Transparent
        Me.lblFTPProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFTPProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFTPProfile.Name = "lblFTPProfile"
        '
        'comboFTPProfile
        '
        resources.ApplyResources(Me.comboFTPProfile, "comboFTPProfile")
        Me.comboFTPProfile.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboFTPProfile.Name = "comboFTPProfile"
        '
        'cmdFTPRemove
        '
        resources.ApplyResources(Me.cmdFTPRemove, "cmdFTPRemove")
        Me.cmdFTPRemove.Name = "cmdFTPRemove"
        '
        'txtProfileName
        '
        resources.ApplyResources(Me.txtProfileName, "txtProfileName")
        Me.txtProfileName.Name = "txtProfileName"
        '
        'lblConnectionType
        '
        resources.ApplyResources(Me.lblConnectionType, "lblConnectionType")
        Me.lblConnectionType.BackColor = System.Drawing.Color.Transparent
        Me.lblConnectionType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblConnectionType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblConnectionType.Name = "lblConnectionType"
        '
        'gbFTPSettings
        '
        resources.ApplyResources(Me.gbFTPSettings, "gbFTPSettings")
        Me.gbFTPSettings.Controls.Add(Me.ckbUseClearCommandChannel)
        Me.gbFTPSettings.Controls.Add(Me.ckbUsePassive)
        Me.gbFTPSettings.Controls.Add(Me.ckbSSL30)
        Me.gbFTPSettings.Controls.Add(Me.comboAllowedCipherSuites)
        Me.gbFTPSettings.Controls.Add(Me.ckbTLS10)
        Me.gbFTPSettings.Controls.Add(Me.comboSecurity)
        Me.gbFTPSettings.Controls.Add(Me.lblAllowedProtocols)
        Me.gbFTPSettings.Controls.Add(Me.lblAllowedSuites)
        Me.gbFTPSettings.Controls.Add(Me.lblSecurity)
        Me.gbFTPSettings.Controls.Add(Me.nudFTPPort)
        Me.gbFTPSettings.Controls.Add(Me.lblFTPPort)
        Me.gbFTPSettings.Name = "gbFTPSettings"
        Me.gbFTPSettings.TabStop = False
        '
        'ckbUseClearCommandChannel
        '
        resources.ApplyResources(Me.ckbUseClearCommandChannel, "ckbUseClearCommandChannel")
        Me.ckbUseClearCommandChannel.Name = "ckbUseClearCommandChannel"
        '
        'ckbUsePassive
        '
        resources.ApplyResources(Me.ckbUsePassive, "ckbUsePassive")
        Me.ckbUsePassive.Name = "ckbUsePassive"
        '
        'ckbSSL30
        '
        resources.ApplyResources(Me.ckbSSL30, "ckbSSL30")
        Me.ckbSSL30.Checked = True
        Me.ckbSSL30.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbSSL30.Name = "ckbSSL30"
        '
        'comboAllowedCipherSuites
        '
        resources.ApplyResources(Me.comboAllowedCipherSuites, "comboAllowedCipherSuites")
        Me.comboAllowedCipherSuites.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboAllowedCipherSuites.Name = "comboAllowedCipherSuites"
        '
        'ckbTLS10
        '
        resources.ApplyResources(Me.ckbTLS10, "ckbTLS10")
        Me.ckbTLS10.Checked = True
        Me.ckbTLS10.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbTLS10.Name = "ckbTLS10"
        '
        'comboSecurity
        '
        resources.ApplyResources(Me.comboSecurity, "comboSecurity")
        Me.comboSecurity.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboSecurity.Name = "comboSecurity"
        '
        'lblAllowedProtocols
        '
        resources.ApplyResources(Me.lblAllowedProtocols, "lblAllowedProtocols")
        Me.lblAllowedProtocols.Name = "lblAllowedProtocols"
        '
        'lblAllowedSuites
        '
        resources.ApplyResources(Me.lblAllowedSuites, "lblAllowedSuites")
        Me.lblAllowedSuites.Name = "lblAllowedSuites"
        '
        'lblSecurity
        '
        resources.ApplyResources(Me.lblSecurity, "lblSecurity")
        Me.lblSecurity.Name = "lblSecurity"
        '
        'nudFTPPort
        '
        resources.ApplyResources(Me.nudFTPPort, "nudFTPPort")
        Me.nudFTPPort.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudFTPPort.MaskInput = "nnnnn"
        Me.nudFTPPort.MaxValue = 65535
        Me.nudFTPPort.MinValue = 1
        Me.nudFTPPort.Name = "nudFTPPort"
        Me.nudFTPPort.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        '
        'lblFTPPort
        '
        resources.ApplyResources(Me.lblFTPPort, "lblFTPPort")
        Me.lblFTPPort.Name = "lblFTPPort"
        '
        'comboFTPConnectionType
        '
        resources.ApplyResources(Me.comboFTPConnectionType, "comboFTPConnectionType")
        Me.comboFTPConnectionType.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboFTPConnectionType.Name = "comboFTPConnectionType"
        '
        'gbProxySettings
        '
        resources.ApplyResources(Me.gbProxySettings, "gbProxySettings")
        Me.gbProxySettings.Controls.Add(Me.txtProxyBypass)
        Me.gbProxySettings.Controls.Add(Me.lblProxyBypass)
        Me.gbProxySettings.Controls.Add(Me.txtProxyPassword)
        Me.gbProxySettings.Controls.Add(Me.txtProxyLoginName)
        Me.gbProxySettings.Controls.Add(Me.txtProxyHostName)
        Me.gbProxySettings.Controls.Add(Me.comboProxyType)
        Me.gbProxySettings.Controls.Add(Me.nudProxyPort)
        Me.gbProxySettings.Controls.Add(Me.lblProxyPassword)
        Me.gbProxySettings.Controls.Add(Me.lblProxyLoginName)
        Me.gbProxySettings.Controls.Add(Me.lblProxyType)
        Me.gbProxySettings.Controls.Add(Me.lblProxyPort)
        Me.gbProxySettings.Controls.Add(Me.lblProxyHost)
        Me.gbProxySettings.Name = "gbProxySettings"
        Me.gbProxySettings.TabStop = False
        '
        'txtProxyBypass
        '
        resources.ApplyResources(Me.txtProxyBypass, "txtProxyBypass")
        Me.txtProxyBypass.Name = "txtProxyBypass"
        '
        'lblProxyBypass
        '
        resources.ApplyResources(Me.lblProxyBypass, "lblProxyBypass")
        Me.lblProxyBypass.Name = "lblProxyBypass"
        '
        'txtProxyPassword
        '
        resources.ApplyResources(Me.txtProxyPassword, "txtProxyPassword")
        Me.txtProxyPassword.Name = "txtProxyPassword"
        Me.txtProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'txtProxyLoginName
        '
        resources.ApplyResources(Me.txtProxyLoginName, "txtProxyLoginName")
        Me.txtProxyLoginName.Name = "txtProxyLoginName"
        '
        'txtProxyHostName
        '
        resources.ApplyResources(Me.txtProxyHostName, "txtProxyHostName")
        Me.txtProxyHostName.Name = "txtProxyHostName"
        '
        'comboProxyType
        '
        resources.ApplyResources(Me.comboProxyType, "comboProxyType")
        Me.comboProxyType.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboProxyType.Name = "comboProxyType"
        '
        'nudProxyPort
        '
        resources.ApplyResources(Me.nudProxyPort, "nudProxyPort")
        Me.nudProxyPort.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudProxyPort.MaskInput = "nnnnn"
        Me.nudProxyPort.MaxValue = 65535
        Me.nudProxyPort.MinValue = 1
        Me.nudProxyPort.Name = "nudProxyPort"
        Me.nudProxyPort.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        '
        'lblProxyPassword
        '
        resources.ApplyResources(Me.lblProxyPassword, "lblProxyPassword")
        Me.lblProxyPassword.Name = "lblProxyPassword"
        '
        'lblProxyLoginName
        '
        resources.ApplyResources(Me.lblProxyLoginName, "lblProxyLoginName")
        Me.lblProxyLoginName.Name = "lblProxyLoginName"
        '
        'lblProxyType
        '
        resources.ApplyResources(Me.lblProxyType, "lblProxyType")
        Me.lblProxyType.Name = "lblProxyType"
        '
        'lblProxyPort
        '
        resources.ApplyResources(Me.lblProxyPort, "lblProxyPort")
        Me.lblProxyPort.Name = "lblProxyPort"
        '
        'lblProxyHost
        '
        resources.ApplyResources(Me.lblProxyHost, "lblProxyHost")
        Me.lblProxyHost.Name = "lblProxyHost"
        '
        'FLayoutOptionsFtp
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.gbProxySettings)
        Me.Controls.Add(Me.comboFTPConnectionType)
        Me.Controls.Add(Me.gbFTPSettings)
        Me.Controls.Add(Me.lblConnectionType)
        Me.Controls.Add(Me.txtProfileName)
        Me.Controls.Add(Me.comboFTPProfile)
        Me.Controls.Add(Me.cmdFTPRemove)
        Me.Controls.Add(Me.lblProfileName)
        Me.Controls.Add(Me.FTPLine2)
        Me.Controls.Add(Me.FTPLine1)
        Me.Controls.Add(Me.lblFTPProfile)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FLayoutOptionsFtp"
        CType(Me.comboFTPProfile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProfileName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFTPSettings.ResumeLayout(False)
        Me.gbFTPSettings.PerformLayout()
        CType(Me.comboAllowedCipherSuites, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboSecurity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudFTPPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboFTPConnectionType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbProxySettings.ResumeLayout(False)
        Me.gbProxySettings.PerformLayout()
        CType(Me.txtProxyBypass, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProxyPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProxyLoginName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProxyHostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboProxyType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudProxyPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
