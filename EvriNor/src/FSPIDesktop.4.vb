' Runs the main desktop window's lifetime and two Edit menu actions. Load creates the shared cSPI
' object and starts its log, then runs AppInitialize, reads registry settings, and builds the
' toolbar, the recent-database list, the tree and the status bar. FormClosed undoes Load in
' reverse: it discards pending database changes, saves settings, disconnects agents, disposes the
' shared objects, closes the database and stops the log last. mnuEditCopy puts a comma-separated
' reference to the selected tree node and the current database on the clipboard. mnuEditExport
' writes the selected relation's root paths to a tab-separated text file.
Option Strict Off
Option Explicit On

Imports System.IO
Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SPICommonLib.SPIException
Imports SPILicenseLib
Imports ObteLix.SPIForms
Imports SyncAsyncMsgsLib

Partial Friend Class FSPIDesktop
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Declared WithEvents so its Tick handler can be bound with Handles; FormClosed turns it off
	''' before the shared objects it may use are disposed.
	''' </summary>
	Public WithEvents RefreshTimer As System.Windows.Forms.Timer
	
    Private Sub FSPIDesktop_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim SPIRoutineLevel As Integer
        ' Disposing the objects below can close the form again, so the flag makes any later entry
        ' return at once.
        If m_FormIsClosing = True Then Exit Sub
        Try
            SPIRoutineLevel = cSPI.SPI_RoutinePush("FSPIDesktop.FSPIDesktop_FormClosed")
            m_FormIsClosing = True

            ' Pending work is discarded before anything is saved or disposed. This covers the open
            ' transaction and the unsaved rows in the shared DataSet, so nothing half-edited is
            ' written during shutdown.
            If Not cAdoNet Is Nothing Then
                cAdoNet.RollbackTransaction()
                cSyncDBAccess.Tables.RejectChanges()
            End If
            RefreshTimer.Enabled = False
            If Not PropClass Is Nothing Then
                PropClass.FormClosed()
                PropClass = Nothing
            End If
            ' Saving settings, disconnecting agents and deleting this process's record all need an
            ' open database, so they are skipped when no connection was ever made.
            If Not cAdoNet Is Nothing Then
                RegistryValuesSet()
                cSyncCommon.SyncOptionsSet()
                DisconnectFromAllAgents()
                'We must explicitly delete ourself because we did not do it in 
                'the WM_DESTROY message within code module SPICommon.
                cSyncAsyncMsgs.DeleteSelfFromDB()
            End If
            fDesktop = Nothing
            If Not cSyncAsyncMsgs Is Nothing Then
                cSyncAsyncMsgs.Dispose()
                cSyncAsyncMsgs = Nothing
            End If
            ' The terminate flag is set after the message object is gone and before the agent and
            ' server sets are disposed.
            cSPI.SPI_TerminateProgram = True
            If Not AgentSet Is Nothing Then
                AgentSet.Dispose()
                AgentSet = Nothing
            End If
            If Not ServerSet Is Nothing Then
                ServerSet.Dispose()
                ServerSet = Nothing
            End If
            cSyncCommon.Dispose()
            cSyncCommon = Nothing
            ' The database is closed only after every step that reads or writes it has finished.
            If Not cAdoNet Is Nothing Then
                cAdoNet.CloseDB()
                cAdoNet.Dispose()
                cAdoNet = Nothing
            End If
            ' The log stops last so that every step above, and an exception caught below, can
            ' still be logged.
            cSPI.cSPILog.LogStop()
        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(SPIRoutineLevel)
	End Sub
	
    Private Sub FSPIDesktop_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim SPIRoutineLevel As Integer
        Try
            System.Threading.Thread.CurrentThread.Name = "Main Thread"
            ' cSPI must exist before anything else runs, because logging, routine tracking and
            ' message boxes all go through it.
            cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNorV5, SPI_ProductVersion(), SPI_AssemblyVersion(), True, SPICommon.AgentPgmIDs.PgmID_SyncAsyncMsgs)
            ' MigratePro.exe in the application folder switches the product name, id, icon and log
            ' prefix from EvriNor to MigratePro.
            If File.Exists(AppPath & "MigratePro.exe") Then
                cSPI.ProductName = "MigratePro"
                cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro
                cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId() & " MigratePro"
            Else
                cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId() & " EvriNor"
            End If
            cSPI.cSPILog.LogStart()
            Dim cInit As AppInitialize
            Dim RestoreNewFormEnabled As Boolean
            Dim StatusLevel As Integer

            cInit = New AppInitialize
            ' Both references are set before AppInit runs, so other code can already reach the
            ' form during start-up.
            fDesktop = Me
            SyncCommonLib.fDesktop = Me
            PropertyMgr = New SyncProperties(False)


            ' If start-up fails, the form closes and Exit Try skips the rest. The routine level is
            ' then still 0, because the push below was never reached.
            If cInit.AppInit = False Then
                Close()
                Exit Try
            End If
            cInit = Nothing
            SPIRoutineLevel = cSPI.SPI_RoutinePush("FSPIDesktop.Form_Load")


            ' set the icon
            If cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro Then
                Me.Icon = CType(ResourceMgr.GetObject("MigratePro_Icon"), System.Drawing.Icon)
                ToolBarMgr.Tools("EnterpriseStatus").SharedProps.Visible = False
                ToolBarMgr.Tools("JobStatusD").SharedProps.AppearancesSmall.Appearance.Image = ToolBarMgr.Tools("MProJobStatus").SharedProps.AppearancesSmall.Appearance.Image
            Else
                Me.Icon = CType(ResourceMgr.GetObject("EvriNorIcon"), System.Drawing.Icon)
            End If

            Me.Text = cSPI.ProductName
            ' In high-contrast mode the tab strip gets a vertical gradient in the property sheet
            ' panel's colour.
            If SystemInformation.HighContrast Then
                TabStrip.Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                TabStrip.Appearance.BackColor = PropertySheetPanel.Appearance.BackColor
                TabStrip.ClientAreaAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                TabStrip.ClientAreaAppearance.BackColor = PropertySheetPanel.Appearance.BackColor
            End If
            NextRefresh = 0
            RegistryValuesGet()
            cSyncCommon.SetHelpNamespace()


            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPI_NoSBMsgLevel, "", -1, Nothing, Nothing, StatusStrip)
            ' The compact command is shown only when the database is a Jet database.
            ToolBarMgr.Tools("mnuFileDBCompact").SharedProps.Visible = cAdoNet.IsJet ' compact database only for Access databases.
            ToolBarMgr.UseLargeImagesOnToolbar = Not cSyncCommon.optSmallButtons
            Me.Text = cSPI.ProductName
            MRUDatabaseLoad()
            MRUDatabaseUpdate()
            InitializeTree()
            StatusLevel = BuildStatusBar()
            ' NewFormEnabled returns the previous state, which is restored once the tree is filled
            ' and scrolled.
            RestoreNewFormEnabled = NewFormEnabled(True)
            ' Scrolls so that up to three nodes appear above the active node. Each step goes to
            ' the previous sibling, or to the parent when there is none, and stops early when it
            ' reaches the root. If no node is active, the first root node is used.
            If TreeView.Nodes.Count > 0 Then
                If TreeView.ActiveNode Is Nothing Then
                    TreeView.ActiveNode = TreeView.Nodes.Item(0)
                End If
                TreeView.TopNode = TreeView.ActiveNode
                Dim NodeForTopNode As Infragistics.Win.UltraWinTree.UltraTreeNode = TreeView.ActiveNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Previous)
                If NodeForTopNode Is Nothing Then
                    NodeForTopNode = TreeView.ActiveNode.Parent
                End If
                If Not NodeForTopNode Is Nothing Then
                    cSPI.cSPILog.InsertMsg("Setting TopNode to 1st node up.")
                    TreeView.TopNode = NodeForTopNode
                    NodeForTopNode = NodeForTopNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Previous)
                    If NodeForTopNode Is Nothing Then
                        NodeForTopNode = TreeView.TopNode.Parent
                    End If
                    If Not NodeForTopNode Is Nothing Then
                        cSPI.cSPILog.InsertMsg("Setting TopNode to 2nd node up.")
                        TreeView.TopNode = NodeForTopNode
                        NodeForTopNode = NodeForTopNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Previous)
                        If NodeForTopNode Is Nothing Then
                            NodeForTopNode = TreeView.TopNode.Parent
                        End If
                        If Not NodeForTopNode Is Nothing Then
                            cSPI.cSPILog.InsertMsg("Setting TopNode to 3rd node up.")
                            TreeView.TopNode = NodeForTopNode
                        End If
                    End If
                End If
            End If
            TreeView.EndUpdate()
            NewFormEnabled(RestoreNewFormEnabled)
            DragBoxFromMouseDown = System.Drawing.Rectangle.Empty
            cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPI_NewSBMsgLevel, "", StatusLevel, Nothing, Nothing, Nothing)

            cSPI.cSPILog.InsertMsg(".NET Framework Version = " & Environment.Version.ToString())
            ' Shows the framework dialog only for runtimes older than 2.0.50727.1433, unless the
            ' user has hidden it. For example, 2.0.50727.42 shows it, while 2.0.50727.1433 and any
            ' 4.x runtime do not.
            If Environment.Version.Major < 2 OrElse (Environment.Version.Major = 2 AndAlso Environment.Version.Minor = 0 AndAlso (Environment.Version.Build < 50727 OrElse (Environment.Version.Build = 50727 AndAlso Environment.Version.Revision < 1433))) Then
                If cSyncCommon.HideFrameworkVersionDialog = False Then
                    Dim frmFrameworkVersion As New F_FrameworkVersion
                    frmFrameworkVersion.ShowDialog()
                End If
            End If

            ' With no relation roots defined yet, the help file opens to guide a first-time user.
            If cSyncDBAccess.Tables.RelationRoots.Rows.Count = 0 Then
                Help.ShowHelp(Me, cSyncCommon.HelpNamespace)
            End If
        Catch ex As Exception
            ' Any start-up exception is reported and closes the form. FormClosed then tears down
            ' whatever was already created.
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
            Close()
        End Try
        cSPI.SPI_RoutinePop(SPIRoutineLevel)
	End Sub
	
	''' <summary>
	''' Copies the selected tree node as plain clipboard text, and enables Paste so it can be pasted
	''' later.
	''' </summary>
	Private Sub mnuEditCopy()
        Dim SPIRoutineLevel As Integer
        Dim dataObj As System.Windows.Forms.DataObject
		Dim objKey As TreeViewTag
		Try
            SPIRoutineLevel = cSPI.SPI_RoutinePush("FSPIDesktop.mnuEditCopy_Click")
            ' SPI_EditCopyProc is tried first; a True result means it already handled the copy, so
            ' nothing more is done.
            If cForms.SPI_EditCopyProc = True Then Exit Try
            If Me.ActiveControl Is TreeView Then
                objKey = TreeView.ActiveNode.Tag
                dataObj = New DataObject
                ' The text holds the product name, "DesktopTree", the version, "Copy", the Jet
                ' path, the SQL database name, the SQL server name and the node key. The three
                ' database fields are quoted and any embedded quote is doubled, so a path of
                ' C:\a"b is written as "C:\a""b".
                dataObj.SetData(System.Windows.Forms.DataFormats.Text, cSPI.ProductName & ",DesktopTree," & SPI_ProductVersion() & ",Copy,""" & Replace(cAdoNet.JetPath, """", """""") & """,""" & Replace(cAdoNet.SQLDBName, """", """""") & """,""" & Replace(cAdoNet.SQLServerName, """", """""") & """," & objKey.Key)
                Clipboard.SetDataObject(dataObj)
                ToolBarMgr.Tools("Paste").SharedProps.Enabled = True
            Else
                ' Copy is only meaningful when the tree has focus; anywhere else it just beeps.
                Beep()
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(SPIRoutineLevel)
    End Sub
	
	''' <summary>
	''' Exports the root paths of the selected relation to a tab-separated text file, one line per
	''' root path, after a header line.
	''' </summary>
	Private Sub mnuEditExport()
		Dim iFileNumber As Integer
		Dim sPath As System.Data.DataTable = Nothing
        Dim iCreateRoot, iArchivePath, iConvertToUNC, iEnableMonitor, iAllowSecurityCopy, iPreserveCreateDates As Integer
        Dim rrRootPaths As System.Data.DataRow

		Dim objKey As TreeViewTag
		Dim sPathUserId As String
        Dim sAgentUserId As String
		Dim sFtpProfileName As String
		Dim sFileName As String
		Dim dlgSave As System.Windows.Forms.SaveFileDialog
        Dim FtpProfile As SyncDBLib.DBTables.FtpProfilesRow
        Dim SPIRoutineLevel As Integer
        Dim sbFilter As System.Text.StringBuilder
        Try
            SPIRoutineLevel = cSPI.SPI_RoutinePush("FSPIDesktop.mnuEditExport_Click")

            ' Exit Sub inside Try still runs the Finally block, so the routine level is popped and
            ' focus returns to the tree.
            If TreeView.ActiveNode Is Nothing Then Exit Sub
            objKey = TreeView.ActiveNode.Tag
            ' Only path list and root path nodes can be exported.
            If objKey.PropPageType <> SyncAsyncMsgs.PropertyPageTypes.pptPathList AndAlso objKey.PropPageType <> SyncAsyncMsgs.PropertyPageTypes.pptRootPaths Then
                Exit Sub
            End If
            ' Bit 1 of the node's permissions is required; without it the export is refused.
            If (objKey.Permissions And 1) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(SyncMsgs.MsgNumbers.pmAccessDeniedCannotExportPathList))
                Exit Sub
            End If

            ' While Apply is enabled, the export is refused and the user is asked to click Apply
            ' first.
            If cmdApply.Enabled = True Then
                cSPI.SPIMsgBox(SPI_Msg(SyncMsgs.MsgNumbers.pmPleaseClickApplyBeforeExportingPathList))
                Exit Sub
            End If
            dlgSave = New SaveFileDialog
            With dlgSave
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = ".txt"
                .FileName = "PathList.txt"
                sbFilter = New System.Text.StringBuilder(128)
                sbFilter.Append(SPI_Msg(SyncMsgs.MsgNumbers.pmMaskTextFiles))
                sbFilter.Append("|")
                sbFilter.Append(SPI_Msg(SyncMsgs.MsgNumbers.pmMaskAllFiles))
                .Filter = sbFilter.ToString
                .FilterIndex = 1
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .OverwritePrompt = True
                .Title = SPI_Msg(SyncMsgs.MsgNumbers.pmExportPathsToFile)
                .ValidateNames = True
                If .ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                sFileName = .FileName
            End With
            dlgSave.Dispose()
            dlgSave = Nothing
            ' FreeFile returning 0 means no file number is available.
            iFileNumber = FreeFile()
            If iFileNumber = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(SyncMsgs.MsgNumbers.pmUnableToExportPathListNoFileDescriptor))
                Exit Sub
            End If
            Try
                ' An existing file is deleted before writing. If it cannot be deleted, the user is
                ' told and nothing is written.
                If File.Exists(sFileName) Then Kill(sFileName)
            Catch ex As Exception
                cSPI.SPIMsgBox("Unable to delete previously exported file. " & SPI_ExceptionMessage(ex))
                Exit Sub
            End Try
            FileOpen(iFileNumber, sFileName, OpenMode.Output, OpenAccess.Write)

            ' FtpProfiles is filled first so that profile names can be looked up by ID inside the
            ' loop.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.FtpProfiles)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.FtpProfiles)
            ' The header line starts with an apostrophe. Its columns match the values written for
            ' each row below.
            PrintLine(iFileNumber, "'AgentName" & vbTab & "Path" & vbTab & "Create Root?" & vbTab & "Archive Path?" & vbTab & "Convert to UNC?" & vbTab & "Enable Monitor?" & vbTab & "Allow Security Copy?" & vbTab & "Path UserId" & vbTab & "Path Pswd" & vbTab & "FTP Profile" & vbTab & "Dialup Connection" & vbTab & "Preserve Create Dates?" & vbTab & "Source?" & vbTab & "Agent UserId" & vbTab & "Agent Pswd" & vbTab & "Agent DNS Name")
            ' Root paths are left-joined to their agent row and their server row, so a path with
            ' no matching agent or server is still exported, with empty names. Rows come out in
            ' RootNumber order.
            cAdoNet.FillDataTable("SELECT P.*, A.AgentReg1, A.AgentReg2, A.Flags as AgentFlags," & "    S.ServerName, S.AgentAccessName," & "    S.AgentReg1 as ServerAgentReg1, S.AgentReg2 as ServerAgentReg2," & "    S.Flags as ServerFlags" & " FROM (RootPaths as P Left Join RelationAgents as A on P.RelationId = A.RelationId" & "    And P.AgentId = A.AgentId) Left Join Servers as S on P.AgentId = S.ServerId" & " WHERE P.RelationId = " & objKey.RelationId.ToString & " ORDER BY P.RootNumber ", sPath)

            For Each rrRootPaths In sPath.Rows
                With rrRootPaths
                    ' Each flag is one bit of Flags. A set bit converts to True, which CInt makes
                    ' -1 and Math.Abs makes 1. For example, Flags = 130 gives CreateRoot 1,
                    ' PreserveCreateDates 1 and ConvertToUNC 0.
                    iCreateRoot = Math.Abs(CInt((CInt(.Item("Flags")) And 2) <> 0))
                    iPreserveCreateDates = Math.Abs(CInt((CInt(.Item("Flags")) And 128) <> 0))
                    iArchivePath = Math.Abs(CInt((CInt(.Item("Flags")) And SyncOptionsLib.SyncOptions.RootFlags.ArchivePath) <> 0))
                    iConvertToUNC = Math.Abs(CInt((CInt(.Item("Flags")) And 1) <> 0))
                    iAllowSecurityCopy = Math.Abs(CInt((CInt(.Item("Flags")) And 16) <> 0))
                    iEnableMonitor = Math.Abs(CInt(.Item("EnableMonitoring")))
                    ' Both user IDs are passed through SPICrypto.Symmetric.TranslateFrom before
                    ' being written.
                    sPathUserId = SPICrypto.Symmetric.TranslateFrom(cSPI.SPI_StringFromObj(.Item("FtpRegister1")), 1)
                    sAgentUserId = SPICrypto.Symmetric.TranslateFrom(cSPI.SPI_StringFromObj(.Item("ServerAgentReg1")), 1)
                    sFtpProfileName = ""
                    ' A profile ID of 0 or less, or one not found in FtpProfiles, leaves the FTP
                    ' Profile column empty.
                    If CInt(.Item("FtpProfileId")) > 0 Then
                        FtpProfile = cSyncDBAccess.Tables.FtpProfiles.FindByFtpProfileID(CInt(.Item("FtpProfileId")))
                        If Not FtpProfile Is Nothing Then
                            sFtpProfileName = FtpProfile.ProfileName
                        End If
                    End If
                    ' The Path Pswd, Source? and Agent Pswd columns are always written empty,
                    ' shown by the doubled tabs.
                    PrintLine(iFileNumber, cSPI.SPI_StringFromObj(.Item("ServerName")) & vbTab & cSPI.SPI_StringFromObj(.Item("RootPath")) & vbTab & iCreateRoot & vbTab & iArchivePath & vbTab & iConvertToUNC & vbTab & iEnableMonitor & vbTab & iAllowSecurityCopy & vbTab & sPathUserId & vbTab & vbTab & sFtpProfileName & vbTab & cSPI.SPI_StringFromObj(.Item("ConnectionName")) & vbTab & iPreserveCreateDates & vbTab & vbTab & sAgentUserId & vbTab & vbTab & cSPI.SPI_StringFromObj(.Item("AgentAccessName")))
                End With
            Next

            cSPI.SPIMsgBox(SPI_Msg(SyncMsgs.MsgNumbers.pmDefinitionExported))
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            ' This cleanup runs on success, on an early exit and after an exception. The file is
            ' closed only if a nonzero file number was obtained.
            If Not sPath Is Nothing Then
                sPath.Dispose()
                sPath = Nothing
            End If
            If iFileNumber Then
                FileClose(iFileNumber)
            End If
            TreeView.Focus()
            cSPI.SPI_RoutinePop(SPIRoutineLevel)
        End Try
    End Sub
End Class
