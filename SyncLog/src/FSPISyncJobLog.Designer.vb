<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPISyncJobLog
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
	Friend WithEvents imgJobLog As System.Windows.Forms.ImageList
	Friend WithEvents ToolbarMgr As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
	Friend WithEvents _FSPISyncJobLog_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _FSPISyncJobLog_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _FSPISyncJobLog_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _FSPISyncJobLog_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents cmbJobList As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents cmdDetails As Infragistics.Win.Misc.UltraButton
	Public WithEvents lblJobList As System.Windows.Forms.Label
	Public WithEvents lblLoading As System.Windows.Forms.Label
	Friend WithEvents lblDatabase As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents UltraTabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
	Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
	Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents txtEventFileName As System.Windows.Forms.TextBox
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents udtEventEndDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents udtEventStartDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
	Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
	Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
	Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
	Friend WithEvents chkAdds As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkAlters As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkReplaces As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkDeletes As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents cmdRefreshDetails As System.Windows.Forms.Button
	Friend WithEvents uosLevelOfDetail As Infragistics.Win.UltraWinEditors.UltraOptionSet
	Friend WithEvents cmdRefreshJobs As System.Windows.Forms.Button
	Friend WithEvents UltraTabPageControl4 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
	Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Friend WithEvents ucRelations As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents ucSchedules As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents udtEndDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents udtStartDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents _FSPISyncJobLogAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
	Friend WithEvents FilterDock As Infragistics.Win.UltraWinDock.UltraDockManager
	Friend WithEvents WindowDockingArea2 As Infragistics.Win.UltraWinDock.WindowDockingArea
	Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
	Friend WithEvents _FSPISyncJobLogUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Friend WithEvents _FSPISyncJobLogUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Friend WithEvents _FSPISyncJobLogUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Friend WithEvents _FSPISyncJobLogUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
	Friend WithEvents ugLogList As Infragistics.Win.UltraWinGrid.UltraGrid
	Friend WithEvents UltraDataSource1 As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("ImportedMainMenuBar")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuFile")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuEdit")
        Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuView")
        Dim PopupMenuTool4 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuHelp")
        Dim PopupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuFile")
        Dim PopupMenuTool6 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Database")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuFileExport")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuFileExit")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuFileExport")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuFileExit")
        Dim PopupMenuTool7 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuEdit")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuEditDelLog")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuEditDelLog")
		Dim PopupMenuTool8 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuView")
		Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuViewRefresh")
		Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuViewFilter")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuViewRefresh")
        Dim PopupMenuTool9 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("menuHelp")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpContents")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpIndex")
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpSearch")
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpWeb")
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpAbout")
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpLog")
        Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpContents")
        Dim ButtonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpAbout")
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpWeb")
        Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpIndex")
        Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("menuHelpSearch")
        Dim PopupMenuTool10 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Database")
        Dim ButtonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBOpen")
        Dim ListTool1 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("MRUList")
        Dim ButtonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBOpen")
        Dim ListTool2 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("MRUList")
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("ExecId")
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventTime")
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventDesc")
        Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("AgentName")
        Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileName")
        Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventSeverity")
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventCategory")
        Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventDesc2")
        Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("ErrNum")
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("ExecId")
        Dim UltraDataColumn2 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventTime")
        Dim UltraDataColumn3 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventDesc")
        Dim UltraDataColumn4 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("AgentName")
        Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("FileName")
        Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventSeverity")
        Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventCategory")
        Dim UltraDataColumn8 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventDesc2")
        Dim UltraDataColumn9 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("ErrNum")
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem5 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Dim ValueListItem6 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPISyncJobLog))
		Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, (New System.Guid("079b2ce4-a9a7-41c0-89c1-4067f78e4433")))
		Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane((New System.Guid("b8d8b768-d55c-4a40-aa0c-adda4e5a93df")), (New System.Guid("00000000-0000-0000-0000-000000000000")), -1, (New System.Guid("079b2ce4-a9a7-41c0-89c1-4067f78e4433")), -1)
		Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.UltraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdRefreshJobs = New System.Windows.Forms.Button
        Me.ucRelations = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.ucSchedules = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.udtEndDate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.Label5 = New System.Windows.Forms.Label
        Me.udtStartDate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtEventFileName = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.udtEventEndDate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.udtEventStartDate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.Label6 = New System.Windows.Forms.Label
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.uosLevelOfDetail = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chkAdds = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkAlters = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkReplaces = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDeletes = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.cmdRefreshDetails = New System.Windows.Forms.Button
        Me.UltraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.ToolbarMgr = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ugLogList = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraDataSource1 = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.imgJobLog = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.cmdDetails = New Infragistics.Win.Misc.UltraButton
        Me.cmbJobList = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.lblJobList = New System.Windows.Forms.Label
        Me.lblDatabase = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblLoading = New System.Windows.Forms.Label
        Me.FilterDock = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._FSPISyncJobLogUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._FSPISyncJobLogUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._FSPISyncJobLogUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._FSPISyncJobLogUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._FSPISyncJobLogAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl
        Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow
        Me.WindowDockingArea2 = New Infragistics.Win.UltraWinDock.WindowDockingArea
        Me.UltraTabPageControl4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.ucRelations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ucSchedules, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udtEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udtStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.udtEventEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udtEventStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.uosLevelOfDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.chkAdds, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAlters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkReplaces, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDeletes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabControl1.SuspendLayout()
        CType(Me.ToolbarMgr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.ugLogList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDataSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.cmbJobList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterDock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._FSPISyncJobLogAutoHideControl.SuspendLayout()
        Me.DockableWindow2.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl4
        '
        Me.UltraTabPageControl4.Controls.Add(Me.GroupBox2)
        resources.ApplyResources(Me.UltraTabPageControl4, "UltraTabPageControl4")
        Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.cmdRefreshJobs)
        Me.GroupBox2.Controls.Add(Me.ucRelations)
        Me.GroupBox2.Controls.Add(Me.ucSchedules)
        Me.GroupBox2.Controls.Add(Me.udtEndDate)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.udtStartDate)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'cmdRefreshJobs
        '
        resources.ApplyResources(Me.cmdRefreshJobs, "cmdRefreshJobs")
        Me.cmdRefreshJobs.Name = "cmdRefreshJobs"
        Me.cmdRefreshJobs.UseVisualStyleBackColor = True
        '
        'ucRelations
        '
        resources.ApplyResources(Me.ucRelations, "ucRelations")
        Me.ucRelations.Name = "ucRelations"
        Me.ucRelations.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        '
        'ucSchedules
        '
        resources.ApplyResources(Me.ucSchedules, "ucSchedules")
        Me.ucSchedules.Name = "ucSchedules"
        Me.ucSchedules.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        '
        'udtEndDate
        '
        resources.ApplyResources(Me.udtEndDate, "udtEndDate")
        Me.udtEndDate.MaskInput = "{date} {time}"
        Me.udtEndDate.Name = "udtEndDate"
        Me.udtEndDate.Value = Nothing
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'udtStartDate
        '
        resources.ApplyResources(Me.udtStartDate, "udtStartDate")
        Me.udtStartDate.MaskInput = "{date} {time}"
        Me.udtStartDate.Name = "udtStartDate"
        Me.udtStartDate.Value = Nothing
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.UltraTabPageControl1, "UltraTabPageControl1")
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.txtEventFileName)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.udtEventEndDate)
        Me.GroupBox1.Controls.Add(Me.udtEventStartDate)
        Me.GroupBox1.Controls.Add(Me.Label6)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'txtEventFileName
        '
        resources.ApplyResources(Me.txtEventFileName, "txtEventFileName")
        Me.txtEventFileName.Name = "txtEventFileName"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'udtEventEndDate
        '
        resources.ApplyResources(Me.udtEventEndDate, "udtEventEndDate")
        Me.udtEventEndDate.MaskInput = "{date} {time}"
        Me.udtEventEndDate.Name = "udtEventEndDate"
        Me.udtEventEndDate.Value = Nothing
        '
        'udtEventStartDate
        '
        resources.ApplyResources(Me.udtEventStartDate, "udtEventStartDate")
        Me.udtEventStartDate.MaskInput = "{date} {time}"
        Me.udtEventStartDate.Name = "udtEventStartDate"
        Me.udtEventStartDate.Value = Nothing
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.UltraTabPageControl2, "UltraTabPageControl2")
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox4.Controls.Add(Me.uosLevelOfDetail)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'uosLevelOfDetail
        '
        resources.ApplyResources(Me.uosLevelOfDetail, "uosLevelOfDetail")
        Me.uosLevelOfDetail.BackColor = System.Drawing.Color.Transparent
        Me.uosLevelOfDetail.BackColorInternal = System.Drawing.Color.Transparent
        Me.uosLevelOfDetail.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = CType(6, Decimal)
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem1.ForceApplyResources = ""
        ValueListItem2.DataValue = CType(10, Decimal)
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        ValueListItem2.ForceApplyResources = ""
        ValueListItem3.DataValue = CType(20, Decimal)
        resources.ApplyResources(ValueListItem3, "ValueListItem3")
        ValueListItem3.ForceApplyResources = ""
        ValueListItem4.DataValue = CType(30, Decimal)
        resources.ApplyResources(ValueListItem4, "ValueListItem4")
        ValueListItem4.ForceApplyResources = ""
        ValueListItem5.DataValue = CType(50, Decimal)
        resources.ApplyResources(ValueListItem5, "ValueListItem5")
        ValueListItem5.ForceApplyResources = ""
        ValueListItem6.DataValue = CType(70, Decimal)
        resources.ApplyResources(ValueListItem6, "ValueListItem6")
        ValueListItem6.ForceApplyResources = ""
        Me.uosLevelOfDetail.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3, ValueListItem4, ValueListItem5, ValueListItem6})
        Me.uosLevelOfDetail.ItemSpacingVertical = 8
        Me.uosLevelOfDetail.Name = "uosLevelOfDetail"
        Me.uosLevelOfDetail.TextIndentation = 4
        Me.uosLevelOfDetail.UseMnemonics = True
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.GroupBox3)
        resources.ApplyResources(Me.UltraTabPageControl3, "UltraTabPageControl3")
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.chkAdds)
        Me.GroupBox3.Controls.Add(Me.chkAlters)
        Me.GroupBox3.Controls.Add(Me.chkReplaces)
        Me.GroupBox3.Controls.Add(Me.chkDeletes)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'chkAdds
        '
        resources.ApplyResources(Me.chkAdds, "chkAdds")
        Me.chkAdds.BackColor = System.Drawing.Color.Transparent
        Me.chkAdds.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAdds.Checked = True
        Me.chkAdds.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAdds.Name = "chkAdds"
        '
        'chkAlters
        '
        resources.ApplyResources(Me.chkAlters, "chkAlters")
        Me.chkAlters.BackColor = System.Drawing.Color.Transparent
        Me.chkAlters.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAlters.Checked = True
        Me.chkAlters.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAlters.Name = "chkAlters"
        '
        'chkReplaces
        '
        resources.ApplyResources(Me.chkReplaces, "chkReplaces")
        Me.chkReplaces.BackColor = System.Drawing.Color.Transparent
        Me.chkReplaces.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkReplaces.Checked = True
        Me.chkReplaces.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkReplaces.Name = "chkReplaces"
        '
        'chkDeletes
        '
        resources.ApplyResources(Me.chkDeletes, "chkDeletes")
        Me.chkDeletes.BackColor = System.Drawing.Color.Transparent
        Me.chkDeletes.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkDeletes.Checked = True
        Me.chkDeletes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDeletes.Name = "chkDeletes"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.cmdRefreshDetails)
        Me.Panel2.Controls.Add(Me.UltraTabControl1)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'cmdRefreshDetails
        '
        resources.ApplyResources(Me.cmdRefreshDetails, "cmdRefreshDetails")
        Me.cmdRefreshDetails.Name = "cmdRefreshDetails"
        Me.cmdRefreshDetails.UseVisualStyleBackColor = True
        '
        'UltraTabControl1
        '
        resources.ApplyResources(Me.UltraTabControl1, "UltraTabControl1")
        Appearance1.BackColor = System.Drawing.SystemColors.Control
        Appearance1.BackColor2 = System.Drawing.SystemColors.ControlLightLight
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        resources.ApplyResources(Appearance1.FontData, "Appearance1.FontData")
        resources.ApplyResources(Appearance1, "Appearance1")
        Appearance1.ForceApplyResources = "FontData|"
        Me.UltraTabControl1.Appearance = Appearance1
        Appearance2.BackColor = System.Drawing.SystemColors.Control
        Appearance2.BackColor2 = System.Drawing.SystemColors.ControlLightLight
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        resources.ApplyResources(Appearance2.FontData, "Appearance2.FontData")
        resources.ApplyResources(Appearance2, "Appearance2")
        Appearance2.ForceApplyResources = "FontData|"
        Me.UltraTabControl1.ClientAreaAppearance = Appearance2
        Me.UltraTabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl2)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl3)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl4)
        Appearance3.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Appearance3.FontData, "Appearance3.FontData")
        resources.ApplyResources(Appearance3, "Appearance3")
        Appearance3.ForceApplyResources = "FontData|"
        Me.UltraTabControl1.HotTrackAppearance = Appearance3
        Me.UltraTabControl1.Name = "UltraTabControl1"
        Me.UltraTabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.UltraTabControl1.ShowTabListButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraTabControl1.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.ExcelXP
        UltraTab4.TabPage = Me.UltraTabPageControl4
        resources.ApplyResources(UltraTab4, "UltraTab4")
        UltraTab4.ForceApplyResources = ""
        UltraTab1.TabPage = Me.UltraTabPageControl1
        resources.ApplyResources(UltraTab1, "UltraTab1")
        UltraTab1.ForceApplyResources = ""
        UltraTab2.TabPage = Me.UltraTabPageControl2
        resources.ApplyResources(UltraTab2, "UltraTab2")
        UltraTab2.ForceApplyResources = ""
        UltraTab3.TabPage = Me.UltraTabPageControl3
        resources.ApplyResources(UltraTab3, "UltraTab3")
        UltraTab3.ForceApplyResources = ""
        Me.UltraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab4, UltraTab1, UltraTab2, UltraTab3})
        Me.UltraTabControl1.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'UltraTabSharedControlsPage1
        '
        resources.ApplyResources(Me.UltraTabSharedControlsPage1, "UltraTabSharedControlsPage1")
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        '
        '_FSPISyncJobLog_Toolbars_Dock_Area_Left
        '
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSPISyncJobLog_Toolbars_Dock_Area_Left, "_FSPISyncJobLog_Toolbars_Dock_Area_Left")
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Left.Name = "_FSPISyncJobLog_Toolbars_Dock_Area_Left"
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Left.ToolbarsManager = Me.ToolbarMgr
        '
        'ToolbarMgr
        '
        Me.ToolbarMgr.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.[True]
        Me.ToolbarMgr.DesignerFlags = 1
        Me.ToolbarMgr.DockWithinContainer = Me
        Me.ToolbarMgr.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.ToolbarMgr.ShowFullMenusDelay = 500
        Me.ToolbarMgr.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2003
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.IsMainMenuBar = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool1, PopupMenuTool2, PopupMenuTool3, PopupMenuTool4})
        resources.ApplyResources(UltraToolbar1, "UltraToolbar1")
        Me.ToolbarMgr.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        resources.ApplyResources(PopupMenuTool5.SharedPropsInternal, "PopupMenuTool5.SharedPropsInternal")
        ButtonTool4.InstanceProps.IsFirstInGroup = True
        PopupMenuTool5.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool6, ButtonTool1, ButtonTool4})
        PopupMenuTool5.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool3.SharedPropsInternal, "ButtonTool3.SharedPropsInternal")
        ButtonTool3.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool5.SharedPropsInternal, "ButtonTool4.SharedPropsInternal")
        ButtonTool5.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(PopupMenuTool7.SharedPropsInternal, "PopupMenuTool7.SharedPropsInternal")
        PopupMenuTool7.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool2})
        PopupMenuTool7.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool6.SharedPropsInternal, "ButtonTool6.SharedPropsInternal")
        ButtonTool6.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool8.SharedPropsInternal, "PopupMenuTool8.SharedPropsInternal")
		PopupMenuTool8.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool7})
		PopupMenuTool8.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool8.SharedPropsInternal, "ButtonTool8.SharedPropsInternal")
        ButtonTool8.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool9.SharedPropsInternal, "ButtonTool9.SharedPropsInternal")
        ButtonTool9.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F5
        ButtonTool9.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(PopupMenuTool9.SharedPropsInternal, "PopupMenuTool9.SharedPropsInternal")
        ButtonTool13.InstanceProps.IsFirstInGroup = True
        PopupMenuTool9.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool10, ButtonTool11, ButtonTool12, ButtonTool13, ButtonTool14})
        PopupMenuTool9.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool15.SharedPropsInternal, "ButtonTool15.SharedPropsInternal")
        ButtonTool15.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool16.SharedPropsInternal, "ButtonTool16.SharedPropsInternal")
        ButtonTool16.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool17.SharedPropsInternal, "ButtonTool17.SharedPropsInternal")
        ButtonTool17.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool18.SharedPropsInternal, "ButtonTool18.SharedPropsInternal")
        ButtonTool18.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool19.SharedPropsInternal, "ButtonTool19.SharedPropsInternal")
        ButtonTool19.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool20.SharedPropsInternal, "ButtonTool20.SharedPropsInternal")
        ButtonTool20.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(PopupMenuTool10.SharedPropsInternal, "PopupMenuTool10.SharedPropsInternal")
        PopupMenuTool10.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool21, ListTool1})
        PopupMenuTool10.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool22.SharedPropsInternal, "ButtonTool22.SharedPropsInternal")
        ButtonTool22.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        ButtonTool22.ForceApplyResources = "SharedPropsInternal"
        ListTool2.DisplayCheckmark = False
        resources.ApplyResources(ListTool2.SharedPropsInternal, "ListTool2.SharedPropsInternal")
        ListTool2.ForceApplyResources = "SharedPropsInternal"
        Me.ToolbarMgr.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool5, ButtonTool3, ButtonTool5, PopupMenuTool7, ButtonTool6, PopupMenuTool8, ButtonTool8, ButtonTool9, PopupMenuTool9, ButtonTool15, ButtonTool16, ButtonTool17, ButtonTool18, ButtonTool19, ButtonTool20, PopupMenuTool10, ButtonTool22, ListTool2})
        '
        '_FSPISyncJobLog_Toolbars_Dock_Area_Right
        '
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSPISyncJobLog_Toolbars_Dock_Area_Right, "_FSPISyncJobLog_Toolbars_Dock_Area_Right")
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Right.Name = "_FSPISyncJobLog_Toolbars_Dock_Area_Right"
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Right.ToolbarsManager = Me.ToolbarMgr
        '
        '_FSPISyncJobLog_Toolbars_Dock_Area_Top
        '
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSPISyncJobLog_Toolbars_Dock_Area_Top, "_FSPISyncJobLog_Toolbars_Dock_Area_Top")
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Top.Name = "_FSPISyncJobLog_Toolbars_Dock_Area_Top"
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Top.ToolbarsManager = Me.ToolbarMgr
        '
        '_FSPISyncJobLog_Toolbars_Dock_Area_Bottom
        '
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom, "_FSPISyncJobLog_Toolbars_Dock_Area_Bottom")
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom.Name = "_FSPISyncJobLog_Toolbars_Dock_Area_Bottom"
        Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.ToolbarMgr
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ugLogList)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.lblDatabase)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblLoading)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ugLogList
        '
        Me.ugLogList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ugLogList.DataSource = Me.UltraDataSource1
        Appearance7.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Appearance7.FontData, "Appearance7.FontData")
        resources.ApplyResources(Appearance7, "Appearance7")
        Appearance7.ForceApplyResources = "FontData|"
        Me.ugLogList.DisplayLayout.Appearance = Appearance7
        UltraGridColumn1.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn1.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.Hidden = True
        UltraGridColumn2.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn2.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn2.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn2.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn2.Header.Caption = resources.GetString("resource.Caption")
        UltraGridColumn2.Header.VisiblePosition = 1
        resources.ApplyResources(UltraGridColumn2, "UltraGridColumn2")
        UltraGridColumn2.RowLayoutColumnInfo.OriginX = 0
        UltraGridColumn2.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn2.RowLayoutColumnInfo.SpanX = 3
        UltraGridColumn2.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn2.Width = 150
        UltraGridColumn3.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn3.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn3.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn3.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn3.Header.Caption = resources.GetString("resource.Caption1")
        UltraGridColumn3.Header.VisiblePosition = 2
        UltraGridColumn3.MinWidth = 50
        UltraGridColumn3.RowLayoutColumnInfo.OriginX = 3
        UltraGridColumn3.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn3.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(304, 0)
        UltraGridColumn3.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn3.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn3.Width = 400
        UltraGridColumn4.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn4.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn4.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn4.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn4.Header.Caption = resources.GetString("resource.Caption2")
        UltraGridColumn4.Header.VisiblePosition = 3
        UltraGridColumn4.MinWidth = 20
        UltraGridColumn4.RowLayoutColumnInfo.OriginX = 5
        UltraGridColumn4.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn4.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn4.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn5.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn5.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn5.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn5.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn5.Header.Caption = resources.GetString("resource.Caption3")
        UltraGridColumn5.Header.VisiblePosition = 4
        UltraGridColumn5.MinWidth = 50
        UltraGridColumn5.RowLayoutColumnInfo.OriginX = 7
        UltraGridColumn5.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn5.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(307, 0)
        UltraGridColumn5.RowLayoutColumnInfo.SpanX = 3
        UltraGridColumn5.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn5.Width = 400
        UltraGridColumn6.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn6.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn6.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn6.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn6.Header.VisiblePosition = 5
        UltraGridColumn6.Hidden = True
        UltraGridColumn7.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn7.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn7.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn7.Header.VisiblePosition = 6
        UltraGridColumn7.Hidden = True
        UltraGridColumn8.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn8.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn8.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn8.Header.VisiblePosition = 7
        UltraGridColumn8.Hidden = True
        UltraGridColumn9.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.[True]
        UltraGridColumn9.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn9.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn9.Header.VisiblePosition = 8
        UltraGridColumn9.Hidden = True
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4, UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8, UltraGridColumn9})
        UltraGridBand1.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout
        Me.ugLogList.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Appearance8.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        resources.ApplyResources(Appearance8.FontData, "Appearance8.FontData")
        resources.ApplyResources(Appearance8, "Appearance8")
        Appearance8.ForceApplyResources = "FontData|"
        Me.ugLogList.DisplayLayout.CaptionAppearance = Appearance8
        Me.ugLogList.DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
        Me.ugLogList.DisplayLayout.MaxBandDepth = 1
        Me.ugLogList.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.ExternalSortMulti
        Me.ugLogList.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugLogList.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
        Me.ugLogList.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
        Me.ugLogList.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugLogList.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        resources.ApplyResources(Me.ugLogList, "ugLogList")
        Me.ugLogList.ImageList = Me.imgJobLog
        Me.ugLogList.Name = "ugLogList"
        '
        'UltraDataSource1
        '
        Me.UltraDataSource1.AllowAdd = False
        Me.UltraDataSource1.AllowDelete = False
        UltraDataColumn1.DataType = GetType(Integer)
        UltraDataColumn1.DefaultValue = 0
        UltraDataColumn2.DataType = GetType(Date)
        UltraDataColumn6.DataType = GetType(Integer)
        UltraDataColumn7.DataType = GetType(Integer)
        UltraDataColumn9.DataType = GetType(Integer)
        Me.UltraDataSource1.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn2, UltraDataColumn3, UltraDataColumn4, UltraDataColumn5, UltraDataColumn6, UltraDataColumn7, UltraDataColumn8, UltraDataColumn9})
        '
        'imgJobLog
        '
        Me.imgJobLog.ImageStream = CType(resources.GetObject("imgJobLog.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgJobLog.TransparentColor = System.Drawing.Color.Navy
        Me.imgJobLog.Images.SetKeyName(0, "")
        Me.imgJobLog.Images.SetKeyName(1, "")
        Me.imgJobLog.Images.SetKeyName(2, "")
        Me.imgJobLog.Images.SetKeyName(3, "")
        Me.imgJobLog.Images.SetKeyName(4, "")
        Me.imgJobLog.Images.SetKeyName(5, "")
        Me.imgJobLog.Images.SetKeyName(6, "")
        Me.imgJobLog.Images.SetKeyName(7, "")
        Me.imgJobLog.Images.SetKeyName(8, "")
        Me.imgJobLog.Images.SetKeyName(9, "")
        Me.imgJobLog.Images.SetKeyName(10, "")
        Me.imgJobLog.Images.SetKeyName(11, "Filter2HS.png")
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.cmdDetails)
        Me.Panel3.Controls.Add(Me.cmbJobList)
        Me.Panel3.Controls.Add(Me.lblJobList)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'cmdDetails
        '
        resources.ApplyResources(Me.cmdDetails, "cmdDetails")
        Me.cmdDetails.Name = "cmdDetails"
        '
        'cmbJobList
        '
        resources.ApplyResources(Me.cmbJobList, "cmbJobList")
        Me.cmbJobList.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.cmbJobList.Name = "cmbJobList"
        '
        'lblJobList
        '
        Me.lblJobList.BackColor = System.Drawing.SystemColors.Control
        Me.lblJobList.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblJobList.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblJobList, "lblJobList")
        Me.lblJobList.Name = "lblJobList"
        '
        'lblDatabase
        '
        resources.ApplyResources(Me.lblDatabase, "lblDatabase")
        Me.lblDatabase.Name = "lblDatabase"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label1.ForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label1.Name = "Label1"
        '
        'lblLoading
        '
        resources.ApplyResources(Me.lblLoading, "lblLoading")
        Me.lblLoading.BackColor = System.Drawing.SystemColors.Control
        Me.lblLoading.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLoading.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLoading.Name = "lblLoading"
        '
        'FilterDock
        '
        Me.FilterDock.DefaultPaneSettings.AllowResize = Infragistics.Win.DefaultableBoolean.[False]
        DockableControlPane1.Control = Me.Panel2
		DockableControlPane1.FlyoutSize = New System.Drawing.Size(-1, 268)
		DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(322, 181, 200, 100)
		DockableControlPane1.Pinned = False
        Appearance4.Image = "Filter2HS.png"
        resources.ApplyResources(Appearance4.FontData, "Appearance4.FontData")
        resources.ApplyResources(Appearance4, "Appearance4")
        Appearance4.ForceApplyResources = "FontData|"
        DockableControlPane1.Settings.TabAppearance = Appearance4
		DockableControlPane1.Size = New System.Drawing.Size(100, 100)
        resources.ApplyResources(DockableControlPane1, "DockableControlPane1")
        DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1})
		DockAreaPane1.Size = New System.Drawing.Size(632, 294)
		Me.FilterDock.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1})
        Me.FilterDock.DragWindowColor = System.Drawing.SystemColors.ControlLightLight
        Me.FilterDock.HostControl = Me
        Me.FilterDock.ImageList = Me.imgJobLog
        Me.FilterDock.SettingsKey = "FSPISyncJobLog.FilterDock"
        Me.FilterDock.ShowCloseButton = False
        Me.FilterDock.ShowMenuButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.FilterDock.WindowStyle = Infragistics.Win.UltraWinDock.WindowStyle.Office2007
		'
		'_FSPISyncJobLogUnpinnedTabAreaLeft
		'
		resources.ApplyResources(Me._FSPISyncJobLogUnpinnedTabAreaLeft, "_FSPISyncJobLogUnpinnedTabAreaLeft")
		Me._FSPISyncJobLogUnpinnedTabAreaLeft.Name = "_FSPISyncJobLogUnpinnedTabAreaLeft"
        Me._FSPISyncJobLogUnpinnedTabAreaLeft.Owner = Me.FilterDock
		'
		'_FSPISyncJobLogUnpinnedTabAreaRight
		'
		resources.ApplyResources(Me._FSPISyncJobLogUnpinnedTabAreaRight, "_FSPISyncJobLogUnpinnedTabAreaRight")
		Me._FSPISyncJobLogUnpinnedTabAreaRight.Name = "_FSPISyncJobLogUnpinnedTabAreaRight"
        Me._FSPISyncJobLogUnpinnedTabAreaRight.Owner = Me.FilterDock
		'
		'_FSPISyncJobLogUnpinnedTabAreaTop
		'
		resources.ApplyResources(Me._FSPISyncJobLogUnpinnedTabAreaTop, "_FSPISyncJobLogUnpinnedTabAreaTop")
		Me._FSPISyncJobLogUnpinnedTabAreaTop.Name = "_FSPISyncJobLogUnpinnedTabAreaTop"
        Me._FSPISyncJobLogUnpinnedTabAreaTop.Owner = Me.FilterDock
		'
		'_FSPISyncJobLogUnpinnedTabAreaBottom
		'
		resources.ApplyResources(Me._FSPISyncJobLogUnpinnedTabAreaBottom, "_FSPISyncJobLogUnpinnedTabAreaBottom")
		Me._FSPISyncJobLogUnpinnedTabAreaBottom.Name = "_FSPISyncJobLogUnpinnedTabAreaBottom"
        Me._FSPISyncJobLogUnpinnedTabAreaBottom.Owner = Me.FilterDock
		'
		'_FSPISyncJobLogAutoHideControl
		'
		Me._FSPISyncJobLogAutoHideControl.Controls.Add(Me.DockableWindow2)
		resources.ApplyResources(Me._FSPISyncJobLogAutoHideControl, "_FSPISyncJobLogAutoHideControl")
		Me._FSPISyncJobLogAutoHideControl.Name = "_FSPISyncJobLogAutoHideControl"
        Me._FSPISyncJobLogAutoHideControl.Owner = Me.FilterDock
		'
		'DockableWindow2
		'
		Me.DockableWindow2.Controls.Add(Me.Panel2)
		resources.ApplyResources(Me.DockableWindow2, "DockableWindow2")
		Me.DockableWindow2.Name = "DockableWindow2"
        Me.DockableWindow2.Owner = Me.FilterDock
		'
		'WindowDockingArea2
		'
		resources.ApplyResources(Me.WindowDockingArea2, "WindowDockingArea2")
		Me.WindowDockingArea2.Name = "WindowDockingArea2"
        Me.WindowDockingArea2.Owner = Me.FilterDock
		'
		'FSPISyncJobLog
		'
		Me.AcceptButton = Me.cmdDetails
        resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me._FSPISyncJobLogAutoHideControl)
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me.WindowDockingArea2)
		Me.Controls.Add(Me._FSPISyncJobLogUnpinnedTabAreaBottom)
		Me.Controls.Add(Me._FSPISyncJobLogUnpinnedTabAreaTop)
		Me.Controls.Add(Me._FSPISyncJobLogUnpinnedTabAreaLeft)
		Me.Controls.Add(Me._FSPISyncJobLogUnpinnedTabAreaRight)
		Me.Controls.Add(Me._FSPISyncJobLog_Toolbars_Dock_Area_Left)
		Me.Controls.Add(Me._FSPISyncJobLog_Toolbars_Dock_Area_Right)
		Me.Controls.Add(Me._FSPISyncJobLog_Toolbars_Dock_Area_Top)
		Me.Controls.Add(Me._FSPISyncJobLog_Toolbars_Dock_Area_Bottom)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.KeyPreview = True
		Me.Name = "FSPISyncJobLog"
        Me.UltraTabPageControl4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.ucRelations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ucSchedules, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udtEndDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udtStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.udtEventEndDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udtEventStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.uosLevelOfDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.chkAdds, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAlters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkReplaces, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDeletes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabControl1.ResumeLayout(False)
        CType(Me.ToolbarMgr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.ugLogList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDataSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.cmbJobList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterDock, System.ComponentModel.ISupportInitialize).EndInit()
        Me._FSPISyncJobLogAutoHideControl.ResumeLayout(False)
        Me.DockableWindow2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
