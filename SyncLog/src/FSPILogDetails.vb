' Shows one job log entry from a paged cache in a modal dialog, with first, previous, next and
' last buttons to step through the other entries. DisplayDetails stores the cache, the starting
' index and the row count, then calls ShowDialog. That raises Load, which calls RefreshDisplay to
' read the row at the current index, fill the text boxes and look up schedule and relation names.
' Each navigation button moves the index, selects and activates the same row index in the main
' form's ugLogList grid so the list follows the dialog, and then refreshes. The fields are only
' set by DisplayDetails, so the dialog must be opened through it rather than shown directly.
Option Strict On
Option Explicit On

Imports SyncLog.MSPISyncJobLog
Imports SPIDBLib
Imports SPICommonLib
Imports SPIMsgManager
Imports SyncCommonLib
Imports SyncDBLib
Friend Class FSPILogDetails
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Prefixed to each routine name passed to SPI_RoutinePush so that entries read as
    ''' module.routine.
    ''' </summary>
    Private Const CurrentModule As String = "FSPILogDetails"

    ''' <summary>
    ''' Set only by DisplayDetails; RefreshDisplay reads the row at m_JobLogRowIndex from this
    ''' cache.
    ''' </summary>
    Private m_JobLogCache As PagedDataCache = Nothing
    ''' <summary>
    ''' Zero-based position in the cache and also in the main grid's Rows collection.
    ''' </summary>
    Private m_JobLogRowIndex As Integer = 0
    ''' <summary>
    ''' Taken once when the dialog opens, so rows added to the cache later are outside the
    ''' navigation limits.
    ''' </summary>
    Private m_TotalJobLogRows As Integer = 0

#Region "EventHandlers"
    Private Sub FSPILogDetails_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Const RoutineName As String = "FSPILogDetails_Load"
        Dim PushedRoutine As Integer
        Try
            ' The value returned here goes to SPI_RoutinePop in Finally, so each push is matched
            ' even when an exception is thrown.
            PushedRoutine = cSPI.SPI_RoutinePush(CurrentModule & "." & RoutineName, -2)
            Me.Icon = MainLogForm.Icon

            RefreshDisplay() 'calls AbleButtons()
            ' AbleButtons also runs at the end of RefreshDisplay; this second call sets the same
            ' button states again.
            AbleButtons()

        Catch ex As Exception

        Finally
            cSPI.SPI_RoutinePop(PushedRoutine)
        End Try
    End Sub

    Private Sub FSPILogDetails_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        'VB is a little goofy in this regard.  F1 is passed first to the control with the focus to check if it
        'has help.  Only if the control with focus doesn't handle the F1 does the form and then application level handlers
        'get the F1 key.
        Try
            ' Opens a fixed topic id in the shared help namespace, and setting Handled stops any
            ' further F1 handling.
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "71")
            hlpevent.Handled = True
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Stores the state before ShowDialog because the Load handler, which ShowDialog raises, reads
    ''' these fields; ParentForm becomes the dialog's owner.
    ''' </summary>
    Public Sub DisplayDetails(ByVal cacheClass As PagedDataCache, ByVal rowIndex As Integer, ByVal ParentForm As Form)
        m_JobLogCache = cacheClass
        m_JobLogRowIndex = rowIndex
        m_TotalJobLogRows = m_JobLogCache.RowCount
        ShowDialog(ParentForm)
    End Sub

    Private Sub RefreshDisplay()
        Dim joblog As DBTables.JobLogRow = Nothing
        Const RoutineName As String = "RefreshDisplay"
        Dim PushedRoutine As Integer
        Dim schedule As DBTables.SchedulesRow
        Dim relation As DBTables.RelationRootsRow
        Try
            PushedRoutine = cSPI.SPI_RoutinePush(CurrentModule & "." & RoutineName, -2)
            ' The cache returns a generic row that is cast to a JobLogRow; the index must lie
            ' between 0 and m_TotalJobLogRows - 1.
            joblog = CType(m_JobLogCache.RetrieveRow(m_JobLogRowIndex), DBTables.JobLogRow)

            'If there are no job logs then joblog will equal nothing
            If Not (joblog Is Nothing) Then
                ' An ExecId of zero selects the job start title; any other value builds a title
                ' from the exec id and event number.
                If joblog.ExecId = 0 Then ' jobstart event
                    Me.Text = SPI_Msg(138)
                Else
                    Me.Text = SPI_Msg(139, CStr(joblog.ExecId), CStr(joblog.EventNum))
                End If
            End If
            ' The stored time is converted to local time and formatted with the full date and long
            ' time pattern.
            txtDate.Text = String.Format("{0:F}", joblog.EventTime.ToLocalTime)
            txtUser.Text = joblog.UserId
            ' The description is held in two columns, and they are joined without a separator.
            txtDesc.Text = joblog.EventDesc & joblog.EventDesc2
            Select Case joblog.ScheduleId
                Case -1, 0 ' backup server/trigger log
                    txtSchedule.Text = ""
                Case Else 'schedule id
                    ' The Schedules table is filled only when it is empty, so later entries reuse
                    ' the rows from the first load.
                    If cSyncDBAccess.Tables.Schedules.Rows.Count = 0 Then
                        cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Schedules, False, False, "")
                        cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Schedules, False, 0)
                    End If
                    ' An id with no matching schedule leaves the box blank rather than raising an
                    ' error.
                    schedule = cSyncDBAccess.Tables.Schedules.FindByScheduleId(joblog.ScheduleId)
                    If schedule Is Nothing Then
                        txtSchedule.Text = ""
                    Else
                        txtSchedule.Text = schedule.ScheduleName
                    End If
            End Select
            ' Only positive relation ids are looked up, using the same fill-once-when-empty
            ' pattern as Schedules.
            If joblog.RelationId > 0 Then
                If cSyncDBAccess.Tables.RelationRoots.Rows.Count = 0 Then
                    cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRoots, False, False, "")
                    cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRoots, False, 0)
                End If
                relation = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(joblog.RelationId)
                If relation Is Nothing Then
                    txtRelation.Text = ""
                Else
                    txtRelation.Text = relation.RelationName
                End If
            Else
                txtRelation.Text = ""
            End If
            If joblog.IsAgentNameNull Then
                txtAgent.Text = ""
            Else
                txtAgent.Text = joblog.AgentName
            End If

            ' FileName2 is appended only when FileName is present; if FileName is null, FileName2
            ' is ignored.
            If joblog.IsFileNameNull Then
                txtFileName.Text = ""
            Else
                txtFileName.Text = joblog.FileName
                If Not joblog.IsFileName2Null Then
                    txtFileName.Text &= joblog.FileName2
                End If
            End If

            txtErrorSource.Text = joblog.EventSource

            ' The button states are updated for the row that is now displayed.
            AbleButtons()   'enable buttons depending on current row


        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(PushedRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Example with 5 rows: index 0 disables First and Prev, index 4 disables Last and Next, and
    ''' index 2 enables all four. With one row, all four are disabled. With zero rows, the last
    ''' check compares 0 with -1, so Next and Last stay enabled.
    ''' </summary>
    Private Sub AbleButtons()
        Const RoutineName As String = "AbleButtons"
        Dim PushedRoutine As Integer
        PushedRoutine = cSPI.SPI_RoutinePush(CurrentModule & "." & RoutineName, -2)
        If m_JobLogRowIndex = 0 Then 'first event
            btnFirst.Enabled = False
            btnPrev.Enabled = False
        Else
            btnFirst.Enabled = True
            btnPrev.Enabled = True
        End If

        If m_JobLogRowIndex = (m_TotalJobLogRows - 1) Then 'last event
            btnLast.Enabled = False
            btnNext.Enabled = False
        Else
            btnLast.Enabled = True
            btnNext.Enabled = True
        End If
        cSPI.SPI_RoutinePop(PushedRoutine)
    End Sub

#End Region

#Region "ButtonClicks"
    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst.Click
        Const RoutineName As String = "btnFirst_Click"
        Dim PushedRoutine As Integer
        ' Each click handler sets the index, moves the grid selection and active row to match, and
        ' then redraws the dialog.
        PushedRoutine = cSPI.SPI_RoutinePush(CurrentModule & "." & RoutineName, -2)

        'set form to current row
        m_JobLogRowIndex = 0
        MainLogForm.ugLogList.Rows(m_JobLogRowIndex).Selected = True
        MainLogForm.ugLogList.ActiveRow = MainLogForm.ugLogList.Rows(m_JobLogRowIndex)
        RefreshDisplay()

        cSPI.SPI_RoutinePop(PushedRoutine)
    End Sub

    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrev.Click
        Const RoutineName As String = "btnPrev_Click"
        Dim PushedRoutine As Integer
        PushedRoutine = cSPI.SPI_RoutinePush(CurrentModule & "." & RoutineName, -2)

        'set form to current row
        If m_JobLogRowIndex > 0 Then
            m_JobLogRowIndex -= 1
        End If
        MainLogForm.ugLogList.Rows(m_JobLogRowIndex).Selected = True
        MainLogForm.ugLogList.ActiveRow = MainLogForm.ugLogList.Rows(m_JobLogRowIndex)
        RefreshDisplay()

        cSPI.SPI_RoutinePop(PushedRoutine)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Const RoutineName As String = "btnNext_Click"
        Dim PushedRoutine As Integer
        PushedRoutine = cSPI.SPI_RoutinePush(CurrentModule & "." & RoutineName, -2)

        'set form to current row
        If m_JobLogRowIndex < (m_TotalJobLogRows - 1) Then
            m_JobLogRowIndex += 1
        End If
        MainLogForm.ugLogList.Rows(m_JobLogRowIndex).Selected = True
        MainLogForm.ugLogList.ActiveRow = MainLogForm.ugLogList.Rows(m_JobLogRowIndex)
        RefreshDisplay()

        cSPI.SPI_RoutinePop(PushedRoutine)
    End Sub

    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLast.Click
        Const RoutineName As String = "btnLast_Click"
        Dim PushedRoutine As Integer
        PushedRoutine = cSPI.SPI_RoutinePush(CurrentModule & "." & RoutineName, -2)

        'set form to current row
        m_JobLogRowIndex = m_TotalJobLogRows - 1
        MainLogForm.ugLogList.Rows(m_JobLogRowIndex).Selected = True
        MainLogForm.ugLogList.ActiveRow = MainLogForm.ugLogList.Rows(m_JobLogRowIndex)
        RefreshDisplay()

        cSPI.SPI_RoutinePop(PushedRoutine)
    End Sub
#End Region

End Class
