' Builds and fills three pages of a schedule's property editor: how often the schedule runs, when
' it next runs and whether it is on hold, and how its runs are logged and traced. Each Display
' method follows the same path. It loads localized layout and tooltip text for its controls from a
' layout type's resources, brackets the setup with BeginInit/EndInit, and passes the resource set
' to PropParentClass.ActivateToolTips. It then picks a help topic, makes the controls visible and
' loads their values from NewSchedRec or SchedulesRow. In wizard mode the frequency and run-date
' pages also set the wizard frame's caption, the Next and Finish state, and the focus control. An
' exception inside a method goes to MSPIDesktop.AssertDebugNotify and ends that method's remaining
' setup.
Option Strict Off
Option Explicit On

Imports SyncCommonLib.SyncCommon
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.ServiceProcess
Imports InWin = Infragistics.Win
Imports System.Transactions
Imports SyncDBLib.DBTables
Imports InUltraGrid = Infragistics.Win.UltraWinGrid
Imports UltraWinToolbarsManager = Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
Imports SyncCommonLib
Imports SyncOptionsLib
Imports SPICommonLib

Partial Friend Class SyncSchedule
	Implements _StdPropClass, IDisposable
	
    ''' <summary>
    ''' Shared by all three pages: each one passes its resource set to ActivateToolTips here, and in
    ''' wizard mode the first two pages also store the control that should take focus here.
    ''' </summary>
    Private PropParentClass As SyncProperties
    ''' <summary>
    ''' Chooses the wizard branch in the frequency and run-date pages: the wizard help topic, the
    ''' wizard frame caption, the Next and Finish state, and the focus control.
    ''' </summary>
    Private m_AsWizard As Boolean
    ''' <summary>
    ''' Source row for the run-date and logging pages: NextExecution, Status, Flags, LogPath,
    ''' LoggingLevel and EventLogLevel are all read from it.
    ''' </summary>
    Private SchedulesRow As SyncDBLib.DBTables.SchedulesRow
    ''' <summary>
    ''' Source of the four SchedBy flags shown on the frequency page; the option set's starting
    ''' choice is derived from them.
    ''' </summary>
    Private NewSchedRec As TSchedList
#Region "UI Controls"
	''' <summary>
	''' One tooltip provider serves every page; each control's text comes from the resource string
	''' named after the control plus ".ToolTip".
	''' </summary>
	Private ToolTip As System.Windows.Forms.ToolTip
	Private lblWhenToRun As System.Windows.Forms.Label
	Private optsFrequency As InWin.UltraWinEditors.UltraOptionSet
	Private chkRunByWeekday As InWin.UltraWinEditors.UltraCheckEditor
	Private chkRunByWeek As InWin.UltraWinEditors.UltraCheckEditor
	Private chkRunByDay As InWin.UltraWinEditors.UltraCheckEditor
	Private chkRunByMonth As InWin.UltraWinEditors.UltraCheckEditor
	Private lblRunDateWizard As System.Windows.Forms.Label
	Private dtpRunDate As InWin.UltraWinEditors.UltraDateTimeEditor
	Private dtpRunTime As InWin.UltraWinEditors.UltraDateTimeEditor
	Private chkHold As InWin.UltraWinEditors.UltraCheckEditor
	Private lblReportingLevel As System.Windows.Forms.Label
    Private comboReportingLevel As InWin.UltraWinEditors.UltraComboEditor
	Private chkFileStatistics As InWin.UltraWinEditors.UltraCheckEditor
	Private lblWinLogLevel As System.Windows.Forms.Label
    Private comboWinLogLevel As InWin.UltraWinEditors.UltraComboEditor
	Private frameTrace As System.Windows.Forms.GroupBox
	Private chkTraceJobs As InWin.UltraWinEditors.UltraCheckEditor
	Private chkTraceSession As InWin.UltraWinEditors.UltraCheckEditor
	Private chkTraceControl As InWin.UltraWinEditors.UltraCheckEditor
	Private chkTraceSockets As InWin.UltraWinEditors.UltraCheckEditor
	Private chkTraceWrap As InWin.UltraWinEditors.UltraCheckEditor
	Private chkTraceDriver As InWin.UltraWinEditors.UltraCheckEditor
	Private lblTechSupport As System.Windows.Forms.Label
	Private lblTraceOutput As System.Windows.Forms.Label
    Private txtTraceOutput As InWin.UltraWinEditors.UltraTextEditor
#End Region
	
	''' <summary>
	''' Sets up the frequency page: an option set with two choices, plus four run-by check boxes
	''' that are enabled only when the second choice is selected.
	''' </summary>
	Private Sub DisplayPropGroupFrequency()
		Try
			
			' Binding the manager to FLayoutScheduleFrequency makes ApplyResources look up each
			' control's layout by the key passed in, so the keys must match names in that type's
			' resources.
			Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleFrequency))
			' These are positions in optsFrequency.Items, not data values. They match the
			' DataValues 0 and 1 only because the items are added in that order below.
			Const none As Short = 0
			Dim all As Short = 1
			
			
			'*******************************************************************************
			'This property group contains the following fields:
			'chkRunByWeekday, chkRunByWeek, chkRunByDay, chkRunByMonth, and optsFrequency.  These Fields
			'are used by the scheduler session to collect data from the user.
			'*******************************************************************************
            Dim appearanceRunBy As New Infragistics.Win.Appearance()
            Dim ValueListItem1 As New Infragistics.Win.ValueListItem()
            Dim ValueListItem2 As New Infragistics.Win.ValueListItem()
            ' Defers the option set's initialization until EndInit, after its items and properties
            ' are all assigned.
            CType(optsFrequency, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'lblWhenToRun
            '
            lblWhenToRun.AccessibleDescription = Nothing
            lblWhenToRun.AccessibleName = Nothing
            resources.ApplyResources(lblWhenToRun, "lblWhenToRun")
            lblWhenToRun.BackColor = System.Drawing.Color.Transparent
            lblWhenToRun.Cursor = System.Windows.Forms.Cursors.Default
            lblWhenToRun.Font = Nothing 'This prevents it from resetting the font
            lblWhenToRun.ForeColor = System.Drawing.SystemColors.ControlText
            lblWhenToRun.Name = "lblWhenToRun"
            ToolTip.SetToolTip(lblWhenToRun, resources.GetString("lblWhenToRun.ToolTip"))
            '
            'chkRunByWeekday
            '
            chkRunByWeekday.AccessibleDescription = Nothing
            chkRunByWeekday.AccessibleName = Nothing
            resources.ApplyResources(chkRunByWeekday, "chkRunByWeekday")
            chkRunByWeekday.BackColor = System.Drawing.Color.Transparent
            chkRunByWeekday.BackgroundImage = Nothing
            chkRunByWeekday.Font = Nothing 'This prevents it from resetting the font
            chkRunByWeekday.Name = "chkRunByWeekday"
            ToolTip.SetToolTip(chkRunByWeekday, resources.GetString("chkRunByWeekday.ToolTip"))
            chkRunByWeekday.UseMnemonics = True
            '
            'chkRunByWeek
            '
            chkRunByWeek.AccessibleDescription = Nothing
            chkRunByWeek.AccessibleName = Nothing
            resources.ApplyResources(chkRunByWeek, "chkRunByWeek")
            chkRunByWeek.BackColor = System.Drawing.Color.Transparent
            chkRunByWeek.BackgroundImage = Nothing
            chkRunByWeek.Font = Nothing 'This prevents it from resetting the font
            chkRunByWeek.Name = "chkRunByWeek"
            ToolTip.SetToolTip(chkRunByWeek, resources.GetString("chkRunByWeek.ToolTip"))
            chkRunByWeek.UseMnemonics = True
            '
            'chkRunByDay
            '
            chkRunByDay.AccessibleDescription = Nothing
            chkRunByDay.AccessibleName = Nothing
            resources.ApplyResources(chkRunByDay, "chkRunByDay")
            chkRunByDay.BackColor = System.Drawing.Color.Transparent
            chkRunByDay.BackgroundImage = Nothing
            chkRunByDay.Font = Nothing 'This prevents it from resetting the font
            chkRunByDay.Name = "chkRunByDay"
            ToolTip.SetToolTip(chkRunByDay, resources.GetString("chkRunByDay.ToolTip"))
            chkRunByDay.UseMnemonics = True
            '
            'chkRunByMonth
            '
            chkRunByMonth.AccessibleDescription = Nothing
            chkRunByMonth.AccessibleName = Nothing
            resources.ApplyResources(chkRunByMonth, "chkRunByMonth")
            chkRunByMonth.BackColor = System.Drawing.Color.Transparent
            chkRunByMonth.BackgroundImage = Nothing
            chkRunByMonth.Font = Nothing 'This prevents it from resetting the font
            chkRunByMonth.Name = "chkRunByMonth"
            ToolTip.SetToolTip(chkRunByMonth, resources.GetString("chkRunByMonth.ToolTip"))
            chkRunByMonth.UseMnemonics = True
            '
            'optsFrequency
            '
            optsFrequency.AccessibleDescription = Nothing
            optsFrequency.AccessibleName = Nothing
            resources.ApplyResources(optsFrequency, "optsFrequency")
            optsFrequency.BackColor = System.Drawing.Color.Transparent
            optsFrequency.BackgroundImage = Nothing
            optsFrequency.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
            optsFrequency.Font = Nothing 'This prevents it from resetting the font
            ' Item order matters: ValueListItem1 goes in first, so it sits at index 0 (none) and
            ' ValueListItem2 at index 1 (all). CheckedIndex below relies on those positions.
            ValueListItem1.DataValue = CType(0, Short)
            resources.ApplyResources(ValueListItem1, "ValueListItem1")
            ValueListItem2.DataValue = CType(1, Short)
            resources.ApplyResources(ValueListItem2, "ValueListItem2")
            optsFrequency.Items.Add(ValueListItem1)
            optsFrequency.Items.Add(ValueListItem2)
            optsFrequency.ItemSpacingVertical = 8
            optsFrequency.MaxColumnWidth = 2000
            optsFrequency.Name = "optsFrequency"
            optsFrequency.TextIndentation = 4
            ToolTip.SetToolTip(optsFrequency, resources.GetString("optsFrequency.ToolTip"))
            optsFrequency.UseMnemonics = True
            CType(optsFrequency, System.ComponentModel.ISupportInitialize).EndInit()
            ' Runs only after every control on this page has its tooltip, using the same resource
            ' set.
            PropParentClass.ActivateToolTips(resources)

            'Help
            If m_AsWizard = True Then
                MSPIDesktop.HelpWizTopicId = "36"
            Else
                MSPIDesktop.HelpTopicId = "26"
            End If

            'Display fields
            lblWhenToRun.Visible = True
            chkRunByWeekday.Visible = True
            chkRunByWeek.Visible = True
            chkRunByDay.Visible = True
            chkRunByMonth.Visible = True
            optsFrequency.Visible = True

            'Set extended properties
            If NewSchedRec.SchedByDay OrElse NewSchedRec.SchedByMonth OrElse NewSchedRec.SchedByWeek OrElse NewSchedRec.SchedByWeekday Then
                optsFrequency.CheckedIndex = all
            Else
                optsFrequency.CheckedIndex = none
            End If
            chkRunByWeekday.Checked = NewSchedRec.SchedByWeekday
            chkRunByWeek.Checked = NewSchedRec.SchedByWeek
            chkRunByDay.Checked = NewSchedRec.SchedByDay
            chkRunByMonth.Checked = NewSchedRec.SchedByMonth

            'Set enabled property
            chkRunByWeekday.Enabled = (optsFrequency.CheckedIndex = all) 'this is the lowest time slice
            chkRunByWeek.Enabled = chkRunByWeekday.Enabled
            chkRunByDay.Enabled = chkRunByWeekday.Enabled
            chkRunByMonth.Enabled = chkRunByWeekday.Enabled

            'Define the property group for the wizard
            If m_AsWizard = True Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPIMsgManager.SPI_Msg(2944)
                    .cmdNext.Enabled = True
                    .Finish = False
                End With
                EnableWizardButtons()

                'Set focus
                PropParentClass.FocusControl = optsFrequency
            End If

            ' This comes last so it overrides the Enabled values set above. Masking
            ' EffectiveRights with the Update flag gives zero when that right is missing, and then
            ' all five controls are disabled whatever the option set holds.
            If ((EffectiveRights And FPSecurity.Update) = 0) Then
                optsFrequency.Enabled = False
                chkRunByWeekday.Enabled = False
                chkRunByWeek.Enabled = False
                chkRunByDay.Enabled = False
                chkRunByMonth.Enabled = False
            End If
		Catch ex As Exception
			MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
	End Sub
	
	
	''' <summary>
	''' Sets up the run-date page: a date editor, a time editor and a hold check box, all filled
	''' from SchedulesRow.
	''' </summary>
	Private Sub DisplayPropGroupRunDate()
		Try
			
			' Loads layout and tooltip text for this page from FLayoutScheduleRunDate's resources.
			Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleRunDate))
			'*******************************************************************************
			'This property group contains the following fields:
			'dtpRunTime and dtpRunDate.  These fields define the date and time that the
			'schedule (job) is configured to run.
			'*******************************************************************************
            CType(dtpRunTime, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(dtpRunDate, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'lblRunDateWizard
            '
            lblRunDateWizard.AccessibleDescription = Nothing
            resources.ApplyResources(lblRunDateWizard, "lblRunDateWizard")
            lblRunDateWizard.BackColor = System.Drawing.Color.Transparent
            lblRunDateWizard.Cursor = System.Windows.Forms.Cursors.Default
            lblRunDateWizard.Font = Nothing 'This prevents it from resetting the font
            lblRunDateWizard.ForeColor = System.Drawing.SystemColors.ControlText
            lblRunDateWizard.Name = "lblRunDateWizard"
            ToolTip.SetToolTip(lblRunDateWizard, resources.GetString("lblRunDateWizard.ToolTip"))
            '
            'chkHold
            '
            chkHold.AccessibleDescription = Nothing
            chkHold.AccessibleName = Nothing
            resources.ApplyResources(chkHold, "chkHold")
            chkHold.BackColor = System.Drawing.Color.Transparent
            chkHold.BackgroundImage = Nothing
            chkHold.Font = Nothing 'This prevents it from resetting the font
            chkHold.Name = "chkHold"
            ToolTip.SetToolTip(chkHold, resources.GetString("chkHold.ToolTip"))
            chkHold.UseMnemonics = True
            '
            'dtpRunTime
            '
            dtpRunTime.AccessibleDescription = Nothing
            resources.ApplyResources(dtpRunTime, "dtpRunTime")
            dtpRunTime.BackgroundImage = Nothing
            ' The time editor has no drop-down; values change through typing or spin buttons, and
            ' SpinWrap lets spinning past one end of the range continue from the other end.
            dtpRunTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
            dtpRunTime.Font = Nothing 'This prevents it from resetting the font
            ' Mask for hours, minutes, seconds and the AM/PM designator; the {LOC} prefix lets the
            ' editor localize the mask.
            dtpRunTime.MaskInput = "{LOC}hh:mm:ss tt"
            dtpRunTime.Name = "dtpRunTime"
            dtpRunTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
            dtpRunTime.SpinWrap = True
            ToolTip.SetToolTip(dtpRunTime, resources.GetString("dtpRunTime.ToolTip"))
            '
            'dtpRunDate
            '
            dtpRunDate.AccessibleDescription = Nothing
            resources.ApplyResources(dtpRunDate, "dtpRunDate")
            dtpRunDate.BackgroundImage = Nothing
            dtpRunDate.Font = Nothing 'This prevents it from resetting the font
            dtpRunDate.Name = "dtpRunDate"
            dtpRunDate.SpinWrap = True
            ToolTip.SetToolTip(dtpRunDate, resources.GetString("dtpRunDate.ToolTip"))
            CType(dtpRunTime, System.ComponentModel.ISupportInitialize).EndInit()
            CType(dtpRunDate, System.ComponentModel.ISupportInitialize).EndInit()
            PropParentClass.ActivateToolTips(resources)

            'Help
            MSPIDesktop.HelpWizTopicId = "39"

            'Display controls
            lblRunDateWizard.Visible = True 'Text regarding when the job will start
            chkHold.Visible = True
            dtpRunTime.Visible = True
            dtpRunDate.Visible = True


            Dim SchedulesRowLocal As SyncDBLib.DBTables.SchedulesRow = SchedulesRow

            'Find run date
            If NeedReschedule OrElse (SchedulesRowLocal.NextExecution < Now) Then
                CalcNextRunDate(False)
            End If

            ' The run time is split across two editors. The date editor gets only the date part,
            ' at midnight, while the time editor gets the full value and shows only its time
            ' through the mask. For example, 14:30 on a given day shows as that day and as
            ' 02:30:00 PM.
            dtpRunDate.Value = SchedulesRowLocal.NextExecution.Date
            dtpRunTime.Value = SchedulesRowLocal.NextExecution

            'Set extended properties
            chkHold.Checked = (SchedulesRowLocal.Status = "H") 'hold indicator
            chkHold.Enabled = SchedulesRowLocal.Status <> "B"

            'Define the property group for the wizard
            If m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPIMsgManager.SPI_Msg(4093)
                    .cmdNext.Enabled = True
                    .Finish = True
                End With
                EnableWizardButtons()

                'Set focus
                PropParentClass.FocusControl = dtpRunDate
            End If
		Catch ex As Exception
			MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
	End Sub
	
    ''' <summary>
    ''' Sets up the logging page: two level combos, a file-statistics check box, and a trace frame
    ''' holding trace check boxes and an output path box.
    ''' </summary>
    Private Sub DisplayPropGroupLogging()
        Try

            ' Loads layout and tooltip text for this page from FLayoutLogging's resources.
            Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutLogging))
            '*******************************************************************************
            'This property group contains the following fields:
            'comboReportingLevel, comboWinLogLevel, chkFileStatistics and the trace options
            'in frameTrace.  These fields define how logging is configured.
            '*******************************************************************************
            Dim item As Infragistics.Win.ValueListItem
            ' Initialization of the text box and both combos is deferred, and the frame's layout
            ' is suspended, until the matching EndInit and ResumeLayout calls after all controls
            ' are configured.
            CType(Me.txtTraceOutput, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.frameTrace.SuspendLayout()
            CType(Me.comboWinLogLevel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboReportingLevel, System.ComponentModel.ISupportInitialize).BeginInit()
            'txtTraceOutput
            '
            resources.ApplyResources(Me.txtTraceOutput, "txtTraceOutput")
            Me.txtTraceOutput.Name = "txtTraceOutput"
            Me.ToolTip.SetToolTip(Me.txtTraceOutput, resources.GetString("txtTraceOutput.ToolTip"))
            '
            'chkTraceWrap
            '
            resources.ApplyResources(Me.chkTraceWrap, "chkTraceWrap")
            Me.chkTraceWrap.BackColor = System.Drawing.Color.Transparent
            Me.chkTraceWrap.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkTraceWrap.Name = "chkTraceWrap"
            Me.ToolTip.SetToolTip(Me.chkTraceWrap, resources.GetString("chkTraceWrap.ToolTip"))
            '
            'frameTrace
            '
            resources.ApplyResources(Me.frameTrace, "frameTrace")
            Me.frameTrace.BackColor = System.Drawing.Color.Transparent
            ' Adding these controls makes frameTrace their parent. The trace output box and its
            ' labels go in alongside the check boxes, so the frame's Enabled and Visible state
            ' reaches all of them.
            Me.frameTrace.Controls.Add(Me.chkTraceDriver)
            Me.frameTrace.Controls.Add(Me.chkTraceControl)
            Me.frameTrace.Controls.Add(Me.chkTraceSockets)
            Me.frameTrace.Controls.Add(Me.chkTraceSession)
            Me.frameTrace.Controls.Add(Me.txtTraceOutput)
            Me.frameTrace.Controls.Add(Me.lblTraceOutput)
            Me.frameTrace.Controls.Add(Me.chkTraceJobs)
            Me.frameTrace.Controls.Add(Me.chkTraceWrap)
            Me.frameTrace.Controls.Add(Me.lblTechSupport)
            Me.frameTrace.ForeColor = System.Drawing.SystemColors.ControlText
            Me.frameTrace.Name = "frameTrace"
            Me.frameTrace.TabStop = False
            '
            'chkTraceDriver
            '
            resources.ApplyResources(Me.chkTraceDriver, "chkTraceDriver")
            Me.chkTraceDriver.BackColor = System.Drawing.Color.Transparent
            Me.chkTraceDriver.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkTraceDriver.Name = "chkTraceDriver"
            '
            'chkTraceControl
            '
            resources.ApplyResources(Me.chkTraceControl, "chkTraceControl")
            Me.chkTraceControl.BackColor = System.Drawing.Color.Transparent
            Me.chkTraceControl.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkTraceControl.Name = "chkTraceControl"
            '
            'chkTraceSockets
            '
            resources.ApplyResources(Me.chkTraceSockets, "chkTraceSockets")
            Me.chkTraceSockets.BackColor = System.Drawing.Color.Transparent
            Me.chkTraceSockets.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkTraceSockets.Name = "chkTraceSockets"
            '
            'chkTraceSession
            '
            Me.chkTraceSession.BackColor = System.Drawing.Color.Transparent
            Me.chkTraceSession.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(Me.chkTraceSession, "chkTraceSession")
            Me.chkTraceSession.Name = "chkTraceSession"
            '
            'lblTraceOutput
            '
            resources.ApplyResources(Me.lblTraceOutput, "lblTraceOutput")
            Me.lblTraceOutput.Name = "lblTraceOutput"
            '
            'chkTraceJobs
            '
            Me.chkTraceJobs.BackColor = System.Drawing.Color.Transparent
            Me.chkTraceJobs.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(Me.chkTraceJobs, "chkTraceJobs")
            Me.chkTraceJobs.Name = "chkTraceJobs"
            '
            'lblTechSupport
            '
            resources.ApplyResources(Me.lblTechSupport, "lblTechSupport")
            Me.lblTechSupport.BackColor = System.Drawing.Color.Transparent
            Me.lblTechSupport.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblTechSupport.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblTechSupport.Name = "lblTechSupport"
            '
            'lblWinLogLevel
            '
            resources.ApplyResources(Me.lblWinLogLevel, "lblWinLogLevel")
            Me.lblWinLogLevel.BackColor = System.Drawing.Color.Transparent
            Me.lblWinLogLevel.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblWinLogLevel.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblWinLogLevel.Name = "lblWinLogLevel"
            '
            'lblReportingLevel
            '
            resources.ApplyResources(Me.lblReportingLevel, "lblReportingLevel")
            Me.lblReportingLevel.BackColor = System.Drawing.Color.Transparent
            Me.lblReportingLevel.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblReportingLevel.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblReportingLevel.Name = "lblReportingLevel"
            '
            'comboWinLogLevel
            '
            resources.ApplyResources(Me.comboWinLogLevel, "comboWinLogLevel")
            Me.comboWinLogLevel.DropDownListWidth = -1
            ' DropDownList style limits each combo to the items added below; free text cannot be
            ' typed in.
            Me.comboWinLogLevel.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboWinLogLevel.Name = "comboWinLogLevel"
            '
            'comboReportingLevel
            '
            resources.ApplyResources(Me.comboReportingLevel, "comboReportingLevel")
            Me.comboReportingLevel.DropDownListWidth = -1
            Me.comboReportingLevel.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboReportingLevel.Name = "comboReportingLevel"
            '
            'chkFileStatistics
            '
            resources.ApplyResources(Me.chkFileStatistics, "chkFileStatistics")
            Me.chkFileStatistics.BackColor = System.Drawing.Color.Transparent
            Me.chkFileStatistics.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkFileStatistics.Name = "chkFileStatistics"
            Me.ToolTip.SetToolTip(Me.chkFileStatistics, resources.GetString("chkFileStatistics.ToolTip"))
            CType(Me.txtTraceOutput, System.ComponentModel.ISupportInitialize).EndInit()
            ' Layout is resumed without an immediate pass, then performed once after all child
            ' controls are in place.
            Me.frameTrace.ResumeLayout(False)
            Me.frameTrace.PerformLayout()
            CType(Me.comboWinLogLevel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboReportingLevel, System.ComponentModel.ISupportInitialize).EndInit()
            PropParentClass.ActivateToolTips(resources)

            'Help
            MSPIDesktop.HelpTopicId = "28"

            'Display controls
            txtTraceOutput.Visible = True
            chkTraceWrap.Visible = True
            frameTrace.Visible = True
            chkTraceDriver.Visible = True
            chkTraceControl.Visible = True
            chkTraceSockets.Visible = True
            chkTraceSession.Visible = True
            lblTraceOutput.Visible = True
            chkTraceJobs.Visible = True
            lblTechSupport.Visible = True
            lblWinLogLevel.Visible = True
            lblReportingLevel.Visible = True
            comboWinLogLevel.Visible = True
            comboReportingLevel.Visible = True
            chkFileStatistics.Visible = True

            'Set extended
            With SchedulesRow
                ' Each trace option is one bit of Flags: &H80 jobs, &H100 wrap, &H200 session,
                ' &H400 control, &H800 sockets, &H4000 driver, and &H8000 file statistics. For
                ' example, Flags = &H280 checks only the jobs and session boxes.
                chkTraceJobs.Checked = ((.Flags And &H80) <> 0)
                chkTraceSession.Checked = ((.Flags And &H200) <> 0)
                chkTraceControl.Checked = ((.Flags And &H400) <> 0)
                chkTraceSockets.Checked = ((.Flags And &H800) <> 0)
                chkTraceWrap.Checked = ((.Flags And &H100) <> 0)
                chkTraceDriver.Checked = ((.Flags And &H4000) <> 0)
                chkFileStatistics.Checked = ((.Flags And &H8000I) <> 0)
                ' The trace output path is shown as stored in the row.
                txtTraceOutput.Text = .LogPath
            End With

            With comboReportingLevel
                ' Items are rebuilt on each display so repeated visits do not add duplicates. Each
                ' Add pairs a data value with message text, and an item is selected when
                ' LoggingLevel equals its value. If no value matches, these lines select nothing.
                .Items.Clear()
                item = .Items.Add(0, SPIMsgManager.SPI_Msg(271))
                If SchedulesRow.LoggingLevel = 0 Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miBasic, SPIMsgManager.SPI_Msg(852))
                If SchedulesRow.LoggingLevel = SPICommon.EventSeverity.miBasic Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miNotice, SPIMsgManager.SPI_Msg(853))
                If SchedulesRow.LoggingLevel = SPICommon.EventSeverity.miNotice Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miWarning, SPIMsgManager.SPI_Msg(854))
                If SchedulesRow.LoggingLevel = SPICommon.EventSeverity.miWarning Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miError, SPIMsgManager.SPI_Msg(856))
                If SchedulesRow.LoggingLevel = SPICommon.EventSeverity.miError Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miCritcal, SPIMsgManager.SPI_Msg(861))
                If SchedulesRow.LoggingLevel = SPICommon.EventSeverity.miCritcal Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miCatastrophic, SPIMsgManager.SPI_Msg(862))
                If SchedulesRow.LoggingLevel = SPICommon.EventSeverity.miCatastrophic Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miDebug, SPIMsgManager.SPI_Msg(870))
                If SchedulesRow.LoggingLevel = SPICommon.EventSeverity.miDebug Then .SelectedItem = item
                ' The tooltip takes the combo's text as it stands after selection, so it shows the
                ' chosen level's caption.
                ToolTip.SetToolTip(comboReportingLevel, .Text)
            End With

            With comboWinLogLevel
                ' This list stops at miCritcal, while the reporting list also offers
                ' miCatastrophic and miDebug. It adds an item with value 100, which is selected
                ' for any EventLogLevel above miBasic.
                .Items.Clear()
                item = .Items.Add(0, SPIMsgManager.SPI_Msg(271))
                If SchedulesRow.EventLogLevel = 0 Then .SelectedItem = item
                item = .Items.Add(100, SPIMsgManager.SPI_Msg(872))
                ' The checks run in item order and the last match wins. A level above miBasic
                ' first selects the 100 item, but if it also equals one of the enum values checked
                ' later, that later item is reselected.
                If SchedulesRow.EventLogLevel > SPICommon.EventSeverity.miBasic Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miBasic, SPIMsgManager.SPI_Msg(852))
                If SchedulesRow.EventLogLevel = SPICommon.EventSeverity.miBasic Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miNotice, SPIMsgManager.SPI_Msg(853))
                If SchedulesRow.EventLogLevel = SPICommon.EventSeverity.miNotice Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miWarning, SPIMsgManager.SPI_Msg(854))
                If SchedulesRow.EventLogLevel = SPICommon.EventSeverity.miWarning Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miError, SPIMsgManager.SPI_Msg(856))
                If SchedulesRow.EventLogLevel = SPICommon.EventSeverity.miError Then .SelectedItem = item
                item = .Items.Add(SPICommon.EventSeverity.miCritcal, SPIMsgManager.SPI_Msg(861))
                If SchedulesRow.EventLogLevel = SPICommon.EventSeverity.miCritcal Then .SelectedItem = item
                ' Set after selection so the tooltip shows the selected caption.
                ToolTip.SetToolTip(comboWinLogLevel, .Text)
            End With

            ' This must stay after the combos are filled. Disabling frameTrace disables the trace
            ' controls in it; the statistics box lies outside the frame.
            If ((EffectiveRights And FPSecurity.Update) = 0) Then
                comboReportingLevel.Enabled = False
                comboWinLogLevel.Enabled = False
                frameTrace.Enabled = False
                chkFileStatistics.Enabled = False
            End If
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
