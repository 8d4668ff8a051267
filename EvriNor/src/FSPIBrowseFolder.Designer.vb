<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FSPIBrowseFolder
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIBrowseFolder))
        Dim TreeView_Override As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim TabStrip_Appearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim TabStrip_ClientAreaAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim TabStrip_HotTrackAppearance As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.comboAgents = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.TreeView = New Infragistics.Win.UltraWinTree.UltraTree
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.txtPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdExpand = New Infragistics.Win.Misc.UltraButton
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblAgent = New System.Windows.Forms.Label
        Me.lblPath = New System.Windows.Forms.Label
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.chkIgnoreCase = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkFTPPathAbsolute = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkArchiveClean = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkConnectionDrop = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkArchive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkMonitorDir = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkCopyCreated = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkVerifyVolChange = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkPermissions = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkUNCFormat = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkCreateFolder = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.comboFtpProfile = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.comboConnectionName = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.txtUserId = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdLogon = New Infragistics.Win.Misc.UltraButton
        Me.lblUserId = New System.Windows.Forms.Label
        Me.lblFtpProfile = New System.Windows.Forms.Label
        Me.lblConnectionDirections = New System.Windows.Forms.Label
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.txtAgentUserId = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdAgentLogon = New Infragistics.Win.Misc.UltraButton
        Me.chkSendToOthers = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblAgentLogon = New System.Windows.Forms.Label
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabStrip = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.cmdOK = New Infragistics.Win.Misc.UltraButton
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.UltraTabPageControl1.SuspendLayout()
        CType(Me.comboAgents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl2.SuspendLayout()
        CType(Me.chkIgnoreCase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkFTPPathAbsolute, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkArchiveClean, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkConnectionDrop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMonitorDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCopyCreated, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkVerifyVolChange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUNCFormat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCreateFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboFtpProfile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboConnectionName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserId, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl3.SuspendLayout()
        CType(Me.txtAgentUserId, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSendToOthers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabStrip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.comboAgents)
        Me.UltraTabPageControl1.Controls.Add(Me.TreeView)
        Me.UltraTabPageControl1.Controls.Add(Me.txtPath)
        Me.UltraTabPageControl1.Controls.Add(Me.cmdExpand)
        Me.UltraTabPageControl1.Controls.Add(Me.lblAgent)
        Me.UltraTabPageControl1.Controls.Add(Me.lblPath)
        resources.ApplyResources(Me.UltraTabPageControl1, "UltraTabPageControl1")
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        '
        'comboAgents
        '
        resources.ApplyResources(Me.comboAgents, "comboAgents")
        Me.comboAgents.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboAgents.Name = "comboAgents"
        '
        'TreeView
        '
        resources.ApplyResources(Me.TreeView, "TreeView")
        Me.TreeView.HideSelection = False
        Me.TreeView.ImageList = Me.ImageList
        Me.TreeView.Name = "TreeView"
        TreeView_Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox
        TreeView_Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
        Me.TreeView.Override = TreeView_Override
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        resources.ApplyResources(Me.ImageList, "ImageList")
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'txtPath
        '
        resources.ApplyResources(Me.txtPath, "txtPath")
        Me.txtPath.Name = "txtPath"
        '
        'cmdExpand
        '
        resources.ApplyResources(Me.cmdExpand, "cmdExpand")
        Appearance1.Image = 0
        Me.cmdExpand.Appearance = Appearance1
        Me.cmdExpand.ImageList = Me.ImageList2
        Me.cmdExpand.Name = "cmdExpand"
        Me.cmdExpand.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Navy
        Me.ImageList2.Images.SetKeyName(0, "")
        '
        'lblAgent
        '
        resources.ApplyResources(Me.lblAgent, "lblAgent")
        Me.lblAgent.BackColor = System.Drawing.Color.Transparent
        Me.lblAgent.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAgent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAgent.Name = "lblAgent"
        '
        'lblPath
        '
        resources.ApplyResources(Me.lblPath, "lblPath")
        Me.lblPath.BackColor = System.Drawing.Color.Transparent
        Me.lblPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPath.Name = "lblPath"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.chkIgnoreCase)
        Me.UltraTabPageControl2.Controls.Add(Me.chkFTPPathAbsolute)
        Me.UltraTabPageControl2.Controls.Add(Me.chkArchiveClean)
        Me.UltraTabPageControl2.Controls.Add(Me.chkConnectionDrop)
        Me.UltraTabPageControl2.Controls.Add(Me.chkArchive)
        Me.UltraTabPageControl2.Controls.Add(Me.chkMonitorDir)
        Me.UltraTabPageControl2.Controls.Add(Me.chkCopyCreated)
        Me.UltraTabPageControl2.Controls.Add(Me.chkVerifyVolChange)
        Me.UltraTabPageControl2.Controls.Add(Me.chkPermissions)
        Me.UltraTabPageControl2.Controls.Add(Me.chkUNCFormat)
        Me.UltraTabPageControl2.Controls.Add(Me.chkCreateFolder)
        Me.UltraTabPageControl2.Controls.Add(Me.comboFtpProfile)
        Me.UltraTabPageControl2.Controls.Add(Me.comboConnectionName)
        Me.UltraTabPageControl2.Controls.Add(Me.txtUserId)
        Me.UltraTabPageControl2.Controls.Add(Me.cmdLogon)
        Me.UltraTabPageControl2.Controls.Add(Me.lblUserId)
        Me.UltraTabPageControl2.Controls.Add(Me.lblFtpProfile)
        Me.UltraTabPageControl2.Controls.Add(Me.lblConnectionDirections)
        resources.ApplyResources(Me.UltraTabPageControl2, "UltraTabPageControl2")
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        '
        'chkIgnoreCase
        '
        resources.ApplyResources(Me.chkIgnoreCase, "chkIgnoreCase")
        Me.chkIgnoreCase.BackColor = System.Drawing.Color.Transparent
        Me.chkIgnoreCase.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkIgnoreCase.Name = "chkIgnoreCase"
        Me.chkIgnoreCase.UseMnemonics = True
        '
        'chkFTPPathAbsolute
        '
        resources.ApplyResources(Me.chkFTPPathAbsolute, "chkFTPPathAbsolute")
        Me.chkFTPPathAbsolute.BackColor = System.Drawing.Color.Transparent
        Me.chkFTPPathAbsolute.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkFTPPathAbsolute.Name = "chkFTPPathAbsolute"
        Me.ToolTip.SetToolTip(Me.chkFTPPathAbsolute, resources.GetString("chkFTPPathAbsolute.ToolTip"))
        Me.chkFTPPathAbsolute.UseMnemonics = True
        '
        'chkArchiveClean
        '
        resources.ApplyResources(Me.chkArchiveClean, "chkArchiveClean")
        Me.chkArchiveClean.BackColor = System.Drawing.Color.Transparent
        Me.chkArchiveClean.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkArchiveClean.Name = "chkArchiveClean"
        Me.ToolTip.SetToolTip(Me.chkArchiveClean, resources.GetString("chkArchiveClean.ToolTip"))
        Me.chkArchiveClean.UseMnemonics = True
        '
        'chkConnectionDrop
        '
        resources.ApplyResources(Me.chkConnectionDrop, "chkConnectionDrop")
        Me.chkConnectionDrop.BackColor = System.Drawing.Color.Transparent
        Me.chkConnectionDrop.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkConnectionDrop.Name = "chkConnectionDrop"
        Me.chkConnectionDrop.UseMnemonics = True
        '
        'chkArchive
        '
        resources.ApplyResources(Me.chkArchive, "chkArchive")
        Me.chkArchive.BackColor = System.Drawing.Color.Transparent
        Me.chkArchive.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkArchive.Name = "chkArchive"
        Me.chkArchive.UseMnemonics = True
        '
        'chkMonitorDir
        '
        resources.ApplyResources(Me.chkMonitorDir, "chkMonitorDir")
        Me.chkMonitorDir.BackColor = System.Drawing.Color.Transparent
        Me.chkMonitorDir.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkMonitorDir.Name = "chkMonitorDir"
        Me.chkMonitorDir.UseMnemonics = True
        '
        'chkCopyCreated
        '
        resources.ApplyResources(Me.chkCopyCreated, "chkCopyCreated")
        Me.chkCopyCreated.BackColor = System.Drawing.Color.Transparent
        Me.chkCopyCreated.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCopyCreated.Name = "chkCopyCreated"
        Me.ToolTip.SetToolTip(Me.chkCopyCreated, resources.GetString("chkCopyCreated.ToolTip"))
        Me.chkCopyCreated.UseMnemonics = True
        '
        'chkVerifyVolChange
        '
        resources.ApplyResources(Me.chkVerifyVolChange, "chkVerifyVolChange")
        Me.chkVerifyVolChange.BackColor = System.Drawing.Color.Transparent
        Me.chkVerifyVolChange.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkVerifyVolChange.Name = "chkVerifyVolChange"
        Me.chkVerifyVolChange.UseMnemonics = True
        '
        'chkPermissions
        '
        resources.ApplyResources(Me.chkPermissions, "chkPermissions")
        Me.chkPermissions.BackColor = System.Drawing.Color.Transparent
        Me.chkPermissions.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkPermissions.Name = "chkPermissions"
        Me.chkPermissions.UseMnemonics = True
        '
        'chkUNCFormat
        '
        resources.ApplyResources(Me.chkUNCFormat, "chkUNCFormat")
        Me.chkUNCFormat.BackColor = System.Drawing.Color.Transparent
        Me.chkUNCFormat.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkUNCFormat.Name = "chkUNCFormat"
        Me.chkUNCFormat.UseMnemonics = True
        '
        'chkCreateFolder
        '
        resources.ApplyResources(Me.chkCreateFolder, "chkCreateFolder")
        Me.chkCreateFolder.BackColor = System.Drawing.Color.Transparent
        Me.chkCreateFolder.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCreateFolder.Name = "chkCreateFolder"
        Me.chkCreateFolder.UseMnemonics = True
        '
        'comboFtpProfile
        '
        resources.ApplyResources(Me.comboFtpProfile, "comboFtpProfile")
        Me.comboFtpProfile.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboFtpProfile.Name = "comboFtpProfile"
        '
        'comboConnectionName
        '
        resources.ApplyResources(Me.comboConnectionName, "comboConnectionName")
        Me.comboConnectionName.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboConnectionName.Name = "comboConnectionName"
        '
        'txtUserId
        '
        resources.ApplyResources(Me.txtUserId, "txtUserId")
        Me.txtUserId.Name = "txtUserId"
        Me.txtUserId.ReadOnly = True
        Me.ToolTip.SetToolTip(Me.txtUserId, resources.GetString("txtUserId.ToolTip"))
        '
        'cmdLogon
        '
        resources.ApplyResources(Me.cmdLogon, "cmdLogon")
        Me.cmdLogon.Name = "cmdLogon"
        Me.cmdLogon.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'lblUserId
        '
        resources.ApplyResources(Me.lblUserId, "lblUserId")
        Me.lblUserId.BackColor = System.Drawing.Color.Transparent
        Me.lblUserId.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserId.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserId.Name = "lblUserId"
        '
        'lblFtpProfile
        '
        resources.ApplyResources(Me.lblFtpProfile, "lblFtpProfile")
        Me.lblFtpProfile.BackColor = System.Drawing.Color.Transparent
        Me.lblFtpProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFtpProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFtpProfile.Name = "lblFtpProfile"
        '
        'lblConnectionDirections
        '
        resources.ApplyResources(Me.lblConnectionDirections, "lblConnectionDirections")
        Me.lblConnectionDirections.BackColor = System.Drawing.Color.Transparent
        Me.lblConnectionDirections.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblConnectionDirections.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblConnectionDirections.Name = "lblConnectionDirections"
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.txtAgentUserId)
        Me.UltraTabPageControl3.Controls.Add(Me.cmdAgentLogon)
        Me.UltraTabPageControl3.Controls.Add(Me.chkSendToOthers)
        Me.UltraTabPageControl3.Controls.Add(Me.lblAgentLogon)
        resources.ApplyResources(Me.UltraTabPageControl3, "UltraTabPageControl3")
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        '
        'txtAgentUserId
        '
        resources.ApplyResources(Me.txtAgentUserId, "txtAgentUserId")
        Me.txtAgentUserId.Name = "txtAgentUserId"
        Me.txtAgentUserId.ReadOnly = True
        Me.ToolTip.SetToolTip(Me.txtAgentUserId, resources.GetString("txtAgentUserId.ToolTip"))
        '
        'cmdAgentLogon
        '
        resources.ApplyResources(Me.cmdAgentLogon, "cmdAgentLogon")
        Me.cmdAgentLogon.Name = "cmdAgentLogon"
        Me.cmdAgentLogon.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'chkSendToOthers
        '
        resources.ApplyResources(Me.chkSendToOthers, "chkSendToOthers")
        Me.chkSendToOthers.BackColor = System.Drawing.Color.Transparent
        Me.chkSendToOthers.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkSendToOthers.Name = "chkSendToOthers"
        Me.ToolTip.SetToolTip(Me.chkSendToOthers, resources.GetString("chkSendToOthers.ToolTip"))
        Me.chkSendToOthers.UseMnemonics = True
        '
        'lblAgentLogon
        '
        resources.ApplyResources(Me.lblAgentLogon, "lblAgentLogon")
        Me.lblAgentLogon.BackColor = System.Drawing.Color.Transparent
        Me.lblAgentLogon.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAgentLogon.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAgentLogon.Name = "lblAgentLogon"
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 20000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'TabStrip
        '
        resources.ApplyResources(Me.TabStrip, "TabStrip")
        TabStrip_Appearance.BackColor = System.Drawing.SystemColors.Control
        TabStrip_Appearance.BackColor2 = System.Drawing.SystemColors.ControlLightLight
        TabStrip_Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.TabStrip.Appearance = TabStrip_Appearance
        TabStrip_ClientAreaAppearance.BackColor = System.Drawing.SystemColors.ControlLightLight
        TabStrip_ClientAreaAppearance.BackColor2 = System.Drawing.SystemColors.Control
        TabStrip_ClientAreaAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.TabStrip.ClientAreaAppearance = TabStrip_ClientAreaAppearance
        Me.TabStrip.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.TabStrip.Controls.Add(Me.UltraTabPageControl1)
        Me.TabStrip.Controls.Add(Me.UltraTabPageControl2)
        Me.TabStrip.Controls.Add(Me.UltraTabPageControl3)
        TabStrip_HotTrackAppearance.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabStrip.HotTrackAppearance = TabStrip_HotTrackAppearance
        Me.TabStrip.Name = "TabStrip"
        Me.TabStrip.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.TabStrip.ShowTabListButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.TabStrip.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VisualStudio2005
        Me.TabStrip.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowSizeToFit
        UltraTab1.Key = "Path"
        UltraTab1.TabPage = Me.UltraTabPageControl1
        resources.ApplyResources(UltraTab1, "UltraTab1")
        UltraTab1.ForceApplyResources = ""
        UltraTab2.Key = "Options"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        resources.ApplyResources(UltraTab2, "UltraTab2")
        UltraTab2.ForceApplyResources = ""
        UltraTab3.Key = "Agent"
        UltraTab3.TabPage = Me.UltraTabPageControl3
        resources.ApplyResources(UltraTab3, "UltraTab3")
        UltraTab3.ForceApplyResources = ""
        Me.TabStrip.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        Me.TabStrip.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'UltraTabSharedControlsPage1
        '
        resources.ApplyResources(Me.UltraTabSharedControlsPage1, "UltraTabSharedControlsPage1")
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'FSPIBrowseFolder
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.TabStrip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.KeyPreview = True
        Me.Name = "FSPIBrowseFolder"
        Me.ShowInTaskbar = False
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.UltraTabPageControl1.PerformLayout()
        CType(Me.comboAgents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.UltraTabPageControl2.PerformLayout()
        CType(Me.chkIgnoreCase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkFTPPathAbsolute, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkArchiveClean, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkConnectionDrop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkArchive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMonitorDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCopyCreated, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkVerifyVolChange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUNCFormat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCreateFolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboFtpProfile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboConnectionName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserId, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.UltraTabPageControl3.PerformLayout()
        CType(Me.txtAgentUserId, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSendToOthers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabStrip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lblAgentLogon As System.Windows.Forms.Label
    Public WithEvents lblUserId As System.Windows.Forms.Label
    Public WithEvents lblConnectionDirections As System.Windows.Forms.Label
    Public WithEvents lblFtpProfile As System.Windows.Forms.Label
    Public WithEvents lblAgent As System.Windows.Forms.Label
    Public WithEvents lblPath As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents TabStrip As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents cmdOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdExpand As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtPath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents TreeView As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents comboAgents As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cmdLogon As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtUserId As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents comboConnectionName As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboFtpProfile As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents chkCreateFolder As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkUNCFormat As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkPermissions As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkVerifyVolChange As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkCopyCreated As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkMonitorDir As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkConnectionDrop As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkSendToOthers As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents txtAgentUserId As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmdAgentLogon As Infragistics.Win.Misc.UltraButton
    Friend WithEvents chkArchiveClean As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkFTPPathAbsolute As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIgnoreCase As Infragistics.Win.UltraWinEditors.UltraCheckEditor
#End Region
End Class
