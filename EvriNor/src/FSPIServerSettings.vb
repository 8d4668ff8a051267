' Edits the machine entries held in MSPIDesktop.ServerSet, one entry at a time. Picking a row in
' comboMachineName makes that entry m_ServerItem, and FillDataForServer copies its flags, access
' name, port and credentials onto the controls. Each later control edit goes through
' MonitorFormChange, which writes just that field back into the entry through ValidateSettings and
' then sets the Save and Close buttons. Saving runs a full ValidateSettings pass, may test the
' agent, persists with ServerSet.UpdateDatabase, and rebuilds the combo in RefreshFormDisplay.
' m_SkipEvents is shared by all of these: code that writes controls itself raises it so the change
' events it causes are ignored, and lowers it again in a Finally block.
Option Strict Off
Option Explicit On
Imports SPIDBLib
Imports SPICommonLib
Imports QuaroTo
Imports SPIAgentSetLib
Imports System.Text
Imports SPILicenseLib.SPICrypto

''' <summary>
''' Edits are made directly on the ServerSet item held in m_ServerItem, so unsaved changes live in
''' that shared object until UpdateDatabase stores them or RejectChanges undoes them.
''' </summary>
Friend Class FSPIServerSettings
#Region "Form Specific Constant and Variable Declarations"
	''' <summary>
	''' Prefix for the routine names passed to SPI_RoutinePush, for example
	''' "FSPIServerSettings.cmdClose_Click".
	''' </summary>
	Const ModuleName As String = "FSPIServerSettings"
	'Flag to indicate whether or not data on current server entry was
	' modified. If it is modified, save it before closing, or when a new
	' server is selected.
	Private m_NeedSave As Boolean 'If true you need to save before doing other stuff
	'Flag to indicate whether changes are being made due to program
	' change in selections. If True, then no event procedures
	' do anything, as they are echoes of program change. Set this
	' True when changing things inside procedures.
	Private m_SkipEvents As Boolean = True
	'Flag to indicate that new entry is being made (server is being
	' added). Used to update combo currently containing selections
	Private m_NewEntry As Boolean
	'Server ID number of server currently being worked on
	Private m_ServerItem As SPIServerItem
	'Index to combo entry of server currently being worked on
	Private m_CurServerIdx As Integer
	'True if user does cancel
	Private m_Cancelling As Boolean
#End Region

#Region "Form Specific Subroutines"
	''' <summary>
	''' Each change handler passes its own control's handle, so ValidateSettings updates only the
	''' field tied to that control and not the whole entry.
	''' </summary>
	Private Sub chkAgent_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAgent.CheckStateChanged
		' m_SkipEvents starts True and only the Load handler first lowers it, so change events
		' raised while the form is still being built are dropped here.
		If m_SkipEvents Then Exit Sub
		MonitorFormChange(chkAgent.Handle)
	End Sub

	''' <summary>
	''' The five trace checkboxes each map to one fTrace or fWrapTrace bit in ValidateSettings, and
	''' UpdateButtonState enables them together with chkTraceControl.
	''' </summary>
	Private Sub chkTraceControl_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTraceControl.CheckStateChanged
        If m_SkipEvents Then Exit Sub
		MonitorFormChange(chkTraceControl.Handle)
	End Sub

	Private Sub chkTraceSession_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTraceSession.CheckStateChanged
        If m_SkipEvents Then Exit Sub
		MonitorFormChange(chkTraceSession.Handle)
	End Sub

	Private Sub chkTraceSockets_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTraceSockets.CheckStateChanged
        If m_SkipEvents Then Exit Sub
		MonitorFormChange(chkTraceSockets.Handle)
	End Sub

	Private Sub chkTraceDriver_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTraceDriver.CheckStateChanged
        If m_SkipEvents Then Exit Sub
		MonitorFormChange(chkTraceDriver.Handle)
	End Sub

	Private Sub chkWrapTrace_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWrapTrace.CheckStateChanged
        If m_SkipEvents Then Exit Sub
		MonitorFormChange(chkWrapTrace.Handle)
	End Sub

	''' <summary>
	''' The button text is set by UpdateButtonState. When it reads "Cancel", the close discards
	''' pending edits.
	''' </summary>
	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Dim cProc As Integer
        Try
            cProc = cSPI.SPI_RoutinePush(ModuleName & ".cmdClose_Click", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            'Mark that we want to abort if button's text is cancel
            If cmdClose.Text = "Cancel" Then
                ' m_Cancelling is set only when the displayed text is exactly "Cancel".
                ' FormClosing then skips its save prompt and goes straight to the discard path.
                m_Cancelling = True
            End If

            ' Close raises FormClosing, which reads m_Cancelling to choose between prompting,
            ' saving and discarding.
            Me.Close()
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            cSPI.SPI_RoutinePop(cProc)
        End Try
	End Sub


	''' <summary>
	''' Removes the selected machine entry, but refuses while any relation root path still refers to
	''' it. It first checks by AgentId and then by ServerId, and stops at the first query that
	''' returns rows.
	''' </summary>
	Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
		Dim cProc As Integer
		Dim iServerId As Integer
		Dim myRowsQ As DataTable
		Dim myRowsAgent As DataTable
		Try
			cProc = cSPI.SPI_RoutinePush(ModuleName & ".cmdRemove_Click", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)
			' With no entry selected there is nothing to remove, so message 2170 is shown and
			' focus goes back to the combo.
			If m_ServerItem Is Nothing Then
				cSPI.SPIMsgBox((SPI_Msg((2170))), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
				Me.comboMachineName.Focus()
				Exit Sub
			End If
			' An entry added during this selection (m_NewEntry) is dropped from ServerSet with the
			' second argument False and from the combo. The database reference checks below are
			' not run for it.
			If m_NewEntry Then
				'Delete this entry from our list and clear everything
				MSPIDesktop.ServerSet.Remove(m_ServerItem.ServerId, False)
				Me.comboMachineName.Items.RemoveAt(Me.comboMachineName.SelectedIndex)
				Me.comboMachineName.SelectedIndex = -1
				Me.comboMachineName.Focus()
				m_NeedSave = False
				ClearServerInfo()
				UpdateButtonState()
				Exit Sub
			End If
			'System Level
			myRowsQ = New DataTable
            ' Lists the distinct relation names whose root paths carry this entry's ServerId in
            ' the AgentId column.
            cAdoNet.FillDataTable("Select Distinct RelationRoots.RelationName FROM RelationRoots Inner Join RootPaths on RootPaths.RelationId = RelationRoots.RelationId Where RootPaths.AgentId=" & CStr(m_ServerItem.ServerId) & " ORDER BY RelationRoots.RelationName", myRowsQ)
			' Any row blocks removal. The names are joined with ", ", so rows "A" and "B" give "A,
			' B", which is then placed into message 3148 by String.Format.
			If myRowsQ.Rows.Count > 0 Then
				Dim sSysLvl As System.Text.StringBuilder
				sSysLvl = New StringBuilder(256)
                For Each myRow As DataRow In myRowsQ.Rows
                    If sSysLvl.Length > 0 Then sSysLvl.Append(", ")
                    sSysLvl.Append(CStr(myRow.Item("RelationName")))
                Next myRow
                cSPI.SPIMsgBox( _
                SPIMsgManager.SPI_Msg(3146, New String() {}) & _
                SPIMsgManager.SPI_Msg(3147, New String() {}) & _
                String.Format(SPIMsgManager.SPI_Msg(3148, New String() {}), sSysLvl.ToString), _
                   MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
			End If
			myRowsQ.Dispose()
			myRowsQ = Nothing
			'File Level
			myRowsAgent = New DataTable
			Dim sFileLvl As New System.Text.StringBuilder(256)
			sFileLvl.Append("Select Distinct RelationRoots.RelationName ")
			sFileLvl.Append("FROM RelationRoots ")
			sFileLvl.Append("Inner Join RootPaths on RootPaths.RelationId = RelationRoots.RelationId ")
            ' The second check uses the ServerId column of RootPaths, so an entry referenced in
            ' either column is kept.
            sFileLvl.Append("Where RootPaths.ServerId=")
            sFileLvl.Append(CStr(m_ServerItem.ServerId))
			sFileLvl.Append(" ORDER BY RelationRoots.RelationName")
            MSPIDesktop.cAdoNet.FillDataTable(sFileLvl.ToString, myRowsAgent)
			' As above, the names are joined with ", " and the removal stops after the message.
			If myRowsAgent.Rows.Count > 0 Then
				Dim mySelRows As New System.Text.StringBuilder(256)
				For Each f_rowRow As DataRow In myRowsAgent.Rows
                    If mySelRows.Length > 0 Then mySelRows.Append(", ")
                    mySelRows.Append(CStr(f_rowRow.Item("RelationName")))
                Next f_rowRow
                cSPI.SPIMsgBox("This machine is in use in a Root Path for a Relation. You must remove all references to this machine before it can be deleted. " & String.Format("This machine is in use by the Relations: {0}.", mySelRows.ToString), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
			End If
			myRowsAgent.Dispose()
            myRowsAgent = Nothing

			' The id is copied first because ClearServerInfo sets m_ServerItem to Nothing, and the
			' id is still needed for ServerSet.Remove afterwards.
			iServerId = m_ServerItem.ServerId
			Me.comboMachineName.Items.RemoveAt(Me.comboMachineName.SelectedIndex)
			Me.comboMachineName.SelectedIndex = -1
			Me.comboMachineName.Focus()
			' The form state is cleared before the entry is removed. Then Remove with True and
			' UpdateDatabase store the removal, and RefreshFormDisplay rebuilds the combo from
			' ServerSet so the row does not come back.
			m_NeedSave = False
			m_ServerItem = Nothing
			ClearServerInfo()
			UpdateButtonState()
            'Remove the server from the server set
            MSPIDesktop.ServerSet.Remove(iServerId, True)
            'Save it again so it will get updated permanently
            MSPIDesktop.ServerSet.UpdateDatabase()
			'Refresh here and give focus back to this combo
			RefreshFormDisplay()
		Catch excpError As System.Exception
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            cSPI.SPI_RoutinePop(cProc)
        End Try
	End Sub

	''' <summary>
	''' The Boolean result is not used here. The combo's SelectionChanged handler is the caller that
	''' checks it.
	''' </summary>
	Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        SaveServerInfo()
	End Sub

	''' <summary>
	''' Returns True only after full validation, the database update and the refresh have all run.
	''' It returns the default False when no entry is selected, when validation fails, or when an
	''' exception is trapped.
	''' </summary>
	Private Function SaveServerInfo() As Boolean
		Dim cProc As Integer
		Try
			cProc = cSPI.SPI_RoutinePush(ModuleName & ".SaveServerInfo", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            If m_ServerItem Is Nothing Then
                cSPI.SPIMsgBox("No server item is selected for updating. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Function
            End If

            ' Nothing converts to IntPtr.Zero, so every field is checked and written with messages
            ' shown. ValidateSettings also returns False at once while m_SkipEvents is True.
            If Not ValidateSettings(Nothing) Then Exit Function
            Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Disabling the form and calling DoEvents lets the wait cursor and the disabled state
            ' paint before the slow agent and database work starts.
            Me.Enabled = False
            System.Windows.Forms.Application.DoEvents()
            With m_ServerItem
                ' Entries that are not agents always take their ServerName as AgentAccessName, so
                ' the stored access name never goes stale for them.
                If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) = False Then
                    .AgentAccessName = .ServerName
                End If
                If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                    ' An agent entry whose server info was never fetched (SV_Undefined) is tested
                    ' once without a success message, so its type and flags are filled in before
                    ' saving.
                    If .SvrInfo.SV_Type = SPIAgentItem.SV_Constant.SV_Undefined Then
                        TestAgentConnection(False)
                    End If
                End If
            End With
            ' Persists every ServerSet change, not only this entry's. StartNeededTraces then
            ' applies the trace settings to the local agent.
            MSPIDesktop.ServerSet.UpdateDatabase()
            'Refresh Agents and such
            MSPIDesktop.ServerSet.LocalServer.StartNeededTraces(MSPIDesktop.AgentSet.LocalAgent)
            SaveServerInfo = True
            ' Resetting NumPswdChanges matters because UpdateButtonState keeps Save enabled while
            ' that count is above zero, even when m_NeedSave is False.
            m_ServerItem.NumPswdChanges = 0
            m_NeedSave = False
            Me.Enabled = True
            ' RefreshFormDisplay rebuilds the combo and selects m_ServerItem again by
            ' Object.Equals, so the saved entry stays selected.
            RefreshFormDisplay()
        Catch excpError As System.Exception
            'Standard error trap
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' Whatever path left the Try block, the form is enabled again here, so an exception
            ' during the save cannot leave it locked.
            If Me.Enabled = False Then Me.Enabled = True
            cSPI.SPI_RoutinePop(cProc)
        End Try
    End Function

    ''' <summary>
    ''' Attaches to and logs onto the agent for the current entry, or uses the local agent for
    ''' entries that are not agents. On success it stores the fetched server info on that entry. The
    ''' result is what SPIAgent_GetServerInfo returns, or False after a failed connection or login.
    ''' </summary>
    Private Function TestAgentConnection(ByVal DisplaySuccess As Boolean) As Boolean
        Dim iProc As Integer
        Dim sUnableSet As String = ""
        Dim sLoggedOnSP_Id As String = ""
        Dim sMsg As String

        'Test a new connection.
        TestAgentConnection = False
        Dim TestAgent As SPIAgentItem = Nothing
        Dim SetServer As SPIServerItem
        Dim SvrInfo As SPIAgentItem.SPI_SERVER_INFO = Nothing
        Dim blnRslt As Boolean
        Dim newAgentId As Guid

        Try
            iProc = cSPI.SPI_RoutinePush(ModuleName & ".TestAgentConnection", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            ' For entries that are not agents, SetServer stays as the local server entry. The
            ' server info, privileges and agent version found below are then written to that
            ' entry, not to m_ServerItem.
            SetServer = MSPIDesktop.ServerSet.LocalServer
            With m_ServerItem
                If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                    SetServer = m_ServerItem
                    sMsg = vbCrLf & SPIMsgManager.SPI_Msg(22, New String() {SetServer.ServerName})
                    ' AttachAgent is given the entry's stored AgentReg1 and AgentReg2 values. It
                    ' returns a new agent id through newAgentId, which this method does not use.
                    TestAgent = MSPIDesktop.AgentSet.AttachAgent(SetServer.ServerName, SetServer.AgentAccessName, SetServer.PortNumber, SetServer.ServerId, System.Guid.Empty, newAgentId, True, SetServer.AgentReg1, SetServer.AgentReg2)
                Else
                    TestAgent = MSPIDesktop.AgentSet.LocalAgent
                    sMsg = vbCrLf & SPIMsgManager.SPI_Msg(23)
                End If
            End With
            ' ConnectAgentToSession returns its error as an SPIException value instead of throwing
            ' it. blnRslt and sLoggedOnSP_Id are filled ByRef.
            Dim excpError As SPICommonLib.SPIException = MSPIDesktop.AgentSet.ConnectAgentToSession(TestAgent, blnRslt, True, True, sLoggedOnSP_Id)
            If blnRslt Then
                'Client is an admin on the Agent, set privileges to 0
                SetServer.PrivilegesEnabled = 0
            End If
            ' The failure cases are kept apart: not reachable at all (with extra exception text
            ' for the local agent), versus reached but not logged on.
            If Not TestAgent.Connected Then
                If TestAgent Is MSPIDesktop.AgentSet.LocalAgent Then
                    sMsg = SPIMsgManager.SPI_Msg(2191)
                    sLoggedOnSP_Id = ""
                    If Not excpError Is Nothing Then
                        sMsg = sMsg & excpError.Message
                    End If
                Else
                    sMsg = "Unable to connect to the " & TestAgent.DisplayName & " Service. The SPIAgent Service may not be running, the machine may be inaccessible, or you may have specified the DNS name incorrectly. "
                    sLoggedOnSP_Id = ""
                End If
                cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                ' GoTo TestAgentDone leaves the Try block. The Finally block still pops the
                ' routine, and the function returns its initial False.
                GoTo TestAgentDone
            Else
                If Not TestAgent.LoggedOntoAgent Then
                    sMsg = "You have successfully communicated with the SPIAgent Service on " & TestAgent.DisplayName & ", but your login credentials failed. " _
                       & "Please correct your user name and password. Your account must have the 'Logon as a Batch Job' User Rights Assignment, configured in your Local Security Policy on the remote machine. "
                    sLoggedOnSP_Id = ""
                    cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo TestAgentDone
                Else
                    Me.lblDLL_Version.Text = SPIMsgManager.SPI_Msg(3149) & TestAgent.DLL_Version
                End If
            End If
            ' A non-empty id is turned into id & message 3150 & id. For example "X" becomes "X",
            ' then that message text, then "X" again, which is appended to the result messages
            ' below.
            If Len(sLoggedOnSP_Id) > 0 Then
                sLoggedOnSP_Id = sLoggedOnSP_Id & SPIMsgManager.SPI_Msg(3150) & sLoggedOnSP_Id
            End If
            'Save Agent Information
            SvrInfo.ServerName = SetServer.ServerName
            SvrInfo.Comment = SetServer.Comment
            TestAgentConnection = TestAgent.SPIAgent_GetServerInfo(SvrInfo)
            ' The info is stored only when the call succeeded and also returned a defined SV_Type.
            ' Otherwise message 2196 is shown with cSPI.SPIErr_Description.
            If TestAgentConnection And SvrInfo.SV_Type <> SPIAgentItem.SV_Constant.SV_Undefined Then
                SetServer.SvrInfo = SvrInfo
                SetServer.ServerVoid = False
                ' Bit 1 of SV_Flags decides the server flag. If SV_Flags is 3, the bit is set and
                ' fIsServer is cleared; if it is 2, the bit is clear and fIsServer is set.
                If CBool(SvrInfo.SV_Flags And 1) Then
                    SetServer.Flags = SetServer.Flags And Not SPIServerItem.ServersFlags.fIsServer
                Else
                    SetServer.Flags = SetServer.Flags Or SPIServerItem.ServersFlags.fIsServer
                End If
                sMsg = SPIMsgManager.SPI_Msg(2195, New String() {comboMachineName.Text}) & sLoggedOnSP_Id
                If DisplaySuccess Then
                    cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                End If
            Else
                sMsg = SPIMsgManager.SPI_Msg(2196, New String() {SetServer.ServerName}) & SPIMsgManager.SPI_Msg(2197) & cSPI.SPIErr_Description & sLoggedOnSP_Id
                cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
            'Finally if successful return the version of the dll.
            SetServer.SaveAgentVersion(TestAgent)
            ' The agent version and the new server info are persisted even when this runs from the
            ' Test button, where no Save was pressed.
            MSPIDesktop.ServerSet.UpdateDatabase()
        Catch excpError As System.Exception
            ' The failure message names m_ServerItem rather than SetServer, because SetServer may
            ' not have been assigned when the exception occurred.
            SPI_AssertErrAttach(excpError)
            sMsg = SPIMsgManager.SPI_Msg(2196, New String() {m_ServerItem.ServerName}) & SPIMsgManager.SPI_Msg(2197) & cSPI.SPIErr_Description & sLoggedOnSP_Id
            cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
        Finally
            cSPI.SPI_RoutinePop(iProc)
        End Try

TestAgentDone:
    End Function

    ''' <summary>
    ''' Tests the stored settings of the selected entry and then refreshes the labels and the
    ''' selection.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTest.Click
        Dim cProc As Integer
        'Test a new connection.
        Try
            cProc = cSPI.SPI_RoutinePush(ModuleName & ".cmdTest_Click", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)
            If m_ServerItem Is Nothing Then
                cSPI.SPIMsgBox((SPI_Msg((2183))), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If
            ' Save being enabled means there are unsaved edits. The test is refused so that it
            ' never runs against settings that were not saved.
            If cmdSave.Enabled Then
                cSPI.SPIMsgBox((SPI_Msg((2184))), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If
            Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Me.Enabled = False
            System.Windows.Forms.Application.DoEvents()
            TestAgentConnection(True)
            Me.Enabled = True
            ' LicensesOnly True skips rebuilding the list. RefreshFormDisplay only selects the
            ' entry again and refills its controls with the info the test may have stored.
            RefreshFormDisplay(True)
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If Me.Enabled = False Then Me.Enabled = True
            cSPI.SPI_RoutinePop(cProc)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the user changes the selected machine. It offers to save or drop pending edits on
    ''' the previous entry, handles the placeholder row that adds a new machine, and then loads the
    ''' chosen entry.
    ''' </summary>
    Private Sub comboMachineName_SelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles comboMachineName.SelectionChanged
        Dim cProc As Integer
        Dim result As MsgBoxResult
        Dim ServerName As String
        Try
            cProc = cSPI.SPI_RoutinePush(ModuleName & ".comboMachineName_SelectionChanged", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)
            ' The early exit still passes through the Finally block below, because Exit Sub inside
            ' Try always runs Finally.
            If m_SkipEvents Then Exit Sub
            ' Held True for the handler, except while saving, so that the SelectedIndex changes and control writes
            ' made here are not taken as user edits.
            m_SkipEvents = True 'Avoid program events from SelectChangeds
            'First, see if there is a prior server entry that changed. In this
            ' case, ask if they want to save it off.
            If Me.cmdSave.Enabled Then
                ' The prompt names the previous entry through m_CurServerIdx, since SelectedIndex
                ' already points at the new choice.
                result = cSPI.SPIMsgBox(String.Format(SPI_Msg(3151), Me.comboMachineName.Items.Item(m_CurServerIdx).DisplayText), MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)
                If result = MsgBoxResult.Yes Then
                    ' The save refills the list and selects the saved machine, so the row chosen
                    ' is found again by its value afterwards.
                    Dim Chosen As Infragistics.Win.ValueListItem = Me.comboMachineName.SelectedItem
                    ' ValidateSettings and RefreshFormDisplay both return at once while
                    ' m_SkipEvents is True, so it is lowered for the length of the save.
                    m_SkipEvents = False
                    If Not SaveServerInfo() Then
                        'If fail message, then cancel selection
                        m_SkipEvents = True
                        ' A failed save puts the previous row back with events suppressed, so this
                        ' handler does not run again for that change.
                        Me.comboMachineName.SelectedIndex = m_CurServerIdx
                        m_SkipEvents = False
                        Exit Sub
                    End If
                    m_SkipEvents = True
                    ' The save rebuilt the list and selected the saved entry again, so the user's
                    ' chosen row is found by its DataValue in the new list and selected.
                    If Chosen IsNot Nothing Then Me.comboMachineName.SelectedItem = Me.comboMachineName.Items.ValueList.FindByDataValue(Chosen.DataValue)
                Else
                    'If user does not want to save, just cancel that change
                    If m_NewEntry Then
                        ' Declining on an entry added this session removes its row at
                        ' m_CurServerIdx and its ServerSet item with False. ClearServerInfo then
                        ' resets the form state.
                        Me.comboMachineName.Items.RemoveAt(m_CurServerIdx)
                        m_NeedSave = False
                        If Not m_ServerItem Is Nothing Then
                            MSPIDesktop.ServerSet.Remove(m_ServerItem.ServerId, False)
                            m_ServerItem = Nothing
                        End If
                        ClearServerInfo()
                        UpdateButtonState()
                    ElseIf Not m_ServerItem Is Nothing Then
                        ' RejectChanges returns the existing entry's properties to their stored
                        ' values. The controls are filled again further down.
                        m_ServerItem.RejectChanges()
                        'Note:Screen will be refreshed below, no need to do here
                    End If
                End If
            End If
            ' Cleared before the new choice is examined. It is set again only when a machine is
            ' added below.
            m_NewEntry = False
            'If a new selection and no selection currently in combo,
            ' then this is a new server. Add new server information
            If Me.comboMachineName.SelectedIndex >= 0 Then
                ' A row whose DataValue is Nothing is the placeholder that RefreshFormDisplay
                ' adds. Choosing it starts adding a new machine instead of loading one.
                If Me.comboMachineName.Items.Item(Me.comboMachineName.SelectedIndex).DataValue Is Nothing Then
                    ClearServerInfo()
                    'Add a new selection, and clear info for other items
                    ' on the form to prepare for a new selection
                    ' There is a new server; prompt for it
                    ServerName = Trim(cSPI.SPI_InputBox(SPI_Msg(3152) & SPI_Msg(3153), , , , ))
                    ' A leading UNC prefix is stripped, so "\\HOST1" becomes "HOST1".
                    If Strings.Left(ServerName, 2) = "\\" Then ServerName = Mid(ServerName, 3)
                    If Len(ServerName) = 0 Then 'No name was specified. Go back to NO selection in combo
                        Me.comboMachineName.SelectedIndex = -1
                    Else
                        ' A lookup with empty access names finds an existing entry with the same
                        ' computer name. The user may then keep the duplicate only by giving a
                        ' different Agent Access Name.
                        m_ServerItem = MSPIDesktop.ServerSet.FindServer(ServerName, "", "")
                        If Not m_ServerItem Is Nothing Then
                            If cSPI.SPIMsgBox("The computer name '" & ServerName & "' already exists. Do you want to create a duplicate computer name with a different Agent Access Name (DNS Name or IP Address)? ", MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel) = MsgBoxResult.No Then
                                Me.comboMachineName.SelectedIndex = -1
                                Exit Sub
                            End If

                            ' The typed access name is written into txtAgentAccessName, which
                            ' AddServer reads below. m_SkipEvents is True here, so its TextChanged
                            ' handler does nothing.
                            Me.txtAgentAccessName.Text = cSPI.SPI_InputBox("Enter Agent Access Name for your new machine. This should be a DNS Name or dotted IP address. Do not use a NetBIOS name since you are working with duplicate computer names. A blank entry will cancel your request. ", "", , , )
                            Me.txtAgentAccessName.Text = Trim(Me.txtAgentAccessName.Text)
                            If Len(Me.txtAgentAccessName.Text) = 0 Then 'Entry was cancelled. Go back to NO selection in combo
                                Me.comboMachineName.SelectedIndex = -1
                                Exit Sub
                            End If
                            ' The second lookup includes the access name, so an exact name and
                            ' access-name pair is rejected as already defined.
                            m_ServerItem = MSPIDesktop.ServerSet.FindServer(ServerName, Me.txtAgentAccessName.Text, "")
                            If Not m_ServerItem Is Nothing Then
                                cSPI.SPIMsgBox("Your Computer Name and Computer Access Name are already defined. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                Me.comboMachineName.SelectedIndex = -1
                                Exit Sub
                            End If
                        End If

                        'Add it to the list
                        Me.comboMachineName.SortStyle = Infragistics.Win.ValueListSortStyle.None
                        ' For a name that is not a duplicate, txtAgentAccessName was emptied by
                        ' ClearServerInfo, so AddServer receives an empty access name.
                        m_ServerItem = MSPIDesktop.ServerSet.AddServer(ServerName, Me.txtAgentAccessName.Text, "")
                        Dim mine As Infragistics.Win.ValueListItem = Me.comboMachineName.Items.Add(m_ServerItem, m_ServerItem.DisplayName)
                        ' Sorting is turned off while the row is added and turned back on
                        ' afterwards, so the new row's index may move. It is selected through the
                        ' returned item reference instead of by index.
                        Me.comboMachineName.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
                        'Set this as the currently selected item (need if Add a service item
                        Me.comboMachineName.SelectedItem = mine
                        m_NewEntry = True
                    End If
                End If
            End If
            'If entry selected
            If Me.comboMachineName.SelectedIndex >= 0 Then
                ' Real rows carry their SPIServerItem as DataValue. Option Strict Off allows the
                ' late-bound assignment to m_ServerItem on the next line.
                If Not Me.comboMachineName.Items.Item(Me.comboMachineName.SelectedIndex).DataValue Is Nothing Then
                    'Get Server ID of selected machine
                    m_ServerItem = Me.comboMachineName.SelectedItem.DataValue
                    FillDataForServer()
                Else
                    'Empty all scren values, selection was cancelled or server not
                    ' valid
                    ClearServerInfo()
                End If
            Else
                'Empty all screen values, but do not cancel server selection
                ClearServerInfo()
            End If
            ' Remembered for the next selection change and for the FormClosing prompt, which both
            ' name the previous entry through this index.
            m_CurServerIdx = Me.comboMachineName.SelectedIndex
        Catch excpError As System.Exception
            'Standard error trap
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            ' The DLL version shown belongs to the last test, so it is cleared whenever the
            ' selection changes.
            lblDLL_Version.Text = ""
            m_SkipEvents = False
            ' The combo's handle matches none of the field checks in ValidateSettings. So this
            ' call only sets m_NeedSave from ClassChanged and refreshes the buttons.
            MonitorFormChange(comboMachineName.Handle)
            cSPI.SPI_RoutinePop(cProc)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the current entry's edits are kept when the form closes. The close itself is
    ''' never cancelled here.
    ''' </summary>
    Private Sub FSPIServerSettings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim cProc As Integer
        Try
            cProc = cSPI.SPI_RoutinePush(ModuleName & ".FSPIServerSettings_FormClosing", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            'If m_Cancelling has not been set, then do it now.
            'If this is assigned to a server,
            '   and something has changed about it
            If Not m_Cancelling Then
                If Not m_ServerItem Is Nothing Then
                    ' ClassChanged covers edits already written into the entry, and m_NeedSave
                    ' covers the form's own pending flag. Either one triggers the prompt.
                    If m_ServerItem.ClassChanged Or m_NeedSave Then
                        If cSPI.SPIMsgBox("Do you want to save your changes for the server " & Me.comboMachineName.Items.Item(m_CurServerIdx).DisplayText & "? ", MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel) = MsgBoxResult.Yes Then
                            ' A failed save is treated like a cancel, so the entry is reverted or
                            ' removed below rather than left half-edited.
                            If Not SaveServerInfo() Then
                                cSPI.SPIMsgBox("Unable to save changes. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                m_Cancelling = True
                            End If
                        Else
                            m_Cancelling = True
                        End If
                    End If
                End If
            End If

            ' On the discard path, an entry added this session is removed from ServerSet with
            ' False, and an existing entry's edits are undone with RejectChanges.
            If m_Cancelling Then
                'If we are cancelling, then do not save anything
                If Not m_ServerItem Is Nothing Then
                    If m_NewEntry Then
                        MSPIDesktop.ServerSet.Remove(m_ServerItem.ServerId, False)
                        m_ServerItem = Nothing
                    Else
                        m_ServerItem.RejectChanges()
                    End If
                End If
            End If
        Catch exp As System.Exception
            MSPIDesktop.AssertDebugNotify(exp)
        Finally
            cSPI.SPI_RoutinePop(cProc)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form and builds the machine list. The status bar sequence number taken here is
    ''' used to reset the bar in Finally.
    ''' </summary>
    Private Sub FSPIServerSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim cProc As Integer
        Dim iStatusSeq As Integer
        Try
            cProc = cSPI.SPI_RoutinePush(ModuleName & ".Form_Load", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            '''' Say we are loading
            iStatusSeq = cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPIStatusBar_Text, SPIMsgManager.SPI_Msg(27), , Windows.Forms.Cursors.WaitCursor)

            '''' Start out not being in a process or skipping events
            m_SkipEvents = False
            ' The icon and tooltip state come from the desktop form, and KeyPreview lets the form
            ' see key presses before its controls do.
            Me.Icon = MSPIDesktop.fDesktop.Icon
            Me.ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active
            Me.KeyPreview = True

            '''' Force load of server and group sets from database
            MSPIDesktop.ServerSet.Initialize()

            ' m_SkipEvents was lowered just above. RefreshFormDisplay would return without
            ' building the list while it is still True.
            RefreshFormDisplay()

        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPIStatusBar_Reset, , iStatusSeq)
            cSPI.SPI_RoutinePop(cProc)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the combo from ServerSet unless LicensesOnly is set. It then selects m_ServerItem
    ''' again and fills its controls, or clears them when the entry is not found.
    ''' </summary>
    Private Sub RefreshFormDisplay(Optional ByRef LicensesOnly As Boolean = False)
        Dim iProc As Integer
        Dim ItemIdx As Integer
        Dim lvlItem As Infragistics.Win.ValueListItem
        Dim selServerItem As SPIServerItem
        ' Returns without doing anything while events are suppressed. Callers that have raised
        ' m_SkipEvents must lower it before calling.
        If Me.m_SkipEvents Then Exit Sub
        Try
            iProc = cSPI.SPI_RoutinePush(ModuleName & ".RefreshFormDisplay", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            m_SkipEvents = True
            If Not LicensesOnly Then
                'Build the items in the server list
                Me.comboMachineName.SortStyle = Infragistics.Win.ValueListSortStyle.None
                ' The list is rebuilt as one placeholder row with a Nothing DataValue followed by
                ' one row per non-Nothing ServerSet item. ServerSet is indexed from 1 to Count.
                Me.comboMachineName.Items.Clear()
                ' Old indexes become invalid once the list is cleared, so the remembered index is
                ' reset until the selection is found again.
                m_CurServerIdx = -1 'New ServerItem may have been added. That changes count
                lvlItem = Me.comboMachineName.Items.Add(Nothing, SPIMsgManager.SPI_Msg(3154))
                For ItemIdx = 1 To MSPIDesktop.ServerSet.Count
                    selServerItem = MSPIDesktop.ServerSet.Item(ItemIdx)
                    If Not selServerItem Is Nothing Then
                        lvlItem = Me.comboMachineName.Items.Add(selServerItem, selServerItem.DisplayName)
                    End If
                Next
                Me.comboMachineName.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
            End If

            'Remove as selected item.
            '  If there is a previously chosen value, then select it
            Me.comboMachineName.SelectedIndex = -1
            If Not m_ServerItem Is Nothing Then
                ' The scan skips the placeholder row and matches with Object.Equals. The first
                ' match becomes the selection and its data is loaded.
                For ItemIdx = 0 To Me.comboMachineName.Items.Count - 1 '---> FOR LOOP
                    If Not Me.comboMachineName.Items.Item(ItemIdx).DataValue Is Nothing Then
                        If Object.Equals(m_ServerItem, Me.comboMachineName.Items.Item(ItemIdx).DataValue) Then
                            Me.comboMachineName.SelectedIndex = ItemIdx
                            FillDataForServer()
                            Exit For
                        End If
                    End If
                Next
            End If

            ' With no match, ClearServerInfo empties the controls and also drops m_ServerItem.
            If Me.comboMachineName.SelectedIndex < 0 Then
                ClearServerInfo()
            End If
            m_CurServerIdx = Me.comboMachineName.SelectedIndex
            UpdateButtonState()
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            ' The flag is lowered however the Try block ended. Early return at the top leaves it
            ' untouched.
            m_SkipEvents = False
            cSPI.SPI_RoutinePop(iProc)
        End Try
    End Sub

    ''' <summary>
    ''' Sets which buttons and fields are enabled, based on the pending-save state, the selected row
    ''' and the agent checkbox.
    ''' </summary>
    Private Sub UpdateButtonState()
        Try
            'Set save now enabled if we NeedSave
            If (m_NeedSave) OrElse ((Not m_ServerItem Is Nothing) AndAlso (m_ServerItem.NumPswdChanges > 0)) Then
                cmdSave.Enabled = True
                cmdClose.Text = SPIMsgManager.SPI_Msg(3)
            Else
                cmdSave.Enabled = False
                cmdClose.Text = SPIMsgManager.SPI_Msg(8)
            End If
            'Disable remove until there is a name.
            Dim bSelDefaults As Boolean = False
            If Me.comboMachineName.SelectedIndex >= 0 Then
                If Not Me.comboMachineName.Items.Item(Me.comboMachineName.SelectedIndex).DataValue Is Nothing Then
                    bSelDefaults = True
                End If
            End If
            ' Remove needs a real entry that was not added during this selection. Test also needs
            ' no pending edits, matching the check in cmdTest_Click.
            Me.cmdRemove.Enabled = (Me.comboMachineName.SelectedIndex > -1) AndAlso (bSelDefaults) AndAlso (m_NewEntry = False)
            Me.cmdTest.Enabled = (Me.comboMachineName.SelectedIndex > -1) AndAlso (bSelDefaults) AndAlso (Me.m_NeedSave = False)
            ' The access name, port, user name and password fields only apply to agent entries, so
            ' they follow chkAgent.
            Me.lblAgentAccessName.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.txtAgentAccessName.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.lblServerPort.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.txtServerPort.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.lblUserName.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.txtUserName.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.lblPassword.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            Me.txtPassword.Enabled = (Me.chkAgent.CheckState = System.Windows.Forms.CheckState.Checked)
            ' Trace control is enabled for agent entries, and also when the selected row's text
            ' matches the local agent's name (case-insensitive).
            chkTraceControl.Enabled = chkAgent.Checked
            If Me.comboMachineName.SelectedIndex > -1 Then
                'Always allow control trace with this agent, since we can change it at will.
                If bSelDefaults Then
                    If StrComp(MSPIDesktop.AgentSet.LocalAgent.AgentName, Me.comboMachineName.Text, CompareMethod.Text) = 0 Then
                        chkTraceControl.Enabled = True
                    End If
                End If
            End If
            ' The remaining trace options and their note follow chkTraceControl, so they are never
            ' enabled without it.
            chkTraceSession.Enabled = chkTraceControl.Enabled
            chkTraceSockets.Enabled = chkTraceControl.Enabled
            chkTraceDriver.Enabled = chkTraceControl.Enabled
            chkWrapTrace.Enabled = chkTraceControl.Enabled
            lblOnlyIfTechSupport.Enabled = chkTraceControl.Enabled
            cmdApplyUpdates.Enabled = Me.chkAgent.Checked
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        End Try
    End Sub

    ''' <summary>
    ''' With hWnd Zero, checks and writes every field into m_ServerItem. With a control's handle,
    ''' only that control's field is handled. Quiet hides the messages. It returns True on success
    ''' and the default False when a check fails, when events are suppressed, or when an exception
    ''' is trapped.
    ''' </summary>
    Private Function ValidateSettings(ByVal hWnd As System.IntPtr, Optional ByRef Quiet As Boolean = False) As Boolean
        Dim iProc As Integer
        Dim blnVerify As Boolean
        ' Returning here gives False, which is why SaveServerInfo's callers lower m_SkipEvents
        ' first.
        If Me.m_SkipEvents Then Exit Function
        Try
            iProc = cSPI.SPI_RoutinePush(ModuleName & ".ValidateSettings", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            '''' We are setting the options on the form
            ' so do not process events about the change
            m_SkipEvents = True

            ' With no entry there is nothing to write, so validation counts as passed.
            ' m_SkipEvents was raised above, so the checkbox and text writes below do not re-enter
            ' MonitorFormChange.
            If m_ServerItem Is Nothing Then
                ValidateSettings = True
                Exit Function
            End If
            With m_ServerItem

                'Verify Agent
                If hWnd = System.IntPtr.Zero OrElse hWnd = chkAgent.Handle Then
                    If chkAgent.Checked Then
                        .Flags = .Flags Or SPIServerItem.ServersFlags.fIsSPIAgent
                    Else
                        ' Clearing the agent flag is allowed only when no relation root path
                        ' references this entry by AgentId. Otherwise the names are listed and the
                        ' flag stays set.
                        If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                            'Check if this agent is in use in the sysLevel Roots.
                            Dim myRowsSQL As DataTable
                            myRowsSQL = New DataTable
                            cAdoNet.FillDataTable("Select Distinct RelationRoots.RelationName FROM RelationRoots Inner Join RootPaths on RootPaths.RelationId = RelationRoots.RelationId Where RootPaths.AgentId=" & CStr(.ServerId) & " ORDER BY RelationRoots.RelationName", myRowsSQL)
                            If myRowsSQL.Rows.Count > 0 Then
                                blnVerify = True
                                Dim mySelSysRows As New System.Text.StringBuilder(256)
                                For Each f_rowRow As DataRow In myRowsSQL.Rows
                                    If mySelSysRows.Length > 0 Then mySelSysRows.Append(", ")
                                    mySelSysRows.Append(CStr(f_rowRow.Item("RelationName")))
                                Next f_rowRow
                                cSPI.SPIMsgBox( _
                                   SPIMsgManager.SPI_Msg(3146, New String() {}) & _
                                   SPIMsgManager.SPI_Msg(3155, New String() {}) & String.Format(SPIMsgManager.SPI_Msg(3148, New String() {}), mySelSysRows.ToString), _
                                   MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            End If
                            myRowsSQL.Dispose()
                            myRowsSQL = Nothing
                        End If
                        If Not blnVerify Then
                            .Flags = .Flags And Not SPIServerItem.ServersFlags.fIsSPIAgent
                        Else
                            .Flags = .Flags Or SPIServerItem.ServersFlags.fIsSPIAgent
                            ' Ticks the box again so the form matches the kept flag. Events are
                            ' suppressed, so this does not loop back here.
                            chkAgent.CheckState = System.Windows.Forms.CheckState.Checked
                        End If
                    End If
                End If

                'Verify Control
                If hWnd = System.IntPtr.Zero OrElse hWnd = chkTraceControl.Handle Then
                    ' Each trace checkbox sets or clears its own bit and leaves the other Flags
                    ' bits alone.
                    If chkTraceControl.Checked Then .Flags = .Flags Or SPIServerItem.ServersFlags.fTraceControl Else .Flags = .Flags And Not SPIServerItem.ServersFlags.fTraceControl
                End If
                'Verify Session
                If hWnd = System.IntPtr.Zero OrElse hWnd = chkTraceSession.Handle Then
                    If chkTraceSession.Checked Then .Flags = .Flags Or SPIServerItem.ServersFlags.fTraceSession Else .Flags = .Flags And Not SPIServerItem.ServersFlags.fTraceSession
                End If
                'Verify Sockets
                If hWnd = System.IntPtr.Zero OrElse hWnd = chkTraceSockets.Handle Then
                    If chkTraceSockets.Checked Then
                        .Flags = .Flags Or SPIServerItem.ServersFlags.fTraceSockets
                    Else
                        .Flags = .Flags And Not SPIServerItem.ServersFlags.fTraceSockets
                    End If
                End If
                'Verify Driver
                If hWnd = System.IntPtr.Zero OrElse hWnd = chkTraceDriver.Handle Then
                    If chkTraceDriver.Checked Then
                        .Flags = .Flags Or SPIServerItem.ServersFlags.fTraceDriver
                    Else
                        .Flags = .Flags And Not SPIServerItem.ServersFlags.fTraceDriver
                    End If
                End If
                'Verify Wrap Trace
                If hWnd = System.IntPtr.Zero OrElse hWnd = chkWrapTrace.Handle Then
                    If chkWrapTrace.Checked Then
                        .Flags = .Flags Or SPIServerItem.ServersFlags.fWrapTrace
                    Else
                        .Flags = .Flags And Not SPIServerItem.ServersFlags.fWrapTrace
                    End If
                End If

                'Verify agent access name.
                If hWnd = System.IntPtr.Zero OrElse hWnd = txtAgentAccessName.Handle Then
                    ' The access name is trimmed before it is stored, so "  host " is saved as
                    ' "host".
                    .AgentAccessName = Trim(txtAgentAccessName.Text)
                End If

                'Verify server port
                If hWnd = System.IntPtr.Zero OrElse hWnd = txtServerPort.Handle Then
                    ' Text that is not numeric but equals message 7 (case-insensitive) stores port
                    ' 0. Any other non-numeric text fails with message 2244.
                    If Not IsNumeric(txtServerPort.Text) Then
                        If StrComp(txtServerPort.Text, SPIMsgManager.SPI_Msg(7), CompareMethod.Text) = 0 Then
                            ' empty server port is a valid value to use the default
                            '  it is necesary to a do this, because if they enter an empty value,
                            '  then the form changes it to 0 which is valid and would override
                            '  the value from the registry incorrectly.
                            .PortNumber = 0
                        Else
                            If Not Quiet Then
                                cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2244), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                Me.txtServerPort.Focus()
                            End If
                            Exit Function
                        End If
                    Else
                        ' Option Strict Off converts the text implicitly. The 0 to 65535 range is
                        ' checked only in the final full pass, so "70000" is accepted on a
                        ' keystroke but rejected on save.
                        .PortNumber = txtServerPort.Text
                    End If
                End If

                'Verify user name
                If hWnd = System.IntPtr.Zero OrElse hWnd = txtUserName.Handle Then
                    ' A non-blank user name is stored through Symmetric.TranslateTo with
                    ' RegistryKey1. A blank name fails only in the full pass with the agent box
                    ' ticked. On a keystroke, a blank name leaves AgentReg1 as it was.
                    If Len(Trim(txtUserName.Text)) > 0 Then
                        .AgentReg1 = Symmetric.TranslateTo(Trim(txtUserName.Text), SPILicenseLib.SPICrypto.Symmetric.SymKeys.RegistryKey1)
                    Else
                        If hWnd = System.IntPtr.Zero Then
                            If chkAgent.Checked Then
                                If Not Quiet Then
                                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3156), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                End If
                                ' Focus moves to the user name box even in Quiet mode. Only the
                                ' message is held back.
                                Me.txtUserName.Focus()
                                Exit Function
                            Else
                                .AgentReg1 = ""
                            End If
                        End If
                    End If
                    ' PathAgentReg1 is kept equal to AgentReg1 whenever this field is processed.
                    .PathAgentReg1 = .AgentReg1
                End If

                'Verify password
                If hWnd = System.IntPtr.Zero OrElse hWnd = txtPassword.Handle Then
                    If Len(Trim(txtPassword.Text)) > 0 Then
                        ' In the full pass, a password without a user name is rejected.
                        If Len(Trim(txtUserName.Text)) = 0 And hWnd = System.IntPtr.Zero Then
                            If Not Quiet Then
                                cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2243), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            End If
                            Me.txtUserName.Focus()
                            Exit Function
                        Else
                            ' The literal "secret password" is the text FillDataForServer shows in
                            ' place of a stored password. Leaving it unchanged keeps the stored
                            ' AgentReg2.
                            If StrComp(Me.txtPassword.Text, "secret password") = 0 Then
                                'Do nothing.
                            Else
                                ' On a single-field pass the password is stored only while the
                                ' entry has no other pending changes. The full pass always stores
                                ' it.
                                If hWnd = System.IntPtr.Zero OrElse Not Me.m_ServerItem.ClassChanged Then
                                    .AgentReg2 = Symmetric.TranslateTo(Trim(txtPassword.Text), SPILicenseLib.SPICrypto.Symmetric.SymKeys.RegistryKey2)
                                End If
                            End If
                        End If
                    Else
                        ' A blank password fails only in the full pass with the agent box ticked.
                        ' Without the agent box, the stored value is cleared instead.
                        If hWnd = System.IntPtr.Zero Then
                            If (chkAgent.CheckState = System.Windows.Forms.CheckState.Checked) Then
                                If Not Quiet Then
                                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3157), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                End If
                                Me.txtPassword.Focus()
                                Exit Function
                            Else
                                .AgentReg2 = ""
                            End If
                        End If
                    End If
                    ' PathAgentReg2 follows AgentReg2 in the same way the user name pair does.
                    .PathAgentReg2 = .AgentReg2
                End If

                'Final Verification
                If hWnd = System.IntPtr.Zero Then
                    ' A blank access name on an agent entry returns False only when Quiet is
                    ' False. In Quiet mode the check goes on to the port.
                    If chkAgent.Checked Then
                        If Len(txtAgentAccessName.Text) = 0 Then
                            If Not Quiet Then
                                cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2246), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                Me.txtAgentAccessName.Focus()
                                Exit Function
                            End If
                        End If
                        ' This comparison with message 7 is case-sensitive, unlike the StrComp
                        ' Text check in the per-field port step.
                        If txtServerPort.Text = SPIMsgManager.SPI_Msg(7) Then
                            ' empty server port is a valid value to use the default
                            '  it is necesary to a do this, because if they enter an empty value,
                            '  then the form changes it to 0 which is valid and would override
                            '  the value from the registry incorrectly.
                            .PortNumber = 0
                        Else
                            If Not IsNumeric(txtServerPort.Text) Then
                                If Not Quiet Then
                                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2244), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                    Me.txtServerPort.Focus()
                                End If
                                Exit Function
                            ElseIf (CInt(txtServerPort.Text) < 0 OrElse CInt(txtServerPort.Text) > 65535) Then
                                If Not Quiet Then
                                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2245), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                    Me.txtServerPort.Focus()
                                End If
                                Exit Function
                            Else
                                .PortNumber = CInt(txtServerPort.Text)
                                ' A stored port of 0 is shown as message 7 text, the same way
                                ' FillDataForServer shows it.
                                If .PortNumber = 0 Then
                                    txtServerPort.Text = SPIMsgManager.SPI_Msg(7)
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            'Success if we made it this far
            ValidateSettings = True
        Catch excpError As System.Exception
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            ' The flag is lowered on every exit from the Try block, including the early returns
            ' with False.
            m_SkipEvents = False
            cSPI.SPI_RoutinePop(iProc)
        End Try

    End Function

    ''' <summary>
    ''' Runs after each user edit. It writes the edited field into the entry and then decides
    ''' whether Save is needed.
    ''' </summary>
    Private Sub MonitorFormChange(ByVal hWnd As System.IntPtr)
        If m_SkipEvents Then Exit Sub
        Try
            ' With no entry selected there is nothing to save, so the flag is cleared and the
            ' buttons are still updated by Finally.
            If m_ServerItem Is Nothing Then m_NeedSave = False : Exit Sub
            ' Assumed dirty first, so a field that fails validation keeps Save enabled. Only a
            ' valid edit that matches the stored values clears it again.
            m_NeedSave = True
            If Not ValidateSettings(hWnd, True) Then Exit Sub
            'This test could be done prior to saving off settings, but why save a change
            ' if it was back to the original values before changes??
            If Not m_ServerItem.ClassChanged Then m_NeedSave = False
        Catch excpError As System.Exception
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            ' Runs on every path, so the buttons always match m_NeedSave after an edit.
            UpdateButtonState()
        End Try
    End Sub

    Private Sub FSPIServerSettings_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
    End Sub

    Private Sub txtAgentAccessName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAgentAccessName.TextChanged
        If m_SkipEvents Then Exit Sub
        MonitorFormChange(txtAgentAccessName.Handle)
    End Sub

    ''' <summary>
    ''' The Enter handlers select all text, so typing replaces the whole value instead of inserting
    ''' into it.
    ''' </summary>
    Private Sub txtAgentAccessName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAgentAccessName.Enter
        Me.txtAgentAccessName.SelectAll()
    End Sub

    ''' <summary>
    ''' Each keystroke in the password box goes through the per-field password rules in
    ''' ValidateSettings.
    ''' </summary>
    Private Sub txtPassword_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.TextChanged
        If m_SkipEvents Then Exit Sub
        MonitorFormChange(txtPassword.Handle)
    End Sub

    Private Sub txtPassword_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.Enter
        Me.txtPassword.SelectAll()
    End Sub

    Private Sub txtServerPort_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtServerPort.TextChanged
        If m_SkipEvents Then Exit Sub
        MonitorFormChange(txtServerPort.Handle)
    End Sub

    Private Sub txtServerPort_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtServerPort.Enter
        Me.txtServerPort.SelectAll()
    End Sub

    Private Sub txtUserName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserName.TextChanged
        If m_SkipEvents Then Exit Sub
        MonitorFormChange(txtUserName.Handle)
    End Sub

    ''' <summary>
    ''' Resets the form to "no entry": drops the current entry and its combo index, and puts default
    ''' texts and unchecked boxes on every field.
    ''' </summary>
    Private Sub ClearServerInfo()
        Try
            ' m_ServerItem is cleared before the controls are written. Any change events the
            ' writes raise then reach MonitorFormChange with no entry and only set m_NeedSave to
            ' False.
            m_ServerItem = Nothing
            m_CurServerIdx = -1
            lblServOrWorkLic.Text = SPIMsgManager.SPI_Msg(2198)
            lblAlias.Text = SPIMsgManager.SPI_Msg(3158)
            lblOperSys.Text = ""
            chkAgent.CheckState = System.Windows.Forms.CheckState.Unchecked
            txtAgentAccessName.Text = ""
            ' The port box shows message 7 text, the same text that ValidateSettings maps to port
            ' 0.
            txtServerPort.Text = SPIMsgManager.SPI_Msg(7)
            txtUserName.Text = ""
            txtPassword.Text = ""
            chkTraceControl.CheckState = System.Windows.Forms.CheckState.Unchecked
            chkTraceSession.CheckState = System.Windows.Forms.CheckState.Unchecked
            chkTraceSockets.CheckState = System.Windows.Forms.CheckState.Unchecked
            chkTraceDriver.CheckState = System.Windows.Forms.CheckState.Unchecked
            chkWrapTrace.CheckState = System.Windows.Forms.CheckState.Unchecked
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        End Try
    End Sub

    ''' <summary>
    ''' Copies m_ServerItem onto the form: a licence description built from its flags, an operating
    ''' system line built from its server info, then the agent fields and trace boxes. Callers have
    ''' raised m_SkipEvents, so these writes are not treated as edits.
    ''' </summary>
    Private Sub FillDataForServer()
        Dim iProc As Integer
        Dim sLic As String = ""
        Try
            iProc = cSPI.SPI_RoutinePush(ModuleName & ".FillDataForServer", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)
            With m_ServerItem

                ' Server entries get an agent prefix (message 2247) when they are agents, then
                ' text that depends on the product, then message 683 for agents.
                If CBool(.Flags And SPIServerItem.ServersFlags.fIsServer) Then
                    If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                        sLic = SPIMsgManager.SPI_Msg(2247)
                    End If
                    If (MSPIDesktop.cSyncLicense.StandAloneArchiveSync) Then
                        If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIRestore) Then
                            sLic = sLic & SPIMsgManager.SPI_Msg(3159)
                        Else
                            sLic = sLic & SPIMsgManager.SPI_Msg(3160)
                        End If
                    ElseIf cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPISqlBridge Then
                        sLic = sLic & String.Format(SPIMsgManager.SPI_Msg(4060), cSPI.ProductName)
                    Else
                        sLic = sLic & String.Format(SPIMsgManager.SPI_Msg(2249), cSPI.ProductName)
                    End If

                    If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                        sLic = sLic & vbCrLf & SPIMsgManager.SPI_Msg(683)
                    End If
                Else 'if not server then must be workstation
                    ' Workstation entries follow the same pattern with the workstation messages.
                    ' Entries with neither flag get message 2198.
                    If CBool(.Flags And SPIServerItem.ServersFlags.fIsWorkStation) Then
                        If (MSPIDesktop.cSyncLicense.StandAloneArchiveSync) Then
                            If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIRestore) Then
                                sLic = SPIMsgManager.SPI_Msg(3161)
                            Else
                                sLic = SPIMsgManager.SPI_Msg(3162)
                            End If
                        ElseIf cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPISqlBridge Then
                            sLic = sLic & String.Format(SPIMsgManager.SPI_Msg(4061), cSPI.ProductName)
                        Else
                            If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                                sLic = SPIMsgManager.SPI_Msg(2250)
                            Else
                                sLic = (SPIMsgManager.SPI_Msg(2252))
                            End If
                        End If
                        If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                            sLic = sLic & SPIMsgManager.SPI_Msg(3163)
                            sLic = sLic & vbCrLf & SPIMsgManager.SPI_Msg(686)
                        End If
                    Else
                        sLic = (SPIMsgManager.SPI_Msg(2198))
                    End If
                End If
                ' The restore prefix is put in front of whatever the branches above produced.
                If CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIRestore) Then
                    sLic = SPIMsgManager.SPI_Msg(3164) & sLic
                End If

                lblServOrWorkLic.Text = sLic
                If .ServerVoid Then
                    lblAlias.Text = (SPIMsgManager.SPI_Msg(2254))
                Else
                    lblAlias.Text = (SPIMsgManager.SPI_Msg(3158))
                End If

                ' Without fetched server info (SV_Undefined) only message 3771 is shown, and the
                ' version is not appended.
                If .SvrInfo.SV_Type = SPIAgentItem.SV_Constant.SV_Undefined Then
                    lblOperSys.Text = (SPIMsgManager.SPI_Msg(3771))
                Else
                    ' For servers, the checks run in order Banyan, Netware, 2003, 2000, and the
                    ' first match adds its suffix. Anything else is labelled "(Windows NT) ".
                    If .IsServer Then
                        Me.lblOperSys.Text = SPIMsgManager.SPI_Msg(3772)
                        If .IsBanyanNet Then
                            Me.lblOperSys.Text = Me.lblOperSys.Text & "(Banyan) "
                        ElseIf .IsNetwareNet Then
                            Me.lblOperSys.Text = Me.lblOperSys.Text & "(Netware) "
                        ElseIf .IsWin2003 Then
                            Me.lblOperSys.Text = Me.lblOperSys.Text & SPIMsgManager.SPI_Msg(3773)
                        ElseIf .IsWin2K Then
                            Me.lblOperSys.Text = Me.lblOperSys.Text & "(Server 2000) "
                        Else
                            Me.lblOperSys.Text = Me.lblOperSys.Text & "(Windows NT) "
                        End If
                    Else
                        Me.lblOperSys.Text = SPIMsgManager.SPI_Msg(3774)
                        ' Workstations add a suffix only for major version 5. For example 5.1 adds
                        ' message 3775, and 5.0 adds "(Windows 2000) " when IsWin2K is set,
                        ' otherwise "(Windows NT) ".
                        If .VersionMajor = 5 Then
                            If .VersionMinor >= 1 Then
                                Me.lblOperSys.Text = Me.lblOperSys.Text & SPIMsgManager.SPI_Msg(3775)
                            Else
                                If .IsWin2K Then
                                    Me.lblOperSys.Text = Me.lblOperSys.Text & "(Windows 2000) "
                                Else
                                    Me.lblOperSys.Text = Me.lblOperSys.Text & "(Windows NT) "
                                End If
                            End If
                        End If
                    End If
                    ' Message 3776 is formatted with the major and minor numbers, for example 5
                    ' and 1.
                    Me.lblOperSys.Text = Me.lblOperSys.Text & String.Format(SPIMsgManager.SPI_Msg(3776), .VersionMajor, .VersionMinor)
                End If

                chkAgent.Checked = CBool(.Flags And SPIServerItem.ServersFlags.fIsSPIAgent)
                txtAgentAccessName.Text = .AgentAccessName
                ' The stored user name is turned back into text with Symmetric.TranslateFrom using
                ' RegistryKey1, the reverse of the step in ValidateSettings.
                txtUserName.Text = Symmetric.TranslateFrom(.AgentReg1, SPILicenseLib.SPICrypto.Symmetric.SymKeys.RegistryKey1)
                'If there is a user name, then use the details from the priorly saved entry.
                If Len(txtUserName.Text) > 0 Then
                    ' If the password box is empty or holds the literal "secret password", agent
                    ' entries show that literal instead of the stored password. Otherwise
                    ' AgentReg2 is turned back into text with RegistryKey2.
                    If Len(Trim(txtPassword.Text)) = 0 OrElse txtPassword.Text = "secret password" Then
                        If chkAgent.Checked Then
                            txtPassword.Text = "secret password"
                        Else
                            txtPassword.Text = ""
                        End If
                    Else
                        txtPassword.Text = Symmetric.TranslateFrom(.AgentReg2, SPILicenseLib.SPICrypto.Symmetric.SymKeys.RegistryKey2)
                    End If
                Else
                    txtPassword.Text = ""
                End If
                ' Port 0 is shown as message 7 text rather than "0".
                txtServerPort.Text = CStr(.PortNumber)
                If .PortNumber = 0 Then
                    txtServerPort.Text = (SPIMsgManager.SPI_Msg(7))
                End If

                'Display trace bits.
                chkTraceControl.Checked = CBool(.Flags And SPIServerItem.ServersFlags.fTraceControl)
                chkTraceSession.Checked = CBool(.Flags And SPIServerItem.ServersFlags.fTraceSession)
                chkTraceSockets.Checked = CBool(.Flags And SPIServerItem.ServersFlags.fTraceSockets)
                chkTraceDriver.Checked = CBool(.Flags And SPIServerItem.ServersFlags.fTraceDriver)
                chkWrapTrace.Checked = CBool(.Flags And SPIServerItem.ServersFlags.fWrapTrace)
            End With
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            cSPI.SPI_RoutinePop(iProc)
        End Try
    End Sub

    Private Sub txtUserName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserName.Enter
        Me.txtUserName.SelectAll()
    End Sub


    Private Sub FSPIServerSettings_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            ' Opens help topic id "67" from the desktop's help namespace and marks the request
            ' handled.
            Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "67")
            hlpevent.Handled = True
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        End Try
    End Sub

    ''' <summary>
    ''' Asks whether to update the service on every agent entry (Yes) or on the selected one only
    ''' (No). Cancel does nothing. For the single entry, it waits, reconnects and refreshes the
    ''' stored server info.
    ''' </summary>
    Private Sub cmdApplyUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApplyUpdates.Click
        Dim iProc As Integer
        Dim sUnableSet As String = ""
        Dim sLoggedOnSP_Id As String = ""
        Dim sMsg As String
        Dim result As MsgBoxResult
        Dim bCancel As Boolean

        'Test a new connection.
        Dim TestAgent As SPIAgentItem = Nothing
        Dim SetServer As SPIServerItem
        Dim SvrInfo As SPIAgentItem.SPI_SERVER_INFO = Nothing
        Dim blnRslt As Boolean
        Dim blnInfo As Boolean
        Dim newAgentId As Guid

        Try
            iProc = cSPI.SPI_RoutinePush(ModuleName & ".cmdApplyUpdates_Click", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)

            result = cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3844) _
                                & SPIMsgManager.SPI_Msg(3845) _
                                & SPIMsgManager.SPI_Msg(3846) _
                                & vbCrLf & vbCrLf & SPIMsgManager.SPI_Msg(3847) _
                                & SPIMsgManager.SPI_Msg(3848) _
                                & SPIMsgManager.SPI_Msg(3849), _
                                MsgBoxStyle.YesNoCancel, SPIMsgManager.SPI_Msg(3850))
            If result = MsgBoxResult.Cancel Then Exit Sub

            Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            System.Windows.Forms.Application.DoEvents()
            ' The form is disabled during the updates, and Finally enables it again on every path.
            Me.Enabled = False

            If result = MsgBoxResult.Yes Then
                ' TestAgent is reset for each entry, so UpdateAgent attaches a fresh agent for
                ' each one. ServerSet is indexed from 1 to Count.
                For i As Integer = 1 To MSPIDesktop.ServerSet.Count
                    SetServer = MSPIDesktop.ServerSet.Item(i)
                    If Not SetServer Is Nothing Then
                        If CBool(SetServer.Flags And SPIServerItem.ServersFlags.fIsSPIAgent) Then
                            TestAgent = Nothing
                            UpdateAgent(SetServer, TestAgent)
                        End If
                    End If
                Next i
                ' The all-agents path returns without reconnecting or refreshing the list. Finally
                ' still restores the cursor and enables the form.
                Exit Sub
            End If
            SetServer = m_ServerItem
            ' UpdateAgent returns True only after SPIAgent_UpdateService has been called, and it
            ' hands back the attached agent through TestAgent.
            bCancel = UpdateAgent(SetServer, TestAgent)
            If bCancel = False Then Exit Sub

            'Allow time for connection to happen
            SPIMsgManager.cSPI.SPI_Sleep(15000)

            ' After a 15000 ms pause the same TestAgent is connected again and checked with the
            ' same failure rules as TestAgentConnection.
            Dim excpError As SPICommonLib.SPIException = MSPIDesktop.AgentSet.ConnectAgentToSession(TestAgent, blnRslt, True, True, sLoggedOnSP_Id)
            If blnRslt Then
                'Client is an admin on the Agent, set privileges to 0
                SetServer.PrivilegesEnabled = 0
            End If
            If Not TestAgent.Connected Then
                If TestAgent Is MSPIDesktop.AgentSet.LocalAgent Then
                    sMsg = SPIMsgManager.SPI_Msg(2191)
                    sLoggedOnSP_Id = ""
                    If Not excpError Is Nothing Then
                        sMsg = sMsg & excpError.Message
                    End If
                Else
                    sMsg = "Unable to connect to the " & TestAgent.DisplayName & " Service. The SPIAgent Service may not be running, the machine may be inaccessible, or you may have specified the DNS name incorrectly. "
                    sLoggedOnSP_Id = ""
                End If
                cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            Else
                If Not TestAgent.LoggedOntoAgent Then
                    sMsg = "You have successfully communicated with the SPIAgent Service on " & TestAgent.DisplayName & ", but your login credentials failed. " _
                       & "Please correct your user name and password. Your account must have the 'Logon as a Batch Job' User Rights Assignment, configured in your Local Security Policy on the remote machine. "
                    sLoggedOnSP_Id = ""
                    cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    Exit Sub
                Else
                    Me.lblDLL_Version.Text = SPIMsgManager.SPI_Msg(3149) & TestAgent.DLL_Version
                    ' The agent version is saved only after a successful login, before the server
                    ' info is fetched.
                    SetServer.SaveAgentVersion(TestAgent)
                End If
            End If
            If Len(sLoggedOnSP_Id) > 0 Then
                sLoggedOnSP_Id = sLoggedOnSP_Id & SPIMsgManager.SPI_Msg(3150) & sLoggedOnSP_Id
            End If
            'Save Agent Information
            SvrInfo.ServerName = SetServer.ServerName
            SvrInfo.Comment = SetServer.Comment
            blnInfo = TestAgent.SPIAgent_GetServerInfo(SvrInfo)
            ' The server info is stored and the server flag set with the same SV_Flags bit rule as
            ' TestAgentConnection. On this path the success message is always shown.
            If blnInfo And SvrInfo.SV_Type <> SPIAgentItem.SV_Constant.SV_Undefined Then
                SetServer.SvrInfo = SvrInfo
                SetServer.ServerVoid = False
                If CBool(SvrInfo.SV_Flags And 1) Then
                    SetServer.Flags = SetServer.Flags And Not SPIServerItem.ServersFlags.fIsServer
                Else
                    SetServer.Flags = SetServer.Flags Or SPIServerItem.ServersFlags.fIsServer
                End If
                sMsg = SPIMsgManager.SPI_Msg(2195, New String() {comboMachineName.Text}) & sLoggedOnSP_Id
                cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            Else
                sMsg = SPIMsgManager.SPI_Msg(2196, New String() {SetServer.ServerName}) & SPIMsgManager.SPI_Msg(2197) & cSPI.SPIErr_Description & sLoggedOnSP_Id
                cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
            ' Persists the refreshed entry, applies trace settings to the local agent, and
            ' rebuilds the list.
            MSPIDesktop.ServerSet.UpdateDatabase()
            'Refresh Agents and such
            MSPIDesktop.ServerSet.LocalServer.StartNeededTraces(MSPIDesktop.AgentSet.LocalAgent)
            Me.Enabled = True
            RefreshFormDisplay()
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Me.Enabled = True
            cSPI.SPI_RoutinePop(iProc)
        End Try
    End Sub

    ''' <summary>
    ''' Connects and logs onto the agent for AgentServer, then asks it to update its service.
    ''' TestAgent is ByRef: when Nothing, a new agent is attached and handed back. The result is
    ''' True only when the update call was reached without error.
    ''' </summary>
    Private Function UpdateAgent(ByVal AgentServer As SPIServerItem, ByRef TestAgent As SPIAgentItem) As Boolean
        Dim iProc As Integer
        Dim sUnableSet As String = ""
        Dim sLoggedOnSP_Id As String = ""
        Dim sMsg As String

        'Test a new connection.
        Try
            iProc = cSPI.SPI_RoutinePush(ModuleName & ".UpdateAgent", SPICommon.SPIDebugFlags.SPI_DB_GENERAL1)
            ' An agent the caller already holds is reused. Otherwise one is attached with the
            ' entry's stored credentials.
            If TestAgent Is Nothing Then
                Dim newAgentId As Guid
                TestAgent = MSPIDesktop.AgentSet.AttachAgent(AgentServer.ServerName, AgentServer.AgentAccessName, AgentServer.PortNumber, AgentServer.ServerId, System.Guid.Empty, newAgentId, True, AgentServer.AgentReg1, AgentServer.AgentReg2)
            End If

            Dim blnRslt As Boolean
            Dim excpError As SPICommonLib.SPIException = MSPIDesktop.AgentSet.ConnectAgentToSession(TestAgent, blnRslt, True, True, sLoggedOnSP_Id)
            If blnRslt Then
                'Client is an admin on the Agent, set privileges to 0
                AgentServer.PrivilegesEnabled = 0
            End If
            If Not TestAgent.Connected Then
                If TestAgent Is MSPIDesktop.AgentSet.LocalAgent Then
                    sMsg = SPIMsgManager.SPI_Msg(2191)
                    sLoggedOnSP_Id = ""
                    If Not excpError Is Nothing Then
                        sMsg = sMsg & excpError.Message
                    End If
                Else
                    sMsg = "Unable to connect to the " & TestAgent.DisplayName & " Service. The SPIAgent Service may not be running, the machine may be inaccessible, or you may have specified the DNS name incorrectly. "
                    sLoggedOnSP_Id = ""
                End If
                cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                ' GoTo TestAgentDone skips the update. Finally still pops the routine, and the
                ' function returns False, which stops cmdApplyUpdates_Click from reconnecting.
                GoTo TestAgentDone
            Else
                If Not TestAgent.LoggedOntoAgent Then
                    sMsg = "You have successfully communicated with the SPIAgent Service on " & TestAgent.DisplayName & ", but your login credentials failed. " _
                       & "Please correct your user name and password. Your account must have the 'Logon as a Batch Job' User Rights Assignment, configured in your Local Security Policy on the remote machine. "
                    sLoggedOnSP_Id = ""
                    cSPI.SPIMsgBox(sMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    GoTo TestAgentDone
                End If
            End If

            ' Runs only after both the connection and the login checks have passed.
            TestAgent.SPIAgent_UpdateService()
            UpdateAgent = True
        Catch excpError As System.Exception
            '--> Standard error trap - DO NOT DELETE
            MSPIDesktop.AssertDebugNotify(excpError)
        Finally
            cSPI.SPI_RoutinePop(iProc)
        End Try

TestAgentDone:
    End Function
#End Region
End Class
