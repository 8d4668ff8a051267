<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutMigrateUsers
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
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents lblMigrateUsersDescription As System.Windows.Forms.Label
	Friend WithEvents frameUserConflictResolution As System.Windows.Forms.GroupBox
	Friend WithEvents lblUserConflictDescription As System.Windows.Forms.Label
	Friend WithEvents lblPassword As System.Windows.Forms.Label
	Friend WithEvents chkCopyLocalUsers As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkSetPassword As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents txtPassword As Infragistics.Win.UltraWinEditors.UltraTextEditor
	Friend WithEvents txtUserPrefix As Infragistics.Win.UltraWinEditors.UltraTextEditor
	Friend WithEvents txtUserSuffix As Infragistics.Win.UltraWinEditors.UltraTextEditor
	Friend WithEvents optsUserConflictResolution As Infragistics.Win.UltraWinEditors.UltraOptionSet
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutMigrateUsers))
		Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblMigrateUsersDescription = New System.Windows.Forms.Label
		Me.frameUserConflictResolution = New System.Windows.Forms.GroupBox
		Me.txtUserSuffix = New Infragistics.Win.UltraWinEditors.UltraTextEditor
		Me.txtUserPrefix = New Infragistics.Win.UltraWinEditors.UltraTextEditor
		Me.optsUserConflictResolution = New Infragistics.Win.UltraWinEditors.UltraOptionSet
		Me.lblUserConflictDescription = New System.Windows.Forms.Label
		Me.lblPassword = New System.Windows.Forms.Label
		Me.chkCopyLocalUsers = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
		Me.chkSetPassword = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
		Me.txtPassword = New Infragistics.Win.UltraWinEditors.UltraTextEditor
		Me.frameUserConflictResolution.SuspendLayout()
		CType(Me.txtUserSuffix, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtUserPrefix, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.optsUserConflictResolution, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.chkCopyLocalUsers, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.chkSetPassword, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'lblMigrateUsersDescription
		'
		resources.ApplyResources(Me.lblMigrateUsersDescription, "lblMigrateUsersDescription")
		Me.lblMigrateUsersDescription.Name = "lblMigrateUsersDescription"
		'
		'frameUserConflictResolution
		'
		resources.ApplyResources(Me.frameUserConflictResolution, "frameUserConflictResolution")
		Me.frameUserConflictResolution.Controls.Add(Me.txtUserSuffix)
		Me.frameUserConflictResolution.Controls.Add(Me.txtUserPrefix)
		Me.frameUserConflictResolution.Controls.Add(Me.optsUserConflictResolution)
		Me.frameUserConflictResolution.Controls.Add(Me.lblUserConflictDescription)
		Me.frameUserConflictResolution.Name = "frameUserConflictResolution"
		Me.frameUserConflictResolution.TabStop = False
		'
		'txtUserSuffix
		'
		resources.ApplyResources(Me.txtUserSuffix, "txtUserSuffix")
		Me.txtUserSuffix.Name = "txtUserSuffix"
		'
		'txtUserPrefix
		'
		resources.ApplyResources(Me.txtUserPrefix, "txtUserPrefix")
		Me.txtUserPrefix.Name = "txtUserPrefix"
		'
		'optsUserConflictResolution
		'
		resources.ApplyResources(Me.optsUserConflictResolution, "optsUserConflictResolution")
		Me.optsUserConflictResolution.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		ValueListItem1.DataValue = 0
		resources.ApplyResources(ValueListItem1, "ValueListItem1")
		ValueListItem1.ForceApplyResources = ""
		ValueListItem2.DataValue = 1
		resources.ApplyResources(ValueListItem2, "ValueListItem2")
		ValueListItem2.ForceApplyResources = ""
		ValueListItem3.DataValue = 2
		resources.ApplyResources(ValueListItem3, "ValueListItem3")
		ValueListItem3.ForceApplyResources = ""
		Me.optsUserConflictResolution.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3})
		Me.optsUserConflictResolution.ItemSpacingVertical = 8
		Me.optsUserConflictResolution.MaxColumnWidth = 2000
		Me.optsUserConflictResolution.Name = "optsUserConflictResolution"
		Me.optsUserConflictResolution.TextIndentation = 4
		Me.optsUserConflictResolution.UseMnemonics = True
		'
		'lblUserConflictDescription
		'
		resources.ApplyResources(Me.lblUserConflictDescription, "lblUserConflictDescription")
		Me.lblUserConflictDescription.Name = "lblUserConflictDescription"
		'
		'lblPassword
		'
		resources.ApplyResources(Me.lblPassword, "lblPassword")
		Me.lblPassword.Name = "lblPassword"
		'
		'chkCopyLocalUsers
		'
		Me.chkCopyLocalUsers.BackColor = System.Drawing.Color.Transparent
		Me.chkCopyLocalUsers.BackColorInternal = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.chkCopyLocalUsers, "chkCopyLocalUsers")
		Me.chkCopyLocalUsers.Name = "chkCopyLocalUsers"
		Me.chkCopyLocalUsers.UseMnemonics = True
		'
		'chkSetPassword
		'
		Me.chkSetPassword.BackColor = System.Drawing.Color.Transparent
		Me.chkSetPassword.BackColorInternal = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.chkSetPassword, "chkSetPassword")
		Me.chkSetPassword.Name = "chkSetPassword"
		Me.chkSetPassword.UseMnemonics = True
		'
		'txtPassword
		'
		resources.ApplyResources(Me.txtPassword, "txtPassword")
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = "*"c
		'
		'FLayoutMigrateUsers
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.txtPassword)
		Me.Controls.Add(Me.lblPassword)
		Me.Controls.Add(Me.chkCopyLocalUsers)
		Me.Controls.Add(Me.chkSetPassword)
		Me.Controls.Add(Me.frameUserConflictResolution)
		Me.Controls.Add(Me.lblMigrateUsersDescription)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Name = "FLayoutMigrateUsers"
		Me.frameUserConflictResolution.ResumeLayout(False)
		Me.frameUserConflictResolution.PerformLayout()
		CType(Me.txtUserSuffix, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtUserPrefix, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.optsUserConflictResolution, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.chkCopyLocalUsers, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.chkSetPassword, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
