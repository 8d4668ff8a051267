' Edits the access-control entries (rows of the shared Security table) for a desktop folder, a
' schedule, a monitor's schedule, or a relation or scheduled task, and also whether that object
' inherits its folder's entries. SecurityDisplay works out the object's ids and inheritance flag
' and stores them in form fields. It then fills the group list through
' SecurityListItem.LoadSecurityList, computes the current user's effective rights, builds the
' permission grid rows and selects the first group. Selecting a group fills the Allow/Deny cells
' from that row's Permissions bits, and editing a cell rewrites those bits with a set mask and a
' clear mask and then reads them back. Adding groups, removing groups and toggling inheritance
' each change the Security table, reload the list and end by calling Pclass.MonitorFormChange, and
' the user's SecurityGranted_ControlPerms bit decides whether any of these edits are enabled.
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncDBLib
Imports SyncDBLib.DBTables
Imports SyncObjSecurityLib.SyncObjSecurity
Imports SPIDBLib.SPIAdoNet

''' <summary>
''' The form's controls sit on panelForm. SecurityDisplay moves that panel into the desktop's
''' property container, and SecurityClose takes it back out before closing the form.
''' </summary>
Friend Class FSecurity
    Inherits System.Windows.Forms.Form

    Private Const ModuleName As String = "FSecurity"
    ''' <summary>
    ''' List box entry wrapping one Security row. The list shows its ToString text, and CompareTo
    ''' orders entries by that same text.
    ''' </summary>
    Private Class SecurityListItem
        Implements System.IComparable

        Private m_SecurityRow As SyncDBLib.DBTables.SecurityRow = Nothing
        ''' <summary>
        ''' Cached display text, filled on the first ToString call from the row's GroupName.
        ''' </summary>
        Private m_DisplayName As String

        Public Property SecurityRow() As SyncDBLib.DBTables.SecurityRow
            Get
                Return Me.m_SecurityRow
            End Get
            Set(ByVal value As SyncDBLib.DBTables.SecurityRow)
                Me.m_SecurityRow = value
            End Set
        End Property

        ''' <summary>
        ''' The argument is cast to SecurityListItem, so comparing with any other type throws
        ''' InvalidCastException. The text comparison is String.CompareTo, which is
        ''' culture-sensitive.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            ' Required by IComparable interface
            CompareTo = Me.ToString.CompareTo(CType(obj, SecurityListItem).ToString)
        End Function

        Public Overrides Function ToString() As String
            ' Len of Nothing is 0 in Visual Basic, so the first call resolves the name. If the
            ' resolved name is empty, it is looked up again on every call.
            If Len(Me.m_DisplayName) = 0 Then
                ' SecurityRow must be set before the first ToString call, because reading
                ' GroupName from Nothing throws NullReferenceException.
                Me.m_DisplayName = SyncObjSecurityLib.SyncObjSecurity.GroupNameDisplayFromSID(Me.m_SecurityRow.GroupName)
            End If
            Return Me.m_DisplayName
        End Function

        ''' <summary>
        ''' Clears listControl and refills it with the Security rows that belong on this page. These
        ''' are the folder-level rows when inheriting or when showing a folder page, plus the
        ''' schedule's or relation's own rows. Every call creates new items, so any selection is
        ''' lost and callers must set SelectedIndex again afterwards.
        ''' </summary>
        Public Shared Sub LoadSecurityList(ByVal listControl As ListBox, _
                                            ByVal RightsInherited As Boolean, _
                                            ByVal DeskTopFolderId As Integer, _
                                            ByVal ScheduleId As Integer, _
                                            ByVal RelationId As Integer)
            Dim Index As Integer
            Dim SchedRow As SecurityRow
            Dim DRows() As DBTables.SecurityRow
            Dim ListItem As SecurityListItem

            Try
                ' The index returned here is handed back to SPI_RoutinePop in the Finally block,
                ' so the push and the pop stay paired even when Select throws.
                Index = cSPI.SPI_RoutinePush("SecurityListItem.LoadSecurityList", -2)
                listControl.Items.Clear()
                Dim SearchSql As New Text.StringBuilder(256)

                ' Folder-level rows are wanted when the page inherits, or when it is itself a
                ' folder page (both ids 0). Because of the second case, the filter is never empty.
                If RightsInherited OrElse (RelationId = 0 AndAlso ScheduleId = 0) Then
                    SearchSql.Append("(DesktopFolderId=")
                    SearchSql.Append(DeskTopFolderId.ToString())
                    SearchSql.Append(" and ScheduleId=0 and RelationId=0)")
                End If
                ' ElseIf means a schedule id takes precedence if both ids are non-zero. Example:
                ' RightsInherited True, folder 5, schedule 12 builds "(DesktopFolderId=5 and
                ' ScheduleId=0 and RelationId=0) OR (DesktopFolderId=0 and ScheduleId=12 and
                ' RelationId=0)".
                If ScheduleId <> 0 Then
                    If SearchSql.Length > 0 Then
                        SearchSql.Append(" OR ")
                    End If
                    SearchSql.Append("(DesktopFolderId=0 and ScheduleId=")
                    SearchSql.Append(ScheduleId.ToString)
                    SearchSql.Append(" and RelationId=0)")
                ElseIf RelationId <> 0 Then
                    If SearchSql.Length > 0 Then
                        SearchSql.Append(" OR ")
                    End If
                    SearchSql.Append("(DesktopFolderId=0 and ScheduleId=0 and RelationId=")
                    SearchSql.Append(RelationId.ToString)
                    SearchSql.Append(")")
                End If
                ' DataTable.Select with only a filter returns current rows. Rows marked Deleted
                ' therefore drop out, which is how removed groups disappear when the list is
                ' reloaded.
                DRows = cSyncDBAccess.Tables.Security.Select(SearchSql.ToString)
                For Each SchedRow In DRows
                    ListItem = New SecurityListItem
                    ListItem.SecurityRow = SchedRow
                    listControl.Items.Add(ListItem)
                Next

            Catch ex As Exception
                SPI_AssertErrAttach(ex, "", "")
                Throw
            Finally
                cSPI.SPI_RoutinePop(Index)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' One grid row per permission, kept so other methods can read and write the cells directly.
    ''' rowStopJob and rowViewStatus are only created when RelationId is 0 and stay Nothing on
    ''' relation pages, which is why every use of them is guarded by RelationId = 0.
    ''' </summary>
    Private rowFullControl As Infragistics.Win.UltraWinDataSource.UltraDataRow
    Private rowModify As Infragistics.Win.UltraWinDataSource.UltraDataRow
    Private rowReadAndExec As Infragistics.Win.UltraWinDataSource.UltraDataRow
    Private rowRead As Infragistics.Win.UltraWinDataSource.UltraDataRow
    Private rowViewStatus As Infragistics.Win.UltraWinDataSource.UltraDataRow
    Private rowStopJob As Infragistics.Win.UltraWinDataSource.UltraDataRow
    ''' <summary>
    ''' Property object for the page being shown. Its PropType decides which ids are loaded, and
    ''' every edit handler calls its MonitorFormChange.
    ''' </summary>
    Private Pclass As _StdPropClass
    ''' <summary>
    ''' Effective rights of the current user, computed once in SecurityDisplay. Only the
    ''' SecurityGranted_ControlPerms bit is tested in this form, and it gates all editing.
    ''' </summary>
    Private UsersRights As AgentMsg_SecurityGrantedFlags
    ''' <summary>
    ''' True when this level uses its folder's entries. It is read from the schedule or relation
    ''' flags, changed by chkInheritSecurity_Click and written back to those flags there.
    ''' </summary>
    Private RightsInherited As Boolean
    Private ScheduleRow As DBTables.SchedulesRow
    Private RelationRow As DBTables.RelationRootsRow
    ''' <summary>
    ''' Always set to the owning folder, even on schedule and relation pages. Both the folder-level
    ''' filter and NextSecurityId use it.
    ''' </summary>
    Private DeskTopFolderId As Integer
    ''' <summary>
    ''' RelationId is set for relation and scheduled-task pages, and ScheduleId for schedule and
    ''' monitor pages. Both are 0 on folder pages, and that 0/0 pair is how the code recognises a
    ''' folder page throughout.
    ''' </summary>
    Private RelationId As Integer
    Private ScheduleId As Integer
    ''' <summary>
    ''' True while chkInheritSecurity_Click runs. During that time
    ''' listGroupNames_SelectedIndexChanged shows the checkbox unchecked, and the click handler sets
    ''' the final state itself.
    ''' </summary>
    Private HandlingInheritClick As Boolean

    ''' <summary>
    ''' Loads the page for whatever object PropClass describes. Any failure, including an unknown
    ''' PropType or a missing database row, is reported through AssertDebugNotify and leaves the
    ''' list and grid unbuilt.
    ''' </summary>
    Friend Sub SecurityDisplay(ByRef PropClass As _StdPropClass)
        Dim Index As Integer

        Try
            Index = cSPI.SPI_RoutinePush("FSecurity.SecurityDisplay", -2)
            Me.Pclass = PropClass
            Me.ScheduleRow = Nothing
            Me.RelationRow = Nothing
            ' Assigning Nothing to an Integer stores 0, so both ids start at 0 and only the branch
            ' that matches the page type sets one of them.
            Me.RelationId = Nothing
            Me.ScheduleId = Nothing

            ' The form itself is never shown. Only its panel is docked into the desktop's property
            ' container.
            Me.panelForm.Parent = MSPIDesktop.fDesktop.panelPropContainer
            Me.panelForm.Dock = Windows.Forms.DockStyle.Fill

            If Me.Pclass.PropType = SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Schedule Then
                MSPIDesktop.HelpTopicId = "34"
                Dim Sched As SyncSchedule = Me.Pclass
                Me.ScheduleRow = MSPIDesktop.cSyncDBAccess.Tables.Schedules.FindByScheduleId(Sched.ScheduleId)

                If Me.ScheduleRow Is Nothing Then
                    cSPI.cSPILog.InsertMsg("Unable to locate SchedulesRow for id: " & Sched.ScheduleId, True, True)
                    Throw New Exception(SPI_Msg(3096) & Sched.ScheduleId)
                End If
                ' Inheritance is true exactly when the Sched_Flags_INHERIT_SECURITY bit is set in
                ' the schedule's Flags.
                Me.RightsInherited = Not ((Me.ScheduleRow.Flags And SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY) = 0)
                Me.DeskTopFolderId = Me.ScheduleRow.DesktopFolderId
                Me.ScheduleId = Me.ScheduleRow.ScheduleId

            ElseIf Me.Pclass.PropType = SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Relation OrElse Me.Pclass.PropType = SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.ScheduledTask Then
                MSPIDesktop.HelpTopicId = "8"
                ' Scheduled tasks share the relation branch and are loaded from RelationRoots by
                ' their relation id; only the help topic differs.
                If Me.Pclass.PropType = SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.ScheduledTask Then
                    MSPIDesktop.HelpTopicId = "114"
                End If
                Dim Rel As SyncRelation = Me.Pclass
                Me.RelationRow = MSPIDesktop.cSyncDBAccess.Tables.RelationRoots.FindByRelationId(Rel.RelationId)

                If Me.RelationRow Is Nothing Then
                    cSPI.cSPILog.InsertMsg("Unable to locate RelationsRootRow for id: " & Rel.RelationId, True, True)
                    Throw New Exception(SPI_Msg(3097) & Rel.RelationId)
                End If
                Me.RightsInherited = Not ((Me.RelationRow.Flags And SyncDBLib.dbRelationFlags.Rel_Flags_INHERIT_SECURITY) = 0)
                Me.DeskTopFolderId = Me.RelationRow.DesktopFolderId
                Me.RelationId = Me.RelationRow.RelationId

            ElseIf Me.Pclass.PropType = SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Monitor Then
                MSPIDesktop.HelpTopicId = "49"
                Dim Mon As SyncMonitor = Me.Pclass
                Me.ScheduleRow = MSPIDesktop.cSyncDBAccess.Tables.Schedules.FindByScheduleId(Mon.ScheduleId)

                If Me.ScheduleRow Is Nothing Then
                    ' RightsInherited is set to True before the throw, but the exception goes to
                    ' the Catch at the end of this method, so the list, the rights and the grid
                    ' are not built.
                    Me.RightsInherited = True
                    cSPI.cSPILog.InsertMsg("Unable to locate SchedulesRow for id: " & Mon.ScheduleId, True, True)
                    Throw New Exception(SPI_Msg(3096) & Mon.ScheduleId)
                End If
                Me.RightsInherited = Not ((Me.ScheduleRow.Flags And SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY) = 0)
                Me.DeskTopFolderId = Me.ScheduleRow.DesktopFolderId
                Me.ScheduleId = Me.ScheduleRow.ScheduleId
            ElseIf Me.Pclass.PropType = SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Folder Then
                MSPIDesktop.HelpTopicId = "86"
                Dim Folder As SyncFolder = Me.Pclass
                ' Folder pages never inherit. With ScheduleId and RelationId left at 0, the list
                ' shows only the folder's own entries, and the inherit checkbox stays disabled.
                Me.RightsInherited = False
                Me.DeskTopFolderId = Folder.FolderId
            Else
                cSPI.cSPILog.InsertMsg("Unknown property: " & Me.Pclass.PropType.ToString, True, True)
                Throw New Exception(SPI_Msg(3098) & Me.Pclass.PropType.ToString)
            End If

            ' The list must be filled before the first group is selected below.
            SecurityListItem.LoadSecurityList(Me.listGroupNames, Me.RightsInherited, Me.DeskTopFolderId, Me.ScheduleId, Me.RelationId)

            ' Rights are computed from the same three ids, the whole Security table, the
            ' inheritance flag and the user's groups.
            Me.UsersRights = MSPIDesktop.cObjSecurity.EffectiveRights(Me.DeskTopFolderId, _
                                                Me.ScheduleId, _
                                                Me.RelationId, _
                                                MSPIDesktop.cSyncDBAccess.Tables.Security, _
                                                Me.RightsInherited, _
                                                MSPIDesktop.cObjSecurity.GetUserGroups())

            ' The grid rows are created before a group is selected, because setting SelectedIndex
            ' raises SelectedIndexChanged, which writes into these rows.
            Me.rowFullControl = DataSourcePermissions.Rows.Add(False)
            Me.rowFullControl.Item("Permission") = SPI_Msg(3100)
            Me.rowFullControl.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowFullControl.Item("Deny") = System.Windows.Forms.CheckState.Unchecked

            Me.rowModify = Me.DataSourcePermissions.Rows.Add(False)
            Me.rowModify.Item("Permission") = SPI_Msg(3101)
            Me.rowModify.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowModify.Item("Deny") = System.Windows.Forms.CheckState.Unchecked

            Me.rowReadAndExec = Me.DataSourcePermissions.Rows.Add(False)
            Me.rowReadAndExec.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowReadAndExec.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
            ' Only the label of this row changes between relation and other pages. CellChange
            ' accepts either label for the same row.
            If Me.RelationId = 0 Then
                Me.rowReadAndExec.Item("Permission") = SPI_Msg(3102)
            Else
                Me.rowReadAndExec.Item("Permission") = SPI_Msg(3103)
            End If

            Me.rowRead = Me.DataSourcePermissions.Rows.Add(False)
            Me.rowRead.Item("Permission") = SPI_Msg(3104)
            Me.rowRead.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowRead.Item("Deny") = System.Windows.Forms.CheckState.Unchecked

            ' Stop-job and view-status rows exist only on non-relation pages. The matching SAT
            ' bits are likewise only set or cleared when RelationId is 0.
            If Me.RelationId = 0 Then
                Me.rowStopJob = Me.DataSourcePermissions.Rows.Add(False)
                Me.rowStopJob.Item("Permission") = SPI_Msg(3105)
                Me.rowStopJob.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
                Me.rowStopJob.Item("Deny") = System.Windows.Forms.CheckState.Unchecked

                Me.rowViewStatus = Me.DataSourcePermissions.Rows.Add(False)
                Me.rowViewStatus.Item("Permission") = SPI_Msg(3106)
                Me.rowViewStatus.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
                Me.rowViewStatus.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
            End If
            ' Selecting index 0 raises SelectedIndexChanged, which fills the grid and the checkbox
            ' for the first group. An empty list leaves the grid cleared.
            If Me.listGroupNames.Items.Count <> 0 Then
                Me.listGroupNames.SelectedIndex = 0
            End If
            Me.SetSecurityControls()

        Catch ex As Exception
            ' The exception is reported rather than rethrown. SPI_RoutinePop sits after the Try,
            ' so it runs on both paths.
            AssertDebugNotify(ex, "", vbCritical)
        End Try
        cSPI.SPI_RoutinePop(Index)
    End Sub
    ''' <summary>
    ''' Undocks the panel and removes it from the desktop container before closing the form, so the
    ''' container no longer holds this form's controls.
    ''' </summary>
    Sub SecurityClose()
        Dim Index As Integer
        Try
            Index = cSPI.SPI_RoutinePush("FSecurity.SecurityClose", -2)
            Me.panelForm.Dock = Windows.Forms.DockStyle.None
            If Not Me.panelForm.Parent Is Nothing Then
                Me.panelForm.Parent.Controls.Remove(Me.panelForm)
                Me.panelForm.Parent = Nothing
            End If
            Me.Close()

        Catch ex As Exception
            AssertDebugNotify(ex, "", vbCritical)
        End Try
        cSPI.SPI_RoutinePop(Index)

    End Sub
    Private Sub listGroupNames_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listGroupNames.SelectedIndexChanged
        Try


            ' A selection of -1 happens after LoadSecurityList clears the list, and also when the
            ' click handler calls this method directly.
            If Me.listGroupNames.SelectedIndex > -1 Then
                Me.SetPermissionsCheckBoxes()

                ' The inherit checkbox follows the same rule as in SetSecurityControls: it is off
                ' on folder pages and for users without ControlPerms.
                If (Me.RelationId = 0 AndAlso Me.ScheduleId = 0) OrElse (Me.UsersRights And AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms) = 0 Then
                    Me.chkInheritSecurity.Enabled = False
                Else
                    Me.chkInheritSecurity.Enabled = True
                End If

                ' With Boolean operands, And gives the same result as AndAlso. While the click
                ' handler runs, the box is forced unchecked until that handler sets its final
                ' state.
                If Me.RightsInherited And Not Me.HandlingInheritClick Then
                    Me.chkInheritSecurity.CheckState = Windows.Forms.CheckState.Checked
                Else
                    Me.chkInheritSecurity.CheckState = Windows.Forms.CheckState.Unchecked
                End If

                Dim Sec As SecurityRow
                Sec = DirectCast(Me.listGroupNames.SelectedItem, SecurityListItem).SecurityRow

                ' Allow and Deny are editable only for users with ControlPerms, and then only when
                ' the entry belongs to this schedule or relation, or the page is a folder page.
                ' Example: on an inheriting schedule page, a folder-level "Admins" row has
                ' ScheduleId 0 and RelationId 0, so its cells are read-only, while the schedule's
                ' own rows can be edited.
                If (Me.UsersRights And AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms) <> 0 Then
                    If Sec.ScheduleId <> 0 OrElse Sec.RelationId <> 0 OrElse (Me.RelationId = 0 AndAlso Me.ScheduleId = 0) Then
                        Me.gridPermissions.DisplayLayout.Bands(0).Columns("Allow").CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                        Me.gridPermissions.DisplayLayout.Bands(0).Columns("Deny").CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                    Else
                        Me.gridPermissions.DisplayLayout.Bands(0).Columns("Allow").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                        Me.gridPermissions.DisplayLayout.Bands(0).Columns("Deny").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    End If
                Else
                    Me.gridPermissions.DisplayLayout.Bands(0).Columns("Allow").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    Me.gridPermissions.DisplayLayout.Bands(0).Columns("Deny").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                End If
            Else
                ' With nothing selected, the cells are locked as well as cleared, so CellChange is
                ' not raised without a selected row.
                Me.gridPermissions.DisplayLayout.Bands(0).Columns("Allow").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                Me.gridPermissions.DisplayLayout.Bands(0).Columns("Deny").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                Me.SetPermissionsCheckBoxes()

                If Me.RightsInherited AndAlso Not Me.HandlingInheritClick Then
                    Me.chkInheritSecurity.CheckState = Windows.Forms.CheckState.Checked
                Else
                    Me.chkInheritSecurity.CheckState = Windows.Forms.CheckState.Unchecked
                End If
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", vbCritical)
        End Try

    End Sub
    ''' <summary>
    ''' Turns a change to one Allow or Deny cell into two masks for the selected row. One holds the
    ''' bits to set and the other the bits to clear, and together they keep the related permissions
    ''' consistent.
    ''' </summary>
    Private Sub gridPermissions_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles gridPermissions.CellChange
        Try

            Dim GrantedFlags, DeniedFlags As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags
            Dim Sec As SyncDBLib.DBTables.SecurityRow
            Dim perm As String

            'GrantedFlags holds the bits to set, DeniedFlags the bits to clear
            perm = e.Cell.Row.Cells(0).Text
            ' perm is the text of the first cell, which is the Permission label written by
            ' SecurityDisplay, so it is compared with the same SPI_Msg strings. A cell text of "1"
            ' means the box was just checked.
            If perm = SPI_Msg(3100) Then
                'Attempt to set full control
                If e.Cell.Column.Key = "Allow" Then
                    ' Checking Full Control Allow sets every grant bit and clears every deny bit.
                    ' On a schedule page, for example, this covers Write, Read, Exec,
                    ' ControlPerms, ViewStatus and StopJob.
                    If e.Cell.Text = "1" Then
                        'Allowing full control grants complete access
                        GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_ReadData Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms
                        ' The SAT bits are only touched on non-relation pages, matching the grid
                        ' rows that exist.
                        If Me.RelationId = 0 Then
                            GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_ViewStatus Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_StopJob
                        End If
                        'allowing full control clears all denial
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData
                        If Me.RelationId = 0 Then
                            DeniedFlags = DeniedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_ViewStatus Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_StopJob
                        End If
                    Else
                        'clearing allow removes full control
                        DeniedFlags = DeniedFlags Or AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms
                    End If
                Else
                    ' Setting Deny
                    If e.Cell.Text = "1" Then
                        'denying full control clears all granted access
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ReadData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms
                        ' Checking Full Control Deny swaps the roles of the masks: the
                        ' SecurityDenied bits go into the set mask, and the SecurityGranted bits
                        ' into the clear mask.
                        If Me.RelationId = 0 Then
                            DeniedFlags = DeniedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_ViewStatus Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_StopJob
                        End If
                        'and sets all denial
                        GrantedFlags = GrantedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData
                        If Me.RelationId = 0 Then
                            GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_ViewStatus Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_StopJob
                        End If
                    Else
                        'clearing deny clears the denial
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData
                    End If
                End If
            ElseIf perm = SPI_Msg(3101) Then
                'Attempt to set Modify
                If e.Cell.Column.Key = "Allow" Then
                    ' Checking Modify Allow grants Read, Exec and Write. It also clears all four
                    ' deny bits, including denied ControlPerms.
                    If e.Cell.Text = "1" Then
                        'setting allow modify then grant write data, read data and execute
                        GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_ReadData Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData
                        'set modify clears all denial
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData
                    Else
                        'clearing modify clears full control and modify
                        DeniedFlags = DeniedFlags Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData
                    End If
                Else
                    'setting Modify Deny will automatically clear granted Allow
                    If e.Cell.Text = "1" Then
                        'setting modify deny denies writing and full control
                        GrantedFlags = GrantedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ControlPerms
                        ' Checking Modify Deny sets denied Write and ControlPerms and clears
                        ' granted Write and ControlPerms. Any Read or Exec grant is left as it is.
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData
                    Else
                        'clearing modify deny also clears denied read and execute
                        DeniedFlags = DeniedFlags Or _
                                     AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData Or _
                                     AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData
                        ' On non-relation pages, clearing Modify Deny also clears denied Exec. On
                        ' relation pages only denied Read and Write are cleared.
                        If Me.RelationId = 0 Then
                            DeniedFlags = DeniedFlags Or AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec
                        End If
                    End If
                End If
            ElseIf perm = SPI_Msg(3102) OrElse perm = SPI_Msg(3103) Then
                'Attempt to set Read and Execute
                If e.Cell.Column.Key = "Allow" Then
                    ' Checking Read and Execute Allow grants Read and Exec and clears the deny
                    ' bits for those two only.
                    If e.Cell.Text = "1" Then
                        'setting read and execute then grant read execute read data
                        GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_ReadData Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec
                        'and clear denied read and execute
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec
                    Else
                        'clearing Allow clears full control, modify and execute
                        DeniedFlags = DeniedFlags Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec
                    End If
                Else
                    'setting Read and execute Deny will automatically clear granted Allow
                    If e.Cell.Text = "1" Then
                        'setting deny does not allow executing, writing or full control
                        GrantedFlags = GrantedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ControlPerms
                        ' Checking Read and Execute Deny sets denied Exec, Write and ControlPerms
                        ' and clears the matching grants. The Read grant is untouched.
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec
                    Else
                        'clearing read and execute deny also clears denied read
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData
                    End If
                End If
            ElseIf perm = SPI_Msg(3104) Then
                'Attempt to set Read
                If e.Cell.Column.Key = "Allow" Then
                    ' Checking Read Allow sets only the Read grant and clears only the Read
                    ' denial.
                    If e.Cell.Text = "1" Then
                        'setting read then allow data read
                        GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_ReadData
                        'clear deny of read
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData
                    Else
                        'clearing read clears full control, modify, read and execute
                        DeniedFlags = DeniedFlags Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_ReadData
                        ' Clearing Read Allow also removes the Exec grant, but only on
                        ' non-relation pages. On relation pages an Exec grant survives without
                        ' Read.
                        If Me.RelationId = 0 Then
                            DeniedFlags = DeniedFlags Or AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec
                        End If
                    End If
                Else
                    'setting Read Deny will automatically clear granted Allow
                    If e.Cell.Text = "1" Then
                        'setting read denied denies read, execute, write and full control
                        GrantedFlags = GrantedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_FileOrFolderExec Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ControlPerms
                        ' Example: checking Read Deny on a schedule page sets denied Read, Exec,
                        ' Write and ControlPerms, and clears granted ControlPerms, Write, Read and
                        ' Exec.
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_WriteData Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ReadData
                        If Me.RelationId = 0 Then
                            DeniedFlags = DeniedFlags Or AgentMsg_SecurityGrantedFlags.SecurityGranted_FileOrFolderExec
                        End If
                    Else
                        'Clearing denied clears denied read
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_ReadData
                    End If
                End If
            ElseIf perm = SPI_Msg(3105) Then
                'Attempt to set Stop job
                If e.Cell.Column.Key = "Allow" Then
                    ' Stop-job changes touch only the StopJob bits, except that clearing Allow
                    ' also drops ControlPerms.
                    If e.Cell.Text = "1" Then
                        'setting stop job allows stop job
                        GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_StopJob
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_StopJob
                    Else
                        'clearing stop job clears full control and stop job
                        DeniedFlags = DeniedFlags Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_StopJob
                    End If
                Else
                    'setting Stop Job Deny will automatically clear granted stop job
                    If e.Cell.Text = "1" Then
                        'setting stop job denied denies stop
                        GrantedFlags = GrantedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_StopJob
                        ' Checking StopJob Deny also clears the ControlPerms grant, so a denied
                        ' job-level permission removes full control.
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_StopJob
                    Else
                        'Clearing denied clears denied stop job
                        DeniedFlags = DeniedFlags Or _
                        AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_StopJob
                    End If
                End If
            ElseIf perm = SPI_Msg(3106) Then
                'Attempt to set ViewStatus
                If e.Cell.Column.Key = "Allow" Then
                    ' View-status changes mirror the stop-job rules above, but with the ViewStatus
                    ' bits.
                    If e.Cell.Text = "1" Then
                        'setting View status allows job status to be viewed
                        GrantedFlags = GrantedFlags Or _
                                        AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_ViewStatus
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_ViewStatus
                    Else
                        'clearing view status clears full control and view status
                        DeniedFlags = DeniedFlags Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                      AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_ViewStatus
                    End If
                Else
                    'setting deny one will automatically clear granted
                    If e.Cell.Text = "1" Then
                        'setting view status denied denies view status job
                        GrantedFlags = GrantedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_ViewStatus
                        ' Checking ViewStatus Deny clears the ControlPerms and ViewStatus grants.
                        DeniedFlags = DeniedFlags Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms Or _
                                    AgentMsg_SecurityGrantedFlags.SecurityGranted_SAT_ViewStatus
                    Else
                        'Clearing denied clears denied view status
                        DeniedFlags = DeniedFlags Or _
                        AgentMsg_SecurityGrantedFlags.SecurityDenied_SAT_ViewStatus
                    End If
                End If
            End If
            ' Grid editing is locked whenever nothing is selected, so a selected item is expected
            ' here.
            Sec = DirectCast(Me.listGroupNames.SelectedItem, SecurityListItem).SecurityRow
            ' The set mask is ORed in first and the clear mask applied last, so any bit in both
            ' masks ends up cleared. Example: Permissions holding only Granted_ReadData, with
            ' Modify Allow checked, gains the Exec and Write grants and loses all four deny bits,
            ' while Read stays set.
            Sec.Permissions = (Sec.Permissions Or GrantedFlags) And Not DeniedFlags

            ' The SID is recomputed from its current value and the updated row each time the row's
            ' permissions change.
            Sec.SID = MSPIDesktop.cObjSecurity.EncryptSID(Sec.SID, Sec)
            ' VerifyRowChanged is given the Security table together with the edited row.
            VerifyRowChanged(cSPI, MSPIDesktop.cSyncDBAccess.Tables.Security, Sec)
            'Since a change to permissions can cascade to other permissions, reget the ACL values
            'after the save
            Me.SetPermissionsCheckBoxes()
            ' Each handler that changes the Security table makes this same call once its edit is
            ' done.
            Pclass.MonitorFormChange(IntPtr.Zero, False)
        Catch ex As Exception
            AssertDebugNotify(ex, "", vbCritical)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the group picker and adds a Security row at this level for each picked group that has
    ''' no entry yet. It then reloads the list and selects the first picked group.
    ''' </summary>
    Private Sub cmdAddGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddGroup.Click
        Dim i As Integer
        Dim GroupsFound() As F_SelectGroups.DEInfo
        Dim DeskTopFolderId As Integer
        Dim SecRows() As DBTables.SecurityRow
        Dim SecRow As DBTables.SecurityRow
        Dim GroupInherited As Boolean = False
        Dim GroupSelect As F_SelectGroups = New F_SelectGroups
        Try

            GroupsFound = GroupSelect.GetGroups
            If Not GroupsFound Is Nothing Then            ' Nothing when the user clicked the cancel button
                ' Folder pages store their own folder id in new rows. Schedule and relation rows
                ' store 0, which is the form LoadSecurityList filters for.
                If Me.RelationId = 0 AndAlso Me.ScheduleId = 0 Then
                    DeskTopFolderId = Me.DeskTopFolderId
                Else
                    DeskTopFolderId = 0
                End If
                For i = 0 To GroupsFound.Length - 1
                    GroupInherited = False
                    ' Single quotes in the group name are doubled so the name is a valid string
                    ' literal in the Select filter.
                    If Me.RightsInherited Then
                        'If we are adding a security entry for an inherited group which already has an entry
                        'at the folder level, do not add another one
                        SecRows = cSyncDBAccess.Tables.Security.Select("DesktopFolderId=" & Me.DeskTopFolderId & " and ScheduleId=0 and RelationId=0 and GroupName='" & Replace(GroupsFound(i).Name, "'", "''") & "'")
                        ' A group that already has a folder-level entry gets no duplicate entry on
                        ' an inheriting page, because that entry is already shown and used there.
                        If SecRows.Length > 0 Then GroupInherited = True
                    End If
                    ' When not inheriting, this test is always true. When inheriting, it skips
                    ' only the groups found at folder level just above.
                    If Not (Me.RightsInherited And GroupInherited) Then
                        'If we are not adding a security entry for an existing inherited entry, find existing one
                        SecRows = cSyncDBAccess.Tables.Security.Select("DesktopFolderId=" & DeskTopFolderId & " and ScheduleId=" & Me.ScheduleId & " and RelationId=" & Me.RelationId & " and GroupName='" & Replace(GroupsFound(i).Name, "'", "''") & "'")
                        ' A group that already has a row at this exact level is left unchanged, so
                        ' picking the same group twice adds only one row.
                        If SecRows.Length = 0 Then
                            SecRow = cSyncDBAccess.Tables.Security.NewSecurityRow
                            SecRow.DesktopFolderId = DeskTopFolderId
                            SecRow.RelationId = Me.RelationId
                            SecRow.ScheduleId = Me.ScheduleId
                            ' NextSecurityId commits the folder's counter to the database before
                            ' this row is added to the table.
                            SecRow.SecurityId = Me.NextSecurityId
                            SecRow.GroupName = GroupsFound(i).Name
                            ' New entries start with no bits, so every grid cell shows unchecked
                            ' until the user sets them.
                            SecRow.Permissions = 0
                            SecRow.Flags = 0
                            SecRow.LastAlterDate = Date.UtcNow
                            SecRow.LastAlterUser = cSPI.SPI_GetLogonId()
                            ' The picked group's SID is stored through EncryptSID, which is also
                            ' given the new row.
                            SecRow.SID = MSPIDesktop.cObjSecurity.EncryptSID(GroupsFound(i).SID, SecRow)
                            cSyncDBAccess.Tables.Security.AddSecurityRow(SecRow)
                        End If
                    End If
                Next
                SecurityListItem.LoadSecurityList(Me.listGroupNames, Me.RightsInherited, Me.DeskTopFolderId, Me.ScheduleId, Me.RelationId)
                ' The text searched for has "/" replaced by "\". FindStringExact matches list
                ' display text and returns -1 on no match, which leaves nothing selected.
                Me.listGroupNames.SelectedIndex = Me.listGroupNames.FindStringExact(Replace(GroupsFound(0).Name, "/", "\"))
            End If
            ' The picker is disposed whether or not the user cancelled.
            GroupSelect.Dispose()
            GroupSelect = Nothing
            Me.Pclass.MonitorFormChange(IntPtr.Zero, False)

        Catch ex As Exception
            AssertDebugNotify(ex, "", vbCritical)
        End Try

    End Sub
    ''' <summary>
    ''' Reserves a Security id from the owning folder's NextSecurityId counter using optimistic
    ''' concurrency. The counter row is refilled, incremented and saved, and the whole cycle repeats
    ''' whenever the save reports a concurrency conflict.
    ''' </summary>
    Private Function NextSecurityId() As Integer
        Dim Index As Integer
        Dim Row As DBTables.DesktopFoldersRow = Nothing
        Dim SecurityId As Integer
        Dim Done As Boolean

        Try
            Index = cSPI.SPI_RoutinePush("FSecurity.NextSecurityId", -2)
            Do Until Done
                ' The DesktopFolders table is reloaded from the database on every pass, so the
                ' counter read below is the current stored value.
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.DesktopFolders, False, 0)

                ' The form's folder id is used even on schedule and relation pages, so all ids
                ' come from the owning folder's counter.
                Row = cSyncDBAccess.Tables.DesktopFolders.FindByDesktopFolderId(Me.DeskTopFolderId)

                If Row Is Nothing Then
                    ' A missing folder row is fatal rather than retried, since refilling again
                    ' would not produce it.
                    Throw New Exception(SPI_Msg(3099) & Me.DeskTopFolderId)
                End If
                ' Example: a stored counter of 40 returns 40 and saves 41. If another client saved
                ' 41 first, the update fails and the loop rereads the counter and tries again.
                SecurityId = Row.NextSecurityId
                Row.NextSecurityId += 1
                Row.LastAlterDate = Date.UtcNow
                Row.LastAlterUser = cSPI.SPI_GetLogonId()


                Try
                    cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.DesktopFolders)
                    Done = True
                Catch e As DBConcurrencyException
                    ' The conflict is recorded but not rethrown, so Done stays False and the loop
                    ' retries.
                    SPI_AssertErrAttach(e, "", "")
                    'the dataadapterupdate command has already done an automatic refill
                Catch ex As Exception
                    ' Any other database error leaves the loop and reaches the outer handler.
                    Throw
                End Try

            Loop

            Return SecurityId
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(Index)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the selected group's entry at this level, then reloads the list and selects its
    ''' first item. Folder-level entries shown on an inheriting page are refused with a message.
    ''' </summary>
    Private Sub cmdRemoveGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveGroup.Click
        Try
            If Me.listGroupNames.SelectedIndex = -1 Then
                'nothing is selected
                cSPI.SPIMsgBox(SPI_Msg(3107), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            Else
                Dim Sec As SecurityRow = DirectCast(Me.listGroupNames.SelectedItem, SecurityListItem).SecurityRow

                'inherited entries can not be removed here
                If Sec.ScheduleId <> 0 OrElse Sec.RelationId <> 0 OrElse Not Me.RightsInherited Then
                    ' DataRow.Delete removes an Added row outright and marks any other row
                    ' Deleted. In both cases the reload below no longer returns it.
                    Sec.Delete()
                    SecurityListItem.LoadSecurityList(Me.listGroupNames, Me.RightsInherited, Me.DeskTopFolderId, Me.ScheduleId, Me.RelationId)

                    'select the first entry
                    If Me.listGroupNames.Items.Count <> 0 Then
                        Me.listGroupNames.SelectedIndex = 0
                    Else
                        ' An empty list gets an explicit -1 so the grid is cleared and locked.
                        Me.listGroupNames.SelectedIndex = -1
                    End If
                Else
                    ' This branch is reached for a folder-level row on an inheriting schedule or
                    ' relation page.
                    cSPI.SPIMsgBox(SPI_Msg(3108) & vbNewLine & SPI_Msg(3109), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                End If
            End If
            Me.Pclass.MonitorFormChange(IntPtr.Zero, False)
        Catch ex As Exception
            AssertDebugNotify(ex, "", vbCritical)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the add, remove and inherit controls from the user's rights and the page type. It must
    ''' run after UsersRights and the ids have been set.
    ''' </summary>
    Private Sub SetSecurityControls()
        'Set the control enable/disable status based on the access rights of the current user
        Try
            Dim Enabled As Boolean

            If (Me.UsersRights And AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms) = 0 Then
                Enabled = False
            Else
                Enabled = True
            End If
            Me.cmdAddGroup.Enabled = Enabled
            Me.cmdRemoveGroup.Enabled = Enabled

            ' The checkbox stays disabled on folder pages. On other pages it is enabled when the
            ' user has ControlPerms and disabled when not, since Enabled is False in that branch.
            If Me.ScheduleId = 0 And Me.RelationId = 0 Then
                Me.chkInheritSecurity.Enabled = False
            ElseIf (Me.UsersRights And AgentMsg_SecurityGrantedFlags.SecurityGranted_ControlPerms) = 0 Then
                Me.chkInheritSecurity.Enabled = Enabled
            Else
                Me.chkInheritSecurity.Enabled = True
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Switches inheritance on or off for this schedule or relation, moving entries to match. It
    ''' then records the choice in that row's Flags.
    ''' </summary>
    Private Sub chkInheritSecurity_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInheritSecurity.Click
        ' Setting this first makes the SelectedIndexChanged calls triggered below show the box
        ' unchecked instead of the old state.
        Me.HandlingInheritClick = True
        Try
            Dim Result As MsgBoxResult

            ' Inheritance on before the click means the user is turning it off (the box may already
            ' show its new state when Click is raised).
            If Me.RightsInherited Then
                'Turning off inheritance
                Result = cSPI.SPIMsgBox(SPI_Msg(3110), vbYesNoCancel, "", vbCancel)
                ' Yes copies the folder-level entries down to this level before inheritance stops.
                ' No stops without copying, and Cancel changes nothing.
                If Result = vbYes Then
                    'The user has selected to copy the inherited permissions to this level
                    Me.RightsInherited = False
                    Dim Item As Object
                    Dim RowSecurity As SecurityRow
                    ' The list was loaded while inheriting, so it holds both folder-level rows and
                    ' this level's rows, and only folder-level rows are copied. New rows go into
                    ' the table, not the list, so this loop is not disturbed.
                    For Each Item In Me.listGroupNames.Items
                        RowSecurity = CType(Item, SecurityListItem).SecurityRow

                        'if this item is not a relation or schedule level permission, copy it to this level
                        If RowSecurity.RelationId = 0 AndAlso RowSecurity.ScheduleId = 0 Then

                            Dim NSecurityRow As DBTables.SecurityRow = MSPIDesktop.cSyncDBAccess.Tables.Security.NewSecurityRow()

                            ' ItemArray copies every column, including GroupName, Permissions,
                            ' Flags and SID. The id and level columns are then overwritten so the
                            ' copy does not keep the source's SecurityId or folder id.
                            NSecurityRow.ItemArray = RowSecurity.ItemArray       ' Give it all the original items, then change what we want

                            NSecurityRow.SecurityId = Me.NextSecurityId
                            NSecurityRow.DesktopFolderId = 0
                            NSecurityRow.RelationId = Me.RelationId
                            NSecurityRow.ScheduleId = Me.ScheduleId
                            NSecurityRow.LastAlterDate = Date.UtcNow
                            NSecurityRow.LastAlterUser = cSPI.SPI_GetLogonId()
                            ' If this Security Row is for a relation, clear the view status and stop job bits
                            If Me.RelationId <> 0 Then
                                ' Relation pages have no stop-job or view-status rows, so copies
                                ' made for a relation drop all four SAT bits.
                                NSecurityRow.Permissions = NSecurityRow.Permissions And Not (SecurityPermissionBits.SecurityGranted_SAT_ViewStatus Or SecurityPermissionBits.SecurityGranted_SAT_StopJob Or SecurityPermissionBits.SecurityDenied_SAT_ViewStatus Or SecurityPermissionBits.SecurityDenied_SAT_StopJob)
                            End If

                            ' The SID is passed through EncryptSID again, this time together with
                            ' the new row.
                            NSecurityRow.SID = MSPIDesktop.cObjSecurity.EncryptSID(NSecurityRow.SID, NSecurityRow)
                            MSPIDesktop.cSyncDBAccess.Tables.Security.Rows.Add(NSecurityRow)
                        End If
                    Next
                    'Redisplay the security status
                    SecurityListItem.LoadSecurityList(Me.listGroupNames, Me.RightsInherited, Me.DeskTopFolderId, Me.ScheduleId, Me.RelationId)
                    ' Reloaded without inheritance, so the list now shows only this level's rows,
                    ' including the copies.
                    If Me.listGroupNames.Items.Count <> 0 Then
                        Me.listGroupNames.SelectedIndex = 0
                    End If
                    Me.SetSecurityControls()
                ElseIf Result = vbNo Then
                    'in this case just stop inheriting without copying the entries
                    Me.RightsInherited = False
                    ' Without copying, the folder-level entries remain in the table but are no
                    ' longer listed for this level.
                    SecurityListItem.LoadSecurityList(Me.listGroupNames, Me.RightsInherited, Me.DeskTopFolderId, Me.ScheduleId, Me.RelationId)
                    ' The reload cleared the selection, so this direct call takes the no-selection
                    ' path, which clears and locks the grid.
                    Me.listGroupNames_SelectedIndexChanged(Nothing, Nothing)
                    Me.SetSecurityControls()
                End If
            Else
                'Turning on inheritance
                Dim Item As Object
                Dim SelectedSec As SecurityRow = Nothing
                Dim SelectedView As DataView
                Dim SelectedIndex As Integer

                ' Turning inheritance on removes this level's entries for groups that already have
                ' a folder-level entry, so each group keeps one entry.
                Me.RightsInherited = True
                SelectedView = New DataView(MSPIDesktop.cSyncDBAccess.Tables.Security)
                SelectedView.RowFilter = "DesktopFolderId = " & Me.DeskTopFolderId.ToString & " AND " & _
                                         "RelationId = 0 AND " & _
                                         "ScheduleId = 0"
                ' DataView.Find searches the Sort column, so sorting by GroupName is what lets
                ' Find match on group names. It returns -1 when no row matches.
                SelectedView.Sort = "GroupName"
                For Each Item In Me.listGroupNames.Items
                    SelectedSec = CType(Item, SecurityListItem).SecurityRow
                    SelectedIndex = SelectedView.Find(SelectedSec.GroupName)
                    ' If found, the group also has an inherited entry
                    If SelectedIndex > -1 Then
                        ' Example: the folder has "Admins" and the schedule has "Admins" and
                        ' "Ops". The schedule's "Admins" row is deleted and "Ops" is kept, so the
                        ' reloaded list shows the folder's "Admins" and the schedule's "Ops".
                        SelectedSec.Delete()
                    End If
                Next

                'Redisplay the security status
                SecurityListItem.LoadSecurityList(Me.listGroupNames, Me.RightsInherited, Me.DeskTopFolderId, Me.ScheduleId, Me.RelationId)
                Me.listGroupNames_SelectedIndexChanged(Nothing, Nothing)
                Me.SetSecurityControls()
            End If

            ' The relation id is checked first. Monitor pages update their schedule row, and
            ' folder pages change no flags, since their checkbox is disabled.
            If Me.RelationId <> 0 Then
                If Me.RightsInherited Then
                    Me.RelationRow.Flags = Me.RelationRow.Flags Or SyncDBLib.dbRelationFlags.Rel_Flags_INHERIT_SECURITY
                Else
                    Me.RelationRow.Flags = Me.RelationRow.Flags And Not SyncDBLib.dbRelationFlags.Rel_Flags_INHERIT_SECURITY
                End If
            ElseIf Me.ScheduleId <> 0 Then
                If Me.RightsInherited Then
                    Me.ScheduleRow.Flags = Me.ScheduleRow.Flags Or SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY
                Else
                    Me.ScheduleRow.Flags = Me.ScheduleRow.Flags And Not SyncDBLib.dbSchedFlags.Sched_Flags_INHERIT_SECURITY
                End If
            End If
            ' After a Cancel, RightsInherited is unchanged, so this resets the box to the real
            ' state even if it had already toggled itself. The flags written above also keep their
            ' old value in that case.
            Me.chkInheritSecurity.CheckState = If(Me.RightsInherited, Windows.Forms.CheckState.Checked, Windows.Forms.CheckState.Unchecked)
            Me.Pclass.MonitorFormChange(IntPtr.Zero, False)
            ' The reset happens on both the normal and the error path, so later selections show
            ' the real state again.
            Me.HandlingInheritClick = False

        Catch ex As Exception
            AssertDebugNotify(ex, "", vbCritical)
            Me.HandlingInheritClick = False
        End Try
    End Sub
        ''' <summary>
        ''' Shows the selected row's Permissions bits in the Allow/Deny cells. Everything is cleared
        ''' first, so a group with no bits, or no selection, shows all cells unchecked.
        ''' </summary>
        Private Sub SetPermissionsCheckBoxes()
        Try
            Me.rowFullControl.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowModify.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowRead.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowFullControl.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
            Me.rowModify.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
            Me.rowRead.Item("Deny") = System.Windows.Forms.CheckState.Unchecked

            Me.rowReadAndExec.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            Me.rowReadAndExec.Item("Deny") = System.Windows.Forms.CheckState.Unchecked

            ' The stop-job and view-status rows are touched only when they exist, that is, when
            ' RelationId is 0.
            If Me.RelationId = 0 Then
                Me.rowViewStatus.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
                Me.rowStopJob.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
                Me.rowViewStatus.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
                Me.rowStopJob.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
            End If

            If Me.listGroupNames.SelectedIndex = -1 Then     ' if there is no user selected then leave the permissions cleared
                Exit Sub
            End If

            ' The bits are tested against SyncDBLib.SecurityPermissionBits, while CellChange
            ' builds them from AgentMsg_SecurityGrantedFlags.
            Dim Sec As SecurityRow = DirectCast(Me.listGroupNames.SelectedItem, SecurityListItem).SecurityRow

            ' "(Permissions And mask) > 0" is true when the row shares any bit with the mask. If a
            ' mask has several bits, any one of them is enough to check the box.
            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityGranted_FullControl) > 0 Then
                Me.rowFullControl.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
                Me.rowFullControl.Item("Allow") = System.Windows.Forms.CheckState.Checked
            End If

            ' Each deny test runs after its allow test, so if a row has both bits, Deny is checked
            ' and Allow is cleared.
            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityDenied_FullControl) > 0 Then
                Me.rowFullControl.Item("Deny") = System.Windows.Forms.CheckState.Checked
                Me.rowFullControl.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            End If

            'Check Modify Allow/Deny
            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityGranted_Modify) > 0 Then
                Me.rowModify.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
                Me.rowModify.Item("Allow") = System.Windows.Forms.CheckState.Checked
            End If

            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityDenied_Modify) > 0 Then
                Me.rowModify.Item("Deny") = System.Windows.Forms.CheckState.Checked
                Me.rowModify.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            End If

            'Check Read Allow/Deny
            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityGranted_ReadData) > 0 Then
                Me.rowRead.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
                Me.rowRead.Item("Allow") = System.Windows.Forms.CheckState.Checked
            End If

            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityDenied_ReadData) > 0 Then
                Me.rowRead.Item("Deny") = System.Windows.Forms.CheckState.Checked
                Me.rowRead.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            End If

            'Check Read and execute Allow/Deny
            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityGranted_FileOrFolderExec) > 0 Then
                Me.rowReadAndExec.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
                Me.rowReadAndExec.Item("Allow") = System.Windows.Forms.CheckState.Checked
            End If

            If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityDenied_FileOrFolderExec) > 0 Then
                Me.rowReadAndExec.Item("Deny") = System.Windows.Forms.CheckState.Checked
                Me.rowReadAndExec.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
            End If

            ' The job-level bits are shown only on non-relation pages, where their rows exist.
            If Me.RelationId = 0 Then
                'Check StopJob
                If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityGranted_SAT_StopJob) > 0 Then
                    Me.rowStopJob.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
                    Me.rowStopJob.Item("Allow") = System.Windows.Forms.CheckState.Checked
                End If

                If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityDenied_SAT_StopJob) > 0 Then
                    Me.rowStopJob.Item("Deny") = System.Windows.Forms.CheckState.Checked
                    Me.rowStopJob.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
                End If

                'Check View Status
                If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityGranted_SAT_ViewStatus) > 0 Then
                    Me.rowViewStatus.Item("Deny") = System.Windows.Forms.CheckState.Unchecked
                    Me.rowViewStatus.Item("Allow") = System.Windows.Forms.CheckState.Checked
                End If

                If (Sec.Permissions And SyncDBLib.SecurityPermissionBits.SecurityDenied_SAT_ViewStatus) > 0 Then
                    Me.rowViewStatus.Item("Deny") = System.Windows.Forms.CheckState.Checked
                    Me.rowViewStatus.Item("Allow") = System.Windows.Forms.CheckState.Unchecked
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
