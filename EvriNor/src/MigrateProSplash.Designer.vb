<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class MigrateProSplash
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents LoadStatus As System.Windows.Forms.Label
	Public WithEvents Version As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MigrateProSplash))
		Me.LoadStatus = New System.Windows.Forms.Label
		Me.Version = New System.Windows.Forms.Label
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
		'MigrateProSplash
		'
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.White
		Me.ControlBox = False
		Me.Controls.Add(Me.LoadStatus)
		Me.Controls.Add(Me.Version)
		Me.Cursor = System.Windows.Forms.Cursors.AppStarting
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "MigrateProSplash"
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
