Option Strict Off
Option Explicit On

Imports SyncCommonLib.SyncCommon

Friend Class FArchiveRuleInterval
    Inherits System.Windows.Forms.Form

    Const ModuleName As String = "FArchiveRuleInterval"

    Dim CurrentCount As Integer 'The #of units entered in the dialog
    Dim OrigCount As Integer 'The #of units the original RuleInterval had specfied
    Dim CurrentUnit As ArchiveRuleFlags 'The Unit entered in the dialog
    Dim OrigUnit As Integer 'The Unit the original RuleInterval had specified
    Dim CurrentMaxVer As Integer 'The max versions entered in the dialog
    Dim ForeverInterval As Boolean 'Is this the special "forever" interval?
    Dim CurrentRuleId As Integer 'The Rule this interval belongs to
    Dim CurrentInterval As Integer 'The Rule Interval being modified, if -1 if its a new tuple
    Private ArchiveRuleItem As SPIArchiveRuleItem 'Archive Rule Item Class
    Private ArchiveRuleForm As FArchiveRule
    Private Sub chkNeverEnds_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkNeverEnds.CheckStateChanged

        Try
            If chkNeverEnds.CheckState = CheckState.Checked Then
                'Cannot set numeric or unity of time now
                CurrentUnit = 0
                ' CurrentUnit 0 and CurrentCount 1 are the values the duplicate search compares
                ' for a never-ending interval.
                CurrentCount = 1
                nudCount.Enabled = False
                nudCount.BackColor = SystemColors.Control
                comboUnits.Enabled = False
            Else
                'Set numeric to min allowed and unit to default of 1 or whatever was selected before
                CurrentUnit = comboUnits.SelectedItem.DataValue
                CurrentCount = nudCount.Value
                nudCount.Enabled = True
                nudCount.BackColor = SystemColors.Window
                comboUnits.Enabled = True
            End If
        Catch exc As Exception
            ' Exceptions are reported here and not rethrown, so the dialog stays open.
            MSPIDesktop.AssertDebugNotify(exc, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    'Cancels all of the Rule Interval Information and returns
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' The rule item passed to Initialize is disposed here when it has no intervals, so the
        ' caller must not use it after such a cancel.
        If ArchiveRuleItem.NumIntervals = 0 Then
            ArchiveRuleItem.Dispose()
        End If
        Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim ThisRoutine As Integer
        Dim PlaceAge As Integer
        Dim IntervalText As String
        Dim i As Integer
        Dim Seconds As Double
        Dim Msg As String = ""
        Dim PrevVersions As Integer
        Try
            ThisRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("FArchiveRuleInterval.cmdOK_Click", -2)

            If chkNeverEnds.CheckState = CheckState.Unchecked Then
                'Validate the nudCount value
                If Not IsNumeric(Trim(nudCount.Text)) Then
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2515), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(2495), MsgBoxResult.Cancel)
                    nudCount.Focus()
                    Exit Try
                End If

                '  add verification that something is selected for count!
                If Len(CurrentCount) = 0 OrElse CurrentCount = 0 Then
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2527), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(2495), MsgBoxResult.Cancel)
                    nudCount.Focus()
                    Exit Try
                End If

                'also add verification that something is selected for Units
                If CurrentUnit = -1 Then
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2528), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(2529), MsgBoxResult.Cancel)
                    comboUnits.Focus()
                    Exit Try
                End If

                ' The combo items carry DataValues 1, 2, 4 and 8, and these must equal the
                ' ArchiveRuleFlags members tested here, or a valid choice falls through to the
                ' error below.
                If CurrentUnit = ArchiveRuleFlags.Day Then
                    ' Months are counted as 30 days and years as 365 days, e.g. 3 weeks = 3 *
                    ' 604800 = 1814400 seconds, and 2 months = 5184000 seconds.
                    Seconds = CurrentCount * 86400.0
                ElseIf CurrentUnit = ArchiveRuleFlags.Week Then
                    Seconds = CurrentCount * 604800.0
                ElseIf CurrentUnit = ArchiveRuleFlags.Month Then
                    Seconds = CurrentCount * 2592000.0
                ElseIf CurrentUnit = ArchiveRuleFlags.Year Then
                    Seconds = CurrentCount * 31536000.0
                Else
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2530), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(2533), MsgBoxResult.Cancel)
                    Exit Try
                End If
            Else
                ' With no end, the interval length is the span between two fixed date literals, so
                ' every never-ending interval gets the same number of seconds.
                Seconds = (#8/15/2089# - #1/1/1900#).TotalSeconds
            End If

            'numMaxVersions is the only control needed validation
            'validate the nudMaxVersions value
            If Not IsNumeric(Trim(nudMaxVersions.Text)) Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2515), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(2495), MsgBoxResult.Cancel)
                nudMaxVersions.Focus()

                Exit Try
            End If

            '  add verification that something is selected for count!
            If Len(CurrentMaxVer) = 0 Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2527), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(2495), MsgBoxResult.Cancel)
                nudMaxVersions.Focus()
                Exit Try
            End If

            'Verify the interval does not already exist 
            '(but if this is an existing interval, and the interval was not changed, don't check)
            If CurrentInterval <= 0 OrElse CurrentUnit <> OrigUnit OrElse CurrentCount <> OrigCount Then
                'It changed, see if it does already exist
                For i = 1 To ArchiveRuleItem.NumIntervals
                    ' A match needs both the count and the unit to be equal, so 7 days and 1 week
                    ' are not treated as duplicates.
                    If CurrentCount = ArchiveRuleItem.Item(i).NumberUnits AndAlso CurrentUnit = ArchiveRuleItem.Item(i).Units Then
                        'Existing interval, error
                        PlaceAge = ArchiveRuleItem.Item(i).DisplayEndingAge(Msg)
                        ' A result of -1 shows only the text from DisplayEndingAge, with no count
                        ' in front of it.
                        If PlaceAge = -1 Then
                            IntervalText = Msg
                        Else
                            IntervalText = PlaceAge & " " & Msg
                        End If
                        SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3116), IntervalText) & SPIMsgManager.SPI_Msg(3117), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(3118), MsgBoxResult.Cancel)
                        Exit Try
                    End If

                Next i
            End If

            'Create the interval and write it out to DB
            ' but first, if this is an existing rule, re-create the rule with new rule-intervals!!!
            'If the previous interval could not get instances archived because of a big structure and low max versions,
            'then we may need to use more versions to catch up
            If ArchiveRuleItem.NumIntervals > 0 Then
                ' The recent-versions value is always taken from the first interval, whichever
                ' interval is being edited.
                PrevVersions = ArchiveRuleItem.Item(1).RecentVersions
            Else
                PrevVersions = 1 'Reason for one is because -1 may cause instances never to archive
            End If
            ' An edited interval is not changed in place: the old entry is flagged for deletion
            ' and a new one is added with the entered values.
            If CurrentInterval > 0 Then
                ArchiveRuleItem.Item(CurrentInterval).DeleteRequested = True
                ArchiveRuleItem.Item(CurrentInterval).ClassChanged = True
                ArchiveRuleItem.ClassChanged = True
            End If
            ArchiveRuleItem.NewRuleInterval(Seconds, CurrentMaxVer, PrevVersions, CurrentUnit)
            ' The parent form selects the interval at the last index once the new one has been
            ' added.
            ArchiveRuleForm.SelInterval = ArchiveRuleItem.NumIntervals
            Close()

        Catch exc As Exception
            MSPIDesktop.AssertDebugNotify(exc, "", MsgBoxStyle.Critical)
        End Try

        ' This sits after End Try, so every Exit Try above still reaches it and the routine pushed
        ' at the start is always popped.
        SPIMsgManager.cSPI.SPI_RoutinePop(ThisRoutine)

    End Sub

    ''' <summary>
    ''' Must be called before the form loads. An IntervalIndex of 0 or less means a new interval,
    ''' and a positive value is the index of an existing one. The function returns True only if no
    ''' exception was raised.
    ''' </summary>
    Friend Function Initialize(ByRef RuleId As Integer, ByRef CallingForm As FArchiveRule, ByRef RuleItem As SPIArchiveRuleItem, Optional ByRef IntervalIndex As Integer = 0) As Boolean
        Dim ThisRoutine As Integer
        Try
            ThisRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("FArchiveRuleInterval.Initialize", -2)
            ArchiveRuleItem = RuleItem
            ArchiveRuleForm = CallingForm
            CurrentRuleId = RuleId
            CurrentInterval = IntervalIndex

            If CurrentInterval > 0 Then
                'This is an existing interval, fill in the correct variables for the subroutine to fill in
                CurrentUnit = ArchiveRuleItem.Item(CurrentInterval).Units
                CurrentCount = ArchiveRuleItem.Item(CurrentInterval).NumberUnits
                CurrentMaxVer = ArchiveRuleItem.Item(CurrentInterval).MaxVersions
                ' An interval without a unit never ends.
                ForeverInterval = (CurrentUnit = ArchiveRuleFlags.None)
            Else
                'This is a new interval, set some of the fields on the form to defaults
                comboUnits.SelectedIndex = 0
                CurrentUnit = 1
                CurrentCount = 1
                CurrentMaxVer = 2
            End If

            ' These are captured after the defaults, so a new interval starts out equal to them.
            OrigCount = CurrentCount
            OrigUnit = CurrentUnit
       
            Initialize = True
        Catch exc As Exception
            MSPIDesktop.AssertDebugNotify(exc, "", MsgBoxStyle.Critical)
        End Try
        SPIMsgManager.cSPI.SPI_RoutinePop(ThisRoutine)
        Exit Function
    End Function


    Private Sub comboUnits_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles comboUnits.SelectionChanged
        CurrentUnit = comboUnits.SelectedItem.DataValue
    End Sub

    Private Sub FArchiveRuleInterval_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ThisRoutine As Integer
        Try
            ThisRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("FArchiveRuleInterval.Form_Load", -2)

            Icon = MSPIDesktop.fDesktop.Icon

            ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active

            ' Controls are filled only for an existing interval. A new one keeps the designer
            ' values and the selection made in Initialize.
            If CurrentInterval > 0 Then

                'set the inputbox
                If CurrentUnit = ArchiveRuleFlags.Day Then
                    comboUnits.SelectedIndex = 0
                ElseIf CurrentUnit = ArchiveRuleFlags.Week Then
                    comboUnits.SelectedIndex = 1
                ElseIf CurrentUnit = ArchiveRuleFlags.Month Then
                    comboUnits.SelectedIndex = 2
                ElseIf CurrentUnit = ArchiveRuleFlags.Year Then
                    comboUnits.SelectedIndex = 3
                    'This used to be a 0 test.  When I changed these fields to enumeration I switched these to be
                    'specific enum values, rather than ordinals.  I also changed the index positions in the combobox
                    'in the form as well.
                ElseIf ForeverInterval Then
                    comboUnits.SelectedIndex = 0
                    CurrentUnit = ArchiveRuleFlags.None
                    chkNeverEnds.CheckState = CheckState.Checked
                Else
                    comboUnits.SelectedIndex = 0
                End If

                'Set Number
                nudCount.Value = CurrentCount

                'Set Max Versions
                nudMaxVersions.Value = CurrentMaxVer
            End If

        Catch exc As Exception
            MSPIDesktop.AssertDebugNotify(exc, "", MsgBoxStyle.Critical)
        End Try

        SPIMsgManager.cSPI.SPI_RoutinePop(ThisRoutine)
    End Sub

    Private Sub nudCount_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudCount.ValueChanged
        CurrentCount = nudCount.Value
    End Sub

    Private Sub nudCount_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudCount.Enter
        nudCount.SelectAll()
    End Sub

    Private Sub nudMaxVersions_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudMaxVersions.ValueChanged
        If IsNumeric(Trim(nudMaxVersions.Text)) Then
            ' A non-numeric text leaves CurrentMaxVer at its last value, and the string is
            ' converted implicitly because Option Strict is off.
            CurrentMaxVer = Trim(nudMaxVersions.Text)
        End If
    End Sub

    Private Sub nudMaxVersions_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudMaxVersions.Enter
        nudMaxVersions.SelectAll()
    End Sub

    Private Sub FArchiveRuleInterval_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            hlpevent.Handled = True
        Catch exc As Exception
            MSPIDesktop.AssertDebugNotify(exc, "", MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
