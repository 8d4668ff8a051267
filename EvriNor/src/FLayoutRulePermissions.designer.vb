Partial Class FLayoutRulePermissions
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents lblRuleOptionInstux As System.Windows.Forms.Label
    Public WithEvents frameSecurity As System.Windows.Forms.GroupBox
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkExistingFolders As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkSetSecurityNoFileCopy As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkNetwareTrustees As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkPreserveOnReplace As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkOwnership As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkAuditing As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents grpMMSecurity As System.Windows.Forms.GroupBox
    Friend WithEvents lblMMSecurity As System.Windows.Forms.Label
    Friend WithEvents comboSecurSource As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents chkPermissions As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRulePermissions))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.frameSecurity = New System.Windows.Forms.GroupBox
        Me.chkPermissions = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkAuditing = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkOwnership = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkPreserveOnReplace = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblRuleOptionInstux = New System.Windows.Forms.Label
        Me.chkExistingFolders = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkSetSecurityNoFileCopy = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkNetwareTrustees = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.grpMMSecurity = New System.Windows.Forms.GroupBox
        Me.comboSecurSource = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.lblMMSecurity = New System.Windows.Forms.Label
        Me.frameSecurity.SuspendLayout()
        CType(Me.chkPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAuditing, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkOwnership, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkPreserveOnReplace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExistingFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSetSecurityNoFileCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkNetwareTrustees, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMMSecurity.SuspendLayout()
        CType(Me.comboSecurSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frameSecurity
        '
        resources.ApplyResources(Me.frameSecurity, "frameSecurity")
        Me.frameSecurity.BackColor = System.Drawing.Color.Transparent
        Me.frameSecurity.Controls.Add(Me.chkPermissions)
        Me.frameSecurity.Controls.Add(Me.chkAuditing)
        Me.frameSecurity.Controls.Add(Me.chkOwnership)
        Me.frameSecurity.Controls.Add(Me.chkPreserveOnReplace)
        Me.frameSecurity.Controls.Add(Me.lblRuleOptionInstux)
        Me.frameSecurity.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameSecurity.Name = "frameSecurity"
        Me.frameSecurity.TabStop = False
        '
        'chkPermissions
        '
        Me.chkPermissions.BackColor = System.Drawing.Color.Transparent
        Me.chkPermissions.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkPermissions, "chkPermissions")
        Me.chkPermissions.Name = "chkPermissions"
        Me.chkPermissions.UseMnemonics = True
        '
        'chkAuditing
        '
        Me.chkAuditing.BackColor = System.Drawing.Color.Transparent
        Me.chkAuditing.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkAuditing, "chkAuditing")
        Me.chkAuditing.Name = "chkAuditing"
        Me.chkAuditing.UseMnemonics = True
        '
        'chkOwnership
        '
        resources.ApplyResources(Me.chkOwnership, "chkOwnership")
        Me.chkOwnership.BackColor = System.Drawing.Color.Transparent
        Me.chkOwnership.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkOwnership.Name = "chkOwnership"
        Me.chkOwnership.UseMnemonics = True
        '
        'chkPreserveOnReplace
        '
        resources.ApplyResources(Me.chkPreserveOnReplace, "chkPreserveOnReplace")
        Me.chkPreserveOnReplace.BackColor = System.Drawing.Color.Transparent
        Me.chkPreserveOnReplace.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkPreserveOnReplace.Name = "chkPreserveOnReplace"
        Me.chkPreserveOnReplace.UseMnemonics = True
        '
        'lblRuleOptionInstux
        '
        resources.ApplyResources(Me.lblRuleOptionInstux, "lblRuleOptionInstux")
        Me.lblRuleOptionInstux.BackColor = System.Drawing.Color.Transparent
        Me.lblRuleOptionInstux.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRuleOptionInstux.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRuleOptionInstux.Name = "lblRuleOptionInstux"
        '
        'chkExistingFolders
        '
        resources.ApplyResources(Me.chkExistingFolders, "chkExistingFolders")
        Me.chkExistingFolders.BackColor = System.Drawing.Color.Transparent
        Me.chkExistingFolders.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkExistingFolders.Name = "chkExistingFolders"
        Me.chkExistingFolders.UseMnemonics = True
        '
        'chkSetSecurityNoFileCopy
        '
        resources.ApplyResources(Me.chkSetSecurityNoFileCopy, "chkSetSecurityNoFileCopy")
        Me.chkSetSecurityNoFileCopy.BackColor = System.Drawing.Color.Transparent
        Me.chkSetSecurityNoFileCopy.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkSetSecurityNoFileCopy.Name = "chkSetSecurityNoFileCopy"
        Me.chkSetSecurityNoFileCopy.UseMnemonics = True
        '
        'chkNetwareTrustees
        '
        resources.ApplyResources(Me.chkNetwareTrustees, "chkNetwareTrustees")
        Me.chkNetwareTrustees.BackColor = System.Drawing.Color.Transparent
        Me.chkNetwareTrustees.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkNetwareTrustees.Name = "chkNetwareTrustees"
        Me.chkNetwareTrustees.UseMnemonics = True
        '
        'grpMMSecurity
        '
        resources.ApplyResources(Me.grpMMSecurity, "grpMMSecurity")
        Me.grpMMSecurity.Controls.Add(Me.comboSecurSource)
        Me.grpMMSecurity.Controls.Add(Me.lblMMSecurity)
        Me.grpMMSecurity.Name = "grpMMSecurity"
        Me.grpMMSecurity.TabStop = False
        '
        'comboSecurSource
        '
        Me.comboSecurSource.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        resources.ApplyResources(Me.comboSecurSource, "comboSecurSource")
        Me.comboSecurSource.Name = "comboSecurSource"
        '
        'lblMMSecurity
        '
        resources.ApplyResources(Me.lblMMSecurity, "lblMMSecurity")
        Me.lblMMSecurity.Name = "lblMMSecurity"
        '
        'FLayoutRulePermissions
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.grpMMSecurity)
        Me.Controls.Add(Me.chkNetwareTrustees)
        Me.Controls.Add(Me.chkSetSecurityNoFileCopy)
        Me.Controls.Add(Me.chkExistingFolders)
        Me.Controls.Add(Me.frameSecurity)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FLayoutRulePermissions"
        Me.frameSecurity.ResumeLayout(False)
        CType(Me.chkPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAuditing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkOwnership, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkPreserveOnReplace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExistingFolders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSetSecurityNoFileCopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkNetwareTrustees, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMMSecurity.ResumeLayout(False)
        Me.grpMMSecurity.PerformLayout()
        CType(Me.comboSecurSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
