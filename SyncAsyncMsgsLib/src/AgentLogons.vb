Imports SPICommonLib
Imports SyncDBLib

''' <summary>
''' The table AgentLogons lists the programs that listen for messages: computer, program id, the address and
''' port of their agent set, its GUID and, for a running job, its ExecId.
''' </summary>
Partial Public Class SyncAsyncMsgs

    Private ReadOnly Property DBAccess() As SyncDBAccess
        Get
            Return cSyncCommon.cSyncDBAccess
        End Get
    End Property

    Private Function DatabaseGuid() As Guid
        Dim s As String = cSyncCommon.GetDatabaseGUID(False)
        If String.IsNullOrEmpty(s) Then Return Guid.Empty
        Return New Guid(s)
    End Function

    ''' <summary>Registers this program's agent set in AgentLogons (ExecId is the job it runs, if any), replacing an earlier row of it.</summary>
    Public Sub IdentifySelfInDB(Optional ByVal ExecId As Integer = 0)
        Dim Table As DBTables.AgentLogonsDataTable = DBAccess.Tables.AgentLogons
        SyncLock Table
            DBAccess.DataAdapterInit(Table, True)
            Table.Clear()
            DBAccess.DataAdapterFill(Table)
            Dim Mine As String = LocalAgentId.ToString("B")
            Dim Row As DBTables.AgentLogonsRow = Nothing
            For Each r As DBTables.AgentLogonsRow In Table.Rows
                If r.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(r("AgentGUID")) AndAlso String.Equals(r.AgentGUID, Mine, StringComparison.OrdinalIgnoreCase) Then Row = r
            Next
            If Row Is Nothing Then
                Row = Table.NewAgentLogonsRow
                Row.AgentGUID = Mine
                Row.AgentPgmID = CInt(cSPI.AgentAppCode)
                Row.Computer = m_AgentSet.LocalAgent.AgentName
                Row.Flags = 0
            End If
            Row.AgentIPAddr = m_AgentSet.ListenAddress
            Row.AgentPort = m_AgentSet.LocalAgent.AgentConnect.AgentPort
            Row.ExecId = ExecId
            Row.Logon = DateTime.UtcNow
            Row("Logoff") = DBNull.Value
            If Row.RowState = DataRowState.Detached Then Table.AddAgentLogonsRow(Row)
            DBAccess.DataAdapterUpdate(Table)
        End SyncLock
    End Sub

    ''' <summary>Removes this program's row from AgentLogons.</summary>
    Public Sub DeleteSelfFromDB()
        Dim Table As DBTables.AgentLogonsDataTable = DBAccess.Tables.AgentLogons
        SyncLock Table
            DBAccess.DataAdapterInit(Table, True)
            Table.Clear()
            DBAccess.DataAdapterFill(Table)
            Dim Mine As String = LocalAgentId.ToString("B")
            For Each r As DBTables.AgentLogonsRow In Table.Rows
                If r.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(r("AgentGUID")) AndAlso String.Equals(r.AgentGUID, Mine, StringComparison.OrdinalIgnoreCase) Then r.Delete()
            Next
            DBAccess.DataAdapterUpdate(Table)
        End SyncLock
    End Sub

    ''' <summary>Reads the programs registered in AgentLogons (rows with an agent GUID), for AgentGuidFromExecId and for sends by GUID.</summary>
    Public Sub FindActiveAgentsInDB()
        Dim Table As DBTables.AgentLogonsDataTable = DBAccess.Tables.AgentLogons
        Dim Rows As New List(Of DataRow)
        SyncLock Table
            DBAccess.DataAdapterInit(Table, True)
            Table.Clear()
            DBAccess.DataAdapterFill(Table)
            For Each r As DBTables.AgentLogonsRow In Table.Rows
                If r.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(r("AgentGUID")) AndAlso Len(r.AgentGUID) > 0 Then Rows.Add(r)
            Next
        End SyncLock
        SyncLock m_Logons
            m_Logons.Clear()
            m_Logons.AddRange(Rows)
        End SyncLock
    End Sub

    ''' <summary>The agent of the job ExecId as last read by FindActiveAgentsInDB; Guid.Empty when none.</summary>
    Public Function AgentGuidFromExecId(ByVal ExecId As Integer) As Guid
        If ExecId = 0 Then Return Guid.Empty
        SyncLock m_Logons
            For Each Row As DataRow In m_Logons
                If Not IsDBNull(Row("ExecId")) AndAlso CInt(Row("ExecId")) = ExecId Then Return New Guid(CStr(Row("AgentGUID")))
            Next
        End SyncLock
        Return Guid.Empty
    End Function

    Private Function FindLogon(ByVal AgentGuid As Guid) As DataRow
        For Pass As Integer = 0 To 1
            SyncLock m_Logons
                For Each Row As DataRow In m_Logons
                    Dim g As Guid
                    If Guid.TryParse(CStr(Row("AgentGUID")), g) AndAlso g = AgentGuid Then Return Row
                Next
            End SyncLock
            If Pass = 0 Then FindActiveAgentsInDB()
        Next
        Return Nothing
    End Function
End Class
