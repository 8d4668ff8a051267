' A Windows Forms dialog for editing archive rules held in an SPIArchiveRuleSet: picking a rule
' from a combo box, listing its intervals, setting retention days and a most-recent-versions
' count, and adding, renaming or deleting rules and intervals. Edits go into the in-memory rule
' objects first. Handlers then call UpdateDatabase and LoadRules to write and reload, and
' FillRuleNames and RefreshRuleData to rebuild the combo box and the interval list. SelRuleId and
' SelInterval are the shared selection state that every handler reads and rewrites, and SkipEvents
' keeps the combo and list click handlers quiet while Load fills the controls. UpdateButtonState
' ties the Save button to the selected rule's ClassChanged flag. Closing the form writes whatever
' is still pending and disposes the rule set.
Imports SyncCommonLib.SyncCommon
Imports SPICommonLib.SPICommon


Friend Class FArchiveRule
    Inherits System.Windows.Forms.Form

#Region "Module variables"
    ''' <summary>
    ''' Prefix for the routine names passed to SPI_RoutinePush, which is paired with SPI_RoutinePop
    ''' at the end of each routine that uses it.
    ''' </summary>
    Const ModuleName As String = "FArchiveRule"

    ''' <summary>
    ''' Created in Load and disposed in Closed; every other method assumes it is set. Item(id) is
    ''' indexed by rule id and yields Nothing for ids with no rule, which the null checks below rely
    ''' on.
    ''' </summary>
    Dim RuleSet As SPIArchiveRuleSet

    ''' <summary>
    ''' True only while Load fills the controls, so the combo SelectionChanged and list Click
    ''' handlers return at once instead of prompting or refreshing.
    ''' </summary>
    Dim SkipEvents As Boolean

    ''' <summary>
    ''' ArchiveRuleId of the rule on display, 0 when none. It is public, and the name dialog
    ''' receives this form, because cmdNewRule expects a saved name to set it again.
    ''' </summary>
    Public SelRuleId As Integer
    ''' <summary>
    ''' One-based interval index that matches the Tag of a list row; 0 means no interval is
    ''' selected.
    ''' </summary>
    Public SelInterval As Integer

#End Region

#Region "Form events"

    ''' <summary>
    ''' Cancel also acts as Close. When the selected rule has unsaved changes, the form stays open:
    ''' Yes discards the changes, No keeps them. The combo and list handlers also call this to
    ''' discard edits.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Revert to previous save if rule was modified
            If SelRuleId <> 0 Then ' SelRead may be 0 if there are no rules yet defined
                If Not RuleSet.Item(SelRuleId) Is Nothing Then
                    If RuleSet.Item(SelRuleId).ClassChanged Then
                        ' If rule is NOT newly defined, then prompt "Do you wan't to abandon changes?"
                        Dim rv As MsgBoxResult = cSPI.SPIMsgBox(SPI_Msg(MsgID:=2486), MsgBoxStyle.YesNo, SPI_Msg(MsgID:=1932))
                        If rv = DialogResult.Yes Then
                            ' Reloading from the database discards the in-memory edits, and the
                            ' refresh redraws the controls from the reloaded data.
                            RuleSet.LoadRules()
                            RefreshRuleData(SelRuleId, SelInterval)
                        Else
                            Exit Sub
                        End If

                    Else
                        Me.Close()
                    End If
                Else
                    Me.Close()
                End If
            Else
                Me.Close()
            End If
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a rule by marking every interval for deletion and flagging the rule as changed, so
    ''' that UpdateDatabase picks the rule up. It then writes, reloads and moves the selection to
    ''' another rule.
    ''' </summary>
    Private Sub cmdDeleteRule_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdDeleteRule.Click
        Dim RuleIdx As Integer
        Dim Answer As Integer
        Try
            ' Defaults to Yes so that deletion goes ahead without a prompt when the confirm-delete
            ' option is off.
            Answer = MsgBoxResult.Yes
            ' Confirm deletion of rule
            If MSPIDesktop.cSyncCommon.optConfirmDelete Then
                Answer = cSPI.SPIMsgBox(SPI_Msg(MsgID:=2487), MsgBoxStyle.YesNo, SPI_Msg(MsgID:=2488))
            End If
            ' Delete the Archive Rule
            If Answer = MsgBoxResult.Yes Then
                ' Intervals are one-based, from 1 to NumIntervals.
                For RuleIdx = 1 To RuleSet.Item(SelRuleId).NumIntervals
                    RuleSet.Item(SelRuleId).Item(RuleIdx).DeleteRequested = True
                    RuleSet.Item(SelRuleId).Item(RuleIdx).ClassChanged = True
                Next
                RuleSet.Item(SelRuleId).ClassChanged = True
                RuleSet.UpdateDatabase()
                RuleSet.LoadRules()

                SelInterval = 1 ' Select first interval after deleting rule.

                ' The combo box still holds the rules as they were before the delete, because
                ' FillRuleNames has not run yet. With ids 3, 7 and 9, deleting 3 selects 7, and
                ' deleting 7 selects 3.
                If Me.comboRuleName.Items.Count > 0 Then
                    'Select next higher Archive Rule
                    If SelRuleId <> CInt(Me.comboRuleName.Items(0).DataValue) Then
                        SelRuleId = Me.comboRuleName.Items(0).DataValue
                    ElseIf Me.comboRuleName.Items.Count > 1 Then
                        SelRuleId = Me.comboRuleName.Items(1).DataValue
                    Else : SelRuleId = 0
                        SelInterval = 0
                        Me.comboRuleName.SelectedIndex = -1
                    End If
                Else : SelRuleId = 0
                    SelInterval = 0
                    Me.comboRuleName.SelectedIndex = -1
                End If

                ' The chosen id must still exist after the reload, or the form falls back to
                ' having no rule selected.
                If SelRuleId <> 0 Then
                    If RuleSet.Item(SelRuleId) Is Nothing Then
                        SelRuleId = 0
                        SelInterval = 0
                        Me.comboRuleName.SelectedIndex = -1
                    End If
                End If
                ' FillRuleNames rebuilds the combo without the deleted rule and resolves
                ' SelRuleId. RefreshRuleData then redraws the interval list for that rule.
                FillRuleNames(SelRuleId)
                RefreshRuleData(SelRuleId, SelInterval)
            End If

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
    End Sub


    ' -----------------------------------------------------------------------------
    '  Intervals - Edit
    ' -----------------------------------------------------------------------------
    Private Sub cmdEditInterval_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdEditInterval.Click

        Dim rtn As Integer
        Dim IntvlForm As FArchiveRuleInterval

        Const RoutineName As String = ModuleName & ".cmdEditInterval_Click"
        ' Every exit, including the GoTo out of the Try block, reaches Routine_Exit so that the
        ' RoutinePush is always popped.
        Try
            rtn = cSPI.SPI_RoutinePush(RoutineName)

            ' With no row selected there is nothing to edit, so the handler skips straight to the
            ' pop.
            If Me.lvwIntervals.SelectedItems.Count = 0 Then GoTo Routine_Exit

            Dim tmpRuleId As Integer = SelRuleId
            ' The Tag holds the one-based interval index set by RefreshRuleData.
            SelInterval = Me.lvwIntervals.SelectedItems(0).Tag

            IntvlForm = New FArchiveRuleInterval
            ' The dialog gets the rule object itself, so its edits land in RuleSet. UpdateDatabase
            ' then runs after the dialog however it was closed.
            IntvlForm.Initialize(SelRuleId, Me, RuleSet.Item(SelRuleId), SelInterval)
            IntvlForm.ShowDialog(Me)
            RuleSet.UpdateDatabase()
            ' Reloading makes the list show what the database now holds.
            RuleSet.LoadRules()

            RefreshRuleData(SelRuleId, SelInterval)
            ' A form shown with ShowDialog is not disposed on close, so it is disposed here.
            IntvlForm.Dispose()
            IntvlForm = Nothing

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

Routine_Exit:
        cSPI.SPI_RoutinePop(rtn)
    End Sub

    Private Sub cmdNewInterval_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdNewInterval.Click

        Dim rtn As Integer
        Dim IntvlForm As FArchiveRuleInterval

        Const RoutineName As String = ModuleName & ".cmdNewInterval_Click"
        ' Opens the interval dialog for the selected rule with index 0 instead of a selected
        ' interval. Afterwards it writes or drops the result depending on whether the rule ended
        ' up with any intervals.
        Try

            rtn = cSPI.SPI_RoutinePush(RoutineName)
            Dim tmpRuleId As Integer = SelRuleId
            IntvlForm = New FArchiveRuleInterval
            IntvlForm.Initialize(SelRuleId, Me, RuleSet.Item(SelRuleId), 0)
            IntvlForm.ShowDialog(Me)

            ' If the user canceled the new Intervals dialog, and it was the only Intervals in the Rule,
            ' select the first remaining rule, or zero if there is none.
            If RuleSet.Item(SelRuleId).NumIntervals = 0 Then
                RuleSet.LoadRules()
                If Me.comboRuleName.Items.Count > 0 Then
                    SelRuleId = Me.comboRuleName.Items(0).DataValue
                Else
                    SelRuleId = 0
                End If
            Else
                RuleSet.UpdateDatabase()
            End If

            ' Runs in both branches, so the list always reflects the reloaded data.
            RuleSet.LoadRules()
            RefreshRuleData(SelRuleId, SelInterval)
            IntvlForm.Dispose()
            IntvlForm = Nothing


        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(rtn)
    End Sub

    Private Sub cmdNewRule_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdNewRule.Click
        Dim rtn As Integer
        Dim RuleNameForm As FArchiveRuleName
        Dim NewRuleName As String = ""
        Dim IsInitialized As Boolean
        Dim tmpSelRuleId As Integer
        Const RoutineName As String = ModuleName & ".cmdNewRule_Click"

        Try

            ' Creating a rule takes two dialogs in a row: the name dialog, then the new-interval
            ' dialog, so that a new rule gets its first interval at once.
            rtn = cSPI.SPI_RoutinePush(RoutineName)
            ' Keeps the previous selection so it can be restored if no name is saved.
            tmpSelRuleId = SelRuleId
            ' Only a saved name sets SelRuleId again, however the dialog is closed.
            SelRuleId = 0
            ' Get name of new rule from user
            RuleNameForm = New FArchiveRuleName
            ' Rule id 0 asks the name dialog for a new rule rather than a rename.
            IsInitialized = RuleNameForm.Initialize(NewRuleName, 0, Me, RuleSet)
            RuleNameForm.Text = SPI_Msg(2489)
            RuleNameForm.ShowDialog(Me)
            RuleNameForm.Dispose()
            RuleNameForm = Nothing
            If SelRuleId <> 0 Then
                ' Select the defined Interval record
                ' as SelInterval
                ' select the new rule after it is created.
                Call cmdNewInterval_Click(cmdNewInterval, New System.EventArgs())
                ' cmdNewInterval may have moved SelRuleId to the first combo entry if the interval
                ' dialog was canceled. The combo is then rebuilt around whichever id remains.
                FillRuleNames(SelRuleId)

            Else ' user canceled New Rule dialog, and there is nothing in the RuleSet object to save
                ' Nothing was added to RuleSet, so restoring the old id is enough.
                SelRuleId = tmpSelRuleId
            End If

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(rtn)
    End Sub

    Private Sub cmdRemoveInterval_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdRemoveInterval.Click

        Dim Answer As Integer
        Dim WasLastIntervalOnLastRule As Boolean

        ' Removing the last interval of a rule removes the rule too, so that case gets its own
        ' prompt and then the same fallback selection as cmdDeleteRule.
        Try
            Answer = MsgBoxResult.Yes
            If (SelRuleId = 0) Or (SelInterval = 0) Then
                cSPI.SPIMsgBox(SPI_Msg(MsgID:=3111), , SPI_Msg(MsgID:=3112))
                ' Setting No skips every later step, so the handler ends after the message.
                Answer = MsgBoxResult.No
            End If
            If Answer = MsgBoxResult.Yes Then
                ' Confirm remove interval
                If MSPIDesktop.cSyncCommon.optConfirmDelete Then
                    Answer = cSPI.SPIMsgBox(SPI_Msg(MsgID:=2490), MsgBoxStyle.YesNo, SPI_Msg(MsgID:=2491))
                    'NOTE: If you delete the last interval record, then the rule will also be deleted.
                End If
                WasLastIntervalOnLastRule = False
                If Answer = MsgBoxResult.Yes Then
                    ' The count is read before the deletion is written. This extra prompt appears
                    ' even when the confirm-delete option is off, because Answer is still Yes at
                    ' that point.
                    If RuleSet.Item(SelRuleId).NumIntervals = 1 Then
                        Answer = cSPI.SPIMsgBox(SPI_Msg(MsgID:=2492), MsgBoxStyle.YesNo _
                                                , SPI_Msg(MsgID:=2488))
                        WasLastIntervalOnLastRule = True
                    End If
                End If
                If Answer = MsgBoxResult.Yes Then
                    RuleSet.Item(SelRuleId).Item(SelInterval).DeleteRequested = True
                    RuleSet.Item(SelRuleId).Item(SelInterval).ClassChanged = True
                    RuleSet.Item(SelRuleId).ClassChanged = True
                    RuleSet.UpdateDatabase()
                    RuleSet.LoadRules()

                    ' RefreshRuleData would also fall back to row 1 if this index no longer
                    ' existed.
                    SelInterval = 1 ' Select first interval after removing one.

                    ' Only in this case can the rule have disappeared. The combo still lists it,
                    ' which is why the next-rule choice compares against the old entries.
                    If WasLastIntervalOnLastRule Then
                        ' If the last intervals of a rule won't remove deleted archives from the archive location
                        ' until it is committed along with the delete request for that intervals.
                        If Me.comboRuleName.Items.Count > 0 Then
                            ' Select next higher Archive Rule
                            If SelRuleId <> CInt(Me.comboRuleName.Items(0).DataValue) Then
                                SelRuleId = Me.comboRuleName.Items(0).DataValue
                            ElseIf Me.comboRuleName.Items.Count > 1 Then
                                SelRuleId = Me.comboRuleName.Items(1).DataValue
                            Else : SelRuleId = 0
                                SelInterval = 0
                            End If
                        Else : SelRuleId = 0
                            SelInterval = 0
                        End If
                        If SelRuleId <> 0 Then
                            If RuleSet.Item(SelRuleId) Is Nothing Then
                                SelRuleId = 0
                                SelInterval = 0
                            End If
                        End If

                        ' The combo is rebuilt only when the rule may be gone. Otherwise the rule
                        ' and its combo entry stay as they are.
                        FillRuleNames(SelRuleId)
                    End If


                    RefreshRuleData(SelRuleId, SelInterval)
                End If

            End If

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub cmdRenameRule_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
        Handles cmdRenameRule.Click

        Dim rtn As Integer
        Dim NewRuleName As String
        Dim IsInitialized As Boolean
        Dim RuleNameForm As FArchiveRuleName

        Const RoutineName As String = ModuleName & ".cmdRenameRule_Click"

        ' Needs a selected rule. The Rename button is enabled only when the combo selection has a
        ' nonzero id, as set in UpdateButtonState.
        Try
            rtn = cSPI.SPI_RoutinePush(RoutineName)

            ' Get name of new rule from user
            NewRuleName = RuleSet.Item(SelRuleId).ArchiveRuleName
            RuleNameForm = New FArchiveRuleName
            ' Passing the current name and SelRuleId makes the name dialog edit an existing rule
            ' rather than create one.
            IsInitialized = RuleNameForm.Initialize(NewRuleName, SelRuleId, Me, RuleSet)
            RuleNameForm.Text = SPI_Msg(MsgID:=2493)
            RuleNameForm.ShowDialog(Me)
            RuleNameForm.Dispose()
            RuleNameForm = Nothing
            ' The combo is rebuilt to show the new name, with the same rule kept selected.
            FillRuleNames(SelRuleId)

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(rtn)
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click

        Dim rtn As Integer
        Dim IntervalId As Integer

        ' Validates both rule-level fields and copies them into the rule, then writes. It does not
        ' reload. Invalid input shows a message, focuses the field and saves nothing.
        Try
            rtn = cSPI.SPI_RoutinePush("FArchiveRule.cmdSave_Click")
            ' Make sure all rule-level data is saved
            If IsNumeric(Me.nudNumMostRecent.Text) Then
                For IntervalId = 1 To RuleSet.Item(SelRuleId).NumIntervals
                    ' The most-recent count is a rule-level setting, so the same value goes to
                    ' every interval.
                    RuleSet.Item(SelRuleId).Item(IntervalId).RecentVersions = CInt(Trim(Me.nudNumMostRecent.Text))
                Next
            Else
                cSPI.SPIMsgBox(SPI_Msg(MsgID:=2497), , SPI_Msg(MsgID:=2495))
                Me.nudNumMostRecent.Focus()
                GoTo Routine_Exit
            End If

            ' Zero retention is rejected. For example, 30 days is stored as 30 × SECONDS_PER_DAY
            ' seconds.
            If CInt(Me.nudArchiveRetention.Value) > 0 Then
                RuleSet.Item(SelRuleId).ArchiveRetention = CInt(Me.nudArchiveRetention.Value) * SECONDS_PER_DAY
            Else
                cSPI.SPIMsgBox(SPI_Msg(MsgID:=3113), , SPI_Msg(MsgID:=2495))
                Me.nudArchiveRetention.Focus()
                GoTo Routine_Exit
            End If

            RuleSet.UpdateDatabase()

            ' Refreshes the Save and Cancel state from the rule's ClassChanged flag now that the
            ' rule has been written.
            UpdateButtonState()

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

Routine_Exit:

        cSPI.SPI_RoutinePop(rtn)
    End Sub

    ' ------------------------------------------------------------------------
    '  Automatic event handlers
    ' ------------------------------------------------------------------------
    ' Detect when user selects a different rule from the combobox
    Private Sub comboRuleName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles comboRuleName.SelectionChanged

        ' Handles a change of rule in the combo box. SkipEvents suppresses it while Load fills the
        ' controls.
        If SkipEvents Then Exit Sub

        Dim Answer As MsgBoxResult
        Try

            ' SelRuleId still holds the old rule here, and the fields still show its values. So
            ' Yes saves the rule being left, and No discards its edits through cmdCancel, which
            ' asks once more before reloading.
            If (Me.comboRuleName.SelectedIndex > -1) AndAlso (SelRuleId <> CInt(Me.comboRuleName.SelectedItem.DataValue)) Then
                ' If the intervals for this rule aren't saved, then ask if user
                ' wants to save the current rule before switching to a different one.
                If Me.cmdSave.Enabled Then
                    Answer = cSPI.SPIMsgBox(SPI_Msg(MsgID:=2514), MsgBoxStyle.YesNo, SPI_Msg(MsgID:=2508))
                    If Answer = MsgBoxResult.Yes Then
                        ' Save current rule
                        Call cmdSave_Click(cmdSave, New System.EventArgs())
                    ElseIf Answer = MsgBoxResult.No Then
                        ' Cancel out of edit mode for this rule.
                        Call cmdCancel_Click(cmdCancel, New System.EventArgs())
                    End If
                End If
            End If

            ' Index -1 means the combo is empty or cleared, so no rule is selected.
            If Me.comboRuleName.SelectedIndex = -1 Then
                SelRuleId = 0
            Else
                SelRuleId = Me.comboRuleName.SelectedItem.DataValue
            End If
            ' Switching rules always starts at the first interval.
            SelInterval = 1
            RefreshRuleData(SelRuleId, SelInterval)

        Catch Excep As Exception
            MSPIDesktop.AssertDebugNotify(Excep, , MsgBoxStyle.Critical)
        End Try

    End Sub

    ' ------------------------------------------------------------------------
    '  Form events
    ' ------------------------------------------------------------------------
    Private Sub FArchiveRule_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim rtn As Integer

        Try
            rtn = cSPI.SPI_RoutinePush("FArchiveRule.Form_Load")
            ' Set inside the Try and cleared in Finally, so events are re-enabled even if loading
            ' fails.
            SkipEvents = True
            Me.Icon = MSPIDesktop.fDesktop.Icon
            Me.ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active

            ' Open RuleSet object
            RuleSet = New SPIArchiveRuleSet
            ' SelRuleId is public and may be preset by the caller. FillRuleNames then selects that
            ' rule, or the first rule when it is 0, and writes the result back through ByRef.
            RuleSet.LoadRules()

            ' Populate combobox with archive rule names
            FillRuleNames(SelRuleId)

            ' Populate controls based on selected rule
            RefreshRuleData(SelRuleId, SelInterval)

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            SkipEvents = False
            cSPI.SPI_RoutinePop(rtn)
        End Try
    End Sub

    Private Sub FArchiveRule_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Try
            ' Any changes still held in memory are written on close, including ones never saved
            ' with Save.
            If RuleSet IsNot Nothing Then
                RuleSet.UpdateDatabase()
                RuleSet.Dispose()
                RuleSet = Nothing
            End If



        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try


    End Sub

#End Region


#Region "Module Functions and Subroutines"

    Private Sub FillRuleNames(ByRef SelId As Integer)
        ' Rebuilds the combo from RuleSet and resolves SelId through ByRef. A 0 is first taken
        ' from the current combo selection if that rule still exists; otherwise the first rule is
        ' used. A SelId missing from the new list leaves the combo with no selection. For example,
        ' with ids 3 and 7, a SelId of 9 gives index -1.
        Const RoutineName As String = ModuleName & ".FillRuleNames"

        Dim iRuleId As Integer
        Dim TmpItem As Infragistics.Win.ValueListItem
        Dim rtn As Integer
        Dim SelectedItemIndex As Integer
        Try
            rtn = cSPI.SPI_RoutinePush(RoutineName)
            SelectedItemIndex = -1

            ' If selected rule Id is 0, then get it from the selected combo box item.
            If (SelId = 0) AndAlso (comboRuleName.SelectedIndex <> -1) Then
                SelId = comboRuleName.SelectedItem.DataValue
                ' If the selected rule was selected yet, then set to zero
                If (SelId <= RuleSet.RuleIdHigh) And (SelId >= RuleSet.RuleIdLow) Then
                    If RuleSet.Item(SelId) Is Nothing Then SelId = 0
                Else : SelId = 0
                End If
            End If

            Me.comboRuleName.Items.Clear()
            ' Rule ids are scanned in order, so the combo lists rules by ascending id. Gaps and
            ' rules with id 0 are skipped.
            For iRuleId = RuleSet.RuleIdLow To RuleSet.RuleIdHigh
                If Not RuleSet.Item(iRuleId) Is Nothing Then
                    If RuleSet.Item(iRuleId).ArchiveRuleId <> 0 Then
                        'populate combobox with item text and data value pairings.
                        TmpItem = Me.comboRuleName.Items.Add(RuleSet.Item(iRuleId).ArchiveRuleId, RuleSet.Item(iRuleId).ArchiveRuleName)
                    End If
                End If
            Next iRuleId

            If SelId = 0 Then
                If Me.comboRuleName.Items.Count > 0 Then
                    SelId = Me.comboRuleName.Items(0).DataValue
                    Me.SelRuleId = SelId
                    SelectedItemIndex = 0
                Else
                    Me.SelRuleId = 0
                    SelectedItemIndex = -1
                End If
            Else
                ' Set the selected index based on the drop down entry whose data value was equal to SelId.
                For iRuleId = 0 To Me.comboRuleName.Items.Count - 1
                    If CInt(comboRuleName.Items(iRuleId).DataValue) = SelId Then
                        SelRuleId = SelId
                        SelectedItemIndex = iRuleId
                    End If
                Next iRuleId
            End If
            ' SelRuleId is set before this, so the combo handler, if raised, sees no change of
            ' rule and does not prompt.
            Me.comboRuleName.SelectedIndex = SelectedItemIndex
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(rtn)
    End Sub

    '  --------------------------------------------------------------------------
    '
    '  --------------------------------------------------------------------------
    Private Sub RefreshRuleData(Optional ByRef SelId As Integer = 0, Optional ByRef SelIntvl As Integer = 1)
        ' Redraws the interval list and the two rule-level fields for rule SelId. It writes the
        ' rule id and interval index it actually used back through ByRef. When neither an id nor a
        ' combo selection is available, it only clears the list and the count, skipping the rest.
        Const RoutineName As String = ModuleName & ".RefreshRuleData"
        Dim rtn As Integer
        Dim tmpString As String
        Dim EndingAge As Integer
        Dim IntvlId As Integer
        Dim TmpItem As System.Windows.Forms.ListViewItem
        Dim intervalUnit As String = ""
        Dim TmpCol As System.Windows.Forms.ColumnHeader
        Try
            rtn = cSPI.SPI_RoutinePush(RoutineName)
            If SelId = 0 Then
                If comboRuleName.SelectedIndex <> -1 Then
                    SelId = comboRuleName.SelectedItem.DataValue
                Else
                    Me.lvwIntervals.SelectedItems.Clear()
                    Me.lvwIntervals.Items.Clear()
                    Me.nudNumMostRecent.Value = 0
                    ' Jumps to the Clean label inside the Try, so the routine pop still runs.
                    GoTo Clean
                End If
            End If

            With Me.lvwIntervals
                'Populate intervals listview
                .View = View.Details
                .LabelEdit = False
                .HideSelection = False
                .HeaderStyle = ColumnHeaderStyle.Clickable
                .FullRowSelect = True
                ' Columns are cleared and re-added on every call, so the two headers never pile
                ' up.
                .Items.Clear()
                .Columns.Clear()
                TmpCol = .Columns.Add(SPI_Msg(3114), 100, HorizontalAlignment.Center)
                TmpCol = .Columns.Add(SPI_Msg(3115), 50, HorizontalAlignment.Center)

                'Add each interval to the list
                For IntvlId = 1 To RuleSet.Item(SelId).NumIntervals
                    ' The code reads intervalUnit after the call as the unit text. A return of -1
                    ' means the row shows the unit text alone, with no number.
                    EndingAge = RuleSet.Item(SelId).Item(IntvlId).DisplayEndingAge(intervalUnit)
                    If EndingAge = -1 Then
                        tmpString = intervalUnit
                    Else
                        tmpString = CStr(EndingAge) & " " & intervalUnit
                    End If
                    TmpItem = .Items.Add(tmpString)
                    TmpItem.SubItems.Add(CStr(RuleSet.Item(SelId).Item(IntvlId).MaxVersions))
                    ' The Tag keeps the one-based index, which the edit and click handlers read
                    ' back as SelInterval.
                    TmpItem.Tag = IntvlId
                    If IntvlId = SelIntvl Then
                        TmpItem.Selected = True
                    End If
                    TmpItem = Nothing
                Next IntvlId
                ' If no row matched SelIntvl, select the first row and return SelIntvl as 1
                ' through ByRef. For example, a SelInterval of 5 on a rule with 3 intervals shows
                ' row 1 selected and sets SelInterval to 1.
                If RuleSet.Item(SelId).NumIntervals > 0 Then
                    If .SelectedItems.Count = 0 Then
                        .Items(0).Selected = True
                        SelIntvl = 1
                    End If
                End If
            End With
            ' Update fields in the selected properties tab
            If Me.lvwIntervals.SelectedItems.Count > 0 Then
                ' Setting Value raises the control's ValueChanged handler, which copies this count
                ' to every interval of the rule.
                Me.nudNumMostRecent.Value = RuleSet.Item(SelId).Item(CInt(Me.lvwIntervals.SelectedItems(0).Tag)).RecentVersions
            Else
                Me.nudNumMostRecent.Value = 0
            End If
            ' Seconds are converted back to whole days; CInt rounds to the nearest integer.
            ' Setting Value also raises the retention ValueChanged handler, which writes the value
            ' into the rule.
            Me.nudArchiveRetention.Value = CInt(RuleSet.Item(SelId).ArchiveRetention / SECONDS_PER_DAY) 'Convert seconds value to days value

            'Auto size columns in list view
            MSPIDesktop.cForms.lvwAutoSizeColumns(Me.lvwIntervals, True, True)

            'check enable save menu item
            Call UpdateButtonState()
Clean:
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(rtn)
    End Sub

    Private Sub UpdateButtonState()
        ' Save is enabled only while the selected rule has unsaved changes, and Cancel's text
        ' switches with it. If SelRuleId names a rule that no longer exists, both are left as they
        ' were.
        Try
            If SelRuleId = 0 Then
                Me.cmdSave.Enabled = False
                Me.cmdCancel.Text = SPI_Msg(MsgID:=8)
            ElseIf Not RuleSet.Item(SelRuleId) Is Nothing Then
                If RuleSet.Item(SelRuleId).ClassChanged Then
                    Me.cmdSave.Enabled = True
                    Me.cmdCancel.Text = SPI_Msg(MsgID:=3)
                Else
                    Me.cmdSave.Enabled = False
                    Me.cmdCancel.Text = SPI_Msg(MsgID:=8)
                End If
            End If
            If Me.comboRuleName.SelectedIndex <> -1 Then
                ' The rule-level buttons follow the combo selection: Delete needs a nonzero rule
                ' id, and Rename, New Interval and Remove Interval copy its state. Edit needs a
                ' selected list row.
                Me.cmdDeleteRule.Enabled = Not (CInt(Me.comboRuleName.SelectedItem.DataValue) = 0)
            Else
                Me.cmdDeleteRule.Enabled = False
            End If
            Me.cmdRenameRule.Enabled = Me.cmdDeleteRule.Enabled
            Me.cmdNewInterval.Enabled = Me.cmdDeleteRule.Enabled
            Me.cmdRemoveInterval.Enabled = Me.cmdDeleteRule.Enabled
            Me.cmdEditInterval.Enabled = (Me.lvwIntervals.SelectedItems.Count > 0)
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)

        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Edits go into the in-memory rule at once and are not written to the database until a save or
    ''' close. A value of 0, which Save refuses, is not stored.
    ''' </summary>
    Private Sub nudArchiveRetention_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudArchiveRetention.ValueChanged
        ' The SelRuleId guard keeps a 0 id from reaching Item. For example, 45 days is stored as
        ' 45 × SECONDS_PER_DAY.
        If Me.SelRuleId > 0 AndAlso CInt(Me.nudArchiveRetention.Value) > 0 Then _
         RuleSet.Item(SelRuleId).ArchiveRetention = CInt(Me.nudArchiveRetention.Value) * SECONDS_PER_DAY
        UpdateButtonState()
    End Sub

    Private Sub nudArchiveRetention_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudArchiveRetention.Enter
        ' Selecting the text on entry lets typing replace the value instead of adding to it.
        Me.nudArchiveRetention.SelectAll()
    End Sub

    Private Sub nudNumMostRecent_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudNumMostRecent.ValueChanged
        Dim IntervalId As Integer

        ' This runs for user edits and also when RefreshRuleData sets Value, writing the one count
        ' to every interval of the rule.
        If SelRuleId > 0 Then
            For IntervalId = 1 To RuleSet.Item(SelRuleId).NumIntervals
                RuleSet.Item(SelRuleId).Item(IntervalId).RecentVersions = CInt(Me.nudNumMostRecent.Value)
            Next
        End If
        UpdateButtonState()
    End Sub

    Private Sub nudNumMostRecent_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudNumMostRecent.Enter
        Me.nudNumMostRecent.SelectAll()
    End Sub

    Private Sub lvwIntervals_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwIntervals.DoubleClick
        ' The index is set here, and the edit handler then reads the list selection again itself.
        SelInterval = Me.lvwIntervals.SelectedItems(0).Tag
        Call cmdEditInterval_Click(Me.cmdEditInterval, e)
    End Sub

    Private Sub lvwIntervals_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwIntervals.Click
        Dim Answer As MsgBoxResult
        ' Clicking a different row while Save is enabled prompts the same way as switching rules.
        ' SelInterval still holds the old row, so Yes saves and No discards the current state
        ' before the new row is taken.
        If SkipEvents Then Exit Sub
        Try


            If (Me.lvwIntervals.SelectedItems.Count > 0) AndAlso (SelInterval <> CInt(Me.lvwIntervals.SelectedItems(0).Tag)) Then
                ' If the intervals are modified and not saved,
                ' then ask if user wants to save the modified intervals before switching to a different one.
                If Me.cmdSave.Enabled Then
                    Answer = cSPI.SPIMsgBox(SPI_Msg(MsgID:=2507), MsgBoxStyle.YesNo, SPI_Msg(MsgID:=2508))
                    If Answer = MsgBoxResult.Yes Then
                        ' Save current rule
                        Call cmdSave_Click(cmdSave, New System.EventArgs())
                    ElseIf Answer = MsgBoxResult.No Then
                        ' Cancel out of edit mode for this rule.
                        Call cmdCancel_Click(cmdCancel, New System.EventArgs())
                    End If
                End If
            End If

            If Me.lvwIntervals.SelectedItems.Count = 0 Then
                ' A click that leaves no row selected sets 0. RefreshRuleData then selects row 1
                ' and writes 1 back into SelInterval through ByRef.
                Me.SelInterval = 0
            Else
                Me.SelInterval = Me.lvwIntervals.SelectedItems(0).Tag
            End If
            RefreshRuleData(SelRuleId, SelInterval)
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub FArchiveRule_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            ' F1 opens help topic id "0" in the configured help namespace. Marking the event
            ' Handled stops default help processing.
            Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            hlpevent.Handled = True

        Catch excep As System.Exception
            MSPIDesktop.AssertDebugNotify(excep, , MsgBoxStyle.Critical)

        End Try
    End Sub

End Class
