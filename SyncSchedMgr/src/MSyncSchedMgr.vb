' Manages the scheduler service and its logon rows. SchedulersLoadRows fills the shared
' AgentLogons table and keeps only the scheduler rows in SchedulerRows. SchedulersSaveUpdates
' writes edits to that same table back through the data adapter. SchedulerStart, SchedulerStop and
' SchedulerStatus each point a ServiceController at the product's scheduler service on a chosen
' machine, then start, stop or query it. Each routine pairs an SPI_RoutinePush with an
' SPI_RoutinePop on the handle it returned. The database routines need cSyncDBAccess and cAdoNet
' assigned before they are called.
Imports System.ServiceProcess
Imports SyncCommonLib
Imports SyncDBLib
Imports SPIDBLib
Imports SPICommonLib

Module MSyncSchedMgr
    Const ModuleName As String = "MSyncSchedMgr"

    ''' <summary>
    ''' Agent program ID whose numeric value filters AgentLogons rows down to scheduler rows in
    ''' SchedulersLoadRows.
    ''' </summary>
    Friend SchedulerAppCode As SPICommon.AgentPgmIDs = SPICommon.AgentPgmIDs.SPIScheduler

    Friend cSyncCommon As SyncCommon
    Friend cSyncDBAccess As SyncDBAccess
    Friend cAdoNet As SPIAdoNet

    Public fDesktop As FSPISchedMgr
    Public ResourceMgr As Resources.ResourceManager

    ''' <summary>
    ''' Holds the scheduler rows from the last load. It is reset to an empty array before each fill,
    ''' so a failed load leaves no stale rows.
    ''' </summary>
    Public SchedulerRows() As DBTables.AgentLogonsRow

    Public WrapTracingOn As Boolean

    Public JetDBName As String
    Public SQLDBName As String
    Public SQLDBServer As String
    Public CallerWindow As Integer

    ''' <summary>
    ''' Reloads the full AgentLogons table from the database, then selects the scheduler rows into
    ''' SchedulerRows and logs how many it found.
    ''' </summary>
    Public Sub SchedulersLoadRows()
        Dim RoutineItem As Integer
        Try
            RoutineItem = cSPI.SPI_RoutinePush("MSyncSchedMgr.SchedulersLoadRows")

            ' Clearing first means the fill replaces the earlier contents instead of merging with
            ' them.
            cSyncDBAccess.Tables.AgentLogons.Clear()
            SchedulerRows = New DBTables.AgentLogonsRow() {}
            cAdoNet.OpenDatabase()
            Try
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)
            Finally
                ' Closing in Finally releases the connection even when the fill throws.
                cAdoNet.CloseDB()
            End Try
            ' The filter compares AgentPgmID with the enum's integer value. CurrentRows leaves out
            ' deleted rows.
            SchedulerRows = cSyncDBAccess.Tables.AgentLogons.Select("AgentPgmID = " & CStr(CInt(SchedulerAppCode)), "", DataViewRowState.CurrentRows)
            cSPI.cSPILog.InsertMsg(SchedulerRows.Length & " Schedulers found.", True)
        Catch ex As Exception
            ' Collects the row error text from every table that has errors, so the notice shows
            ' more than the bare exception.
            Dim sErrDesc As New Text.StringBuilder
            If cSyncDBAccess.Tables.HasErrors Then
                Dim tableCollection As IEnumerator
                Try
                    tableCollection = cSyncDBAccess.Tables.Tables.GetEnumerator()
                    Dim currentTable As DataTable
                    While tableCollection.MoveNext
                        currentTable = CType(tableCollection.Current, DataTable)
                        If currentTable.HasErrors Then
                            Dim RowErrors() As DataRow = currentTable.GetErrors
                            Dim rowIndex As Integer
                            For rowIndex = 0 To RowErrors.GetLength(0) - 1
                                ' Indices 0 to 3 pass, so each table adds at most four row errors.
                                ' A table with six error rows adds four lines.
                                If rowIndex > 3 Then
                                    Exit For
                                End If
                                sErrDesc.Append(RowErrors(rowIndex).RowError)
                                sErrDesc.Append(ControlChars.NewLine)
                            Next
                        End If
                    End While
                Finally
                    ' The enumerator is disposed only when it implements IDisposable, which the
                    ' Finally checks at run time.
                    If TypeOf tableCollection Is IDisposable Then
                        TryCast(tableCollection, IDisposable).Dispose()
                    End If
                End Try
            End If
            cSyncCommon.DebugNotify(sErrDesc.ToString, MsgBoxStyle.OkOnly, True, , , ex)
        End Try
        ' Sits after the Try block, so the routine is popped whether the load succeeded or went
        ' through the Catch.
        cSPI.SPI_RoutinePop(RoutineItem)
    End Sub

    ''' <summary>
    ''' Writes pending AgentLogons changes back to the database. It opens a connection only when the
    ''' dataset reports changes.
    ''' </summary>
    Public Sub SchedulersSaveUpdates()
        Dim RoutineItem As Integer
        Try
            RoutineItem = cSPI.SPI_RoutinePush("MSyncSchedMgr.SchedulersSaveUpdates")

            If cSyncDBAccess.Tables.AgentLogons.HasErrors Then
            End If
            If cSyncDBAccess.Tables.HasChanges() Then
                cAdoNet.OpenDatabase()
                Try
                    cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AgentLogons)
                Finally
                    cAdoNet.CloseDB()
                End Try
            End If
        Catch dbConErr As DBConcurrencyException
            ' Logs the full exception text before reverting the row and telling the user.
            cSPI.cSPILog.InsertMsg(dbConErr.ToString, True)
            dbConErr.Row.RejectChanges()    ' The Table Update failed for this row some other will be tried - if error is different it will be caught again below.
            cSPI.SPIMsgBox(SPI_Msg(2845) & SPI_Msg(2846))

        Catch ex As Exception
            ' Builds the same capped row error summary as SchedulersLoadRows, at most four entries
            ' per table.
            Dim sErrDesc As New Text.StringBuilder
            If cSyncDBAccess.Tables.HasErrors Then
                Dim tableCollection As IEnumerator
                Try
                    tableCollection = cSyncDBAccess.Tables.Tables.GetEnumerator()
                    Dim currentTable As DataTable
                    While tableCollection.MoveNext
                        currentTable = CType(tableCollection.Current, DataTable)
                        If currentTable.HasErrors Then
                            Dim RowErrors() As DataRow = currentTable.GetErrors
                            Dim rowIndex As Integer
                            For rowIndex = 0 To RowErrors.GetLength(0) - 1
                                If rowIndex > 3 Then
                                    Exit For
                                End If
                                sErrDesc.Append(RowErrors(rowIndex).RowError)
                                sErrDesc.Append(ControlChars.NewLine)
                            Next
                        End If
                    End While
                Finally
                    If TypeOf tableCollection Is IDisposable Then
                        TryCast(tableCollection, IDisposable).Dispose()
                    End If
                End Try
            End If
            cSyncCommon.DebugNotify(sErrDesc.ToString, MsgBoxStyle.OkOnly, True, , , ex)
        End Try
        cSPI.SPI_RoutinePop(RoutineItem)
    End Sub

    ''' <summary>
    ''' Returns True once Continue or Start has been issued. Those calls do not wait for the service
    ''' to reach Running. Any other state, or an exception, gives the default False.
    ''' </summary>
    Public Function SchedulerStart(ByVal MachineName As String, Optional ByRef SchedCtl As ServiceController = Nothing) As Boolean
        Dim RoutineItem As Integer = cSPI.SPI_RoutinePush("MSyncSchedMgr.SchedulerStart")
        Try
            ' SchedCtl is ByRef, so a controller created here goes back to the caller and can be
            ' reused.
            If SchedCtl Is Nothing Then
                SchedCtl = New ServiceController()
            End If
            SchedCtl.MachineName = MachineName
            SchedCtl.ServiceName = cSPI.ProductName & "Scheduler"
            ' Refresh drops cached status, so the branch below tests the service's current state.
            SchedCtl.Refresh()
            If SchedCtl.Status = ServiceControllerStatus.Paused Then
                SchedCtl.Continue()
                Return True
            ElseIf SchedCtl.Status = ServiceControllerStatus.Stopped Then
                SchedCtl.Start()
                Return True
            Else
                cSPI.SPIMsgBox(SPI_Msg(2847))
            End If

        Catch ex As Exception
            cSPI.SPIMsgBox(SPIException.SPI_ExceptionMessage(ex))
        Finally
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only after Stop has been issued. An already stopped service returns False
    ''' without a message.
    ''' </summary>
    Public Function SchedulerStop(ByVal MachineName As String, ByRef SchedCtl As ServiceController) As Boolean
        Dim RoutineItem As Integer = cSPI.SPI_RoutinePush("MSyncSchedMgr.SchedulerStop")
        Try
            If SchedCtl Is Nothing Then
                SchedCtl = New ServiceController()
            End If
            SchedCtl.MachineName = MachineName
            SchedCtl.ServiceName = cSPI.ProductName & "Scheduler"
            SchedCtl.Refresh()
            If SchedCtl.Status <> ServiceControllerStatus.Stopped Then    ' If the service is already stopped nothing can be done here.
                ' Stop is attempted only when the service reports that it accepts stop requests.
                ' Otherwise the user is told, with the machine name.
                If SchedCtl.CanStop Then
                    SchedCtl.Stop()
                    Return True
                Else
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(2849), MachineName))
                End If
            End If
        Catch ex As Exception
            ' The error message puts the machine name first and the exception's text after it.
            Dim Msg As String = String.Format(SPI_Msg(2850), MachineName) & SPIException.SPI_ExceptionMessage(ex)
            cSPI.SPIMsgBox(Msg)
        Finally
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Function

    ''' <summary>
    ''' Returns the refreshed service status and sets StatusDesc to a matching message. On failure
    ''' it returns -1, which is not a ServiceControllerStatus member, so callers must test for it.
    ''' </summary>
    Friend Function SchedulerStatus(ByVal MachineName As String, ByRef SchedCtl As ServiceController, Optional ByRef StatusDesc As String = "") As ServiceControllerStatus
        Dim RoutineItem As Integer = cSPI.SPI_RoutinePush("MSyncSchedMgr.SchedulerStatus")
        Try
            If SchedCtl Is Nothing Then
                SchedCtl = New ServiceController()
            End If
            SchedCtl.MachineName = MachineName
            SchedCtl.ServiceName = cSPI.ProductName & "Scheduler"
            SchedCtl.Refresh()
            SchedulerStatus = SchedCtl.Status
            ' The seven cases cover every ServiceControllerStatus value, so StatusDesc is always
            ' set on success.
            Select Case SchedCtl.Status
                Case ServiceControllerStatus.ContinuePending : StatusDesc = SPI_Msg(2851)
                Case ServiceControllerStatus.Paused : StatusDesc = SPI_Msg(2852)
                Case ServiceControllerStatus.PausePending : StatusDesc = SPI_Msg(2853)
                Case ServiceControllerStatus.Running : StatusDesc = SPI_Msg(2854)
                Case ServiceControllerStatus.StartPending : StatusDesc = SPI_Msg(2855)
                Case ServiceControllerStatus.Stopped : StatusDesc = SPI_Msg(2856)
                Case ServiceControllerStatus.StopPending : StatusDesc = SPI_Msg(2857)
            End Select
        Catch ex As InvalidOperationException
            StatusDesc = SPI_Msg(1851)      ' Not-Supported
            SchedulerStatus = -1
            cSPI.SPI_ErrClear()
            cSPI.SPI_ErrAttach(, SPIException.SPI_ExceptionMessage(ex))
        Catch ex As Exception
            StatusDesc = SPI_Msg(1851)      ' Not-Supported
            SchedulerStatus = -1
            SPI_AssertErrAttach(ex, String.Format(SPI_Msg(2858), MachineName))
        Finally
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exception, message and icon on to DebugNotify. The icon defaults to Critical.
    ''' </summary>
    Public Sub AssertDebugNotify(Optional ByVal Exception As Exception = Nothing, _
                                    Optional ByVal OptMsg As String = "", _
                                    Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        If Exception Is Nothing Then
        End If
        cSyncCommon.DebugNotify(Exception, OptMsg, OptIcon)
    End Sub
End Module
