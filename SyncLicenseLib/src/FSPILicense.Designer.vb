Imports Infragistics.Win.UltraWinEditors
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class FSPILicense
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPILicense))
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtLicensedCompany = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtOrgId = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.listLicenses = New System.Windows.Forms.ListView
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.txtMsgs = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdActivations = New System.Windows.Forms.Button
        Me.cmdImportLicense = New System.Windows.Forms.Button
        Me.lblActivations = New System.Windows.Forms.Label
        CType(Me.txtLicensedCompany, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrgId, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMsgs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtLicensedCompany
        '
        resources.ApplyResources(Me.txtLicensedCompany, "txtLicensedCompany")
        Me.txtLicensedCompany.Name = "txtLicensedCompany"
        Me.txtLicensedCompany.ReadOnly = True
        '
        'txtOrgId
        '
        resources.ApplyResources(Me.txtOrgId, "txtOrgId")
        Me.txtOrgId.Name = "txtOrgId"
        Me.txtOrgId.ReadOnly = True
        '
        'listLicenses
        '
        Me.listLicenses.AllowColumnReorder = True
        resources.ApplyResources(Me.listLicenses, "listLicenses")
        Me.listLicenses.FullRowSelect = True
        Me.listLicenses.MultiSelect = False
        Me.listLicenses.Name = "listLicenses"
        Me.listLicenses.SmallImageList = Me.ImageList
        Me.listLicenses.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.listLicenses.UseCompatibleStateImageBehavior = False
        Me.listLicenses.View = System.Windows.Forms.View.Details
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Navy
        Me.ImageList.Images.SetKeyName(0, "")
        '
        'txtMsgs
        '
        Me.txtMsgs.AlwaysInEditMode = True
        resources.ApplyResources(Me.txtMsgs, "txtMsgs")
        Appearance17.BackColor = System.Drawing.Color.Linen
        Me.txtMsgs.Appearance = Appearance17
        Me.txtMsgs.BackColor = System.Drawing.Color.Linen
        Me.txtMsgs.Name = "txtMsgs"
        Me.txtMsgs.ReadOnly = True
        Me.txtMsgs.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMsgs.ShowOverflowIndicator = True
        '
        'cmdActivations
        '
        resources.ApplyResources(Me.cmdActivations, "cmdActivations")
        Me.cmdActivations.Name = "cmdActivations"
        Me.cmdActivations.UseVisualStyleBackColor = True
        '
        'cmdImportLicense
        '
        resources.ApplyResources(Me.cmdImportLicense, "cmdImportLicense")
        Me.cmdImportLicense.Name = "cmdImportLicense"
        Me.cmdImportLicense.UseVisualStyleBackColor = True
        '
        'lblActivations
        '
        resources.ApplyResources(Me.lblActivations, "lblActivations")
        Me.lblActivations.Name = "lblActivations"
        '
        'FSPILicense
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.lblActivations)
        Me.Controls.Add(Me.cmdImportLicense)
        Me.Controls.Add(Me.cmdActivations)
        Me.Controls.Add(Me.txtMsgs)
        Me.Controls.Add(Me.listLicenses)
        Me.Controls.Add(Me.txtOrgId)
        Me.Controls.Add(Me.txtLicensedCompany)
        Me.Controls.Add(Me.Label7)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FSPILicense"
        CType(Me.txtLicensedCompany, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrgId, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMsgs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtLicensedCompany As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtOrgId As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents listLicenses As System.Windows.Forms.ListView
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents txtMsgs As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmdActivations As System.Windows.Forms.Button
    Friend WithEvents cmdImportLicense As System.Windows.Forms.Button
    Friend WithEvents lblActivations As System.Windows.Forms.Label
#End Region
End Class
