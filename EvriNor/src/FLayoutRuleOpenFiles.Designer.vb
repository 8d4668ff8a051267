<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FLayoutRuleOpenFiles
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents lblForceDestClosed As System.Windows.Forms.Label
    Public WithEvents lblRetryBusyCount As System.Windows.Forms.Label
    Public WithEvents lblRetryBusyWait As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkCopyOpen As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkAdvOpenFile As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkForceDestClosed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents nudRetryBusyCount As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	Friend WithEvents chkAdvOpenFileAlways As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents dtpRetryBusyWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer. 
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleOpenFiles))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkAdvOpenFileAlways = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkAdvOpenFile = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkForceDestClosed = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.lblForceDestClosed = New System.Windows.Forms.Label()
        Me.lblRetryBusyCount = New System.Windows.Forms.Label()
        Me.lblRetryBusyWait = New System.Windows.Forms.Label()
        Me.chkCopyOpen = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.nudRetryBusyCount = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.dtpRetryBusyWait = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        CType(Me.nudRetryBusyCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpRetryBusyWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkAdvOpenFileAlways
        '
        resources.ApplyResources(Me.chkAdvOpenFileAlways, "chkAdvOpenFileAlways")
        Me.chkAdvOpenFileAlways.BackColor = System.Drawing.Color.Transparent
        Me.chkAdvOpenFileAlways.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAdvOpenFileAlways.Name = "chkAdvOpenFileAlways"
        Me.ToolTip.SetToolTip(Me.chkAdvOpenFileAlways, resources.GetString("chkAdvOpenFileAlways.ToolTip"))
        Me.chkAdvOpenFileAlways.UseMnemonics = True
        '
        'chkAdvOpenFile
        '
        resources.ApplyResources(Me.chkAdvOpenFile, "chkAdvOpenFile")
        Me.chkAdvOpenFile.BackColor = System.Drawing.Color.Transparent
        Me.chkAdvOpenFile.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAdvOpenFile.Name = "chkAdvOpenFile"
        Me.ToolTip.SetToolTip(Me.chkAdvOpenFile, resources.GetString("chkAdvOpenFile.ToolTip"))
        Me.chkAdvOpenFile.UseMnemonics = True
        '
        'chkForceDestClosed
        '
        resources.ApplyResources(Me.chkForceDestClosed, "chkForceDestClosed")
        Me.chkForceDestClosed.BackColor = System.Drawing.Color.Transparent
        Me.chkForceDestClosed.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkForceDestClosed.Name = "chkForceDestClosed"
        Me.ToolTip.SetToolTip(Me.chkForceDestClosed, resources.GetString("chkForceDestClosed.ToolTip"))
        Me.chkForceDestClosed.UseMnemonics = True
        '
        'lblForceDestClosed
        '
        resources.ApplyResources(Me.lblForceDestClosed, "lblForceDestClosed")
        Me.lblForceDestClosed.BackColor = System.Drawing.Color.Transparent
        Me.lblForceDestClosed.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblForceDestClosed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblForceDestClosed.Name = "lblForceDestClosed"
        '
        'lblRetryBusyCount
        '
        resources.ApplyResources(Me.lblRetryBusyCount, "lblRetryBusyCount")
        Me.lblRetryBusyCount.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryBusyCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRetryBusyCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRetryBusyCount.Name = "lblRetryBusyCount"
        '
        'lblRetryBusyWait
        '
        resources.ApplyResources(Me.lblRetryBusyWait, "lblRetryBusyWait")
        Me.lblRetryBusyWait.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryBusyWait.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRetryBusyWait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRetryBusyWait.Name = "lblRetryBusyWait"
        '
        'chkCopyOpen
        '
        resources.ApplyResources(Me.chkCopyOpen, "chkCopyOpen")
        Me.chkCopyOpen.BackColor = System.Drawing.Color.Transparent
        Me.chkCopyOpen.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCopyOpen.Name = "chkCopyOpen"
        Me.chkCopyOpen.UseMnemonics = True
        '
        'nudRetryBusyCount
        '
        resources.ApplyResources(Me.nudRetryBusyCount, "nudRetryBusyCount")
        Me.nudRetryBusyCount.MaskInput = "{LOC}nn,nnn,nnn"
        Me.nudRetryBusyCount.MinValue = 0
        Me.nudRetryBusyCount.Name = "nudRetryBusyCount"
        Me.nudRetryBusyCount.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudRetryBusyCount.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnRight
        '
        'dtpRetryBusyWait
        '
        resources.ApplyResources(Me.dtpRetryBusyWait, "dtpRetryBusyWait")
        Me.dtpRetryBusyWait.DateTime = New Date(2005, 8, 1, 0, 0, 0, 0)
        Me.dtpRetryBusyWait.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpRetryBusyWait.MaskInput = "{LOC}hh:mm:ss"
        Me.dtpRetryBusyWait.Name = "dtpRetryBusyWait"
        Me.dtpRetryBusyWait.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.dtpRetryBusyWait.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnRight
        Me.dtpRetryBusyWait.SpinWrap = True
        Me.dtpRetryBusyWait.Value = New Date(2005, 8, 1, 0, 0, 0, 0)
        '
        'FLayoutRuleOpenFiles
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkAdvOpenFileAlways)
        Me.Controls.Add(Me.dtpRetryBusyWait)
        Me.Controls.Add(Me.nudRetryBusyCount)
        Me.Controls.Add(Me.chkForceDestClosed)
        Me.Controls.Add(Me.chkAdvOpenFile)
        Me.Controls.Add(Me.chkCopyOpen)
        Me.Controls.Add(Me.lblForceDestClosed)
        Me.Controls.Add(Me.lblRetryBusyCount)
        Me.Controls.Add(Me.lblRetryBusyWait)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRuleOpenFiles"
        CType(Me.nudRetryBusyCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpRetryBusyWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
