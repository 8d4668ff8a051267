''' <summary>
''' Object, property page and action kinds carried in the records. The desktop names them in several vocabularies
''' (pt*, PropPage_*, PropPgType_*, Property_*, plain names); names of the same kind share one value.
''' </summary>
Partial Public Class SyncAsyncMsgs

    Public Enum PropertyPageTypes As Integer
        ' a relation
        ptRelation = 1
        Relation = 1
        Property_Relation = 1
        PropPgType_Relation = 1
        PropPage_File = 1
        PropPage_Agents = 1
        FilterPropPage = 1
        cTwoWayRelation = 1
        RulesFolder = 1
        RelationFile = 1
        ptProject = 1
        pptPathList = 1
        PPT_DEST_FOLDERS = 1
        ' a rule
        ptRule = 2
        Rule = 2
        Property_RelationRule = 2
        PropPgType_Rule = 2
        PropPage_Rule = 2
        PropPage_Rules = 2
        SFFilterPropPage = 2
        Monitor_Rules = 2
        RescanOptions = 2
        ' a schedule
        ptSchedule = 3
        Schedule = 3
        Property_Schedule = 3
        PropPgType_Schedule = 3
        PropPage_Schedule = 3
        OptionPropPage = 3
        Windows_Schedule = 3
        ScheduleProperties = 3
        ' a monitor
        Monitor = 4
        PropPgType_Monitor = 4
        PropPage_Monitor = 4
        PreviewPropPage = 4
        None_Schedule = 4
        ScheduleThatRuns = 4
        ScheduleSummary = 4
        ptAgent = 4
        Property_Agent = 4
        ' a restore relation
        Restore = 5
        PropPage_Restore = 5
        PropPage_Transfers = 5
        RestorePropPage = 5
        cMirrorRelation = 5
        SMTPFolder = 5
        RelationSub = 5
        PropPgType_Scan = 5
        ScheduledTask = 5
        Property_RelationRules = 5
        pptRootPaths = 5
        PPT_MON_FOLDERS = 5
        ' a desktop folder
        ptNone = 6
        PropPage_None = 6
        ptFolder = 6
        Folder = 6
        DesktopFolder = 6
        FolderPropPage = 6
        ClientsFolder = 6
        PropPage_Preferences = 6
        ' the Monitors branch of a folder
        Monitors = 7
        PropPgType_Monitors = 7
        JobsFolder = 7
        Windows_ScheduleFolder = 7
        SchedInfoPropPage = 7
        PropPage_Locations = 7
        ' the Relations branch of a folder
        Relations = 12
        PropPgType_Relations = 12
        Relation_Job = 12
        FilePropPage = 12
        ptAgentRelation = 12
        PropPage_Advanced = 12
        ' the Restores branch of a folder
        Restores = 13
        PropPgType_Restores = 13
        Backup_Job = 13
        CmdPropPage = 13
        ptPropsRelation = 13
        JobRelation = 13
        PropPage_Advanced_ServerInfo = 13
        ' the Schedules branch of a folder
        Schedules = 14
        PropPgType_Schedules = 14
        SchedulesFolder = 14
        None_ScheduleFolder = 14
        LogViewerPropPage = 14
        PropPage_Advanced_AgentUpdt = 14
        ' record and page kinds that no tree node carries
        ptMonitorIntervals = 9
        Relation_Schedule = 16
        General = 41
        [Step] = 42
        OpenSchedule = 43
        Sync = 44
    End Enum

    ''' <summary>Flags of a property-change record beside its SyncPropFlags: refill the changed rows.</summary>
    <Flags()> Public Enum AgentMsg_Flags As Integer
        AsyncMsgFlag_ForceRefresh = &H100000
    End Enum

    <Flags()> Public Enum SyncPropFlags As Integer
        None = 0
        RELATION_ACTIVE = &H1
        RELATION_RUNNING = &H2
        RELATION_SATTELITE = &H4
        RELATION_SCAN_CHANGED = &H8
        spEnable = &H10
        spRequestEnabled = &H20
        spAdmin = &H40
        spNewFile = &H80
        spDeletedFile = &H100
        spNameChanged = &H200
        spFlagsChanged = &H400
        spNoPrompt = &H800
        spNoUpdates = &H1000
        spTestRun = &H2000
    End Enum

    ''' <summary>The desktop's names for the rights bits of AgentMsg_SecurityGrantedFlags.</summary>
    <Flags()> Public Enum Permissions As Integer
        modifyPermission = AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData
        fullControlPermission = AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms
        stopOthersPermission = AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_StopJob
        runPermission = AgentMsg_SecurityGrantedFlags._Run
        viewLogLogsPermission = AgentMsg_SecurityGrantedFlags.CanViewJobLog
    End Enum

    <Flags()> Public Enum DefaultPermissions As Integer
        ViewHistory = AgentMsg_SecurityGrantedFlags.CanViewJobLog
    End Enum

    Public Enum ActionRequests As Integer
        None = 0
        CopyFile = 1
        syncaarCopy = 1
        Add_Update = 1
        DeleteFile = 2
        Delete_File = 2
        MoveFile = 3
        syncaarMove = 3
        ScanRequest = 4
        ScanFile = 5
        JournalingRequest = 6
        Queue_Files = 7
        Processing_Local = 8
        UpdatePropertiesAndEncrypt = 9
        RemoveEncryption = 10
        AddRelationChildPaths = 11
        AddRelationChildSubPaths = 12
        AddRelationParentFile = 13
        AddRelationParentPath = 14
    End Enum
End Class
