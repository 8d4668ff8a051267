Option Strict Off
Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' Edits one TInterval. Validating handlers write control values into WorkInterval as the user
''' leaves each control, and OK passes WorkInterval to MonitorClass.SaveInterval.
''' </summary>
Friend Class FMonitorInterval
	Inherits System.Windows.Forms.Form


    Private MonitorClass As SyncMonitor
    Private WorkInterval As SyncCommonLib.SyncCommon.TInterval

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' cmdCancel has CausesValidation off, so no Validating handler runs and edits in the
        ' focused control never reach WorkInterval.
        Me.Close()
    End Sub
    ''' <summary>
    ''' Saves off the changes to the event before closing the dialog.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim fInvalid As Boolean
        Dim bCancel As Boolean
        Dim i As Integer
        Dim bClose As Boolean

        Try
            ' Weekdays is indexed 1 to 7 while the list is indexed 0 to 6. Each day stores its
            ' CheckState as an integer.
            For i = 1 To 7
                WorkInterval.Weekdays(i) = CInt(chkWeekdays.GetItemCheckState(i - 1))
            Next

            fInvalid = False
            ' fInvalid ends True once any day is Checked. If it is still False, no day was checked
            ' and the save is skipped.
            For i = 1 To 7
                If fInvalid = False Then
                    If WorkInterval.Weekdays(i) <> CInt(CheckState.Checked) Then
                        fInvalid = False
                    Else
                        fInvalid = True
                    End If
                End If
            Next i

            If fInvalid = False Then
                'Notify the user that all weekdays cannot be blank
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(990))
                bCancel = True
            End If

            If Not bCancel Then
                ' The dialog closes only when SaveInterval returns True. A refused save or an
                ' exception leaves it open.
                bClose = MonitorClass.SaveInterval(WorkInterval)
            End If

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            If bClose Then
                Me.Close()
            End If
        End Try
    End Sub

    Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
        Dim i As Integer

        For i = 0 To 6
            chkWeekdays.SetItemCheckState(i, CheckState.Checked)
        Next i
    End Sub

    Private Sub comboFilterFileSize_SelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles comboFilterFileSize.SelectionChanged
        ' The size is edited while a skip direction (DataValue 1 or -1) is chosen; the list is
        ' sorted by text, so the items are told apart by their values, not their places.
        nudFilterFileSize.Enabled = comboFilterFileSize.SelectedItem IsNot Nothing AndAlso CInt(comboFilterFileSize.SelectedItem.DataValue) <> 0
    End Sub

    ''' <summary>
    ''' Generic statement for when the user navigates off this control.  This
    ''' logs the change to the control to the settings.  
    ''' </summary>
    Private Sub comboFilterFileSize_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles comboFilterFileSize.Validating
        Try
            If Me.comboFilterFileSize.SelectedIndex <> -1 Then
                If CInt(Me.comboFilterFileSize.SelectedItem.DataValue) = 0 Then
                    Me.WorkInterval.FilterFileSize = 0
                    Me.nudFilterFileSize.Value = 0
                Else
                    ' The sign of FilterFileSize carries the direction from the item's DataValue
                    ' (1 or -1), and the magnitude is kept. For example, -2048 with DataValue 1
                    ' becomes 2048. A stored 0 stays 0 until the size editor is validated.
                    Me.WorkInterval.FilterFileSize = Math.Abs(Me.WorkInterval.FilterFileSize) * CInt(Me.comboFilterFileSize.SelectedItem.DataValue)
                End If
            Else
                Me.WorkInterval.FilterFileSize = 0
                Me.nudFilterFileSize.Value = 0
                Me.comboFilterFileSize.Value = 0
            End If
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex,, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub comboPriority_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles comboPriority.Validating
        If comboPriority.SelectedIndex = -1 Then
            WorkInterval.PriorityID = 0
        Else
            ' DataValue holds the PriorityId, and the first item's value is 0.
            WorkInterval.PriorityID = CInt(comboPriority.SelectedItem.DataValue)
        End If
    End Sub

    ''' <summary>
    ''' Passes in the moninterval class, so save and validate
    ''' functions can be executed.  Populates all fields with
    ''' current values that are filled in.
    ''' </summary>
    Friend Function Initialize(ByRef Interval As SyncCommonLib.SyncCommon.TInterval, ByRef CallingClass As SyncMonitor) As Boolean
        Dim i As Integer
        Dim bRtn As Boolean
        Dim vli As Infragistics.Win.ValueListItem

        Try
	        MonitorClass = CallingClass


	        'Populate the controls with correct values
            Me.Icon = MSPIDesktop.fDesktop.Icon
            Me.ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active

	        ' StartTime and EndTime are seconds after midnight added to a fixed base date. Only
	        ' TimeOfDay is read back.
	        dtpStartTime.DateTime = New Date(599266080000000000).AddSeconds(Interval.StartTime)
	        dtpEndTime.DateTime = New Date(599266080000000000).AddSeconds(Interval.EndTime)

	        WorkInterval.Initialize()
            
            Dim vleP As Infragistics.Win.UltraWinEditors.UltraComboEditor = Me.comboPriority
            vleP.Items.Clear()
            vli = New Infragistics.Win.ValueListItem()
            vli.DataValue = 0
            vli.DisplayText = SPIMsgManager.SPI_Msg(7)
            vleP.Items.Add(vli)
            ' The value-0 item stays selected unless a priority row matches Interval.PriorityID.
            vleP.SelectedItem = vli

	        For Each dsPRow As SyncDBLib.DBTables.PriorityDefinitionsRow In MSPIDesktop.cSyncDBAccess.Tables.PriorityDefinitions.Rows
                vli = New Infragistics.Win.ValueListItem()
                vli.DataValue = dsPRow.PriorityId
                vli.DisplayText = dsPRow.PriorityName
                vleP.Items.Add(vli)

		        If Interval.PriorityID = dsPRow.PriorityId Then
                    vleP.SelectedItem = vli
		        End If
	        Next
            vleP = Nothing

            Dim vleF As Infragistics.Win.UltraWinEditors.UltraComboEditor = Me.comboFilterFileSize
            vleF.Items.Clear()
            vli = New Infragistics.Win.ValueListItem()
            vli.DataValue = 0
            vli.DisplayText = SPIMsgManager.SPI_Msg(999)
            vleF.Items.Add(vli)
            ' The sign of FilterFileSize picks the item: 0 picks this one, positive picks
            ' DataValue 1, negative picks DataValue -1.
            If Interval.FilterFileSize = 0 Then vleF.SelectedItem = vli

            vli = New Infragistics.Win.ValueListItem()
            vli.DataValue = 1
            vli.DisplayText = SPIMsgManager.SPI_Msg(1000)
            vleF.Items.Add(vli)
            If Math.Sign(Interval.FilterFileSize) = 1 Then vleF.SelectedItem = vli

            vli = New Infragistics.Win.ValueListItem()
            vli.DataValue = -1
            vli.DisplayText = SPIMsgManager.SPI_Msg(1001)
            vleF.Items.Add(vli)
            If Math.Sign(Interval.FilterFileSize) = -1 Then vleF.SelectedItem = vli
            vleF = Nothing

            'Except multiple by 1024, because in database everything is stored as bytes
            Me.nudFilterFileSize.MaxValue = 100000000
            ' Stored bytes are shown as whole KB, with direction left to the combo. For example,
            ' -1536 bytes shows as 1.
            Me.nudFilterFileSize.Value = Math.Abs(Interval.FilterFileSize) \ 1024

            Me.nudFilterFileSize.Enabled = Interval.FilterFileSize <> 0

	        For i = 1 To 7
                ' Integer values map onto CheckState: 0 is Unchecked, 1 is Checked, 2 is
                ' Indeterminate.
                chkWeekdays.SetItemCheckState(i - 1, CType(Interval.Weekdays(i), CheckState))
	        Next
            ' WorkInterval is assigned after the controls are filled, so the edits work on
            ' Interval.Copy.
            WorkInterval = Interval.Copy

	        bRtn = True

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

		' Returns False if any step above throws.
		Initialize = bRtn
    End Function

    ''' <summary>
    ''' Selects all text in the numeric edit on enter.
    ''' </summary>
    Private Sub nudFilterFileSize_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles nudFilterFileSize.Enter
        Me.nudFilterFileSize.SelectAll()
    End Sub
    ''' <summary>
    ''' Generic statement for when the user navigates off this control.  This
    ''' logs the change to the control to the settings.
    ''' </summary>
    Private Sub nudFilterFileSize_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles nudFilterFileSize.Validating
        Dim lFactor As Integer

        Try
            If CInt(Me.nudFilterFileSize.Value) = 0 Then
                Me.WorkInterval.FilterFileSize = 0
                'Reset file size combo box to no filtering when value = 0 is entered
                Me.comboFilterFileSize.Value = 0
            Else
                'Reset file size combo to <, if it isn't currently set 
                If Me.comboFilterFileSize.SelectedItem Is Nothing OrElse CInt(Me.comboFilterFileSize.SelectedItem.DataValue) = 0 Then Me.comboFilterFileSize.Value = 1

                lFactor = CInt(Me.comboFilterFileSize.SelectedItem.DataValue)
                ' The 1024L makes the multiplication Long. For example, 5 KB with factor -1 gives
                ' -5120.
                Me.WorkInterval.FilterFileSize = CInt(Me.nudFilterFileSize.Value) * 1024L * lFactor
            End If
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex,, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Generic statement for when the user navigates off this control.  This
    ''' logs the change to the control to the settings.  
    ''' </summary>
    Private Sub dtpStartTime_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles dtpStartTime.Validating
        ' 1:00 PM gives 46800.
        WorkInterval.StartTime = Me.dtpStartTime.DateTime.TimeOfDay.TotalSeconds

        ' Re-runs the end check so EndTime is adjusted against the new StartTime.
        dtpEndTime_Validating(dtpEndTime, New System.ComponentModel.CancelEventArgs(False))
    End Sub

    ''' <summary>
    ''' Generic statement for when the user navigates off this control.  This
    ''' logs the change to the control to the settings.  
    ''' </summary>
    Private Sub dtpEndTime_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dtpEndTime.Validating
        WorkInterval.EndTime = Me.dtpEndTime.DateTime.TimeOfDay.TotalSeconds

        'Start = 1pm, End = 10am.
        'End time is earlier than start time, so need to adjust
        'the endtime up another day (86400 seconds).
        If WorkInterval.EndTime < WorkInterval.StartTime Then
            ' 10:00 AM gives 36000 + 86400 = 122400.
            WorkInterval.EndTime = WorkInterval.EndTime + 86400
        End If
    End Sub

    Private Sub FMonitorInterval_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = MSPIDesktop.fDesktop.Icon
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex,, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FMonitorInterval_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            Call Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "76")
            hlpevent.Handled = True
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub cmdInvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInvert.Click
        Dim i As Integer

        For i = 0 To 6
            chkWeekdays.SetItemChecked(i, Not chkWeekdays.GetItemChecked(i))
        Next i
    End Sub
End Class
