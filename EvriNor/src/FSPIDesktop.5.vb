' Imports a tab-delimited text file of root paths into the relation selected in the desktop tree,
' and creates or updates the matching RootPaths, RelationRulePaths and RelationAgents rows. The
' single routine runs in stages. It checks the selected node and permissions, lets the user pick
' the file, and asks whether roots missing from the file should be removed. It then parses each
' line, resolves the agent and server the line names, and writes the root row; after the file is
' read it removes unlisted roots when asked, checks each rule's path count, chooses each rule's
' monitoring path and saves. All edits go to the shared in-memory tables in
' MSPIDesktop.cSyncDBAccess.Tables, and the Finally block calls RejectChanges on every exit, so an
' abort part way through discards the table edits made so far.
Option Strict Off
Option Explicit On

Imports QuaroTo
Imports SyncCommonLib
Imports SPILicenseLib
Imports SPIAgentSetLib
Imports SPICommonLib

Imports SyncDBLib.DBTables
Imports System.Text

Partial Friend Class FSPIDesktop
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Runs only on the tree's active node. Any validation failure inside the loop ends the whole
	''' import with Exit Sub rather than skipping the bad line, and the Finally block still runs.
	''' </summary>
	Private Sub mnuEditImport()
        Dim lFile As Integer
        Dim lActivityLogTransactionSeq As Integer
        Dim lRootNumberMonFolder As Integer
        Dim lProgressStatusBar As Integer
        Dim lSkipAlertMessage As Boolean
        Dim lAgentGuid As System.Guid
        Dim lOK As Boolean
        Dim lLPAgentName As String
        Dim lRemainingRootNumbers() As Boolean
        Dim lConnectionName As String
        Dim lFtpProfileName As String
        Dim lRootInx As Integer
        Dim lSPIAgentItem As SPIAgentSetLib.SPIAgentItem = Nothing
        Dim lRootPath As String
        Dim lProgressDesc As String
        Dim lAgentId As Integer
        Dim lFtpProfileId As Integer
        Dim lServerId2 As Integer
        Dim lFound As Boolean
        Dim lPassword As String
        Dim lColFlags As SyncCommonLib.SyncCommon.RootPathFlags
        Dim lRootNumber As Short
        Dim lRootServerItem As QuaroTo.SPIServerItem
        Dim lDeleteExisting As Boolean
        Dim lSPIPathParts As SPICommonLib.SPICommon.SPIPathParts
        Dim lRelationRulePathsRow As RelationRulePathsRow
        Dim lRelationRulesRows() As RelationRulesRow
        Dim lLogin As String
        Dim lStorage As String
        Dim lLine As String
        Dim lOpenFile As OpenFileDialog
        Dim lFtpProfilesRows() As FtpProfilesRow
        Dim lTransent As String
        Dim lRootPathsRow As RootPathsRow
        Dim lRootPathsRows() As RootPathsRow
        Dim lInx As Integer
        Dim lSB As StringBuilder
        Dim lTempPath As String
        Dim lServerAlias As String
        Dim lAgentPassword As String
        Dim lAgentLogin As String
        Dim lEnableMonitoring As Boolean
        Dim lEnableMonitoringFolder As Boolean
        Dim lField As String
        Dim lRelationAgentsRow As RelationAgentsRow
        Dim lUsingAgent As Boolean
        Dim lServerItem As QuaroTo.SPIServerItem
        Dim lSPIException As SPICommonLib.SPIException
        Dim lLogonPassword As String
        Dim lLogonName As String
        Dim lGenericLogon As FSPIGenericLogon
        Dim lRelationRulesRow As RelationRulesRow
        Dim lRelationAgentsRow2 As RelationAgentsRow
        Dim lRelationAgentsRows() As RelationAgentsRow
        Dim lRelationRulePathsRows() As RelationRulePathsRow
        Dim lRelationRulePathsRows2() As RelationRulePathsRow
        Dim lRelationRulesRow2 As RelationRulesRow
        Dim lSkipEvents As Boolean

        Try
            ' The sequence number returned here is handed to SPI_RoutinePop in Finally, so push
            ' and pop stay paired on every exit path, including the early Exit Sub statements
            ' below.
            lActivityLogTransactionSeq = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.mnuEditImport_Click", -2)

            If TreeView.ActiveNode Is Nothing Then
                Exit Sub
            End If

            Dim lTreeViewTag As TreeViewTag = DirectCast(TreeView.ActiveNode.Tag, TreeViewTag)
            ' Only the destination-folders and monitoring-folders property pages hold root paths,
            ' so any other node type makes the command do nothing.
            If lTreeViewTag.PropPageType <> SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.PPT_DEST_FOLDERS AndAlso lTreeViewTag.PropPageType <> SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.PPT_MON_FOLDERS Then
                Exit Sub
            End If

            'Verify can add or modify
            If (lTreeViewTag.Permissions And 1) = 0 Then
                ' Bit 1 of the node's Permissions is tested as the add-or-modify right; without it
                ' the user gets a message and no file is read.
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4028), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            ElseIf cmdApply.Enabled Then
                ' Import is refused while cmdApply is enabled. Finally calls RejectChanges on the
                ' shared tables, which rolls back any change pending there, not only this
                ' import's.
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4029), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If

            ''This is done this way to provide translation and dual pane viewing of the file types dlg
            lOpenFile = New OpenFileDialog
            With lOpenFile
                .AddExtension = True
                .CheckFileExists = True
                .CheckPathExists = True
                .DefaultExt = ".txt"
                .FileName = "PathList.txt"
                ' The filter is two localized messages joined by a pipe, the description|pattern
                ' form that OpenFileDialog.Filter expects; FilterIndex 1 selects that pair.
                lSB = New StringBuilder(128)
                lSB.Append(SPIMsgManager.SPI_Msg(3672))
                lSB.Append("|")
                lSB.Append(SPIMsgManager.SPI_Msg(1062))
                .Filter = lSB.ToString()
                .FilterIndex = 1
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                .Multiselect = False
                .Title = SPIMsgManager.SPI_Msg(3135)
                ' Cancelling the dialog disposes it and leaves before a file number is taken, so
                ' Finally skips FileClose because lFile is still 0.
                If .ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                    .Dispose()
                    Exit Sub
                End If
                lStorage = .FileName
            End With
            lOpenFile.Dispose()
            lOpenFile = Nothing

            'Ask if they want to delete all existing rows?
            lDeleteExisting = SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3673) & vbCrLf & vbCrLf & _
                                                            SPIMsgManager.SPI_Msg(3674) & SPIMsgManager.SPI_Msg(3675), _
                                                            MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel) = MsgBoxResult.Yes

            ' The value returned here identifies the status bar entry that Finally restores with
            ' SPI_SB_RESTORE.
            lProgressStatusBar = MSPIDesktop.cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPI_SB_RIGHT, SPIMsgManager.SPI_Msg(3166), -1, Cursors.WaitCursor, Nothing, Nothing, False)

            ''Read the file
            lRootNumber = 0
            ' FreeFile supplies a legacy VB file number. 0 is treated as failure, and Finally
            ' closes the file only when lFile is nonzero.
            lFile = FreeFile()
            If lFile = 0 Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3167), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If
            ' The file is opened read-only and shared with a 4096-byte buffer. Right after,
            ' FtpProfiles is initialised and refilled from the database so the profile names in
            ' the file are matched against current rows.
            FileOpen(lFile, lStorage, OpenMode.Input, OpenAccess.Read, OpenShare.Shared, 4096)
            ''Open the FTP Table if not open
            MSPIDesktop.cSyncDBAccess.DataAdapterInit(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles, False, False, "")
            ''Get it from the DB to insure latest data
            MSPIDesktop.cSyncDBAccess.DataAdapterFill(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles, False, 0)
            lRootPathsRow = Nothing
            ' Existing roots of this relation are loaded sorted by RootNumber, so the last element
            ' holds the highest number. The new-number rule below relies on this, and new rows are
            ' appended at the end to keep that order.
            lRootPathsRows = DirectCast( _
                                MSPIDesktop.cSyncDBAccess.Tables.RootPaths.Select( _
                                "RelationId=" & lTreeViewTag.RelationId.ToString, _
                                "RootNumber"), _
                                RootPathsRow())

            ' lRemainingRootNumbers is indexed directly by RootNumber, and a slot still True after
            ' the file is read marks a root to delete. It starts with one slot per existing row
            ' plus slot 0, and grows as higher numbers appear.
            ReDim lRemainingRootNumbers(lRootPathsRows.Length)

            ''If they want to delete all existing, flag them now
            If lDeleteExisting Then
                For Each lRootPathsRow In lRootPathsRows
                    ' Root numbers can exceed the row count when there are gaps. For example, rows
                    ' numbered 1, 2 and 7 give an initial upper bound of 3, so the array is grown
                    ' to 7 before slot 7 is marked.
                    If UBound(lRemainingRootNumbers) < lRootPathsRow.RootNumber Then
                        ReDim Preserve lRemainingRootNumbers(lRootPathsRow.RootNumber)
                    End If
                    lRemainingRootNumbers(lRootPathsRow.RootNumber) = True
                Next
            End If

            ''Now loop through the path file lines
            Do While Not EOF(lFile)
                ' Each line is trimmed first, so blank or whitespace-only lines and lines whose
                ' first non-blank character is an apostrophe are skipped.
                lLine = LineInput(lFile)
                lLine = Trim(lLine)

                ''Ignore empty and commented
                If Len(lLine) = 0 Then
                    ''Empty
                ElseIf Strings.Left(lLine, 1) = "'" Then
                    ''Commented or header ignore
                Else
                    ' lTransent keeps the whole line because the parse calls below take fields off
                    ' lLine one at a time; each validation message shows it.
                    lTransent = lLine ''Save for debugging
                    ' lColFlags restarts at PARENT_ONLY_EXISTS_PATH on every line, and the yes/no
                    ' columns OR further bits onto it.
                    lColFlags = SyncCommonLib.SyncCommon.RootPathFlags.PARENT_ONLY_EXISTS_PATH ''Default
                    ' Columns are read in this fixed tab-separated order: agent name, root path,
                    ' five yes/no switches, FTP login, FTP password, FTP profile name, connection
                    ' name, two more yes/no switches, agent login, agent password and server
                    ' alias.
                    lLPAgentName = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))
                    lRootPath = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))

                    ' Each yes/no column accepts 1, t, true, y, yes or 0, f, false, n, no in any
                    ' case. An empty field takes the column's default, and any other text aborts
                    ' the whole import after showing the line; here empty means off.
                    lField = SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab)
                    Select Case lField.ToLower()
                        Case "1", "t", "true", "y", "yes"
                            lColFlags = lColFlags Or SyncCommonLib.SyncCommon.RootPathFlags.EXISTS_NOT_REQUIRED_ON_TEMP_COPY_BACK
                        Case "0", "f", "false", "n", "no", ""
                        Case Else
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4031) & SPIMsgManager.SPI_Msg(4032) & vbCrLf & _
                                                        SPIMsgManager.SPI_Msg(4033) & vbCrLf & _
                                                        lTransent, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                    End Select

                    ' Empty means off for TEMPORARY_TARGET_ON_MAIN_TARGET as well.
                    lField = SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab)
                    Select Case lField.ToLower()
                        Case "1", "t", "true", "y", "yes"
                            lColFlags = lColFlags Or SyncCommonLib.SyncCommon.RootPathFlags.TEMPORARY_TARGET_ON_MAIN_TARGET
                        Case "0", "f", "false", "n", "no", ""
                        Case Else
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4034) & SPIMsgManager.SPI_Msg(4032) & vbCrLf & _
                                                        SPIMsgManager.SPI_Msg(4033) & vbCrLf & _
                                                        lTransent, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                    End Select

                    '   ProcessSubfolder?
                    lField = SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab)
                    ' Unlike the first two switches, an empty field here counts as yes, so
                    ' subfolders are processed unless the file says otherwise.
                    Select Case lField.ToLower()
                        Case "1", "t", "true", "y", "yes", ""
                            lColFlags = lColFlags Or SyncCommonLib.SyncCommon.RootPathFlags.PROCESS_SUBFOLDERS
                        Case "0", "f", "false", "n", "no"
                        Case Else
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4035) & SPIMsgManager.SPI_Msg(4032) & vbCrLf & _
                                                        SPIMsgManager.SPI_Msg(4033) & vbCrLf & _
                                                        lTransent, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                    End Select

                    ' Monitoring of the root is on by default. Every accepted branch assigns
                    ' lEnableMonitoring, so no value carries over from the previous line.
                    lField = SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab)
                    Select Case lField.ToLower()
                        Case "1", "t", "true", "y", "yes", ""
                            lEnableMonitoring = True
                        Case "0", "f", "false", "n", "no"
                            lEnableMonitoring = False
                        Case Else
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4036) & SPIMsgManager.SPI_Msg(4032) & vbCrLf & _
                                                        SPIMsgManager.SPI_Msg(4033) & vbCrLf & _
                                                        lTransent, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                    End Select

                    ' Empty means yes here as well, so CREATE_HYBRID_FOLDERS is set unless the
                    ' column says no.
                    lField = SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab)
                    Select Case lField.ToLower()
                        Case "1", "t", "true", "y", "yes", ""
                            lColFlags = lColFlags Or SyncCommonLib.SyncCommon.RootPathFlags.CREATE_HYBRID_FOLDERS
                        Case "0", "f", "false", "n", "no"
                        Case Else
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4035) & SPIMsgManager.SPI_Msg(4032) & vbCrLf & _
                                                        SPIMsgManager.SPI_Msg(4033) & vbCrLf & _
                                                        lTransent, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                    End Select

                    ' These text columns are trimmed. Login and password are encoded with
                    ' TranslateTo only when written to the root row, and the profile name is
                    ' turned into an id further down.
                    lLogin = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))
                    lPassword = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))
                    lFtpProfileName = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))
                    lConnectionName = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))

                    ' Empty means no for SOURCE_FILTERS_ON_MISSING_DEST_FILES.
                    lField = SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab)
                    Select Case lField.ToLower()
                        Case "1", "t", "true", "y", "yes"
                            lColFlags = lColFlags Or SyncCommonLib.SyncCommon.RootPathFlags.SOURCE_FILTERS_ON_MISSING_DEST_FILES
                        Case "0", "f", "false", "n", "no", ""
                        Case Else
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4037) & SPIMsgManager.SPI_Msg(4032) & vbCrLf & _
                                                        SPIMsgManager.SPI_Msg(4033) & vbCrLf & _
                                                        lTransent, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                    End Select

                    ' lEnableMonitoringFolder marks this line's root as the preferred monitoring
                    ' path for the rules; empty means no.
                    lField = SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab)
                    Select Case lField.ToLower()
                        Case "1", "t", "true", "y", "yes"
                            lEnableMonitoringFolder = True
                        Case "0", "f", "false", "n", "no", ""
                            lEnableMonitoringFolder = False
                        Case Else
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4038) & SPIMsgManager.SPI_Msg(4032) & vbCrLf & _
                                                        SPIMsgManager.SPI_Msg(4033) & vbCrLf & _
                                                        lTransent, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                    End Select

                    ' Agent credentials from the file are used only when the server item has none
                    ' stored yet.
                    lAgentLogin = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))
                    lAgentPassword = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))
                    lServerAlias = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(lLine, vbTab))

                    ' A non-empty agent name ties the root to a remote agent whose server item
                    ' supplies lAgentId. An empty name uses the local agent with AgentId 0.
                    If Len(lLPAgentName) > 0 Then
                        ''Add a ServerRow if none
                        lServerItem = MSPIDesktop.ServerSet.AddServer(lLPAgentName, lServerAlias, "", Nothing, Nothing, False, 0, True)

                        ' The flag is OR'ed in, so the server item keeps its existing flags.
                        lServerItem.Flags = (lServerItem.Flags Or QuaroTo.SPIServerItem.ServersFlags.SERVER_USES_FTP_PROFILE_FOR_AGENT)

                        ' Credentials come from the file only if none are stored and both login
                        ' and password are present. The login is encoded with key 1 and the
                        ' password with key 2, the same pairing used when they are decoded below.
                        If (Len(lServerItem.AgentReg1) = 0) AndAlso Len(lAgentLogin) > 0 AndAlso Len(lAgentPassword) > 0 Then
                            lServerItem.AgentReg1 = SPICrypto.Symmetric.TranslateTo(lAgentLogin, 1)
                            lServerItem.AgentReg2 = SPICrypto.Symmetric.TranslateTo(lAgentPassword, 2)
                        End If

                        ''No agent logon known; put up the dialog and see if user enters a valid one.
                        If Len(lServerItem.AgentReg1) = 0 Then
                            ' With no stored credentials the logon dialog is shown under an arrow
                            ' cursor. Cancelling it aborts the whole import, while confirming
                            ' stores the encoded entries and restores the wait cursor.
                            Cursor.Current = Cursors.Arrow
                            lProgressDesc = String.Format(SPIMsgManager.SPI_Msg(3168), lLPAgentName)
                            lGenericLogon = New FSPIGenericLogon
                            lLogonName = SPICrypto.Symmetric.TranslateFrom(lServerItem.AgentReg1, 1)
                            lLogonPassword = SPICrypto.Symmetric.TranslateFrom(lServerItem.AgentReg2, 2)
                            lGenericLogon.ShowForm(lLogonName, lLogonPassword, False, lProgressDesc, False)
                            If lGenericLogon.Cancel Then
                                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4039), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                lGenericLogon.Dispose()
                                lGenericLogon = Nothing
                                Exit Sub
                            End If
                            lServerItem.AgentReg1 = SPICrypto.Symmetric.TranslateTo(lLogonName, 1)
                            lServerItem.AgentReg2 = SPICrypto.Symmetric.TranslateTo(lLogonPassword, 2)
                            Cursor.Current = Cursors.WaitCursor
                            lGenericLogon.Dispose()
                            lGenericLogon = Nothing
                        End If

                        ' The access name defaults to the server alias when one is given,
                        ' otherwise to the agent name, and is left alone once set.
                        If Len(lServerItem.AgentAccessName) = 0 Then
                            lServerItem.AgentAccessName = lLPAgentName
                            If Len(lServerAlias) > 0 Then lServerItem.AgentAccessName = lServerAlias
                        End If
                        ' lAgentId is the server item's ServerId. It stays set even if connecting
                        ' fails below, so the root row is still tied to that agent.
                        lAgentId = lServerItem.ServerId
                        ' AttachAgent receives the stored encoded credentials and the port from
                        ' the server item; ConnectAgentToSession then reports success through lOK.
                        lSPIAgentItem = MSPIDesktop.AgentSet.AttachAgent(lServerItem.ServerName, lServerItem.AgentAccessName, lServerItem.PortNumber, _
                                            lServerItem.ServerId, System.Guid.Empty, lAgentGuid, True, lServerItem.AgentReg1, lServerItem.AgentReg2, -1, Nothing)
                        lSPIException = MSPIDesktop.AgentSet.ConnectAgentToSession(lSPIAgentItem, lOK, False, True, "")
                        ' On a successful connect the server's PrivilegesEnabled is reset to
                        ' WPR_NONE.
                        If lOK Then lServerItem.PrivilegesEnabled = SPIAgentSetLib.SPIAgentItem.TokenPrivileges.WPR_NONE
                        lUsingAgent = lSPIAgentItem.LoggedOntoAgent
                        ' If the agent did not log on, the user chooses. No ends the import; Yes
                        ' continues with lSPIAgentItem cleared, so the path is parsed without an
                        ' agent and no agent access name is used as the root server's alias.
                        If Not lUsingAgent Then
                            If SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(4040), lLPAgentName) & _
                                    SPIMsgManager.SPI_Msg(4041), MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel) _
                                    = MsgBoxResult.No Then
                                Exit Sub
                            End If
                            lSPIAgentItem = Nothing
                        End If
                    Else
                        ' Local roots use the local agent for path parsing and AgentId 0 in every
                        ' table row written below.
                        lSPIAgentItem = MSPIDesktop.AgentSet.LocalAgent
                        lAgentId = 0
                    End If

                    ' ParsePath splits lRootPath into lSPIPathParts, which supplies the server
                    ' name and the UNC and FTP indicators used next.
                    MSPIDesktop.ServerSet.ParsePath(lRootPath, lSPIPathParts, lSPIAgentItem, True, True, False, False)

                    lTempPath = ""
                    ' For a path that is neither UNC nor FTP, the alias passed to AddServer is the
                    ' agent's access name; UNC and FTP paths get an empty alias.
                    If Not lSPIPathParts.IsUNC AndAlso Not lSPIPathParts.IsFTP AndAlso lSPIAgentItem IsNot Nothing Then
                        lTempPath = lSPIAgentItem.AgentAccessName
                    End If

                    ' AddServer registers the server that owns the root, with the FTP indicator
                    ' and agent. Its ServerId becomes the root row's ServerId and an input to the
                    ' security calculation.
                    lRootServerItem = MSPIDesktop.ServerSet.AddServer( _
                                lSPIPathParts.ServerName, _
                                lTempPath, _
                                "", _
                                Nothing, _
                                lSPIAgentItem, _
                                lSPIPathParts.IsFTP, _
                                0, _
                                True)

                    lServerId2 = lRootServerItem.ServerId

                    ' RootRefCount is raised for every imported line, including lines that update
                    ' an existing root.
                    lRootServerItem.RootRefCount = lRootServerItem.RootRefCount + 1

                    ' Server changes are written through ServerSet here, once per line, separately
                    ' from the SaveDBTables call at the end.
                    MSPIDesktop.ServerSet.UpdateDatabase()

                    ''Get profile id for corresp name
                    lFtpProfileId = 0
                    ' Single quotes in the profile name are doubled so the DataTable.Select
                    ' literal stays valid; for example, a'b becomes 'a''b'.
                    If Len(lFtpProfileName) > 0 Then
                        lFtpProfilesRows = _
                            DirectCast(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles.Select( _
                            "FTPName='" & Replace(lFtpProfileName, "'", "''") & _
                            "'"), FtpProfilesRow())

                        ' An unknown profile name only warns, and the root is still written with
                        ' FtpProfileID 0.
                        If lFtpProfilesRows.Length = 0 Then
                            SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3169), lFtpProfileName) & _
                                String.Format(SPIMsgManager.SPI_Msg(3170), lRootPath), _
                                MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(3001), MsgBoxResult.Cancel)
                        Else
                            lFtpProfileId = lFtpProfilesRows(0).FtpProfileID
                        End If
                    End If

                    ''Loop thru the paths looking for a match
                    lFound = False
                    ' An existing root is matched by AgentId plus a case-insensitive path
                    ' comparison. A match reuses its RootNumber and row, and when unlisted roots
                    ' are being removed its slot is cleared so it survives.
                    For Each lRootPathsRow In lRootPathsRows
                        ''AgentId and path are unique
                        If lAgentId = lRootPathsRow.AgentId AndAlso StrComp(lRootPath, lRootPathsRow.RootPath, CompareMethod.Text) = 0 Then
                            lFound = True
                            lRootNumber = lRootPathsRow.RootNumber
                            If lDeleteExisting Then
                                lRemainingRootNumbers(lRootNumber) = False
                            End If

                            Exit For
                        End If
                    Next

                    If Not lFound Then
                        ' A new root gets one more than the highest number, or 1 for an empty
                        ' relation. For example, existing roots 1, 2 and 7 give 8, and the next
                        ' new line gives 9 because each added row is appended to lRootPathsRows.
                        If lRootPathsRows.Length = 0 Then
                            lRootNumber = 1
                        Else
                            lRootNumber = lRootPathsRows(UBound(lRootPathsRows)).RootNumber + 1
                        End If

                        ' The new row stays detached until every column below is filled; the
                        ' RowState test afterwards uses that to tell a new root from an updated
                        ' one.
                        lRootPathsRow = MSPIDesktop.cSyncDBAccess.Tables.RootPaths.NewRootPathsRow()
                    End If
                    With lRootPathsRow
                        .AgentId = lAgentId
                        .ConnectionName = lConnectionName
                        .ConnectionName2 = String.Empty
                        ' DateChecked, the volume columns and ZoneAdj are reset on every import,
                        ' for both new and existing rows.
                        .DateChecked = #1/1/1900#
                        .EnableMonitoring = lEnableMonitoring
                        .Flags = lColFlags
                        .FtpProfileID = lFtpProfileId
                        .FtpRegister1 = SPICrypto.Symmetric.TranslateTo(lLogin, 1)
                        .FtpRegister2 = SPICrypto.Symmetric.TranslateTo(lPassword, 2)
                        .LastAlterDate = Date.UtcNow
                        .LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
                        .LastVolumeName = String.Empty
                        .LastVolumeSerial = 0
                        .RelationId = lTreeViewTag.RelationId
                        .RootNumber = lRootNumber
                        .RootPath = lRootPath
                        ' Security is computed from the relation, root number, root server, agent
                        ' and flags, so it must be set after all those values are known.
                        .Security = MSPIDesktop.cSyncCommon.RootPaths_Security_Calc(lTreeViewTag.RelationId, lRootNumber, lServerId2, lAgentId, lColFlags)
                        .ServerId = lServerId2
                        .ZoneAdj = 0
                    End With
                    If lRootPathsRow.RowState = DataRowState.Detached Then
                        MSPIDesktop.cSyncDBAccess.Tables.RootPaths.AddRootPathsRow(lRootPathsRow)
                        ''Add it to our flag list
                        ReDim Preserve lRootPathsRows(UBound(lRootPathsRows) + 1)
                        ' Appending the new row keeps the list sorted for numbering. It also lets
                        ' a repeated line in the same file match this row instead of creating a
                        ' duplicate.
                        lRootPathsRows(UBound(lRootPathsRows)) = lRootPathsRow
                        ' Growing the deletion array to the new number keeps later indexing in
                        ' range. The new slot defaults to False, so roots added by the import are
                        ' never deleted.
                        ReDim Preserve lRemainingRootNumbers(lRootNumber)
                    End If

                    ''Save to set MonitoringFolder col in the rule paths
                    If lEnableMonitoringFolder Then
                        ' When several lines set the monitoring-folder column, the last one read
                        ' wins.
                        lRootNumberMonFolder = lRootNumber
                    End If

                    ''If this relation/root path isn't already on the folder lists; add it to each rule
                    If Not lFound Then
                        ' A brand-new root is attached to every rule of the relation as a plain
                        ' path (Action 5, Flags 1). The per-rule pass after the loop picks which
                        ' path becomes the monitoring one.
                        lRelationRulesRows = DirectCast( _
                                           MSPIDesktop.cSyncDBAccess.Tables.RelationRules.Select( _
                                           "RelationId=" & lTreeViewTag.RelationId.ToString, _
                                           "RuleNumber"), _
                                           RelationRulesRow())

                        For Each lRelationRulesRow In lRelationRulesRows
                            lRelationRulePathsRow = MSPIDesktop.cSyncDBAccess.Tables.RelationRulePaths.NewRelationRulePathsRow()
                            With lRelationRulePathsRow
                                .Action = 5
                                .Flags = 1
                                .LastAlterDate = Date.UtcNow
                                .LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
                                .RelationId = lTreeViewTag.RelationId
                                .RootNumber = lRootNumber
                                .RuleNumber = lRelationRulesRow.RuleNumber
                            End With
                            MSPIDesktop.cSyncDBAccess.Tables.RelationRulePaths.AddRelationRulePathsRow(lRelationRulePathsRow)
                        Next
                    End If

                    ' Each agent used by an imported root, including AgentId 0 for local roots,
                    ' needs one RelationAgents row per relation; one is created with empty
                    ' credentials only if missing.
                    lRelationAgentsRow = MSPIDesktop.cSyncDBAccess.Tables.RelationAgents.FindByRelationIdAgentId(lTreeViewTag.RelationId, lAgentId)
                    If lRelationAgentsRow Is Nothing Then
                        lRelationAgentsRow = MSPIDesktop.cSyncDBAccess.Tables.RelationAgents.NewRelationAgentsRow()
                        With lRelationAgentsRow
                            .AgentId = lAgentId
                            .AgentReg1 = ""
                            .AgentReg2 = ""
                            .Flags = 0
                            .LastAlterDate = Date.UtcNow
                            .LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
                            .RelationId = lTreeViewTag.RelationId
                        End With
                        MSPIDesktop.cSyncDBAccess.Tables.RelationAgents.AddRelationAgentsRow(lRelationAgentsRow)
                    End If

                End If
            Loop

            ''We may need to delete all root/rule rows not in the file
            If lDeleteExisting Then
                ' Slots still True belong to roots that existed before the import and were not
                ' named in the file. The loop starts at 1, so slot 0 is never examined.
                For lRootInx = 1 To UBound(lRemainingRootNumbers)
                    If lRemainingRootNumbers(lRootInx) Then
                        ' The root's rule paths are deleted before the root row itself.
                        lRelationRulePathsRows = DirectCast( _
                                        MSPIDesktop.cSyncDBAccess.Tables.RelationRulePaths.Select( _
                                        "RelationId=" & lTreeViewTag.RelationId.ToString & " AND RootNumber=" & lRootInx.ToString, _
                                        "RuleNumber"), _
                                        RelationRulePathsRow())

                        For Each lRelationRulePathsRow In lRelationRulePathsRows
                            lRelationRulePathsRow.Delete()
                        Next
                        lRootPathsRow = MSPIDesktop.cSyncDBAccess.Tables.RootPaths.FindByRelationIdRootNumber(lTreeViewTag.RelationId, CShort(lRootInx))
                        If Not lRootPathsRow Is Nothing Then
                            lRootPathsRow.Delete()
                        End If
                    End If
                Next
                ' RelationAgents rows whose agent has no root left in the relation are removed.
                ' DataTable.Select returns current rows only, so roots deleted just above no
                ' longer count.
                lRelationAgentsRows = DirectCast( _
                            MSPIDesktop.cSyncDBAccess.Tables.RelationAgents.Select( _
                            "RelationId=" & CStr(lTreeViewTag.RelationId)), _
                            RelationAgentsRow())

                For Each lRelationAgentsRow2 In lRelationAgentsRows
                    lRootPathsRows = DirectCast( _
                                        MSPIDesktop.cSyncDBAccess.Tables.RootPaths.Select( _
                                        "RelationId=" & CStr(lTreeViewTag.RelationId) & _
                                        " and AgentId=" & CStr(lRelationAgentsRow2.AgentId)), _
                        RootPathsRow())

                    If lRootPathsRows.Length = 0 Then
                        lRelationAgentsRow2.Delete()
                    End If
                Next
            End If

            ' This pass runs on every import, whether or not rows were deleted. It checks each
            ' rule of the relation against its paths, ordered by RootNumber.
            lRelationRulesRows = DirectCast( _
                MSPIDesktop.cSyncDBAccess.Tables.RelationRules.Select( _
                "RelationId=" & lTreeViewTag.RelationId.ToString, _
                 "RuleNumber"), _
                RelationRulesRow())

            For Each lRelationRulesRow2 In lRelationRulesRows
                ' Bit &H10000 is OR'ed into each rule's Flags before its paths are checked.
                lRelationRulesRow2.Flags = lRelationRulesRow2.Flags Or &H10000
                ' lInx records the root number chosen as this rule's monitoring path; 0 means none
                ' yet.
                lInx = 0
                lRelationRulePathsRows2 = DirectCast( _
                    MSPIDesktop.cSyncDBAccess.Tables.RelationRulePaths.Select( _
                    "RelationId=" & lTreeViewTag.RelationId.ToString & _
                    " and RuleNumber=" & lRelationRulesRow2.RuleNumber.ToString, _
                     "RootNumber"), _
                    RelationRulePathsRow())

                Select Case lRelationRulesRow2.Method
                    ' These methods need at least two paths. Fewer aborts the import, and Finally
                    ' discards every table change made.
                    Case 1, 4, 5, 6, 9, 11, 12, 13, 14, 15
                        If lRelationRulePathsRows2.Length < 2 Then
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4042) & SPIMsgManager.SPI_Msg(4043), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                        Else
                            For Each lRelationRulePathsRow In lRelationRulePathsRows2
                                With lRelationRulePathsRow
                                    ' With a monitoring folder named in the file, every path is
                                    ' reset to Flags 1 and Action 5, and only the matching root
                                    ' gets bit 1 cleared and Action 4. For example, roots 1, 3 and
                                    ' 4 with folder 3 leave 3 at Action 4 and the others at Action
                                    ' 5.
                                    If lRootNumberMonFolder > 0 Then
                                        .Flags = 1
                                        .Action = 5

                                        ''Find the monitoring folder (we can only have one per rulenumber)
                                        If .RootNumber = lRootNumberMonFolder Then
                                            .Flags = .Flags And Not 1
                                            lInx = .RootNumber
                                            .Action = 4
                                        End If
                                    Else
                                        ' Without one, an existing path whose bit 1 is already
                                        ' clear is kept as the monitoring path; the last such path
                                        ' in root order sets lInx.
                                        If (.Flags And 1) = 0 Then
                                            lInx = .RootNumber
                                        End If
                                    End If
                                End With
                            Next
                        End If

                        ''If none found, then use the 1st
                        If lInx = 0 Then
                            ' If no path qualified, including when the named monitoring root is
                            ' not on this rule, the lowest-numbered path becomes the monitoring
                            ' one. The list has at least two rows here, because shorter lists
                            ' exited above.
                            With lRelationRulePathsRows2(0)
                                .Flags = .Flags And Not 1
                                .Action = 4
                            End With
                            ' lSkipAlertMessage limits this notice to once per import, even when
                            ' several rules fall back.
                            If Not lSkipAlertMessage Then
                                lSkipAlertMessage = True
                                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4044) & SPIMsgManager.SPI_Msg(4045), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            End If
                        End If
                    ' Methods 7 and 8 need only one path; fewer aborts the import.
                    Case 7, 8
                        If lRelationRulePathsRows2.Length < 1 Then
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4046) & SPIMsgManager.SPI_Msg(4043), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                        End If
                    ' Any other method also needs at least two paths.
                    Case Else
                        'Show error msg and exit
                        If lRelationRulePathsRows2.Length < 2 Then
                            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4042) & SPIMsgManager.SPI_Msg(4043), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Sub
                        End If
                End Select

            Next

            ' Saving is reached only after every line and every rule has passed its checks.
            SaveDBTables()

            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4047), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

        Catch lEx As Exception
            ' An unexpected error is reported and all pending table changes are rejected before
            ' Finally runs.
            MSPIDesktop.AssertDebugNotify(lEx, "", MsgBoxStyle.Critical)
            MSPIDesktop.cSyncDBAccess.Tables.RejectChanges()
        Finally
            ''Close file if open
            If lFile <> 0 Then FileClose(lFile)
            ' RejectChanges runs on every exit, after a save as well as after an abort.
            MSPIDesktop.cSyncDBAccess.Tables.RejectChanges()
            DragBoxFromMouseDown = Rectangle.Empty
            ' Restores the status bar entry taken with lProgressStatusBar at the start.
            MSPIDesktop.cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPI_SB_RESTORE, "", lProgressStatusBar, Nothing, Nothing, Nothing, False)
            TreeView.Focus()
            ''Turn events off
            lSkipEvents = PropClass.SkipEvents
            ' PropClass.SkipEvents is saved and forced True around RefreshTree so the rebuild
            ' raises no property events, then set back to the saved value.
            PropClass.Refresh()
            PropClass.SkipEvents = True
            RefreshTree(False, True, False)
            ''Turn events back on
            PropClass.SkipEvents = lSkipEvents
            ' Closes the routine scope opened by SPI_RoutinePush at the start.
            SPIMsgManager.cSPI.SPI_RoutinePop(lActivityLogTransactionSeq)
        End Try
    End Sub

End Class
