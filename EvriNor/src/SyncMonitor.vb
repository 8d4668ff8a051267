Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.Misc
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.DBTables

''' <summary>
''' The pages of a monitor: a Schedules row of type 1 that watches its relations (job steps) in
''' the time intervals of MonitorIntervals.
''' </summary>
Friend Class SyncMonitor
    Implements _StdPropClass, IDisposable

    ''' <summary>
    ''' The group names are used both as page keys for LastPropGroup and the wizard order, and as
    ''' the visible frame caption of a wizard page.
    ''' </summary>
    Private Const PropGroupName As String = "Name"
    Private Const PropGroupGeneral As String = "General"
    Private Const PropGroupOptions As String = "Options"
    Private Const PropGroupContents As String = "Contents"
    Private Const PropGroupIntervals As String = "Intervals"
    Private Const PropGroupScripts As String = "Scripts"
    Private Const PropGroupAlerts As String = "Alerts"
    Private Const PropGroupSecurity As String = "Security"

    ''' <summary>
    ''' Set on every PerformAction call; the pages use it to display, bind and validate, and to
    ''' track FormChanged.
    ''' </summary>
    Private PropParentClass As SyncProperties
    ''' <summary>
    ''' Taken from the wizard or desktop form that hosts the pages, depending on AsWizard.
    ''' </summary>
    Private ToolTip As ToolTip
    ''' <summary>
    ''' In the wizard this is a detached new row that only joins the Schedules table in SaveChanges.
    ''' Otherwise it is the existing row found by ScheduleId.
    ''' </summary>
    Private MonitorRow As SchedulesRow
    ''' <summary>The interval row FMonitorInterval edits (Nothing for a new one).</summary>
    Private EditIntervalRow As MonitorIntervalsRow

    ''' <summary>
    ''' These control names are passed as strings to BindPageControls and ApplyLayout, so a renamed
    ''' field must be renamed in those lists too.
    ''' </summary>
    Private lblName, lblDescription, lblMonitorIntro, lblGenDescription, lblRelations, lblIntervalDirections As Label
    Private lblSchedServer, lblMonRetryCount, lblMonRetryWait, lblScriptHoursMin, lblAlertName, lblAlertThreshold, lblAlertDirections As Label
    Private txtName, mtxtDescription, mtxtGenDescription, txtScriptOnStart, txtScriptOnFinish As UltraTextEditor
    Private chkGenMonitorOnHold, chkCancelFileCopy, chkAnyServer As UltraCheckEditor
    Private comboSchedServer, comboAlertName, comboAlertThreshold As UltraComboEditor
    Private nudMonRetryCount As UltraNumericEditor
    Private dtpMonRetryWait, dtpScriptWait As UltraDateTimeEditor
    Private lstRelations As CheckedListBox
    Private lvwIntervals As ListView
    Private cmdAddInterval, cmdEditInterval, cmdRemoveInterval, cmdScriptOnStart, cmdScriptOnFinish, cmdAlertConfigure As UltraButton
    Private frameStartScript, frameEndScript As GroupBox

#Region "Identity"
    ''' <summary>
    ''' AsWizard is overwritten from RunWizard each time PerformAction opens the pages. ScheduleId
    ''' must be set before an existing monitor is opened, because ReadProperties looks the row up by
    ''' it.
    ''' </summary>
    Public Property AsWizard() As Boolean Implements _StdPropClass.AsWizard
    Public Property FolderId() As Integer Implements _StdPropClass.FolderId
    Public Property ScheduleId() As Integer Implements _StdPropClass.ScheduleId
    Public Property RelationId() As Integer Implements _StdPropClass.RelationId
    Public Property RuleNum() As Integer Implements _StdPropClass.RuleNum
    Public Property SkipEvents() As Boolean Implements _StdPropClass.SkipEvents
    Public Property PropType() As PropertyPageTypes Implements _StdPropClass.PropType
    Public Property EffectiveRights() As AgentMsg_SecurityGrantedFlags Implements _StdPropClass.EffectiveRights
#End Region

    ''' <summary>The monitor's row; a wizard starts a new held monitor in the folder.</summary>
    Private Sub ReadProperties()
        ' Called when the pages open and again on Refresh. It leaves MonitorRow pointing at the
        ' row every page reads and writes.
        With cSyncDBAccess.Tables
            If AsWizard Then
                ' NewSchedulesRow gives a row that is not yet in the table. SaveChanges adds it
                ' when it sees the Detached state, so abandoning the wizard leaves Schedules
                ' unchanged.
                MonitorRow = .Schedules.NewSchedulesRow
                InitRow(MonitorRow)
                ' The new id is copied to ScheduleId below, so that the job steps and intervals
                ' created on later wizard pages are keyed to this monitor before the row itself is
                ' saved.
                MonitorRow.ScheduleId = cAdoNet.ControlNumIncrement("ScheduleId", 1, False, 0, 0)
                MonitorRow.ScheduleType = 1
                ' A new monitor starts with status "W". The General page shows "H" as on hold and
                ' writes "W" back when hold is cleared.
                MonitorRow.Status = "W"
                MonitorRow.SchedInterval = 1
                MonitorRow.DesktopFolderId = FolderId
                MonitorRow.Flags = SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY
                MonitorRow.NextSecurityId = 1
                MonitorRow.NextExecution = Date.Now
                MonitorRow.Terminate = #1/1/1900#
                MonitorRow.RetryCount = 3
                ' RetryWait is held in seconds. 60 shows as 00:01 in the hh:mm editor on the
                ' Options page.
                MonitorRow.RetryWait = 60
                ScheduleId = MonitorRow.ScheduleId
            Else
                ' An id with no row raises an exception whose message ends with the id.
                ' PerformAction catches it and returns DialogCancel.
                MonitorRow = .Schedules.FindByScheduleId(ScheduleId)
                If MonitorRow Is Nothing Then Throw New Exception(SPI_Msg(3096) & ScheduleId)
                ' FolderId is taken from the row, so any value the caller set is replaced for
                ' existing monitors.
                FolderId = MonitorRow.DesktopFolderId
            End If
        End With
    End Sub

    Private Function StdPropClass_PerformAction(ByVal Action As SyncProperties.PropertyActions, ByVal Options As Integer, ByVal ParentClass As SyncProperties, _
                                                ByVal RunWizard As Boolean, Optional ByVal EffectiveRights As AgentMsg_SecurityGrantedFlags = 0, _
                                                Optional ByVal CopyParams As String = "") As Integer Implements _StdPropClass.PerformAction
        Dim RoutineIdx As Integer
        Try
            ' The routine index pushed here is popped in Finally, so the pair stays balanced on
            ' every return path, including the early returns for close, save, delete and copy.
            RoutineIdx = cSPI.SPI_RoutinePush("SyncMonitor.PerformAction Action=" & Action.ToString, -2)
            ' This is stored before the Select so that SaveChanges and the delegated actions also
            ' see the current parent.
            PropParentClass = ParentClass
            Select Case Action
                ' Closing needs no row, so it returns before ReadProperties. Only the wizard has
                ' its own form to close here.
                Case SyncProperties.PropertyActions.PropAction_Close, SyncProperties.PropertyActions.PropAction_ForceClose
                    If AsWizard AndAlso frmWizard IsNot Nothing Then frmWizard.Close()
                    Return 0
                Case SyncProperties.PropertyActions.PropAction_SaveChanges
                    ' A failed save is reported as DialogCancel, which lets the caller keep the
                    ' pages open.
                    Return If(StdPropClass_SaveChanges(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
                Case SyncProperties.PropertyActions.PropAction_Delete, SyncProperties.PropertyActions.PropAction_CopyProp
                    ' A monitor is deleted and copied like a schedule: the row with its job steps and intervals.
                    Dim Schedule As New SyncSchedule
                    Schedule.FolderId = FolderId
                    Schedule.ScheduleId = ScheduleId
                    ' A new SyncSchedule carries the same folder and schedule ids. It is always
                    ' run with RunWizard False, whatever this instance's mode is.
                    Return CType(Schedule, _StdPropClass).PerformAction(Action, Options, ParentClass, False, EffectiveRights, CopyParams)
            End Select

            ' Any action not handled above falls through to here and opens the pages, in wizard or
            ' desktop mode.
            AsWizard = RunWizard
            ReadProperties()
            ' While SkipEvents is True, change and click handlers and ValidProperties do nothing.
            ' This keeps the filling of controls from counting as user edits. Finally clears it
            ' even if setup fails.
            SkipEvents = True
            If AsWizard Then
                ToolTip = frmWizard.ToolTip
                frmWizard.Initialize(Me, PropParentClass)
                frmWizard.Text = "New Monitor"
                ' Finish stays off until the Options page, which is the last wizard page, is
                ' displayed.
                frmWizard.Finish = False
                frmWizard.cmdBack.Enabled = False
                frmWizard.Show()
                ' LastPropGroup must name the page before DisplayProperties runs, because
                ' ValidProperties and ControlClick later decide which controls to read from it.
                PropParentClass.LastPropGroup = PropGroupName
                SkipEvents = False
                PropParentClass.DisplayProperties(PropGroupName, Me)
            Else
                ToolTip = fDesktop.ToolTip
                fDesktop.Initialize(Me)
                fDesktop.txtObjectName.Text = MonitorRow.ScheduleName
                ' The name box on the desktop is editable only when the Update bit is set in the
                ' EffectiveRights property. The parameter of the same name is only passed on to
                ' the delegated schedule.
                fDesktop.txtObjectName.Enabled = (CInt(Me.EffectiveRights) And FPSecurity.Update) <> 0
                fDesktop.lblObjType.Text = "Monitor"
                fDesktop.imagePropertyType.Image = fDesktop.Images24x24.Images(MSPIDesktop.ImageIndexes.Monitor)
                ' The Name group is left out of the desktop tabs. There the name is edited in
                ' txtObjectName and the description on the General page.
                ShowDesktopTabs(PropGroupGeneral, PropGroupGeneral, PropGroupContents, PropGroupContents, PropGroupIntervals, PropGroupIntervals, _
                                PropGroupOptions, PropGroupOptions, PropGroupScripts, PropGroupScripts, PropGroupAlerts, PropGroupAlerts, PropGroupSecurity, PropGroupSecurity)
                PropParentClass.LastPropGroup = PropGroupGeneral
                ' FormChanged is cleared after setup so that opening the pages alone never counts
                ' as a change.
                PropParentClass.FormChanged = False
                SkipEvents = False
                PropParentClass.DisplayProperties(PropGroupGeneral, Me)
            End If
            Return 0
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
        Finally
            SkipEvents = False
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function

    Private Sub StdPropClass_InitPropertyGroup(ByVal PropertyGroup As String) Implements _StdPropClass.InitPropertyGroup
        ' Each case lists the controls of one page. Any group not listed, Security included, ends
        ' in ResetControls.
        Select Case PropertyGroup
            Case PropGroupName
                BindPageControls(Me, PropParentClass, "lblName", "txtName", "lblDescription", "mtxtDescription", "lblMonitorIntro")
            Case PropGroupGeneral
                BindPageControls(Me, PropParentClass, "lblGenDescription", "mtxtGenDescription", "chkGenMonitorOnHold")
            Case PropGroupOptions
                BindPageControls(Me, PropParentClass, "lblSchedServer", "comboSchedServer", "chkAnyServer", "lblMonRetryCount", "nudMonRetryCount", "lblMonRetryWait", "dtpMonRetryWait", "chkCancelFileCopy")
            Case PropGroupContents
                BindPageControls(Me, PropParentClass, "lblRelations", "lstRelations")
            Case PropGroupIntervals
                BindPageControls(Me, PropParentClass, "lblIntervalDirections", "lvwIntervals", "cmdAddInterval", "cmdEditInterval", "cmdRemoveInterval")
            Case PropGroupScripts
                BindPageControls(Me, PropParentClass, "frameStartScript", "frameEndScript", "lblScriptHoursMin", "dtpScriptWait", "cmdScriptOnStart", "cmdScriptOnFinish", "txtScriptOnStart", "txtScriptOnFinish")
            Case PropGroupAlerts
                BindPageControls(Me, PropParentClass, "lblAlertName", "lblAlertThreshold", "lblAlertDirections", "cmdAlertConfigure", "comboAlertName", "comboAlertThreshold")
            Case Else
                PropParentClass.ResetControls()
        End Select
    End Sub

    Private Sub StdPropClass_DisplayProperties(ByVal PropGroup As String) Implements _StdPropClass.DisplayProperties
        Try
            ' Each page first lays out its controls, then copies the fields of MonitorRow into
            ' them. ValidProperties copies them back for the same group.
            With MonitorRow
                Select Case PropGroup
                    Case PropGroupName
                        ApplyLayout(GetType(FLayoutMonitorName), Me, PropParentClass, "lblName", "txtName", "lblDescription", "mtxtDescription", "lblMonitorIntro")
                        ' The layout leaves the text editor single-line, so multiline is switched
                        ' on after it runs.
                        mtxtDescription.Multiline = True
                        txtName.Text = .ScheduleName
                        mtxtDescription.Text = .Description
                        PropParentClass.FocusControl = txtName
                    Case PropGroupGeneral
                        ApplyLayout(GetType(FLayoutMonitorGeneral), Me, PropParentClass, "lblGenDescription", "mtxtGenDescription", "chkGenMonitorOnHold")
                        mtxtGenDescription.Multiline = True
                        mtxtGenDescription.Text = .Description
                        ' The hold box is checked only for status "H". It is locked while the
                        ' status is "B" or "M", and ValidProperties then leaves the status alone.
                        chkGenMonitorOnHold.Checked = (.Status = "H")
                        chkGenMonitorOnHold.Enabled = (.Status <> "B" AndAlso .Status <> "M")
                        MSPIDesktop.HelpTopicId = "49"
                    Case PropGroupOptions
                        ApplyLayout(GetType(FLayoutMonitorOptions), Me, PropParentClass, "lblSchedServer", "comboSchedServer", "chkAnyServer", "lblMonRetryCount", _
                                    "nudMonRetryCount", "lblMonRetryWait", "dtpMonRetryWait", "chkCancelFileCopy")
                        comboSchedServer.Items.Clear()
                        ' The first entry, with value 0, stands for no particular server and is
                        ' selected by default. ValidProperties saves SchedServer as an empty
                        ' string when this entry, index 0, or nothing is selected.
                        comboSchedServer.SelectedItem = comboSchedServer.Items.Add(0, SPI_Msg(3764))
                        MSPIDesktop.SchedulersLoadRows()
                        If MSPIDesktop.SchedulerRows IsNot Nothing Then
                            For Each Scheduler As AgentLogonsRow In MSPIDesktop.SchedulerRows
                                Dim Item As Infragistics.Win.ValueListItem = comboSchedServer.Items.Add(Scheduler.Computer, Scheduler.Computer)
                                ' The comparison ignores case, so a stored server name that
                                ' differs from the scheduler's computer name only in letter case
                                ' still selects that entry.
                                If String.Compare(Scheduler.Computer, .SchedServer, True) = 0 Then comboSchedServer.SelectedItem = Item
                            Next
                        End If
                        ' Each checkbox mirrors one bit of Flags. ValidProperties clears both bits
                        ' and sets them again from the boxes, so the other bits survive.
                        chkAnyServer.Checked = (.Flags And SchedulesDataTable.FlagBits.AnyAgent) <> 0
                        chkCancelFileCopy.Checked = (.Flags And SchedulesDataTable.FlagBits.CancelOnTermTime) <> 0
                        nudMonRetryCount.Value = .RetryCount
                        dtpMonRetryWait.MaskInput = "{LOC}hh:mm"
                        ' Seconds are shown as a time of day. For example, RetryWait 3600 becomes
                        ' today plus 3600 s, which displays as 01:00. ValidProperties turns
                        ' TimeOfDay back into seconds.
                        dtpMonRetryWait.Value = Date.Today.AddSeconds(.RetryWait)
                        ' Options is the last wizard page, so reaching it enables Finish.
                        If AsWizard Then frmWizard.Finish = True
                    Case PropGroupContents
                        ApplyLayout(GetType(FLayoutMonitorContents), Me, PropParentClass, "lblRelations", "lstRelations")
                        lstRelations.DisplayMember = "RelationName"
                        lstRelations.BackColor = System.Drawing.SystemColors.Window
                        lstRelations.CheckOnClick = True
                        SyncSchedule.FillRelationsUsedList(ScheduleId, lstRelations)
                        SyncSchedule.FillRelationsList(lstRelations)
                        ' As with the hold box, the relation list is locked while the status is
                        ' "B" or "M".
                        lstRelations.Enabled = (.Status <> "B" AndAlso .Status <> "M")
                    Case PropGroupIntervals
                        ApplyLayout(GetType(FLayoutMonitorIntervalList), Me, PropParentClass, "lblIntervalDirections", "lvwIntervals", "cmdAddInterval", "cmdEditInterval", "cmdRemoveInterval")
                        FillIntervalList()
                    Case PropGroupScripts
                        ApplyLayout(GetType(FLayoutMonitorScripts), Me, PropParentClass, "frameStartScript", "frameEndScript", "lblScriptHoursMin", "dtpScriptWait", _
                                    "cmdScriptOnStart", "cmdScriptOnFinish", "txtScriptOnStart", "txtScriptOnFinish")
                        ' The layout places these inside their frames.
                        For Each Ctl As Control In New Control() {txtScriptOnStart, cmdScriptOnStart, dtpScriptWait, lblScriptHoursMin}
                            ' The layout places the start-script editor, its browse button, the
                            ' wait time and its label inside the start frame, and the
                            ' finish-script editor and its button inside the end frame.
                            frameStartScript.Controls.Add(Ctl)
                        Next
                        frameEndScript.Controls.Add(txtScriptOnFinish)
                        frameEndScript.Controls.Add(cmdScriptOnFinish)
                        txtScriptOnStart.Text = .ScriptOnStart
                        txtScriptOnFinish.Text = .ScriptOnFinish
                        dtpScriptWait.MaskInput = "{LOC}hh:mm"
                        ' ScriptWait uses the same seconds-to-hh:mm conversion as RetryWait.
                        dtpScriptWait.Value = Date.Today.AddSeconds(.ScriptWait)
                    Case PropGroupAlerts
                        ApplyLayout(GetType(FLayoutMonitorAlerts), Me, PropParentClass, "lblAlertName", "lblAlertThreshold", "lblAlertDirections", "comboAlertName", "comboAlertThreshold", _
                                    "cmdAlertConfigure")
                        comboAlertName.Items.Clear()
                        ' The empty first entry stands for no alert user. Its DataValue is an
                        ' empty string, which ValidProperties stores as AlertUserId.
                        comboAlertName.SelectedItem = comboAlertName.Items.Add("", "")
                        For Each Alert As DataRow In cSyncDBAccess.Tables.AlertData.Rows
                            Dim Item As Infragistics.Win.ValueListItem = comboAlertName.Items.Add(CStr(Alert("AlertName")), CStr(Alert("AlertName")))
                            ' Unlike the server list, the alert names are compared with case.
                            If CStr(Alert("AlertName")) = .AlertUserId Then comboAlertName.SelectedItem = Item
                        Next
                        comboAlertThreshold.Items.Clear()
                        ' Value 0 is the first threshold entry. The other values are the integer
                        ' values of the Warning and Error severities, so AlertThreshold
                        ' round-trips through DataValue.
                        comboAlertThreshold.SelectedItem = comboAlertThreshold.Items.Add(0, SPI_Msg(7))
                        For Each Level As SPICommonLib.SPICommon.EventSeverity In New SPICommonLib.SPICommon.EventSeverity() {SPICommonLib.SPICommon.EventSeverity.miWarning, SPICommonLib.SPICommon.EventSeverity.miError}
                            Dim Item As Infragistics.Win.ValueListItem = comboAlertThreshold.Items.Add(CInt(Level), SPI_Msg(If(Level = SPICommonLib.SPICommon.EventSeverity.miWarning, 854, 856)))
                            If CInt(Level) = .AlertThreshold Then comboAlertThreshold.SelectedItem = Item
                        Next
                    Case PropGroupSecurity
                        PropParentClass.SecurityDisplay()
                End Select
            End With
            ' In the wizard the group name becomes the caption of the page frame.
            If AsWizard Then frmWizard.framePropContainer.Text = PropGroup
            ' Without the Update right, every control except labels on the desktop page is
            ' disabled after it is filled. The wizard is exempt.
            If (CInt(EffectiveRights) And FPSecurity.Update) = 0 AndAlso Not AsWizard Then
                For Each Ctl As Control In fDesktop.panelPropContainer.Controls
                    If Not TypeOf Ctl Is Label Then Ctl.Enabled = False
                Next
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>One line per interval: weekdays, start and end time (each item's Tag is its row).</summary>
    Private Sub FillIntervalList()
        ' The columns are cleared and rebuilt on every call, so calling this again after an add,
        ' edit or remove never duplicates them.
        With lvwIntervals
            .View = View.Details
            .FullRowSelect = True
            .HideSelection = False
            .Items.Clear()
            .Columns.Clear()
            .Columns.Add("Days", 120)
            .Columns.Add("From", 80)
            .Columns.Add("To", 80)
            ' Only this monitor's intervals are listed, ordered by IntervalId, so new intervals
            ' appear last.
            For Each Row As MonitorIntervalsRow In cSyncDBAccess.Tables.MonitorIntervals.Select("ScheduleId=" & ScheduleId, "IntervalId")
                Dim Days As New System.Text.StringBuilder
                ' Weekdays holds one character per day. Position i maps to AbbreviatedDayNames(i -
                ' 1), which starts with Sunday, and any character other than "0" counts as set.
                ' For example, "1000001" shows as "Sun Sat" in an English culture. A shorter
                ' string only covers its own length.
                For i As Integer = 1 To Math.Min(Len(Row.Weekdays), 7)
                    If Mid(Row.Weekdays, i, 1) <> "0" Then Days.Append(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedDayNames(i - 1) & " ")
                Next
                Dim Item As ListViewItem = .Items.Add(Trim(Days.ToString))
                ' StartTime and EndTime are seconds after midnight shown in short time format. For
                ' example, 28800 shows as 08:00 and 86399 as 23:59.
                Item.SubItems.Add(Date.Today.AddSeconds(Row.StartTime).ToString("t"))
                Item.SubItems.Add(Date.Today.AddSeconds(Row.EndTime).ToString("t"))
                ' The row in Tag is what Edit and Remove act on, so they never have to search the
                ' table.
                Item.Tag = Row
            Next
            ' Selecting the first line gives Edit and Remove a target without a click.
            If .Items.Count > 0 Then .Items(0).Selected = True
        End With
    End Sub

    ''' <summary>Stores the interval FMonitorInterval edited: into its row, or a new row of the monitor.</summary>
    Friend Function SaveInterval(ByVal Interval As TInterval) As Boolean
        ' EditInterval sets EditIntervalRow before the editor opens. Nothing there means the edit
        ' is stored in a new row.
        Dim Row As MonitorIntervalsRow = EditIntervalRow
        If Row Is Nothing Then
            Row = cSyncDBAccess.Tables.MonitorIntervals.NewMonitorIntervalsRow
            Row.ScheduleId = ScheduleId
            Dim Last As Integer = 0
            ' The new id is one more than the highest id of this monitor. For example, ids 1, 2
            ' and 5 give 6, and no intervals give 1.
            For Each Other As MonitorIntervalsRow In cSyncDBAccess.Tables.MonitorIntervals.Select("ScheduleId=" & ScheduleId)
                If Other.IntervalId > Last Then Last = Other.IntervalId
            Next
            Row.IntervalId = Last + 1
            Row.Flags = 0
        End If
        Dim Days As New System.Text.StringBuilder
        ' Each of the seven days is stored as "1" or "0", so a saved Weekdays string always has
        ' seven characters. For example, Monday to Friday set gives "0111110".
        For i As Integer = 1 To 7
            Days.Append(If(Interval.Weekdays(i) <> 0, "1", "0"))
        Next
        Row.Weekdays = Days.ToString
        Row.StartTime = Interval.StartTime
        Row.EndTime = Interval.EndTime
        Row.PriorityId = Interval.PriorityID
        Row.FilterFileSize = Interval.FilterFileSize
        Row.LastAlterDate = Date.UtcNow
        Row.LastAlterUser = cSPI.SPI_GetLogonId
        ' A new row enters the table only after all of its fields are set. An existing row was
        ' changed in place above.
        If Row.RowState = DataRowState.Detached Then cSyncDBAccess.Tables.MonitorIntervals.AddMonitorIntervalsRow(Row)
        FillIntervalList()
        ' In the wizard nothing tracks changes, so only the desktop is marked changed.
        If Not AsWizard Then PropParentClass.FormChanged = True
        Return True
    End Function

    ''' <summary>Opens the interval editor for the selected interval (Edit) or a new one covering every day (Add).</summary>
    Private Sub EditInterval(ByVal IsNew As Boolean)
        Dim Interval As New TInterval
        ' Each field not set below keeps the value Initialize gives it.
        Interval.Initialize()
        EditIntervalRow = Nothing
        If IsNew Then
            For i As Integer = 1 To 7 : Interval.Weekdays(i) = 1 : Next
            ' A new interval covers every day from midnight to 86399 seconds, the last second of
            ' the day.
            Interval.EndTime = 86399
        Else
            ' Edit with nothing selected does nothing.
            If lvwIntervals.SelectedItems.Count = 0 Then Exit Sub
            EditIntervalRow = CType(lvwIntervals.SelectedItems(0).Tag, MonitorIntervalsRow)
            For i As Integer = 1 To Math.Min(Len(EditIntervalRow.Weekdays), 7)
                Interval.Weekdays(i) = If(Mid(EditIntervalRow.Weekdays, i, 1) <> "0", 1, 0)
            Next
            Interval.StartTime = EditIntervalRow.StartTime
            Interval.EndTime = EditIntervalRow.EndTime
            Interval.PriorityID = EditIntervalRow.PriorityId
            Interval.FilterFileSize = CLng(EditIntervalRow.FilterFileSize)
        End If
        Using Editor As New FMonitorInterval
            Editor.Initialize(Interval, Me)
            ' The editor is shown modally over the form that hosts the pages and is disposed when
            ' it closes. A save in it returns here only after SaveInterval has already run.
            Editor.ShowDialog(If(AsWizard, CType(frmWizard, Form), fDesktop))
        End Using
    End Sub

    Private Function StdPropClass_ValidProperties(ByVal hWnd As IntPtr, Optional ByVal Quiet As Boolean = False) As Boolean Implements _StdPropClass.ValidProperties
        ' If SkipEvents is already set, another handler or the page setup is running, and this
        ' returns False without reading any control.
        If SkipEvents Then Return False
        Try
            SkipEvents = True
            With MonitorRow
                ' hWnd zero means a full check, as made by SaveChanges and WizardNext. A control
                ' handle means the check was triggered by that control. The desktop name is
                ' checked on a full check or when the name box itself triggered it.
                If Not AsWizard AndAlso (hWnd = IntPtr.Zero OrElse hWnd = fDesktop.txtObjectName.Handle) Then
                    If Len(Trim(fDesktop.txtObjectName.Text)) = 0 Then
                        If Not Quiet Then cSPI.SPIMsgBox(SPI_Msg(1535), MsgBoxStyle.OkOnly)
                        Return False
                    End If
                    If .ScheduleName <> Trim(fDesktop.txtObjectName.Text) Then .ScheduleName = Trim(fDesktop.txtObjectName.Text)
                End If
                ' Only the controls of the page last displayed are copied back, because those are
                ' the only ones that were filled and bound.
                Select Case PropParentClass.LastPropGroup
                    Case PropGroupName
                        .ScheduleName = Trim(txtName.Text)
                        .Description = Trim(mtxtDescription.Text)
                        ' An empty name blocks only a full check, so leaving the field empty while
                        ' typing does not raise the message.
                        If hWnd = IntPtr.Zero AndAlso Len(.ScheduleName) = 0 Then
                            If Not Quiet Then cSPI.SPIMsgBox(SPI_Msg(1535), MsgBoxStyle.OkOnly)
                            Return False
                        End If
                    Case PropGroupGeneral
                        If .Description <> Trim(mtxtGenDescription.Text) Then .Description = Trim(mtxtGenDescription.Text)
                        If chkGenMonitorOnHold.Enabled Then
                            ' The box sets "H" when checked and "W" when cleared, and a field is
                            ' written only when its value differs.
                            Dim Status As String = If(chkGenMonitorOnHold.Checked, "H", "W")
                            If .Status <> Status Then .Status = Status
                        End If
                    Case PropGroupOptions
                        Dim Server As String = If(comboSchedServer.SelectedIndex <= 0, "", comboSchedServer.Text)
                        If .SchedServer <> Server Then .SchedServer = Server
                        ' Both option bits are cleared first, so an unchecked box really removes
                        ' its bit while the other bits of Flags are kept.
                        Dim Flags As Integer = .Flags And Not (SchedulesDataTable.FlagBits.AnyAgent Or SchedulesDataTable.FlagBits.CancelOnTermTime)
                        If chkAnyServer.Checked Then Flags = Flags Or SchedulesDataTable.FlagBits.AnyAgent
                        If chkCancelFileCopy.Checked Then Flags = Flags Or SchedulesDataTable.FlagBits.CancelOnTermTime
                        If .Flags <> Flags Then .Flags = Flags
                        If .RetryCount <> CShort(nudMonRetryCount.Value) Then .RetryCount = CShort(nudMonRetryCount.Value)
                        ' The retry wait is stored as whole seconds of the time of day shown in
                        ' the editor. For example, 00:05 is saved as 300.
                        If .RetryWait <> CDate(dtpMonRetryWait.Value).TimeOfDay.TotalSeconds Then .RetryWait = CDate(dtpMonRetryWait.Value).TimeOfDay.TotalSeconds
                    Case PropGroupContents
                        ' The job steps are the checked relations; a monitor watches them together (step 0).
                        Dim Wanted As New List(Of Integer)
                        ' The job rows are reconciled against the checked relations. Wanted starts
                        ' as the checked relation ids, and an existing job whose relation is
                        ' removed from Wanted is kept.
                        For Each Relation As RelationRootsRow In lstRelations.CheckedItems
                            Wanted.Add(Relation.RelationId)
                        Next
                        For Each Job As JobDefinitionsRow In cSyncDBAccess.Tables.JobDefinitions.Select("ScheduleId=" & ScheduleId)
                            ' Remove fails for a relation that is no longer checked and for a
                            ' second job of a relation already matched, and both of those jobs are
                            ' deleted. For example, checked {4, 7} and existing jobs {4, 9} keep
                            ' 4, delete 9 and add 7.
                            If Not Wanted.Remove(Job.RelationId) Then Job.Delete()
                        Next
                        ' Ids still in Wanted had no job yet, so each gets a new job row.
                        For Each Id As Integer In Wanted
                            Dim Job As JobDefinitionsRow = cSyncDBAccess.Tables.JobDefinitions.NewJobDefinitionsRow
                            Job.ScheduleId = ScheduleId
                            Job.JobStep = 0
                            Job.RelationId = Id
                            Job.Flags = 0
                            Job.LastAlterDate = Date.UtcNow
                            Job.LastAlterUser = cSPI.SPI_GetLogonId
                            cSyncDBAccess.Tables.JobDefinitions.AddJobDefinitionsRow(Job)
                        Next
                        ' An empty relation list only raises a message on a full check. Unlike the
                        ' intervals page, it still returns True.
                        If hWnd = IntPtr.Zero AndAlso lstRelations.CheckedItems.Count = 0 AndAlso Not Quiet Then cSPI.SPIMsgBox(SPI_Msg(1544), MsgBoxStyle.OkOnly)
                    Case PropGroupIntervals
                        ' Interval rows are written by SaveInterval and ControlClick as they
                        ' happen, so this page only requires at least one interval on a full
                        ' check.
                        If hWnd = IntPtr.Zero AndAlso lvwIntervals.Items.Count = 0 Then
                            If Not Quiet Then cSPI.SPIMsgBox(SPI_Msg(990), MsgBoxStyle.OkOnly)
                            Return False
                        End If
                    Case PropGroupScripts
                        If .ScriptOnStart <> Trim(txtScriptOnStart.Text) Then .ScriptOnStart = Trim(txtScriptOnStart.Text)
                        If .ScriptOnFinish <> Trim(txtScriptOnFinish.Text) Then .ScriptOnFinish = Trim(txtScriptOnFinish.Text)
                        If .ScriptWait <> CDate(dtpScriptWait.Value).TimeOfDay.TotalSeconds Then .ScriptWait = CDate(dtpScriptWait.Value).TimeOfDay.TotalSeconds
                    Case PropGroupAlerts
                        ' The selected entry's DataValue is the alert name. The empty first entry
                        ' or no selection gives an empty string.
                        Dim User As String = If(comboAlertName.SelectedItem Is Nothing, "", CStr(comboAlertName.SelectedItem.DataValue))
                        If .AlertUserId <> User Then .AlertUserId = User
                        Dim Threshold As Short = CShort(If(comboAlertThreshold.SelectedItem Is Nothing, 0, comboAlertThreshold.SelectedItem.DataValue))
                        If .AlertThreshold <> Threshold Then .AlertThreshold = Threshold
                End Select
            End With
            Return True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return False
        Finally
            SkipEvents = False
        End Try
    End Function

    Private Function StdPropClass_SaveChanges() As Boolean Implements _StdPropClass.SaveChanges
        Try
            ' A full check of the current page runs first. Its False stops the save before
            ' anything is added or stamped.
            If Not StdPropClass_ValidProperties(IntPtr.Zero, False) Then Return False
            Dim Flags As SyncPropFlags = SyncPropFlags.spFlagsChanged
            ' A Detached row is the wizard's new monitor. It is added here, and the notification
            ' then reports a new item instead of a change.
            If MonitorRow.RowState = DataRowState.Detached Then
                cSyncDBAccess.Tables.Schedules.AddSchedulesRow(MonitorRow)
                Flags = SyncPropFlags.spNewFile
            End If
            MonitorRow.LastAlterDate = Date.UtcNow
            MonitorRow.LastAlterUser = cSPI.SPI_GetLogonId
            ' fDesktop.SaveDBTables is called whether the pages are hosted by the wizard or by the
            ' desktop.
            fDesktop.SaveDBTables()
            If Not AsWizard Then PropParentClass.FormChanged = False
            ' The notification carries the name, folder and schedule id, so other views can show
            ' the new or changed monitor.
            NotifyPropertyChange(PropertyPageTypes.Monitor, Flags, MonitorRow.ScheduleName, FolderId, ScheduleId, 0, 0, PropertyPageTypes.Monitors)
            Return True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Private Function WizardPages() As String()
        ' The wizard shows these four groups in this order, and Options is the one that turns on
        ' Finish.
        Return New String() {PropGroupName, PropGroupContents, PropGroupIntervals, PropGroupOptions}
    End Function

    Private Sub StdPropClass_WizardNext() Implements _StdPropClass.WizardNext
        ' The current page must pass a full check before the wizard moves forward.
        If StdPropClass_ValidProperties(IntPtr.Zero, False) Then ShowNextWizardPage(WizardPages(), Me, PropParentClass)
    End Sub

    Private Sub StdPropClass_WizardPrior() Implements _StdPropClass.WizardPrior
        ' Unlike WizardNext, moving back does not call ValidProperties first.
        ShowPriorWizardPage(WizardPages(), Me, PropParentClass)
    End Sub

    Private Sub StdPropClass_ControlClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlClick
        ' Clicks raised while pages are being filled are ignored.
        If SkipEvents Then Exit Sub
        Try
            Select Case PropParentClass.LastPropGroup
                Case PropGroupIntervals
                    ' Each button is matched by handle, and only against the buttons of the page
                    ' in LastPropGroup.
                    If hWnd = cmdAddInterval.Handle Then
                        EditInterval(True)
                    ElseIf hWnd = cmdEditInterval.Handle Then
                        EditInterval(False)
                    ElseIf hWnd = cmdRemoveInterval.Handle AndAlso lvwIntervals.SelectedItems.Count > 0 Then
                        ' The row behind the selected line is deleted from the table directly, and
                        ' the list is rebuilt from the remaining rows.
                        CType(lvwIntervals.SelectedItems(0).Tag, MonitorIntervalsRow).Delete()
                        FillIntervalList()
                    End If
                Case PropGroupAlerts
                    If hWnd = cmdAlertConfigure.Handle Then fDesktop.ConfigureAlerts()
                Case PropGroupScripts
                    If hWnd = cmdScriptOnStart.Handle OrElse hWnd = cmdScriptOnFinish.Handle Then
                        Using Dialog As New OpenFileDialog
                            If Dialog.ShowDialog() = DialogResult.OK Then
                                ' The chosen file path fills the script box that belongs to the
                                ' button clicked.
                                If hWnd = cmdScriptOnStart.Handle Then txtScriptOnStart.Text = Dialog.FileName Else txtScriptOnFinish.Text = Dialog.FileName
                            End If
                        End Using
                    End If
            End Select
            ' Every handled click ends here, so a removed interval or a chosen script counts as a
            ' change of the form.
            StdPropClass_MonitorFormChange(hWnd)
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub StdPropClass_ControlDoubleClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlDoubleClick
        ' On the interval page a double click edits the selected interval, just as the Edit button
        ' does.
        If Not SkipEvents AndAlso PropParentClass.LastPropGroup = PropGroupIntervals Then EditInterval(False)
    End Sub

    Private Sub StdPropClass_ControlChange(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlChange
        ' Changes made while SkipEvents is set, such as during filling, are not reported.
        If Not SkipEvents Then StdPropClass_MonitorFormChange(hWnd)
    End Sub

    Private Sub StdPropClass_MonitorFormChange(ByVal hWnd As IntPtr, Optional ByVal FromClose As Boolean = False) Implements _StdPropClass.MonitorFormChange
        MonitorPageChange(Me, PropParentClass, MonitorRow, hWnd, FromClose)
    End Sub

    Private Sub StdPropClass_ControlItemChecked(ByVal hWnd As IntPtr, ByVal eventArgs As ItemCheckedEventArgs) Implements _StdPropClass.ControlItemChecked
        If Not SkipEvents Then StdPropClass_MonitorFormChange(hWnd)
    End Sub

    Private Sub StdPropClass_ControlItemClick(ByVal hWnd As IntPtr, ByVal Item As ListViewItem) Implements _StdPropClass.ControlItemClick
    End Sub

    Private Sub StdPropClass_ControlKeyPress(ByVal hWnd As IntPtr, ByRef KeyAscii As Char) Implements _StdPropClass.ControlKeyPress
    End Sub

    Private Sub StdPropClass_ColumnClick(ByVal hWnd As IntPtr, ByVal ColumnHeader As ColumnHeader) Implements _StdPropClass.ColumnClick
    End Sub

    Private Sub StdPropClass_FormClosed() Implements _StdPropClass.FormClosed
        ' Closing the desktop form clears the changed flag. The wizard never sets it.
        If Not AsWizard AndAlso PropParentClass IsNot Nothing Then PropParentClass.FormChanged = False
    End Sub

    Private Sub StdPropClass_Refresh() Implements _StdPropClass.Refresh
        ' Only an open desktop page is refreshed, and only while its row still exists in
        ' Schedules.
        If AsWizard OrElse PropParentClass Is Nothing Then Exit Sub
        If cSyncDBAccess.Tables.Schedules.FindByScheduleId(ScheduleId) Is Nothing Then Exit Sub
        ' The row is read again and the current page redisplayed, so the controls show the row's
        ' current values.
        ReadProperties()
        PropParentClass.DisplayProperties(PropParentClass.LastPropGroup, Me)
    End Sub

    Private Sub StdPropClass_TreeViewExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewExpand
    End Sub

    Private Sub StdPropClass_TreeViewAfterExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewAfterExpand
    End Sub

    Private Sub StdPropClass_TreeViewNodeClick(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewNodeClick
    End Sub

    Private Function StdPropClass_ExecCommand(ByVal CommandId As Integer, Optional ByVal Param1 As Object = Nothing, Optional ByVal Param2 As Object = Nothing, _
                                              Optional ByVal Param3 As Object = Nothing, Optional ByVal Param4 As Object = Nothing, Optional ByVal Param5 As Object = Nothing) As Object Implements _StdPropClass.ExecCommand
        Return Nothing
    End Function

    Private Sub StdPropClass_Dispose(ByVal FromFinalize As Boolean) Implements _StdPropClass.Dispose
        ' Only the row references are released. The rows stay in their tables.
        MonitorRow = Nothing
        EditIntervalRow = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' IDisposable.Dispose runs the same release with FromFinalize False.
        StdPropClass_Dispose(False)
    End Sub
End Class
