''' <summary>
''' Object, property page and action kinds carried in the records. The desktop names them in several vocabularies
''' (pt*, PropPage_*, PropPgType_*, Property_*, plain names); names of the same kind share one value.
''' </summary>
Partial Public Class SyncAsyncMsgs

    Public Enum PropertyPageTypes As Integer
        ptNone = 0
        PropPage_None = 0
        ptRelation = 1
        Relation = 1
        Property_Relation = 1
        PropPgType_Relation = 1
        PropPage_File = 1
        JobRelation = 1
        Relation_Job = 1
        ptRule = 2
        Rule = 2
        Property_RelationRule = 2
        PropPgType_Rule = 2
        PropPage_Rule = 2
        ptSchedule = 3
        Schedule = 3
        Property_Schedule = 3
        PropPgType_Schedule = 3
        PropPage_Schedule = 3
        Monitor = 4
        PropPgType_Monitor = 4
        PropPage_Monitor = 4
        Restore = 5
        PropPage_Restore = 5
        ptFolder = 6
        Folder = 6
        DesktopFolder = 6
        ptAgent = 7
        Property_Agent = 7
        ptProject = 8
        ptMonitorIntervals = 9
        ptAgentRelation = 10
        ptPropsRelation = 11
        Relations = 12
        PropPgType_Relations = 12
        Restores = 13
        PropPgType_Restores = 13
        Schedules = 14
        PropPgType_Schedules = 14
        SchedulesFolder = 14
        Monitors = 15
        PropPgType_Monitors = 15
        Property_RelationRules = 16
        RulesFolder = 16
        Monitor_Rules = 17
        PropPgType_Scan = 18
        ScheduledTask = 19
        ScheduleThatRuns = 20
        JobsFolder = 21
        ClientsFolder = 22
        SMTPFolder = 23
        None_Schedule = 24
        Windows_Schedule = 25
        Relation_Schedule = 26
        None_ScheduleFolder = 27
        Windows_ScheduleFolder = 28
        Backup_Job = 29
        cTwoWayRelation = 30
        cMirrorRelation = 31
        RelationFile = 32
        RelationSub = 33
        RescanOptions = 34
        ScheduleProperties = 35
        ScheduleSummary = 36
        pptPathList = 37
        pptRootPaths = 38
        PPT_DEST_FOLDERS = 39
        PPT_MON_FOLDERS = 40
        General = 41
        [Step] = 42
        OpenSchedule = 43
        Sync = 44
        CmdPropPage = 45
        FilePropPage = 46
        FilterPropPage = 47
        FolderPropPage = 48
        LogViewerPropPage = 49
        OptionPropPage = 50
        PreviewPropPage = 51
        RestorePropPage = 52
        SFFilterPropPage = 53
        SchedInfoPropPage = 54
        PropPage_Advanced = 55
        PropPage_Advanced_AgentUpdt = 56
        PropPage_Advanced_ServerInfo = 57
        PropPage_Agents = 58
        PropPage_Locations = 59
        PropPage_Preferences = 60
        PropPage_Rules = 61
        PropPage_Transfers = 62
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
