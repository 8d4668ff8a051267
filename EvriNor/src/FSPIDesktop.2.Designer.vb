Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports SyncCommonLib

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart2()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIDesktop))
		Dim ButtonTool102 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RelationWiz")
		Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool103 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ScheduleWiz")
		Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool104 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MonitorWiz")
		Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool105 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RuleWiz")
		Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool106 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Preview")
		Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool107 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Run")
		Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool108 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RestoreWiz")
		Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool109 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
		Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool110 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
		Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool111 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
		Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool112 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Stop")
		Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool113 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("JobLog")
		Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool114 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Schedulers")
		Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim PopupMenuTool7 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFile")
		Dim PopupMenuTool8 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFileNew")
		Dim PopupMenuTool9 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFileDB")
		Dim ButtonTool115 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Preview")
		Dim ButtonTool116 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Run")
		Dim ButtonTool117 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TrialRun")
		Dim ButtonTool118 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Stop")
		Dim ButtonTool119 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rescan")
		Dim ButtonTool120 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileExit")
		Dim PopupMenuTool10 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFileNew")
		Dim ButtonTool121 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewGroupFolder")
		Dim ButtonTool122 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RelationWiz")
		Dim ButtonTool123 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RestoreWiz")
		Dim ButtonTool124 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("RuleWiz")
		Dim PopupMenuTool11 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFileInsertRule")
		Dim ButtonTool125 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ScheduleWiz")
		Dim ButtonTool126 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MonitorWiz")
		Dim PopupMenuTool12 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFileInsertRule")
		Dim Appearance116 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance117 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool127 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileInsertRuleBefore")
		Dim ButtonTool128 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileInsertRuleAfter")
		Dim ButtonTool129 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileInsertRuleBefore")
		Dim Appearance118 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance119 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool130 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileInsertRuleAfter")
		Dim Appearance120 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim Appearance121 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim PopupMenuTool13 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFileDB")
		Dim ButtonTool131 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBOpen")
		Dim ButtonTool132 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBCreate")
		Dim ButtonTool133 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBCompact")
		Dim ButtonTool134 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBCopy")
		Dim ListTool1 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("MRUList")
		Dim ButtonTool135 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBOpen")
		Dim ButtonTool136 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBCreate")
		Dim ButtonTool137 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBCompact")
		Dim ButtonTool138 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileDBCopy")
		Dim ButtonTool139 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuFileExit")
		Dim PopupMenuTool14 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuEdit")
		Dim ButtonTool140 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
		Dim ButtonTool141 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
		Dim ButtonTool142 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
		Dim ButtonTool143 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuEditImport")
		Dim ButtonTool144 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuEditExport")
		Dim ButtonTool145 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuEditImport")
		Dim ButtonTool146 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuEditExport")
		Dim PopupMenuTool15 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuView")
		Dim ButtonTool147 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuViewRefresh")
		Dim ButtonTool148 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("JobStatusD")
		Dim ButtonTool149 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EnterpriseStatus")
		Dim ButtonTool150 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LastJobLog")
		Dim ButtonTool151 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("JobLog")
		Dim StateButtonTool2 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowTooltips", "")
		Dim ButtonTool152 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuViewRefresh")
		Dim PopupMenuTool16 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuTools")
		Dim ButtonTool153 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuToolsServSet")
		Dim ButtonTool154 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportSPIAgentSettings")
		Dim ButtonTool155 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportRelations")
		Dim ButtonTool156 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Schedulers")
		Dim ButtonTool157 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuToolsAlerts")
		Dim ButtonTool158 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Archive")
		Dim ButtonTool159 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AgentConfig")
		Dim ButtonTool160 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuToolsOptions")
		Dim ButtonTool161 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuToolsServSet")
		Dim Appearance122 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool162 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuToolsAlerts")
		Dim Appearance123 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool163 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Archive")
		Dim Appearance124 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool164 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuToolsOptions")
		Dim Appearance125 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim PopupMenuTool17 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuHelp")
		Dim ButtonTool165 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuHelpContents")
		Dim ButtonTool166 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpIndex")
		Dim ButtonTool167 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpSearch")
		Dim ButtonTool168 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("License")
		Dim ButtonTool169 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Updates")
		Dim ButtonTool170 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Web")
		Dim ButtonTool171 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("About")
		Dim ButtonTool172 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuHelpDesktop")
		Dim ButtonTool173 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuHelpContents")
		Dim ButtonTool174 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuHelpTipOfDay")
		Dim ButtonTool175 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("About")
		Dim ButtonTool176 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("License")
		Dim ButtonTool177 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Updates")
		Dim ButtonTool178 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Web")
		Dim ListTool2 As Infragistics.Win.UltraWinToolbars.ListTool = New Infragistics.Win.UltraWinToolbars.ListTool("MRUList")
		Dim ButtonTool179 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpIndex")
		Dim ButtonTool180 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("HelpSearch")
		Dim StateButtonTool3 As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("ShowTooltips", "")
		Dim ButtonTool181 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("AgentConfig")
		Dim Appearance126 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim PopupMenuTool18 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("TreePopupMenu")
		Dim ButtonTool182 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Preview")
		Dim ButtonTool183 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Run")
		Dim ButtonTool184 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TrialRun")
		Dim ButtonTool185 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Stop")
		Dim ButtonTool186 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("JobStatusD")
		Dim ButtonTool187 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LastJobLog")
		Dim ButtonTool188 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rescan")
		Dim PopupMenuTool19 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("mnuFileNew")
		Dim ButtonTool189 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete")
		Dim ButtonTool190 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Copy")
		Dim ButtonTool191 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Paste")
		Dim ButtonTool192 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("LastJobLog")
		Dim Appearance127 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool193 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("NewGroupFolder")
		Dim Appearance128 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool194 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rescan")
		Dim ButtonTool195 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ActivateLicenses")
		Dim ButtonTool196 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportSPIAgentSettings")
		Dim LabelTool2 As Infragistics.Win.UltraWinToolbars.LabelTool = New Infragistics.Win.UltraWinToolbars.LabelTool("Import Relations...")
		Dim ButtonTool197 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("ImportRelations")
		Dim ButtonTool198 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("EnterpriseStatus")
		Dim Appearance129 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool199 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("JobStatusD")
		Dim Appearance130 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		Dim ButtonTool200 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("TrialRun")
		Dim ButtonTool201 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("MProJobStatus")
		Dim Appearance132 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
		'
		'Appearance5
		'
		Appearance5.Image = 2
		resources.ApplyResources(Appearance5.FontData, "Appearance5.FontData")
		resources.ApplyResources(Appearance5, "Appearance5")
		Appearance5.ForceApplyResources = "FontData|"
		ButtonTool102.SharedPropsInternal.AppearancesLarge.Appearance = Appearance5
		'
		'Appearance6
		'
		Appearance6.Image = 2
		resources.ApplyResources(Appearance6.FontData, "Appearance6.FontData")
		resources.ApplyResources(Appearance6, "Appearance6")
		Appearance6.ForceApplyResources = "FontData|"
		ButtonTool102.SharedPropsInternal.AppearancesSmall.Appearance = Appearance6
		resources.ApplyResources(ButtonTool102.SharedPropsInternal, "ButtonTool19.SharedPropsInternal")
		ButtonTool102.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance7
		'
		Appearance7.Image = 1
		resources.ApplyResources(Appearance7.FontData, "Appearance7.FontData")
		resources.ApplyResources(Appearance7, "Appearance7")
		Appearance7.ForceApplyResources = "FontData|"
		ButtonTool103.SharedPropsInternal.AppearancesLarge.Appearance = Appearance7
		'
		'Appearance8
		'
		Appearance8.Image = 1
		resources.ApplyResources(Appearance8.FontData, "Appearance8.FontData")
		resources.ApplyResources(Appearance8, "Appearance8")
		Appearance8.ForceApplyResources = "FontData|"
		ButtonTool103.SharedPropsInternal.AppearancesSmall.Appearance = Appearance8
		resources.ApplyResources(ButtonTool103.SharedPropsInternal, "ButtonTool20.SharedPropsInternal")
		ButtonTool103.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance9
		'
		Appearance9.Image = 0
		resources.ApplyResources(Appearance9.FontData, "Appearance9.FontData")
		resources.ApplyResources(Appearance9, "Appearance9")
		Appearance9.ForceApplyResources = "FontData|"
		ButtonTool104.SharedPropsInternal.AppearancesLarge.Appearance = Appearance9
		'
		'Appearance10
		'
		Appearance10.Image = 0
		resources.ApplyResources(Appearance10.FontData, "Appearance10.FontData")
		resources.ApplyResources(Appearance10, "Appearance10")
		Appearance10.ForceApplyResources = "FontData|"
		ButtonTool104.SharedPropsInternal.AppearancesSmall.Appearance = Appearance10
		resources.ApplyResources(ButtonTool104.SharedPropsInternal, "ButtonTool21.SharedPropsInternal")
		ButtonTool104.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance11
		'
		Appearance11.Image = 4
		resources.ApplyResources(Appearance11.FontData, "Appearance11.FontData")
		resources.ApplyResources(Appearance11, "Appearance11")
		Appearance11.ForceApplyResources = "FontData|"
		ButtonTool105.SharedPropsInternal.AppearancesLarge.Appearance = Appearance11
		'
		'Appearance12
		'
		Appearance12.Image = 4
		resources.ApplyResources(Appearance12.FontData, "Appearance12.FontData")
		resources.ApplyResources(Appearance12, "Appearance12")
		Appearance12.ForceApplyResources = "FontData|"
		ButtonTool105.SharedPropsInternal.AppearancesSmall.Appearance = Appearance12
		resources.ApplyResources(ButtonTool105.SharedPropsInternal, "ButtonTool22.SharedPropsInternal")
		ButtonTool105.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance13
		'
		Appearance13.Image = 10
		resources.ApplyResources(Appearance13.FontData, "Appearance13.FontData")
		resources.ApplyResources(Appearance13, "Appearance13")
		Appearance13.ForceApplyResources = "FontData|"
		ButtonTool106.SharedPropsInternal.AppearancesLarge.Appearance = Appearance13
		'
		'Appearance14
		'
		Appearance14.Image = 10
		resources.ApplyResources(Appearance14.FontData, "Appearance14.FontData")
		resources.ApplyResources(Appearance14, "Appearance14")
		Appearance14.ForceApplyResources = "FontData|"
		ButtonTool106.SharedPropsInternal.AppearancesSmall.Appearance = Appearance14
		resources.ApplyResources(ButtonTool106.SharedPropsInternal, "ButtonTool23.SharedPropsInternal")
		ButtonTool106.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance15
		'
		Appearance15.Image = 11
		resources.ApplyResources(Appearance15.FontData, "Appearance15.FontData")
		resources.ApplyResources(Appearance15, "Appearance15")
		Appearance15.ForceApplyResources = "FontData|"
		ButtonTool107.SharedPropsInternal.AppearancesLarge.Appearance = Appearance15
		'
		'Appearance16
		'
		Appearance16.Image = 11
		resources.ApplyResources(Appearance16.FontData, "Appearance16.FontData")
		resources.ApplyResources(Appearance16, "Appearance16")
		Appearance16.ForceApplyResources = "FontData|"
		ButtonTool107.SharedPropsInternal.AppearancesSmall.Appearance = Appearance16
		resources.ApplyResources(ButtonTool107.SharedPropsInternal, "ButtonTool24.SharedPropsInternal")
		ButtonTool107.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance17
		'
		Appearance17.Image = 3
		resources.ApplyResources(Appearance17.FontData, "Appearance17.FontData")
		resources.ApplyResources(Appearance17, "Appearance17")
		Appearance17.ForceApplyResources = "FontData|"
		ButtonTool108.SharedPropsInternal.AppearancesLarge.Appearance = Appearance17
		'
		'Appearance18
		'
		Appearance18.Image = 3
		resources.ApplyResources(Appearance18.FontData, "Appearance18.FontData")
		resources.ApplyResources(Appearance18, "Appearance18")
		Appearance18.ForceApplyResources = "FontData|"
		ButtonTool108.SharedPropsInternal.AppearancesSmall.Appearance = Appearance18
		resources.ApplyResources(ButtonTool108.SharedPropsInternal, "ButtonTool25.SharedPropsInternal")
		ButtonTool108.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance19
		'
		Appearance19.Image = 12
		resources.ApplyResources(Appearance19.FontData, "Appearance19.FontData")
		resources.ApplyResources(Appearance19, "Appearance19")
		Appearance19.ForceApplyResources = "FontData|"
		ButtonTool109.SharedPropsInternal.AppearancesLarge.Appearance = Appearance19
		'
		'Appearance20
		'
		Appearance20.Image = 12
		resources.ApplyResources(Appearance20.FontData, "Appearance20.FontData")
		resources.ApplyResources(Appearance20, "Appearance20")
		Appearance20.ForceApplyResources = "FontData|"
		ButtonTool109.SharedPropsInternal.AppearancesSmall.Appearance = Appearance20
		resources.ApplyResources(ButtonTool109.SharedPropsInternal, "ButtonTool26.SharedPropsInternal")
		ButtonTool109.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlC
		ButtonTool109.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance21
		'
		Appearance21.Image = 13
		resources.ApplyResources(Appearance21.FontData, "Appearance21.FontData")
		resources.ApplyResources(Appearance21, "Appearance21")
		Appearance21.ForceApplyResources = "FontData|"
		ButtonTool110.SharedPropsInternal.AppearancesLarge.Appearance = Appearance21
		'
		'Appearance22
		'
		Appearance22.Image = 13
		resources.ApplyResources(Appearance22.FontData, "Appearance22.FontData")
		resources.ApplyResources(Appearance22, "Appearance22")
		Appearance22.ForceApplyResources = "FontData|"
		ButtonTool110.SharedPropsInternal.AppearancesSmall.Appearance = Appearance22
		resources.ApplyResources(ButtonTool110.SharedPropsInternal, "ButtonTool27.SharedPropsInternal")
		ButtonTool110.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlV
		ButtonTool110.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance23
		'
		Appearance23.Image = 14
		resources.ApplyResources(Appearance23.FontData, "Appearance23.FontData")
		resources.ApplyResources(Appearance23, "Appearance23")
		Appearance23.ForceApplyResources = "FontData|"
		ButtonTool111.SharedPropsInternal.AppearancesLarge.Appearance = Appearance23
		'
		'Appearance24
		'
		Appearance24.Image = 14
		resources.ApplyResources(Appearance24.FontData, "Appearance24.FontData")
		resources.ApplyResources(Appearance24, "Appearance24")
		Appearance24.ForceApplyResources = "FontData|"
		ButtonTool111.SharedPropsInternal.AppearancesSmall.Appearance = Appearance24
		resources.ApplyResources(ButtonTool111.SharedPropsInternal, "ButtonTool28.SharedPropsInternal")
		ButtonTool111.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance25
		'
		Appearance25.Image = 15
		resources.ApplyResources(Appearance25.FontData, "Appearance25.FontData")
		resources.ApplyResources(Appearance25, "Appearance25")
		Appearance25.ForceApplyResources = "FontData|"
		ButtonTool112.SharedPropsInternal.AppearancesLarge.Appearance = Appearance25
		'
		'Appearance26
		'
		Appearance26.Image = 15
		resources.ApplyResources(Appearance26.FontData, "Appearance26.FontData")
		resources.ApplyResources(Appearance26, "Appearance26")
		Appearance26.ForceApplyResources = "FontData|"
		ButtonTool112.SharedPropsInternal.AppearancesSmall.Appearance = Appearance26
		resources.ApplyResources(ButtonTool112.SharedPropsInternal, "ButtonTool29.SharedPropsInternal")
		ButtonTool112.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance27
		'
		Appearance27.Image = 19
		resources.ApplyResources(Appearance27.FontData, "Appearance27.FontData")
		resources.ApplyResources(Appearance27, "Appearance27")
		Appearance27.ForceApplyResources = "FontData|"
		ButtonTool113.SharedPropsInternal.AppearancesLarge.Appearance = Appearance27
		'
		'Appearance28
		'
		Appearance28.Image = 19
		resources.ApplyResources(Appearance28.FontData, "Appearance28.FontData")
		resources.ApplyResources(Appearance28, "Appearance28")
		Appearance28.ForceApplyResources = "FontData|"
		ButtonTool113.SharedPropsInternal.AppearancesSmall.Appearance = Appearance28
		resources.ApplyResources(ButtonTool113.SharedPropsInternal, "ButtonTool30.SharedPropsInternal")
		ButtonTool113.ForceApplyResources = "SharedPropsInternal"
		'
		'Appearance29
		'
		Appearance29.Image = 32
		resources.ApplyResources(Appearance29.FontData, "Appearance29.FontData")
		resources.ApplyResources(Appearance29, "Appearance29")
		Appearance29.ForceApplyResources = "FontData|"
		ButtonTool114.SharedPropsInternal.AppearancesLarge.Appearance = Appearance29
		'
		'Appearance30
		'
		Appearance30.Image = 32
		resources.ApplyResources(Appearance30.FontData, "Appearance30.FontData")
		resources.ApplyResources(Appearance30, "Appearance30")
		Appearance30.ForceApplyResources = "FontData|"
		ButtonTool114.SharedPropsInternal.AppearancesSmall.Appearance = Appearance30
		resources.ApplyResources(ButtonTool114.SharedPropsInternal, "ButtonTool31.SharedPropsInternal")
		ButtonTool114.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool7.SharedPropsInternal, "PopupMenuTool7.SharedPropsInternal")
		ButtonTool115.InstanceProps.IsFirstInGroup = True
		ButtonTool120.InstanceProps.IsFirstInGroup = True
		PopupMenuTool7.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {PopupMenuTool8, PopupMenuTool9, ButtonTool115, ButtonTool116, ButtonTool117, ButtonTool118, ButtonTool119, ButtonTool120})
		PopupMenuTool7.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool10.SharedPropsInternal, "PopupMenuTool10.SharedPropsInternal")
		PopupMenuTool10.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool121, ButtonTool122, ButtonTool123, ButtonTool124, PopupMenuTool11, ButtonTool125, ButtonTool126})
		PopupMenuTool10.ForceApplyResources = "SharedPropsInternal"
		Appearance116.Image = 4
		resources.ApplyResources(Appearance116.FontData, "Appearance31.FontData")
		resources.ApplyResources(Appearance116, "Appearance31")
		Appearance116.ForceApplyResources = "FontData|"
		PopupMenuTool12.SharedPropsInternal.AppearancesLarge.Appearance = Appearance116
		Appearance117.Image = 4
		resources.ApplyResources(Appearance117.FontData, "Appearance32.FontData")
		resources.ApplyResources(Appearance117, "Appearance32")
		Appearance117.ForceApplyResources = "FontData|"
		PopupMenuTool12.SharedPropsInternal.AppearancesSmall.Appearance = Appearance117
		resources.ApplyResources(PopupMenuTool12.SharedPropsInternal, "PopupMenuTool12.SharedPropsInternal")
		PopupMenuTool12.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
		PopupMenuTool12.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool127, ButtonTool128})
		PopupMenuTool12.ForceApplyResources = "SharedPropsInternal"
		Appearance118.Image = 4
		resources.ApplyResources(Appearance118.FontData, "Appearance33.FontData")
		resources.ApplyResources(Appearance118, "Appearance33")
		Appearance118.ForceApplyResources = "FontData|"
		ButtonTool129.SharedPropsInternal.AppearancesLarge.Appearance = Appearance118
		Appearance119.Image = 4
		resources.ApplyResources(Appearance119.FontData, "Appearance34.FontData")
		resources.ApplyResources(Appearance119, "Appearance34")
		Appearance119.ForceApplyResources = "FontData|"
		ButtonTool129.SharedPropsInternal.AppearancesSmall.Appearance = Appearance119
		resources.ApplyResources(ButtonTool129.SharedPropsInternal, "ButtonTool45.SharedPropsInternal")
		ButtonTool129.ForceApplyResources = "SharedPropsInternal"
		Appearance120.Image = 4
		resources.ApplyResources(Appearance120.FontData, "Appearance35.FontData")
		resources.ApplyResources(Appearance120, "Appearance35")
		Appearance120.ForceApplyResources = "FontData|"
		ButtonTool130.SharedPropsInternal.AppearancesLarge.Appearance = Appearance120
		Appearance121.Image = 4
		resources.ApplyResources(Appearance121.FontData, "Appearance36.FontData")
		resources.ApplyResources(Appearance121, "Appearance36")
		Appearance121.ForceApplyResources = "FontData|"
		ButtonTool130.SharedPropsInternal.AppearancesSmall.Appearance = Appearance121
		resources.ApplyResources(ButtonTool130.SharedPropsInternal, "ButtonTool46.SharedPropsInternal")
		ButtonTool130.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool13.SharedPropsInternal, "PopupMenuTool13.SharedPropsInternal")
		ListTool1.InstanceProps.RecentlyUsed = False
		PopupMenuTool13.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool131, ButtonTool132, ButtonTool133, ButtonTool134, ListTool1})
		PopupMenuTool13.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool135.SharedPropsInternal, "ButtonTool51.SharedPropsInternal")
		ButtonTool135.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlO
		ButtonTool135.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool136.SharedPropsInternal, "ButtonTool52.SharedPropsInternal")
		ButtonTool136.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.CtrlN
		ButtonTool136.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool137.SharedPropsInternal, "ButtonTool53.SharedPropsInternal")
		ButtonTool137.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool138.SharedPropsInternal, "ButtonTool54.SharedPropsInternal")
		ButtonTool138.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool139.SharedPropsInternal, "ButtonTool55.SharedPropsInternal")
		ButtonTool139.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool14.SharedPropsInternal, "PopupMenuTool14.SharedPropsInternal")
		ButtonTool143.InstanceProps.IsFirstInGroup = True
		PopupMenuTool14.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool140, ButtonTool141, ButtonTool142, ButtonTool143, ButtonTool144})
		PopupMenuTool14.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool145.SharedPropsInternal, "ButtonTool61.SharedPropsInternal")
		ButtonTool145.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool146.SharedPropsInternal, "ButtonTool62.SharedPropsInternal")
		ButtonTool146.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool15.SharedPropsInternal, "PopupMenuTool15.SharedPropsInternal")
		StateButtonTool2.Checked = True
		StateButtonTool2.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayToolImage
		PopupMenuTool15.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool147, ButtonTool148, ButtonTool149, ButtonTool150, ButtonTool151, StateButtonTool2})
		PopupMenuTool15.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool152.SharedPropsInternal, "ButtonTool67.SharedPropsInternal")
		ButtonTool152.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F5
		ButtonTool152.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool16.SharedPropsInternal, "PopupMenuTool16.SharedPropsInternal")
		PopupMenuTool16.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool153, ButtonTool154, ButtonTool155, ButtonTool156, ButtonTool157, ButtonTool158, ButtonTool159, ButtonTool160})
		PopupMenuTool16.ForceApplyResources = "SharedPropsInternal"
		Appearance122.Image = 34
		resources.ApplyResources(Appearance122.FontData, "Appearance38.FontData")
		resources.ApplyResources(Appearance122, "Appearance38")
		Appearance122.ForceApplyResources = "FontData|"
		ButtonTool161.SharedPropsInternal.AppearancesSmall.Appearance = Appearance122
		resources.ApplyResources(ButtonTool161.SharedPropsInternal, "ButtonTool77.SharedPropsInternal")
		ButtonTool161.ForceApplyResources = "SharedPropsInternal"
		Appearance123.Image = 36
		resources.ApplyResources(Appearance123.FontData, "Appearance39.FontData")
		resources.ApplyResources(Appearance123, "Appearance39")
		Appearance123.ForceApplyResources = "FontData|"
		ButtonTool162.SharedPropsInternal.AppearancesSmall.Appearance = Appearance123
		resources.ApplyResources(ButtonTool162.SharedPropsInternal, "ButtonTool78.SharedPropsInternal")
		ButtonTool162.ForceApplyResources = "SharedPropsInternal"
		Appearance124.Image = 24
		resources.ApplyResources(Appearance124.FontData, "Appearance40.FontData")
		resources.ApplyResources(Appearance124, "Appearance40")
		Appearance124.ForceApplyResources = "FontData|"
		ButtonTool163.SharedPropsInternal.AppearancesSmall.Appearance = Appearance124
		resources.ApplyResources(ButtonTool163.SharedPropsInternal, "ButtonTool79.SharedPropsInternal")
		ButtonTool163.ForceApplyResources = "SharedPropsInternal"
		Appearance125.Image = 35
		resources.ApplyResources(Appearance125.FontData, "Appearance41.FontData")
		resources.ApplyResources(Appearance125, "Appearance41")
		Appearance125.ForceApplyResources = "FontData|"
		ButtonTool164.SharedPropsInternal.AppearancesSmall.Appearance = Appearance125
		resources.ApplyResources(ButtonTool164.SharedPropsInternal, "ButtonTool80.SharedPropsInternal")
		ButtonTool164.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool17.SharedPropsInternal, "PopupMenuTool17.SharedPropsInternal")
		ButtonTool168.InstanceProps.IsFirstInGroup = True
		ButtonTool171.InstanceProps.IsFirstInGroup = True
		PopupMenuTool17.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool165, ButtonTool166, ButtonTool167, ButtonTool168, ButtonTool169, ButtonTool170, ButtonTool171})
		PopupMenuTool17.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool172.SharedPropsInternal, "ButtonTool88.SharedPropsInternal")
		ButtonTool172.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool173.SharedPropsInternal, "ButtonTool89.SharedPropsInternal")
		ButtonTool173.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool174.SharedPropsInternal, "ButtonTool90.SharedPropsInternal")
		ButtonTool174.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool175.SharedPropsInternal, "ButtonTool91.SharedPropsInternal")
		ButtonTool175.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool176.SharedPropsInternal, "ButtonTool92.SharedPropsInternal")
		ButtonTool176.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool177.SharedPropsInternal, "ButtonTool93.SharedPropsInternal")
		ButtonTool177.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool178.SharedPropsInternal, "ButtonTool94.SharedPropsInternal")
		ButtonTool178.ForceApplyResources = "SharedPropsInternal"
		ListTool2.DisplayCheckmark = False
		resources.ApplyResources(ListTool2.SharedPropsInternal, "ListTool2.SharedPropsInternal")
		ListTool2.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool179.SharedPropsInternal, "ButtonTool95.SharedPropsInternal")
		ButtonTool179.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool180.SharedPropsInternal, "ButtonTool96.SharedPropsInternal")
		ButtonTool180.ForceApplyResources = "SharedPropsInternal"
		StateButtonTool3.Checked = True
		StateButtonTool3.MenuDisplayStyle = Infragistics.Win.UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayToolImage
		resources.ApplyResources(StateButtonTool3.SharedPropsInternal, "StateButtonTool2.SharedPropsInternal")
		StateButtonTool3.ForceApplyResources = "SharedPropsInternal"
		Appearance126.Image = 38
		resources.ApplyResources(Appearance126.FontData, "Appearance42.FontData")
		resources.ApplyResources(Appearance126, "Appearance42")
		Appearance126.ForceApplyResources = "FontData|"
		ButtonTool181.SharedPropsInternal.AppearancesSmall.Appearance = Appearance126
		resources.ApplyResources(ButtonTool181.SharedPropsInternal, "ButtonTool97.SharedPropsInternal")
		ButtonTool181.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(PopupMenuTool18.SharedPropsInternal, "PopupMenuTool18.SharedPropsInternal")
		PopupMenuTool19.InstanceProps.IsFirstInGroup = True
		PopupMenuTool18.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool182, ButtonTool183, ButtonTool184, ButtonTool185, ButtonTool186, ButtonTool187, ButtonTool188, PopupMenuTool19, ButtonTool189, ButtonTool190, ButtonTool191})
		PopupMenuTool18.ForceApplyResources = "SharedPropsInternal"
		Appearance127.Image = 19
		resources.ApplyResources(Appearance127.FontData, "Appearance43.FontData")
		resources.ApplyResources(Appearance127, "Appearance43")
		Appearance127.ForceApplyResources = "FontData|"
		ButtonTool192.SharedPropsInternal.AppearancesSmall.Appearance = Appearance127
		resources.ApplyResources(ButtonTool192.SharedPropsInternal, "ButtonTool107.SharedPropsInternal")
		ButtonTool192.ForceApplyResources = "SharedPropsInternal"
		Appearance128.Image = 25
		resources.ApplyResources(Appearance128.FontData, "Appearance44.FontData")
		resources.ApplyResources(Appearance128, "Appearance44")
		Appearance128.ForceApplyResources = "FontData|"
		ButtonTool193.SharedPropsInternal.AppearancesSmall.Appearance = Appearance128
		resources.ApplyResources(ButtonTool193.SharedPropsInternal, "ButtonTool108.SharedPropsInternal")
		ButtonTool193.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool194.SharedPropsInternal, "ButtonTool109.SharedPropsInternal")
		ButtonTool194.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool195.SharedPropsInternal, "ButtonTool110.SharedPropsInternal")
		ButtonTool195.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool196.SharedPropsInternal, "ButtonTool111.SharedPropsInternal")
		ButtonTool196.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(LabelTool2.SharedPropsInternal, "LabelTool1.SharedPropsInternal")
		LabelTool2.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool197.SharedPropsInternal, "ButtonTool112.SharedPropsInternal")
		ButtonTool197.ForceApplyResources = "SharedPropsInternal"
		Appearance129.Image = "EntStatus16.png"
		resources.ApplyResources(Appearance129.FontData, "Appearance55.FontData")
		resources.ApplyResources(Appearance129, "Appearance55")
		Appearance129.ForceApplyResources = "FontData|"
		ButtonTool198.SharedPropsInternal.AppearancesSmall.Appearance = Appearance129
		resources.ApplyResources(ButtonTool198.SharedPropsInternal, "ButtonTool115.SharedPropsInternal")
		ButtonTool198.ForceApplyResources = "SharedPropsInternal"
		Appearance130.Image = "SyncStatusD Icon 16.png"
		resources.ApplyResources(Appearance130.FontData, "Appearance56.FontData")
		resources.ApplyResources(Appearance130, "Appearance56")
		Appearance130.ForceApplyResources = "FontData|"
		ButtonTool199.SharedPropsInternal.AppearancesSmall.Appearance = Appearance130
		resources.ApplyResources(ButtonTool199.SharedPropsInternal, "ButtonTool116.SharedPropsInternal")
		ButtonTool199.ForceApplyResources = "SharedPropsInternal"
		resources.ApplyResources(ButtonTool200.SharedPropsInternal, "ButtonTool12.SharedPropsInternal")
		ButtonTool200.ForceApplyResources = "SharedPropsInternal"
		Appearance132.Image = resources.GetObject("Appearance54.Image")
		resources.ApplyResources(Appearance132.FontData, "Appearance54.FontData")
		resources.ApplyResources(Appearance132, "Appearance54")
		Appearance132.ForceApplyResources = "FontData|"
		ButtonTool201.SharedPropsInternal.AppearancesSmall.Appearance = Appearance132
		resources.ApplyResources(ButtonTool201.SharedPropsInternal, "ButtonTool101.SharedPropsInternal")
		ButtonTool201.ForceApplyResources = "SharedPropsInternal"
		ToolBarMgr.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool102, ButtonTool103, ButtonTool104, ButtonTool105, ButtonTool106, ButtonTool107, ButtonTool108, ButtonTool109, ButtonTool110, ButtonTool111, ButtonTool112, ButtonTool113, ButtonTool114, PopupMenuTool7, PopupMenuTool10, PopupMenuTool12, ButtonTool129, ButtonTool130, PopupMenuTool13, ButtonTool135, ButtonTool136, ButtonTool137, ButtonTool138, ButtonTool139, PopupMenuTool14, ButtonTool145, ButtonTool146, PopupMenuTool15, ButtonTool152, PopupMenuTool16, ButtonTool161, ButtonTool162, ButtonTool163, ButtonTool164, PopupMenuTool17, ButtonTool172, ButtonTool173, ButtonTool174, ButtonTool175, ButtonTool176, ButtonTool177, ButtonTool178, ListTool2, ButtonTool179, ButtonTool180, StateButtonTool3, ButtonTool181, PopupMenuTool18, ButtonTool192, ButtonTool193, ButtonTool194, ButtonTool195, ButtonTool196, LabelTool2, ButtonTool197, ButtonTool198, ButtonTool199, ButtonTool200, ButtonTool201})
		Images24x24.ImageStream = CType(resources.GetObject("Images24x24.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Images24x24.TransparentColor = System.Drawing.Color.Navy
		Images24x24.Images.SetKeyName(0, "")
		Images24x24.Images.SetKeyName(1, "")
		Images24x24.Images.SetKeyName(2, "")
		Images24x24.Images.SetKeyName(3, "")
		Images24x24.Images.SetKeyName(4, "")
	End Sub
#End Region
End Class
