' Routes every click from the toolbar and menu manager to a desktop action, chosen by the clicked
' tool's key string. A menu item and its toolbar button often share one action by listing both
' keys in one Case. Most actions work on the tree's active node. Each click is bracketed by a
' routine push and a matching pop, and any exception is reported instead of being passed on to the
' form.
Imports SPIAgentSetLib
Imports SPIDBLib
Imports System.Data.SqlClient
Imports System.IO.File
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.SyncDB
Imports SyncUtilLib.SyncUtil
Imports SyncOptionsLib.SyncOptions
Imports SPILicenseLib.SPILicense
Imports SyncLicenseLib.SyncLicense
Imports SyncObjSecurityLib.SyncObjSecurity
Imports System.data
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports System.ServiceProcess
Imports SPICommonLib.SPICommon
Imports QuaroTo
Imports ObteLix
Imports ObteLix.SPIForms
Imports SPIDBLib.SPIDB

#Region " SPIDesktop - GUI frontend to the application (VB.NET) "

Partial Friend Class FSPIDesktop
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Its Active flag is set from the ShowTooltips state button, which also sets the toolbar's own
    ''' tooltip setting so the two stay in step.
    ''' </summary>
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip

#Region " Main menus, Tool Bar and Tree View "

    ''' <summary>
    ''' Runs once per tool click. Keys that match no Case are logged and ignored, so a new tool
    ''' needs a Case here before it does anything.
    ''' </summary>
    Private Sub ToolBarMgr_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles ToolBarMgr.ToolClick
        Dim Key As Integer
        Try
            ' The key returned here is what the Finally block pops, so the pop runs even when an
            ' action throws. If the push itself throws, Key is still 0 and 0 is popped.
            Key = cSPI.SPI_RoutinePush("FSPIDesktop.ToolBarMgr_ToolClick", -2)

            Select Case e.Tool.Key
                Case "mnuEditCopy", "Copy" : mnuEditCopy()
                Case "mnuEditDelete", "Delete" : mnuEditDelete()
                Case "mnuEditExport" : mnuEditExport()
                Case "mnuEditImport" : mnuEditImport()
                Case "mnuEditPaste", "Paste" : mnuEditPaste()
                Case "mnuFileCancelJob", "Stop" : CancelJob(TreeView.ActiveNode)
                Case "Rescan" : RescanFiles(TreeView.ActiveNode)
                Case "mnuFileDBCompact" : mnuFileDBCompact()
                Case "mnuFileDBCopy" : mnuFileDBCopy()
                ' Creating and opening a database differ only in the second argument: False here,
                ' True for mnuFileDBOpen.
                Case "mnuFileDBCreate" : SwitchDatabase(False, False, "", "", "")
                Case "mnuFileDBOpen" : SwitchDatabase(False, True, "", "", "")
                Case "mnuFileExit" : Me.Close()
                ' The second argument selects the position: 1 inserts after the active node and 0
                ' inserts before it.
                Case "mnuFileInsertRuleAfter" : InsertRule(TreeView.ActiveNode, 1)
                Case "mnuFileInsertRuleBefore" : InsertRule(TreeView.ActiveNode, 0)
                Case "mnuFileNewMonitor", "MonitorWiz" : BuildMonitor()
                Case "mnuFileNewRel", "RelationWiz" : BuildRelation()
                Case "mnuFileNewRestore", "RestoreWiz" : BuildRestore()
                Case "mnuFileNewRule", "RuleWiz" : BuildRule(TreeView.ActiveNode, 32767)
                Case "mnuFileNewSched", "ScheduleWiz" : BuildSchedule()
                Case "NewGroupFolder" : BuildGroupFolder()
                ' Preview, TrialRun and Run differ only in the last two flags: (True, False) for
                ' preview, (False, True) for a trial run, and (False, False) for a real run.
                Case "mnuFilePreview", "Preview" : RunJobNow(TreeView.ActiveNode, True, 0, 0, 0, "", True, False)
                Case "TrialRun" : RunJobNow(TreeView.ActiveNode, True, 0, 0, 0, "", False, True)
                Case "mnuFileRunNow", "Run" : RunJobNow(TreeView.ActiveNode, True, 0, 0, 0, "", False, False)
                Case "About" : mnuHelpAbout()
                Case "License" : mnuHelpLicense()
                Case "Updates" : mnuHelpUpdates()
                Case "Web" : mnuHelpWeb()
                Case "HelpIndex" : mnuHelpIndex()
                Case "mnuHelpContents" : mnuHelpContents()
                Case "HelpSearch" : mnuHelpSearch()
                Case "mnuToolsAlerts" : ConfigureAlerts()
                Case "Archive" : mnuToolsArchive()
                Case "JobLog" : mnuToolsLog(True)
                Case "LastJobLog" : mnuToolsLog(False)
                Case "mnuToolsOptions" : mnuToolsOptions()
                Case "Schedulers" : ConfigureSchedulers()
                Case "mnuToolsServSet", "Servers"
                    ' The settings dialog is modal, so Dispose runs only after the user closes it.
                    Dim SPIServerSetAgent = New FSPIServerSettings()
                    SPIServerSetAgent.ShowDialog(Me)
                    SPIServerSetAgent.Dispose()
                    SPIServerSetAgent = Nothing
                Case "JobStatusD" : mnuViewProgress(StatusTypes.DetailedStatus)
                Case "EnterpriseStatus" : mnuViewProgress(StatusTypes.EnterpriseStatus)
                Case "mnuViewRefresh" : F5Request = True : RefreshTree(True, True, True) ' Refresh all objects

                Case "MRUList"
                    Dim toolMru As Infragistics.Win.UltraWinToolbars.ListTool = CType(e.Tool, Infragistics.Win.UltraWinToolbars.ListTool)
                    Dim itemMru As Infragistics.Win.UltraWinToolbars.ListToolItem = toolMru.SelectedItem
                    Dim Database = ""
                    Dim User = ""
                    Dim Catalog = ""
                    ' A value that starts with "[" is read as "[catalog] user". For "[Sales] bob",
                    ' "]" is at index 6, so Catalog is "Sales" and User is the trimmed "bob". Any
                    ' other value is used whole as the database.
                    If itemMru.Value.ToString.Substring(0, 1) = "[" Then
                        Dim Tester As Integer = CType(itemMru.Value, String).IndexOf("]")
                        ' IndexOf returns -1 when there is no "]". Catalog and User then stay
                        ' empty and the switch still runs.
                        If Tester > 0 Then
                            Catalog = CStr(itemMru.Value).Substring(1, Tester - 1)
                            User = Trim(CStr(itemMru.Value).Substring(Tester + 1))
                        End If
                    Else
                        Database = CStr(itemMru.Value)
                    End If
                    SwitchDatabase(False, True, Database, User, Catalog)

                Case "ShowTooltips"
                    ' The button's Checked state drives both the form tooltip and the toolbar
                    ' tooltips.
                    ToolTip.Active = CType(e.Tool, Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked
                    If ToolTip.Active = True Then
                        ToolBarMgr.ToolbarSettings.ShowToolTips = Infragistics.Win.DefaultableBoolean.True
                    Else
                        ToolBarMgr.ToolbarSettings.ShowToolTips = Infragistics.Win.DefaultableBoolean.False
                    End If
                ' The executable path is wrapped in quote characters so that spaces in the
                ' application path keep it a single argument.
                Case "AgentConfig" : cSyncCommon.AsyncShell(Chr(34) & SPIMsgManager.AppPath & "SPIAgentConfig.exe" & Chr(34))
                Case "ImportSPIAgentSettings"
                    Dim FImportSPIAgentSettingsForm = New FImportSPIAgentSettings()
                    FImportSPIAgentSettingsForm.ShowDialog(Me)
                    FImportSPIAgentSettingsForm.Dispose()
                Case "ImportRelations"
                    ' The template jobs form opens only when the close action returns 0. Any other
                    ' result skips it and puts the selection back on the tree.
                    If PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Close, 0, 0, 0, 0, 0, False, 0, "", 0) = 0 Then
                        'EvriNor 6.0 - sort of hacky way of changing the tree structure from template to instance
                        MSPIDesktop.fDesktop.TreeView.ActiveNode = MSPIDesktop.fDesktop.TreeView.TopNode
                        Dim FTemplateJobsForm = New FTemplateJobs()
                        FTemplateJobsForm.ShowDialog(Me)
                        FTemplateJobsForm.Dispose()
                        ' Refresh once since we're back tree
                        RefreshTree(True, True, True)
                    Else
                        ' This guards against an empty selection before indexing SelectedNodes(0).
                        If TreeView.SelectedNodes.Count > 0 Then
                            MSPIDesktop.fDesktop.TreeView.ActiveNode = MSPIDesktop.fDesktop.TreeView.SelectedNodes(0)
                            MSPIDesktop.fDesktop.TreeView.Focus()
                        End If

                    End If
                Case Else
                    ' Unknown keys are logged and no exception is raised.
                    cSPI.cSPILog.InsertMsg("Tool key not recognized: " & e.Tool.Key, True, True)
            End Select

        Catch Excep As Exception
            ' Every failure in a dispatched action ends here and is reported as critical, so one
            ' bad action does not break the toolbar.
            AssertDebugNotify(Excep, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Key)
        End Try
    End Sub

#End Region

End Class
#End Region
