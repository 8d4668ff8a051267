Imports System.Transactions
Imports SPIDBLib
Imports QuaroTo.cSPIServerSet
Imports System.Data.SqlClient
Imports SyncCommonLib.cCommon
Imports Microsoft.VisualBasic.FileIO

Partial Public Class SPISyncUtil : Implements IDisposable

    Private Const ModuleName As String = "SPISyncUtil"

#Region " Variable Declarations "

    Private AbortSyncOpen As Boolean
    Private ChangeSyncOpen As Boolean
    Private WelcomeForm As FSPISyncWelcome
    Private RecCount As Integer
    Private OldDataSource As String
    Private NewDataSource As String = ""
    Private NewDBFormat As String
    Private NewSQLServer As String = ""
    Private NewSQLDatabase As String = ""
    Private CopyToExistingDB As Boolean
    Private BackupDBPath As String
    Private MonitorUpgrade As Boolean
    Private MonitorHeld As Boolean
    Private BakDatabasePath As String
    Private TruncatedText As String = ""
#End Region

#Region " External Reference Definitions "

    ''' <summary>
    ''' Declared WithEvents, so methods with a Handles clause on this field attach automatically;
    ''' assigning another agent set moves those handlers to it, and setting it to Nothing detaches
    ''' them.
    ''' </summary>
    Private WithEvents m_AgentSet As SPIAgentSetLib.SPIAgentSet

#End Region

#Region " Event Handling "

    Private m_TraceRequested As Boolean

#End Region

    Public Sub New(ByVal clsSPI As SPICommonLib.SPICommon)
        ' Each new instance replaces the value stored by any earlier instance.
        SPIMsgManager.cSPI = clsSPI
    End Sub

End Class
