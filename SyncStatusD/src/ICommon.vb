''' <summary>
''' Holds one SyncCommand instance, shared by all code in the assembly through iSyncCmd.
''' </summary>
Module ICommon
    Public iSyncCmd As New SyncCommand
End Module
