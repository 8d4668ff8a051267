Imports System.Data
Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports Xunit

' The database layer against the SQL Server stand-in (127.0.0.1, port SPI_SQL_PORT, default 14333).
<Collection("ConfigDB")>
Public Class DBLayerTests
	Private Shared ReadOnly cSPI As New SPICommon("EvriNor", SPICommon.ProductIds.cNone, "1.0", "1.0", False, SPICommon.AgentPgmIDs.cNone)
	' The tables the desktop saves, in the order of its save (FSPIDesktop.SaveDBTables), then the
	' ones its pages write on their own.
	Private Shared ReadOnly DesktopTables() As String = {"SPI_Control", "DesktopFolders", "Security", "Schedules", "JobDefinitions",
		"RelationAgents", "MonitorIntervals", "RelationRoots", "RootPaths", "RelationRules", "RelationRulePaths",
		"AlertData", "ArchiveRules", "AgentLogons"}

	Private Shared Function OpenDB(ByVal Name As String) As SPIAdoNet
		Dim Port As String = If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333")
		Dim AdoNet As New SPIAdoNet(cSPI)
		AdoNet.SaveConnectionInfo("", "127.0.0.1," & Port, Name)
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		Return AdoNet
	End Function

	' A new database, initialised by SPISyncUtil.ValidateDB; the desktop's tables are emptied of its first rows.
	Private Shared Function NewDB() As String
		Dim Name As String = SyncUtilTests.NewConfigDB("dblayer")
		Dim AdoNet As SPIAdoNet = OpenDB(Name)
		For Each Table As String In DesktopTables
			AdoNet.ExecuteCmd("DELETE FROM " & Table)
		Next
		AdoNet.Dispose()
		Return Name
	End Function

	' A value of the column's type that differs with Seed; text fills the column, up to 300 characters.
	Private Shared Function Sample(ByVal Col As DataColumn, ByVal Seed As Integer) As Object
		Select Case Type.GetTypeCode(Col.DataType)
			Case TypeCode.String : Return (Seed & Col.ColumnName & New String("x"c, 400)).Substring(0, Math.Min(Col.MaxLength, 300))
			Case TypeCode.Boolean : Return Seed Mod 2 = 1
			Case TypeCode.Double : Return Seed + 0.5
			Case TypeCode.Decimal : Return Seed + 0.25D
			Case TypeCode.DateTime : Return New Date(2024, 1, Seed, 3, 4, 5)
			Case Else : Return Convert.ChangeType(Seed, Col.DataType)
		End Select
	End Function

	Private Shared Function FindRow(ByVal Table As DataTable, ByVal Seed As Integer) As DataRow
		Return Table.Rows.Find(Table.PrimaryKey.Select(Function(c) Sample(c, Seed)).ToArray)
	End Function

	' Opens the database anew and fills the desktop's tables through SyncDBAccess.
	Private Shared Function Reopen(ByVal DBName As String, ByRef AdoNet As SPIAdoNet) As SyncDBAccess
		AdoNet = OpenDB(DBName)
		Dim Access As New SyncDBAccess(cSPI, AdoNet)
		For Each Name As String In DesktopTables
			Access.DataAdapterInit(Access.Tables.Tables(Name))
			Access.DataAdapterFill(Access.Tables.Tables(Name), False, 0)
		Next
		Return Access
	End Function

	Private Shared Sub SaveAll(ByVal AdoNet As SPIAdoNet, ByVal Access As SyncDBAccess)
		AdoNet.BeginTransaction()
		For Each Name As String In DesktopTables
			Access.DataAdapterUpdate(Access.Tables.Tables(Name))
		Next
		AdoNet.CommitTransaction(False)
		AdoNet.CloseDB(False)
	End Sub

	<Fact>
	Public Sub DesktopTables_WrittenReadBackUpdatedAndDeleted()
		Dim DBName As String = NewDB()
		Dim AdoNet As SPIAdoNet = OpenDB(DBName)
		Dim Access As New SyncDBAccess(cSPI, AdoNet)
		For Each Name As String In DesktopTables
			Dim Table As DataTable = Access.Tables.Tables(Name)
			Access.DataAdapterInit(Table)
			For Seed As Integer = 1 To 2
				Dim Row As DataRow = Table.NewRow
				For Each Col As DataColumn In Table.Columns
					Row(Col) = Sample(Col, Seed)
				Next
				Table.Rows.Add(Row)
			Next
		Next
		SaveAll(AdoNet, Access)

		Access = Reopen(DBName, AdoNet)
		For Each Name As String In DesktopTables
			Dim Table As DataTable = Access.Tables.Tables(Name)
			Assert.Equal(2, Table.Rows.Count)
			For Seed As Integer = 1 To 2
				For Each Col As DataColumn In Table.Columns
					Assert.Equal(Sample(Col, Seed), FindRow(Table, Seed)(Col))
				Next
			Next
			' The first row gets a new value in its first column outside the key; the second goes.
			Dim Changed As DataColumn = Table.Columns.Cast(Of DataColumn).First(Function(c) Array.IndexOf(Table.PrimaryKey, c) < 0)
			FindRow(Table, 1)(Changed) = Sample(Changed, 3)
			FindRow(Table, 2).Delete()
		Next
		SaveAll(AdoNet, Access)

		Access = Reopen(DBName, AdoNet)
		For Each Name As String In DesktopTables
			Dim Table As DataTable = Access.Tables.Tables(Name)
			Dim Changed As DataColumn = Table.Columns.Cast(Of DataColumn).First(Function(c) Array.IndexOf(Table.PrimaryKey, c) < 0)
			Assert.Equal(1, Table.Rows.Count)
			Assert.Equal(Sample(Changed, 3), FindRow(Table, 1)(Changed))
		Next
		AdoNet.Dispose()
	End Sub

	<Fact>
	Public Sub ControlValues_KeptByTypeAndCounted()
		Dim DBName As String = NewDB()
		Dim AdoNet As SPIAdoNet = OpenDB(DBName)
		Assert.Equal(30, AdoNet.ControlValueGet("PurgeLogInterval", 30))
		Assert.True(AdoNet.ControlValueSet("DBVersion", 62))
		Assert.True(AdoNet.ControlValueSet("DBVersion", 63))
		Assert.True(AdoNet.ControlValueSet("LockFolder", "\\host\locks", "", ""))
		Assert.Equal(1, AdoNet.ControlNumIncrement("RelationId", 1, False, 0, 0))
		Assert.Equal(2, AdoNet.ControlNumIncrement("RelationId"))
		AdoNet.Dispose()

		AdoNet = OpenDB(DBName)
		Assert.Equal(63, AdoNet.ControlValueGet("DBVersion", 0))
		' A version stored as an integer has no floating-point value, so the default comes back.
		Assert.Equal(1.0, AdoNet.ControlValueGet("DBVersion", 1.0))
		Assert.Equal("\\host\locks", AdoNet.LockPath)
		Assert.Equal(3, AdoNet.ControlNumIncrement("RelationId"))
		AdoNet.Dispose()
	End Sub

	<Fact>
	Public Sub Saves_RolledBackUnchangedOrLostRowsAreNotWritten()
		Dim DBName As String = NewDB()
		Dim AdoNet As SPIAdoNet = OpenDB(DBName)
		Dim Access As New SyncDBAccess(cSPI, AdoNet)
		Dim Alerts As DBTables.AlertDataDataTable = Access.Tables.AlertData
		Access.DataAdapterInit(Alerts)

		' Committing a nested level writes nothing; rolling back the outer level drops the row.
		AdoNet.BeginTransaction()
		AdoNet.BeginTransaction()
		AddAlert(Alerts, "ops")
		Assert.Equal(1, Access.DataAdapterUpdate(Alerts))
		AdoNet.CommitTransaction(False)
		AdoNet.RollbackTransaction(True)
		Access.DataAdapterFill(Alerts, False, 0)
		Assert.Equal(0, Alerts.Count)

		AddAlert(Alerts, "ops")
		Assert.Equal(1, Access.DataAdapterUpdate(Alerts))
		' A new stamp alone is no change: nothing is written.
		Alerts(0).LastAlterDate = Date.UtcNow
		SPIAdoNet.VerifyRowChanged(cSPI, Alerts, Alerts(0))
		Assert.Equal(0, Access.DataAdapterUpdate(Alerts))

		' Another program deleted the row: writing the stale row is refused.
		Dim Other As SPIAdoNet = OpenDB(DBName)
		Assert.Equal(1, Other.ExecuteCmd("DELETE FROM AlertData WHERE AlertName = @AlertName", CommandType.Text, 600, New Object() {"ops"}, New String() {"@AlertName"}))
		Other.Dispose()
		Alerts(0).AlertAddress = "ops@example.org"
		SPIAdoNet.VerifyRowChanged(cSPI, Alerts, Alerts(0))
		Assert.Throws(Of DBConcurrencyException)(Function() Access.DataAdapterUpdate(Alerts))
		AdoNet.Dispose()
	End Sub

	Private Shared Sub AddAlert(ByVal Alerts As DBTables.AlertDataDataTable, ByVal Name As String)
		Dim Row As DBTables.AlertDataRow = Alerts.NewAlertDataRow
		Row.AlertName = Name
		Row.AlertAddress = Name & "@example.com"
		Row.AlertProfile = "default"
		Row.Flags = 0
		Row.LastAlterDate = New Date(2024, 1, 1)
		Row.LastAlterUser = "tester"
		Alerts.AddAlertDataRow(Row)
	End Sub

End Class
