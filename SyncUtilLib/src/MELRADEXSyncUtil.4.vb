' Copies the Security, Licenses, JobDefinitions and RelationRules tables, with the
' RelationRulePaths of each rule, from an older database into the typed tables of cSyncDBAccess.
' The old database is reached through SqlClient or OleDb, chosen by cOldAdoNet.IsSqlServer. Each
' copy follows the same path: show a progress message, clear the target table and initialise its
' adapter, read source rows by column ordinal, build typed rows, write and clear every batch of
' 200, then write the remainder and free the adapter. UpgradeFrom gives the source schema level;
' columns added at levels 41, 50, 51 and 55 are read only when that level has them, and otherwise
' get defaults. Below level 60, orphaned rows are first deleted from the source and the Licenses
' copy is skipped.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Math
Imports System.ComponentModel
Imports ADODB
Imports ADOX
Imports System.Security
Imports System.Transactions
Imports System.Transactions.TransactionManager
Imports System.Data.Common
Imports Microsoft.Win32
Imports System.Runtime.Remoting.Messaging
Imports System.Web

Imports SPIDBLib
Imports SPICommonLib
Imports SPIAgentSetLib
Imports QuaroTo
Imports SPILicenseLib

Imports SyncCommonLib
Imports SyncDBLib
Imports SyncObjSecurityLib

Partial Public Class SPISyncUtil
	Implements IDisposable


    ''' <summary>
    ''' Streams every Security row from the old database into cSyncDBAccess.Tables.Security and
    ''' passes the second '|'-separated part of each SID through UpgradeTranslations. UpgradeFrom is
    ''' accepted but not read here, so the copy runs the same way at every level.
    ''' </summary>
    Private Sub CopySecurityTable(Optional ByRef UpgradeFrom As Integer = 60)
        ' Declared outside the Try so the Finally block can still close a reader left open by an
        ' exception.
        Dim Reader As DbDataReader = Nothing

        Dim nRoutine As Integer
        Try
            ' The value returned by the push is kept in nRoutine and handed back to SPI_RoutinePop
            ' in the Finally block, so the entry is removed on both the normal and the exception
            ' path.
            nRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopySecurityTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(3263)

            Copy_ResetCounter()
            ' The table is emptied before DataAdapterInit, so the first batch holds only rows from
            ' this copy.
            cSyncDBAccess.Tables.Security.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Security, True, False, "")

            Copy_ResetCounter()
            Dim InputSQL As String = "SELECT * from Security"
            ' SQL Server sources need SqlCommand on OldDB_SQLConnection; every other source uses
            ' OleDbCommand on OldDB_OleConnection. Both readers are handled through the common
            ' DbDataReader type.
            If cOldAdoNet.IsSqlServer Then
                Dim OldCommand As New SqlCommand(InputSQL, OldDB_SQLConnection)
                Reader = OldCommand.ExecuteReader
            Else
                Dim OldCommand As New OleDbCommand(InputSQL, OldDB_OleConnection)
                Reader = OldCommand.ExecuteReader
            End If

            With Reader
                ' Ordinals are looked up once, before the loop. GetOrdinal throws if a column is
                ' missing, so the source Security table must have all ten columns.
                Dim OrdDesktopFolderId As Integer = .GetOrdinal("DesktopFolderId")
                Dim OrdScheduleId As Integer = .GetOrdinal("ScheduleId")
                Dim OrdRelationId As Integer = .GetOrdinal("RelationId")
                Dim OrdSecurityId As Integer = .GetOrdinal("SecurityId")
                Dim OrdSID As Integer = .GetOrdinal("SID")
                Dim OrdGroupName As Integer = .GetOrdinal("GroupName")
                Dim OrdPermissions As Integer = .GetOrdinal("Permissions")
                Dim OrdLastAlterDate As Integer = .GetOrdinal("LastAlterDate")
                Dim OrdLastAlterUser As Integer = .GetOrdinal("LastAlterUser")
                Dim OrdFlags As Integer = .GetOrdinal("Flags")

                While Reader.Read
                    Copy_TestCancel()

                    Dim NewRecord As DBTables.SecurityRow = cSyncDBAccess.Tables.Security.NewSecurityRow

                    ' The typed getters throw on DBNull, so a NULL in any of these source columns
                    ' ends the copy with an exception.
                    NewRecord.DesktopFolderId = .GetInt32(OrdDesktopFolderId)
                    NewRecord.ScheduleId = .GetInt32(OrdScheduleId)
                    NewRecord.RelationId = .GetInt32(OrdRelationId)
                    NewRecord.SecurityId = .GetInt32(OrdSecurityId)
                    NewRecord.SID = .GetString(OrdSID)
                    ' Translate SID only if the Domain is not present
                    Dim RawSID() As String = Split(NewRecord.SID, "|")
                    ' Each stored SID must contain a '|'. A value without one makes RawSID(1) out
                    ' of range, and the resulting exception propagates.
                    Dim XSID As String = RawSID(1)
                    ' For example, "A|B" with B not starting with "*5" becomes "A|" followed by
                    ' UpgradeTranslations(B, 3). A value like "A|*5..." is kept unchanged.
                    If Not XSID.StartsWith("*5") Then
                        XSID = UpgradeTranslations(XSID, 3)
                        NewRecord.SID = RawSID(0) + "|" + XSID
                    End If
                    NewRecord.GroupName = .GetString(OrdGroupName)
                    NewRecord.Permissions = .GetInt32(OrdPermissions)
                    NewRecord.LastAlterDate = .GetDateTime(OrdLastAlterDate)
                    NewRecord.LastAlterUser = .GetString(OrdLastAlterUser)
                    NewRecord.Flags = .GetInt32(OrdFlags)

                    cSyncDBAccess.Tables.Security.AddSecurityRow(NewRecord)

                    ' Rows are written in batches of 200 and the table is cleared afterwards, so
                    ' memory stays bounded. With 450 source rows, writes happen at 200 and 400,
                    ' and the last 50 are written after the loop.
                    If cSyncDBAccess.Tables.Security.Rows.Count >= 200 Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Security)
                        cSyncDBAccess.Tables.Security.Clear()
                    End If
                End While
            End With
            ' The reader is closed and set to Nothing before the final write. The Finally block
            ' then finds Nothing and does not close it a second time.
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If

            ' Commit remaining records
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Security)
            ' DataAdapterFree comes only after the last DataAdapterUpdate, because the adapter set
            ' up by DataAdapterInit is still needed for that final write.
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Security)
            cSyncDBAccess.Tables.Security.Clear()

        Catch ex As Exception
            ' Rethrowing with a bare Throw keeps the original stack trace, and the Finally block
            ' still runs first.
            Throw

        Finally
            ' This closes the reader only when an exception was raised while it was open; on the
            ' normal path it is already Nothing.
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If
            cSPI.SPI_RoutinePop(nRoutine)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the Licenses table in the same batched way, keeping a NULL License as NULL instead of
    ''' converting it.
    ''' </summary>
    Private Sub CopyLicensesTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim Reader As DbDataReader = Nothing

        Dim nRoutine As Integer
        Try
            nRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyLicensesTable", -2)
            ' For sources below level 60 the whole copy is skipped: Exit Try leaves the target
            ' Licenses table untouched and goes straight to the pop after End Try.
            If UpgradeFrom < 60 Then Exit Try
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(3264)

            Copy_ResetCounter()
            cSyncDBAccess.Tables.Licenses.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Licenses, True, False, "")

            Copy_ResetCounter()
            Dim InputSQL As String = "SELECT * from Licenses"
            If cOldAdoNet.IsSqlServer Then
                Dim OldCommand As New SqlCommand(InputSQL, OldDB_SQLConnection)
                Reader = OldCommand.ExecuteReader
            Else
                Dim OldCommand As New OleDbCommand(InputSQL, OldDB_OleConnection)
                Reader = OldCommand.ExecuteReader
            End If

            With Reader
                Dim OrdSerial As Integer = .GetOrdinal("Serial")
                Dim OrdFlags As Integer = .GetOrdinal("Flags")
                Dim OrdLastAlterDate As Integer = .GetOrdinal("LastAlterDate")
                Dim OrdLastAlterUser As Integer = .GetOrdinal("LastAlterUser")
                Dim OrdLicense As Integer = .GetOrdinal("License")

                While Reader.Read
                    Copy_TestCancel()

                    Dim NewRecord As DBTables.LicensesRow = cSyncDBAccess.Tables.Licenses.NewLicensesRow

                    NewRecord.Serial = .GetString(OrdSerial)
                    NewRecord.Flags = .GetInt32(OrdFlags)
                    NewRecord.LastAlterDate = .GetDateTime(OrdLastAlterDate)
                    NewRecord.LastAlterUser = .GetString(OrdLastAlterUser)
                    ' License is the only column here checked for DBNull; SetLicenseNull marks the
                    ' typed column as null, where GetString would have thrown.
                    If .IsDBNull(OrdLicense) Then
                        NewRecord.SetLicenseNull()
                    Else
                        NewRecord.License = .GetString(OrdLicense)
                    End If

                    cSyncDBAccess.Tables.Licenses.AddLicensesRow(NewRecord)

                    ' Same 200-row batching as the Security copy, with the remainder written after
                    ' the loop.
                    If cSyncDBAccess.Tables.Licenses.Rows.Count >= 200 Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Licenses)
                        cSyncDBAccess.Tables.Licenses.Clear()
                    End If
                End While
            End With
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If

            ' Commit remaining records
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Licenses)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Licenses)
            cSyncDBAccess.Tables.Licenses.Clear()

        Catch ex As Exception
            Throw

        End Try
        ' The pop sits after End Try, so it runs after a normal finish and after the early Exit
        ' Try for old sources.
        cSPI.SPI_RoutinePop(nRoutine)

    End Sub

    ''' <summary>
    ''' Copies JobDefinitions. For sources below level 60 it first deletes, in the old database
    ''' itself, job definitions whose RelationId or ScheduleId has no matching parent row.
    ''' </summary>
    Private Sub CopyJobDefinitionsTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim Reader As DbDataReader = Nothing

        Dim nRoutine As Integer
        Try
            nRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyJobDefinitionsTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(973)

            Copy_ResetCounter()
            cSyncDBAccess.Tables.JobDefinitions.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.JobDefinitions, True, False, "")

            Copy_ResetCounter()

            ' The orphan cleanup changes the source database, not the target, and it runs before
            ' the SELECT, so the copied rows refer only to RelationRoots and Schedules present in
            ' the source.
            If UpgradeFrom < 60 Then
                ' ************** RELATION ROOTS ****************

                ' Check for orphaned job definitions - should have relationId but does not
                Dim Count As Integer
                If cOldAdoNet.IsSqlServer Then
                    ' SQL Server accepts "Delete JobDefinitions where ..."; the OleDb branch uses
                    ' the Access form "Delete * from ...". The two statements remove the same
                    ' rows.
                    Dim OldCommand As New SqlCommand("Delete JobDefinitions where RelationId not in (Select RelationId from RelationRoots)", OldDB_SQLConnection)
                    Count = OldCommand.ExecuteNonQuery
                Else
                    Dim OldCommand As New OleDbCommand("Delete * from JobDefinitions where RelationId not in (Select RelationId from RelationRoots)", OldDB_OleConnection)
                    Count = OldCommand.ExecuteNonQuery
                End If
                ' ExecuteNonQuery returns the number of deleted rows; a log entry is written only
                ' when at least one row went, with the count formatted with thousands separators.
                If Count > 0 Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Deleted {0:n0} orphaned JobDefinitions records due to RelationId.", Count), True, True)

                ' Check for orphaned job definitions - should have scheduleId but does not
                If cOldAdoNet.IsSqlServer Then
                    ' Count is reused for the second check, so the ScheduleId message reports only
                    ' rows deleted by this statement.
                    Dim OldCommand As New SqlCommand("Delete JobDefinitions where ScheduleId not in (Select ScheduleId from Schedules)", OldDB_SQLConnection)
                    Count = OldCommand.ExecuteNonQuery
                Else
                    Dim OldCommand As New OleDbCommand("Delete * from JobDefinitions where ScheduleId not in (Select ScheduleId from Schedules)", OldDB_OleConnection)
                    Count = OldCommand.ExecuteNonQuery
                End If
                If Count > 0 Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Deleted {0:n0} orphaned JobDefinitions records due to ScheduleId.", Count), True, True)

            End If


            ' The SELECT runs after both deletes, so at levels below 60 it no longer sees the
            ' orphaned rows.
            Dim InputSQL As String = "SELECT * from JobDefinitions"
            If cOldAdoNet.IsSqlServer Then
                Dim OldCommand As New SqlCommand(InputSQL, OldDB_SQLConnection)
                Reader = OldCommand.ExecuteReader
            Else
                Dim OldCommand As New OleDbCommand(InputSQL, OldDB_OleConnection)
                Reader = OldCommand.ExecuteReader
            End If

            With Reader
                Dim OrdScheduleId As Integer = .GetOrdinal("ScheduleId")
                Dim OrdJobStep As Integer = .GetOrdinal("JobStep")
                Dim OrdRelationId As Integer = .GetOrdinal("RelationId")
                Dim OrdFlags As Integer = .GetOrdinal("Flags")
                Dim OrdLastAlterDate As Integer
                Dim OrdLastAlterUser As Integer
                ' LastAlterDate and LastAlterUser exist only from level 50. Their ordinals stay 0
                ' below that and are never read, because the loop takes the same UpgradeFrom
                ' branch.
                If UpgradeFrom >= 50 Then
                    OrdLastAlterDate = .GetOrdinal("LastAlterDate")
                    OrdLastAlterUser = .GetOrdinal("LastAlterUser")
                End If

                While Reader.Read
                    Copy_TestCancel()

                    Dim NewRecord As DBTables.JobDefinitionsRow = cSyncDBAccess.Tables.JobDefinitions.NewJobDefinitionsRow

                    NewRecord.ScheduleId = .GetInt32(OrdScheduleId)
                    ' JobStep is read as a 16-bit integer, so the source column must be a short
                    ' type or GetInt16 throws.
                    NewRecord.JobStep = .GetInt16(OrdJobStep)
                    NewRecord.RelationId = .GetInt32(OrdRelationId)
                    NewRecord.Flags = .GetInt32(OrdFlags)
                    If UpgradeFrom >= 50 Then
                        NewRecord.LastAlterDate = .GetDateTime(OrdLastAlterDate)
                        NewRecord.LastAlterUser = .GetString(OrdLastAlterUser)
                    Else
                        ' Sources below level 50 have no audit columns, so each copied row is
                        ' stamped with the current UTC time and the user name "Upgrade".
                        NewRecord.LastAlterDate = DateTime.UtcNow
                        NewRecord.LastAlterUser = "Upgrade"
                    End If

                    cSyncDBAccess.Tables.JobDefinitions.AddJobDefinitionsRow(NewRecord)

                    ' Same 200-row batching as the other copies.
                    If cSyncDBAccess.Tables.JobDefinitions.Rows.Count >= 200 Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobDefinitions)
                        cSyncDBAccess.Tables.JobDefinitions.Clear()
                    End If
                End While
            End With
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If

            ' Commit remaining records
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobDefinitions)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.JobDefinitions)
            cSyncDBAccess.Tables.JobDefinitions.Clear()

        Catch ex As Exception
            Throw

        End Try
        cSPI.SPI_RoutinePop(nRoutine)

    End Sub

    ''' <summary>
    ''' Copies RelationRules and, for each rule, its RelationRulePaths rows. It converts older
    ''' columns, normalises rule flags and attributes, and writes rules and paths together inside
    ''' cAdoNet transactions.
    ''' </summary>
    Private Sub CopyRelationRulesTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim Reader As DbDataReader = Nothing
        ' The inner path query needs its own connection, because the outer Reader stays open on
        ' the old connection for the whole loop. ReaderOle and ReaderSql are opened on first use
        ' and disposed in the Finally block.
        Dim ReaderOle As OleDbConnection = Nothing
        Dim ReaderSql As SqlConnection = Nothing
        Dim ReaderRoot As DbDataReader = Nothing

        Dim nRoutine As Integer
        Try
            nRoutine = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyRelationRulesTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(951)

            Copy_ResetCounter()
            ' SeqCount counts both rules and paths added since the last write, so the batch limit
            ' follows the total number of rows held in memory.
            Dim SeqCount As Integer

            ' The same orphan cleanup as in the job definitions copy, here for RelationRules whose
            ' RelationId has no RelationRoots row. It deletes from the source database before the
            ' rules are read.
            If UpgradeFrom < 60 Then
                ' ************** RELATION ROOTS ****************

                ' Check for orphaned relation rules - should have relationId but does not
                Dim Count As Integer
                If cOldAdoNet.IsSqlServer Then
                    Dim OldCommand As New SqlCommand("Delete RelationRules where RelationId not in (Select RelationId from RelationRoots)", OldDB_SQLConnection)
                    Count = OldCommand.ExecuteNonQuery
                Else
                    Dim OldCommand As New OleDbCommand("Delete * from RelationRules where RelationId not in (Select RelationId from RelationRoots)", OldDB_OleConnection)
                    Count = OldCommand.ExecuteNonQuery
                End If
                If Count > 0 Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Deleted {0:n0} orphaned RelationRules records due to RelationId.", Count), True, True)
            End If

            ' Ask if the user wants to add a filter rule to exclude "INCLUDE H,S" attributes
            Dim bUpdateDefaultRules As Boolean
            If UpgradeFrom < 60 Then
                ' The user is asked only for sources below level 60, and only a Yes result sets
                ' the flag. At level 60 or above the flag stays False and attributes are copied
                ' unchanged.
                bUpdateDefaultRules = SPIMsgManager.cSPI.SPIMsgBox("The default rule processing for file attributes has changed. In your old version, files were selected if they had the 'System' or 'Hidden' attribute set. The new default is to exclude files with the 'System' or 'Hidden' attribute since these files are rarely needed or desired. Copying system files, such as Thumbs.db, cause unnecessary locking and copying. " & vbCrLf & vbCrLf & _
                                            "If you replicate roaming profiles we recommend adding a rule for your profile folders that selects Hidden and System files instead of excluding them. " & vbCrLf & vbCrLf & _
                                            "Would to like to automatically convert your existing rules to the new standard? ", MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel) = MsgBoxResult.Yes
            End If

            ' Both target tables are cleared and initialised before the loop, because each rule's
            ' paths are added to RelationRulePaths during the same pass.
            cSyncDBAccess.Tables.RelationRules.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRules, True, False, "")

            cSyncDBAccess.Tables.RelationRulePaths.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.RelationRulePaths, True, False, "")

            Copy_ResetCounter()
            Dim InputSQL As String = "SELECT * from RelationRules"
            If cOldAdoNet.IsSqlServer Then
                Dim OldCommand As New SqlCommand(InputSQL, OldDB_SQLConnection)
                Reader = OldCommand.ExecuteReader
            Else
                Dim OldCommand As New OleDbCommand(InputSQL, OldDB_OleConnection)
                Reader = OldCommand.ExecuteReader
            End If

            With Reader
                Dim OrdRelationId As Integer = .GetOrdinal("RelationId")
                ' ArchiveRuleId and RestoreDate exist only from level 41, so their ordinals are
                ' looked up inside the If below and stay 0 otherwise.
                Dim OrdArchiveRuleId As Integer
                Dim OrdRuleNumber As Integer = .GetOrdinal("RuleNumber")
                Dim OrdMethod As Integer = .GetOrdinal("Method")
                Dim OrdSaveHistory As Integer = .GetOrdinal("SaveHistory")
                Dim OrdDoSubs As Integer = .GetOrdinal("DoSubs")
                Dim OrdIncludeAttr As Integer = .GetOrdinal("IncludeAttr")
                Dim OrdExcludeAttr As Integer = .GetOrdinal("ExcludeAttr")
                Dim OrdForceAttrOn As Integer = .GetOrdinal("ForceAttrOn")
                Dim OrdForceAttrOff As Integer = .GetOrdinal("ForceAttrOff")
                Dim OrdDateRelative As Integer = .GetOrdinal("DateRelative")
                Dim OrdLastAlter As Integer
                Dim OrdLastAlterDate As Integer
                Dim OrdFlags2 As Integer
                Dim OrdLastAlterUser As Integer = .GetOrdinal("LastAlterUser")
                Dim OrdRetryBusyCount As Integer = .GetOrdinal("RetryBusyCount")
                Dim OrdFilterFileSize As Integer = .GetOrdinal("FilterFileSize")
                Dim OrdDeleteFileSize As Integer = .GetOrdinal("DeleteFileSize")
                Dim OrdFlags As Integer = .GetOrdinal("Flags")
                Dim OrdSubDir As Integer = .GetOrdinal("SubDir")
                Dim OrdFileMask As Integer = .GetOrdinal("FileMask")
                Dim OrdDateLow As Integer = .GetOrdinal("DateLow")
                Dim OrdDateHigh As Integer = .GetOrdinal("DateHigh")
                Dim OrdRetryBusyWait As Integer = .GetOrdinal("RetryBusyWait")
                Dim OrdRestoreDate As Integer
                If UpgradeFrom >= 41 Then
                    OrdArchiveRuleId = .GetOrdinal("ArchiveRuleId")
                    OrdRestoreDate = .GetOrdinal("RestoreDate")
                End If
                ' Level 50 renamed the audit column: newer sources use LastAlterDate, older ones
                ' LastAlter. Only the ordinal matching the source level is looked up.
                If UpgradeFrom >= 50 Then
                    OrdLastAlterDate = .GetOrdinal("LastAlterDate")
                Else
                    OrdLastAlter = .GetOrdinal("LastAlter")
                End If
                Dim OrdNewShareName As Integer
                Dim OrdNewUserName As Integer
                Dim OrdMigratedUserPassword As Integer
                Dim OrdNewGroupName As Integer
                ' Flags2 and the four migration name columns exist only from level 55; the branch
                ' at the end of the row mapping decides whether they are read or defaulted.
                If UpgradeFrom >= 55 Then
                    OrdFlags2 = .GetOrdinal("Flags2")
                    OrdNewShareName = .GetOrdinal("NewShareName")
                    OrdNewUserName = .GetOrdinal("NewUserName")
                    OrdMigratedUserPassword = .GetOrdinal("MigratedUserPassword")
                    OrdNewGroupName = .GetOrdinal("NewGroupName")
                End If

                While Reader.Read
                    Copy_TestCancel()

                    Dim NewRecord As DBTables.RelationRulesRow = cSyncDBAccess.Tables.RelationRules.NewRelationRulesRow

                    NewRecord.RelationId = .GetInt32(OrdRelationId)
                    NewRecord.RuleNumber = .GetInt16(OrdRuleNumber)
                    NewRecord.Method = .GetInt16(OrdMethod)
                    NewRecord.SaveHistory = .GetBoolean(OrdSaveHistory)
                    NewRecord.DoSubs = .GetBoolean(OrdDoSubs)
                    NewRecord.IncludeAttr = .GetInt32(OrdIncludeAttr)
                    NewRecord.ExcludeAttr = .GetInt32(OrdExcludeAttr)
                    NewRecord.ForceAttrOn = .GetInt32(OrdForceAttrOn)
                    NewRecord.ForceAttrOff = .GetInt32(OrdForceAttrOff)
                    NewRecord.DateRelative = .GetBoolean(OrdDateRelative)
                    ' A NULL LastAlterUser is stored as an empty string, where GetString would
                    ' have thrown.
                    If .IsDBNull(OrdLastAlterUser) Then
                        NewRecord.LastAlterUser = ""
                    Else
                        NewRecord.LastAlterUser = .GetString(OrdLastAlterUser)
                    End If
                    NewRecord.RetryBusyCount = .GetInt16(OrdRetryBusyCount)
                    NewRecord.FilterFileSize = .GetDecimal(OrdFilterFileSize)
                    NewRecord.DeleteFileSize = .GetDecimal(OrdDeleteFileSize)
                    NewRecord.Flags = .GetInt32(OrdFlags)

                    ' This runs at every UpgradeFrom level. For example, a select-files rule with
                    ' rrT_RunDefault set loses that bit and always gains rrT_ExcludeSysHidden,
                    ' while every other Flags bit is kept.
                    If NewRecord.Method = TSRelationRuleMethod.rrSelectFiles Then
                        NewRecord.Flags = NewRecord.Flags And Not TSRecordFlags.rrT_RunDefault
                        NewRecord.Flags = NewRecord.Flags Or TSRecordFlags.rrT_ExcludeSysHidden
                    End If

                    ' Before level 51, lists in SubDir and FileMask were separated by ";". Each
                    ' ";" becomes " |", so "a;b" is stored as "a |b".
                    If UpgradeFrom < 51 Then
                        NewRecord.SubDir = Replace(.GetString(OrdSubDir), ";", " |")
                        NewRecord.FileMask = Replace(.GetString(OrdFileMask), ";", " |")
                    Else
                        NewRecord.SubDir = .GetString(OrdSubDir)
                        NewRecord.FileMask = .GetString(OrdFileMask)
                    End If

                    ' Sources below level 41 have no archive columns, so ArchiveRuleId gets 0 and
                    ' RestoreDate gets 1/1/1900.
                    If UpgradeFrom < 41 Then
                        NewRecord.ArchiveRuleId = 0
                        NewRecord.RestoreDate = #1/1/1900#
                    Else
                        NewRecord.ArchiveRuleId = .GetInt32(OrdArchiveRuleId)
                        ' GetValue passes the raw value, possibly DBNull, to SPI_UseDBDateZero,
                        ' which produces the date stored in the row.
                        NewRecord.RestoreDate = SPI_UseDBDateZero(.GetValue(OrdRestoreDate), False)
                    End If

                    ' Level 50 and later store these as typed dates and a Double and are copied
                    ' directly. Older sources need the conversions in the Else branch.
                    If UpgradeFrom >= 50 Then
                        NewRecord.LastAlterDate = .GetDateTime(OrdLastAlterDate)
                        NewRecord.DateLow = .GetDateTime(OrdDateLow)
                        NewRecord.DateHigh = .GetDateTime(OrdDateHigh)
                        NewRecord.RetryBusyWait = .GetDouble(OrdRetryBusyWait)
                    Else
                        NewRecord.LastAlterDate = .GetDateTime(OrdLastAlter)
                        ' In older sources a NULL DateLow becomes 1/1/1900, and a converted date
                        ' later than 12/31/2099 is capped there. For example, 1/1/2150 is stored
                        ' as 12/31/2099; DateHigh is handled the same way below.
                        If .IsDBNull(OrdDateLow) Then
                            NewRecord.DateLow = #1/1/1900#
                        Else
                            NewRecord.DateLow = SPI_UseDBDateZero(.GetValue(OrdDateLow), False)
                            If NewRecord.DateLow > #12/31/2099# Then
                                NewRecord.DateLow = #12/31/2099#
                            End If
                        End If
                        If .IsDBNull(OrdDateHigh) Then
                            NewRecord.DateHigh = #1/1/1900#
                        Else
                            NewRecord.DateHigh = SPI_UseDBDateZero(.GetValue(OrdDateHigh), False)
                            If NewRecord.DateHigh > #12/31/2099# Then
                                NewRecord.DateHigh = #12/31/2099#
                            End If
                        End If
                        ' Before 50, RetryBusyWait was stored as a date/time. SPI_DBDuration
                        ' turns it into the Double the new column holds.
                        NewRecord.RetryBusyWait = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(OrdRetryBusyWait))
                    End If
                    ' Below level 55, Flags2 gets 0 and the migration names get empty strings, so
                    ' the new columns never receive NULL.
                    If UpgradeFrom < 55 Then
                        NewRecord.Flags2 = 0
                        NewRecord.NewShareName = ""
                        NewRecord.NewUserName = ""
                        NewRecord.MigratedUserPassword = ""
                        NewRecord.NewGroupName = ""
                    Else
                        NewRecord.Flags2 = .GetInt32(OrdFlags2)
                        NewRecord.NewShareName = .GetString(OrdNewShareName)
                        NewRecord.NewUserName = .GetString(OrdNewUserName)
                        ' The migrated password is the only column here passed through
                        ' UpgradeTranslations, with mode 2 where the Security copy uses mode 3.
                        NewRecord.MigratedUserPassword = UpgradeTranslations(.GetString(OrdMigratedUserPassword), 2)
                        NewRecord.NewGroupName = .GetString(OrdNewGroupName)
                    End If
                    ' With the VB FileAttribute values Hidden = 2 and System = 4, an IncludeAttr
                    ' of 38 (Archive, System, Hidden) becomes 32, and an ExcludeAttr of 0 becomes
                    ' 6.
                    If bUpdateDefaultRules Then
                        With NewRecord
                            ' Remove SYSTEM and HIDDEN attributes from Include, add them to Exclude
                            .IncludeAttr = .IncludeAttr And Not (FileAttribute.System Or FileAttribute.Hidden)
                            .ExcludeAttr = .ExcludeAttr Or FileAttribute.System Or FileAttribute.Hidden
                        End With
                    End If

                    cSyncDBAccess.Tables.RelationRules.AddRelationRulesRow(NewRecord)
                    ' The rule is counted before its paths are read, so a rule and all its paths
                    ' always end up in the same batch.
                    SeqCount += 1

                    ' ************** RELATION ROOT PATHS ****************
                    InputSQL = "Select * From RelationRulePaths Where RelationId=" & NewRecord.RelationId & " and RuleNumber=" & CInt(NewRecord.RuleNumber)
                    ' The path query puts the numeric RelationId and RuleNumber of the rule just
                    ' built straight into the SQL text. It runs on the second connection, which
                    ' reuses the old connection's connection string.
                    If cOldAdoNet.IsSqlServer Then
                        ' The extra connection is created and opened once, on the first rule, and
                        ' then reused for every later rule.
                        If ReaderSql Is Nothing Then
                            ReaderSql = New SqlConnection(cOldAdoNet.SQLDBConnection.ConnectionString)
                            ReaderSql.Open()
                        End If
                        Dim OldCommand As New SqlCommand(InputSQL, ReaderSql)
                        ReaderRoot = OldCommand.ExecuteReader
                    Else
                        If ReaderOle Is Nothing Then
                            ReaderOle = New OleDbConnection(cOldAdoNet.OleDBConnection.ConnectionString)
                            ReaderOle.Open()
                        End If
                        Dim OldCommand As New OleDbCommand(InputSQL, ReaderOle)
                        ReaderRoot = OldCommand.ExecuteReader
                    End If

                    With ReaderRoot
                        ' Ordinals are looked up again for each rule, because each rule gets a new
                        ' ReaderRoot. The audit columns are looked up only from level 50.
                        Dim OrdRootNumber As Integer = .GetOrdinal("RootNumber")
                        Dim OrdAction As Integer = .GetOrdinal("Action")
                        Dim OrdPathFlags As Integer = .GetOrdinal("Flags")
                        Dim OrdPathLastAlterUser As Integer
                        Dim OrdPathLastAlterDate As Integer
                        If UpgradeFrom >= 50 Then
                            OrdPathLastAlterUser = .GetOrdinal("LastAlterUser")
                            OrdPathLastAlterDate = .GetOrdinal("LastAlterDate")
                        End If

                        While ReaderRoot.Read
                            Copy_TestCancel()

                            Dim NewRootPath As DBTables.RelationRulePathsRow = cSyncDBAccess.Tables.RelationRulePaths.NewRelationRulePathsRow

                            ' The key columns come from the parent rule, not from the path row, so
                            ' each path is linked to the rule just added.
                            NewRootPath.RelationId = NewRecord.RelationId
                            NewRootPath.RuleNumber = NewRecord.RuleNumber
                            NewRootPath.RootNumber = .GetInt16(OrdRootNumber)
                            ' Action is read as a single byte, so the source column must be a byte
                            ' type or GetByte throws.
                            NewRootPath.Action = .GetByte(OrdAction)
                            NewRootPath.Flags = .GetInt32(OrdPathFlags)
                            If UpgradeFrom >= 50 Then
                                NewRootPath.LastAlterUser = .GetString(OrdPathLastAlterUser)
                                ' From level 50 the path's LastAlterDate goes through
                                ' SPI_UseDBDateZero like the rule dates. Older paths are stamped
                                ' with "Upgrade" and the current UTC time.
                                NewRootPath.LastAlterDate = SPI_UseDBDateZero(.GetValue(OrdPathLastAlterDate), False)
                            Else
                                NewRootPath.LastAlterUser = "Upgrade"
                                NewRootPath.LastAlterDate = DateTime.UtcNow
                            End If

                            cSyncDBAccess.Tables.RelationRulePaths.AddRelationRulePathsRow(NewRootPath)
                            SeqCount += 1

                        End While
                    End With
                    ' The path reader is closed after each rule so the extra connection is free
                    ' for the next rule's query.
                    If ReaderRoot IsNot Nothing Then
                        ReaderRoot.Close()
                        ReaderRoot = Nothing
                    End If

                    ' The batch is written only after a whole rule and its paths have been added,
                    ' so a batch can go past 200. For example, a SeqCount of 195 plus a rule with
                    ' 10 paths gives 206 before the write.
                    If SeqCount >= 200 Then

                        ' The rules and their paths are written inside one cAdoNet transaction, so
                        ' a batch commits as a unit. Rules are written before the paths that refer
                        ' to them by RelationId and RuleNumber.
                        cAdoNet.BeginTransaction(System.Transactions.IsolationLevel.Unspecified, -1)

                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRules)
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRulePaths)

                        cAdoNet.CommitTransaction(False)
                        SeqCount = 0
                        ' SeqCount is reset and both tables are cleared only after the commit, so
                        ' the next batch starts empty and its count starts at zero.
                        cSyncDBAccess.Tables.RelationRules.Clear()
                        cSyncDBAccess.Tables.RelationRulePaths.Clear()
                    End If

                End While
            End With
            ' The outer reader is closed before the final transaction, and the Finally block then
            ' finds it already Nothing.
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If

            ' Commit remaining records
            cAdoNet.BeginTransaction(System.Transactions.IsolationLevel.Unspecified, -1)

            ' The rules and paths left over from the last partial batch are written in one more
            ' transaction, in the same order as inside the loop.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRules)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRulePaths)

            cAdoNet.CommitTransaction(False)
            ' Both adapters are freed only after the final commit, because the writes above still
            ' need them.
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RelationRulePaths)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.RelationRules)

            cSyncDBAccess.Tables.RelationRules.Clear()
            cSyncDBAccess.Tables.RelationRulePaths.Clear()

        Catch ex As Exception
            ' The rethrow keeps the original stack trace. The Finally block closes readers and
            ' disposes the extra connections whether or not a transaction was committed.
            Throw

        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If
            ' ReaderRoot is still open here only if an exception was raised while a rule's paths
            ' were being read.
            If ReaderRoot IsNot Nothing Then
                ReaderRoot.Close()
                ReaderRoot = Nothing
            End If

            ' Only the extra connections opened by this method are disposed. OldDB_SQLConnection
            ' and OldDB_OleConnection are left open for the other copy routines.
            If ReaderOle IsNot Nothing Then
                ReaderOle.Close()
                ReaderOle.Dispose()
                ReaderOle = Nothing
            End If

            If ReaderSql IsNot Nothing Then
                ReaderSql.Close()
                ReaderSql.Dispose()
                ReaderSql = Nothing
            End If

            ' The routine-stack entry pushed at the start is popped here, after the readers and
            ' connections have been released.
            cSPI.SPI_RoutinePop(nRoutine)
        End Try

    End Sub


End Class
