Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FSelectVersion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSelectVersion))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.listVersions = New System.Windows.Forms.ListView
        Me.Icons16x16 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdSelect = New Infragistics.Win.Misc.UltraButton
        Me.cmdSkip = New Infragistics.Win.Misc.UltraButton
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.txtFilePath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lblFilePathTag = New Infragistics.Win.Misc.UltraLabel
        Me.lblStatus = New Infragistics.Win.Misc.UltraLabel
        CType(Me.txtFilePath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'listVersions
        '
        Me.listVersions.AccessibleDescription = Nothing
        Me.listVersions.AccessibleName = Nothing
        resources.ApplyResources(Me.listVersions, "listVersions")
        Me.listVersions.BackgroundImage = Nothing
        Me.listVersions.Font = Nothing
        Me.listVersions.FullRowSelect = True
        Me.listVersions.LargeImageList = Me.Icons16x16
        Me.listVersions.MultiSelect = False
        Me.listVersions.Name = "listVersions"
        Me.listVersions.SmallImageList = Me.Icons16x16
        Me.ToolTip1.SetToolTip(Me.listVersions, resources.GetString("listVersions.ToolTip"))
        Me.listVersions.UseCompatibleStateImageBehavior = False
        Me.listVersions.View = System.Windows.Forms.View.Details
        '
        'Icons16x16
        '
        Me.Icons16x16.ImageStream = CType(resources.GetObject("Icons16x16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Icons16x16.TransparentColor = System.Drawing.Color.Navy
        Me.Icons16x16.Images.SetKeyName(0, "")
        Me.Icons16x16.Images.SetKeyName(1, "")
        Me.Icons16x16.Images.SetKeyName(2, "")
        Me.Icons16x16.Images.SetKeyName(3, "")
        Me.Icons16x16.Images.SetKeyName(4, "")
        Me.Icons16x16.Images.SetKeyName(5, "")
        Me.Icons16x16.Images.SetKeyName(6, "")
        Me.Icons16x16.Images.SetKeyName(7, "")
        Me.Icons16x16.Images.SetKeyName(8, "")
        Me.Icons16x16.Images.SetKeyName(9, "")
        Me.Icons16x16.Images.SetKeyName(10, "")
        Me.Icons16x16.Images.SetKeyName(11, "")
        Me.Icons16x16.Images.SetKeyName(12, "")
        Me.Icons16x16.Images.SetKeyName(13, "")
        Me.Icons16x16.Images.SetKeyName(14, "")
        Me.Icons16x16.Images.SetKeyName(15, "")
        Me.Icons16x16.Images.SetKeyName(16, "")
        Me.Icons16x16.Images.SetKeyName(17, "")
        Me.Icons16x16.Images.SetKeyName(18, "")
        Me.Icons16x16.Images.SetKeyName(19, "")
        Me.Icons16x16.Images.SetKeyName(20, "")
        Me.Icons16x16.Images.SetKeyName(21, "")
        Me.Icons16x16.Images.SetKeyName(22, "")
        Me.Icons16x16.Images.SetKeyName(23, "")
        Me.Icons16x16.Images.SetKeyName(24, "")
        Me.Icons16x16.Images.SetKeyName(25, "")
        Me.Icons16x16.Images.SetKeyName(26, "")
        Me.Icons16x16.Images.SetKeyName(27, "")
        Me.Icons16x16.Images.SetKeyName(28, "")
        Me.Icons16x16.Images.SetKeyName(29, "")
        '
        'cmdSelect
        '
        Me.cmdSelect.AccessibleDescription = Nothing
        Me.cmdSelect.AccessibleName = Nothing
        resources.ApplyResources(Me.cmdSelect, "cmdSelect")
        Me.cmdSelect.BackColorInternal = System.Drawing.Color.Transparent
        Me.cmdSelect.BackgroundImage = Nothing
        Me.cmdSelect.Name = "cmdSelect"
        Me.ToolTip1.SetToolTip(Me.cmdSelect, resources.GetString("cmdSelect.ToolTip"))
        '
        'cmdSkip
        '
        Me.cmdSkip.AccessibleDescription = Nothing
        Me.cmdSkip.AccessibleName = Nothing
        resources.ApplyResources(Me.cmdSkip, "cmdSkip")
        Me.cmdSkip.BackColorInternal = System.Drawing.Color.Transparent
        Me.cmdSkip.BackgroundImage = Nothing
        Me.cmdSkip.Name = "cmdSkip"
        Me.ToolTip1.SetToolTip(Me.cmdSkip, resources.GetString("cmdSkip.ToolTip"))
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleDescription = Nothing
        Me.cmdCancel.AccessibleName = Nothing
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.BackColorInternal = System.Drawing.Color.Transparent
        Me.cmdCancel.BackgroundImage = Nothing
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, resources.GetString("cmdCancel.ToolTip"))
        '
        'txtFilePath
        '
        Me.txtFilePath.AcceptsReturn = True
        Me.txtFilePath.AccessibleDescription = Nothing
        Me.txtFilePath.AccessibleName = Nothing
        resources.ApplyResources(Me.txtFilePath, "txtFilePath")
        Me.txtFilePath.BackgroundImage = Nothing
        Me.txtFilePath.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2003
        Me.txtFilePath.Name = "txtFilePath"
        Me.txtFilePath.ReadOnly = True
        Me.ToolTip1.SetToolTip(Me.txtFilePath, resources.GetString("txtFilePath.ToolTip"))
        '
        'lblFilePathTag
        '
        Me.lblFilePathTag.AccessibleDescription = Nothing
        Me.lblFilePathTag.AccessibleName = Nothing
        resources.ApplyResources(Me.lblFilePathTag, "lblFilePathTag")
        Me.lblFilePathTag.BackColorInternal = System.Drawing.Color.Transparent
        Me.lblFilePathTag.BackgroundImage = Nothing
        Me.lblFilePathTag.Font = Nothing
        Me.lblFilePathTag.Name = "lblFilePathTag"
        Me.ToolTip1.SetToolTip(Me.lblFilePathTag, resources.GetString("lblFilePathTag.ToolTip"))
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleDescription = Nothing
        Me.lblStatus.AccessibleName = Nothing
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.BackColorInternal = System.Drawing.Color.Transparent
        Me.lblStatus.BackgroundImage = Nothing
        Me.lblStatus.Font = Nothing
        Me.lblStatus.Name = "lblStatus"
        Me.ToolTip1.SetToolTip(Me.lblStatus, resources.GetString("lblStatus.ToolTip"))
        '
        'FSelectVersion
        '
        Me.AcceptButton = Me.cmdSelect
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = Nothing
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblFilePathTag)
        Me.Controls.Add(Me.txtFilePath)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSkip)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.listVersions)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = Nothing
        Me.Name = "FSelectVersion"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        CType(Me.txtFilePath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents listVersions As System.Windows.Forms.ListView
    Friend WithEvents cmdSelect As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdSkip As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblFilePathTag As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblStatus As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Icons16x16 As System.Windows.Forms.ImageList
    Friend WithEvents txtFilePath As Infragistics.Win.UltraWinEditors.UltraTextEditor
#End Region
End Class
