Imports SyncDBLib

''' <summary>
''' The main form: the schedulers of the database (the AgentLogons rows of the scheduler program)
''' with the state of the scheduler service on each computer, and the commands on them. Grid row n
''' shows SchedulerRows(n); an edited cell is written into that row and Save writes the rows back.
''' </summary>
Friend Class FSPISchedMgr

    Const ModuleName As String = "FSPISchedMgr"

    ' The account last given through Logon, handed to the dialog again the next time.
    Private m_UserId As String = ""
    Private m_Password As String = ""

    Private Sub FSPISchedMgr_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, SPI_ProductVersion(), SPI_AssemblyVersion(), True, SPICommon.AgentPgmIDs.cNone)
        fDesktop = Me
        SyncCommonLib.fDesktop = Me
        If Not New C_AppInitialize().AppInit() Then
            Me.Close()
            Exit Sub
        End If
        LoadSchedulers()
    End Sub

    Private Sub LoadSchedulers()
        Dim I As Integer = cSPI.SPI_RoutinePush(ModuleName & ".LoadSchedulers", -2)
        Try
            SchedulersLoadRows()
            grdSchedulers.Rows.Clear()
            If SchedulerRows Is Nothing Then Exit Try
            For Each Row As DBTables.AgentLogonsRow In SchedulerRows
                grdSchedulers.Rows.Add(Row("Computer"), Row("AgentIPAddr"), Row("AgentPort"), StatusText(Row.Computer))
            Next
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(I)
        End Try
    End Sub

    Private Function StatusText(ByVal Computer As String) As String
        Dim Desc As String = ""
        SchedulerStatus(Computer, Nothing, Desc)
        Return Desc
    End Function

    Private Sub grdSchedulers_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdSchedulers.CellEndEdit
        Try
            SchedulerRows(e.RowIndex)(grdSchedulers.Columns(e.ColumnIndex).DataPropertyName) = grdSchedulers(e.ColumnIndex, e.RowIndex).Value
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click
        LoadSchedulers()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
        grdSchedulers.EndEdit()
        SchedulersSaveUpdates()
        LoadSchedulers()
    End Sub

    ''' <summary>Start, Stop and Status act on the scheduler of the current row, then show the state of its service.</summary>
    Private Sub cmdService_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStart.Click, cmdStop.Click, cmdStatus.Click
        If grdSchedulers.CurrentRow Is Nothing Then Exit Sub
        Dim Index As Integer = grdSchedulers.CurrentRow.Index
        Dim Computer As String = SchedulerRows(Index).Computer
        If sender Is cmdStart Then SchedulerStart(Computer)
        If sender Is cmdStop Then SchedulerStop(Computer, Nothing)
        grdSchedulers(colStatus.Index, Index).Value = StatusText(Computer)
    End Sub

    ''' <summary>Sets the computer of the current row to one picked on the network.</summary>
    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        If grdSchedulers.CurrentRow Is Nothing Then Exit Sub
        Dim Computer As String = New SPIBrowse().SPI_BrowseComputer(Me)
        If Len(Computer) = 0 Then Exit Sub
        grdSchedulers(colComputer.Index, grdSchedulers.CurrentRow.Index).Value = Computer
        SchedulerRows(grdSchedulers.CurrentRow.Index).Computer = Computer
    End Sub

    Private Sub cmdLogon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLogon.Click
        Using Logon As New FSPIGenericLogon
            Logon.ShowForm(m_UserId, m_Password, False, "", True)
        End Using
    End Sub

End Class
