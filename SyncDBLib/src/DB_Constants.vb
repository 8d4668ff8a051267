''' <summary>Values stored in the columns of the configuration database.</summary>
Public Module DB_Constants

    ' File attribute bits (RelationRules.IncludeAttr, ExcludeAttr, ForceAttrOn, ForceAttrOff).
    Public Const FILE_ATTRIBUTE_READONLY As Integer = &H1
    Public Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2
    Public Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4
    Public Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Public Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Public Const FILE_ATTRIBUTE_REPARSE_POINT As Integer = &H400
    Public Const FILE_ATTRIBUTE_OFFLINE As Integer = &H1000
    Public Const FILE_ATTRIBUTE_NOT_CONTENT_INDEXED As Integer = &H2000

End Module

''' <summary>Schedules.Flags: the schedule takes the security of its desktop folder (bit 8, as the scheduler and the preview test it).</summary>
Public Enum dbSchedFlags
    Sched_Flags_INHERIT_SECURITY = &H8
End Enum

''' <summary>
''' RelationRoots.Flags: what a relation keeps of the files it copies; the relation takes the
''' security of its desktop folder.
''' </summary>
Public Enum DBRelationFlags
    History = &H1000
    Snapshot = &H4000
    Rel_Flags_INHERIT_SECURITY = &H800    ' as the scheduler and the preview test it; pre-5.0 relations get it on upgrade
End Enum

''' <summary>Security.Permissions: granted rights in the low word, the same rights denied in the high word.</summary>
Public Enum SecurityPermissionBits
    SecurityGranted_ReadData = &H1
    SecurityGranted_Modify = &H2
    SecurityGranted_FileOrFolderExec = &H4
    SecurityGranted_FullControl = &H8
    SecurityGranted_SAT_ViewStatus = &H10
    SecurityGranted_SAT_StopJob = &H20
    SecurityDenied_ReadData = &H10000
    SecurityDenied_Modify = &H20000
    SecurityDenied_FileOrFolderExec = &H40000
    SecurityDenied_FullControl = &H80000
    SecurityDenied_SAT_ViewStatus = &H100000
    SecurityDenied_SAT_StopJob = &H200000
End Enum

''' <summary>Rights a user needs on a rule page.</summary>
Public Enum eRuleGroupPermissions
    Change = SecurityPermissionBits.SecurityGranted_Modify
End Enum

''' <summary>
''' RelationRules.Flags: the security and open-file options of a rule (clear of the bits the rule pages
''' test by number: &amp;H4 attributes on copies, &amp;H8, &amp;H40 clear the source's archive bit).
''' </summary>
Public Enum eRule
    Permissions = &H1
    Auditing = &H2
    Owner = &H10
    PreserveOnReplace = &H20
    SecurityExistingFolders = &H80
    CopySubtreeStructure = &H100
    NetwareGroups = &H200
    CopyOpen = &H400
    ForceDestSelfClose = &H1000000
    AdvOpenFiles = &H2000000
    AlwaysOpenFiles = &H4000000
End Enum

''' <summary>RelationRules.Method values whose root paths all take the same action (the values of SyncCommon.RuleMethods).</summary>
Public Enum eRelationRuleMethod As Short
    BidirDelete = 1
    BidirNewer = 2
    DoNotProcess = 6
    BidirMigrate = 10
    ShareReplicate = 14
    SendToRSS = 15
End Enum

''' <summary>RelationRules.Method values in the words of the rule pages (the values of SyncCommon.RuleMethods).</summary>
Public Enum eSync As Short
    Clone = 1
    Update = 2
End Enum

Public Enum SyncType As Short
    Backup = 1
    Mirror = 9
End Enum

Public Enum TSRelationRuleMethod As Short
    rrSelectFiles = 6
End Enum

''' <summary>RelationRules.Flags: the file options of a rule (beside those of eRule).</summary>
Public Enum RelRuleFlags
    MustExist = &H800
    FoldersMustExist = &H1000
    ExpndAttrPropNW = &H2000
    NoSizeDate = &H4000
    NoContentComp = &H8000
    NewArchCopyRights = &H10000
    ArchDataAndPerm = &H20000
    ArchDataOnly = &H40000
    RestoreCopyRights = &H80000
End Enum

''' <summary>RelationRules.Flags: how a rule runs.</summary>
Public Enum TSRecordFlags
    rrT_RunDefault = &H100000
    rrT_ExcludeSysHidden = &H200000
End Enum

''' <summary>RelationRules.Flags2.</summary>
Public Enum RelRuleFlags2
    DeselectStreamCopy = &H1
    CopyReparsePoints = &H2
End Enum

''' <summary>Rights a user needs to change a relation's rules.</summary>
Public Enum RoleRights
    ModifySyncs = SecurityPermissionBits.SecurityGranted_Modify
End Enum

''' <summary>RootPaths.Flags: the root is a volume snapshot.</summary>
Public Enum DBRootPathFlags
    IsSnapshot = &H2000
End Enum

''' <summary>JobStatistics.FileAction (the values of SyncCommon.SyncActions).</summary>
Public Enum DBFileActionENUM
    Add = 5
End Enum
