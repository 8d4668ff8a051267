' Browses synchronization job runs recorded in the JobLog table and pages through the events of
' one run in a virtual grid. RefreshJobList fills cmbJobList with the runs that match the
' schedule, relation and date filters. Picking a run sets ExecId and calls RefreshLog, which
' builds an SPIJobLogDataRetriever and a PagedDataCache and sizes UltraDataSource1, so the grid
' pulls each cell through CellDataRequested. IgnoreUpdates keeps the combo's change handler quiet
' while lists are rebuilt. Window layout, column widths and detail level persist under the JobLog
' registry key, and a recent-database list persists under Options. SwitchDatabase reopens the
' connection and reloads both lists.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports SPICommonLib.SPICommon
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports SyncCommonLib
Imports SyncUtilLib
Imports Microsoft.Win32

''' <summary>
''' Holds no connection of its own: every query goes through the shared cAdoNet and cSyncDBAccess
''' objects, and Load registers this instance as MainLogForm.
''' </summary>
Friend Class FSPISyncJobLog
    Inherits System.Windows.Forms.Form

    Private Const ModuleName As String = "FSPISyncJobLog"

    ''' <summary>
    ''' True while code repopulates cmbJobList or restores settings; cmbJobList_SelectedIndexChanged
    ''' returns early while it is set, so programmatic selections do not start a second RefreshLog
    ''' on top of the one the caller runs itself.
    ''' </summary>
    Private IgnoreUpdates As Boolean
    Private ColErrorCodeWidth As Integer
    Private ColErrorSourceWidth As Integer
    ''' <summary>
    ''' Reset to empty by SwitchDatabase as soon as the previous database is closed.
    ''' </summary>
    Private m_LastDBGuid As String = ""

    'Details cache
    Private JobLogDataProvider As SPIJobLogDataRetriever = Nothing
    ''' <summary>
    ''' The provider is kept between reloads so a grid sort survives, and it is set to Nothing to
    ''' force a fresh one. The cache is replaced on every RefreshLog. Both CellDataRequested and the
    ''' details form read rows from the cache by grid row index.
    ''' </summary>
    Private JobLogCache As PagedDataCache = Nothing

    Private lvwColumnSorter As ListViewColumnSorter

    ''' <summary>
    ''' Image indexes for the EventTime cell, assigned in InitializeRow. Values follow declaration
    ''' order from Blank = 0 to ArchiveAttr = 10, so inserting or reordering members changes which
    ''' image each event row shows.
    ''' </summary>
    Private Enum IconIndex
        Blank = 0
        ActionAdd
        ActionReplace
        ActionDelete
        ActionAttrib
        ActionException
        ActionWarn
        ActionError
        ArchiveAdd
        ArchiveDelete
        ArchiveAttr
    End Enum

    ''' <summary>
    ''' Windows message 0x24, sent to a window to query its size limits; the S suffix makes the
    ''' literal a Short, which widens to Integer here.
    ''' </summary>
    Private Const WM_GETMINMAXINFO As Integer = &H24S
    ''' <summary>
    ''' A Win32 POINT: two 32-bit integers in X, Y order.
    ''' </summary>
    Private Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure
    ''' <summary>
    ''' Mirrors the Win32 MINMAXINFO layout, five points in the order Windows fills them, so field
    ''' order must not change if the structure is marshalled.
    ''' </summary>
    Private Structure MINMAXINFO
        Dim ptReserved As POINTAPI
        Dim ptMaxSize As POINTAPI
        Dim ptMaxPosition As POINTAPI
        Dim ptMinTrackSize As POINTAPI
        Dim ptMaxTrackSize As POINTAPI
    End Structure

    ''' <summary>
    ''' With no date picked, the 1/1/1900 lower bound lets every run through. A picked local time is
    ''' shifted to UTC, so 10:00 at UTC+2 is compared as 08:00.
    ''' </summary>
    Private ReadOnly Property JobStartDateFilter() As DateTime
        Get
            'Convert local time to UTC for comparing against UTC DB
            If (udtStartDate.Value IsNot Nothing) Then
                Return CDate(udtStartDate.Value).ToUniversalTime
            Else
                Return #1/1/1900#
            End If
        End Get
    End Property
    ''' <summary>
    ''' An empty picker yields 12/31/2078, a far-future bound that still lies inside the SQL Server
    ''' smalldatetime range, so no run is excluded by end date.
    ''' </summary>
    Private ReadOnly Property JobEndDateFilter() As DateTime
        Get
            'Convert local time to UTC for comparing against UTC DB
            If (udtEndDate.Value IsNot Nothing) Then
                Return CDate(udtEndDate.Value).ToUniversalTime
            Else
                Return #12/31/2078#
            End If
        End Get
    End Property

    ''' <summary>
    ''' 0 means "no schedule condition" to RefreshJobList. It is also the ScheduleId of the "(All
    ''' Schedules)" row that MRUDatabaseUpdate adds, so choosing that row and choosing nothing
    ''' behave the same.
    ''' </summary>
    Private ReadOnly Property JobScheduleFilter() As Integer
        Get
            If (ucSchedules.SelectedIndex = -1) Then
                Return 0
            End If
            Return ucSchedules.Value
        End Get
    End Property

    ''' <summary>
    ''' Same convention as JobScheduleFilter: 0 comes back both for no selection and for the
    ''' RelationId 0 placeholder row, and 0 adds no relation condition.
    ''' </summary>
    Private ReadOnly Property JobRelationFilter() As Integer
        Get
            If (ucRelations.SelectedIndex = -1) Then
                Return 0
            End If
            Return ucRelations.Value
        End Get
    End Property

    ''' <summary>
    ''' Option Strict Off lets the checked item's DataValue convert implicitly to EventSeverity.
    ''' Load preselects the item matching the stored DetailLevel, which defaults to 20.
    ''' </summary>
    Private ReadOnly Property LevelOfDetailsFilter() As SPICommon.EventSeverity
        Get
            Return uosLevelOfDetail.CheckedItem.DataValue
        End Get
    End Property

    ''' <summary>
    ''' Converted to UTC the same way as the run date filters and handed to the retriever as its
    ''' events start bound.
    ''' </summary>
    Private ReadOnly Property EventStartDateFilter() As DateTime
        Get
            'Convert local time to UTC for comparing against UTC DB
            If (udtEventStartDate.Value IsNot Nothing) Then
                Return CDate(udtEventStartDate.Value).ToUniversalTime
            Else
                Return #1/1/1900#
            End If
        End Get
    End Property

    ''' <summary>
    ''' Also shifted from local time to UTC; RefreshLog passes it to the retriever's
    ''' EventsEndDateFitler property.
    ''' </summary>
    Private ReadOnly Property EventEndDateFitler() As DateTime
        Get
            'Convert local time to UTC for comparing against UTC DB
            If (udtEventEndDate.Value IsNot Nothing) Then
                Return CDate(udtEventEndDate.Value).ToUniversalTime
            Else
                Return #1/1/1900#
            End If
        End Get
    End Property
    ''' <summary>
    ''' Builds a SQL LIKE pattern that matches the typed text anywhere in the name. Empty text gives
    ''' "%", and "*" wildcards become "%", so "*.doc" turns into "%%.doc%". RefreshLog turns a lone
    ''' "%" back into an empty string.
    ''' </summary>
    Private ReadOnly Property FileNameFilter() As String
        Get
            If (String.IsNullOrEmpty(txtEventFileName.Text)) Then
                Return "%"
            End If

            Return "%" & txtEventFileName.Text.Replace("*", "%") & "%"
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds cmbJobList from JobLog under the schedule, relation and run-date filters and then
    ''' loads the selected run's events. Only a nonzero SelectExecId that matches a listed ExecId
    ''' gets reselected; when nothing ends up selected, the loading label reports that no jobs were
    ''' found instead of calling RefreshLog.
    ''' </summary>
    Public Sub RefreshJobList(Optional ByRef SelectExecId As Integer = 0)
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim li As Infragistics.Win.ValueListItem
        Dim Fetch As String

        Dim Routine As Integer
        Try

            ' The handle from SPI_RoutinePush goes back to SPI_RoutinePop in Finally, keeping the
            ' trace stack balanced on every exit path.
            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.RefreshJobList", -2)
            IgnoreUpdates = True 'Don't run the Schedule Change Event
            Me.UseWaitCursor = True
            ugLogList.Visible = False
            lblLoading.Text = SPI_Msg(3632)    '"Retrieving Job List..."
            lblLoading.Visible = True
            ' Lets the hidden grid and the loading label repaint before the blocking query runs.
            Application.DoEvents()
            ' Jet has no two-argument ISNULL, so it uses IIF(ISNULL(...)) and & for concatenation,
            ' while SQL Server uses ISNULL with +. Both give the schedule name, or the relation
            ' name followed by " (Relation)" when the run has no schedule.
            If (cAdoNet.IsJet) Then
                Fetch = "Select IIF(ISNULL(ScheduleName), RelationName & ' (Relation)', ScheduleName)"
            Else
                Fetch = "Select ISNULL(ScheduleName, RelationName + ' (Relation)')"
            End If

            ' Only JobLog rows with EventSeverity 20 and EventCategory 1 become combo entries, one
            ' per row, and their ExecId ties them to the event rows RefreshLog shows. The LEFT
            ' JOINs keep runs whose schedule or relation row no longer exists.
            Fetch &= " AS JobName, EventTime, JobLog.ExecId " _
                & "FROM (JobLog LEFT JOIN Schedules ON Schedules.ScheduleId = JobLog.ScheduleId) " _
                & "LEFT JOIN RelationRoots ON JobLog.RelationId = RelationRoots.RelationId WHERE JobLog.EventSeverity = 20" _
                & " AND JobLog.EventCategory = 1"
            ' The filter ids are integers from the bound combos, so they are concatenated straight
            ' into the SQL text.
            If (JobScheduleFilter <> 0) Then
                Fetch &= " AND Schedules.ScheduleId = " & JobScheduleFilter
            End If
            If (JobRelationFilter <> 0) Then
                Fetch &= " AND RelationRoots.RelationId = " & JobRelationFilter
            End If
            ' SQLDateTime formats the UTC bounds for the active database. The ORDER BY groups
            ' entries by schedule, then relation, then time.
            Fetch &= " AND EventTime >= " & cAdoNet.SQLDateTime(JobStartDateFilter, False) _
                & " AND EventTime <= " & cAdoNet.SQLDateTime(JobEndDateFilter, False) _
                & " ORDER BY ScheduleName, RelationName, EventTime"
            cAdoNet.FillDataTable(Fetch, Nothing, CommandType.Text, 600, Nothing, Nothing, False, dt, 0, Nothing, Nothing, False)

            'Setting the index to 0 raises the selected index changed event which runs the initialization before we
            'Are done adding the elements
            cmbJobList.Items.Clear()

            ' Leading entry with value 0; no run has ExecId 0 because SelectExecId 0 is never
            ' matched below.
            li = cmbJobList.Items.Add(0, SPI_Msg(104))
            For Each dr In dt.Rows
                ' Display text is the job name, two spaces, and the UTC EventTime converted to
                ' local time in short "g" form, for example "Nightly  (3/4/2020 2:05 PM)".
                li = cmbJobList.Items.Add(CType(dr("ExecId"), Integer), cSPI.SPI_StringFromObj(dr("JobName")) & "  (" & CDate(dr("EventTime")).ToLocalTime.ToString("g") & ")")
                ' Selecting here fires the combo's change event, but IgnoreUpdates is still True,
                ' so the handler returns at once and the load happens explicitly below.
                If (CType(dr("ExecId"), Integer) = SelectExecId) Then
                    If (SelectExecId <> 0) Then
                        cmbJobList.SelectedItem = li
                    End If
                End If
            Next dr
            dt.Dispose()
            dt = Nothing
            IgnoreUpdates = False

            ' The change handler was suppressed during the fill, so ExecId is set and the log
            ' loaded here instead.
            If (cmbJobList.SelectedIndex >= 0) Then
                ExecId = cmbJobList.SelectedItem.DataValue
                RefreshLog()
            Else
                lblLoading.Text = SPI_Msg(3634)    '"No jobs found"
                lblLoading.Visible = True
            End If

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the grid for the current ExecId under the detail-level, event-date, file-event and
    ''' file-name filters. It reuses the existing provider unless it was set to Nothing, always
    ''' builds a new PagedDataCache, and in Finally shows the grid again, selecting the first row or
    ''' disabling Details when there are no rows.
    ''' </summary>
    Public Sub RefreshLog()
        Dim Routine As Integer

        Try
            Try
                Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.RefreshLog", -2)

                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ' Guards the combo's change handler while the grid is rebuilt; Finally clears it
                ' again.
                IgnoreUpdates = True 'Don't run the Schedule Change Event

                lblLoading.Text = SPI_Msg(3635)    '"Reloading Log ..."
                lblLoading.Text = SPI_Msg(3635)    '"Reloading Log ..."
                lblLoading.Visible = True
                ugLogList.Visible = False
                ' Dropping the old rows first stops the grid from asking the soon-replaced cache
                ' for cells during DoEvents.
                UltraDataSource1.Rows.Clear()
                Application.DoEvents()

                Dim mask As New StringBuilder
                ' File-event categories are only sent at info level or lower; above that the mask
                ' stays empty. With Adds and Replaces checked the mask is built as
                ' "ecAddFile,ecArchiveFile,ecReplaceFile," in their numeric forms before the
                ' trailing comma is removed.
                If (LevelOfDetailsFilter <= EventSeverity.edsInfo) Then
                    If (chkAdds.Checked) Then
                        mask.Append(CStr(EventCategory.ecAddFile) & "," & CStr(EventCategory.ecArchiveFile) & ",")
                    End If
                    If (chkAlters.Checked) Then
                        mask.Append(CStr(EventCategory.ecAlterFile) & "," & CStr(EventCategory.ecAlterArchFile) & ",")
                    End If
                    If (chkDeletes.Checked) Then
                        mask.Append(CStr(EventCategory.ecRemoveFile) & "," & CStr(EventCategory.ecUnarchiveFile) & ",")
                    End If
                    If (chkReplaces.Checked) Then
                        mask.Append(CStr(EventCategory.ecReplaceFile) & ",")
                    End If
                    If (mask.Length <> 0) Then
                        ' Removes the trailing comma that each Append leaves; an empty mask is
                        ' left empty.
                        mask.Remove(mask.Length - 1, 1)
                    End If
                End If


                ' The provider is rebuilt only after it is set to Nothing, on a job change, View Refresh or a
                ' detail refresh. Otherwise it is reused, so a header sort set in AfterSortChange
                ' survives a reload. Sort arrows are cleared so none is left showing from the
                ' previous provider.
                If (JobLogDataProvider Is Nothing) Then
                    ' A new provider is bound to the run in ExecId at creation, which is why a run
                    ' change sets JobLogDataProvider to Nothing first.
                    JobLogDataProvider = New SPIJobLogDataRetriever(ExecId, cAdoNet)
                    For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In ugLogList.DisplayLayout.Bands(0).Columns
                        col.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
                    Next
                End If

                With JobLogDataProvider
                    .LevelOfDetailFilter = LevelOfDetailsFilter
                    .EventsEndDateFitler = EventEndDateFitler
                    .EventsStartDateFilter = EventStartDateFilter
                    .FileEventsFilter = mask.ToString()
                    ' "%" means no name text was typed, so the retriever receives an empty string
                    ' rather than a match-everything pattern.
                    If (FileNameFilter = "%") Then
                        .FileNameFilter = ""
                    Else
                        .FileNameFilter = FileNameFilter
                    End If
                End With

                ' A fresh cache on every call discards pages fetched under the old filters or
                ' sort.
                JobLogCache = New PagedDataCache(JobLogDataProvider, 20, 5)

                ' The virtual data source only stores a row count; DataBind makes the grid fetch
                ' visible cells through CellDataRequested.
                UltraDataSource1.Rows.SetCount(JobLogDataProvider.RowCount)
                ugLogList.DataBind()

                cSPI.cSPILog.InsertMsg("List loading complete. Making visible. ", True, True)
            Catch ex As Exception
                cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
            End Try
        Finally
            ' Runs even after a failure, so the grid is never left hidden and the waiting state is
            ' always cleared.
            IgnoreUpdates = False
            lblLoading.Visible = False
            ugLogList.Visible = True
            ugLogList.Focus()
            If (ugLogList.Rows.Count <> 0) Then
                ugLogList.Rows(0).Selected = True
            Else
                cmdDetails.Enabled = False
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub
    ''' <summary>
    ''' Clicking the details button displays the information about the log in a new form.
    ''' </summary>
    Private Sub cmdDetails_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDetails.Click
        Dim Routine As Integer
        Dim LogDetails As FSPILogDetails
        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.cmdDetails_Click", -2)

            With ugLogList
                If (.Selected.Rows.Count = 0) Then
                    'No list items selected
                    Me.cmdDetails.Enabled = False
                    Exit Try
                End If
            End With

            LogDetails = New FSPILogDetails()
            LogDetails.DisplayDetails(JobLogCache, ugLogList.Selected.Rows(0).Index, Me)

            LogDetails.Dispose()
            LogDetails = Nothing

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(Routine)
    End Sub
    ''' <summary>
    ''' Handles user run selection. Details is disabled until the new grid selects a row, and both
    ''' early exits skip the reload.
    ''' </summary>
    Private Sub cmbJobList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbJobList.SelectionChanged
        Dim Routine As Integer

        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.cmbJobList_Click", -2)

            cmdDetails.Enabled = False

            If (IgnoreUpdates) Then Exit Try
            If (cmbJobList.SelectedIndex = -1) Then Exit Try

            'IgnoreUpdates prevents activity groupbox click events from firing when we update the check state
            'it's no longer of use since we're using an exclusive radio group and no event is fired 
            'however SIDP (Single item does not check for nested calls which can occur when a user double clicks
            'which will eat thier click if the event is fired while one is already taking place.
            IgnoreUpdates = True
            ExecId = cmbJobList.SelectedItem.DataValue
            ' Forces RefreshLog to build a provider for the new ExecId and to clear any sort
            ' arrows left from the previous run.
            JobLogDataProvider = Nothing

            RefreshLog()
            IgnoreUpdates = False
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(Routine)
    End Sub
    ''' <summary>
    ''' Saves window geometry, maximized state, four column widths and the filter pane's pin state
    ''' under the JobLog key. Bounds are written only in Normal state so a maximized or minimized
    ''' size never replaces the restored size, and a minimized window leaves the stored LogMaximize
    ''' unchanged.
    ''' </summary>
    Private Sub FSPISyncJobLog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim Routine As Integer
        Dim Reg As Microsoft.Win32.RegistryKey

        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.Form_Unload", -2)

            Reg = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\JobLog", True)
            If (Reg Is Nothing) Then
                Reg = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\JobLog")
                If (Reg Is Nothing) Then
                    cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\JobLog", True, False, -1, False, 0, 0, Nothing, "")
                    cSPI.SPI_ErrRaise() 'Throws an exception and does not return
                End If
            End If

            If (Me.WindowState = System.Windows.Forms.FormWindowState.Normal) Then
                Reg.SetValue("LogWidth", Me.Width)
                Reg.SetValue("LogHeight", Me.Height)
                Reg.SetValue("LogLeft", Me.Left)
                Reg.SetValue("LogTop", Me.Top)
            End If

            If (Me.WindowState = System.Windows.Forms.FormWindowState.Maximized) Then
                Reg.SetValue("LogMaximize", 1)
            ElseIf (Me.WindowState = System.Windows.Forms.FormWindowState.Normal) Then
                Reg.SetValue("LogMaximize", 0)
            End If

            ' Widths are read back in Load as each column's PreferredCellSize.
            Reg.SetValue("WidthDate", GetPreferredColumnWidth(ugLogList.DisplayLayout.Bands(0).Columns("EventTime")))
            Reg.SetValue("WidthDesc", GetPreferredColumnWidth(ugLogList.DisplayLayout.Bands(0).Columns("EventDesc")))
            Reg.SetValue("WidthAgent", GetPreferredColumnWidth(ugLogList.DisplayLayout.Bands(0).Columns("AgentName")))
            Reg.SetValue("WidthFileName", GetPreferredColumnWidth(ugLogList.DisplayLayout.Bands(0).Columns("FileName")))

            Reg.SetValue("FilterDockPinned", FilterDock.ControlPanes(0).Pinned)

            Reg.Close()

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(Routine)
    End Sub
    ''' <summary>
    ''' For example, an ActualCellSize width of 0 with a Width of 120 returns 120, while any nonzero
    ''' ActualCellSize width wins over Width.
    ''' </summary>
    Private Function GetPreferredColumnWidth(ByVal column As Infragistics.Win.UltraWinGrid.UltraGridColumn) As Integer
        'Prefer the RowLayoutColumnInfo.ActualCellSize over the width parameter when both are set
        'Observed behvaior:
        ' 1. If an update to column widths is made between loads it clobbers the autosetting
        ' 2. If a call to PerformAutoResize before it's saved, the next width value saved is 0 (bug in AutoSize)
        If (column.RowLayoutColumnInfo.ActualCellSize.Width <> 0) Then
            Return column.RowLayoutColumnInfo.ActualCellSize.Width
        End If
        Return column.Width
    End Function
    ''' <summary>
    ''' Initializes the shared cSPI and application state, closes the form if initialization fails,
    ''' then restores the recent-database list, window layout, column widths, pin state and detail
    ''' level before showing the form and loading the run list.
    ''' </summary>
    Private Sub FSPISyncJobLog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Dim AppInited As Boolean
        Dim Routine As Integer
        Dim Reg As Microsoft.Win32.RegistryKey

        Try
            ' cSPI must exist before anything else here, because every later call, including
            ' SPI_RoutinePush, goes through it.
            cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, SPI_ProductVersion(), SPI_AssemblyVersion(), True, 0)

            'If MigratePro is installed, load it instead of EvriNor.
            If (File.Exists(AppPath() & "MigratePro.exe") = True) Then
                cSPI.ProductName = "MigratePro"
                cSPI.SPI_ProductId = SPICommon.ProductIds.cMigratePro
            End If
            cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId & " SyncLog"

            MainLogForm = Me

            Dim AppInit As New AppInitialize
            If (AppInit.AppInit()) Then
                AppInited = True
            End If
            AppInit = Nothing

            ' Closes the form and the database if one was opened. Routine is still 0 at this
            ' point, and that is what reaches SPI_RoutinePop below.
            If (Not AppInited) Then
                Me.Close()
                MainLogForm = Nothing
                If (cAdoNet Is Nothing = False) Then
                    cAdoNet.CloseDB(False)
                End If
                Exit Try
            End If

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.Form_Load", -2)
            ' Keeps the combo handler quiet while saved settings are applied.
            IgnoreUpdates = True
            ' Load fills the menu from the registry, then Update moves the current database to the
            ' front and binds the schedule and relation filter combos.
            MRUDatabaseLoad()
            MRUDatabaseUpdate()

            Reg = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\JobLog", True)
            If (Reg Is Nothing) Then
                Reg = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\JobLog")
                If (Reg Is Nothing) Then
                    cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\JobLog", True, False, -1, False, 0, 0, Nothing, "")
                    cSPI.SPI_ErrRaise() 'Throws an exception and does not return
                End If
            End If
            ' Each missing value defaults to the designer's current size or position, so a first
            ' run keeps the design layout.
            Me.Width = Reg.GetValue("LogWidth", Me.Width)
            Me.Height = Reg.GetValue("LogHeight", Me.Height)
            Me.Left = Reg.GetValue("LogLeft", Me.Left)
            Me.Top = Reg.GetValue("LogTop", Me.Top)

            ' Keeps a restored window inside the working area vertically. With an area height of
            ' 1040, Top 900 and Height 400, 1300 exceeds 1040, so Top becomes (1040 - 400) \ 2 =
            ' 320. A window at least as tall as the area is pinned to Top 0 and given the area
            ' height.
            Dim screenBounds As Rectangle = Screen.FromHandle(Me.Handle).WorkingArea
            If (Me.Top + Me.Height > screenBounds.Height) OrElse (Me.Top < 0) Then
                If (Me.Height >= screenBounds.Height) Then
                    Me.Top = 0
                    Me.Height = screenBounds.Height
                Else
                    Me.Top = (screenBounds.Height - Me.Height) \ 2
                End If
            End If

            ' Horizontal counterpart. Width 1400 in a 1280-wide area sets Left 0 and Width 1280,
            ' while Left 1000 with Width 600 is recentred to (1280 - 600) \ 2 = 340.
            If (Me.Left + Me.Width > screenBounds.Width) OrElse (Me.Left < 0) Then
                If (Me.Width > screenBounds.Width) Then
                    Me.Left = 0
                    Me.Width = screenBounds.Width
                Else
                    Me.Left = (screenBounds.Width - Me.Width) \ 2
                End If
            End If

            If (CInt(Reg.GetValue("LogMaximize", 0)) <> 0) Then
                Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
            End If

            ' Only the widths are restored; height 0 leaves row height to the layout. Each default
            ' is the column's current Width.
            ugLogList.DisplayLayout.Bands(0).Columns("EventTime").RowLayoutColumnInfo.PreferredCellSize = New Drawing.Size(CType(Reg.GetValue("WidthDate", ugLogList.DisplayLayout.Bands(0).Columns("EventTime").Width), Integer), 0)
            ugLogList.DisplayLayout.Bands(0).Columns("EventDesc").RowLayoutColumnInfo.PreferredCellSize = New Drawing.Size(CType(Reg.GetValue("WidthDesc", ugLogList.DisplayLayout.Bands(0).Columns("EventDesc").Width), Integer), 0)
            ugLogList.DisplayLayout.Bands(0).Columns("AgentName").RowLayoutColumnInfo.PreferredCellSize = New Drawing.Size(CType(Reg.GetValue("WidthAgent", ugLogList.DisplayLayout.Bands(0).Columns("AgentName").Width), Integer), 0)
            ugLogList.DisplayLayout.Bands(0).Columns("FileName").RowLayoutColumnInfo.PreferredCellSize = New Drawing.Size(CType(Reg.GetValue("WidthFileName", ugLogList.DisplayLayout.Bands(0).Columns("FileName").Width), Integer), 0)

            FilterDock.ControlPanes(0).Pinned = CType(Reg.GetValue("FilterDockPinned", False), Boolean)

            Dim lod As SPICommon.EventSeverity
            ' FindByDataValue picks the option whose value equals the stored level, 20 by default.
            lod = CType(Reg.GetValue("DetailLevel", 20), Integer)
            uosLevelOfDetail.CheckedItem = uosLevelOfDetail.Items.ValueList.FindByDataValue(CInt(lod))
            Reg.Close()
            ' Showing the form before RefreshJobList lets the loading label appear while the run
            ' query executes.
            Me.Show()
            IgnoreUpdates = False

            ' ExecId is passed so a nonzero value already held is reselected once the list is
            ' built.
            RefreshJobList(ExecId)


        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(Routine)
    End Sub


    ''' <summary>
    ''' Shows the delete-log dialog. Any result other than Cancel reloads the run list without
    ''' reselecting, because runs may have been removed.
    ''' </summary>
    Public Sub menuEditDelLog()
        Dim Routine As Integer
        Dim JobLog As FSPIDeleteLog

        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.menuEditDelLog", -2)

            JobLog = New FSPIDeleteLog
            If (JobLog.ShowDialog <> System.Windows.Forms.DialogResult.Cancel) Then
                RefreshJobList()
            End If

            JobLog.Dispose()
            JobLog = Nothing
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(Routine)
    End Sub

    Public Sub menuFileExit()
        Dim Routine As Integer

        Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.menuFileExit", -2)
        Me.Close()
        cSPI.SPI_RoutinePop(Routine)
    End Sub

    ''' <summary>
    ''' Exports the current run, or all runs when ExecId is -1, as CSV at or above the chosen detail
    ''' level. The file is opened with VB file-number I/O, rows are fetched into a typed
    ''' JobLogDataTable, and WriteLine writes quoted, comma-separated fields. Finally closes the
    ''' file only if a number was obtained.
    ''' </summary>
    Public Sub menuFileExport()
        Dim i As Integer
        Dim rowJob As SyncDBLib.DBTables.JobLogRow
        Dim Routine As Integer
        Dim csvFormat As DBTables.JobLogDataTable = New DBTables.JobLogDataTable()
        Dim SaveAs As System.Windows.Forms.SaveFileDialog = New System.Windows.Forms.SaveFileDialog

        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.menuFileExport", -2)

            With SaveAs
                .DefaultExt = "csv"
                .FileName = cSPI.SPI_ProgramName
                .Title = SPI_Msg(164) '"Export Log To..."
                .Filter = "Comma separated values (*.csv)|*.csv|Text file (*.txt)|*.txt|All Files (*.*)|*.*"

                If (.ShowDialog <> System.Windows.Forms.DialogResult.OK) Then
                    Exit Sub
                End If
            End With

            ' An Exit Sub inside Try still runs Finally; i is still 0 there, so no file is closed.
            If (Len(SaveAs.FileName) = 0) Then Exit Sub

            ' FreeFile hands out the next unused file number. A 0 is treated as failure, and the
            ' message names the target file.
            i = FreeFile()
            If (i = 0) Then
                cSPI.SPIMsgBox(SPI_Msg(166, SaveAs.FileName), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                Exit Sub
            End If

            FileOpen(i, SaveAs.FileName, OpenMode.Output, OpenAccess.Write, OpenShare.Default, 16000)
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Application.DoEvents()

            Dim Fetch As String
            ' Both queries keep the same severity floor as the grid and order by EventTime, then
            ' EventNum.
            If (ExecId = -1) Then
                Fetch = "Select JobLog.* FROM JobLog WHERE EventSeverity >= " & LevelOfDetailsFilter _
                    & " ORDER BY EventTime, EventNum"
            Else
                Fetch = "Select JobLog.* FROM JobLog WHERE JobLog.ExecId = " & ExecId _
                    & " and EventSeverity >= " & LevelOfDetailsFilter _
                    & " ORDER BY EventTime, EventNum"
            End If

            ' Reinitializes the JobLog adapter only when the adapter for the active provider is
            ' missing or has no UpdateCommand. The outer test passes for non-SQL Server databases
            ' or a missing SQL adapter, and the inner test then passes for SQL Server or a missing
            ' OLE adapter. On Jet with a complete OLE adapter, the outer test is true and the
            ' inner test false, so nothing is rebuilt.
            If (Not cAdoNet.IsSqlServer OrElse cSyncDBAccess.daSQLJobLog Is Nothing OrElse cSyncDBAccess.daSQLJobLog.UpdateCommand Is Nothing) Then
                If (cAdoNet.IsSqlServer OrElse (cSyncDBAccess.daOleJobLog Is Nothing OrElse cSyncDBAccess.daOleJobLog.UpdateCommand Is Nothing)) Then
                    cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.JobLog)
                    cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.JobLog, True, True, "")

                    'Early versions of SPIADONet (before 5.0.5017.27570) did not support using
                    'VB6 Filenames as the return value for large strings.
                    If (cSyncDBAccess.Tables.JobLog.EventDescColumn.MaxLength > 65536) Then
                        ' Applied to all five long text columns at once, whenever the schema
                        ' reports EventDesc longer than 65536.
                        cSyncDBAccess.Tables.JobLog.EventDescColumn.MaxLength = 65536
                        cSyncDBAccess.Tables.JobLog.EventDesc2Column.MaxLength = 65536
                        cSyncDBAccess.Tables.JobLog.EventSourceColumn.MaxLength = 65536
                        cSyncDBAccess.Tables.JobLog.FileNameColumn.MaxLength = 65536
                        cSyncDBAccess.Tables.JobLog.FileName2Column.MaxLength = 65536
                    End If
                End If
            End If

            'Set the maxlength of the Export DataTable to match JobLogs
            csvFormat.EventSourceColumn.MaxLength = cSyncDBAccess.Tables.JobLog.EventSourceColumn.MaxLength
            ' DataColumn.MaxLength is enforced on each value stored, so the export table must
            ' allow at least the JobLog lengths or longer texts would fail the fill.
            csvFormat.EventDescColumn.MaxLength = cSyncDBAccess.Tables.JobLog.EventDescColumn.MaxLength
            csvFormat.EventDesc2Column.MaxLength = cSyncDBAccess.Tables.JobLog.EventDesc2Column.MaxLength
            csvFormat.FileNameColumn.MaxLength = cSyncDBAccess.Tables.JobLog.FileNameColumn.MaxLength
            csvFormat.FileName2Column.MaxLength = cSyncDBAccess.Tables.JobLog.FileName2Column.MaxLength

            cAdoNet.FillDataTable(Fetch, Nothing, CommandType.Text, 600, Nothing, Nothing, False, csvFormat, 0, Nothing, Nothing, False)

            ' Fourteen header names match the fourteen fields of each data row. EventDesc carries
            ' EventDesc and EventDesc2 joined, and UTCEventTime is written without conversion to
            ' local time, using the "G" format.
            WriteLine(i, "ExecId", "EventNum", "UTCEventTime", "EventSeverity", "EventCategory", "EventDesc", "AgentName", "FileName", "ErrNum", "ScheduleId", "RelationId", "EventSource", "UserId", "Flags")

            For Each rowJob In csvFormat.Rows

                'Write the filtered rows
                If (rowJob.EventSeverity >= LevelOfDetailsFilter) Then
                    Dim AgentName As String

                    ' A null AgentName is written as an empty field.
                    If (rowJob.IsAgentNameNull) Then
                        AgentName = ""
                    Else
                        AgentName = rowJob.AgentName
                    End If

                    WriteLine(i, rowJob.ExecId, rowJob.EventNum, rowJob.EventTime.ToString("G"), rowJob.EventSeverity,
                        rowJob.EventCategory, rowJob.EventDesc & rowJob.EventDesc2, AgentName, rowJob.FileName, rowJob.ErrNum,
                        rowJob.ScheduleId, rowJob.RelationId, rowJob.EventSource, rowJob.UserId, rowJob.Flags)

                End If
            Next rowJob

            csvFormat.Dispose()
            csvFormat = Nothing

            cSPI.SPIMsgBox(SPI_Msg(167), MsgBoxStyle.Information, "", MsgBoxResult.Cancel)

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            If (i <> 0) Then
                FileClose(i)
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
            SaveAs.Dispose()
            SaveAs = Nothing
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub

    Public Sub menuHelpAbout()
        Dim productText As String
        Dim Routine As Integer
        Dim fmAbout As FSPIAbout

        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.menuHelpAbout", -2)

            If (cSPI.SPI_ProductId = SPICommon.ProductIds.cMigratePro) Then
                productText = SPI_Msg(3994)         'MigratePro Synchronization Log is ©
            Else
                productText = SPI_Msg(3415)         'EvriNor Synchronization Log is ©
            End If

            fmAbout = New FSPIAbout()
            fmAbout.DisplayAbout(Me, cSPI.ProductName, productText, "1997-" & Year(Now).ToString, _
                SPI_ProductVersion() & " (" & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart & ")", _
                "", _
                "", _
                "")

            fmAbout.Dispose()
            fmAbout = Nothing

        Catch ex As Exception
            ' Reports through the attach-then-notify pair on cSPI rather than
            ' cSyncCommon.DebugNotify.
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        cSPI.SPI_RoutinePop(Routine)
    End Sub


    Public Sub menuHelpIndex()
        Try
            ' Each help command opens the help file named by cSyncCommon.HelpNamespace, differing
            ' only in the navigator used.
            System.Windows.Forms.Help.ShowHelpIndex(Me, cSyncCommon.HelpNamespace)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
    Public Sub menuHelpContents()
        Try
            System.Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TableOfContents)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub menuHelpSearch()
        ' Added to be consistent with the other forms (SyncMgr and FileFilters);
        ' previously, the "Help/Search..." menu item exited without doing anything
        '
        ' pszFile must be an empty string if you are using the HELP_FINDER command. Otherwise, you get this error:
        '       "Windows can not find SPISyncformats.chm ..."
        '
        Try
            System.Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.Find, "")
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub menuHelpUpdates()
        Try
            ' Process.Start with a URL string hands it to the shell, which opens it in the default
            ' browser; the address is built from the form's ProductName.
            Dim path As String = "http://vendor.example/" & Me.ProductName & "/download.asp"

            System.Diagnostics.Process.Start(path)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
    Public Sub menuHelpWeb()
        Try
            ' Same shell launch as menuHelpUpdates, with a site address built from ProductName.
            Dim path As String = "http://" & Me.ProductName & ".example"
            System.Diagnostics.Process.Start(path)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Remembers the selected run so RefreshJobList can reselect it; if that run no longer matches
    ''' the filters, the list is left without a selection.
    ''' </summary>
    Public Sub menuViewRefresh()
        Dim selectedExecId As Integer = 0
        If cmbJobList.SelectedItem IsNot Nothing Then
            selectedExecId = cmbJobList.SelectedItem.DataValue
        End If
        ' A new provider counts the run's events again.
        JobLogDataProvider = Nothing

        RefreshJobList(selectedExecId)
    End Sub

    'The _HelpRequested event is implemented here to launch a help page for each
    'form when the Context Sensitve Help button is clicked on the toolbar and the
    '<F1> key is pressed in place of the ShowHelp API.
    Private Sub FSPISyncJobLog_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        'this helpID is mapped in the .h file created from the .rtf file and
        'properly identified in the [MAP] section of the .hpj file

        Try
            'Call the Help API
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "61")
            ' Marking the event handled stops the default F1 processing after the topic is shown.
            hlpevent.Handled = True
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
#Region "ToolbarMgr"

    ''' <summary>
    ''' Dispatches toolbar and menu clicks by tool key. Unknown keys are reported rather than
    ''' ignored, and exceptions are attached and reported before the routine entry is popped in
    ''' Finally.
    ''' </summary>
    Private Sub ToolbarMgr_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles ToolbarMgr.ToolClick
        Dim Routine As Integer

        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.ToolBarMgr_ToolClick", -2)

            Select Case e.Tool.Key
                Case "menuHelpAbout"
                    menuHelpAbout()
                Case "menuHelpWeb"
                    menuHelpWeb()
                Case "menuHelpIndex"
                    menuHelpIndex()
                Case "menuHelpContents"
                    menuHelpContents()
                Case "menuHelpSearch"
                    menuHelpSearch()

                    'File menu
                Case "menuFileExit"
                    ' Closes directly instead of through menuFileExit, so no routine push is made
                    ' for it.
                    Me.Close()
                Case "menuFileExport"
                    menuFileExport()

                Case "menuEditDelLog"
                    menuEditDelLog()

                Case "menuViewRefresh"
                    menuViewRefresh()

                ' With no arguments SwitchDatabase always prompts for a database.
                Case "mnuFileDBOpen"
                    SwitchDatabase()
                ' Parses a recent-list entry in the form MRUDatabaseUpdate writes. "[SRV1] SyncDB"
                ' has "]" at index 5, so the server is "SRV1" and the trimmed remainder "SyncDB"
                ' is the SQL database. Text without a leading "[" is taken as a Jet path, and a
                ' "[" with no closing "]" leaves all three values empty, which makes
                ' SwitchDatabase prompt.
                Case "MRUList"
                    Dim UBoundIndex As Integer
                    Dim MRUTool As Infragistics.Win.UltraWinToolbars.ListTool
                    MRUTool = e.Tool
                    Dim MRUListItem As Infragistics.Win.UltraWinToolbars.ListToolItem = MRUTool.SelectedItem
                    Dim NewDB As String = ""
                    Dim NewSQL As String = ""
                    Dim NewServer As String = ""

                    If (CType(MRUListItem.Value, String).Substring(0, 1) = "[") Then
                        UBoundIndex = CType(MRUListItem.Value, String).IndexOf("]")
                        If (UBoundIndex > 0) Then
                            NewServer = CType(MRUListItem.Value, String).Substring(1, UBoundIndex - 1)
                            NewSQL = Trim(CType(MRUListItem.Value, String).Substring(UBoundIndex + 1))
                        End If
                    Else
                        NewDB = CType(MRUListItem.Value, String)
                    End If
                    SwitchDatabase(NewDB, NewSQL, NewServer)

                ' Clears any pending error first so the notice reports only the unknown key.
                Case Else
                    cSPI.SPI_ErrClear()
                    cSyncCommon.DebugNotify(SPI_Msg(3201) & e.Tool.Key, vbOKOnly, True, "", "", Nothing)
            End Select

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, False, "", "", Nothing)
        Finally
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub

#End Region

#Region "Database Menu Events"

    ''' <summary>
    ''' Closes the current database and opens another chosen through ValidateDB. On a validation
    ''' error or failed open it reconnects to the previous settings, and closes the form if even
    ''' that fails. The final block then reloads the run list and the recent-database list whatever
    ''' the outcome, with the form disabled and waiting until it ends.
    ''' </summary>
    Private Sub SwitchDatabase(Optional ByVal NewJetPath As String = "", Optional ByVal NewSQLDBName As String = "", Optional ByVal NewSQLServer As String = "")
        ' Request the user to specifiy a different database for the context of this session.
        Dim LastSQLServerInfo As String = ""
        Dim LastDatabaseName As String = ""
        Dim LastServerName As String = ""
        Dim SASUtil As SyncUtilLib.SPISyncUtil
        Dim PromptOption As SPISyncUtil.PromptOptions
        Dim Routine As Integer
        Dim Filters As Integer
        Dim ValidateMessage As String

        SASUtil = New SyncUtilLib.SPISyncUtil(cSPI)
        Try
            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.SwitchDatabase", -2)
            ' These three values are handed back to SaveConnectionInfo in the same Jet path,
            ' server and database order when reverting.
            LastSQLServerInfo = cAdoNet.JetPath
            LastDatabaseName = cAdoNet.SQLDBName
            LastServerName = cAdoNet.SQLServerName
            ' The change handler still runs, but it returns at its SelectedIndex check, so no log
            ' reload starts against a closing database.
            cmbJobList.SelectedIndex = -1
            ugLogList.Visible = False
            Me.Enabled = False
            Me.UseWaitCursor = True
            Application.DoEvents()
            ' Pending work is committed before the tables and connection are torn down.
            cAdoNet.CommitTransaction(True)
            'Close the reference database and clear out the internal datasets
            cSyncDBAccess.Tables.Clear()
            cAdoNet.CloseDB(False)
            m_LastDBGuid = ""

            cSyncDBAccess.DataAdapterFreeAll()
            ' A fresh DBTables keeps rows or schema from the old database out of the new one.
            cSyncDBAccess.Tables = New DBTables

            cSPI.SPI_ErrClear()
            PromptOption = SPISyncUtil.PromptOptions.promptalways
            Filters = SPISyncUtil.DBValFilter.cValDBAll
            ' A target from the recent list prompts only if it needs more input; the menu's open
            ' command passes nothing and always prompts.
            If (Len(NewJetPath) > 0 OrElse Len(NewSQLDBName) > 0) Then
                PromptOption = SPISyncUtil.PromptOptions.promptIfNeeded
            End If
            ValidateMessage = ""
            ' ValidateDB returns 0 on success, and any other value becomes the pending SPI error
            ' with the validation message as its description.
            cSPI.SPIErr_Number = SASUtil.ValidateDB(ValidateMessage, NewJetPath, NewSQLServer, NewSQLDBName, Filters, PromptOption)

            If (cSPI.SPIErr_Number <> 0) Then
                cSPI.SPIErr_Description = ValidateMessage
                Select Case cSPI.SPIErr_Number 'This is the code returned when the dialog is cancled
                    ' These two codes show no message box but still fall through to the reconnect
                    ' below.
                    Case 1001, -2147217842
                    Case Else
                        cSPI.SPIMsgBox(SPI_Msg(784, cSPI.SPIErr_Number.ToString, cSPI.SPIErr_Description), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                End Select
            Else
                'Save the connection information into the registry
                cAdoNet.SaveConnectionInfo(NewJetPath, NewSQLServer, NewSQLDBName)

                ' A 0 from OpenDatabase means the new database is open; Exit Try skips the revert
                ' and goes on to Finally and the reload block.
                If (cAdoNet.OpenDatabase("", False, True) = 0) Then
                    Exit Try
                End If
            End If

            'The database could not be opened.
            'Revert to the last valid string
            cAdoNet.CloseDB(False)
            cSyncDBAccess.DataAdapterFreeAll()
            cSyncDBAccess.Tables = New DBTables


            cAdoNet.SaveConnectionInfo(LastSQLServerInfo, LastServerName, LastDatabaseName)
            If (cAdoNet.OpenDatabase("", False, True) <> 0) Then 'Failed!
                cSPI.SPIMsgBox(SPI_Msg(786) & cSPI.SPIErr_Description & vbCrLf & vbCrLf & SPI_Msg(3184), MsgBoxStyle.Critical, "", MsgBoxResult.Cancel)
                Me.Close()
            End If
        Catch ex As Exception
            ' An exception anywhere above also triggers the reconnect, and a second exception
            ' during it closes the form.
            cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", ex)

            Try
                cAdoNet.SaveConnectionInfo(LastSQLServerInfo, LastServerName, LastDatabaseName)
                If (cAdoNet.OpenDatabase("", False, True) <> 0) Then 'Failed!
                    cSPI.SPIMsgBox(SPI_Msg(786) & cSPI.SPIErr_Description & vbCrLf & vbCrLf & SPI_Msg(3184), MsgBoxStyle.Critical, "", MsgBoxResult.Cancel)
                    Me.Close()
                End If
            Catch fatalerror As Exception
                cSPI.SPIMsgBox(SPI_Msg(786) & SPI_Msg(3184) & SPIException.SPI_ExceptionMessage(fatalerror), MsgBoxStyle.Critical, "", MsgBoxResult.Cancel)
                Me.Close()
            End Try
        Finally
            If (SASUtil IsNot Nothing) Then
                SASUtil.Dispose()
                SASUtil = Nothing
            End If
        End Try

        ' Update the DatabaseGUID to invalidate the data cache or reload if there wasn't an update.
        Try
            If (SASUtil IsNot Nothing) Then
                SASUtil.Dispose()
                SASUtil = Nothing
            End If

            ' Runs after both success and revert, so the combos and recent list always describe
            ' the database that is actually open.
            cSyncCommon.GetDatabaseGUID(True)
            RefreshJobList()
            MRUDatabaseUpdate()
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
            Me.Enabled = True
            cSPI.SPI_RoutinePop(Routine)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the recent-database menu from registry values DBMRU0 through DBMRU5, stopping at the
    ''' first missing or empty one, so there are at most six entries. Each item's key is its index,
    ''' its Value the raw entry, and its text the one-based position, for example "1 - [SRV1]
    ''' SyncDB".
    ''' </summary>
    Private Sub MRUDatabaseLoad()
        Dim MRUList As Infragistics.Win.UltraWinToolbars.ListToolItemsCollection
        Dim MRUToolItem As Infragistics.Win.UltraWinToolbars.ListToolItem

        Dim Reg As Microsoft.Win32.RegistryKey = Nothing
        Dim MRUPtr As Integer
        Dim DBPath As String
        Dim Routine As Integer
        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.MRUDatabaseLoad", -2)

            Reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Options", True)
            If (Reg Is Nothing) Then
                Reg = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Options")
                If (Reg Is Nothing) Then
                    cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\Options", True, False, -1, False, 0, 0, Nothing, "")
                    cSPI.SPI_ErrRaise() 'Throws an exception and does not return
                End If
            End If

            MRUList = CType(ToolbarMgr.Tools("MRUList"), Infragistics.Win.UltraWinToolbars.ListTool).ListToolItems
            MRUList.Clear()
            MRUPtr = 0
            Do
                DBPath = Reg.GetValue("DBMRU" & MRUPtr.ToString, "")
                If (Len(DBPath) <= 0) Then
                    Exit Do
                End If

                MRUToolItem = MRUList.Add(MRUPtr.ToString)
                MRUToolItem.Value = DBPath
                MRUToolItem.Text = (MRUPtr + 1).ToString & " - " & DBPath
                MRUPtr = MRUPtr + 1
            Loop While (MRUPtr <= 5)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            If (Reg IsNot Nothing) Then
                Reg.Close()
                Reg = Nothing
            End If
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub
    ''' <summary>
    ''' Puts the open database first in the recent list, then reloads and binds the schedule and
    ''' relation filter combos. Entries are compared case-insensitively, so a stored list of B, A, C
    ''' with A open becomes A, B, C and DBMRU3 to DBMRU5 are deleted. When A is already first, the
    ''' reorder is skipped but the combos are still rebound.
    ''' </summary>
    Private Sub MRUDatabaseUpdate()
        Dim MRUList As Infragistics.Win.UltraWinToolbars.ListToolItemsCollection
        Dim MRUToolItem As Infragistics.Win.UltraWinToolbars.ListToolItem
        Dim CurMRUItem As Integer
        ' Six slots, indexes 0 to 5, matching the six registry values.
        Dim MRUItem(5) As String
        Dim MRUPtr As Integer
        Dim CurDBPath As String
        Dim DBPath As String
        Dim Reg As Microsoft.Win32.RegistryKey = Nothing
        Dim Routine As Integer

        Try
            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.MRUDatabaseUpdate", -2)

            'Build the Connection string
            If (cAdoNet.IsSqlServer) Then
                ' Same "[server] database" form that ToolClick parses back when a recent entry is
                ' chosen.
                DBPath = "[" & cAdoNet.SQLServerName & "] " & cAdoNet.SQLDBName
            Else
                DBPath = cAdoNet.JetPath
            End If

            MRUList = CType(ToolbarMgr.Tools("MRUList"), Infragistics.Win.UltraWinToolbars.ListTool).ListToolItems
            ' Exit Try only skips the reorder; the second Try below still runs.
            If ((MRUList.Count > 0) AndAlso (String.Compare(CType(MRUList(0).Value, String), DBPath, True) = 0)) Then
                Exit Try
            End If

            Reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Options", True)
            If (Reg Is Nothing) Then
                Reg = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Options")
                If (Reg Is Nothing) Then
                    cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\Options", True, False, -1, False, 0, 0, Nothing, "")
                    cSPI.SPI_ErrRaise() 'Throws an exception and does not return
                End If
            End If

            'Add the file to the MRU list or reorder
            MRUItem(0) = DBPath
            ' CurMRUItem starts at 0, so stored entries fill slots 1 to 5 in their existing order
            ' and the loop ends once slot 5 is taken.
            For MRUPtr = 0 To UBound(MRUItem)
                CurDBPath = Reg.GetValue("DBMRU" & MRUPtr.ToString, "")
                ' Skips the entry equal to the current database so it is not listed twice.
                If ((Len(CurDBPath) > 0) AndAlso (String.Compare(CurDBPath, DBPath, True) <> 0)) Then
                    'Copy the item into the list.
                    CurMRUItem = CurMRUItem + 1
                    MRUItem(CurMRUItem) = CurDBPath
                    If (CurMRUItem >= UBound(MRUItem)) Then
                        Exit For
                    End If
                End If
            Next

            'Empty the list
            MRUList.Clear()

            'Repopulate
            For MRUPtr = 0 To 5
                If (Len(MRUItem(MRUPtr)) > 0) Then
                    Reg.SetValue("DBMRU" & MRUPtr.ToString, MRUItem(MRUPtr))
                    MRUToolItem = MRUList.Add(MRUPtr.ToString)
                    MRUToolItem.Value = MRUItem(MRUPtr)
                    MRUToolItem.Text = (MRUPtr + 1).ToString & " - " & MRUItem(MRUPtr)
                Else
                    'Not the full list, remove whatever might have been stored subsequent to this index
                    Reg.DeleteValue("DBMRU" & MRUPtr.ToString, False)
                End If
            Next
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            If (Reg IsNot Nothing) Then
                Reg.Close()
                Reg = Nothing
            End If
        End Try

        Try
            ' Constraints are relaxed while the lookup tables are refilled and the placeholder
            ' rows added.
            cSyncDBAccess.Tables.EnforceConstraints = False
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Schedules, False, False, "")
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Schedules, False, 0)
            ' Placeholder row with id 0; the filter properties treat 0 as "no condition", so it
            ' reads as all schedules.
            Dim NewSchedule As DBTables.SchedulesRow = cSyncDBAccess.Tables.Schedules.NewSchedulesRow()
            With NewSchedule
                .ScheduleId = 0
                .ScheduleName = SPI_Msg(4215) '"(All Schedules)"
            End With
            cSyncDBAccess.Tables.Schedules.AddSchedulesRow(NewSchedule)

            ucSchedules.DisplayMember = "ScheduleName"
            ucSchedules.ValueMember = "ScheduleId"
            ucSchedules.DataSource = cSyncDBAccess.Tables.Schedules
            ' Setting Value to 0 selects the placeholder, so a freshly opened database starts
            ' unfiltered.
            ucSchedules.Value = 0

            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRoots, False, False, "")
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRoots, False, 0)
            Dim NewRelation As DBTables.RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.NewRelationRootsRow()
            With NewRelation
                .RelationId = 0
                .RelationName = SPI_Msg(4216)
            End With
            cSyncDBAccess.Tables.RelationRoots.AddRelationRootsRow(NewRelation)

            ucRelations.DisplayMember = "RelationName"
            ucRelations.ValueMember = "RelationId"
            ucRelations.DataSource = cSyncDBAccess.Tables.RelationRoots
            ' Same as the schedule combo: RelationId 0 selects the "all" placeholder, leaving the
            ' relation filter off.
            ucRelations.Value = 0
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            ' In Finally so the status label reflects the open database even when loading the
            ' lookup tables failed.
            UpdateStatusPanels()
            cSPI.SPI_RoutinePop(Routine)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the database name with a tooltip giving the Jet path or "[server] database", each
    ''' tagged with its type. On Error Resume Next lets each line fail independently.
    ''' </summary>
    Private Sub UpdateStatusPanels()
        On Error Resume Next
        lblDatabase.Text = cAdoNet.DatabaseName
        If (cAdoNet.IsJet) Then
            ToolTip.SetToolTip(lblDatabase, cAdoNet.JetPath & " (Jet)")
        Else
            ToolTip.SetToolTip(lblDatabase, "[" & cAdoNet.SQLServerName & "] " & cAdoNet.SQLDBName & " (SQL)")
        End If
    End Sub
#End Region
#Region "Events"
    ''' <summary>
    ''' Clears the run selection before reloading so no run is reselected, then retracts the filter
    ''' flyout.
    ''' </summary>
    Private Sub cmdRefreshJobs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshJobs.Click
        Dim Routine As Integer
        Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.cmdRefreshJobs_Click", -2)
        cmbJobList.SelectedIndex = -1
        RefreshJobList()
        FilterDock.FlyIn(True)
        cSPI.SPI_RoutinePop(Routine)
    End Sub


    ''' <summary>
    ''' Stores the chosen detail level for the next Load, retracts the filter flyout and drops the
    ''' provider so sorting starts over. The log is reloaded only when a run is selected.
    ''' </summary>
    Private Sub cmdRefreshDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshDetails.Click
        Dim Reg As Microsoft.Win32.RegistryKey
        Dim Routine As Integer

        Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.cmdRefreshDetails_Click", -2)
        Reg = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\JobLog", True)
        If (Reg Is Nothing) Then
            Reg = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\JobLog")
            If (Reg Is Nothing) Then
                cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\JobLog", True, False, -1, False, 0, 0, Nothing, "")
                cSPI.SPI_ErrRaise() 'Throws an exception and does not return
            End If
        End If
        Reg.SetValue("DetailLevel", CInt(LevelOfDetailsFilter))
        Reg.Close()
        FilterDock.FlyIn(True)
        JobLogDataProvider = Nothing

        If (cmbJobList.SelectedIndex <> -1) Then
            RefreshLog()
        End If
        cSPI.SPI_RoutinePop(Routine)
    End Sub

    ''' <summary>
    ''' Clicking the loading text also retracts the filter flyout.
    ''' </summary>
    Private Sub lblLoading_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLoading.Click
        FilterDock.FlyIn(True)
    End Sub
#End Region

#Region "Details Cache"
    Private Sub UltraDataSource1_CellDataRequested(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDataSource.CellDataRequestedEventArgs) Handles UltraDataSource1.CellDataRequested
        ' Turning off caching makes the data source ask again on every access, so the
        ' PagedDataCache stays the only store.
        e.CacheData = False

        'The column key are named to be identical to DataColumns
        Dim dataColumnIndex As Integer = cSyncDBAccess.Tables.JobLog.Columns.IndexOf(e.Column.Key)

        'Don't request metadata columns that are gone from the TLV's data set
        If (dataColumnIndex <> -1) Then
            ' Grid row index and JobLog column index map straight onto the cache; grid columns
            ' with no matching JobLog column are left blank.
            e.Data = JobLogCache.RetrieveElement(e.Row.Index, dataColumnIndex)
        End If
    End Sub

    Private Sub ugLogList_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles ugLogList.AfterSelectChange
        Dim Routine As Integer

        Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.ugLogList_AfterSelectChange", -2)
        If (ugLogList.Selected.Rows.Count <> 0) Then
            cmdDetails.Enabled = True
        Else
            cmdDetails.Enabled = False
        End If
        cSPI.SPI_RoutinePop(Routine)
    End Sub

    ''' <summary>
    ''' Only the first sorted column is passed to the provider, which sorts at the source.
    ''' RefreshLog keeps this provider because it is not Nothing and builds a new cache, so the sort
    ''' reaches every row, not just the visible ones.
    ''' </summary>
    Private Sub ugLogList_AfterSortChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BandEventArgs) Handles ugLogList.AfterSortChange
        If (e.Band.SortedColumns Is Nothing = False) Then
            If (e.Band.SortedColumns.Count = 0) Then
                Exit Sub
            End If

            Dim columnKey As String = e.Band.SortedColumns.Item(0).Key
            Dim sortAscending As Boolean = e.Band.SortedColumns.Item(0).SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
            JobLogDataProvider.SortAscending = sortAscending
            JobLogDataProvider.SortColumn = columnKey
            RefreshLog()
        End If
    End Sub

    ''' <summary>
    ''' Selects the clicked row first so the grid's selection matches the row whose details are
    ''' shown.
    ''' </summary>
    Private Sub ugLogList_DoubleClickRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles ugLogList.DoubleClickRow
        Dim Routine As Integer
        Dim LogDetails As FSPILogDetails

        Try

            Routine = cSPI.SPI_RoutinePush("FSPISyncJobLog.ugLogList_DoubleClickRow", -2)

            e.Row.Selected = True

            LogDetails = New FSPILogDetails()
            LogDetails.DisplayDetails(JobLogCache, e.Row.Index, Me)

            LogDetails.Dispose()
            LogDetails = Nothing

        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares each row before display. It converts the UTC EventTime to local time, picks the
    ''' EventTime icon from severity and, for info rows, from event category, and merges both
    ''' description columns into EventDesc.
    ''' </summary>
    Private Sub ugLogList_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles ugLogList.InitializeRow
        'Nothing is displayed in the UI yet so any changes to the Cell value only affect the underlying value.
        'There are no NULLS from the UI.

        'Convert UTC datetime to local
        Dim etc As Infragistics.Win.UltraWinGrid.UltraGridCell = e.Row.Cells("EventTime")
        etc.Value = CType(e.Row.Cells("EventTime").Value, DateTime).ToLocalTime

        ' Every row starts with the Blank image, which stays for severities and categories not
        ' matched below.
        e.Row.Cells("EventTime").Appearance.Image = 0
        Dim flags As Integer = e.Row.Cells("EventSeverity").Value
        ' Error and operation-error share one icon. Among info rows, altering a file and altering
        ' an archived file also share ActionAttrib.
        If ((flags = EventSeverity.edsError) OrElse (flags = EventSeverity.edsOperationError)) Then 'Error
            e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionError
        ElseIf (flags = EventSeverity.edsWarning) Then
            e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionWarn
        ElseIf (flags = EventSeverity.edsException) Then
            e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionException
        ElseIf (flags = EventSeverity.edsInfo) Then
            Select Case CType(e.Row.Cells("EventCategory").Value, EventCategory)
                Case EventCategory.ecAddFile
                    e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionAdd
                Case EventCategory.ecReplaceFile
                    e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionReplace
                Case EventCategory.ecRemoveFile
                    e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionDelete
                Case EventCategory.ecAlterFile
                    e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionAttrib
                Case EventCategory.ecArchiveFile
                    e.Row.Cells("EventTime").Appearance.Image = IconIndex.ArchiveAdd
                Case EventCategory.ecUnarchiveFile
                    e.Row.Cells("EventTime").Appearance.Image = IconIndex.ArchiveDelete
                Case EventCategory.ecAlterArchFile
                    e.Row.Cells("EventTime").Appearance.Image = IconIndex.ActionAttrib
            End Select
        End If

        Dim description As String
        ' EventDesc2 continues EventDesc, so the two are joined into one displayed description.
        description = e.Row.Cells("EventDesc").Value.ToString()

        If (IsDBNull(description)) Then
            description = ""
        End If

        If Not IsDBNull(e.Row.Cells("EventDesc2").Value) Then
            description = description & e.Row.Cells("EventDesc2").Value.ToString()
        End If

        ' With no text, the low 16 bits of ErrNum are decoded as a Windows API error; &H80070005
        ' And &HFFFF gives 5, which SPI_DecodeAPIError turns into text. A 0 uses message 112
        ' instead.
        If (String.IsNullOrEmpty(description)) Then
            Dim errNum As Integer = e.Row.Cells("ErrNum").Value
            Dim ApiErrValue As SPICommonLib.WindowsAPIs.APIErrors = CType((errNum) And &HFFFF&, WindowsAPIs.APIErrors)
            If (ApiErrValue = 0) Then
                description = SPI_Msg(112)
            Else
                description = cSPI.SPI_DecodeAPIError(ApiErrValue)
            End If
        End If

        ' Line breaks become spaces so each description stays on one grid line.
        e.Row.Cells("EventDesc").Value = description.Replace(vbCrLf, " ")
    End Sub

#End Region


End Class 'FSPISyncJobLog
