' Keeps the desktop's object tree and status bar in step with the database and starts the wizards
' that create folder groups, schedules, monitors, relations, restores and rules. RefreshTimer_Tick
' is the driver for updates: it keeps putting itself off while the form is busy, then does either
' a full RefreshTree or RefreshIndividualObjects, which drains the queues of pending property
' changes. ReloadNode rebuilds loaded branches through the Load*Nodes loaders. The Build* routines
' all require CreateWizard to succeed, an active node, and the modify permission bit before they
' call WizPropertyMgr. BuildStatusBar creates the panels whose indexes UpdateStatusPanels later
' uses.
Option Strict Off
Option Explicit On
Imports System.IO

Imports SPILicenseLib.SPILicense
Imports SyncLicenseLib.SyncLicense
Imports SyncDBLib.SyncDBAccess
Imports SyncUtilLib.SPIUtil
Imports SyncOptionsLib.SyncOptions
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports ObteLix.SPIForms
Imports SPICommonLib.SPICommon
Imports SyncCommonLib.SyncCommon
Imports SPIAgentSetLib.SPIAgentSet
Imports QuaroTo.SPIServerSet

Imports Infragistics.Win.UltraWinTree


Partial Friend Class FSPIDesktop
	Inherits System.Windows.Forms.Form

#Region "Refresh Tree"

    Private Sub ReloadNode(ByRef Node As UltraTreeNode)
        Try
            Const RoutineName As String = "FSPIDesktop.ReloadNode"
            Dim CallLevel As Integer
            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            Dim NodeInfo As TreeViewTag = Node.Tag

            ' A node with no children gets one child with empty text as a placeholder, so it shows
            ' an expander. Rule nodes get none. Because the placeholder's text is empty, a later
            ' ReloadNode on that node takes neither branch and leaves it unloaded.
            If Node.GetNodeCount(True) = 0 Then
                'newly expanded node
                Select Case NodeInfo.PropPageType
                    Case eProp.Rule
                    Case Else
                        'hide the expando until we resolve that it should get expando
                        Node.Expanded = False
                        Node.Nodes.Add("")

                End Select
            ElseIf Len(Node.Nodes(0).Text) <> 0 Then
                'previously loaded - clear the child nodes and load them again
                Do Until Node.GetNodeCount(True) = 0
                    ' Always removes the first child until none are left, so removing items never
                    ' shifts an index that is still in use.
                    Node.Nodes(0).Remove()
                Loop

                ' Schedules and Monitors share the schedule loader. Types not listed here stay empty
                ' after the clear.
                Select Case NodeInfo.PropPageType
                    Case eProp.Schedules
                        LoadScheduleNodes(Node)
                    Case eProp.Monitors
                        LoadScheduleNodes(Node)
                    Case eProp.Relations, eProp.Restores, eProp.Schedule, eProp.Monitor
                        LoadRelationNodes(Node)
                    Case eProp.Relation, eProp.Restore
                        LoadRuleNodes(Node)
                End Select

                'recursively reload child nodes
                If Node.GetNodeCount(True) > 0 Then
                    ' Each child is reloaded in turn. Children holding only the placeholder return
                    ' at once, so only branches that were already loaded are rebuilt.
                    Dim tmp_chnode As UltraTreeNode
                    tmp_chnode = Node.Nodes(0)
                    Do
                        ReloadNode(tmp_chnode)
                        tmp_chnode = tmp_chnode.GetSibling(NodePosition.Next)
                    Loop Until tmp_chnode Is Nothing
                End If
            End If

            cSPI.SPI_RoutinePop(CallLevel)
        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub RefreshTimer_Tick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles RefreshTimer.Tick
        Dim Level As Integer

        Try
            Level = cSPI.SPI_RoutinePush("FSPIDesktop.RefreshTimer_Tick", -2)
            ' The timer is one-shot. Each path below that needs another attempt turns it back on
            ' with a new interval.
            RefreshTimer.Enabled = False

            ' Refresh waits while other routines are on the SPI stack, a refresh is already
            ' running, refresh is blocked, Apply has unsaved edits, or a wizard is open. It also
            ' waits while the NextRefresh time has not yet come. For example, NextRefresh 5000
            ' with the timer at 3000 gives an interval of 2000 + 500 = 2500. With no pending
            ' NextRefresh the retry comes in 500.
            If cSPI.SPI_StackEntries > 1 OrElse RefreshTreeBusy OrElse PreventRefresh OrElse cmdApply.Enabled = True OrElse Not frmWizard Is Nothing OrElse _
             (cSPI.SPI_TimerValue < NextRefresh AndAlso NextRefresh <> 0) Then
                'more nodes are being created
                If cSPI.SPI_TimerValue < NextRefresh Then RefreshTimer.Interval = CInt(NextRefresh - cSPI.SPI_TimerValue) + 500 Else RefreshTimer.Interval = 500
                RefreshTimer.Enabled = True

            Else
                'at this point there are no processes running
                'just rebuild the tree and then we can quit 
                'the loop

                If Not PropClass Is Nothing Then

                    ' Apply is checked again after MonitorFormChange. If it is now enabled, the
                    ' refresh is put off by one second instead of changing properties under an
                    ' open edit.
                    PropClass.MonitorFormChange(System.IntPtr.Zero, False)
                    If cmdApply.Enabled = True Then
                        'changing the properties here causes a state of disarray
                        'try again in another minute or so

                        RefreshTimer.Interval = 1000
                        RefreshTimer.Enabled = True


                        Exit Sub
                    End If

                End If

                ' RefreshTreeRetry picks a full tree rebuild. Otherwise only the queued per-object
                ' changes are applied.
                If RefreshTreeRetry Then
                    RefreshTree(False, True, False)
                Else
                    RefreshIndividualObjects()
                End If

            End If

            'done
        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Level)
        End Try

    End Sub

    Private Sub RefreshIndividualObjects()
        Dim ObjName As String
        Dim ObjChanges As AgentMsg_PropertyChange
        Dim Level As Integer
        Try
            Try
                Level = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.RefreshIndividualObjects", -2)
                ' Setting RefreshTreeBusy makes RefreshTimer_Tick put off its work until the
                ' Finally block clears the flag.
                RefreshTreeBusy = True

                Do
                    ' Both queues are dequeued together under m_QueueLock, so the producer must
                    ' enqueue a change and its name as a pair. Otherwise the names go out of step
                    ' with the changes. Exit Sub on an empty queue still releases the lock and
                    ' runs the Finally block.
                    SyncLock m_QueueLock
                        If m_PendingObjChanges.Count Then
                            ObjChanges = m_PendingObjChanges.Dequeue
                            ObjName = m_PendingNameChanges.Dequeue
                        Else
                            Exit Sub
                        End If
                    End SyncLock

                    ' If any of these flag bits is set, the whole tree is rebuilt, first waiting
                    ' for the change's DB token when there is one. The loop then ends, and any
                    ' changes still queued stay queued for a later pass.
                    If (CInt(ObjChanges.Flags) And 2628) <> 0 Then
                        'in this scenario we need a full and complete refresh - immediately
                        If ObjChanges.DBToken Then
                            ' Wait for all updates to this table to be completed due to activity that was performed on the
                            '  table prior to the token having been issued.  This forces client synchronization between
                            '  the PropertyChange Events and the Various State machines that cause the DB to be updated.
                            cSyncCommon.WaitForToken(ObjChanges.DBToken, 0)
                        End If
                        RefreshTree(True, True, False)
                        Exit Sub
                    End If

                    ' Without those flag bits, only the nodes for this one object are updated, and
                    ' the loop moves on to the next queued change.
                    Call UpdateNodesForObject(ObjChanges, ObjName)
                Loop


            Catch ex As Exception
                Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            End Try
        Finally
            RefreshTreeBusy = False
            SPIMsgManager.cSPI.SPI_RoutinePop(Level)
        End Try

    End Sub

    Private Sub mnuToolsOptions()
        Dim x As Boolean
        Dim Level As Integer
        Dim SB As Integer

        Dim TraceUserInterface As Boolean
        Dim TraceFolder As String
        Dim Wrap As Boolean

        Try


            Const RoutineName As String = "FSPIDesktop.mnuToolsOptions_Click"

            Level = cSPI.SPI_RoutinePush(RoutineName, -2)

            ' Open property pages are closed first. A True result means the user cancelled the
            ' close. The early exit still runs the Finally block, which reloads the current node
            ' but clears no status text, because SB is still 0.
            x = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Close, 0, 0, 0, 0, 0, False, 0, "", 0)
            If x Then
                'if the user canned this step, he canned the whole thing
                Exit Sub
            End If
            'show the status
            SB = cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.DefaultPanel, "Please wait...", -1, Cursors.WaitCursor, Nothing, Nothing, False)

            cSyncCommon.SyncOptionsSet()

            ' The trace settings are captured before the options form opens, so the values after
            ' it closes can be compared and the log restarted only when the folder, tracing flag
            ' or wrap setting changed.
            TraceUserInterface = cSyncCommon.OptTraceUserInterface
            TraceFolder = cSyncCommon.OptUITraceFolder
            Wrap = OptTraceWrap

            Dim tmpOptions As New SyncOptions(cSPI, cSyncCommon)
            tmpOptions.DisplayOptionsForm()


            ' TraceWrap is read back from the control values, with the current value as the
            ' default.
            OptTraceWrap = cSyncCommon.SyncControlValueGet("TraceWrap", OptTraceWrap, SPIMsgManager.ControlValueMinDate)

            If cSyncCommon.OptUITraceFolder.Equals(TraceFolder, StringComparison.InvariantCultureIgnoreCase) Then
                If cSyncCommon.OptTraceUserInterface = TraceUserInterface Then
                    If OptTraceWrap = Wrap Then
                        'don't bother the LOG because these items have not changed.
                        GoTo CheckButtonControl
                    End If
                End If
            End If

            'Restart trace/log - eventhough the folder path is the same (because of Wrap option change)....
            cSPI.cSPILog.LogStop()
            cSPI.cSPILog.LogFolder = cSyncCommon.OptUITraceFolder
            If cSyncCommon.OptTraceUserInterface Then
                ' With wrap on, LogStart gets 1000 as its third argument, otherwise 0. When
                ' tracing is off, the log stays stopped.
                If OptTraceWrap Then cSPI.cSPILog.LogStart(True, True, 1000) Else cSPI.cSPILog.LogStart(True, True, 0)
            End If


CheckButtonControl:

            'make sure we do this here to refresh global setting
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.PriorityDefinitions, False, 0)

            ' The toolbar is switched only when its current size contradicts the option, that is,
            ' small buttons chosen while large images are in use, or the reverse. The new value is
            ' then the opposite of optSmallButtons.
            If (cSyncCommon.optSmallButtons And ToolBarMgr.UseLargeImagesOnToolbar) OrElse _
                (Not cSyncCommon.optSmallButtons And Not ToolBarMgr.UseLargeImagesOnToolbar) Then
                ToolBarMgr.UseLargeImagesOnToolbar = Not cSyncCommon.optSmallButtons
            End If

            ' The 16-pixel image width shows which icon set is in use. The image list is swapped
            ' only when that disagrees with optSmallTreeIcons.
            If (cSyncCommon.optSmallTreeIcons And Not TreeView.ImageList.ImageSize.Width = 16) OrElse _
                (Not cSyncCommon.optSmallTreeIcons And TreeView.ImageList.ImageSize.Width = 16) Then
                'switch the small property and the width to know what side we are on
                If cSyncCommon.optSmallTreeIcons Then 'switch to smaller icons
                    TreeView.ImageList = Images16x16
                Else
                    TreeView.ImageList = Images24x24
                End If
            End If


        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            ' SB is the status-bar handle from SPI_UpdateStatusBar. It stays 0 if the method
            ' exited before showing "Please wait...", and then there is nothing to clear.
            If SB Then
                'in case the mouse move attempts a drag
                Me.DragBoxFromMouseDown = Rectangle.Empty

                'clear interrim status
                Call cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.Level, "", SB, Nothing, Nothing, Nothing, False)
            End If

            If Me.Enabled Then
                'tell the click method to reload everything
                LastNodeInfo.DesktopFolderId = -1
                ProcessNodeClick()
            End If

            cSPI.SPI_RoutinePop(Level)
        End Try

    End Sub

    Private Sub BuildGroupFolder() '打造群资料夹
        Dim x As Integer
        Dim CallLevel As Integer

        Try
            Const RoutineName As String = "FSPIDesktop.BuildGroupFolder"

            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            ' Opens the property display for a new folder group with no parent ids. The result is
            ' not used.
            x = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Display, eProp.FolderGroup, 0, 0, 0, 0, True, 0, "", 0)

        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CallLevel)
    End Sub

    Private Sub BuildSchedule() '打造进度
        Dim x As Integer
        Dim CallLevel As Integer
        Dim NodeInfo As TreeViewTag

        Try
            Const RoutineName As String = "FSPIDesktop.BuildSchedule"

            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            ' CreateWizard must return True first. The checks after it only display a message and
            ' skip the wizard, leaving frmWizard as CreateWizard left it.
            If CreateWizard() = True Then

                If TreeView.ActiveNode Is Nothing Then
                    'We are offline
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3978), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If
                NodeInfo = TreeView.ActiveNode.Tag
                ' Permissions are tested as a bit mask. The wizard is shown only if the modify bit
                ' is set on the active node.
                If (CInt(NodeInfo.Permissions) And Permissions.modifyPermission) = 0 Then
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3979), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If

                'wizard object
                frmWizard.UserCancel = False 'must reset flag for single object
                x = WizPropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Display, eProp.Schedule, NodeInfo.DesktopFolderId, 0, 0, 0, True, 0, "", 0) 'Wizard object

Nothing_Selected:

            End If
        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CallLevel)
    End Sub

    Private Sub BuildMonitor() '打造持续
        Dim x As Integer
        Dim CallLevel As Integer
        Dim NodeInfo As TreeViewTag

        Try
            Const RoutineName As String = "FSPIDesktop.BuildMonitor"

            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            ' The checks and wizard call are the same as in BuildSchedule, except the object type
            ' is a monitor.
            If CreateWizard() = True Then

                If TreeView.ActiveNode Is Nothing Then
                    'We are offline
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3978), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If
                NodeInfo = TreeView.ActiveNode.Tag
                If (CInt(NodeInfo.Permissions) And Permissions.modifyPermission) = 0 Then
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3979), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If

                'wizard object
                frmWizard.UserCancel = False 'must reset flag for single object
                x = WizPropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Display, eProp.Monitor, NodeInfo.DesktopFolderId, 0, 0, 0, True, 0, "", 0) 'Wizard object

Nothing_Selected:

            End If
        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CallLevel)
    End Sub

    Public Function BuildRelation() As Boolean
        Dim x As Integer
        Dim CallLevel As Integer
        Dim NodeInfo As TreeViewTag

        Try
            Const RoutineName As String = "FSPIDesktop.BuildRelation"

            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            If CreateWizard() = True Then

                If TreeView.ActiveNode Is Nothing Then
                    'We are offline
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3978), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If
                NodeInfo = TreeView.ActiveNode.Tag
                If (CInt(NodeInfo.Permissions) And Permissions.modifyPermission) = 0 Then
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3979), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If

                'wizard object
                frmWizard.UserCancel = False 'must reset flag for single object
                x = WizPropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Display, eProp.Relation, NodeInfo.DesktopFolderId, 0, 0, 0, True, 0, "", 0) 'Wizard object
                ' True only when the wizard returns 0. Every early exit or exception leaves the
                ' default False.
                BuildRelation = (x = 0)

Nothing_Selected:

            End If
        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CallLevel)

    End Function

    Public Function BuildRestore() As Boolean
        Dim x As Integer
        Dim CallLevel As Integer
        Dim NodeInfo As TreeViewTag

        Try
            Const RoutineName As String = "FSPIDesktop.BuildRestore"

            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            If CreateWizard() = True Then

                If TreeView.ActiveNode Is Nothing Then
                    'We are offline
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3978), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If
                NodeInfo = TreeView.ActiveNode.Tag
                If (CInt(NodeInfo.Permissions) And Permissions.modifyPermission) = 0 Then
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3979), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If

                'wizard object
                frmWizard.UserCancel = False 'must reset flag for single object
                x = WizPropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Display, eProp.Restore, NodeInfo.DesktopFolderId, 0, 0, 0, True, 0, "", 0) 'Wizard object
                ' As in BuildRelation, True means the restore wizard returned 0. Every other path
                ' returns False.
                BuildRestore = (x = 0)

Nothing_Selected:

            End If
        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CallLevel)

    End Function

    Private Sub InsertRule(ByRef Node As UltraTreeNode, ByRef Offset As Integer)
        Dim NodeInfo As TreeViewTag = Node.Tag

        ' For a rule node, the new rule number is its own number plus Offset. For example, rule 3
        ' with Offset 1 asks for rule 4. Other node types are ignored.
        If NodeInfo.PropPageType = eProp.Rule Then
            Call BuildRule(Node, NodeInfo.RuleNumber + Offset) 'after is what is in the tag
        End If
    End Sub

    ''' <summary>
    ''' The default number 32767 is used when no position is given. Ids come from
    ''' TreeView.ActiveNode's tag, not from RelNode.
    ''' </summary>
    Private Sub BuildRule(ByRef RelNode As UltraTreeNode, Optional ByVal NewRuleNum As Integer = 32767)
        Dim x As Integer
        Dim CallLevel As Integer
        Dim NodeInfo As TreeViewTag

        Try
            Const RoutineName As String = "FSPIDesktop.BuildRule"

            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            If TreeView.ActiveNode Is Nothing Then
                'We are offline
                cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3978), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                GoTo Nothing_Selected
            End If
            NodeInfo = TreeView.ActiveNode.Tag
            ' Unlike the other Build routines, the relation id is checked before CreateWizard. A
            ' node whose RelationId is below 1 returns quietly, with no message and no wizard.
            If NodeInfo.RelationId < 1 Then GoTo Nothing_Selected
            If CreateWizard() = True Then

                If (CInt(NodeInfo.Permissions) And Permissions.modifyPermission) = 0 Then
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3979), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo Nothing_Selected
                End If

                'wizard object
                frmWizard.UserCancel = False 'must reset flag for single object

                'find the relation from which this was selected
                x = WizPropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Display, eProp.Rule, NodeInfo.DesktopFolderId, NodeInfo.ScheduleId, NodeInfo.RelationId, NewRuleNum, True, 0, "", NodeInfo.Permissions)

Nothing_Selected:

            End If
        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(CallLevel)
    End Sub

    Private Function BuildStatusBar() As Integer '建立状态列
        Dim CallLevel As Integer
        Try
            Const RoutineName As String = "FSPIDesktop.BuildStatusBar"
            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            ' The panels are rebuilt each time in a fixed order: status, user, database,
            ' scheduler. The index each Add returns is stored, and UpdateStatusPanels uses those
            ' indexes.
            With StatusStrip
                Dim lbl As ToolStripStatusLabel
                ' Clear status bar collection and recreate.
                .Items.Clear()

                lbl = New ToolStripStatusLabel
                lbl.Text = ""
                ' Spring lets the status panel take up any width the other auto-sized panels leave
                ' free.
                lbl.Spring = True
                lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

                StatusBarPanel_Status = .Items.Add(lbl)

                ' A workstation-only license shows just the company. Otherwise the label also
                ' shows the primary product's server count.
                If cSyncLicense.LicensedWorkstationOnly Then
                    lbl = New ToolStripStatusLabel
                    lbl.Text = SPIMsgManager.SPI_Msg(353, cSyncLicense.LicensedCompany)
                    lbl.AutoSize = True
                    lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
                    StatusBarPanel_User = .Items.Add(lbl)
                Else
                    lbl = New ToolStripStatusLabel
                    lbl.Text = SPIMsgManager.SPI_Msg(354, cSPILicense.LicenseSummaries(cSPILicense.PrimaryProductId).Servers.ToString, cSyncLicense.LicensedCompany)
                    lbl.AutoSize = True
                    lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
                    StatusBarPanel_User = .Items.Add(lbl)
                End If

                lbl = New ToolStripStatusLabel
                lbl.Text = "Database"
                lbl.AutoSize = True
                lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
                StatusBarPanel_Database = .Items.Add(lbl)

                lbl = New ToolStripStatusLabel
                lbl.AutoSize = True
                lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
                lbl.Image = Me.Images16x16.Images(39)
                StatusBarPanel_Scheduler = .Items.Add(lbl)

            End With
            UpdateStatusPanels()
            ' Returns the handle of the startup status text, shown with the AppStarting cursor. It
            ' is 0 if an exception occurred first.
            BuildStatusBar = cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.DefaultPanel, SPIMsgManager.SPI_Msg(658), -1, Cursors.AppStarting, Nothing, Nothing, False)

        Catch ex As Exception
            Call MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(CallLevel)
        End Try
    End Function

    Private Sub UpdateStatusPanels() '更新状态列区
        Const RoutineName As String = "FSPIDesktop.UpdateStatusPanels"
        ' Static keeps the flag between calls, so the size warning appears at most once for this
        ' form instance.
        Static bDBSizeWarning As Boolean
        Dim CallLevel As Integer

        Try
            CallLevel = cSPI.SPI_RoutinePush(RoutineName, -2)

            Dim tmp As FileInfo

            With StatusStrip
                .Items(Me.StatusBarPanel_Database).Text = cAdoNet.DatabaseName
                If cAdoNet.IsJet Then
                    tmp = New FileInfo(cAdoNet.JetPath)
                    ' The limit is 1.5 × 1024³ = 1,610,612,736 bytes, so a 1.6 GB file passes the
                    ' check and a 2 GB file triggers it.
                    If Not bDBSizeWarning AndAlso tmp.Length > 1.5 * 1024 * 1024 * 1024 Then
                        'oh my goodness, this db is way too large
                        bDBSizeWarning = True
                        cSPI.SPIMsgBox(String.Format("Your Jet database size is {0} and is too large for practical use. ", cSPI.SPI_FormatByteCount(tmp.Length, False, False, False)) &
                                       "You should compact your database and if it is still too large, consider using SQL 2008 Express instead. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

                    End If

                    .Items(Me.StatusBarPanel_Database).ToolTipText = cAdoNet.JetPath & String.Format(" (Jet, {0})", cSPI.SPI_FormatByteCount(tmp.Length, False, False, False))

                Else
                    .Items(Me.StatusBarPanel_Database).ToolTipText = SPIMsgManager.SPI_Msg(724, cSPI.SPI_GetLogonId, "[" & cAdoNet.SQLServerName & "] " & cAdoNet.SQLDBName) & " (SQL)"
                    .Items(Me.StatusBarPanel_Database).ToolTipText = "[" & cAdoNet.SQLServerName & "] " & cAdoNet.SQLDBName & " (SQL)"

                End If

                ' The scheduler panel's image and tooltip are set from AnySchedulerIsActive on
                ' every call.
                If AnySchedulerIsActive() Then
                    .Items(StatusBarPanel_Scheduler).Image = Me.Images16x16.Images(32) 'running

                    .Items(StatusBarPanel_Scheduler).ToolTipText = SPIMsgManager.SPI_Msg(3178) & " " & SPIMsgManager.SPI_Msg(3736)
                Else
                    .Items(StatusBarPanel_Scheduler).Image = Me.Images16x16.Images(39) 'stopped

                    .Items(StatusBarPanel_Scheduler).ToolTipText = SPIMsgManager.SPI_Msg(3179) & SPIMsgManager.SPI_Msg(3736)
                End If
            End With

        Catch ex As Exception
            ' Unlike the other routines here, errors are rethrown to the caller after the error
            ' details are attached, not reported on the spot.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(CallLevel)
        End Try

    End Sub

#End Region
End Class
