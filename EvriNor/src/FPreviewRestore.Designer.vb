<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FPreviewRestore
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
    Public WithEvents lblSaveNotes As System.Windows.Forms.Label
    Public WithEvents lblPreview As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents optsPreview As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents optsPreviewNow As Infragistics.Win.UltraWinEditors.UltraOptionSet
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FPreviewRestore))
        Dim ValueListItem6 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem7 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem8 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSaveNotes = New System.Windows.Forms.Label
        Me.lblPreview = New System.Windows.Forms.Label
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.cmdOK = New Infragistics.Win.Misc.UltraButton
        Me.optsPreview = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.optsPreviewNow = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        CType(Me.optsPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optsPreviewNow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 20000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'lblSaveNotes
        '
        resources.ApplyResources(Me.lblSaveNotes, "lblSaveNotes")
        Me.lblSaveNotes.BackColor = System.Drawing.Color.Transparent
        Me.lblSaveNotes.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSaveNotes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSaveNotes.Name = "lblSaveNotes"
        '
        'lblPreview
        '
        resources.ApplyResources(Me.lblPreview, "lblPreview")
        Me.lblPreview.BackColor = System.Drawing.Color.Transparent
        Me.lblPreview.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPreview.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPreview.Name = "lblPreview"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'optsPreview
        '
        resources.ApplyResources(Me.optsPreview, "optsPreview")
        Me.optsPreview.BackColor = System.Drawing.Color.Transparent
        Me.optsPreview.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem6.DataValue = "Run"
        resources.ApplyResources(ValueListItem6, "ValueListItem1")
        ValueListItem7.DataValue = "None"
        resources.ApplyResources(ValueListItem7, "ValueListItem2")
        Me.optsPreview.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem6, ValueListItem7})
        Me.optsPreview.ItemSpacingVertical = 16
        Me.optsPreview.Name = "optsPreview"
        Me.optsPreview.TextIndentation = 4
        Me.optsPreview.UseMnemonics = True
        '
        'optsPreviewNow
        '
        resources.ApplyResources(Me.optsPreviewNow, "optsPreviewNow")
        Me.optsPreviewNow.BackColor = System.Drawing.Color.Transparent
        Me.optsPreviewNow.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem8.DataValue = "Preview"
        resources.ApplyResources(ValueListItem8, "ValueListItem3")
        Me.optsPreviewNow.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem8})
        Me.optsPreviewNow.ItemSpacingVertical = 16
        Me.optsPreviewNow.Name = "optsPreviewNow"
        Me.optsPreviewNow.TextIndentation = 4
        Me.optsPreviewNow.UseMnemonics = True
        '
        'FPreviewRestore
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.optsPreviewNow)
        Me.Controls.Add(Me.optsPreview)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblSaveNotes)
        Me.Controls.Add(Me.lblPreview)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FPreviewRestore"
        CType(Me.optsPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optsPreviewNow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
