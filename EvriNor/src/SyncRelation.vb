' Builds and fills the Performance, Preview, Rules and Schedules pages of a relation's property
' dialog. Each Display routine applies a resource layout to its controls and passes the resource
' manager to PropParentClass.ActivateToolTips. It then sets MSPIDesktop.HelpTopicId, using an
' alternate id when IsRestoreRel is set, and loads values from the cached RelationRow,
' RootPathsRows, RulesRows and SchedulesRows fields. Those fields and PropParentClass must be
' assigned before any page is displayed, because the routines use them directly. Each routine ends
' by disabling its editing controls when EffectiveRights lacks the FPSecurity.Update bit, and
' reports any exception through AssertDebugNotify instead of rethrowing it.
Option Strict Off
Option Explicit On

Imports SyncCommonLib
Imports SyncDBLib
Imports Infragistics.Win.UltraWinGrid
Imports SyncUtilLib
Imports SyncObjSecurityLib

Partial Class SyncRelation
    Implements _StdPropClass, IDisposable

#Region "Property Group: Performance - Objects"

    ''' <summary>
    ''' Parent property container; every page routine hands its resource manager to this object so
    ''' the page's tooltips become active.
    ''' </summary>
    Private PropParentClass As SyncProperties

    ''' <summary>
    ''' Remembered column index for the schedules list; DisplayPropGroupSchedules changes 0 to 1 and
    ''' leaves any other value as it was.
    ''' </summary>
    Private LastSchedColSorted As Integer

    ''' <summary>
    ''' Relation being edited. Its Flags bits, PriorityId, Compression, Encryption and
    ''' BusyScheduleId supply the values shown on the Performance, Preview and Rules pages.
    ''' </summary>
    Private RelationRow As DBTables.RelationRootsRow
    ''' <summary>
    ''' Root paths of the relation; the Performance page compares their AgentId values to decide
    ''' whether the compression, encryption and delta boxes stay enabled.
    ''' </summary>
    Private RootPathsRows As DBTables.RootPathsRow()
    ''' <summary>
    ''' Rules listed on the Rules page, one list item each, in array order.
    ''' </summary>
    Private RulesRows As DBTables.RelationRulesRow()
    ''' <summary>
    ''' Schedules listed on the Schedules page; an empty array produces a single placeholder item
    ''' instead.
    ''' </summary>
    Private SchedulesRows As DBTables.SchedulesRow()
    ''' <summary>
    ''' When True, every page switches MSPIDesktop.HelpTopicId to its alternate topic id.
    ''' </summary>
    Private IsRestoreRel As Boolean

#End Region

#Region "Controls"

    'Performance Properties Page
    Private chkUseCompression As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkEncryption As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkCRCValidation As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkVerifyAllCopies As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private comboPriority As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Private lblPriority As System.Windows.Forms.Label
    Private ToolTip As System.Windows.Forms.ToolTip

    Private chkDeltaLan As Infragistics.Win.UltraWinEditors.UltraCheckEditor

    'Preview Properties page
    Private framePreviewOptions As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Three-choice option set whose CheckedIndex 0, 1 or 2 is picked from bits 1 and 2 of
    ''' RelationRow.Flags.
    ''' </summary>
    Private optsPreview As Infragistics.Win.UltraWinEditors.UltraOptionSet

    'Rules Properties Page
    Private lblRuleOrder As System.Windows.Forms.Label
    ''' <summary>
    ''' Rules list; each item's Tag holds the rule's RuleNumber.
    ''' </summary>
    Private listRules As System.Windows.Forms.ListView
    ''' <summary>
    ''' Arrow buttons beside listRules; their images switch between the enabled and disabled arrow
    ''' indexes together with their Enabled state.
    ''' </summary>
    Private gcmdUp As Infragistics.Win.Misc.UltraButton
    Private gcmdDown As Infragistics.Win.Misc.UltraButton

    Private chkSaveMultiwayHistory As Infragistics.Win.UltraWinEditors.UltraCheckEditor

    'Schedules Properties page
    Private listSchedulesUsing As System.Windows.Forms.ListView

#End Region

#Region "Value Change Handlers - Support Functions"
    ''' <summary>
    ''' Lays out the Performance page, shows or hides controls by product, fills the priority combo,
    ''' loads check states from RelationRow, then applies the agent and rights restrictions in that
    ''' order.
    ''' </summary>
    Private Sub DisplayPropGroupPerformance()

        ' Stays False unless some root path without bit 2048 has a different AgentId from the
        ' first root path; it then becomes the Enabled value of the compression, encryption and
        ' delta boxes.
        Dim CommonRules As Boolean

        Try

            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationPerformance))
            ' BeginInit suspends each control's initialization while resource values are applied;
            ' the matching EndInit calls after the last control must run in the same group.
            CType(Me.chkDeltaLan, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkSaveMultiwayHistory, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkEncryption, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkCRCValidation, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkVerifyAllCopies, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.chkUseCompression, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'chkDeltaLan
            '
            Me.chkDeltaLan.BackColor = System.Drawing.Color.Transparent
            Me.chkDeltaLan.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(Me.chkDeltaLan, "chkDeltaLan")
            Me.chkDeltaLan.Name = "chkDeltaLan"
            Me.ToolTip.SetToolTip(Me.chkDeltaLan, resources.GetString("chkDeltaLan.ToolTip"))
            Me.chkDeltaLan.UseMnemonics = True
            '
            'chkSaveMultiwayHistory
            '
            Me.chkSaveMultiwayHistory.BackColor = System.Drawing.Color.Transparent
            Me.chkSaveMultiwayHistory.BackColorInternal = System.Drawing.Color.Transparent
            ' This default checked state is replaced from Flags bit 8192 only for non-Lite
            ' products; under the Lite product id the box is hidden and keeps this default.
            Me.chkSaveMultiwayHistory.Checked = True
            Me.chkSaveMultiwayHistory.CheckState = System.Windows.Forms.CheckState.Checked
            resources.ApplyResources(Me.chkSaveMultiwayHistory, "chkSaveMultiwayHistory")
            Me.chkSaveMultiwayHistory.Name = "chkSaveMultiwayHistory"
            Me.ToolTip.SetToolTip(Me.chkSaveMultiwayHistory, resources.GetString("chkSaveMultiwayHistory.ToolTip"))
            Me.chkSaveMultiwayHistory.UseMnemonics = True
            '
            'lblPriority
            '
            Me.lblPriority.BackColor = System.Drawing.Color.Transparent
            Me.lblPriority.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblPriority.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(Me.lblPriority, "lblPriority")
            Me.lblPriority.Name = "lblPriority"
            '
            'chkEncryption
            '
            resources.ApplyResources(Me.chkEncryption, "chkEncryption")
            Me.chkEncryption.BackColor = System.Drawing.Color.Transparent
            Me.chkEncryption.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkEncryption.Name = "chkEncryption"
            Me.chkEncryption.UseMnemonics = True
            '
            'chkCRCValidation
            '
            resources.ApplyResources(Me.chkCRCValidation, "chkCRCValidation")
            Me.chkCRCValidation.BackColor = System.Drawing.Color.Transparent
            Me.chkCRCValidation.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkCRCValidation.Name = "chkCRCValidation"
            Me.chkCRCValidation.UseMnemonics = True
            '
            'chkVerifyAllCopies
            '
            resources.ApplyResources(Me.chkVerifyAllCopies, "chkVerifyAllCopies")
            Me.chkVerifyAllCopies.BackColor = System.Drawing.Color.Transparent
            Me.chkVerifyAllCopies.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkVerifyAllCopies.Name = "chkVerifyAllCopies"
            Me.chkVerifyAllCopies.UseMnemonics = True
            '
            'comboPriority
            '
            resources.ApplyResources(Me.comboPriority, "comboPriority")
            Me.comboPriority.DropDownListWidth = -1
            Me.comboPriority.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
            Me.comboPriority.Name = "comboPriority"
            Me.comboPriority.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
            '
            'chkUseCompression
            '
            resources.ApplyResources(Me.chkUseCompression, "chkUseCompression")
            Me.chkUseCompression.BackColor = System.Drawing.Color.Transparent
            Me.chkUseCompression.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkUseCompression.Name = "chkUseCompression"
            Me.chkUseCompression.UseMnemonics = True
            CType(Me.chkDeltaLan, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkSaveMultiwayHistory, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkEncryption, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkCRCValidation, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkVerifyAllCopies, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.chkUseCompression, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(resources)

            MSPIDesktop.HelpTopicId = "4"
            If IsRestoreRel Then
                MSPIDesktop.HelpTopicId = "110"
            End If

            ' Outside the Lite product id all eight performance controls are shown; under Lite,
            ' encryption, compression, delta and multiway history are hidden.
            If SPIMsgManager.cSPI.SPI_ProductId <> SPICommonLib.SPICommon.ProductIds.SPI_ProductId_EvriNor_Lite Then

                Me.lblPriority.Visible = True
                Me.chkEncryption.Visible = True
                Me.chkCRCValidation.Visible = True
                Me.chkVerifyAllCopies.Visible = True
                Me.comboPriority.Visible = True
                Me.chkUseCompression.Visible = True
                Me.chkDeltaLan.Visible = True
                Me.chkSaveMultiwayHistory.Visible = True

            Else
                Me.lblPriority.Visible = True
                Me.chkCRCValidation.Visible = True
                Me.chkVerifyAllCopies.Visible = True
                Me.comboPriority.Visible = True
                Me.chkEncryption.Visible = False
                Me.chkUseCompression.Visible = False
                Me.chkDeltaLan.Visible = False
                Me.chkSaveMultiwayHistory.Visible = False
            End If

            With comboPriority

                Dim li As Infragistics.Win.ValueListItem

                ' Clearing first keeps repeated displays from duplicating items. The first item,
                ' data value 0 with message 7, is selected by default and stays selected when
                ' RelationRow.PriorityId matches no defined priority.
                .Items.Clear()

                li = .Items.Add((0), SPIMsgManager.SPI_Msg(7))
                .SelectedItem = li

                'Add Priorities
                Dim Prirow As DBTables.PriorityDefinitionsRow
                ' Each priority definition becomes an item keyed by PriorityId. For example, with
                ' PriorityId 3 and definitions 1, 2 and 3, the item for 3 ends up selected. If two
                ' rows share the id, the later one wins.
                For Each Prirow In MSPIDesktop.cSyncDBAccess.Tables.PriorityDefinitions.Rows
                    li = .Items.Add((Prirow.PriorityId), Prirow.PriorityName)
                    If RelationRow.PriorityId = Prirow.PriorityId Then
                        .SelectedItem = li
                    End If
                Next Prirow
            End With 'comboPriority

            'Determine whether the check boxes can be enabled / disabled.  If there is more than one agent
            'participating in the relation, then the user should still be able to set these check boxes. 
            'In effect, this will be a relation level override but each relation and agent is unique and 
            'it is unknown what to do for each one.  For this reason, the boxes will be left enabled.  
            Dim RootRow As DBTables.RootPathsRow
            For Each RootRow In RootPathsRows
                ' For example, with AgentIds 5, 5 and 7 and no root carrying bit 2048, the third
                ' root differs from the first, so CommonRules becomes True. A differing root that
                ' carries bit 2048 is skipped, and the first root always matches itself.
                If ((RootRow.Flags And 2048) = 0) AndAlso RootRow.AgentId <> RootPathsRows(0).AgentId Then
                    'There is more than one agent.  Set true so it doesn't disabled check boxes
                    CommonRules = True
                    Exit For
                End If
            Next 'RootRow

            ' Encryption, delta and multiway history are loaded only outside the Lite product id;
            ' under Lite these boxes are hidden and not read from the row.
            If SPIMsgManager.cSPI.SPI_ProductId <> SPICommonLib.SPICommon.ProductIds.SPI_ProductId_EvriNor_Lite Then
                If RelationRow.Encryption <> 0 Then
                    Me.chkEncryption.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    Me.chkEncryption.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If

                ' CBool of a masked value is True for any nonzero result, so only the named bit
                ' counts. For example, Flags = 520 (512 + 8) checks both the delta box and, below,
                ' the CRC box.
                chkDeltaLan.Checked = CBool(RelationRow.Flags And 512)
                chkSaveMultiwayHistory.Checked = CBool(RelationRow.Flags And 8192)
            End If

            ' Any nonzero Compression value checks the box.
            chkUseCompression.Checked = CBool(RelationRow.Compression)
            If (RelationRow.Flags And 8) <> 0 Then
                chkCRCValidation.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkCRCValidation.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
            chkVerifyAllCopies.Checked = CBool(RelationRow.Flags And 1024)
            ' With a single agent, CommonRules stays False and these three boxes are disabled even
            ' for users who hold update rights.
            chkEncryption.Enabled = CommonRules
            chkUseCompression.Enabled = CommonRules
            chkDeltaLan.Enabled = CommonRules

            'Disable property controls if SettingsRights is read
            If (CInt(EffectiveRights) And FPSecurity.Update) = 0 Then

                'User should be restricted from making any changes to settings
                Me.chkEncryption.Enabled = False
                Me.chkUseCompression.Enabled = False
                Me.chkVerifyAllCopies.Enabled = False
                Me.chkDeltaLan.Enabled = False
                Me.chkCRCValidation.Enabled = False
                Me.comboPriority.Enabled = False
                Me.chkSaveMultiwayHistory.Enabled = False

            End If

        Catch ex As Exception
            ' The exception is reported with critical style and swallowed, so the page may be left
            ' partly laid out or partly filled.
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the Preview page's frame and three-choice option set from resources, then selects
    ''' the choice that matches RelationRow.Flags.
    ''' </summary>
    Private Sub DisplayPropGroupPreview()

        Try

            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationPreview))
            Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
            Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
            ' Layout and initialization are suspended while items are built; ResumeLayout and
            ' EndInit follow once the three items have been added.
            Me.framePreviewOptions.SuspendLayout()
            CType(Me.optsPreview, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'framePreviewOptions
            '
            Me.framePreviewOptions.AccessibleDescription = Nothing
            Me.framePreviewOptions.AccessibleName = Nothing
            resources.ApplyResources(Me.framePreviewOptions, "framePreviewOptions")
            Me.framePreviewOptions.BackColor = System.Drawing.Color.Transparent
            Me.framePreviewOptions.BackgroundImage = Nothing
            Me.framePreviewOptions.Controls.Add(Me.optsPreview)
            Me.framePreviewOptions.Font = Nothing
            Me.framePreviewOptions.ForeColor = System.Drawing.SystemColors.ControlText
            Me.framePreviewOptions.Name = "framePreviewOptions"
            Me.framePreviewOptions.TabStop = False
            Me.ToolTip.SetToolTip(Me.framePreviewOptions, resources.GetString("framePreviewOptions.ToolTip"))
            '
            'optsPreview
            '
            Me.optsPreview.AccessibleDescription = Nothing
            Me.optsPreview.AccessibleName = Nothing
            resources.ApplyResources(Me.optsPreview, "optsPreview")
            Me.optsPreview.BackgroundImage = Nothing
            Me.optsPreview.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            Me.optsPreview.Font = Nothing
            ValueListItem1.DataValue = CType(0, Short)
            resources.ApplyResources(ValueListItem1, "ValueListItem1")
            ValueListItem2.DataValue = CType(1, Short)
            resources.ApplyResources(ValueListItem2, "ValueListItem2")
            ValueListItem3.DataValue = 2
            resources.ApplyResources(ValueListItem3, "ValueListItem3")
            ' Items are added in this order, so CheckedIndex 0, 1 and 2 refer to ValueListItem1, 2
            ' and 3 respectively.
            Me.optsPreview.Items.Add(ValueListItem1)
            Me.optsPreview.Items.Add(ValueListItem2)
            Me.optsPreview.Items.Add(ValueListItem3)
            Me.optsPreview.ItemSpacingVertical = 16
            Me.optsPreview.MaxColumnWidth = 2000
            Me.optsPreview.Name = "optsPreview"
            Me.optsPreview.TextIndentation = 4
            Me.ToolTip.SetToolTip(Me.optsPreview, resources.GetString("optsPreview.ToolTip"))
            Me.optsPreview.UseMnemonics = True
            Me.framePreviewOptions.ResumeLayout(False)
            CType(Me.optsPreview, System.ComponentModel.ISupportInitialize).EndInit()

            PropParentClass.ActivateToolTips(resources)

            'Set the help topic ID
            MSPIDesktop.HelpTopicId = "5"
            If IsRestoreRel Then
                MSPIDesktop.HelpTopicId = "111"
            End If

            Me.framePreviewOptions.Visible = True
            Me.optsPreview.Visible = True

            ' Set the radio button for the preview operated on.
            With RelationRow
                ' Bit 1 takes precedence over bit 2. For example, Flags = 3 selects index 0, Flags
                ' = 2 selects index 1, and a value with neither bit selects index 2.
                If (.Flags And 1) <> 0 Then
                    optsPreview.CheckedIndex = 0
                ElseIf (.Flags And 2) <> 0 Then
                    optsPreview.CheckedIndex = 1
                Else
                    optsPreview.CheckedIndex = 2
                End If
            End With

            ' Without update rights, only the option set is disabled; the frame stays enabled.
            If (CInt(EffectiveRights) And FPSecurity.Update) = 0 Then

                'User should be restricted from making any changes to settings
                Me.optsPreview.Enabled = False

            End If

        Catch ex As Exception
            ' Errors are reported and swallowed, like on the other pages.
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Lays out the Rules page, rebuilds listRules from RulesRows with three columns, auto-sizes
    ''' them, then locks the editor when a schedule is busy or the user lacks update rights.
    ''' </summary>
    Private Sub DisplayPropGroupRules()

        Dim lvItem As System.Windows.Forms.ListViewItem
        ' Column widths returned by lvwSaveHeaderWidths once the columns exist; they are passed
        ' back to lvwAutoSizeColumns after the rows are added.
        Dim WdthsOK() As Integer

        Try

            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationRules))
            resources.ApplyResources(Me.listRules, "listRules")
            Me.listRules.Activation = System.Windows.Forms.ItemActivation.OneClick
            Me.listRules.FullRowSelect = True
            Me.listRules.HideSelection = False
            Me.listRules.MultiSelect = False
            Me.listRules.Name = "listRules"
            Me.listRules.UseCompatibleStateImageBehavior = False
            Me.listRules.View = System.Windows.Forms.View.Details
            resources.ApplyResources(Me.lblRuleOrder, "lblRuleOrder")
            Me.lblRuleOrder.BackColor = System.Drawing.Color.Transparent
            Me.lblRuleOrder.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRuleOrder.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRuleOrder.Name = "lblRuleOrder"
            resources.ApplyResources(Me.gcmdUp, "gcmdUp")
            Me.gcmdUp.Name = "gcmdUp"
            resources.ApplyResources(Me.gcmdDown, "gcmdDown")
            Me.gcmdDown.Name = "gcmdDown"

            PropParentClass.ActivateToolTips(resources)


            Me.listRules.Visible = True
            Me.lblRuleOrder.Visible = True
            Me.gcmdUp.Visible = True
            Me.gcmdDown.Visible = True

            'Set the help topic ID
            MSPIDesktop.HelpTopicId = "6"
            If IsRestoreRel Then
                MSPIDesktop.HelpTopicId = "112"
            End If

            With listRules

                'Set the images for the list view
                .SmallImageList = MSPIDesktop.fDesktop.Images16x16
                .LargeImageList = MSPIDesktop.fDesktop.Images16x16

                'Clear the list view and set the columns
                .Items.Clear()
                .Columns.Clear()
                .HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Clickable

                ' These three headers match the item text and the two SubItems added per rule:
                ' label, method name and subdirectory.
                .Columns.Add(SPIMsgManager.SPI_Msg(1235), 150, System.Windows.Forms.HorizontalAlignment.Left)
                .Columns.Add(SPIMsgManager.SPI_Msg(1236), 150, System.Windows.Forms.HorizontalAlignment.Left)
                .Columns.Add(SPIMsgManager.SPI_Msg(1237), 150, System.Windows.Forms.HorizontalAlignment.Left)

                'get the column widths   
                WdthsOK = MSPIDesktop.cForms.lvwSaveHeaderWidths(listRules, True)

            End With 'listRules

            ' Add items for each rule.
            With RelationRow

                'Reset the up and down arrow
                Me.gcmdUp.ImageList = MSPIDesktop.fDesktop.Images16x16
                Me.gcmdUp.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowUp
                Me.gcmdDown.ImageList = MSPIDesktop.fDesktop.Images16x16
                Me.gcmdDown.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowDown

                Dim RulesRow As DBTables.RelationRulesRow
                For Each RulesRow In RulesRows

                    With RulesRow

                        ' The item text is message 1238 formatted with the rule number, and the
                        ' item uses image index 9. The Tag keeps RuleNumber so an item can be
                        ' traced back to its rule.
                        lvItem = listRules.Items.Add(SPIMsgManager.SPI_Msg(1238, RulesRow.RuleNumber.ToString), 9)
                        lvItem.Tag = RulesRow.RuleNumber
                        ' The stored Method value is cast to RuleMethods and turned into a display
                        ' name.
                        lvItem.SubItems.Add(MSPIDesktop.cSyncCommon.MethodName(CType(.Method, SyncCommon.RuleMethods), False))
                        lvItem.SubItems.Add(.SubDir)

                    End With 'RulesRow

                    lvItem = Nothing

                Next 'RulesRow

                'Get the display ratios so we can set up the listview properly
                MSPIDesktop.cForms.lvwAutoSizeColumns(listRules, True, True, WdthsOK)
                ' Selects the first rule when any exist; an empty list leaves nothing selected.
                If listRules.Items.Count > 0 Then
                    listRules.Items.Item(0).Selected = True
                End If

                'Disable the rules editor if necessary
                If .BusyScheduleId <> 0 Then
                    listRules.Enabled = False
                    gcmdUp.Enabled = False
                    gcmdDown.Enabled = False
                    gcmdUp.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowUpDisabled
                    gcmdDown.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowDownDisabled
                Else
                    EnableRuleArrows()
                End If

            End With

            ' This runs after EnableRuleArrows, so missing update rights always leave the list and
            ' arrows disabled.
            If (CInt(EffectiveRights) And FPSecurity.Update) = 0 Then

                'User should be restricted from making any changes to settings
                Me.listRules.Enabled = False

                Me.gcmdUp.Enabled = False
                Me.gcmdDown.Enabled = False
                Me.gcmdUp.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowUpDisabled
                Me.gcmdDown.Appearance.Image = MSPIDesktop.ImageIndexes.ArrowDownDisabled

            End If

        Catch ex As Exception
            ' Errors are reported and swallowed; the list may hold only some of the rules.
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Lays out the Schedules page and lists every schedule that uses the relation, adding a
    ''' placeholder row when there are none, then auto-sizes the single column.
    ''' </summary>
    Private Sub DisplayPropGroupSchedules()

        Dim lvItem As System.Windows.Forms.ListViewItem

        Try

            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationSchedules))
            Me.listSchedulesUsing.AccessibleDescription = Nothing
            resources.ApplyResources(Me.listSchedulesUsing, "listSchedulesUsing")
            Me.listSchedulesUsing.BackgroundImage = Nothing
            Me.listSchedulesUsing.Font = Nothing
            Me.listSchedulesUsing.MultiSelect = False
            Me.listSchedulesUsing.Name = "listSchedulesUsing"
            Me.ToolTip.SetToolTip(Me.listSchedulesUsing, resources.GetString("listSchedulesUsing.ToolTip"))
            Me.listSchedulesUsing.UseCompatibleStateImageBehavior = False

            PropParentClass.ActivateToolTips(resources)

            'Set the help topic ID
            MSPIDesktop.HelpTopicId = "7"
            If IsRestoreRel Then
                MSPIDesktop.HelpTopicId = "113"
            End If

            Me.listSchedulesUsing.Visible = True

            With listSchedulesUsing
                'Set the images for the list view
                .SmallImageList = MSPIDesktop.fDesktop.Images16x16
                .LargeImageList = MSPIDesktop.fDesktop.Images16x16

                'Clear the list view and set the columns
                .Items.Clear()
                .Columns.Clear()
                .HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Clickable
                ' The single column header is message 4086 under the Lite product id and message
                ' 2714 otherwise.
                If SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPI_ProductId_EvriNor_Lite Then
                    .Columns.Add(SPIMsgManager.SPI_Msg(4086), 150, System.Windows.Forms.HorizontalAlignment.Left)
                Else
                    .Columns.Add(SPIMsgManager.SPI_Msg(2714), 150, System.Windows.Forms.HorizontalAlignment.Left)
                End If

            End With 'listSchedulesUsing

            ' Add items for each schedule.
            Dim SchedulesRow As DBTables.SchedulesRow
            For Each SchedulesRow In SchedulesRows

                ' ScheduleType 0 gets image index 6 and any other type gets 5; each item's Tag
                ' carries its ScheduleId.
                If SchedulesRow.ScheduleType = 0 Then
                    lvItem = Me.listSchedulesUsing.Items.Add(SchedulesRow.ScheduleName, 6)
                Else
                    lvItem = Me.listSchedulesUsing.Items.Add(SchedulesRow.ScheduleName, 5)
                End If
                lvItem.Tag = SchedulesRow.ScheduleId

                lvItem = Nothing

            Next 'SchedulesRow

            ' With no schedules, one item showing message 171 is added with Tag 0 to mark that it
            ' is a placeholder rather than a schedule.
            If SchedulesRows.Length = 0 Then
                lvItem = Me.listSchedulesUsing.Items.Add(SPIMsgManager.SPI_Msg(171))
                lvItem.Tag = 0
                lvItem = Nothing

            End If

            ' Sort by name column if not already sorted.
            If LastSchedColSorted = 0 OrElse LastSchedColSorted = 1 Then
                LastSchedColSorted = 1
            End If

            'Set the column width
            MSPIDesktop.cForms.lvwAutoSizeColumns(listSchedulesUsing, True, True, Nothing)

        Catch ex As Exception
            ' Errors are reported and swallowed, consistent with the other page routines.
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

    End Sub
#End Region


End Class
