<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutFolder
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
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
    Public WithEvents lblFolderDescription As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
    Friend WithEvents mtxtFolderDescription As Infragistics.Win.UltraWinEditors.UltraTextEditor
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutFolder))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblFolderDescription = New System.Windows.Forms.Label
        Me.mtxtFolderDescription = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        CType(Me.mtxtFolderDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFolderDescription
        '
        resources.ApplyResources(Me.lblFolderDescription, "lblFolderDescription")
        Me.lblFolderDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblFolderDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFolderDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFolderDescription.Name = "lblFolderDescription"
        '
        'mtxtFolderDescription
        '
        resources.ApplyResources(Me.mtxtFolderDescription, "mtxtFolderDescription")
        Me.mtxtFolderDescription.Name = "mtxtFolderDescription"
        Me.mtxtFolderDescription.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
        '
        'FLayoutFolder
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.mtxtFolderDescription)
        Me.Controls.Add(Me.lblFolderDescription)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FLayoutFolder"
        CType(Me.mtxtFolderDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
