' Sets the enabled, visible and caption state of the main toolbar tools and the tree popup menu
' for the desktop tree node that was just selected. EnableButtonsAndMenus first resets every tool
' it manages to a default, then a Select Case on the node tag's property page type narrows those
' defaults using the tag's permission bit flags and, for runnable pages, whether ObjectIsBusy
' reports the object as running. After that it applies license and product visibility and a final
' busy-state gate, and last it enables Paste only if the clipboard text looks like a copied
' desktop tree node from a matching product and version. Option Strict Off lets tests such as
' `Permissions And modifyPermission` serve directly as conditions, with any nonzero result
' counting as True.
Option Strict Off
Option Explicit On

Imports SyncUtilLib
Imports SPICommonLib
Imports SyncLicenseLib
Imports SPIDBLib
Imports SPILicenseLib
Imports SyncCommonLib
Imports SyncDBLib
Imports SyncAsyncMsgsLib
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

Partial Friend Class FSPIDesktop
	Inherits System.Windows.Forms.Form
	
#Region "Menu event handlers"


#End Region
	
	
	''' <summary>
	''' Recomputes all tool state from the node's TreeViewTag each time it is called. If Node is
	''' Nothing or its Tag is not a TreeViewTag, the CType or a later access throws; the outer Catch
	''' reports the error and the tools keep whatever they had been set to before the failure.
	''' </summary>
	Private Sub EnableButtonsAndMenus(ByVal Node As UltraTreeNode)
		Dim iCount As Integer
		' Stays False for folder, file, command, log viewer and schedule info pages, because only
		' the other cases call ObjectIsBusy. The busy gate near the end therefore leaves Delete
		' and Paste as the case set them and forces Stop and JobStatusD off for those pages.
		Dim ObjIsBusy As Boolean
		Dim RoutineId As Integer
        Try
            ' The id returned here is popped in the Finally block, so the routine trace stays
            ' balanced even when an exception is raised.
            RoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.EnableButtonsAndMenus", -2)
            Dim TVTag As TreeViewTag = CType(Node.Tag, TreeViewTag)
            Dim POPMenu As Infragistics.Win.UltraWinToolbars.PopupMenuTool
            ' Ok is set to True and never changed, so every tool assigned from Ok is enabled
            ' unless a case below turns it off.
            Dim Ok As Boolean
            Dim ClipBoardData As System.Windows.Forms.IDataObject
            Dim JunkData As String
            '
            DragBoxFromMouseDown = System.Drawing.Rectangle.Empty
            '
            Ok = True
            '
			POPMenu = Me.ToolBarMgr.Tools("TreePopupMenu")
			'
			POPMenu.Tools("Run").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
			' Popup defaults: Run, Copy and Delete are shown and JobStatusD is hidden. Later cases
			' only hide Run and Delete, or show JobStatusD when the object is busy.
			POPMenu.Tools("JobStatusD").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
			POPMenu.Tools("Copy").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
			POPMenu.Tools("Delete").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
			'
			With Me.ToolBarMgr.Tools
				' The toolbar tools are shared and keep their state between selections, so each
				' tool is reset here before the Select Case. Without this, a tool disabled for one
				' node would stay disabled for the next.
				.Item("mnuFileNew").SharedProps.Enabled = True
                .Item("LastJobLog").SharedProps.Visible = True
				.Item("mnuEditImport").SharedProps.Enabled = False
				.Item("mnuEditExport").SharedProps.Enabled = False
				.Item("Stop").SharedProps.Enabled = False
				.Item("JobStatusD").SharedProps.Enabled = False
				.Item("Rescan").SharedProps.Visible = False
				.Item("Copy").SharedProps.Enabled = True
                .Item("MonitorWiz").SharedProps.Enabled = Ok
                .Item("ScheduleWiz").SharedProps.Enabled = Ok
                .Item("RelationWiz").SharedProps.Enabled = Ok
                .Item("RuleWiz").SharedProps.Enabled = False
                .Item("Paste").SharedProps.Enabled = True
                .Item("Delete").SharedProps.Enabled = True
				'
				.Item("Stop").SharedProps.Caption = SPI_Msg(4001)
				.Item("Run").SharedProps.Caption = SPI_Msg(3181)
				.Item("Preview").SharedProps.Caption = SPI_Msg(4002)
				'
                Select Case TVTag.PropPageType
                    ' Folder nodes can never be run, copied or stopped. Delete needs modify
                    ' permission and a nonzero DesktopFolderId, so a folder whose id is 0 stays
                    ' undeletable even when the user has modify permission.
                    Case SyncAsyncMsgs.PropertyPageTypes.FolderPropPage
                        If TVTag.Permissions And SyncAsyncMsgs.Permissions.modifyPermission Then
                            .Item("Delete").SharedProps.Enabled = (TVTag.DesktopFolderId <> 0)
                        Else
                            .Item("Delete").SharedProps.Enabled = False
                            .Item("MonitorWiz").SharedProps.Enabled = (False)
                            .Item("ScheduleWiz").SharedProps.Enabled = (False)
                            .Item("RelationWiz").SharedProps.Enabled = False
                            .Item("RuleWiz").SharedProps.Enabled = (False)
                            .Item("Paste").SharedProps.Enabled = (False)
                        End If
                        .Item("Copy").SharedProps.Enabled = False
                        .Item("Run").SharedProps.Enabled = False
                        .Item("Stop").SharedProps.Enabled = False
                        .Item("JobStatusD").SharedProps.Enabled = False
                        .Item("LastJobLog").SharedProps.Visible = False

                        POPMenu.Tools("Run").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    ' These page types are read-only views in the toolbar: Copy, Delete, Run, Stop
                    ' and job status are always off. Without modify permission the wizards and
                    ' Paste are turned off as well.
                    Case SyncAsyncMsgs.PropertyPageTypes.FilePropPage, SyncAsyncMsgs.PropertyPageTypes.CmdPropPage, SyncAsyncMsgs.PropertyPageTypes.LogViewerPropPage, SyncAsyncMsgs.PropertyPageTypes.SchedInfoPropPage
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.modifyPermission) = 0 Then
                            .Item("MonitorWiz").SharedProps.Enabled = (False)
                            .Item("ScheduleWiz").SharedProps.Enabled = (False)
                            .Item("RelationWiz").SharedProps.Enabled = False
                            .Item("RuleWiz").SharedProps.Enabled = (False)
                            .Item("Paste").SharedProps.Enabled = (False)
                        End If
                        .Item("Copy").SharedProps.Enabled = False
                        .Item("Delete").SharedProps.Enabled = False
                        .Item("Run").SharedProps.Enabled = False
                        .Item("Stop").SharedProps.Enabled = False
                        .Item("JobStatusD").SharedProps.Enabled = False
                        .Item("LastJobLog").SharedProps.Visible = False

                        POPMenu.Tools("Run").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                        POPMenu.Tools("Delete").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    ' Filter and option pages are the runnable kinds. Modify permission opens the
                    ' rule wizard, import/export and Rescan, while run permission separately
                    ' decides whether Run is enabled before the busy gate.
                    Case SyncAsyncMsgs.PropertyPageTypes.FilterPropPage, SyncAsyncMsgs.PropertyPageTypes.OptionPropPage
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.modifyPermission) Then
                            .Item("RuleWiz").SharedProps.Enabled = (Ok)
                            .Item("mnuEditImport").SharedProps.Enabled = (True)
                            .Item("mnuEditExport").SharedProps.Enabled = (True)
                            .Item("Rescan").SharedProps.Visible = True
                        Else
                            .Item("Delete").SharedProps.Enabled = False
                            .Item("mnuEditImport").SharedProps.Enabled = (False)
                            .Item("mnuEditExport").SharedProps.Enabled = (False)
                            .Item("MonitorWiz").SharedProps.Enabled = (False)
                            .Item("ScheduleWiz").SharedProps.Enabled = (False)
                            .Item("RelationWiz").SharedProps.Enabled = (False)
                            .Item("RuleWiz").SharedProps.Enabled = (False)
                            .Item("Paste").SharedProps.Enabled = (False)
                        End If
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.runPermission) Then
                            .Item("Run").SharedProps.Enabled = (True)
                        Else
                            .Item("Run").SharedProps.Enabled = False
                        End If
                        '
                        If TVTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.OptionPropPage Then
                            .Item("Run").SharedProps.Caption = SPI_Msg(4003)
                            .Item("Preview").SharedProps.Caption = SPI_Msg(4004)

                        Else
                            .Item("Run").SharedProps.Caption = SPI_Msg(4005)
                            .Item("Preview").SharedProps.Caption = SPI_Msg(4006)
                        End If

                        ' The busy result decides Stop and JobStatusD here, and it decides Run,
                        ' Delete and Paste again in the final gate below.
                        ObjIsBusy = ObjectIsBusy(TVTag.ScheduleId, TVTag.RelationId, TVTag.PropPageType, iCount)

                        ' In this case either stop-others or full-control permission allows Stop.
                        ' For example, a tag that holds only fullControlPermission on a busy
                        ' object enables Stop here, but the same tag would not enable it in the SF
                        ' filter or preview branches, which test stopOthersPermission alone.
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.stopOthersPermission) OrElse (TVTag.Permissions And SyncAsyncMsgs.Permissions.fullControlPermission) Then
                            If ObjIsBusy Then
                                .Item("Stop").SharedProps.Enabled = True
                            Else
                                .Item("Stop").SharedProps.Enabled = False
                            End If
                        Else
                            .Item("Stop").SharedProps.Enabled = False
                        End If

                        ' The JobStatusD popup item is shown only when the object is busy and the
                        ' user may view logs. The popup Stop item later copies this visibility.
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.viewLogLogsPermission) OrElse (TVTag.Permissions And SyncAsyncMsgs.Permissions.fullControlPermission) Then
                            If ObjIsBusy Then
                                .Item("JobStatusD").SharedProps.Enabled = True
                                POPMenu.Tools("JobStatusD").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                .Item("JobStatusD").SharedProps.Enabled = False
                            End If
                        Else
                            .Item("JobStatusD").SharedProps.Enabled = False
                        End If
                    ' SF filter pages follow the filter rules, except that they never enable
                    ' import/export and Stop needs stopOthersPermission specifically.
                    Case SyncAsyncMsgs.PropertyPageTypes.SFFilterPropPage
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.modifyPermission) Then
                            .Item("RuleWiz").SharedProps.Enabled = (Ok)
                            .Item("Rescan").SharedProps.Visible = True
                        Else
                            .Item("Delete").SharedProps.Enabled = False
                            .Item("MonitorWiz").SharedProps.Enabled = (False)
                            .Item("ScheduleWiz").SharedProps.Enabled = (False)
                            .Item("RelationWiz").SharedProps.Enabled = (False)
                            .Item("RuleWiz").SharedProps.Enabled = (False)
                            .Item("Paste").SharedProps.Enabled = (False)
                        End If
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.runPermission) Then
                            .Item("Run").SharedProps.Enabled = (True)
                        Else
                            .Item("Run").SharedProps.Enabled = False
                        End If
                        ObjIsBusy = ObjectIsBusy(TVTag.ScheduleId, TVTag.RelationId, TVTag.PropPageType, iCount)
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.stopOthersPermission) _
                        AndAlso ObjIsBusy Then
                            .Item("Stop").SharedProps.Enabled = True
                        Else
                            .Item("Stop").SharedProps.Enabled = False
                        End If
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.viewLogLogsPermission) OrElse (TVTag.Permissions And SyncAsyncMsgs.Permissions.fullControlPermission) Then
                            If ObjIsBusy Then
                                .Item("JobStatusD").SharedProps.Enabled = True
                                POPMenu.Tools("JobStatusD").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                .Item("JobStatusD").SharedProps.Enabled = False
                            End If
                        Else
                            .Item("JobStatusD").SharedProps.Enabled = False
                        End If
                    ' Preview and restore pages can be run and stopped like filters. Without
                    ' modify permission the wizards, Delete and Paste are disabled; with it,
                    ' Rescan is shown.
                    Case SyncAsyncMsgs.PropertyPageTypes.PreviewPropPage, SyncAsyncMsgs.PropertyPageTypes.RestorePropPage
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.modifyPermission) = 0 Then
                            .Item("Delete").SharedProps.Enabled = (False)
                            .Item("MonitorWiz").SharedProps.Enabled = (False)
                            .Item("ScheduleWiz").SharedProps.Enabled = (False)
                            .Item("RelationWiz").SharedProps.Enabled = False
                            .Item("RuleWiz").SharedProps.Enabled = (False)
                            .Item("Paste").SharedProps.Enabled = (False)
                        Else
                            .Item("Rescan").SharedProps.Visible = True
                        End If
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.runPermission) Then
                            .Item("Run").SharedProps.Enabled = (True)
                        Else
                            .Item("Run").SharedProps.Enabled = False
                        End If

                        ObjIsBusy = ObjectIsBusy(TVTag.ScheduleId, TVTag.RelationId, TVTag.PropPageType, iCount)
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.stopOthersPermission) _
                        AndAlso ObjIsBusy Then
                            .Item("Stop").SharedProps.Enabled = True
                        Else
                            .Item("Stop").SharedProps.Enabled = False
                        End If
                        If (TVTag.Permissions And SyncAsyncMsgs.Permissions.viewLogLogsPermission) OrElse (TVTag.Permissions And SyncAsyncMsgs.Permissions.fullControlPermission) Then
                            If ObjIsBusy Then
                                .Item("JobStatusD").SharedProps.Enabled = True
                                POPMenu.Tools("JobStatusD").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                .Item("JobStatusD").SharedProps.Enabled = False
                            End If
                        Else
                            .Item("JobStatusD").SharedProps.Enabled = False
                        End If
                        ' Restore pages hide and disable Preview and TrialRun and change the Stop
                        ' and Run captions. The later check excludes restore pages, so Preview and
                        ' TrialRun are not re-enabled from Run.
                        If TVTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.RestorePropPage Then
                            .Item("Preview").SharedProps.Enabled = False
                            POPMenu.Tools("Preview").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            .Item("TrialRun").SharedProps.Enabled = False
                            POPMenu.Tools("TrialRun").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            .Item("Stop").SharedProps.Caption = SPI_Msg(2139)
                            .Item("Run").SharedProps.Caption = SPI_Msg(4007)
                        End If
                End Select
                '
                If MSPIDesktop.cSyncLicense.ArchiveLicense Then
                    .Item("Archive").SharedProps.Visible = (True)
                    .Item("RestoreWiz").SharedProps.Visible = (True)
                    .Item("RestoreWiz").SharedProps.Enabled = .Item("RelationWiz").SharedProps.Enabled
                Else
                    .Item("Archive").SharedProps.Visible = False
                    .Item("RestoreWiz").SharedProps.Visible = False
                End If
                '
                If cSPI.SPI_ProductId <> SPICommon.ProductIds.MigratePro Then
                    .Item("MonitorWiz").SharedProps.Visible = True
                    .Item("mnuToolsServSet").SharedProps.Visible = True
                    .Item("AgentConfig").SharedProps.Visible = True
                    .Item("ImportSPIAgentSettings").SharedProps.Visible = True
                Else
                    .Item("MonitorWiz").SharedProps.Visible = False
                    .Item("mnuToolsServSet").SharedProps.Visible = False
                    .Item("AgentConfig").SharedProps.Visible = False
                    .Item("ImportSPIAgentSettings").SharedProps.Visible = False

                    .Item("ActivateLicenses").SharedProps.Visible = True
                End If
                '
                .Item("mnuFileInsertRule").SharedProps.Enabled = .Item("RuleWiz").SharedProps.Enabled

                ' SF filter pages show mnuFileInsertRule in place of RuleWiz. The line just above
                ' copies RuleWiz's enabled state into it, so whichever tool is visible has the
                ' same enablement.
                If TVTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.SFFilterPropPage Then
                    .Item("mnuFileInsertRule").SharedProps.Visible = True
                    .Item("RuleWiz").SharedProps.Visible = False
                Else
                    .Item("mnuFileInsertRule").SharedProps.Visible = False
                    .Item("RuleWiz").SharedProps.Visible = True
                End If
                '
                .Item("Run").SharedProps.Enabled = .Item("Run").SharedProps.Enabled AndAlso Not ObjIsBusy
                ' Preview and TrialRun follow Run's final enabled state, which the line above has
                ' already cleared when the object is busy. Their popup visibility follows Run's,
                ' so folder and file-type pages hide them too.
                If TVTag.PropPageType <> SyncAsyncMsgs.PropertyPageTypes.RestorePropPage Then
                    .Item("Preview").SharedProps.Enabled = .Item("Run").SharedProps.Enabled
                    .Item("TrialRun").SharedProps.Enabled = .Item("Run").SharedProps.Enabled
                    POPMenu.Tools("Preview").InstanceProps.Visible = POPMenu.Tools("Run").InstanceProps.Visible
                    POPMenu.Tools("TrialRun").InstanceProps.Visible = POPMenu.Tools("Run").InstanceProps.Visible
                End If
                ' Final busy gate: a running object cannot be deleted or pasted into, and Stop and
                ' JobStatusD need it to be running. For example, on a busy filter page with run
                ' and stop-others permission, Run, Preview and TrialRun are off and Stop is on.
                .Item("Delete").SharedProps.Enabled = .Item("Delete").SharedProps.Enabled And Not ObjIsBusy
                .Item("Paste").SharedProps.Enabled = .Item("Paste").SharedProps.Enabled And Not ObjIsBusy
                .Item("Stop").SharedProps.Enabled = .Item("Stop").SharedProps.Enabled And ObjIsBusy
                .Item("JobStatusD").SharedProps.Enabled = .Item("JobStatusD").SharedProps.Enabled And ObjIsBusy
                ' The popup Stop item follows JobStatusD's visibility. The popup Copy item is set
                ' visible at the top and never hidden, so the popup Paste item is always visible
                ' here.
                POPMenu.Tools("Stop").InstanceProps.Visible = POPMenu.Tools("JobStatusD").InstanceProps.Visible
                POPMenu.Tools("Paste").InstanceProps.Visible = POPMenu.Tools("Copy").InstanceProps.Visible
                '
                If POPMenu.Tools("Paste").InstanceProps.Visible <> Infragistics.Win.DefaultableBoolean.False AndAlso Me.ToolBarMgr.Tools("Paste").SharedProps.Enabled Then
                    Me.ToolBarMgr.Tools("Paste").SharedProps.Enabled = False
                    Try
                        ' Reading the clipboard can throw, for example when it holds no data or
                        ' another process has it open. The inner Catch swallows this, so Paste
                        ' simply stays off.
                        ClipBoardData = Clipboard.GetDataObject()
                        '
                        JunkData = cSPI.SPI_StringFromObj(ClipBoardData.GetData(System.Windows.Forms.DataFormats.UnicodeText))
                        '
                        Dim Field As String = cSPI.SPI_ParseDelimitedString(JunkData, ",")
                        '
                        If (Not Field = cSPI.ProductName) Then
                            ' The clipboard text is read as comma-delimited fields, checked in
                            ' order: a product name, the marker DesktopTree, then a version. The
                            ' first field is accepted if it equals this product's name,
                            ' "ArchiveSync" with an archive license, or "MigratePro" when running
                            ' as MigratePro.
                            If Not (cSyncLicense.ArchiveLicense AndAlso Field = "ArchiveSync") Then
                                If Not (cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro AndAlso Field = "MigratePro") Then
                                    ' Jumping to the label skips the line that re-enables Paste. A
                                    ' GoTo can leave the Try block in Visual Basic.
                                    GoTo NotPastableData
                                End If
                            End If
                        End If
                        '
                        Field = cSPI.SPI_ParseDelimitedString(JunkData, ",")
                        '
                        If (Not Field = "DesktopTree") Then
                            ' Text that is not marked as a desktop tree node, such as ordinary
                            ' copied text, cannot be pasted.
                            GoTo NotPastableData
                        End If
                        '
                        Field = cSPI.SPI_ParseDelimitedString(JunkData, ",")
                        '
                        Dim VersionNumber As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & _
                        FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & "."
                        '
                        If (Not Strings.Left(Field, Len(VersionNumber)) = VersionNumber) Then
                            ' The prefix is "major.minor." taken from the executing assembly's
                            ' file version. If the file version is 7.2.x, a field of "7.2.15"
                            ' passes, but "7.20.1" fails because its first four characters are
                            ' "7.20". The trailing dot keeps minor versions that share leading
                            ' digits apart.
                            GoTo NotPastableData
                        End If
                        '
                        Me.ToolBarMgr.Tools("Paste").SharedProps.Enabled = True
                    Catch Ex As Exception
                    End Try
                End If
' The label sits inside the With block after the clipboard checks, so a jump here ends the method
' with Paste still disabled.
NotPastableData:
            End With
        Catch Ex As Exception
            ' Any failure while setting tools is reported as critical. Tools already changed keep
            ' their new state, and the rest keep whatever they had before.
            AssertDebugNotify(Ex, "", MsgBoxStyle.Critical)
        Finally
            ' Runs on both the normal and the exception paths, matching the push at the start of
            ' the method.
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
	End Sub
	
#Region "Status bar event handlers"
	
#End Region
	
#Region "Toolbar event handlers"
	
	
#End Region
    End Class
