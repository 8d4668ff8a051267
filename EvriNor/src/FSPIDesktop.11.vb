Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.IO
Imports SyncDBLib
Imports SPICommonLib
Imports ObteLix.SPIForms
Imports SyncCommonLib.SyncCommon
Imports SyncCommonLib.SyncProperties
Imports SPIDBLib.SPIAdoNet
Imports System.Threading
Imports SyncLicenseLib
Imports System.Drawing.SystemIcons
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTabControl
Imports SyncAsyncMsgsLib
Imports EvriNor.PropMgrs_PropertyNames
Imports System.runtime.InteropServices
Imports Infragistics.Win.UltraWinTree
Imports QuaroTo
Imports System.Data.SqlTypes
Imports SyncUtilLib
Imports System.ServiceProcess

Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

    'This module was carved off from the orginal orgin FSPIDesktop.frm file
    'Becuase all the code would not fit in one module. 

    Private Sub SwitchDatabase(Optional ByVal Compact As Boolean = False, Optional ByVal OpenExisting As Boolean = False, Optional ByVal NewJetPath As String = "", Optional ByVal NewSQLDBName As String = "", Optional ByVal NewSQLServer As String = "")
        Dim lIsContinueOnError As Boolean
        Dim lCnt As Integer
        Dim lDialogType As Integer
        Dim lStatusSav As Integer
        Dim sNewJetPath As String = ""
        Dim SQLDBName As String = ""
        Dim sNewSQLServerName As String = ""
        Dim eWhyDialog As SyncUtilLib.SPISyncUtil.PromptOptions
        Dim lSchedulerCount As Integer
        Dim sSchedulerComputers(0) As String
        Dim FormStatusBarIdxSav As Integer
        Dim LastDBGuid As String
        Dim tblLicense As SyncDBLib.DBTables.LicensesDataTable
        Dim sStatusText As String

        tblLicense = Nothing

        LastDBGuid = ""

        Dim SPISyncUtil As New SyncUtilLib.SPISyncUtil(SPIMsgManager.cSPI)
        Try

            lStatusSav = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.SwitchDatabase", -2)

            sStatusText = "Switching database..."
            If Compact = True Then
                sStatusText = "Compacting database..."
            End If
            FormStatusBarIdxSav = cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.StatMainSPIPane, _
                sStatusText, -1, Cursors.WaitCursor)

            ' Read before the old database is closed, for the comparison that decides whether
            ' licences are carried over.
            LastDBGuid = cSyncCommon.GetDatabaseGUID(False)

            If Not WizPropertyMgr Is Nothing Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3182), MsgBoxStyle.OkOnly, , MsgBoxResult.Cancel)
                GoTo ExitSwitch
            End If


            ' Licences are read from the old database only when they may need copying into a new
            ' one; opening an existing database never copies them.
            If OpenExisting = False Then
                tblLicense = New SyncDBLib.DBTables.LicensesDataTable
                cSyncDBAccess.DataAdapterFill(tblLicense)
            End If

            If Compact = True Then
                lSchedulerCount = -1

                ' The loop stops at the first scheduler row with a non-empty AgentGUID, so
                ' lSchedulerCount ends at -1 (none) or 0 (at least one). Detached rows and rows
                ' with an empty AgentGUID do not count.
                For Each hAgentLogonsRow As DBTables.AgentLogonsRow In SchedulerRows
                    If (hAgentLogonsRow.RowState <> DataRowState.Detached) Then
                        If hAgentLogonsRow.AgentGUID <> "" Then
                            lSchedulerCount += 1
                            ReDim Preserve sSchedulerComputers(lSchedulerCount)
                            sSchedulerComputers(lSchedulerCount) = hAgentLogonsRow.Computer
                            Exit For
                        End If
                    End If
                Next

                ' Any scheduler found blocks the compact before anything has been closed, so the
                ' early exit leaves the open database untouched.
                If lSchedulerCount >= 0 Then
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3914))
                    GoTo ExitSwitch
                End If
            End If

            lCnt = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CloseAll)
            ' A non-zero count means some property pages did not close. The switch stops before
            ' anything is torn down.
            If lCnt <> 0 Then
                GoTo ExitSwitch
            End If

            If RefreshTreeBusy = True Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(775))
                GoTo ExitSwitch
            End If

            ' The guard is set before the database is closed so a refresh cannot run against a
            ' closed connection. The early exits above it leave the flag unchanged.
            RefreshTreeBusy = True

            'Get the existing database paths and names, so we can restore them if
            'something goes wrong with the switch or compacting
            sNewJetPath = cAdoNet.JetPath
            SQLDBName = cAdoNet.SQLDBName
            sNewSQLServerName = cAdoNet.SQLServerName

            System.Windows.Forms.Application.DoEvents()

            Call RegistryValuesSet()

            cSyncCommon.SyncOptionsSet()

            '-----------------------------------------
            ' Start of Refresh code.
            '-----------------------------------------
            'Disconnect from all agents and delete the dco object
            DisconnectFromAllAgents()
            cSyncAsyncMsgs.DeleteSelfFromDB()

            m_TokenUsedInRefresh = 0

            If Not TreeView.ActiveNode Is Nothing Then
                ' The tag is cloned because the nodes and their tags are discarded by the Clear
                ' that follows.
                SelectedNodeInfo = CType(TreeView.ActiveNode.Tag.Clone, TreeViewTag)
            End If
            TreeView.Nodes.Clear()

            panelPropContainer.Visible = False
            LastNodeInfo.DesktopFolderId = -1

            ServerSet.Dispose()
            ' The commit must come before the tables are cleared and the connection closed, or
            ' pending settings would not reach the old database.
            cAdoNet.CommitTransaction()   'make sure reg settings saved to db
            cSyncDBAccess.Tables.Clear()
            cAdoNet.CloseDB()
            m_LastDBGuid = ""        'reset last guid so next refresh will reload cached values

            ' Free and reinitialize all the datatables in the cache
            cSyncDBAccess.DataAdapterFreeAll()   ' free/reinit cached db buffers
            cSyncDBAccess.Tables = New SyncDBLib.DBTables

            AgentSet.DeleteAllNonLocalAgents()
            '-----------------------------------------
            ' End of Refresh code.
            '-----------------------------------------

            'Compact the database
            '--------------------
            If (Compact = True) Then
                Try
                    ' Compacting writes to a sibling file, e.g. C:\Data\sync.mdb to
                    ' C:\Data\sync.mdb.tmp. The connection is already closed above, as the engine
                    ' needs.
                    Dim tempDatabaseName As String = cAdoNet.JetPath & ".tmp"
                    Dim hJetEngine As New jro.JetEngine

                    hJetEngine.CompactDatabase("Data Source=" & cAdoNet.JetPath, _
                                        "Data Source=" & tempDatabaseName)

                    'Deletes the original mdb file, then rename the compacted mdb file to the original name
                    Kill(cAdoNet.JetPath)
                    Rename(tempDatabaseName, cAdoNet.JetPath)
                Catch ex As Exception
                    SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3183) & vbNewLine & SPIException.SPI_ExceptionMessage(ex), MsgBoxStyle.Exclamation, , MsgBoxResult.Cancel)
                    lIsContinueOnError = True
                End Try
            Else
                SPIMsgManager.cSPI.SPI_ErrClear()

                eWhyDialog = SyncUtilLib.SPISyncUtil.PromptOptions.UseRegistryJetPath

                'Validate the new database path or open a different database.
                '-------------------------------------------------------------
                If (OpenExisting = True) Then
                    lDialogType = 4
                    ' Caller-supplied values are used only when a Jet path or SQL database name is
                    ' given. Otherwise the registry Jet path is the starting point.
                    If (Len(NewJetPath) > 0 OrElse Len(NewSQLDBName) > 0) Then
                        eWhyDialog = SyncUtilLib.SPISyncUtil.PromptOptions.UseParameters
                    End If
                Else
                    lDialogType = 0
                End If

                Dim sMsg As String = ""

                Dim hr As Integer = SPISyncUtil.ValidateDB(sMsg, NewJetPath, NewSQLServer, NewSQLDBName, lDialogType, eWhyDialog)

                Select Case hr
                    Case 0
                        cAdoNet.SaveConnectionInfo(NewJetPath, NewSQLServer, NewSQLDBName)

                        If cAdoNet.OpenDatabase() = 0 Then
                            'This new database is good, so write it as the configured at startup datatbase
                            cAdoNet.WriteConnectionInfo()
                            ' A good new database leaves the Try here, so the fallback reopen
                            ' below is skipped and execution goes straight to the reload block
                            ' after End Try. The Finally still runs first.
                            Exit Try
                        End If
                    ' Both codes are treated as a cancel. No message is shown, and the switch
                    ' falls through to reopening the previous database.
                    Case 1001, -2147217842    'Canceled
                    Case Else
                        ' Any other code reports hr and the validator's message, then the previous
                        ' database is reopened.
                        SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(784, hr.ToString(), sMsg), MsgBoxStyle.Exclamation, , MsgBoxResult.Cancel)
                End Select

                ' The rejected or cancelled database is closed and the caches are reset before the
                ' previous one is reopened.
                Call cAdoNet.CloseDB()

                ' Free and reinitialize all the datatables in the cache
                cSyncDBAccess.DataAdapterFreeAll()     ' free/reinit cached db buffers
                cSyncDBAccess.Tables = New SyncDBLib.DBTables
            End If

            'We want to make sure we open the proper database or exit
            'This is because we destroyed and deleted all the information above in case of a compact failure the data
            'we are a major pickle here.
            cAdoNet.SaveConnectionInfo(sNewJetPath, sNewSQLServerName, SQLDBName)
            ' This is reached only after compacting, a cancel, or a failed validation or open. It
            ' reopens the connection saved before the switch. After a compact, that connection
            ' points at the compacted file.
            If cAdoNet.OpenDatabase() <> 0 Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(786) & SPIMsgManager.cSPI.SPIErr_Description & vbNewLine & vbNewLine & SPIMsgManager.SPI_Msg(3184), MsgBoxStyle.Critical, , MsgBoxResult.Cancel)
                'We are in dire straits, we have to exit
                Me.Close()
            Else
                If (Compact = True AndAlso lSchedulerCount >= 0) Then
                    Dim lIdx As Integer
                    Dim hService As ServiceController

                    For lIdx = 0 To lSchedulerCount
                        hService = Nothing
                        Call SchedulerStart(sSchedulerComputers(lIdx), hService)
                    Next
                End If
            End If
        Catch ex As Exception
            AssertDebugNotify(ex)
            'Attempt to reopen the original database
            Try
                If Len(sNewJetPath) > 0 OrElse Len(SQLDBName) > 0 Then
                    cAdoNet.SaveConnectionInfo(sNewJetPath, sNewSQLServerName, SQLDBName)
                    If cAdoNet.OpenDatabase() <> 0 Then
                        SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(786) & SPIMsgManager.cSPI.SPIErr_Description & vbNewLine & vbNewLine & SPIMsgManager.SPI_Msg(3184), MsgBoxStyle.Critical, , MsgBoxResult.Cancel)
                        'We are in dire straits, we have to exit
                        Me.Close()
                    End If
                End If
            Catch ex2 As Exception
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(786) & SPIMsgManager.SPI_Msg(3184) & SPIException.SPI_ExceptionMessage(ex2), MsgBoxStyle.Critical, , MsgBoxResult.Cancel)
                Me.Close()
            End Try
        Finally
            ' Make sure they are closed no matter what.
            If SPISyncUtil IsNot Nothing Then
                SPISyncUtil.Dispose()
                SPISyncUtil = Nothing
            End If
        End Try

        Try
            If SPISyncUtil IsNot Nothing Then
                SPISyncUtil.Dispose()
                SPISyncUtil = Nothing
            End If

            'This batch of code will replicate the LIC-Key and License uid and send it to all agents
            '--------------------------------------------------------------------------------------
            Call LoadDesktopOptions()
            cSyncCommon.GetDatabaseGUID(True)

            'It is very important to lock static buffer after database is opened
            'otherwise desktops buffers can become out of sync.
            cSyncCommon.LockPathBasePath()

            ServerSet.Initialize()

            Dim LoadService As Integer = cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.StatMainSPIPane, SPIMsgManager.SPI_Msg(3980), -1, Cursors.WaitCursor)
            cSyncAsyncMsgs.FindActiveAgentsInDB()
            DragBoxFromMouseDown = Rectangle.Empty
            Call cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.StatMainSPIPaneRestore, "", LoadService)

            ' The flag is cleared just for InitializeTree so the tree load is not blocked by the
            ' guard. It is then set again until the Finally clears it.
            RefreshTreeBusy = False

            ' Reinitialize the refresh token so we have a full
            ' healthy refresh going.
            RefreshToken = 0
            InitializeTree()

            ' Lets start the refresh again and set a flag so we can compare the guids between jobs.
            RefreshTreeBusy = True

            MRUDatabaseUpdate()

            If OpenExisting = False Then
                ' Licences are copied only when the database opened now has a different GUID from
                ' the one captured at the start. Reopening the same database adds nothing.
                If LastDBGuid <> cSyncCommon.GetDatabaseGUID(False) Then
                    For Each DereferenceLicense As DBTables.LicensesRow In tblLicense.Rows
                        ' The rows came unchanged from DataAdapterFill, so SetAdded is allowed.
                        ' Marking them Added makes DataAdapterUpdate insert them into the new
                        ' database instead of treating them as already there.
                        DereferenceLicense.SetAdded()
                    Next

                    cSyncDBAccess.DataAdapterInit(tblLicense, True)
                    cSyncDBAccess.DataAdapterUpdate(tblLicense)
                End If
            End If

            cAdoNet.CloseDB(False)

            Dim bIsExcludesAvailable As Boolean
            Call cSyncLicense.GetEvriNorLicenses(bIsExcludesAvailable)
            ' ServerSet is initialized a second time only when the licence enables excludes.
            If bIsExcludesAvailable Then ServerSet.Initialize()

            BuildStatusBar()                                'update the text shown on the status pane
            cSyncAsyncMsgs.IdentifySelfInDB()               'wake ourself up again and write locking info to everybody

            CheckSchedulerDBChange(True)

            'Update the menu items to know if we have a Jet database or SQL Server database opened
            ToolBarMgr.Tools("mnuFileDBCompact").SharedProps.Visible = cAdoNet.IsJet()
        Catch ex As Exception
            AssertDebugNotify(ex)
        Finally
            RefreshTreeBusy = False
        End Try

' Early exits land here, before the guard flag was set. The status bar and the routine stack are
' restored on every path.
ExitSwitch:
        DragBoxFromMouseDown = Rectangle.Empty
        cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.StatMainSPIPaneRestore, "", FormStatusBarIdxSav)

        SPIMsgManager.cSPI.SPI_RoutinePop(lStatusSav)

    End Sub

    ''' <summary>
    ''' Compares the connection stored in SchedulerDB.xml with the open one. With AskOnChange True
    ''' the user decides; with False the file is marked for rewriting and the user is only told.
    ''' </summary>
    Private Sub CheckSchedulerDBChange(ByVal AskOnChange As Boolean)
        Dim lStatusSav As Integer
        Dim bConfigured As Boolean
        Dim FileName As String
        Dim JetPath As String
        Dim SQLServerName As String
        Dim SQLDBName As String

        Try

            lStatusSav = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.CheckSchedulerDBChange", -2)
            If AskOnChange = True Then
                SchedulersLoadRows()
            End If

            Dim Rows() As SyncDBLib.DBTables.AgentLogonsRow

            ' Only a scheduler row for this computer matters. With AskOnChange False the rows are
            ' not reloaded, so the cached AgentLogons table is used as it stands.
            Rows = cSyncDBAccess.Tables.AgentLogons.Select("AgentPgmID = " & cSyncCommon.ProgIdScheduler & " AND Computer = '" & System.Environment.MachineName & "'", "", DataViewRowState.CurrentRows)

            bConfigured = False

            If Rows.Length > 0 Then

                FileName = SPIMsgManager.cSPI.SharedDataFolder & "\BravaDor\" & SPIMsgManager.cSPI.ProductName & "\SchedulerDB.xml"
                JetPath = ""
                SQLServerName = ""
                SQLDBName = ""

                ' With no file, all three values stay empty. The empty Jet path then differs from
                ' any non-empty current path, and the user is asked.
                If System.IO.File.Exists(FileName) Then
                    Dim dt As New DataTable("SPIAdoNet")
                    With dt
                        .Columns.Add("JetPath", GetType(String))
                        .Columns.Add("SQLServerName", GetType(String))
                        .Columns.Add("SQLDBName", GetType(String))
                        .ReadXml(FileName)
                        .AcceptChanges()

                        If .Rows.Count > 0 Then
                            JetPath = SPIMsgManager.cSPI.SPI_StringFromObj(.Rows(0).Item("JetPath"))
                            SQLServerName = SPIMsgManager.cSPI.SPI_StringFromObj(.Rows(0).Item("SQLServerName"))
                            SQLDBName = SPIMsgManager.cSPI.SPI_StringFromObj(.Rows(0).Item("SQLDBName"))
                        End If
                    End With

                    dt.Dispose()
                    dt = Nothing
                End If

                ' Jet case, used when the file names no SQL database. The scheduler's path is
                ' compared case-insensitively, so C:\Data\A.mdb matches c:\data\a.MDB. A match
                ' while the current database is Jet ends at GetOut without asking.
                If Len(SQLDBName) = 0 Then
                    If JetPath.ToLower <> cAdoNet.JetPath.ToLower Then
                        GoTo AskUser
                    End If
                    If cAdoNet.IsJet() = False Then
                        GoTo AskUser
                    End If
                End If

                ' SQL case: only the same database name, the same server and a SQL Server
                ' connection count as unchanged. A different name falls through to AskUser.
                If Len(SQLDBName) > 0 Then
                    'Moving from SQLDBName to a JetDatabase will conflict no matter what
                    If SQLDBName.ToLower = cAdoNet.SQLDBName.ToLower Then
                        If SQLServerName.ToLower <> cAdoNet.SQLServerName.ToLower Then           'one sql database is on another computer go ask the user if they want to use it???
                            GoTo AskUser
                        End If
                        If cAdoNet.IsSqlServer() = True Then                         'we are already using this sql database
                            GoTo GetOut
                        End If
                    End If
                Else
                    GoTo GetOut
                End If

AskUser:
                If AskOnChange = True Then
                    'Show a message that the Scheduler is configured to use the current Database
                    If SPIMsgManager.cSPI.SPIMsgBox("Do you want to use this new database with the EvriNor Scheduler Service on this machine? If you reply 'Yes' you need to stop and restart the EvriNor Scheduler Service so it can recognize the new database location. ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        bConfigured = True

                    End If
                Else
                    bConfigured = True
                    SPIMsgManager.cSPI.SPIMsgBox("Your Scheduler has been modified to reference your current database. ")

                End If
            End If
GetOut:

            If bConfigured = True Then
                cAdoNet.WriteConnectionInfo(, "SchedulerDB.xml")
            End If

        Catch ex As Exception
            ' Unlike the two callers' handlers, this rethrows. The call at 336 sits inside a Try
            ' that catches it.
            SPIMsgManager.SPI_AssertErrAttach(ex)
            Throw
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(lStatusSav)
        End Try


    End Sub

    Private Sub CopyAndRenameDatabase()
        Dim lCnt As Integer
        Dim lStatusSav As Integer
        Dim eOptions As SyncUtilLib.SPISyncUtil.SyncUtilOptions
        Dim NewDBPath As String
        Dim OldJetPath As String
        Dim OldSQLDBName As String
        Dim OldSQLServerName As String
        Dim NewJetPath As String
        Dim NewSQLDBName As String
        Dim NewSQLServerName As String
        Dim bCopySucceeded As Boolean
        Dim FormStatusBarIdxSav As Integer
        Dim bIsExcludesAvailable As Boolean


        NewDBPath = ""

        Dim CopyAndRename As New SPISyncUtil(SPIMsgManager.cSPI)

        Dim InputMsg As Microsoft.VisualBasic.MsgBoxResult

        Try

            lStatusSav = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.CopyAndRenameDatabase", -2)
            FormStatusBarIdxSav = cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.StatMainSPIPane, SPIMsgManager.SPI_Msg(2084), _
                                                             -1, Cursors.WaitCursor)

            System.Windows.Forms.Application.DoEvents()

            If Not WizPropertyMgr Is Nothing Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3182), MsgBoxStyle.OkOnly, , MsgBoxResult.Cancel)
                GoTo Cleanup
            End If

            'give the user a chance to bail...
            InputMsg = SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2079) & SPIMsgManager.SPI_Msg(2080) & SPIMsgManager.SPI_Msg(2081) & _
                                                    SPIMsgManager.SPI_Msg(2082), MsgBoxStyle.YesNo, , MsgBoxResult.Cancel)
            If InputMsg = MsgBoxResult.No Then
                GoTo Cleanup
            End If

            'if we close the databases the form will get very very confused (messages get sent, refresh tokens, property form, ...)
            lCnt = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CloseAll)
            If lCnt <> 0 Then
                GoTo Cleanup
            End If

            If RefreshTreeBusy = True Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(775))
                GoTo Cleanup
            End If

            RefreshTreeBusy = True

            Call RegistryValuesSet()

            cSyncCommon.SyncOptionsSet()

            '-----------------------------------------
            ' Start of Refresh code.
            '-----------------------------------------
            DisconnectFromAllAgents()
            cSyncAsyncMsgs.DeleteSelfFromDB()

            TreeView.Nodes.Clear()
            panelPropContainer.Visible = False
            LastNodeInfo.DesktopFolderId = -1

            'this is all the code which needs to be run prior to loading a bunch of tables again
            OldJetPath = cAdoNet.JetPath
            OldSQLDBName = cAdoNet.SQLDBName
            OldSQLServerName = cAdoNet.SQLServerName

            NewJetPath = cAdoNet.JetPath
            NewSQLDBName = cAdoNet.SQLDBName
            NewSQLServerName = cAdoNet.SQLServerName

            ServerSet.Dispose()
            cAdoNet.CommitTransaction()    'make sure all tables updated to db before we copy it (also need for msde backup command)
            cSyncDBAccess.Tables.Clear()      'delete all cached tables
            ' The connection must be closed before the copy so the database file can be copied.
            cAdoNet.CloseDB()               'close connection to database so we can copy it
            m_LastDBGuid = ""               'reset last guid so next refresh will reload cached values

            cSyncDBAccess.DataAdapterFreeAll()       're-initialize freshly loaded tables
            cSyncDBAccess.Tables = New SyncDBLib.DBTables

            AgentSet.DeleteAllNonLocalAgents()
            '-----------------------------------------
            ' End of Refresh code.
            '-----------------------------------------

            bCopySucceeded = CopyAndRename.CopyDatabase(NewDBPath, NewJetPath, NewSQLServerName, NewSQLDBName, eOptions)
            If bCopySucceeded = True Then

                'save the new path and open in new database 
                cAdoNet.SaveConnectionInfo(NewJetPath, NewSQLServerName, NewSQLDBName)
                cAdoNet.WriteConnectionInfo()        'so we come up pointing at the same database next time

                'update status pane with what ever it was at the start of this function
                FormStatusBarIdxSav = cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.StatMainSPIPaneUpdate, SPIMsgManager.SPI_Msg(783), _
                                                                 FormStatusBarIdxSav, Cursors.WaitCursor)

                ' If the copy cannot be opened, the form closes and the reload block is skipped,
                ' but the guard flag is still cleared at ResetBusy.
                If cAdoNet.OpenDatabase() <> 0 Then
                    Me.Close()
                    GoTo ResetBusy            'can not open new database
                End If

                'This new database is good, so update the configuration information
                'this will update the Desktop shortcut to use the current configuration.
                'Unless the user wants to exit.
                cAdoNet.WriteConnectionInfo(, "SchedulerDB.xml")

                SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(952) & SPIMsgManager.SPI_Msg(3185), Me.ProductName) + vbNewLine + _
                                        "Your new database will be used by the EvriNor Scheduler Service on this machine. " + _
                                        "You need to stop and restart the EvriNor Scheduler Service so it can recognize the new database location. ", MsgBoxStyle.OkOnly)

            Else
                'reopen the previous database
                cAdoNet.SaveConnectionInfo(OldJetPath, OldSQLServerName, OldSQLDBName)
                If cAdoNet.OpenDatabase() <> 0 Then
                    Me.Close()
                    GoTo ResetBusy            'can not open previous database
                End If
            End If

        Catch ex As Exception
            ' Show message and close
            AssertDebugNotify(ex)
        End Try

        Try

            If Not CopyAndRename Is Nothing Then
                CopyAndRename.Dispose()
                CopyAndRename = Nothing
            End If

            'Globals, do not put any Datatables up as global variables
            'Desktop Constraint The Desktop needs to always be in the in the cache so we don't put up a message if it does not exist
            LoadDesktopOptions()
            cSyncCommon.GetDatabaseGUID(True)

            'It is very important to lock static buffer after database is opened
            'otherwise desktops buffers can become out of sync.
            cSyncCommon.LockPathBasePath()


            ServerSet.Initialize()

            ' Same order as in SwitchDatabase: clear the guard for InitializeTree, then hold it
            ' until ResetBusy.
            RefreshTreeBusy = False

            InitializeTree()
            RefreshTreeBusy = True
            MRUDatabaseUpdate()
            cAdoNet.CloseDB(False)
            cSyncLicense.GetEvriNorLicenses(bIsExcludesAvailable)
            If bIsExcludesAvailable Then ServerSet.Initialize()
            BuildStatusBar()
            cSyncAsyncMsgs.IdentifySelfInDB()
            SchedulersLoadRows()

        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try

ResetBusy:
        RefreshTreeBusy = False

' The early exits jump here, past ResetBusy, because they happen before the guard flag is set.
Cleanup:
        Try

            ' Checked again because the early exits skip the dispose in the reload block.
            If Not CopyAndRename Is Nothing Then
                CopyAndRename.Dispose()
                CopyAndRename = Nothing
            End If

            'Update the menu items to know if we have a Jet database or SQL Server database opened
            ToolBarMgr.Tools("mnuFileDBCompact").SharedProps.Visible = cAdoNet.IsJet()
            DragBoxFromMouseDown = Rectangle.Empty
            cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.StatMainSPIPaneRestore, "", FormStatusBarIdxSav)

            SPIMsgManager.cSPI.SPI_RoutinePop(lStatusSav)
        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try
    End Sub
End Class
