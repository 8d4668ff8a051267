' Implements the desktop form's job actions: cancelling and re-scanning the job behind a selected
' tree node, and making sure a scheduler service is running before schedule work proceeds. The
' actions share one set of checks. They refuse to act while the wizard is open, call
' PropertyMgr.ConfirmClose before acting, and resolve the node's TreeViewTag through RelationRoots
' or Schedules rows. Running jobs are reached through cSyncAsyncMsgs or SendRecReScan using an
' ExecId. Scheduler lookups all read SchedulerRows, which SchedulersLoadRows refreshes. Each
' routine pushes a RoutineId on entry and pops it before returning.
Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic.CallType
Imports System.ServiceProcess
Imports Microsoft.VisualBasic.MsgBoxStyle
Imports System.Runtime.InteropServices
Imports SPI
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports SPIDBLib
Imports ObteLix
Imports System.Data.SqlClient
Imports SPICommonLib.SPICommon
Imports SyncDBLib
Imports SyncDBLib.DBTables
Imports System.Collections.Generic
Imports SyncUtilLib
Imports QuaroTo
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinStatusBar
Imports SPILicenseLib
Imports System.data
Imports SyncLicenseLib
Imports SyncAsyncMsgsLib
Imports System.DirectoryServices
Imports SyncObjSecurityLib
Imports System.Transactions

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form
    ' Public Declarations

    ' Private Declarations

    Public Function CancelJob(ByVal Node As UltraTreeNode) As Boolean
        ' Stays 0 when the node's row has no active execution, and then no cancel message is sent.
        Dim RoutineId As Integer = 0
        Dim ExecId As Integer = 0
        Dim TV As TreeViewTag


        ' Stays -1 unless the status bar was updated, so the Finally block restores the panel only
        ' after a successful update.
        Dim StatusBarIndex As Integer = -1
        Try

            RoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.CancelJob", -2)


            If Not WizPropertyMgr Is Nothing Then
                cSPI.SPIMsgBox(SPI_Msg(3182))
                Exit Try
            End If
            ' Runs before the Yes/No prompt, so a user with uncommitted edits is stopped before
            ' being asked to confirm the cancel.
            If Not PropertyMgr.ConfirmClose Then
                'user is editing a screen and must commit his changes
                Exit Try
            End If

            If Not Node Is Nothing Then
                If cSPI.SPIMsgBox(SPI_Msg(792), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
                    Exit Try
                End If

                ' ExecIdForNode reads TreeView.SelectedNodes(0) rather than taking a parameter, so
                ' the node must be selected before that call or the wrong job would be cancelled.
                Node.Selected = True
            Else
                Exit Try
            End If

            TV = CType(Node.Tag, TreeViewTag)

            ' Permissions is a bit set, and only the Run bit is tested here.
            If (TV.Permissions And TreeViewTag.TreeViewPermissions.Run) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(3989))
                Exit Try
            End If

            StatusBarIndex = cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.pnlInfo, "Cancelling job", -1, Windows.Forms.Cursors.WaitCursor)

            ' A relation or schedule row that has been deleted is reported and the tree refreshed
            ' inside ExecIdForNode. The 0 it then returns makes CancelJob return True without
            ' sending anything.
            ExecId = ExecIdForNode()


            If cObjSecurity Is Nothing Then
                cObjSecurity = New SyncObjSecurity(cSPI, cSyncCommon)
            End If
            CurUserSecurityGroups = cObjSecurity.GetUserGroups

            'Send the security group list for this user so the filter works
            If ExecId <> 0 Then
                ' The user's security groups go out before the cancel so the receiving side can
                ' filter the request against them.
                cSyncAsyncMsgs.SendSecurityUser(, CurUserSecurityGroups, ExecId)
                If cSyncAsyncMsgs.SendCancel(Nothing, 0, ExecId) = False Then
                    cSPI.SPIMsgBox(SPI_Msg(3090) & SPI_Msg(3091))
                    Exit Try
                End If
            End If
            ' Reached both after a sent cancel and when ExecId is 0, so True means only that no
            ' step failed.
            CancelJob = True

        Catch ex As Exception
            AssertDebugNotify(ex)
        Finally

            If StatusBarIndex >= 0 Then
                cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.pnlStatus, "", StatusBarIndex)
            End If
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Function
    ''' <summary>
    ''' Maps the first selected node to the execution it belongs to. Relation pages use the
    ''' relation's BusyExecId and schedule pages use the schedule's ExecId. Any other page type, or
    ''' a missing row, leaves the default result of 0.
    ''' </summary>
    Public Function ExecIdForNode() As Integer


        Dim RoutineId As Integer
        Try

            RoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.ExecIdForNode", -2)

            Dim Node As UltraTreeNode = TreeView.SelectedNodes(0)
            Dim TV As TreeViewTag = CType(Node.Tag, TreeViewTag)

            Select Case TV.PropPageType
                Case SyncAsyncMsgs.PropertyPageTypes.RelationFile, SyncAsyncMsgs.PropertyPageTypes.RelationSub
                    Dim RelationRoot As RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(TV.RelationId)

                    ' The cached row can disappear after the tree was built, so the user is told
                    ' and the tree is reloaded from the database.
                    If RelationRoot Is Nothing Then
                        cSPI.SPIMsgBox(SPI_Msg(3186) & SPI_Msg(3132))
                        RefreshTree(True, True, False)
                        Exit Try
                    End If
                    ExecIdForNode = RelationRoot.BusyExecId

                Case SyncAsyncMsgs.PropertyPageTypes.ScheduleProperties, SyncAsyncMsgs.PropertyPageTypes.ScheduleSummary

                    Dim ScheduleRoot As SchedulesRow = cSyncDBAccess.Tables.Schedules.FindByScheduleId(TV.ScheduleId)

                    If ScheduleRoot Is Nothing Then
                        cSPI.SPIMsgBox(SPI_Msg(3188) & SPI_Msg(3132))
                        RefreshTree(True, True, False)
                        Exit Try
                    End If
                    ExecIdForNode = ScheduleRoot.ExecId

                Case Else

            End Select
        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try
        ' Placed after the Try block, so the pop runs both on the normal path and after a handled
        ' exception.
        cSPI.SPI_RoutinePop(RoutineId)
    End Function
    ''' <summary>
    ''' Marks files for re-scan by zeroing the journal counters in SPI_Control. If a job is active,
    ''' it sends a re-scan request to it instead or as well. A Nothing node means the call is
    ''' internal: the current selection is used, and both the confirmation prompt and ConfirmClose
    ''' are skipped.
    ''' </summary>
    Private Function RescanFiles(ByVal Node As UltraTreeNode) As Boolean

        Dim RoutineId As Integer
        Dim ReasonMsg(1) As String
        Dim ExecId As Integer
        Dim TV As TreeViewTag
        Dim RelationKey As Integer
        Dim RelationId As Integer
        Dim YesNo As String
        Try

            RoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.RescanFiles", -2)



            If Not WizPropertyMgr Is Nothing Then
                cSPI.SPIMsgBox(SPI_Msg(3182))
                Exit Try
            End If

            If Not Node Is Nothing Then
                TV = CType(Node.Tag, TreeViewTag)
                ' The prompt wording depends on the scope: a schedule summary, all relations of a
                ' schedule, or a single relation.
                If TV.PropPageType = SyncAsyncMsgs.PropertyPageTypes.ScheduleSummary Then
                    YesNo = SPI_Msg(3766)
                ElseIf TV.PropPageType = SyncAsyncMsgs.PropertyPageTypes.ScheduleProperties Then
                    YesNo = "Do you want to force the re-scan of all files processed by all Relations in the selected Schedule? "
                Else
                    YesNo = "Do you want to force the re-scan of all files processed by the selected Relation? "
                End If
                If cSPI.SPIMsgBox(YesNo, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
                    Exit Try
                End If
                ' Checked only after the user agrees, which is the reverse of the order in
                ' CancelJob.
                If Not PropertyMgr.ConfirmClose Then
                    'user is editing a screen and must commit his changes
                    Exit Try
                End If
            Else
                Node = TreeView.SelectedNodes(0)
                TV = CType(Node.Tag, TreeViewTag)
            End If

            RelationKey = TV.RelationId + TV.ScheduleId
            RelationId = TV.RelationId

            Select Case TV.PropPageType
                Case SyncAsyncMsgs.PropertyPageTypes.RelationFile, SyncAsyncMsgs.PropertyPageTypes.RelationSub, _
                     SyncAsyncMsgs.PropertyPageTypes.RescanOptions
                    Dim RelationRoot As RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(TV.RelationId)

                    If RelationRoot Is Nothing Then
                        cSPI.SPIMsgBox(SPI_Msg(3186) & SPI_Msg(3132))
                        RefreshTree(True, True, False)
                        Exit Try
                    End If
                    ExecId = RelationRoot.BusyExecId

                    ' A BusyProcessId of 0 means no process holds the relation, so zeroing its
                    ' counters is enough and no message is sent. Otherwise control falls through
                    ' to SendRecReScan with the relation's BusyExecId.
                    If RelationRoot.BusyProcessId = 0 Then
                        ' For RelationId 42 the pattern is 'Jrnl.42.%'. The dot after the id keeps
                        ' rows of relation 420 from matching. The 600 is the command timeout.
                        Dim RowsAffected As Integer = cAdoNet.ExecuteCmd("Update SPI_Control Set IntegerValue=0, CurrencyValue=0 Where ItemName like 'Jrnl." & RelationId & ".%' ", CommandType.Text, 600)
                        ' A count of 0 means no matching rows were updated, which the message
                        ' reports as already marked.
                        If RowsAffected > 0 Then
                            cSPI.SPIMsgBox("Relation has been marked to be re-scanned on its next execution. ")
                        Else
                            cSPI.SPIMsgBox("This Relation was already marked to be re-scanned on its next execution. ")
                        End If
                        Exit Try
                    End If

                Case SyncAsyncMsgs.PropertyPageTypes.ScheduleProperties, SyncAsyncMsgs.PropertyPageTypes.ScheduleSummary

                    ' A RelationId of 0 is passed to SendRecReScan, so the request covers the
                    ' whole job rather than one relation.
                    RelationId = 0
                    Dim iRows As Integer = 0
                    Dim ScheduleRoot As SchedulesRow = cSyncDBAccess.Tables.Schedules.FindByScheduleId(TV.ScheduleId)
                    Dim Jobs() As JobDefinitionsRow

                    If ScheduleRoot Is Nothing Then
                        cSPI.SPIMsgBox(SPI_Msg(3188) & SPI_Msg(3132))
                        RefreshTree(True, True, False)
                        Exit Try
                    End If
                    ExecId = ScheduleRoot.ExecId

                    ' For a Schedule Summary node whose status is "B" or "M", the counters are
                    ' left alone and the request goes straight to the job. A Schedule Properties
                    ' node always resets the counters below and exits, even with those statuses.
                    If (ScheduleRoot.Status = "B" OrElse ScheduleRoot.Status = "M") AndAlso TV.PropPageType <> SyncAsyncMsgs.PropertyPageTypes.ScheduleProperties Then
                        Exit Select
                    End If

                    Jobs = CType(cSyncDBAccess.Tables.JobDefinitions.Select("ScheduleId=" & ScheduleRoot.ScheduleId), JobDefinitionsRow())

                    For Each JobsRow As JobDefinitionsRow In Jobs
                        ' Row counts are summed over every job definition in the schedule. For two
                        ' relations with 3 and 0 matching rows, iRows is 3 and the "have been
                        ' marked" message is shown.
                        iRows += cAdoNet.ExecuteCmd("Update SPI_Control Set IntegerValue=0, CurrencyValue=0 Where ItemName like 'Jrnl." & JobsRow.RelationId & ".%' ", CommandType.Text, 600)
                    Next

                    ' With status "B" or "M" (only possible on the Schedule Properties path) the
                    ' counters are still reset, but no message is shown.
                    If ScheduleRoot.Status <> "B" AndAlso ScheduleRoot.Status <> "M" Then
                        If iRows > 0 Then
                            cSPI.SPIMsgBox("Relations have been marked to be re-scanned on their next execution. ")
                        Else
                            cSPI.SPIMsgBox("The Relations in this job were already marked to be re-scanned on their next execution. ")
                        End If
                    End If
                    Exit Try
                ' Other page types, including other relation page types, do nothing and return
                ' False.
                Case Else
                    Exit Try
            End Select

            If SendRecReScan(ExecId, RelationId) = False Then
                cSPI.SPIMsgBox(SPI_Msg(3768))
                Exit Try
            Else
                RescanFiles = True
                cSPI.SPIMsgBox("Your re-scan request has been transmitted to the active job. ")
            End If
        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try
        cSPI.SPI_RoutinePop(RoutineId)
    End Function
#Region " FormChanged Property "
    ''' <summary>
    ''' Apply's enabled state doubles as the dirty flag. Setting it enables or disables Apply and
    ''' Cancel together, while reading looks at Apply only.
    ''' </summary>
    Public Property FormChanged() As Boolean
        Get

            FormChanged = Me.cmdApply.Enabled

        End Get
        Set(ByVal Value As Boolean)

            Me.cmdApply.Enabled = Value
            Me.cmdCancel.Enabled = Value

        End Set
    End Property
#End Region
    ''' <summary>
    ''' Re-entrancy guard for ActivateScheduler. It is set while a call is showing its prompts and
    ''' cleared only by the call that set it.
    ''' </summary>
    Private ci As Boolean

    '-----------------------------------------------------------------------------------------------------------------------------.
    'user has selected a Schedule Node, if no Sched is active then start it
    ' Return True if OK to continue
    '-----------------------------------------------------------------------------------------------------------------------------'
    Public Function ActivateScheduler(ByRef Prompt As LoadSchedPrompt, ByVal ServerName As String) As Boolean
        Dim MsgText As String    'holds the prompt that will be displayed
        Dim RoutineId As Integer
        Dim SetCi As Boolean     'this call set ci, so it clears it when done

        Try
            RoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.ActivateScheduler", -2)

            ' An empty ServerName skips the running check, so the function goes to the prompts
            ' even if a scheduler is already running.
            If Len(ServerName) > 0 Then

                Dim SvcCtlSched As New ServiceController
                If SchedulerStatus(ServerName, SvcCtlSched) = ServiceControllerStatus.Running Then
                    ' This is the only place the result becomes True. Loading and configuring
                    ' schedulers below still returns False.
                    ActivateScheduler = True
                    Exit Try
                End If
            End If

            ' A nested call, for example from an event raised while a message box is open, returns
            ' False at once instead of prompting again.
            If ci Then
                Exit Try 'if we're already executing this function, don't mess with it
            End If
            ci = True
            SetCi = True

            ' Starts as No, so a Prompt value other than the two handled cases loads nothing.
            Dim rsp As Integer = MsgBoxResult.No '7
            Select Case Prompt
                Case LoadSchedPrompt.firstprompt
                    'make user provide an Active Schedule


                    If SchedulerRows.Length = 0 Then
                        Exit Try
                    End If
                    MsgText = SPI_Msg(3189) & SPI_Msg(3190)
                    rsp = cSPI.SPIMsgBox(MsgText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question)

                Case LoadSchedPrompt.OverdueJob
                    MsgText = SPI_Msg(798) & SPI_Msg(799)
                    rsp = cSPI.SPIMsgBox(MsgText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, SPI_Msg(800))

            End Select


            If rsp = MsgBoxResult.Yes Then  'load the data, no questions

                If SchedulerRows.Length = 0 Then
                    ' The OverdueJob path does not check for rows before asking, so an empty list
                    ' is reported here after the user says Yes.
                    MsgText = SPI_Msg(3191) & SPI_Msg(3192) & SPI_Msg(3193)
                    cSPI.SPIMsgBox(MsgText)
                    Exit Try


                Else
                    If Len(ServerName) = 0 Then
                        ServerName = SchedulerRows(0).Computer
                    End If

                    ' The cached SchedCtl is disposed afterwards so that later status checks
                    ' create a new one.
                    ConfigureSchedulers()

                    If Not SchedCtl Is Nothing Then
                        SchedCtl.Dispose()
                        SchedCtl = Nothing
                    End If

                End If

            End If  'end of: If response then load the data 

            Exit Try

        Catch ex As Exception

            AssertDebugNotify(ex)
        Finally
            ' SetCi is True only when this call set ci, which keeps a nested call from clearing
            ' the outer call's guard.
            If SetCi Then ci = False
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Function
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        Try

            'reload data from SQLTable
            UserCancel = True
            ' UserCancel stays True only while the transaction is rolled back, the dataset changes
            ' are rejected and the property page is force-closed. It is cleared before the tree is
            ' rebuilt from the restored data.
            cAdoNet.RollbackTransaction(True)

            cSyncDBAccess.Tables.RejectChanges()
            PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_ForceClose)

            UserCancel = False

            RefreshTree(True, True, False)

        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try
    End Sub
    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click

        Try
            ' PropClass comes from Initialize, so Apply relies on Initialize having been called
            ' first.
            PropClass.SaveChanges()
        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the property class that Apply saves through, and resets the cancel flag.
    ''' </summary>
    Public Sub Initialize(ByRef CallingClass As _StdPropClass)
        Dim hRoutine As Integer = cSPI.SPI_RoutinePush("FSPIDesktop.Initialize", -2)

        PropClass = CallingClass
        UserCancel = False
        cSPI.SPI_RoutinePop(hRoutine)
    End Sub

    ''' <summary>
    ''' Chooses the scheduler for a node and returns True if work may continue. SchedulerRow is
    ''' returned ByRef as the chosen row, or Nothing when the user agreed to continue without one.
    ''' </summary>
    Private Function NodeToScheduler(ByVal Node As UltraTreeNode, ByRef SchedulerRow As AgentLogonsRow) As Boolean
        Dim RoutineId As Integer
        Dim SchdulerName As String
        Dim Found As Boolean
        Dim UserInformed As Boolean
        Try
            RoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.NodeToScheduler", -2)

            Found = False
            ' UserInformed is filled in by NodeToSchedulerWanted and decides below whether a
            ' failed activation asks the user or falls back to any active scheduler.
            SchdulerName = NodeToSchedulerWanted(Node, UserInformed)
            SchedulersLoadRows()
            If Len(SchdulerName) > 0 Then
                ' SchedulerRow is the loop variable, so after Exit For it holds the matching row.
                ' The computer name match ignores case.
                For Each SchedulerRow In SchedulerRows
                    If StrComp(SchedulerRow.Computer, SchdulerName, vbTextCompare) = 0 Then
                        Found = True
                        Exit For
                    End If
                Next
                If Not Found Then
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3195), SchdulerName) & SPI_Msg(3196))
                    SchedulerRow = Nothing
                    Exit Try
                End If
                ' If the named scheduler is not running and the user was not informed, control
                ' falls through to the general search below.
                If ActivateScheduler(LoadSchedPrompt.firstprompt, SchdulerName) Then
                    NodeToScheduler = True
                    Exit Try
                Else
                    If UserInformed Then
                        SchedulerRow = Nothing
                        If cSPI.SPIMsgBox(String.Format(SPI_Msg(3197), SchdulerName) & SPI_Msg(3198), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            NodeToScheduler = True
                        End If
                        Exit Try
                    End If
                End If
            End If
            SchedulerRow = Nothing
            Dim SR As AgentLogonsRow
            ' Only rows with a non-empty AgentGUID count. The first such row is taken, and any row
            ' for the local computer then replaces it. For rows A, LOCAL and B, A is taken first,
            ' LOCAL replaces it and B is ignored.
            For Each SR In SchedulerRows
                If Not SR.AgentGUID = "" Then
                    'The selected Computer is running a scheduler
                    If SchedulerRow Is Nothing OrElse SR.Computer.ToLower = cSPI.SPI_GetComputerName.ToLower Then
                        SchedulerRow = SR
                    End If
                End If
            Next
            ' For the SPA product the result is True even when no active scheduler was found, and
            ' SchedulerRow may be Nothing.
            If cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPA Then
                NodeToScheduler = True
                Exit Try
            ElseIf SchedulerRow Is Nothing Then
                If cSPI.SPIMsgBox(SPI_Msg(3199) & SPI_Msg(3198), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    NodeToScheduler = True
                End If
            Else
                NodeToScheduler = True
                Exit Try
            End If
        Catch ex As Exception
            AssertDebugNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Function


    '-----------------------------------------------------------------------------------------------------------------------------'
    'check for any scheduler that says it is active. If so pick one
    'return True if a valid scheduler has been found
    '-----------------------------------------------------------------------------------------------------------------------------'
    Private Function AnySchedulerIsActive() As Boolean
        ' Polls every scheduler row until each service's state settles or a 7-second deadline
        ' passes. Running services whose row has an AgentGUID make the result True. Rows for
        ' stopped services are logged off in the database.
        Dim iRoutine As Integer
        Dim ServiceStatus As ServiceControllerStatus 'check service status
        Dim ReloadScheds As Boolean
        Dim TimeOut As Date
        Dim UpdateException As System.Data.DBConcurrencyException

        Try
            iRoutine = cSPI.SPI_RoutinePush("FSPIDesktop.AnySchedulerIsActive", -2)
            ' UTC time is used for the deadline, so every waiting branch stops retrying about 7
            ' seconds after entry.
            TimeOut = Date.UtcNow.AddSeconds(7)

            Do    '.Includes error messaging loop
                ReloadScheds = False
                ' Rows are reloaded on every pass, so an AgentGUID written by a scheduler that
                ' just connected is seen on the next pass.
                SchedulersLoadRows()

                Dim SvcCntrl As ServiceController = Nothing

                ' One ServiceController is created lazily and reused for each computer's status
                ' query.
                For Each row As AgentLogonsRow In SchedulerRows
                    If SvcCntrl Is Nothing Then
                        SvcCntrl = New ServiceController
                    End If
                    ServiceStatus = SchedulerStatus(row.Computer, SvcCntrl)

                    Select Case ServiceStatus

                        Case ServiceControllerStatus.Running, ServiceControllerStatus.ContinuePending, _
                            ServiceControllerStatus.PausePending, ServiceControllerStatus.Paused

                            ' An empty AgentGUID on a running service means the scheduler inside
                            ' it has not connected yet. Each such row adds a 500 ms sleep and
                            ' forces another pass until the deadline.
                            If Not row.AgentGUID = "" Then
                                ' Once set, True is kept even if a later pass finds nothing,
                                ' because the return value is never reset.
                                AnySchedulerIsActive = True
                            Else
                                If Date.UtcNow < TimeOut Then
                                    ReloadScheds = True ' Wait for the internal scheduler to fail or connect
                                    cSPI.SPI_Sleep(500)
                                Else
                                    cSPI.SPIMsgBox("The scheduler service on " & row.Computer & " is running, but the Scheduler failed to initialize. " & _
                                    "Please check the Windows Event Log for details. ")
                                End If
                            End If

                        Case ServiceControllerStatus.StartPending 'Starting up

                            ' After the deadline a service still starting is skipped without a
                            ' message.
                            If Date.UtcNow < TimeOut Then
                                ReloadScheds = True ' Wait for the internal scheduler to fail or connect
                                cSPI.SPI_Sleep(500)
                            End If

                        Case Else 'ServiceControllerStatus.StopPending, ServiceControllerStatus.Stopped or error
                            'We can't ignore a stopping row because a running scheduler needs to be taken out
                            If Not row.AgentGUID = "" Then
                                ' The row is marked logged off so other code that checks AgentGUID
                                ' no longer picks this scheduler.
                                row.Logoff = Date.Now()
                                row.AgentGUID = ""
                                Try
                                    cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AgentLogons)
                                Catch UpdateException
                                    SPI_AssertErrAttach(UpdateException)
                                    row.RejectChanges()
                                Catch
                                    Throw
                                End Try
                            End If


                    End Select
                Next

            Loop While ReloadScheds

            If Not SchedCtl Is Nothing Then
                SchedCtl.Dispose()
                SchedCtl = Nothing
            End If

            ' Runs once after polling ends, whatever the result.
            CheckSchedulerDBChange(False)

        Catch ex As Exception
            AssertDebugNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(iRoutine)
        End Try
    End Function
End Class
