Imports SPICommonLib.SPICommon
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

''' <summary>
''' Names the desktop's files use that no library of the suite declares: routine-stack levels,
''' message numbers by name, the wizard's object kinds, the preview prompt's answers.
''' </summary>
Friend Module MDesktopDefs
    Friend Const SECONDS_PER_DAY As Integer = 86400

    ''' <summary>The migration edition: its rules get the Migrate tabs.</summary>
    Friend Const SPI_PRODUCTID_MPME As ProductIds = ProductIds.MigratePro

    ''' <summary>Level of the routines pushed by the agent message handlers.</summary>
    Friend DebugRoutineLevelNumGlobal As Integer = -2

    ''' <summary>Severity and category of the template import's log entries.</summary>
    Friend Const Error_condition As EventSeverity = EventSeverity.[Error]
    Friend Const Import_Export As EventCategory = EventCategory.UserInput

    ''' <summary>Dial-up networking is not offered here, so the browser lists no phonebook entries.</summary>
    Friend ReadOnly Property SPI_RASSupported As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Function SPI_RasEntries(ByRef EntryName As String) As String()
        Return New String() {}
    End Function

    ''' <summary>Results of a property-sheet action: 0 is success (SyncProperties.PerformAction).</summary>
    Friend Enum MSG_DISPOSITION
        cSPI_MsgDisp_DialogOK = 0
        cSPI_MsgDisp_DialogCancel = 1010
    End Enum

    Friend Enum MSG_TYPE
        NONE = -2
    End Enum

    Friend Enum MsgInfoType
        Trace = -2
    End Enum

    Friend Enum eSPIAppTypes
        eSPIApp_All = -2
    End Enum

    ''' <summary>The tree's object kinds by the names the wizards and the node reload use.</summary>
    Friend Enum eProp
        FolderGroup = PropertyPageTypes.DesktopFolder
        Relations = PropertyPageTypes.Relations
        Restores = PropertyPageTypes.Restores
        Schedules = PropertyPageTypes.Schedules
        Monitors = PropertyPageTypes.Monitors
        Relation = PropertyPageTypes.Relation
        Restore = PropertyPageTypes.Restore
        Rule = PropertyPageTypes.Rule
        Schedule = PropertyPageTypes.Schedule
        Monitor = PropertyPageTypes.Monitor
    End Enum

    ''' <summary>Answers of FPreviewRestore, the values PropertyUpdated acts on.</summary>
    Friend Enum PreviewRestoreParentOptions
        PreviewNow = PreviewRestore_Preview
        Run = PreviewRestore_RunNow
        Cancel = PreviewRestore_NoAction
    End Enum

    ''' <summary>Item indexes of FPreviewRestore's option sets.</summary>
    Friend Enum PreviewRestoreMODE
        PreviewNow = 0
        Never = 1
    End Enum
End Module

''' <summary>Server flags by the name the template import tests.</summary>
Friend Enum eServerFlags
    IsAgent = QuaroTo.SPIServerItem.ServersFlags.UsesAgent
End Enum

''' <summary>The change right of an object (the Modify bit of its rights) by the names the pages use.</summary>
Friend Enum FPSecurity
    Update = SyncDBLib.SecurityPermissionBits.SecurityGranted_Modify
End Enum

Friend Enum RoleRights
    ModifySyncs = SyncDBLib.SecurityPermissionBits.SecurityGranted_Modify
End Enum

''' <summary>Trace filter of routines that are not logged one by one.</summary>
Friend Class SPI_EndUsersEnums
    Friend Enum SPI_LogFilterLevel
        FilterLevel_Suppress = -2
    End Enum
End Class

''' <summary>Message numbers of the wizard frame's last button.</summary>
Friend Enum SPIMsgAPI
    giSPI_MSG_WIZ_FINISH = 3600
    giSPI_MSG_WIZ_RUN = 3601
End Enum

''' <summary>Message numbers of the rule pages by name.</summary>
Friend Enum MsgIDs
    WizMsgID_PropertiesRuleOptions = 3610
    Text_NewArchiveRuleName = 3611
    Caption_RuleRootArchive = 3612
    WizMsgID_PropertiesRule_RootUserInfo = 3613
End Enum

''' <summary>Message numbers of the path-list export by name.</summary>
Friend Class SyncMsgs
    Friend Enum MsgNumbers
        pmAccessDeniedCannotExportPathList = 3620
        pmPleaseClickApplyBeforeExportingPathList = 3621
        pmMaskTextFiles = 3622
        pmMaskAllFiles = 3623
        pmExportPathsToFile = 3624
        pmUnableToExportPathListNoFileDescriptor = 3625
        pmDefinitionExported = 3626
    End Enum
End Class

''' <summary>Window messages the desktop shares with the alert and scheduler programs.</summary>
Friend Class MSPIRas
    Friend Declare Ansi Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer
End Class
