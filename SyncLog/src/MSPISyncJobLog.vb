''' <summary>
''' The objects the log viewer shares between its forms: AppInit builds the database objects, Load
''' sets MainLogForm, and /X or the job list sets ExecId (-1 means all runs).
''' </summary>
Module MSPISyncJobLog
    Friend cAdoNet As SPIDBLib.SPIAdoNet
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
    Friend cSyncCommon As SyncCommonLib.SyncCommon
    Friend ExecId As Integer = -1
    Friend MainLogForm As FSPISyncJobLog
End Module
