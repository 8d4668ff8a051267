<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutMonitorGeneral
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutMonitorGeneral))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblGenDescription = New System.Windows.Forms.Label
        Me.chkGenMonitorOnHold = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.mtxtGenDescription = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblGenDescription
        '
        resources.ApplyResources(Me.lblGenDescription, "lblGenDescription")
        Me.lblGenDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblGenDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGenDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGenDescription.Name = "lblGenDescription"
        '
        'chkGenMonitorOnHold
        '
        resources.ApplyResources(Me.chkGenMonitorOnHold, "chkGenMonitorOnHold")
        Me.chkGenMonitorOnHold.BackColor = System.Drawing.Color.Transparent
        Me.chkGenMonitorOnHold.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkGenMonitorOnHold.Name = "chkGenMonitorOnHold"
        Me.chkGenMonitorOnHold.UseMnemonics = True
        '
        'mtxtGenDescription
        '
        resources.ApplyResources(Me.mtxtGenDescription, "mtxtGenDescription")
        Me.mtxtGenDescription.Name = "mtxtGenDescription"
        Me.mtxtGenDescription.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
        '
        'FLayoutMonitorGeneral
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.mtxtGenDescription)
        Me.Controls.Add(Me.chkGenMonitorOnHold)
        Me.Controls.Add(Me.lblGenDescription)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutMonitorGeneral"
        CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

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
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents lblGenDescription As System.Windows.Forms.Label
    Friend WithEvents chkGenMonitorOnHold As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents mtxtGenDescription As Infragistics.Win.UltraWinEditors.UltraTextEditor
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
#End Region 
End Class
