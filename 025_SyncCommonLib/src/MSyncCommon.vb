''' <summary>The program's database access, for FSPIAbout (set by each SyncCommon that gets one).</summary>
Friend Module MSyncCommon
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
End Module
