Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Reflection
Imports SPICommonLib
Imports SPIDBLib

''' <summary>
''' The tables of the configuration database (Tables) with one pair of data adapters per table
''' (daSQL&lt;Table&gt; for SQL Server, daOle&lt;Table&gt; for Jet), on the connection of an SPIAdoNet.
''' </summary>
Public Class SyncDBAccess
    Implements IDisposable

    ''' <summary>Where an event is logged.</summary>
    Public Enum LogType
        cLog = 1
    End Enum

    Private ReadOnly cSPI As SPICommon
    Private cAdoNet As SPIAdoNet

    ''' <summary>The connection the adapters work on.</summary>
    Public ReadOnly Property AdoNet As SPIAdoNet
        Get
            Return cAdoNet
        End Get
    End Property

    Public Property Tables As DBTables

    Public daSQLSPI_Control, daSQLServers, daSQLDesktopFolders, daSQLSecurity, daSQLRelationRoots, daSQLRelationAgents,
           daSQLRootPaths, daSQLSchedules, daSQLJobDefinitions, daSQLMonitorIntervals, daSQLRelationRules,
           daSQLRelationRulePaths, daSQLPriorityDefinitions, daSQLArchiveRules, daSQLAlertData, daSQLSmtpProfiles,
           daSQLFtpProfiles, daSQLLicenses, daSQLAgentLogons, daSQLQueue, daSQLJobLog, daSQLJobStatistics, daSQLNodes,
           daSQLFileActions, daSQLFileHistory As SqlDataAdapter
    Public daOleSPI_Control, daOleServers, daOleDesktopFolders, daOleSecurity, daOleRelationRoots, daOleRelationAgents,
           daOleRootPaths, daOleSchedules, daOleJobDefinitions, daOleMonitorIntervals, daOleRelationRules,
           daOleRelationRulePaths, daOlePriorityDefinitions, daOleArchiveRules, daOleAlertData, daOleSmtpProfiles,
           daOleFtpProfiles, daOleLicenses, daOleAgentLogons, daOleQueue, daOleJobLog, daOleJobStatistics, daOleNodes,
           daOleFileActions, daOleFileHistory As OleDbDataAdapter

    Public Sub New(ByVal clsSPI As SPICommon, ByVal AdoNet As SPIAdoNet)
        cSPI = clsSPI
        cAdoNet = AdoNet
        Tables = New DBTables
    End Sub

    ''' <summary>Puts the adapters on another connection; they are built again when next used.</summary>
    Public Sub SetAdoNet(ByVal AdoNet As SPIAdoNet)
        DataAdapterFreeAll()
        cAdoNet = AdoNet
    End Sub

    Private Function AdapterField(ByVal Prefix As String, ByVal Table As DataTable) As FieldInfo
        Return GetType(SyncDBAccess).GetField(Prefix & Table.TableName)
    End Function

    Private Function SqlAdapter(ByVal Table As DataTable) As SqlDataAdapter
        Return CType(AdapterField("daSQL", Table).GetValue(Me), SqlDataAdapter)
    End Function

    Private Function OleAdapter(ByVal Table As DataTable) As OleDbDataAdapter
        Return CType(AdapterField("daOle", Table).GetValue(Me), OleDbDataAdapter)
    End Function

    ''' <summary>
    ''' Builds the table's adapters: the select (SelectText, or every column), and with Updatable
    ''' the insert, update and delete commands. The database's own column lengths are those of
    ''' DBTables, so ReadSchema reads nothing more.
    ''' </summary>
    Public Sub DataAdapterInit(ByVal Table As DataTable, Optional ByVal Updatable As Boolean = True, _
                               Optional ByVal ReadSchema As Boolean = False, Optional ByVal SelectText As String = "")
        DataAdapterFree(Table)
        Dim SqlDA As SqlDataAdapter = Nothing
        Dim OleDA As OleDbDataAdapter = Nothing
        cAdoNet.DataAdapterInit(Table, Updatable, SqlDA, OleDA, SelectText)
        AdapterField("daSQL", Table).SetValue(Me, SqlDA)
        AdapterField("daOle", Table).SetValue(Me, OleDA)
    End Sub

    ''' <summary>Reads the table from the database; Append keeps the rows already loaded.</summary>
    Public Function DataAdapterFill(ByVal Table As DataTable, Optional ByVal Append As Boolean = False, _
                                    Optional ByVal StartRecord As Integer = 0) As Integer
        If SqlAdapter(Table) Is Nothing AndAlso OleAdapter(Table) Is Nothing Then DataAdapterInit(Table)
        If Not Append Then Table.Clear()
        Return cAdoNet.DataAdapterFill(Table, Tables, SqlAdapter(Table), OleAdapter(Table))
    End Function

    ''' <summary>Writes the table's added, changed and deleted rows; returns the rows written.</summary>
    Public Function DataAdapterUpdate(ByVal Table As DataTable) As Integer
        Return cAdoNet.DataAdapterUpdate(Table, SqlAdapter(Table), OleAdapter(Table))
    End Function

    Public Sub SetSelectCommandText(ByVal Table As DataTable, ByVal SelectText As String)
        If cAdoNet.IsSqlServer Then SqlAdapter(Table).SelectCommand.CommandText = SelectText Else OleAdapter(Table).SelectCommand.CommandText = SelectText
    End Sub

    Public Sub DataAdapterFree(ByVal Table As DataTable)
        For Each Prefix As String In {"daSQL", "daOle"}
            Dim Field As FieldInfo = AdapterField(Prefix, Table)
            Dim Adapter As IDisposable = CType(Field.GetValue(Me), IDisposable)
            If Adapter IsNot Nothing Then Adapter.Dispose()
            Field.SetValue(Me, Nothing)
        Next
    End Sub

    Public Sub DataAdapterFreeAll()
        If Tables Is Nothing Then Exit Sub
        For Each Table As DataTable In Tables.Tables
            If AdapterField("daSQL", Table) IsNot Nothing Then DataAdapterFree(Table)
        Next
    End Sub

    ''' <summary>
    ''' Loads OEMInfo with one row: the values of OEM.xml beside the program, where it is there
    ''' (one element per column under its root), else empty ones.
    ''' </summary>
    Public Sub ReadOEMxml()
        Dim OEMInfo As DataTable = Tables.OEMInfo
        OEMInfo.Clear()
        Dim Row As DataRow = OEMInfo.NewRow
        Dim OEMFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OEM.xml")
        If IO.File.Exists(OEMFile) Then
            For Each Item As XElement In XElement.Load(OEMFile).Elements
                If OEMInfo.Columns.Contains(Item.Name.LocalName) Then Row(Item.Name.LocalName) = Item.Value
            Next
        End If
        OEMInfo.Rows.Add(Row)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DataAdapterFreeAll()
        If Tables IsNot Nothing Then Tables.Dispose()
        Tables = Nothing
    End Sub

End Class
