' Builds two pages of a sync-rule property editor: the method page and the root-paths page.
' DisplayPropGroupMethod lays out its controls from FLayoutRuleMethod resources, lists the rule
' methods that fit the current roots, and selects the one stored in RuleRow. MethodDescription
' returns the text for a method number and also shows or hides the options that method uses.
' DisplayPropGroupRoots lays out two list views from FLayoutRuleRoots resources and fills them
' from RootPathRows and RulePathsRows; it also reads RuleRow and may set a flag on it. Both pages
' set help topic ids and, in wizard mode, the wizard caption and focus.
Option Strict Off
Option Explicit On

Imports SyncDBLib.DBTables
Imports SyncDBLib.RulesResolve
Imports SPIDBLib
Imports SPICommonLib.SPICommon
Imports SyncCommonLib.SyncCommon
Imports Infragistics.Win.UltraWinTree
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class SyncRule
    Implements _StdPropClass
    Implements IDisposable

    ''' <summary>
    ''' Sort-column memory for the source and destination lists. Each time the roots page is shown,
    ''' a value of 0 becomes 2 and any other value is kept.
    ''' </summary>
    Private LastSourceColSorted As Integer
    Private LastDestColSorted As Integer

    ''' <summary>
    ''' Controls of the method page. They get their size and text from the FLayoutRuleMethod
    ''' resources each time DisplayPropGroupMethod runs.
    ''' </summary>
    Private lblMethod As System.Windows.Forms.Label
    Private listRuleMethod As System.Windows.Forms.ListBox
    Private lblMethodDesc As System.Windows.Forms.Label
    Private chkCopyLatest As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private lblMethodCompareOptions As System.Windows.Forms.Label
    Private comboWizCompareMethod As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private lblRootsDirections As System.Windows.Forms.Label
    ''' <summary>
    ''' A one-column, two-row table with the source list in row 0 and the destination list in row 1.
    ''' ExpandDestList depends on this row order.
    ''' </summary>
    Private layoutRoots As System.Windows.Forms.TableLayoutPanel

    ''' <summary>
    ''' Fills the method page. Methods are added as list items that each carry their RuleMethods
    ''' value. The item matching RuleRow.Method is then selected, and the checkbox and compare combo
    ''' are set from RuleRow.Flags. Any exception is reported through AssertDebugNotify and not
    ''' rethrown, so the page may be left partly filled.
    ''' </summary>
    Private Sub DisplayPropGroupMethod()
        Try
            Dim iRuleMethod As Integer
            Dim ValueListItem1 As Infragistics.Win.ValueListItem
            ' ApplyResources copies the stored properties for each control name given below from
            ' this type's resources onto the matching field.
            Dim oldResources As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleMethod))

            'reactivate the tooltips for all controls in this property page
            CType(comboWizCompareMethod, System.ComponentModel.ISupportInitialize).BeginInit()

            ' Clearing these properties lets the resource values, or the parent's ambient values
            ' such as font, decide them.
            listRuleMethod.AccessibleDescription = Nothing
            oldResources.ApplyResources(listRuleMethod, "listRuleMethod")
            listRuleMethod.BackColor = System.Drawing.SystemColors.Window
            listRuleMethod.BackgroundImage = Nothing
            listRuleMethod.Cursor = System.Windows.Forms.Cursors.Default
            listRuleMethod.Font = Nothing
            listRuleMethod.ForeColor = System.Drawing.SystemColors.WindowText
            listRuleMethod.MultiColumn = True
            listRuleMethod.Name = "listRuleMethod"
            ' The list is sorted, so the index Items.Add returns is the item's place after
            ' sorting. That is why each SetItemData below uses the returned index and not a
            ' running count.
            listRuleMethod.Sorted = True
            ToolTip.SetToolTip(listRuleMethod, oldResources.GetString("listRuleMethod.ToolTip"))

            lblMethod.AccessibleDescription = Nothing
            lblMethod.AccessibleName = Nothing
            oldResources.ApplyResources(lblMethod, "lblMethod")
            lblMethod.BackColor = System.Drawing.Color.Transparent
            lblMethod.Cursor = System.Windows.Forms.Cursors.Default
            lblMethod.Font = Nothing
            lblMethod.ForeColor = System.Drawing.SystemColors.ControlText
            lblMethod.Name = "lblMethod"
            ToolTip.SetToolTip(lblMethod, oldResources.GetString("lblMethod.ToolTip"))

            lblMethodDesc.AccessibleDescription = Nothing
            oldResources.ApplyResources(lblMethodDesc, "lblMethodDesc")
            lblMethodDesc.BackColor = System.Drawing.Color.Transparent
            lblMethodDesc.Cursor = System.Windows.Forms.Cursors.Default
            lblMethodDesc.Font = Nothing
            lblMethodDesc.ForeColor = System.Drawing.SystemColors.ControlText
            lblMethodDesc.Name = "lblMethodDesc"
            ToolTip.SetToolTip(lblMethodDesc, oldResources.GetString("lblMethodDesc.ToolTip"))

            lblMethodCompareOptions.AccessibleDescription = Nothing
            lblMethodCompareOptions.AccessibleName = Nothing
            oldResources.ApplyResources(lblMethodCompareOptions, "lblMethodCompareOptions")
            lblMethodCompareOptions.BackColor = System.Drawing.Color.Transparent
            lblMethodCompareOptions.Font = Nothing
            lblMethodCompareOptions.Name = "lblMethodCompareOptions"
            ToolTip.SetToolTip(lblMethodCompareOptions, oldResources.GetString("lblMethodCompareOptions.ToolTip"))

            chkCopyLatest.AccessibleDescription = Nothing
            chkCopyLatest.AccessibleName = Nothing
            oldResources.ApplyResources(chkCopyLatest, "chkCopyLatest")
            chkCopyLatest.BackColor = System.Drawing.Color.Transparent
            chkCopyLatest.BackgroundImage = Nothing
            chkCopyLatest.Font = Nothing
            chkCopyLatest.Name = "chkCopyLatest"
            ToolTip.SetToolTip(chkCopyLatest, oldResources.GetString("chkCopyLatest.ToolTip"))
            chkCopyLatest.UseMnemonics = True


            comboWizCompareMethod.AccessibleDescription = Nothing

            oldResources.ApplyResources(comboWizCompareMethod, "comboWizCompareMethod")
            comboWizCompareMethod.BackgroundImage = Nothing
            comboWizCompareMethod.DropDownListWidth = -1
            comboWizCompareMethod.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
            comboWizCompareMethod.Font = Nothing

            comboWizCompareMethod.Name = "comboWizCompareMethod"
            ToolTip.SetToolTip(comboWizCompareMethod, oldResources.GetString("comboWizCompareMethod.ToolTip"))

            ' Closes the BeginInit above. The combo's property changes made in between are applied
            ' together here.
            CType(comboWizCompareMethod, System.ComponentModel.ISupportInitialize).EndInit()
            PropParentClass.ActivateToolTips(oldResources)

            ' A restore relationship overrides the archive choice. For example, with
            ' ArchivePathExists True and IsRestoreRel True the topic ends as "106".
            If ArchivePathExists Then
                HelpWizTopicId = "99"
            Else
                HelpWizTopicId = "21"
            End If

            If IsRestoreRel Then
                HelpWizTopicId = "106"
            End If

            listRuleMethod.Visible = True
            lblMethod.Visible = True
            lblMethodDesc.Visible = True
            lblMethodCompareOptions.Visible = True


            ' These visibilities are provisional. MethodDescription, called further down, hides
            ' the checkbox and combo again and shows them only for the methods that use them.
            chkCopyLatest.Visible = True
            comboWizCompareMethod.Visible = False

            With listRuleMethod
                'Clone and Sync clone list
                If UBound(RootPathRows) > 0 Then
                    If Not IsRestoreRel Then
                        If ArchivePathExists Then
                            ' MethodName gets ArchivePathExists, so the shown name can differ with
                            ' an archive path. The lookup with FindStringExact further down passes
                            ' the same flag, so the two texts match.
                            iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Backup, ArchivePathExists))
                            ' SetItemData ties the RuleMethods value to the item, so the chosen
                            ' method can be read back whatever the sorted position.
                            VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Backup)
                        Else
                            If cSPI.SPI_ProductId = ProductIds.eProDriveProduct Then
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.ReadOnCETARG, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.ReadOnCETARG)
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.CrcOnCETARG, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.CrcOnCETARG)
                            Else
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Synchronize_Clone, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Synchronize_Clone)
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Contribute_Clone, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Contribute_Clone)
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Contribute_Clone_Resolve_Conflicts, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Contribute_Clone_Resolve_Conflicts)
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Mirror_Clone_Select_Paths_to_Delete, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Mirror_Clone_Select_Paths_to_Delete)
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination)
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Filter, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Filter)
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Mirror_Clone_Extended, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Mirror_Clone_Extended)
                                If cSPI.SPI_ProductId = ProductIds.eProDriveProduct Then
                                    iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.ReadOnCETARG, False))
                                    VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.ReadOnCETARG)
                                    iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.CrcOnCETARG, False))
                                    VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.CrcOnCETARG)
                                End If
                                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.Bidirectional_hold_on_conflict, False))
                                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.Bidirectional_hold_on_conflict)
                            End If
                        End If
                    Else
                        ' A restore relationship offers only the three restore methods, plus the
                        ' two entries added in every case below.
                        iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.RestoreBU, False))
                        VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.RestoreBU)
                        iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.RestoreMR, False))
                        VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.RestoreMR)
                        iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.RestoreMS, False))
                        VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.RestoreMS)
                    End If
                End If

                ' These two methods are added whatever the root count or relationship type.
                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.BackupRestoreSet, ArchivePathExists))
                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.BackupRestoreSet)
                iRuleMethod = .Items.Add(cSyncCommon.MethodName(RuleMethods.PreserveFileInfo, ArchivePathExists))
                VB6.SetItemData(listRuleMethod, iRuleMethod, RuleMethods.PreserveFileInfo)

            End With

            With comboWizCompareMethod
                ' The item order matters: index 0 is STRESOLVEDEFAULTLATEST, 1 is value 0, and 2
                ' is STRESOLVEDEFAULTOLDEST. The selection code below picks indices 0, 1 and 2 by
                ' this order.
                ValueListItem1 = .Items.Add(RulesFlags.STRESOLVEDEFAULTLATEST, SPI_Msg(2106))
                ValueListItem1 = .Items.Add(0, SPI_Msg(2111))
                ValueListItem1 = .Items.Add(RulesFlags.STRESOLVEDEFAULTOLDEST, SPI_Msg(2107))

                .SelectedIndex = 0
            End With

            ' MethodDescription both returns the text and sets the visibility of chkCopyLatest,
            ' the compare combo and its label for the stored method.
            With RuleRow
                'UPGRADE_WARNING: Couldn't resolve default property of object lblMethodDesc.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                lblMethodDesc.Text = MethodDescription(.Method, chkCopyLatest, comboWizCompareMethod, lblMethodCompareOptions)
                ' Method 0 means no method is chosen yet, so the list is left with no selection.
                If .Method = 0 Then
                    listRuleMethod.SelectedIndex = -1
                Else
                    ' FindStringExact returns -1 when the stored method's name is not among the
                    ' items offered above. In that case nothing is selected.
                    listRuleMethod.SelectedIndex = listRuleMethod.FindStringExact(cSyncCommon.MethodName(CType(.Method, SyncCommonLib.SyncCommon.RuleMethods), ArchivePathExists))
                    If .Method = RuleMethods.Bidirectional_hold_on_conflict Then
                        ' When both bits are set, latest wins. For example, Flags holding both
                        ' bits selects index 0; Flags holding neither selects index 1.
                        If .Flags And RulesFlags.STRESOLVEDEFAULTLATEST Then
                            comboWizCompareMethod.SelectedIndex = 0
                        ElseIf .Flags And RulesFlags.STRESOLVEDEFAULTOLDEST Then
                            comboWizCompareMethod.SelectedIndex = 2
                        Else
                            comboWizCompareMethod.SelectedIndex = 1
                        End If
                        ' The tooltip repeats the chosen option, since the combo may be too narrow
                        ' to show it fully.
                        ToolTip.SetToolTip(comboWizCompareMethod, comboWizCompareMethod.Text)
                    End If
                End If
                ' The checkbox follows the STRESOLVEDEFAULT bit whatever the method, even when
                ' MethodDescription has hidden it.
                chkCopyLatest.Checked = ((.Flags And RulesFlags.STRESOLVEDEFAULT) <> 0)
            End With

            ' In wizard mode the page sets the frame caption, keeps Finish disabled and puts focus
            ' on the method list.
            If m_AsWizard Then
                With frmWizard
                    .framePropContainer.Text = SPI_Msg(1236)
                    .Finish = False
                End With
                PropParentClass.FocusControl = listRuleMethod
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a method number to its description by joining SPI_Msg strings, and shows only the
    ''' option controls that method needs. All three controls are hidden first, so switching methods
    ''' never leaves a previous method's options showing. Numbers not listed return an empty string.
    ''' The parameters are ByRef but are not reassigned; only the controls' properties change.
    ''' </summary>
    Private Function MethodDescription(ByRef MethodNumber As Short, ByRef ResolveCheckBox As Infragistics.Win.UltraWinEditors.UltraCheckEditor, ByRef CompareType As Infragistics.Win.UltraWinEditors.UltraComboEditor, ByRef lblCompareType As Label) As String
        ResolveCheckBox.Visible = False
        CompareType.Visible = False
        lblCompareType.Visible = False
        Select Case MethodNumber
            Case 0
                MethodDescription = SPI_Msg(3027)
            Case 1
                ' Method 1 has two texts, chosen by whether an archive path exists.
                If ArchivePathExists Then
                    MethodDescription = SPI_Msg(3028)
                Else
                    MethodDescription = SPI_Msg(3029)
                End If
            Case 2
                ' Methods 2 and 3 are the only ones that show the resolve checkbox. Their
                ' descriptions end with the same message, 3031.
                ResolveCheckBox.Visible = True
                MethodDescription = SPI_Msg(3030) & SPI_Msg(3031)
            Case 3
                ResolveCheckBox.Visible = True
                MethodDescription = SPI_Msg(3032) & SPI_Msg(3033) & _
                                         SPI_Msg(3031)
            Case 4
                MethodDescription = SPI_Msg(3034)
            Case 5
                MethodDescription = SPI_Msg(3035)
            Case 6
                MethodDescription = SPI_Msg(3036) & SPI_Msg(3037) & _
                                        SPI_Msg(3038) & _
                                        SPI_Msg(3039)
            Case 7
                MethodDescription = SPI_Msg(3040)
            Case 8
                MethodDescription = SPI_Msg(1337)
            Case 9
                MethodDescription = SPI_Msg(3034) & SPI_Msg(3041)
            Case 10
                MethodDescription = SPI_Msg(2115)
                ' Method 10 is the only one that shows the compare combo and its label.
                CompareType.Visible = True
                lblCompareType.Visible = True
            Case 11
                MethodDescription = SPI_Msg(3042)
            Case 12
                'Restore Most Recent
                MethodDescription = SPI_Msg(3043) & SPI_Msg(3044)
            Case 13
                'Restore Most Similar
                MethodDescription = SPI_Msg(3045) & SPI_Msg(3046)

            ' Methods 14 and 15 reuse the texts of methods 5 and 4.
            Case 14
                MethodDescription = SPI_Msg(3035)
            Case 15
                MethodDescription = SPI_Msg(3034)

            Case Else
                MethodDescription = ""
        End Select
    End Function

    ''' <summary>
    ''' Fills the roots page. It lays out both list views and the table from FLayoutRuleRoots
    ''' resources, then fills the source list according to RuleRow.Method. Next it collects the
    ''' destination root numbers from RulePathsRows and fills the destination list, with a leading
    ''' entry for the source. Both lists are disabled when the user lacks ModifySyncs. Exceptions
    ''' are reported, not rethrown.
    ''' </summary>
    Private Sub DisplayPropGroupRoots()
        Try
            'Fills lvwSourcePaths, lvwDestinationPaths, layoutRoots, lblRootsDirections
            Dim RootPath, SourceHdrText As String
            Dim lvwColWidths() As Integer
            Dim iRoot, jRoot As Integer

            Dim ListItem1 As ListViewItem

            Dim ColumnHeader1 As System.Windows.Forms.ColumnHeader
            Dim oldResources As New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleRoots))

            ' Layout is suspended while the table's rows and child controls are rebuilt.
            ' ResumeLayout(False) below resumes without forcing an immediate layout pass.
            layoutRoots.SuspendLayout()

            lvwDestinationPaths.AccessibleDescription = Nothing
            oldResources.ApplyResources(lvwDestinationPaths, "lvwDestinationPaths")
            lvwDestinationPaths.Activation = System.Windows.Forms.ItemActivation.OneClick
            lvwDestinationPaths.BackgroundImage = Nothing
            lvwDestinationPaths.CheckBoxes = True
            lvwDestinationPaths.Font = Nothing
            lvwDestinationPaths.FullRowSelect = True
            lvwDestinationPaths.MultiSelect = False
            lvwDestinationPaths.Name = "lvwDestinationPaths"
            ToolTip.SetToolTip(lvwDestinationPaths, oldResources.GetString("lvwDestinationPaths.ToolTip"))
            lvwDestinationPaths.UseCompatibleStateImageBehavior = False
            lvwDestinationPaths.View = System.Windows.Forms.View.Details

            lvwSourcePaths.AccessibleDescription = Nothing
            oldResources.ApplyResources(lvwSourcePaths, "lvwSourcePaths")
            lvwSourcePaths.Activation = System.Windows.Forms.ItemActivation.OneClick
            lvwSourcePaths.BackgroundImage = Nothing
            lvwSourcePaths.CheckBoxes = True
            lvwSourcePaths.Font = Nothing
            lvwSourcePaths.FullRowSelect = True
            lvwSourcePaths.MultiSelect = False
            lvwSourcePaths.Name = "lvwSourcePaths"
            ToolTip.SetToolTip(lvwSourcePaths, oldResources.GetString("lvwSourcePaths.ToolTip"))
            lvwSourcePaths.UseCompatibleStateImageBehavior = False
            lvwSourcePaths.View = System.Windows.Forms.View.Details


            lblRootsDirections.AccessibleDescription = Nothing
            oldResources.ApplyResources(lblRootsDirections, "lblRootsDirections")
            lblRootsDirections.BackColor = System.Drawing.Color.Transparent
            lblRootsDirections.Cursor = System.Windows.Forms.Cursors.Default
            lblRootsDirections.Font = Nothing
            lblRootsDirections.ForeColor = System.Drawing.SystemColors.ControlText
            lblRootsDirections.Name = "lblRootsDirections"
            ToolTip.SetToolTip(lblRootsDirections, oldResources.GetString("lblRootsDirections.ToolTip"))

            layoutRoots.AccessibleDescription = Nothing
            layoutRoots.AccessibleName = Nothing
            oldResources.ApplyResources(layoutRoots, "layoutRoots")
            ' The layout's table (a setting Mono's resources cannot carry): source row above destination row.
            layoutRoots.ColumnCount = 1 : layoutRoots.RowCount = 2 : layoutRoots.RowStyles.Clear()
            ' Two equal percent rows, so each list gets half the height until ExpandDestList sets
            ' them to 0 and 100.
            layoutRoots.RowStyles.Add(New RowStyle(SizeType.Percent, 50)) : layoutRoots.RowStyles.Add(New RowStyle(SizeType.Percent, 50))
            layoutRoots.BackColor = System.Drawing.Color.Transparent
            layoutRoots.BackgroundImage = Nothing
            layoutRoots.Controls.Add(Me.lvwSourcePaths, 0, 0)
            layoutRoots.Controls.Add(Me.lvwDestinationPaths, 0, 1)
            layoutRoots.Font = Nothing
            layoutRoots.Name = "layoutRoots"
            ToolTip.SetToolTip(layoutRoots, oldResources.GetString("layoutRoots.ToolTip"))

            layoutRoots.ResumeLayout(False)
            PropParentClass.ActivateToolTips((oldResources))

            lvwDestinationPaths.Visible = True
            lvwSourcePaths.Visible = True
            lblRootsDirections.Visible = True
            layoutRoots.Visible = True
            ' HelpTopicId and HelpWizTopicId are set together. A restore relationship then
            ' replaces only HelpTopicId, so the wizard topic keeps the archive or non-archive
            ' value.
            If ArchivePathExists Then
                HelpWizTopicId = "98"
                HelpTopicId = "98"
            Else
                HelpWizTopicId = "22"
                HelpTopicId = "19"
            End If

            If IsRestoreRel Then
                HelpTopicId = "123"
            End If


            'This ComboBox has two data items: Source and Destinations
            With lvwSourcePaths
                ' Items and columns are cleared first, so showing the page again does not
                ' duplicate rows or headers.
                .Items.Clear()
                .Columns.Clear()

                ColumnHeader1 = .Columns.Add(SPI_Msg(2710), 145, HorizontalAlignment.Left)
                'UPGRADE_WARNING: Couldn't resolve default property of object ColumnHeader1.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                ColumnHeader1 = .Columns.Add(SPI_Msg(2722), 245, HorizontalAlignment.Left)

                .SmallImageList = fDesktop.Images16x16
                .LargeImageList = fDesktop.Images16x16

                ' Column widths are saved after the headers are recreated and passed to
                ' lvwAutoSizeColumns once the rows are in.
                lvwColWidths = cForms.lvwSaveHeaderWidths(lvwSourcePaths, True)

                ' Methods 2, 3, 7, 8 and 10 hide the source list through ExpandDestList and only
                ' set SourceHdrText, which becomes the first destination row. Methods 7 and 10
                ' still add one checked item with Tag 0 to the hidden source list. Every other
                ' method lists root paths as sources.
                Select Case RuleRow.Method
                    Case 2
                        lblRootsDirections.Text = "Specify each root path which should be synchronized to create identical copies. You cannot filter rules by root path but if a rule applies, it only affects the selected root paths. "
                        SourceHdrText = SPI_Msg(1343)
                        ExpandDestList()
                    Case 3
                        lblRootsDirections.Text = "Specify each root path which should be synchronized, without deleting, to create copies. You cannot filter rules by root path but if a rule applies, it only affects the selected root paths. "
                        SourceHdrText = SPI_Msg(1343)
                        ExpandDestList()
                    Case 7
                        ExpandDestList()
                        lblRootsDirections.Text = SPI_Msg(1346)
                        SourceHdrText = SPI_Msg(1347)
                        ListItem1 = .Items.Add(SourceHdrText)
                        ListItem1.Tag = 0
                        ListItem1.Checked = True
                    Case 8
                        ExpandDestList()
                        lblRootsDirections.Text = SPI_Msg(1348) & SPI_Msg(3769) & SPI_Msg(3770)
                        If ArchivePathExists Then
                            SourceHdrText = SPI_Msg(3047)
                        Else
                            SourceHdrText = SPI_Msg(1343)
                        End If
                    Case 10
                        ExpandDestList()
                        lblRootsDirections.Text = SPI_Msg(3048) & SPI_Msg(3769) & SPI_Msg(3770)
                        SourceHdrText = SPI_Msg(1343)
                        ListItem1 = .Items.Add(SPI_Msg(1344))
                        ListItem1.Tag = 0
                        ListItem1.Checked = True
                    Case Else
                        If RuleRow.Method = RuleMethods.Mirror_Clone_Extended AndAlso ArchivePathExists Then
                            SourceHdrText = SPI_Msg(3049)
                        Else
                            SourceHdrText = SPI_Msg(1350)
                        End If
                        ' Bit 512 of a root's Flags splits the roots. The restore methods list
                        ' only roots with the bit set, and every other method lists only roots
                        ' without it.
                        For iRoot = 0 To UBound(RootPathRows)
                            If RuleRow.Method = RuleMethods.RestoreMR OrElse RuleRow.Method = RuleMethods.RestoreMS OrElse RuleRow.Method = RuleMethods.RestoreBU Then
                                ' The empty Then branch lets roots with the bit through; only
                                ' those without it are skipped.
                                If RootPathRows(iRoot).Flags And 512 Then
                                Else
                                    Continue For
                                End If
                            Else
                                If RootPathRows(iRoot).Flags And 512 Then
                                    Continue For
                                End If
                            End If

                            RootPath = ServerSet(RootPathRows(iRoot).AgentId).DisplayName
                            If RootPathRows(iRoot).Flags And 512 Then
                                ' Image index 24 from fDesktop.Images16x16 is used for roots with
                                ' bit 512, and 18 for the rest.
                                ListItem1 = .Items.Add(RootPath, 24)
                            Else
                                ListItem1 = .Items.Add(RootPath, 18)
                            End If
                            ListItem1.SubItems.Add(RootPathRows(iRoot).RootPath)
                            ' Tag keeps the root number so a checked row can be mapped back to its
                            ' root. Only the row whose root equals SourceRootNum starts checked;
                            ' for example, with SourceRootNum 3 only root 3 is ticked.
                            ListItem1.Tag = RootPathRows(iRoot).RootNumber
                            ListItem1.Checked = (RootPathRows(iRoot).RootNumber = SourceRootNum)
                            ListItem1 = Nothing
                        Next
                End Select

                If LastSourceColSorted = 0 OrElse LastSourceColSorted = 2 Then
                    LastSourceColSorted = 2
                End If

                cForms.lvwAutoSizeColumns(lvwSourcePaths, True, True, lvwColWidths)

            End With

            ' Collects the root numbers of RulePathsRows entries whose Flags have bit 1 set,
            ' starting at index 1. For example, two such rows with roots 4 and 7 give destRoots(1)
            ' = 4 and destRoots(2) = 7.
            Dim numDestRoots As Integer = 0
            Dim destRoots(1) As Integer
            With RuleRow
                For iRoot = 0 To UBound(RulePathsRows)
                    If RulePathsRows(iRoot).Flags And 1 Then
                        numDestRoots += 1
                        ReDim Preserve destRoots(numDestRoots)
                        destRoots(numDestRoots) = RulePathsRows(iRoot).RootNumber
                    End If

                Next
            End With

            With lvwDestinationPaths
                .Items.Clear()
                .Columns.Clear()

                ColumnHeader1 = .Columns.Add(SPI_Msg(2710), 120, HorizontalAlignment.Left)
                'UPGRADE_WARNING: Couldn't resolve default property of object ColumnHeader1.Text. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                ColumnHeader1 = .Columns.Add(SPI_Msg(2731), 245, HorizontalAlignment.Left)

                .SmallImageList = fDesktop.Images16x16
                .LargeImageList = fDesktop.Images16x16
                lvwColWidths = cForms.lvwSaveHeaderWidths(lvwDestinationPaths, True)

                ' The first destination row stands for the source side, labelled with
                ' SourceHdrText and tagged 0. It is checked only when STRESOLVESELECTEDROOTS is
                ' set.
                ListItem1 = .Items.Add(" ", 18)
                ListItem1.SubItems.Add(SourceHdrText)
                ListItem1.Tag = 0
                ListItem1.Checked = False


                ' For BackupRestoreSet the flag is forced on in RuleRow itself, so just showing
                ' this page changes the rule's flags.
                If RuleRow.Method = RuleMethods.BackupRestoreSet AndAlso _
                    (RuleRow.Flags And RulesFlags.STRESOLVESELECTEDROOTS) = 0 Then
                    With RuleRow
                        'UPGRADE_WARNING: Couldn't resolve default property of object .Flags. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        .Flags = .Flags Or RulesFlags.STRESOLVESELECTEDROOTS
                    End With
                End If
                If RuleRow.Flags And RulesFlags.STRESOLVESELECTEDROOTS Then
                    ListItem1.Checked = True
                End If

                ' BackupRestoreSet shows only the leading row; the root loop is skipped.
                If RuleRow.Method <> RuleMethods.BackupRestoreSet Then
                    For iRoot = 0 To UBound(RootPathRows)
                        ' Three filters on bit 512: restore methods, and methods 8 and 9, keep
                        ' only roots without the bit. With an archive path and the Backup method,
                        ' only roots with the bit are kept.
                        If Not (RuleRow.Method = RuleMethods.RestoreMR OrElse RuleRow.Method = RuleMethods.RestoreMS OrElse RuleRow.Method = RuleMethods.RestoreBU) OrElse (RootPathRows(iRoot).Flags And 512) = 0 Then
                            If Not (RuleRow.Method = 8 OrElse RuleRow.Method = 9) OrElse (RootPathRows(iRoot).Flags And 512) = 0 Then
                                If Not (ArchivePathExists AndAlso RuleRow.Method = RuleMethods.Backup AndAlso (RootPathRows(iRoot).Flags And 512) = 0) Then
                                    RootPath = ServerSet(RootPathRows(iRoot).AgentId).DisplayName
                                    ' A root found in destRoots is checked unless
                                    ' STRESOLVESELECTEDROOTS is set, and the GoTo skips the
                                    ' unchecked add below. For example, with destRoots holding 4
                                    ' and 7 and the flag clear, roots 4 and 7 are checked and all
                                    ' others unchecked.
                                    For jRoot = 0 To UBound(destRoots)
                                        If RootPathRows(iRoot).RootNumber = destRoots(jRoot) Then
                                            If RootPathRows(iRoot).Flags And 512 Then
                                                ListItem1 = .Items.Add(RootPath, 24)
                                            Else
                                                ListItem1 = .Items.Add(RootPath, 18)
                                            End If
                                            ListItem1.SubItems.Add(RootPathRows(iRoot).RootPath)
                                            ListItem1.Tag = RootPathRows(iRoot).RootNumber
                                            ListItem1.Checked = (0 = (RuleRow.Flags And RulesFlags.STRESOLVESELECTEDROOTS))
                                            GoTo BottomOfForLoop
                                        End If
                                    Next jRoot

                                    If RootPathRows(iRoot).Flags And 512 Then
                                        ListItem1 = .Items.Add(RootPath, 24)
                                    Else
                                        ListItem1 = .Items.Add(RootPath, 18)
                                    End If

                                    ListItem1.SubItems.Add(RootPathRows(iRoot).RootPath)
                                    ListItem1.Tag = RootPathRows(iRoot).RootNumber
                                    ListItem1.Checked = False
                                End If
                            End If
                        End If
' Reached after a matched root, an unmatched root, or a root dropped by the filters.
BottomOfForLoop:
                        ListItem1 = Nothing
                    Next

                End If

                ' Same sort-column rule as for the source list: 0 becomes 2, other values are
                ' kept.
                If LastDestColSorted = 0 OrElse LastDestColSorted = 2 Then
                    LastDestColSorted = 2
                End If
                cForms.lvwAutoSizeColumns(lvwDestinationPaths, True, True, lvwColWidths)

            End With
            If m_AsWizard Then
                With frmWizard
                    .framePropContainer.Text = SPI_Msg(2970)
                    .Finish = False
                End With
                ' Methods that hid the source list through ExpandDestList get focus on the
                ' destination list instead.
                If lvwSourcePaths.Visible Then
                    PropParentClass.FocusControl = lvwSourcePaths
                Else
                    PropParentClass.FocusControl = lvwDestinationPaths
                End If
            End If

            ' Without the ModifySyncs right the lists stay filled but cannot be changed.
            If (EffectiveRights And RoleRights.ModifySyncs) = 0 Then
                lvwSourcePaths.Enabled = False
                lvwDestinationPaths.Enabled = False
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the source list and gives row 1, the destination list, the full height. It relies on
    ''' the two percent rows created in DisplayPropGroupRoots, with source in row 0.
    ''' </summary>
    Private Sub ExpandDestList()
        lvwSourcePaths.Visible = False
        layoutRoots.RowStyles.Item(0).Height = 0
        layoutRoots.RowStyles.Item(1).Height = 100
    End Sub

End Class
