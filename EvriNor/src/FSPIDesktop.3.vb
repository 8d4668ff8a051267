' Builds, restores and saves the state of the desktop tree, opens property pages and popup menus
' for tree nodes, and decides whether a relation or schedule is busy. InitializeTree reads the
' per-logon "ExpNodes." and "TreeKey." control values. It refreshes the tree with F5Request set,
' so busy checks made during that refresh try to reset stale busy flags. It then re-expands
' groups, checks the SQL Server lock folder and the local scheduler service, and may start a
' scheduler for an overdue job. SaveSelectedNode writes the same two control values back, and the
' routines that push a routine name on SPIMsgManager pop it before leaving.
Imports SPICommonLib
Imports SPIDBLib.Addresses
Imports SPIDBLib.DBHelperFuncs
Imports SPIDBLib.DBTables
Imports SPILicenseLib
Imports QuaroTo
Imports SyncAsyncMsgsLib
Imports SyncCommonLib
Imports SyncDBLib
Imports SyncLicenseLib
Imports SyncObjSecurityLib
Imports EvriNor.MSPIDesktop
Imports System.DirectoryServices
Imports System.ServiceProcess
Imports System.IO
Imports SyncUtilLib
Imports SyncOptionsLib

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

#Region "private data"
#End Region

    ''' <summary>
    ''' Closes the page now shown, then displays the page described by the active node's tag.
    ''' Returns True only when both the close and the display return DialogOK. Otherwise the
    ''' function value stays at its default False, including when an exception is caught.
    ''' </summary>
    Private Function DisplayPropPage() As Boolean
        Dim RetCode As Integer 'routine return code
        Dim Tag As TreeViewTag
        Const RoutineName As String = "FSPIDesktop.DisplayPropPage"

        Try
            RetCode = SPIMsgManager.cSPI.SPI_RoutinePush(RoutineName)
            RetCode = Me.PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Close)
            ' Exit Try skips the Return, so a close that is not DialogOK leaves the current page
            ' in place and yields False.
            If RetCode <> MSG_DISPOSITION.cSPI_MsgDisp_DialogOK Then Exit Try
            ' A missing active node, or a tag that is not a TreeViewTag, raises an exception here;
            ' the Catch handles it and the result is False.
            Tag = CType(Me.TreeView.ActiveNode.Tag, TreeViewTag)
            ' UserCancel is cleared before the new page is displayed, so a cancel left over from
            ' an earlier page does not carry over.
            Me.UserCancel = False
            ' Every identifier comes from the node's tag; the False, 0 and "" arguments are the
            ' same for every node.
            RetCode = Me.PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Display, _
                                                   Tag.PropPageType, Tag.DesktopFolderId, Tag.ScheduleId, _
                                                   Tag.RelationId, Tag.RuleNumber, False, 0, "", Tag.Permissions)
            If RetCode <> MSG_DISPOSITION.cSPI_MsgDisp_DialogOK Then Exit Try
            Return True
        Catch Excep As Exception
            'should never have an error
            MSPIDesktop.AssertDebugNotify(Excep)
        Finally
            'Return at the location it was called from
            SPIMsgManager.cSPI.SPI_RoutinePop(RetCode)
        End Try

    End Function
    ''' <summary>
    ''' MousePoint is in tree client coordinates and is converted to screen coordinates for the
    ''' popup. It is not reassigned despite being ByRef.
    ''' </summary>
    Private Sub ShowNodePopupMenu(ByRef MousePoint As Point, ByVal Node As Infragistics.Win.UltraWinTree.UltraTreeNode)
        Const RoutineName As String = "FSPIDesktop.ShowNodePopupMenu"
        Dim RetCode As Integer
        Try
            ' Object.Equals also compares Nothing safely, so a click where Node is Nothing shows a
            ' menu only when there is no active node either.
            RetCode = SPIMsgManager.cSPI.SPI_RoutinePush(RoutineName)
            ' only enable popup menu if mouse occurs on currently active node
            If Object.Equals(Node, TreeView.ActiveNode) Then
                ' Button and menu states are recomputed for this node first, so the popup reflects
                ' what the node currently allows.
                EnableButtonsAndMenus(Node)

                'display the tree shortcut popup menu

                ToolBarMgr.ShowPopup("TreePopupMenu", TreeView, TreeView.PointToScreen(MousePoint))
            End If
        Catch Excep As Exception
            ' The exception is attached to the message manager's error state as well as being
            ' reported in debug.
            SPIMsgManager.SPI_AssertErrAttach(Excep)
            MSPIDesktop.AssertDebugNotify(Excep)
        End Try

        ' Sits after the Try rather than in a Finally, but because every exception is caught it is
        ' still reached on both paths.
        SPIMsgManager.cSPI.SPI_RoutinePop(RetCode)
    End Sub

    ''' <summary>
    ''' For relation, scan and rule pages, filters the cached RelationRoots table by RelId; a
    ''' non-zero BusyScheduleId means busy. For schedule and monitor pages, filters Schedules by
    ''' SchedId; Status "B" or "M" means busy. When F5Request is set, each busy row gets a reset
    ''' attempt, and a successful reset turns the result back to not busy and logs a warning. ExecId
    ''' receives the last matched row's execution id.
    ''' </summary>
    Private Function ObjectIsBusy(ByVal SchedId As Integer, ByVal RelId As Integer, _
                                  ByVal ObjectType As SyncAsyncMsgs.PropertyPageTypes, ByRef ExecId As Integer) As Boolean
        Dim RetCode As Integer 'routine return code
        Dim ResetSuccess As Boolean
        Dim RelRefreshTree As Boolean
        Dim SchedRefreshTree As Boolean
        Dim Success As Boolean
        ' The busy helper is created lazily, only when a reset is actually attempted, and is
        ' reused for further rows in the same call.
        Dim SyncBusyCls As SPISyncBusy = Nothing
        Dim Dv As DataView = Nothing
        Dim DvSched As DataView = Nothing
        Dim Row As DBTables.RelationRootsRow
        Dim Rowv As DataRowView
        Dim SchedRow As DBTables.SchedulesRow
        Dim RowvSched As DataRowView
        ' The default covers page types outside both groups and ids with no matching row; ExecId
        ' is then left as the caller passed it.
        ObjectIsBusy = False
        Const RoutineName As String = "FSPIDesktop.ObjectIsBusy"

        Try
            RetCode = SPIMsgManager.cSPI.SPI_RoutinePush(RoutineName)

            Select Case ObjectType
                Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Relation, _
                     SyncAsyncMsgs.PropertyPageTypes.PropPgType_Scan, _
                     SyncAsyncMsgs.PropertyPageTypes.PropPgType_Rule
                    '************* RELATION *************

                    Dv = New DataView(cSyncDBAccess.Tables.RelationRoots, "RelationId=" & CStr(RelId), _
                                   "", DataViewRowState.CurrentRows)
                    ' The filter is built from the id, e.g. RelId 12 gives "RelationId=12", and
                    ' only current (not deleted) rows are enumerated.
                    For Each Rowv In Dv
                        Row = CType(Rowv.Row, DBTables.RelationRootsRow)
                        If Row.BusyScheduleId <> 0 Then
                            ObjectIsBusy = True
                            'if the F5 key was pressed then verify the par busy flag is accurate
                            If F5Request Then
                                'allocate the synchronize busy class
                                If SyncBusyCls Is Nothing Then
                                    SyncBusyCls = New SyncCommonLib.SPISyncBusy(cSyncCommon)
                                End If
                                Try
                                    ' A True RelRefreshTree after the reset asks for another tree
                                    ' refresh through RefreshTreeRetry.
                                    ResetSuccess = SyncBusyCls.RelationResetBusy(Row, RelRefreshTree)
                                    If RelRefreshTree Then
                                        Me.RefreshTreeRetry = True
                                    End If
                                Catch Excep As DBConcurrencyException
                                    ResetSuccess = False
                                    Me.RefreshTreeRetry = True
                                Catch Excep As Exception
                                    ' Any other failure is only reported in debug; the outcome
                                    ' then depends on ResetSuccess as it stood.
                                    MSPIDesktop.AssertDebugNotify(Excep)
                                End Try
                                If ResetSuccess Then
                                    ObjectIsBusy = False
                                    ' Clears the error state left by the reset attempt before
                                    ' logging message 647 with the relation name as a warning.
                                    SPIMsgManager.cSPI.SPI_ErrClear()
                                    cSyncCommon.LogEvent(SPICommon.EventSeverity.Warning, _
                                                         SPICommon.EventCategory.Synchronization, _
                                                         SPIMsgManager.SPI_Msg(647, Row.RelationName))
                                Else
                                    'failed to reset busy flag
                                    ObjectIsBusy = True
                                End If
                            End If
                        End If
                        ' Copied for every matched row, busy or not, so with several rows the last
                        ' one wins.
                        ExecId = Row.BusyExecId
                    Next
                Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Schedule, _
                     SyncAsyncMsgs.PropertyPageTypes.PropPgType_Monitor
                    '************* SCHEDULER *************
                    DvSched = New DataView(cSyncDBAccess.Tables.Schedules, "ScheduleId=" & CStr(SchedId), _
                                   "", DataViewRowState.CurrentRows)
                    For Each RowvSched In DvSched
                        SchedRow = CType(RowvSched.Row, DBTables.SchedulesRow)
                        ' Only these two status letters count as busy; any other status leaves the
                        ' schedule free.
                        If SchedRow.Status = "B" OrElse SchedRow.Status = "M" Then
                            ObjectIsBusy = True
                            'if the F5 key was pressed then verify the schedule busy flag is accurate
                            If F5Request Then
                                If SyncBusyCls Is Nothing Then
                                    SyncBusyCls = New SyncCommonLib.SPISyncBusy(cSyncCommon)
                                End If
                                Try
                                    ' Same reset pattern as for relations, using the schedule
                                    ' reset with False as its second argument.
                                    Success = SyncBusyCls.ScheduleResetBusy(SchedRow, False, SchedRefreshTree)
                                    If SchedRefreshTree Then
                                        Me.RefreshTreeRetry = True
                                    End If

                                Catch Excep As DBConcurrencyException
                                    Success = False
                                    Me.RefreshTreeRetry = True
                                Catch Excep As Exception
                                    MSPIDesktop.AssertDebugNotify(Excep)
                                End Try
                                If Success Then
                                    ObjectIsBusy = False
                                    SPIMsgManager.cSPI.SPI_ErrClear()
                                    ' Monitor pages log message 648 and schedule pages message
                                    ' 649, both with the schedule name.
                                    If ObjectType = SyncAsyncMsgs.PropertyPageTypes.PropPgType_Monitor Then
                                        cSyncCommon.LogEvent(SPICommon.EventSeverity.Warning, _
                                                             SPICommon.EventCategory.Synchronization, _
                                                             SPIMsgManager.SPI_Msg(648, SchedRow.ScheduleName))
                                    Else
                                        cSyncCommon.LogEvent(SPICommon.EventSeverity.Warning, _
                                                             SPICommon.EventCategory.Synchronization, _
                                                             SPIMsgManager.SPI_Msg(649, SchedRow.ScheduleName))
                                    End If
                                Else
                                    'failed to reset busy flag
                                    ObjectIsBusy = True
                                End If
                            End If
                        End If
                        ExecId = SchedRow.ExecId
                    Next

                ' Page types that are neither relations nor schedules leave the result False.
                Case Else
                    Exit Try
            End Select

        Catch Excep As Exception
            MSPIDesktop.AssertDebugNotify(Excep)
        Finally
            ' The views are disposed in Finally so they are released even when an exception was
            ' caught. With logging active, a line such as "PropPgType_Relation ScheduleId=0,
            ' RelationId=12, IsBusy=True" records the decision.
            If Dv IsNot Nothing Then
                Dv.Dispose()
            End If
            If DvSched IsNot Nothing Then
                DvSched.Dispose()
            End If
            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then
                SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("{0} ScheduleId={1}, RelationId={2}, IsBusy={3}", _
                                                         ObjectType.ToString, SchedId, RelId, ObjectIsBusy.ToString))
            End If
            'Return at the location it was called from
            SPIMsgManager.cSPI.SPI_RoutinePop(RetCode)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the tree at start-up and restores the user's selection and expanded groups. Warns
    ''' when the lock folder or the local scheduler service cannot be reached. Clears schedule
    ''' servers that have no scheduler, then starts a scheduler for the first overdue job when none
    ''' covers it.
    ''' </summary>
    Private Sub InitializeTree()
        Dim NodeFlags As ExpNode_Flags
        Dim RetCode As Integer
        Dim FoundLocalScheduler As Boolean
        Dim FoundExpanded As Boolean
        Dim ExpNodeRegVal As String
        Dim RootTreeNodeCol As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Enabled As Boolean
        Dim DskFolderId As Integer
        Dim Node2 As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim NodeTag As TreeViewTag
        Dim LockFolder As String
        Dim SchedulerRow As DBTables.AgentLogonsRow
        Dim Successful As Boolean
        Dim ComputerName As String
        Dim FoundSchedIdToSelect As Boolean
        Dim SchedRow As DBTables.SchedulesRow
        Dim CopiedSchedToScheduler As Boolean
        Dim SchedLogRow As DBTables.AgentLogonsRow
        Dim StartScheduler As Boolean
        Dim AgentRow As DBTables.AgentLogonsRow

        Const RoutineName As String = "FSPIDesktop.InitializeTree"

        Try
            RetCode = SPIMsgManager.cSPI.SPI_RoutinePush(RoutineName)

            ' NodeFlags is still 0 when passed as the default, so a logon with no saved value
            ' expands no groups.
            NodeFlags = CType(cSyncCommon.SyncControlValueGet("ExpNodes." & SPIMsgManager.cSPI.SPI_GetLogonId, CInt(NodeFlags), #1/1/1900#), ExpNode_Flags)
            Me.SelectedNodeInfo = Nothing

            ExpNodeRegVal = ""
            ' A non-empty saved key is kept in SelectedNodeInfo as a tag carrying only that key.
            ' Without one, SelectedNodeInfo stays Nothing.
            ExpNodeRegVal = cSyncCommon.SyncControlValueGet("TreeKey." & SPIMsgManager.cSPI.SPI_GetLogonId, ExpNodeRegVal, #1/1/1900#)
            If Len(ExpNodeRegVal) > 0 Then
                Try
                    Me.SelectedNodeInfo = New TreeViewTag
                    Me.SelectedNodeInfo.Key = ExpNodeRegVal
                Catch e As Exception
                    'ignoring
                End Try
            End If

            Me.ToolActive = False

            'clear the tree
            Me.TreeView.Nodes.Clear()

            'ensure prop page is hidden
            Me.panelPropContainer.Visible = False

            'if background made black then remove background image to show solid black background
            If System.Drawing.SystemColors.Window.R < 220 OrElse System.Drawing.SystemColors.Window.G < 220 OrElse System.Drawing.SystemColors.Window.B < 220 Then
                ' Any window color component under 220 drops the background image. For example, a
                ' window color of (32,32,32) gives a plain dark background, while (255,255,255)
                ' keeps the image.
                TreeView.Appearance.ImageBackground = Nothing
            End If

            'disable the apply and cancel button
            Me.cmdApply.Enabled = False
            Me.cmdCancel.Enabled = False
            ' F5Request is on only for this first refresh, so busy checks made during it may reset
            ' stale busy flags. It is switched off immediately after.
            Me.F5Request = True
            RefreshTree(False)
            Me.F5Request = False

            ' If the refresh left no root expanded, the first root is expanded so the tree does
            ' not open fully collapsed.
            FoundExpanded = False
            For Each RootTreeNodeCol In Me.TreeView.Nodes
                If RootTreeNodeCol.Expanded Then
                    FoundExpanded = True
                    Exit For
                End If
            Next
            If Not FoundExpanded Then
                If Me.TreeView.Nodes.Count > 0 Then
                    'first node is expanded by default
                    Me.TreeView.Nodes(0).Expanded = True
                End If
            End If
            ' With nothing selected, the first root is selected. The form is enabled for the
            ' selection and its prior enabled state is restored afterwards.
            If Me.TreeView.SelectedNodes.Count = 0 Then
                If Me.TreeView.Nodes.Count > 0 Then
                    Enabled = NewFormEnabled(True)
                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Selecting root node.")

                    Me.TreeView.Nodes(0).Expanded = True
                    Me.TreeView.ActiveNode = Me.TreeView.Nodes(0)
                    Me.TreeView.Nodes(0).Selected = True
                    NewFormEnabled(Enabled)
                End If
            End If

            Try
                ' DskFolderId stays 0 with no selection. Only the root whose DesktopFolderId
                ' matches gets its group children expanded from the saved flags. For example,
                ' flags RootRels Or RootMons expand the Relations and Monitors groups but not
                ' Restores or Schedules.
                DskFolderId = 0
                If Me.TreeView.SelectedNodes.Count > 0 Then
                    NodeTag = CType(Me.TreeView.SelectedNodes(0).Tag, TreeViewTag)
                    DskFolderId = NodeTag.DesktopFolderId
                End If

                For Each RootTreeNodeCol In Me.TreeView.Nodes
                    If CType(RootTreeNodeCol.Tag, TreeViewTag).DesktopFolderId = DskFolderId Then
                        For Each Node2 In RootTreeNodeCol.Nodes
                            Select Case CType(Node2.Tag, TreeViewTag).PropPageType
                                Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Relations
                                    If CBool(NodeFlags And ExpNode_Flags.RootRels) Then
                                        Node2.Expanded = True
                                    End If
                                Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Restores
                                    If CBool(NodeFlags And ExpNode_Flags.RootRests) Then
                                        Node2.Expanded = True
                                    End If
                                Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Schedules
                                    If CBool(NodeFlags And ExpNode_Flags.RootScheds) Then
                                        Node2.Expanded = True
                                    End If
                                Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Monitors
                                    If CBool(NodeFlags And ExpNode_Flags.RootMons) Then
                                        Node2.Expanded = True
                                    End If
                            End Select
                        Next
                    End If
                Next

                ' With an empty tree, ActiveNode is Nothing. The resulting exception is attached
                ' by the inner Catch, so status panels are still updated.
                If Me.TreeView.ActiveNode.IsInView = False Then
                    Me.TreeView.ActiveNode.BringIntoView()
                End If
            Catch Excep As Exception
                SPIMsgManager.SPI_AssertErrAttach(Excep)
            End Try

            UpdateStatusPanels()
        Catch Excep As Exception
            MSPIDesktop.AssertDebugNotify(Excep)
        End Try

        ' Only SQL Server databases use the lock folder; when it cannot be reached, the user is
        ' told and start-up continues.
        If cAdoNet.IsSqlServer Then
            LockFolder = cAdoNet.LockPath
            If Not Directory.Exists(LockFolder) Then
                SPIMsgManager.cSPI.SPIMsgBox(String.Format("The locking folder of '{0}' is not accessible, making it impossible for the desktop program to determine if jobs are busy. ", LockFolder) & _
                                             "Re-open your SQL database so that you can specify a UNC folder path that can be accessed by desktop programs to verify if jobs are busy. ", _
                                             MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
        End If

        ' Finds the scheduler row for this computer, comparing names case-insensitively, and
        ' probes its service named ProductName & "Scheduler". The loop ends after the first
        ' matching row whether or not the probe succeeds.
        FoundLocalScheduler = False
        For Each SchedulerRow In SchedulerRows
            If SchedulerRow.Computer.ToLower = SPIMsgManager.cSPI.SPI_GetComputerName.ToLower Then
                Try
                    If SchedCtl Is Nothing Then
                        ' The controller is created once and kept in SchedCtl for later use.
                        SchedCtl = New ServiceController
                    End If
                    SchedCtl.MachineName = SPIMsgManager.cSPI.SPI_GetComputerName
                    SchedCtl.ServiceName = SPIMsgManager.cSPI.ProductName & "Scheduler"
                    ' Reading this property makes the controller query the service, so a service
                    ' that is missing or unreachable shows up as an exception here.
                    Successful = SchedCtl.CanPauseAndContinue
                    'if I found a scheduler for this logon id
                    'then no need to search the rest,
                    'because only one is allowed
                    'per logon id
                    FoundLocalScheduler = True
                Catch e As Exception
                    If SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3975) & _
                                                    SPIMsgManager.SPI_Msg(3976, SPIMsgManager.cSPI.ProductName) & _
                                                    vbNewLine & vbNewLine & _
                                                    "Would you like to install the Scheduler Service now? ", _
                                                    MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        ' The user can install the scheduler service on the spot; declining leaves
                        ' FoundLocalScheduler False.
                        ConfigureSchedulers()
                    End If
                End Try
                Exit For
            End If
        Next

        Try

            'start the scheduler by running any past due jobs
            ComputerName = ""
            'locate the first overdue job
            For Each SchedRow In cSyncDBAccess.Tables.Schedules.Rows
                ' Schedules are visited in table order, and the visit stops at the first overdue
                ' one. A schedule whose SchedServer matches no scheduler row gets a warning, has
                ' SchedServer cleared and is saved. The warning uses one message pair for
                ' ScheduleType 1 and another pair for every other type.
                With SchedRow                       'Yep, find first overdue job, because that
                    If Len(.SchedServer) > 0 Then  ' is the selected server
                        CopiedSchedToScheduler = False
                        For Each SchedLogRow In SchedulerRows
                            If SchedLogRow.Computer.ToLower = .SchedServer.ToLower Then
                                CopiedSchedToScheduler = True
                                Exit For
                            End If
                        Next
                        'the user previously selected to copy the schedule to the 
                        'scheduling agent, so we need to clear the non existant scheduler. 
                        'This also prevents the desktop from setting the schedules to 
                        'error state so that BeforeUninitialize isn't triggered and the next desktop
                        '[possibly the installing desktop] gets the opportunity to 
                        'finish copying all schedules to its database
                        If Not CopiedSchedToScheduler Then
                            If .ScheduleType = 1 Then
                                SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3839) & _
                                                                           SPIMsgManager.SPI_Msg(3840), .ScheduleName, .SchedServer))
                            Else
                                SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3841) & _
                                                                           SPIMsgManager.SPI_Msg(3842), .ScheduleName, .SchedServer))
                            End If
                            .SchedServer = ""
                            Try
                                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
                            Catch Excep As DBConcurrencyException
                                SPIMsgManager.SPI_AssertErrAttach(Excep)
                                ' On a concurrency failure, only this row's pending change is
                                ' rolled back, so its SchedServer keeps the database value.
                                .RejectChanges()
                            Catch Excep As Exception
                                'should never get here
                                Throw
                            End Try
                        End If
                    End If
                    ' Overdue means waiting with a NextExecution already in the past, or status
                    ' "R". The schedule's server is used as the target computer only when bit 64
                    ' of Flags is set.
                    If (.Status = "W" AndAlso .NextExecution < Now) OrElse .Status = "R" Then
                        FoundSchedIdToSelect = True
                        If Len(.SchedServer) > 0 Then
                            If (.Flags And 64) <> 0 Then
                                ComputerName = .SchedServer
                            End If
                        End If
                        Exit For
                    End If
                End With
            Next

            'if we found  only run the selected job if the scheduling server is remote
            If FoundSchedIdToSelect Then
                ' Continues when the target computer is not this one (an empty name also counts)
                ' or when a local scheduler was found. Only an overdue job aimed at this computer
                ' with no local scheduler is skipped.
                If ComputerName.ToLower <> SPIMsgManager.cSPI.SPI_GetComputerName.ToLower OrElse FoundLocalScheduler Then
                    'locate whether a scheduler was copied to a remote computer
                    StartScheduler = True
                    ' Rows with an empty AgentGUID are ignored. With a target computer, a row on
                    ' that computer cancels the start. With no target computer, any remaining row
                    ' cancels it. For example, target "srv2" with agents only on "srv1" still
                    ' starts a scheduler.
                    For Each AgentRow In SchedulerRows
                        If AgentRow.AgentGUID <> "" Then
                            'found a valid scheduler, so see if it is on the same computer as
                            'the first overdue job
                            If Len(ComputerName) > 0 Then
                                'computer was populated by the scheduled task that was overdue
                                If ComputerName.ToLower <> AgentRow.Computer.ToLower Then Continue For
                                'scheduler was copied to the correct computer, so exit
                                StartScheduler = False
                                Exit For
                            Else
                                'found a scheduler.
                                'the overdue tasks are on this computer 
                                StartScheduler = False
                                Exit For
                            End If
                        End If
                    Next
                    If StartScheduler Then
                        ' Started with the overdue-job prompt and the target computer, which may
                        ' be empty.
                        ActivateScheduler(LoadSchedPrompt.OverdueJob, ComputerName)
                    End If
                End If
            End If
        Catch Excep As Exception
            MSPIDesktop.AssertDebugNotify(Excep)

        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(RetCode)

    End Sub

    ''' <summary>
    ''' Returns the form's prior Enabled value so callers can restore it, e.g. save =
    ''' NewFormEnabled(True), work, then NewFormEnabled(save). The property is set, and a log line
    ''' written, only when the state actually changes.
    ''' </summary>
    Private Function NewFormEnabled(ByVal NewState As Boolean) As Boolean
        ' return the prior enabled status, returns true if this form was previously enabled
        ' and false if this form was previously disabled.
        ' If a dialog on a new thread has control, then the form is disabled regardless if Enabled=True, 
        ' therefore check if the dialog has control before enabling the form.  If the user
        ' disables the new form, then the system won't enable the new form

        NewFormEnabled = Me.Enabled
        'return the enabled status

        If Me.Enabled <> NewState Then
            'set the enabled status
            Me.Enabled = NewState
            If NewState Then
                SPIMsgManager.cSPI.cSPILog.InsertMsg("Desktop enabled. ")
            Else
                SPIMsgManager.cSPI.cSPILog.InsertMsg("Desktop disabled. ")
            End If
        End If
    End Function

    ''' <summary>
    ''' Records the active node's key and which group nodes are expanded under roots sharing its
    ''' desktop folder, then saves both per logon. They are the values InitializeTree reads back.
    ''' With no active node, 0 and an empty key are saved.
    ''' </summary>
    Private Sub SaveSelectedNode()
        Dim ExpNodes As ExpNode_Flags
        Dim ExpNodeRegVal As String = ""
        Dim DskFolderId As Integer

        Dim RootTreeNodeCol As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Node2 As Infragistics.Win.UltraWinTree.UltraTreeNode
        Try
            ' Each expanded group ORs its flag in, e.g. expanded Relations and Schedules give
            ' RootRels Or RootScheds.
            ExpNodes = 0
            If Me.TreeView.ActiveNode IsNot Nothing Then
                ExpNodeRegVal = CType(Me.TreeView.ActiveNode.Tag, TreeViewTag).Key
                DskFolderId = CType(Me.TreeView.ActiveNode.Tag, TreeViewTag).DesktopFolderId
                'save expanded nodes
                For Each RootTreeNodeCol In Me.TreeView.Nodes
                    If CType(RootTreeNodeCol.Tag, TreeViewTag).DesktopFolderId = DskFolderId Then
                        For Each Node2 In RootTreeNodeCol.Nodes
                            If Node2.Expanded Then
                                Select Case CType(Node2.Tag, TreeViewTag).PropPageType
                                    Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Relations
                                        ExpNodes = ExpNodes Or ExpNode_Flags.RootRels
                                    Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Restores
                                        ExpNodes = ExpNodes Or ExpNode_Flags.RootRests
                                    Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Schedules
                                        ExpNodes = ExpNodes Or ExpNode_Flags.RootScheds
                                    Case SyncAsyncMsgs.PropertyPageTypes.PropPgType_Monitors
                                        ExpNodes = ExpNodes Or ExpNode_Flags.RootMons
                                End Select
                            End If
                        Next
                    End If
                Next
            End If

            ' The keys carry the logon id, so each logon keeps its own tree state.
            cSyncCommon.SyncControlValueSetObj("ExpNodes." & SPIMsgManager.cSPI.SPI_GetLogonId, CInt(ExpNodes))
            cSyncCommon.SyncControlValueSetObj("TreeKey." & SPIMsgManager.cSPI.SPI_GetLogonId, ExpNodeRegVal)
            ' Both values are written to the database in one update of the control table.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SPI_Control)

        Catch Excep As DBConcurrencyException
            SPIMsgManager.SPI_AssertErrAttach(Excep)
            ' Rejecting the whole control table discards every pending control change in it, not
            ' just these two values.
            cSyncDBAccess.Tables.SPI_Control.RejectChanges()

        Catch Excep As Exception
            MSPIDesktop.AssertDebugNotify(Excep)
        End Try
    End Sub

End Class
