Imports VB = Microsoft.VisualBasic
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPIGenericLogon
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIGenericLogon))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtUserId = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lblInstrux = New System.Windows.Forms.Label
        Me.lblPassword2 = New System.Windows.Forms.Label
        Me.lblFtpUserId = New System.Windows.Forms.Label
        Me.lblFtpPassword = New System.Windows.Forms.Label
        Me.cmdOK = New Infragistics.Win.Misc.UltraButton
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.cmdClear = New Infragistics.Win.Misc.UltraButton
        Me.txtPassword2 = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtPassword = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        CType(Me.txtUserId, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 10000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'txtUserId
        '
        resources.ApplyResources(Me.txtUserId, "txtUserId")
        Me.txtUserId.Name = "txtUserId"
        Me.ToolTip.SetToolTip(Me.txtUserId, resources.GetString("txtUserId.ToolTip"))
        '
        'lblInstrux
        '
        resources.ApplyResources(Me.lblInstrux, "lblInstrux")
        Me.lblInstrux.BackColor = System.Drawing.SystemColors.Control
        Me.lblInstrux.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInstrux.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInstrux.Name = "lblInstrux"
        '
        'lblPassword2
        '
        Me.lblPassword2.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword2.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblPassword2, "lblPassword2")
        Me.lblPassword2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword2.Name = "lblPassword2"
        '
        'lblFtpUserId
        '
        Me.lblFtpUserId.BackColor = System.Drawing.SystemColors.Control
        Me.lblFtpUserId.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFtpUserId.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblFtpUserId, "lblFtpUserId")
        Me.lblFtpUserId.Name = "lblFtpUserId"
        '
        'lblFtpPassword
        '
        Me.lblFtpPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblFtpPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFtpPassword.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblFtpPassword, "lblFtpPassword")
        Me.lblFtpPassword.Name = "lblFtpPassword"
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdClear
        '
        resources.ApplyResources(Me.cmdClear, "cmdClear")
        Me.cmdClear.Name = "cmdClear"
        '
        'txtPassword2
        '
        resources.ApplyResources(Me.txtPassword2, "txtPassword2")
        Me.txtPassword2.Name = "txtPassword2"
        Me.txtPassword2.PasswordChar = "*"c
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = "*"c
        '
        'FSPIGenericLogon
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtPassword2)
        Me.Controls.Add(Me.txtUserId)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblInstrux)
        Me.Controls.Add(Me.lblPassword2)
        Me.Controls.Add(Me.lblFtpUserId)
        Me.Controls.Add(Me.lblFtpPassword)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSPIGenericLogon"
        Me.ShowInTaskbar = False
        CType(Me.txtUserId, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblInstrux As System.Windows.Forms.Label
    Public WithEvents lblPassword2 As System.Windows.Forms.Label
    Public WithEvents lblFtpUserId As System.Windows.Forms.Label
    Public WithEvents lblFtpPassword As System.Windows.Forms.Label
    Friend WithEvents cmdOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdClear As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtUserId As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtPassword2 As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtPassword As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
