' Dialog that deletes sync log entries in one of three ways: by the current execution id, before a
' far-future date (which covers all entries), or older than a number of days. Load fills the
' detail-level combo and sets defaults from ExecId. The options handler enables the day count only
' for the third choice. The Delete handler builds parameterised SQL through cSyncCommon.GetSQL and
' runs it with cAdoNet. Each handler pairs SPI_RoutinePush with SPI_RoutinePop on every exit path.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports SPICommonLib.SPICommon
Imports SyncCommonLib
Imports SyncDBLib

Partial Friend Class FSPIDeleteLog
    Inherits System.Windows.Forms.Form
    '------------------------------------------------------------------------------
    '       Module: FSPIDeleteLog.Frm
    '
    '  Description: Delete Log dialog for FSPISyncJobLog
    '------------------------------------------------------------------------------


    '------------------------------------------------------------------------------
    '                         DECLARATION SECTION
    ' - Local constants, variables, and data type definitions
    '------------------------------------------------------------------------------
    Private Const CurrentModule As String = "FSPIDeleteLog"

    '-- Forces form to only allow numeric input
    Private Const ES_NUMBER As Integer = &H2000
    ''' <summary>
    ''' Set True only by the Cancel button and reset to False on Load, so the caller can read it
    ''' after the dialog closes.
    ''' </summary>
    Public Canceled As Boolean

    ''' <summary>
    ''' Flags the dialog as canceled before closing it; nothing is deleted.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Const CurrentRoutine As String = CurrentModule & ".cmdCancel_Click"
        Dim RoutineLevel As Integer

        RoutineLevel = cSPI.SPI_RoutinePush(CurrentRoutine)

        Canceled = True
        Close()

        Call cSPI.SPI_RoutinePop(RoutineLevel)
    End Sub

    ''' <summary>
    ''' Runs the deletes for the chosen option, shows a result message, refreshes the main job list
    ''' and closes; on any error it shows the error text and leaves the dialog open.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Const CurrentRoutine As String = CurrentModule & ".cmdDelete_Click"
        Dim RoutineLevel As Integer
        Dim strDelete As String
        Dim DetailLevel As Integer ' the new value for the detail level

        RoutineLevel = cSPI.SPI_RoutinePush(CurrentRoutine)

        On Error GoTo ErrorHandler

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Fallback used when no combo item is selected; Load normally preselects an item, so this
        ' applies only if the selection was cleared.
        DetailLevel = 100
        If cmbDetailLevel.SelectedIndex > -1 Then DetailLevel = cmbDetailLevel.SelectedItem.DataValue
        ' Option 0 deletes by the ExecId value together with the detail level.
        If optsDelete.CheckedIndex = 0 Then
            cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteLogByExecId, False, New Object() {ExecId, DetailLevel}), , , , , , False)
            strDelete = SPI_Msg(246)
        ElseIf optsDelete.CheckedIndex = 1 Then
            If chkExclude.CheckState = System.Windows.Forms.CheckState.Checked Then
                ' The fixed 1/1/2099 cutoff lies after any current timestamp, so this option uses
                ' the before-date statements to cover the whole log instead of an age limit.
                cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteLogBeforeDateExclude, False, New Object() {#1/1/2099#, DetailLevel}), , , , , , False)
                ' Execution rows are removed as well only when the chosen level is Severity_Lev2
                ' or higher; lower levels delete log entries alone.
                If DetailLevel >= EventSeverity.Severity_Lev2 Then cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteExecBeforeDate, False, New Object() {#1/1/2099#}), , , , , , False)
            Else
                cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteLogBeforeDate, False, New Object() {#1/1/2099#, DetailLevel}), , , , , , False)
                If DetailLevel >= EventSeverity.Severity_Lev2 Then cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteExecBeforeDate, False, New Object() {#1/1/2099#}), , , , , , False)
            End If
            strDelete = SPI_Msg(247)
        Else
            ' Checks the text, not Value, so a blank or non-numeric entry is caught before any
            ' delete runs.
            If Not IsNumeric(nudOlderDays.Text) Then
                Cursor.Current = System.Windows.Forms.Cursors.Default
                cSPI.SPIMsgBox(SPI_Msg(61), MsgBoxStyle.Exclamation, , MsgBoxResult.Cancel)
                ' Exit Sub skips the pop at the end of the method, so the routine level is popped
                ' here.
                Call cSPI.SPI_RoutinePop(RoutineLevel)
                Exit Sub
            End If
            If chkExclude.CheckState = System.Windows.Forms.CheckState.Checked Then
                ' Cutoff is UTC now minus the day count; for 30 days it is exactly 30 days before
                ' the current UTC time. It is computed again for each call, so the log and exec
                ' cutoffs can differ by the time between the two calls.
                cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteLogBeforeDateExclude, False, New Object() {Date.UtcNow.AddDays(-CDbl(nudOlderDays.Value)), DetailLevel}), , , , , , False)
                If DetailLevel >= EventSeverity.Severity_Lev2 Then cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteExecBeforeDate, False, New Object() {Date.UtcNow.AddDays(-CDbl(nudOlderDays.Value))}), , , , , , False)
            Else
                cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteLogBeforeDate, False, New Object() {Date.UtcNow.AddDays(-CDbl(nudOlderDays.Value)), DetailLevel}), , , , , , False)
                If DetailLevel >= EventSeverity.Severity_Lev2 Then cAdoNet.ExecuteCmd(cSyncCommon.GetSQL(SyncCommon.EvriNorSQL.DeleteExecBeforeDate, False, New Object() {Date.UtcNow.AddDays(-CDbl(nudOlderDays.Value))}), , , , , , False)
            End If
            strDelete = SPI_Msg(116, nudOlderDays.Text)
        End If

        ' The wait cursor is reset before the message box so the box does not show it.
        Cursor.Current = System.Windows.Forms.Cursors.Default
        cSPI.SPIMsgBox(strDelete, MsgBoxStyle.Information, , MsgBoxResult.Cancel)
        ' The main form's job list is reloaded so that deleted runs no longer appear.
        MainLogForm.RefreshJobList()

        Close()

        Call cSPI.SPI_RoutinePop(RoutineLevel)
        Exit Sub
        Resume

' The wait cursor is reset before the message, and the routine level is popped because the normal
' pop was skipped.
ErrorHandler:
        Cursor.Current = System.Windows.Forms.Cursors.Default
        cSPI.SPIMsgBox(SPI_Msg(63) & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, , MsgBoxResult.Cancel)
        Call cSPI.SPI_RoutinePop(RoutineLevel)
    End Sub

    ''' <summary>
    ''' Failures here are reported through SPI_AssertNotify, and the Finally block always pops the
    ''' routine level.
    ''' </summary>
    Private Sub FSPIDeleteLog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Const CurrentRoutine As String = CurrentModule & ".FSPIDeleteLog_Load"

        Dim RoutineLevel As Integer
        Dim warnItem As Infragistics.Win.ValueListItem

        Try

            RoutineLevel = cSPI.SPI_RoutinePush(CurrentRoutine)

            Canceled = False

            Icon = MainLogForm.Icon

            '--- Setup combo box
            cmbDetailLevel.Items.Clear()

            ' Each Add reassigns warnItem, so after this block it holds the last item added, the
            ' Severity_Err entry.
            warnItem = cmbDetailLevel.Items.Add(EventSeverity.Severity_Dbg, SPI_Msg(122))
            warnItem = cmbDetailLevel.Items.Add(EventSeverity.Severity_Lev1, SPI_Msg(123))
            warnItem = cmbDetailLevel.Items.Add(EventSeverity.Severity_Lev2, SPI_Msg(124))
            warnItem = cmbDetailLevel.Items.Add(EventSeverity.Severity_Lev3, SPI_Msg(3636))
            warnItem = cmbDetailLevel.Items.Add(EventSeverity.Severity_Stat, SPI_Msg(10))
            warnItem = cmbDetailLevel.Items.Add(EventSeverity.Severity_Err, SPI_Msg(125))

            ' The Severity_Err item becomes the default detail level.
            cmbDetailLevel.SelectedItem = warnItem

            '-- Enter default value
            nudOlderDays.Value = cAdoNet.ControlValueGet("PurgeLogInterval", 30)

            ' An ExecId of -1 preselects option 1, the far-future cutoff. An ExecId of 0 disables
            ' the exclude box and forces it unchecked.
            If ExecId = -1 Then
                optsDelete.CheckedIndex = 1

            ElseIf ExecId = 0 Then

                chkExclude.Enabled = False
                chkExclude.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

        Catch excep As Exception
            SPI_AssertNotify(excep)

        Finally
            Call cSPI.SPI_RoutinePop(RoutineLevel)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the current number so that typing replaces it rather than adding to it.
    ''' </summary>
    Private Sub nudOlderDays_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles nudOlderDays.Enter
        Const CurrentRoutine As String = CurrentModule & ".txtOlderDays_Enter"
        Dim RoutineLevel As Integer

        RoutineLevel = cSPI.SPI_RoutinePush(CurrentRoutine)

        nudOlderDays.SelectAll()

        Call cSPI.SPI_RoutinePop(RoutineLevel)
    End Sub

    ''' <summary>
    ''' Opens a fixed topic id in the common help namespace instead of the default help behaviour.
    ''' </summary>
    Private Sub FSPIDeleteLog_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested

        Try

            System.Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, System.Windows.Forms.HelpNavigator.TopicId, "69")

            ' Marked handled only after ShowHelp returns; on an exception the error is passed to
            ' DebugNotify and the event stays unhandled.
            hlpevent.Handled = True

        Catch excep As Exception

            cSyncCommon.DebugNotify(excep)

        End Try

    End Sub

    ''' <summary>
    ''' The day count and its label are enabled only while the third option (index 2) is selected.
    ''' </summary>
    Private Sub optsDelete_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optsDelete.ValueChanged
        Const CurrentRoutine As String = CurrentModule & ".optsDelete_ValueChanged"

        Dim RoutineLevel As Integer

        RoutineLevel = cSPI.SPI_RoutinePush(CurrentRoutine)

        nudOlderDays.Enabled = optsDelete.CheckedIndex = 2
        lblOlderDays.Enabled = nudOlderDays.Enabled

        Call cSPI.SPI_RoutinePop(RoutineLevel)

    End Sub
End Class
