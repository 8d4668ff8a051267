' Persists the desktop window's size, position, state, tooltip option and tree width in the
' current user's registry, and starts jobs by building a command line for an external status or
' preview program. It also rebuilds the job tree. RegistryValuesGet and RegistryValuesSet share
' one registry subkey and one set of value names. RunJobNow sets PreventRefresh for its whole run,
' so RefreshTree called during that time only sets RefreshTreeRetry and leaves the retry to
' RefreshTimer. RefreshTree brackets its work with RefreshTreeBusy and reschedules RefreshTimer
' from its own measured duration.
Option Explicit On

Imports SyncCommonLib.SyncCommon
Imports Microsoft.Win32
Imports SPICommonLib.SPICommon
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports ObteLix
Imports SPILicenseLib.LicenseValidator.LicenseResults
Imports SyncObjSecurityLib.SyncObjSecurity

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

    'True when the TreeView is being updated.
    'True when the tree should be refreshed, but it is not allowed.

#Region "Registry_Values"
    ''' <summary>
    ''' Restores saved window bounds and options; when a value is missing, the control's current
    ''' value is kept as the default.
    ''' </summary>
    Private Sub RegistryValuesGet()
        Dim Key As RegistryKey = Nothing
        Dim nFnId As Integer
        Try
            ' Each SPI_RoutinePush here is paired with SPI_RoutinePop in the Finally block, so the
            ' pop also runs on the early failure path.
            nFnId = cSPI.SPI_RoutinePush("FSPIDesktop.RegistryValuesGet", -2)
            'Open the products key in the current user's hive.
            Key = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Desktop", False)
            ' The key is opened read-only, so when it is absent it is created; if creation also
            ' returns Nothing the raised error lands in the Catch block.
            If Key Is Nothing Then
                'The key does not exist. 
                Key = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Desktop")
                If Key Is Nothing Then
                    cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\Desktop", True, False, -1, False, Nothing, Nothing, Nothing, "")
                    cSPI.SPI_ErrRaise()
                End If
            End If
            ' Normal state is forced first so the saved bounds apply to the restored window rather
            ' than to a maximized one.
            Me.WindowState = FormWindowState.Normal
            ' Registry values come back as Object and are converted with CInt; a stored value that
            ' cannot be converted throws and skips the remaining settings.
            Me.Left = CInt(Key.GetValue("WinLeft", Me.Left))
            Me.Height = CInt(Key.GetValue("WinHeight", Me.Height))
            Me.Top = CInt(Key.GetValue("WinTop", Me.Top))
            Me.Width = CInt(Key.GetValue("WinWidth", Me.Width))
            'Make sure the form is on the screen
            Dim ScreenSize As Rectangle = Screen.FromHandle(Me.Handle).WorkingArea
            ' This checks against the working area's bounds. For example, with a working area from 0
            ' to 1040, Height 600 and Top 700, the bottom edge reaches 1300, so Top becomes (1040-600)\2 = 220.
            If Me.Top + Me.Height > ScreenSize.Bottom OrElse Me.Top < ScreenSize.Top Then
                ' A window taller than the working area is pinned to its top and shrunk to fit;
                ' otherwise it is centred vertically.
                If Me.Height >= ScreenSize.Height Then
                    Me.Top = ScreenSize.Top
                    Me.Height = ScreenSize.Height
                Else
                    Me.Top = ScreenSize.Top + (ScreenSize.Height - Me.Height) \ 2
                End If
            End If
            If Me.Left + Me.Width > ScreenSize.Right OrElse Me.Left < ScreenSize.Left Then
                If Me.Width > ScreenSize.Width Then
                    Me.Left = ScreenSize.Left
                    Me.Width = ScreenSize.Width
                Else
                    Me.Left = ScreenSize.Left + (ScreenSize.Width - Me.Width) \ 2
                End If
            End If

            ' Only Maximized is restored from the saved state; a saved Minimized or Normal value
            ' leaves the window Normal.
            If CInt(Key.GetValue("WinStateNum", 0)) = CInt(FormWindowState.Maximized) Then
                Me.WindowState = FormWindowState.Maximized
            End If
            ' Defaults to 1, so tooltips start checked when no value has been saved.
            CType(ToolBarMgr.Tools("ShowTooltips"), StateButtonTool).Checked = CBool(Key.GetValue("ShowTooltips", 1))
            TreeView.Width = CInt(Key.GetValue("TreeWidth", TreeView.Width))

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            ' The key is closed on every path, including after an exception raised while it was
            ' open.
            If Not (Key Is Nothing) Then
                Key.Close()
                Key = Nothing
            End If
            cSPI.SPI_RoutinePop(nFnId)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the window settings under the same subkey and value names that RegistryValuesGet
    ''' reads, after first recording the selected tree node.
    ''' </summary>
    Private Sub RegistryValuesSet()
        Dim Key As RegistryKey = Nothing
        Dim nFnId As Integer
        Try
            nFnId = cSPI.SPI_RoutinePush("FSPIDesktop.RegistryValuesSet", -2)
            'Save the selected node.
            SaveSelectedNode()

            'Open the products key in the current user's hive.
            Key = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Desktop", True)
            ' The key is opened writable here because values are set on it.
            If Key Is Nothing Then
                'The key does not exist. 
                Key = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Desktop")
                If Key Is Nothing Then
                    cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\Desktop", True, False, -1, False, Nothing, Nothing, Nothing, "")
                    cSPI.SPI_ErrRaise()
                End If
            End If

            'Save the current location and size of the form if it is normal (not maximized or minimized).
            If Me.WindowState = FormWindowState.Normal Then
                Key.SetValue("WinLeft", Me.Left)
                Key.SetValue("WinHeight", Me.Height)
                Key.SetValue("WinTop", Me.Top)
                Key.SetValue("WinWidth", Me.Width)
            End If
            ' The check state is stored as an Integer, which RegistryValuesGet turns back into a
            ' Boolean with CBool.
            Key.SetValue("ShowTooltips", CType(CType(ToolBarMgr.Tools("ShowTooltips"), StateButtonTool).Checked, Integer))
            Key.SetValue("TreeWidth", TreeView.Width)
            ' Bounds are written only in Normal state, so a maximized session keeps the last
            ' normal bounds while its maximized state is still stored here.
            Key.SetValue("WinStateNum", CType(Me.WindowState, Integer))

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            If Not (Key Is Nothing) Then
                Key.Close()
                Key = Nothing
            End If
            cSPI.SPI_RoutinePop(nFnId)
        End Try
    End Sub
#End Region


#Region "RunJobNow"
    'IN:    Node - node with the job to run
    '       ConfirmRun - if true run job only after prompt
    '       ScheduleID,RelationId - ids of job to run if node is nothing
    '       PropertyType - property types of job to run if node is nothing
    '       ObjName - job name if node is nothing

    Private Sub RunJobNow(ByVal Node As UltraTreeNode, Optional ByVal ConfirmRun As Boolean = True, Optional ByVal ScheduleId As Integer = 0 _
                          , Optional ByVal RelationId As Integer = 0 _
                          , Optional ByVal PropertyType As PropertyPageTypes = Nothing _
                          , Optional ByVal ObjName As String = "" _
                          , Optional ByVal AsPreview As Boolean = False _
                          , Optional ByVal AsTrialRun As Boolean = False)
        ' Starts a job either from a tree node or, when Node is Nothing, from the IDs, type and
        ' name passed in; it confirms with the user, checks the Run permission, builds the
        ' switches in sb and launches the status or preview program asynchronously.
        Dim nStatusBarId As Integer
        Dim objData As TreeViewTag
        Dim Cmd As String
        Dim ProgPath As String
        Dim nFnId As Integer
        Dim nSecurity As AgentMsg_SecurityGrantedFlags
        Dim RestorePropType As Boolean
        Dim sb As New System.Text.StringBuilder(512)
        objData = Nothing
        Try
            nFnId = cSPI.SPI_RoutinePush("FSPIDesktop.RunJobNow", -2)
            ' Blocks tree refreshes until the Finally block, including the pause after the launch,
            ' so the node and its tag stay in place while the job starts.
            PreventRefresh = True

            ' Without a node, permissions are computed here from the passed IDs instead of being
            ' read from a node tag.
            If Node Is Nothing Then
                Cmd = ObjName
                objData = New TreeViewTag
                nSecurity = cObjSecurity.EffectiveRights(0, ScheduleId, RelationId, cSyncDBAccess.Tables.Security, False, CurUserSecurityGroups) 'Check security
                With objData
                    .PropPageType = PropertyType
                    .Name = ObjName
                    .ScheduleId = ScheduleId
                    .RelationId = RelationId
                    .Permissions = nSecurity
                End With
            Else
                objData = CType(Node.Tag, TreeViewTag)
                ' Schedule nodes are resolved by ScheduleId and all other nodes by RelationId; a
                ' row missing from the loaded tables ends the call with a beep.
                If objData.PropPageType = PropertyPageTypes.None_Schedule OrElse objData.PropPageType = PropertyPageTypes.Windows_Schedule Then
                    Dim ScheduleRow As SyncDBLib.DBTables.SchedulesRow
                    ScheduleRow = cSyncDBAccess.Tables.Schedules.FindByScheduleId(objData.ScheduleId)
                    If ScheduleRow Is Nothing Then
                        Beep()
                        Exit Sub
                    End If
                    Cmd = ScheduleRow.ScheduleName
                Else
                    ' A relation listed under a schedule borrows its parent's page type so the
                    ' Select Case below picks the matching relation switch; RestorePropType makes
                    ' the Finally block put the original type back.
                    If objData.PropPageType = PropertyPageTypes.Relation_Schedule Then
                        objData.PropPageType = CType(Node.Parent.Tag, TreeViewTag).PropPageType
                        RestorePropType = True
                    End If
                    Dim RelationRow As SyncDBLib.DBTables.RelationRootsRow
                    RelationRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(objData.RelationId)
                    If RelationRow Is Nothing Then
                        Beep()
                        Exit Sub
                    End If
                    Cmd = RelationRow.RelationName
                End If
            End If

            ' Format string from message 739, filled with a type label and the job name.
            Dim strPrompt As String
            strPrompt = SPI_Msg(739)
            With sb
                Select Case objData.PropPageType
                    Case PropertyPageTypes.None_Schedule
                        strPrompt = String.Format(strPrompt, SPI_Msg(753), Cmd)
                        ' Embedded quotes are doubled so the name stays a single quoted argument,
                        ' e.g. A"B becomes /M"A""B". The leading space separates the switches from
                        ' the quoted program path they are appended to.
                        .Append(" /M""" & Replace(Cmd, Chr(34), Chr(34) & Chr(34)) & """ ")
                    Case PropertyPageTypes.Windows_Schedule
                        strPrompt = String.Format(strPrompt, SPI_Msg(752), Cmd)
                        .Append(" /S""" & Replace(Cmd, Chr(34), Chr(34) & Chr(34)) & """ ")
                    Case PropertyPageTypes.cTwoWayRelation
                        strPrompt = String.Format(strPrompt, SPI_Msg(2365), Cmd)
                        .Append(" /R""" & Replace(Cmd, Chr(34), Chr(34) & Chr(34)) & """ ")
                    Case PropertyPageTypes.cMirrorRelation
                        strPrompt = String.Format(strPrompt, SPI_Msg(2624), Cmd)
                        .Append(" /R""" & Replace(Cmd, Chr(34), Chr(34) & Chr(34)) & """ ")
                    Case Else
                        Beep()
                        Exit Sub
                End Select

                ' Preview runs and calls with ConfirmRun False skip both prompts; a trial run uses
                ' its own prompt text instead of strPrompt.
                If ConfirmRun AndAlso AsPreview = False Then
                    If AsTrialRun Then
                        If cSPI.SPIMsgBox("Perform a Trial Run of """ & Cmd & """? " & vbNewLine & "This will not copy or alter any files, but will only output a file describing the actions that would be taken if the job was executed. The file is placed in the Trial Run folder specified in Tools, Options. It will have a file extension of .SPI_Preview. The file is easily reviewed with Excel. ", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Perform Trial Run", MsgBoxResult.Cancel) <> MsgBoxResult.Yes Then
                            Exit Sub
                        End If

                    Else

                        If cSPI.SPIMsgBox(strPrompt, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, SPI_Msg(3181), MsgBoxResult.Cancel) <> MsgBoxResult.Yes Then
                            Exit Sub
                        End If
                    End If
                End If

                ' The Run flag is checked only after the prompt, so a user without the right still
                ' sees the confirmation before the refusal message.
                If (objData.Permissions And AgentMsg_SecurityGrantedFlags.Flag_Run) = 0 Then
                    cSPI.SPIMsgBox(SPI_Msg(3988), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    Exit Sub
                End If

                'Confirm close the properties of the item being run.
                If Not PropertyMgr Is Nothing AndAlso Not PropertyMgr.ConfirmClose() Then
                    ' Ends the call when the user declines to close the open properties; the
                    ' Finally block still removes the status message.
                    Exit Sub
                End If

                nStatusBarId = cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPISTATUS_ADDMSG, SPI_Msg(745), -1, System.Windows.Forms.Cursors.AppStarting, Nothing, Nothing, False)

                'Set cmd parameters to run the desktop job.
                Dim cur_schedule As SyncDBLib.DBTables.AgentLogonsRow = Nothing

                ' Agent details exist only for node-based calls; NodeToScheduler failing ends the
                ' call with nothing launched.
                If Not (Node Is Nothing) Then
                    If Not NodeToScheduler(Node, cur_schedule) Then Exit Sub
                End If

                ' Preview runs get only /L with the computer; normal runs also pass the agent
                ' GUID, computer, IP address and port as /2 to /5.
                If Not (cur_schedule Is Nothing) Then

                    .Append("/L""" & cur_schedule.Computer & """ ")

                    If Not AsPreview Then
                        .Append("/2""")
                        .Append(cur_schedule.AgentGUID)
                        .Append(""" ")
                        .Append("/3""")
                        .Append(cur_schedule.Computer)
                        .Append(""" ")
                        .Append("/4""")
                        .Append(cur_schedule.AgentIPAddr)
                        .Append(""" ")
                        .Append("/5""")
                        .Append(cur_schedule.AgentPort)
                        .Append(""" ")
                    End If

                End If

                ' Trial runs use the same program as normal runs and add only /XT.
                If AsTrialRun Then
                    .Append("/XT ")
                End If

                If AsPreview Then
                    ProgPath = AppPath & "SyncPreview.exe"
                Else
                    ProgPath = AppPath & "SyncStatusD.exe"
                End If

                ' The database location is passed either as a Jet path or as server and database
                ' names.
                If cAdoNet.IsJet Then
                    .Append("/J""" & cAdoNet.JetPath & """ ")
                Else
                    'MS SQL Server name and database name
                    .Append("/I""" & cAdoNet.SQLServerName & """ ")
                    .Append("/D""" & cAdoNet.SQLDBName & """ ")
                End If

                ' Computer name and logon ID get the same quote doubling as the job name.
                .Append("/C""" & Replace(cSPI.SPI_GetComputerName(), Chr(34), Chr(34) & Chr(34)) & """ ")
                .Append("/U""" & Replace(cSPI.SPI_GetLogonId(), Chr(34), Chr(34) & Chr(34)) & """ ")

                'Log file folder.
                If Len(cSPI.cSPILog.LogFolder) > 0 Then
                    .Append("/P""" & cSPI.cSPILog.LogFolder & """ ")
                End If

                ' Trace switches are passed only when UI tracing is on; /TW or /T is chosen by
                ' OptTraceWrap.
                If cSyncCommon.OptTraceUserInterface Then
                    If OptTraceWrap Then
                        .Append("/TW ")
                    Else
                        .Append("/T ")
                    End If
                    ' All three heartbeat flags must be set on the local server, and the run must
                    ' not be a preview, for /TA to be added.
                    If Not AsPreview AndAlso
                        (ServerSet.LocalServer.Flags And cdeSchedule_Flags.HeartbeatPauseValid) = cdeSchedule_Flags.HeartbeatPauseValid AndAlso
                   (ServerSet.LocalServer.Flags And cdeSchedule_Flags.HeartbeatResumeValid) = cdeSchedule_Flags.HeartbeatResumeValid AndAlso
                   (ServerSet.LocalServer.Flags And cdeSchedule_Flags.SuspendHeartbeat) = cdeSchedule_Flags.SuspendHeartbeat Then
                        'Add this option only if it's not preview AND heartbeat is valid AND it was temporarily suspended previously
                        .Append("/TA ")
                    End If
                End If
                ' The program path is quoted separately because it can contain spaces; sb already
                ' starts with a space.
                cSyncCommon.AsyncShell("""" & ProgPath & """" & sb.ToString)
                ' This beats the very chatty desktop flicker which tends to notice all the job status changes and 
                ' do a refresh all more often now
                cSPI.SPI_Sleep(2000, False)
            End With ' sb
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            ' Exit Sub inside the Try still runs this block, so the borrowed page type is restored
            ' on every path once it has been changed.
            If RestorePropType AndAlso Not objData Is Nothing Then
                objData.PropPageType = PropertyPageTypes.Relation_Schedule
            End If
            ' A status message exists only when nStatusBarId was set, so early exits before that
            ' point skip its removal.
            If nStatusBarId > 0 Then
                DragBoxFromMouseDown = Rectangle.Empty
                cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPISTATUS_REMOVING, "", nStatusBarId, Nothing, Nothing, Nothing, False)
            End If
            ' Clearing the flag lets the next RefreshTimer tick run the refresh that was deferred
            ' during the launch.
            PreventRefresh = False
            cSPI.SPI_RoutinePop(nFnId)
        End Try
    End Sub

#End Region ' RunJobNow

    ''' <summary>
    ''' Reloads the tables and rebuilds the tree unless blocked; blocked calls set RefreshTreeRetry,
    ''' and the Finally block turns that into a timer-driven retry.
    ''' </summary>
    Private Sub RefreshTree(Optional ByVal ForceLoad As Boolean = False, Optional ByVal SaveSelectedNode As Boolean = True, Optional ByVal ClearTree As Boolean = False)

        ' Static values persist between calls: the next time a forced collection may run, and the
        ' longest non-F5 refresh seen, which sets retry and next-refresh delays.
        ' LastMemoryCollection starts at Date.MinValue, so the first successful refresh collects.
        Static LastMemoryCollection As Date = Nothing
        Static MaxDuration As Double
        Dim RefreshDur As Double
        Dim i As Integer
        Dim RelationRoots As DataView = Nothing
        Dim Schedules As DataView = Nothing
        Dim nStatusBarId As Integer
        Dim ptMouseOrig As Point
        Dim nFnId As Integer
        Dim F5Request_Loc As Boolean

        Try
            nFnId = cSPI.SPI_RoutinePush("FSPIDesktop.RefreshTree", -2)
            If Not PropClass Is Nothing Then
                PropClass.MonitorFormChange(IntPtr.Zero, False)
            End If

            'Don't allow a refresh while the screen is frozen, a wizard is displayed,
            'the refresh is currently in progress, or a refresh already requested
            'and a tool is active.
            If ForceLoad = False Then
                ' ForceLoad skips all these checks; the property-page close below still applies.
                If cmdApply.Enabled OrElse Not frmWizard Is Nothing Then
                    RefreshTreeRetry = True
                    Exit Sub
                End If
                ' A tool that is active while no wizard is shown also defers the refresh.
                If RefreshTreeBusy OrElse PreventRefresh OrElse (ToolActive AndAlso frmWizard Is Nothing) Then
                    RefreshTreeRetry = True
                    Exit Sub
                End If
                ' With the timer already pending, only a manual F5 request refreshes now;
                ' otherwise the timer handles it.
                If RefreshTimer.Enabled AndAlso F5Request = False Then
                    Exit Sub 'No need to refresh again since refresh already requested
                End If
            End If
            ' Any result other than no-error, such as unsaved properties left open, defers the
            ' refresh.
            i = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CloseAll, Nothing, 0, 0, 0, 0, False, 0, "", Nothing)
            If i <> SyncProperties.PropActionResults.PropActionResult_NoErr Then
                RefreshTreeRetry = True
                Exit Sub
            End If
            RefreshTimer.Enabled = False
            ' The cursor is moved from over the tree to 30 pixels right of it; X is taken against
            ' the form origin and Y is restored by adding Me.Top back.
            ptMouseOrig = System.Windows.Forms.Cursor.Position
            ptMouseOrig.X = ptMouseOrig.X - Me.Left
            ptMouseOrig.Y = ptMouseOrig.Y - Me.Top
            If ptMouseOrig.X >= TreeView.Left AndAlso ptMouseOrig.Y > TreeView.Top AndAlso _
                        ptMouseOrig.X <= TreeView.Left + TreeView.Width AndAlso ptMouseOrig.Y <= TreeView.Top + TreeView.Height Then
                'Mouse was over tree view control so move the mouse to the right. 
                ptMouseOrig.X = Me.Left + TreeView.Left + TreeView.Width + 30
                ptMouseOrig.Y = ptMouseOrig.Y + Me.Top
                System.Windows.Forms.Cursor.Position = ptMouseOrig
            End If

            nStatusBarId = cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPISTATUS_ADDMSG, SPI_Msg(766), -1, System.Windows.Forms.Cursors.WaitCursor, Nothing, Nothing, False)
            ' From here the Finally block owns cleanup, because nStatusBarId is now set.
            RefreshTreeBusy = True
            RefreshTreeRetry = False

            ' F5Request is copied because it can change during the refresh; the copy decides
            ' whether MaxDuration is updated and whether F5Request is cleared.
            F5Request_Loc = F5Request

            RefreshDur = cSPI.SPI_TimerValue

            ' Pending changes are discarded under the queue lock because a full reload supersedes
            ' them.
            SyncLock m_QueueLock
                m_PendingObjChanges.Clear()
                m_PendingNameChanges.Clear()
            End SyncLock

            ' When the token cannot be obtained, both token values are reset and a retry is
            ' requested.
            If cSyncCommon.WaitForToken(RefreshToken, m_TokenUsedInRefresh) = False Then
                RefreshTreeRetry = True
                RefreshToken = 0
                m_TokenUsedInRefresh = 0
                Exit Sub
            End If

            UpdateStatusPanels()

            ' Updates are suspended so that clearing and reloading nodes does not repaint node by
            ' node; the active node's tag is cloned so it can be reselected after reload.
            TreeView.BeginUpdate()
            If Not (TreeView.ActiveNode Is Nothing) Then
                If SaveSelectedNode Then
                    SelectedNodeInfo = CType(CType(TreeView.ActiveNode.Tag, TreeViewTag).Clone, TreeViewTag)
                End If
            End If
            ' Resets the last node info so the next node access does not treat the stale folder as
            ' current.
            LastNodeInfo.DesktopFolderId = -1

            If ClearTree Then
                TreeView.Nodes.Clear()
            End If
            LoadDBTables()

            LoadDesktopFolderNodes()

            ' Walks only the top-level folders and their direct children; deeper nodes are filled
            ' by the Load routines.
            For Each Node As UltraTreeNode In TreeView.Nodes
                For Each SubNode As UltraTreeNode In Node.Nodes
                    Dim objData As TreeViewTag
                    objData = CType(SubNode.Tag, TreeViewTag)
                    ' A child with no nodes, or whose first node has text, is reloaded in full; a
                    ' first node with empty text is a placeholder, so only its count is refreshed.
                    If SubNode.HasNodes = False OrElse (SubNode.HasNodes AndAlso Len(SubNode.Nodes(0).Text) > 0) Then
                        Select Case objData.PropPageType
                            Case PropertyPageTypes.None_ScheduleFolder, PropertyPageTypes.Windows_ScheduleFolder
                                LoadScheduleNodes(SubNode)
                            Case PropertyPageTypes.Relation_Job, PropertyPageTypes.Backup_Job
                                LoadRelationNodes(SubNode)
                            Case Else
                        End Select
                    Else
                        Select Case objData.PropPageType
                            Case PropertyPageTypes.None_ScheduleFolder, PropertyPageTypes.Windows_ScheduleFolder
                                Dim SB As System.Text.StringBuilder
                                SB = New System.Text.StringBuilder
                                ' Filter example: DesktopFolderId=7 and ScheduleType=0 for a
                                ' non-Windows schedule folder, ScheduleType=1 for a Windows one.
                                SB.Append("DesktopFolderId=" & objData.DesktopFolderId.ToString)
                                SB.Append(" and ScheduleType=")
                                If objData.PropPageType = PropertyPageTypes.None_ScheduleFolder Then
                                    SB.Append("0")
                                Else
                                    SB.Append("1")
                                End If
                                Schedules = New DataView(cSyncDBAccess.Tables.Schedules, SB.ToString, "ScheduleName", DataViewRowState.CurrentRows)
                                SubNode.Text = objData.Name & String.Format(SPI_Msg(3180), Schedules.Count())

                            Case PropertyPageTypes.Relation_Job, PropertyPageTypes.Backup_Job
                                Dim SB As System.Text.StringBuilder
                                Dim RelationCnt As Integer

                                SB = New System.Text.StringBuilder()
                                SB.Append("DesktopFolderId=" & objData.DesktopFolderId.ToString)
                                ' Relation and backup folders share the same rows, so the count is
                                ' filtered by the BackupJob flag. For example, three relations
                                ' with one flagged show 2 under Relation_Job and 1 under
                                ' Backup_Job.
                                RelationRoots = New DataView(cSyncDBAccess.Tables.RelationRoots, SB.ToString, "RelationName", DataViewRowState.CurrentRows)
                                RelationCnt = 0
                                For Each DataView1 As System.Data.DataRowView In RelationRoots
                                    Dim RelationObj As SyncDBLib.DBTables.RelationRootsRow
                                    RelationObj = CType(DataView1.Row, SyncDBLib.DBTables.RelationRootsRow)
                                    If (objData.PropPageType = PropertyPageTypes.Relation_Job And (RelationObj.Flags And RelationRootFlags.BackupJob) = 0) _
                                                Or _
                                        (objData.PropPageType = PropertyPageTypes.Backup_Job And (RelationObj.Flags And RelationRootFlags.BackupJob) <> 0) Then
                                        RelationCnt = RelationCnt + 1
                                    End If
                                Next
                                SubNode.Text = objData.Name & String.Format(SPI_Msg(3180), RelationCnt)
                        End Select
                    End If
                Next
            Next
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            Try
                ' Reselection, EndUpdate and the duration measurement run only when the refresh
                ' got past adding the status message.
                If nStatusBarId > 0 Then
                    If Not SelectedNodeInfo Is Nothing Then
                        'Reselect the tree node.
                        SelectTreeNodeByTag(SelectedNodeInfo)
                        SelectedNodeInfo = Nothing
                    End If

                    TreeView.EndUpdate()
                    DragBoxFromMouseDown = Rectangle.Empty
                    cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPISTATUS_REMOVING, "", nStatusBarId, Nothing, Nothing, Nothing, False)
                    RefreshTreeBusy = False
                    ' Only non-F5 refreshes raise MaxDuration, and each new maximum is logged.
                    RefreshDur = cSPI.SPI_TimerValue - RefreshDur
                    If (RefreshDur > MaxDuration) And (Not F5Request_Loc) Then
                        MaxDuration = RefreshDur
                        cSPI.cSPILog.InsertMsg("RefreshDurMax=" & CStr(MaxDuration), True, True)
                    End If
                End If

                If Not RelationRoots Is Nothing Then
                    RelationRoots.Dispose()
                    RelationRoots = Nothing
                End If

                If Not Schedules Is Nothing Then
                    Schedules.Dispose()
                    Schedules = Nothing
                End If

                ' A pending timer is left alone; otherwise a retry arms it, and a successful
                ' refresh only sets NextRefresh.
                If RefreshTimer.Enabled = False Then
                    If RefreshTreeRetry Then
                        ' Manual requests retry after 1000 milliseconds. Others wait MaxDuration
                        ' plus 3000, e.g. 4200 when MaxDuration is 1200.
                        If F5Request Then
                            NextRefresh = cSPI.SPI_TimerValue + 1000
                            RefreshTimer.Interval = 1000
                        Else
                            NextRefresh = cSPI.SPI_TimerValue + MaxDuration + 3000
                            RefreshTimer.Interval = CInt(MaxDuration) + 3000
                        End If
                        RefreshTimer.Enabled = True
                    Else
                        ' After a successful refresh the next one is spaced MaxDuration plus 5000
                        ' ahead.
                        NextRefresh = cSPI.SPI_TimerValue + CInt(MaxDuration) + 5000
                        ' Forced collection runs at most once every five minutes.
                        If Now() > LastMemoryCollection Then
                            GC.Collect()
                            LastMemoryCollection = Now.AddMinutes(5)
                        End If
                    End If
                End If

                ' The flag is cleared only when this call started as a manual request, so a
                ' request made during the refresh survives.
                If F5Request_Loc Then
                    F5Request = False 'Refresh was manual (forced), now reset
                End If
            Catch ex As Exception
                AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            End Try
            cSPI.SPI_RoutinePop(nFnId)
        End Try
    End Sub

End Class
