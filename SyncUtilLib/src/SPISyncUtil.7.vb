' These routines copy schedule, queue, scheduler and agent-logon rows from an older database into
' the new sync tables during an upgrade, converting columns according to the old version number
' passed as UpgradeFrom. Each copy follows the same steps. It clears the in-memory target table,
' prepares its adapter with DataAdapterInit, and opens a forward-only reader on the old database
' through SqlClient or OleDb, as cOldAdoNet.IsSqlServer selects. It then builds one new row per
' old row and writes the rows with DataAdapterUpdate before releasing the adapter with
' DataAdapterFree. Every copy pairs SPI_RoutinePush with SPI_RoutinePop in Finally, shows a
' progress message, and calls Copy_TestCancel once per old row.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.Common

Imports SPICommonLib.SPICryption

Imports QuaroTo.Utilities

Imports SPILicenseLib.clsLicData
Imports SPIDBLib.SPIDBConst

Imports SyncCommonLib.clsSyncCommon

Imports SyncDBLib

Partial Public Class SPISyncUtil
    Implements System.IDisposable

    ''' <summary>
    ''' Copies the old Schedules table into the new Schedules table. Columns present in every
    ''' supported version are read directly. UpgradeFrom picks which optional columns exist: above
    ''' 32 adds StatsResetInterval and LoggingLevel, and 50 or more adds the newer scheduling
    ''' columns. Below 50, date-typed durations are converted to numbers. UpgradeFrom is only read
    ''' here, even though it is passed ByRef.
    ''' </summary>
    Private Sub CopySchedulesTable(Optional ByRef UpgradeFrom As Integer = 60)

        Dim i As Integer
        Dim oldReader As DbDataReader = Nothing

        Try
            ' The value returned here is handed back to SPI_RoutinePop in Finally, so the push and
            ' pop stay paired on every exit path, including a rethrown exception.
            i = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopySchedulesTable", -2)
            ' These two shared flags are reset before any row is read, so after the copy they
            ' reflect only the monitor rows found in this run.
            MonitorUpgrade = False
            MonitorHeld = False
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(970)
            Copy_ResetCounter()

            'delete new rows and pull in old rows
            cSyncDBAccess.Tables.Schedules.Clear()
            ' The in-memory table is cleared first so that only rows read from the old database
            ' are sent by the later DataAdapterUpdate calls.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Schedules)
            Copy_ResetCounter()

            Dim sSQL As String = "SELECT * from Schedules"
            ' Both command types yield a DbDataReader, so the row-mapping code below works the
            ' same for SQL Server and OleDb sources.
            If cOldAdoNet.IsSqlServer Then
                Dim oldSQLCmd As New System.Data.SqlClient.SqlCommand(sSQL, OldDB_SQLConnection)
                oldReader = oldSQLCmd.ExecuteReader()
            Else
                Dim oldOleCmd As New System.Data.OleDb.OleDbCommand(sSQL, OldDB_OleConnection)
                oldReader = oldOleCmd.ExecuteReader()
            End If

            ' This tracks the highest ScheduleId across all batches. It is a local variable, so
            ' clearing the table after each batch does not lose it.
            Dim MaxScheduleId As Integer = 0
            With oldReader

                ' Ordinals are looked up once, by column name, before the loop. GetOrdinal throws
                ' if a name is missing, so the copy fails here if the old table lacks one of these
                ' always-expected columns.
                Dim cntScheduleID As Integer = .GetOrdinal("ScheduleId")

                Dim cntScheduleName As Integer = .GetOrdinal("ScheduleName")
                Dim cntDescription As Integer = .GetOrdinal("Description")
                Dim cntLastAlterUser As Integer = .GetOrdinal("LastAlterUser")
                Dim cntAlertUserId As Integer = .GetOrdinal("AlertUserId")

                Dim cntScriptOnStart As Integer = .GetOrdinal("ScriptOnStart")
                Dim cntScriptOnFinish As Integer = .GetOrdinal("ScriptOnFinish")
                Dim cntMaxErrorsForScript As Integer = .GetOrdinal("MaxErrorForScript")

                Dim cntScheduleType As Integer = .GetOrdinal("ScheduleType")
                Dim cntStatus As Integer = .GetOrdinal("Status")
                Dim cntExecID As Integer = .GetOrdinal("ExecId")
                Dim cntUserID As Integer = .GetOrdinal("UserId")

                Dim cntLastNumFilesScanned As Integer = .GetOrdinal("LastNumFilesScanned")
                Dim cntLastNumFiles As Integer = .GetOrdinal("LastNumFiles")
                Dim cntLastBytesPerSecond As Integer = .GetOrdinal("LastBytesPerSecond")

                Dim cntWeekdays As Integer = .GetOrdinal("Weekdays")
                Dim cntDays As Integer = .GetOrdinal("Days")
                Dim cntWeeks As Integer = .GetOrdinal("Weeks")
                Dim cntMonths As Integer = .GetOrdinal("Months")
                Dim cntRepeat As Integer = .GetOrdinal("Repeat")

                Dim cntAlertThreshold As Integer = .GetOrdinal("AlertThreshold")
                Dim cntRetryCount As Integer = .GetOrdinal("RetryCount")
                Dim cntFailCount As Integer = .GetOrdinal("FailCount")
                Dim cntFilterFileSize As Integer = .GetOrdinal("FilterFileSize")
                Dim cntPriorityId As Integer = .GetOrdinal("PriorityId")
                Dim cntBusyProcessId As Integer = .GetOrdinal("BusyProcessId")
                Dim cntNextExecution As Integer = .GetOrdinal("NextExecution")
                Dim cntSchedServer As Integer = .GetOrdinal("SchedServer")
                Dim cntSchedulerUsed As Integer = .GetOrdinal("SchedulerUsed")
                Dim cntBusyMachine As Integer = .GetOrdinal("BusyMachine")
                Dim cntFlags As Integer = .GetOrdinal("Flags")

                Dim cntRunTime As Integer = .GetOrdinal("RunTime")
                Dim cntTerminate As Integer = .GetOrdinal("Terminate")
                Dim cntLastStarted As Integer = .GetOrdinal("LastStarted")
                Dim cntLastComplete As Integer = .GetOrdinal("LastCompleted")
                Dim cntLastDuration As Integer = .GetOrdinal("LastDuration")
                Dim cntRepeatInterval As Integer = .GetOrdinal("RepeatInterval")
                Dim cntRepeatUntil As Integer = .GetOrdinal("RepeatUntil")

                Dim cntScriptWait As Integer = .GetOrdinal("ScriptWait")
                Dim cntRetryWait As Integer = .GetOrdinal("RetryWait")

                ' These ordinals are filled only for the versions that have the columns, and stay
                ' 0 otherwise. The row loop must check UpgradeFrom the same way before it uses
                ' them.
                Dim cntStatsResetInterval As Integer
                Dim cntLoggingLevel As Integer

                Dim cntLastAlter As Integer
                Dim cntLastAlterDate As Integer
                Dim cntInterval As Integer

                Dim cntNextSchedExec As Integer

                Dim cntEventLogLevel As Integer
                Dim cntLogPath As Integer
                Dim cntDesktopFolderId As Integer
                Dim cntNextSecurityId As Integer
                Dim cntSchedInterval As Integer

                ' The test is strictly above 32, so an UpgradeFrom of exactly 32 skips these
                ' lookups and the loop writes zeros for both fields instead.
                If UpgradeFrom > 32 Then
                    cntStatsResetInterval = .GetOrdinal("StatsResetInterval")
                    cntLoggingLevel = .GetOrdinal("LoggingLevel")
                End If

                ' At 50 or above, the old table already has the new-style columns. Below 50, only
                ' LastAlter and Interval are looked up, and the loop derives the other values from
                ' them.
                If UpgradeFrom >= 50 Then
                    cntNextSchedExec = .GetOrdinal("NextSchedExec")
                    cntLastAlterDate = .GetOrdinal("LastAlterDate")
                    cntEventLogLevel = .GetOrdinal("EventLogLevel")
                    cntLogPath = .GetOrdinal("LogPath")
                    cntDesktopFolderId = .GetOrdinal("DesktopFolderId")
                    cntNextSecurityId = .GetOrdinal("NextSecurityId")
                    cntSchedInterval = .GetOrdinal("SchedInterval")

                Else
                    cntLastAlter = .GetOrdinal("LastAlter")
                    cntInterval = .GetOrdinal("Interval")
                End If


                ' Rows are streamed one at a time from the old reader. Nothing from the old table
                ' is kept in memory beyond the current batch of new rows.
                While oldReader.Read

                    ' Checked before each row is built, so a cancel stops the copy between rows
                    ' rather than partway through one.
                    Call Copy_TestCancel()

                    Dim newRow As SyncDBLib.DBTables.SchedulesRow
                    newRow = cSyncDBAccess.Tables.Schedules.NewSchedulesRow


                    ' The old ScheduleId is kept unchanged, so other tables that refer to
                    ' schedules by id still match after the copy.
                    newRow.ScheduleId = .GetInt32(cntScheduleID)

                    'old dbs guarantee non-null
                    'new dbs guarantee non-null
                    'DevNote: length checked
                    newRow.ScheduleName = .GetString(cntScheduleName)


                    ' Null text columns become empty strings because the typed row needs a value.
                    ' A non-null value is copied unchanged.
                    If .IsDBNull(cntDescription) Then
                        newRow.Description = ""
                    Else
                        newRow.Description = .GetString(cntDescription)

                    End If
                    'DevNote: checked
                    If .IsDBNull(cntLastAlterUser) Then
                        newRow.LastAlterUser = ""
                    Else
                        newRow.LastAlterUser = .GetString(cntLastAlterUser)

                    End If
                    'DevNote: checked
                    If .IsDBNull(cntAlertUserId) Then
                        newRow.AlertUserId = ""
                    Else
                        newRow.AlertUserId = .GetString(cntAlertUserId)

                    End If


                    ' Script text goes through MaxTextValue with a label made of a message and the
                    ' schedule name. ScheduleName is assigned earlier in the loop, so the label
                    ' always has the current row's name.
                    If .IsDBNull(cntScriptOnStart) Then
                        newRow.ScriptOnStart = ""
                    Else
                        'DevNote: checked
                        newRow.ScriptOnStart = MaxTextValue(.GetString(cntScriptOnStart), SPIMsgManager.SPI_Msg(4018) & newRow.ScheduleName)
                    End If
                    If .IsDBNull(cntScriptOnFinish) Then
                        newRow.ScriptOnFinish = ""
                    Else
                        'DevNote: checked
                        newRow.ScriptOnFinish = MaxTextValue(.GetString(cntScriptOnFinish), SPIMsgManager.SPI_Msg(4019) & newRow.ScheduleName)
                    End If

                    ' GetValue with a CType conversion is used here instead of a typed getter. The
                    ' narrowing to Short then happens however the old column is stored.
                    newRow.MaxErrorForScript = CType(.GetValue(cntMaxErrorsForScript), Short)


                    ' Version 32 exactly has neither StatsResetInterval nor LoggingLevel, so both
                    ' are set to 0.
                    If UpgradeFrom = 32 Then
                        newRow.StatsResetInterval = 0
                        newRow.LoggingLevel = 0
                    Else

                        ' From 50 on the interval is already stored as a Double. Before 50 it is
                        ' stored as a DateTime and must be converted.
                        If UpgradeFrom >= 50 Then
                            newRow.StatsResetInterval = .GetDouble(cntStatsResetInterval)
                        Else
                            ' A stored DateTime earlier than the reference date built from this
                            ' tick count is treated as no interval and saved as 0. Any later value
                            ' is passed to SPI_DBDuration to turn it into a number.
                            If .GetDateTime(cntStatsResetInterval).Ticks < New DateTime(599266080000000000).Ticks Then
                                newRow.StatsResetInterval = 0
                            Else
                                newRow.StatsResetInterval = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(cntStatsResetInterval))
                            End If
                        End If
                        ' In the pre-50 branch further down, this value is overwritten with 0, so
                        ' a copied LoggingLevel survives only for versions of 50 or above.
                        newRow.LoggingLevel = .GetInt16(cntLoggingLevel)

                    End If

                    newRow.ScheduleType = .GetByte(cntScheduleType)

                    ' Status is read before the monitor check below, which may replace it with
                    ' "H".
                    newRow.Status = .GetString(cntStatus)

                    If UpgradeFrom < 40 Then
                        'NOTE: In the old releases 7 or less, a monitor job never was properly stopped, so it is possible that the
                        ' old monitor job is still running, but the code hadn't picked up the Terminate flag transition because
                        ' a SPIBex process was running the job at the time.  If this is the case for pre 7.0 sites, when the site
                        ' gets converted to 7.0 or better we will set all monitors to "held" so that the execution of the job
                        ' is canceled by the monitor running code since it will terminate itself when the monitor code detects the job.
                        ' If there is such a case, the monitor in BEX will do a blocking error and put up a yes/no dialog to the
                        ' "AlterUser" on the monitor job.  The user has to respond to this dialog or no other monitor job will run.
                        If newRow.ScheduleType = 1 Then
                            ' MonitorUpgrade is set for any type-1 row from a version below 40.
                            ' MonitorHeld is set only when a row's status was actually changed to
                            ' "H". A monitor row that was already held leaves MonitorHeld False.
                            MonitorUpgrade = True
                            If newRow.Status <> "H" Then
                                newRow.Status = "H"
                                MonitorHeld = True
                            End If
                        End If
                    End If

                    ' The numeric and calendar columns below are read with typed getters and no
                    ' null check. The old rows must hold non-null values of those exact types, or
                    ' the reader throws and the copy aborts.
                    newRow.ExecId = .GetInt32(cntExecID)

                    'old dbs guarantee non-null
                    If .IsDBNull(cntUserID) Then
                        newRow.UserId = ""
                    Else
                        newRow.UserId = .GetString(cntUserID)
                    End If

                    newRow.LastNumFilesScanned = .GetInt32(cntLastNumFilesScanned)
                    newRow.LastNumFiles = .GetInt32(cntLastNumFiles)
                    newRow.LastBytesPerSecond = .GetDouble(cntLastBytesPerSecond)

                    newRow.Weekdays = .GetString(cntWeekdays)
                    newRow.Days = .GetString(cntDays)
                    newRow.Weeks = .GetString(cntWeeks)
                    newRow.Months = .GetString(cntMonths)
                    newRow.Repeat = .GetByte(cntRepeat)

                    newRow.AlertThreshold = .GetInt16(cntAlertThreshold)
                    newRow.RetryCount = .GetInt16(cntRetryCount)
                    newRow.FailCount = .GetInt16(cntFailCount)
                    newRow.FilterFileSize = .GetDecimal(cntFilterFileSize)
                    newRow.PriorityId = .GetInt32(cntPriorityId)
                    newRow.BusyProcessId = .GetInt32(cntBusyProcessId)
                    ' The old table has no column for BusyAgentId, so every copied schedule starts
                    ' with an empty value.
                    newRow.BusyAgentId = ""

                    newRow.NextExecution = .GetDateTime(cntNextExecution)
                    'DevNote: length checked
                    If .IsDBNull(cntSchedServer) Then
                        newRow.SchedServer = ""
                    Else
                        newRow.SchedServer = .GetString(cntSchedServer)
                    End If
                    'DevNote: length checked
                    If .IsDBNull(cntSchedulerUsed) Then
                        newRow.SchedulerUsed = ""
                    Else
                        newRow.SchedulerUsed = .GetString(cntSchedulerUsed)
                    End If
                    'DevNote: length checked
                    If .IsDBNull(cntBusyMachine) Then
                        newRow.BusyMachine = ""
                    Else
                        newRow.BusyMachine = .GetString(cntBusyMachine)

                    End If
                    newRow.Flags = .GetInt32(cntFlags)


                    ' Version 50 or above stores every field in the new types, so the values are
                    ' copied one to one. Only LogPath is passed through MaxTextValue, with a label
                    ' naming the schedule.
                    If UpgradeFrom >= 50 Then
                        newRow.NextSchedExec = .GetDateTime(cntNextSchedExec)
                        newRow.LastAlterDate = .GetDateTime(cntLastAlterDate)
                        newRow.EventLogLevel = .GetInt16(cntEventLogLevel)
                        newRow.LogPath = MaxTextValue(.GetString(cntLogPath), SPIMsgManager.SPI_Msg(4020) & newRow.ScheduleName)
                        newRow.DesktopFolderId = .GetInt32(cntDesktopFolderId)
                        newRow.NextSecurityId = .GetInt32(cntNextSecurityId)
                        newRow.SchedInterval = .GetByte(cntSchedInterval)

                        newRow.RunTime = .GetDouble(cntRunTime)
                        newRow.Terminate = .GetDateTime(cntTerminate)
                        newRow.LastStarted = .GetDateTime(cntLastStarted)
                        newRow.LastCompleted = .GetDateTime(cntLastComplete)
                        newRow.LastDuration = .GetDouble(cntLastDuration)

                        newRow.RepeatInterval = .GetDouble(cntRepeatInterval)
                        newRow.RepeatUntil = .GetDouble(cntRepeatUntil)
                        newRow.ScriptWait = .GetDouble(cntScriptWait)
                        newRow.RetryWait = .GetDouble(cntRetryWait)

                    Else
                        ' Older versions had no separate NextSchedExec value, so it starts out
                        ' equal to NextExecution.
                        newRow.NextSchedExec = newRow.NextExecution
                        ' LastAlterDate comes from the old LastAlter column. GetValue hands the
                        ' raw value, possibly DBNull, to SPI_UseDBDateZero.
                        newRow.LastAlterDate = SPI_UseDBDateZero(.GetValue(cntLastAlter), True)
                        newRow.EventLogLevel = 0
                        newRow.LoggingLevel = 0  'We want no logging by default.
                        newRow.LogPath = ""
                        newRow.DesktopFolderId = 0
                        newRow.NextSecurityId = 1
                        ' The old Interval column becomes SchedInterval. As with
                        ' MaxErrorForScript, the conversion goes through CType rather than a typed
                        ' getter.
                        newRow.SchedInterval = CType(.GetValue(cntInterval), Byte)
                        ' Before version 50, RunTime and the other duration columns further down
                        ' were stored as DateTime values. SPI_DBDuration converts each one to the
                        ' Double the new schema expects.
                        newRow.RunTime = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(cntRunTime))
                        'The "V60 new" flag controls the execution of the job for sites migrated from older versions
                        ' to at least 60.  The flag is only set here and never set by other V60+ logic.
                        newRow.Flags = newRow.Flags Or 8
                        ' The "V60 new" flag is OR-ed into Flags just above. Terminate is read
                        ' after that, and when flag bit 32 is set it is moved by one day,
                        ' depending on where it falls relative to the reference date.
                        newRow.Terminate = SPI_UseDBDateZero(.GetValue(cntTerminate), False)
                        If (newRow.Flags And 32) <> 0 Then
                            ' Example: a Terminate equal to the reference date becomes the
                            ' reference date plus one day.
                            If newRow.Terminate <= New Date(599266080000000000) Then
                                newRow.Terminate = newRow.Terminate.AddDays(1)
                            Else
                                ' Example: a Terminate three days after the reference date becomes
                                ' two days after it. A value more than the reference date but no
                                ' more than one day after it is left unchanged.
                                If newRow.Terminate > New Date(599266080000000000).AddDays(1) Then
                                    newRow.Terminate = newRow.Terminate.AddDays(-1)
                                End If
                            End If
                        End If
                        ' LastStarted and LastCompleted are clamped so they are never earlier than
                        ' the reference date. Any earlier value, including what SPI_UseDBDateZero
                        ' returns for old data, is raised to that date.
                        newRow.LastStarted = SPI_UseDBDateZero(.GetValue(cntLastStarted), True)
                        If newRow.LastStarted < New Date(599266080000000000) Then
                            newRow.LastStarted = New Date(599266080000000000)
                        End If
                        newRow.LastCompleted = SPI_UseDBDateZero(.GetValue(cntLastComplete), True)
                        If newRow.LastCompleted < New Date(599266080000000000) Then
                            newRow.LastCompleted = New Date(599266080000000000)
                        End If

                        ' The remaining durations are converted with the same SPI_DBDuration call
                        ' as RunTime. Each of these columns must be a non-null DateTime in the old
                        ' row.
                        newRow.LastDuration = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(cntLastDuration))
                        newRow.RepeatInterval = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(cntRepeatInterval))
                        newRow.RepeatUntil = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(cntRepeatUntil))
                        newRow.ScriptWait = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(cntScriptWait))
                        newRow.RetryWait = SPIMsgManager.cSPI.SPI_DBDuration(.GetDateTime(cntRetryWait))

                    End If


                    ' The row is added before the batch check, so the row that brings the count to
                    ' 200 is part of the batch written just below.
                    cSyncDBAccess.Tables.Schedules.AddSchedulesRow(newRow)
                    ' The maximum is updated for each row added, so it also covers rows already
                    ' flushed and cleared in earlier batches.
                    If newRow.ScheduleId > MaxScheduleId Then
                        MaxScheduleId = newRow.ScheduleId
                    End If

                    ' Every 200 rows the pending rows are written and the table is cleared. Memory
                    ' stays bounded and the next Update sends only new rows. For example, 450 old
                    ' rows are written as 200, 200, and then 50 after the loop.
                    If cSyncDBAccess.Tables.Schedules.Rows.Count >= 200 Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
                        cSyncDBAccess.Tables.Schedules.Clear()
                    End If
                End While

            End With

            ' The reader is closed as soon as reading ends, before the final write. The matching
            ' line in Finally then sees Nothing and does nothing on the normal path.
            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing
            ' Writes the final partial batch. If the total was an exact multiple of 200, the table
            ' is already empty here.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Schedules)
            cSyncDBAccess.Tables.Schedules.Clear()
            ' The highest copied ScheduleId is stored under the ScheduleId control value. If the
            ' old table had no rows, 0 is stored.
            cAdoNet.ControlValueSet("ScheduleId", MaxScheduleId)

        Catch ex As System.Exception
            ' A bare Throw rethrows with the original stack trace. Finally still closes the reader
            ' and pops the routine before the exception leaves.
            Throw
        Finally
            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing
            SPIMsgManager.cSPI.SPI_RoutinePop(i)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the old Queue table into the new one. Only versions 60 and above are converted. The
    ''' four old path pieces are joined and then split again to fit the new column sizes.
    ''' </summary>
    Private Sub CopyQueueTable(Optional ByRef UpgradeFrom As Integer = 60)

        Dim p As Integer
        Dim oldReader As DbDataReader = Nothing

        Try
            p = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyQueueTable", -2)
            ' This exit happens before the table is cleared or its adapter initialized, so older
            ' versions leave the new Queue table untouched. Finally still pops the routine.
            If UpgradeFrom < 60 Then Exit Sub  'Data conversion starts at v6.0

            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(3818)
            Copy_ResetCounter()

            'Queue is being upgraded to be version multi-threading aware
            '   must delete all new rows in New as well as OLD for this table
            cSyncDBAccess.Tables.Queue.Clear()


            ' After the adapter is set up, the QItemSubPath column's MaxLength is raised to
            ' cAdoNet.MaxTextLengthNum. The DataTable enforces MaxLength on string columns, so
            ' without this step the longer first part assigned below could be rejected.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Queue)
            'We might need to set the DBLib maximum to 512 due to a certain customer site that has longer paths than 512 characters.
            cSyncDBAccess.Tables.Queue.Columns("QItemSubPath").MaxLength = cAdoNet.MaxTextLengthNum
            Copy_ResetCounter()


            If cOldAdoNet.IsSqlServer Then
                Dim cmd As New System.Data.SqlClient.SqlCommand("SELECT * from Queue", OldDB_SQLConnection)
                oldReader = cmd.ExecuteReader
            Else
                Dim cmd As New OleDb.OleDbCommand("SELECT * from Queue", OldDB_OleConnection)
                oldReader = cmd.ExecuteReader
            End If
            With oldReader
                ' QID, EventType and RelationId are copied as read. Per the notes below, they form
                ' part of the new key, so duplicates among them in the old data would make the add
                ' or update fail.
                Dim OldIdx_QRunTime As Integer = .GetOrdinal("QRunTime")
                Dim OldIdx_QID As Integer = .GetOrdinal("QID")
                Dim cntEventType As Integer = .GetOrdinal("EventType")
                Dim cntRelationId As Integer = .GetOrdinal("RelationId")
                Dim cntRootIdx As Integer = .GetOrdinal("RootIdx")

                Dim OldIdx_QItemSubPath As Integer = .GetOrdinal("QItemSubPath")
                'Separated field of QItemSubPath that could potentially be too long
                Dim OldIdx_QItemSubPath2 As Integer = .GetOrdinal("QItemSubPath2")
                ' All four path parts are read with GetString, so each must be non-null in the old
                ' row for the join below to succeed.
                Dim OldIdx_QItemSubPath3 As Integer = .GetOrdinal("QItemSubPath3")
                Dim OldIdx_QItemSubPath4 As Integer = .GetOrdinal("QItemSubPath4")

                Dim cntFlags As Integer = .GetOrdinal("Flags")
                Dim cntFileRetries As Integer
                Dim cntOpenRetries As Integer
                ' FileRetries and OpenRetries exist only above version 60. The loop's test of
                ' UpgradeFrom below 61 picks the same set of integer versions, so these ordinals
                ' are never used unset.
                If UpgradeFrom > 60 Then
                    cntFileRetries = .GetOrdinal("FileRetries")
                    cntOpenRetries = .GetOrdinal("OpenRetries")
                End If

                Dim AppendedItemSubPath As String
                'Clear out all the rows and load from existing data

                While oldReader.Read

                    Copy_TestCancel()

                    Dim newRow As SyncDBLib.DBTables.QueueRow
                    newRow = cSyncDBAccess.Tables.Queue.NewQueueRow
                    ' QRunTime is copied as a DateTime with no null check or conversion.
                    newRow.QRunTime = .GetDateTime(OldIdx_QRunTime)
                    newRow.QID = .GetString(OldIdx_QID)
                    'Primary key!
                    newRow.EventType = .GetInt16(cntEventType)
                    'fix for Scheduler Qitem deletion problem: utilize primary key (now includes relationId)
                    newRow.RelationId = .GetInt32(cntRelationId)
                    newRow.RootIdx = .GetInt16(cntRootIdx)

                    'DevNote: checked
                    AppendedItemSubPath = .GetString(OldIdx_QItemSubPath) & .GetString(OldIdx_QItemSubPath2) & .GetString(OldIdx_QItemSubPath3) & .GetString(OldIdx_QItemSubPath4)

                    'We changed the old limit (254 chars) on a path to 512 which is the current limit.
                    newRow.QItemSubPath = Left(AppendedItemSubPath, cAdoNet.MaxTextLengthNum)
                    ' The joined path is re-split. The first MaxTextLengthNum characters go to
                    ' QItemSubPath, the next 254 to part 2, and the next 254 to part 3. Mid
                    ' returns an empty string when the start is past the end, so short paths leave
                    ' the later parts empty. Example with a limit of 512 and a 1100-character
                    ' path: 512, then 254, then 254, then the remaining 80 characters.
                    newRow.QItemSubPath2 = Mid(AppendedItemSubPath, cAdoNet.MaxTextLengthNum + 1, 254)
                    newRow.QItemSubPath3 = Mid(AppendedItemSubPath, cAdoNet.MaxTextLengthNum + 254 + 1, 254)
                    ' Everything past the first three pieces goes to part 4 through MaxTextValue,
                    ' labelled with the row's RelationId.
                    newRow.QItemSubPath4 = MaxTextValue(Mid(AppendedItemSubPath, cAdoNet.MaxTextLengthNum + 254 + 254 + 1), "Queue record for RelationId=" & newRow.RelationId)


                    newRow.Flags = .GetInt32(cntFlags)
                    ' Rows from versions before 61 start with zero retries, because those counters
                    ' did not exist yet.
                    If UpgradeFrom < 61 Then
                        newRow.FileRetries = 0
                        newRow.OpenRetries = 0
                    Else
                        newRow.FileRetries = .GetInt32(cntFileRetries)
                        newRow.OpenRetries = .GetInt32(cntOpenRetries)
                    End If

                    cSyncDBAccess.Tables.Queue.AddQueueRow(newRow)
                    ' Rows are written in batches of 200, as in the schedule copy, to keep the
                    ' in-memory table small.
                    If cSyncDBAccess.Tables.Queue.Rows.Count >= 200 Then
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Queue)
                        cSyncDBAccess.Tables.Queue.Clear()
                    End If


                End While


            End With

            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing

            ' Writes the last partial batch, then clears the rows and releases the adapter.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Queue)
            cSyncDBAccess.Tables.Queue.Clear()
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Queue)

        Catch ex As System.Exception
            Throw
        Finally
            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing
            SPIMsgManager.cSPI.SPI_RoutinePop(p)
        End Try
    End Sub

    ''' <summary>
    ''' Builds AgentLogons rows from the old Scheduler table. Each row is tagged with the scheduler
    ''' program id, and fields the old table lacks get default values. UpgradeFrom is not consulted.
    ''' Rows are not batched, so all of them are held in memory until the single Update after the
    ''' loop.
    ''' </summary>
    Private Sub CopySchedulerTable(Optional ByRef UpgradeFrom As Integer = 60)

        Dim i As Integer
        Dim oldReader As DbDataReader = Nothing

        Try
            i = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopySchedulerTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(972)
            Copy_ResetCounter()

            'delete new rows and pull in old rows
            cSyncDBAccess.Tables.AgentLogons.Clear()
            ' This method and the agent-logon copy below both write into AgentLogons. Each clears
            ' only the in-memory table and re-initializes the adapter, so rows one has already
            ' saved are not removed by the other.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons)
            Copy_ResetCounter()

            Dim sSQL As String = "SELECT * from Scheduler"
            If cOldAdoNet.IsSqlServer Then
                Dim oldSQLCmd As New System.Data.SqlClient.SqlCommand(sSQL, OldDB_SQLConnection)
                oldReader = oldSQLCmd.ExecuteReader()
            Else
                Dim oldOleCmd As New System.Data.OleDb.OleDbCommand(sSQL, OldDB_OleConnection)
                oldReader = oldOleCmd.ExecuteReader()
            End If

            With oldReader
                Dim oldID_Logoff As Integer = .GetOrdinal("Logoff")
                Dim oldID_Computer As Integer = .GetOrdinal("Computer")
                Dim oldID_Logon As Integer = .GetOrdinal("Logon")
                Dim cntFlags As Integer = .GetOrdinal("Flags")

                ' The loop calls Read on the With target directly, which is the same reader as
                ' oldReader.
                While .Read

                    Call Copy_TestCancel()

                    Dim newRow As SyncDBLib.DBTables.AgentLogonsRow
                    newRow = cSyncDBAccess.Tables.AgentLogons.NewAgentLogonsRow

                    newRow.Computer = .GetString(oldID_Computer)
                    ' Every row from the old Scheduler table is marked with the scheduler program
                    ' id, because the old table held only scheduler logons.
                    newRow.AgentPgmID = cSyncCommon.ProgIdScheduler
                    newRow.ExecId = 0
                    newRow.AgentGUID = ""
                    newRow.AgentIPAddr = ""
                    newRow.AgentPort = 0
                    ' Logon and Logoff are read with GetValue and passed to SPI_UseDBDateZero, so
                    ' a null in the old table is handled by that helper rather than raising here.
                    newRow.Logon = SPI_UseDBDateZero(.GetValue(oldID_Logon), False)
                    newRow.Logoff = SPI_UseDBDateZero(.GetValue(oldID_Logoff), False)
                    ' Flags is read with GetInt32 and must be non-null in every old row.
                    newRow.Flags = .GetInt32(cntFlags)

                    cSyncDBAccess.Tables.AgentLogons.AddAgentLogonsRow(newRow)
                End While

            End With

            ' The reader is closed first, then all the rows collected in the loop are written in
            ' one Update, and then the adapter is released.
            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AgentLogons)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.AgentLogons)
            cSyncDBAccess.Tables.AgentLogons.Clear()

        Catch ex As System.Exception
            Throw
        Finally
            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing
            SPIMsgManager.cSPI.SPI_RoutinePop(i)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the old AgentLogons rows for versions 60 and above. Only rows that have a Logoff time
    ''' and program id 5 or 12 are kept.
    ''' </summary>
    Private Sub CopyAgentLogonsTable(Optional ByRef UpgradeFrom As Integer = 60)

        Dim i As Integer
        Dim oldReader As DbDataReader = Nothing

        Try
            i = SPIMsgManager.cSPI.SPI_RoutinePush("SPISyncUtil.CopyAgentLogonsTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPIMsgManager.SPI_Msg(3262)
            Copy_ResetCounter()

            'delete new rows and pull in old rows
            cSyncDBAccess.Tables.AgentLogons.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons)
            Copy_ResetCounter()

            ' This exit happens after Clear and DataAdapterInit have already run. The Finally
            ' block's DataAdapterFree releases that adapter on this path as well.
            If UpgradeFrom < 60 Then Exit Sub  'Data conversion starts at 6.0

            Dim sSQL As String = "SELECT * from AgentLogons"
            If cOldAdoNet.IsSqlServer Then
                Dim oldSQLCmd As New System.Data.SqlClient.SqlCommand(sSQL, OldDB_SQLConnection)
                oldReader = oldSQLCmd.ExecuteReader()
            Else
                Dim oldOleCmd As New System.Data.OleDb.OleDbCommand(sSQL, OldDB_OleConnection)
                oldReader = oldOleCmd.ExecuteReader()
            End If

            With oldReader
                Dim oldID_Logoff As Integer = .GetOrdinal("Logoff")
                Dim oldID_AgentPgmId As Integer = .GetOrdinal("AgentPgmID")
                Dim oldID_Computer As Integer = .GetOrdinal("Computer")
                Dim oldID_Logon As Integer = .GetOrdinal("Logon")
                Dim oldID_Flags As Integer = .GetOrdinal("Flags")

                While .Read

                    ' Rows with a null Logoff are skipped and never copied.
                    If Not .IsDBNull(oldID_Logoff) Then
                        ' The program id is read twice with GetInt32, so it must be a non-null
                        ' integer for every row with a Logoff.
                        If .GetInt32(oldID_AgentPgmId) = 5 OrElse .GetInt32(oldID_AgentPgmId) = 12 Then
                            'v5 uses this table
                            Dim DirRow As DBTables.AgentLogonsRow
                            DirRow = cSyncDBAccess.Tables.AgentLogons.NewAgentLogonsRow

                            DirRow.AgentPgmID = .GetInt32(oldID_AgentPgmId)
                            'DevNote: checked
                            DirRow.Computer = .GetString(oldID_Computer)
                            DirRow.AgentGUID = ""
                            DirRow.ExecId = 0
                            DirRow.AgentIPAddr = ""
                            DirRow.AgentPort = 0
                            ' Logon is read with GetDateTime, so it must be non-null for each
                            ' copied row.
                            DirRow.Logon = .GetDateTime(oldID_Logon)
                            If .IsDBNull(oldID_Logoff) Then
                                DirRow.Logoff = DateTime.UtcNow
                            Else
                                DirRow.Logoff = .GetDateTime(oldID_Logoff)
                            End If
                            ' Flags is copied as read. The row is then added to the in-memory
                            ' table, and all such rows are saved together after the loop.
                            DirRow.Flags = .GetInt32(oldID_Flags)
                            cSyncDBAccess.Tables.AgentLogons.AddAgentLogonsRow(DirRow)

                        End If
                    End If
                    ' Cancel is checked after each old row, whether or not it was copied, so
                    ' skipped rows still count as points where the copy can stop.
                    Call Copy_TestCancel()
                End While

            End With

            ' On the normal path, the collected rows are written once after the reader is closed.
            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AgentLogons)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.AgentLogons)
            cSyncDBAccess.Tables.AgentLogons.Clear()

        Catch ex As System.Exception
            Throw
        Finally
            ' Finally frees the adapter and clears the table on every exit, including the early
            ' version exit and a rethrown exception. It then closes the reader if it is still
            ' open.
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.AgentLogons)
            cSyncDBAccess.Tables.AgentLogons.Clear()
            If oldReader IsNot Nothing Then oldReader.Close() : oldReader = Nothing
            SPIMsgManager.cSPI.SPI_RoutinePop(i)
        End Try
    End Sub

End Class
