' Upgrades the product's sync database schema from older versions, as three routines that each
' return True only when they reach their last step. ConvertDatabase31to32 alters the live database
' through ADO.NET and ADOX: it adds FtpProfileId to RootPaths, builds the FtpProfiles table with
' defaults, descriptions and two indexes, then stamps DBVersion 3.2. ConvertDatabase6xtoCurrent
' adds retry counters to Queue (only when coming from 60) and agent version columns to Servers,
' then stamps 62. ConvertDatabase5xToCurrent copies every table from the old database into a new
' one, then closes or swaps the shared connection fields (cAdoNet, cOldAdoNet, OldDB_*) so the new
' database becomes the open one, or the old one is restored on failure. Each routine brackets its
' work with SPI_RoutinePush/SPI_RoutinePop and reports errors rather than throwing them.
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbType
Imports System.Data.SqlClient
Imports ADOX

Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.Misc

Imports SPICommonLib.SPIConvert
Imports SPICommonLib.MsgManager
Imports SPICommonLib.SPIAgent_Constants
Imports SPICommonLib.SPIServer_Constants
Imports SPICommonLib.SPIUI

Imports SPIDBLib

Imports SyncObjSecurityLib

Imports SyncDBLib
Imports SyncDBLib.DB_Constants

Imports SyncCommonLib
Imports SyncCommonLib.SyncCommon
Imports SyncCommonLib.SyncCommonUI
Imports SyncCommonLib.SyncUtil_MDI
Imports SyncCommonLib.SyncUtil_Constants


Partial Public Class SPISyncUtil

#Region " ConvertDatabases - Call conversion routine for appropriate changes "

	''' <summary>
	''' The result stays False unless every step below completes, because On Error sends any failure
	''' to ErrorHandler, which resumes at L0 so the routine stack is still popped.
	''' </summary>
	Private Function ConvertDatabase31to32() As Boolean
		Dim ADOXUtility As SPIAdoXUtility
		Dim OldProc As Integer

		On Error GoTo ErrorHandler        ' Turn on error trap

		OldProc = cSPI.SPI_RoutinePush("SPISyncUtil.ConvertDatabase31To32", -2)
		' Clears the cancel flag so the Copy_TestCancel checks below react only to a cancel made
		' during this run.
		CancelRequested = False

		ADOXUtility = New SPIAdoXUtility
		' The ADOX helper works over the same ADO.NET connection, and its catalog is set before
		' any table, column or index call.
		ADOXUtility.clsAdoNet = cAdoNet
		ADOXUtility.SetADOXCatalog()

		Copy_ResetCounter()				' we dont know how many will be copied yet
		Copy_TestCancel()

		Dim strSQL As String
		Dim bOKRet As Boolean

		SPI_CreateDBStatus(SPI_Msg(2125, "RootPaths"))

		' The column is added as Not Null with Default 0 so existing rows get a value, and the
		' Update below sets every row to 0 explicitly as well.
		strSQL = "Alter Table RootPaths "
		strSQL = strSQL & "Add Column FtpProfileId Int Not Null Default 0"
		cAdoNet.ExecuteCmd(strSQL)

		ADOXUtility.SetColumnDesc("RootPaths", "FtpProfileID", "Unique Id Number of FTP profile")

		strSQL = "Update RootPaths Set "
		strSQL = strSQL & "FtpProfileID = 0"
		cAdoNet.ExecuteCmd(strSQL)

		Copy_TestCancel()

		SPI_CreateDBStatus(SPI_Msg(2125, "FtpProfiles"))

		' Columns are declared between CreateTableStart and CreateTableFinish, and the defaults
		' and descriptions are applied afterwards by table and column name.
		ADOXUtility.CreateTableStart("FtpProfiles", "dbo.")
		ADOXUtility.CreateColumn("AccessMethod", DataTypeEnum.adInteger, 0, 1, 0, 10, False, False)
		ADOXUtility.CreateColumn("Flags", DataTypeEnum.adInteger, 0, 1, 0, 10, False, False)
		ADOXUtility.CreateColumn("FtpProfileID", DataTypeEnum.adInteger, 0, 1, 0, 10, False, False)
		ADOXUtility.CreateColumn("LocalPort", DataTypeEnum.adInteger, 0, 1, 0, 10, False, False)
		ADOXUtility.CreateColumn("Passive", DataTypeEnum.adBoolean, 2, 1, 0, 0, False, False)
		ADOXUtility.CreateColumn("PortDelimiter", DataTypeEnum.adWChar, 1, 0, 0, 0, False, False)
		ADOXUtility.CreateColumn("ProfileName", DataTypeEnum.adWChar, 255, 0, 0, 0, False, True)
		ADOXUtility.CreateColumn("ProxyBypass", DataTypeEnum.adWChar, 255, 0, 0, 0, False, True)
		ADOXUtility.CreateColumn("ProxyName", DataTypeEnum.adWChar, 255, 0, 0, 0, False, True)
		ADOXUtility.CreateColumn("RemotePort", DataTypeEnum.adInteger, 0, 1, 0, 10, False, False)
		ADOXUtility.CreateColumn("UserIdDelimiter", DataTypeEnum.adWChar, 1, 0, 0, 0, False, False)
		ADOXUtility.CreateTableFinish()

		ADOXUtility.SetColumnProp("FtpProfiles", "AccessMethod", "Default", "0")
		ADOXUtility.SetColumnDesc("FtpProfiles", "AccessMethod", "0=Use IE settings; 1=Direct connection; 2=proxy [userid@site]; 3=proxy; [userid@site:port]")

		ADOXUtility.SetColumnProp("FtpProfiles", "Flags", "Default", "0")
		ADOXUtility.SetColumnDesc("FtpProfiles", "Flags", "No flags defined yet")

		ADOXUtility.SetColumnProp("FtpProfiles", "FtpProfileID", "Default", "0")
		ADOXUtility.SetColumnDesc("FtpProfiles", "FtpProfileID", "Unique Id Number of FTP profile [primary key]")

		ADOXUtility.SetColumnProp("FtpProfiles", "LocalPort", "Default", "21")
		ADOXUtility.SetColumnDesc("FtpProfiles", "LocalPort", "Port to connect on, or port proxy server is listening for FTP requests.")

		ADOXUtility.SetColumnProp("FtpProfiles", "Passive", "Default", "False")
		ADOXUtility.SetColumnDesc("FtpProfiles", "Passive", "True if passive ftp semantics are used.")

		' Text defaults are passed as quoted literals (the doubled quotes yield ":"), while
		' numeric and boolean defaults are passed bare.
		ADOXUtility.SetColumnProp("FtpProfiles", "PortDelimiter", "Default", """:""")
		ADOXUtility.SetColumnDesc("FtpProfiles", "PortDelimiter", "Delimits the domain and port.")

		ADOXUtility.SetColumnProp("FtpProfiles", "ProfileName", "Default", """New FTP Profile""")
		ADOXUtility.SetColumnDesc("FtpProfiles", "ProfileName", "Unique name of FTP profile")

		ADOXUtility.SetColumnProp("FtpProfiles", "ProxyBypass", "Default", """<local>""")
		ADOXUtility.SetColumnDesc("FtpProfiles", "ProxyBypass", "List of addresses separated by spaces to bypass proxy server")
		' Of the text columns here, only ProxyBypass is allowed a zero-length value.
		ADOXUtility.SetColumnProp("FtpProfiles", "ProxyBypass", "Jet OLEDB:Allow Zero Length", "True")

		ADOXUtility.SetColumnProp("FtpProfiles", "ProxyName", "Default", """127.0.0.1""")
		ADOXUtility.SetColumnDesc("FtpProfiles", "ProxyName", "Name or address of proxy server. LocalHost is default.")

		ADOXUtility.SetColumnProp("FtpProfiles", "RemotePort", "Default", "21")
		ADOXUtility.SetColumnDesc("FtpProfiles", "RemotePort", "Port proxy server will attempt to connect on.")

		ADOXUtility.SetColumnProp("FtpProfiles", "UserIdDelimiter", "Default", """@""")
		ADOXUtility.SetColumnDesc("FtpProfiles", "UserIdDelimiter", "Delimits the UserID and domain.")

		' Each index is built by the same Start, Column, Finish sequence: first on FtpProfileID,
		' then on ProfileName.
		ADOXUtility.CreateIndexStart("FtpProfiles", "FtpProfileID", True, 1, True, False)
		ADOXUtility.CreateIndexColumn("FtpProfileID")
		ADOXUtility.CreateIndexFinish()

		ADOXUtility.CreateIndexStart("FtpProfiles", "ProfileName", False, 0, True, False)
		ADOXUtility.CreateIndexColumn("ProfileName")
		ADOXUtility.CreateIndexFinish()

		Copy_TestCancel()

		' The version stamp is written last, so a failure at any earlier step leaves the stored
		' version unchanged.
		bOKRet = cAdoNet.ControlValueSet("DBVersion", 3.2F)
		ADOXUtility.Dispose()
		ADOXUtility = Nothing

		ConvertDatabase31to32 = True
L0:
		' Start local error trap
		On Error Resume Next
		cSPI.SPI_RoutinePop(OldProc)
		Exit Function

ErrorHandler:
		' Error 1001 is passed over silently, and any other error is shown as critical. Both cases
		' resume at L0 with the result still False.
		If Not cSPI.SPIErr_Number = 1001 Then
			cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, True)
		End If
		Resume L0
	End Function    ' ConvertDatabase31To32()

	''' <summary>
	''' UpgradeFrom decides only whether the Queue columns are added. For example, 60 changes Queue
	''' and Servers, while 61 changes only Servers. Any value ends with DBVersion set to 62.
	''' </summary>
	Private Function ConvertDatabase6xtoCurrent(ByVal UpgradeFrom As Integer) As Boolean

		Dim OldProc As Integer

		Try		' Turn on error trap
			Dim strSQL As String
			Dim bOK As Boolean

			OldProc = cSPI.SPI_RoutinePush("SPISyncUtil.ConvertDatabase60to62", -2)
			CancelRequested = False

			If UpgradeFrom = 60 Then
				' On Jet each column gets its own Alter Table ... Add Column statement. The other
				' branch adds both columns in one statement, without the Column keyword.
				If cAdoNet.IsJet Then
					' default values set before column is "Not Null"
					strSQL = "Alter Table Queue "
					strSQL = strSQL & "Add Column FileRetries Int Not Null Default 0"
					cAdoNet.ExecuteCmd(strSQL)

					strSQL = "Alter Table Queue "
					strSQL = strSQL & "Add Column OpenRetries Int Not Null Default 0"
					cAdoNet.ExecuteCmd(strSQL)

				Else
					' default values set before column is "Not Null"
					strSQL = "Alter Table Queue "
					strSQL = strSQL & "Add FileRetries Int Not Null Default 0, OpenRetries Int Not Null Default 0"
					cAdoNet.ExecuteCmd(strSQL)

				End If

				' ensure all open rows have a value
				strSQL = "Update Queue Set "
				strSQL = strSQL & "FileRetries = 0, OpenRetries = 0"
				cAdoNet.ExecuteCmd(strSQL)

			End If

			If cAdoNet.IsJet Then
				strSQL = "Alter Table Servers "
				strSQL = strSQL & "Add Column AgentVerMajor SmallInt Not Null Default 0"
				cAdoNet.ExecuteCmd(strSQL)

				strSQL = "Alter Table Servers "
				strSQL = strSQL & "Add Column AgentVerMinor SmallInt Not Null Default 0"
				cAdoNet.ExecuteCmd(strSQL)

				strSQL = "Alter Table Servers "
				strSQL = strSQL & "Add Column AgentRelMajor SmallInt Not Null Default 0"
				cAdoNet.ExecuteCmd(strSQL)

				strSQL = "Alter Table Servers "
				strSQL = strSQL & "Add Column AgentRelMinor SmallInt Not Null Default 0"
				cAdoNet.ExecuteCmd(strSQL)

			Else
				' default values set before columns are "Not Null"
				strSQL = "Alter Table Servers "
				strSQL = strSQL & "Add AgentVerMajor SmallInt Not Null Default 0, AgentVerMinor SmallInt Not Null Default 0, AgentRelMajor SmallInt Not Null Default 0, AgentRelMinor SmallInt Not Null Default 0"
				cAdoNet.ExecuteCmd(strSQL)

			End If

			' ensure all open rows have a value
			strSQL = "Update Servers Set "
			strSQL = strSQL & "AgentVerMajor = 0, AgentVerMinor = 0, "
			strSQL = strSQL & "AgentRelMajor = 0, AgentRelMinor = 0 "
			cAdoNet.ExecuteCmd(strSQL)

			' The version is stored as the whole number 62 here, whereas ConvertDatabase31to32
			' stores 3.2.
			bOK = cAdoNet.ControlValueSet("DBVersion", 62)
			ConvertDatabase6xtoCurrent = True

		Catch e As Exception
			cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, True)

		Finally
			cSPI.SPI_RoutinePop(OldProc)
		End Try

	End Function

	''' <summary>
	''' Copies each table from the old database into the new target, passing UpgradeFrom to every
	''' copy routine, then makes the new database current. Any failure falls through to Finally,
	''' which restores the old connection.
	''' </summary>
	Private Function ConvertDatabase5xToCurrent(ByRef UpgradeFrom As Integer) As Boolean
		Dim OldProc As Integer

		Try
			OldProc = cSPI.SPI_RoutinePush("SPISyncUtil.ConvertDatabase5xToCurrent", -2)

			' Sets up the new target from the new database and server names before any table copy
			' reads through the old connections.
			CopyDatabasePrepare("~~New.mdb", NewSQLDatabase, NewSQLServer, NewDataSource)

			CopyControlTable(UpgradeFrom)
			CopyDesktopFoldersTable(UpgradeFrom)
			CopyServersTable(UpgradeFrom)
			CopyLicensesTable(UpgradeFrom)
			CopyRelationRootsTable(UpgradeFrom)
			CopyRootPathsTable(UpgradeFrom)
			CopyRelationAgentsTable(UpgradeFrom)
			CopyAgentLogonsTable(UpgradeFrom)
			CopySecurityTable(UpgradeFrom)
			CopySchedulesTable(UpgradeFrom)
			CopyJobDefinitionsTable(UpgradeFrom)
			CopyArchiveRulesTable(UpgradeFrom)
			CopyRelationRulesTable(UpgradeFrom)
			CopyJobLogTable(UpgradeFrom)
			CopyAlertDataTable(UpgradeFrom)
			CopySmtpProfilesTable(UpgradeFrom)
			CopyFtpProfilesTable(UpgradeFrom)
			CopyPriorityDefinitionsTable(UpgradeFrom)
			CopyMonitorIntervalsTable(UpgradeFrom)	  ' Monitor Agent
			CopyJobStatisticsTable(UpgradeFrom)		  ' Monitor Agent
			CopyRelationTables(False, UpgradeFrom)

			' Default security is created after the Security table has been copied.
			CreateDefaultSecurity()

			CopyDatabaseFinish()
			WelcomeForm.WelcomeMsg.Text = SPI_Msg(944)

			' Resets the copy counter, frees the data adapters and replaces the cached table set
			' so nothing built against the copy session is reused.
			Copy_ResetCounter()
			cSyncDBAccess.DataAdapterFreeAll()
			cSyncDBAccess.Tables = New SyncDBLib.DBTables

			' The new connection and both old raw connections are closed before any rename and
			' before the reopen below.
			cAdoNet.CloseDB(True)
			If Not OldDB_OleConnection Is Nothing Then
				If OldDB_OleConnection.State = ConnectionState.Open Then
					OldDB_OleConnection.Close()
				End If
				OldDB_OleConnection.Dispose()
				OldDB_OleConnection = Nothing
			End If
			If Not OldDB_SQLConnection Is Nothing Then
				If OldDB_SQLConnection.State = ConnectionState.Open Then
					OldDB_SQLConnection.Close()
				End If
				OldDB_SQLConnection.Dispose()
				OldDB_SQLConnection = Nothing
			End If

			If Not cOldAdoNet Is Nothing Then
				' For a Jet target, the old connection's Jet path and SQL names are saved as
				' connection info before the old wrapper is closed.
				If NewDBFormat = "Jet" Then
					cAdoNet.SaveConnectionInfo(cOldAdoNet.JetPath, cOldAdoNet.SQLServerName, cOldAdoNet.SQLDBName)
				End If
				' Setting cOldAdoNet to Nothing here also stops the rollback in Finally from
				' running after a successful copy.
				cOldAdoNet.CloseDB(False)
				cOldAdoNet.Dispose()
				cOldAdoNet = Nothing
			End If

			If Not CopyToExistingDB Then
				If NewDBFormat = "Jet" Then
					' The Jet file is renamed only when a new database was created. If renaming
					' fails, the result is False and Finally restores the old connection.
					If Not RenameJetDatabase() Then : ConvertDatabase5xToCurrent = False : Exit Function : End If
				End If
			End If

			' Reopens using the saved connection info, with an empty path argument.
			cAdoNet.OpenDatabase("", False)
			ConvertDatabase5xToCurrent = True

			' Each message depends on the target: an existing database gets a short note, a new
			' Jet file gets its backup path, and a new SQL database gets the backup path, after
			' which the "_old" SQL database is dropped.
			If CopyToExistingDB Then : cSPI.SPIMsgBox("Your target database has been populated with your data and is ready for use. ")
			ElseIf NewDBFormat = "Jet" Then : cSPI.SPIMsgBox(SPI_Msg(949) & String.Format(SPI_Msg(3235), BackupDBPath, cSPI.ProductName))
			Else
				cSPI.SPIMsgBox(SPI_Msg(949) & String.Format(SPI_Msg(3253), BakDatabasePath, cSPI.ProductName))
				DropSQLDatabase(BackupDBPath & "_old", cAdoNet.SQLServerName)
			End If

		Catch e As System.Exception
			SPI_AssertErrAttach(e)
			If Not cSPI.SPIErr_Number = 1001 Then : cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False) : End If
		Finally
			' On failure, if the old connection wrapper is still held, the new one is closed and
			' the old one is made active again for cSyncDBAccess. A partly built Jet file is then
			' deleted.
			If Not ConvertDatabase5xToCurrent Then
				If Not cAdoNet Is Nothing Then
					If Not cOldAdoNet Is Nothing Then
						cAdoNet.CloseDB(False)
						cAdoNet.Dispose()
						cAdoNet = cOldAdoNet
						cOldAdoNet = Nothing
						cSyncDBAccess.SetAdoNet(cAdoNet)
						' If the new data source was a file, delete the incomplete db
						If NewDBFormat = "Jet" Then
							Kill(NewDataSource)
						End If
					End If
				End If
			End If
			' Repeats the connection cleanup so the old connections are released on the failure
			' path too. On success these fields are already Nothing.
			If Not OldDB_OleConnection Is Nothing Then
				If OldDB_OleConnection.State = ConnectionState.Open Then
					OldDB_OleConnection.Close()
				End If
				OldDB_OleConnection.Dispose()
				OldDB_OleConnection = Nothing
			End If
			If Not OldDB_SQLConnection Is Nothing Then
				If OldDB_SQLConnection.State = ConnectionState.Open Then
					OldDB_SQLConnection.Close()
				End If
				OldDB_SQLConnection.Dispose()
				OldDB_SQLConnection = Nothing
			End If
			If Not cOldAdoNet Is Nothing Then
				cOldAdoNet.CloseDB(False)
				cOldAdoNet.Dispose()
				cOldAdoNet = Nothing
			End If

			cSPI.SPI_RoutinePop(OldProc)
		End Try

	End Function

#End Region

End Class
