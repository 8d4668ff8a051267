<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FDorriLix
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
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
    Friend WithEvents tabAlertConfig As System.Windows.Forms.TabControl
    Friend WithEvents pgeAlertUsers As System.Windows.Forms.TabPage
    Friend WithEvents pgeSMTPProfiles As System.Windows.Forms.TabPage
    Friend WithEvents lvwAlertUsers As System.Windows.Forms.ListView
    Friend WithEvents colAlertUserName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAlertEMail As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAlertProfile As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwSMTPProfiles As System.Windows.Forms.ListView
    Friend WithEvents colSMTPProfile As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSMTPProfileServer As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSMTPProfilePort As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSMTPProfileSenderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSMTPProfileSenderAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSMTPProfileReplyAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents imgAlertImages As System.Windows.Forms.ImageList
    Friend WithEvents FDorriLix_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _FDorriLix_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FDorriLix_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FDorriLix_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FDorriLix_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents colSMTPProfileUserName As System.Windows.Forms.ColumnHeader
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents ToolbarMgr As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FDorriLix))
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("MainMenuBar")
        Dim mnuFile As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFile")
        Dim Users As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Users")
        Dim SMTPProfiles As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("SMTPProfiles")
        Dim mnuHelp As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuHelp")
        Dim mnuFile1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFile")
        Dim Exit11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
        Dim Exit1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Exit")
        Dim Users1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Users")
        Dim NewUser As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewUser")
        Dim EditUser As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditUser")
        Dim DeleteUser As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteUser")
        Dim SendTestMsg As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SendTestMsg")
        Dim Refresh As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Refresh")
        Dim NewUser1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewUser")
        Dim EditUser1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditUser")
        Dim DeleteUser1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteUser")
        Dim SendTestMsg1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SendTestMsg")
        Dim Refresh1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Refresh")
        Dim mnuHelp1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuHelp")
        Dim HelpContents As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpContents")
        Dim HelpAbout As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpAbout")
        Dim HelpContents1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpContents")
        Dim HelpAbout1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpAbout")
        Dim NewSMTPProfile As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewSMTPProfile")
        Dim EditSMTPProfile As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSMTPProfile")
        Dim DeleteSMTPProfile As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteSMTPProfile")
        Dim SMTPProfiles1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("SMTPProfiles")
        Dim NewSMTPProfile1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewSMTPProfile")
        Dim EditSMTPProfile1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSMTPProfile")
        Dim DeleteSMTPProfile1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteSMTPProfile")
        Dim Refresh2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Refresh")
        Dim PopupUsers As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("PopupUsers")
        Dim NewUser2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewUser")
        Dim EditUser2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditUser")
        Dim DeleteUser2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteUser")
        Dim SendTestMsg2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SendTestMsg")
        Dim PopupSMTP As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("PopupSMTP")
        Dim NewSMTPProfile2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewSMTPProfile")
        Dim EditSMTPProfile2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EditSMTPProfile")
        Dim DeleteSMTPProfile2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DeleteSMTPProfile")
        Me.tabAlertConfig = New System.Windows.Forms.TabControl
        Me.pgeAlertUsers = New System.Windows.Forms.TabPage
        Me.lvwAlertUsers = New System.Windows.Forms.ListView
        Me.colAlertUserName = New System.Windows.Forms.ColumnHeader
        Me.colAlertEMail = New System.Windows.Forms.ColumnHeader
        Me.colAlertProfile = New System.Windows.Forms.ColumnHeader
        Me.imgAlertImages = New System.Windows.Forms.ImageList(Me.components)
        Me.pgeSMTPProfiles = New System.Windows.Forms.TabPage
        Me.lvwSMTPProfiles = New System.Windows.Forms.ListView
        Me.colSMTPProfile = New System.Windows.Forms.ColumnHeader
        Me.colSMTPProfileServer = New System.Windows.Forms.ColumnHeader
        Me.colSMTPProfilePort = New System.Windows.Forms.ColumnHeader
        Me.colSMTPProfileSenderName = New System.Windows.Forms.ColumnHeader
        Me.colSMTPProfileSenderAddress = New System.Windows.Forms.ColumnHeader
        Me.colSMTPProfileReplyAddress = New System.Windows.Forms.ColumnHeader
        Me.colSMTPProfileUserName = New System.Windows.Forms.ColumnHeader
        Me.FDorriLix_Fill_Panel = New System.Windows.Forms.Panel
        Me._FDorriLix_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.ToolbarMgr = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._FDorriLix_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FDorriLix_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FDorriLix_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.tabAlertConfig.SuspendLayout()
        Me.pgeAlertUsers.SuspendLayout()
        Me.pgeSMTPProfiles.SuspendLayout()
        Me.FDorriLix_Fill_Panel.SuspendLayout()
        CType(Me.ToolbarMgr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabAlertConfig
        '
        Me.tabAlertConfig.AccessibleDescription = Nothing
        Me.tabAlertConfig.AccessibleName = Nothing
        resources.ApplyResources(Me.tabAlertConfig, "tabAlertConfig")
        Me.tabAlertConfig.BackgroundImage = Nothing
        Me.tabAlertConfig.Controls.Add(Me.pgeAlertUsers)
        Me.tabAlertConfig.Controls.Add(Me.pgeSMTPProfiles)
        Me.tabAlertConfig.Font = Nothing
        Me.tabAlertConfig.HotTrack = True
        Me.tabAlertConfig.Multiline = True
        Me.tabAlertConfig.Name = "tabAlertConfig"
        Me.tabAlertConfig.SelectedIndex = 0
        '
        'pgeAlertUsers
        '
        Me.pgeAlertUsers.AccessibleDescription = Nothing
        Me.pgeAlertUsers.AccessibleName = Nothing
        resources.ApplyResources(Me.pgeAlertUsers, "pgeAlertUsers")
        Me.pgeAlertUsers.BackgroundImage = Nothing
        Me.pgeAlertUsers.Controls.Add(Me.lvwAlertUsers)
        Me.pgeAlertUsers.Font = Nothing
        Me.pgeAlertUsers.Name = "pgeAlertUsers"
        '
        'lvwAlertUsers
        '
        Me.lvwAlertUsers.AccessibleDescription = Nothing
        Me.lvwAlertUsers.AccessibleName = Nothing
        resources.ApplyResources(Me.lvwAlertUsers, "lvwAlertUsers")
        Me.lvwAlertUsers.BackgroundImage = Nothing
        Me.lvwAlertUsers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colAlertUserName, Me.colAlertEMail, Me.colAlertProfile})
        Me.ToolbarMgr.SetContextMenuUltra(Me.lvwAlertUsers, "PopupUsers")
        Me.lvwAlertUsers.Font = Nothing
        Me.lvwAlertUsers.FullRowSelect = True
        Me.lvwAlertUsers.MultiSelect = False
        Me.lvwAlertUsers.Name = "lvwAlertUsers"
        Me.lvwAlertUsers.SmallImageList = Me.imgAlertImages
        Me.lvwAlertUsers.UseCompatibleStateImageBehavior = False
        Me.lvwAlertUsers.View = System.Windows.Forms.View.Details
        '
        'colAlertUserName
        '
        resources.ApplyResources(Me.colAlertUserName, "colAlertUserName")
        '
        'colAlertEMail
        '
        resources.ApplyResources(Me.colAlertEMail, "colAlertEMail")
        '
        'colAlertProfile
        '
        resources.ApplyResources(Me.colAlertProfile, "colAlertProfile")
        '
        'imgAlertImages
        '
        Me.imgAlertImages.ImageStream = CType(resources.GetObject("imgAlertImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgAlertImages.TransparentColor = System.Drawing.Color.Transparent
        Me.imgAlertImages.Images.SetKeyName(0, "")
        '
        'pgeSMTPProfiles
        '
        Me.pgeSMTPProfiles.AccessibleDescription = Nothing
        Me.pgeSMTPProfiles.AccessibleName = Nothing
        resources.ApplyResources(Me.pgeSMTPProfiles, "pgeSMTPProfiles")
        Me.pgeSMTPProfiles.BackgroundImage = Nothing
        Me.pgeSMTPProfiles.Controls.Add(Me.lvwSMTPProfiles)
        Me.pgeSMTPProfiles.Font = Nothing
        Me.pgeSMTPProfiles.Name = "pgeSMTPProfiles"
        '
        'lvwSMTPProfiles
        '
        Me.lvwSMTPProfiles.AccessibleDescription = Nothing
        Me.lvwSMTPProfiles.AccessibleName = Nothing
        resources.ApplyResources(Me.lvwSMTPProfiles, "lvwSMTPProfiles")
        Me.lvwSMTPProfiles.BackgroundImage = Nothing
        Me.lvwSMTPProfiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colSMTPProfile, Me.colSMTPProfileServer, Me.colSMTPProfilePort, Me.colSMTPProfileSenderName, Me.colSMTPProfileSenderAddress, Me.colSMTPProfileReplyAddress, Me.colSMTPProfileUserName})
        Me.ToolbarMgr.SetContextMenuUltra(Me.lvwSMTPProfiles, "PopupSMTP")
        Me.lvwSMTPProfiles.Font = Nothing
        Me.lvwSMTPProfiles.FullRowSelect = True
        Me.lvwSMTPProfiles.MultiSelect = False
        Me.lvwSMTPProfiles.Name = "lvwSMTPProfiles"
        Me.lvwSMTPProfiles.UseCompatibleStateImageBehavior = False
        Me.lvwSMTPProfiles.View = System.Windows.Forms.View.Details
        '
        'colSMTPProfile
        '
        resources.ApplyResources(Me.colSMTPProfile, "colSMTPProfile")
        '
        'colSMTPProfileServer
        '
        resources.ApplyResources(Me.colSMTPProfileServer, "colSMTPProfileServer")
        '
        'colSMTPProfilePort
        '
        resources.ApplyResources(Me.colSMTPProfilePort, "colSMTPProfilePort")
        '
        'colSMTPProfileSenderName
        '
        resources.ApplyResources(Me.colSMTPProfileSenderName, "colSMTPProfileSenderName")
        '
        'colSMTPProfileSenderAddress
        '
        resources.ApplyResources(Me.colSMTPProfileSenderAddress, "colSMTPProfileSenderAddress")
        '
        'colSMTPProfileReplyAddress
        '
        resources.ApplyResources(Me.colSMTPProfileReplyAddress, "colSMTPProfileReplyAddress")
        '
        'colSMTPProfileUserName
        '
        resources.ApplyResources(Me.colSMTPProfileUserName, "colSMTPProfileUserName")
        '
        'FDorriLix_Fill_Panel
        '
        Me.FDorriLix_Fill_Panel.AccessibleDescription = Nothing
        Me.FDorriLix_Fill_Panel.AccessibleName = Nothing
        resources.ApplyResources(Me.FDorriLix_Fill_Panel, "FDorriLix_Fill_Panel")
        Me.FDorriLix_Fill_Panel.BackgroundImage = Nothing
        Me.FDorriLix_Fill_Panel.Controls.Add(Me.tabAlertConfig)
        Me.FDorriLix_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FDorriLix_Fill_Panel.Font = Nothing
        Me.FDorriLix_Fill_Panel.Name = "FDorriLix_Fill_Panel"
        '
        '_FDorriLix_Toolbars_Dock_Area_Left
        '
        Me._FDorriLix_Toolbars_Dock_Area_Left.AccessibleDescription = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Left.AccessibleName = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        resources.ApplyResources(Me._FDorriLix_Toolbars_Dock_Area_Left, "_FDorriLix_Toolbars_Dock_Area_Left")
        Me._FDorriLix_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FDorriLix_Toolbars_Dock_Area_Left.BackgroundImage = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._FDorriLix_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FDorriLix_Toolbars_Dock_Area_Left.Name = "_FDorriLix_Toolbars_Dock_Area_Left"
        Me._FDorriLix_Toolbars_Dock_Area_Left.ToolbarsManager = Me.ToolbarMgr
        '
        'ToolbarMgr
        '
        Me.ToolbarMgr.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.True
        Me.ToolbarMgr.DesignerFlags = 1
        Me.ToolbarMgr.DockWithinContainer = Me
        Me.ToolbarMgr.LockToolbars = True
        Me.ToolbarMgr.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.Fade
        Me.ToolbarMgr.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.ToolbarMgr.ShowFullMenusDelay = 500
        Me.ToolbarMgr.ShowQuickCustomizeButton = False
        Me.ToolbarMgr.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.IsMainMenuBar = True
        UltraToolbar1.Settings.FillEntireRow = Infragistics.Win.DefaultableBoolean.True
        resources.ApplyResources(UltraToolbar1, "UltraToolbar1")
        UltraToolbar1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {mnuFile, Users, SMTPProfiles, mnuHelp})
        Me.ToolbarMgr.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        mnuFile1.SharedProps.Caption = resources.GetString("resource.Caption")
        mnuFile1.SharedProps.Category = resources.GetString("resource.Category")
        mnuFile1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {Exit11})
        Exit1.SharedProps.Caption = resources.GetString("resource.Caption1")
        Exit1.SharedProps.Category = resources.GetString("resource.Category1")
        Users1.SharedProps.Caption = resources.GetString("resource.Caption2")
        Users1.SharedProps.Category = resources.GetString("resource.Category2")
        SendTestMsg.InstanceProps.IsFirstInGroup = True
        Refresh.InstanceProps.IsFirstInGroup = True
        Users1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {NewUser, EditUser, DeleteUser, SendTestMsg, Refresh})
        NewUser1.SharedProps.Caption = resources.GetString("resource.Caption3")
        NewUser1.SharedProps.Category = resources.GetString("resource.Category3")
        EditUser1.SharedProps.Caption = resources.GetString("resource.Caption4")
        EditUser1.SharedProps.Category = resources.GetString("resource.Category4")
        DeleteUser1.SharedProps.Caption = resources.GetString("resource.Caption5")
        DeleteUser1.SharedProps.Category = resources.GetString("resource.Category5")
        SendTestMsg1.SharedProps.Caption = resources.GetString("resource.Caption6")
        SendTestMsg1.SharedProps.Category = resources.GetString("resource.Category6")
        Refresh1.SharedProps.Caption = resources.GetString("resource.Caption7")
        Refresh1.SharedProps.Category = resources.GetString("resource.Category7")
        Refresh1.SharedProps.Shortcut = System.Windows.Forms.Shortcut.F5
        mnuHelp1.SharedProps.Caption = resources.GetString("resource.Caption8")
        mnuHelp1.SharedProps.Category = resources.GetString("resource.Category8")
        HelpAbout.InstanceProps.IsFirstInGroup = True
        mnuHelp1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {HelpContents, HelpAbout})
        HelpContents1.SharedProps.Caption = resources.GetString("resource.Caption9")
        HelpContents1.SharedProps.Category = resources.GetString("resource.Category9")
        HelpAbout1.SharedProps.Caption = resources.GetString("resource.Caption10")
        HelpAbout1.SharedProps.Category = resources.GetString("resource.Category10")
        NewSMTPProfile.SharedProps.Caption = resources.GetString("resource.Caption11")
        EditSMTPProfile.SharedProps.Caption = resources.GetString("resource.Caption12")
        DeleteSMTPProfile.SharedProps.Caption = resources.GetString("resource.Caption13")
        SMTPProfiles1.SharedProps.Caption = resources.GetString("resource.Caption14")
        Refresh2.InstanceProps.IsFirstInGroup = True
        SMTPProfiles1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {NewSMTPProfile1, EditSMTPProfile1, DeleteSMTPProfile1, Refresh2})
        PopupUsers.SharedProps.Caption = resources.GetString("resource.Caption15")
        PopupUsers.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {NewUser2, EditUser2, DeleteUser2, SendTestMsg2})
        PopupSMTP.SharedProps.Caption = resources.GetString("resource.Caption16")
        PopupSMTP.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {NewSMTPProfile2, EditSMTPProfile2, DeleteSMTPProfile2})
        Me.ToolbarMgr.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {mnuFile1, Exit1, Users1, NewUser1, EditUser1, DeleteUser1, SendTestMsg1, Refresh1, mnuHelp1, HelpContents1, HelpAbout1, NewSMTPProfile, EditSMTPProfile, DeleteSMTPProfile, SMTPProfiles1, PopupUsers, PopupSMTP})
        '
        '_FDorriLix_Toolbars_Dock_Area_Right
        '
        Me._FDorriLix_Toolbars_Dock_Area_Right.AccessibleDescription = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Right.AccessibleName = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        resources.ApplyResources(Me._FDorriLix_Toolbars_Dock_Area_Right, "_FDorriLix_Toolbars_Dock_Area_Right")
        Me._FDorriLix_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FDorriLix_Toolbars_Dock_Area_Right.BackgroundImage = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FDorriLix_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FDorriLix_Toolbars_Dock_Area_Right.Name = "_FDorriLix_Toolbars_Dock_Area_Right"
        Me._FDorriLix_Toolbars_Dock_Area_Right.ToolbarsManager = Me.ToolbarMgr
        '
        '_FDorriLix_Toolbars_Dock_Area_Top
        '
        Me._FDorriLix_Toolbars_Dock_Area_Top.AccessibleDescription = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Top.AccessibleName = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        resources.ApplyResources(Me._FDorriLix_Toolbars_Dock_Area_Top, "_FDorriLix_Toolbars_Dock_Area_Top")
        Me._FDorriLix_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FDorriLix_Toolbars_Dock_Area_Top.BackgroundImage = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FDorriLix_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FDorriLix_Toolbars_Dock_Area_Top.Name = "_FDorriLix_Toolbars_Dock_Area_Top"
        Me._FDorriLix_Toolbars_Dock_Area_Top.ToolbarsManager = Me.ToolbarMgr
        '
        '_FDorriLix_Toolbars_Dock_Area_Bottom
        '
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.AccessibleDescription = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.AccessibleName = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        resources.ApplyResources(Me._FDorriLix_Toolbars_Dock_Area_Bottom, "_FDorriLix_Toolbars_Dock_Area_Bottom")
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.BackgroundImage = Nothing
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.Name = "_FDorriLix_Toolbars_Dock_Area_Bottom"
        Me._FDorriLix_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.ToolbarMgr
        '
        'FDorriLix
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.FDorriLix_Fill_Panel)
        Me.Controls.Add(Me._FDorriLix_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._FDorriLix_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._FDorriLix_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._FDorriLix_Toolbars_Dock_Area_Bottom)
        Me.Font = Nothing
        Me.Icon = Nothing
        Me.Name = "FDorriLix"
        Me.tabAlertConfig.ResumeLayout(False)
        Me.pgeAlertUsers.ResumeLayout(False)
        Me.pgeSMTPProfiles.ResumeLayout(False)
        Me.FDorriLix_Fill_Panel.ResumeLayout(False)
        CType(Me.ToolbarMgr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
