<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPISplash
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPISplash))
    Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
    Me.LoadStatus = New System.Windows.Forms.Label
    Me.Version = New System.Windows.Forms.Label
    Me.lblBeta = New System.Windows.Forms.Label
    Me.SuspendLayout()
    '
    'LoadStatus
    '
    Me.LoadStatus.BackColor = System.Drawing.Color.Transparent
    Me.LoadStatus.Cursor = System.Windows.Forms.Cursors.Default
    resources.ApplyResources(Me.LoadStatus, "LoadStatus")
    Me.LoadStatus.ForeColor = System.Drawing.Color.Black
    Me.LoadStatus.Name = "LoadStatus"
    '
    'Version
    '
    Me.Version.BackColor = System.Drawing.Color.Transparent
    Me.Version.Cursor = System.Windows.Forms.Cursors.Default
    Me.Version.ForeColor = System.Drawing.Color.Black
    resources.ApplyResources(Me.Version, "Version")
    Me.Version.Name = "Version"
    '
    'lblBeta
    '
    resources.ApplyResources(Me.lblBeta, "lblBeta")
    Me.lblBeta.BackColor = System.Drawing.Color.RoyalBlue
    Me.lblBeta.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblBeta.ForeColor = System.Drawing.Color.Yellow
    Me.lblBeta.Name = "lblBeta"
    '
    'FSPISplash
    '
    resources.ApplyResources(Me, "$this")
    Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.BackColor = System.Drawing.Color.White
    Me.ControlBox = False
    Me.Controls.Add(Me.lblBeta)
    Me.Controls.Add(Me.LoadStatus)
    Me.Controls.Add(Me.Version)
    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FSPISplash"
    Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Public WithEvents LoadStatus As System.Windows.Forms.Label
  Public WithEvents Version As System.Windows.Forms.Label
  Public WithEvents ToolTip As System.Windows.Forms.ToolTip
  Friend WithEvents lblBeta As System.Windows.Forms.Label
#End Region
End Class
