<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSyncWizard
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
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents framePropContainer As Infragistics.Win.Misc.UltraGroupBox
	Friend WithEvents panelPropContainer As System.Windows.Forms.Panel
	Friend WithEvents cmdNext As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdBack As Infragistics.Win.Misc.UltraButton
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim appearance1 As Infragistics.Win.Appearance
    Dim appearance2 As Infragistics.Win.Appearance
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSyncWizard))
    appearance1 = New Infragistics.Win.Appearance
    appearance2 = New Infragistics.Win.Appearance
    Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
    Me.framePropContainer = New Infragistics.Win.Misc.UltraGroupBox
    Me.panelPropContainer = New System.Windows.Forms.Panel
    Me.cmdNext = New Infragistics.Win.Misc.UltraButton
    Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
    Me.cmdBack = New Infragistics.Win.Misc.UltraButton
    CType(Me.framePropContainer, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.framePropContainer.SuspendLayout()
    Me.SuspendLayout()
    '
    'ToolTip
    '
    Me.ToolTip.AutoPopDelay = 20000
    Me.ToolTip.InitialDelay = 500
    Me.ToolTip.ReshowDelay = 100
    Me.ToolTip.ShowAlways = True
    '
    'framePropContainer
    '
    resources.ApplyResources(Me.framePropContainer, "framePropContainer")
    appearance1.BackColor = System.Drawing.SystemColors.ControlLightLight
    appearance1.BackColor2 = System.Drawing.SystemColors.Control
    appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
    Me.framePropContainer.ContentAreaAppearance = appearance1
    Me.framePropContainer.Controls.Add(Me.panelPropContainer)
    appearance2.FontData.SizeInPoints = CType(resources.GetObject("resource.SizeInPoints"), System.Single)
    Me.framePropContainer.HeaderAppearance = appearance2
    Me.framePropContainer.Name = "framePropContainer"
    Me.framePropContainer.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003
    '
    'panelPropContainer
    '
    Me.panelPropContainer.BackColor = System.Drawing.Color.Transparent
    resources.ApplyResources(Me.panelPropContainer, "panelPropContainer")
    Me.panelPropContainer.Name = "panelPropContainer"
    '
    'cmdNext
    '
    resources.ApplyResources(Me.cmdNext, "cmdNext")
    Me.cmdNext.Name = "cmdNext"
    '
    'cmdCancel
    '
    resources.ApplyResources(Me.cmdCancel, "cmdCancel")
    Me.cmdCancel.CausesValidation = False
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Name = "cmdCancel"
    '
    'cmdBack
    '
    resources.ApplyResources(Me.cmdBack, "cmdBack")
    Me.cmdBack.Name = "cmdBack"
    '
    'FSyncWizard
    '
    Me.AcceptButton = Me.cmdNext
    Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Dialog
    resources.ApplyResources(Me, "$this")
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.CancelButton = Me.cmdCancel
    Me.Controls.Add(Me.cmdBack)
    Me.Controls.Add(Me.cmdCancel)
    Me.Controls.Add(Me.cmdNext)
    Me.Controls.Add(Me.framePropContainer)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.Name = "FSyncWizard"
    CType(Me.framePropContainer, System.ComponentModel.ISupportInitialize).EndInit()
    Me.framePropContainer.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
#End Region 
End Class
