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

''' <summary>Schedules.Flags: the schedule takes the security of its desktop folder.</summary>
Public Enum dbSchedFlags
    Sched_Flags_INHERIT_SECURITY = &H100000
End Enum

''' <summary>RelationRoots.Flags: the relation takes the security of its desktop folder.</summary>
Public Enum dbRelationFlags
    Rel_Flags_INHERIT_SECURITY = &H100000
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

''' <summary>RelationRules.Flags: the security and open-file options of a rule.</summary>
Public Enum eRule
    Permissions = &H1
    Auditing = &H2
    Owner = &H4
    PreserveOnReplace = &H8
    SecurityExistingFolders = &H10
    CopySubtreeStructure = &H20
    NetwareGroups = &H40
    CopyOpen = &H80
    ForceDestSelfClose = &H100
    AdvOpenFiles = &H200
    AlwaysOpenFiles = &H400
End Enum

''' <summary>RelationRules.Method values whose root paths all take the same action.</summary>
Public Enum eRelationRuleMethod As Short
    BidirDelete = 4
    BidirNewer = 5
    BidirMigrate = 9
    DoNotProcess = 10
    ShareReplicate = 13
    SendToRSS = 14
End Enum
