Partial Class FSyncPreview
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSyncPreview))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("FileActions", -1)
        Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RelationId")
        Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("NodeId")
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileName", -1, Nothing, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, False)
        Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileId")
        Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Method")
        Dim UltraGridColumn10 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RuleNumber")
        Dim UltraGridColumn13 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SaveHistory")
        Dim UltraGridColumn14 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("ArchiveVersion")
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraGridColumn15 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Flags")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraGridColumn17 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileActionsFileHistory")
        Dim UltraGridColumn28 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("HistFileName", 0)
        Dim UltraGridColumn29 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("MethodCalc", 1)
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraGridColumn30 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("IsFolder", 2)
        Dim UltraGridColumn31 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("SubFolderCalc", 3)
        Dim UltraGridBand2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("FileActionsFileHistory", 0)
        Dim UltraGridColumn32 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RelationId")
        Dim UltraGridColumn33 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileId")
        Dim UltraGridColumn34 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RootNumber")
        Dim UltraGridColumn35 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileName")
        Dim UltraGridColumn36 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileAction")
        Dim UltraGridColumn37 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("OrigFileAction")
        Dim UltraGridColumn38 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("DirAction")
        Dim UltraGridColumn39 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("OrigDirAction")
        Dim UltraGridColumn40 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("AlterDate")
        Dim UltraGridColumn41 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("OrigDate")
        Dim UltraGridColumn42 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("CreateDate")
        Dim UltraGridColumn43 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Attributes")
        Dim UltraGridColumn44 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("OrigAttr")
        Dim UltraGridColumn45 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileSize")
        Dim UltraGridColumn46 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Flags")
        Dim UltraGridColumn47 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("NodeId")
        Dim UltraGridColumn25 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Action", 0)
        Dim UltraGridColumn26 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("RootPathCalc", 1)
        Dim UltraGridColumn27 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("ModifyDateCalc", 2)
        Dim UltraGridColumn48 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("CreateDateCalc", 3)
        Dim UltraGridColumn49 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("FileSizeCalc", 4)
        Dim UltraGridColumn50 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("AttributesCalc", 5)
        Dim UltraGridColumn11 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("IsFolder", 6)
        Dim UltraGridColumn12 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("ActionCalc", 7)
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraDataBand1 As Infragistics.Win.UltraWinDataSource.UltraDataBand = New Infragistics.Win.UltraWinDataSource.UltraDataBand("FileActionsFileHistory")
        Dim UltraDataColumn3 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RelationId")
        Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("FileId")
        Dim UltraDataColumn10 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RootNumber")
        Dim UltraDataColumn11 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("FileName")
        Dim UltraDataColumn12 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("FileAction")
        Dim UltraDataColumn13 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("OrigFileAction")
        Dim UltraDataColumn14 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("DirAction")
        Dim UltraDataColumn15 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("OrigDirAction")
        Dim UltraDataColumn16 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("AlterDate")
        Dim UltraDataColumn4 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("OrigDate")
        Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("CreateDate")
        Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Attributes")
        Dim UltraDataColumn8 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("OrigAttr")
        Dim UltraDataColumn9 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("FileSize")
        Dim UltraDataColumn17 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Flags")
        Dim UltraDataColumn18 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("NodeId")
        Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RelationId")
        Dim UltraDataColumn19 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("NodeId")
        Dim UltraDataColumn20 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("FileName")
        Dim UltraDataColumn21 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("FileId")
        Dim UltraDataColumn22 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Method")
        Dim UltraDataColumn23 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("RuleNumber")
        Dim UltraDataColumn24 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("SaveHistory")
        Dim UltraDataColumn25 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("ArchiveVersion")
        Dim UltraDataColumn26 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Flags")
        Dim UltraTree_Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel6 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel7 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("MainMenu")
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("File")
        Dim PopupMenuTool2 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("View")
        Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Override")
        Dim PopupMenuTool4 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Help")
        Dim UltraToolbar2 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("ToolBar")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cancel")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RunJob")
        Dim ButtonTool3 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandActions")
        Dim ButtonTool4 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseAll")
        Dim LabelTool1 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("ActionsWarning")
        Dim ButtonTool5 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpAbout")
        Dim ButtonTool6 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cancel")
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool7 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseAll")
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool8 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Compare")
        Dim ButtonTool9 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Contents")
        Dim ButtonTool10 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim PopupMenuTool5 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Delete")
        Dim ButtonTool11 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FromSomePaths")
        Dim ButtonTool12 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FromAllPaths")
        Dim StateButtonTool1 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DisplayColors", "")
        Dim ButtonTool13 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandActions")
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandAll")
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandSelected")
        Dim PopupMenuTool6 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("File")
        Dim ButtonTool16 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RunJob")
        Dim ButtonTool17 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Cancel")
        Dim ButtonTool18 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FromAllPaths")
        Dim ButtonTool19 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FromSomePaths")
        Dim PopupMenuTool7 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Help")
        Dim ButtonTool20 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Contents")
        Dim ButtonTool21 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Legend")
        Dim ButtonTool22 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpAbout")
        Dim ButtonTool23 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("JobLog")
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool24 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Legend")
        Dim ButtonTool25 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move")
        Dim ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RunJob")
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool27 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectVersion")
        Dim PopupMenuTool8 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Skip")
        Dim ButtonTool28 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FromSomePaths")
        Dim ButtonTool29 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("FromAllPaths")
        Dim ButtonTool30 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UndoOverride")
        Dim PopupMenuTool9 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("View")
        Dim ButtonTool31 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("JobLog")
        Dim StateButtonTool2 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("DisplayColors", "")
        Dim ButtonTool32 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandAll")
        Dim ButtonTool33 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("CollapseAll")
        Dim ButtonTool34 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandSelected")
        Dim ButtonTool35 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ExpandActions")
        Dim LabelTool2 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("ActionsWarning")
        Dim PopupMenuTool10 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Override")
        Dim ButtonTool36 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
        Dim ButtonTool37 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Move")
        Dim PopupMenuTool11 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Delete")
        Dim PopupMenuTool12 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("Skip")
        Dim ButtonTool38 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Compare")
        Dim ButtonTool39 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("SelectVersion")
        Dim ButtonTool40 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("UndoOverride")
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.FileGrid = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraDataSource1 = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.Icons16x16 = New System.Windows.Forms.ImageList(Me.components)
        Me.FileListStatus = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.FolderTree = New Infragistics.Win.UltraWinTree.UltraTree
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.nudMaxActions = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.Label1 = New System.Windows.Forms.Label
        Me.UltraGroupBox1 = New Infragistics.Win.Misc.UltraGroupBox
        Me.chkDisplayAdds = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDisplayReplaces = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDisplayDeletes = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDisplayAlters = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDisplayErrors = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDisplaySource = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDisplayNoAction = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkDisplayFolders = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.cmdClearAll = New Infragistics.Win.Misc.UltraButton
        Me.cmdSetAll = New Infragistics.Win.Misc.UltraButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.lvwRootList = New System.Windows.Forms.ListView
        Me.RelName = New System.Windows.Forms.ColumnHeader
        Me.Agent = New System.Windows.Forms.ColumnHeader
        Me.RootPath = New System.Windows.Forms.ColumnHeader
        Me.RelationId = New System.Windows.Forms.ColumnHeader
        Me.RootPathId = New System.Windows.Forms.ColumnHeader
        Me.lblPleaseWait = New System.Windows.Forms.Label
        Me.ToolIcons24x24 = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusBar = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Me.TabControl = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage2 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.ToolIcons16x16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection
        Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand
        Me.SqlDeleteCommand1 = New System.Data.SqlClient.SqlCommand
        Me.FdaSQLFileActions = New System.Data.SqlClient.SqlDataAdapter
        Me.SqlSelectCommand2 = New System.Data.SqlClient.SqlCommand
        Me.SqlInsertCommand2 = New System.Data.SqlClient.SqlCommand
        Me.SqlUpdateCommand2 = New System.Data.SqlClient.SqlCommand
        Me.SqlDeleteCommand2 = New System.Data.SqlClient.SqlCommand
        Me.FdaSqlFileHistory = New System.Data.SqlClient.SqlDataAdapter
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._FSyncPreview_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.menuAbout = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._FSyncPreview_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FSyncPreview_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._FSyncPreview_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraTabPageControl1.SuspendLayout()
        CType(Me.FileGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDataSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FolderTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl3.SuspendLayout()
        CType(Me.nudMaxActions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraGroupBox1.SuspendLayout()
        CType(Me.chkDisplayAdds, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisplayReplaces, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisplayDeletes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisplayAlters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisplayErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisplaySource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisplayNoAction, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDisplayFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl.SuspendLayout()
        CType(Me.menuAbout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.FileGrid)
        Me.UltraTabPageControl1.Controls.Add(Me.FileListStatus)
        Me.UltraTabPageControl1.Controls.Add(Me.Splitter1)
        Me.UltraTabPageControl1.Controls.Add(Me.FolderTree)
        resources.ApplyResources(Me.UltraTabPageControl1, "UltraTabPageControl1")
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        '
        'FileGrid
        '
        Me.FileGrid.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FileGrid.DataSource = Me.UltraDataSource1
        Appearance1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Appearance1.FontData, "Appearance1.FontData")
        resources.ApplyResources(Appearance1, "Appearance1")
        CType(Appearance1, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        Me.FileGrid.DisplayLayout.Appearance = Appearance1
        resources.ApplyResources(UltraGridBand1, "UltraGridBand1")
        UltraGridColumn5.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        resources.ApplyResources(UltraGridColumn5, "UltraGridColumn1")
        UltraGridColumn5.Header.VisiblePosition = 6
        UltraGridColumn5.Hidden = True
        UltraGridColumn5.RowLayoutColumnInfo.OriginX = 14
        UltraGridColumn5.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn5.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn5.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn5.RowLayoutColumnInfo.WeightX = 1.0!
        UltraGridColumn6.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn6.Header.VisiblePosition = 7
        UltraGridColumn6.Hidden = True
        UltraGridColumn7.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn7.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn7.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        UltraGridColumn7.Header.Caption = resources.GetString("resource.Caption")
        UltraGridColumn7.Header.VisiblePosition = 1
        UltraGridColumn7.RowLayoutColumnInfo.OriginX = 2
        UltraGridColumn7.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn7.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(101, 18)
        UltraGridColumn7.RowLayoutColumnInfo.PreferredLabelSize = New System.Drawing.Size(100, 20)
        UltraGridColumn7.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn7.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn8.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn8.Header.VisiblePosition = 0
        UltraGridColumn8.Hidden = True
        UltraGridColumn8.Width = 27
        UltraGridColumn9.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn9.Header.VisiblePosition = 3
        UltraGridColumn9.Hidden = True
        UltraGridColumn9.RowLayoutColumnInfo.OriginX = 12
        UltraGridColumn9.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn9.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn9.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn9.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled
        UltraGridColumn9.Width = 48
        UltraGridColumn10.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn10.Header.VisiblePosition = 4
        UltraGridColumn10.Hidden = True
        UltraGridColumn13.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn13.Header.VisiblePosition = 5
        UltraGridColumn13.Hidden = True
        UltraGridColumn14.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn14.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn14.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        resources.ApplyResources(Appearance2, "Appearance2")
        CType(Appearance2, Infragistics.Shared.SubObjectBase).ForceApplyResources = ""
        UltraGridColumn14.CellAppearance = Appearance2
        UltraGridColumn14.Header.Caption = resources.GetString("resource.Caption1")
        UltraGridColumn14.Header.VisiblePosition = 2
        UltraGridColumn14.RowLayoutColumnInfo.OriginX = 6
        UltraGridColumn14.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn14.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(75, 18)
        UltraGridColumn14.RowLayoutColumnInfo.PreferredLabelSize = New System.Drawing.Size(74, 20)
        UltraGridColumn14.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn14.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn14.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled
        UltraGridColumn14.Width = 74
        UltraGridColumn15.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn15.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        resources.ApplyResources(Appearance3, "Appearance3")
        CType(Appearance3, Infragistics.Shared.SubObjectBase).ForceApplyResources = ""
        UltraGridColumn15.CellAppearance = Appearance3
        UltraGridColumn15.Header.VisiblePosition = 8
        UltraGridColumn15.Hidden = True
        UltraGridColumn15.RowLayoutColumnInfo.OriginX = 10
        UltraGridColumn15.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn15.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn15.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn15.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled
        UltraGridColumn17.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn17.Header.VisiblePosition = 13
        UltraGridColumn28.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn28.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        UltraGridColumn28.Header.VisiblePosition = 9
        UltraGridColumn28.Hidden = True
        UltraGridColumn28.RowLayoutColumnInfo.WeightX = 1.0!
        UltraGridColumn29.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn29.AutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.VisibleRows
        UltraGridColumn29.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        resources.ApplyResources(Appearance4, "Appearance4")
        CType(Appearance4, Infragistics.Shared.SubObjectBase).ForceApplyResources = ""
        UltraGridColumn29.CellAppearance = Appearance4
        UltraGridColumn29.Header.Caption = resources.GetString("resource.Caption2")
        UltraGridColumn29.Header.VisiblePosition = 10
        UltraGridColumn29.RowLayoutColumnInfo.OriginX = 4
        UltraGridColumn29.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn29.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(101, 18)
        UltraGridColumn29.RowLayoutColumnInfo.PreferredLabelSize = New System.Drawing.Size(100, 20)
        UltraGridColumn29.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn29.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn29.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled
        UltraGridColumn30.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn30.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        UltraGridColumn30.DataType = GetType(Boolean)
        UltraGridColumn30.Header.VisiblePosition = 11
        UltraGridColumn30.Hidden = True
        UltraGridColumn31.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn31.Header.Caption = resources.GetString("resource.Caption3")
        UltraGridColumn31.Header.VisiblePosition = 12
        UltraGridColumn31.RowLayoutColumnInfo.OriginX = 0
        UltraGridColumn31.RowLayoutColumnInfo.OriginY = 0
        UltraGridColumn31.RowLayoutColumnInfo.PreferredCellSize = New System.Drawing.Size(100, 18)
        UltraGridColumn31.RowLayoutColumnInfo.PreferredLabelSize = New System.Drawing.Size(118, 20)
        UltraGridColumn31.RowLayoutColumnInfo.SpanX = 2
        UltraGridColumn31.RowLayoutColumnInfo.SpanY = 2
        UltraGridColumn31.Width = 200
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8, UltraGridColumn9, UltraGridColumn10, UltraGridColumn13, UltraGridColumn14, UltraGridColumn15, UltraGridColumn17, UltraGridColumn28, UltraGridColumn29, UltraGridColumn30, UltraGridColumn31})
        UltraGridBand1.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
        UltraGridBand1.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
        UltraGridColumn32.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn32.Header.VisiblePosition = 0
        UltraGridColumn32.Hidden = True
        UltraGridColumn33.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn33.Header.VisiblePosition = 1
        UltraGridColumn33.Hidden = True
        UltraGridColumn34.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn34.Header.VisiblePosition = 2
        UltraGridColumn34.Hidden = True
        UltraGridColumn35.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn35.Header.VisiblePosition = 3
        UltraGridColumn35.Hidden = True
        UltraGridColumn36.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn36.Header.VisiblePosition = 4
        UltraGridColumn36.Hidden = True
        UltraGridColumn37.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn37.Header.VisiblePosition = 5
        UltraGridColumn37.Hidden = True
        UltraGridColumn38.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn38.Header.VisiblePosition = 6
        UltraGridColumn38.Hidden = True
        UltraGridColumn39.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn39.Header.VisiblePosition = 7
        UltraGridColumn39.Hidden = True
        UltraGridColumn40.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn40.Header.VisiblePosition = 8
        UltraGridColumn40.Hidden = True
        UltraGridColumn41.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn41.Header.VisiblePosition = 9
        UltraGridColumn41.Hidden = True
        UltraGridColumn42.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn42.Header.VisiblePosition = 10
        UltraGridColumn42.Hidden = True
        UltraGridColumn43.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn43.Header.VisiblePosition = 11
        UltraGridColumn43.Hidden = True
        UltraGridColumn44.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn44.Header.VisiblePosition = 12
        UltraGridColumn44.Hidden = True
        UltraGridColumn45.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn45.Header.VisiblePosition = 13
        UltraGridColumn45.Hidden = True
        UltraGridColumn46.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn46.Header.VisiblePosition = 14
        UltraGridColumn46.Hidden = True
        UltraGridColumn47.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn47.Header.VisiblePosition = 15
        UltraGridColumn47.Hidden = True
        UltraGridColumn25.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn25.Header.VisiblePosition = 16
        UltraGridColumn25.Hidden = True
        UltraGridColumn26.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn26.Header.Caption = resources.GetString("resource.Caption4")
        UltraGridColumn26.Header.VisiblePosition = 17
        UltraGridColumn27.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn27.Header.Caption = resources.GetString("resource.Caption5")
        UltraGridColumn27.Header.VisiblePosition = 18
        UltraGridColumn48.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn48.Header.Caption = resources.GetString("resource.Caption6")
        UltraGridColumn48.Header.VisiblePosition = 19
        UltraGridColumn49.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn49.Header.Caption = resources.GetString("resource.Caption7")
        UltraGridColumn49.Header.VisiblePosition = 20
        UltraGridColumn50.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn50.Header.Caption = resources.GetString("resource.Caption8")
        UltraGridColumn50.Header.VisiblePosition = 21
        UltraGridColumn11.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn11.Header.VisiblePosition = 22
        UltraGridColumn11.Hidden = True
        UltraGridColumn12.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.Append
        UltraGridColumn12.Header.Caption = resources.GetString("resource.Caption9")
        UltraGridColumn12.Header.VisiblePosition = 23
        UltraGridBand2.Columns.AddRange(New Object() {UltraGridColumn32, UltraGridColumn33, UltraGridColumn34, UltraGridColumn35, UltraGridColumn36, UltraGridColumn37, UltraGridColumn38, UltraGridColumn39, UltraGridColumn40, UltraGridColumn41, UltraGridColumn42, UltraGridColumn43, UltraGridColumn44, UltraGridColumn45, UltraGridColumn46, UltraGridColumn47, UltraGridColumn25, UltraGridColumn26, UltraGridColumn27, UltraGridColumn48, UltraGridColumn49, UltraGridColumn50, UltraGridColumn11, UltraGridColumn12})
        UltraGridBand2.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
        Me.FileGrid.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.FileGrid.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
        Appearance5.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        resources.ApplyResources(Appearance5.FontData, "Appearance5.FontData")
        resources.ApplyResources(Appearance5, "Appearance5")
        CType(Appearance5, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        Me.FileGrid.DisplayLayout.CaptionAppearance = Appearance5
        Appearance6.BackColor = System.Drawing.Color.Bisque
        resources.ApplyResources(Appearance6.FontData, "Appearance6.FontData")
        resources.ApplyResources(Appearance6, "Appearance6")
        CType(Appearance6, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        Me.FileGrid.DisplayLayout.GroupByBox.Appearance = Appearance6
        Me.FileGrid.DisplayLayout.GroupByBox.Prompt = resources.GetString("FileGrid.DisplayLayout.GroupByBox.Prompt")
        Me.FileGrid.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.FileGrid.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.FileGrid.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Me.FileGrid.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        Me.FileGrid.DisplayLayout.Override.MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.Always
        Me.FileGrid.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.AutoFree
        Me.FileGrid.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
        Me.FileGrid.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.FileGrid.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
        Me.FileGrid.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        resources.ApplyResources(Me.FileGrid, "FileGrid")
        Me.FileGrid.ImageList = Me.Icons16x16
        Me.FileGrid.Name = "FileGrid"
        '
        'UltraDataSource1
        '
        UltraDataBand1.Columns.AddRange(New Object() {UltraDataColumn3, UltraDataColumn5, UltraDataColumn10, UltraDataColumn11, UltraDataColumn12, UltraDataColumn13, UltraDataColumn14, UltraDataColumn15, UltraDataColumn16, UltraDataColumn4, UltraDataColumn6, UltraDataColumn7, UltraDataColumn8, UltraDataColumn9, UltraDataColumn17, UltraDataColumn18})
        Me.UltraDataSource1.Band.ChildBands.AddRange(New Object() {UltraDataBand1})
        Me.UltraDataSource1.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn19, UltraDataColumn20, UltraDataColumn21, UltraDataColumn22, UltraDataColumn23, UltraDataColumn24, UltraDataColumn25, UltraDataColumn26})
        Me.UltraDataSource1.Band.Key = "FileActions"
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
        'FileListStatus
        '
        resources.ApplyResources(Me.FileListStatus, "FileListStatus")
        Me.FileListStatus.Name = "FileListStatus"
        '
        'Splitter1
        '
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = False
        '
        'FolderTree
        '
        resources.ApplyResources(Me.FolderTree, "FolderTree")
        Me.FolderTree.HideSelection = False
        Me.FolderTree.ImageList = Me.Icons16x16
        Me.FolderTree.Name = "FolderTree"
        UltraTree_Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.None
        UltraTree_Override1.Sort = Infragistics.Win.UltraWinTree.SortType.None
        Me.FolderTree.Override = UltraTree_Override1
        Me.FolderTree.SettingsKey = "FSyncPreview.FolderTree"
        Me.FolderTree.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.Standard
        '
        'UltraTabPageControl2
        '
        resources.ApplyResources(Me.UltraTabPageControl2, "UltraTabPageControl2")
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.nudMaxActions)
        Me.UltraTabPageControl3.Controls.Add(Me.Label1)
        Me.UltraTabPageControl3.Controls.Add(Me.UltraGroupBox1)
        Me.UltraTabPageControl3.Controls.Add(Me.Label2)
        Me.UltraTabPageControl3.Controls.Add(Me.lvwRootList)
        resources.ApplyResources(Me.UltraTabPageControl3, "UltraTabPageControl3")
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        '
        'nudMaxActions
        '
        resources.ApplyResources(Me.nudMaxActions, "nudMaxActions")
        Me.nudMaxActions.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudMaxActions.MaskInput = "nnnnnnnnn"
        Me.nudMaxActions.MaxValue = 999999999
        Me.nudMaxActions.MinValue = 100
        Me.nudMaxActions.Name = "nudMaxActions"
        Me.nudMaxActions.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxActions.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.nudMaxActions.Value = 5000
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'UltraGroupBox1
        '
        Me.UltraGroupBox1.BackColorInternal = System.Drawing.Color.Transparent
        Appearance7.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance7.BackColor2 = System.Drawing.SystemColors.Control
        Appearance7.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        resources.ApplyResources(Appearance7.FontData, "Appearance7.FontData")
        resources.ApplyResources(Appearance7, "Appearance7")
        CType(Appearance7, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        Me.UltraGroupBox1.ContentAreaAppearance = Appearance7
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplayAdds)
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplayReplaces)
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplayDeletes)
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplayAlters)
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplayErrors)
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplaySource)
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplayNoAction)
        Me.UltraGroupBox1.Controls.Add(Me.chkDisplayFolders)
        Me.UltraGroupBox1.Controls.Add(Me.cmdClearAll)
        Me.UltraGroupBox1.Controls.Add(Me.cmdSetAll)
        resources.ApplyResources(Me.UltraGroupBox1, "UltraGroupBox1")
        Me.UltraGroupBox1.Name = "UltraGroupBox1"
        Me.UltraGroupBox1.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.VisualStudio2005
        '
        'chkDisplayAdds
        '
        Me.chkDisplayAdds.Checked = True
        Me.chkDisplayAdds.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplayAdds, "chkDisplayAdds")
        Me.chkDisplayAdds.Name = "chkDisplayAdds"
        '
        'chkDisplayReplaces
        '
        Me.chkDisplayReplaces.Checked = True
        Me.chkDisplayReplaces.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplayReplaces, "chkDisplayReplaces")
        Me.chkDisplayReplaces.Name = "chkDisplayReplaces"
        '
        'chkDisplayDeletes
        '
        Me.chkDisplayDeletes.Checked = True
        Me.chkDisplayDeletes.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplayDeletes, "chkDisplayDeletes")
        Me.chkDisplayDeletes.Name = "chkDisplayDeletes"
        '
        'chkDisplayAlters
        '
        Me.chkDisplayAlters.Checked = True
        Me.chkDisplayAlters.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplayAlters, "chkDisplayAlters")
        Me.chkDisplayAlters.Name = "chkDisplayAlters"
        '
        'chkDisplayErrors
        '
        Me.chkDisplayErrors.Checked = True
        Me.chkDisplayErrors.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplayErrors, "chkDisplayErrors")
        Me.chkDisplayErrors.Name = "chkDisplayErrors"
        '
        'chkDisplaySource
        '
        Me.chkDisplaySource.Checked = True
        Me.chkDisplaySource.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplaySource, "chkDisplaySource")
        Me.chkDisplaySource.Name = "chkDisplaySource"
        '
        'chkDisplayNoAction
        '
        Me.chkDisplayNoAction.Checked = True
        Me.chkDisplayNoAction.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplayNoAction, "chkDisplayNoAction")
        Me.chkDisplayNoAction.Name = "chkDisplayNoAction"
        Me.ToolTip1.SetToolTip(Me.chkDisplayNoAction, resources.GetString("chkDisplayNoAction.ToolTip"))
        '
        'chkDisplayFolders
        '
        Me.chkDisplayFolders.Checked = True
        Me.chkDisplayFolders.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkDisplayFolders, "chkDisplayFolders")
        Me.chkDisplayFolders.Name = "chkDisplayFolders"
        '
        'cmdClearAll
        '
        resources.ApplyResources(Me.cmdClearAll, "cmdClearAll")
        Me.cmdClearAll.BackColorInternal = System.Drawing.Color.Transparent
        Me.cmdClearAll.Name = "cmdClearAll"
        '
        'cmdSetAll
        '
        resources.ApplyResources(Me.cmdSetAll, "cmdSetAll")
        Me.cmdSetAll.BackColorInternal = System.Drawing.Color.Transparent
        Me.cmdSetAll.Name = "cmdSetAll"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Name = "Label2"
        '
        'lvwRootList
        '
        Me.lvwRootList.AllowColumnReorder = True
        resources.ApplyResources(Me.lvwRootList, "lvwRootList")
        Me.lvwRootList.CheckBoxes = True
        Me.lvwRootList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.RelName, Me.Agent, Me.RootPath, Me.RelationId, Me.RootPathId})
        Me.lvwRootList.FullRowSelect = True
        Me.lvwRootList.Name = "lvwRootList"
        Me.lvwRootList.UseCompatibleStateImageBehavior = False
        Me.lvwRootList.View = System.Windows.Forms.View.Details
        '
        'RelName
        '
        resources.ApplyResources(Me.RelName, "RelName")
        '
        'Agent
        '
        resources.ApplyResources(Me.Agent, "Agent")
        '
        'RootPath
        '
        resources.ApplyResources(Me.RootPath, "RootPath")
        '
        'RelationId
        '
        resources.ApplyResources(Me.RelationId, "RelationId")
        '
        'RootPathId
        '
        resources.ApplyResources(Me.RootPathId, "RootPathId")
        '
        'lblPleaseWait
        '
        resources.ApplyResources(Me.lblPleaseWait, "lblPleaseWait")
        Me.lblPleaseWait.BackColor = System.Drawing.Color.Transparent
        Me.lblPleaseWait.Name = "lblPleaseWait"
        '
        'ToolIcons24x24
        '
        Me.ToolIcons24x24.ImageStream = CType(resources.GetObject("ToolIcons24x24.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolIcons24x24.TransparentColor = System.Drawing.Color.Navy
        Me.ToolIcons24x24.Images.SetKeyName(0, "")
        Me.ToolIcons24x24.Images.SetKeyName(1, "")
        Me.ToolIcons24x24.Images.SetKeyName(2, "")
        '
        'StatusBar
        '
        resources.ApplyResources(Me.StatusBar, "StatusBar")
        Me.StatusBar.Name = "StatusBar"
        resources.ApplyResources(UltraStatusPanel1, "UltraStatusPanel1")
        UltraStatusPanel1.Key = "Status"
        UltraStatusPanel1.MinWidth = 20
        UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
        UltraStatusPanel1.Width = 212
        UltraStatusPanel1.WrapText = Infragistics.Win.DefaultableBoolean.[False]
        resources.ApplyResources(UltraStatusPanel2, "UltraStatusPanel2")
        UltraStatusPanel2.Key = "Errors"
        UltraStatusPanel2.MinWidth = 0
        UltraStatusPanel2.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel2.Visible = False
        UltraStatusPanel2.Width = 54
        resources.ApplyResources(UltraStatusPanel3, "UltraStatusPanel3")
        UltraStatusPanel3.Key = "Exceptions"
        UltraStatusPanel3.MinWidth = 0
        UltraStatusPanel3.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel3.Visible = False
        UltraStatusPanel3.Width = 79
        resources.ApplyResources(UltraStatusPanel4, "UltraStatusPanel4")
        UltraStatusPanel4.Key = "Files"
        UltraStatusPanel4.MinWidth = 0
        UltraStatusPanel4.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel4.Visible = False
        UltraStatusPanel4.Width = 104
        resources.ApplyResources(UltraStatusPanel5, "UltraStatusPanel5")
        UltraStatusPanel5.Key = "Bytes"
        UltraStatusPanel5.MinWidth = 0
        UltraStatusPanel5.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel5.Visible = False
        UltraStatusPanel5.Width = 108
        resources.ApplyResources(UltraStatusPanel6, "UltraStatusPanel6")
        UltraStatusPanel6.Key = "ToDelete"
        UltraStatusPanel6.MinWidth = 0
        UltraStatusPanel6.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel6.Visible = False
        UltraStatusPanel7.Key = "Scanned"
        UltraStatusPanel7.MinWidth = 0
        UltraStatusPanel7.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        resources.ApplyResources(UltraStatusPanel7, "UltraStatusPanel7")
        UltraStatusPanel7.Visible = False
        UltraStatusPanel7.Width = 95
        Me.StatusBar.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3, UltraStatusPanel4, UltraStatusPanel5, UltraStatusPanel6, UltraStatusPanel7})
        '
        'TabControl
        '
        Appearance8.BackColor = System.Drawing.SystemColors.Control
        Appearance8.BackColor2 = System.Drawing.SystemColors.ControlLightLight
        Appearance8.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        resources.ApplyResources(Appearance8.FontData, "Appearance8.FontData")
        resources.ApplyResources(Appearance8, "Appearance8")
        CType(Appearance8, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        Me.TabControl.Appearance = Appearance8
        Appearance9.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance9.BackColor2 = System.Drawing.SystemColors.Control
        Appearance9.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        resources.ApplyResources(Appearance9.FontData, "Appearance9.FontData")
        resources.ApplyResources(Appearance9, "Appearance9")
        CType(Appearance9, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        Me.TabControl.ClientAreaAppearance = Appearance9
        Me.TabControl.Controls.Add(Me.UltraTabSharedControlsPage2)
        Me.TabControl.Controls.Add(Me.UltraTabPageControl1)
        Me.TabControl.Controls.Add(Me.UltraTabPageControl2)
        Me.TabControl.Controls.Add(Me.UltraTabPageControl3)
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SharedControlsPage = Me.UltraTabSharedControlsPage2
        Me.TabControl.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VisualStudio2005
        Me.TabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowSizeToFit
        UltraTab1.Key = "Tree"
        UltraTab1.TabPage = Me.UltraTabPageControl1
        resources.ApplyResources(UltraTab1, "UltraTab1")
        CType(UltraTab1, Infragistics.Shared.SubObjectBase).ForceApplyResources = ""
        UltraTab2.Key = "Actions"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        resources.ApplyResources(UltraTab2, "UltraTab2")
        CType(UltraTab2, Infragistics.Shared.SubObjectBase).ForceApplyResources = ""
        UltraTab3.Key = "Filter"
        UltraTab3.TabPage = Me.UltraTabPageControl3
        resources.ApplyResources(UltraTab3, "UltraTab3")
        CType(UltraTab3, Infragistics.Shared.SubObjectBase).ForceApplyResources = ""
        Me.TabControl.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        '
        'UltraTabSharedControlsPage2
        '
        resources.ApplyResources(Me.UltraTabSharedControlsPage2, "UltraTabSharedControlsPage2")
        Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
        '
        'ToolIcons16x16
        '
        Me.ToolIcons16x16.ImageStream = CType(resources.GetObject("ToolIcons16x16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolIcons16x16.TransparentColor = System.Drawing.Color.Navy
        Me.ToolIcons16x16.Images.SetKeyName(0, "")
        Me.ToolIcons16x16.Images.SetKeyName(1, "")
        Me.ToolIcons16x16.Images.SetKeyName(2, "")
        Me.ToolIcons16x16.Images.SetKeyName(3, "")
        Me.ToolIcons16x16.Images.SetKeyName(4, "")
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "SELECT     FileActions.*" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FROM         FileActions"
        Me.SqlSelectCommand1.Connection = Me.SqlConnection1
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "Data Source=.\SQLExpress;Initial Catalog=EvriNor5_QA;Integrated Security=True"
        Me.SqlConnection1.FireInfoMessageEventOnUserErrors = False
        '
        'SqlInsertCommand1
        '
        Me.SqlInsertCommand1.CommandText = resources.GetString("SqlInsertCommand1.CommandText")
        Me.SqlInsertCommand1.Connection = Me.SqlConnection1
        Me.SqlInsertCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@ArchiveVersion", System.Data.SqlDbType.Int, 0, "ArchiveVersion"), New System.Data.SqlClient.SqlParameter("@ExecId", System.Data.SqlDbType.Int, 0, "ExecId"), New System.Data.SqlClient.SqlParameter("@FileId", System.Data.SqlDbType.Int, 0, "FileId"), New System.Data.SqlClient.SqlParameter("@FileName", System.Data.SqlDbType.NVarChar, 0, "FileName"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 0, "Flags"), New System.Data.SqlClient.SqlParameter("@Method", System.Data.SqlDbType.TinyInt, 0, "Method"), New System.Data.SqlClient.SqlParameter("@NodeId", System.Data.SqlDbType.Int, 0, "NodeId"), New System.Data.SqlClient.SqlParameter("@RelationId", System.Data.SqlDbType.Int, 0, "RelationId"), New System.Data.SqlClient.SqlParameter("@RuleNumber", System.Data.SqlDbType.SmallInt, 0, "RuleNumber"), New System.Data.SqlClient.SqlParameter("@SaveHistory", System.Data.SqlDbType.Bit, 0, "SaveHistory")})
        '
        'SqlUpdateCommand1
        '
        Me.SqlUpdateCommand1.CommandText = "UPDATE    FileActions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "SET              ArchiveVersion = @ArchiveVersion, Flag" & _
            "s = @Flags" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WHERE     (FileId = @Original_FileId) AND (RelationId = @O" & _
            "riginal_RelationId)"
        Me.SqlUpdateCommand1.Connection = Me.SqlConnection1
        Me.SqlUpdateCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@ArchiveVersion", System.Data.SqlDbType.Int, 4, "ArchiveVersion"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@Original_FileId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RelationId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RelationId", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlDeleteCommand1
        '
        Me.SqlDeleteCommand1.CommandText = resources.GetString("SqlDeleteCommand1.CommandText")
        Me.SqlDeleteCommand1.Connection = Me.SqlConnection1
        Me.SqlDeleteCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_ArchiveVersion", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ArchiveVersion", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ExecId", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ExecId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_FileId", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_FileName", System.Data.SqlDbType.NVarChar, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileName", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Method", System.Data.SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Method", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_NodeId", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "NodeId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RelationId", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RelationId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RuleNumber", System.Data.SqlDbType.SmallInt, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RuleNumber", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_SaveHistory", System.Data.SqlDbType.Bit, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "SaveHistory", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FdaSQLFileActions
        '
        Me.FdaSQLFileActions.DeleteCommand = Me.SqlDeleteCommand1
        Me.FdaSQLFileActions.InsertCommand = Me.SqlInsertCommand1
        Me.FdaSQLFileActions.SelectCommand = Me.SqlSelectCommand1
        Me.FdaSQLFileActions.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "FileActions", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ArchiveVersion", "ArchiveVersion"), New System.Data.Common.DataColumnMapping("ExecId", "ExecId"), New System.Data.Common.DataColumnMapping("FileId", "FileId"), New System.Data.Common.DataColumnMapping("FileName", "FileName"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("Method", "Method"), New System.Data.Common.DataColumnMapping("NodeId", "NodeId"), New System.Data.Common.DataColumnMapping("RelationId", "RelationId"), New System.Data.Common.DataColumnMapping("RuleNumber", "RuleNumber"), New System.Data.Common.DataColumnMapping("SaveHistory", "SaveHistory")})})
        Me.FdaSQLFileActions.UpdateCommand = Me.SqlUpdateCommand1
        '
        'SqlSelectCommand2
        '
        Me.SqlSelectCommand2.CommandText = "SELECT     FileHistory.*" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FROM         FileHistory"
        Me.SqlSelectCommand2.Connection = Me.SqlConnection1
        '
        'SqlInsertCommand2
        '
        Me.SqlInsertCommand2.CommandText = resources.GetString("SqlInsertCommand2.CommandText")
        Me.SqlInsertCommand2.Connection = Me.SqlConnection1
        Me.SqlInsertCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@AlterDate", System.Data.SqlDbType.Money, 0, "AlterDate"), New System.Data.SqlClient.SqlParameter("@Attributes", System.Data.SqlDbType.Int, 0, "Attributes"), New System.Data.SqlClient.SqlParameter("@CreateDate", System.Data.SqlDbType.Money, 0, "CreateDate"), New System.Data.SqlClient.SqlParameter("@DirAction", System.Data.SqlDbType.TinyInt, 0, "DirAction"), New System.Data.SqlClient.SqlParameter("@FileAction", System.Data.SqlDbType.TinyInt, 0, "FileAction"), New System.Data.SqlClient.SqlParameter("@FileId", System.Data.SqlDbType.Int, 0, "FileId"), New System.Data.SqlClient.SqlParameter("@FileName", System.Data.SqlDbType.NVarChar, 0, "FileName"), New System.Data.SqlClient.SqlParameter("@FileSize", System.Data.SqlDbType.Money, 0, "FileSize"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 0, "Flags"), New System.Data.SqlClient.SqlParameter("@OrigAttr", System.Data.SqlDbType.Int, 0, "OrigAttr"), New System.Data.SqlClient.SqlParameter("@OrigDate", System.Data.SqlDbType.Money, 0, "OrigDate"), New System.Data.SqlClient.SqlParameter("@OrigDirAction", System.Data.SqlDbType.TinyInt, 0, "OrigDirAction"), New System.Data.SqlClient.SqlParameter("@OrigFileAction", System.Data.SqlDbType.TinyInt, 0, "OrigFileAction"), New System.Data.SqlClient.SqlParameter("@RelationId", System.Data.SqlDbType.Int, 0, "RelationId"), New System.Data.SqlClient.SqlParameter("@RootNumber", System.Data.SqlDbType.SmallInt, 0, "RootNumber")})
        '
        'SqlUpdateCommand2
        '
        Me.SqlUpdateCommand2.CommandText = resources.GetString("SqlUpdateCommand2.CommandText")
        Me.SqlUpdateCommand2.Connection = Me.SqlConnection1
        Me.SqlUpdateCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@DirAction", System.Data.SqlDbType.TinyInt, 1, "DirAction"), New System.Data.SqlClient.SqlParameter("@FileAction", System.Data.SqlDbType.TinyInt, 1, "FileAction"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@OrigDirAction", System.Data.SqlDbType.TinyInt, 1, "OrigDirAction"), New System.Data.SqlClient.SqlParameter("@OrigFileAction", System.Data.SqlDbType.TinyInt, 1, "OrigFileAction"), New System.Data.SqlClient.SqlParameter("@Original_FileId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RelationId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RelationId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RootNumber", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RootNumber", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlDeleteCommand2
        '
        Me.SqlDeleteCommand2.CommandText = resources.GetString("SqlDeleteCommand2.CommandText")
        Me.SqlDeleteCommand2.Connection = Me.SqlConnection1
        Me.SqlDeleteCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_AlterDate", System.Data.SqlDbType.Money, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AlterDate", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Attributes", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Attributes", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_CreateDate", System.Data.SqlDbType.Money, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "CreateDate", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_DirAction", System.Data.SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "DirAction", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_FileAction", System.Data.SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileAction", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_FileId", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_FileName", System.Data.SqlDbType.NVarChar, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileName", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_FileSize", System.Data.SqlDbType.Money, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FileSize", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_OrigAttr", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "OrigAttr", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_OrigDate", System.Data.SqlDbType.Money, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "OrigDate", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_OrigDirAction", System.Data.SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "OrigDirAction", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_OrigFileAction", System.Data.SqlDbType.TinyInt, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "OrigFileAction", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RelationId", System.Data.SqlDbType.Int, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RelationId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RootNumber", System.Data.SqlDbType.SmallInt, 0, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RootNumber", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FdaSqlFileHistory
        '
        Me.FdaSqlFileHistory.DeleteCommand = Me.SqlDeleteCommand2
        Me.FdaSqlFileHistory.InsertCommand = Me.SqlInsertCommand2
        Me.FdaSqlFileHistory.SelectCommand = Me.SqlSelectCommand2
        Me.FdaSqlFileHistory.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "FileHistory", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AlterDate", "AlterDate"), New System.Data.Common.DataColumnMapping("Attributes", "Attributes"), New System.Data.Common.DataColumnMapping("CreateDate", "CreateDate"), New System.Data.Common.DataColumnMapping("DirAction", "DirAction"), New System.Data.Common.DataColumnMapping("FileAction", "FileAction"), New System.Data.Common.DataColumnMapping("FileId", "FileId"), New System.Data.Common.DataColumnMapping("FileName", "FileName"), New System.Data.Common.DataColumnMapping("FileSize", "FileSize"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("OrigAttr", "OrigAttr"), New System.Data.Common.DataColumnMapping("OrigDate", "OrigDate"), New System.Data.Common.DataColumnMapping("OrigDirAction", "OrigDirAction"), New System.Data.Common.DataColumnMapping("OrigFileAction", "OrigFileAction"), New System.Data.Common.DataColumnMapping("RelationId", "RelationId"), New System.Data.Common.DataColumnMapping("RootNumber", "RootNumber")})})
        Me.FdaSqlFileHistory.UpdateCommand = Me.SqlUpdateCommand2
        '
        '_FSyncPreview_Toolbars_Dock_Area_Left
        '
        Me._FSyncPreview_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSyncPreview_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSyncPreview_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._FSyncPreview_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSyncPreview_Toolbars_Dock_Area_Left, "_FSyncPreview_Toolbars_Dock_Area_Left")
        Me._FSyncPreview_Toolbars_Dock_Area_Left.Name = "_FSyncPreview_Toolbars_Dock_Area_Left"
        Me._FSyncPreview_Toolbars_Dock_Area_Left.ToolbarsManager = Me.menuAbout
        '
        'menuAbout
        '
        Me.menuAbout.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.[True]
        Me.menuAbout.DesignerFlags = 1
        Me.menuAbout.DockWithinContainer = Me
        Me.menuAbout.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.menuAbout.ImageListLarge = Me.ToolIcons24x24
        Me.menuAbout.ImageListSmall = Me.ToolIcons16x16
        Me.menuAbout.ImageSizeLarge = New System.Drawing.Size(24, 24)
        Me.menuAbout.LockToolbars = True
        Me.menuAbout.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.UnfoldDown
        Me.menuAbout.ShowFullMenusDelay = 500
        Me.menuAbout.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.VisualStudio2005
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.IsMainMenuBar = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool1, PopupMenuTool2, PopupMenuTool3, PopupMenuTool4})
        resources.ApplyResources(UltraToolbar1, "UltraToolbar1")
        UltraToolbar2.DockedColumn = 0
        UltraToolbar2.DockedRow = 1
        UltraToolbar2.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool4, LabelTool1})
        UltraToolbar2.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar2.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar2.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar2.Settings.FillEntireRow = Infragistics.Win.DefaultableBoolean.[True]
        resources.ApplyResources(UltraToolbar2, "UltraToolbar2")
        Me.menuAbout.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1, UltraToolbar2})
        resources.ApplyResources(ButtonTool5.SharedPropsInternal, "ButtonTool5.SharedPropsInternal")
        CType(ButtonTool5, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        Appearance10.Image = 1
        resources.ApplyResources(Appearance10.FontData, "Appearance10.FontData")
        resources.ApplyResources(Appearance10, "Appearance10")
        CType(Appearance10, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        ButtonTool6.SharedPropsInternal.AppearancesSmall.Appearance = Appearance10
        resources.ApplyResources(ButtonTool6.SharedPropsInternal, "ButtonTool6.SharedPropsInternal")
        ButtonTool6.SharedPropsInternal.Enabled = False
        CType(ButtonTool6, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        Appearance11.Image = 3
        resources.ApplyResources(Appearance11.FontData, "Appearance11.FontData")
        resources.ApplyResources(Appearance11, "Appearance11")
        CType(Appearance11, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        ButtonTool7.SharedPropsInternal.AppearancesSmall.Appearance = Appearance11
        resources.ApplyResources(ButtonTool7.SharedPropsInternal, "ButtonTool7.SharedPropsInternal")
        CType(ButtonTool7, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool8.SharedPropsInternal, "ButtonTool8.SharedPropsInternal")
        CType(ButtonTool8, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool9.SharedPropsInternal, "ButtonTool9.SharedPropsInternal")
        CType(ButtonTool9, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool10.SharedPropsInternal, "ButtonTool10.SharedPropsInternal")
        CType(ButtonTool10, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        PopupMenuTool5.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented
        resources.ApplyResources(PopupMenuTool5.SharedPropsInternal, "PopupMenuTool5.SharedPropsInternal")
        PopupMenuTool5.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool11, ButtonTool12})
        CType(PopupMenuTool5, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        StateButtonTool1.Checked = True
        StateButtonTool1.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
        resources.ApplyResources(StateButtonTool1.SharedPropsInternal, "StateButtonTool1.SharedPropsInternal")
        CType(StateButtonTool1, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        Appearance12.Image = 4
        resources.ApplyResources(Appearance12.FontData, "Appearance12.FontData")
        resources.ApplyResources(Appearance12, "Appearance12")
        CType(Appearance12, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        ButtonTool13.SharedPropsInternal.AppearancesSmall.Appearance = Appearance12
        resources.ApplyResources(ButtonTool13.SharedPropsInternal, "ButtonTool13.SharedPropsInternal")
        CType(ButtonTool13, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool14.SharedPropsInternal, "ButtonTool14.SharedPropsInternal")
        CType(ButtonTool14, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool15.SharedPropsInternal, "ButtonTool15.SharedPropsInternal")
        CType(ButtonTool15, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(PopupMenuTool6.SharedPropsInternal, "PopupMenuTool6.SharedPropsInternal")
        PopupMenuTool6.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool16, ButtonTool17})
        CType(PopupMenuTool6, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool18.SharedPropsInternal, "ButtonTool18.SharedPropsInternal")
        CType(ButtonTool18, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool19.SharedPropsInternal, "ButtonTool19.SharedPropsInternal")
        CType(ButtonTool19, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(PopupMenuTool7.SharedPropsInternal, "PopupMenuTool7.SharedPropsInternal")
        PopupMenuTool7.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool20, ButtonTool21, ButtonTool22})
        CType(PopupMenuTool7, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        Appearance13.Image = 2
        resources.ApplyResources(Appearance13.FontData, "Appearance13.FontData")
        resources.ApplyResources(Appearance13, "Appearance13")
        CType(Appearance13, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        ButtonTool23.SharedPropsInternal.AppearancesSmall.Appearance = Appearance13
        resources.ApplyResources(ButtonTool23.SharedPropsInternal, "ButtonTool23.SharedPropsInternal")
        ButtonTool23.SharedPropsInternal.Enabled = False
        CType(ButtonTool23, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool24.SharedPropsInternal, "ButtonTool24.SharedPropsInternal")
        CType(ButtonTool24, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool25.SharedPropsInternal, "ButtonTool25.SharedPropsInternal")
        CType(ButtonTool25, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        Appearance14.Image = 0
        resources.ApplyResources(Appearance14.FontData, "Appearance14.FontData")
        resources.ApplyResources(Appearance14, "Appearance14")
        CType(Appearance14, Infragistics.Shared.SubObjectBase).ForceApplyResources = "FontData|"
        ButtonTool26.SharedPropsInternal.AppearancesSmall.Appearance = Appearance14
        resources.ApplyResources(ButtonTool26.SharedPropsInternal, "ButtonTool26.SharedPropsInternal")
        ButtonTool26.SharedPropsInternal.Enabled = False
        CType(ButtonTool26, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool27.SharedPropsInternal, "ButtonTool27.SharedPropsInternal")
        CType(ButtonTool27, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        PopupMenuTool8.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented
        resources.ApplyResources(PopupMenuTool8.SharedPropsInternal, "PopupMenuTool8.SharedPropsInternal")
        PopupMenuTool8.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool28, ButtonTool29})
        CType(PopupMenuTool8, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ButtonTool30.SharedPropsInternal, "ButtonTool30.SharedPropsInternal")
        CType(ButtonTool30, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(PopupMenuTool9.SharedPropsInternal, "PopupMenuTool9.SharedPropsInternal")
        StateButtonTool2.Checked = True
        StateButtonTool2.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark
        PopupMenuTool9.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool31, StateButtonTool2, ButtonTool32, ButtonTool33, ButtonTool34, ButtonTool35})
        CType(PopupMenuTool9, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(LabelTool2.SharedPropsInternal, "LabelTool2.SharedPropsInternal")
        CType(LabelTool2, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(PopupMenuTool10.SharedPropsInternal, "PopupMenuTool10.SharedPropsInternal")
        PopupMenuTool10.SharedPropsInternal.Enabled = False
        PopupMenuTool10.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool36, ButtonTool37, PopupMenuTool11, PopupMenuTool12, ButtonTool38, ButtonTool39, ButtonTool40})
        CType(PopupMenuTool10, Infragistics.Shared.SubObjectBase).ForceApplyResources = "SharedPropsInternal"
        Me.menuAbout.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool5, ButtonTool6, ButtonTool7, ButtonTool8, ButtonTool9, ButtonTool10, PopupMenuTool5, StateButtonTool1, ButtonTool13, ButtonTool14, ButtonTool15, PopupMenuTool6, ButtonTool18, ButtonTool19, PopupMenuTool7, ButtonTool23, ButtonTool24, ButtonTool25, ButtonTool26, ButtonTool27, PopupMenuTool8, ButtonTool30, PopupMenuTool9, LabelTool2, PopupMenuTool10})
        '
        '_FSyncPreview_Toolbars_Dock_Area_Right
        '
        Me._FSyncPreview_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSyncPreview_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSyncPreview_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FSyncPreview_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSyncPreview_Toolbars_Dock_Area_Right, "_FSyncPreview_Toolbars_Dock_Area_Right")
        Me._FSyncPreview_Toolbars_Dock_Area_Right.Name = "_FSyncPreview_Toolbars_Dock_Area_Right"
        Me._FSyncPreview_Toolbars_Dock_Area_Right.ToolbarsManager = Me.menuAbout
        '
        '_FSyncPreview_Toolbars_Dock_Area_Top
        '
        Me._FSyncPreview_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSyncPreview_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSyncPreview_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FSyncPreview_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSyncPreview_Toolbars_Dock_Area_Top, "_FSyncPreview_Toolbars_Dock_Area_Top")
        Me._FSyncPreview_Toolbars_Dock_Area_Top.Name = "_FSyncPreview_Toolbars_Dock_Area_Top"
        Me._FSyncPreview_Toolbars_Dock_Area_Top.ToolbarsManager = Me.menuAbout
        '
        '_FSyncPreview_Toolbars_Dock_Area_Bottom
        '
        Me._FSyncPreview_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._FSyncPreview_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(215, Byte), Integer))
        Me._FSyncPreview_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FSyncPreview_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._FSyncPreview_Toolbars_Dock_Area_Bottom, "_FSyncPreview_Toolbars_Dock_Area_Bottom")
        Me._FSyncPreview_Toolbars_Dock_Area_Bottom.Name = "_FSyncPreview_Toolbars_Dock_Area_Bottom"
        Me._FSyncPreview_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.menuAbout
        '
        'FSyncPreview
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.lblPleaseWait)
        Me.Controls.Add(Me._FSyncPreview_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._FSyncPreview_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._FSyncPreview_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._FSyncPreview_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusBar)
        Me.Name = ModuleName
        Me.UltraTabPageControl1.ResumeLayout(False)
        CType(Me.FileGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDataSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FolderTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.UltraTabPageControl3.PerformLayout()
        CType(Me.nudMaxActions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraGroupBox1.ResumeLayout(False)
        CType(Me.chkDisplayAdds, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisplayReplaces, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisplayDeletes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisplayAlters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisplayErrors, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisplaySource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisplayNoAction, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDisplayFolders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl.ResumeLayout(False)
        CType(Me.menuAbout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
