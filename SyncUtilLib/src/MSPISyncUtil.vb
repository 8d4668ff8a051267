' Holds state shared by the utility forms. This includes the dialog-kind constants read by the
' welcome form, the CancelRequested flag, the old and new database connections, the DatabaseMethod
' choice and the trace level handed to the dialogs.
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.Win32

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Threading.Thread
Imports ADODB
Imports ADOX

Imports SPIDBLib
Imports SPICommonLib
Imports QuaroTo
Imports SyncCommonLib
Imports SyncDBLib

Module MSPISyncUtil
#Region "Variables / Constants"
    ' Variables/Consts for DB Upgrade
    Friend UtilDialog As Integer
    ''' <summary>
    ''' SetMessage in the welcome form matches these three values.
    ''' </summary>
    Friend Const UtilDialog_UpgradeDB As Integer = 6
    Friend Const UtilDialog_CreateDB As Integer = 7
    Friend Const UtilDialog_CopyDB As Integer = 8

    ''' <summary>
    ''' Set by the welcome form's Cancel button and cleared whenever SetMessage runs.
    ''' </summary>
    Friend CancelRequested As Boolean

    Friend cOldAdoNet As SPIAdoNet
    Friend OldDB_OleConnection As OleDbConnection
    Friend OldDB_SQLConnection As SqlConnection
    Friend cAdoNet As SPIAdoNet
    Friend cSyncDBAccess As SyncDBAccess
    Friend cSyncCommon As SyncCommon
    Friend UserMethod As DatabaseMethod
    ''' <summary>
    ''' The values skip 3, so they cannot be treated as a contiguous range.
    ''' </summary>
    Friend Enum DatabaseMethod
        CreateNewJet = 1 ' Always Makes this Method 1
        OpenExistingJet = 2
        CreateNewSQL = 4
        OpenExistingSQL = 5
    End Enum
    Friend Const MaxUpdatesInTrans As Integer = 200
    ''' <summary>Trace level handed to SPI_RoutinePush by the dialogs.</summary>
    Friend Enum LogLevels
        Normal_1 = 1
    End Enum
    Const ModuleName As String = "MSPISyncUtil"
#End Region

#Region "SPI EvriNor Utilities"
#Region "Debug"
    ''' <summary>
    ''' Forwards to cSyncCommon.DebugNotify with critical style, so cSyncCommon must be assigned
    ''' before any handler calls this.
    ''' </summary>
    Friend Sub AssertDebugNotify(ByVal ex As Exception)
        cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
    End Sub
#End Region
#End Region
End Module
