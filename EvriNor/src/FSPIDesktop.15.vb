' Loads the desktop's configuration tables from the open database into the shared typed DataSet
' held by cSyncDBAccess. LoadDBTables opens the database and reads its GUID. When the GUID differs
' from the one seen on the previous call, it rebuilds one data adapter per table from the form's
' FdaSQL template adapters and binds them to the open connection; these are SqlClient adapters
' when cAdoNet.IsSqlServer, OleDb adapters otherwise. It then fills the tables with constraint
' checking off, deletes rule-path rows that have no matching root path, writes those deletions
' back, restores constraint checking and closes the database. A failure is reported through
' AssertDebugNotify along with a few row errors from each table, and the routine id pushed on
' entry is popped on the way out.
#Region "Imports"

Imports SyncObjSecurityLib
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.DBTables
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncDBLib.SyncDBAccess
Imports SPICommonLib.SPICommon
Imports SPIDBLib.SPIAdoNet
Imports SPIDBLib.SPIDBSeek
Imports SPILicenseLib.SPILicense
Imports SyncLicenseLib.SyncLicense
Imports SyncOptionsLib.SyncOptions
Imports System.ServiceProcess
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports ObteLix.SPIForms

#End Region

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

    'Description: Load DB table schema information into memory through adapters
    Private Sub LoadDBTables()
        ' The id returned by SPI_RoutinePush is kept so the SPI_RoutinePop at the end of the
        ' method closes the same entry. The pop sits after the Try block, so it runs both when
        ' loading completes and when the Catch has handled an exception.
        Dim iRoutineID As Integer = cSPI.SPI_RoutinePush("FSPIDesktop.LoadDBTables", -2)

        ' Everything from opening the database to closing it is in one Try. A failure at any step
        ' (the open, adapter setup, any fill, the cleanup write-back or re-enabling constraints)
        ' skips the remaining steps and goes to the Catch, which closes the database itself.
        Try

            ' The database must be open before the GUID is read and before any adapter command is
            ' bound. The connection objects assigned further down are taken from cAdoNet only
            ' after this call.
            cAdoNet.OpenDatabase("", False, True)

            Dim cDBGuid As String = ""

            ' The GUID identifies the database that is currently open. Comparing it with
            ' m_LastDBGuid decides whether the adapters in cSyncDBAccess are rebuilt or reused as
            ' they are.
            cDBGuid = cSyncCommon.GetDatabaseGUID(False)

            ' Adapter construction is skipped when the same database is loaded again. A repeat
            ' call against an unchanged database goes straight to the fills and uses the adapters
            ' that are already stored in cSyncDBAccess.
            If cDBGuid <> m_LastDBGuid Then
                m_LastDBGuid = cDBGuid

                ' The branch picks the provider family. In both cases the command definitions come
                ' from the same FdaSQL template adapters on this form, so the SQL is authored once
                ' and only adjusted for OleDb in the Else part.
                If cAdoNet.IsSqlServer Then
                    ' Each table gets a new adapter, and its four commands are the values returned
                    ' by CloneSQLCommand for the matching template command. The templates
                    ' themselves are never assigned to cSyncDBAccess. Connections are bound in a
                    ' separate pass further down, after every command has been created.
                    cSyncDBAccess.daSQLDesktopFolders = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLDesktopFolders.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLDesktopFolders.SelectCommand)
                    cSyncDBAccess.daSQLDesktopFolders.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLDesktopFolders.UpdateCommand)
                    cSyncDBAccess.daSQLDesktopFolders.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLDesktopFolders.InsertCommand)
                    cSyncDBAccess.daSQLDesktopFolders.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLDesktopFolders.DeleteCommand)

                    ' Schedules follows the same pattern. Its Select, Update, Insert and Delete
                    ' slots are filled from FdaSQLSchedules so that a later update can issue all
                    ' three kinds of change.
                    cSyncDBAccess.daSQLSchedules = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLSchedules.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLSchedules.SelectCommand)
                    cSyncDBAccess.daSQLSchedules.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLSchedules.UpdateCommand)
                    cSyncDBAccess.daSQLSchedules.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLSchedules.InsertCommand)
                    cSyncDBAccess.daSQLSchedules.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLSchedules.DeleteCommand)

                    ' On SQL Server the RelationRoots commands are used unchanged. The bracketing
                    ' of the Compression identifier happens only in the OleDb branch.
                    cSyncDBAccess.daSQLRelationRoots = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLRelationRoots.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRoots.SelectCommand)
                    cSyncDBAccess.daSQLRelationRoots.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRoots.UpdateCommand)
                    cSyncDBAccess.daSQLRelationRoots.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRoots.InsertCommand)
                    cSyncDBAccess.daSQLRelationRoots.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRoots.DeleteCommand)

                    ' JobDefinitions, Security and RootPaths are set up identically. RootPaths
                    ' matters to the cleanup loop below, because its rows are looked up for every
                    ' rule path.
                    cSyncDBAccess.daSQLJobDefinitions = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLJobDefinitions.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLJobDefinitions.SelectCommand)
                    cSyncDBAccess.daSQLJobDefinitions.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLJobDefinitions.UpdateCommand)
                    cSyncDBAccess.daSQLJobDefinitions.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLJobDefinitions.InsertCommand)
                    cSyncDBAccess.daSQLJobDefinitions.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLJobDefinitions.DeleteCommand)

                    cSyncDBAccess.daSQLSecurity = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLSecurity.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLSecurity.SelectCommand)
                    cSyncDBAccess.daSQLSecurity.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLSecurity.UpdateCommand)
                    cSyncDBAccess.daSQLSecurity.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLSecurity.InsertCommand)
                    cSyncDBAccess.daSQLSecurity.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLSecurity.DeleteCommand)

                    cSyncDBAccess.daSQLRootPaths = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLRootPaths.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLRootPaths.SelectCommand)
                    cSyncDBAccess.daSQLRootPaths.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLRootPaths.UpdateCommand)
                    cSyncDBAccess.daSQLRootPaths.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLRootPaths.InsertCommand)
                    cSyncDBAccess.daSQLRootPaths.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLRootPaths.DeleteCommand)

                    ' RelationAgents and MonitorIntervals adapters are prepared here and are
                    ' filled later in the same order as they are built.
                    cSyncDBAccess.daSQLRelationAgents = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLRelationAgents.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationAgents.SelectCommand)
                    cSyncDBAccess.daSQLRelationAgents.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationAgents.UpdateCommand)
                    cSyncDBAccess.daSQLRelationAgents.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationAgents.InsertCommand)
                    cSyncDBAccess.daSQLRelationAgents.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationAgents.DeleteCommand)

                    cSyncDBAccess.daSQLMonitorIntervals = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLMonitorIntervals.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLMonitorIntervals.SelectCommand)
                    cSyncDBAccess.daSQLMonitorIntervals.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLMonitorIntervals.UpdateCommand)
                    cSyncDBAccess.daSQLMonitorIntervals.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLMonitorIntervals.InsertCommand)
                    cSyncDBAccess.daSQLMonitorIntervals.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLMonitorIntervals.DeleteCommand)

                    ' RelationRules and RelationRulePaths form a pair. RelationRulePaths is the
                    ' table the orphan cleanup deletes from, so its Delete command is the one
                    ' exercised when the cleanup writes back.
                    cSyncDBAccess.daSQLRelationRules = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLRelationRules.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRules.SelectCommand)
                    cSyncDBAccess.daSQLRelationRules.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRules.UpdateCommand)
                    cSyncDBAccess.daSQLRelationRules.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRules.InsertCommand)
                    cSyncDBAccess.daSQLRelationRules.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRules.DeleteCommand)

                    cSyncDBAccess.daSQLRelationRulePaths = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLRelationRulePaths.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRulePaths.SelectCommand)
                    cSyncDBAccess.daSQLRelationRulePaths.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRulePaths.UpdateCommand)
                    cSyncDBAccess.daSQLRelationRulePaths.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRulePaths.InsertCommand)
                    cSyncDBAccess.daSQLRelationRulePaths.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLRelationRulePaths.DeleteCommand)

                    ' PriorityDefinitions, AgentLogons, AlertData and ArchiveRules follow the same
                    ' four-command pattern.
                    cSyncDBAccess.daSQLPriorityDefinitions = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLPriorityDefinitions.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLPriorityDefinitions.SelectCommand)
                    cSyncDBAccess.daSQLPriorityDefinitions.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLPriorityDefinitions.UpdateCommand)
                    cSyncDBAccess.daSQLPriorityDefinitions.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLPriorityDefinitions.InsertCommand)
                    cSyncDBAccess.daSQLPriorityDefinitions.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLPriorityDefinitions.DeleteCommand)

                    cSyncDBAccess.daSQLAgentLogons = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLAgentLogons.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLAgentLogons.SelectCommand)
                    cSyncDBAccess.daSQLAgentLogons.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLAgentLogons.UpdateCommand)
                    cSyncDBAccess.daSQLAgentLogons.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLAgentLogons.InsertCommand)
                    cSyncDBAccess.daSQLAgentLogons.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLAgentLogons.DeleteCommand)

                    cSyncDBAccess.daSQLAlertData = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLAlertData.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLAlertData.SelectCommand)
                    cSyncDBAccess.daSQLAlertData.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLAlertData.UpdateCommand)
                    cSyncDBAccess.daSQLAlertData.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLAlertData.InsertCommand)
                    cSyncDBAccess.daSQLAlertData.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLAlertData.DeleteCommand)

                    cSyncDBAccess.daSQLArchiveRules = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLArchiveRules.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLArchiveRules.SelectCommand)
                    cSyncDBAccess.daSQLArchiveRules.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLArchiveRules.UpdateCommand)
                    cSyncDBAccess.daSQLArchiveRules.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLArchiveRules.InsertCommand)
                    cSyncDBAccess.daSQLArchiveRules.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLArchiveRules.DeleteCommand)

                    ' SPI_Control is the first table filled below, but its adapter is built last.
                    ' The order of construction does not matter, because no command runs until the
                    ' fills start.
                    cSyncDBAccess.daSQLSPI_Control = New SqlClient.SqlDataAdapter
                    cSyncDBAccess.daSQLSPI_Control.SelectCommand = cAdoNet.CloneSQLCommand(FdaSQLSPI_Control.SelectCommand)
                    cSyncDBAccess.daSQLSPI_Control.UpdateCommand = cAdoNet.CloneSQLCommand(FdaSQLSPI_Control.UpdateCommand)
                    cSyncDBAccess.daSQLSPI_Control.InsertCommand = cAdoNet.CloneSQLCommand(FdaSQLSPI_Control.InsertCommand)
                    cSyncDBAccess.daSQLSPI_Control.DeleteCommand = cAdoNet.CloneSQLCommand(FdaSQLSPI_Control.DeleteCommand)

                    ' This second pass binds every command of every adapter to
                    ' cAdoNet.SQLDBConnection, the connection opened at the top. It must come
                    ' after the construction pass, because each Connection assignment reaches
                    ' through a command created there. A new table needs both its construction
                    ' lines and its four binding lines here; otherwise its commands are not tied
                    ' to this connection.
                    cSyncDBAccess.daSQLDesktopFolders.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLDesktopFolders.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLDesktopFolders.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLDesktopFolders.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLSchedules.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSchedules.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSchedules.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSchedules.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLRelationRoots.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRoots.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRoots.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRoots.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLJobDefinitions.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLJobDefinitions.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLJobDefinitions.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLJobDefinitions.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLSecurity.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSecurity.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSecurity.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSecurity.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLRootPaths.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRootPaths.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRootPaths.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRootPaths.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLRelationAgents.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationAgents.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationAgents.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationAgents.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLMonitorIntervals.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLMonitorIntervals.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLMonitorIntervals.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLMonitorIntervals.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLRelationRules.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRules.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRules.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRules.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLRelationRulePaths.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRulePaths.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRulePaths.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLRelationRulePaths.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLPriorityDefinitions.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLPriorityDefinitions.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLPriorityDefinitions.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLPriorityDefinitions.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLAgentLogons.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLAgentLogons.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLAgentLogons.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLAgentLogons.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLAlertData.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLAlertData.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLAlertData.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLAlertData.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLArchiveRules.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLArchiveRules.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLArchiveRules.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLArchiveRules.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                    cSyncDBAccess.daSQLSPI_Control.SelectCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSPI_Control.UpdateCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSPI_Control.InsertCommand.Connection = cAdoNet.SQLDBConnection
                    cSyncDBAccess.daSQLSPI_Control.DeleteCommand.Connection = cAdoNet.SQLDBConnection

                Else
                    ' A default OleDbDataAdapter is used as the container. OleCmdFromSQLCmd is
                    ' handed each of its command slots together with the matching SqlCommand
                    ' template. The CommandText edits and Connection assignments further down rely
                    ' on every slot holding a command once these calls return.
                    cSyncDBAccess.daOleDesktopFolders = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleDesktopFolders.SelectCommand, FdaSQLDesktopFolders.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleDesktopFolders.UpdateCommand, FdaSQLDesktopFolders.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleDesktopFolders.InsertCommand, FdaSQLDesktopFolders.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleDesktopFolders.DeleteCommand, FdaSQLDesktopFolders.DeleteCommand)

                    cSyncDBAccess.daOleSchedules = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSchedules.SelectCommand, FdaSQLSchedules.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSchedules.UpdateCommand, FdaSQLSchedules.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSchedules.InsertCommand, FdaSQLSchedules.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSchedules.DeleteCommand, FdaSQLSchedules.DeleteCommand)

                    cSyncDBAccess.daOleRelationRoots = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRoots.SelectCommand, FdaSQLRelationRoots.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRoots.UpdateCommand, FdaSQLRelationRoots.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRoots.InsertCommand, FdaSQLRelationRoots.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRoots.DeleteCommand, FdaSQLRelationRoots.DeleteCommand)

                    ' For the OleDb provider the Compression identifier is wrapped in brackets.
                    ' The Select text alone decides this for the Select, Update and Insert
                    ' commands: if it already contains "[Compression]", none of the three is
                    ' edited, so already-bracketed text never becomes "[[Compression]]". For
                    ' example, "SELECT RelationId, Compression FROM ..." becomes "SELECT
                    ' RelationId, [Compression] FROM ...".
                    If cSyncDBAccess.daOleRelationRoots.SelectCommand.CommandText.IndexOf("[Compression]") < 0 Then
                        cSyncDBAccess.daOleRelationRoots.SelectCommand.CommandText = Replace(cSyncDBAccess.daOleRelationRoots.SelectCommand.CommandText, "Compression", "[Compression]")

                        cSyncDBAccess.daOleRelationRoots.UpdateCommand.CommandText = Replace(cSyncDBAccess.daOleRelationRoots.UpdateCommand.CommandText, "Compression", "[Compression]")

                        ' The Delete command of RelationRoots is not edited here; its text stays
                        ' as OleCmdFromSQLCmd produced it.
                        cSyncDBAccess.daOleRelationRoots.InsertCommand.CommandText = Replace(cSyncDBAccess.daOleRelationRoots.InsertCommand.CommandText, "Compression", "[Compression]")
                    End If

                    cSyncDBAccess.daOleJobDefinitions = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleJobDefinitions.SelectCommand, FdaSQLJobDefinitions.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleJobDefinitions.UpdateCommand, FdaSQLJobDefinitions.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleJobDefinitions.InsertCommand, FdaSQLJobDefinitions.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleJobDefinitions.DeleteCommand, FdaSQLJobDefinitions.DeleteCommand)

                    cSyncDBAccess.daOleSecurity = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSecurity.SelectCommand, FdaSQLSecurity.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSecurity.UpdateCommand, FdaSQLSecurity.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSecurity.InsertCommand, FdaSQLSecurity.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSecurity.DeleteCommand, FdaSQLSecurity.DeleteCommand)

                    cSyncDBAccess.daOleRootPaths = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRootPaths.SelectCommand, FdaSQLRootPaths.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRootPaths.UpdateCommand, FdaSQLRootPaths.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRootPaths.InsertCommand, FdaSQLRootPaths.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRootPaths.DeleteCommand, FdaSQLRootPaths.DeleteCommand)

                    cSyncDBAccess.daOleRelationAgents = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationAgents.SelectCommand, FdaSQLRelationAgents.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationAgents.UpdateCommand, FdaSQLRelationAgents.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationAgents.InsertCommand, FdaSQLRelationAgents.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationAgents.DeleteCommand, FdaSQLRelationAgents.DeleteCommand)

                    cSyncDBAccess.daOleMonitorIntervals = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleMonitorIntervals.SelectCommand, FdaSQLMonitorIntervals.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleMonitorIntervals.UpdateCommand, FdaSQLMonitorIntervals.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleMonitorIntervals.InsertCommand, FdaSQLMonitorIntervals.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleMonitorIntervals.DeleteCommand, FdaSQLMonitorIntervals.DeleteCommand)

                    cSyncDBAccess.daOleRelationRules = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRules.SelectCommand, FdaSQLRelationRules.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRules.UpdateCommand, FdaSQLRelationRules.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRules.InsertCommand, FdaSQLRelationRules.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRules.DeleteCommand, FdaSQLRelationRules.DeleteCommand)

                    cSyncDBAccess.daOleRelationRulePaths = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRulePaths.SelectCommand, FdaSQLRelationRulePaths.SelectCommand)
                    ' Action is bracketed right after each command is built, and the search text
                    ' depends on where the name appears. In the Select and Insert column lists the
                    ' name is followed by a comma, so "Action," becomes "[Action],", for example
                    ' "SELECT RelationId, Action, ..." becomes "SELECT RelationId, [Action], ...".
                    ' No guard is needed: bracketed text holds "Action]," rather than "Action,",
                    ' so it does not match again.
                    cSyncDBAccess.daOleRelationRulePaths.SelectCommand.CommandText = Replace(cSyncDBAccess.daOleRelationRulePaths.SelectCommand.CommandText, "Action,", "[Action],")
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRulePaths.UpdateCommand, FdaSQLRelationRulePaths.UpdateCommand)
                    ' In the Update text the name is followed by a space, as in an assignment or
                    ' comparison, so the pattern is "Action " and the result is "[Action] ". An
                    ' occurrence followed by anything other than a comma or a space is matched by
                    ' neither pattern.
                    cSyncDBAccess.daOleRelationRulePaths.UpdateCommand.CommandText = Replace(cSyncDBAccess.daOleRelationRulePaths.UpdateCommand.CommandText, "Action ", "[Action] ")
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRulePaths.InsertCommand, FdaSQLRelationRulePaths.InsertCommand)
                    cSyncDBAccess.daOleRelationRulePaths.InsertCommand.CommandText = Replace(cSyncDBAccess.daOleRelationRulePaths.InsertCommand.CommandText, "Action,", "[Action],")
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleRelationRulePaths.DeleteCommand, FdaSQLRelationRulePaths.DeleteCommand)
                    ' The Delete text gets the same space-based substitution as Update. This text
                    ' is what runs when the orphan cleanup below writes its deletions back on an
                    ' OleDb database.
                    cSyncDBAccess.daOleRelationRulePaths.DeleteCommand.CommandText = _
                        Replace(cSyncDBAccess.daOleRelationRulePaths.DeleteCommand.CommandText, "Action ", "[Action] ")

                    ' The remaining OleDb adapters need no identifier edits and are converted from
                    ' their templates exactly as the SQL Server branch clones them.
                    cSyncDBAccess.daOlePriorityDefinitions = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOlePriorityDefinitions.SelectCommand, FdaSQLPriorityDefinitions.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOlePriorityDefinitions.UpdateCommand, FdaSQLPriorityDefinitions.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOlePriorityDefinitions.InsertCommand, FdaSQLPriorityDefinitions.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOlePriorityDefinitions.DeleteCommand, FdaSQLPriorityDefinitions.DeleteCommand)

                    cSyncDBAccess.daOleAgentLogons = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAgentLogons.SelectCommand, FdaSQLAgentLogons.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAgentLogons.UpdateCommand, FdaSQLAgentLogons.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAgentLogons.InsertCommand, FdaSQLAgentLogons.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAgentLogons.DeleteCommand, FdaSQLAgentLogons.DeleteCommand)

                    cSyncDBAccess.daOleAlertData = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAlertData.SelectCommand, FdaSQLAlertData.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAlertData.UpdateCommand, FdaSQLAlertData.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAlertData.InsertCommand, FdaSQLAlertData.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleAlertData.DeleteCommand, FdaSQLAlertData.DeleteCommand)

                    cSyncDBAccess.daOleArchiveRules = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleArchiveRules.SelectCommand, FdaSQLArchiveRules.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleArchiveRules.UpdateCommand, FdaSQLArchiveRules.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleArchiveRules.InsertCommand, FdaSQLArchiveRules.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleArchiveRules.DeleteCommand, FdaSQLArchiveRules.DeleteCommand)

                    cSyncDBAccess.daOleSPI_Control = New OleDb.OleDbDataAdapter
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSPI_Control.SelectCommand, FdaSQLSPI_Control.SelectCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSPI_Control.UpdateCommand, FdaSQLSPI_Control.UpdateCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSPI_Control.InsertCommand, FdaSQLSPI_Control.InsertCommand)
                    cAdoNet.OleCmdFromSQLCmd(cSyncDBAccess.daOleSPI_Control.DeleteCommand, FdaSQLSPI_Control.DeleteCommand)

                    ' The OleDb binding pass mirrors the SQL Server one, using
                    ' cAdoNet.OleDBConnection. It must also run after construction and after the
                    ' CommandText edits, and it has to cover every adapter built above.
                    cSyncDBAccess.daOleDesktopFolders.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleDesktopFolders.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleDesktopFolders.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleDesktopFolders.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleSchedules.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSchedules.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSchedules.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSchedules.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleRelationRoots.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRoots.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRoots.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRoots.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleJobDefinitions.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleJobDefinitions.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleJobDefinitions.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleJobDefinitions.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleSecurity.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSecurity.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSecurity.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSecurity.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleRootPaths.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRootPaths.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRootPaths.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRootPaths.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleRelationAgents.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationAgents.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationAgents.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationAgents.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleMonitorIntervals.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleMonitorIntervals.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleMonitorIntervals.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleMonitorIntervals.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleRelationRules.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRules.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRules.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRules.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleRelationRulePaths.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRulePaths.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRulePaths.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleRelationRulePaths.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOlePriorityDefinitions.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOlePriorityDefinitions.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOlePriorityDefinitions.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOlePriorityDefinitions.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleAgentLogons.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleAgentLogons.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleAgentLogons.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleAgentLogons.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleAlertData.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleAlertData.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleAlertData.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleAlertData.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleArchiveRules.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleArchiveRules.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleArchiveRules.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleArchiveRules.DeleteCommand.Connection = cAdoNet.OleDBConnection

                    cSyncDBAccess.daOleSPI_Control.SelectCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSPI_Control.UpdateCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSPI_Control.InsertCommand.Connection = cAdoNet.OleDBConnection
                    cSyncDBAccess.daOleSPI_Control.DeleteCommand.Connection = cAdoNet.OleDBConnection
                End If


            End If

            ' Constraint checking is switched off for the whole DataSet before any fill. Tables
            ' can then be loaded one at a time without key or relation checks failing on a partly
            ' loaded set. It is switched back on only after the orphan cleanup.
            cSyncDBAccess.Tables.EnforceConstraints = False

            ' Every table is filled through cSyncDBAccess.DataAdapterFill with the same False and
            ' 0 arguments; cSyncDBAccess is the object that holds the adapters prepared above.
            ' RootPaths is filled before RelationRulePaths, and both are loaded before the cleanup
            ' loop that reads them.
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.SPI_Control, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.DesktopFolders, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Schedules, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRoots, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.JobDefinitions, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Security, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RootPaths, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationAgents, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.MonitorIntervals, False, 0)

            ' The second group completes the fills. RelationRulePaths must be loaded in full here,
            ' because the loop below treats every row it holds as a candidate for deletion.
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRules, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.RelationRulePaths, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.PriorityDefinitions, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AlertData, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.ArchiveRules, False, 0)

            ' The typed row variables give the loop access to RelationId and RootNumber and to the
            ' key lookup on RootPaths.
            Dim rowRRPs As DBTables.RelationRulePathsRow
            Dim rowRPs As DBTables.RootPathsRow

            ' bDeleted records whether any row was marked for deletion. The database write below
            ' is issued only when something actually changed.
            Dim bDeleted As Boolean = False

            'Fix the data by removing orphaned records.
            For Each rowRRPs In cSyncDBAccess.Tables.RelationRulePaths.Rows
                ' The lookup uses the (RelationId, RootNumber) pair of the rule path. For example,
                ' a rule path with RelationId 7 and RootNumber 3, when RootPaths holds only roots
                ' 1 and 2 for relation 7, gets Nothing back and is treated as an orphan.
                rowRPs = cSyncDBAccess.Tables.RootPaths.FindByRelationIdRootNumber(rowRRPs.RelationId, rowRRPs.RootNumber)
                If rowRPs Is Nothing Then
                    ' Delete marks the row in the in-memory table. The matching DELETE reaches the
                    ' database only when DataAdapterUpdate is called below.
                    rowRRPs.Delete()
                    bDeleted = True
                End If
            Next

            If bDeleted Then
                ' DataAdapterUpdate is called with the RelationRulePaths table, whose rows marked
                ' in the loop are its pending changes. When nothing was orphaned, this call is
                ' skipped entirely.
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.RelationRulePaths)
            End If

            ' Re-enabling constraints makes the DataSet check all loaded data at once. If any row
            ' still breaks a constraint, this assignment throws, the row errors are recorded on
            ' the offending rows, and the Catch below collects them.
            cSyncDBAccess.Tables.EnforceConstraints = True

            ' On success the database is closed, while the filled tables stay in cSyncDBAccess for
            ' the rest of the desktop to use.
            cAdoNet.CloseDB(False)

        Catch ex As Exception
            ' sMsg gathers row-level error text to pass along with the exception, so that the
            ' report shows which rows failed and not only the exception message.
            Dim sMsg As New System.Text.StringBuilder

            ' Only errors recorded on DataSet rows are gathered. An exception that left no row
            ' errors, such as a failure while opening the database, is reported without row
            ' detail.
            If cSyncDBAccess.Tables.HasErrors Then
                Dim dt As DataTable
                For Each dt In cSyncDBAccess.Tables.Tables
                    If dt.HasErrors Then
                        Dim rows As DataRow() = dt.GetErrors
                        Dim i As Integer
                        For i = 0 To rows.GetLength(0) - 1
                            ' At most four errors are taken from each table: i starts at 0 and the
                            ' loop exits once i reaches 4. A table with ten error rows therefore
                            ' contributes rows 0 to 3, each followed by a line break, and the next
                            ' table starts its own count of four.
                            If i > 3 Then Exit For
                            sMsg.Append(rows(i).RowError)
                            sMsg.Append(vbCrLf)
                        Next
                    End If
                Next
            End If

            ' The Try was left early, so the database opened at the top is closed here as well as
            ' on the success path.
            cAdoNet.CloseDB(False)

            ' The exception and the collected row errors are reported with the critical style, and
            ' the exception is not rethrown. The method then carries on to the routine pop, and
            ' the caller receives no exception from a failed load.
            AssertDebugNotify(ex, sMsg.ToString, MsgBoxStyle.Critical)
        End Try

        ' This pop matches the push at entry, using the saved id rather than assuming the entry is
        ' on top of the stack.
        cSPI.SPI_RoutinePop(iRoutineID)
    End Sub

#Region "Enums"

#End Region

#Region "Structures"

#End Region

#Region "Methods"

#End Region



End Class
