' Builds three schedule property pages: weekday/week, day of month, and month. Each Display method
' loads localized layout and text from its own resource type into the controls declared here, then
' copies the matching arrays of NewSchedRec into the check lists. The steps run in the same order
' each time: apply resources, refresh tooltips through PropParentClass, pick a help topic by
' wizard mode, show the controls, load the check states, and in wizard mode set the frame caption,
' the Next and Finish state and the focus control. The rights check comes last so that it
' overrides every Enabled value set before it.
Imports VB = Microsoft.VisualBasic
Imports System.ServiceProcess
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports SyncCommonLib.SyncCommon
Imports SyncUtilLib.Utilities
Imports SyncLicenseLib.MelradexLicenseManagerUtil
Imports SyncDBLib.SqlDBUtil
Imports SyncOptionsLib.SyncOptions
Imports SyncAsyncMsgsLib.FRealTimeMsgs
Imports SyncAsyncMsgsLib.EventMsgs
Imports SPICommonLib.SPIStringLib
Imports SyncObjSecurityLib.ObjectSecurity
Imports SPIDBLib.SPIDBUtil
Imports ObteLix.SPIForm
Imports SPILicenseLib.MelradexLicenseManagerUtil
Imports SPILicenseLib
Imports ObteLix

Partial Friend Class SyncSchedule
	Implements _StdPropClass
	Implements IDisposable
	
	
	
	'========================================================================
	'  START OF LAYOUT CODE
	'========================================================================
	
	'=== START OF LAYOUT CODE - Schedule By Weekday Layout ===
	Private lblDaysOfWeek As System.Windows.Forms.Label
	''' <summary>
	''' Seven items, shown at indexes 0 to 6, which map to NewSchedRec.Weekdays(1) through
	''' Weekdays(7).
	''' </summary>
	Private chklistWeekdays As System.Windows.Forms.CheckedListBox
	Private lblWeeksOfMonth As System.Windows.Forms.Label
	''' <summary>
	''' Five items, shown at indexes 0 to 4, which map to NewSchedRec.Weeks(1) through Weeks(5).
	''' </summary>
	Private chklistWeek As System.Windows.Forms.CheckedListBox
	'=== END OF LAYOUT CODE - Schedule By Weekday Layout ===

	'=== START OF LAYOUT CODE - Schedule By Day Layout ===
	Private lblDaysOfMonth As System.Windows.Forms.Label
	''' <summary>
	''' Thirty-two items, shown at indexes 0 to 31, which map to NewSchedRec.Days(1) through
	''' Days(32).
	''' </summary>
	Private chklistSchedDaysOfMth As System.Windows.Forms.CheckedListBox
	''' <summary>
	''' Set up and enabled together with chklistSchedDaysOfMth; when the user lacks update rights,
	''' both are disabled along with the list.
	''' </summary>
	Private cmdDaysSelectAll As Infragistics.Win.Misc.UltraButton
	Private cmdDaysInvert As Infragistics.Win.Misc.UltraButton
	'=== END OF LAYOUT CODE - Schedule By Day Layout ===

	'=== START OF LAYOUT CODE - Schedule By Month Layout ===
	Private lblMonthsOfYear As System.Windows.Forms.Label
	''' <summary>
	''' Twelve items, shown at indexes 0 to 11, which map to NewSchedRec.Months(1) through
	''' Months(12).
	''' </summary>
	Private chklistSchedMonths As System.Windows.Forms.CheckedListBox
	''' <summary>
	''' Set up and enabled together with chklistSchedMonths; when the user lacks update rights, both
	''' are disabled along with the list.
	''' </summary>
	Private cmdMonthsSelectAll As Infragistics.Win.Misc.UltraButton
	Private cmdMonthsInvert As Infragistics.Win.Misc.UltraButton
	'=== END OF LAYOUT CODE - Schedule By Month Layout ===

	'========================================================================
	'  END OF LAYOUT CODE
	'========================================================================
	
	
#Region "Schedule Properties - Layout"	
	
	
	'/******************************************************************
	' * Procedure:	DisplayPropGroupWeekdays
	' * Description:	Display the properties for the Schedule By Weekday.
	' * Parameters:	None
	' * History:		12/01/2005 - Created.
	' *****************************************************************/    
	Private Sub DisplayPropGroupWeekdays()
		' Any exception in the body is caught below and reported, so a failure partway through
		' leaves the page only partly set up.
		Try
			Dim I As Integer
			' The resource manager is bound to FLayoutScheduleWeekdays, so keys such as
			' "lblDaysOfWeek" resolve against that type's resources. ApplyResources copies the
			' stored properties for each key prefix onto the control.
			Dim rm As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleWeekdays))
			
			'=== Label for the Weekdays
			Me.lblDaysOfWeek.AccessibleDescription = Nothing
			Me.lblDaysOfWeek.AccessibleName = Nothing
			Call rm.ApplyResources(Me.lblDaysOfWeek, "lblDaysOfWeek")
			Me.lblDaysOfWeek.BackColor = System.Drawing.Color.Transparent
			Me.lblDaysOfWeek.Cursor = System.Windows.Forms.Cursors.Default
			Me.lblDaysOfWeek.Font = Nothing
			Me.lblDaysOfWeek.ForeColor = System.Drawing.SystemColors.ControlText
			Me.lblDaysOfWeek.Name = "lblDaysOfWeek"
			Call Me.ToolTip.SetToolTip(Me.lblDaysOfWeek, rm.GetString("lblDaysOfWeek.ToolTip"))
			
			'=== Label for the weeks
			Me.lblWeeksOfMonth.AccessibleDescription = Nothing
			Me.lblWeeksOfMonth.AccessibleName = Nothing
			Call rm.ApplyResources(Me.lblWeeksOfMonth, "lblWeeksOfMonth")
			Me.lblWeeksOfMonth.BackColor = System.Drawing.Color.Transparent
			Me.lblWeeksOfMonth.Cursor = System.Windows.Forms.Cursors.Default
			Me.lblWeeksOfMonth.Font = Nothing
			Me.lblWeeksOfMonth.ForeColor = System.Drawing.SystemColors.ControlText
			Me.lblWeeksOfMonth.Name = "lblWeeksOfMonth"
			Call Me.ToolTip.SetToolTip(Me.lblWeeksOfMonth, rm.GetString("lblWeeksOfMonth.ToolTip"))
			
			'=== Listbox for all weekdays
			Me.chklistWeekdays.AccessibleDescription = Nothing
			Call rm.ApplyResources(Me.chklistWeekdays, "chklistWeekdays")
			Me.chklistWeekdays.BackColor = System.Drawing.SystemColors.Control
			Me.chklistWeekdays.BackgroundImage = Nothing
			Me.chklistWeekdays.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.chklistWeekdays.CheckOnClick = True
			Me.chklistWeekdays.Font = Nothing
			' New Object(6) creates seven elements, indexes 0 to 6, which the loop below addresses
			' as I - 1.
			Me.chklistWeekdays.Items.AddRange(New Object(6){ _
				rm.GetString("chklistWeekdays.Items"), _
				rm.GetString("chklistWeekdays.Items1"), _
				rm.GetString("chklistWeekdays.Items2"), _
				rm.GetString("chklistWeekdays.Items3"), _
				rm.GetString("chklistWeekdays.Items4"), _
				rm.GetString("chklistWeekdays.Items5"), _
				rm.GetString("chklistWeekdays.Items6")} )
			Me.chklistWeekdays.Name = "chklistWeekdays"
			Call Me.ToolTip.SetToolTip(Me.chklistWeekdays, rm.GetString("chklistWeekdays.ToolTip"))
			
			'=== Listbox for the weeks
			Me.chklistWeek.AccessibleDescription = Nothing
			Call rm.ApplyResources(Me.chklistWeek, "chklistWeek")
			Me.chklistWeek.BackColor = System.Drawing.SystemColors.Control
			Me.chklistWeek.BackgroundImage = Nothing
			Me.chklistWeek.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.chklistWeek.CheckOnClick = True
			Me.chklistWeek.Font = Nothing
			Me.chklistWeek.Items.AddRange(New Object(4){ _
				rm.GetString("chklistWeek.Items"), _
				rm.GetString("chklistWeek.Items1"), _
				rm.GetString("chklistWeek.Items2"), _
				rm.GetString("chklistWeek.Items3"), _
				rm.GetString("chklistWeek.Items4")} )
			Me.chklistWeek.Name = "chklistWeek"
			Call Me.ToolTip.SetToolTip(Me.chklistWeek, rm.GetString("chklistWeek.ToolTip"))

			' Update the tool tips to reflect changes to the preference, if any 
			Call PropParentClass.ActivateToolTips(rm)
			
			' --- Set the help topic to be shown ---
			If m_AsWizard Then
				' The help id differs between wizard and property-page use, and only the property
				' for the current mode is assigned.
				HelpWizTopicId = "63"
			Else
				HelpTopicId = "35"
			End If
			
			Me.lblDaysOfWeek.Visible = True
			Me.lblWeeksOfMonth.Visible = True
			Me.chklistWeekdays.Visible = True
			Me.chklistWeek.Visible = True
			
			' The earlier Visible = True settings are overridden here. The weekday label and list
			' are both enabled and visible only while the record schedules by weekday.
			Me.lblDaysOfWeek.Enabled = NewSchedRec.SchedByWeekday
			Me.chklistWeekdays.Enabled = NewSchedRec.SchedByWeekday
			Me.lblDaysOfWeek.Visible = NewSchedRec.SchedByWeekday
			Me.chklistWeekdays.Visible = NewSchedRec.SchedByWeekday
			
			For I = 1 To 7 Step 1
				' An item is checked when its record entry is nonzero, or whenever weekday
				' scheduling is off. For example, with SchedByWeekday False and Weekdays(3) = 0,
				' item 2 is still checked, so the hidden list reads as every day selected.
				Call Me.chklistWeekdays.SetItemChecked(I - 1, (NewSchedRec.Weekdays(I) <> 0) Or (Not NewSchedRec.SchedByWeekday))
			Next I
			
			' The week label and list follow SchedByWeek independently, so both lists can be
			' visible at once, or neither can.
			Me.lblWeeksOfMonth.Enabled = NewSchedRec.SchedByWeek
			Me.chklistWeek.Enabled = NewSchedRec.SchedByWeek
			Me.lblWeeksOfMonth.Visible = NewSchedRec.SchedByWeek
			Me.chklistWeek.Visible = NewSchedRec.SchedByWeek
			
			For I = 1 To 5 Step 1
				' Uses the same rule as the weekday loop: Weeks(I) nonzero, or week scheduling
				' off, checks item I - 1.
				Call Me.chklistWeek.SetItemChecked(I - 1, (NewSchedRec.Weeks(I) <> 0) Or (Not NewSchedRec.SchedByWeek))
			Next I
			
			If m_AsWizard Then
				With frmWizard
					' The wizard frame caption is taken from the message catalogue through
					' SPIMsgManager.
					.framePropContainer.Text = SPIMsgManager.SPI_Msg(2945)
					' Focus goes to the weekday list when that mode is on. Otherwise it goes to
					' the week list, whatever SchedByWeek holds.
					If (NewSchedRec.SchedByWeekday) Then
						PropParentClass.FocusControl = chklistWeekdays
					Else
						PropParentClass.FocusControl = chklistWeek
					End If
					' In the wizard, this page always leaves Next available and marks the wizard
					' as not finishable from here.
					.cmdNext.Enabled = True
					.Finish = False
				End With
			End If
			
			'Hide some elements based on user's effective rights
			If (CInt(EffectiveRights) And FPSecurity.Update) = 0 Then
				' The bitwise AND tests the Update bit of EffectiveRights. When that bit is
				' absent, the lists stay visible but cannot be edited. Running after the
				' flag-based settings lets this override them.
				chklistWeekdays.Enabled = False
				chklistWeek.Enabled = False
			End If
		Catch ex As System.Exception
			' The exception is reported with critical style and not rethrown, so the caller
			' carries on.
			Call AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
	End Sub
	
	
	'/******************************************************************
	' * Procedure:	DisplayPropGroupDays
	' * Description:	Display the properties for the Schedule By Day.
	' * Parameters:	None
	' * History:		12/01/2005 - Created.
	' *****************************************************************/    
	Private Sub DisplayPropGroupDays()
		Try
			Dim I As Integer
			' The resource manager is bound to FLayoutScheduleDays, so the keys below resolve
			' against that layout's resources.
			Dim rm As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleDays))
			
			'=== Day of the month label
			Call rm.ApplyResources(Me.lblDaysOfMonth, "lblDaysOfMonth")
			Me.lblDaysOfMonth.BackColor = System.Drawing.Color.Transparent
			Me.lblDaysOfMonth.Cursor = System.Windows.Forms.Cursors.Default
			Me.lblDaysOfMonth.ForeColor = System.Drawing.SystemColors.ControlText
			Me.lblDaysOfMonth.Name = "lblDaysOfMonth"
			
			'=== Listbox for the days of the month
			Call rm.ApplyResources(Me.chklistSchedDaysOfMth, "chklistSchedDaysOfMth")
			Me.chklistSchedDaysOfMth.BackColor = System.Drawing.SystemColors.Control
			Me.chklistSchedDaysOfMth.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.chklistSchedDaysOfMth.CheckOnClick = True
			' New Object(31) creates thirty-two entries, indexes 0 to 31, matching the loop over
			' Days(1) to Days(32).
			Me.chklistSchedDaysOfMth.Items.AddRange(New Object(31){rm.GetString("chklistSchedDaysOfMth.Items"), rm.GetString("chklistSchedDaysOfMth.Items1"), rm.GetString("chklistSchedDaysOfMth.Items2"), rm.GetString("chklistSchedDaysOfMth.Items3"), rm.GetString("chklistSchedDaysOfMth.Items4"), rm.GetString("chklistSchedDaysOfMth.Items5"), rm.GetString("chklistSchedDaysOfMth.Items6"), rm.GetString("chklistSchedDaysOfMth.Items7"), rm.GetString("chklistSchedDaysOfMth.Items8"), rm.GetString("chklistSchedDaysOfMth.Items9"), rm.GetString("chklistSchedDaysOfMth.Items10"), rm.GetString("chklistSchedDaysOfMth.Items11"), rm.GetString("chklistSchedDaysOfMth.Items12"), rm.GetString("chklistSchedDaysOfMth.Items13"), rm.GetString("chklistSchedDaysOfMth.Items14"), rm.GetString("chklistSchedDaysOfMth.Items15"), rm.GetString("chklistSchedDaysOfMth.Items16"), rm.GetString("chklistSchedDaysOfMth.Items17"), rm.GetString("chklistSchedDaysOfMth.Items18"), rm.GetString("chklistSchedDaysOfMth.Items19"), rm.GetString("chklistSchedDaysOfMth.Items20"), rm.GetString("chklistSchedDaysOfMth.Items21"), rm.GetString("chklistSchedDaysOfMth.Items22"), rm.GetString("chklistSchedDaysOfMth.Items23"), rm.GetString("chklistSchedDaysOfMth.Items24"), rm.GetString("chklistSchedDaysOfMth.Items25"), rm.GetString("chklistSchedDaysOfMth.Items26"), rm.GetString("chklistSchedDaysOfMth.Items27"), rm.GetString("chklistSchedDaysOfMth.Items28"), rm.GetString("chklistSchedDaysOfMth.Items29"), rm.GetString("chklistSchedDaysOfMth.Items30"), rm.GetString("chklistSchedDaysOfMth.Items31")})
			' MultiColumn flows the thirty-two items across columns instead of one long list.
			Me.chklistSchedDaysOfMth.MultiColumn = True
			Me.chklistSchedDaysOfMth.Name = "chklistSchedDaysOfMth"
			
			'=== Button to toggle the select all check box value
			Call rm.ApplyResources(Me.cmdDaysInvert, "cmdDaysInvert")
			Me.cmdDaysInvert.Name = "cmdDaysInvert"
			
			Call rm.ApplyResources(Me.cmdDaysSelectAll, "cmdDaysSelectAll")
			Me.cmdDaysSelectAll.Name = "cmdDaysSelectAll"

			' Update the tool tips to reflect changes to the preference, if any 
			Call PropParentClass.ActivateToolTips(rm)
			
			' --- Set the help topic to be shown ---
			If m_AsWizard Then
				' As on the weekday page, only the help id for the current mode is set.
				HelpWizTopicId = "66"
			Else
				HelpTopicId = "25"
			End If
			Me.lblDaysOfMonth.Visible = True
			Me.chklistSchedDaysOfMth.Visible = True
			Me.cmdDaysInvert.Visible = True
			Me.cmdDaysSelectAll.Visible = True
			For I = 1 To 32 Step 1
				' Each Days value is cast straight to CheckState, where 0 is Unchecked, 1 is
				' Checked and 2 is Indeterminate. For example, Days(15) = 1 checks item 14. Unlike
				' the weekday page, no schedule-mode flag is consulted here.
				Me.chklistSchedDaysOfMth.SetItemCheckState(I - 1, CType(NewSchedRec.Days(I), System.Windows.Forms.CheckState))
			Next I
			
			If m_AsWizard Then
				With frmWizard
					' The caption comes from the message catalogue, and the wizard is left with
					' Next enabled and Finish off.
					.framePropContainer.Text = SPIMsgManager.SPI_Msg(2946)
					.cmdNext.Enabled = True
					.Finish = False
				End With
				' In the wizard, focus always goes to the day list.
				PropParentClass.FocusControl = chklistSchedDaysOfMth
			End If
			
			'Hide some elements based on user's effective rights
			If (CInt(EffectiveRights) And FPSecurity.Update) = 0 Then
				' Without the Update right, the list and both helper buttons are disabled, while
				' the values stay visible.
				chklistSchedDaysOfMth.Enabled = False
				cmdDaysSelectAll.Enabled = False
				cmdDaysInvert.Enabled = False
			End If
		Catch ex As System.Exception
			' Same handling as the other pages: the error is reported and not rethrown.
			Call AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
		
	End Sub
	
	'/******************************************************************
	' * Procedure:	DisplayPropGroupMonths
	' * Description:	Display the properties for the Schedule By Month.
	' * Parameters:	None
	' * History:		12/01/2005 - Created.
	' *****************************************************************/    
	Private Sub DisplayPropGroupMonths()
		Try
			Dim I As Integer
			' The resource manager is bound to FLayoutScheduleMonths, so the month keys resolve
			' against that layout's resources.
			Dim rm As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleMonths))
			
			'=== Months of the year label
			Call rm.ApplyResources(Me.lblMonthsOfYear, "lblMonthsOfYear")
			Me.lblMonthsOfYear.BackColor = System.Drawing.Color.Transparent
			Me.lblMonthsOfYear.Cursor = System.Windows.Forms.Cursors.Default
			Me.lblMonthsOfYear.ForeColor = System.Drawing.SystemColors.ControlText
			Me.lblMonthsOfYear.Name = "lblMonthsOfYear"
			
			'=== Listbox for the months of the year
			Call rm.ApplyResources(Me.chklistSchedMonths, "chklistSchedMonths")
			Me.chklistSchedMonths.BackColor = System.Drawing.SystemColors.Control
			Me.chklistSchedMonths.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.chklistSchedMonths.CheckOnClick = True
			' New Object(11) creates twelve entries, indexes 0 to 11, one per month.
			Me.chklistSchedMonths.Items.AddRange(New Object(11){rm.GetString("chklistSchedMonths.Items"), rm.GetString("chklistSchedMonths.Items1"), rm.GetString("chklistSchedMonths.Items2"), rm.GetString("chklistSchedMonths.Items3"), rm.GetString("chklistSchedMonths.Items4"), rm.GetString("chklistSchedMonths.Items5"), rm.GetString("chklistSchedMonths.Items6"), rm.GetString("chklistSchedMonths.Items7"), rm.GetString("chklistSchedMonths.Items8"), rm.GetString("chklistSchedMonths.Items9"), rm.GetString("chklistSchedMonths.Items10"), rm.GetString("chklistSchedMonths.Items11")})
			' MultiColumn spreads the twelve months across columns.
			Me.chklistSchedMonths.MultiColumn = True
			Me.chklistSchedMonths.Name = "chklistSchedMonths"
			
			'=== Button to toggle the select all check box value
			Call rm.ApplyResources(Me.cmdMonthsSelectAll, "cmdMonthsSelectAll")
			Me.cmdMonthsSelectAll.Name = "cmdMonthsSelectAll"
			
			Call rm.ApplyResources(Me.cmdMonthsInvert, "cmdMonthsInvert")
			Me.cmdMonthsInvert.Name = "cmdMonthsInvert"

			' Update the tool tips to reflect changes to the preference, if any 
			Call PropParentClass.ActivateToolTips(rm)
			
			' --- Set the help topic to be shown ---
			If m_AsWizard Then
				' Only the help id for the current mode is assigned.
				HelpWizTopicId = "62"
			Else
				HelpTopicId = "29"
			End If
			
			Me.lblMonthsOfYear.Visible = True
			Me.chklistSchedMonths.Visible = True
			Me.cmdMonthsSelectAll.Visible = True
			Me.cmdMonthsInvert.Visible = True
			For I = 1 To 12 Step 1
				' A month is checked when its Months entry is nonzero. For example, Months(1) = 1
				' checks item 0. No mode flag forces items on here.
				Me.chklistSchedMonths.SetItemChecked(I - 1, NewSchedRec.Months(I) <> 0)
			Next I
			
			If m_AsWizard Then
				With frmWizard
					' The caption comes from the message catalogue. The wizard keeps Next enabled
					' and Finish off, and focus goes to the month list below.
					.framePropContainer.Text = SPIMsgManager.SPI_Msg(2947)
					.cmdNext.Enabled = True
					.Finish = False
				End With
				PropParentClass.FocusControl = chklistSchedMonths
			End If
			
			'Hide some elements based on user's effective rights
			If (CInt(EffectiveRights) And FPSecurity.Update) = 0 Then
				' Without the Update right, the month list and its two buttons are disabled.
				chklistSchedMonths.Enabled = False
				cmdMonthsSelectAll.Enabled = False
				cmdMonthsInvert.Enabled = False
			End If
		Catch ex As System.Exception
			' The error is reported and not rethrown, so the caller continues as on the other
			' pages.
			Call AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
		
	End Sub

		
#End Region ' Schedule Properties - Layout
	
	
End Class
