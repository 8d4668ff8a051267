' Builds and fills three property pages of a sync rule: general copy options, archive settings and
' restore options. Each Display method follows the same order. It configures its controls from a
' ComponentResourceManager for a layout type inside SuspendLayout/BeginInit brackets, passes those
' resources to PropParentClass.ActivateToolTips, sets help topics and makes its controls visible.
' It then copies flag bits, sizes, dates and the archive rule id from RuleRow into the controls.
' In wizard mode each page also sets the wizard caption, the Finish flag and the first focused
' control, and without the ModifySyncs right it disables its editable controls; any exception goes
' to MSPIDesktop.AssertDebugNotify instead of propagating.
Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports SpiCommonLib
Imports SpiCommonLib.Strings
Imports SyncOptionsLib
Imports SyncCommonLib.Util
Imports SyncCommonLib.StdIcons
Imports SyncDBLib
Imports SyncDBLib.DBTables
Imports SyncDBLib.DBTool
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors

Partial Class SyncRule
    Implements _StdPropClass, IDisposable

    ''' <summary>
    ''' These controls are shared by the three pages below. Each Display method configures, shows
    ''' and fills only its own group, so these fields must already hold instances before that method
    ''' runs, since every one of them is dereferenced through Me.
    ''' </summary>
    Private chkFileMustExist As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkFolderMustExist As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkOptDeleteFiles As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private nudDeleteFileSize As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Private lblDeleteFileSize As System.Windows.Forms.Label
    Private chkNetwareExtendAttr As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkCopyStreams As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkCopyReparsePoints As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private optsFileDiff As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Private frameSizeDiffDateSame As System.Windows.Forms.GroupBox
    Private lblArchiveRuleIntro As System.Windows.Forms.Label
    Private lblArchiveRule As System.Windows.Forms.Label
    Private comboArchiveRule As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private cmdUpdateArchiveRules As Infragistics.Win.Misc.UltraButton
    Private chkArchivePermissions As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private frameAccessToArchive As System.Windows.Forms.GroupBox
    Private optsArchivePermissions As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Private lblRestoreMethod As System.Windows.Forms.Label
    Private lblRestoreCaution As System.Windows.Forms.Label
    Private framePointInTime As System.Windows.Forms.GroupBox
    Private optsRestDates As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Private dtpRestorePointDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private dtpRestorePointTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Private chkRestorePermissions As Infragistics.Win.UltraWinEditors.UltraCheckEditor

    ''' <summary>
    ''' Fills the general options page: existence checks, the NetWare attribute option, stream and
    ''' reparse point copying, the delete-size threshold and, for Mirror and Backup rules, how
    ''' changed files are detected. It reads RuleRow and RootPathRows and writes only control state;
    ''' nothing is stored back into the row here.
    ''' </summary>
    Private Sub DisplayPropGroupOptions()
        Try

            ' Each ApplyResources call below looks up entries by the literal key it is given. A
            ' key with no matching entries in the FLayoutRuleOptions resources leaves that
            ' control's properties unchanged.
            Dim LayoutResources As ComponentResourceManager = New ComponentResourceManager(GetType(FLayoutRuleOptions))
            Dim UltraValueListItem1 As ValueListItem = New ValueListItem
            Dim UltraValueListItem2 As ValueListItem = New ValueListItem
            Dim UltraValueListItem3 As ValueListItem = New ValueListItem
            Dim UltraValueListItem4 As ValueListItem = New ValueListItem
            ' Layout of the frame and initialisation of the two Infragistics editors are deferred
            ' until the matching ResumeLayout and EndInit calls after the last control is
            ' configured.
            Me.frameSizeDiffDateSame.SuspendLayout()
            CType(Me.optsFileDiff, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.nudDeleteFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'chkCopyStreams
            '
            LayoutResources.ApplyResources(Me.chkCopyStreams, "chkCopyStreams")
            Me.chkCopyStreams.BackColor = System.Drawing.Color.Transparent
            Me.chkCopyStreams.BackColorInternal = System.Drawing.Color.Transparent
            ' This default is overwritten from Flags2 further down, so it only survives if an
            ' exception stops the method before that assignment.
            Me.chkCopyStreams.Checked = True
            Me.chkCopyStreams.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkCopyStreams.Name = "chkCopyStreams"
            Me.ToolTip.SetToolTip(Me.chkCopyStreams, LayoutResources.GetString("chkCopyStreams.ToolTip"))
            Me.chkCopyStreams.UseMnemonics = True
            '
            'chkFolderMustExist
            '
            LayoutResources.ApplyResources(Me.chkFolderMustExist, "chkFolderMustExist")
            Me.chkFolderMustExist.BackColor = System.Drawing.Color.Transparent
            Me.chkFolderMustExist.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkFolderMustExist.Name = "chkFolderMustExist"
            Me.ToolTip.SetToolTip(Me.chkFolderMustExist, LayoutResources.GetString("chkFolderMustExist.ToolTip"))
            Me.chkFolderMustExist.UseMnemonics = True
            '
            'frameSizeDiffDateSame
            '
            LayoutResources.ApplyResources(Me.frameSizeDiffDateSame, "frameSizeDiffDateSame")
            Me.frameSizeDiffDateSame.BackColor = System.Drawing.Color.Transparent
            Me.frameSizeDiffDateSame.Controls.Add(Me.optsFileDiff)
            Me.frameSizeDiffDateSame.ForeColor = System.Drawing.SystemColors.ControlText
            Me.frameSizeDiffDateSame.Name = "frameSizeDiffDateSame"
            Me.frameSizeDiffDateSame.TabStop = False
            '
            'optsFileDiff
            '
            LayoutResources.ApplyResources(Me.optsFileDiff, "optsFileDiff")
            Me.optsFileDiff.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ' The DataValues 0 to 3 follow the item positions. The CheckedIndex chosen in the
            ' Mirror/Backup branch below relies on this order of the four items.
            UltraValueListItem1.DataValue = 0
            LayoutResources.ApplyResources(UltraValueListItem1, "ValueListItem1")
            UltraValueListItem1.ForceApplyResources = ""
            UltraValueListItem2.DataValue = 1
            LayoutResources.ApplyResources(UltraValueListItem2, "ValueListItem2")
            UltraValueListItem2.ForceApplyResources = ""
            UltraValueListItem3.DataValue = 2
            LayoutResources.ApplyResources(UltraValueListItem3, "ValueListItem3")
            UltraValueListItem3.ForceApplyResources = ""
            UltraValueListItem4.DataValue = 3
            LayoutResources.ApplyResources(UltraValueListItem4, "ValueListItem4")
            UltraValueListItem4.ForceApplyResources = ""
            Me.optsFileDiff.Items.AddRange(New Infragistics.Win.ValueListItem() {UltraValueListItem1, UltraValueListItem2, UltraValueListItem3, UltraValueListItem4})
            Me.optsFileDiff.ItemSpacingVertical = 8
            Me.optsFileDiff.MaxColumnWidth = 2000
            Me.optsFileDiff.MinColumnWidth = 176
            Me.optsFileDiff.Name = "optsFileDiff"
            Me.optsFileDiff.TextIndentation = 4
            Me.optsFileDiff.UseMnemonics = True

            '
            'lblDeleteFileSize
            '
            LayoutResources.ApplyResources(Me.lblDeleteFileSize, "lblDeleteFileSize")
            Me.lblDeleteFileSize.BackColor = System.Drawing.Color.Transparent
            Me.lblDeleteFileSize.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblDeleteFileSize.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblDeleteFileSize.Name = "lblDeleteFileSize"
            Me.lblDeleteFileSize.Tag = ""

            '
            'chkFileMustExist
            '
            LayoutResources.ApplyResources(Me.chkFileMustExist, "chkFileMustExist")
            Me.chkFileMustExist.BackColor = System.Drawing.Color.Transparent
            Me.chkFileMustExist.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkFileMustExist.Name = "chkFileMustExist"
            Me.chkFileMustExist.UseMnemonics = True


            '
            'chkOptDeleteFiles
            '
            LayoutResources.ApplyResources(Me.chkOptDeleteFiles, "chkOptDeleteFiles")
            Me.chkOptDeleteFiles.BackColor = System.Drawing.Color.Transparent
            Me.chkOptDeleteFiles.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkOptDeleteFiles.Name = "chkOptDeleteFiles"
            Me.chkOptDeleteFiles.UseMnemonics = True


            '
            'chkNetwareExtendAttr
            '
            LayoutResources.ApplyResources(Me.chkNetwareExtendAttr, "chkNetwareExtendAttr")
            Me.chkNetwareExtendAttr.BackColor = System.Drawing.Color.Transparent
            Me.chkNetwareExtendAttr.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkNetwareExtendAttr.Name = "chkNetwareExtendAttr"
            Me.chkNetwareExtendAttr.UseMnemonics = True


            '
            'nudDeleteFileSize
            '
            LayoutResources.ApplyResources(Me.nudDeleteFileSize, "nudDeleteFileSize")
            ' {LOC} makes the mask use the current locale's separators, and the eight n positions
            ' allow up to 99,999,999 KB to be entered.
            Me.nudDeleteFileSize.MaskInput = "{LOC}nn,nnn,nnnKB"
            Me.nudDeleteFileSize.MinValue = 0
            Me.nudDeleteFileSize.Name = "nudDeleteFileSize"
            ' A space prompt character leaves unfilled digit positions blank instead of showing a
            ' placeholder symbol.
            Me.nudDeleteFileSize.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.nudDeleteFileSize.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter


            '
            'chkCopyReparsePoints
            '
            LayoutResources.ApplyResources(Me.chkCopyReparsePoints, "chkCopyReparsePoints")
            Me.chkCopyReparsePoints.BackColor = System.Drawing.Color.Transparent
            Me.chkCopyReparsePoints.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkCopyReparsePoints.Name = "chkCopyReparsePoints"
            Me.ToolTip.SetToolTip(Me.chkCopyReparsePoints, LayoutResources.GetString("chkCopyReparsePoints.ToolTip"))
            Me.chkCopyReparsePoints.UseMnemonics = True

            ' Closes the brackets opened above. ResumeLayout(False) resumes layout without forcing
            ' an immediate layout pass.
            Me.frameSizeDiffDateSame.ResumeLayout(False)
            CType(Me.optsFileDiff, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.nudDeleteFileSize, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(LayoutResources)

            ' The default help topic is replaced when the rule belongs to a restore relation.
            MSPIDesktop.HelpTopicId = "18"
            If IsRestoreRel Then
                MSPIDesktop.HelpTopicId = "121"
            End If

            ' All option controls are first shown unconditionally. The NetWare checkbox and the
            ' size/date frame may be hidden again below, depending on the servers and the sync
            ' method.
            frameSizeDiffDateSame.Visible = True
            optsFileDiff.Visible = True
            lblDeleteFileSize.Visible = True

            chkFileMustExist.Visible = True
            chkFolderMustExist.Visible = True
            chkOptDeleteFiles.Visible = True
            chkNetwareExtendAttr.Visible = True
            chkCopyStreams.Visible = True
            chkCopyReparsePoints.Visible = True
            nudDeleteFileSize.Visible = True

            With RuleRow

                ' Each checkbox mirrors one bit of Flags. CBool of the masked value is True for
                ' any nonzero result.
                chkFileMustExist.Checked = CBool(.Flags And RelRuleFlags.MustExist)
                chkFolderMustExist.Checked = CBool(.Flags And RelRuleFlags.FoldersMustExist)
                chkNetwareExtendAttr.Checked = CBool(.Flags And RelRuleFlags.ExpndAttrPropNW)

                ' Stream copying is stored as an opt-out bit, so the checkbox shows the inverse:
                ' it is checked when DeselectStreamCopy is clear.
                chkCopyStreams.Checked = ((.Flags2 And RelRuleFlags2.DeselectStreamCopy) = 0)
                chkCopyReparsePoints.Checked = CBool(.Flags2 And RelRuleFlags2.CopyReparsePoints)

                ' Counts the root paths whose server is on a NetWare network. ServerId 0 selects
                ' the local server; any other id is looked up in ServerSet. When RootPathRows is
                ' empty, UBound is -1, the loop body never runs and NumNW stays 0.
                Dim NumNW As Integer = 0
                Dim I As Integer
                Dim ServerItem As QuaroTo.SPIServerItem
                For I = 0 To UBound(RootPathRows)
                    If RootPathRows(I).ServerId = 0 Then
                        ServerItem = MSPIDesktop.ServerSet.LocalServer
                    Else
                        ServerItem = MSPIDesktop.ServerSet(RootPathRows(I).ServerId)
                    End If
                    If ServerItem.IsNetwareNet Then NumNW += 1
                Next
                ServerItem = Nothing

                ' The NetWare option is offered only when at least two root paths are on NetWare.
                ' For example, one NetWare root and one local root give NumNW = 1 and hide it,
                ' though its checked state was still set from Flags above.
                If NumNW > 1 Then
                    chkNetwareExtendAttr.Visible = True
                Else
                    chkNetwareExtendAttr.Visible = False
                End If

                ' A zero DeleteFileSize means the delete option is off. The size editor and its
                ' label are enabled only when the checkbox starts out checked.
                chkOptDeleteFiles.Checked = CBool(.DeleteFileSize <> 0)
                nudDeleteFileSize.Enabled = chkOptDeleteFiles.Checked
                lblDeleteFileSize.Enabled = chkOptDeleteFiles.Checked

                ' The editor shows KB, so the stored size is divided by 1024. The / operator
                ' yields a Double, and Convert.ToInt32 rounds halves to even: 1536 gives 1.5 and
                ' displays 2, and 2560 gives 2.5 and also displays 2. A quotient beyond Int32
                ' range throws OverflowException, which the Catch below handles.
                nudDeleteFileSize.Value = Convert.ToInt32(.DeleteFileSize / 1024)
                ' Only Mirror and Backup rules show the comparison frame. Every other method hides
                ' it and leaves optsFileDiff unset.
                Select Case .Method
                    Case SyncType.Mirror, SyncType.Backup
                        frameSizeDiffDateSame.Visible = True
                        ' Two flags select one of four items: both clear gives 0, only
                        ' NoContentComp gives 1, both set gives 2, and only NoSizeDate gives 3.
                        ' For example, NoSizeDate set with NoContentComp clear selects index 3.
                        If (.Flags And RelRuleFlags.NoSizeDate) = 0 Then
                            If (.Flags And RelRuleFlags.NoContentComp) = 0 Then
                                optsFileDiff.CheckedIndex = 0
                            Else
                                optsFileDiff.CheckedIndex = 1
                            End If
                        Else
                            If (.Flags And RelRuleFlags.NoContentComp) = 0 Then
                                optsFileDiff.CheckedIndex = 3
                            Else
                                optsFileDiff.CheckedIndex = 2
                            End If
                        End If
                    Case Else
                        frameSizeDiffDateSame.Visible = False
                End Select

            End With


            ' In wizard mode this step sets the wizard frame caption, sets Finish to False and
            ' puts the initial focus on the first checkbox.
            If m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPI_Msg(MsgIDs.WizMsgID_PropertiesRuleOptions)
                    .Finish = False
                End With

                PropParentClass.FocusControl = chkFileMustExist

            End If

            ' Without the ModifySyncs bit in EffectiveRights the values stay visible but cannot be
            ' edited. Disabling frameSizeDiffDateSame also disables the optsFileDiff option set it
            ' contains.
            If (CInt(Me.EffectiveRights) And RoleRights.ModifySyncs) = 0 Then
                chkFileMustExist.Enabled = False
                chkFolderMustExist.Enabled = False
                chkOptDeleteFiles.Enabled = False
                nudDeleteFileSize.Enabled = False
                chkNetwareExtendAttr.Enabled = False
                chkCopyStreams.Enabled = False
                chkCopyReparsePoints.Enabled = False
                frameSizeDiffDateSame.Enabled = False
            End If

        Catch excpt As Exception
            ' Any failure while building the page ends here, for example UBound on a null
            ' RootPathRows or an overflow in Convert.ToInt32. The page is then left partly filled.
            MSPIDesktop.AssertDebugNotify(excpt, "", MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the archive page with three settings taken from RuleRow and the ArchiveRules table.
    ''' These are a drop-down of archive rules with the rule's current one selected, the copy-rights
    ''' checkbox and the choice between archiving data only or data with permissions.
    ''' </summary>
    Private Sub DisplayPropGroupArchive()
        Try

            Dim LayoutResources As ComponentResourceManager = New ComponentResourceManager(GetType(FLayoutRuleArchive))
            Dim AppearanceTemp As Appearance = New Appearance
            Dim UltraValueListItem1 As ValueListItem = New ValueListItem
            Dim UltraValueListItem2 As ValueListItem = New ValueListItem
            ' Defers layout of the frame and initialisation of the option set and combo until the
            ' EndInit calls below.
            Me.frameAccessToArchive.SuspendLayout()
            CType(Me.optsArchivePermissions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboArchiveRule, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'frameAccessToArchive
            '
            LayoutResources.ApplyResources(Me.frameAccessToArchive, "frameAccessToArchive")
            Me.frameAccessToArchive.BackColor = System.Drawing.Color.Transparent
            Me.frameAccessToArchive.Controls.Add(Me.optsArchivePermissions)
            Me.frameAccessToArchive.ForeColor = System.Drawing.SystemColors.ControlText
            Me.frameAccessToArchive.Name = "frameAccessToArchive"
            Me.frameAccessToArchive.TabStop = False
            '
            'optsArchivePermissions
            '
            LayoutResources.ApplyResources(Me.optsArchivePermissions, "optsArchivePermissions")
            Me.optsArchivePermissions.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ' Items 0 and 1 are the two CheckedIndex values chosen from the ArchDataAndPerm and
            ' ArchDataOnly flags below.
            UltraValueListItem1.DataValue = 0
            LayoutResources.ApplyResources(UltraValueListItem1, "ValueListItem1")
            UltraValueListItem2.DataValue = 1
            LayoutResources.ApplyResources(UltraValueListItem2, "ValueListItem2")
            Me.optsArchivePermissions.Items.AddRange(New Infragistics.Win.ValueListItem() {UltraValueListItem1, UltraValueListItem2})
            Me.optsArchivePermissions.ItemSpacingVertical = 16
            Me.optsArchivePermissions.MaxColumnWidth = 2000
            Me.optsArchivePermissions.Name = "optsArchivePermissions"
            Me.optsArchivePermissions.TextIndentation = 4
            Me.optsArchivePermissions.UseMnemonics = True

            '
            'lblArchiveRule
            '
            Me.lblArchiveRule.BackColor = System.Drawing.Color.Transparent
            Me.lblArchiveRule.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblArchiveRule.ForeColor = System.Drawing.SystemColors.ControlText
            LayoutResources.ApplyResources(Me.lblArchiveRule, "lblArchiveRule")
            Me.lblArchiveRule.Name = "lblArchiveRule"
            '
            'lblArchiveRuleIntro
            '
            LayoutResources.ApplyResources(Me.lblArchiveRuleIntro, "lblArchiveRuleIntro")
            Me.lblArchiveRuleIntro.BackColor = System.Drawing.Color.Transparent
            Me.lblArchiveRuleIntro.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblArchiveRuleIntro.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblArchiveRuleIntro.Name = "lblArchiveRuleIntro"
            '
            'chkArchivePermissions
            '
            LayoutResources.ApplyResources(Me.chkArchivePermissions, "chkArchivePermissions")
            Me.chkArchivePermissions.BackColor = System.Drawing.Color.Transparent
            Me.chkArchivePermissions.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkArchivePermissions.Name = "chkArchivePermissions"
            Me.chkArchivePermissions.UseMnemonics = True

            '
            'comboArchiveRule
            '
            LayoutResources.ApplyResources(Me.comboArchiveRule, "comboArchiveRule")
            Me.comboArchiveRule.DropDownListWidth = -1
            ' DropDownList style limits the user to choosing one of the items added below; a name
            ' cannot be typed in.
            Me.comboArchiveRule.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.comboArchiveRule.Name = "comboArchiveRule"
            '
            'cmdUpdateArchiveRules
            '
            LayoutResources.ApplyResources(Me.cmdUpdateArchiveRules, "cmdUpdateArchiveRules")
            Me.cmdUpdateArchiveRules.Name = "cmdUpdateArchiveRules"
            Me.frameAccessToArchive.ResumeLayout(False)
            CType(Me.optsArchivePermissions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboArchiveRule, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(LayoutResources)

            ' Sets both the normal help topic and the wizard help topic for this page.
            MSPIDesktop.HelpTopicId = "124"
            MSPIDesktop.HelpWizTopicId = "96"

            optsArchivePermissions.Visible = True

            lblArchiveRule.Visible = True
            lblArchiveRule.Visible = True
            lblArchiveRuleIntro.Visible = True

            chkArchivePermissions.Visible = True
            comboArchiveRule.Visible = True
            cmdUpdateArchiveRules.Visible = True

            ' frameAccessToArchive is made visible only for this licensed organisation id. For any
            ' other id its Visible state is left unchanged.
            If MSPIDesktop.cSyncLicense.LicensedOrgId = "1" Then
                frameAccessToArchive.Visible = True
            End If

            With Me.comboArchiveRule
                ' The list always starts with a placeholder item whose data value 0 stands for a
                ' new archive rule. It stays selected unless a row's id equals
                ' RuleRow.ArchiveRuleId.
                .Items.Clear()
                Dim UltraItem As ValueListItem = .Items.Add(0, SPI_Msg(MsgIDs.Text_NewArchiveRuleName))
                .SelectedItem = UltraItem
                ' ArchiveRuleId starts at -1 and holds the id of the last item added. A row is
                ' skipped only when its id equals the one just before it in name order, so only
                ' adjacent repeats are dropped.
                Dim ArchiveRuleId As Integer = -1
                ' Select with an empty filter returns every row, sorted by ArchiveRuleName, which
                ' sets the order of the drop-down.
                Dim ArchiveRuleRows() As ArchiveRulesRow = CType(MSPIDesktop.cSyncDBAccess.Tables.ArchiveRules.Select("", "ArchiveRuleName"), ArchiveRulesRow())
                Dim ArchiveRuleRow As ArchiveRulesRow
                For Each ArchiveRuleRow In ArchiveRuleRows
                    If ArchiveRuleRow.ArchiveRuleId <> ArchiveRuleId Then
                        UltraItem = .Items.Add(ArchiveRuleRow.ArchiveRuleId, ArchiveRuleRow.ArchiveRuleName)
                        ' Example: with rows A (id 5) and B (id 7) and RuleRow.ArchiveRuleId = 7,
                        ' the list becomes the new-rule item, A and B, and B is selected.
                        If RuleRow.ArchiveRuleId = ArchiveRuleRow.ArchiveRuleId Then
                            .SelectedItem = UltraItem
                        End If
                        ArchiveRuleId = ArchiveRuleRow.ArchiveRuleId
                    End If
                Next
                ' The tooltip is set once, from the text of the item selected above.
                Me.ToolTip.SetToolTip(Me.comboArchiveRule, .Text)
            End With

            ' The checkbox mirrors the NewArchCopyRights bit of Flags.
            chkArchivePermissions.Checked = CBool(RuleRow.Flags And RelRuleFlags.NewArchCopyRights)

            ' ArchDataAndPerm takes precedence when both bits are set. When neither bit is set,
            ' the page still defaults to item 0.
            If (RuleRow.Flags And RelRuleFlags.ArchDataAndPerm) <> 0 Then
                optsArchivePermissions.CheckedIndex = 0

            ElseIf (RuleRow.Flags And RelRuleFlags.ArchDataOnly) <> 0 Then
                optsArchivePermissions.CheckedIndex = 1

            Else
                optsArchivePermissions.CheckedIndex = 0

            End If

            ' Unlike the other two pages, this step sets Finish to True in wizard mode, and focus
            ' starts on the archive rule drop-down.
            If m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPI_Msg(MsgIDs.Caption_RuleRootArchive)
                    .Finish = True
                End With

                PropParentClass.FocusControl = comboArchiveRule

            End If

            ' Without the ModifySyncs right, the drop-down, its update button and both permission
            ' controls are disabled.
            If (CInt(Me.EffectiveRights) And RoleRights.ModifySyncs) = 0 Then
                comboArchiveRule.Enabled = False
                cmdUpdateArchiveRules.Enabled = False
                chkArchivePermissions.Enabled = False
                optsArchivePermissions.Enabled = False
            End If

        Catch excpt As Exception
            MSPIDesktop.AssertDebugNotify(excpt, "", MsgBoxStyle.Critical)

        End Try

    End Sub
    ''' <summary>
    ''' Fills the restore options page from RuleRow. It covers whether a specific restore point is
    ''' set, the date and time pickers for that point, and whether rights are copied on restore.
    ''' </summary>
    Private Sub DisplayPropGroupRestoreOptions()

        Try

            Dim LayoutResources As ComponentResourceManager = New ComponentResourceManager(GetType(FLayoutRuleRestoreOptions))
            Dim UltraValueListItem1 As ValueListItem = New ValueListItem
            Dim UltraValueListItem2 As ValueListItem = New ValueListItem
            ' Defers layout of the frame and initialisation of the option set and both pickers
            ' until the EndInit calls below.
            Me.framePointInTime.SuspendLayout()
            CType(Me.optsRestDates, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtpRestorePointTime, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtpRestorePointDate, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'lblRestoreMethod
            '
            LayoutResources.ApplyResources(Me.lblRestoreMethod, "lblRestoreMethod")
            Me.lblRestoreMethod.BackColor = System.Drawing.Color.Transparent
            Me.lblRestoreMethod.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRestoreMethod.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRestoreMethod.Name = "lblRestoreMethod"
            '
            'framePointInTime
            '
            Me.framePointInTime.Controls.Add(Me.optsRestDates)
            Me.framePointInTime.Controls.Add(Me.dtpRestorePointTime)
            Me.framePointInTime.Controls.Add(Me.dtpRestorePointDate)
            LayoutResources.ApplyResources(Me.framePointInTime, "framePointInTime")
            Me.framePointInTime.Name = "framePointInTime"
            Me.framePointInTime.TabStop = False
            '
            'optsRestDates
            '
            LayoutResources.ApplyResources(Me.optsRestDates, "optsRestDates")
            Me.optsRestDates.BackColor = System.Drawing.Color.Transparent
            Me.optsRestDates.BackColorInternal = System.Drawing.Color.Transparent
            Me.optsRestDates.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ' Item 0 is selected when no restore point is stored, and item 1 when one is.
            UltraValueListItem1.DataValue = 0
            LayoutResources.ApplyResources(UltraValueListItem1, "ValueListItem1")
            UltraValueListItem1.ForceApplyResources = ""
            UltraValueListItem2.DataValue = 1
            LayoutResources.ApplyResources(UltraValueListItem2, "ValueListItem2")
            UltraValueListItem2.ForceApplyResources = ""


            Me.optsRestDates.Items.AddRange(New Infragistics.Win.ValueListItem() {UltraValueListItem1, UltraValueListItem2})

            Me.optsRestDates.ItemSpacingVertical = 24
            Me.optsRestDates.MaxColumnWidth = 2000
            Me.optsRestDates.Name = "optsRestDates"
            Me.optsRestDates.UseMnemonics = True
            '
            'dtpRestorePointTime
            '
            LayoutResources.ApplyResources(Me.dtpRestorePointTime, "dtpRestorePointTime")
            Me.dtpRestorePointTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
            ' The locale-aware hours, minutes, seconds and AM/PM mask, with no drop-down button,
            ' limits this picker to the time of day.
            Me.dtpRestorePointTime.MaskInput = "{LOC}hh:mm:ss tt"
            Me.dtpRestorePointTime.Name = "dtpRestorePointTime"
            Me.dtpRestorePointTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
            '
            'dtpRestorePointDate
            '
            LayoutResources.ApplyResources(Me.dtpRestorePointDate, "dtpRestorePointDate")
            Me.dtpRestorePointDate.Name = "dtpRestorePointDate"
            ' SpinWrap makes spinning past the end of a date section wrap around to its start.
            Me.dtpRestorePointDate.SpinWrap = True
            '
            'chkRestorePermissions
            '
            LayoutResources.ApplyResources(Me.chkRestorePermissions, "chkRestorePermissions")
            Me.chkRestorePermissions.BackColor = System.Drawing.Color.Transparent
            Me.chkRestorePermissions.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkRestorePermissions.Name = "chkRestorePermissions"
            Me.chkRestorePermissions.UseMnemonics = True

            '
            'lblRestoreCaution
            '
            LayoutResources.ApplyResources(Me.lblRestoreCaution, "lblRestoreCaution")
            Me.lblRestoreCaution.BackColor = System.Drawing.Color.Transparent
            Me.lblRestoreCaution.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRestoreCaution.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRestoreCaution.Name = "lblRestoreCaution"
            ' PerformLayout runs the frame's pending layout at once; the options and archive pages
            ' only resume layout.
            Me.framePointInTime.ResumeLayout(False)
            Me.framePointInTime.PerformLayout()
            CType(Me.optsRestDates, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtpRestorePointTime, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtpRestorePointDate, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(LayoutResources)

            MSPIDesktop.HelpTopicId = "122"
            MSPIDesktop.HelpWizTopicId = "105"

            lblRestoreMethod.Visible = True
            lblRestoreCaution.Visible = True
            framePointInTime.Visible = True

            optsRestDates.Visible = True
            dtpRestorePointTime.Visible = True
            dtpRestorePointDate.Visible = True

            chkRestorePermissions.Visible = True

            ' #1/1/1900# is the stored value for no restore point. Option 0 is selected, and the
            ' pickers show today's date and the current time but stay disabled.
            If RuleRow.RestoreDate = #1/1/1900# Then
                optsRestDates.CheckedIndex = 0
                dtpRestorePointDate.Value = Today
                dtpRestorePointTime.Value = Now
                dtpRestorePointDate.Enabled = False
                dtpRestorePointTime.Enabled = False
            Else
                ' A stored point is converted with ToLocalTime, which treats an Unspecified or Utc
                ' value as UTC. Both pickers receive the same full DateTime, and each displays its
                ' own part. This branch does not change the Enabled state of the pickers.
                optsRestDates.CheckedIndex = 1
                dtpRestorePointDate.Value = RuleRow.RestoreDate.ToLocalTime
                dtpRestorePointTime.Value = RuleRow.RestoreDate.ToLocalTime
            End If

            ' The checkbox mirrors the RestoreCopyRights bit of Flags.
            chkRestorePermissions.Checked = CBool(RuleRow.Flags And RelRuleFlags.RestoreCopyRights)

            ' In wizard mode this step sets its caption and sets Finish to False. Focus starts on
            ' the date picker, even when that picker was disabled above.
            If m_AsWizard Then
                With MSPIDesktop.frmWizard
                    .framePropContainer.Text = SPI_Msg(MsgIDs.WizMsgID_PropertiesRule_RootUserInfo)
                    .Finish = False
                End With

                PropParentClass.FocusControl = dtpRestorePointDate

            End If

            ' Without the ModifySyncs right, disabling framePointInTime also disables the option
            ' set and both pickers inside it.
            If (CInt(Me.EffectiveRights) And RoleRights.ModifySyncs) = 0 Then
                framePointInTime.Enabled = False
                chkRestorePermissions.Enabled = False
            End If


        Catch excpt As Exception
            ' Exceptions from building this page are reported here instead of propagating to the
            ' caller, and the page is left partly filled.
            MSPIDesktop.AssertDebugNotify(excpt, "", MsgBoxStyle.Critical)

        End Try

    End Sub


End Class
