Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FLayoutRuleGeneral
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
    Public WithEvents lblGenMethodDesc As System.Windows.Forms.Label
    Public WithEvents lblGenRuleMethod As System.Windows.Forms.Label
    Public WithEvents lblGenRuleSubDir As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblCompareOptions As System.Windows.Forms.Label
    Friend WithEvents chkGenCopyLatest As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkGenDoSubs As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboGenRuleMethod As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboCompareMethod As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cmdGenRuleSubDir As Infragistics.Win.Misc.UltraButton
    Friend WithEvents mtxtGenRuleSubDir As Infragistics.Win.UltraWinEditors.UltraTextEditor

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleGeneral))
        Me.ToolTip = New System.Windows.Forms.ToolTip(components)
        Me.mtxtGenRuleSubDir = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lblGenMethodDesc = New System.Windows.Forms.Label
        Me.lblGenRuleMethod = New System.Windows.Forms.Label
        Me.lblGenRuleSubDir = New System.Windows.Forms.Label
        Me.lblCompareOptions = New System.Windows.Forms.Label
        Me.chkGenCopyLatest = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkGenDoSubs = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.comboGenRuleMethod = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.comboCompareMethod = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.cmdGenRuleSubDir = New Infragistics.Win.Misc.UltraButton
        CType(Me.mtxtGenRuleSubDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboGenRuleMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboCompareMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mtxtGenRuleSubDir
        '
        resources.ApplyResources(Me.mtxtGenRuleSubDir, "mtxtGenRuleSubDir")
        Me.mtxtGenRuleSubDir.Name = "mtxtGenRuleSubDir"
        Me.mtxtGenRuleSubDir.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
        Me.ToolTip.SetToolTip(Me.mtxtGenRuleSubDir, resources.GetString("mtxtGenRuleSubDir.ToolTip"))
        '
        'lblGenMethodDesc
        '
        resources.ApplyResources(Me.lblGenMethodDesc, "lblGenMethodDesc")
        Me.lblGenMethodDesc.BackColor = System.Drawing.Color.Transparent
        Me.lblGenMethodDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGenMethodDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGenMethodDesc.Name = "lblGenMethodDesc"
        '
        'lblGenRuleMethod
        '
        Me.lblGenRuleMethod.BackColor = System.Drawing.Color.Transparent
        Me.lblGenRuleMethod.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGenRuleMethod.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblGenRuleMethod, "lblGenRuleMethod")
        Me.lblGenRuleMethod.Name = "lblGenRuleMethod"
        '
        'lblGenRuleSubDir
        '
        resources.ApplyResources(Me.lblGenRuleSubDir, "lblGenRuleSubDir")
        Me.lblGenRuleSubDir.BackColor = System.Drawing.Color.Transparent
        Me.lblGenRuleSubDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGenRuleSubDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGenRuleSubDir.Name = "lblGenRuleSubDir"
        '
        'lblCompareOptions
        '
        resources.ApplyResources(Me.lblCompareOptions, "lblCompareOptions")
        Me.lblCompareOptions.Name = "lblCompareOptions"
        '
        'chkGenCopyLatest
        '
        resources.ApplyResources(Me.chkGenCopyLatest, "chkGenCopyLatest")
        Me.chkGenCopyLatest.BackColor = System.Drawing.Color.Transparent
        Me.chkGenCopyLatest.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkGenCopyLatest.Name = "chkGenCopyLatest"
        '
        'chkGenDoSubs
        '
        resources.ApplyResources(Me.chkGenDoSubs, "chkGenDoSubs")
        Me.chkGenDoSubs.BackColor = System.Drawing.Color.Transparent
        Me.chkGenDoSubs.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkGenDoSubs.Name = "chkGenDoSubs"
        Me.chkGenDoSubs.UseMnemonics = True
        '
        'comboGenRuleMethod
        '
        resources.ApplyResources(Me.comboGenRuleMethod, "comboGenRuleMethod")
        Me.comboGenRuleMethod.DropDownListWidth = -1
        Me.comboGenRuleMethod.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboGenRuleMethod.Name = "comboGenRuleMethod"
        Me.comboGenRuleMethod.SyncWithCurrencyManager = False
        '
        'comboCompareMethod
        '
        resources.ApplyResources(Me.comboCompareMethod, "comboCompareMethod")
        Me.comboCompareMethod.DropDownListWidth = -1
        Me.comboCompareMethod.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboCompareMethod.Name = "comboCompareMethod"
        Me.comboCompareMethod.SyncWithCurrencyManager = False
        '
        'cmdGenRuleSubDir
        '
        resources.ApplyResources(Me.cmdGenRuleSubDir, "cmdGenRuleSubDir")
        Me.cmdGenRuleSubDir.Name = "cmdGenRuleSubDir"
        '
        'FLayoutRuleGeneral
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.mtxtGenRuleSubDir)
        Me.Controls.Add(Me.cmdGenRuleSubDir)
        Me.Controls.Add(Me.comboCompareMethod)
        Me.Controls.Add(Me.comboGenRuleMethod)
        Me.Controls.Add(Me.chkGenDoSubs)
        Me.Controls.Add(Me.lblGenMethodDesc)
        Me.Controls.Add(Me.lblGenRuleMethod)
        Me.Controls.Add(Me.lblGenRuleSubDir)
        Me.Controls.Add(Me.lblCompareOptions)
        Me.Controls.Add(Me.chkGenCopyLatest)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRuleGeneral"
        CType(Me.mtxtGenRuleSubDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboGenRuleMethod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboCompareMethod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
