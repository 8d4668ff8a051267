<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FSPIServerSettings
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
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
	Public WithEvents txtUserName As System.Windows.Forms.TextBox
	Public WithEvents txtPassword As System.Windows.Forms.TextBox
	Public WithEvents txtAgentAccessName As System.Windows.Forms.TextBox
	Public WithEvents txtServerPort As System.Windows.Forms.TextBox
	Public WithEvents lblOnlyIfTechSupport As System.Windows.Forms.Label
	Public WithEvents lblUserName As System.Windows.Forms.Label
	Public WithEvents lblPassword As System.Windows.Forms.Label
	Public WithEvents lblAgentAccessName As System.Windows.Forms.Label
	Public WithEvents lblServerPort As System.Windows.Forms.Label
	Public WithEvents frameSPIAgent As System.Windows.Forms.GroupBox
	Public WithEvents lblDLL_Version As System.Windows.Forms.Label
	Public WithEvents lblAlias As System.Windows.Forms.Label
	Public WithEvents Line2 As System.Windows.Forms.Label
	Public WithEvents Line1 As System.Windows.Forms.Label
	Public WithEvents lblServOrWorkLic As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Friend WithEvents comboMachineName As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents chkAgent As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkTraceControl As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkTraceSession As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkTraceSockets As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkWrapTrace As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents cmdClose As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdTest As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdRemove As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdSave As Infragistics.Win.Misc.UltraButton
	Friend WithEvents chkTraceDriver As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents lblOperSys As System.Windows.Forms.Label
	Friend WithEvents cmdApplyUpdates As System.Windows.Forms.Button
	Public WithEvents Label1 As System.Windows.Forms.Label
	'IMPORTANT: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIServerSettings))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.txtAgentAccessName = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtServerPort = New System.Windows.Forms.TextBox
        Me.comboMachineName = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.cmdTest = New Infragistics.Win.Misc.UltraButton
        Me.cmdRemove = New Infragistics.Win.Misc.UltraButton
        Me.cmdSave = New Infragistics.Win.Misc.UltraButton
        Me.cmdApplyUpdates = New System.Windows.Forms.Button
        Me.frameSPIAgent = New System.Windows.Forms.GroupBox
        Me.chkTraceDriver = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkWrapTrace = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceSockets = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceSession = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceControl = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkAgent = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblOnlyIfTechSupport = New System.Windows.Forms.Label
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.lblAgentAccessName = New System.Windows.Forms.Label
        Me.lblServerPort = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDLL_Version = New System.Windows.Forms.Label
        Me.lblAlias = New System.Windows.Forms.Label
        Me.Line2 = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.lblServOrWorkLic = New System.Windows.Forms.Label
        Me.cmdClose = New Infragistics.Win.Misc.UltraButton
        Me.lblOperSys = New System.Windows.Forms.Label
        CType(Me.comboMachineName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameSPIAgent.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 20000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'txtUserName
        '
        Me.txtUserName.AcceptsReturn = True
        resources.ApplyResources(Me.txtUserName, "txtUserName")
        Me.txtUserName.BackColor = System.Drawing.SystemColors.Window
        Me.txtUserName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUserName.Name = "txtUserName"
        Me.ToolTip.SetToolTip(Me.txtUserName, resources.GetString("txtUserName.ToolTip"))
        '
        'txtAgentAccessName
        '
        Me.txtAgentAccessName.AcceptsReturn = True
        resources.ApplyResources(Me.txtAgentAccessName, "txtAgentAccessName")
        Me.txtAgentAccessName.BackColor = System.Drawing.SystemColors.Window
        Me.txtAgentAccessName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAgentAccessName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAgentAccessName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAgentAccessName.Name = "txtAgentAccessName"
        Me.ToolTip.SetToolTip(Me.txtAgentAccessName, resources.GetString("txtAgentAccessName.ToolTip"))
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPassword.Name = "txtPassword"
        Me.ToolTip.SetToolTip(Me.txtPassword, resources.GetString("txtPassword.ToolTip"))
        '
        'txtServerPort
        '
        Me.txtServerPort.AcceptsReturn = True
        resources.ApplyResources(Me.txtServerPort, "txtServerPort")
        Me.txtServerPort.BackColor = System.Drawing.SystemColors.Window
        Me.txtServerPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtServerPort.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerPort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServerPort.Name = "txtServerPort"
        Me.ToolTip.SetToolTip(Me.txtServerPort, resources.GetString("txtServerPort.ToolTip"))
        '
        'comboMachineName
        '
        resources.ApplyResources(Me.comboMachineName, "comboMachineName")
        Me.comboMachineName.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.comboMachineName.Name = "comboMachineName"
        Me.ToolTip.SetToolTip(Me.comboMachineName, resources.GetString("comboMachineName.ToolTip"))
        '
        'cmdTest
        '
        resources.ApplyResources(Me.cmdTest, "cmdTest")
        Me.cmdTest.Name = "cmdTest"
        Me.ToolTip.SetToolTip(Me.cmdTest, resources.GetString("cmdTest.ToolTip"))
        '
        'cmdRemove
        '
        resources.ApplyResources(Me.cmdRemove, "cmdRemove")
        Me.cmdRemove.Name = "cmdRemove"
        Me.ToolTip.SetToolTip(Me.cmdRemove, resources.GetString("cmdRemove.ToolTip"))
        '
        'cmdSave
        '
        resources.ApplyResources(Me.cmdSave, "cmdSave")
        Me.cmdSave.Name = "cmdSave"
        Me.ToolTip.SetToolTip(Me.cmdSave, resources.GetString("cmdSave.ToolTip"))
        '
        'cmdApplyUpdates
        '
        resources.ApplyResources(Me.cmdApplyUpdates, "cmdApplyUpdates")
        Me.cmdApplyUpdates.Name = "cmdApplyUpdates"
        Me.ToolTip.SetToolTip(Me.cmdApplyUpdates, resources.GetString("cmdApplyUpdates.ToolTip"))
        Me.cmdApplyUpdates.UseVisualStyleBackColor = True
        '
        'frameSPIAgent
        '
        resources.ApplyResources(Me.frameSPIAgent, "frameSPIAgent")
        Me.frameSPIAgent.BackColor = System.Drawing.Color.Transparent
        Me.frameSPIAgent.Controls.Add(Me.cmdApplyUpdates)
        Me.frameSPIAgent.Controls.Add(Me.chkTraceDriver)
        Me.frameSPIAgent.Controls.Add(Me.chkWrapTrace)
        Me.frameSPIAgent.Controls.Add(Me.chkTraceSockets)
        Me.frameSPIAgent.Controls.Add(Me.chkTraceSession)
        Me.frameSPIAgent.Controls.Add(Me.chkTraceControl)
        Me.frameSPIAgent.Controls.Add(Me.chkAgent)
        Me.frameSPIAgent.Controls.Add(Me.txtUserName)
        Me.frameSPIAgent.Controls.Add(Me.txtPassword)
        Me.frameSPIAgent.Controls.Add(Me.txtAgentAccessName)
        Me.frameSPIAgent.Controls.Add(Me.txtServerPort)
        Me.frameSPIAgent.Controls.Add(Me.lblOnlyIfTechSupport)
        Me.frameSPIAgent.Controls.Add(Me.lblUserName)
        Me.frameSPIAgent.Controls.Add(Me.lblPassword)
        Me.frameSPIAgent.Controls.Add(Me.lblAgentAccessName)
        Me.frameSPIAgent.Controls.Add(Me.lblServerPort)
        Me.frameSPIAgent.Controls.Add(Me.Label1)
        Me.frameSPIAgent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameSPIAgent.Name = "frameSPIAgent"
        Me.frameSPIAgent.TabStop = False
        '
        'chkTraceDriver
        '
        resources.ApplyResources(Me.chkTraceDriver, "chkTraceDriver")
        Me.chkTraceDriver.Name = "chkTraceDriver"
        Me.chkTraceDriver.UseMnemonics = True
        '
        'chkWrapTrace
        '
        resources.ApplyResources(Me.chkWrapTrace, "chkWrapTrace")
        Me.chkWrapTrace.Name = "chkWrapTrace"
        Me.chkWrapTrace.UseMnemonics = True
        '
        'chkTraceSockets
        '
        resources.ApplyResources(Me.chkTraceSockets, "chkTraceSockets")
        Me.chkTraceSockets.Name = "chkTraceSockets"
        Me.chkTraceSockets.UseMnemonics = True
        '
        'chkTraceSession
        '
        resources.ApplyResources(Me.chkTraceSession, "chkTraceSession")
        Me.chkTraceSession.Name = "chkTraceSession"
        Me.chkTraceSession.UseMnemonics = True
        '
        'chkTraceControl
        '
        resources.ApplyResources(Me.chkTraceControl, "chkTraceControl")
        Me.chkTraceControl.Name = "chkTraceControl"
        Me.chkTraceControl.UseMnemonics = True
        '
        'chkAgent
        '
        resources.ApplyResources(Me.chkAgent, "chkAgent")
        Me.chkAgent.Name = "chkAgent"
        Me.chkAgent.UseMnemonics = True
        '
        'lblOnlyIfTechSupport
        '
        resources.ApplyResources(Me.lblOnlyIfTechSupport, "lblOnlyIfTechSupport")
        Me.lblOnlyIfTechSupport.BackColor = System.Drawing.Color.Transparent
        Me.lblOnlyIfTechSupport.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOnlyIfTechSupport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOnlyIfTechSupport.Name = "lblOnlyIfTechSupport"
        '
        'lblUserName
        '
        Me.lblUserName.BackColor = System.Drawing.Color.Transparent
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblUserName, "lblUserName")
        Me.lblUserName.Name = "lblUserName"
        '
        'lblPassword
        '
        Me.lblPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'lblAgentAccessName
        '
        Me.lblAgentAccessName.BackColor = System.Drawing.Color.Transparent
        Me.lblAgentAccessName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAgentAccessName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAgentAccessName, "lblAgentAccessName")
        Me.lblAgentAccessName.Name = "lblAgentAccessName"
        '
        'lblServerPort
        '
        Me.lblServerPort.BackColor = System.Drawing.Color.Transparent
        Me.lblServerPort.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServerPort.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblServerPort, "lblServerPort")
        Me.lblServerPort.Name = "lblServerPort"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'lblDLL_Version
        '
        resources.ApplyResources(Me.lblDLL_Version, "lblDLL_Version")
        Me.lblDLL_Version.BackColor = System.Drawing.Color.Transparent
        Me.lblDLL_Version.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDLL_Version.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDLL_Version.Name = "lblDLL_Version"
        '
        'lblAlias
        '
        Me.lblAlias.BackColor = System.Drawing.Color.Transparent
        Me.lblAlias.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAlias.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAlias, "lblAlias")
        Me.lblAlias.Name = "lblAlias"
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.SystemColors.HighlightText
        resources.ApplyResources(Me.Line2, "Line2")
        Me.Line2.Name = "Line2"
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.GrayText
        resources.ApplyResources(Me.Line1, "Line1")
        Me.Line1.Name = "Line1"
        '
        'lblServOrWorkLic
        '
        resources.ApplyResources(Me.lblServOrWorkLic, "lblServOrWorkLic")
        Me.lblServOrWorkLic.BackColor = System.Drawing.Color.Transparent
        Me.lblServOrWorkLic.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServOrWorkLic.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServOrWorkLic.Name = "lblServOrWorkLic"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.CausesValidation = False
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Name = "cmdClose"
        '
        'lblOperSys
        '
        resources.ApplyResources(Me.lblOperSys, "lblOperSys")
        Me.lblOperSys.Name = "lblOperSys"
        '
        'FSPIServerSettings
        '
        Me.AcceptButton = Me.cmdSave
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.Controls.Add(Me.lblOperSys)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.cmdTest)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.comboMachineName)
        Me.Controls.Add(Me.frameSPIAgent)
        Me.Controls.Add(Me.lblDLL_Version)
        Me.Controls.Add(Me.lblAlias)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.lblServOrWorkLic)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "FSPIServerSettings"
        Me.ShowInTaskbar = False
        CType(Me.comboMachineName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameSPIAgent.ResumeLayout(False)
        Me.frameSPIAgent.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
#End Region 
End Class
