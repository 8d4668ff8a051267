Imports SPIDBLib
Imports SyncDBLib

''' <summary>
''' Clears the busy marks of relations and schedules whose job is no longer running: a job on this
''' machine runs while its process (BusyProcessId) is there; a job elsewhere while its agent logon
''' with the job's ExecId is open (AgentLogons row without Logoff).
''' </summary>
Public Class SPISyncBusy

    Private ReadOnly cSyncCommon As SyncCommon

    Public Sub New(ByVal clsSyncCommon As SyncCommon)
        cSyncCommon = clsSyncCommon
    End Sub

    ''' <summary>
    ''' Clears the busy relation when its job is gone: BusyScheduleId, BusyExecId, BusyProcessId,
    ''' BusyMachine and BusyAgentId, in the database and in Row. True when cleared. RefreshTree is
    ''' set when the database row was changed by someone else meanwhile (then nothing is cleared).
    ''' </summary>
    Public Function RelationResetBusy(ByVal Row As DBTables.RelationRootsRow, ByRef RefreshTree As Boolean) As Boolean
        If Value(Row, "BusyScheduleId", 0) = 0 Then Return False
        Dim ExecId As Integer = Value(Row, "BusyExecId", 0)
        If JobIsRunning(Value(Row, "BusyMachine", ""), Value(Row, "BusyProcessId", 0), ExecId) Then Return False
        Dim Cleared As Integer = cSyncCommon.cAdoNet.ExecuteCmd( _
            "UPDATE RelationRoots SET BusyScheduleId = 0, BusyExecId = 0, BusyProcessId = 0, BusyMachine = '', BusyAgentId = '' " & _
            "WHERE RelationId = @RelationId AND BusyScheduleId = @BusyScheduleId AND BusyExecId = @BusyExecId", , , _
            New Object() {Row.RelationId, Row.BusyScheduleId, ExecId}, New String() {"@RelationId", "@BusyScheduleId", "@BusyExecId"})
        If Cleared = 0 Then
            RefreshTree = True
            Return False
        End If
        SetClean(Row, {"BusyScheduleId", 0}, {"BusyExecId", 0}, {"BusyProcessId", 0}, {"BusyMachine", ""}, {"BusyAgentId", ""})
        Return True
    End Function

    ''' <summary>
    ''' Sets a busy schedule or monitor (status B or M) whose job is gone back to waiting (W), and
    ''' clears the busy marks of the relations that run marked it. With Force the job is not looked
    ''' for. True when reset; RefreshTree is set when relations were cleared too or the database row
    ''' was changed by someone else meanwhile.
    ''' </summary>
    Public Function ScheduleResetBusy(ByVal Row As DBTables.SchedulesRow, ByVal Force As Boolean, ByRef RefreshTree As Boolean) As Boolean
        Dim Status As String = Value(Row, "Status", "")
        If Status <> "B" AndAlso Status <> "M" Then Return False
        Dim ExecId As Integer = Value(Row, "ExecId", 0)
        If Not Force AndAlso JobIsRunning(Value(Row, "BusyMachine", ""), Value(Row, "BusyProcessId", 0), ExecId) Then Return False
        Dim AdoNet As SPIAdoNet = cSyncCommon.cAdoNet
        Dim Names() As String = {"@ScheduleId", "@ExecId", "@Status"}
        Dim Values() As Object = {Row.ScheduleId, ExecId, Status}
        If AdoNet.ExecuteCmd("UPDATE Schedules SET Status = 'W', BusyProcessId = 0, BusyMachine = '', BusyAgentId = '' " & _
                             "WHERE ScheduleId = @ScheduleId AND ExecId = @ExecId AND Status = @Status", , , Values, Names) = 0 Then
            RefreshTree = True
            Return False
        End If
        If AdoNet.ExecuteCmd("UPDATE RelationRoots SET BusyScheduleId = 0, BusyExecId = 0, BusyProcessId = 0, BusyMachine = '', BusyAgentId = '' " & _
                             "WHERE BusyScheduleId = @ScheduleId AND BusyExecId = @ExecId", , , Values, Names) > 0 Then RefreshTree = True
        SetClean(Row, {"Status", "W"}, {"BusyProcessId", 0}, {"BusyMachine", ""}, {"BusyAgentId", ""})
        Return True
    End Function

    Private Function JobIsRunning(ByVal BusyMachine As String, ByVal BusyProcessId As Integer, ByVal ExecId As Integer) As Boolean
        If BusyProcessId <> 0 AndAlso String.Equals(BusyMachine, cSyncCommon.SPI.SPI_GetComputerName, StringComparison.OrdinalIgnoreCase) Then
            Try
                Return Not Process.GetProcessById(BusyProcessId).HasExited
            Catch ex As ArgumentException
                Return False
            End Try
        End If
        Dim OpenLogons As Object = Nothing
        cSyncCommon.cAdoNet.ExecuteCmd("SELECT COUNT(*) FROM AgentLogons WHERE ExecId = @ExecId AND Logoff IS NULL", , , _
                                       New Object() {ExecId}, New String() {"@ExecId"}, OpenLogons, True)
        Return CInt(OpenLogons) > 0
    End Function

    Private Shared Function Value(Of T)(ByVal Row As DataRow, ByVal Name As String, ByVal DefaultValue As T) As T
        If IsDBNull(Row(Name)) Then Return DefaultValue
        Return CType(Row(Name), T)
    End Function

    ''' <summary>Puts the values written to the database into Row; a row without other changes stays unchanged.</summary>
    Private Shared Sub SetClean(ByVal Row As DataRow, ByVal ParamArray Columns()() As Object)
        Dim WasUnchanged As Boolean = (Row.RowState = DataRowState.Unchanged)
        For Each Pair As Object() In Columns
            Row(CStr(Pair(0))) = Pair(1)
        Next
        If WasUnchanged Then Row.AcceptChanges()
    End Sub

End Class
