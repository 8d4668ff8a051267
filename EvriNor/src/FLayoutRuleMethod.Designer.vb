Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FLayoutRuleMethod
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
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
    Public WithEvents listRuleMethod As System.Windows.Forms.ListBox
    Public WithEvents lblMethod As System.Windows.Forms.Label
    Public WithEvents lblMethodDesc As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblMethodCompareOptions As System.Windows.Forms.Label
    Friend WithEvents chkCopyLatest As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboWizCompareMethod As Infragistics.Win.UltraWinEditors.UltraComboEditor

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleMethod))
        Me.ToolTip = New System.Windows.Forms.ToolTip(components)
        Me.listRuleMethod = New System.Windows.Forms.ListBox
        Me.lblMethod = New System.Windows.Forms.Label
        Me.lblMethodDesc = New System.Windows.Forms.Label
        Me.lblMethodCompareOptions = New System.Windows.Forms.Label
        Me.chkCopyLatest = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.comboWizCompareMethod = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        CType(Me.comboWizCompareMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'listRuleMethod
        '
        resources.ApplyResources(Me.listRuleMethod, "listRuleMethod")
        Me.listRuleMethod.BackColor = System.Drawing.SystemColors.Window
        Me.listRuleMethod.Cursor = System.Windows.Forms.Cursors.Default
        Me.listRuleMethod.ForeColor = System.Drawing.SystemColors.WindowText
        Me.listRuleMethod.MultiColumn = True
        Me.listRuleMethod.Name = "listRuleMethod"
        Me.listRuleMethod.Sorted = True
        '
        'lblMethod
        '
        resources.ApplyResources(Me.lblMethod, "lblMethod")
        Me.lblMethod.BackColor = System.Drawing.Color.Transparent
        Me.lblMethod.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMethod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMethod.Name = "lblMethod"
        '
        'lblMethodDesc
        '
        resources.ApplyResources(Me.lblMethodDesc, "lblMethodDesc")
        Me.lblMethodDesc.BackColor = System.Drawing.Color.Transparent
        Me.lblMethodDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMethodDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMethodDesc.Name = "lblMethodDesc"
        '
        'lblMethodCompareOptions
        '
        resources.ApplyResources(Me.lblMethodCompareOptions, "lblMethodCompareOptions")
        Me.lblMethodCompareOptions.BackColor = System.Drawing.Color.Transparent
        Me.lblMethodCompareOptions.Name = "lblMethodCompareOptions"
        '
        'chkCopyLatest
        '
        resources.ApplyResources(Me.chkCopyLatest, "chkCopyLatest")
        Me.chkCopyLatest.BackColor = System.Drawing.Color.Transparent
        Me.chkCopyLatest.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCopyLatest.Name = "chkCopyLatest"
        Me.chkCopyLatest.UseMnemonics = True
        '
        'comboWizCompareMethod
        '
        resources.ApplyResources(Me.comboWizCompareMethod, "comboWizCompareMethod")
        Me.comboWizCompareMethod.DropDownListWidth = -1
        Me.comboWizCompareMethod.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboWizCompareMethod.Name = "comboWizCompareMethod"
        Me.comboWizCompareMethod.SyncWithCurrencyManager = False
        '
        'FLayoutRuleMethod
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.comboWizCompareMethod)
        Me.Controls.Add(Me.lblMethodCompareOptions)
        Me.Controls.Add(Me.listRuleMethod)
        Me.Controls.Add(Me.lblMethod)
        Me.Controls.Add(Me.lblMethodDesc)
        Me.Controls.Add(Me.chkCopyLatest)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRuleMethod"
        CType(Me.comboWizCompareMethod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
