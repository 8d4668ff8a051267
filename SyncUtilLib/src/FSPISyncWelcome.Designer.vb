<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPISyncWelcome
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPISyncWelcome))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblMsg2 = New System.Windows.Forms.Label
        Me.WelcomeMsg = New System.Windows.Forms.Label
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.SuspendLayout()
        '
        'lblMsg2
        '
        Me.lblMsg2.AccessibleDescription = Nothing
        Me.lblMsg2.AccessibleName = Nothing
        resources.ApplyResources(Me.lblMsg2, "lblMsg2")
        Me.lblMsg2.BackColor = System.Drawing.SystemColors.Control
        Me.lblMsg2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMsg2.Font = Nothing
        Me.lblMsg2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg2.Name = "lblMsg2"
        Me.ToolTip1.SetToolTip(Me.lblMsg2, resources.GetString("lblMsg2.ToolTip"))
        '
        'WelcomeMsg
        '
        Me.WelcomeMsg.AccessibleDescription = Nothing
        Me.WelcomeMsg.AccessibleName = Nothing
        resources.ApplyResources(Me.WelcomeMsg, "WelcomeMsg")
        Me.WelcomeMsg.BackColor = System.Drawing.Color.Transparent
        Me.WelcomeMsg.Cursor = System.Windows.Forms.Cursors.Default
        Me.WelcomeMsg.Font = Nothing
        Me.WelcomeMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WelcomeMsg.Name = "WelcomeMsg"
        Me.ToolTip1.SetToolTip(Me.WelcomeMsg, resources.GetString("WelcomeMsg.ToolTip"))
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleDescription = Nothing
        Me.cmdCancel.AccessibleName = Nothing
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.BackgroundImage = Nothing
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = Nothing
        Me.cmdCancel.Name = "cmdCancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, resources.GetString("cmdCancel.ToolTip"))
        '
        'FSPISyncWelcome
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = Nothing
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblMsg2)
        Me.Controls.Add(Me.WelcomeMsg)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = Nothing
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.Name = "FSPISyncWelcome"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.ResumeLayout(False)

	End Sub
	Public WithEvents lblMsg2 As System.Windows.Forms.Label
	Public WithEvents WelcomeMsg As System.Windows.Forms.Label
	Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
#End Region 
End Class
