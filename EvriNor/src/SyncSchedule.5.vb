Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncCommonLib.SyncCommon

Partial Friend Class SyncSchedule

#Region "Pages"
    ''' <summary>
    ''' Each page name is at once the key that ValidProperties, InitPropertyGroup and
    ''' DisplayProperties switch on, the text kept in PropParentClass.LastPropGroup, and an entry in
    ''' the page lists that WizardPages and PerformAction build. Renaming a page therefore changes
    ''' every one of those lookups together.
    ''' </summary>
    Private Const PropGroupName As String = "Name"
    Private Const PropGroupGeneral As String = "General"
    Private Const PropGroupType As String = "Type"
    Private Const PropGroupOptions As String = "Options"
    Private Const PropGroupContents As String = "Contents"
    Private Const PropGroupFrequency As String = "Frequency"
    Private Const PropGroupRunDate As String = "Run Date"
    Private Const PropGroupWeekdays As String = "Weekdays"
    Private Const PropGroupDays As String = "Days"
    Private Const PropGroupMonths As String = "Months"
    ' Also the column the general page compares (the Repeat column of Schedules).
    Private Const PropGroupRepeat As String = "Repeat"
    Private Const PropGroupAlerts As String = "Alerts"
    Private Const PropGroupScripts As String = "Scripts"
    Private Const PropGroupLogging As String = "Logging"
    Private Const PropGroupSecurity As String = "Security"
#End Region

#Region "State"
    ''' <summary>
    ''' Set while ValidProperties or PerformAction runs, so that control events and re-entered
    ''' validation are ignored while controls are filled or message boxes are up. The Finally blocks
    ''' of both routines clear it. The wizard's last Next also sets it just before closing the form.
    ''' </summary>
    Private pSkipEvents As Boolean
    ''' <summary>
    ''' Key of the Schedules row being edited. It is set through ScheduleId before a desktop open,
    ''' or by ReadProperties from the new row for a wizard.
    ''' </summary>
    Private m_ScheduleId As Integer
    ''' <summary>
    ''' The schedule's JobDefinitions rows, sorted by JobStep. ReadProperties loads them, the
    ''' contents check rebuilds and reloads them, and RelationsOverlap walks them.
    ''' </summary>
    Private JobDefsRows() As SyncDBLib.DBTables.JobDefinitionsRow
    ''' <summary>
    ''' Set by the repeat check when Repeat, RunTime, RepeatInterval or RepeatUntil change. The
    ''' NeedReschedule getter also compares the calendar, so this flag covers only the time values.
    ''' </summary>
    Private m_NeedReschedule As Boolean
    ''' <summary>
    ''' Column names in the same order as the strings CalendarColumns returns, so NeedReschedule and
    ''' CalcNextRunDate can pair name and value by index 0 to 3.
    ''' </summary>
    Private Shared ReadOnly CalendarColumnNames() As String = {"Weekdays", "Weeks", "Days", "Months"}
    ''' <summary>
    ''' The calendar as last read or saved. ModifyDaysFromWeeks compares the edited weeks against it
    ''' to tell which weeks the user changed, and SaveChanges resets it from the saved row.
    ''' </summary>
    Private OrigSchedRec As TSchedList
#End Region

#Region "Controls of the pages not laid out above"
    ''' <summary>
    ''' Controls of the Name, General, Type, Options, Contents, Repeat, Alerts and Scripts pages.
    ''' InitPropertyGroup lists the same names as strings for BindPageControls, page by page.
    ''' </summary>
    Private lblDescription As Label
    Private lblName As Label
    Private lblScheduleIntro As Label
    Private mtxtDescription As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private txtName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private lblGenNextRunDate As Label
    Private lblGenDescription As Label
    Private chkRunOnce As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkGenHold As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private pickNextRunTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private pickNextRunDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private mtxtGenDescription As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private lblOnceMany As Label
    Private optsRun As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Private lblSchedServer As Label
    Private lblPriority As Label
    Private lblFilterFileSize As Label
    Private chkAnyServer As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private comboFilterFileSize As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private comboPriority As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private comboSchedServer As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private nudFilterFileSize As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Private dtpTerminate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private chkTerminate As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkTermTime As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkCancelFileCopy As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private dtpTermTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private lstRelations As CheckedListBox
    Private lblRelations As Label
    Private gcmdUp As Infragistics.Win.Misc.UltraButton
    Private gcmdDown As Infragistics.Win.Misc.UltraButton
    Private lineSchedRetry2 As Label
    Private lineSchedRetry1 As Label
    Private lblSchedRetryWait As Label
    Private lblSchedRetryCount As Label
    Private lblRepeatFrom As Label
    Private lblRepeatUntil As Label
    Private lblRepeatInterval As Label
    Private lblStartTimeEachDay As Label
    Private chkRepeat As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private comboRepeatFrom As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private dtpDailyRunTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private dtpRepeatInterval As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private dtpSchedRetryWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private nudSchedRetryCount As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Private dtpRepeatUntil As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private lblAlertDirections As Label
    Private lblAlertThreshold As Label
    Private lblAlertName As Label
    Private chkAlertOnMissed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private comboAlertThreshold As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private comboAlertName As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private cmdAlertConfigure As Infragistics.Win.Misc.UltraButton
    Private frameEndScript As GroupBox
    Private frameStartScript As GroupBox
    Private lblScriptHoursMin As Label
    Private lblScriptThreshold As Label
    Private txtScriptOnStart As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private cmdScriptOnStart As Infragistics.Win.Misc.UltraButton
    Private dtpScriptWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private txtScriptOnFinish As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private cmdScriptOnFinish As Infragistics.Win.Misc.UltraButton
    Private comboScriptThreshold As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private optsScriptWait As Infragistics.Win.UltraWinEditors.UltraOptionSet
#End Region

#Region "Identity"
    ''' <summary>
    ''' The desktop folder: the target folder for a new wizard row and for a copy. A desktop open
    ''' reads it from the row.
    ''' </summary>
    Public Property FolderId() As Integer Implements _StdPropClass.FolderId
    Public Property RelationId() As Integer Implements _StdPropClass.RelationId
    Public Property RuleNum() As Integer Implements _StdPropClass.RuleNum
    Public Property PropType() As PropertyPageTypes Implements _StdPropClass.PropType
    ''' <summary>
    ''' Only the Update bit is tested here, by PerformAction for the name box, by EnableForRights,
    ''' and by ControlClick before it enables controls. A wizard fills it from the folder's rights
    ''' in ReadProperties.
    ''' </summary>
    Public Property EffectiveRights() As AgentMsg_SecurityGrantedFlags Implements _StdPropClass.EffectiveRights

    ' Over the fields the class's other files use.
    Public Property AsWizard() As Boolean Implements _StdPropClass.AsWizard
        Get
            Return m_AsWizard
        End Get
        Set(ByVal Value As Boolean)
            m_AsWizard = Value
        End Set
    End Property

    ''' <summary>
    ''' Must name an existing row before a desktop open, because ReadProperties finds the row by
    ''' this id and throws when there is none. ValidProperties also uses it to find the table's copy
    ''' of a detached row.
    ''' </summary>
    Public Property ScheduleId() As Integer Implements _StdPropClass.ScheduleId
        Get
            Return m_ScheduleId
        End Get
        Set(ByVal Value As Integer)
            m_ScheduleId = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets the caller read or set the same flag that the class's own routines use to suppress
    ''' events.
    ''' </summary>
    Public Property SkipEvents() As Boolean Implements _StdPropClass.SkipEvents
        Get
            Return pSkipEvents
        End Get
        Set(ByVal Value As Boolean)
            pSkipEvents = Value
        End Set
    End Property
#End Region

#Region "Reading and writing the schedule"
    ''' <summary>The schedule's row (a new one in the folder for a wizard), its calendar and its job steps.</summary>
    Private Sub ReadProperties()
        ' A wizard builds and adds a new row; a desktop open finds the existing one. Both branches
        ' then load job steps and the calendar from that row.
        With cSyncDBAccess.Tables
            If m_AsWizard Then
                SchedulesRow = .Schedules.NewSchedulesRow
                InitRow(SchedulesRow)
                With SchedulesRow
                    ' The new id comes from the ScheduleId control number before the row is added.
                    ' That way m_ScheduleId and the rights lookup below already have it.
                    .ScheduleId = cAdoNet.ControlNumIncrement("ScheduleId", 1, False, 0, 0)
                    .ScheduleName = ""
                    .Description = ""
                    .ScheduleType = 0
                    .Status = "W"
                    .DesktopFolderId = FolderId
                    .PriorityId = 0
                    ' A new schedule starts with only the inherit-security flag; trace, end-time
                    ' and any-server bits are all clear.
                    .Flags = SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY
                    .SchedInterval = 1
                    ' Empty calendar strings read back as no basis in ReadSchedRec, so a new
                    ' schedule starts with every frequency basis off.
                    .Weekdays = ""
                    .Weeks = ""
                    .Days = ""
                    .Months = ""
                    ' Today at the next whole hour: at 14:37 this gives today 15:00. During the
                    ' 23:00 hour AddHours(24) gives midnight of tomorrow.
                    .NextExecution = Date.Today.AddHours(Date.Now.Hour + 1)
                    ' Seconds since midnight of that run, e.g. 15:00 gives 54,000.
                    .RunTime = .NextExecution.TimeOfDay.TotalSeconds
                    .Repeat = 0
                    .RepeatInterval = 0
                    .RepeatUntil = 0
                    .Terminate = #1/1/1900#
                    .FilterFileSize = 0
                    .LoggingLevel = 0
                    .EventLogLevel = 0
                    .LogPath = ""
                    .AlertUserId = ""
                    .AlertThreshold = 0
                    .RetryCount = 0
                    .RetryWait = 0
                    .FailCount = 0
                    .ScriptOnStart = ""
                    .ScriptOnFinish = ""
                    .ScriptWait = 0
                    .MaxErrorForScript = 0
                    .SchedServer = ""
                    .NextSecurityId = 1
                    .StatsResetInterval = 0
                    .ExecId = 0
                    ' Stored in UTC, as in SaveChanges and the job step rows.
                    .LastAlterDate = Date.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                End With
                ' Copied so that later lookups by m_ScheduleId, such as the rights call and the
                ' job step select, find this row.
                m_ScheduleId = SchedulesRow.ScheduleId
                ' The desktop passes no rights to a wizard: the new schedule has those it inherits from its folder.
                EffectiveRights = cObjSecurity.EffectiveRights(FolderId, m_ScheduleId, 0, .Security, True, CurUserSecurityGroups)
                ' In the table from the start (the checks look it up there); the wizard's close rejects it unless saved.
                .Schedules.AddSchedulesRow(SchedulesRow)
            Else
                ' The desktop edits the row already in the table, so its Original version is there
                ' for the name-change and run-time comparisons.
                SchedulesRow = .Schedules.FindByScheduleId(m_ScheduleId)
                ' The Catch in PerformAction turns this exception into a cancel result.
                If SchedulesRow Is Nothing Then Throw New Exception(SPI_Msg(3096) & m_ScheduleId)
                ' The property is set from the row, so later notifications name the schedule's own
                ' folder.
                FolderId = SchedulesRow.DesktopFolderId
            End If
            ' Sorted by JobStep so the contents check can compare step n against the n-th checked
            ' relation. The result is an empty array when the schedule has no steps.
            JobDefsRows = CType(.JobDefinitions.Select("ScheduleId=" & m_ScheduleId, "JobStep"), SyncDBLib.DBTables.JobDefinitionsRow())
        End With
        ' Both calls build a new record from the same row. NewSchedRec takes the page edits, while
        ' OrigSchedRec stays the baseline until the next save or reload.
        NewSchedRec = ReadSchedRec(SchedulesRow)
        OrigSchedRec = ReadSchedRec(SchedulesRow)
    End Sub

    ''' <summary>The calendar of a schedule: one digit per weekday, week, day (32 = last) and month; an empty string leaves that basis out.</summary>
    Private Shared Function ReadSchedRec(ByVal Row As SyncDBLib.DBTables.SchedulesRow) As TSchedList
        ' Initialize runs before the arrays go to ReadDigits, which bounds its loop by their
        ' UBound.
        Dim Rec As New TSchedList
        Rec.Initialize()
        ' A Null column reads as empty text, so that basis is off and its array keeps its
        ' initialized values.
        Rec.SchedByWeekday = ReadDigits(If(Row.IsNull("Weekdays"), "", Row.Weekdays), Rec.Weekdays)
        Rec.SchedByWeek = ReadDigits(If(Row.IsNull("Weeks"), "", Row.Weeks), Rec.Weeks)
        Rec.SchedByDay = ReadDigits(If(Row.IsNull("Days"), "", Row.Days), Rec.Days)
        Rec.SchedByMonth = ReadDigits(If(Row.IsNull("Months"), "", Row.Months), Rec.Months)
        Return Rec
    End Function

    ''' <summary>
    ''' Digit i of the text goes to Values(i), so index 0 is never written. E.g. "0110000" into
    ''' Weekdays sets Values(2) and Values(3) to 1. Characters past UBound are ignored, a non-digit
    ''' reads as 0 through Val, and a shorter text leaves the remaining entries unchanged. The basis
    ''' counts as used for any non-empty text, even all zeros.
    ''' </summary>
    Private Shared Function ReadDigits(ByVal Text As String, ByVal Values() As Byte) As Boolean
        For i As Integer = 1 To Math.Min(Len(Text), UBound(Values))
            Values(i) = CByte(Val(Mid(Text, i, 1)))
        Next
        Return Len(Text) > 0
    End Function

    ''' <summary>
    ''' Inverse of ReadDigits: one character per element from index 1 to UBound. Weekdays of
    ''' 0,1,1,0,0,0,0 give "0110000", and a day marked 2 by a week writes "2". An unused basis gives
    ''' an empty string, which ReadDigits reads back as off.
    ''' </summary>
    Private Shared Function WriteDigits(ByVal Used As Boolean, ByVal Values() As Byte) As String
        If Not Used Then Return ""
        Dim Text As New System.Text.StringBuilder
        For i As Integer = 1 To UBound(Values)
            Text.Append(CStr(Values(i)))
        Next
        Return Text.ToString
    End Function

    ''' <summary>The day columns as the calendar edited on the pages gives them (Weekdays, Weeks, Days, Months).</summary>
    Private Function CalendarColumns() As String()
        ' The order matches CalendarColumnNames: weekdays, weeks, days, months.
        Return New String() {WriteDigits(NewSchedRec.SchedByWeekday, NewSchedRec.Weekdays), WriteDigits(NewSchedRec.SchedByWeek, NewSchedRec.Weeks), _
                             WriteDigits(NewSchedRec.SchedByDay, NewSchedRec.Days), WriteDigits(NewSchedRec.SchedByMonth, NewSchedRec.Months)}
    End Function

    ''' <summary>True when the repeat times were changed or the calendar edited differs from the row's day columns.</summary>
    Private Property NeedReschedule() As Boolean
        Get
            ' A change already flagged by the repeat check wins without building the strings.
            If m_NeedReschedule Then Return True
            Dim Columns() As String = CalendarColumns()
            For i As Integer = 0 To 3
                ' ToString of a Null column gives an empty string, so a Null column and an unused
                ' basis compare equal and do not count as a change.
                If SchedulesRow(CalendarColumnNames(i)).ToString <> Columns(i) Then Return True
            Next
            Return False
        End Get
        Set(ByVal Value As Boolean)
            m_NeedReschedule = Value
        End Set
    End Property

    ''' <summary>Puts the calendar edited on the pages into the row and sets the next run from it.</summary>
    Private Sub CalcNextRunDate(ByVal ShowMessage As Boolean)
        ' Only the columns that differ are written back, so unchanged calendar columns are not
        ' assigned.
        Dim Columns() As String = CalendarColumns()
        For i As Integer = 0 To 3
            If SchedulesRow(CalendarColumnNames(i)).ToString <> Columns(i) Then SchedulesRow(CalendarColumnNames(i)) = Columns(i)
        Next
        Dim Severity As SPICommonLib.SPICommon.EventSeverity, Category As SPICommonLib.SPICommon.EventCategory, Desc As String = ""
        ' The message appears only when the caller asks for it and the schedule repeats. A failed
        ' Reschedule for a run-once schedule (SchedInterval 0) shows nothing.
        If Not cSyncCommon.Reschedule(Severity, Category, Desc, SchedulesRow) AndAlso ShowMessage AndAlso SchedulesRow.SchedInterval <> 0 Then
            cSPI.SPIMsgBox(SPI_Msg(1545), MsgBoxStyle.OkOnly)
        End If
        ' The calendar now matches the row, so the getter's comparison turns False as well.
        NeedReschedule = False
    End Sub

    ''' <summary>Checks the page shown, writes the schedule, its job steps and calendar, and tells the desktop.</summary>
    Private Function StdPropClass_SaveChanges() As Boolean Implements _StdPropClass.SaveChanges
        ' Order: validate the page shown, push the calendar, work out the change flags from the
        ' row state, stamp and save, reset the baseline, then notify.
        Dim RoutineIdx As Integer
        Try
            RoutineIdx = cSPI.SPI_RoutinePush("SyncSchedule.SaveChanges", -2)
            ' Only the page named in LastPropGroup is checked, and loudly. A failure returns False
            ' before anything is written.
            If Not _StdPropClass_ValidProperties(IntPtr.Zero, False) Then Return False
            ' Passing False keeps Reschedule's message quiet while saving.
            If NeedReschedule Then CalcNextRunDate(False)
            Dim Flags As SyncPropFlags = SyncPropFlags.None
            ' A detached row is added here so it is saved as new.
            If SchedulesRow.RowState = DataRowState.Detached Then
                cSyncDBAccess.Tables.Schedules.AddSchedulesRow(SchedulesRow)
                Flags = SyncPropFlags.spNewFile
            ElseIf SchedulesRow.RowState = DataRowState.Added Then
                Flags = SyncPropFlags.spNewFile
            ElseIf SchedulesRow.RowState = DataRowState.Modified Then
                ' The Original version holds the name as loaded, e.g. "Nightly" renamed to
                ' "Nightly 2" adds spNameChanged. Any modified row also reports spFlagsChanged.
                If CStr(SchedulesRow("ScheduleName", DataRowVersion.Original)) <> SchedulesRow.ScheduleName Then Flags = Flags Or SyncPropFlags.spNameChanged
                Flags = Flags Or SyncPropFlags.spFlagsChanged
            End If
            ' Stamped after the flags are worked out, so these writes do not affect which state
            ' branch was taken.
            SchedulesRow.LastAlterDate = Date.UtcNow
            SchedulesRow.LastAlterUser = cSPI.SPI_GetLogonId
            fDesktop.SaveDBTables()
            ' Rebuilt from the saved row, so the next week edit compares against what was just
            ' saved.
            OrigSchedRec = ReadSchedRec(SchedulesRow)
            ' Only the desktop tracks unsaved changes; the wizard closes after saving.
            If Not m_AsWizard Then PropParentClass.FormChanged = False
            NotifyPropertyChange(PropertyPageTypes.Schedule, Flags, SchedulesRow.ScheduleName, FolderId, m_ScheduleId, 0, 0, PropertyPageTypes.Schedules)
            Return True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            ' Any exception in validation or saving reports failure, which PerformAction maps to a
            ' cancel result.
            Return False
        Finally
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function

    ''' <summary>After asking, removes the schedule or monitor with its job steps, intervals and rights (not while it runs).</summary>
    Private Function DeleteSchedule() As Boolean
        ' The steps are: refuse while running, confirm, delete child rows and the schedule, save,
        ' then notify with the name and folder captured first.
        Dim Row As SyncDBLib.DBTables.SchedulesRow = cSyncDBAccess.Tables.Schedules.FindByScheduleId(m_ScheduleId)
        ' A missing row reports failure, which PerformAction turns into a cancel result.
        If Row Is Nothing Then Return False
        ' ScheduleType 1 marks a monitor, which changes the wording and the page types sent in the
        ' notification.
        Dim IsMonitor As Boolean = (Row.ScheduleType = 1)
        Dim Kind As String = If(IsMonitor, "monitor", "schedule")
        ' Status "B" or "M" blocks the delete with a message and no change.
        If Row.Status = "B" OrElse Row.Status = "M" Then
            cSPI.SPIMsgBox("The " & Kind & " is running and cannot be deleted now. ", MsgBoxStyle.OkOnly)
            Return False
        End If
        ' Without the confirm option the delete goes ahead without asking.
        If cSyncCommon.optConfirmDelete Then
            If cSPI.SPIMsgBox("Delete the " & Kind & " """ & Row.ScheduleName & """? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Return False
        End If
        ' Read before Row.Delete, because the current values of a deleted DataRow can no longer be
        ' read.
        Dim Name As String = Row.ScheduleName
        Dim FolderId As Integer = Row.DesktopFolderId
        With cSyncDBAccess.Tables
            ' Job steps, monitor intervals and security rows for this id are deleted before the
            ' schedule row, all in the same save.
            For Each T As DataTable In New DataTable() {.JobDefinitions, .MonitorIntervals, .Security}
                ' Select returns an array, so deleting rows inside the loop does not disturb the
                ' enumeration.
                For Each Child As DataRow In T.Select("ScheduleId=" & m_ScheduleId)
                    Child.Delete()
                Next
            Next
        End With
        Row.Delete()
        fDesktop.SaveDBTables()
        ' Monitors and schedules are reported with their own page types so the matching list is
        ' updated.
        NotifyPropertyChange(If(IsMonitor, PropertyPageTypes.Monitor, PropertyPageTypes.Schedule), SyncPropFlags.spDeletedFile, Name, FolderId, m_ScheduleId, 0, 0, _
                             If(IsMonitor, PropertyPageTypes.Monitors, PropertyPageTypes.Schedules))
        Return True
    End Function

    ''' <summary>Copies the schedule named in CopyParams, with its job steps, into this node's folder; the copy is held.</summary>
    Private Function CopySchedule(ByVal CopyParams As String) As Boolean
        ' CopySourceTag gives the copied node's tag. No tag, or a tag with ScheduleId 0, is not a
        ' schedule to copy.
        Dim Source As TreeViewTag = CopySourceTag(CopyParams)
        If Source Is Nothing OrElse Source.ScheduleId = 0 Then Return False
        With cSyncDBAccess.Tables
            Dim SourceRow As SyncDBLib.DBTables.SchedulesRow = .Schedules.FindByScheduleId(Source.ScheduleId)
            If SourceRow Is Nothing Then Return False
            ' The new row starts as a copy of the source. Id, name, folder, status and run fields
            ' are then overwritten before it is added.
            Dim NewRow As SyncDBLib.DBTables.SchedulesRow = CType(CopyRow(.Schedules, SourceRow), SyncDBLib.DBTables.SchedulesRow)
            NewRow.ScheduleId = cAdoNet.ControlNumIncrement("ScheduleId", 1, False, 0, 0)
            ' The name comes from UniqueName over the ScheduleName column, starting from the
            ' source's name.
            NewRow.ScheduleName = UniqueName(.Schedules, "ScheduleName", SourceRow.ScheduleName)
            ' The copy goes to this node's folder, or to the source's folder when FolderId is 0.
            NewRow.DesktopFolderId = If(FolderId <> 0, FolderId, SourceRow.DesktopFolderId)
            ' Status "H" holds the copy, and ExecId and BusyProcessId are cleared so it carries
            ' none of the source's run state.
            NewRow.Status = "H"
            NewRow.ExecId = 0
            NewRow.BusyProcessId = 0
            NewRow.LastAlterDate = Date.UtcNow
            NewRow.LastAlterUser = cSPI.SPI_GetLogonId
            .Schedules.AddSchedulesRow(NewRow)
            ' Job steps and monitor intervals are copied. Security rows are not in this list,
            ' unlike in DeleteSchedule.
            For Each T As DataTable In New DataTable() {.JobDefinitions, .MonitorIntervals}
                For Each Child As DataRow In T.Select("ScheduleId=" & SourceRow.ScheduleId)
                    Dim Copy As DataRow = CopyRow(T, Child)
                    ' Each child copy is repointed at the new id before it is added, so the source
                    ' keeps its own rows.
                    Copy("ScheduleId") = NewRow.ScheduleId
                    T.Rows.Add(Copy)
                Next
            Next
            fDesktop.SaveDBTables()
            NotifyPropertyChange(Source.PropPageType, SyncPropFlags.spNewFile, NewRow.ScheduleName, NewRow.DesktopFolderId, NewRow.ScheduleId, 0, 0, _
                                 If(NewRow.ScheduleType = 1, PropertyPageTypes.Monitors, PropertyPageTypes.Schedules))
        End With
        Return True
    End Function
#End Region

    Private Function StdPropClass_PerformAction(ByVal Action As SyncProperties.PropertyActions, ByVal Options As Integer, ByVal ParentClass As SyncProperties, _
                                                ByVal RunWizard As Boolean, Optional ByVal EffectiveRights As AgentMsg_SecurityGrantedFlags = 0, _
                                                Optional ByVal CopyParams As String = "") As Integer Implements _StdPropClass.PerformAction
        Dim RoutineIdx As Integer
        Try
            RoutineIdx = cSPI.SPI_RoutinePush("SyncSchedule.PerformAction Action=" & Action.ToString, -2)
            ' Stored on every call, including save, delete and copy, because the routines they
            ' reach use PropParentClass.
            PropParentClass = ParentClass
            Select Case Action
                ' Closing only closes an open wizard form; the desktop needs nothing here.
                Case SyncProperties.PropertyActions.PropAction_Close, SyncProperties.PropertyActions.PropAction_ForceClose
                    If m_AsWizard AndAlso frmWizard IsNot Nothing Then frmWizard.Close()
                    Return 0
                Case SyncProperties.PropertyActions.PropAction_SaveChanges
                    ' 0 means success; a failed save, delete or copy returns the cancel
                    ' disposition.
                    Return If(StdPropClass_SaveChanges(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
                Case SyncProperties.PropertyActions.PropAction_Delete
                    Return If(DeleteSchedule(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
                Case SyncProperties.PropertyActions.PropAction_CopyProp
                    Return If(CopySchedule(CopyParams), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
            End Select

            ' Any other action opens the pages, and RunWizard chooses wizard or desktop mode
            ' before the row is read.
            m_AsWizard = RunWizard
            ReadProperties()
            ' Events stay suppressed while the form is set up, and the flag is cleared just before
            ' the first page is displayed.
            pSkipEvents = True
            If m_AsWizard Then
                ToolTip = frmWizard.ToolTip
                frmWizard.Initialize(Me, PropParentClass)
                frmWizard.Text = "New Schedule"
                frmWizard.Finish = False
                frmWizard.cmdBack.Enabled = False
                frmWizard.Show()
                ' Set before display so that the first Next validates the name page.
                PropParentClass.LastPropGroup = PropGroupName
                pSkipEvents = False
                PropParentClass.DisplayProperties(PropGroupName, Me)
            Else
                ToolTip = fDesktop.ToolTip
                fDesktop.Initialize(Me)
                fDesktop.txtObjectName.Text = SchedulesRow.ScheduleName
                ' The name box can be edited only with the Update right.
                fDesktop.txtObjectName.Enabled = (CInt(Me.EffectiveRights) And FPSecurity.Update) <> 0
                fDesktop.lblObjType.Text = "Schedule"
                fDesktop.imagePropertyType.Image = fDesktop.Images24x24.Images(MSPIDesktop.ImageIndexes.Schedule)
                ' Each page name is passed twice in a row, in the order the tabs are given to
                ' ShowDesktopTabs. The Name, Type and Run Date pages are not among them.
                Dim Tabs As New List(Of String)(New String() {PropGroupGeneral, PropGroupGeneral})
                ' The calendar and repeat tabs appear only for a repeating schedule (SchedInterval
                ' not 0).
                If SchedulesRow.SchedInterval <> 0 Then
                    Tabs.AddRange(New String() {PropGroupFrequency, PropGroupFrequency, PropGroupWeekdays, PropGroupWeekdays, PropGroupDays, PropGroupDays, _
                                                PropGroupMonths, PropGroupMonths, PropGroupRepeat, PropGroupRepeat})
                End If
                Tabs.AddRange(New String() {PropGroupOptions, PropGroupOptions, PropGroupContents, PropGroupContents, PropGroupScripts, PropGroupScripts, _
                                            PropGroupAlerts, PropGroupAlerts, PropGroupLogging, PropGroupLogging, PropGroupSecurity, PropGroupSecurity})
                ShowDesktopTabs(Tabs.ToArray)
                PropParentClass.LastPropGroup = PropGroupGeneral
                ' Cleared after the controls are filled, so only edits made afterwards count as
                ' changes.
                PropParentClass.FormChanged = False
                pSkipEvents = False
                PropParentClass.DisplayProperties(PropGroupGeneral, Me)
            End If
            Return 0
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
        Finally
            pSkipEvents = False
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function

    Private Sub StdPropClass_InitPropertyGroup(ByVal PropertyGroup As String) Implements _StdPropClass.InitPropertyGroup
        ' Names of the controls each page uses. Security, and any name not listed, fall to
        ' ResetControls instead.
        Select Case PropertyGroup
            Case PropGroupName
                BindPageControls(Me, PropParentClass, "lblDescription", "lblName", "lblScheduleIntro", "mtxtDescription", "txtName")
            Case PropGroupGeneral
                BindPageControls(Me, PropParentClass, "lblGenNextRunDate", "lblGenDescription", "chkRunOnce", "chkGenHold", "pickNextRunTime", "pickNextRunDate", "mtxtGenDescription")
            Case PropGroupType
                BindPageControls(Me, PropParentClass, "lblOnceMany", "optsRun")
            Case PropGroupOptions
                BindPageControls(Me, PropParentClass, "lblSchedServer", "lblPriority", "lblFilterFileSize", "chkAnyServer", "comboFilterFileSize", "comboPriority", "comboSchedServer", "nudFilterFileSize", "dtpTerminate", "chkTerminate", "chkTermTime", "chkCancelFileCopy", "dtpTermTime")
            Case PropGroupContents
                BindPageControls(Me, PropParentClass, "lstRelations", "lblRelations", "gcmdUp", "gcmdDown")
            Case PropGroupFrequency
                BindPageControls(Me, PropParentClass, "lblWhenToRun", "chkRunByWeekday", "chkRunByWeek", "chkRunByDay", "chkRunByMonth", "optsFrequency")
            Case PropGroupRunDate
                BindPageControls(Me, PropParentClass, "lblRunDateWizard", "chkHold", "dtpRunTime", "dtpRunDate")
            Case PropGroupWeekdays
                BindPageControls(Me, PropParentClass, "lblDaysOfWeek", "lblWeeksOfMonth", "chklistWeekdays", "chklistWeek")
            Case PropGroupDays
                BindPageControls(Me, PropParentClass, "lblDaysOfMonth", "chklistSchedDaysOfMth", "cmdDaysInvert", "cmdDaysSelectAll")
            Case PropGroupMonths
                BindPageControls(Me, PropParentClass, "lblMonthsOfYear", "chklistSchedMonths", "cmdMonthsSelectAll", "cmdMonthsInvert")
            Case PropGroupRepeat
                BindPageControls(Me, PropParentClass, "lineSchedRetry2", "lineSchedRetry1", "lblSchedRetryWait", "lblSchedRetryCount", "lblRepeatFrom", "lblRepeatUntil", "lblRepeatInterval", "lblStartTimeEachDay", "chkRepeat", "comboRepeatFrom", "dtpDailyRunTime", "dtpRepeatInterval", "dtpSchedRetryWait", "nudSchedRetryCount", "dtpRepeatUntil")
            Case PropGroupAlerts
                BindPageControls(Me, PropParentClass, "lblAlertDirections", "lblAlertThreshold", "lblAlertName", "chkAlertOnMissed", "comboAlertThreshold", "comboAlertName", "cmdAlertConfigure")
            Case PropGroupScripts
                BindPageControls(Me, PropParentClass, "frameEndScript", "frameStartScript", "lblScriptHoursMin", "lblScriptThreshold", "txtScriptOnStart", "cmdScriptOnStart", "dtpScriptWait", "txtScriptOnFinish", "cmdScriptOnFinish", "comboScriptThreshold", "optsScriptWait")
            Case PropGroupLogging
                BindPageControls(Me, PropParentClass, "lblTechSupport", "frameTrace", "lblReportingLevel", "lblWinLogLevel", "chkTraceWrap", "chkTraceJobs", "comboWinLogLevel", "comboReportingLevel", "lblTraceOutput", "txtTraceOutput", "chkTraceSession", "chkTraceSockets", "chkTraceControl", "chkFileStatistics", "chkTraceDriver")
            Case Else
                PropParentClass.ResetControls()
        End Select
    End Sub

    Private Sub StdPropClass_DisplayProperties(ByVal PropGroup As String) Implements _StdPropClass.DisplayProperties
        Try
            Select Case PropGroup
                Case PropGroupName
                    ' The name page appears only in the wizard, which is why it writes its title
                    ' to the wizard's frame.
                    ApplyLayout(GetType(FLayoutScheduleName), Me, PropParentClass, "lblDescription", "lblName", "lblScheduleIntro", "mtxtDescription", "txtName")
                    mtxtDescription.Multiline = True
                    txtName.Text = SchedulesRow.ScheduleName
                    mtxtDescription.Text = SchedulesRow.Description
                    frmWizard.framePropContainer.Text = PropGroupName
                    PropParentClass.FocusControl = txtName
                ' These pages have their own display routines; the cases below are filled here.
                Case PropGroupGeneral : DisplayPropGroupGeneral()
                Case PropGroupType : DisplayPropGroupType()
                Case PropGroupOptions : DisplayPropGroupOptions()
                Case PropGroupContents : DisplayPropGroupContents()
                Case PropGroupFrequency : DisplayPropGroupFrequency()
                Case PropGroupRunDate : DisplayPropGroupRunDate()
                Case PropGroupWeekdays : DisplayPropGroupWeekdays()
                Case PropGroupDays : DisplayPropGroupDays()
                Case PropGroupMonths : DisplayPropGroupMonths()
                Case PropGroupLogging : DisplayPropGroupLogging()
                Case PropGroupRepeat
                    ' The repeat page shows the run time, repeat interval and end, and the retry
                    ' count and wait.
                    ApplyLayout(GetType(FLayoutScheduleRepeat), Me, PropParentClass, "lineSchedRetry2", "lineSchedRetry1", "lblSchedRetryWait", "lblSchedRetryCount", _
                                "lblRepeatUntil", "lblRepeatInterval", "lblStartTimeEachDay", "chkRepeat", "dtpDailyRunTime", "dtpRepeatInterval", _
                                "dtpSchedRetryWait", "nudSchedRetryCount", "dtpRepeatUntil")
                    lineSchedRetry1.BackColor = System.Drawing.SystemColors.ControlDark
                    lineSchedRetry2.BackColor = System.Drawing.SystemColors.ControlLight
                    ' Times of day and lengths, as the layout form sets its pickers.
                    For Each Picker As UltraDateTimeEditor In New UltraDateTimeEditor() {dtpDailyRunTime, dtpRepeatUntil, dtpRepeatInterval, dtpSchedRetryWait}
                        Picker.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
                        Picker.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
                        ' The daily start and the repeat end are times of day and get "{time}".
                        ' The interval and the retry wait are lengths and get hours and minutes.
                        Picker.MaskInput = If(Picker Is dtpDailyRunTime OrElse Picker Is dtpRepeatUntil, "{time}", "{LOC}hh:mm")
                    Next
                    With SchedulesRow
                        chkRepeat.Checked = .Repeat <> 0
                        ' Seconds are shown as today plus that many seconds: RunTime 54,000 shows
                        ' 15:00. The repeat check reads TimeOfDay back, so the value round-trips.
                        dtpDailyRunTime.Value = Date.Today.AddSeconds(.RunTime)
                        dtpRepeatInterval.Value = Date.Today.AddSeconds(.RepeatInterval)
                        dtpRepeatUntil.Value = Date.Today.AddSeconds(.RepeatUntil)
                        nudSchedRetryCount.Value = .RetryCount
                        dtpSchedRetryWait.Value = Date.Today.AddSeconds(.RetryWait)
                    End With
                    ' Without the Update right every picker and the check box are disabled.
                    EnableForRights(chkRepeat, dtpDailyRunTime, dtpRepeatInterval, dtpRepeatUntil, nudSchedRetryCount, dtpSchedRetryWait)
                Case PropGroupScripts
                    ApplyLayout(GetType(FLayoutScheduleScripts), Me, PropParentClass, "frameStartScript", "frameEndScript", "lblScriptHoursMin", "lblScriptThreshold", _
                                "txtScriptOnStart", "cmdScriptOnStart", "dtpScriptWait", "txtScriptOnFinish", "cmdScriptOnFinish", "comboScriptThreshold")
                    With SchedulesRow
                        ' The layout places these inside their frames.
                        For Each Ctl As Control In New Control() {txtScriptOnStart, cmdScriptOnStart, dtpScriptWait, lblScriptHoursMin}
                            frameStartScript.Controls.Add(Ctl)
                        Next
                        For Each Ctl As Control In New Control() {txtScriptOnFinish, cmdScriptOnFinish, comboScriptThreshold, lblScriptThreshold}
                            frameEndScript.Controls.Add(Ctl)
                        Next
                        txtScriptOnStart.Text = .ScriptOnStart
                        txtScriptOnFinish.Text = .ScriptOnFinish
                        dtpScriptWait.MaskInput = "{LOC}hh:mm"
                        ' ScriptWait seconds shown as hours and minutes, e.g. 5,400 shows 01:30.
                        dtpScriptWait.Value = Date.Today.AddSeconds(.ScriptWait)
                        ' The threshold combo is filled with the stored MaxErrorForScript
                        ' selected.
                        FillSeverityCombo(comboScriptThreshold, .MaxErrorForScript)
                    End With
                    EnableForRights(txtScriptOnStart, cmdScriptOnStart, dtpScriptWait, txtScriptOnFinish, cmdScriptOnFinish, comboScriptThreshold)
                Case PropGroupAlerts
                    ApplyLayout(GetType(FLayoutScheduleAlerts), Me, PropParentClass, "lblAlertDirections", "lblAlertThreshold", "lblAlertName", "comboAlertThreshold", _
                                "comboAlertName", "cmdAlertConfigure")
                    With comboAlertName
                        ' A blank item is added and selected first, then each AlertData name. The
                        ' name equal to AlertUserId replaces the selection, and with no match the
                        ' blank stays selected and is saved as an empty string.
                        .Items.Clear()
                        .SelectedItem = .Items.Add("", "")
                        For Each Alert As DataRow In cSyncDBAccess.Tables.AlertData.Rows
                            Dim Name As String = CStr(Alert("AlertName"))
                            Dim Item As Infragistics.Win.ValueListItem = .Items.Add(Name, Name)
                            If Name = SchedulesRow.AlertUserId Then .SelectedItem = Item
                        Next
                    End With
                    ' Filled with the stored AlertThreshold selected.
                    FillSeverityCombo(comboAlertThreshold, SchedulesRow.AlertThreshold)
                    EnableForRights(comboAlertName, comboAlertThreshold)
                Case PropGroupSecurity
                    ' The security page is drawn by the parent class.
                    PropParentClass.SecurityDisplay()
            End Select
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>The event levels a threshold combo offers; Value is selected.</summary>
    Private Sub FillSeverityCombo(ByVal Combo As UltraComboEditor, ByVal Value As Integer)
        ' Item 0 is added and selected first. A Value that matches none of the three levels leaves
        ' 0 selected, which the checks then save.
        Combo.Items.Clear()
        Combo.SelectedItem = Combo.Items.Add(0, SPI_Msg(7))
        ' The levels by the texts the logging page gives them.
        Dim Levels() As SPICommonLib.SPICommon.EventSeverity = {SPICommonLib.SPICommon.EventSeverity.miWarning, SPICommonLib.SPICommon.EventSeverity.miError, _
                                                                 SPICommonLib.SPICommon.EventSeverity.miCritcal}
        ' Message numbers paired by index with Levels, giving each level's caption.
        Dim Texts() As Integer = {854, 856, 861}
        For i As Integer = 0 To Levels.Length - 1
            ' The item's data value is the level as an integer, which the alert and script checks
            ' convert with CShort.
            Dim Item As Infragistics.Win.ValueListItem = Combo.Items.Add(CInt(Levels(i)), SPI_Msg(Texts(i)))
            If CInt(Levels(i)) = Value Then Combo.SelectedItem = Item
        Next
    End Sub

    ''' <summary>
    ''' With the Update right the controls keep the state the layout gave them; without it every
    ''' control passed is disabled.
    ''' </summary>
    Private Sub EnableForRights(ByVal ParamArray Controls() As Control)
        If (CInt(EffectiveRights) And FPSecurity.Update) <> 0 Then Exit Sub
        For Each Ctl As Control In Controls
            Ctl.Enabled = False
        Next
    End Sub

#Region "Checks of the pages without their own above"
    ''' <summary>
    ''' Each month is stored as 1 or 0; GetItemChecked also counts an Indeterminate item as on. The
    ''' check fails only on a whole-page check with the month basis on and no month chosen.
    ''' </summary>
    Private Function ValidatePropGroupMonths(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Dim OneOn As Boolean
        For i As Integer = 1 To 12
            NewSchedRec.Months(i) = CByte(If(chklistSchedMonths.GetItemChecked(i - 1), 1, 0))
            OneOn = OneOn OrElse NewSchedRec.Months(i) <> 0
        Next
        If hWnd = IntPtr.Zero AndAlso NewSchedRec.SchedByMonth AndAlso Not OneOn Then
            If Not Quiet Then cSPI.SPIMsgBox(SPI_Msg(1545), MsgBoxStyle.OkOnly)
            Return False
        End If
        Return True
    End Function

    Private Function ValidatePropGroupRepeat(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        With SchedulesRow
            ' Snapshot of the four values that move the next run. RetryCount and RetryWait are
            ' left out, so changing only them does not ask for a reschedule.
            Dim Before As String = .Repeat & "|" & .RunTime & "|" & .RepeatInterval & "|" & .RepeatUntil
            Dim Repeat As Byte = CByte(If(chkRepeat.Checked, 1, 0))
            ' Each column is written only when it differs from the control.
            If .Repeat <> Repeat Then .Repeat = Repeat
            ' Seconds since midnight from the picker, e.g. 02:30 gives 9,000.
            If .RunTime <> CDate(dtpDailyRunTime.Value).TimeOfDay.TotalSeconds Then .RunTime = CDate(dtpDailyRunTime.Value).TimeOfDay.TotalSeconds
            If .RepeatInterval <> CDate(dtpRepeatInterval.Value).TimeOfDay.TotalSeconds Then .RepeatInterval = CDate(dtpRepeatInterval.Value).TimeOfDay.TotalSeconds
            If .RepeatUntil <> CDate(dtpRepeatUntil.Value).TimeOfDay.TotalSeconds Then .RepeatUntil = CDate(dtpRepeatUntil.Value).TimeOfDay.TotalSeconds
            If .RetryCount <> CShort(nudSchedRetryCount.Value) Then .RetryCount = CShort(nudSchedRetryCount.Value)
            If .RetryWait <> CDate(dtpSchedRetryWait.Value).TimeOfDay.TotalSeconds Then .RetryWait = CDate(dtpSchedRetryWait.Value).TimeOfDay.TotalSeconds
            ' With Repeat on, an interval of 00:00 fails the whole-page check. The values read
            ' above are already in the row by then.
            If hWnd = IntPtr.Zero AndAlso .Repeat <> 0 AndAlso .RepeatInterval <= 0 Then
                If Not Quiet Then cSPI.SPIMsgBox("The repeat interval must be longer than zero. ", MsgBoxStyle.OkOnly)
                Return False
            End If
            ' Any change among the four sets the flag that makes SaveChanges call CalcNextRunDate.
            If Before <> .Repeat & "|" & .RunTime & "|" & .RepeatInterval & "|" & .RepeatUntil Then NeedReschedule = True
        End With
        Return True
    End Function

    Private Function ValidatePropGroupAlerts(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        With SchedulesRow
            ' Nothing selected stores an empty alert user; the blank item stores its empty data
            ' value.
            Dim User As String = If(comboAlertName.SelectedItem Is Nothing, "", CStr(comboAlertName.SelectedItem.DataValue))
            If .AlertUserId <> User Then .AlertUserId = User
            ' Nothing selected stores threshold 0.
            Dim Threshold As Short = CShort(If(comboAlertThreshold.SelectedItem Is Nothing, 0, comboAlertThreshold.SelectedItem.DataValue))
            If .AlertThreshold <> Threshold Then .AlertThreshold = Threshold
        End With
        Return True
    End Function

    Private Function ValidatePropGroupScripts(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        With SchedulesRow
            ' Scripts are stored trimmed, and a column is written only when it differs.
            If .ScriptOnStart <> Trim(txtScriptOnStart.Text) Then .ScriptOnStart = Trim(txtScriptOnStart.Text)
            If .ScriptOnFinish <> Trim(txtScriptOnFinish.Text) Then .ScriptOnFinish = Trim(txtScriptOnFinish.Text)
            ' Hours and minutes from the picker as seconds, e.g. 01:30 gives 5,400.
            If .ScriptWait <> CDate(dtpScriptWait.Value).TimeOfDay.TotalSeconds Then .ScriptWait = CDate(dtpScriptWait.Value).TimeOfDay.TotalSeconds
            Dim Threshold As Short = CShort(If(comboScriptThreshold.SelectedItem Is Nothing, 0, comboScriptThreshold.SelectedItem.DataValue))
            If .MaxErrorForScript <> Threshold Then .MaxErrorForScript = Threshold
        End With
        Return True
    End Function

    ''' <summary>The trace bits of Flags, the log path and the log levels, as the logging page shows them.</summary>
    Private Function ValidatePropGroupLogging(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        With SchedulesRow
            ' The seven trace bits are cleared first and then set again from the check boxes, so
            ' other Flags bits such as AnyAgent or TermTimeValid are kept. E.g. Flags &H1 with
            ' only chkTraceWrap checked gives &H101.
            Dim Flags As Integer = .Flags And Not (&H80 Or &H100 Or &H200 Or &H400 Or &H800 Or &H4000 Or &H8000I)
            If chkTraceJobs.Checked Then Flags = Flags Or &H80
            If chkTraceWrap.Checked Then Flags = Flags Or &H100
            If chkTraceSession.Checked Then Flags = Flags Or &H200
            If chkTraceControl.Checked Then Flags = Flags Or &H400
            If chkTraceSockets.Checked Then Flags = Flags Or &H800
            If chkTraceDriver.Checked Then Flags = Flags Or &H4000
            If chkFileStatistics.Checked Then Flags = Flags Or &H8000I
            ' The row's Flags is assigned only when the result differs.
            If .Flags <> Flags Then .Flags = Flags
            If .LogPath <> Trim(txtTraceOutput.Text) Then .LogPath = Trim(txtTraceOutput.Text)
            ' A level combo with nothing selected leaves that level as stored.
            If comboReportingLevel.SelectedItem IsNot Nothing AndAlso .LoggingLevel <> CShort(comboReportingLevel.SelectedItem.DataValue) Then .LoggingLevel = CShort(comboReportingLevel.SelectedItem.DataValue)
            If comboWinLogLevel.SelectedItem IsNot Nothing AndAlso .EventLogLevel <> CShort(comboWinLogLevel.SelectedItem.DataValue) Then .EventLogLevel = CShort(comboWinLogLevel.SelectedItem.DataValue)
        End With
        Return True
    End Function

    Private Function ValidatePropGroupSecurity(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        ' The security page's edits are handled by the parent class, so there is nothing to check
        ' here.
        Return True
    End Function

    ''' <summary>A week of the month counts as chosen while any of its days is.</summary>
    Private Sub ModifyWeeksFromDays()
        ' Week w covers days (w-1)*7+1 to w*7, capped at 31, so week 5 is days 29 to 31 and day 32
        ' counts for no week. Each week becomes 1 if any of its days is on, else 0; e.g. only day
        ' 30 on gives weeks 0,0,0,0,1.
        For Week As Integer = 1 To 5
            Dim Any As Byte = 0
            For Day As Integer = (Week - 1) * 7 + 1 To Math.Min(Week * 7, 31)
                If NewSchedRec.Days(Day) <> 0 Then Any = 1
            Next
            NewSchedRec.Weeks(Week) = Any
        Next
    End Sub

    ''' <summary>True when relations of the schedule share a root path and the user does not accept that.</summary>
    Private Function RelationsOverlap() As Boolean
        ' Key is the agent and the root path as SPI_BackslashAtEnd gives it, compared without
        ' regard to case. Two relations reaching the same agent path clash.
        Dim Paths As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Job As SyncDBLib.DBTables.JobDefinitionsRow In JobDefsRows
            Dim Relation As SyncDBLib.DBTables.RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(Job.RelationId)
            ' Job steps whose relation is not in RelationRoots are skipped.
            If Relation Is Nothing Then Continue For
            For Each Root As SyncDBLib.DBTables.RootPathsRow In cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & Job.RelationId)
                Dim Key As String = Root.AgentId & "|" & cSPI.SPI_BackslashAtEnd(Root.RootPath, "\")
                Dim Other As String = Nothing
                ' Only a different relation counts, so one relation with two equal roots is no
                ' clash. The first clash decides: Yes accepts and returns False, No returns True
                ' and fails the page.
                If Paths.TryGetValue(Key, Other) AndAlso Other <> Relation.RelationName Then
                    Return cSPI.SPIMsgBox(SPI_Msg(1252, Other & ", " & Relation.RelationName), MsgBoxStyle.YesNo) = MsgBoxResult.No
                End If
                ' The last relation seen for a key is kept for the next comparison.
                Paths(Key) = Relation.RelationName
            Next
        Next
        Return False
    End Function
#End Region

#Region "Job steps"
    ''' <summary>The schedule's (or monitor's) relations, checked, in job step order.</summary>
    Friend Shared Sub FillRelationsUsedList(ByVal SchedId As Integer, ByVal List As CheckedListBox)
        ' The list is cleared, then each job step's relation is added checked, in JobStep order.
        ' Steps whose relation is missing are left out.
        List.Items.Clear()
        For Each Job As SyncDBLib.DBTables.JobDefinitionsRow In cSyncDBAccess.Tables.JobDefinitions.Select("ScheduleId=" & SchedId, "JobStep")
            Dim Relation As SyncDBLib.DBTables.RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(Job.RelationId)
            ' Items.Add returns the new index, which is then checked.
            If Relation IsNot Nothing Then List.SetItemChecked(List.Items.Add(Relation), True)
        Next
    End Sub

    ''' <summary>The other relations, unchecked, by name.</summary>
    Friend Shared Sub FillRelationsList(ByVal List As CheckedListBox)
        ' Relations already in the list are skipped by Contains on the row objects, and the rest
        ' are appended unchecked in name order. List order is job step order in the contents
        ' check, so the used relations lead only when FillRelationsUsedList filled the list first.
        For Each Relation As SyncDBLib.DBTables.RelationRootsRow In cSyncDBAccess.Tables.RelationRoots.Select("", "RelationName")
            If Not List.Items.Contains(Relation) Then List.Items.Add(Relation)
        Next
    End Sub

    Private Sub EnableRelationArrows(ByVal List As CheckedListBox)
        ' Up needs a selection below the first item; down needs a selection above the last. No
        ' selection (-1) disables both.
        gcmdUp.Enabled = List.Enabled AndAlso List.SelectedIndex > 0
        gcmdDown.Enabled = List.Enabled AndAlso List.SelectedIndex >= 0 AndAlso List.SelectedIndex < List.Items.Count - 1
        ' The image index follows the enabled state of each button.
        gcmdUp.Appearance.Image = If(gcmdUp.Enabled, MSPIDesktop.ImageIndexes.ArrowUp, MSPIDesktop.ImageIndexes.ArrowUpDisabled)
        gcmdDown.Appearance.Image = If(gcmdDown.Enabled, MSPIDesktop.ImageIndexes.ArrowDown, MSPIDesktop.ImageIndexes.ArrowDownDisabled)
    End Sub

    Private Sub MoveRelation(ByVal Offset As Integer)
        ' E.g. index 2 with Offset -1 moves the item to index 1. A move that would leave the list,
        ' or no selection, does nothing.
        Dim Index As Integer = lstRelations.SelectedIndex
        Dim Other As Integer = Index + Offset
        If Index < 0 OrElse Other < 0 OrElse Other >= lstRelations.Items.Count Then Exit Sub
        Dim Item As Object = lstRelations.Items(Index)
        Dim Checked As Boolean = lstRelations.GetItemChecked(Index)
        ' Removing and inserting the item loses its check state, so it is read before and restored
        ' after. The new order changes job step order when the contents page is next checked.
        lstRelations.Items.RemoveAt(Index)
        lstRelations.Items.Insert(Other, Item)
        lstRelations.SetItemChecked(Other, Checked)
        ' Keeping the moved item selected lets repeated clicks keep moving it.
        lstRelations.SelectedIndex = Other
        EnableRelationArrows(lstRelations)
    End Sub
#End Region

#Region "Wizard"
    ''' <summary>
    ''' The wizard's pages: name, run type, contents, options, the calendar pages a repeating schedule
    ''' uses and the run date, which finishes (a run-once schedule that runs now finishes on the options).
    ''' </summary>
    Private Function WizardPages() As String()
        ' The fixed start is Name, Type, Contents and Options. E.g. a repeating schedule by day of
        ' month goes on to Frequency, Days and Run Date.
        Dim Pages As New List(Of String)(New String() {PropGroupName, PropGroupType, PropGroupContents, PropGroupOptions})
        ' A run-once schedule whose Status is "R" has no further pages, so Options is its last
        ' page.
        If SchedulesRow.SchedInterval = 0 AndAlso SchedulesRow.Status = "R" Then Return Pages.ToArray
        If SchedulesRow.SchedInterval <> 0 Then
            Pages.Add(PropGroupFrequency)
            ' The weekdays page holds both the weekday list and the week list, so either basis
            ' shows it.
            If NewSchedRec.SchedByWeekday OrElse NewSchedRec.SchedByWeek Then Pages.Add(PropGroupWeekdays)
            If NewSchedRec.SchedByDay Then Pages.Add(PropGroupDays)
            If NewSchedRec.SchedByMonth Then Pages.Add(PropGroupMonths)
        End If
        Pages.Add(PropGroupRunDate)
        Return Pages.ToArray
    End Function

    Private Sub EnableWizardButtons()
        If Not m_AsWizard Then Exit Sub
        Dim Pages() As String = WizardPages()
        ' A page not in the list gives -1, which disables Back and leaves Finish off.
        Dim Index As Integer = Array.IndexOf(Pages, PropParentClass.LastPropGroup)
        frmWizard.cmdBack.Enabled = Index > 0
        frmWizard.Finish = (Index = Pages.Length - 1)
    End Sub

    Private Sub StdPropClass_WizardNext() Implements _StdPropClass.WizardNext
        ' The current page must pass before the wizard moves. The pages are worked out after
        ' validation, so a type or frequency just chosen decides what follows.
        If Not _StdPropClass_ValidProperties(IntPtr.Zero, False) Then Exit Sub
        Dim Pages() As String = WizardPages()
        Dim Index As Integer = Array.IndexOf(Pages, PropParentClass.LastPropGroup)
        ' On the last page Next saves, and the form closes only when the save succeeds.
        If Index >= Pages.Length - 1 Then
            If StdPropClass_SaveChanges() Then pSkipEvents = True : frmWizard.Close() ' the saved rows were reloaded: no check on closing
            Exit Sub
        End If
        PropParentClass.DisplayProperties(Pages(Index + 1), Me)
        EnableWizardButtons()
    End Sub

    Private Sub StdPropClass_WizardPrior() Implements _StdPropClass.WizardPrior
        ' Going back does not validate the page being left.
        Dim Pages() As String = WizardPages()
        Dim Index As Integer = Array.IndexOf(Pages, PropParentClass.LastPropGroup)
        If Index <= 0 Then Exit Sub
        PropParentClass.DisplayProperties(Pages(Index - 1), Me)
        EnableWizardButtons()
    End Sub
#End Region

#Region "Control events"
    Private Sub StdPropClass_ControlClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlClick
        ' Clicks during setup or validation are ignored, including the change monitoring at the
        ' end.
        If pSkipEvents Then Exit Sub
        Try
            Select Case PropParentClass.LastPropGroup
                Case PropGroupContents
                    If hWnd = gcmdUp.Handle Then
                        MoveRelation(-1)
                    ElseIf hWnd = gcmdDown.Handle Then
                        MoveRelation(1)
                    Else
                        ' Any other click on the contents page, such as selecting a relation,
                        ' refreshes the arrow buttons.
                        EnableRelationArrows(lstRelations)
                    End If
                Case PropGroupOptions
                    ' The size and the end date and time can be edited while their choices are on.
                    If (CInt(EffectiveRights) And FPSecurity.Update) <> 0 Then
                        nudFilterFileSize.Enabled = (comboFilterFileSize.SelectedIndex > 0)
                        dtpTerminate.Enabled = chkTerminate.Checked
                        dtpTermTime.Enabled = chkTermTime.Checked
                        chkCancelFileCopy.Enabled = chkTermTime.Checked
                    End If
                Case PropGroupFrequency
                    ' The four bases are offered while "on selected days" (item 1) is chosen.
                    If hWnd = optsFrequency.Handle AndAlso (CInt(EffectiveRights) And FPSecurity.Update) <> 0 Then
                        For Each Basis As UltraCheckEditor In New UltraCheckEditor() {chkRunByWeekday, chkRunByWeek, chkRunByDay, chkRunByMonth}
                            Basis.Enabled = (optsFrequency.CheckedIndex = 1)
                        Next
                    End If
                Case PropGroupDays
                    If hWnd = cmdDaysSelectAll.Handle OrElse hWnd = cmdDaysInvert.Handle Then
                        For i As Integer = 0 To chklistSchedDaysOfMth.Items.Count - 1
                            ' Select all checks every day. Invert flips each day, and since
                            ' GetItemChecked counts an Indeterminate day as on, invert unchecks
                            ' it.
                            chklistSchedDaysOfMth.SetItemChecked(i, hWnd = cmdDaysSelectAll.Handle OrElse Not chklistSchedDaysOfMth.GetItemChecked(i))
                        Next
                    End If
                Case PropGroupMonths
                    If hWnd = cmdMonthsSelectAll.Handle OrElse hWnd = cmdMonthsInvert.Handle Then
                        For i As Integer = 0 To chklistSchedMonths.Items.Count - 1
                            chklistSchedMonths.SetItemChecked(i, hWnd = cmdMonthsSelectAll.Handle OrElse Not chklistSchedMonths.GetItemChecked(i))
                        Next
                    End If
                Case PropGroupAlerts
                    ' The button opens alert configuration on the desktop.
                    If hWnd = cmdAlertConfigure.Handle Then fDesktop.ConfigureAlerts()
                Case PropGroupScripts
                    If hWnd = cmdScriptOnStart.Handle OrElse hWnd = cmdScriptOnFinish.Handle Then
                        ' Using disposes the dialog. Cancel leaves the script text unchanged.
                        Using Dialog As New OpenFileDialog
                            If Dialog.ShowDialog() = DialogResult.OK Then
                                If hWnd = cmdScriptOnStart.Handle Then txtScriptOnStart.Text = Dialog.FileName Else txtScriptOnFinish.Text = Dialog.FileName
                            End If
                        End Using
                    End If
            End Select
            ' Every handled click refreshes the wizard's Back and Finish buttons and then goes to
            ' change monitoring.
            If m_AsWizard Then EnableWizardButtons()
            StdPropClass_MonitorFormChange(hWnd)
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub StdPropClass_ControlChange(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlChange
        ' Changes made while events are suppressed do not mark the page changed.
        If Not pSkipEvents Then StdPropClass_MonitorFormChange(hWnd)
    End Sub

    ''' <summary>A control of the page changed: the desktop's Apply and Cancel come on.</summary>
    Private Sub StdPropClass_MonitorFormChange(ByVal hWnd As IntPtr, Optional ByVal FromClose As Boolean = False) Implements _StdPropClass.MonitorFormChange
        ' Reports the change through MonitorPageChange with this row and control handle.
        MonitorPageChange(Me, PropParentClass, SchedulesRow, hWnd, FromClose)
    End Sub

    Private Sub StdPropClass_ControlDoubleClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlDoubleClick
    End Sub

    Private Sub StdPropClass_ControlItemChecked(ByVal hWnd As IntPtr, ByVal eventArgs As ItemCheckedEventArgs) Implements _StdPropClass.ControlItemChecked
        If Not pSkipEvents Then StdPropClass_MonitorFormChange(hWnd)
    End Sub

    Private Sub StdPropClass_ControlItemClick(ByVal hWnd As IntPtr, ByVal Item As ListViewItem) Implements _StdPropClass.ControlItemClick
    End Sub

    Private Sub StdPropClass_ControlKeyPress(ByVal hWnd As IntPtr, ByRef KeyAscii As Char) Implements _StdPropClass.ControlKeyPress
    End Sub

    Private Sub StdPropClass_ColumnClick(ByVal hWnd As IntPtr, ByVal ColumnHeader As ColumnHeader) Implements _StdPropClass.ColumnClick
    End Sub

    Private Sub StdPropClass_FormClosed() Implements _StdPropClass.FormClosed
        ' Closing the desktop form clears the changed state; a wizard has none to clear.
        If Not m_AsWizard AndAlso PropParentClass IsNot Nothing Then PropParentClass.FormChanged = False
    End Sub

    Private Sub StdPropClass_Refresh() Implements _StdPropClass.Refresh
        ' Only an open desktop page refreshes, and a row that has gone from the table leaves the
        ' page as it is.
        If m_AsWizard OrElse PropParentClass Is Nothing Then Exit Sub
        If cSyncDBAccess.Tables.Schedules.FindByScheduleId(m_ScheduleId) Is Nothing Then Exit Sub
        ' Reloading rebuilds both NewSchedRec and OrigSchedRec from the row, so calendar edits
        ' that were not saved are replaced before the page is redrawn.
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
        ' No command is handled; every call returns Nothing.
        Return Nothing
    End Function

    Private Sub StdPropClass_Dispose(ByVal FromFinalize As Boolean) Implements _StdPropClass.Dispose
        ' Only the row references are dropped; the rows stay in their tables.
        SchedulesRow = Nothing
        JobDefsRows = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' IDisposable goes through the same routine as the interface's Dispose, passing False.
        StdPropClass_Dispose(False)
    End Sub
#End Region
End Class
