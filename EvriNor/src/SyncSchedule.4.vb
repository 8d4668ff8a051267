' Copies the schedule property-page controls into the SchedulesRow data row and the NewSchedRec
' record, and checks that required choices are present. ValidProperties is the entry point: it
' picks the validator for PropParentClass.LastPropGroup and passes on hWnd. When hWnd is
' IntPtr.Zero, the whole group is validated. Otherwise only the fields tied to that control's
' handle are copied, and most required-field checks are skipped. Each validator returns True on
' success; a failed check or a caught exception leaves the default False. The contents group can
' also rewrite the job definition rows, and week and day selections update each other.
#Region "Imports"
Imports SyncDBLib

#End Region

Partial Friend Class SyncSchedule
  Implements _StdPropClass, IDisposable

  ''' <summary>
  ''' Returns the result of the group validator chosen below, after first syncing the name box on
  ''' the desktop form when not in wizard mode.
  ''' </summary>
  Private Function _StdPropClass_ValidProperties(ByVal hWnd As IntPtr, Optional ByVal Quiet As Boolean = False) As Boolean Implements _StdPropClass.ValidProperties
    Const RoutineName As String = "SyncSchedule.ValidProperties"
    Dim RoutineLogged As Integer

    ' pSkipEvents guards against re-entry: it is True for the whole run and reset in Finally, so
    ' control events raised by Focus calls or row changes return False at once instead of
    ' validating again.
    If pSkipEvents Then Exit Function

    Try
      RoutineLogged = cSPI.SPI_RoutinePush(RoutineName, SPI_EndUsersEnums.SPI_LogFilterLevel.FilterLevel_Suppress)
      pSkipEvents = True

      ' A detached row no longer belongs to the Schedules table, so the row is looked up again by
      ' ScheduleId before any field is written to it.
      If SchedulesRow.RowState = DataRowState.Detached Then SchedulesRow = cSyncDBAccess.Tables.Schedules.FindByScheduleId(ScheduleId)
      ' The object-name check runs for full validation or when the event came from txtObjectName
      ' itself; a blank name fails with no group validator called.
      If Not m_AsWizard AndAlso ((hWnd = IntPtr.Zero) Or hWnd = fDesktop.txtObjectName.Handle) Then
        If Len(Trim(fDesktop.txtObjectName.Text)) = 0 Then
          If Not Quiet Then
            cSPI.SPIMsgBox(SPI_Msg(1535), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            fDesktop.txtObjectName.Focus()
          End If
          Exit Function
        Else
          ' Assigning only when the trimmed text differs avoids marking the row as modified when
          ' nothing changed.
          If SchedulesRow.ScheduleName <> Trim(fDesktop.txtObjectName.Text) Then _
            SchedulesRow.ScheduleName = Trim(fDesktop.txtObjectName.Text)
        End If
      End If
      Select Case PropParentClass.LastPropGroup
        Case PropGroupName
          Return ValidatePropGroupName(hWnd, Quiet)
        Case PropGroupGeneral
          Return ValidatePropGroupGeneral(hWnd, Quiet)
        Case PropGroupType
          Return ValidatePropGroupType(hWnd, Quiet)
        Case PropGroupOptions
          Return ValidatePropGroupOptions(hWnd, Quiet)
        Case PropGroupContents
          Return ValidatePropGroupContents(hWnd, Quiet)
        Case PropGroupFrequency
          Return ValidatePropGroupFrequency(hWnd, Quiet)
        Case PropGroupRunDate
          Return ValidatePropGroupRunDate(hWnd, Quiet)
        Case PropGroupWeekdays
          Return ValidatePropGroupWeekdays(hWnd, Quiet)
        Case PropGroupDays
          Return ValidatePropGroupDays(hWnd, Quiet)
        Case PropGroupMonths
          Return ValidatePropGroupMonths(hWnd, Quiet)
        Case PropGroupRepeat
          Return ValidatePropGroupRepeat(hWnd, Quiet)
        Case PropGroupAlerts
          Return ValidatePropGroupAlerts(hWnd, Quiet)
        Case PropGroupScripts
          Return ValidatePropGroupScripts(hWnd, Quiet)
        Case PropGroupLogging
          Return ValidatePropGroupLogging(hWnd, Quiet)
        Case PropGroupSecurity
          Return ValidatePropGroupSecurity(hWnd, Quiet)
        ' A group that matches none of the cases validates nothing and the function returns False,
        ' its default value.
        Case Else
      End Select
    Catch ex As Exception
      ' Any exception is reported and the function returns False; Finally still clears pSkipEvents
      ' and pops the routine log entry.
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    Finally
      pSkipEvents = False
      cSPI.SPI_RoutinePop(RoutineLogged)
    End Try
  End Function
  ''' <summary>
  ''' Writes the trimmed name and description for every call, but rejects an empty name only during
  ''' full validation (hWnd is IntPtr.Zero).
  ''' </summary>
  Private Function ValidatePropGroupName(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Try
      With SchedulesRow
        .ScheduleName = Trim(txtName.Text)
        .Description = Trim(mtxtDescription.Text)
        If hWnd = IntPtr.Zero AndAlso Len(.ScheduleName) = 0 Then
          If Not Quiet Then
            cSPI.SPIMsgBox(SPI_Msg(1535), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            txtName.Focus()
          End If
          Exit Function 'Validation failed!!!
        End If
      End With
      Return True 'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
  ''' <summary>
  ''' Always copies the description and the run-once choice; the next run date and time are
  ''' recomputed only for full validation or an event from either picker.
  ''' </summary>
  Private Function ValidatePropGroupGeneral(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Try
      With SchedulesRow

        .Description = Trim(mtxtGenDescription.Text)

        ' SchedInterval is 0 when run-once is checked and 1 otherwise, the same encoding
        ' ValidatePropGroupType uses.
        If Me.chkRunOnce.Checked Then
          .SchedInterval = 0
        Else
          .SchedInterval = 1
        End If

        If (hWnd = IntPtr.Zero) OrElse (hWnd = pickNextRunDate.Handle) OrElse (hWnd = pickNextRunTime.Handle) Then
          ' The date comes from one picker and the time of day from the other, so a time of 14:30
          ' is added as ticks to midnight of the chosen date.
          .NextExecution = pickNextRunDate.DateTime.Date.AddTicks(pickNextRunTime.DateTime.TimeOfDay.Ticks)

          ' A new row has no Original version, so it always counts as changed; for an existing row
          ' only a different NextExecution counts. Only then is status "D" moved to "W".
          If Not SchedulesRow.HasVersion(DataRowVersion.Original) OrElse SchedulesRow.NextExecution <> CDate(SchedulesRow(cSyncDBAccess.Tables.Schedules.NextExecutionColumn, DataRowVersion.Original)) Then
            If .Status = "D" Then

              .Status = "W"
            End If
          End If

          ' With Repeat 0 the run time is stored as seconds past midnight, so 14:30 gives 52200.
          If .Repeat = 0 Then .RunTime = .NextExecution.TimeOfDay.TotalSeconds
        End If

      End With

      Return True   'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
  ''' <summary>
  ''' Copies end date and time, file-size filter, priority, server and any-server choices into the
  ''' row. Each block runs for full validation or when hWnd is one of its own controls; this group
  ''' never fails a check.
  ''' </summary>
  Private Function ValidatePropGroupOptions(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Dim SizeSign As Integer
    Try
      With SchedulesRow
        If (hWnd = IntPtr.Zero) OrElse (hWnd = chkTerminate.Handle) OrElse (hWnd = chkTermTime.Handle) _
                    OrElse (hWnd = dtpTerminate.Handle) OrElse (hWnd = dtpTermTime.Handle) _
          OrElse (hWnd = chkCancelFileCopy.Handle) Then

          ' With the end date unchecked, Terminate falls back to the fixed date literal below, and
          ' any end time is then added to that date.
          If chkTerminate.Checked Then
            .Terminate = dtpTerminate.DateTime.Date
          Else
            .Terminate = #1/1/1900#
          End If

          If chkTermTime.Checked Then
            .Terminate = .Terminate.AddTicks(dtpTermTime.DateTime.TimeOfDay.Ticks)
            ' TermTimeValid marks an end time; CancelOnTermTime is kept only while TermTimeValid is set.
            .Flags = .Flags Or DBTables.SchedulesDataTable.FlagBits.TermTimeValid
            If chkCancelFileCopy.Checked Then
              .Flags = .Flags Or DBTables.SchedulesDataTable.FlagBits.CancelOnTermTime
            Else
              ' This clears only CancelOnTermTime and leaves every other flag as it was.
              .Flags = .Flags And Not DBTables.SchedulesDataTable.FlagBits.CancelOnTermTime
            End If
          Else
            ' Clearing the end time also clears the cancel-copy bit, so CancelOnTermTime never stays set
            ' without TermTimeValid.
            .Flags = .Flags And Not DBTables.SchedulesDataTable.FlagBits.TermTimeValid

            .Flags = .Flags And Not DBTables.SchedulesDataTable.FlagBits.CancelOnTermTime
          End If

        End If

      End With

      With SchedulesRow
        ' This block is keyed to the size combo; the next one to the numeric box. Full validation
        ' runs both, so the numeric box value is the one written last.
        If (hWnd = IntPtr.Zero) Or (hWnd = comboFilterFileSize.Handle) Then
          If comboFilterFileSize.SelectedIndex <> -1 Then
            If comboFilterFileSize.SelectedIndex = 0 Then
              .FilterFileSize = 0
            Else
              ' The stored magnitude is kept and multiplied by the item's DataValue, so if that
              ' value is -1 a stored 5120 becomes -5120. Index 0 or no selection stores 0.
              .FilterFileSize = Math.Abs(.FilterFileSize) * CInt(comboFilterFileSize.SelectedItem.DataValue)
            End If
          Else
            .FilterFileSize = 0
          End If
          ' The numeric size box is enabled only when an item past index 0 is selected.
          nudFilterFileSize.Enabled = (comboFilterFileSize.SelectedIndex > 0)
        End If
        If (hWnd = IntPtr.Zero) OrElse (hWnd = nudFilterFileSize.Handle) Then
          ' SizeSign stays 0 when nothing is selected, and then the numeric value is not written
          ' at all.
          If comboFilterFileSize.SelectedIndex <> -1 Then SizeSign = CInt(comboFilterFileSize.SelectedItem.DataValue)
          If SizeSign <> 0 Then
            ' The box value is taken in kilobytes: a value of 5 with SizeSign -1 stores -5120.
            .FilterFileSize = CDec(nudFilterFileSize.Value) * 1024 * SizeSign
          End If
        End If

        If (hWnd = IntPtr.Zero) Or (hWnd = comboPriority.Handle) Then
          If comboPriority.SelectedIndex = -1 Then
            .PriorityId = 0
          Else
            .PriorityId = CInt(comboPriority.SelectedItem.DataValue)
          End If
        End If

        If (hWnd = IntPtr.Zero) Or (hWnd = comboSchedServer.Handle) Then
          ' Index 0 is handled like no selection and stores an empty server name; any later item
          ' stores the combo's displayed text.
          If comboSchedServer.SelectedIndex <= 0 Then
            .SchedServer = ""
          Else
            .SchedServer = comboSchedServer.Text
          End If
        End If
      End With

      With SchedulesRow
        If (hWnd = IntPtr.Zero) Or (hWnd = chkAnyServer.Handle) Then
          If chkAnyServer.CheckState = CheckState.Checked Then
            ' AnyAgent is set while Any Server is checked and cleared otherwise.
            .Flags = (.Flags Or DBTables.SchedulesDataTable.FlagBits.AnyAgent)
          Else
            .Flags = (.Flags And Not DBTables.SchedulesDataTable.FlagBits.AnyAgent)
          End If
        End If

      End With

      Return True   'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
  ''' <summary>
  ''' Both options set Status to "W"; only SchedInterval differs, 0 for the first option and 1 for
  ''' the other.
  ''' </summary>
  Private Function ValidatePropGroupType(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Try
      With SchedulesRow
        If optsRun.CheckedIndex = 0 Then
          .SchedInterval = 0
          .Status = "W"
        Else
          .SchedInterval = 1
          .Status = "W"
        End If
      End With

      Return True 'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
  ''' <summary>
  ''' Compares the checked relations with the current job definitions and rewrites them when they
  ''' differ, then checks the result during full validation.
  ''' </summary>
  Private Function ValidatePropGroupContents(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Dim hasOuterTrns As Boolean
    Try
      If (hWnd = IntPtr.Zero) OrElse (hWnd = lstRelations.Handle) Then
        Dim jobChanged As Boolean
        Dim existingJobstep As Short
        Dim relRowIdx As Integer

        ' The compare-and-rewrite step runs only when Quiet is False, so quiet calls never change
        ' job definitions.
        If Not Quiet Then
          Dim relRow As DBTables.RelationRootsRow
          jobChanged = False
          existingJobstep = 0
          ' A different count means a change. With equal counts, the n-th checked item is compared
          ' with JobDefsRows(n-1) by RelationId, so the same relations in a new order also count
          ' as a change.
          If lstRelations.CheckedItems.Count <> JobDefsRows.Length Then
            jobChanged = True
          Else
            For relRowIdx = 0 To lstRelations.Items.Count - 1
              If lstRelations.GetItemChecked(relRowIdx) Then
                existingJobstep += 1
                With JobDefsRows(existingJobstep - 1)
                  relRow = CType(lstRelations.Items(relRowIdx), DBTables.RelationRootsRow)
                  If Not (.RelationId = relRow.RelationId) Then
                    jobChanged = True
                    Exit For
                  End If
                End With
              End If
            Next
          End If

          If jobChanged Then
            Dim adoTrns As Boolean
            Dim jobDefRow As DBTables.JobDefinitionsRow
            Dim relRoot As DBTables.RelationRootsRow

            ' CloseDB in Finally runs only when hasOuterTrns is True after this call.
            cAdoNet.OpenDatabase("", hasOuterTrns, True)
            ' adoTrns is set only on this path, and only then are the deletes and inserts written
            ' through DataAdapterUpdate and committed; otherwise they stay as pending changes in
            ' the DataTable.
            If cAdoNet.TransactionActive Then
              cAdoNet.BeginTransaction(System.Transactions.IsolationLevel.Unspecified, -1)
              adoTrns = True
            End If

            ' The old job definitions are deleted (written at once only inside a transaction) before
            ' the new rows are added, numbered from 1.
            For Each jobDefRow In JobDefsRows
              jobDefRow.Delete()
            Next
            If adoTrns Then cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobDefinitions)
            existingJobstep = 0

            For relRowIdx = 0 To lstRelations.Items.Count - 1
              If lstRelations.GetItemChecked(relRowIdx) Then
                relRoot = CType(lstRelations.Items(relRowIdx), DBTables.RelationRootsRow)
                existingJobstep += 1

                jobDefRow = cSyncDBAccess.Tables.JobDefinitions.NewJobDefinitionsRow()
                With jobDefRow
                  .Flags = 0
                  ' Job steps are numbered from 1 in list order, counting only checked items, so
                  ' the third checked relation gets JobStep 3.
                  .JobStep = existingJobstep
                  .LastAlterDate = System.DateTime.UtcNow
                  .LastAlterUser = Environment.UserDomainName & "\" & Environment.UserName
                  .RelationId = relRoot.RelationId
                  .ScheduleId = m_ScheduleId
                End With
                cSyncDBAccess.Tables.JobDefinitions.AddJobDefinitionsRow(jobDefRow)
              End If
            Next

            If adoTrns Then
              cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobDefinitions)
              cAdoNet.CommitTransaction(False)
            End If

            ' The cached rows are reselected for this schedule and sorted by JobStep. Select
            ' returns current rows only, so the deleted rows drop out.
            JobDefsRows = CType(CType(cSyncDBAccess.Tables.JobDefinitions, DataTable).Select("ScheduleId=" & ScheduleId.ToString, "JobStep"), DBTables.JobDefinitionsRow())
          End If
        End If
      End If
      ' An empty job list only shows a message and still returns True; the only failure here is
      ' RelationsOverlap returning True.
      If hWnd = IntPtr.Zero Then
        If JobDefsRows.Length = 0 Then
          If Not Quiet Then
            cSPI.SPIMsgBox(SPI_Msg(1544), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
          End If
        Else
          If RelationsOverlap() Then
            Exit Function 'Validation failed!!!
          End If
        End If
      End If
      Return True 'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    Finally
      ' Runs on success, failure and exception alike, so the database is closed whenever
      ' hasOuterTrns was set.
      If hasOuterTrns Then
        cAdoNet.CloseDB(False)
      End If
    End Try
  End Function
  ''' <summary>
  ''' Copies the four frequency checkboxes into NewSchedRec. When optsFrequency is 1, full
  ''' validation fails unless at least one is set.
  ''' </summary>
  Private Function ValidatePropGroupFrequency(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Try
      '==============================================================================================
      '============================== End User specified values =====================================
      '==============================================================================================
      With NewSchedRec
        ' CBool on a CheckState is True for both Checked and Indeterminate, and False only for
        ' Unchecked.
        .SchedByWeekday = (CBool(chkRunByWeekday.CheckState))
        .SchedByWeek = (CBool(chkRunByWeek.CheckState))
        .SchedByDay = CBool(Me.chkRunByDay.CheckState)
        .SchedByMonth = CBool(Me.chkRunByMonth.CheckState)
      End With
      ' Option 0 clears all four flags whatever the boxes show, so the checkbox values count only
      ' under option 1.
      If optsFrequency.CheckedIndex = 0 Then
        With NewSchedRec
          .SchedByWeekday = (False)
          .SchedByWeek = (False)
          .SchedByDay = (False)
          .SchedByMonth = (False)
        End With
      End If

      If hWnd = IntPtr.Zero AndAlso optsFrequency.CheckedIndex = 1 Then
        With NewSchedRec
          If Not (((.SchedByWeekday Or .SchedByWeek) Or .SchedByDay) Or .SchedByMonth) Then
            If Not Quiet Then
              cSPI.SPIMsgBox(SPI_Msg(1545), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
            Exit Function 'Validation failed!!!
          End If
        End With
      End If
      '==============================================================================================
      '============================== End User specified values =====================================
      '==============================================================================================

      Return True 'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
  ''' <summary>
  ''' Works like the date handling in ValidatePropGroupGeneral but with the run-date pickers, and it
  ''' takes RunTime straight from dtpRunTime rather than from NextExecution.
  ''' </summary>
  Private Function ValidatePropGroupRunDate(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Try
      With SchedulesRow

        If (hWnd = IntPtr.Zero) OrElse (hWnd = dtpRunDate.Handle) OrElse (hWnd = dtpRunTime.Handle) Then
          .NextExecution = dtpRunDate.DateTime.Date.AddTicks(dtpRunTime.DateTime.TimeOfDay.Ticks)

          If Not SchedulesRow.HasVersion(DataRowVersion.Original) OrElse SchedulesRow.NextExecution <> CDate(SchedulesRow(cSyncDBAccess.Tables.Schedules.NextExecutionColumn, DataRowVersion.Original)) Then
            If .Status = "D" Then

              .Status = "W"
            End If
          End If

          If (.Repeat = 0) Then .RunTime = dtpRunTime.DateTime.TimeOfDay.TotalSeconds
        End If

      End With

      Return True  'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
  ''' <summary>
  ''' Reads weekday and week selections into NewSchedRec when each mode is on. During full
  ''' validation, an empty selection in an active mode fails.
  ''' </summary>
  Private Function ValidatePropGroupWeekdays(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Try
      Dim OneOn As Boolean
      Dim idx As Integer
      Dim ValidationFailed As Boolean

      If NewSchedRec.SchedByWeekday Then
        OneOn = False
        For idx = 1 To 7
          ' Weekdays(1..7) are filled from list items 0..6, storing the CheckState number (0, 1 or
          ' 2); any nonzero value counts as selected.
          NewSchedRec.Weekdays(idx) = CType(chklistWeekdays.GetItemCheckState(idx - 1), Byte)
          OneOn = (OneOn Or (NewSchedRec.Weekdays(idx) <> 0))
        Next
        If hWnd = IntPtr.Zero AndAlso Not OneOn Then
          If Not Quiet Then
            cSPI.SPIMsgBox(SPI_Msg(1546) & SPI_Msg(1547), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
          End If
          ValidationFailed = True
        End If
      End If

      ' A weekday failure returns here, before the week list is read or day selections are
      ' updated.
      If ValidationFailed Then Exit Function

      If NewSchedRec.SchedByWeek Then
        OneOn = False
        For idx = 1 To 5
          NewSchedRec.Weeks(idx) = CType(chklistWeek.GetItemCheckState(idx - 1), Byte)
          OneOn = (OneOn Or (NewSchedRec.Weeks(idx) <> 0))
        Next

        If hWnd = IntPtr.Zero Then
          If Not OneOn Then
            If Not Quiet Then
              cSPI.SPIMsgBox(SPI_Msg(1548) & SPI_Msg(1547), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
            ValidationFailed = True
          End If

          ' Runs on every full validation with weeks active, even when no week was selected, so
          ' the day selections always follow the week list.
          ModifyDaysFromWeeks()
        End If
      End If

      If ValidationFailed Then Exit Function

      Return True  'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
  ''' <summary>
  ''' Applies week check changes to NewSchedRec.Days: only weeks whose value differs from
  ''' OrigSchedRec are touched. A day that becomes selected gets the value 2, and a deselected day
  ''' gets 0.
  ''' </summary>
  Private Sub ModifyDaysFromWeeks()
    Dim i As Integer
    Dim lastDay As Integer
    Dim idx As Integer

    For idx = 1 To 5
      If NewSchedRec.Weeks(idx) <> OrigSchedRec.Weeks(idx) Then 'user checked or unchecked one of the weeks
        Dim firstDay As Integer
        ' Weeks 1 to 4 span seven days each, so week 3 covers days 15 to 21. Week 5 covers 22 to
        ' 32, which overlaps week 4's days 22 to 28.
        If idx = 5 Then
          firstDay = 22
          lastDay = 32
        Else
          firstDay = (idx - 1) * 7 + 1
          lastDay = (firstDay + 6)
        End If
        For i = firstDay To lastDay
          ' For week 5, days 22 to 28 are cleared only when weeks 4 and 5 are both off, because
          ' week 4 may still need them; otherwise an unset day becomes 2.
          If idx = 5 And i < 29 Then
            If NewSchedRec.Weeks(4) = 0 And NewSchedRec.Weeks(5) = 0 Then
              NewSchedRec.Days(i) = 0
            ElseIf NewSchedRec.Days(i) = 0 Then
              NewSchedRec.Days(i) = 2
            End If
          ElseIf idx = 5 And i >= 29 Then
            If NewSchedRec.Days(32) = 0 And NewSchedRec.Weeks(5) = 0 Then
              NewSchedRec.Days(i) = 0
            ElseIf NewSchedRec.Days(i) = 0 Then
              NewSchedRec.Days(i) = 2
            End If
          ElseIf idx = 4 And NewSchedRec.Weeks(5) <> 0 And NewSchedRec.Weeks(4) = 0 Then 'we have month and 5th week but not 4th week and user is checking or unchecking the 4th week - disregard values of 4th week
            ' Days 22 to 28 are forced to 2 here because week 5 still covers them.
            NewSchedRec.Days(i) = 2
          ElseIf NewSchedRec.Weeks(idx) <> 0 Then
            If NewSchedRec.Days(i) = 0 Then
              NewSchedRec.Days(i) = 2
            End If
          Else
            ' Reached for an unchecked week 1 to 3, or an unchecked week 4 while week 5 is also
            ' off, so its whole range is cleared.
            NewSchedRec.Days(i) = 0
          End If
        Next
      End If
    Next
  End Sub
  ''' <summary>
  ''' Reads all 32 day entries into NewSchedRec.Days. During full validation, an all-zero selection
  ''' fails, and the week selections are then updated from the days.
  ''' </summary>
  Private Function ValidatePropGroupDays(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
    Dim iSum As Integer
    Try
      Dim idx As Integer
      Dim ValidationFailed As Boolean

      For idx = 1 To 32
        ' The sum adds the stored CheckState values, so it is 0 only when every one of the 32
        ' items is unchecked.
        NewSchedRec.Days(idx) = CType(chklistSchedDaysOfMth.GetItemCheckState(idx - 1), Byte)
        iSum += NewSchedRec.Days(idx)
      Next

      If hWnd = IntPtr.Zero Then
        If iSum = 0 Then
          If Not Quiet Then
            cSPI.SPIMsgBox(SPI_Msg(1549) & SPI_Msg(1547), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
          End If
          ValidationFailed = True
        End If

        ' Called on every full validation, including when the check above has just failed.
        ModifyWeeksFromDays()
      End If

      If ValidationFailed Then Exit Function

      Return True  'Validation succeeded
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Function
End Class
