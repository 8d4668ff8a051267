' Builds the four property pages for a schedule onto controls the class already holds: general,
' run type, options and relation contents. Each page method reads layout, text and tooltips from
' the resources of a matching layout form type and wraps the Infragistics controls' setup in
' BeginInit/EndInit. It then makes the controls visible and fills them from the shared
' SchedulesRow. In wizard mode (m_AsWizard) the type, options and contents pages also set the
' wizard frame caption, its buttons and the control to focus. The general, options and contents
' pages finish by disabling their editing controls when EffectiveRights lacks the Update bit, and
' every page reports exceptions through MSPIDesktop.AssertDebugNotify instead of letting them
' escape.
#Region "Imports"
Imports Microsoft.VisualBasic.Compatibility
Imports Infragistics.Win.UltraWinTree
Imports System.io
Imports SyncCommonLib
Imports SyncUtilLib
Imports SyncDBLib
Imports Infragistics.Win
Imports System.Text
Imports ObteLix

#End Region 'Imports
Partial Friend Class SyncSchedule
    Implements _StdPropClass, IDisposable

#Region "Display property pages"
#Region "Property pages defined"

    ''' <summary>
    ''' Lays out and fills the general page: description, next run date and time, run-once and hold.
    ''' The values come from SchedulesRow, after a reschedule if one is pending.
    ''' </summary>
    Private Sub DisplayPropGroupGeneral()
        Try


            ' Resources are looked up under the layout form type, keyed by each control's name, so
            ' ApplyResources and the "<name>.ToolTip" strings must match names that exist in that
            ' form's resources.
            Dim frmLayoutScheduleGeneral As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleGeneral))
            ' Property assignments made between BeginInit and EndInit on these Infragistics
            ' editors are applied as one initialization; each BeginInit here is paired with an
            ' EndInit after the last editor is configured.
            CType(Me.pickNextRunTime, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.pickNextRunDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'lblGenNextRunDate
            '
            Me.lblGenNextRunDate.AccessibleDescription = Nothing
            Me.lblGenNextRunDate.AccessibleName = Nothing
            frmLayoutScheduleGeneral.ApplyResources(Me.lblGenNextRunDate, "lblGenNextRunDate")
            Me.lblGenNextRunDate.BackColor = System.Drawing.Color.Transparent
            Me.lblGenNextRunDate.Cursor = System.Windows.Forms.Cursors.Default
            ' A Nothing font makes the label use the ambient font of its parent instead of a fixed
            ' one.
            Me.lblGenNextRunDate.Font = Nothing
            Me.lblGenNextRunDate.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblGenNextRunDate.Name = "lblGenNextRunDate"
            ToolTip.SetToolTip(Me.lblGenNextRunDate, frmLayoutScheduleGeneral.GetString("lblGenNextRunDate.ToolTip"))
            '
            'lblGenDescription
            '
            Me.lblGenDescription.AccessibleDescription = Nothing
            Me.lblGenDescription.AccessibleName = Nothing
            frmLayoutScheduleGeneral.ApplyResources(Me.lblGenDescription, "lblGenDescription")
            Me.lblGenDescription.BackColor = System.Drawing.Color.Transparent
            Me.lblGenDescription.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblGenDescription.Font = Nothing
            Me.lblGenDescription.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblGenDescription.Name = "lblGenDescription"
            ToolTip.SetToolTip(Me.lblGenDescription, frmLayoutScheduleGeneral.GetString("lblGenDescription.ToolTip"))
            '
            'chkRunOnce
            '
            Me.chkRunOnce.AccessibleDescription = Nothing
            Me.chkRunOnce.AccessibleName = Nothing
            frmLayoutScheduleGeneral.ApplyResources(Me.chkRunOnce, "chkRunOnce")
            Me.chkRunOnce.BackColor = System.Drawing.Color.Transparent
            Me.chkRunOnce.BackgroundImage = Nothing
            Me.chkRunOnce.Font = Nothing
            Me.chkRunOnce.Name = "chkRunOnce"
            ToolTip.SetToolTip(Me.chkRunOnce, frmLayoutScheduleGeneral.GetString("chkRunOnce.ToolTip"))
            Me.chkRunOnce.UseMnemonics = True
            '
            'chkGenHold
            '
            Me.chkGenHold.AccessibleDescription = Nothing
            Me.chkGenHold.AccessibleName = Nothing
            frmLayoutScheduleGeneral.ApplyResources(Me.chkGenHold, "chkGenHold")
            Me.chkGenHold.BackColor = System.Drawing.Color.Transparent
            Me.chkGenHold.BackgroundImage = Nothing
            Me.chkGenHold.Font = Nothing
            Me.chkGenHold.Name = "chkGenHold"
            ToolTip.SetToolTip(Me.chkGenHold, frmLayoutScheduleGeneral.GetString("chkGenHold.ToolTip"))
            Me.chkGenHold.UseMnemonics = True
            '
            'pickNextRunTime
            '
            Me.pickNextRunTime.AccessibleDescription = Nothing
            frmLayoutScheduleGeneral.ApplyResources(Me.pickNextRunTime, "pickNextRunTime")
            Me.pickNextRunTime.BackgroundImage = Nothing
            Me.pickNextRunTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
            Me.pickNextRunTime.Font = Nothing
            ' The mask shows only hours, minutes and AM/PM, so this picker edits the time part of
            ' a value that also carries a date.
            Me.pickNextRunTime.MaskInput = "{LOC}hh:mm tt"
            Me.pickNextRunTime.Name = "pickNextRunTime"
            Me.pickNextRunTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
            Me.pickNextRunTime.SpinWrap = True
            ToolTip.SetToolTip(Me.pickNextRunTime, frmLayoutScheduleGeneral.GetString("pickNextRunTime.ToolTip"))
            '
            'pickNextRunDate
            '
            Me.pickNextRunDate.AccessibleDescription = Nothing
            frmLayoutScheduleGeneral.ApplyResources(Me.pickNextRunDate, "pickNextRunDate")
            Me.pickNextRunDate.BackgroundImage = Nothing
            Me.pickNextRunDate.Font = Nothing
            Me.pickNextRunDate.MaskInput = "{date}"
            Me.pickNextRunDate.Name = "pickNextRunDate"
            Me.pickNextRunDate.SpinWrap = True
            ToolTip.SetToolTip(Me.pickNextRunDate, frmLayoutScheduleGeneral.GetString("pickNextRunDate.ToolTip"))
            '
            'mtxtGenDescription
            '
            Me.mtxtGenDescription.AccessibleDescription = Nothing
            frmLayoutScheduleGeneral.ApplyResources(Me.mtxtGenDescription, "mtxtGenDescription")
            Me.mtxtGenDescription.BackgroundImage = Nothing
            Me.mtxtGenDescription.Font = Nothing
            Me.mtxtGenDescription.Name = "mtxtGenDescription"
            Me.mtxtGenDescription.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
            ToolTip.SetToolTip(Me.mtxtGenDescription, frmLayoutScheduleGeneral.GetString("mtxtGenDescription.ToolTip"))
            ' The EndInit calls follow the same order as the BeginInit calls above and close the
            ' batched initialization.
            CType(Me.pickNextRunTime, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.pickNextRunDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).EndInit()


            ' Tooltips are switched on through the parent property class using this page's
            ' resource manager, and the help topic is set to match the page.
            PropParentClass.ActivateToolTips(frmLayoutScheduleGeneral)
            MSPIDesktop.HelpTopicId = "27"

            ' The controls stay hidden until this page is displayed, so each page turns its own
            ' controls visible.
            Me.lblGenNextRunDate.Visible = True
            Me.lblGenDescription.Visible = True
            Me.chkRunOnce.Visible = True
            Me.chkGenHold.Visible = True
            Me.pickNextRunTime.Visible = True
            Me.pickNextRunDate.Visible = True
            Me.mtxtGenDescription.Visible = True


            With Me.SchedulesRow
                ' Runs before NextExecution is read so the pickers show the recalculated next run
                ' and not a stale value.
                If Me.NeedReschedule Then Me.CalcNextRunDate(False)

                Me.mtxtGenDescription.Text = .Description

                ' A zero SchedInterval is the run-once case; any other interval leaves the box
                ' clear.
                Me.chkRunOnce.Checked = .SchedInterval = 0
                ' Both pickers are fed from the same NextExecution value: the date picker gets
                ' only the date part, and the time picker gets the full value, whose mask displays
                ' only the time.
                Me.pickNextRunDate.Value = .NextExecution.Date
                Me.pickNextRunTime.Value = .NextExecution

                ' Hold is checked only for status "H", and the box is locked for status "B"
                ' whatever its checked state.
                Me.chkGenHold.Checked = (.Status = "H")
                Me.chkGenHold.Enabled = (.Status <> "B")
            End With
            ' This check comes after the Enabled assignment above, so a user without the Update
            ' bit always ends with every editor on this page disabled, including the hold box.
            If (Me.EffectiveRights And FPSecurity.Update) = 0 Then
                Me.mtxtGenDescription.Enabled = False
                Me.chkRunOnce.Enabled = False
                Me.pickNextRunDate.Enabled = False
                Me.pickNextRunTime.Enabled = False
                Me.chkGenHold.Enabled = False
            End If
        Catch ex As System.Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the run-type page, a two-choice option set whose checked entry mirrors whether the
    ''' schedule runs once or repeats.
    ''' </summary>
    Private Sub DisplayPropGroupType()
        Try

            ' The Appearance created below is not attached to any control on this page; only the
            ' two ValueListItems end up in optsRun.
            Dim frmLayoutScheduleType As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleType))


            Dim okCancelApplyFormAnchoredAppearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem

            CType(Me.optsRun, System.ComponentModel.ISupportInitialize).BeginInit()

            'lblOnceMany
            '
            Me.lblOnceMany.AccessibleDescription = Nothing
            Me.lblOnceMany.AccessibleName = Nothing
            frmLayoutScheduleType.ApplyResources(Me.lblOnceMany, "lblOnceMany")
            Me.lblOnceMany.BackColor = System.Drawing.Color.Transparent
            Me.lblOnceMany.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblOnceMany.Font = Nothing
            Me.lblOnceMany.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblOnceMany.Name = "lblOnceMany"
            ToolTip.SetToolTip(Me.lblOnceMany, frmLayoutScheduleType.GetString("lblOnceMany.ToolTip"))
            '
            'optsRun
            '
            Me.optsRun.AccessibleDescription = Nothing
            Me.optsRun.AccessibleName = Nothing
            frmLayoutScheduleType.ApplyResources(Me.optsRun, "optsRun")
            Me.optsRun.BackColor = System.Drawing.Color.Transparent
            Me.optsRun.BackgroundImage = Nothing
            Me.optsRun.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            Me.optsRun.Font = Nothing

            ' The items carry data values 1 and 2 with their captions taken from resources; the
            ' page selects by CheckedIndex, not by these values.
            ValueListItem1.DataValue = CType(1, Object)
            frmLayoutScheduleType.ApplyResources(ValueListItem1, "ValueListItem1")
            ValueListItem2.DataValue = CType(2, Object)
            frmLayoutScheduleType.ApplyResources(ValueListItem2, "ValueListItem2")
            Me.optsRun.Items.Add(ValueListItem1)
            Me.optsRun.Items.Add(ValueListItem2)
            ' Spacing and width settings lay out the two choices vertically with room for long
            ' captions.
            Me.optsRun.ItemSpacingVertical = 32
            Me.optsRun.MaxColumnWidth = 2000
            Me.optsRun.Name = "optsRun"
            Me.optsRun.TextIndentation = 4
            ToolTip.SetToolTip(Me.optsRun, frmLayoutScheduleType.GetString("optsRun.ToolTip"))
            Me.optsRun.UseMnemonics = True

            CType(Me.optsRun, System.ComponentModel.ISupportInitialize).EndInit()


            PropParentClass.ActivateToolTips(frmLayoutScheduleType)
            ' Only the wizard help topic is set here, in both wizard and non-wizard mode.
            MSPIDesktop.HelpWizTopicId = "41"

            Me.lblOnceMany.Visible = True
            Me.optsRun.Visible = True

            ' Index 0 is the run-once choice for a zero SchedInterval; any nonzero interval checks
            ' index 1.
            If Me.SchedulesRow.SchedInterval = 0 Then
                Me.optsRun.CheckedIndex = 0
            Else
                Me.optsRun.CheckedIndex = 1
            End If

            ' In the wizard this page never finishes: Next is enabled and Finish is cleared before
            ' EnableWizardButtons refreshes the buttons, and the option set receives focus.
            If Me.m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPIMsgManager.SPI_Msg(2941)
                    .cmdNext.Enabled = True
                    .Finish = False
                End With
                Me.EnableWizardButtons()
                PropParentClass.FocusControl = Me.optsRun
            End If

        Catch ex As System.Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Lays out the options page: termination date and time, cancel-on-terminate, file size filter,
    ''' priority, scheduling server and the any-server flag. Each group is loaded from SchedulesRow
    ''' in turn.
    ''' </summary>
    Private Sub DisplayPropGroupOptions()
        Try

            Dim cbi As ValueListItem
            Dim frmLayoutScheduleOptions As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleOptions))

            ' All ten Infragistics editors on this page are batched in one BeginInit/EndInit pair.
            CType(Me.chkAnyServer, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboFilterFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboSchedServer, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.nudFilterFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtpTerminate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkTerminate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkTermTime, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtpTermTime, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkCancelFileCopy, System.ComponentModel.ISupportInitialize).BeginInit()

            Me.lblSchedServer.BackColor = System.Drawing.Color.Transparent
            Me.lblSchedServer.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblSchedServer.ForeColor = System.Drawing.SystemColors.ControlText

            frmLayoutScheduleOptions.ApplyResources(Me.lblSchedServer, "lblSchedServer")
            Me.lblSchedServer.Name = "lblSchedServer"

            Me.lblPriority.BackColor = System.Drawing.Color.Transparent
            Me.lblPriority.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblPriority.ForeColor = System.Drawing.SystemColors.ControlText

            frmLayoutScheduleOptions.ApplyResources(Me.lblPriority, "lblPriority")
            Me.lblPriority.Name = "lblPriority"

            Me.lblFilterFileSize.BackColor = System.Drawing.Color.Transparent
            Me.lblFilterFileSize.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblFilterFileSize.ForeColor = System.Drawing.SystemColors.ControlText

            frmLayoutScheduleOptions.ApplyResources(Me.lblFilterFileSize, "lblFilterFileSize")
            Me.lblFilterFileSize.Name = "lblFilterFileSize"

            frmLayoutScheduleOptions.ApplyResources(Me.chkAnyServer, "chkAnyServer")
            Me.chkAnyServer.BackColor = System.Drawing.Color.Transparent
            Me.chkAnyServer.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkAnyServer.Name = "chkAnyServer"
            Me.chkAnyServer.UseMnemonics = True

            frmLayoutScheduleOptions.ApplyResources(Me.comboFilterFileSize, "comboFilterFileSize")
            ' A width of -1 lets the drop-down list size itself; DropDownList style limits each
            ' combo to its listed items.
            Me.comboFilterFileSize.DropDownListWidth = -1
            Me.comboFilterFileSize.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboFilterFileSize.Name = "comboFilterFileSize"

            frmLayoutScheduleOptions.ApplyResources(Me.comboPriority, "comboPriority")
            Me.comboPriority.DropDownListWidth = -1
            Me.comboPriority.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboPriority.Name = "comboPriority"
            Me.comboPriority.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending

            frmLayoutScheduleOptions.ApplyResources(Me.comboSchedServer, "comboSchedServer")
            Me.comboSchedServer.DropDownListWidth = -1
            Me.comboSchedServer.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboSchedServer.Name = "comboSchedServer"

            frmLayoutScheduleOptions.ApplyResources(Me.nudFilterFileSize, "nudFilterFileSize")
            ' File size is entered in kilobytes with grouping separators; the stored row value is
            ' in bytes and is converted when loaded below.
            Me.nudFilterFileSize.MaskInput = "{LOC}nn,nnn,nnnKB"
            Me.nudFilterFileSize.MinValue = CType(0, Object)
            Me.nudFilterFileSize.Name = "nudFilterFileSize"
            ' A space prompt character keeps unused mask positions blank instead of showing a
            ' placeholder symbol.
            Me.nudFilterFileSize.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.nudFilterFileSize.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter

            frmLayoutScheduleOptions.ApplyResources(Me.dtpTerminate, "dtpTerminate")
            Me.dtpTerminate.MaskInput = "{date}"
            Me.dtpTerminate.Name = "dtpTerminate"
            Me.dtpTerminate.SpinWrap = True

            frmLayoutScheduleOptions.ApplyResources(Me.chkTerminate, "chkTerminate")
            Me.chkTerminate.BackColor = System.Drawing.Color.Transparent
            Me.chkTerminate.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkTerminate.Name = "chkTerminate"
            Me.chkTerminate.UseMnemonics = True

            frmLayoutScheduleOptions.ApplyResources(Me.chkTermTime, "chkTermTime")
            Me.chkTermTime.BackColor = System.Drawing.Color.Transparent
            Me.chkTermTime.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkTermTime.Name = "chkTermTime"
            Me.chkTermTime.UseMnemonics = True

            frmLayoutScheduleOptions.ApplyResources(Me.dtpTermTime, "dtpTermTime")
            Me.dtpTermTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
            ' Only the time part of this picker is edited; its date part is a fixed base day set
            ' further down.
            Me.dtpTermTime.MaskInput = "{time}"
            Me.dtpTermTime.Name = "dtpTermTime"
            Me.dtpTermTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
            Me.dtpTermTime.SpinWrap = True

            frmLayoutScheduleOptions.ApplyResources(Me.chkCancelFileCopy, "chkCancelFileCopy")
            Me.chkCancelFileCopy.BackColor = System.Drawing.Color.Transparent
            Me.chkCancelFileCopy.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkCancelFileCopy.Name = "chkCancelFileCopy"
            Me.chkCancelFileCopy.UseMnemonics = True

            CType(Me.chkAnyServer, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboFilterFileSize, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboSchedServer, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.nudFilterFileSize, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtpTerminate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkTerminate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkTermTime, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtpTermTime, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkCancelFileCopy, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(frmLayoutScheduleOptions)
            If Me.m_AsWizard Then
                MSPIDesktop.HelpWizTopicId = "38"
            Else
                MSPIDesktop.HelpTopicId = "30"
            End If

            Me.lblSchedServer.Visible = True
            Me.lblPriority.Visible = True
            Me.lblFilterFileSize.Visible = True
            Me.chkAnyServer.Visible = True
            Me.comboFilterFileSize.Visible = True
            Me.comboPriority.Visible = True
            Me.comboSchedServer.Visible = True
            Me.nudFilterFileSize.Visible = True
            Me.dtpTerminate.Visible = True
            Me.chkTerminate.Visible = True
            Me.chkTermTime.Visible = True
            Me.dtpTermTime.Visible = True
            Me.chkCancelFileCopy.Visible = True


            ' Defaults are set first and the blocks below override them only when the row holds a
            ' value, so a schedule without termination shows both boxes clear and both pickers at
            ' today.
            Me.chkTerminate.Checked = False
            Me.chkTermTime.Checked = False
            Me.chkCancelFileCopy.Checked = False
            Me.dtpTerminate.Value = Date.Today
            Me.dtpTermTime.Value = Date.Today

            ' A run-once schedule cannot have termination settings changed, so both checkboxes are
            ' locked.
            If Me.SchedulesRow.SchedInterval = 0 Then
                Me.chkTerminate.Enabled = False
                Me.chkTermTime.Enabled = False
            End If

            ' Only a Terminate value later than one day past the fixed base date counts as a set
            ' termination date; anything at or before it leaves the date option off.
            If Me.SchedulesRow.Terminate > New Date(599266080000000000).AddDays(1) Then
                Me.chkTerminate.Checked = True
                Me.dtpTerminate.Value = Me.SchedulesRow.Terminate.Date
            End If

            ' The time part of Terminate matters only when the TermTimeValid flag bit is set;
            ' without it the time option stays off even if Terminate holds a time.
            If CBool(Me.SchedulesRow.Flags And DBTables.SchedulesDataTable.FlagBits.TermTimeValid) Then
                Me.chkTermTime.Checked = True
                ' The picker gets the fixed base day plus Terminate's time of day, so only the
                ' time carries information.
                Me.dtpTermTime.Value = New Date(599266080000000000).AddDays(0).Add(Me.SchedulesRow.Terminate.TimeOfDay)
                ' Cancel-on-terminate is read only inside the valid-time branch, so the flag is
                ' ignored when no termination time is set.
                If CBool(Me.SchedulesRow.Flags And DBTables.SchedulesDataTable.FlagBits.CancelOnTermTime) Then
                    Me.chkCancelFileCopy.Checked = True
                End If
            End If

            ' Each picker, and the cancel box, is enabled from its checkbox's final state after
            ' the row values are applied.
            Me.dtpTerminate.Enabled = Me.chkTerminate.Checked
            Me.dtpTermTime.Enabled = Me.chkTermTime.Checked
            Me.chkCancelFileCopy.Enabled = Me.chkTermTime.Checked

            With Me.comboFilterFileSize
                .Items.Clear()
                ' Item data values 0, 1 and -1 equal the possible results of Math.Sign, so the
                ' sign of FilterFileSize picks the entry: 0 selects the first, 4096 selects the
                ' second, -4096 the third.
                cbi = .Items.Add(0, SPIMsgManager.SPI_Msg(999))  'unlimited
                If Me.SchedulesRow.FilterFileSize = 0 Then
                    .SelectedItem = cbi
                End If
                cbi = .Items.Add(1, SPIMsgManager.SPI_Msg(1000))  'skip larger files
                If System.Math.Sign(Me.SchedulesRow.FilterFileSize) = 1 Then
                    .SelectedItem = cbi
                End If
                cbi = .Items.Add(-1, SPIMsgManager.SPI_Msg(1001)) 'skip smaller files
                If System.Math.Sign(Me.SchedulesRow.FilterFileSize) = -1 Then
                    .SelectedItem = cbi
                End If
            End With

            ' The byte count is divided by 1024 and the sign dropped, since the sign is already
            ' shown by the combo; for example, -2048 gives 2 with the third entry selected.
            Me.nudFilterFileSize.Value = System.Math.Abs(Me.SchedulesRow.FilterFileSize / 1024)
            ' Index 0 is the unlimited entry, so the size box is editable only when one of the two
            ' limit entries is selected.
            Me.nudFilterFileSize.Enabled = (Me.comboFilterFileSize.SelectedIndex > 0)

            With Me.comboPriority
                .Items.Clear()
                ' The default entry with value 0 is selected first and stays selected when no
                ' priority definition row matches the row's PriorityId.
                cbi = .Items.Add(0, SPIMsgManager.SPI_Msg(7)) 'default
                .SelectedItem = cbi
                ' Each priority definition row is added with its id as data value and its name as
                ' text; a row whose id matches the schedule's PriorityId becomes the selection.
                For Each pdr As SyncDBLib.DBTables.PriorityDefinitionsRow In MSPIDesktop.cSyncDBAccess.Tables.PriorityDefinitions.Rows
                    cbi = .Items.Add(pdr.PriorityId, pdr.PriorityName)
                    If Me.SchedulesRow.PriorityId = pdr.PriorityId Then
                        .SelectedItem = cbi
                    End If
                Next
            End With

            With Me.comboSchedServer
                .Clear()

                ' Entry 0 stands for the local machine; the servers added below use the computer
                ' name as both data value and text.
                cbi = .Items.Add(0, SPIMsgManager.SPI_Msg(3764, New String() {"" & ControlChars.Cr & ""})) 'local machine
                .SelectedItem = cbi
                ' SchedulersLoadRows is called before SchedulerRows is enumerated, so the list is
                ' built from freshly loaded agent rows.
                MSPIDesktop.SchedulersLoadRows()

                For Each agentRow1 As DBTables.AgentLogonsRow In MSPIDesktop.SchedulerRows
                    cbi = .Items.Add(agentRow1.Computer, agentRow1.Computer)
                Next
            End With

            ' An empty SchedServer selects entry 0; otherwise the stored name is matched exactly
            ' against the entries' text, and a name not in the list also falls back to entry 0.
            If Len(Me.SchedulesRow.SchedServer) = 0 Then
                Me.comboSchedServer.SelectedIndex = 0
            Else
                Me.comboSchedServer.SelectedIndex = Me.comboSchedServer.FindStringExact(Me.SchedulesRow.SchedServer)
                If Me.comboSchedServer.SelectedIndex = -1 Then
                    Me.comboSchedServer.SelectedIndex = 0
                End If
            End If

            ' The AnyAgent flag bit maps directly to the checkbox state.
            If CBool(Me.SchedulesRow.Flags And DBTables.SchedulesDataTable.FlagBits.AnyAgent) Then
                Me.chkAnyServer.CheckState = CheckState.Checked
            Else
                Me.chkAnyServer.CheckState = CheckState.Unchecked
            End If

            ' In the wizard, Finish is offered on this page only for a run-once schedule whose
            ' status is "R"; any other schedule has a further page, so Finish is cleared.
            If Me.m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPIMsgManager.SPI_Msg(2942)
                    .cmdNext.Enabled = True
                    If Me.SchedulesRow.SchedInterval = 0 _
                    AndAlso Me.SchedulesRow.Status = "R" Then
                        .Finish = True
                    Else
                        .Finish = False
                    End If
                End With
                Me.EnableWizardButtons()
                PropParentClass.FocusControl = Me.chkTerminate
            End If

            ' Placed after all the enabling above so that a user without the Update bit always
            ' ends with every editor on this page disabled.
            If (Me.EffectiveRights And FPSecurity.Update) = 0 Then
                Me.chkTerminate.Enabled = False
                Me.dtpTerminate.Enabled = False
                Me.chkTermTime.Enabled = False
                Me.dtpTermTime.Enabled = False
                Me.chkCancelFileCopy.Enabled = False
                Me.nudFilterFileSize.Enabled = False
                Me.comboPriority.Enabled = False
                Me.comboFilterFileSize.Enabled = False
                Me.comboSchedServer.Enabled = False
                Me.chkAnyServer.Enabled = False
            End If

        Catch ex As System.Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Lays out the contents page, which lists the relations belonging to this schedule in
    ''' lstRelations with up and down buttons beside the list.
    ''' </summary>
    Private Sub DisplayPropGroupContents()
        Try

            Dim frmLayoutScheduleContents As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleContents))
            ' Only the list, its label and the two buttons are laid out here, and no
            ' BeginInit/EndInit pair is used on this page.
            frmLayoutScheduleContents.ApplyResources(Me.lstRelations, "lstRelations")

            Me.lstRelations.BackColor = System.Drawing.SystemColors.Window
            Me.lstRelations.Cursor = System.Windows.Forms.Cursors.Default

            Me.lstRelations.ForeColor = System.Drawing.SystemColors.WindowText
            Me.lstRelations.Name = "lstRelations"

            'lblRelations
            frmLayoutScheduleContents.ApplyResources(Me.lblRelations, "lblRelations")
            Me.lblRelations.BackColor = System.Drawing.Color.Transparent
            Me.lblRelations.Cursor = System.Windows.Forms.Cursors.Default

            Me.lblRelations.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRelations.Name = "lblRelations"

            'gcmdUp
            frmLayoutScheduleContents.ApplyResources(Me.gcmdUp, "gcmdUp")
            Me.gcmdUp.Name = "gcmdUp"

            'gcmdDown
            frmLayoutScheduleContents.ApplyResources(Me.gcmdDown, "gcmdDown")
            Me.gcmdDown.Name = "gcmdDown"

            PropParentClass.ActivateToolTips(frmLayoutScheduleContents)
            If Me.m_AsWizard Then
                MSPIDesktop.HelpWizTopicId = "40"
            Else
                MSPIDesktop.HelpTopicId = "31"
            End If

            Me.lstRelations.Visible = True
            Me.lblRelations.Visible = True
            Me.gcmdUp.Visible = True
            Me.gcmdDown.Visible = True

            ' default to name
            Me.lstRelations.DisplayMember = "RelationName"

            With Me.SchedulesRow
                ' add images to the up and down buttons
                Me.gcmdUp.ImageList = MSPIDesktop.fDesktop.Images16x16
                Me.gcmdUp.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowUp
                Me.gcmdUp.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowUpDisabled
                Me.gcmdDown.ImageList = MSPIDesktop.fDesktop.Images16x16
                Me.gcmdDown.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowDown
                Me.gcmdDown.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowDownDisabled

                ' Relations already used by this schedule are loaded into the list first, by
                ' ScheduleId.
                Me.FillRelationsUsedList(Me.ScheduleId, Me.lstRelations)

                ' For status "B" the list is disabled and FillRelationsList is not called; for any
                ' other status FillRelationsList is also run on the same list.
                If .Status = "B" Then
                    Me.lstRelations.Enabled = False
                Else
                    Me.FillRelationsList(Me.lstRelations)
                End If

                ' The first entry is selected when the list is not empty, so an empty list is left
                ' with no selection.
                If Me.lstRelations.Items.Count > 0 Then
                    Me.lstRelations.SelectedIndex = 0
                End If

                ' The arrow buttons are updated after the selection is set, so they reflect the
                ' item now selected.
                Me.EnableRelationArrows(Me.lstRelations)
            End With

            ' In the wizard this page enables Back and leaves Finish as the earlier pages set it.
            If Me.m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPIMsgManager.SPI_Msg(2943)
                    .cmdBack.Enabled = True
                End With
                Me.EnableWizardButtons()
                PropParentClass.FocusControl = Me.lstRelations
            End If

            ' Runs last, so a user without the Update bit always sees the list and both arrow
            ' buttons disabled, whatever the status and arrow logic set above.
            If (Me.EffectiveRights And FPSecurity.Update) = 0 Then
                Me.lstRelations.Enabled = False
                Me.gcmdUp.Enabled = False
                Me.gcmdDown.Enabled = False
            End If

        Catch ex As System.Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

    End Sub
#End Region 'Property pages defined
#End Region 'Display property pages

End Class
