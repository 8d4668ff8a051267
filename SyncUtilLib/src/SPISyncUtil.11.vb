' Maintains a sync database: it rebuilds default security rows, queues rescans for queue-type
' schedules, drops a SQL database with retries, swaps Jet database files through renames, and
' re-encrypts stored strings. Most methods work through cSyncDBAccess.Tables, a set of typed
' tables whose data adapters are set up, filled, updated and freed in a set order. Each routine
' pushes its name with SPI_RoutinePush and pops it in Finally, so the pop happens on every exit
' path. The agent set is created lazily by cAgentSet, and its events are handled at the end.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections
Imports SPICommonLib.SPICommon
Imports SPIDBLib.SPIAdoNet
Imports System.Data.SqlClient
Imports SPIAgentSetLib.SPIAgentSet
Imports ADODB
Imports SyncDBLib
Imports SPILicenseLib.SPICrypto
Imports SPICommonLib
Imports SyncObjSecurityLib


Partial Public Class SPISyncUtil
    Implements IDisposable

    ''' <summary>
    ''' Path of the live Jet database file. RenameJetDatabase moves this file to BackupDBPath and
    ''' then moves NewDataSource into its place.
    ''' </summary>
    Private OldDataSource As String

    Friend Structure SPI_LicenseSummary
        Dim Product As Integer
        Dim Servers As Integer
        Dim Workstations As Integer
        Dim TrialServers As Integer
        Dim TrialWrksta As Integer
        Dim UsedServers As Integer
        Dim UsedWrksta As Integer
        Dim UsedUndetermined As Integer
        Dim Expiration As Date
        Dim Options As Integer
        Dim ServerNames() As String
        Dim WrkstaNames() As String
        Dim UnlicServerNames() As String
        Dim UnlicWrkstaNames() As String

        ''' <summary>
        ''' ReDim to -1 makes every name array empty instead of Nothing, so callers can read Length
        ''' or append without null checks. A fresh structure value holds Nothing in all four arrays
        ''' until this is called.
        ''' </summary>
        Public Sub Initialize()
            ReDim ServerNames(-1)
            ReDim WrkstaNames(-1)
            ReDim UnlicServerNames(-1)
            ReDim UnlicWrkstaNames(-1)
        End Sub
    End Structure

    ''' <summary>
    ''' The values match the Windows process priority class flags, such as NORMAL_PRIORITY_CLASS =
    ''' &amp;H20.
    ''' </summary>
    Private Enum OldTaskPriorities
        NORMAL_PRIORITY_CLASS = &H20
        IDLE_PRIORITY_CLASS = &H40
        HIGH_PRIORITY_CLASS = &H80
        REALTIME_PRIORITY_CLASS = &H100
        BELOW_NORMAL_PRIORITY_CLASS = &H4000
        ABOVE_NORMAL_PRIORITY_CLASS = &H8000
    End Enum

    Public Enum PromptOptions
        PromptAlways = 1
        PromptNever = 2
        PromptOnError = 3
        ' The names callers use: services and the desktop's start never prompt, the database menus
        ' always do, a database named by the caller prompts only when it fails.
        NoPrompt = PromptNever
        ''' <summary>
        ''' Because aliases share values, a test against PromptNever also matches NoPrompt and
        ''' WithoutPrompt. ToString on such a value returns one of the names, not necessarily the
        ''' one the caller used.
        ''' </summary>
        WithoutPrompt = PromptNever
        UseRegistryJetPath = PromptAlways
        UseParameters = PromptOnError
        PromptIfNeeded = PromptOnError
        OptionDefault = PromptOnError
    End Enum

    ''' <summary>The Options of ValidateDB a log viewer passes: open an existing database.</summary>
    Public Enum DBValFilter
        ''' <summary>
        ''' Equals 4, the OpenExistingDB bit, so it can be converted to SyncUtilOptions and tested
        ''' with And.
        ''' </summary>
        cValDBAll = SyncUtilOptions.OpenExistingDB
    End Enum

    ''' <summary>
    ''' Each value is a single bit, so options combine. For example, CopyIsSQL Or AskDBOpenType =
    ''' 24, and (24 And CopyIsSQL) &lt;&gt; 0.
    ''' </summary>
    <Flags()> Public Enum SyncUtilOptions
        OpenExistingDB = 4
        CopyIsSQL = 8
        AskDBOpenType = 16
        AskLockFilePath = 32
    End Enum

    Private Sub CreateDefaultSecurity()
        Dim RoutineItem As Integer
        Try
            RoutineItem = cSPI.SPI_RoutinePush("SPISyncUtil.CreateDefaultSecurity")
            Dim SObjSecurity = New SyncObjSecurityLib.SyncObjSecurity(cSPI, cSyncCommon)

            ' Folders are fetched only when the table is empty. Rows already in memory are kept
            ' and are written by the update below.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.DesktopFolders, True)
            If cSyncDBAccess.Tables.DesktopFolders.Rows.Count = 0 Then
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.DesktopFolders, False)
            End If
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Security, True)
            ' Clearing before the fill means Security holds only rows now in the database, with no
            ' stale in-memory rows merged in.
            cSyncDBAccess.Tables.Security.Clear()
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Security, False)
            SObjSecurity.BuildDefaultSecurity()
            ' Both updates run after BuildDefaultSecurity, so the rows it added or changed in
            ' either table are saved. Each adapter is freed only after its table has been written.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Security)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Security)
            cSyncDBAccess.Tables.Security.Clear()
        Catch oExcept As Exception
            MSPISyncUtil.AssertDebugNotify(oExcept)
            ' Adapters are also freed on failure, and the exception is rethrown so the caller sees
            ' that the defaults were not saved.
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.DesktopFolders)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Security)
            Throw
        Finally
            ' This sits in Finally so the routine is popped after an error as well.
            SPIMsgManager.cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Sub

    Private Function MaxTextValue(ByVal SourceText As String, ByVal IdText As String, Optional ByVal AsIndex As Boolean = False) As String
        ' When the text is too long it is cut and IdText is appended to TruncatedText, one per
        ' line, so the caller can report every item that was cut. For example, with a limit of
        ' 255, a 300-character text returns its first 255 characters and records IdText.
        If Len(SourceText) > cAdoNet.MaxTextLengthNum(AsIndex) Then
            MaxTextValue = Left(SourceText, cAdoNet.MaxTextLengthNum(AsIndex))
            TruncatedText = TruncatedText & IdText & vbCrLf
        Else
            MaxTextValue = SourceText
        End If
    End Function

    Private Sub QueueRescans()
        Dim TodayNum As Date
        Dim RoutineItem As Integer
        Dim RelationRows() As DBTables.JobDefinitionsRow
        Dim ScheduleRow As DBTables.SchedulesRow
        Dim Item As DBTables.JobDefinitionsRow
        Dim newRow As DBTables.QueueRow
        Dim Values As Integer
        Dim TomorrowNum As Date

        Try
            RoutineItem = cSPI.SPI_RoutinePush("SPISyncUtil.QueueRescans")
            ' Today is local midnight, and adding 25 hours gives 01:00 tomorrow local time. If
            ' today is a Monday, the run time is Tuesday 01:00 local, which is then converted to
            ' UTC and stored in TodayNum.
            TodayNum = Today
            TomorrowNum = TodayNum.AddHours(25)
            TodayNum = TomorrowNum.ToUniversalTime
            If cSyncDBAccess.Tables Is Nothing Then
                cSyncDBAccess.Tables = New DBTables
            End If
            ' Constraints are off so that filling only some related tables does not raise relation
            ' or key errors.
            cSyncDBAccess.Tables.EnforceConstraints = False
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Schedules, False)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.JobDefinitions, False)
            ' Starts from an empty queue, so only rows built in this loop are sent to the
            ' database.
            cSyncDBAccess.Tables.Queue.Clear()
            For Each ScheduleRow In cSyncDBAccess.Tables.Schedules.Rows
                If ScheduleRow.ScheduleType = DBTables.RecordType.Queue Then
                    'Added test for queued files. Can't delete those data from SQL DB. (Also missing ScheduleId param.)
                    ' Since the queue is cleared below, if there are mixed timezone queue items you won't get what you expect (before or after cutoff
                    '  times depending on timezone.) But at least this prevents a SQL db error due to dup key since the timezone column is being
                    '  retired anyway:
                    If cSyncDBAccess.Tables.Queue.Rows.Count > 0 Then
                        ' Rows built for the previous schedule are written through the adapter
                        ' still set up for that schedule, before it is freed and rebuilt for this
                        ' one.
                        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Queue)
                        cSyncDBAccess.Tables.Queue.Clear()
                    End If
                    cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.Queue)
                    ' The adapter is narrowed to this schedule's queue rows by matching MonitorId
                    ' against ScheduleId.
                    cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Queue, True, False, "Select * from Queue Where MonitorId=" & CStr(ScheduleRow.ScheduleId))
                    ' Sorting by JobStep makes the queue rows get added in job-step order, one row
                    ' per job definition of this schedule.
                    RelationRows = cSyncDBAccess.Tables.JobDefinitions.Select("ScheduleId=" & ScheduleRow.ScheduleId, "JobStep")
                    Values = 0
                    For Each Item In RelationRows
                        Values = Values + 1
                        newRow = cSyncDBAccess.Tables.Queue.NewQueueRow
                        With newRow
                            .Flags = 0
                            ' Each row gets a new GUID in "B" format, with braces and hyphens.
                            .QID = Guid.NewGuid.ToString("B")
                            .EventType = 3
                            ' Every row targets the subpath "\*" of the first source root, with no
                            ' secondary paths, and runs at the shared time computed above.
                            .QItemSubPath = "\*"
                            .QItemSubPath2 = ""
                            .QItemSubPath3 = ""
                            .QItemSubPath4 = ""
                            .QRunTime = TodayNum
                            .RootIdx = DBTables.SourceIdx.SourceIdx1
                            .RelationId = Item.RelationId
                        End With
                        cSyncDBAccess.Tables.Queue.AddQueueRow(newRow)
                    Next Item
                End If
            Next
            ' Saves the rows of the last queue-type schedule, which no later loop pass would
            ' write.
            If cSyncDBAccess.Tables.Queue.Rows.Count > 0 Then
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Queue)
            End If
        Catch oExcept As System.Exception
            ' Failures are logged as fatal but not rethrown, so the caller goes on. The Finally
            ' block still frees every adapter.
            SPI_AssertErrAttach(oExcept)
            cSyncCommon.LogEvent(EventSeverity.Fatal, EventCategory.Backup, SPI_Msg(3543), , , , , , , , , True)
        Finally
            cSyncDBAccess.DataAdapterFreeAll()
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Sub

    Private Function SPI_UseDBDateZero(ByVal DateObj As Object, Optional ByVal ToUTC As Boolean = False) As Date
        ' DBNull and values that are not dates both map to the 1900 sentinel. A real value is
        ' converted to UTC only when asked, and a value equal to the sentinel is left unconverted
        ' so it stays recognizable.
        If IsDBNull(DateObj) Then
            SPI_UseDBDateZero = #1/1/1900#
        ElseIf Not IsDate(DateObj) Then
            SPI_UseDBDateZero = #1/1/1900#
        Else
            SPI_UseDBDateZero = CDate(DateObj)
            If ToUTC AndAlso SPI_UseDBDateZero <> #1/1/1900# Then
                SPI_UseDBDateZero = SPI_UseDBDateZero.ToUniversalTime
            End If
        End If
    End Function

    Private Function DropSQLDatabase(ByVal DBNameToDrop As String, _
            ByVal SQLServerName As String) As Boolean
        Dim RoutineItem As Integer
        Dim lErr As Integer
        Dim MasterAdoNet As New SPIDBLib.SPIAdoNet(cSPI)
        Dim DropTimeOut As Date

        Try
            RoutineItem = cSPI.SPI_RoutinePush("SPISyncUtil.DropSQLDatabase")
            ' Closes idle pooled connections held by this process, since they would otherwise keep
            ' the target database in use.
            SqlClient.SqlConnection.ClearAllPools()
            MasterAdoNet.SQLServerName = SQLServerName
            MasterAdoNet.SQLDBName = "Master"
            MasterAdoNet.OpenDatabase()
            DropTimeOut = Date.UtcNow().AddMinutes(5)
            ' Retries for up to five minutes of UTC time. Only the in-use error codes below lead
            ' to another attempt. Any other error, or the timeout, returns False.
            While Date.UtcNow() < DropTimeOut
                Try
                    SPI_CreateDBStatus(SPI_Msg(3258))
                    cSPI.SPI_ErrClear()
                    ' The name is bracket-quoted with "]" doubled, so a name such as a]b becomes
                    ' [a]]b].
                    MasterAdoNet.ExecuteCmd("Drop Database [" & Replace(DBNameToDrop, "]", "]]") & "]")
                    DropSQLDatabase = True
                    ' if we got past the drop w/o error, get out of here.
                    Exit Function
                Catch e As Exception
                    lErr = Err.Number
                    ' For a SqlException, the server's error number replaces Err.Number. The OLE
                    ' DB code is also looked for in the message text.
                    If TypeOf e Is SqlClient.SqlException Then lErr = CType(e, SqlClient.SqlException).Number
                    cSPI.SPI_ErrAttach(0, "Err.Number=" & lErr, , , , , , , e)
                    If InStr(e.Message, "-2147217900") > 0 Then
                        lErr = -2147217900
                    End If
                    System.GC.Collect()
                    '&H80040E14  -- Database in use forceably.
                    If lErr = -2147217900 OrElse lErr = 3702 OrElse lErr = 5 Then 'Cannot Drop DB cuz in use.
                        System.Windows.Forms.Application.DoEvents()
                        Err.Clear()
                        Randomize()
                        ' Rnd() lies in [0, 1), so the pause is a random value below 1000. This
                        ' spreads retries apart while another connection releases the database.
                        cSPI.SPI_Sleep(Rnd() * 1000)

                    Else
                        Exit While
                    End If
                End Try
            End While
        Catch e As Exception
            cSPI.SPI_ErrAttach(0, , , , , , , , e)
            Throw
        Finally
            ' Runs on every path, including the early Exit Function after a successful drop, so
            ' the Master connection is always closed.
            Call MasterAdoNet.CloseDB()
            MasterAdoNet.Dispose()
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Function

    Private ReadOnly Property cAgentSet() As SPIAgentSetLib.SPIAgentSet
        Get
            ' Created on first read with an empty Guid and reused afterwards. Assigning m_AgentSet
            ' connects the event handlers below.
            If m_AgentSet Is Nothing Then
                m_AgentSet = New SPIAgentSetLib.SPIAgentSet(cSPI, True, New System.Guid(), False, SPIAgentSetLib.SPIAgentItem.SPIAgentRequestFlags.None)
            End If
            Return m_AgentSet
        End Get
    End Property

    ''' <summary>
    ''' Works in two phases, each retrying once a second for up to 20 seconds. First the old file
    ''' moves to the backup path, then the new file takes the old path. The old file must move out
    ''' first because File.Move fails when the target exists. Returns True only if the second move
    ''' succeeds. A first-phase timeout returns False and leaves the new file where it is.
    ''' </summary>
    Private Function RenameJetDatabase() As Boolean
        Dim bStartedWBackup As Boolean
        Dim TimeOut As Date

        TimeOut = Date.UtcNow.AddSeconds(20)
        Do
            Try
                ' DoEvents keeps the UI responsive while the loop waits for a lock on the file to
                ' clear.
                System.Windows.Forms.Application.DoEvents()
                Call System.IO.File.Move(OldDataSource, BackupDBPath)
                Exit Do
            Catch ex As Exception
                cSPI.SPI_ErrAttach(0, , , , , , , , ex)
                If Date.UtcNow > TimeOut Then
                    cSPI.SPIMsgBox(SPI_Msg(3620) & String.Format("Your original database ""{0}"" could not be renamed to a backup name. ", OldDataSource) & String.Format(SPI_Msg(3236), NewDataSource, OldDataSource))

                    Exit Function
                Else
                    cSPI.SPI_Sleep(1000)
                End If
            End Try
        Loop
        TimeOut = Date.UtcNow.AddSeconds(20)
        Do
            Try
                System.Windows.Forms.Application.DoEvents()
                Call System.IO.File.Move(NewDataSource, OldDataSource)

                'set flag
                bStartedWBackup = True
                Exit Do
            Catch ex As Exception
                cSPI.SPI_ErrAttach(0, , , , , , , , ex)
                If Date.UtcNow > TimeOut Then
                    ' This timeout message names the backup path, because at this point the
                    ' original database has already been renamed.
                    cSPI.SPIMsgBox(SPI_Msg(3620) & String.Format(SPI_Msg(3235), BackupDBPath, cSPI.ProductName) & String.Format(SPI_Msg(3236), NewDataSource, OldDataSource))
                    Exit Do
                Else
                    cSPI.SPI_Sleep(1000)
                End If
            End Try
        Loop
        Return bStartedWBackup
    End Function

    Private Sub m_AgentSet_AgentConnectionLost(ByVal Agent As SPIAgentSetLib.SPIAgentItem) Handles m_AgentSet.AgentConnectionLost
        Dim RoutineItem As Integer
        Try
            ' Only records the routine entry and exit. A lost agent connection triggers no other
            ' action here.
            RoutineItem = cSPI.SPI_RoutinePush("SPISyncUtil.m_AgentSet_AgentConnectionLost")
        Catch e As Exception
            cSPI.SPI_ErrAttach(0, , , , , , , , e)
        Finally
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Sub

    Private Sub m_AgentSet_AgentSet_LogEvent(ByVal EventSeverity As SPICommonLib.SPICommon.EventSeverity, ByVal EventCategory As SPICommonLib.SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException) Handles m_AgentSet.AgentSet_LogEvent
        Dim RoutineItem As Integer
        Try
            RoutineItem = cSPI.SPI_RoutinePush("SPISyncUtil.m_AgentSet_AgentSet_LogEvent")
            ' Forwards only the event text with a prefix. The severity, file, agent and exception
            ' arguments are not passed on.
            cSPI.SPI_LogEvent("Unexpected error from local SPIAgent. " & EventDesc)
        Catch e As Exception
            cSPI.SPI_ErrAttach(0, , , , , , , , e)
        Finally
            cSPI.SPI_RoutinePop(RoutineItem)
        End Try
    End Sub

    Private Function UpgradeTranslations(ByVal SourceText As String, ByVal ItemType As Integer) As String
        ' Empty text stays empty, and text with the "*5" prefix is returned unchanged. Text with
        ' "*4" is decoded with TranslateFrom and encoded again with TranslateTo. Any other text is
        ' decoded by the local agent first. ItemType is passed to both steps.
        If Len(SourceText) = 0 Then
            UpgradeTranslations = ""
        ElseIf SourceText.StartsWith("*5") Then
            UpgradeTranslations = SourceText
        ElseIf SourceText.StartsWith("*4") Then
            UpgradeTranslations = SPILicenseLib.SPICrypto.Symmetric.TranslateTo(SPILicenseLib.SPICrypto.Symmetric.TranslateFrom(SourceText, ItemType), ItemType)
        Else ' old from SPILocalAgent crypto method/version
            ' CObj makes DecryptString a late-bound call, which Option Strict Off allows. The
            ' agent set is created here if this is the first use.
            UpgradeTranslations = SPILicenseLib.SPICrypto.Symmetric.TranslateTo(CObj(cAgentSet.LocalAgent).DecryptString(SourceText, ItemType), ItemType)
        End If
    End Function
End Class
