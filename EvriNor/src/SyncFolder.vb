Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncDBLib.DBTables

''' <summary>
''' The pages of a desktop (group) folder: its name and description and its rights; the
''' Relations, Restores, Schedules and Monitors branches under it show only their caption. A new
''' folder is asked for by name.
''' </summary>
Friend Class SyncFolder
    Implements _StdPropClass, IDisposable

    ''' <summary>
    ''' Name of the property group that shows the folder's description; ValidProperties reads the
    ''' description editor only while this group was the last one displayed.
    ''' </summary>
    Private Const PropGroupGeneral As String = "General"
    ''' <summary>
    ''' Name of the property group whose display is handed to the parent's security panel.
    ''' </summary>
    Private Const PropGroupSecurity As String = "Security"

    ''' <summary>
    ''' Set on every PerformAction call and used afterwards by display, validation, change tracking
    ''' and refresh, so those members do nothing useful before the first PerformAction.
    ''' </summary>
    Private PropParentClass As SyncProperties
    ''' <summary>
    ''' The DesktopFolders row being edited; it stays Nothing on branch pages, which makes
    ''' validation, saving, change tracking and refresh return early.
    ''' </summary>
    Private FolderRow As DesktopFoldersRow

    ''' <summary>
    ''' These controls are bound by their field names, passed as strings to BindPageControls and
    ''' ApplyLayout, so renaming a field breaks that binding; the editor stays Nothing until the
    ''' General group is bound.
    ''' </summary>
    Private lblFolderDescription As Label
    Private mtxtFolderDescription As UltraTextEditor

#Region "Identity"
    ''' <summary>
    ''' Set by the caller before PerformAction: FolderId selects the row, PropType picks a folder
    ''' page or a branch page, and the Update bit of EffectiveRights decides whether name and
    ''' description can be edited.
    ''' </summary>
    Public Property AsWizard() As Boolean Implements _StdPropClass.AsWizard
    Public Property FolderId() As Integer Implements _StdPropClass.FolderId
    Public Property ScheduleId() As Integer Implements _StdPropClass.ScheduleId
    Public Property RelationId() As Integer Implements _StdPropClass.RelationId
    Public Property RuleNum() As Integer Implements _StdPropClass.RuleNum
    Public Property SkipEvents() As Boolean Implements _StdPropClass.SkipEvents
    Public Property PropType() As PropertyPageTypes Implements _StdPropClass.PropType
    Public Property EffectiveRights() As AgentMsg_SecurityGrantedFlags Implements _StdPropClass.EffectiveRights
#End Region

    ''' <summary>
    ''' Close and ForceClose return 0 without touching anything, SaveChanges and Delete map success
    ''' to 0 and failure to DialogCancel, and CopyProp is always cancelled; any other action either
    ''' runs the new-folder prompt or displays the page.
    ''' </summary>
    Private Function StdPropClass_PerformAction(ByVal Action As SyncProperties.PropertyActions, ByVal Options As Integer, ByVal ParentClass As SyncProperties, _
                                                ByVal RunWizard As Boolean, Optional ByVal EffectiveRights As AgentMsg_SecurityGrantedFlags = 0, _
                                                Optional ByVal CopyParams As String = "") As Integer Implements _StdPropClass.PerformAction
        Dim RoutineIdx As Integer
        Try
            ' Popped in Finally, so each Return inside the Select and every thrown exception still
            ' balance the routine stack.
            RoutineIdx = cSPI.SPI_RoutinePush("SyncFolder.PerformAction Action=" & Action.ToString, -2)
            ' Stored before the Select so that saving, which resets FormChanged, and display both
            ' have the parent.
            PropParentClass = ParentClass
            Select Case Action
                Case SyncProperties.PropertyActions.PropAction_Close, SyncProperties.PropertyActions.PropAction_ForceClose
                    Return 0
                Case SyncProperties.PropertyActions.PropAction_SaveChanges
                    Return If(StdPropClass_SaveChanges(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
                Case SyncProperties.PropertyActions.PropAction_Delete
                    Return If(DeleteFolder(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
                Case SyncProperties.PropertyActions.PropAction_CopyProp
                    Return MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
            End Select

            If RunWizard Then
                ' A new folder needs only its name; it is written at once and the desktop page stays as it was.
                Return If(NewFolder(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
            End If

            ' The desktop form is initialized for this page before its name, type and image
            ' controls are filled.
            fDesktop.Initialize(Me)
            If PropType = PropertyPageTypes.DesktopFolder Then
                FolderRow = cSyncDBAccess.Tables.DesktopFolders.FindByDesktopFolderId(FolderId)
                ' The exception is caught below, reported, and turned into DialogCancel, so a
                ' missing folder row never shows a page.
                If FolderRow Is Nothing Then Throw New Exception("Desktop folder " & FolderId & " was not found. ")
                fDesktop.txtObjectName.Text = FolderRow.FolderName
                ' The name box is read-only unless the rights hold the FPSecurity.Update bit.
                fDesktop.txtObjectName.Enabled = (CInt(Me.EffectiveRights) And FPSecurity.Update) <> 0
                fDesktop.lblObjType.Text = "Folder"
                fDesktop.imagePropertyType.Image = fDesktop.Images24x24.Images(MSPIDesktop.ImageIndexes.FolderClosed)
                ShowDesktopTabs(PropGroupGeneral, PropGroupGeneral, PropGroupSecurity, PropGroupSecurity)
                ' Recording General as the last group before display lets ValidProperties pick up
                ' the description edited there.
                PropParentClass.LastPropGroup = PropGroupGeneral
                ' Cleared so that filling the controls with stored values is not taken as an edit.
                PropParentClass.FormChanged = False
                PropParentClass.DisplayProperties(PropGroupGeneral, Me)
            Else
                ' A branch of a folder: its caption only.
                fDesktop.txtObjectName.Text = fDesktop.TreeView.ActiveNode.Text
                ' A branch caption cannot be renamed here.
                fDesktop.txtObjectName.Enabled = False
                fDesktop.lblObjType.Text = "Folder"
                fDesktop.imagePropertyType.Image = Nothing
                ShowDesktopTabs()
                PropParentClass.FormChanged = False
            End If
            Return 0
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
        Finally
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function

    ''' <summary>Asks for a name and adds the folder; the creator may change it.</summary>
    Private Function NewFolder() As Boolean
        ' A cancelled or blank input trims to an empty name and ends the wizard with DialogCancel.
        Dim Name As String = Trim(cSPI.SPI_InputBox("Name of the new folder: ", "New Folder", ""))
        If Len(Name) = 0 Then Return False
        With cSyncDBAccess.Tables
            ' Single quotes are doubled for the DataTable filter, so a name like Bob's becomes
            ' 'Bob''s' in the expression.
            If .DesktopFolders.Select("FolderName='" & Replace(Name, "'", "''") & "'").Length > 0 Then
                cSPI.SPIMsgBox("A folder named """ & Name & """ already exists. ", MsgBoxStyle.OkOnly)
                Return False
            End If
            FolderRow = .DesktopFolders.NewDesktopFoldersRow
            InitRow(FolderRow)
            ' The new id is one past the highest id of every row not deleted, unsaved ones
            ' included: ids 1, 2 and 5 give 6. Deleted rows are skipped because their current
            ' values cannot be read.
            Dim Last As Integer = 0
            For Each Other As DesktopFoldersRow In .DesktopFolders.Rows
                If Other.RowState <> DataRowState.Deleted AndAlso Other.DesktopFolderId > Last Then Last = Other.DesktopFolderId
            Next
            FolderRow.DesktopFolderId = Last + 1
            FolderRow.FolderName = Name
            FolderRow.FolderDescription = ""
            ' Later replaced by 2 once the creator's right takes SecurityId 1.
            FolderRow.NextSecurityId = 1
            FolderRow.Flags = 0
            FolderRow.LastAlterDate = Date.UtcNow
            FolderRow.LastAlterUser = cSPI.SPI_GetLogonId
            .DesktopFolders.AddDesktopFoldersRow(FolderRow)
            ' The creator gets full control of the new folder.
            Dim Right As SecurityRow = .Security.NewSecurityRow
            Right.DesktopFolderId = FolderRow.DesktopFolderId
            Right.ScheduleId = 0
            Right.RelationId = 0
            Right.SecurityId = 1
            ' The right goes to the first group in the current user's semicolon-separated list of
            ' groups.
            Right.GroupName = Split(CurUserSecurityGroups, ";")(0)
            Right.Permissions = SyncDBLib.SecurityPermissionBits.SecurityGranted_ReadData Or SyncDBLib.SecurityPermissionBits.SecurityGranted_Modify Or _
                                SyncDBLib.SecurityPermissionBits.SecurityGranted_FileOrFolderExec Or SyncDBLib.SecurityPermissionBits.SecurityGranted_FullControl Or _
                                SyncDBLib.SecurityPermissionBits.SecurityGranted_SAT_ViewStatus Or SyncDBLib.SecurityPermissionBits.SecurityGranted_SAT_StopJob
            Right.Flags = 0
            ' Computed only after GroupName and the other fields are set, since it receives both
            ' the name and the row.
            Right.SID = cObjSecurity.EncryptSID(Right.GroupName, Right)
            Right.LastAlterDate = Date.UtcNow
            Right.LastAlterUser = cSPI.SPI_GetLogonId
            .Security.AddSecurityRow(Right)
            ' Keeps the next right added through the security panel from reusing SecurityId 1.
            FolderRow.NextSecurityId = 2
        End With
        ' Folder and right are written together; FolderId is updated only afterwards, so the
        ' notification carries the new id.
        fDesktop.SaveDBTables()
        FolderId = FolderRow.DesktopFolderId
        NotifyPropertyChange(PropertyPageTypes.DesktopFolder, SyncPropFlags.spNewFile, FolderRow.FolderName, FolderId, 0, 0, 0, PropertyPageTypes.DesktopFolder)
        Return True
    End Function

    ''' <summary>After asking, removes an empty folder with its rights; a folder that still holds objects stays.</summary>
    Private Function DeleteFolder() As Boolean
        With cSyncDBAccess.Tables
            Dim Row As DesktopFoldersRow = .DesktopFolders.FindByDesktopFolderId(FolderId)
            ' Branch pages and unknown ids cannot be deleted; False becomes DialogCancel in
            ' PerformAction.
            If Row Is Nothing OrElse PropType <> PropertyPageTypes.DesktopFolder Then Return False
            ' Any relation root or schedule that still points at the folder blocks the delete.
            If .RelationRoots.Select("DesktopFolderId=" & FolderId).Length > 0 OrElse .Schedules.Select("DesktopFolderId=" & FolderId).Length > 0 Then
                cSPI.SPIMsgBox("The folder """ & Row.FolderName & """ still holds relations or schedules; delete or move them first. ", MsgBoxStyle.OkOnly)
                Return False
            End If
            ' The confirmation is asked only when the confirm-delete option is on; any answer but
            ' Yes cancels.
            If cSyncCommon.optConfirmDelete AndAlso cSPI.SPIMsgBox("Delete the folder """ & Row.FolderName & """? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Return False
            ' Kept before Delete because a deleted row's current values can no longer be read, and
            ' the notification needs the name.
            Dim Name As String = Row.FolderName
            ' The folder's rights are deleted first, and both deletions are written by the one
            ' SaveDBTables call.
            For Each Right As DataRow In .Security.Select("DesktopFolderId=" & FolderId)
                Right.Delete()
            Next
            Row.Delete()
            fDesktop.SaveDBTables()
            NotifyPropertyChange(PropertyPageTypes.DesktopFolder, SyncPropFlags.spDeletedFile, Name, FolderId, 0, 0, 0, PropertyPageTypes.DesktopFolder)
        End With
        Return True
    End Function

    Private Sub StdPropClass_InitPropertyGroup(ByVal PropertyGroup As String) Implements _StdPropClass.InitPropertyGroup
        ' Only the General group has page-specific controls to bind; for any other group the
        ' parent resets its controls.
        If PropertyGroup = PropGroupGeneral Then
            BindPageControls(Me, PropParentClass, "lblFolderDescription", "mtxtFolderDescription")
        Else
            PropParentClass.ResetControls()
        End If
    End Sub

    Private Sub StdPropClass_DisplayProperties(ByVal PropGroup As String) Implements _StdPropClass.DisplayProperties
        Try
            ' Suppresses MonitorFormChange while values are put in programmatically; reset in
            ' Finally even if display fails.
            SkipEvents = True
            If PropGroup = PropGroupGeneral Then
                ApplyLayout(GetType(FLayoutFolder), Me, PropParentClass, "lblFolderDescription", "mtxtFolderDescription")
                mtxtFolderDescription.Multiline = True
                ' A null description in the database is shown as an empty text.
                mtxtFolderDescription.Text = If(FolderRow.IsNull("FolderDescription"), "", FolderRow.FolderDescription)
                mtxtFolderDescription.Enabled = (CInt(EffectiveRights) And FPSecurity.Update) <> 0
                MSPIDesktop.HelpTopicId = "86"
            ElseIf PropGroup = PropGroupSecurity Then
                PropParentClass.SecurityDisplay()
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            SkipEvents = False
        End Try
    End Sub

    Private Function StdPropClass_ValidProperties(ByVal hWnd As IntPtr, Optional ByVal Quiet As Boolean = False) As Boolean Implements _StdPropClass.ValidProperties
        ' The security panel refills DesktopFolders when it numbers a new entry: take the row anew.
        If FolderRow IsNot Nothing AndAlso FolderRow.RowState = DataRowState.Detached Then FolderRow = cSyncDBAccess.Tables.DesktopFolders.FindByDesktopFolderId(FolderId)
        If FolderRow Is Nothing Then Return True
        Dim Name As String = Trim(fDesktop.txtObjectName.Text)
        If Len(Name) = 0 Then
            If Not Quiet Then cSPI.SPIMsgBox("The folder needs a name. ", MsgBoxStyle.OkOnly)
            Return False
        End If
        ' Assigned only when the value differs, so a page left unedited does not touch the row.
        If FolderRow.FolderName <> Name Then FolderRow.FolderName = Name
        ' The description editor is read only if the General group was shown last and its editor
        ' exists.
        If PropParentClass.LastPropGroup = PropGroupGeneral AndAlso mtxtFolderDescription IsNot Nothing Then
            If FolderRow.FolderDescription <> Trim(mtxtFolderDescription.Text) Then FolderRow.FolderDescription = Trim(mtxtFolderDescription.Text)
        End If
        Return True
    End Function

    Private Function StdPropClass_SaveChanges() As Boolean Implements _StdPropClass.SaveChanges
        ' Branch pages have nothing to save and report success.
        If FolderRow Is Nothing Then Return True
        If Not StdPropClass_ValidProperties(IntPtr.Zero, False) Then Return False
        ' A rename is a Modified row whose original FolderName differs from the current one:
        ' renaming Reports to Archive sends spNameChanged, while an edit of the description alone
        ' sends None. It is taken before SaveDBTables is called.
        Dim Renamed As Boolean = FolderRow.RowState = DataRowState.Modified AndAlso CStr(FolderRow("FolderName", DataRowVersion.Original)) <> FolderRow.FolderName
        ' Audit fields are stamped on every save, even when nothing else changed.
        FolderRow.LastAlterDate = Date.UtcNow
        FolderRow.LastAlterUser = cSPI.SPI_GetLogonId
        fDesktop.SaveDBTables()
        PropParentClass.FormChanged = False
        NotifyPropertyChange(PropertyPageTypes.DesktopFolder, If(Renamed, SyncPropFlags.spNameChanged, SyncPropFlags.None), FolderRow.FolderName, FolderId, 0, 0, 0, PropertyPageTypes.DesktopFolder)
        Return True
    End Function

    Private Sub StdPropClass_MonitorFormChange(ByVal hWnd As IntPtr, Optional ByVal FromClose As Boolean = False) Implements _StdPropClass.MonitorFormChange
        ' Ignored while the page is being filled, before PerformAction, on branch pages and in
        ' wizard mode.
        If SkipEvents OrElse PropParentClass Is Nothing OrElse FolderRow Is Nothing OrElse AsWizard Then Exit Sub
        If FromClose OrElse hWnd = IntPtr.Zero Then
            ' On closing, or when told of a change without a control (the security panel), the page
            ' counts as changed only when its values differ from the rows read.
            PropParentClass.FormChanged = Not StdPropClass_ValidProperties(IntPtr.Zero, True) OrElse TablesChanged()
            Exit Sub
        End If
        ' A change reported by a control marks the page changed at once, without comparing values.
        If hWnd <> IntPtr.Zero Then PropParentClass.FormChanged = True
    End Sub

    Private Sub StdPropClass_ControlChange(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlChange
        ' Control changes take the same path as form-change monitoring with the control's handle.
        StdPropClass_MonitorFormChange(hWnd)
    End Sub

    ''' <summary>
    ''' No clicks, checks, keys, column clicks, wizard steps or tree events act on this page.
    ''' </summary>
    Private Sub StdPropClass_ControlClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlClick
    End Sub

    Private Sub StdPropClass_ControlDoubleClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlDoubleClick
    End Sub

    Private Sub StdPropClass_ControlItemChecked(ByVal hWnd As IntPtr, ByVal eventArgs As ItemCheckedEventArgs) Implements _StdPropClass.ControlItemChecked
    End Sub

    Private Sub StdPropClass_ControlItemClick(ByVal hWnd As IntPtr, ByVal Item As ListViewItem) Implements _StdPropClass.ControlItemClick
    End Sub

    Private Sub StdPropClass_ControlKeyPress(ByVal hWnd As IntPtr, ByRef KeyAscii As Char) Implements _StdPropClass.ControlKeyPress
    End Sub

    Private Sub StdPropClass_ColumnClick(ByVal hWnd As IntPtr, ByVal ColumnHeader As ColumnHeader) Implements _StdPropClass.ColumnClick
    End Sub

    Private Sub StdPropClass_FormClosed() Implements _StdPropClass.FormClosed
        ' Closing drops the changed state, except in wizard mode.
        If PropParentClass IsNot Nothing AndAlso Not AsWizard Then PropParentClass.FormChanged = False
    End Sub

    Private Sub StdPropClass_WizardNext() Implements _StdPropClass.WizardNext
    End Sub

    Private Sub StdPropClass_WizardPrior() Implements _StdPropClass.WizardPrior
    End Sub

    Private Sub StdPropClass_Refresh() Implements _StdPropClass.Refresh
        If FolderRow Is Nothing OrElse PropParentClass Is Nothing Then Exit Sub
        ' Taken anew by FolderId because the table may have been refilled; if the folder has gone,
        ' the page is not redisplayed.
        FolderRow = cSyncDBAccess.Tables.DesktopFolders.FindByDesktopFolderId(FolderId)
        If FolderRow IsNot Nothing Then PropParentClass.DisplayProperties(PropParentClass.LastPropGroup, Me)
    End Sub

    Private Sub StdPropClass_TreeViewExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewExpand
    End Sub

    Private Sub StdPropClass_TreeViewAfterExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewAfterExpand
    End Sub

    Private Sub StdPropClass_TreeViewNodeClick(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewNodeClick
    End Sub

    Private Function StdPropClass_ExecCommand(ByVal CommandId As Integer, Optional ByVal Param1 As Object = Nothing, Optional ByVal Param2 As Object = Nothing, _
                                              Optional ByVal Param3 As Object = Nothing, Optional ByVal Param4 As Object = Nothing, Optional ByVal Param5 As Object = Nothing) As Object Implements _StdPropClass.ExecCommand
        ' This page handles no commands and returns Nothing for every one.
        Return Nothing
    End Function

    Private Sub StdPropClass_Dispose(ByVal FromFinalize As Boolean) Implements _StdPropClass.Dispose
        ' Only the row reference is dropped; the controls belong to the parent form.
        FolderRow = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing through IDisposable runs the same cleanup as the page interface's Dispose.
        StdPropClass_Dispose(False)
    End Sub
End Class
