''' <summary>
''' The enums and structures of SyncCommon. Where callers name one value in several ways, the names
''' that mean the same thing share one value.
''' </summary>
Partial Public Class SyncCommon

    ''' <summary>RelationRules.Method. The wizard's names and the rule page's names of one method share its value.</summary>
    Public Enum RuleMethods As Short
        MERGE_EITHERWINS = 1
        Synchronize_Clone = MERGE_EITHERWINS
        Backup = MERGE_EITHERWINS                   ' the name of method 1 when the relation has an archive path
        MERGE_NEWERWINS = 2
        Contribute_Clone = MERGE_NEWERWINS
        MERGE_OLDERWINS = 3
        Contribute_Clone_Resolve_Conflicts = MERGE_OLDERWINS
        MERGE_LARGERWINS = 4
        Mirror_Clone_Select_Paths_to_Delete = MERGE_LARGERWINS
        MERGE_SMALLERWINS = 5
        Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination = MERGE_SMALLERWINS
        MERGE_ARCHIVEWINS = 6
        Filter = MERGE_ARCHIVEWINS
        ARCHIVE = 7                                 ' 7 and 8 work on one root path
        PreserveFileInfo = ARCHIVE
        ARCHIVESELECT = 8
        BackupRestoreSet = ARCHIVESELECT
        REPLICATE_IFNEWERLARGER = 9
        Mirror_Clone_Extended = REPLICATE_IFNEWERLARGER
        REPLICATE = 10
        Bidirectional_hold_on_conflict = REPLICATE
        RESTORE_IFNEWERSMALLER = 11                 ' 11 to 13 are the methods of restore relations
        RestoreBU = RESTORE_IFNEWERSMALLER
        RESTORE_IFOLDERLARGER = 12
        RestoreMR = RESTORE_IFOLDERLARGER
        RESTORE = 13
        RestoreMS = RESTORE
        ONE_WAY_SYNC_WITH_SHARE = 14
        ReadOnCETARG = ONE_WAY_SYNC_WITH_SHARE
        ONE_WAY_SYNC_WITH_REPLICATE = 15
        CrcOnCETARG = ONE_WAY_SYNC_WITH_REPLICATE
    End Enum

    ''' <summary>RelationRules.Flags: conflict resolution and compare options (the two pages show the same choices).</summary>
    Public Enum RulesFlags
        STRESOLVEDEFAULT = &H1000000                ' copy the latest
        RULES_COPY_LATEST = STRESOLVEDEFAULT
        STRESOLVEDEFAULTLATEST = &H2000000
        RULES_COMPARE_MD5 = STRESOLVEDEFAULTLATEST
        STRESOLVEDEFAULTOLDEST = &H4000000
        RULES_COMPARE_SIG = STRESOLVEDEFAULTOLDEST
        STRESOLVESELECTEDROOTS = &H8000000
    End Enum

    ''' <summary>Schedules.Flags.</summary>
    Public Enum SchedulesFlags
        AlertOnMissed = 16                          ' mail the schedule's alert user when a run is missed
    End Enum

    ''' <summary>RelationRoots.Flags.</summary>
    Public Enum RelationRootFlags
        BackupJob = &H100
    End Enum

    ''' <summary>RootPaths.Flags set from the columns of an imported path list.</summary>
    Public Enum RootPathFlags
        PARENT_ONLY_EXISTS_PATH = &H10000
        EXISTS_NOT_REQUIRED_ON_TEMP_COPY_BACK = &H20000
        TEMPORARY_TARGET_ON_MAIN_TARGET = &H40000
        PROCESS_SUBFOLDERS = &H80000
        CREATE_HYBRID_FOLDERS = &H100000
        SOURCE_FILTERS_ON_MISSING_DEST_FILES = &H200000
    End Enum

    ''' <summary>Servers.Flags of the local server: the heartbeat of its scheduler.</summary>
    Public Enum cdeSchedule_Flags
        HeartbeatPauseValid = &H1000000
        HeartbeatResumeValid = &H2000000
        SuspendHeartbeat = &H4000000
    End Enum

    ''' <summary>ArchiveRules.Flags: the unit of an interval (the combo's DataValues 1, 2, 4, 8).</summary>
    Public Enum ArchiveRuleFlags
        None = 0
        Day = 1
        Days = Day
        Week = 2
        Weeks = Week
        Month = 4
        Months = Month
        Year = 8
        Years = Year
    End Enum

    ''' <summary>Database versions (stored times ten) that the copy of an older database tells apart.</summary>
    Public Enum Schedule_ConstantsEnum
        Upgrade32_VersionMajor = 32
        Upgrade50_VersionMajor = 50
        Upgrade60_VersionMajor = 60
    End Enum

    ''' <summary>What the scheduler does with a run it missed.</summary>
    Public Enum JobMissedOptions
        EnumSkipMissedJobs = 0
        EnumRunMissedJobs = 1
        EnumRunIfWithin = 2
    End Enum

    ''' <summary>Schedules.ScheduleType: a schedule or a monitor.</summary>
    Public Enum SyncObjType
        SyncSched = 0
        SyncMon = 1
    End Enum

    ''' <summary>Schedules.Flags: any running scheduler may run the job, not only its SchedServer.</summary>
    Public Enum ScheduleItemFlags
        SPI_SchedDesignated = SyncDBLib.DBTables.SchedulesDataTable.FlagBits.AnyAgent
    End Enum

    ''' <summary>Kinds of archived copies (the letter in the archive name).</summary>
    Public Enum ArchInternalTypes
        ArchFile = 1
        ArchAsIs = 2
        ArchDeleted = 3
        ArchCopied = 4
        ArchBefore = 5
        ArchRestored = 6
        ArchPreExec = 7
        SupportFolder = 8
    End Enum

    ''' <summary>A job of one relation (started with /S) or of a schedule of several (/M).</summary>
    Public Enum JobTypes
        SimpleJob = 0
        MultiLogic = 1
    End Enum

    ''' <summary>
    ''' The statements of GetSQL. The names the log viewer uses and the SQL_OPER_* names of the stored
    ''' procedures share a value where they are the same statement.
    ''' </summary>
    Public Enum EvriNorSQL
        SQL_OPER_DELETE = 1                         ' DelJobLogByExecId (ExecId)
        SQL_OPER_DELETEOLDSTATS = 2                 ' DelObsoleteJobStatistics (Date)
        DeleteExecBeforeDate = SQL_OPER_DELETEOLDSTATS
        SQL_OPER_DELETEJOBLOGBY = 3                 ' DelJobLog (Date, EventSeverity): scheduled runs only
        DeleteLogBeforeDateExclude = SQL_OPER_DELETEJOBLOGBY
        SQL_OPER_DELETEJOBLOGBY_INCLUDEUNSCHED = 4  ' DelJobLogAndUnsched (Date, EventSeverity)
        DeleteLogBeforeDate = SQL_OPER_DELETEJOBLOGBY_INCLUDEUNSCHED
        SQL_OPER_DELETEFILTERBY_EVENT = 5           ' DelJobLogForFilter (ExecId, EventSeverity)
        DeleteLogByExecId = SQL_OPER_DELETEFILTERBY_EVENT
        SQL_OPER_SELECTNEXT = 6                     ' SchedulesNext
        SQL_OPER_SELECT_JOBLOGSUMMARY = 7           ' JobLogSummary (ScheduleId, RelationId, StartDate, EndDate)
        SQL_OPER_DELETEJOBLOGSTARTLINES = 8         ' DelJobLogStartLines (Date)
        SQL_OPER_DELETEMISSINGALERTS = 9            ' AlertsRemoveMissing
    End Enum

    ''' <summary>
    ''' The action of a file or folder in FileHistory (FileAction, DirAction, OrigFileAction,
    ''' OrigDirAction). The preview names actions in four vocabularies; names of one action share its
    ''' value. Actions from 5 up to FA_DestinationError are counted in the preview's status bar.
    ''' </summary>
    Public Enum SyncActions As Byte
        ' Within one value the SyncAction_ name stands where Enum.ToString (a binary search over
        ' the values in declaration order) lands, so the preview shows that name.
        cNone = 0                                   ' no action; as an Orig* value: not overridden
        FA_None = 0
        SyncAction_None = 0
        NotUsed = 0
        cNoFileAction = 1                           ' listed, nothing to do
        SyncAction_ListingAgain = 1
        FA_NoAction = 1
        cSkip = 2
        cSkipFile = 2
        Skip = 2
        Update = 2                                  ' as a right: the modify bit of EffectiveRights
        SyncAction_Skipped = 2
        SyncAction_UnresolvableMissingFolder = 3
        SyncAction_AddToSource = 4
        SyncAction_AddToDest = 5
        cCopy = 5
        cCopyNew_or_Overwrite = 5
        cMove = 6
        cDelete = 7
        Delete = 7                                  ' the last of the plain actions a folder can take over
        SyncAction_DeletedDest = 7
        cSyncFileToNewer = 8
        cSyncFileToOlder = 9
        cArchive = 10
        cArchiveCopy = 11
        cSkipDelete = 12
        cSkipCopy = 13
        cSkipArchive = 14
        cLinkToFileInDestDir = 15
        cLinkToFileInArchiveDir = 16
        cCopyIgnored = 17
        cArchiveOverwritten = 18
        cArchiveIgnoredDelete = 19
        cDeleteToArchive = 20
        cMoveToArchive = 21
        cOverrideCompare = 22
        SyncAction_SuspiciousNewSource = 23
        cExcludeFile = 24
        cFolderFromNewestTreeDeleted = 25
        FolderChangesFiles = 26                     ' a folder whose files changed
        FolderChangesDetail = 27                    ' a folder whose children take different actions
        cTotalActions = FolderChangesDetail
        MaxActions = FolderChangesDetail
        cError = 28
        SyncAction_Add_Error = 28
        FA_DestinationError = 28
        SyncAction_Delete_Error = 29
        cUndetermined = 255                         ' not worked out yet
    End Enum

    ''' <summary>A monitoring interval: from StartTime to EndTime (seconds after midnight) on the checked Weekdays(1..7).</summary>
    Public Structure TInterval
        Public StartTime As Double
        Public EndTime As Double
        Public Weekdays() As Integer
        Public PriorityID As Integer
        Public FilterFileSize As Long

        Public Sub Initialize()
            ReDim Weekdays(7)
        End Sub

        Public Function Copy() As TInterval
            Dim Result As TInterval = Me
            If Weekdays IsNot Nothing Then Result.Weekdays = CType(Weekdays.Clone, Integer())
            Return Result
        End Function
    End Structure

    ''' <summary>
    ''' The days a schedule runs on: the checked Weekdays(1..7, Sunday first), Weeks(1..5) of the
    ''' month, Days(1..31, 32 = last day) and Months(1..12), each used only when its SchedBy* is set.
    ''' In Schedules it is kept as one digit per element in the columns Weekdays, Weeks, Days and
    ''' Months; an empty column is a basis not used.
    ''' </summary>
    Public Structure TSchedList
        Public SchedByWeekday As Boolean
        Public SchedByWeek As Boolean
        Public SchedByDay As Boolean
        Public SchedByMonth As Boolean
        Public Weekdays() As Byte
        Public Weeks() As Byte
        Public Days() As Byte
        Public Months() As Byte

        Public Sub Initialize()
            ReDim Weekdays(7)
            ReDim Weeks(5)
            ReDim Days(32)
            ReDim Months(12)
        End Sub
    End Structure

End Class

''' <summary>The rights of the job a status window follows.</summary>
Public Class ClsSynchronization
    Public Enum SecurityRestrictions
        ViewOwnLogs = &H80                          ' the job log right of the job's security record
        ViewOtherLogs = ViewOwnLogs
    End Enum
End Class
