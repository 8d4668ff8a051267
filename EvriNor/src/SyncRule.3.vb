' Builds three property pages of a sync rule on controls of this partial class: a subfolder
' browser, the general page for sync method and compare options, and the file mask page. Each
' DisplayPropGroup method works in the same order. It applies localized layout from a layout
' type's resources inside BeginInit/EndInit, activates tooltips, and makes its controls visible.
' It then picks help topic ids, copies values from RuleRow into the controls, and, when m_AsWizard
' is set, sets the wizard caption, Finish flag and focus. They share RuleRow, RulePathsRows,
' RootPathRows, ArchivePathExists, IsRestoreRel and EffectiveRights, and report any exception
' through AssertDebugNotify instead of rethrowing.
#Region "Imports"
Imports SyncDBLib.DBTables
Imports SyncDBLib.SyncDB
Imports SyncDBLib.SyncDB.IgnDelRulesDatum
Imports SyncCommonLib.SyncCommon
Imports SyncCommonLib.SyncCommon.ArchFlags
Imports SyncCommonLib.SyncCommon.AgentsFlags
Imports SyncCommonLib.SyncCommon.RelationsFlags
Imports SyncCommonLib.SyncCommon.SyncObjectsFlags
Imports SyncCommonLib.SyncCommon.RulesFlags
Imports SyncCommonLib.SyncCommon.RuleMethods
Imports SyncCommonLib.SyncCommon.SchedulesFlags

Imports SPICommonLib.SPICommon
Imports SPICommonLib.SPICommon.ReportsFlags
Imports QuaroTo.SPIServerSet
Imports SPIAgentSetLib.SPIAgentSet
Imports ObteLix.SPIForms
Imports SyncOptionsLib.SyncOptions
Imports SPILicenseLib.SPILicense
Imports SPIDBLib.SPIDB

Imports SyncLicenseLib.SyncLicense
Imports SyncUtilLib.SyncUtil

Imports SyncObjSecurityLib.SyncObjSecurity
Imports SyncObjSecurityLib.SyncObjSecurity.SyncActions
Imports SyncObjSecurityLib.SyncObjSecurity.SyncAreas

Imports SyncAsyncMsgsLib.SyncAsyncMsgs

Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports Infragistics.Win.Misc

#End Region
Partial Friend Class SyncRule
    Implements _StdPropClass, IDisposable

#Region "Properties"

    ''' <summary>
    ''' Controls of the subfolder page, filled by DisplayPropGroupSubDir; the tree shows folders
    ''' under the rule's root paths and the text box holds the saved SubDir.
    ''' </summary>
    Private lblRuleSubDir As System.Windows.Forms.Label
    Private txtSubDir As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private treeSubDir As Infragistics.Win.UltraWinTree.UltraTree
    Private chkDoSubs As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    ''' <summary>
    ''' Controls of the general page, filled by DisplayPropGroupGeneral; lblGenMethodDesc and
    ''' lblCompareOptions are also handed to MethodDescription together with chkGenCopyLatest and
    ''' comboCompareMethod.
    ''' </summary>
    Private lblGenRuleMethod As System.Windows.Forms.Label
    Private comboGenRuleMethod As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private lblGenMethodDesc As System.Windows.Forms.Label
    Private lblCompareOptions As System.Windows.Forms.Label
    Private comboCompareMethod As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private chkGenCopyLatest As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private lblGenRuleSubDir As System.Windows.Forms.Label
    Private mtxtGenRuleSubDir As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private cmdGenRuleSubDir As Infragistics.Win.Misc.UltraButton
    Private chkGenDoSubs As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    ''' <summary>
    ''' Labels of the file mask page, shown beside mtxtFileMasks by DisplayPropGroupFileMasks.
    ''' </summary>
    Private lblFileMasks As System.Windows.Forms.Label
    Private lblFileMaskDirections As System.Windows.Forms.Label
#End Region

#Region "Private/Public Methods"

    ''' <summary>
    ''' Lays out the subfolder page, builds the list of root paths to browse from the rule's path
    ''' rows, fills treeSubDir with them and marks the folders named by RuleRow.SubDir and DoSubs.
    ''' </summary>
    Private Sub DisplayPropGroupSubDir()
        ' s and daAgent are used from index 1 upward; index 0 is never filled, so both arrays are
        ' sized one larger than the number of entries.
        Dim daAgent() As Integer, s() As String, SubDirFolderCnt, F, Pn, X As Integer
        Dim Cur As System.Windows.Forms.Cursor
        Dim Over As Override
        Try
            ' Layout text, sizes and positions come from the resources of FLayoutRuleSubDir, so
            ' the same controls can be reused with another page's layout.
            Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(FLayoutRuleSubDir))
            Dim ColumnSet As UltraTreeColumnSet = New UltraTreeColumnSet
            Over = New Override

            ' Property changes between BeginInit and EndInit are applied to the tree and text box
            ' as one batch.
            CType(Me.treeSubDir, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSubDir, System.ComponentModel.ISupportInitialize).BeginInit()
            'lblRuleSubDir
            Me.lblRuleSubDir.AccessibleDescription = Nothing
            Me.lblRuleSubDir.AccessibleName = Nothing
            resources.ApplyResources(Me.lblRuleSubDir, "lblRuleSubDir")
            Me.lblRuleSubDir.BackColor = Color.Transparent
            Me.lblRuleSubDir.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRuleSubDir.Font = Nothing
            Me.lblRuleSubDir.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRuleSubDir.Name = "lblRuleSubDir"
            Me.ToolTip.SetToolTip(Me.lblRuleSubDir, resources.GetString("lblRuleSubDir.ToolTip"))
            'chkDoSubs
            Me.chkDoSubs.AccessibleDescription = Nothing
            Me.chkDoSubs.AccessibleName = Nothing
            resources.ApplyResources(Me.chkDoSubs, "chkDoSubs")
            Me.chkDoSubs.BackColor = Color.Transparent
            Me.chkDoSubs.BackgroundImage = Nothing
            Me.chkDoSubs.Font = Nothing
            Me.chkDoSubs.Name = "chkDoSubs"
            Me.ToolTip.SetToolTip(Me.chkDoSubs, resources.GetString("chkDoSubs.ToolTip"))
            Me.chkDoSubs.UseMnemonics = True
            'treeSubDir
            Me.treeSubDir.AccessibleDescription = Nothing
            resources.ApplyResources(Me.treeSubDir, "treeSubDir")
            ' A new, empty column set replaces any root column set the tree already had.
            Me.treeSubDir.ColumnSettings.RootColumnSet = ColumnSet
            Me.treeSubDir.Font = Nothing
            Me.treeSubDir.HideSelection = False
            Me.treeSubDir.Name = "treeSubDir"
            ' The override makes tree nodes hot-track under the mouse and sorts them ascending by
            ' text.
            Over.HotTracking = Infragistics.Win.DefaultableBoolean.[True]
            Over.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Standard
            Over.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
            Me.treeSubDir.Override = Over
            Me.ToolTip.SetToolTip(Me.treeSubDir, resources.GetString("treeSubDir.ToolTip"))
            'txtSubDir
            Me.txtSubDir.AccessibleDescription = Nothing
            resources.ApplyResources(Me.txtSubDir, "txtSubDir")
            Me.txtSubDir.BackgroundImage = Nothing
            Me.txtSubDir.Font = Nothing
            Me.txtSubDir.Name = "txtSubDir"
            Me.ToolTip.SetToolTip(Me.txtSubDir, resources.GetString("txtSubDir.ToolTip"))
            CType(Me.treeSubDir, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSubDir, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(resources)

            lblRuleSubDir.Visible = True
            Me.chkDoSubs.Visible = True
            treeSubDir.Visible = True
            txtSubDir.Visible = True

            ' The restore check runs last so it wins: with ArchivePathExists and IsRestoreRel both
            ' True the wizard topic ends as "107", not "100".
            If ArchivePathExists Then
                MSPIDesktop.HelpWizTopicId = "100"
            Else
                MSPIDesktop.HelpWizTopicId = "23"
            End If
            If IsRestoreRel Then
                MSPIDesktop.HelpWizTopicId = "107"
            End If

            With RuleRow
                txtSubDir.Text = .SubDir
                chkDoSubs.Checked = .DoSubs

                'get an array of visible rootpaths
                SubDirFolderCnt = 0
                ' Counts rule path rows whose Action is not 3; only those rows contribute root
                ' paths to browse.
                For Pn = 0 To UBound(RulePathsRows)
                    If RulePathsRows(Pn).Action <> 3 Then
                        SubDirFolderCnt += 1
                    End If
                Next
                'if first sync, then return root path as array else return roots as array
                If SubDirFolderCnt = 0 Then
                    ReDim s(1)
                    s(1) = "\" 'root path literal
                Else
                    ' Example: three rule path rows, one with Action 3, gives a count of 2, so s
                    ' and daAgent run from 0 to 2 and the matches fill indexes 1 and 2.
                    ReDim s(SubDirFolderCnt)
                    ReDim daAgent(SubDirFolderCnt)

                    ' F advances only when a root path row has the same RootNumber as the rule
                    ' path, so each match takes the next slot and an unmatched rule path leaves a
                    ' trailing slot empty.
                    F = 0
                    For Pn = 0 To UBound(RulePathsRows)
                        If RulePathsRows(Pn).Action <> 3 Then
                            For X = 0 To UBound(RootPathRows)
                                If RootPathRows(X).RootNumber = RulePathsRows(Pn).RootNumber Then
                                    F += 1
                                    s(F) = RootPathRows(X).RootPath
                                    daAgent(F) = RootPathRows(X).AgentId
                                End If
                            Next
                        End If
                    Next
                End If

                'create the browser and display folders
                Cur = System.Windows.Forms.Cursor.Current
                ' The wizard is disabled and a wait cursor shown while folders are read, and both
                ' are restored afterwards, also when browsing throws.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' The wizard window is disabled while folders are read so the user cannot move to
                ' another page mid-browse.
                MSPIDesktop.frmWizard.Enabled = False
                Try
                    ' Browse_Create receives the paths and matching agent ids by index;
                    ' CheckSubfoldersFromText is called second, on the tree just filled, with the
                    ' saved SubDir and the checkbox state.
                    clsBrowse.Browse_Create(s, daAgent, treeSubDir)
                    clsBrowse.CheckSubfoldersFromText(treeSubDir, .SubDir, chkDoSubs.Checked)
                Finally
                    System.Windows.Forms.Cursor.Current = Cur
                    MSPIDesktop.frmWizard.Enabled = True
                End Try
            End With

            ' As a wizard step the page sets its caption from message 3050, keeps Finish off so
            ' further pages follow, and puts focus in the subfolder text box.
            If m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPI_Msg(3050)
                    .Finish = False
                End With
                PropParentClass.FocusControl = txtSubDir
            End If
        Catch ex As Exception
            ' An exception anywhere above is reported as critical and the page stays as far as it
            ' got.
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Lays out the general page, fills the compare and method lists according to root count,
    ''' archive path, restore relation and product, then selects the rule's saved method and compare
    ''' option and applies edit rights.
    ''' </summary>
    Private Sub DisplayPropGroupGeneral()
        Dim vItem As ValueListItem
        Try
            Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(FLayoutRuleGeneral))

            CType(Me.mtxtGenRuleSubDir, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboGenRuleMethod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboCompareMethod, System.ComponentModel.ISupportInitialize).BeginInit()
            'mtxtGenRuleSubDir
            resources.ApplyResources(Me.mtxtGenRuleSubDir, "mtxtGenRuleSubDir")
            Me.mtxtGenRuleSubDir.Name = "mtxtGenRuleSubDir"
            Me.mtxtGenRuleSubDir.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
            Me.ToolTip.SetToolTip(Me.mtxtGenRuleSubDir, resources.GetString("mtxtGenRuleSubDir.ToolTip"))
            'lblGenMethodDesc
            resources.ApplyResources(Me.lblGenMethodDesc, "lblGenMethodDesc")
            Me.lblGenMethodDesc.BackColor = Color.Transparent
            Me.lblGenMethodDesc.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblGenMethodDesc.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblGenMethodDesc.Name = "lblGenMethodDesc"
            'lblGenRuleMethod
            Me.lblGenRuleMethod.BackColor = Color.Transparent
            Me.lblGenRuleMethod.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblGenRuleMethod.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(Me.lblGenRuleMethod, "lblGenRuleMethod")
            Me.lblGenRuleMethod.Name = "lblGenRuleMethod"
            'lblGenRuleSubDir
            resources.ApplyResources(Me.lblGenRuleSubDir, "lblGenRuleSubDir")
            Me.lblGenRuleSubDir.BackColor = Color.Transparent
            Me.lblGenRuleSubDir.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblGenRuleSubDir.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblGenRuleSubDir.Name = "lblGenRuleSubDir"
            'lblCompareOptions
            resources.ApplyResources(Me.lblCompareOptions, "lblCompareOptions")
            Me.lblCompareOptions.Name = "lblCompareOptions"
            'chkGenCopyLatest
            resources.ApplyResources(Me.chkGenCopyLatest, "chkGenCopyLatest")
            Me.chkGenCopyLatest.BackColor = Color.Transparent
            Me.chkGenCopyLatest.BackColorInternal = Color.Transparent
            Me.chkGenCopyLatest.Name = "chkGenCopyLatest"
            'chkGenDoSubs
            resources.ApplyResources(Me.chkGenDoSubs, "chkGenDoSubs")
            Me.chkGenDoSubs.BackColor = Color.Transparent
            Me.chkGenDoSubs.BackColorInternal = Color.Transparent
            Me.chkGenDoSubs.Name = "chkGenDoSubs"
            Me.chkGenDoSubs.UseMnemonics = True
            'comboGenRuleMethod
            resources.ApplyResources(Me.comboGenRuleMethod, "comboGenRuleMethod")
            Me.comboGenRuleMethod.DropDownListWidth = -1
            ' DropDownList style limits both combos to the listed items, so SelectedItem is the
            ' only way a value gets in.
            Me.comboGenRuleMethod.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboGenRuleMethod.Name = "comboGenRuleMethod"
            'comboCompareMethod
            resources.ApplyResources(Me.comboCompareMethod, "comboCompareMethod")
            Me.comboCompareMethod.DropDownListWidth = -1
            Me.comboCompareMethod.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboCompareMethod.Name = "comboCompareMethod"
            'cmdGenRuleSubDir
            resources.ApplyResources(Me.cmdGenRuleSubDir, "cmdGenRuleSubDir")
            Me.cmdGenRuleSubDir.Name = "cmdGenRuleSubDir"
            CType(Me.mtxtGenRuleSubDir, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboGenRuleMethod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboCompareMethod, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(resources)

            lblGenRuleMethod.Visible = True
            Me.comboGenRuleMethod.Visible = True
            lblGenMethodDesc.Visible = True
            lblGenRuleSubDir.Visible = True
            Me.mtxtGenRuleSubDir.Visible = True
            Me.cmdGenRuleSubDir.Visible = True
            Me.chkGenDoSubs.Visible = True

            ' The compare label starts hidden; MethodDescription, called below with this label,
            ' receives it after the lists are filled.
            lblCompareOptions.Visible = False
            comboCompareMethod.Visible = True
            chkGenCopyLatest.Visible = True

            MSPIDesktop.HelpTopicId = "16"
            If IsRestoreRel Then
                MSPIDesktop.HelpTopicId = "119"
            End If

            'load Method options list
            With Me.comboCompareMethod
                ' Compare list data values are RULES_COMPARE_MD5, 0 and RULES_COMPARE_SIG; the 0
                ' entry is the one selected when the rule has neither compare flag.
                vItem = .Items.Add(RulesFlags.RULES_COMPARE_MD5, SPI_Msg(2106))
                vItem = .Items.Add(0, SPI_Msg(2111))
                vItem = .Items.Add(RulesFlags.RULES_COMPARE_SIG, SPI_Msg(2107))
                ' No compare entry is selected until the rule's values are applied below.
                .SelectedIndex = -1
            End With

            'load Method options list
            With comboGenRuleMethod
                'one root display archive methods too
                If UBound(RootPathRows) > 0 Then
                    If Not IsRestoreRel Then
                        ' With an archive path only MERGE_EITHERWINS is offered among two-way
                        ' methods, named through MethodName with the archive flag set.
                        If ArchivePathExists Then
                            vItem = .Items.Add(MERGE_EITHERWINS, cSyncCommon.MethodName(MERGE_EITHERWINS, ArchivePathExists))
                        Else
                            ' Product id 29 gets only the two one-way methods instead of the merge
                            ' and replicate list.
                            If cSPI.SPI_ProductId = 29 Then
                                vItem = .Items.Add(ONE_WAY_SYNC_WITH_SHARE, cSyncCommon.MethodName(ONE_WAY_SYNC_WITH_SHARE, False))
                                vItem = .Items.Add(ONE_WAY_SYNC_WITH_REPLICATE, cSyncCommon.MethodName(ONE_WAY_SYNC_WITH_REPLICATE, False))
                            Else
                                vItem = .Items.Add(MERGE_EITHERWINS, cSyncCommon.MethodName(MERGE_EITHERWINS, False))
                                vItem = .Items.Add(MERGE_NEWERWINS, cSyncCommon.MethodName(MERGE_NEWERWINS, False))
                                vItem = .Items.Add(MERGE_OLDERWINS, cSyncCommon.MethodName(MERGE_OLDERWINS, False))
                                vItem = .Items.Add(MERGE_LARGERWINS, cSyncCommon.MethodName(MERGE_LARGERWINS, False))
                                vItem = .Items.Add(MERGE_SMALLERWINS, cSyncCommon.MethodName(MERGE_SMALLERWINS, False))
                                vItem = .Items.Add(MERGE_ARCHIVEWINS, cSyncCommon.MethodName(MERGE_ARCHIVEWINS, False))
                                vItem = .Items.Add(REPLICATE_IFNEWERLARGER, cSyncCommon.MethodName(REPLICATE_IFNEWERLARGER, False))
                                If cSPI.SPI_ProductId = 29 Then
                                    vItem = .Items.Add(ONE_WAY_SYNC_WITH_SHARE, cSyncCommon.MethodName(ONE_WAY_SYNC_WITH_SHARE, False))
                                    vItem = .Items.Add(ONE_WAY_SYNC_WITH_REPLICATE, cSyncCommon.MethodName(ONE_WAY_SYNC_WITH_REPLICATE, False))
                                End If
                                vItem = .Items.Add(REPLICATE, cSyncCommon.MethodName(REPLICATE, False))
                            End If
                        End If
                    Else
                        ' A restore relation offers only the three restore methods, named
                        ' according to ArchivePathExists.
                        vItem = .Items.Add(RESTORE_IFNEWERSMALLER, cSyncCommon.MethodName(RESTORE_IFNEWERSMALLER, ArchivePathExists))
                        vItem = .Items.Add(RESTORE_IFOLDERLARGER, cSyncCommon.MethodName(RESTORE_IFOLDERLARGER, ArchivePathExists))
                        vItem = .Items.Add(RESTORE, cSyncCommon.MethodName(RESTORE, ArchivePathExists))
                    End If
                End If
                'multi-ways
                vItem = .Items.Add(ARCHIVESELECT, cSyncCommon.MethodName(ARCHIVESELECT, ArchivePathExists))
                vItem = .Items.Add(ARCHIVE, cSyncCommon.MethodName(ARCHIVE, ArchivePathExists))
            End With
            With RuleRow
                ' The description is computed from the saved method before any selection is made;
                ' the method also receives the copy-latest checkbox, compare combo and compare
                ' label.
                Me.lblGenMethodDesc.Text = MethodDescription(.Method, Me.chkGenCopyLatest, Me.comboCompareMethod, Me.lblCompareOptions)
                ' Method 0 means no method chosen yet, so the list is left without a selection and
                ' the compare combo keeps none either.
                If .Method = 0 Then
                    comboGenRuleMethod.SelectedIndex = -1
                Else
                    ' Selection is found by data value; a saved method that is not in the list
                    ' built above yields no matching item.
                    comboGenRuleMethod.SelectedItem = PropParentClass.FindListItemByDataValue(comboGenRuleMethod.Items, .Method)
                    ' MD5 is tested first, so a rule whose Flags hold both compare bits shows MD5;
                    ' a rule with neither shows the 0 entry.
                    If .Flags And RULES_COMPARE_MD5 Then
                        comboCompareMethod.SelectedItem = PropParentClass.FindListItemByDataValue(comboCompareMethod.Items, RULES_COMPARE_MD5)
                    ElseIf .Flags And RULES_COMPARE_SIG Then
                        comboCompareMethod.SelectedItem = PropParentClass.FindListItemByDataValue(comboCompareMethod.Items, RULES_COMPARE_SIG)
                    Else
                        comboCompareMethod.SelectedItem = PropParentClass.FindListItemByDataValue(comboCompareMethod.Items, 0)
                    End If
                    ' The tooltip repeats the selected compare text, which may be wider than the
                    ' combo.
                    ToolTip.SetToolTip(Me.comboCompareMethod, comboCompareMethod.Text)
                End If
                ' The masked Flags value is converted to Boolean, so any nonzero result checks the
                ' box.
                chkGenCopyLatest.Checked = (.Flags And RULES_COPY_LATEST)
                mtxtGenRuleSubDir.Text = .SubDir
                chkGenDoSubs.Checked = .DoSubs
            End With
            'depends on method being populated and selected and subdir path set as fiunction depends on those values
            If m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPI_Msg(2939)
                    .Finish = False
                End With
                PropParentClass.FocusControl = Me.comboGenRuleMethod
            Else
                Me.txtRuleName.Text = Me.comboGenRuleMethod.Text
            End If

            'set enabled status based on effective rights.
            If (EffectiveRights And SyncActions.Update) = 0 Then
                Me.comboGenRuleMethod.Enabled = False
                Me.mtxtGenRuleSubDir.Enabled = False
                Me.cmdGenRuleSubDir.Enabled = False
                Me.chkGenDoSubs.Enabled = False
                Me.comboCompareMethod.Enabled = False
            End If

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Lays out the file mask page, loads RuleRow.FileMask into the mask text box, chooses help
    ''' topics and decides whether this wizard step can finish the wizard.
    ''' </summary>
    Private Sub DisplayPropGroupFileMasks()
        Try
            Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(FLayoutRuleFileMasks))

            CType(Me.mtxtFileMasks, System.ComponentModel.ISupportInitialize).BeginInit()
            'lblFileMaskDirections
            Me.lblFileMaskDirections.AccessibleDescription = Nothing
            resources.ApplyResources(Me.lblFileMaskDirections, "lblFileMaskDirections")
            Me.lblFileMaskDirections.BackColor = Color.Transparent
            Me.lblFileMaskDirections.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblFileMaskDirections.Font = Nothing
            Me.lblFileMaskDirections.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblFileMaskDirections.Name = "lblFileMaskDirections"
            Me.ToolTip.SetToolTip(Me.lblFileMaskDirections, resources.GetString("lblFileMaskDirections.ToolTip"))
            'lblFileMasks
            Me.lblFileMasks.AccessibleDescription = Nothing
            Me.lblFileMasks.AccessibleName = Nothing
            resources.ApplyResources(Me.lblFileMasks, "lblFileMasks")
            Me.lblFileMasks.BackColor = Color.Transparent
            Me.lblFileMasks.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblFileMasks.Font = Nothing
            Me.lblFileMasks.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblFileMasks.Name = "lblFileMasks"
            Me.ToolTip.SetToolTip(Me.lblFileMasks, resources.GetString("lblFileMasks.ToolTip"))
            'mtxtFileMasks
            Me.mtxtFileMasks.AccessibleDescription = Nothing
            resources.ApplyResources(Me.mtxtFileMasks, "mtxtFileMasks")
            Me.mtxtFileMasks.BackgroundImage = Nothing
            Me.mtxtFileMasks.Font = Nothing
            Me.mtxtFileMasks.Name = "mtxtFileMasks"
            Me.mtxtFileMasks.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
            Me.ToolTip.SetToolTip(Me.mtxtFileMasks, resources.GetString("mtxtFileMasks.ToolTip"))
            CType(Me.mtxtFileMasks, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(resources)

            lblFileMaskDirections.Visible = True
            Me.lblFileMasks.Visible = True
            Me.mtxtFileMasks.Visible = True
            ' The restore check below changes only the wizard topic; HelpTopicId stays "97" or
            ' "15".
            If ArchivePathExists Then
                MSPIDesktop.HelpWizTopicId = "97"
                MSPIDesktop.HelpTopicId = "97"
            Else
                MSPIDesktop.HelpWizTopicId = "20"
                MSPIDesktop.HelpTopicId = "15"
            End If
            If IsRestoreRel Then
                MSPIDesktop.HelpWizTopicId = "118"
            End If

            With RuleRow
                Me.mtxtFileMasks.Text = .FileMask
            End With
            If m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPI_Msg(3023)
                    ' Finish is off only when an archive path exists, the relation is not a
                    ' restore and the method is neither ARCHIVE nor ARCHIVESELECT. Example:
                    ' archive path with MERGE_EITHERWINS gives False, so more pages follow; the
                    ' same path with ARCHIVE, or no archive path, gives True.
                    If ArchivePathExists AndAlso Not IsRestoreRel AndAlso _
                        (RuleRow.Method <> RuleMethods.ARCHIVE AndAlso _
                        RuleRow.Method <> RuleMethods.ARCHIVESELECT) Then
                        .Finish = False
                    Else
                        .Finish = True
                    End If
                End With
                PropParentClass.FocusControl = Me.mtxtFileMasks
            End If

            'set enabled status based on effective rights.
            If (EffectiveRights And SyncActions.Update) = 0 Then
                Me.mtxtFileMasks.Enabled = False
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
