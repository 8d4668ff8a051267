Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

Partial Friend Class SyncRelation

#Region "Identity"
    ''' <summary>
    ''' FolderId, ScheduleId, RelationId and RuleNum are auto-implemented values handed in through
    ''' _StdPropClass. ReadRelationInfo overwrites FolderId from the stored row when an existing
    ''' relation is opened. When a wizard creates a relation, it sets RelationId from the freshly
    ''' reserved control number.
    ''' </summary>
    Public Property FolderId() As Integer Implements _StdPropClass.FolderId
    Public Property ScheduleId() As Integer Implements _StdPropClass.ScheduleId
    Public Property RelationId() As Integer Implements _StdPropClass.RelationId
    Public Property RuleNum() As Integer Implements _StdPropClass.RuleNum
    ''' <summary>
    ''' A PropType of Restore sets bit 256 in a new relation's Flags. ReadRelationInfo reads that
    ''' bit back as IsRestoreRel. PropType is also passed on unchanged to NotifyPropertyChange when
    ''' saving or deleting.
    ''' </summary>
    Public Property PropType() As PropertyPageTypes Implements _StdPropClass.PropType
    ''' <summary>
    ''' Only the FPSecurity.Update bit is tested here: it decides whether the desktop's name box is
    ''' enabled and whether EnableForRights disables a page's controls. A wizard ignores it.
    ''' </summary>
    Public Property EffectiveRights() As AgentMsg_SecurityGrantedFlags Implements _StdPropClass.EffectiveRights

    ' Over the fields the class's other files use.
    Public Property AsWizard() As Boolean Implements _StdPropClass.AsWizard
        Get
            Return m_AsWizard
        End Get
        Set(ByVal Value As Boolean)
            m_AsWizard = Value
        End Set
    End Property

    ''' <summary>
    ''' While True, every Control* event handler of this class returns at once.
    ''' StdPropClass_PerformAction raises it during setup and clears it in its Finally block, so it
    ''' cannot stay stuck after an error.
    ''' </summary>
    Public Property SkipEvents() As Boolean Implements _StdPropClass.SkipEvents
        Get
            Return pSkipEvents
        End Get
        Set(ByVal Value As Boolean)
            pSkipEvents = Value
        End Set
    End Property
#End Region

#Region "Controls of the name, roots, general, options and statistics pages"
    ''' <summary>
    ''' BindPageControls and ApplyLayout receive these fields by their names as strings. Renaming a
    ''' field therefore also needs the matching string changed in StdPropClass_InitPropertyGroup and
    ''' StdPropClass_DisplayProperties.
    ''' </summary>
    Private lblName, lblDescription, lblNameDirections, lblRootDirections, lblGenDescription, lblSourceDirections As Label
    Private cmdAddPath, cmdEditPath, cmdRemovePath, cmdGenAddPath, cmdGenEditPath, cmdGenRemovePath As Infragistics.Win.Misc.UltraButton
    Private cmdAddSourcePath, cmdEditSourcePath, cmdRemoveSourcePath As Infragistics.Win.Misc.UltraButton
    Private lblMaxDelCancel, lblMaxDelWarning, lblRetryFileWait, lblRetryFileCount As Label
    Private chkMaxDeletedWarn, chkMaxDelCancel As UltraCheckEditor
    Private nudRetryFileCount, nudMaxDelWarning, nudMaxDelCancel As UltraNumericEditor
    ''' <summary>
    ''' Shows RetryFileWait, a count of seconds, as the time part of today's date. For example, the
    ''' default 30 appears as 00:00:30.
    ''' </summary>
    Private dtpRetryFileWait As UltraDateTimeEditor
    Private lblLastRunHdr, lblLastRun, lblLastDurationHdr, lblLastDuration, lblLastNumFilesHdr, lblLastNumFiles As Label
    Private lblLastNumScannedHdr, lblLastNumScanned, lblLastModifiedHdr, lblLastModified, lblLastAlterUserHdr, lblLastAlterUser As Label
    ''' <summary>
    ''' Filled at display time as a two-column table of headings and values, from the label fields
    ''' above.
    ''' </summary>
    Private layoutRelStats As TableLayoutPanel
#End Region

    ''' <summary>Reads the relation's rows; a wizard starts a new relation in the folder.</summary>
    Private Sub ReadRelationInfo()
        ' In wizard mode the new row is only created here, not added to RelationRoots. It stays
        ' Detached until StdPropClass_SaveChanges adds it, so cancelling the wizard leaves the
        ' tables unchanged.
        With cSyncDBAccess.Tables
            If m_AsWizard Then
                RelationRow = .RelationRoots.NewRelationRootsRow
                InitRow(RelationRow)
                With RelationRow
                    ' Reserves the next relation id from the control numbers, so the new row's key
                    ' exists before any child rows refer to it.
                    .RelationId = cAdoNet.ControlNumIncrement("RelationId", 1, False, 0, 0)
                    .RelationName = ""
                    .RelationDesc = ""
                    .DesktopFolderId = FolderId
                    .PriorityId = 0
                    ' A restore gets bit 256 and a plain relation gets 0; both also get
                    ' Rel_Flags_INHERIT_SECURITY. If() is evaluated as a whole before the Or, so a
                    ' restore starts as 256 Or Rel_Flags_INHERIT_SECURITY.
                    .Flags = If(PropType = PropertyPageTypes.Restore, 256, 0) Or SyncDBLib.dbRelationFlags.Rel_Flags_INHERIT_SECURITY
                    .Compression = 0
                    .Encryption = 0
                    .MaxDeletesCancel = 0
                    .MaxDeletesWarning = 0
                    ' Defaults for a new relation: 3 retries, 30 seconds apart. No delete limits
                    ' are set (0 means unchecked on the options page).
                    .RetryFileCount = 3
                    .RetryFileWait = 30
                    .NextSecurityId = 1
                    .BusyScheduleId = 0
                    .BusyProcessId = 0
                    .BusyExecId = 0
                    .LastAlterDate = Date.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                End With
                ' Copied back so the child-row selects in ReadChildRows filter on the new id. For
                ' a new relation they find nothing, which leaves the arrays empty.
                RelationId = RelationRow.RelationId
            Else
                RelationRow = .RelationRoots.FindByRelationId(RelationId)
                ' A relation id that is no longer in the table (for example, deleted meanwhile)
                ' stops opening the pages. PerformAction catches the exception and returns
                ' DialogCancel.
                If RelationRow Is Nothing Then Throw New Exception(SPI_Msg(3097) & RelationId)
                ' The stored folder wins over whatever FolderId the caller set, so notifications
                ' after a save name the real folder.
                FolderId = RelationRow.DesktopFolderId
            End If
            ' Set after both branches. For a wizard it therefore follows PropType through the
            ' flags set above; for an existing relation it follows the stored flags.
            IsRestoreRel = (RelationRow.Flags And 256) <> 0
            ReadChildRows()
        End With
    End Sub

    ''' <summary>
    ''' Refreshes the three child-row arrays that the pages display. Roots are ordered by RootNumber
    ''' and rules by RuleNumber. Schedules are found through JobDefinitions, because a relation's
    ''' rows do not name them directly. DataTable.Select with only a filter and sort returns current
    ''' rows, so deleted roots and rules drop out of the arrays.
    ''' </summary>
    Private Sub ReadChildRows()
        With cSyncDBAccess.Tables
            RootPathsRows = CType(.RootPaths.Select("RelationId=" & RelationId, "RootNumber"), DBTables.RootPathsRow())
            RulesRows = CType(.RelationRules.Select("RelationId=" & RelationId, "RuleNumber"), DBTables.RelationRulesRow())
            Dim Schedules As New List(Of DBTables.SchedulesRow)
            For Each Job As DBTables.JobDefinitionsRow In .JobDefinitions.Select("RelationId=" & RelationId)
                Dim Sched As DBTables.SchedulesRow = .Schedules.FindByScheduleId(Job.ScheduleId)
                ' Several job definitions can point at one schedule. FindByScheduleId returns the
                ' same row object each time, so Contains, which compares references, keeps each
                ' schedule once. Jobs whose schedule no longer exists are skipped.
                If Sched IsNot Nothing AndAlso Not Schedules.Contains(Sched) Then Schedules.Add(Sched)
            Next
            SchedulesRows = Schedules.ToArray
        End With
        ' Reset on every read, so it turns False again once the last root flagged ArchivePath is
        ' removed.
        m_HasArchivePaths = False
        For Each PathRow As DBTables.RootPathsRow In RootPathsRows
            If (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.ArchivePath) <> 0 Then m_HasArchivePaths = True
        Next
    End Sub

    ''' <summary>
    ''' Actions Close, ForceClose, SaveChanges, Delete and CopyProp are handled and return at once,
    ''' without reading any rows. Any other action opens the relation, either as a wizard or on the
    ''' desktop. The result is 0 on success and DialogCancel on refusal or error.
    ''' </summary>
    Private Function StdPropClass_PerformAction(ByVal Action As SyncProperties.PropertyActions, ByVal Options As Integer, ByVal ParentClass As SyncProperties, _
                                                ByVal RunWizard As Boolean, Optional ByVal EffectiveRights As AgentMsg_SecurityGrantedFlags = 0, _
                                                Optional ByVal CopyParams As String = "") As Integer Implements _StdPropClass.PerformAction
        Dim RoutineIdx As Integer
        Try
            ' The routine pushed here is popped in Finally, on every return path including the
            ' early ones inside the Select.
            RoutineIdx = cSPI.SPI_RoutinePush("SyncRelation.PerformAction Action=" & Action.ToString, -2)
            ' Stored before the Select because the save, delete and copy paths, and the pages they
            ' call, use PropParentClass.
            PropParentClass = ParentClass
            Select Case Action
                Case SyncProperties.PropertyActions.PropAction_Close, SyncProperties.PropertyActions.PropAction_ForceClose
                    If m_AsWizard AndAlso frmWizard IsNot Nothing Then frmWizard.Close()
                    Return 0
                Case SyncProperties.PropertyActions.PropAction_SaveChanges
                    ' A False from validation or from the save becomes DialogCancel, telling the
                    ' caller to keep the form open.
                    Return If(StdPropClass_SaveChanges(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
                Case SyncProperties.PropertyActions.PropAction_Delete
                    pSkipEvents = True ' the page shown holds the rows going; the tree refresh must not check them
                    Return If(DeleteRelation(), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
                Case SyncProperties.PropertyActions.PropAction_CopyProp
                    Return If(CopyRelation(CopyParams), 0, MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel)
            End Select

            ' Must precede ReadRelationInfo, because m_AsWizard decides there whether a new
            ' detached row is made or the stored one is looked up.
            m_AsWizard = RunWizard
            ReadRelationInfo()
            ' Events are ignored while the host form is initialized and its header filled. In both
            ' branches they are turned back on just before the first page is displayed.
            pSkipEvents = True
            If m_AsWizard Then
                ToolTip = frmWizard.ToolTip
                frmWizard.Initialize(Me, PropParentClass)
                frmWizard.Text = If(IsRestoreRel, "New Restore", "New Relation")
                ' The first wizard page (the name) has no Back and no Finish. Finish is turned on
                ' by the options page, which is the last page that WizardPages returns.
                frmWizard.Finish = False
                frmWizard.cmdBack.Enabled = False
                frmWizard.Show()
                ' Matches the first entry of WizardPages, which StdPropClass_WizardNext and
                ' StdPropClass_WizardPrior step through from here.
                PropParentClass.LastPropGroup = PropGroupName
                pSkipEvents = False
                PropParentClass.DisplayProperties(PropGroupName, Me)
            Else
                ToolTip = fDesktop.ToolTip
                fDesktop.Initialize(Me)
                fDesktop.txtObjectName.Text = RelationRow.RelationName
                ' Me. is needed because this method's optional EffectiveRights parameter hides the
                ' property. The parameter is not used here; the property's Update bit is tested
                ' instead.
                fDesktop.txtObjectName.Enabled = (CInt(Me.EffectiveRights) And FPSecurity.Update) <> 0
                fDesktop.lblObjType.Text = If(IsRestoreRel, "Restore", "Relation")
                fDesktop.imagePropertyType.Image = fDesktop.Images24x24.Images(If(IsRestoreRel, MSPIDesktop.ImageIndexes.Restore, MSPIDesktop.ImageIndexes.Relation))
                ShowDesktopTabs(PropGroupGeneral, PropGroupGeneral, PropGroupOptions, PropGroupOptions, PropGroupPerformance, PropGroupPerformance, _
                                PropGroupPreview, PropGroupPreview, PropGroupRules, PropGroupRules, PropGroupSchedules, PropGroupSchedules, _
                                PropGroupStatistics, PropGroupStatistics, PropGroupSecurity, PropGroupSecurity)
                ' The desktop opens on the general page, and FormChanged is cleared so that
                ' showing it does not count as an edit.
                PropParentClass.LastPropGroup = PropGroupGeneral
                PropParentClass.FormChanged = False
                pSkipEvents = False
                PropParentClass.DisplayProperties(PropGroupGeneral, Me)
            End If
            Return 0
        Catch ex As Exception
            ' Errors are reported rather than thrown, and DialogCancel tells the caller that
            ' opening failed.
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
        Finally
            ' Also undoes the pSkipEvents = True of the Delete action, after DeleteRelation has
            ' returned.
            pSkipEvents = False
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function

    ''' <summary>Gives the controls of a page to their fields.</summary>
    Private Sub StdPropClass_InitPropertyGroup(ByVal PropertyGroup As String) Implements _StdPropClass.InitPropertyGroup
        ' The name lists here must equal the ones given to ApplyLayout for the same page. Any
        ' group not listed, the security page among them, goes to ResetControls.
        Select Case PropertyGroup
            Case PropGroupName
                BindPageControls(Me, PropParentClass, "lblName", "txtName", "lblDescription", "mtxtDescription", "lblNameDirections")
            Case PropGroupRestSource
                BindPageControls(Me, PropParentClass, "lblSourceDirections", "listSourcePath", "cmdAddSourcePath", "cmdEditSourcePath", "cmdRemoveSourcePath")
            Case PropGroupRoots
                BindPageControls(Me, PropParentClass, "lblRootDirections", "listPaths", "cmdAddPath", "cmdEditPath", "cmdRemovePath")
            Case PropGroupGeneral
                BindPageControls(Me, PropParentClass, "lblGenDescription", "mtxtGenDescription", "listGenPaths", "cmdGenAddPath", "cmdGenEditPath", "cmdGenRemovePath")
            Case PropGroupOptions
                BindPageControls(Me, PropParentClass, "chkMaxDeletedWarn", "nudMaxDelWarning", "lblMaxDelWarning", "chkMaxDelCancel", "nudMaxDelCancel", "lblMaxDelCancel", _
                                 "lblRetryFileCount", "nudRetryFileCount", "lblRetryFileWait", "dtpRetryFileWait")
            Case PropGroupPerformance
                BindPageControls(Me, PropParentClass, "chkUseCompression", "chkEncryption", "chkCRCValidation", "chkVerifyAllCopies", "comboPriority", "lblPriority", _
                                 "chkDeltaLan", "chkSaveMultiwayHistory")
            Case PropGroupPreview
                BindPageControls(Me, PropParentClass, "framePreviewOptions", "optsPreview")
            Case PropGroupRules
                BindPageControls(Me, PropParentClass, "lblRuleOrder", "listRules", "gcmdUp", "gcmdDown")
            Case PropGroupSchedules
                BindPageControls(Me, PropParentClass, "listSchedulesUsing")
            Case PropGroupStatistics
                BindPageControls(Me, PropParentClass, "lblLastRunHdr", "lblLastRun", "lblLastDurationHdr", "lblLastDuration", "lblLastNumFilesHdr", "lblLastNumFiles", _
                                 "lblLastNumScannedHdr", "lblLastNumScanned", "lblLastModifiedHdr", "lblLastModified", "lblLastAlterUserHdr", "lblLastAlterUser", "layoutRelStats")
            Case Else
                PropParentClass.ResetControls()
        End Select
    End Sub

    ''' <summary>
    ''' Lays out the page and fills its controls from RelationRow and the child arrays. The matching
    ''' ValidatePropGroup* function writes the values back into RelationRow. Exceptions are reported
    ''' and swallowed, so a failing page is left partly filled.
    ''' </summary>
    Private Sub StdPropClass_DisplayProperties(ByVal PropGroup As String) Implements _StdPropClass.DisplayProperties
        Try
            Select Case PropGroup
                Case PropGroupName
                    ApplyLayout(GetType(FLayoutRelationName), Me, PropParentClass, "lblName", "txtName", "lblDescription", "mtxtDescription", "lblNameDirections")
                    mtxtDescription.Multiline = True
                    txtName.Text = RelationRow.RelationName
                    mtxtDescription.Text = RelationRow.RelationDesc
                    ' Only the wizard shows the name page, so the wizard's frame caption is set
                    ' without checking m_AsWizard.
                    frmWizard.framePropContainer.Text = PropGroupName
                    PropParentClass.FocusControl = txtName
                Case PropGroupRestSource
                    ApplyLayout(GetType(FLayoutRestoreSource), Me, PropParentClass, "lblSourceDirections", "listSourcePath", "cmdAddSourcePath", "cmdEditSourcePath", "cmdRemoveSourcePath")
                    ' Shows a single root, the one whose RootNumber is RestSourcePathId. A value
                    ' of 0 or less is raised to 1, so the first root is shown instead.
                    FillRootPathList(listSourcePath, CType(cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & RelationId & " AND RootNumber=" & Math.Max(RestSourcePathId, 1)), DBTables.RootPathsRow()))
                    frmWizard.framePropContainer.Text = PropGroupRestSource
                Case PropGroupRoots
                    ApplyLayout(GetType(FLayoutRelationRoots), Me, PropParentClass, "lblRootDirections", "listPaths", "cmdAddPath", "cmdEditPath", "cmdRemovePath")
                    ' Uses the cached RootPathsRows, which RootButtonClick refreshes through
                    ' ReadChildRows after each add, edit or remove.
                    FillRootPathList(listPaths, RootPathsRows)
                    frmWizard.framePropContainer.Text = PropGroupRoots
                Case PropGroupGeneral
                    ApplyLayout(GetType(FLayoutRelationGeneral), Me, PropParentClass, "lblGenDescription", "mtxtGenDescription", "listGenPaths", "cmdGenAddPath", "cmdGenEditPath", "cmdGenRemovePath")
                    mtxtGenDescription.Multiline = True
                    mtxtGenDescription.Text = RelationRow.RelationDesc
                    FillRootPathList(listGenPaths, RootPathsRows)
                    MSPIDesktop.HelpTopicId = If(IsRestoreRel, "107", "1")
                    ' Disables the description and the path buttons for a user without the Update
                    ' right. The list itself stays usable for viewing.
                    EnableForRights(mtxtGenDescription, cmdGenAddPath, cmdGenEditPath, cmdGenRemovePath)
                Case PropGroupOptions
                    ApplyLayout(GetType(FLayoutRelationOptions), Me, PropParentClass, "chkMaxDeletedWarn", "nudMaxDelWarning", "lblMaxDelWarning", "chkMaxDelCancel", _
                                "nudMaxDelCancel", "lblMaxDelCancel", "lblRetryFileCount", "nudRetryFileCount", "lblRetryFileWait", "dtpRetryFileWait")
                    ' A limit above 0 checks the box. 0 or a negative value unchecks it and shows
                    ' 0, for example MaxDeletesWarning −1 gives an unchecked box with 0.
                    chkMaxDeletedWarn.Checked = RelationRow.MaxDeletesWarning > 0
                    nudMaxDelWarning.Value = Math.Max(RelationRow.MaxDeletesWarning, 0)
                    chkMaxDelCancel.Checked = RelationRow.MaxDeletesCancel > 0
                    nudMaxDelCancel.Value = Math.Max(RelationRow.MaxDeletesCancel, 0)
                    nudRetryFileCount.Value = RelationRow.RetryFileCount
                    dtpRetryFileWait.MaskInput = "{LOC}hh:mm:ss"
                    dtpRetryFileWait.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
                    ' The date part is only a carrier. A wait of 90 seconds shows as 00:01:30 and
                    ' ValidatePropGroupOptions reads it back from TimeOfDay as 90.
                    dtpRetryFileWait.Value = Date.Today.AddSeconds(RelationRow.RetryFileWait)
                    MSPIDesktop.HelpTopicId = If(IsRestoreRel, "109", "3")
                    If m_AsWizard Then
                        frmWizard.framePropContainer.Text = PropGroupOptions
                        ' Options is the last wizard page for both kinds of relation, so reaching
                        ' it enables Finish.
                        frmWizard.Finish = True
                    End If
                    EnableForRights(chkMaxDeletedWarn, nudMaxDelWarning, chkMaxDelCancel, nudMaxDelCancel, nudRetryFileCount, dtpRetryFileWait)
                Case PropGroupPerformance
                    DisplayPropGroupPerformance()
                Case PropGroupPreview
                    DisplayPropGroupPreview()
                Case PropGroupRules
                    DisplayPropGroupRules()
                Case PropGroupSchedules
                    DisplayPropGroupSchedules()
                Case PropGroupStatistics
                    ApplyLayout(GetType(FLayoutRelationStatistics), Me, PropParentClass, "lblLastRunHdr", "lblLastRun", "lblLastDurationHdr", "lblLastDuration", _
                                "lblLastNumFilesHdr", "lblLastNumFiles", "lblLastNumScannedHdr", "lblLastNumScanned", "lblLastModifiedHdr", "lblLastModified", _
                                "lblLastAlterUserHdr", "lblLastAlterUser", "layoutRelStats")
                    ' The layout's table: a heading and its value on each row.
                    Dim Cells() As Label = {lblLastRunHdr, lblLastRun, lblLastDurationHdr, lblLastDuration, lblLastNumFilesHdr, lblLastNumFiles, _
                                            lblLastNumScannedHdr, lblLastNumScanned, lblLastModifiedHdr, lblLastModified, lblLastAlterUserHdr, lblLastAlterUser}
                    ' Cell i goes to column i Mod 2, row i \ 2. For example, i = 5
                    ' (lblLastNumFiles) lands in column 1, row 2, beside its heading at i = 4.
                    layoutRelStats.ColumnCount = 2
                    For i As Integer = 0 To Cells.Length - 1
                        layoutRelStats.Controls.Add(Cells(i), i Mod 2, i \ 2)
                    Next
                    With RelationRow
                        ' Typed-row accessors throw on DBNull, so each column is tested with
                        ' IsNull first and shown as blank. Stored times are UTC and are shown in
                        ' local time, in the short "g" date-and-time form.
                        lblLastRun.Text = If(.IsNull("LastExecuted"), "", .LastExecuted.ToLocalTime.ToString("g"))
                        ' LastDuration holds seconds. For example, 3725 shows as 01:02:05.
                        lblLastDuration.Text = If(.IsNull("LastDuration"), "", TimeSpan.FromSeconds(.LastDuration).ToString)
                        lblLastNumFiles.Text = If(.IsNull("LastNumFiles"), "", .LastNumFiles.ToString)
                        lblLastNumScanned.Text = If(.IsNull("LastNumScanned"), "", .LastNumScanned.ToString)
                        lblLastModified.Text = If(.IsNull("LastAlterDate"), "", .LastAlterDate.ToLocalTime.ToString("g"))
                        lblLastAlterUser.Text = If(.IsNull("LastAlterUser"), "", .LastAlterUser)
                    End With
                Case PropGroupSecurity
                    ' PropParentClass displays the security page itself; no security data is read
                    ' from this class's rows.
                    PropParentClass.SecurityDisplay()
            End Select
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>Controls stay disabled for a user without the right to change settings (a wizard's new relation is the user's own).</summary>
    Private Sub EnableForRights(ByVal ParamArray Controls() As Control)
        ' Only ever disables controls. With the Update right, or in a wizard, the controls keep
        ' whatever state the layout gave them.
        If m_AsWizard OrElse (CInt(EffectiveRights) And FPSecurity.Update) <> 0 Then Exit Sub
        For Each Ctl As Control In Controls
            Ctl.Enabled = False
        Next
    End Sub

    ''' <summary>True (and Changed True) when root paths of the relation were added, changed or removed since the last save.</summary>
    Private Function RootPathListChanged(ByRef Changed As Boolean) As Boolean
        ' Passing a DataViewRowState makes Select include Deleted rows, which a plain Select
        ' skips. Any root added, changed or removed since the tables were last accepted makes the
        ' result True.
        Changed = False
        For Each Row As DBTables.RootPathsRow In cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & RelationId, "", DataViewRowState.Added Or DataViewRowState.ModifiedCurrent Or DataViewRowState.Deleted)
            Changed = True
        Next
        Return Changed
    End Function

    ''' <summary>
    ''' Copies the options page into RelationRow. A column is assigned only when its value differs,
    ''' so untouched settings leave the row's state as it was. StdPropClass_SaveChanges reads that
    ''' state to choose its notification flags.
    ''' </summary>
    Private Function ValidatePropGroupOptions(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        With RelationRow
            ' An unchecked box stores 0 whatever the editor holds. For example, a warning limit of
            ' 50 with the box cleared saves 0, which the page then shows as unchecked.
            Dim Warn As Integer = If(chkMaxDeletedWarn.Checked, CInt(nudMaxDelWarning.Value), 0)
            Dim Cancel As Integer = If(chkMaxDelCancel.Checked, CInt(nudMaxDelCancel.Value), 0)
            If .MaxDeletesWarning <> Warn Then .MaxDeletesWarning = Warn
            If .MaxDeletesCancel <> Cancel Then .MaxDeletesCancel = Cancel
            If .RetryFileCount <> CShort(nudRetryFileCount.Value) Then .RetryFileCount = CShort(nudRetryFileCount.Value)
            ' Only the time of day counts, in seconds; the date part of the editor's value is
            ' dropped.
            Dim Wait As Double = CDate(dtpRetryFileWait.Value).TimeOfDay.TotalSeconds
            If .RetryFileWait <> Wait Then .RetryFileWait = Wait
        End With
        Return True
    End Function

    Private Function ValidatePropGroupPerformance(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        With RelationRow
            ' Clears the four bits owned by this page and keeps every other bit, such as the
            ' restore bit 256 and the preview bits 1 and 2. Example: Flags 256 Or 8 Or 512 with
            ' only CRC checked becomes 256 Or 8.
            Dim Flags As Integer = .Flags And Not (8 Or 512 Or 1024 Or 8192)
            If chkCRCValidation.Checked Then Flags = Flags Or 8
            If chkDeltaLan.Checked Then Flags = Flags Or 512
            If chkVerifyAllCopies.Checked Then Flags = Flags Or 1024
            If chkSaveMultiwayHistory.Checked Then Flags = Flags Or 8192
            If .Flags <> Flags Then .Flags = Flags
            ' Compression and encryption are stored as 1 or 0, taken from the check boxes.
            If .Compression <> If(chkUseCompression.Checked, 1, 0) Then .Compression = If(chkUseCompression.Checked, 1, 0)
            If .Encryption <> If(chkEncryption.Checked, 1, 0) Then .Encryption = If(chkEncryption.Checked, 1, 0)
            ' With no item selected, the stored priority is left as it is.
            If comboPriority.SelectedItem IsNot Nothing AndAlso .PriorityId <> CInt(comboPriority.SelectedItem.DataValue) Then .PriorityId = CInt(comboPriority.SelectedItem.DataValue)
        End With
        Return True
    End Function

    ''' <summary>The preview option: 1 preview before running, 2 preview only, else none.</summary>
    Private Function ValidatePropGroupPreview(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        With RelationRow
            ' Clears the two low bits. Then CheckedIndex 0 sets bit 1 and CheckedIndex 1 sets bit
            ' 2; any other index, including −1 for no choice, leaves both clear.
            Dim Flags As Integer = .Flags And Not 3
            If optsPreview.CheckedIndex = 0 Then Flags = Flags Or 1
            If optsPreview.CheckedIndex = 1 Then Flags = Flags Or 2
            If .Flags <> Flags Then .Flags = Flags
        End With
        Return True
    End Function

    ''' <summary>The order of the rules is kept as the list shows it: rule numbers 1, 2, ...</summary>
    Private Function ValidatePropGroupRules(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns True without checking, because the schedules page only lists the schedules found
    ''' through ReadChildRows.
    ''' </summary>
    Private Function ValidatePropGroupSchedules(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Return True
    End Function

    Private Function ValidatePropGroupSecurity(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>The up and down buttons follow the selected rule's place in the list.</summary>
    Private Sub EnableRuleArrows()
        ' Index is −1 when nothing is selected, which disables both arrows. With three rules and
        ' the last one selected (index 2), Up is on and Down is off.
        Dim Index As Integer = If(listRules.SelectedItems.Count > 0, listRules.SelectedItems(0).Index, -1)
        gcmdUp.Enabled = Index > 0
        gcmdDown.Enabled = Index >= 0 AndAlso Index < listRules.Items.Count - 1
        ' Each button's image follows its enabled state, so a disabled arrow shows the greyed
        ' image.
        gcmdUp.Appearance.Image = If(gcmdUp.Enabled, MSPIDesktop.ImageIndexes.ArrowUp, MSPIDesktop.ImageIndexes.ArrowUpDisabled)
        gcmdDown.Appearance.Image = If(gcmdDown.Enabled, MSPIDesktop.ImageIndexes.ArrowDown, MSPIDesktop.ImageIndexes.ArrowDownDisabled)
    End Sub

    ''' <summary>Swaps the selected rule with its neighbour (Offset -1 up, 1 down), with its rule paths.</summary>
    Private Sub MoveRule(ByVal Offset As Integer)
        ' Nothing happens when no rule is selected or when the move would leave the list, such as
        ' Up on the first rule.
        If listRules.SelectedItems.Count = 0 Then Exit Sub
        Dim Index As Integer = listRules.SelectedItems(0).Index
        Dim Other As Integer = Index + Offset
        If Other < 0 OrElse Other >= listRules.Items.Count Then Exit Sub
        ' Each list item's Tag holds its rule number, read here as a Short.
        Dim RuleA As Short = CShort(listRules.Items(Index).Tag)
        Dim RuleB As Short = CShort(listRules.Items(Other).Tag)
        With cSyncDBAccess.Tables
            ' The two rules trade their settings and paths' actions, keeping their numbers: saved
            ' row by row, renumbered rules would meet each other's key in the database.
            SwapValues(.RelationRules.Select("RelationId=" & RelationId & " AND RuleNumber=" & RuleA)(0), _
                       .RelationRules.Select("RelationId=" & RelationId & " AND RuleNumber=" & RuleB)(0), "RelationId", "RuleNumber")
            ' Paths are paired by RootNumber. A path of rule A without exactly one counterpart
            ' under rule B keeps its values.
            For Each PathA As DataRow In .RelationRulePaths.Select("RelationId=" & RelationId & " AND RuleNumber=" & RuleA)
                Dim PathB() As DataRow = .RelationRulePaths.Select("RelationId=" & RelationId & " AND RuleNumber=" & RuleB & " AND RootNumber=" & CInt(PathA("RootNumber")))
                If PathB.Length = 1 Then SwapValues(PathA, PathB(0), "RelationId", "RuleNumber", "RootNumber")
            Next
        End With
        ' Makes StdPropClass_SaveChanges send spFlagsChanged even though no Flags column changed.
        m_RulesRowsChanged = True
        ' Re-read in rule-number order so that the redisplay lists the swapped contents in their
        ' new places.
        RulesRows = CType(cSyncDBAccess.Tables.RelationRules.Select("RelationId=" & RelationId, "RuleNumber"), DBTables.RelationRulesRow())
        DisplayPropGroupRules()
        For Each Item As ListViewItem In listRules.Items
            Item.Selected = (CShort(Item.Tag) = RuleB) ' the moved rule has its neighbour's number now
        Next
        EnableRuleArrows()
        ' The change comes from no single control, so no handle is passed.
        MonitorFormChange(IntPtr.Zero)
    End Sub

    ''' <summary>A and B trade the values of every column but the key columns.</summary>
    Private Shared Sub SwapValues(ByVal A As DataRow, ByVal B As DataRow, ByVal ParamArray Keys() As String)
        ' A and B must belong to the same table, because B is indexed by A's DataColumn objects.
        ' Key names are compared exactly as written, so they must match the column names' case.
        For Each Column As DataColumn In A.Table.Columns
            If Array.IndexOf(Keys, Column.ColumnName) >= 0 Then Continue For
            Dim Value As Object = A(Column)
            A(Column) = B(Column)
            B(Column) = Value
        Next
    End Sub

    Private Sub StdPropClass_ControlClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlClick
        ' Every click is ignored while the pages are being set up.
        If pSkipEvents Then Exit Sub
        Try
            Dim List As ListView = Nothing
            ' Dispatches on the page shown. The rules page returns before MonitorFormChange,
            ' because MoveRule reports its own change and a plain list click changes nothing.
            Select Case PropParentClass.LastPropGroup
                Case PropGroupRules
                    ' The Nothing checks guard the arrow buttons before their handles are read.
                    If gcmdUp IsNot Nothing AndAlso hWnd = gcmdUp.Handle Then
                        MoveRule(-1)
                    ElseIf gcmdDown IsNot Nothing AndAlso hWnd = gcmdDown.Handle Then
                        MoveRule(1)
                    ElseIf hWnd = listRules.Handle Then
                        EnableRuleArrows()
                    End If
                    Exit Sub
                Case PropGroupRoots
                    List = listPaths
                    RootButtonClick(hWnd, List, cmdAddPath, cmdEditPath, cmdRemovePath)
                Case PropGroupGeneral
                    List = listGenPaths
                    RootButtonClick(hWnd, List, cmdGenAddPath, cmdGenEditPath, cmdGenRemovePath)
                Case PropGroupRestSource
                    List = listSourcePath
                    RootButtonClick(hWnd, List, cmdAddSourcePath, cmdEditSourcePath, cmdRemoveSourcePath)
            End Select
            ' Any click on a roots, general or restore-source page is reported, including clicks
            ' that RootButtonClick ignores.
            MonitorFormChange(hWnd)
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>Add, edit and remove of the relation's root paths from a page's path list.</summary>
    Private Sub RootButtonClick(ByVal hWnd As IntPtr, ByVal List As ListView, ByVal cmdAdd As Control, ByVal cmdEdit As Control, ByVal cmdRemove As Control)
        ' The browse dialog belongs to whichever form is showing the pages: the wizard or the
        ' desktop.
        Dim Owner As Form = If(m_AsWizard, CType(frmWizard, Form), fDesktop)
        If hWnd = cmdAdd.Handle Then
            ' BrowseRootPath returning Nothing means the add was cancelled, and the list is not
            ' refreshed.
            If BrowseRootPath(RelationId, Nothing, Owner) Is Nothing Then Exit Sub
        ElseIf hWnd = cmdEdit.Handle AndAlso List.SelectedItems.Count > 0 Then
            ' The edit's result is not checked; the list is re-read either way.
            BrowseRootPath(RelationId, CType(List.SelectedItems(0).Tag, DBTables.RootPathsRow), Owner)
        ElseIf hWnd = cmdRemove.Handle AndAlso List.SelectedItems.Count > 0 Then
            Dim Row As DBTables.RootPathsRow = CType(List.SelectedItems(0).Tag, DBTables.RootPathsRow)
            ' Rule paths that refer to the root are deleted first, so no rule path is left
            ' pointing at a removed root. Delete on rows added since the last save removes them
            ' outright.
            For Each RulePath As DataRow In cSyncDBAccess.Tables.RelationRulePaths.Select("RelationId=" & RelationId & " AND RootNumber=" & Row.RootNumber)
                RulePath.Delete()
            Next
            Row.Delete()
        Else
            ' Clicks on the list itself, or Edit and Remove with nothing selected, change nothing
            ' and skip the refresh.
            Exit Sub
        End If
        ' Re-reading drops the deleted rows from RootPathsRows, picks up new ones and recomputes
        ' m_HasArchivePaths before the list is filled again.
        ReadChildRows()
        FillRootPathList(List, RootPathsRows)
    End Sub

    Private Sub StdPropClass_ControlChange(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlChange
        If pSkipEvents Then Exit Sub
        ' Any value change on a page only marks the form as changed. The new values reach the row
        ' when the page is validated.
        MonitorFormChange(hWnd)
    End Sub

    Private Sub StdPropClass_ControlDoubleClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlDoubleClick
        If pSkipEvents Then Exit Sub
        ' A double-click on the roots or general page acts like the page's Edit button, so it
        ' follows the same path through RootButtonClick and MonitorFormChange.
        Select Case PropParentClass.LastPropGroup
            Case PropGroupRoots : StdPropClass_ControlClick(cmdEditPath.Handle)
            Case PropGroupGeneral : StdPropClass_ControlClick(cmdGenEditPath.Handle)
        End Select
    End Sub

    Private Sub StdPropClass_ControlItemChecked(ByVal hWnd As IntPtr, ByVal eventArgs As ItemCheckedEventArgs) Implements _StdPropClass.ControlItemChecked
        ' Checking or unchecking an item counts as a form change.
        If Not pSkipEvents Then MonitorFormChange(hWnd)
    End Sub

    Private Sub StdPropClass_ControlItemClick(ByVal hWnd As IntPtr, ByVal Item As ListViewItem) Implements _StdPropClass.ControlItemClick
        ' Selecting a rule with the mouse updates the arrow buttons.
        If Not pSkipEvents AndAlso PropParentClass.LastPropGroup = PropGroupRules Then EnableRuleArrows()
    End Sub

    ''' <summary>
    ''' Required by _StdPropClass; these pages do no key handling.
    ''' </summary>
    Private Sub StdPropClass_ControlKeyPress(ByVal hWnd As IntPtr, ByRef KeyAscii As Char) Implements _StdPropClass.ControlKeyPress
    End Sub

    Private Sub StdPropClass_ColumnClick(ByVal hWnd As IntPtr, ByVal ColumnHeader As ColumnHeader) Implements _StdPropClass.ColumnClick
    End Sub

    ''' <summary>
    ''' Checks the page shown, writes the relation's tables in one transaction and tells the desktop
    ''' (a new relation, a changed name or flags refresh the tree).
    ''' </summary>
    Private Function StdPropClass_SaveChanges() As Boolean Implements _StdPropClass.SaveChanges
        Dim RoutineIdx As Integer
        Try
            RoutineIdx = cSPI.SPI_RoutinePush("SyncRelation.SaveChanges", -2)
            ' The page shown must validate first; a False here leaves the tables untouched.
            If Not StdPropClass_ValidProperties(IntPtr.Zero, False) Then Return False
            Dim Flags As SyncPropFlags = SyncPropFlags.None
            ' Only a wizard's new row is Detached. Adding it to RelationRoots now makes
            ' SaveDBTables insert it, and spNewFile tells the desktop to add a node.
            If RelationRow.RowState = DataRowState.Detached Then
                cSyncDBAccess.Tables.RelationRoots.AddRelationRootsRow(RelationRow)
                Flags = SyncPropFlags.spNewFile
            ElseIf RelationRow.RowState = DataRowState.Modified Then
                ' Compares with the Original version, which holds the values as last loaded or
                ' saved. For example, renaming sets spNameChanged and changing the preview option
                ' sets spFlagsChanged.
                If CStr(RelationRow("RelationName", DataRowVersion.Original)) <> RelationRow.RelationName Then Flags = Flags Or SyncPropFlags.spNameChanged
                If CInt(RelationRow("Flags", DataRowVersion.Original)) <> RelationRow.Flags Then Flags = Flags Or SyncPropFlags.spFlagsChanged
            End If
            If m_RulesRowsChanged Then Flags = Flags Or SyncPropFlags.spFlagsChanged
            ' Stamped after the flag checks, so the stamp itself does not affect which flags are
            ' sent.
            RelationRow.LastAlterDate = Date.UtcNow
            RelationRow.LastAlterUser = cSPI.SPI_GetLogonId
            fDesktop.SaveDBTables()
            ' Cleared only after SaveDBTables succeeds. If the save throws, the rule change is
            ' still pending and its flag is sent with the next save.
            m_RulesRowsChanged = False
            ' The wizard has no desktop changed-mark to clear.
            If Not m_AsWizard Then PropParentClass.FormChanged = False
            ' The last argument tells the desktop which branch of the tree holds the relation:
            ' Restores or Relations.
            NotifyPropertyChange(PropType, Flags, RelationRow.RelationName, FolderId, ScheduleId, RelationId, 0, If(IsRestoreRel, PropertyPageTypes.Restores, PropertyPageTypes.Relations))
            Return True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            ' A failed save is reported, and PerformAction turns the False into DialogCancel.
            Return False
        Finally
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function

    ''' <summary>After asking, removes the relation with its roots, rules, job steps and rights.</summary>
    Private Function DeleteRelation() As Boolean
        Dim Row As DBTables.RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(RelationId)
        If Row Is Nothing Then Return False
        ' BusyScheduleId is non-zero while a schedule is running the relation. The IsNull check
        ' comes first because the typed accessor throws on DBNull.
        If Not Row.IsNull("BusyScheduleId") AndAlso Row.BusyScheduleId <> 0 Then
            cSPI.SPIMsgBox("The relation is running and cannot be deleted now. ", MsgBoxStyle.OkOnly)
            Return False
        End If
        ' The question is asked only when the confirm-delete option is on.
        If cSyncCommon.optConfirmDelete Then
            If cSPI.SPIMsgBox("Delete the relation """ & Row.RelationName & """? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Return False
        End If
        ' Read before DeleteRelationRows, because a deleted row's current values can no longer be
        ' read.
        Dim Name As String = Row.RelationName
        Dim FolderId As Integer = Row.DesktopFolderId
        Dim WasRestore As Boolean = (Row.Flags And 256) <> 0
        DeleteRelationRows(RelationId)
        fDesktop.SaveDBTables()
        ' ScheduleId 0 is passed because the relation is no longer tied to the schedule being
        ' edited.
        NotifyPropertyChange(PropType, SyncPropFlags.spDeletedFile, Name, FolderId, 0, RelationId, 0, If(WasRestore, PropertyPageTypes.Restores, PropertyPageTypes.Relations))
        Return True
    End Function

    ''' <summary>Copies the relation named in CopyParams into this node's folder under a new name.</summary>
    Private Function CopyRelation(ByVal CopyParams As String) As Boolean
        Dim Source As TreeViewTag = CopySourceTag(CopyParams)
        ' Fails when CopyParams names no source or a source with no relation id.
        If Source Is Nothing OrElse Source.RelationId = 0 Then Return False
        Dim FolderId As Integer = Me.FolderId
        ' A node with no folder copies into the source relation's own folder.
        If FolderId = 0 Then FolderId = Source.DesktopFolderId
        Dim NewRow As DBTables.RelationRootsRow = CopyRelationRows(Source.RelationId, FolderId)
        If NewRow Is Nothing Then Return False
        fDesktop.SaveDBTables()
        ' Restore or plain relation is taken from the copy's own bit 256.
        NotifyPropertyChange(Source.PropPageType, SyncPropFlags.spNewFile, NewRow.RelationName, FolderId, 0, NewRow.RelationId, 0, _
                             If((NewRow.Flags And 256) <> 0, PropertyPageTypes.Restores, PropertyPageTypes.Relations))
        Return True
    End Function

    Private Sub StdPropClass_FormClosed() Implements _StdPropClass.FormClosed
        ' Closing the desktop form drops its changed-mark. Closing the wizard leaves the parent
        ' untouched.
        If Not m_AsWizard AndAlso PropParentClass IsNot Nothing Then PropParentClass.FormChanged = False
    End Sub

    ''' <summary>Wizard pages: name, the source (restores), the roots, the options; Finish saves.</summary>
    Private Function WizardPages() As String()
        ' A restore adds a source page after the name page. Both lists end with Options, where
        ' Finish becomes available.
        If IsRestoreRel Then Return New String() {PropGroupName, PropGroupRestSource, PropGroupRoots, PropGroupOptions}
        Return New String() {PropGroupName, PropGroupRoots, PropGroupOptions}
    End Function

    Private Sub StdPropClass_WizardNext() Implements _StdPropClass.WizardNext
        ' Moving forward requires the page shown to validate. Moving back
        ' (StdPropClass_WizardPrior) skips validation.
        If StdPropClass_ValidProperties(IntPtr.Zero, False) Then ShowNextWizardPage(WizardPages(), Me, PropParentClass)
    End Sub

    Private Sub StdPropClass_WizardPrior() Implements _StdPropClass.WizardPrior
        ShowPriorWizardPage(WizardPages(), Me, PropParentClass)
    End Sub

    ''' <summary>Shows the current page again from the rows (after another program changed them).</summary>
    Private Sub StdPropClass_Refresh() Implements _StdPropClass.Refresh
        ' A wizard's row is not in the table yet, so there is nothing to re-read. If the relation
        ' has vanished, the page keeps showing the old values.
        If m_AsWizard OrElse PropParentClass Is Nothing Then Exit Sub
        RelationRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(RelationId)
        If RelationRow Is Nothing Then Exit Sub
        ReadChildRows()
        ' Redraws the same page with the fresh rows.
        PropParentClass.DisplayProperties(PropParentClass.LastPropGroup, Me)
    End Sub

    Private Sub StdPropClass_TreeViewAfterExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewAfterExpand
    End Sub

    Private Function StdPropClass_ExecCommand(ByVal CommandId As Integer, Optional ByVal Param1 As Object = Nothing, Optional ByVal Param2 As Object = Nothing, _
                                              Optional ByVal Param3 As Object = Nothing, Optional ByVal Param4 As Object = Nothing, Optional ByVal Param5 As Object = Nothing) As Object Implements _StdPropClass.ExecCommand
        ' Returns Nothing for every command.
        Return Nothing
    End Function

    Private Sub StdPropClass_Dispose(ByVal FromFinalize As Boolean) Implements _StdPropClass.Dispose
        ' Drops this object's references to the rows; the rows stay in cSyncDBAccess.Tables.
        RelationRow = Nothing
        RootPathsRows = Nothing
        RulesRows = Nothing
        SchedulesRows = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The IDisposable entry runs the same release, marked as not coming from a finalizer.
        StdPropClass_Dispose(False)
    End Sub
End Class
