<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_AddUser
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_AddUser))
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblEmailAddr = New System.Windows.Forms.Label
        Me.lblProfile = New System.Windows.Forms.Label
        Me.btnOK = New Infragistics.Win.Misc.UltraButton
        Me.btnCancel = New Infragistics.Win.Misc.UltraButton
        Me.txtUserName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtEmailAddr = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmbProfile = New System.Windows.Forms.ComboBox
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEmailAddr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblUserName
        '
        Me.lblUserName.AccessibleDescription = Nothing
        Me.lblUserName.AccessibleName = Nothing
        resources.ApplyResources(Me.lblUserName, "lblUserName")
        Me.lblUserName.Font = Nothing
        Me.lblUserName.Name = "lblUserName"
        '
        'lblEmailAddr
        '
        Me.lblEmailAddr.AccessibleDescription = Nothing
        Me.lblEmailAddr.AccessibleName = Nothing
        resources.ApplyResources(Me.lblEmailAddr, "lblEmailAddr")
        Me.lblEmailAddr.Font = Nothing
        Me.lblEmailAddr.Name = "lblEmailAddr"
        '
        'lblProfile
        '
        Me.lblProfile.AccessibleDescription = Nothing
        Me.lblProfile.AccessibleName = Nothing
        resources.ApplyResources(Me.lblProfile, "lblProfile")
        Me.lblProfile.Font = Nothing
        Me.lblProfile.Name = "lblProfile"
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
        'txtUserName
        '
        Me.txtUserName.AccessibleDescription = Nothing
        Me.txtUserName.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUserName, "txtUserName")
        Me.txtUserName.BackgroundImage = Nothing
        Me.txtUserName.Font = Nothing
        Me.txtUserName.Name = "txtUserName"
        '
        'txtEmailAddr
        '
        Me.txtEmailAddr.AccessibleDescription = Nothing
        Me.txtEmailAddr.AccessibleName = Nothing
        resources.ApplyResources(Me.txtEmailAddr, "txtEmailAddr")
        Me.txtEmailAddr.BackgroundImage = Nothing
        Me.txtEmailAddr.Font = Nothing
        Me.txtEmailAddr.Name = "txtEmailAddr"
        '
        'cmbProfile
        '
        Me.cmbProfile.AccessibleDescription = Nothing
        Me.cmbProfile.AccessibleName = Nothing
        resources.ApplyResources(Me.cmbProfile, "cmbProfile")
        Me.cmbProfile.BackgroundImage = Nothing
        Me.cmbProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProfile.Font = Nothing
        Me.cmbProfile.Name = "cmbProfile"
        '
        'F_AddUser
        '
        Me.AcceptButton = Me.btnOK
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackgroundImage = Nothing
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.cmbProfile)
        Me.Controls.Add(Me.txtEmailAddr)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblProfile)
        Me.Controls.Add(Me.lblEmailAddr)
        Me.Controls.Add(Me.lblUserName)
        Me.Font = Nothing
        Me.Icon = Nothing
        Me.Name = "F_AddUser"
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEmailAddr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblEmailAddr As System.Windows.Forms.Label
    Friend WithEvents lblProfile As System.Windows.Forms.Label
    Friend WithEvents btnOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtUserName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtEmailAddr As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmbProfile As System.Windows.Forms.ComboBox
End Class
