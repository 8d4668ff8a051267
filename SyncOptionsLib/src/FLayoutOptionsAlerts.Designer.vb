Partial Class FLayoutOptionsAlerts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents lblAlertName As System.Windows.Forms.Label
    Public WithEvents lblAlertThreshold As System.Windows.Forms.Label
    Public WithEvents lblAlertDirections As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents comboAlertName As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboAlertThreshold As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents chkAlertOnMissed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents cmdAlertConfigure As Infragistics.Win.Misc.UltraButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutOptionsAlerts))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblAlertName = New System.Windows.Forms.Label
        Me.lblAlertThreshold = New System.Windows.Forms.Label
        Me.lblAlertDirections = New System.Windows.Forms.Label
        Me.comboAlertName = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.comboAlertThreshold = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.chkAlertOnMissed = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.cmdAlertConfigure = New Infragistics.Win.Misc.UltraButton
        CType(Me.comboAlertName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboAlertThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblAlertName
        '
        Me.lblAlertName.BackColor = System.Drawing.Color.Transparent
        Me.lblAlertName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAlertName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAlertName, "lblAlertName")
        Me.lblAlertName.Name = "lblAlertName"
        '
        'lblAlertThreshold
        '
        Me.lblAlertThreshold.BackColor = System.Drawing.Color.Transparent
        Me.lblAlertThreshold.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAlertThreshold.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAlertThreshold, "lblAlertThreshold")
        Me.lblAlertThreshold.Name = "lblAlertThreshold"
        '
        'lblAlertDirections
        '
        resources.ApplyResources(Me.lblAlertDirections, "lblAlertDirections")
        Me.lblAlertDirections.BackColor = System.Drawing.Color.Transparent
        Me.lblAlertDirections.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAlertDirections.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAlertDirections.Name = "lblAlertDirections"
        '
        'comboAlertName
        '
        resources.ApplyResources(Me.comboAlertName, "comboAlertName")
        Me.comboAlertName.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboAlertName.Name = "comboAlertName"
        '
        'comboAlertThreshold
        '
        resources.ApplyResources(Me.comboAlertThreshold, "comboAlertThreshold")
        Me.comboAlertThreshold.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboAlertThreshold.Name = "comboAlertThreshold"
        '
        'chkAlertOnMissed
        '
        resources.ApplyResources(Me.chkAlertOnMissed, "chkAlertOnMissed")
        Me.chkAlertOnMissed.BackColor = System.Drawing.Color.Transparent
        Me.chkAlertOnMissed.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAlertOnMissed.Name = "chkAlertOnMissed"
        '
        'cmdAlertConfigure
        '
        resources.ApplyResources(Me.cmdAlertConfigure, "cmdAlertConfigure")
        Me.cmdAlertConfigure.Name = "cmdAlertConfigure"
        '
        'FLayoutOptionsAlerts
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdAlertConfigure)
        Me.Controls.Add(Me.chkAlertOnMissed)
        Me.Controls.Add(Me.comboAlertThreshold)
        Me.Controls.Add(Me.comboAlertName)
        Me.Controls.Add(Me.lblAlertName)
        Me.Controls.Add(Me.lblAlertThreshold)
        Me.Controls.Add(Me.lblAlertDirections)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutOptionsAlerts"
        CType(Me.comboAlertName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboAlertThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
