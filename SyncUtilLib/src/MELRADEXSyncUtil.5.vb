' Copies the priority definition, monitor interval, archive rule and desktop folder tables from an
' older database into the current schema's typed tables. Columns are converted according to the
' source version passed as UpgradeFrom. Each copy routine reads the old table with a SqlClient or
' OleDb reader, chosen by cOldAdoNet.IsSqlServer, and builds new rows. It writes them through
' cSyncDBAccess in batches of 200 (desktop folders in one write), then stores the highest copied
' id as a control value through cAdoNet. CreateDesktopFoldersTable adds a default folder only when
' the in-memory desktop folders table holds no rows.
#Region "Option and Imports statements"
Option Explicit On
Option Strict On


Imports SPICommonLib.SPIErrCodes
Imports SPICommonLib.SPIMsgManager
Imports SPICommonLib.SPIUserMsg
Imports SyncCommonLib.Constants
Imports SyncCommonLib.SyncConstants
Imports SyncCommonLib.SyncDatastoreConst
Imports SyncDBLib.DBTables
#End Region

Partial Public Class SPISyncUtil
    Implements IDisposable

#Region "SPISyncUtil - Declarations"
    '=========================================================================================================================
#Region "SPISyncUtil - Declares"

    ' INUSE 


#End Region

#Region "SPISyncUtil - Utility Procedures"
    '=========================================================================================================================


    Private Sub CopyPriorityDefinitionsTable(Optional ByRef UpgradeFrom As Integer = 60)
        ' Copies every old PriorityDefinitions row into the new table and drops any already-loaded
        ' row with the same PriorityName. UpgradeFrom decides the columns read: above 32 adds the
        ' QOS ordinals, 50 and up use LastAlterDate instead of LastAlter, and 60 and up add
        ' NumThreads and keep TaskPriority as stored.
        Const cCommandPriorityDefinitions As String = "SELECT * from PriorityDefinitions"

        ' Declared outside the Try so the Finally block can close the reader if any step after
        ' ExecuteReader throws.
        Dim rdrPriorityDefinitions As System.Data.Common.DbDataReader = Nothing
        ' Highest PriorityId seen; it stays 0 when the old table is empty, and that 0 is then
        ' written as the control value.
        Dim liPriorityDefinitionId As Integer
        ' Token returned by SPI_RoutinePush and handed back to SPI_RoutinePop in the Finally
        ' block.
        Dim liOldTab As Integer

        Dim tmpPriorityDefinitionsTable As SyncDBLib.DBTables.PriorityDefinitionsRow
        Dim lsOldKey As String
        Dim lSqlSelect As System.Data.SqlClient.SqlCommand
        Dim lOleSelect As System.Data.OleDb.OleDbCommand
        Dim liLastAlterUser As Integer
        Dim liPriorityName As Integer
        Dim liPriorityId As Integer
        Dim liMaxNetLoad As Integer
        Dim liFlags As Integer
        Dim liEventDelay As Integer
        Dim liTaskPriority As Integer
        Dim liLastAlterDate As Integer
        '''   New Columns
        Dim liLastAlter As Integer
        Dim liDelayVariation As Integer
        Dim liLatency As Integer
        Dim liMaxSduSize As Integer
        Dim liMinPolicedSize As Integer
        Dim liNumThreads As Integer
        Dim liPeakBandwidth As Integer
        ''' V6 
        Dim liServiceType As Integer
        Dim liTokenBucketSize As Integer
        Dim liTokenRate As Integer
        Dim liUseQOS As Integer

        Try
            liOldTab = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyPriorityDefinitionsTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(977)
            Copy_ResetCounter()

            ' _____________________________________________________
            ' Initialize the output table
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.PriorityDefinitions, True, False, "")
            ' Unlike the other copy routines, this one loads the existing new-table rows first, so
            ' the name match in the loop can find and drop them.
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.PriorityDefinitions, False, 0)
            Copy_ResetCounter()

            ' Read the old table rows.
            ' and copy them to rows for the new table.
            ' A - initialize the SELECT command
            lsOldKey = cCommandPriorityDefinitions
            ' The same SELECT text runs through SqlClient or OleDb depending on the old database's
            ' provider; both readers are then used through the common DbDataReader type.
            If cOldAdoNet.IsSqlServer Then
                lSqlSelect = New System.Data.SqlClient.SqlCommand(lsOldKey, OldDB_SQLConnection)
                rdrPriorityDefinitions = lSqlSelect.ExecuteReader()
            Else
                lOleSelect = New System.Data.OleDb.OleDbCommand(lsOldKey, OldDB_OleConnection)
                rdrPriorityDefinitions = lOleSelect.ExecuteReader()
            End If

            ' B - initialize the retrieved value from the old key table
            liPriorityDefinitionId = 0
            With rdrPriorityDefinitions
                ' Ordinals are resolved once before the loop; GetOrdinal throws when a named
                ' column is missing, so UpgradeFrom must match the source schema.
                liPriorityName = .GetOrdinal("PriorityName")
                liLastAlterUser = .GetOrdinal("LastAlterUser")
                liPriorityId = .GetOrdinal("PriorityId")
                liMaxNetLoad = .GetOrdinal("MaxNetLoad")
                liTaskPriority = .GetOrdinal("TaskPriority")
                liFlags = .GetOrdinal("Flags")
                liEventDelay = .GetOrdinal("EventDelay")
                ' Version-specific columns are looked up only behind version checks. For example,
                ' UpgradeFrom 32 skips the QOS columns and resolves LastAlter rather than
                ' LastAlterDate.
                If UpgradeFrom > 32 Then
                    liUseQOS = .GetOrdinal("UseQOS")
                    liDelayVariation = .GetOrdinal("DelayVariation")
                    liLatency = .GetOrdinal("Latency")
                    liMaxSduSize = .GetOrdinal("MaxSduSize")
                    liMinPolicedSize = .GetOrdinal("MinPolicedSize")
                    liPeakBandwidth = .GetOrdinal("PeakBandwidth")
                    liServiceType = .GetOrdinal("ServiceType")
                    liTokenBucketSize = .GetOrdinal("TokenBucketSize")
                    liTokenRate = .GetOrdinal("TokenRate")
                End If
                If UpgradeFrom >= 50 Then
                    liLastAlterDate = .GetOrdinal("LastAlterDate")
                Else
                    liLastAlter = .GetOrdinal("LastAlter")
                End If

                ' Allow for a new column
                If UpgradeFrom >= 60 Then
                    liNumThreads = .GetOrdinal("NumThreads")
                End If

                While rdrPriorityDefinitions.Read()
                    Copy_TestCancel()

                    ' Remove SystemPriorities so they are not reported as changed. 
                    For Each ltmpPriorityDefinitionsTable As SyncDBLib.DBTables.PriorityDefinitionsRow In cSyncDBAccess.Tables.PriorityDefinitions.Select("PriorityName='" & Replace(.GetString(liPriorityName), "'", "''") & "'")
                        ' DataRow.Delete removes a row that was added in this batch and marks a
                        ' filled row as deleted, so the later update can act on it.
                        ltmpPriorityDefinitionsTable.Delete()
                    Next

                    tmpPriorityDefinitionsTable = cSyncDBAccess.Tables.PriorityDefinitions.NewPriorityDefinitionsRow
                    tmpPriorityDefinitionsTable.PriorityName = .GetString(liPriorityName)
                    tmpPriorityDefinitionsTable.LastAlterUser = .GetString(liLastAlterUser)
                    tmpPriorityDefinitionsTable.PriorityId = .GetInt32(liPriorityId)
                    ' Read with GetValue and converted with CByte, so any numeric source type is
                    ' accepted; a value outside 0 to 255 throws OverflowException.
                    tmpPriorityDefinitionsTable.MaxNetLoad = CByte(.GetValue(liMaxNetLoad))
                    tmpPriorityDefinitionsTable.Flags = .GetInt32(liFlags)
                    tmpPriorityDefinitionsTable.NumThreads = 0       'Platform not ready at this point in time.
                    Dim oldValue As OldTaskPriorities
                    ' From version 60 the value is copied as stored. Older versions map the old
                    ' priority classes onto 0 to 4: idle 0, below normal 1, normal 2, above normal
                    ' 3, and high and realtime both 4. For example, an old HIGH_PRIORITY_CLASS row
                    ' gets 4.
                    If UpgradeFrom >= 60 Then
                        tmpPriorityDefinitionsTable.TaskPriority = CInt(.GetValue(liTaskPriority))
                    Else
                        ' CType from Integer to an enum does not validate the number, so an
                        ' unlisted value falls through to the final Else and becomes 2.
                        oldValue = CType(CInt(.GetValue(liTaskPriority)), OldTaskPriorities)
                        If oldValue = OldTaskPriorities.ABOVE_NORMAL_PRIORITY_CLASS Then
                            tmpPriorityDefinitionsTable.TaskPriority = 3
                        ElseIf oldValue = OldTaskPriorities.BELOW_NORMAL_PRIORITY_CLASS Then
                            tmpPriorityDefinitionsTable.TaskPriority = 1
                        ElseIf oldValue = OldTaskPriorities.HIGH_PRIORITY_CLASS Then
                            tmpPriorityDefinitionsTable.TaskPriority = 4
                        ElseIf oldValue = OldTaskPriorities.IDLE_PRIORITY_CLASS Then
                            tmpPriorityDefinitionsTable.TaskPriority = 0
                        ElseIf oldValue = OldTaskPriorities.NORMAL_PRIORITY_CLASS Then
                            tmpPriorityDefinitionsTable.TaskPriority = 2
                        ElseIf oldValue = OldTaskPriorities.REALTIME_PRIORITY_CLASS Then
                            tmpPriorityDefinitionsTable.TaskPriority = 4
                        Else
                            tmpPriorityDefinitionsTable.TaskPriority = 2
                        End If
                    End If
                    ' Versions 32 and below 50 store EventDelay and LastAlter as date values, and
                    ' SPI_DBDuration converts the delay to seconds. From version 50 on, the
                    ' delay is already a double.
                    If UpgradeFrom = 32 Then
                        tmpPriorityDefinitionsTable.LastAlterDate = .GetDateTime(liLastAlter)
                        tmpPriorityDefinitionsTable.EventDelay = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(liEventDelay))
                    ElseIf UpgradeFrom >= 50 Then
                        tmpPriorityDefinitionsTable.LastAlterDate = .GetDateTime(liLastAlterDate)
                        tmpPriorityDefinitionsTable.EventDelay = .GetDouble(liEventDelay)
                    Else ' seconds
                        tmpPriorityDefinitionsTable.LastAlterDate = .GetDateTime(liLastAlter)
                        tmpPriorityDefinitionsTable.EventDelay = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(liEventDelay))
                    End If
                    ' The QOS-related fields below get fixed defaults for every row, whatever the
                    ' source version.
                    tmpPriorityDefinitionsTable.UseQOS = False
                    tmpPriorityDefinitionsTable.DelayVariation = -1
                    tmpPriorityDefinitionsTable.Latency = -1
                    tmpPriorityDefinitionsTable.MinPolicedSize = -1
                    tmpPriorityDefinitionsTable.ServiceType = 2
                    tmpPriorityDefinitionsTable.TokenBucketSize = 8192
                    tmpPriorityDefinitionsTable.TokenRate = 81920
                    If UpgradeFrom >= 60 Then
                        ' The MaxSduSize and PeakBandwidth ordinals were resolved in the above-32
                        ' branch, which every version from 60 on also passes.
                        tmpPriorityDefinitionsTable.NumThreads = .GetInt32(liNumThreads)
                        tmpPriorityDefinitionsTable.MaxSduSize = .GetInt32(liMaxSduSize)
                        tmpPriorityDefinitionsTable.PeakBandwidth = .GetInt32(liPeakBandwidth)
                    Else
                        tmpPriorityDefinitionsTable.NumThreads = 0
                        tmpPriorityDefinitionsTable.MaxSduSize = 0
                        tmpPriorityDefinitionsTable.PeakBandwidth = 0
                    End If

                    cSyncDBAccess.Tables.PriorityDefinitions.AddPriorityDefinitionsRow(tmpPriorityDefinitionsTable)

                    ' Once 200 rows accumulate, the batch is written and the in-memory table
                    ' cleared to bound memory; the last partial batch is written in the cleanup.
                    ' Rows.Count also includes the rows filled at the start and rows marked
                    ' deleted, so the first flush can come before 200 copies.
                    If (cSyncDBAccess.Tables.PriorityDefinitions.Rows.Count >= 200) Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.PriorityDefinitions)
                        cSyncDBAccess.Tables.PriorityDefinitions.Clear()
                    End If


                    ' SAve the highest id
                    If tmpPriorityDefinitionsTable.PriorityId > liPriorityDefinitionId Then
                        liPriorityDefinitionId = tmpPriorityDefinitionsTable.PriorityId
                    End If
                End While
            End With
            ' Closed before the final write; set to Nothing so the Finally block does not close it
            ' a second time.
            If rdrPriorityDefinitions IsNot Nothing Then
                rdrPriorityDefinitions.Close()
                rdrPriorityDefinitions = Nothing
            End If

            ' _____________________________________________________
            ' _____________________________________________________
            ' Cleanup
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.PriorityDefinitions)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.PriorityDefinitions)
            cSyncDBAccess.Tables.PriorityDefinitions.Clear()

            ' Records the highest copied PriorityId as the control value named PriorityId.
            cAdoNet.ControlValueSet("PriorityId", liPriorityDefinitionId, Integer.MinValue, "")

        Catch Ex As System.Exception
            ' Rethrows with the original stack trace; the Finally block still closes the reader
            ' and pops the routine entry.
            Throw
        Finally
            ' Closes the reader if the loop was left early and always pops the routine entry.
            If rdrPriorityDefinitions IsNot Nothing Then
                rdrPriorityDefinitions.Close()
                rdrPriorityDefinitions = Nothing
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(liOldTab)
        End Try
    End Sub

    ''' <summary>
    ''' Copies all old MonitorIntervals rows into the new table. When upgrading from below 60, it
    ''' first deletes old rows whose ScheduleId has no matching Schedules row. Before version 50 the
    ''' audit columns are missing, and StartTime and EndTime are date values that SPI_DBDuration
    ''' converts to seconds.
    ''' </summary>
    Private Sub CopyMonitorIntervalsTable(Optional ByRef UpgradeFrom As Integer = 60)
        Const cCommand_1 As String = "Delete MonitorIntervals where ScheduleId not in (Select ScheduleId from Schedules)"
        ' The two delete statements differ only in syntax: cCommand_1 runs over SqlClient, and
        ' cCommand_2, in the Delete * from form, runs over OleDb.
        Const cCommand_2 As String = "Delete * from MonitorIntervals where ScheduleId not in (Select ScheduleId from Schedules)"
        Const cCommandMonitorIntervals As String = "SELECT * from MonitorIntervals"

        Dim rdrMonitorIntervals As System.Data.Common.DbDataReader = Nothing
        Dim liMonitorIntervalId As Integer
        Dim liOldTab As Integer
        Dim liInstCnt As Integer
        Dim tmpMonitorIntervals As SyncDBLib.DBTables.MonitorIntervalsRow
        Dim lsOldKey As String
        Dim lSqlSelect As System.Data.SqlClient.SqlCommand
        Dim lOleSelect As System.Data.OleDb.OleDbCommand
        Dim liLastAlterDate As Integer
        Dim liLastAlterUser As Integer
        Dim liIntervalEnd As Integer
        Dim liIntervalId As Integer
        Dim liPriorityId As Integer
        Dim liScheduleId As Integer
        Dim liFilterFileSize As Integer
        Dim liFlags As Integer
        Dim liStartTime As Integer
        Dim liWeekdays As Integer

        Try

            liOldTab = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyMonitorIntervalsTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(978)
            Copy_ResetCounter()

            ' The deletion runs against the old database itself, before the reader opens, so
            ' orphaned rows never reach the new table.
            If (UpgradeFrom < 60) Then
                ' Immediately after copying the schedules table, and before copying monitorintervals
                ' we need to handle the case where the SyncServer had crashed and left orphaned intervals.
                If cOldAdoNet.IsSqlServer Then
                    Dim lSqlDelete As New System.Data.SqlClient.SqlCommand(cCommand_1, OldDB_SQLConnection)
                    ' ExecuteNonQuery returns the number of rows deleted; only a positive count is
                    ' logged.
                    liInstCnt = lSqlDelete.ExecuteNonQuery()
                Else
                    Dim lOleDelete As New System.Data.OleDb.OleDbCommand(cCommand_2, OldDB_OleConnection)
                    liInstCnt = lOleDelete.ExecuteNonQuery()
                End If

                If (liInstCnt > 0) Then
                    ' The n0 format adds group separators and no decimals for the current culture,
                    ' e.g. 1234 gives "Deleted 1,234 orphaned MonitorIntervals records due to
                    ' ScheduleId."
                    SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Deleted {0:n0} orphaned MonitorIntervals records due to ScheduleId.", liInstCnt), True, True)
                End If
            End If

            ' _____________________________________________________
            ' Initialize the output table
            cSyncDBAccess.Tables.MonitorIntervals.Clear()
            ' The table was cleared and is not filled, so it holds only the rows copied below.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.MonitorIntervals, True, False, "")
            Copy_ResetCounter()

            ' Read the old table rows.
            ' and copy them to rows for the new table.
            ' A - initialize the SELECT command
            lsOldKey = cCommandMonitorIntervals
            If cOldAdoNet.IsSqlServer Then
                lSqlSelect = New System.Data.SqlClient.SqlCommand(lsOldKey, OldDB_SQLConnection)
                rdrMonitorIntervals = lSqlSelect.ExecuteReader()
            Else
                lOleSelect = New System.Data.OleDb.OleDbCommand(lsOldKey, OldDB_OleConnection)
                rdrMonitorIntervals = lOleSelect.ExecuteReader()
            End If

            ' B - initialize the retrieved value from the old key table
            liMonitorIntervalId = 0
            With rdrMonitorIntervals
                liIntervalId = .GetOrdinal("IntervalId")
                liPriorityId = .GetOrdinal("PriorityId")
                liScheduleId = .GetOrdinal("ScheduleId")
                liWeekdays = .GetOrdinal("Weekdays")
                liFilterFileSize = .GetOrdinal("FilterFileSize")
                liFlags = .GetOrdinal("Flags")
                liStartTime = .GetOrdinal("StartTime")
                liIntervalEnd = .GetOrdinal("EndTime")
                ' LastAlterDate and LastAlterUser ordinals are resolved only from version 50 on,
                ' where the source has those columns.
                If UpgradeFrom >= 50 Then
                    liLastAlterDate = .GetOrdinal("LastAlterDate")
                    liLastAlterUser = .GetOrdinal("LastAlterUser")
                End If

                While rdrMonitorIntervals.Read()
                    Copy_TestCancel()

                    ' Remove SystemIntervals so they are not reported as changed. 
                    'Not applicable Intervals adjusted between 3.85 and prior. Only Unsent are updated automatically.

                    ' Insert into monitor Intervals table
                    tmpMonitorIntervals = cSyncDBAccess.Tables.MonitorIntervals.NewMonitorIntervalsRow
                    tmpMonitorIntervals.IntervalId = .GetInt32(liIntervalId)
                    tmpMonitorIntervals.PriorityId = .GetInt32(liPriorityId)
                    tmpMonitorIntervals.ScheduleId = .GetInt32(liScheduleId)
                    tmpMonitorIntervals.Weekdays = .GetString(liWeekdays)
                    ' GetDecimal needs the provider column to map to a decimal, or it throws
                    ' InvalidCastException.
                    tmpMonitorIntervals.FilterFileSize = .GetDecimal(liFilterFileSize)
                    tmpMonitorIntervals.Flags = .GetInt32(liFlags)
                    If UpgradeFrom >= 50 Then
                        tmpMonitorIntervals.LastAlterDate = .GetDateTime(liLastAlterDate)
                        tmpMonitorIntervals.LastAlterUser = .GetString(liLastAlterUser)
                        tmpMonitorIntervals.StartTime = .GetDouble(liStartTime)
                        tmpMonitorIntervals.EndTime = .GetDouble(liIntervalEnd)
                    Else
                        ' Rows from before version 50 have no audit columns, so the copy stamps
                        ' the current UTC time and the user "Upgrade".
                        tmpMonitorIntervals.LastAlterDate = DateTime.UtcNow
                        tmpMonitorIntervals.LastAlterUser = "Upgrade"
                        tmpMonitorIntervals.StartTime = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(liStartTime)) 'seconds
                        tmpMonitorIntervals.EndTime = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(liIntervalEnd))
                    End If
                    cSyncDBAccess.Tables.MonitorIntervals.AddMonitorIntervalsRow(tmpMonitorIntervals)

                    If (tmpMonitorIntervals.IntervalId > liMonitorIntervalId) Then
                        liMonitorIntervalId = tmpMonitorIntervals.IntervalId
                    End If

                    ' With the table cleared at the start, 450 source rows give writes at the
                    ' 200th and 400th row and a final write of 50 in the cleanup.
                    If (cSyncDBAccess.Tables.MonitorIntervals.Rows.Count >= 200) Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.MonitorIntervals)
                        cSyncDBAccess.Tables.MonitorIntervals.Clear()
                    End If

                End While
            End With
            If rdrMonitorIntervals IsNot Nothing Then
                rdrMonitorIntervals.Close()
                rdrMonitorIntervals = Nothing
            End If

            ' _____________________________________________________
            ' _____________________________________________________
            ' Cleanup
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.MonitorIntervals)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.MonitorIntervals)
            cSyncDBAccess.Tables.MonitorIntervals.Clear()

            ' Stores the highest copied IntervalId, or 0 when the old table was empty.
            cAdoNet.ControlValueSet("IntervalId", liMonitorIntervalId, Integer.MinValue, "")
        Catch Ex As System.Exception
            Throw
        Finally
            If rdrMonitorIntervals IsNot Nothing Then
                rdrMonitorIntervals.Close()
                rdrMonitorIntervals = Nothing
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(liOldTab)
        End Try

    End Sub

    ''' <summary>
    ''' Copies old ArchiveRules rows. Version 50 and up read ArchiveRetention, LastAlterDate and
    ''' IntervalEnd directly. Earlier versions convert IntervalEnd from a date value to seconds and
    ''' derive ArchiveRetention from the LastAlter column, which is read only from version 41.
    ''' </summary>
    Private Sub CopyArchiveRulesTable(Optional ByRef UpgradeFrom As Integer = 60)
        Const cCommandArchiveRules As String = "SELECT * from ArchiveRules"

        Dim rdrArchiveRules As System.Data.Common.DbDataReader = Nothing
        ' Highest ArchiveRuleId copied; never set before the loop, so it starts at the Integer
        ' default of 0.
        Dim liArchiveRuleId As Integer
        Dim liOldTab As Integer
        Dim tmpArchiveRulesTable As SyncDBLib.DBTables.ArchiveRulesRow
        Dim lsOldKey As String
        Dim lSqlSelect As System.Data.SqlClient.SqlCommand
        Dim lOleSelect As System.Data.OleDb.OleDbCommand
        Dim liLastAlterDate As Integer
        Dim liIntervalEnd As Integer
        Dim liArchiveRuleName As Integer
        Dim liArchiveRetention As Integer
        Dim liLastAlterUser As Integer
        Dim liLastAlter As Integer
        ' Holds the column ordinal, while liArchiveRuleId holds the highest id value.
        Dim liArchiveRuleIdOrd As Integer
        Dim liFlags As Integer
        Dim liMaxDailyVersions As Integer
        Dim liMaxVersions As Integer


        Try

            liOldTab = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyArchiveRulesTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(978)
            Copy_ResetCounter()

            ' _____________________________________________________
            ' Initialize the output table
            cSyncDBAccess.Tables.ArchiveRules.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.ArchiveRules, True, False, "")
            Copy_ResetCounter()

            ' Read the old table rows.
            ' and copy them to rows for the new table.
            ' A - initialize the SELECT command
            lsOldKey = cCommandArchiveRules
            If cOldAdoNet.IsSqlServer Then
                lSqlSelect = New System.Data.SqlClient.SqlCommand(lsOldKey, OldDB_SQLConnection)
                rdrArchiveRules = lSqlSelect.ExecuteReader()
            Else
                lOleSelect = New System.Data.OleDb.OleDbCommand(lsOldKey, OldDB_OleConnection)
                rdrArchiveRules = lOleSelect.ExecuteReader()
            End If

            ' B - initialize the retrieved value from the old key table
            With rdrArchiveRules
                liArchiveRuleIdOrd = .GetOrdinal("ArchiveRuleId")
                liArchiveRuleName = .GetOrdinal("ArchiveRuleName")
                liMaxVersions = .GetOrdinal("MaxVersions")
                liMaxDailyVersions = .GetOrdinal("MaxDailyVersions")
                liFlags = .GetOrdinal("Flags")
                liIntervalEnd = .GetOrdinal("IntervalEnd")
                liLastAlterUser = .GetOrdinal("LastAlterUser")
                ' Versions 41 to 49 resolve LastAlter, which the conversion below reads as a
                ' retention value; below 41 neither column is resolved.
                If UpgradeFrom >= 50 Then
                    liArchiveRetention = .GetOrdinal("ArchiveRetention")
                    liLastAlterDate = .GetOrdinal("LastAlterDate")
                ElseIf UpgradeFrom >= 41 Then
                    liLastAlter = .GetOrdinal("LastAlter")
                End If

                While rdrArchiveRules.Read()
                    Copy_TestCancel()

                    tmpArchiveRulesTable = cSyncDBAccess.Tables.ArchiveRules.NewArchiveRulesRow
                    tmpArchiveRulesTable.ArchiveRuleId = .GetInt32(liArchiveRuleIdOrd)
                    tmpArchiveRulesTable.ArchiveRuleName = .GetString(liArchiveRuleName)
                    tmpArchiveRulesTable.MaxVersions = .GetInt32(liMaxVersions)
                    tmpArchiveRulesTable.MaxDailyVersions = .GetInt32(liMaxDailyVersions)
                    tmpArchiveRulesTable.Flags = .GetInt32(liFlags)
                    If UpgradeFrom >= 50 Then
                        tmpArchiveRulesTable.ArchiveRetention = .GetDouble(liArchiveRetention)
                        tmpArchiveRulesTable.LastAlterDate = .GetDateTime(liLastAlterDate)
                        tmpArchiveRulesTable.LastAlterUser = .GetString(liLastAlterUser)
                        tmpArchiveRulesTable.IntervalEnd = .GetDouble(liIntervalEnd)
                    Else
                        tmpArchiveRulesTable.IntervalEnd = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(liIntervalEnd))
                        ' Caps the converted IntervalEnd at the number of seconds between the two
                        ' date literals; any larger value is replaced by exactly that cap.
                        If (tmpArchiveRulesTable.IntervalEnd > (#8/15/2089#.Subtract(#1/1/1900#)).TotalSeconds) Then tmpArchiveRulesTable.IntervalEnd = (#8/15/2089#.Subtract(#1/1/1900#)).TotalSeconds
                        ' A non-null LastAlter strictly between the base date and the upper cutoff
                        ' is read as an offset from the base date and turned into seconds. For
                        ' example, 30 days after the base gives 30 × 86400 = 2,592,000 seconds.
                        If UpgradeFrom >= 41 _
                            AndAlso Not .IsDBNull(liLastAlter) AndAlso .GetDateTime(liLastAlter) > #1/1/1900# _
                            AndAlso .GetDateTime(liLastAlter) < #1/1/2003# Then
                            tmpArchiveRulesTable.ArchiveRetention = .GetDateTime(liLastAlter).Subtract(#1/1/1900#).TotalSeconds ' seconds
                        Else
                            ' Fallback retention, used when LastAlter was not resolved (below 41),
                            ' is null, or lies outside the accepted range.
                            tmpArchiveRulesTable.ArchiveRetention = 7776000.0
                        End If
                        tmpArchiveRulesTable.LastAlterDate = Date.UtcNow
                        ' In older rows a null user becomes "Upgrade"; the version-50 branch above
                        ' calls GetString with no null check.
                        If .IsDBNull(liLastAlterUser) Then
                            tmpArchiveRulesTable.LastAlterUser = "Upgrade"
                        Else
                            tmpArchiveRulesTable.LastAlterUser = .GetString(liLastAlterUser)
                        End If
                    End If
                    cSyncDBAccess.Tables.ArchiveRules.AddArchiveRulesRow(tmpArchiveRulesTable)

                    If (tmpArchiveRulesTable.ArchiveRuleId > liArchiveRuleId) Then
                        liArchiveRuleId = tmpArchiveRulesTable.ArchiveRuleId
                    End If

                    ' Same 200-row batching as the other copies; the last partial batch is written
                    ' in the cleanup.
                    If (cSyncDBAccess.Tables.ArchiveRules.Rows.Count >= 200) Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.ArchiveRules)
                        cSyncDBAccess.Tables.ArchiveRules.Clear()
                    End If

                End While
            End With
            If rdrArchiveRules IsNot Nothing Then
                rdrArchiveRules.Close()
                rdrArchiveRules = Nothing
            End If

            ' _____________________________________________________
            ' _____________________________________________________
            ' Cleanup
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.ArchiveRules)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.ArchiveRules)
            cSyncDBAccess.Tables.ArchiveRules.Clear()

            ' Stores the highest copied ArchiveRuleId as the ArchiveRuleId control value.
            cAdoNet.ControlValueSet("ArchiveRuleId", liArchiveRuleId, Integer.MinValue, "")

        Catch Ex As System.Exception
            Throw
        Finally
            If rdrArchiveRules IsNot Nothing Then
                rdrArchiveRules.Close()
                rdrArchiveRules = Nothing
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(liOldTab)
        End Try

    End Sub

    ''' <summary>
    ''' Copies every DesktopFolders row, with no version-dependent columns. Rows are not batched, so
    ''' all of them are held in memory until the single write in the cleanup.
    ''' </summary>
    Private Sub CopyDesktopFoldersTable(Optional ByRef UpgradeFrom As Integer = 60)
        Const cCommandDesktopFolders As String = "SELECT * from DesktopFolders"
        Dim rdrDesktopFolders As System.Data.Common.DbDataReader = Nothing

        Dim tmpDesktopFoldersTable As SyncDBLib.DBTables.DesktopFoldersRow

        Dim liDesktopFolderId As Integer
        Dim liOldTab As Integer

        Try
            liOldTab = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyDesktopFoldersTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(3265)  'DesktopFolders
            Copy_ResetCounter()

            ' _____________________________________________________
            ' Initialize the output table
            cSyncDBAccess.Tables.DesktopFolders.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.DesktopFolders, True, False, "")

            ' Highest DesktopFolderId seen; stays 0 for an empty source.
            liDesktopFolderId = 0

            ' _____________________________________________________
            Copy_ResetCounter()

            If cOldAdoNet.IsSqlServer Then
                Dim lSqlSelect As New System.Data.SqlClient.SqlCommand(cCommandDesktopFolders, OldDB_SQLConnection)
                rdrDesktopFolders = lSqlSelect.ExecuteReader()
            Else
                Dim lOleSelect As New System.Data.OleDb.OleDbCommand(cCommandDesktopFolders, OldDB_OleConnection)
                rdrDesktopFolders = lOleSelect.ExecuteReader()
            End If

            With rdrDesktopFolders
                Dim liDesktopFolderIdOrd As Integer = .GetOrdinal("DesktopFolderId")
                Dim liFolderName As Integer = .GetOrdinal("FolderName")
                Dim liFolderDescription As Integer = .GetOrdinal("FolderDescription")
                Dim liNextSecurityIdOrd As Integer = .GetOrdinal("NextSecurityId")
                Dim liLastAlterDateOrd As Integer = .GetOrdinal("LastAlterDate")
                Dim liLastAlterUserOrd As Integer = .GetOrdinal("LastAlterUser")
                Dim liFlagsOrd As Integer = .GetOrdinal("Flags")

                While rdrDesktopFolders.Read()
                    Copy_TestCancel()
                    tmpDesktopFoldersTable = cSyncDBAccess.Tables.DesktopFolders.NewDesktopFoldersRow
                    tmpDesktopFoldersTable.DesktopFolderId = .GetInt32(liDesktopFolderIdOrd)
                    tmpDesktopFoldersTable.FolderName = .GetString(liFolderName)
                    tmpDesktopFoldersTable.FolderDescription = .GetString(liFolderDescription)
                    tmpDesktopFoldersTable.NextSecurityId = .GetInt32(liNextSecurityIdOrd)
                    tmpDesktopFoldersTable.LastAlterDate = .GetDateTime(liLastAlterDateOrd)
                    ' A null user becomes an empty string; the other columns are read without null
                    ' checks, so a null in any of them throws.
                    If .IsDBNull(liLastAlterUserOrd) Then tmpDesktopFoldersTable.LastAlterUser = "" Else tmpDesktopFoldersTable.LastAlterUser = .GetString(liLastAlterUserOrd)
                    tmpDesktopFoldersTable.Flags = .GetInt32(liFlagsOrd)

                    If (tmpDesktopFoldersTable.DesktopFolderId > liDesktopFolderId) Then
                        liDesktopFolderId = tmpDesktopFoldersTable.DesktopFolderId
                    End If

                    cSyncDBAccess.Tables.DesktopFolders.AddDesktopFoldersRow(tmpDesktopFoldersTable)
                End While
            End With

            If rdrDesktopFolders IsNot Nothing Then
                rdrDesktopFolders.Close()
                rdrDesktopFolders = Nothing
            End If

            ' _____________________________________________________
            ' _____________________________________________________
            ' Cleanup
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.DesktopFolders)

            ' Stores the highest copied DesktopFolderId as the control value.
            cAdoNet.ControlValueSet("DesktopFolderId", liDesktopFolderId, Integer.MinValue, "")

        Catch Ex As System.Exception
            Throw
        Finally
            If rdrDesktopFolders IsNot Nothing Then
                rdrDesktopFolders.Close()
                rdrDesktopFolders = Nothing
            End If
            SPIMsgManager.cSPI.SPI_RoutinePop(liOldTab)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a single default desktop folder with id 0 when the in-memory DesktopFolders table is
    ''' empty; its name and description come from SPI_Msg.
    ''' </summary>
    Private Sub CreateDesktopFoldersTable()
        Dim liInitDesktopFolderId As Integer
        Dim liOldTab As Integer
        Dim toDesktopFoldersRow As DesktopFoldersRow

        Try
            liOldTab = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CreateDesktopFoldersTable", -2)

            ' Checks only the in-memory table, not the database; a table still holding rows from
            ' CopyDesktopFoldersTable skips this step.
            If cSyncDBAccess.Tables.DesktopFolders.Rows.Count <= 0 Then
                ' Only this routine checks WelcomeForm for Nothing; when it is absent, the status
                ' text and the counter reset are skipped.
                If WelcomeForm IsNot Nothing Then
                    WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(3266)
                    Copy_ResetCounter()
                End If

                cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.DesktopFolders, True, False, "")
                liInitDesktopFolderId = 0

                toDesktopFoldersRow = cSyncDBAccess.Tables.DesktopFolders.NewDesktopFoldersRow
                toDesktopFoldersRow.DesktopFolderId = 0
                toDesktopFoldersRow.FolderName = SPIMsgManager.SPI_Msg(3267)
                toDesktopFoldersRow.FolderDescription = SPIMsgManager.SPI_Msg(3268)
                toDesktopFoldersRow.NextSecurityId = 1 ' One security folder
                toDesktopFoldersRow.LastAlterDate = Date.UtcNow
                toDesktopFoldersRow.LastAlterUser = "Upgrade"
                toDesktopFoldersRow.Flags = 0

                ' With the id fixed at 0 the comparison is false, so liInitDesktopFolderId stays
                ' 0, and 0 is stored as the control value.
                If (toDesktopFoldersRow.DesktopFolderId > liInitDesktopFolderId) Then
                    liInitDesktopFolderId = toDesktopFoldersRow.DesktopFolderId
                End If

                cSyncDBAccess.Tables.DesktopFolders.AddDesktopFoldersRow(toDesktopFoldersRow)
                ' The single new row is written and the adapter freed before the control value is
                ' set.
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.DesktopFolders)

                cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.DesktopFolders)
                cAdoNet.ControlValueSet("DesktopFolderId", liInitDesktopFolderId, Integer.MinValue, "")
            End If

        Catch Ex As Exception
            Throw
        End Try

        SPIMsgManager.cSPI.SPI_RoutinePop(liOldTab)

    End Sub

#End Region
#End Region

End Class
