<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSecurity
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Permission")
        Dim UltraDataColumn2 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Allow")
        Dim UltraDataColumn3 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Deny")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSecurity))
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Permissions", -1)
        Dim UltraGridColumn11 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Permission")
        Dim UltraGridColumn12 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Allow")
        Dim UltraGridColumn13 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Deny")
        Me.DataSourcePermissions = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.panelForm = New System.Windows.Forms.Panel
        Me.cmdRemoveGroup = New Infragistics.Win.Misc.UltraButton
        Me.cmdAddGroup = New Infragistics.Win.Misc.UltraButton
        Me.gridPermissions = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.chkInheritSecurity = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.listGroupNames = New System.Windows.Forms.ListBox
        Me.lblGroupNames = New System.Windows.Forms.Label
        CType(Me.DataSourcePermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelForm.SuspendLayout()
        CType(Me.gridPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataSourcePermissions
        '
        Me.DataSourcePermissions.Band.AllowAdd = Infragistics.Win.DefaultableBoolean.[False]
        Me.DataSourcePermissions.Band.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        UltraDataColumn2.DataType = GetType(Byte)
        UltraDataColumn2.DefaultValue = CType(0, Byte)
        UltraDataColumn2.ReadOnly = Infragistics.Win.DefaultableBoolean.[False]
        UltraDataColumn3.DataType = GetType(Byte)
        UltraDataColumn3.DefaultValue = CType(0, Byte)
        UltraDataColumn3.ReadOnly = Infragistics.Win.DefaultableBoolean.[False]
        Me.DataSourcePermissions.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn2, UltraDataColumn3})
        Me.DataSourcePermissions.Band.Key = "Permissions"
        Me.DataSourcePermissions.Band.ReadOnly = Infragistics.Win.DefaultableBoolean.[False]
        '
        'panelForm
        '
        Me.panelForm.BackColor = System.Drawing.Color.Transparent
        Me.panelForm.Controls.Add(Me.cmdRemoveGroup)
        Me.panelForm.Controls.Add(Me.cmdAddGroup)
        Me.panelForm.Controls.Add(Me.gridPermissions)
        Me.panelForm.Controls.Add(Me.chkInheritSecurity)
        Me.panelForm.Controls.Add(Me.listGroupNames)
        Me.panelForm.Controls.Add(Me.lblGroupNames)
        resources.ApplyResources(Me.panelForm, "panelForm")
        Me.panelForm.Name = "panelForm"
        '
        'cmdRemoveGroup
        '
        resources.ApplyResources(Me.cmdRemoveGroup, "cmdRemoveGroup")
        Me.cmdRemoveGroup.Name = "cmdRemoveGroup"
        '
        'cmdAddGroup
        '
        resources.ApplyResources(Me.cmdAddGroup, "cmdAddGroup")
        Me.cmdAddGroup.Name = "cmdAddGroup"
        '
        'gridPermissions
        '
        resources.ApplyResources(Me.gridPermissions, "gridPermissions")
        Me.gridPermissions.DataSource = Me.DataSourcePermissions
        Me.gridPermissions.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn11.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn11.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        UltraGridColumn11.Header.VisiblePosition = 0
        UltraGridColumn11.Width = 194
        UltraGridColumn12.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn12.Header.VisiblePosition = 1
        UltraGridColumn12.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
        UltraGridColumn12.Width = 87
        UltraGridColumn13.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn13.Header.VisiblePosition = 2
        UltraGridColumn13.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
        UltraGridColumn13.Width = 85
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn11, UltraGridColumn12, UltraGridColumn13})
        Me.gridPermissions.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.gridPermissions.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.gridPermissions.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
        Me.gridPermissions.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.gridPermissions.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
        Me.gridPermissions.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
        Me.gridPermissions.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
        Me.gridPermissions.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.gridPermissions.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.gridPermissions.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.[Single]
        Me.gridPermissions.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.gridPermissions.Name = "gridPermissions"
        '
        'chkInheritSecurity
        '
        resources.ApplyResources(Me.chkInheritSecurity, "chkInheritSecurity")
        Me.chkInheritSecurity.BackColor = System.Drawing.Color.Transparent
        Me.chkInheritSecurity.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkInheritSecurity.Name = "chkInheritSecurity"
        Me.chkInheritSecurity.UseMnemonics = True
        '
        'listGroupNames
        '
        resources.ApplyResources(Me.listGroupNames, "listGroupNames")
        Me.listGroupNames.Name = "listGroupNames"
        Me.listGroupNames.Sorted = True
        '
        'lblGroupNames
        '
        resources.ApplyResources(Me.lblGroupNames, "lblGroupNames")
        Me.lblGroupNames.BackColor = System.Drawing.Color.Transparent
        Me.lblGroupNames.Name = "lblGroupNames"
        '
        'FSecurity
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.panelForm)
        Me.Name = "FSecurity"
        CType(Me.DataSourcePermissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelForm.ResumeLayout(False)
        CType(Me.gridPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataSourcePermissions As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents panelForm As System.Windows.Forms.Panel
    Friend WithEvents gridPermissions As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents chkInheritSecurity As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents listGroupNames As System.Windows.Forms.ListBox
    Friend WithEvents lblGroupNames As System.Windows.Forms.Label
    Friend WithEvents cmdAddGroup As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdRemoveGroup As Infragistics.Win.Misc.UltraButton
End Class
