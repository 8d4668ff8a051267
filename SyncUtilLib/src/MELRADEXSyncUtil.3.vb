' Copies three configuration tables from an older database into the typed tables held by
' cSyncDBAccess during an upgrade: RelationRoots, RelationAgents and RootPaths. Each copy opens a
' reader on the old store, using SqlClient when cOldAdoNet reports SQL Server and OleDb otherwise.
' It then builds new rows column by column, filling columns the source schema lacks with defaults
' chosen from UpgradeFrom. Rows are written out through DataAdapterUpdate in batches of 200. The
' RelationAgents copy filters against RootPaths rows already in memory, so RootPaths must be
' copied first. RootPathServerId finds or creates Servers rows for sources that have no ServerId
' column.
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports SPIDBLib.SPIAdoNet
Imports SPICommonLib.SPICommon
Imports SPICommonLib.SPICommon.RolesEnum
Imports SPILicenseLib
Imports SPILicenseLib.SPICrypto.Symmetric
Imports SyncCommonLib.SyncCommon
Imports SyncCommonLib.SyncCommon.ServerTypeEnum
Imports SyncCommonLib.SyncCommon.Schedule_ConstantsEnum
Imports SyncDBLib.SyncDBAccess
Imports SyncDBLib.SyncDB
Imports SyncDBLib.SyncSafeLogDB
Imports QuaroTo.SPIServerSet
Imports SPIAgentSetLib.SPIAgentSet
Imports System.Transactions
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.SqlTypes.SqlDateTime
Imports SyncObjSecurityLib.SyncObjSecurity

Partial Public Class SPISyncUtil : Implements IDisposable

  ''' <summary>
  ''' Rebuilds the RelationRoots table from the old database's RelationRoots. It leaves the control
  ''' value "RelationId" at the highest copied id, and for sources at Upgrade32_VersionMajor it also
  ''' adds one RelationAgents row per relation.
  ''' </summary>
  Private Sub CopyRelationRootsTable(Optional ByRef UpgradeFrom As Integer = Upgrade60_VersionMajor)
    Dim Rdr As DbDataReader = Nothing
    Dim Cnt As Integer, SrcMethod As Integer, MaxRelationId As Integer
    Dim Row As SyncDBLib.DBTables.RelationRootsRow, SqlCmd As String
    Dim SqlCommand As SqlCommand, OleDbCmd As OleDb.OleDbCommand
    Dim BusyProcessPOS As Integer, BusyExecPOS As Integer, BusyMachinePOS As Integer
    Dim FlagsPOS As Integer, LastExecutedPOS As Integer, LastDurationPOS As Integer
    Dim BusyScheduleIdPOS As Integer, LastScheduleIdPOS As Integer, LogLevelPOS As Integer
    Dim MaxDeletesCancelPOS As Integer, MaxDeletesWarningPOS As Integer
    Dim CompressionPOS As Integer, EncryptionPOS As Integer
    Dim RetryFileCountPOS As Integer, RetryFileWaitPOS As Integer
    Dim RelationIdPOS As Integer, RelationNamePOS As Integer, RelationDescPOS As Integer
    Dim LastAlterUserPOS As Integer, SchedulerUsedPOS As Integer, UserIdPOS As Integer
    Dim LastBlocksizePOS As Integer, LastNumFilesPOS As Integer, LastNumScannedPOS As Integer
    Dim LastBytesPerSecondPOS As Integer
    Dim LastAlterPOS As Integer, LastAlterDatePOS As Integer, DesktopFolderIdPOS As Integer
    Dim PriorityIdPOS As Integer
    Dim ScanSecurDatePOS As Integer, NextSecurityIdPOS As Integer, NextNodeIdPOS As Integer
    Dim NextFileIdPOS As Integer, LastCompletedPOS As Integer
    Dim LastFullDateScanPOS As Integer, LastFullScanFilesPOS As Integer

    Dim LastFullScanDurationPOS As Integer

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'Copy RelationRoots Table
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Try
      ' The value returned here is the handle that SPI_RoutinePop receives in Finally, so the push
      ' and pop stay paired even when the copy throws.
      SrcMethod = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyRelationRootsTable", -2)

      WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(967)

      Copy_ResetCounter()
      ' The table is emptied before its adapter is set up, so only rows read from the old database
      ' are sent by the later DataAdapterUpdate calls.
      cSyncDBAccess.Tables.RelationRoots.Clear()
      cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRoots, True)

      'Copy old RelationRoots table to new table
      Copy_ResetCounter()
      SqlCmd = "SELECT * from RelationRoots"
      If cOldAdoNet.IsSqlServer Then
        SqlCommand = New SqlClient.SqlCommand(SqlCmd, OldDB_SQLConnection)
        Rdr = SqlCommand.ExecuteReader()
      Else
        OleDbCmd = New OleDb.OleDbCommand(SqlCmd, OldDB_OleConnection)
        Rdr = OleDbCmd.ExecuteReader()
      End If

      MaxRelationId = 0
      With Rdr
        RelationIdPOS = .GetOrdinal("RelationId")
        RelationNamePOS = .GetOrdinal("RelationName")
        RelationDescPOS = .GetOrdinal("RelationDesc")
        LastAlterUserPOS = .GetOrdinal("LastAlterUser")
        SchedulerUsedPOS = .GetOrdinal("SchedulerUsed")
        LastScheduleIdPOS = .GetOrdinal("LastScheduleId")
        BusyScheduleIdPOS = .GetOrdinal("BusyScheduleId")
        BusyExecPOS = .GetOrdinal("BusyExecId")
        BusyProcessPOS = .GetOrdinal("BusyProcessId")
        UserIdPOS = .GetOrdinal("UserId")
        LastBlocksizePOS = .GetOrdinal("LastBlocksize")
        LastNumFilesPOS = .GetOrdinal("LastNumFiles")
        LastNumScannedPOS = .GetOrdinal("LastNumScanned")
        LastBytesPerSecondPOS = .GetOrdinal("LastBytesPerSecond")
        RetryFileCountPOS = .GetOrdinal("RetryFileCount")
        PriorityIdPOS = .GetOrdinal("PriorityId")
        BusyMachinePOS = .GetOrdinal("BusyMachine")
        FlagsPOS = .GetOrdinal("Flags")
        LastExecutedPOS = .GetOrdinal("LastExecuted")
        LastDurationPOS = .GetOrdinal("LastDuration")
        RetryFileWaitPOS = .GetOrdinal("RetryFileWait")
        ' GetOrdinal throws when a column is absent, so columns are looked up only for the schema
        ' versions that have them. Ordinals skipped here stay 0 and are never read, because the
        ' row-building code checks the same version tests.
        If UpgradeFrom > Upgrade32_VersionMajor Then
          CompressionPOS = .GetOrdinal("Compression")
          EncryptionPOS = .GetOrdinal("Encryption")
          MaxDeletesCancelPOS = .GetOrdinal("MaxDeletesCancel")
          MaxDeletesWarningPOS = .GetOrdinal("MaxDeletesWarning")
        End If
        If UpgradeFrom >= Upgrade50_VersionMajor Then
          LastAlterDatePOS = .GetOrdinal("LastAlterDate")
          DesktopFolderIdPOS = .GetOrdinal("DesktopFolderId")
          ScanSecurDatePOS = .GetOrdinal("ScanSecurDate")
          NextSecurityIdPOS = .GetOrdinal("NextSecurityId")
          NextNodeIdPOS = .GetOrdinal("NextNodeId")
          NextFileIdPOS = .GetOrdinal("NextFileId")
          LastCompletedPOS = .GetOrdinal("LastCompleted")
        Else
          ' Sources older than 5.0 have a LastAlter column in place of LastAlterDate; it is copied
          ' into LastAlterDate below.
          LastAlterPOS = .GetOrdinal("LastAlter")
        End If
        If UpgradeFrom >= Upgrade60_VersionMajor Then
          LastFullDateScanPOS = .GetOrdinal("LastFullScanDate")
          LastFullScanFilesPOS = .GetOrdinal("LastFullScanFiles")
          LastFullScanDurationPOS = .GetOrdinal("LastFullScanDuration")
        End If

        Do While Rdr.Read
          Copy_TestCancel()
          Row = cSyncDBAccess.Tables.RelationRoots.NewRelationRootsRow
          Row.RelationId = .GetInt32(RelationIdPOS)
          Row.RelationName = .GetString(RelationNamePOS)
          ' Nullable text columns are stored as empty strings rather than DBNull in the new row.
          If .IsDBNull(RelationDescPOS) Then
            Row.RelationDesc = ""
          Else
            Row.RelationDesc = .GetString(RelationDescPOS)
          End If
          If .IsDBNull(LastAlterUserPOS) Then
            Row.LastAlterUser = ""
          Else
            Row.LastAlterUser = .GetString(LastAlterUserPOS)
          End If
          If .IsDBNull(SchedulerUsedPOS) Then
            Row.SchedulerUsed = ""
          Else
            Row.SchedulerUsed = .GetString(SchedulerUsedPOS)
          End If
          ' Sources at 3.2 have no compression, encryption or delete-limit columns. They get 0 for
          ' compression and encryption and -1 for both MaxDeletes values.
          If UpgradeFrom = Upgrade32_VersionMajor Then
            Row.Compression = 0
            Row.Encryption = 0
            Row.MaxDeletesCancel = -1
            Row.MaxDeletesWarning = -1
          Else
            Row.Compression = .GetInt32(CompressionPOS)
            Row.Encryption = .GetInt32(EncryptionPOS)
            Row.MaxDeletesCancel = .GetInt32(MaxDeletesCancelPOS)
            Row.MaxDeletesWarning = .GetInt32(MaxDeletesWarningPOS)
          End If
          Row.LastScheduleId = .GetInt32(LastScheduleIdPOS)
          Row.BusyScheduleId = .GetInt32(BusyScheduleIdPOS)
          Row.BusyExecId = .GetInt32(BusyExecPOS)
          Row.BusyProcessId = .GetInt32(BusyProcessPOS)
          If .IsDBNull(UserIdPOS) Then
            Row.UserId = ""
          Else
            Row.UserId = .GetString(UserIdPOS)
          End If
          Row.LastBlocksize = .GetInt32(LastBlocksizePOS)
          Row.LastNumFiles = .GetInt32(LastNumFilesPOS)
          Row.LastNumScanned = .GetInt32(LastNumScannedPOS)
          Row.LastBytesPerSecond = .GetDouble(LastBytesPerSecondPOS)
          ' RetryFileCount is read as a 16-bit value, so the source column must be a short integer
          ' or GetInt16 throws.
          Row.RetryFileCount = .GetInt16(RetryFileCountPOS)
          Row.PriorityId = .GetInt32(PriorityIdPOS)
          ' The old table has no BusyAgentId column, so every copied relation starts with an empty
          ' one.
          Row.BusyAgentId = ""
          If .IsDBNull(BusyMachinePOS) Then
            Row.BusyMachine = ""
          Else
            Row.BusyMachine = .GetString(BusyMachinePOS)
          End If
          Row.Flags = .GetInt32(FlagsPOS)
          If UpgradeFrom >= Upgrade50_VersionMajor Then
            Row.LastAlterDate = .GetDateTime(LastAlterDatePOS)
            Row.DesktopFolderId = .GetInt32(DesktopFolderIdPOS)
            Row.ScanSecurDate = .GetDateTime(ScanSecurDatePOS)
            Row.NextSecurityId = .GetInt32(NextSecurityIdPOS)
            Row.NextNodeId = .GetInt32(NextNodeIdPOS)
            Row.NextFileId = .GetInt32(NextFileIdPOS)
            Row.LastCompleted = .GetDateTime(LastCompletedPOS)
            Row.LastDuration = .GetDouble(LastDurationPOS)
            Row.RetryFileWait = .GetDouble(RetryFileWaitPOS)
            Row.LastExecuted = .GetDateTime(LastExecutedPOS)
            ' Sources from 5.0 up to, but not including, 6.0 get bits 4096 and 8192 ORed into the
            ' copied Flags. A 6.0 source keeps its Flags unchanged.
            If UpgradeFrom < Upgrade60_VersionMajor Then
              Row.Flags = Row.Flags Or 4096 Or 8192
            End If
          Else
            ' Pre-5.0 sources have no folder, scan-security or id-counter columns. The id counters
            ' start at 1, and bits 2048 and 4096 are added to Flags below.
            Row.LastAlterDate = .GetDateTime(LastAlterPOS)
            Row.DesktopFolderId = 0
            Row.NextSecurityId = 1
            Row.NextNodeId = 1
            Row.NextFileId = 1
            Row.LastCompleted = #01/01/1900#
            ' Pre-5.0 sources store durations as date values. SPI_DBDuration turns them into
            ' the Double the new column holds.
            Row.LastDuration = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(LastDurationPOS))
            Row.RetryFileWait = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(RetryFileWaitPOS))
            ' GetValue is used instead of GetDateTime, so a null LastExecuted does not throw here;
            ' SPI_UseDBDateZero receives the raw value.
            Row.LastExecuted = SPI_UseDBDateZero(.GetValue(LastExecutedPOS))
            ' Pre-5.0 sources have no ScanSecurDate, so it takes the LastExecuted value just
            ' computed. This line must therefore stay after the line above.
            Row.ScanSecurDate = Row.LastExecuted
            Row.Flags = Row.Flags Or 2048 Or 4096
          End If
          ' Full-scan statistics exist only from 6.0. Older sources get zero counts and the same
          ' fixed early date used for LastCompleted.
          If UpgradeFrom >= Upgrade60_VersionMajor Then
            Row.LastFullScanDate = .GetDateTime(LastFullDateScanPOS)
            Row.LastFullScanDuration = .GetDouble(LastFullScanDurationPOS)
            Row.LastFullScanFiles = .GetInt32(LastFullScanFilesPOS)
          Else
            Row.LastFullScanDate = #01/01/1900#
            Row.LastFullScanDuration = 0
            Row.LastFullScanFiles = 0
          End If
          cSyncDBAccess.Tables.RelationRoots.AddRelationRootsRow(Row)
          ' Tracks the highest id seen. For example, ids 3, 17 and 9 leave MaxRelationId at 17,
          ' which is stored as the "RelationId" control value after the loop.
          If Row.RelationId > MaxRelationId Then MaxRelationId = Row.RelationId
          Cnt += 1
          ' Rows are flushed every 200 adds and the table is not cleared. With 450 source rows,
          ' updates run after rows 200 and 400, and the final update after the loop writes the
          ' last 50.
          If Cnt >= 200 Then
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRoots)
            Cnt = 0
          End If
          If UpgradeFrom = Upgrade32_VersionMajor Then
            ' Goes through cAdoNet, the new database, not the old one. It inserts an AgentId 0 row
            ' for this relation with empty registers and the user 'Update'.
            cAdoNet.ExecuteCmd("Insert Into RelationAgents (RelationId, AgentId, Flags, LastAlterDate, LastAlterUser, AgentReg1, AgentReg2) Values (" & Row.RelationId & ", 0,0," & cAdoNet.SQLDateTime(Date.UtcNow) & ",'Update', '', '')")
          End If
        Loop
      End With
      ' The reader is closed before the final update and set to Nothing, so the Finally block does
      ' not close it a second time.
      If Rdr IsNot Nothing Then Rdr.Close() : Rdr = Nothing
      cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRoots)
      cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RelationRoots)
      ' Records the highest copied id in the control value "RelationId"; it stays 0 when the
      ' source table is empty.
      cAdoNet.ControlValueSet("RelationId", MaxRelationId)
    Catch ex As Exception
      Throw
    Finally
      If Rdr IsNot Nothing Then Rdr.Close() : Rdr = Nothing
      SPIMsgManager.cSPI.SPI_RoutinePop(SrcMethod)
    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds RelationAgents from the old database. It keeps only pairs whose RelationId and
  ''' AgentId already appear in the in-memory RootPaths table, and logs each pair it skips.
  ''' </summary>
  Private Sub CopyRelationAgentsTable(Optional ByRef UpgradeFrom As Integer = Upgrade60_VersionMajor)
    Dim Rdr As DbDataReader = Nothing
    Dim Cnt As Integer, SrcMethod As Integer
    Dim Row As SyncDBLib.DBTables.RelationAgentsRow, SqlCmd As String
    Dim SqlCommand As SqlCommand, OleDbCmd As OleDb.OleDbCommand
    Dim RelationIdPOS As Integer, AgentIdPOS As Integer, FlagsPOS As Integer, AgentReg1POS As Integer
    Dim AgentReg2POS As Integer, LastAlterDatePOS As Integer, LastAlterUserPOS As Integer
    Dim RelAgRow() As SyncDBLib.DBTables.RootPathsRow

    'Copy old RelationAgents table To New RelationAgents table

    Try
      SrcMethod = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyRelationAgentsTable", -2)

      WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(968)

      Copy_ResetCounter()
      cSyncDBAccess.Tables.RelationAgents.Clear()
      cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationAgents, True)

      'Copy old RelationAgents table to new table
      Copy_ResetCounter()
      SqlCmd = "SELECT * from RelationAgents"
      If cOldAdoNet.IsSqlServer Then
        SqlCommand = New SqlClient.SqlCommand(SqlCmd, OldDB_SQLConnection)
        Rdr = SqlCommand.ExecuteReader()
      Else
        OleDbCmd = New OleDb.OleDbCommand(SqlCmd, OldDB_OleConnection)
        Rdr = OleDbCmd.ExecuteReader()
      End If

      With Rdr
        RelationIdPOS = .GetOrdinal("RelationID")
        AgentIdPOS = .GetOrdinal("AgentId")
        FlagsPOS = .GetOrdinal("Flags")
        AgentReg1POS = .GetOrdinal("AgentReg1")
        AgentReg2POS = .GetOrdinal("AgentReg2")
        If UpgradeFrom >= Upgrade50_VersionMajor Then
          LastAlterDatePOS = .GetOrdinal("LastAlterDate")
          LastAlterUserPOS = .GetOrdinal("LastAlterUser")
        End If

        Do While Rdr.Read
          Copy_TestCancel()
          ' Filters the in-memory RootPaths rows, which must already hold the copied root paths.
          ' For RelationId 5 and AgentId 2 the expression is "RelationID=5 And AgentID=2"; an
          ' empty result sends the pair to the log instead of the table.
          RelAgRow = cSyncDBAccess.Tables.RootPaths.Select("RelationID=" & .GetInt32(RelationIdPOS) & " And AgentID=" & .GetInt32(AgentIdPOS))
          If RelAgRow.Length > 0 Then
            Row = cSyncDBAccess.Tables.RelationAgents.NewRelationAgentsRow
            Row.RelationId = .GetInt32(RelationIdPOS)
            Row.AgentId = .GetInt32(AgentIdPOS)
            Row.Flags = .GetInt32(FlagsPOS)
            If .IsDBNull(AgentReg1POS) Then
              Row.AgentReg1 = ""
            Else
              ' Register values are not copied verbatim. They pass through UpgradeTranslations,
              ' with 1 for the first register and 2 for the second.
              Row.AgentReg1 = UpgradeTranslations(.GetString(AgentReg1POS), 1)
            End If
            If .IsDBNull(AgentReg2POS) Then
              Row.AgentReg2 = ""
            Else
              Row.AgentReg2 = UpgradeTranslations(.GetString(AgentReg2POS), 2)
            End If
            If UpgradeFrom >= Upgrade50_VersionMajor Then
              Row.LastAlterDate = .GetDateTime(LastAlterDatePOS)
              Row.LastAlterUser = .GetString(LastAlterUserPOS)
            Else
              ' Pre-5.0 sources have no audit columns, so copied rows are stamped with the current
              ' UTC time and the user "Upgrade".
              Row.LastAlterDate = Date.UtcNow
              Row.LastAlterUser = "Upgrade"
            End If
            cSyncDBAccess.Tables.RelationAgents.AddRelationAgentsRow(Row)
            ' This table is cleared after each flush, so Rows.Count counts only rows not yet
            ' written. Memory stays bounded at 200 rows, and the update after the loop sends the
            ' remainder.
            If cSyncDBAccess.Tables.RelationAgents.Rows.Count >= 200 Then
              cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationAgents)
              cSyncDBAccess.Tables.RelationAgents.Clear()
            End If
          Else
            SPIMsgManager.cSPI.cSPILog.InsertMsg("RelationAgent record skipped RelationID = " & .GetInt32(RelationIdPOS) & " AgentId = " & .GetInt32(AgentIdPOS), , True)
          End If
        Loop
      End With
      If Rdr IsNot Nothing Then Rdr.Close() : Rdr = Nothing
      cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationAgents)
      cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RelationAgents)
      ' Clearing after the final update leaves RelationAgents empty in memory once the copy is
      ' done.
      cSyncDBAccess.Tables.RelationAgents.Clear()
    Catch ex As Exception
      Throw
    End Try

    SPIMsgManager.cSPI.SPI_RoutinePop(SrcMethod)
  End Sub

  ''' <summary>
  ''' Rebuilds RootPaths from the old database. Rows are left in memory after the copy, where
  ''' CopyRelationAgentsTable reads them. For 3.2 sources the method also derives each root's
  ''' ServerId and saves any new Servers rows.
  ''' </summary>
  Private Sub CopyRootPathsTable(Optional ByRef UpgradeFrom As Integer = Upgrade60_VersionMajor)
    Dim Rdr As DbDataReader = Nothing
    Dim Cnt As Integer, SrcMethod As Integer, WorkCount As Integer
    Dim Row As SyncDBLib.DBTables.RootPathsRow, SqlCmd As String
    Dim SqlCommand As SqlCommand, OleDbCmd As OleDb.OleDbCommand
    Dim RelationIdPOS As Integer, AgentIdPOS As Integer, RootNumberPOS As Integer, RootPathPOS As Integer
    Dim ConnectionNamePOS As Integer, ConnectionName2POS As Integer, FtpRegister1POS As Integer
    Dim FtpRegister2POS As Integer, FtpProfileIdPOS As Integer, LastVolumeSerialPOS As Integer
    Dim LastVolumeNamePOS As Integer, EnableMonitoringPOS As Integer, FlagsPOS As Integer
    Dim DateCheckedPOS As Integer, LastAlterDatePOS As Integer, LastAlterUserPOS As Integer
    Dim ZoneAdjPOS As Integer
    Dim ServerIdPOS As Integer

    'Copy old RootPaths table To New RootPaths table
    Try
      SrcMethod = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyRootPathsTable", -2)

      WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(969)

      Copy_ResetCounter()
      cSyncDBAccess.Tables.RootPaths.Clear()
      cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RootPaths, True)

      ' 3.2 sources carry no ServerId, so the existing Servers rows are loaded first. This lets
      ' RootPathServerId reuse them by name, and its new rows are saved after the loop.
      If UpgradeFrom = Upgrade32_VersionMajor Then cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Servers, True) : cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Servers)

      Copy_ResetCounter()
      'Delete any orphaned RootPaths records
      If UpgradeFrom < Upgrade60_VersionMajor Then
        ' For sources older than 6.0, root paths whose RelationId has no RelationRoots row are
        ' deleted in the old database before reading, so they are never copied. The SQL Server
        ' form "Delete RootPaths" and the OleDb form "Delete * from" differ only in dialect.
        If cOldAdoNet.IsSqlServer Then
          SqlCommand = New SqlClient.SqlCommand("Delete RootPaths where RelationId not in (Select RelationId from RelationRoots)", OldDB_SQLConnection)
          WorkCount = SqlCommand.ExecuteNonQuery
        Else
          OleDbCmd = New OleDb.OleDbCommand("Delete * from RootPaths where RelationId not in (Select RelationId from RelationRoots)", OldDB_OleConnection)
          WorkCount = OleDbCmd.ExecuteNonQuery
        End If
        ' A log line is written only when at least one orphan was removed, with the count
        ' formatted with thousands separators.
        If WorkCount > 0 Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Deleted {0:n0} orphaned RootPaths records.", WorkCount), , True)
      End If

      'Copy old RootPaths table to new table
      SqlCmd = "SELECT * from RootPaths"
      If cOldAdoNet.IsSqlServer Then
        SqlCommand = New SqlClient.SqlCommand(SqlCmd, OldDB_SQLConnection)
        Rdr = SqlCommand.ExecuteReader()
      Else
        OleDbCmd = New OleDb.OleDbCommand(SqlCmd, OldDB_OleConnection)
        Rdr = OleDbCmd.ExecuteReader()
      End If

      With Rdr
        RelationIdPOS = .GetOrdinal("RelationId")
        RootNumberPOS = .GetOrdinal("RootNumber")
        RootPathPOS = .GetOrdinal("RootPath")
        ConnectionNamePOS = .GetOrdinal("ConnectionName")
        ConnectionName2POS = .GetOrdinal("ConnectionName2")
        FtpRegister1POS = .GetOrdinal("FtpRegister1")
        FtpRegister2POS = .GetOrdinal("FtpRegister2")
        FtpProfileIdPOS = .GetOrdinal("FtpProfileId")
        LastVolumeSerialPOS = .GetOrdinal("LastVolumeSerial")
        LastVolumeNamePOS = .GetOrdinal("LastVolumeName")
        EnableMonitoringPOS = .GetOrdinal("EnableMonitoring")
        FlagsPOS = .GetOrdinal("Flags")
        ' AgentId, DateChecked and ServerId exist only after 3.2; ZoneAdj and the audit columns
        ' exist from 5.0 on.
        If UpgradeFrom > Upgrade32_VersionMajor Then
          AgentIdPOS = .GetOrdinal("AgentId")
          DateCheckedPOS = .GetOrdinal("DateChecked")
          ServerIdPOS = .GetOrdinal("ServerId")
        End If
        If UpgradeFrom >= Upgrade50_VersionMajor Then
          ZoneAdjPOS = .GetOrdinal("ZoneAdj")
          LastAlterDatePOS = .GetOrdinal("LastAlterDate")
          LastAlterUserPOS = .GetOrdinal("LastAlterUser")
        End If
        Do While Rdr.Read
          Copy_TestCancel()
          Row = cSyncDBAccess.Tables.RootPaths.NewRootPathsRow
          Row.RelationId = .GetInt32(RelationIdPOS)
          Row.RootNumber = .GetInt16(RootNumberPOS)
          ' The root path goes through MaxTextValue, with a label naming the path as the second
          ' argument.
          Row.RootPath = MaxTextValue(.GetString(RootPathPOS), "Root Path=" & .GetString(RootPathPOS), True)
          Row.ConnectionName = .GetString(ConnectionNamePOS)
          Row.ConnectionName2 = .GetString(ConnectionName2POS)
          Row.FtpRegister1 = UpgradeTranslations(.GetString(FtpRegister1POS), 1)
          Row.FtpRegister2 = UpgradeTranslations(.GetString(FtpRegister2POS), 2)
          Row.FtpProfileID = .GetInt32(FtpProfileIdPOS)
          If UpgradeFrom = Upgrade32_VersionMajor Then
            Row.AgentId = 0
            Row.DateChecked = Date.UtcNow
            ' The relation id, root number and path set just above are needed here. This call may
            ' add a new Servers row, which is held in memory until the update after the loop.
            Row.ServerId = RootPathServerId(Row.RelationId, Row.RootNumber, Row.RootPath)
          Else
            Row.AgentId = .GetInt32(AgentIdPOS)
            ' As with LastExecuted, DateChecked is read with GetValue, so a null value reaches
            ' SPI_UseDBDateZero instead of throwing.
            Row.DateChecked = SPI_UseDBDateZero(.GetValue(DateCheckedPOS))
            Row.ServerId = .GetInt32(ServerIdPOS)
          End If
          Row.LastVolumeSerial = .GetInt32(LastVolumeSerialPOS)
          Row.LastVolumeName = .GetString(LastVolumeNamePOS)
          Row.EnableMonitoring = .GetBoolean(EnableMonitoringPOS)
          Row.Flags = .GetInt32(FlagsPOS)
          If UpgradeFrom >= Upgrade50_VersionMajor Then
            Row.ZoneAdj = .GetInt16(ZoneAdjPOS)
            Row.LastAlterDate = .GetDateTime(LastAlterDatePOS)
            Row.LastAlterUser = .GetString(LastAlterUserPOS)
          Else
            Row.ZoneAdj = 0
            Row.LastAlterDate = Date.UtcNow
            Row.LastAlterUser = "Upgrade"
          End If
          ' Security is computed from RelationId, RootNumber, ServerId, AgentId and Flags. It must
          ' stay after all five are assigned, or it would be calculated from unset values.
          Row.Security = cSyncCommon.RootPaths_Security_Calc(Row.RelationId, Row.RootNumber, Row.ServerId, Row.AgentId, Row.Flags)
          cSyncDBAccess.Tables.RootPaths.AddRootPathsRow(Row)
          Cnt += 1
          ' The table is flushed every 200 rows but never cleared. The copied rows stay in
          ' RootPaths for the RelationAgents filter.
          If Cnt >= 200 Then
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RootPaths)
            Cnt = 0
          End If
        Loop
      End With
      If Rdr IsNot Nothing Then Rdr.Close() : Rdr = Nothing
      cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RootPaths)
      cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RootPaths)
      ' Saves the Servers rows created by RootPathServerId during the loop. This happens only for
      ' 3.2 sources, the only case where that table was loaded.
      If UpgradeFrom = Upgrade32_VersionMajor Then cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Servers) : cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Servers)
    Catch ex As Exception
      Throw
    Finally
      If Rdr IsNot Nothing Then Rdr.Close() : Rdr = Nothing
      SPIMsgManager.cSPI.SPI_RoutinePop(SrcMethod)
    End Try
  End Sub

  ''' <summary>
  ''' Returns the ServerId for the server named in a root path. It reuses a Servers row with the
  ''' same name or creates one with a new id from the "ServerId" control counter. The row's Security
  ''' and Security2 values are recomputed either way.
  ''' </summary>
  Private Function RootPathServerId(ByRef RelationId As Integer, ByRef RootNumber As Short, ByRef RootPath As String) As Integer
    Dim ServerId As Integer, PathInfo As SPIPathParts
    Dim ServerRow As SyncDBLib.DBTables.ServersRow, ServerRows() As SyncDBLib.DBTables.ServersRow
    Dim ServerFlags As Integer

    Try
      ' Parses the path, normalized by SPI_BackslashAtEnd, into PathInfo. Only its ServerName and
      ' IsFTP parts are used below.
      cAgentSet.LocalAgent.SPIAgent_ParsePath(SPIMsgManager.cSPI.SPI_BackslashAtEnd(RootPath, "\"), PathInfo, True, True)

      'Find or create the server row
      ServerRows = cSyncDBAccess.Tables.Servers.Select("ServerName='" & Replace(PathInfo.ServerName, "'", "''") & "'")
      If ServerRows IsNot Nothing AndAlso ServerRows.Length > 0 Then
        ' When several rows share the name, the first one found is used.
        ServerRow = ServerRows(0)
      Else
        ServerRow = cSyncDBAccess.Tables.Servers.NewServersRow
        ServerRow.ServerName = PathInfo.ServerName
        ' Each new server takes the next value of the "ServerId" control counter, so repeated
        ' roots on the same server get one id, and new servers never reuse an id.
        ServerRow.ServerId = cAdoNet.ControlNumIncrement("ServerId", 1)
        ServerRow.AgentAccessName = ""
        ServerRow.Provider = ""
        ServerRow.NetType = 0
        ServerRow.NetSubType = 0
        ServerRow.SV_Type = 0
        ServerRow.VersionMajor = 0
        ServerRow.VersionMinor = 0
        ServerRow.DomainName = ""
        ServerRow.SV_Flags = 0
        ServerRow.DateChecked = #01/01/1900#
        ServerRow.AgentReg1 = ""
        ServerRow.AgentReg2 = ""
        ServerRow.SID = ""
        ' New servers always carry bit 8192. Bit 64 is added for FTP paths, giving Flags 8256 for
        ' an FTP server and 8192 otherwise.
        ServerFlags = 8192
        If PathInfo.IsFTP Then ServerFlags = ServerFlags Or 64
        ServerRow.Flags = ServerFlags
        ServerRow.PortNumber = 0
        ServerRow.EventLogLevel = 0
      End If
      ' Both security values are recomputed for found rows too. Security2 depends on the id, type,
      ' version, date and flag fields, so it must follow their assignment.
      ServerRow.Security = SPILicenseLib.SPICrypto.Symmetric.TranslateTo(ServerRow.ServerName, 3)
      ServerRow.Security2 = QuaroTo.SPIServerSet.Servers_Security2_Calc(ServerRow.ServerId, ServerRow.NetType, ServerRow.NetSubType, ServerRow.DateChecked, ServerRow.Flags, ServerRow.VersionMajor, ServerRow.VersionMinor, ServerRow.SV_Type, ServerRow.SV_Flags)
      ' Only a newly created row is still Detached; rows found by Select already belong to the
      ' table and must not be added again.
      If ServerRow.RowState = DataRowState.Detached Then cSyncDBAccess.Tables.Servers.AddServersRow(ServerRow)

      ServerId = ServerRow.ServerId
    Catch ex As Exception
      Throw
    End Try
    RootPathServerId = ServerId
  End Function

End Class
