' Modal dialog that lets the user pick or type a folder path for a synchronization root, or tick
' subfolders for a rule, and hands the result back to its caller. GetFolder copies a RootPaths row
' into form fields, builds the agent list and option checkboxes, shows the form, and on OK writes
' the fields back and stamps the row only when something changed. GetSubFolders switches to a
' checkbox tree built from rule paths and returns the mask text. The tree fills lazily: LoadTree
' builds the top level for the chosen agent, TreeView_AfterExpand enumerates children on demand,
' and GetNodeFromPath with GetShareNode walks and expands nodes to match a typed path. Shared
' flags such as SkipEvents, SelectRuleSubdirs and PrevSelAgent stop programmatic changes to the
' tree, text box and agent combo from re-running handler logic.
Option Explicit On

Imports SyncDBLib
Imports SPICommonLib.SPICommon
Imports SyncUtilLib
Imports SPILicenseLib
Imports System.IO
Imports SyncAsyncMsgsLib
Imports System.Windows.Forms

Friend Class FSPIBrowseFolder
	Inherits System.Windows.Forms.Form

    Const ModuleName As String = "FSPIBrowseFolder"

    Public StripRoot As Boolean

    Private ConnectionName As String
    ''' <summary>
    ''' Root option bits loaded from and written back to RootInfo.Flags: &amp;H1 UNC format, &amp;H2
    ''' create folder, &amp;H8 ignore case, &amp;H10 permissions, &amp;H20 drop connection, &amp;H40
    ''' set when volume-change verification is off, &amp;H80 copy created, &amp;H200 archive,
    ''' &amp;H400 remove unchanged archived files, &amp;H1000 absolute FTP path. Other bits pass
    ''' through untouched because every update uses Or or And Not.
    ''' </summary>
    Private FolderFlags As Integer
    Private EnableMonitor As Boolean
    Private FtpProfileId As Integer
    Private AgentId As Integer
    ''' <summary>
    ''' Server this root is counted against in RootRefCount; cmdOK_Click moves the count when the
    ''' path resolves to another server, and GetFolder returns the final value in RootInfo.ServerId.
    ''' </summary>
    Private ServerId As Integer
    ''' <summary>
    ''' Text of txtPath when it received focus, compared on Leave to decide whether reformatting is
    ''' needed.
    ''' </summary>
    Private SavedPath As String
    Private RootCount As Integer
    Private RootNodes() As Infragistics.Win.UltraWinTree.UltraTreeNode
    '******************************************************************************
    '* Arguments
    '******************************************************************************
    Private m_FolderPath As String
    Private m_DisplayName As String
    ''' <summary>
    ''' Set only when cmdOK_Click completes; read by Cancel, and cleared again by GetFolder when OK
    ''' produced no change.
    ''' </summary>
    Private m_ReturnData As Boolean
    '******************************************************************************
    'Local variables used when filling in the tree view with directories
    '******************************************************************************
    Private SelectRuleSubdirs As Boolean                        'True if we are selecting rule subdirs
    ''' <summary>
    ''' RulePaths and PathAgents are parallel arrays handed to Browse_Create in rule-subdirectory
    ''' mode; GetFolder resets them to a single "\" entry with agent 0.
    ''' </summary>
    Private RulePaths() As String                               'List of rule directories to display
    Private PathAgents() As Integer                             'To hold the agent associated with each rule path below
    '******************************************************************************
    'Used to bypass control event when we set values that are not result of
    'user interaction with the control
    '******************************************************************************
    Private SkipEvents As Boolean
    '******************************************************************************
    'The server item in question.  This may be a NT or Netware server
    '******************************************************************************
    Private m_SvrItem As QuaroTo.SPIServerItem
	''' <summary>
	''' Agent credentials kept in their TranslateTo form (key 1 for the user, key 2 for the
	''' password); they are decrypted only to fill the logon dialog and the user label.
	''' </summary>
	Private AgentEncryptUser As String
	Private AgentEncryptPW As String
	Private AgentFlags As Integer
	''' <summary>
	''' Server id whose tree is loaded; -2 means none, so the next agent selection always reloads
	''' the tree.
	''' </summary>
	Private PrevSelAgent As Integer                             'Previous selected agent combo item
	'******************************************************************************
	' Private Local variables
	'******************************************************************************
    Private clsAgent As SPIAgentSetLib.SPIAgentItem
    Private clsBrowse As SyncBrowse
    Private clsRuleMasks As SPIRuleMasks
    Private ProcessSubfolders As Boolean
    ''' <summary>
    ''' Set when the caller's Options or the license lock the archive checkbox, so later tab changes
    ''' keep it disabled.
    ''' </summary>
    Private DisableArchive As Boolean
    '******************************************************************************
    ' Constants
    '******************************************************************************
    Const CLSID_MyComputer As String = "E04FD020EA3A6910A2D808002B30309D"
#Region " Event Routines "
	''' <summary>
	''' Handles a new agent choice: value -1 opens server settings and rebuilds the list, value 0
	''' maps to the local agent's server id, and any other value is a server id whose tree is loaded
	''' unless it is already shown.
	''' </summary>
	Private Sub comboAgents_SelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles comboAgents.SelectionChanged
        ' Guards against re-entry, for example when LoadAgentList changes the selection inside the
        ' settings branch below.
        Static InProcess As Boolean
        '******************************************************************************
        ' This routine occurs when the user selects a new agent to browse on
        '******************************************************************************
        Dim ndx As Integer
        Dim Rtn As Integer

        If InProcess Then Exit Sub
        InProcess = True

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".comboAgents_SelectionChanged", -2)
            ' No entry selected: clear the tree and reset PrevSelAgent to -2 so any later choice
            ' reloads. Exit Sub still runs the Finally block, which clears InProcess.
            If comboAgents.SelectedIndex = -1 Then
                TreeView.Nodes.Clear()
                PrevSelAgent = -2
                cSPI.SPIMsgBox(SPI_Msg(1005), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If

            '------------------------------------------------------------------------
            ' Display a form that allows them to configure the actual agents
            '------------------------------------------------------------------------
            If CInt(comboAgents.SelectedItem.DataValue) = -1 Then
                Dim frmServerSettings As New FSPIServerSettings
                frmServerSettings.ShowDialog(Me)

                ' Rebuilding the list restores the previously loaded agent; a nested
                ' SelectionChanged is ignored by InProcess, so this call goes on to read the new
                ' selection itself.
                LoadAgentList(PrevSelAgent)
                frmServerSettings.Dispose()
                frmServerSettings = Nothing

                ' Index 0 is the configure entry, so landing on it or on nothing leaves no agent
                ' to browse.
                If comboAgents.SelectedIndex <= 0 Then
                    TreeView.Nodes.Clear()
                    PrevSelAgent = -2
                    Exit Sub
                End If
            End If
            '------------------------------------------------------------------------
            ' Load the agent specified by server id contained in the list entry
            '------------------------------------------------------------------------
            ndx = CInt(comboAgents.SelectedItem.DataValue)
            If ndx = 0 Then
                ndx = MSPIDesktop.AgentSet.LocalAgent.ServerId
            End If

            ' Reloading is skipped when the same server is picked again, which keeps the expanded
            ' tree; LoadTree records the new id in PrevSelAgent.
            If ndx <> PrevSelAgent Then
                LoadTree(ndx)
            End If

        Catch e As Exception

            AssertDebugNotify(e, "", MsgBoxStyle.Critical)

        Finally
            InProcess = False
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

	''' <summary>
	''' Only reformats the path; the actual local-to-UNC conversion happens in cmdOK_Click, which
	''' passes chkUNCFormat.Checked. The Visible check keeps the handler quiet while
	''' DisplayPathOptions sets the checkbox before the dialog is shown.
	''' </summary>
	Private Sub chkUNCFormat_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUNCFormat.CheckStateChanged

        If Not Visible Then Exit Sub
        UpdateFolderPath(False)

    End Sub
	'*****************************************************************************************************************************
	'*****************************************************************************************************************************

    Private Sub comboConnectionName_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles comboConnectionName.SelectionChanged
        '******************************************************************************
        ' Don't allow disconnect to other agents when saving connections
        '******************************************************************************

        chkConnectionDrop.Enabled = comboConnectionName.SelectedIndex > 0

    End Sub

	''' <summary>
	''' Edits the agent credentials: decrypts the stored pair, shows the logon dialog with them, and
	''' re-encrypts NtUserId and Password only when the dialog was not cancelled. The user label is
	''' refreshed from NtUserId either way.
	''' </summary>
	Private Sub cmdAgentLogon_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAgentLogon.Click
		Dim frmGenericLogon As FSPIGenericLogon

		frmGenericLogon = New FSPIGenericLogon
		frmGenericLogon.Text = SPI_Msg(1006)
		Dim NtUserId As String
		Dim Password As String

        NtUserId = SPICrypto.Symmetric.TranslateFrom(AgentEncryptUser, 1)
		Password = SPICrypto.Symmetric.TranslateFrom(AgentEncryptPW, 2)

		frmGenericLogon.ShowForm(NtUserId, Password, False, "", False)
		' An empty user id shows a stock message instead of a blank label.
		If Len(NtUserId) = 0 Then
			txtAgentUserId.Text = SPI_Msg(7)
		Else
			txtAgentUserId.Text = NtUserId
		End If

		If Not frmGenericLogon.Cancel Then
			AgentEncryptUser = SPICrypto.Symmetric.TranslateTo(NtUserId, 1)
			AgentEncryptPW = SPICrypto.Symmetric.TranslateTo(Password, 2)
		End If

		frmGenericLogon.Dispose()
		frmGenericLogon = Nothing
	End Sub

	''' <summary>
	''' Rebuilds the tree for the selected agent and then walks it to the typed path.
	''' GetNodeFromPath clears SkipEvents in its Finally before calling TreeView_Click, so the found
	''' node still rewrites txtPath.
	''' </summary>
	Private Sub cmdExpand_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExpand.Click
        Dim Rtn As Integer
        Dim ndx As Integer

        '******************************************************************************
        ' This routine occurs when the user wants to load a Path into a tree view
        '******************************************************************************
        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.cmdExpand_Click", -2)
            If Len(txtPath.Text) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(834), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If
            '------------------------------------------------------------------------
            ' Load the agent specified by server id contained in the list entry
            '------------------------------------------------------------------------
            ndx = CInt(comboAgents.SelectedItem.DataValue)
            If ndx = 0 Then
                ndx = MSPIDesktop.AgentSet.LocalAgent.ServerId
            End If

            LoadTree(ndx)

            SkipEvents = True
            GetNodeFromPath(txtPath.Text, 1, True, True, Nothing)
            SkipEvents = False

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try


    End Sub

	''' <summary>
	''' Edits the browse credentials held on MSPIDesktop rather than on this form, so the change
	''' reaches GetFolder's write-back into FtpRegister1 and FtpRegister2.
	''' </summary>
	Private Sub cmdLogon_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLogon.Click
		Dim frmGenericLogon As FSPIGenericLogon

        Try

            frmGenericLogon = New FSPIGenericLogon
            frmGenericLogon.Text = SPI_Msg(1008)
            Dim NtUserId As String
            Dim Password As String

            NtUserId = SPICrypto.Symmetric.TranslateFrom(MSPIDesktop.BrowseUserId, 1)
            Password = SPICrypto.Symmetric.TranslateFrom(MSPIDesktop.BrowsePswd, 2)

            frmGenericLogon.ShowForm(NtUserId, Password, True, "", False)
            If Not frmGenericLogon.Cancel Then
                txtUserId.Text = NtUserId
                ' With no user id the label shows a stock text: one for ftp: paths, another when
                ' only a password is set; otherwise it stays empty.
                If Len(NtUserId) = 0 Then
                    If StrComp(Strings.Left(txtPath.Text, 4), "ftp:", vbTextCompare) = 0 Then
                        txtUserId.Text = SPI_Msg(385)
                    ElseIf Len(Password) > 0 Then
                        txtUserId.Text = SPI_Msg(1009)
                    End If
                End If
                MSPIDesktop.BrowseUserId = SPICrypto.Symmetric.TranslateTo(NtUserId, 1)
                MSPIDesktop.BrowsePswd = SPICrypto.Symmetric.TranslateTo(Password, 2)
            End If
            frmGenericLogon.Dispose()
            frmGenericLogon = Nothing
        Catch ex As Exception

            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

        End Try

    End Sub

    ''' <summary>
    ''' Validates and commits the dialog. In folder mode it rejects empty, over-long or disallowed
    ''' FTP paths, normalizes the path, registers the server and moves reference counts, then packs
    ''' the checkboxes into FolderFlags and AgentFlags. In rule-subdirectory mode only the mask text
    ''' is normalized. m_ReturnData is set just before Close, so every Exit Sub leaves the dialog
    ''' open with Cancel still true.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim Rtn As Integer
        Dim CursorHold As Cursor
        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim BrowsePath As SPICommonLib.SPICommon.SPIPathParts
        Dim ServerItem As QuaroTo.SPIServerItem
        Dim PathName As String

        BrowsePath = New SPIPathParts
        Rtn = 0
        node = Nothing
        CursorHold = Cursor.Current

        Try
            Rtn = cSPI.SPI_RoutinePush(ModuleName & ".cmdOK_Click", -2)
            Cursor.Current = Cursors.WaitCursor
            System.Windows.Forms.Application.DoEvents()
            ' The form is disabled while work runs; Finally re-enables it on every exit path.
            Enabled = False

            If Len(Trim(txtPath.Text)) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(1035), MsgBoxStyle.Information, "", MsgBoxResult.Cancel)
                Exit Sub
            End If

            ' FTP paths are refused when StandAloneArchiveSync is licensed or the product is
            ' FILE_ARCHIVER, and when a remote agent (combo value above 0) is selected.
            If StrComp(Strings.Left(txtPath.Text, 4), "ftp:", vbTextCompare) = 0 Then
                If MSPIDesktop.cSyncLicense.StandAloneArchiveSync OrElse cSPI.SPI_ProductId = ProductIds.FILE_ARCHIVER Then
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(4055), cSPI.ProductName) + SPI_Msg(4056), MsgBoxStyle.Information, "", MsgBoxResult.Cancel)
                    Exit Sub
                End If
                ' Don't allow FTP paths with and agent connected to a path.
                If CInt(comboAgents.SelectedItem.DataValue) > 0 Then
                    cSPI.SPIMsgBox(SPI_Msg(1036), MsgBoxStyle.Information, "", MsgBoxResult.Cancel)
                    Exit Sub
                End If
            End If

            ' Normalizes txtPath into m_FolderPath; with the UNC box checked it also rewrites a
            ' local path through the selected agent.
            UpdateFolderPath(chkUNCFormat.Checked)
            '*******************************************************************************
            'This is the case of looking for sub dirs to exclude in synchronization.
            'Nothing is complete to store.  Those directories checked in the tree are
            '*******************************************************************************
            If SelectRuleSubdirs Then
            Else
                '*******************************************************************************
                'Reject paths that are too long
                '*******************************************************************************
                If (Len(m_FolderPath) > 255) AndAlso (Not SelectRuleSubdirs) Then
                    cSPI.SPIMsgBox(SPI_Msg(1037), MsgBoxStyle.Information, "", MsgBoxResult.Cancel)
                    Exit Sub
                End If
                m_DisplayName = ""
                If node IsNot Nothing Then
                    m_DisplayName = node.Text
                End If

                '******************************************************************************
                'Parse the folder path into components so a server name can be obtained.
                '******************************************************************************
                MSPIDesktop.ServerSet.ParsePath(txtPath.Text, BrowsePath, clsAgent, True, True, False, True)
                If Len(BrowsePath.ServerName) > 0 Then
                    PathName = ""
                    '******************************************************************************
                    'For local paths,the agent access name is agent name.
                    '******************************************************************************
                    If (Not BrowsePath.IsUNC) AndAlso (Not BrowsePath.IsFTP) Then
                        ' Local paths are registered with the agent's access name; UNC and FTP
                        ' paths pass an empty one.
                        PathName = clsAgent.AgentAccessName
                    End If
                    '******************************************************************************
                    'Insert the server name and agent name into the server set
                    '******************************************************************************
                    ServerItem = MSPIDesktop.ServerSet.AddServer(BrowsePath.ServerName, PathName, "", Nothing, _
                        clsAgent, BrowsePath.IsFTP, 0, True)
                    '******************************************************************************
                    'Insert the server name into the UNC server set
                    '******************************************************************************
                    If ServerId <> ServerItem.ServerId Then
                        If ServerId <> 0 Then
                            '**********************************************************************
                            'Reduce the reference count for the previous referenced server (if not the same)
                            '**********************************************************************
                            If MSPIDesktop.ServerSet(ServerId) IsNot Nothing Then
                                MSPIDesktop.ServerSet(ServerId).RootRefCount -= 1
                            End If
                        End If
                        '*********************************************************
                        ' Update ref count for new server
                        '*********************************************************
                        ServerItem.RootRefCount += 1
                        ServerId = ServerItem.ServerId
                    End If
                    ' Persists the server set, including any new server and count changes.
                    MSPIDesktop.ServerSet.UpdateDatabase()
                Else
                    cSPI.SPIMsgBox(SPI_Msg(9), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    Exit Sub
                End If

                ' Each checkbox sets or clears one bit. Example: starting from 0 with create
                ' folder and archive checked on a local path, verify volume change checked and
                ' everything else unchecked gives &H2 Or &H200 Or &H80 = &H282, since archiving
                ' also forces the copy-created bit.
                If chkCreateFolder.Checked Then
                    FolderFlags = FolderFlags Or &H2
                Else
                    FolderFlags = FolderFlags And Not &H2
                End If

                If chkUNCFormat.Checked Then
                    FolderFlags = FolderFlags Or &H1
                Else
                    FolderFlags = FolderFlags And Not &H1
                End If
                If chkIgnoreCase.Checked Then
                    FolderFlags = FolderFlags Or &H8
                Else
                    FolderFlags = FolderFlags And Not &H8
                End If
                ' Disable archiving if ftp path
                If chkArchive.Checked AndAlso (Not (txtPath.Text.Trim.StartsWith("ftp:", StringComparison.CurrentCultureIgnoreCase))) Then
                    FolderFlags = FolderFlags Or &H200
                Else
                    FolderFlags = FolderFlags And Not &H200
                End If
                ' Disable remove unchanged archived files if not archiving.
                If chkArchiveClean.Checked AndAlso ((FolderFlags And &H200) <> 0) Then
                    FolderFlags = FolderFlags Or &H400
                Else
                    FolderFlags = FolderFlags And Not &H400
                End If
                If chkPermissions.Checked Then
                    FolderFlags = FolderFlags Or &H10
                Else
                    FolderFlags = FolderFlags And Not &H10
                End If
                ' This bit is inverted: it is set when verification is unchecked, matching
                ' DisplayPathOptions, which checks the box when the bit is clear.
                If chkVerifyVolChange.Checked Then
                    FolderFlags = FolderFlags And Not &H40
                Else
                    FolderFlags = FolderFlags Or &H40
                End If
                ' Copy created is set when either its own box or the archive box is checked.
                If chkCopyCreated.Checked Then
                    FolderFlags = FolderFlags Or &H80
                ElseIf chkArchive.Checked Then
                    FolderFlags = FolderFlags Or &H80
                Else
                    FolderFlags = FolderFlags And Not &H80
                End If
                'DO NOT turn off copy created when archiving is selected.
                If chkFTPPathAbsolute.Checked Then
                    FolderFlags = FolderFlags Or &H1000
                Else
                    FolderFlags = FolderFlags And Not &H1000
                End If

                EnableMonitor = chkMonitorDir.Checked
                ' disable directory monitoring if archiving or FTP path.
                If EnableMonitor Then
                    If txtPath.Text.Trim.StartsWith("ftp:", StringComparison.CurrentCultureIgnoreCase) OrElse _
                        chkArchive.Checked Then
                        EnableMonitor = False
                    End If
                End If
                ' Index 0 is the None entry; index -1 leaves ConnectionName as loaded.
                If comboConnectionName.SelectedIndex = 0 Then
                    ConnectionName = ""
                ElseIf comboConnectionName.SelectedIndex > 0 Then
                    ConnectionName = comboConnectionName.Text
                End If

                If chkConnectionDrop.Checked Then
                    FolderFlags = FolderFlags Or &H20
                Else
                    FolderFlags = FolderFlags And Not &H20
                End If
                ' FtpProfileId keeps its loaded value when no profile is selected, as when the
                ' profile combo is hidden.
                If comboFtpProfile.SelectedIndex <> -1 Then
                    FtpProfileId = CInt(comboFtpProfile.SelectedItem.DataValue)
                End If
                If comboAgents.SelectedIndex <> -1 Then
                    ' The local agent entry is stored as 0 rather than as a server id.
                    If comboAgents.Text = SPI_Msg(1038) Then
                        AgentId = 0
                    Else
                        AgentId = CInt(comboAgents.SelectedItem.DataValue)
                    End If
                End If
                If chkSendToOthers.Checked Then
                    AgentFlags = AgentFlags Or &H1
                Else
                    AgentFlags = AgentFlags And Not &H1
                End If
            End If

            m_ReturnData = True
            Enabled = True ' Mono ignores Close on a disabled form
            Close()

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            Enabled = True
            Cursor.Current = CursorHold
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub
#End Region
	''' <summary>
	''' True unless OK completed and, for GetFolder, something actually changed.
	''' </summary>
	Public ReadOnly Property Cancel() As Boolean
		Get
			Cancel = Not m_ReturnData
		End Get
	End Property


	''' <summary>
	''' Returns m_DisplayName as left by cmdOK_Click or cmdCancel_Click.
	''' </summary>
	Public ReadOnly Property FolderDisplayName() As String
		Get
			Dim Rtn As Integer
			Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.FolderDisplayName", -2)
			FolderDisplayName = m_DisplayName
			cSPI.SPI_RoutinePop(Rtn)
		End Get
	End Property

	''' <summary>
	''' Edits one root entry in place. Fields are loaded from RootInfo and the agent arguments, the
	''' form is prepared and shown modally, and after OK the fields are written back. Credentials
	''' come in and go out in encrypted form. When neither the row nor the agent flags changed,
	''' m_ReturnData is cleared so Cancel reports true and the caller can skip saving.
	''' </summary>
	Friend Sub GetFolder(ByVal RootInfo As SyncDBLib.DBTables.RootPathsRow, ByRef AgentUserId As String, _
		ByRef AgentPassword As String, ByRef RelAgentFlags As Integer, Optional ByVal Caption As String = "", _
		Optional ByRef Options As Integer = 0, Optional ByRef ParentForm As System.Windows.Forms.Form = Nothing)

		Dim Rtn As Integer
        Dim Password As String

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.GetFolder", -2)
            Cursor.Current = Cursors.AppStarting
            System.Windows.Forms.Application.DoEvents()
            m_ReturnData = False
            clsBrowse = New SyncBrowse()
            Me.Icon = MSPIDesktop.fDesktop.Icon
            ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active
            TreeView.Nodes.Clear()
            TreeView.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Default
            ConnectionName = RootInfo.ConnectionName
            ' The root's stored FTP credentials become the shared browse credentials that
            ' cmdLogon_Click edits.
            MSPIDesktop.BrowseUserId = RootInfo.FtpRegister1
            MSPIDesktop.BrowsePswd = RootInfo.FtpRegister2
            EnableMonitor = RootInfo.EnableMonitoring
            FtpProfileId = RootInfo.FtpProfileID
            AgentId = RootInfo.AgentId
            ServerId = RootInfo.ServerId
            FolderFlags = RootInfo.Flags

            ' Concatenating "" turns a Nothing argument into an empty string.
            AgentEncryptUser = AgentUserId & ""
            AgentEncryptPW = AgentPassword & ""
            AgentFlags = RelAgentFlags
            SelectRuleSubdirs = False
            ' -2 ensures the first agent selection builds the tree.
            PrevSelAgent = -2


            ' Bit &H1 of the relative agent flags drives the send-to-others option.
            chkSendToOthers.Checked = ((AgentFlags And &H1) <> 0)

            ' Selecting the stored agent here can raise comboAgents_SelectionChanged, which loads
            ' the tree for it.
            LoadAgentList(AgentId)

            ' In folder mode the rule-path arrays hold one root entry for the local agent.
            ReDim RulePaths(0)
            ReDim PathAgents(0)
            RulePaths(0) = "\"
            PathAgents(0) = 0

            txtUserId.Text = SPICrypto.Symmetric.TranslateFrom(MSPIDesktop.BrowseUserId, 1)
            If Len(txtUserId.Text) = 0 Then
                If StrComp(Strings.Left(RootInfo.RootPath, 4), "ftp:", vbTextCompare) = 0 Then
                    txtUserId.Text = SPI_Msg(385)
                Else
                    Password = SPICrypto.Symmetric.TranslateFrom(MSPIDesktop.BrowsePswd, 2)
                    If Len(Password) > 0 Then
                        txtUserId.Text = SPI_Msg(1009)
                    Else
                        txtUserId.Text = ""
                    End If
                End If
            End If
			' FILE_ARCHIVER builds hide the agent tab and combo; others show the decrypted agent
			' user, or a stock text when it is empty.
			If cSPI.SPI_ProductId = ProductIds.FILE_ARCHIVER Then
				TabStrip.Tabs("Agent").Visible = False
                lblAgent.Visible = False
                comboAgents.Visible = False
			Else
				txtAgentUserId.Text = SPICrypto.Symmetric.TranslateFrom(AgentEncryptUser, 1)
				If Len(txtAgentUserId.Text) = 0 Then txtAgentUserId.Text = SPI_Msg(7)
			End If
            '******************************************************************************
            ' Disable archiving if file copy is disable.
            '******************************************************************************
            If (Options And 1) <> 0 Then
                chkArchive.CheckState = CheckState.Checked
                chkArchive.Enabled = False
                DisableArchive = True
            ElseIf (Options And 2) <> 0 Then
                chkArchive.CheckState = CheckState.Unchecked
                chkArchive.Enabled = False
                DisableArchive = True
            End If
            chkArchiveClean.Visible = chkArchive.Checked
            If chkArchiveClean.Visible = False Then
                chkArchiveClean.Checked = False
            End If
            If Len(Caption) > 0 Then
                Text = Caption
            End If
            lblPath.Text = SPI_Msg(3094)
            ' Path length is capped at 260 characters in folder mode; GetSubFolders lifts the cap
            ' with 0.
            txtPath.MaxLength = 260

            If Len(RootInfo.RootPath) <> 0 Then
                ' The trailing backslash is removed before display.
                txtPath.Text = cSPI.SPI_NoBackslashAtEnd(RootInfo.RootPath, "")
                If InStr(RootInfo.RootPath, "|") = 0 AndAlso _
                    InStr(RootInfo.RootPath, "%") = 0 AndAlso _
                    SelectRuleSubdirs Then

                    TreeView.Nodes(0).Expanded = True
                End If
            End If

            ' Must run after txtPath is filled, because the archive and monitoring choices depend
            ' on whether the path starts with ftp:.
            DisplayPathOptions()

            txtPath.Focus()
            Cursor.Current = Cursors.Default
            ShowDialog(ParentForm)

            ' ShowDialog blocks until cmdOK_Click or cmdCancel_Click closes the form.
            If m_ReturnData Then
                RootInfo.RootPath = m_FolderPath
                RootInfo.ConnectionName = ConnectionName
                RootInfo.FtpRegister1 = MSPIDesktop.BrowseUserId
                RootInfo.FtpRegister2 = MSPIDesktop.BrowsePswd
                RootInfo.EnableMonitoring = EnableMonitor
                RootInfo.FtpProfileID = FtpProfileId
                RootInfo.AgentId = AgentId
                RootInfo.ServerId = ServerId
                RootInfo.Flags = FolderFlags
                AgentUserId = AgentEncryptUser
                AgentPassword = AgentEncryptPW
                ' RowState is tested right after VerifyRowChanged; a row still Unchanged together
                ' with unchanged agent flags means nothing was edited.
                SPIDBLib.SPIAdoNet.VerifyRowChanged(cSPI, MSPIDesktop.cSyncDBAccess.Tables.RootPaths, RootInfo)
                If RelAgentFlags <> AgentFlags OrElse _
                    RootInfo.RowState <> DataRowState.Unchanged Then
                    ' Changed rows are stamped with the UTC time and logon id, and logged when
                    ' logging is on.
                    RootInfo.LastAlterDate = System.DateTime.UtcNow
                    RootInfo.LastAlterUser = cSPI.SPI_GetLogonId()
                    If cSPI.cSPILog.LogIsActive Then
                        With RootInfo
                            cSPI.cSPILog.InsertMsg(String.Format("RootPath={0}, AgentId={1}, ServerId={2}", .RootPath, .AgentId, .ServerId), True, True)
                        End With
                    End If
                Else
                    ' Nothing changed: report the dialog as cancelled.
                    m_ReturnData = False
                End If
                ' RelAgentFlags is returned ByRef after any OK, changed or not.
                RelAgentFlags = AgentFlags
            End If

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(Rtn)
    End Sub

	''' <summary>
	''' Lets the user tick subfolders for rules. Paths and Agents describe the roots to show;
	''' SubFolderList supplies the current masks and receives the edited " | "-separated list when
	''' OK is pressed. ProcSubfolders is passed on to the mask parsing and check routines.
	''' </summary>
	Friend Sub GetSubFolders(ByRef SubFolderList As String, ByVal Paths() As String, _
		ByVal Agents() As Integer, ByVal ParentForm As System.Windows.Forms.Form, ByVal ProcSubfolders As Boolean)

		Dim Rtn As Integer

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.GetSubFolders", -2)
            Cursor.Current = Cursors.AppStarting
            System.Windows.Forms.Application.DoEvents()
            SelectRuleSubdirs = True
            ProcessSubfolders = ProcSubfolders
            m_ReturnData = False
            clsBrowse = New SyncBrowse()
            Me.Icon = MSPIDesktop.fDesktop.Icon
            ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active
            TreeView.Nodes.Clear()
            PrevSelAgent = -2

            Text = SPI_Msg(1319)

            ' Checkbox nodes carry the selection in this mode; TreeView_Click ignores plain
            ' clicks.
            TreeView.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox

            RulePaths = Paths
            PathAgents = Agents
            '******************************************************************************
            ' Clear and hide stuff we don't want displayed
            '******************************************************************************
            lblPath.Text = SPI_Msg(3093)
            cmdExpand.Visible = False

            txtPath.MaxLength = 0

            ' Hides the second and third tabs and the agent row, then moves the tree up to the
            ' agent label's top and grows it by the same amount. Example: tree Top 120 and label
            ' Top 80 make the tree 40 pixels taller at Top 80.
            TabStrip.Tabs.Item(1).Visible = False
            TabStrip.Tabs.Item(2).Visible = False
            comboAgents.Visible = False
            lblAgent.Visible = False
            TreeView.Height = TreeView.Height + (TreeView.Top - lblAgent.Top)
            TreeView.Top = lblAgent.Top

            ' With SelectRuleSubdirs set, LoadTree builds the tree from RulePaths instead of from
            ' an agent.
            LoadTree(0)

            txtPath.MaxLength = 0
            If Len(SubFolderList) <> 0 Then
                txtPath.Text = SubFolderList
            Else
                ' An empty list defaults to "\", the root mask.
                txtPath.Text = "\"
            End If

            ' Checks the nodes named in the text; SkipEvents stops TreeView_AfterCheck from
            ' rewriting txtPath during these programmatic checks.
            SkipEvents = True

            clsBrowse.CheckSubfoldersFromText(TreeView, txtPath.Text, ProcessSubfolders)
            SkipEvents = False


            txtPath.Focus()
            Cursor.Current = Cursors.Default
            ShowDialog(ParentForm)
            If m_ReturnData Then
                SubFolderList = m_FolderPath
            End If

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(Rtn)
    End Sub
#Region " Event Routines "
	''' <summary>
	''' Clears the result fields so Cancel is true and FolderDisplayName is empty; GetFolder then
	''' leaves RootInfo untouched.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

		Dim Rtn As Integer

		Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.cmdCancel_Click", -2)

		m_ReturnData = False
		txtPath.Text = ""
		m_DisplayName = ""

		Close()

		cSPI.SPI_RoutinePop(Rtn)
	End Sub
	'*****************************************************************************************************************************
	'*****************************************************************************************************************************
#End Region
	''' <summary>
	''' Normalizes txtPath and copies it into m_FolderPath. In rule mode the text is reparsed into
	''' masks and rejoined with " | ", with invalid masks appended and highlighted. In folder mode
	''' the trailing backslash is removed and, when ConvertUNC is true, the path is rewritten
	''' through the chosen agent.
	''' </summary>
	Private Sub UpdateFolderPath(Optional ByRef ConvertUNC As Boolean = False)

		Dim Rtn As Integer
        Dim clsMasks As SPIRuleMasks
        Dim exclMasks As String = ""
        Dim LoopVar As Integer
        ' This local clsAgent hides the form's field of the same name, so attaching an agent here
        ' does not change the agent used for browsing.
        Dim clsAgent As SPIAgentSetLib.SPIAgentItem
        Dim Path As String
        Dim BrowsePath As SPIPathParts
        Dim srvItem As QuaroTo.SPIServerItem
        Dim AgentId As Integer
        Dim AgentGuid As System.Guid
        Dim ConnectedNow As Boolean

        clsAgent = Nothing
        BrowsePath = New SPIPathParts
        '******************************************************************************
        'Only build a clipped path if we are selecting rule dirs
        'Otherwise we will just check the UNC CodeBase and replace it with the characters
        'from the volume codebase if it matches
        '******************************************************************************

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.UpdateFolderPath", -2)
            ' Set early so m_FolderPath holds the trimmed text even if the agent logon below fails
            ' and skips the final assignment.
            m_FolderPath = Trim(txtPath.Text)

            If SelectRuleSubdirs Then
                '******************************************************************************
                'Add the rule masks together with "|" as the delimiter
                '******************************************************************************
                clsMasks = New SPIRuleMasks
                clsMasks.Initialize(txtPath.Text, "", False, False, False, False)

                ' Example: three masks a, b, c give "a | b | c"; the last one gets no separator.
                For LoopVar = 1 To clsMasks.SubDirCount
                    If LoopVar = clsMasks.SubDirCount Then
                        exclMasks &= clsMasks.SubDir(LoopVar, False, False)
                    Else
                        exclMasks &= clsMasks.SubDir(LoopVar, False, False) & " | "
                    End If
                Next LoopVar

                '******************************************************************************
                'Test if the entire rule is invalid.  If so, show it with the illegal masks highlighted
                '******************************************************************************
                If clsMasks.BadDirMasks <> "" Then
                    If Len(exclMasks) > 0 Then
                        txtPath.Text = exclMasks & " | " & clsMasks.BadDirMasks
                        txtPath.SelectionStart = Len(exclMasks) + 3
                    Else
                        txtPath.Text = clsMasks.BadDirMasks
                        txtPath.SelectionStart = 0
                    End If

                    txtPath.SelectionLength = Len(clsMasks.BadDirMasks)
                    Beep()
                Else
                    txtPath.Text = Trim(exclMasks)
                End If
            Else
                '******************************************************************************
                'Strip off the trailing backslash at the end of the path, so when a paste is added
                'later we don't end up with two \\ characters.  Then check for UNC and adjust the
                'cursor position in text box path if path was changed
                '******************************************************************************
                txtPath.Text = cSPI.SPI_NoBackslashAtEnd(txtPath.Text, "")
                If ConvertUNC Then          'convert local path to UNC
                    ' Combo value 0 is the local agent; any other value is a server id looked up
                    ' in the server set, attaching an agent when none is registered for it.
                    AgentId = CInt(comboAgents.SelectedItem.DataValue)
                    Path = txtPath.Text
                    If AgentId = 0 Then
                        srvItem = MSPIDesktop.ServerSet.LocalServer
                        clsAgent = MSPIDesktop.AgentSet.LocalAgent
                    Else
                        srvItem = MSPIDesktop.ServerSet.Item(AgentId)
                        clsAgent = MSPIDesktop.AgentSet.FindAgentByServerId(AgentId)
                        If clsAgent Is Nothing Then
                            clsAgent = MSPIDesktop.AgentSet.AttachAgent(srvItem.ServerName, srvItem.AgentAccessName, srvItem.PortNumber, srvItem.ServerId, System.Guid.Empty, AgentGuid, True, srvItem.AgentReg1, srvItem.AgentReg2, -1, Nothing)
                        End If
                    End If

                    Dim ConnectError As SPICommonLib.SPIException
                    ' A logon failure shows a message with the connection error if one was
                    ' returned and leaves the text as typed.
                    ConnectError = MSPIDesktop.AgentSet.ConnectAgentToSession(clsAgent, ConnectedNow, False, True, "")
                    If clsAgent.LoggedOntoAgent = False Then
                        If ConnectError Is Nothing Then
                            cSPI.SPIMsgBox(SPI_Msg(12), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                        Else
                            cSPI.SPIMsgBox(SPI_Msg(12) & ConnectError.Message, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                        End If
                        GoTo ExitRoutine
                    End If

                    ' The agent's parser rewrites the path; its Path part becomes the new text
                    ' without a trailing backslash.
                    clsAgent.SPIAgent_ParsePath(Path, BrowsePath, False, False, True)

                    Path = cSPI.SPI_NoBackslashAtEnd(BrowsePath.Path, "")
                    txtPath.Text = Path
                End If
            End If
            '******************************************************************************
            ' Set global to new path name
            '******************************************************************************
            m_FolderPath = txtPath.Text
        Catch ee As Exception
            AssertDebugNotify(ee, SPI_Msg(12), MsgBoxStyle.Critical)
        End Try

ExitRoutine:
        cSPI.SPI_RoutinePop(Rtn)
    End Sub


	''' <summary>
	''' Remembers the text and selects it all, so typing replaces the path.
	''' </summary>
	Private Sub txtPath_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPath.Enter

		SavedPath = txtPath.Text
		txtPath.SelectAll()
	End Sub

	''' <summary>
	''' The comparison ignores case, so a case-only edit does not trigger reformatting.
	''' </summary>
	Private Sub txtPath_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPath.Leave

		If UCase(SavedPath) <> UCase(txtPath.Text) Then
			UpdateFolderPath(False)
		End If

	End Sub

    '******************************************************************************
    'Finds the correct node within the respective UltraTree control, when
    'given a path.  If the path is not found, then nothing is returned.
    '******************************************************************************
#Region " Event Routines "
	''' <summary>
	''' Walks the tree to the node for Path, enumerating and expanding each level on the way, then
	''' selects it and updates txtPath through TreeView_Click. A UNC path starts from GetShareNode,
	''' a local path from the drive under the My Computer node, and an FTP path has no start node.
	''' Paths containing | or % are ignored. Returns Nothing when no start node is found; otherwise
	''' the node where the walk ended, or Nothing when siblings ran out.
	''' </summary>
	Private Function GetNodeFromPath(ByVal Path As String, Optional ByRef ExpandOpt As Integer = 1, Optional ByRef SelectIt As Boolean = True, Optional ByRef MakeVisible As Boolean = True, Optional ByRef RootNode As Infragistics.Win.UltraWinTree.UltraTreeNode = Nothing) As Infragistics.Win.UltraWinTree.UltraTreeNode

		Dim LoopVar As Integer
		Dim Rtn As Integer
		Dim SearchPath As String
		Dim FoundNode As String = ""
		Dim Found As Boolean
		Dim CurNode As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Folders As Integer
        Dim Folder As String
        Dim BrowsePath As SPIPathParts
        Dim ServerInfo As SPIAgentSetLib.SPIAgentItem.SPI_SERVER_INFO
        Dim CursorHold As Cursor
        Dim DriveLen As Integer
        Dim Start_idx As Integer
        Dim End_idx As Integer
        Dim Incr_idx As Integer
        Dim Target_folder As String

        CurNode = Nothing
        BrowsePath = New SPIPathParts
        ServerInfo = New SPIAgentSetLib.SPIAgentItem.SPI_SERVER_INFO
        CursorHold = Cursor.Current
        '******************************************************************************
        'Build a relative path name.  If we are considering rule sub directories, then
        'the path points relative to an override with @, @@, @@@, etc.  Otherwise it's
        'an absolute path.
        '******************************************************************************
        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.GetNodeFromPath", -2)
            Cursor.Current = Cursors.WaitCursor
            System.Windows.Forms.Application.DoEvents()

            '******************************************************************************
            ' Ignore network paths w/rule delimiters.
            '******************************************************************************
            If InStr(Path, "|") > 0 Then Exit Function
            If InStr(Path, "%") > 0 Then Exit Function
            Enabled = False

            If SelectRuleSubdirs Then
                BrowsePath.Path = Path
            Else
                ' Server info for the parsed server name is fetched through clsAgent, supplying
                ' the domain and network type GetShareNode needs.
                MSPIDesktop.ServerSet.ParsePath(Path, BrowsePath, clsAgent, True, True, False, True)
                ServerInfo.ServerName = BrowsePath.ServerName
                ServerInfo.Comment = BrowsePath.ServerName
                clsAgent.SPIAgent_GetServerInfo(ServerInfo, False)
            End If


            SkipEvents = True
            CurNode = RootNode
            ' Comparisons run on the upper-cased path without a trailing backslash.
            SearchPath = cSPI.SPI_NoBackslashAtEnd(UCase(Path), "")

            If CurNode Is Nothing Then
                If SelectRuleSubdirs Then
                    '******************************************************************************
                    'Count folders and position CurNode on root for rule select dirs
                    '******************************************************************************
                    Folders += 1
                    CurNode = TreeView.Nodes.Item(0)
                    For LoopVar = 1 To Folders - 1
                        CurNode = CurNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
                        If CurNode Is Nothing Then Exit Function
                    Next LoopVar
                Else
                    '******************************************************************************
                    'Case 1: Find the machine or domain in the collection
                    '******************************************************************************
                    If BrowsePath.IsUNC Then     'UNC
                        CurNode = GetShareNode(ServerInfo, BrowsePath)
                    ElseIf BrowsePath.IsFTP Then 'FTP
                        ' do nothing
                    Else
                        Try
                            '**********************************************************
                            'The folder is assumed to have a volume over here
                            '**********************************************************
                            If clsBrowse.m_MyComputerIdx < 0 Then
                                clsBrowse.m_MyComputerIdx = 0
                            End If
                            CurNode = TreeView.Nodes.Item(clsBrowse.m_MyComputerIdx)
                            ' Sorting is turned off while children are enumerated.
                            CurNode.Nodes.Override.Sort = Infragistics.Win.UltraWinTree.SortType.None
                            clsBrowse.EnumFolder(TreeView, CurNode, False)
                            CurNode.Expanded = True
                            '**********************************************************
                            'Load the computer's child hard disk nodes
                            '**********************************************************
                            If CurNode.Nodes.Count = 0 Then
                                CurNode = Nothing
                            Else
                                CurNode = CurNode.Nodes(0)
                            End If
                            '**********************************************************
                            'Locate the existing node that matches the volume
                            'If the node is not found, then move on to the next volume
                            '**********************************************************
                            Found = False
                            While (Not Found) AndAlso (Not CurNode Is Nothing)
                                ' Drive nodes match when their text contains the drive part, e.g.
                                ' a node labelled "Local Disk (C:)" matches drive "C:".
                                If UCase(CurNode.Text) Like UCase("*" & BrowsePath.Drive & "*") Then
                                    Found = True
                                Else
                                    CurNode = CurNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
                                End If
                            End While
                        Catch eee As Exception
                            ' A failure here is recorded without leaving the method; the check
                            ' below handles whatever CurNode holds.
                            SPI_AssertErrAttach(eee, "", "")
                        End Try

                    End If
                End If

            End If        '* If CurNode is Nothing then

            '******************************************************************************
            'Case 2 of 2: 1. Expand the Nodes path all the way up to the last host
            '                  directory above current item, using the partial path name.
            '             2. Select the item from the list box
            '******************************************************************************
            If CurNode Is Nothing Then
                ' No starting node: tell the user and return Nothing.
                cSPI.SPIMsgBox(SPI_Msg(4057) & SPI_Msg(4058) & SPI_Msg(4059), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Function
            End If

            DriveLen = Len(BrowsePath.Drive)
            Target_folder = cSPI.SPI_GetDirFromPath(SearchPath, False)
            If FoundNode = SearchPath Then GoTo FOUND_PATH

            ' A start node passed in by the caller is not re-enumerated here.
            If RootNode Is Nothing Then
                clsBrowse.EnumFolder(TreeView, CurNode, False)
            End If
            CurNode.Expanded = True
            If CurNode.Nodes.Count = 0 Then
                CurNode = Nothing
                GoTo FOUND_PATH
            End If
            CurNode = CurNode.Nodes(0)
            ' Target_folder is the path after the drive part with a closing backslash; each loop
            ' pass cuts the next \name\ segment from it. Example: "C:\DATA\LOGS" with drive "C:"
            ' gives "\DATA\LOGS\", and the first segment is "\DATA\" (Start_idx 1, End_idx 6).
            Target_folder = cSPI.SPI_BackslashAtEnd(Strings.Right(SearchPath, Len(SearchPath) - DriveLen), "\")
            Start_idx = 1
            End_idx = InStr(Start_idx + 1, Target_folder, "\")
            If End_idx = 0 Then
                GoTo FOUND_PATH
            End If
            Incr_idx = End_idx - Start_idx
            Folder = cSPI.SPI_BackslashAtEnd(Mid(Target_folder, Start_idx, Incr_idx), "\")
            ' Each child's text is framed as \TEXT\ and matched against the current segment; a
            ' match moves one level down, and when no separator is left that node is the result.
            ' Continuing the example: after "\DATA\" matches, Start_idx 6 and End_idx 11 give
            ' "\LOGS\"; once that matches, no further separator is found and the LOGS node is
            ' returned. Running out of siblings returns Nothing.
            While Not CurNode Is Nothing
                FoundNode = cSPI.SPI_BackslashAtEnd(CurNode.Text, "\")
                If Not FoundNode.StartsWith("\") Then FoundNode = "\" & FoundNode
                If Len(FoundNode) <= 1 Then GoTo FOUND_PATH

                ' Folder is already upper case; Like with * on both sides is a substring test, and
                ' Like also reads characters such as ? # and [ in the node text as pattern
                ' symbols.
                If Folder Like UCase("*" & FoundNode & "*") Then
                    Start_idx = End_idx
                    End_idx = InStr(Start_idx + 1, Target_folder, "\")
                    If End_idx = 0 Then
                        GoTo FOUND_PATH
                    End If
                    clsBrowse.EnumFolder(TreeView, CurNode, False)
                    If CurNode.Nodes.Count = 0 Then
                        CurNode = Nothing
                        GoTo FOUND_PATH
                    End If
                    CurNode = CurNode.Nodes(0)
                    Incr_idx = End_idx - Start_idx
                    Folder = cSPI.SPI_BackslashAtEnd(Mid(Target_folder, Start_idx, Incr_idx), "\")
                Else
                    CurNode = CurNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
                End If
            End While

FOUND_PATH:
            '-----------------------------------------------------------------
            ' Select the node
            '-----------------------------------------------------------------
        Catch ee As Exception
            SPI_AssertErrAttach(ee, "", "")
        Finally
            ' SkipEvents is cleared before TreeView_Click so the click handler runs and rewrites
            ' txtPath from the found node.
            SkipEvents = False
            GetNodeFromPath = CurNode
            If CurNode IsNot Nothing Then
                CurNode.Selected = True
                TreeView_Click(TreeView, New System.EventArgs())
                If MakeVisible Then
                    CurNode.BringIntoView()
                End If
            End If
            If Not Me.Enabled Then Me.Enabled = True
            Cursor.Current = CursorHold
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Function


    '******************************************************************************
    'Given the server and path parts lookup the actual root container node for the
    'server. In the case of a workgroup, we need to open up the "other sub network" under
    'the My Network node to find it.  For a domain it is another story.  We may have a
    'domain name (new for Windows 2000)
    '******************************************************************************
    Private Function GetShareNode(ByVal srvInfo As SPIAgentSetLib.SPIAgentItem.SPI_SERVER_INFO, ByVal PathParts As SPIPathParts) As Infragistics.Win.UltraWinTree.UltraTreeNode
        ' Search order: My Network Places, its Entire Network child, then each provider node under
        ' that; within a provider the domain (the first child for NetWare), then the server, then
        ' a share whose "\"-prefixed name equals ShareName. Returns Nothing when a level is
        ' missing.
        Dim Domain As String
        Dim FoundDomain As Boolean
        Dim FoundServer As Boolean
        Dim StartNode As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim CurNode As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Rtn As Integer

        '******************************************************************************
        'Load Node and Branches of Entire Network
        'We may have a domain or a workgroup.  Default is to see if we have a workgroup
        '******************************************************************************
        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.GetShareNode", -2)
            Enabled = False

            '******************************************************************************
            ' Locate the My Network Places node within the tree
            '******************************************************************************
            If clsBrowse.m_MyNetPlacesIdx < 0 Then
                clsBrowse.m_MyNetPlacesIdx = 2
            End If
            StartNode = TreeView.Nodes(clsBrowse.m_MyNetPlacesIdx)
            Domain = srvInfo.DomainName

            '******************************************************************************
            ' If the target node has not been expanded yet, then expand one level to
            ' include the current server's parent domain / workgroup found in (Start Node).
            ' If the target Machine cannot be found within the Server's domain, then
            ' the search will proceed to the "Entire Network" node.
            '
            '
            ' NOTE: In a Netware machine, the parent node of current server
            ' is NOT necessarily a domain but can also be a tree.  Therefore, if
            '        We are dealing with a Netware machine, we populate the
            '        branch not at (parent Domain) but at "Entire Net" as usual.
            '******************************************************************************
            clsBrowse.EnumFolder(TreeView, StartNode, False)
            '------------------------------------------------------------------------------------------------------------
            ' Locate the Entire Network node, to be used in case we need to expand an adjacent Netware Tree
            '------------------------------------------------------------------------------------------------------------
            If clsBrowse.m_EntireNetIdx >= 0 Then
                StartNode = StartNode.Nodes(clsBrowse.m_EntireNetIdx)
                clsBrowse.EnumFolder(TreeView, StartNode, False)   'KEY - Enumerate "Entire Network" child nodes
            Else
                GetShareNode = Nothing
                Exit Function
            End If

            FoundServer = False

            '******************************************************************************
            'At this point, we have Entire network loaded and expanded
            'the Tree view
            '******************************************************************************
            FoundDomain = False

            If StartNode.HasNodes = False Then
                GetShareNode = Nothing
                Exit Function
            End If
            CurNode = StartNode.Nodes(0)

            StartNode = CurNode
            clsBrowse.EnumFolder(TreeView, StartNode, False)

            ' Each outer pass scans one provider node held in StartNode; not finding the server
            ' moves on to the provider's next sibling.
            Do While Not FoundServer AndAlso Not CurNode Is Nothing
                If Not CurNode.Nodes.Count = 0 Then
                    CurNode = CurNode.Nodes(0)

                    FoundDomain = False
                    While Not CurNode Is Nothing
                        If Not FoundDomain Then
                            ' For NetWare network types the first child is taken as the container,
                            ' since the parent there may be a tree rather than a domain.
                            If UCase(CurNode.Text) = UCase(Domain) OrElse IsNetwareNet(srvInfo.NetType) Then
                                FoundDomain = True
                                FoundServer = False
                                clsBrowse.EnumFolder(TreeView, CurNode, False)
                                If CurNode.Nodes.Count = 0 Then
                                    CurNode = Nothing
                                    Exit While
                                End If
                                CurNode = CurNode.Nodes(0)
                            Else
                                ' With no domain name the provider is abandoned after its first
                                ' non-matching child.
                                If Len(Domain) = 0 Then
                                    CurNode = Nothing
                                    Exit While
                                End If
                                CurNode = CurNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
                            End If
                        ElseIf Not FoundServer Then
                            If UCase(CurNode.Text) = UCase(PathParts.ServerName) Then
                                FoundServer = True
                                clsBrowse.EnumFolder(TreeView, CurNode, False)
                                If CurNode.Nodes.Count = 0 Then
                                    CurNode = Nothing
                                    Exit While
                                End If
                                CurNode = CurNode.Nodes(0)
                            Else
                                CurNode = CurNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
                            End If
                        Else
                            ' ShareName carries a leading backslash, so "\" is prefixed to the
                            ' node text; e.g. node "DOCS" matches share "\DOCS".
                            If "\" & UCase(CurNode.Text) = UCase(PathParts.ShareName) Then
                                Exit Do
                            Else
                                CurNode = CurNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
                            End If
                        End If
                    End While
                End If
                ' When the server was found but the share was not, CurNode ends as Nothing and the
                ' loop stops, returning Nothing.
                If Not FoundServer Then
                    CurNode = StartNode.GetSibling(Infragistics.Win.UltraWinTree.NodePosition.Next)
                    If CurNode Is Nothing Then Exit Do
                    StartNode = CurNode
                    clsBrowse.EnumFolder(TreeView, CurNode, False)
                End If
            Loop

            GetShareNode = CurNode

        Catch e As Exception
            SPI_AssertErrAttach(e, "", "")
            Throw        'caller is handling this now
        Finally
            If Not Me.Enabled Then
                Me.Enabled = True
            End If
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Function

    ''' <summary>
    ''' Tests the high 16 bits of NetType for the value 3. Example: &amp;H30005 masks to &amp;H30000
    ''' and returns True; &amp;H20001 masks to &amp;H20000 and returns False.
    ''' </summary>
    Private Function IsNetwareNet(ByVal NetType As SPICommonLib.SPICommon.NetworkTypes) As Boolean
        IsNetwareNet = (NetType And &HFFFF0000) = &H30000
    End Function
#End Region
#Region " General Routines "
	''' <summary>
	''' Loads the option checkboxes from FolderFlags, EnableMonitor and ConnectionName, taking the
	''' license, the product and an ftp: path into account, and fills the connection and FTP profile
	''' combos. cmdOK_Click does the reverse mapping.
	''' </summary>
	Private Sub DisplayPathOptions()
		Dim RasEntries() As String
        Dim ndx As Integer
        Dim Rtn As Integer
        Dim ValueItem As Infragistics.Win.ValueListItem

        RasEntries = Nothing

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.DisplayPathOptions", -2)
            chkCreateFolder.Checked = ((FolderFlags And &H2) <> 0)
            chkUNCFormat.Checked = ((FolderFlags And &H1) <> 0)

            ' Without an archive license the checkbox is hidden and locked off; ftp: paths show it
            ' unchecked and disabled; otherwise it follows bit &H200 and DisableArchive.
            If Not MSPIDesktop.cSyncLicense.ArchiveLicense Then
                chkArchive.Visible = False
                chkArchive.CheckState = CheckState.Unchecked
                DisableArchive = True
            ElseIf StrComp(Strings.Left(txtPath.Text, 4), "ftp:", vbTextCompare) = 0 Then
                chkArchive.Visible = True
                chkArchive.CheckState = CheckState.Unchecked
                chkArchive.Enabled = False      'disable checkbox if ftp path
            Else
			chkArchive.Visible = True
                chkArchive.Checked = ((FolderFlags And &H200) <> 0)
                If DisableArchive = False Then
                chkArchive.Enabled = True
                Else
                    chkArchive.Enabled = False
                End If
            End If

            chkMonitorDir.Checked = EnableMonitor
            If txtPath.Text.Trim.StartsWith("ftp:", StringComparison.CurrentCultureIgnoreCase) Then
                chkMonitorDir.Visible = True
                chkMonitorDir.CheckState = CheckState.Unchecked
                chkMonitorDir.Enabled = False      ' disable checkbox if FTP Path.
            End If

            chkIgnoreCase.Checked = ((FolderFlags And &H8) <> 0)
            chkPermissions.Checked = ((FolderFlags And &H10) <> 0)
            ' Inverted bit: the box is checked when &H40 is clear.
            chkVerifyVolChange.Checked = (FolderFlags And &H40) = 0
            chkCopyCreated.Checked = ((FolderFlags And &H80) <> 0)
            ' Force copy created if using archival
            If chkArchive.CheckState = CheckState.Checked Then
                chkCopyCreated.Checked = True
                chkCopyCreated.Enabled = False
            End If
            ' Don't show remove unchanged archive files if not archiving
            chkArchiveClean.Visible = chkArchive.Checked
            If chkArchive.Visible = False Then
                chkArchiveClean.Checked = False
            End If
            chkFTPPathAbsolute.Checked = ((FolderFlags And &H1000) <> 0)

            '* Display the list of Remote Access Names */
			Try
				' A failure reading remote access entries is ignored and leaves only the None
				' entry.
				If SPI_RASSupported Then
					Dim EntryName As String
					EntryName = ""
					RasEntries = SPI_RasEntries(EntryName)
				End If
			Catch er As Exception
				' great its not there called  above - so go on
			End Try

            Dim tmp_Cmb_ConnName As Infragistics.Win.UltraWinEditors.UltraComboEditor = comboConnectionName

            tmp_Cmb_ConnName.Items.Clear()
            ' Index 0 is None; cmdOK_Click maps it to an empty connection name.
            tmp_Cmb_ConnName.Items.Add(SPI_Msg(127))    ' None
            If RasEntries IsNot Nothing Then
                For ndx = LBound(RasEntries) To UBound(RasEntries)
                    cSPI.cSPILog.InsertMsg("RASEntries array element = " & ndx & ", text = " & RasEntries(ndx), True, True)
                    ValueItem = tmp_Cmb_ConnName.Items.Add(0, RasEntries(ndx))
                    If RasEntries(ndx) = ConnectionName Then
                        tmp_Cmb_ConnName.SelectedItem = ValueItem
                    End If

                Next
            Else
                cSPI.cSPILog.InsertMsg("RASEntries is nothing.", True, True)
            End If

            If Len(ConnectionName) = 0 Then
                tmp_Cmb_ConnName.SelectedIndex = 0 ' None
                cSPI.cSPILog.InsertMsg("No saved connection name.", True, True)
            End If
            ' A saved name that is not among the current entries is appended and selected, so OK
            ' keeps it instead of dropping it.
            If tmp_Cmb_ConnName.SelectedIndex = -1 Then
                ValueItem = tmp_Cmb_ConnName.Items.Add(0, ConnectionName)
                tmp_Cmb_ConnName.SelectedItem = ValueItem
            End If

            ' The drop-connection bit is shown only when a connection name exists.
            chkConnectionDrop.Checked = ((FolderFlags And &H20) <> 0) AndAlso (Len(ConnectionName) > 0)
            ' Don't allow disconnect to other agents when saving connections
            chkConnectionDrop.Enabled = comboConnectionName.SelectedIndex > 0

            ' When StandAloneArchiveSync is licensed or the product is FILE_ARCHIVER, the user
            ' label changes and FTP profiles are hidden; otherwise the profile list is loaded.
            If MSPIDesktop.cSyncLicense.StandAloneArchiveSync OrElse cSPI.SPI_ProductId = ProductIds.FILE_ARCHIVER Then
                lblUserId.Text = SPI_Msg(3095)
                lblFtpProfile.Visible = False
                comboFtpProfile.Visible = False
            Else
                LoadFtpProfiles()
            End If

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the FTP profile table and lists a placeholder with value 0 followed by each
    ''' profile keyed by its id, selecting the entry whose id matches FtpProfileId.
    ''' </summary>
    Private Sub LoadFtpProfiles()
        Dim Rtn As Integer
        Dim ValueItem As Infragistics.Win.ValueListItem
        Dim FtpProfileRow As SyncDBLib.DBTables.FtpProfilesRow

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.LoadFtpProfiles", -2)
            MSPIDesktop.cSyncDBAccess.DataAdapterInit(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles, False, False, "")
            MSPIDesktop.cSyncDBAccess.DataAdapterFill(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles, False, 0)

            With comboFtpProfile
                ValueItem = .Items.Add(0, SPI_Msg(171))
                If FtpProfileId = 0 OrElse IsDBNull(FtpProfileId) Then
                    .SelectedItem = ValueItem
                End If

                For Each FtpProfileRow In MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles.Rows
                    ValueItem = .Items.Add(FtpProfileRow.FtpProfileID, FtpProfileRow.ProfileName)
                    If FtpProfileId = FtpProfileRow.FtpProfileID Then
                        .SelectedItem = ValueItem
                    End If
                Next
            End With

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(Rtn)
    End Sub
    '******************************************************************************
    ' The new classes entry for the drop down combo list control has changed the
    ' meaning of this type of entry into a list of one item with a heading.  Items in the list
    ' have other meanings.
    '******************************************************************************
    Private Sub LoadAgentList(Optional ByRef SelectedItem As Integer = 0)
        ' List layout: index 0 has value -1 and opens server settings; index 1 has value 0 for the
        ' local agent; later entries carry the server set index of each agent-type server.
        ' SelectedItem 0 selects the local agent; any other value is searched from index 2,
        ' falling back to the local agent when not found.
        Dim srvStr As String
        Dim ndx As Integer
        Dim Rtn As Integer
        Dim srvItem As QuaroTo.SPIServerItem
        Dim ListItem As Infragistics.Win.ValueListItem

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.LoadAgentList", -2)
            comboAgents.Items.Clear()
            '******************************************************************************
            ' Options stored in the relative agent ID are NOT used here.
            '
            ' This entry is the first appear on the list now.
            '******************************************************************************
            ListItem = comboAgents.Items.Add(-1, SPI_Msg(342))

            ListItem = comboAgents.Items.Add(0, SPI_Msg(1038))

            ' Unsorted, so the configure entry stays at index 0 and the local agent at index 1.
            comboAgents.SortStyle = Infragistics.Win.ValueListSortStyle.None
            ' Only servers flagged as agent type appear; the loop index is stored as the entry's
            ' value, and LoadTree later passes it back to ServerSet.Item.
            For ndx = 1 To MSPIDesktop.ServerSet.Count()
                srvItem = MSPIDesktop.ServerSet.Item(ndx)
                If Not srvItem Is Nothing Then
                    With srvItem
                        If (.Flags And QuaroTo.SPIServerItem.eFlags.eIsAgentType) <> 0 Then
                            srvStr = .DisplayName

                            ListItem = comboAgents.Items.Add(ndx, srvStr)
                        End If
                    End With
                End If
            Next ndx
            If SelectedItem = 0 Then
                comboAgents.SelectedIndex = 1
            Else
                'remember the last browsed agent
                'find the corresponding entry in the list
                comboAgents.SelectedIndex = -1
                For ndx = 2 To comboAgents.Items.Count - 1
                    If CInt(comboAgents.Items(ndx).DataValue) = SelectedItem Then
                        comboAgents.SelectedIndex = ndx
                    End If
                Next
            End If

            If comboAgents.SelectedIndex = -1 Then
                comboAgents.SelectedIndex = 1
            End If
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Rtn)
        End Try


    End Sub
	''' <summary>
	''' Clears the tree and rebuilds its top level. In rule mode Browse_Create fills it from
	''' RulePaths and PathAgents. Otherwise 0 means the local agent and any other id attaches and
	''' connects that server's agent; on failure a single message node is added, the local agent is
	''' restored and False is returned. Returns True when EnumFolder succeeds.
	''' </summary>
	Private Function LoadTree(ByRef AgentServerId As Integer) As Boolean
        Dim OkToClose As Boolean
        Dim OldCursor As Cursor
        Dim Rtn As Integer
        Dim ServerInfo As QuaroTo.SPIServerItem
        Dim ServerName As String
        Dim AgentPassword As String
        Dim ConnectedNow As Boolean
        Dim AgentGuid As System.Guid

        OldCursor = Cursor.Current

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.LoadTree", -2)
            Enabled = False
            OldCursor = Cursor.Current
            Cursor.Current = Cursors.AppStarting
            System.Windows.Forms.Application.DoEvents()
            TreeView.BeginUpdate()
            TreeView.Nodes.Clear()
            ' Recorded before loading, so reselecting the same agent after a failed connection
            ' does not retry it.
            PrevSelAgent = AgentServerId

            If SelectRuleSubdirs Then
                '******************************************************************************
                'Fill the tree control with rule sub dirs and check them as determined by
                'the string list.  Exit on success
                '******************************************************************************
                OkToClose = clsBrowse.Browse_Create(RulePaths, PathAgents, TreeView)
                If TreeView.Nodes.Count > 0 Then
                    TreeView.Nodes(0).Selected = True
                End If
                ' Return inside Try still runs Finally, so EndUpdate, the cursor and Enabled are
                ' restored.
                Return True
            End If
            '******************************************************************************
            ' Decide what agent to work with. If a defined agent other than the LOCAL agent
            ' is requested then attach to the agent
            '******************************************************************************
            ServerName = ""
            AgentPassword = ""

            If AgentServerId = 0 Then
                ServerInfo = MSPIDesktop.ServerSet.LocalServer
                clsAgent = MSPIDesktop.AgentSet.LocalAgent

            Else
                ServerInfo = MSPIDesktop.ServerSet.Item(AgentServerId)
                clsAgent = MSPIDesktop.AgentSet.AttachAgent(ServerInfo.ServerName, ServerInfo.AgentAccessName, _
                    ServerInfo.PortNumber, ServerInfo.ServerId, System.Guid.Empty, True, AgentGuid, True, ServerInfo.AgentReg1, _
                    ServerInfo.AgentReg2, -1, Nothing)
                If Not clsAgent Is MSPIDesktop.AgentSet.LocalAgent Then
                    Dim ConnectError As SPICommonLib.SPIException
                    ConnectError = MSPIDesktop.AgentSet.ConnectAgentToSession(clsAgent, ConnectedNow, False, True, "")
                    ' A freshly made connection resets the server's PrivilegesEnabled value.
                    If ConnectedNow Then
                        ServerInfo.PrivilegesEnabled = 0
                    End If
                    If clsAgent.LoggedOntoAgent = False Then
                        If ConnectError Is Nothing Then
                            cSPI.SPIMsgBox("Unable to connect to SPIAgent Service. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                        Else
                            cSPI.SPIMsgBox("Unable to connect to SPIAgent Service. " & ConnectError.Message, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                        End If
                        TreeView.Nodes.Add("", SPI_Msg(344))
                        clsAgent = MSPIDesktop.AgentSet.LocalAgent
                        Exit Function
                    End If
                End If
            End If

            '******************************************************************************
            ' Now add a full tree from the requested agent to use on the tree view
            '******************************************************************************
            ReDim MSPIDesktop.BrowseAgents(0)
            MSPIDesktop.BrowseAgents(0) = clsAgent
            If clsBrowse.EnumFolder(TreeView, Nothing, SelectRuleSubdirs) Then
                LoadTree = True
            End If

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            Cursor.Current = OldCursor
            TreeView.EndUpdate()
            If Not Me.Enabled Then Me.Enabled = True
            cSPI.SPI_RoutinePop(Rtn)
        End Try

    End Function
    '******************************************************************************
    'This routine handles the event when a tab is changed on the form. The archive
    'and monitoring options are enabled according to the current path.
    '******************************************************************************
#End Region
#Region " Event Routines "
	''' <summary>
	''' Re-applies the archive and monitoring rules when the tab changes, since the path may have
	''' been edited. The archive box follows bit &amp;H200 unless archiving is locked or the path is
	''' ftp:, and remove-unchanged follows &amp;H400 only while archiving is checked.
	''' </summary>
	Private Sub TabStrip_SelectedTabChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles TabStrip.SelectedTabChanged
        Dim TabIndex As Integer

        Try
            TabIndex = TabStrip.SelectedTab.Index

            If DisableArchive = False Then
            If StrComp(Strings.Left(txtPath.Text, 4), "ftp:", vbTextCompare) = 0 Then
                chkArchive.CheckState = CheckState.Unchecked
                chkArchive.Enabled = False ' disable checkbox if ftp path
            Else
                chkArchive.Enabled = True
                chkArchive.Checked = ((FolderFlags And &H200) <> 0)
            End If
            Else
                chkArchive.Enabled = False
            End If

            ' Don't show remove unchanged archive files if not archiving
            chkArchiveClean.Visible = chkArchive.Checked
            chkArchiveClean.Checked = chkArchiveClean.Visible AndAlso ((FolderFlags And &H400) <> 0)
            ' disable directory monitoring if FTP path.
            If txtPath.Text.Trim.StartsWith("ftp:", StringComparison.CurrentCultureIgnoreCase) Then
                chkMonitorDir.CheckState = CheckState.Unchecked
                chkMonitorDir.Enabled = False
            End If
        Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex, "")
        End Try

    End Sub


    ''' <summary>
    ''' Releases the agent and browse helper references when the dialog closes.
    ''' </summary>
    Private Sub FSPIBrowseFolder_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

		Dim Rtn As Integer

		Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.FSPIBrowseFolder_FormClosed", -2)
        clsAgent = Nothing
        clsBrowse = Nothing
		cSPI.SPI_RoutinePop(Rtn)
	End Sub
	'*****************************************************************************************************************************
	'*****************************************************************************************************************************

	Private Sub FSPIBrowseFolder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' Light window backgrounds, with each of R, G and B at least 220 (e.g. white 255,255,255),
		' tint the tree AliceBlue; high-contrast mode drops the tab gradients.
		Try
			'* Force huckster's chance color for background */
			If System.Drawing.SystemColors.Window.R >= 220 Then
				If System.Drawing.SystemColors.Window.G >= 220 Then
					If System.Drawing.SystemColors.Window.B >= 220 Then
						TreeView.Appearance.BackColor = System.Drawing.Color.AliceBlue
					End If
				End If
			End If

			If SystemInformation.HighContrast Then
                TabStrip.Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                TabStrip.Appearance.BackColor = Me.BackColor
                TabStrip.ClientAreaAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
                TabStrip.ClientAreaAppearance.BackColor = Me.BackColor
			End If

			Visible = True
			txtPath.Focus()

        Catch e1 As Exception
            AssertDebugNotify(e1, "", MsgBoxStyle.Critical)
        End Try

	End Sub

#End Region

#Region " expand button for local paths in the tree view "
	''' <summary>
	''' Fills a node's children on first expansion. A node whose first child has empty text holds
	''' only a placeholder, so it is enumerated, sorted when required and re-checked from txtPath.
	''' </summary>
	Private Sub TreeView_AfterExpand(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles TreeView.AfterExpand
		'******************************************************************************
		'Open up a directory path to the select one
		'******************************************************************************
		Static InExpand As Boolean
		Dim eNode As Infragistics.Win.UltraWinTree.UltraTreeNode

        eNode = e.TreeNode
        If InExpand Then Exit Sub
        Try
            InExpand = True
            '******************************************************************************
            'If in match rule sub directories mode, then collapse all but the top level root
            'which at some time should be the value of m_MyComputerIdx if the file browse code
            'is used.
            '******************************************************************************
            If SelectRuleSubdirs Then
                Dim CompNode As Infragistics.Win.UltraWinTree.UltraTreeNode
                Dim FirstNode As Infragistics.Win.UltraWinTree.UltraTreeNode
                FirstNode = eNode
                While Not FirstNode.Parent Is Nothing
                    FirstNode = FirstNode.Parent
                End While
                ' In rule mode only one root stays loaded: the other roots are collapsed, emptied
                ' and given a blank child so they keep an expander and reload on their next
                ' expansion.
                For Each CompNode In TreeView.Nodes
                    If CompNode.Parent Is Nothing AndAlso Not CompNode Is FirstNode Then
                        CompNode.CollapseAll()
                        CompNode.Nodes.Clear()
                        CompNode.Nodes.Add("")
                    End If
                Next
            End If

            '******************************************************************************
            ' If folder node has data then expand the node
            '******************************************************************************
            Dim ch As Boolean
            ' ch is true when real children are already loaded.
            If 0 < eNode.GetNodeCount(False) Then
                ch = Len(eNode.Nodes(0).Text) > 0
            Else
                ch = False
            End If
            If Not ch Then

                Me.Enabled = False
                '--------------------------------------------------------------------------
                'Turn off sorting while filling the children gotten from the browse
                'enum function.
                '--------------------------------------------------------------------------
                eNode.Nodes.Override.Sort = Infragistics.Win.UltraWinTree.SortType.None
                clsBrowse.EnumFolder(TreeView, eNode, SelectRuleSubdirs)
                '******************************************************************************
                'Sort the child nodes alphabetically when selecting rule dirs or when the
                'folder asks for it
                '******************************************************************************
                Dim bi As BrowseTreeTag
                ' Tag holds the node's BrowseTreeTag; its Sort flag requests alphabetical order.
                bi = eNode.Tag
                If SelectRuleSubdirs OrElse bi.Sort Then
                    eNode.Nodes.Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
                End If

                eNode.BringIntoView(True)

                '******************************************************************************
                'Check all the rule paths that were specified by the path string
                '******************************************************************************
                SkipEvents = True
                clsBrowse.CheckSubfoldersFromText(TreeView, txtPath.Text, ProcessSubfolders)
                SkipEvents = False
            End If
        Catch eee As Exception
            AssertDebugNotify(eee, "", MsgBoxStyle.Critical)
        Finally
            If Not Me.Enabled Then Me.Enabled = True
            InExpand = False
        End Try
    End Sub
	'*****************************************************************************************************************************
	'*****************************************************************************************************************************
#End Region
	''' <summary>
	''' Turns the selected node into a path in txtPath for folder mode. Top-level nodes give "\";
	''' nodes whose tag path begins with ::{ or \::{ leave the text unchanged. The While body runs
	''' at most once because every way out of it jumps to ExitCase.
	''' </summary>
	Private Sub TreeView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.Click

		Dim Path() As Byte
		Dim NodeCtr As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Rtn As Integer

        If SkipEvents Then Exit Sub
        If SelectRuleSubdirs Then Exit Sub

        Try
            Rtn = cSPI.SPI_RoutinePush("FSPIBrowseFolder.TreeView_Click", -2)
            ' Nothing is selected when the click lands on a blank area.
            If TreeView.SelectedNodes.Count > 0 Then    ' avoids an error
                NodeCtr = TreeView.SelectedNodes(0)     ' if the user clicks on a blank area
            Else
                GoTo ExitCase
            End If
            '******************************************************************************
            ' Is this the parent directory?  See if further action needed
            '******************************************************************************
            While Not NodeCtr.Parent Is Nothing
                '******************************************************************************
                'Avoid adding remote "My Computer" path elements
                '******************************************************************************
                With CType(NodeCtr.Tag, BrowseTreeTag)
                    If Strings.Left(.Path, 3) = "::{" OrElse Strings.Left(.Path, 4) = "\::{" Then
                        GoTo ExitCase
                    End If
                End With

                Path = Nothing
                ' BuildPath builds the text from the node chain; UpdateFolderPath then strips the
                ' trailing backslash and refreshes m_FolderPath.
                txtPath.Text = clsBrowse.BuildPath(NodeCtr, Path, Not SelectRuleSubdirs, False, True, False)
                UpdateFolderPath(False)
                GoTo ExitCase
            End While
            txtPath.Text = "\"

ExitCase:

        Catch ee As Exception
            AssertDebugNotify(ee, "", MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(Rtn)

    End Sub


    Private Sub FSPIBrowseFolder_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            txtPath.Focus()
        End If
    End Sub

    ''' <summary>
    ''' F1 anywhere on the form opens help topic 79.
    ''' </summary>
    Private Sub FSPIBrowseFolder_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            System.Windows.Forms.Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "79")
            hlpevent.Handled = True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    '******************************************************************************
    'These methods are used only to enumerate tree views
    '******************************************************************************

    Private Sub TreeView_AfterCheck(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles TreeView.AfterCheck
        ' Rebuilds the mask list after a checkbox changes: the masks are reparsed from txtPath,
        ' ProcessSubfolderClick applies the clicked node to them, and the combined masks replace
        ' the text. SkipEvents is set so check changes made by that call do not re-enter this
        ' handler.
        If SkipEvents Then Exit Sub

        Try
            SkipEvents = True
            If clsRuleMasks Is Nothing Then
                clsRuleMasks = New SPIRuleMasks
            End If
            clsRuleMasks.Initialize(txtPath.Text, "", ProcessSubfolders, False, True, False)
            clsBrowse.ProcessSubfolderClick(TreeView, e.TreeNode, clsRuleMasks)
            txtPath.Text = clsRuleMasks.AllDirMasks
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            SkipEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Each tab key maps to its own help topic; other keys leave the event unhandled.
    ''' </summary>
    Private Sub TabStrip_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles TabStrip.HelpRequested

        Try
            Dim CurrentPage As String
            If TabStrip.SelectedTab Is Nothing Then Exit Sub
            CurrentPage = TabStrip.SelectedTab.Key

            If CurrentPage = "Path" Then
                System.Windows.Forms.Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "79")
                hlpevent.Handled = True
            ElseIf CurrentPage = "Options" Then
                System.Windows.Forms.Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "87")
                hlpevent.Handled = True
            ElseIf CurrentPage = "Agent" Then
                System.Windows.Forms.Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "88")
                hlpevent.Handled = True
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Hiding the remove-unchanged option also unchecks it, so a hidden option cannot stay checked.
    ''' </summary>
    Private Sub chkArchive_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkArchive.CheckStateChanged
        ' Don't show remove unchanged archive files if not archiving
        chkArchiveClean.Visible = chkArchive.Checked
        If chkArchiveClean.Visible = False Then
            chkArchiveClean.Checked = False
        End If
    End Sub

End Class
