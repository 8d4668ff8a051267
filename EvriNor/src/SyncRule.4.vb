' Builds the date-filter property group of a sync rule and loads the rule's stored date bounds
' into it. DisplayPropGroupDates applies layout and text from the FLayoutRuleDates resources to
' the label, editor and option-set fields, shows them, and fills them from RuleRow's DateLow,
' DateHigh and DateRelative. It then calls EnablePropGroupDates, which enables only the editors
' that belong to the checked option. Last, it disables the inputs if the user lacks the
' ModifySyncs right. Both methods share the control fields and depend on them already holding
' instances.
#Region "Imports"

Imports SyncDBLib.DBTables
Imports System.ComponentModel
Imports Infragistics.Win

#End Region

Partial Friend Class SyncRule
    Implements _StdPropClass, IDisposable

    ''' <summary>
    ''' Controls of the date group. Range controls hold absolute from/to dates. Relative controls
    ''' hold a day count plus an hours:minutes time for each bound. Labels sit between or after the
    ''' editors and are enabled together with them.
    ''' </summary>
    Private lblDateFilter As Label
    ''' <summary>
    ''' optsDates carries two items with data values 0 and 1. optsDateRelative carries one item with
    ''' data value 2. They are separate option sets, so the loading code clears one (CheckedIndex
    ''' -1) whenever it checks the other.
    ''' </summary>
    Private optsDates As UltraWinEditors.UltraOptionSet
    Private optsDateRelative As UltraWinEditors.UltraOptionSet
    Private dtpRangeFrom As UltraWinEditors.UltraDateTimeEditor
    Private lblRangeAnd As Label
    Private dtpRangeTo As UltraWinEditors.UltraDateTimeEditor
    ''' <summary>
    ''' Day spinners for the relative bounds, limited to 0 through 9999 below.
    ''' </summary>
    Private nudRelativeFromDays As UltraWinEditors.UltraNumericEditor
    Private lblRelativeDays1 As Label
    Private dtpRelativeFromHrMin As UltraWinEditors.UltraDateTimeEditor
    Private lblRelativeHrsMins As Label
    Private lblRelativeAnd As Label
    Private nudRelativeToDays As UltraWinEditors.UltraNumericEditor
    Private lblRelativeDays2 As Label
    Private dtpRelativeToHrMin As UltraWinEditors.UltraDateTimeEditor
    Private lblRelativeAgo As Label

    ''' <summary>
    ''' Configures and shows the date controls, loads the rule's stored filter into them, then
    ''' applies enabling and permissions. Any exception, including one from a control field that
    ''' holds no instance, is caught and reported rather than raised to the caller.
    ''' </summary>
    Private Sub DisplayPropGroupDates()
        Try
            ' Resource keys match the control names, so each ApplyResources call pulls that
            ' control's layout and text from the FLayoutRuleDates resources.
            Dim resources As New ComponentModel.ComponentResourceManager( _
                    GetType(FLayoutRuleDates))
            Dim ValueListItem1 As New Infragistics.Win.ValueListItem
            Dim ValueListItem2 As New Infragistics.Win.ValueListItem
            Dim ValueListItem3 As New Infragistics.Win.ValueListItem

            ' Each editor and option set enters initialization mode here and leaves it in the
            ' matching EndInit calls after all its properties are set.
            CType(Me.dtpRangeFrom, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtpRangeTo, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtpRelativeToHrMin, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtpRelativeFromHrMin, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.nudRelativeFromDays, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.nudRelativeToDays, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.optsDates, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.optsDateRelative, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'lblRelativeHrsMins
            '
            resources.ApplyResources(Me.lblRelativeHrsMins, "lblRelativeHrsMins")
            Me.lblRelativeHrsMins.BackColor = System.Drawing.Color.Transparent
            Me.lblRelativeHrsMins.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRelativeHrsMins.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRelativeHrsMins.Name = "lblRelativeHrsMins"
            '
            'lblRelativeDays1
            '
            Me.lblRelativeDays1.BackColor = System.Drawing.Color.Transparent
            Me.lblRelativeDays1.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.lblRelativeDays1, "lblRelativeDays1")
            Me.lblRelativeDays1.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRelativeDays1.Name = "lblRelativeDays1"
            '
            'lblRelativeAgo
            '
            resources.ApplyResources(Me.lblRelativeAgo, "lblRelativeAgo")
            Me.lblRelativeAgo.BackColor = System.Drawing.Color.Transparent
            Me.lblRelativeAgo.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRelativeAgo.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRelativeAgo.Name = "lblRelativeAgo"
            '
            'lblRelativeDays2
            '
            Me.lblRelativeDays2.BackColor = System.Drawing.Color.Transparent
            Me.lblRelativeDays2.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.lblRelativeDays2, "lblRelativeDays2")
            Me.lblRelativeDays2.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRelativeDays2.Name = "lblRelativeDays2"
            '
            'lblRangeAnd
            '
            Me.lblRangeAnd.BackColor = System.Drawing.Color.Transparent
            Me.lblRangeAnd.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.lblRangeAnd, "lblRangeAnd")
            Me.lblRangeAnd.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRangeAnd.Name = "lblRangeAnd"
            '
            'lblRelativeAnd
            '
            Me.lblRelativeAnd.BackColor = System.Drawing.Color.Transparent
            Me.lblRelativeAnd.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.lblRelativeAnd, "lblRelativeAnd")
            Me.lblRelativeAnd.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRelativeAnd.Name = "lblRelativeAnd"
            '
            'lblDateFilter
            '
            resources.ApplyResources(Me.lblDateFilter, "lblDateFilter")
            Me.lblDateFilter.BackColor = System.Drawing.Color.Transparent
            Me.lblDateFilter.Name = "lblDateFilter"
            '
            'dtpRangeFrom
            '
            resources.ApplyResources(Me.dtpRangeFrom, "dtpRangeFrom")
            ' The {LOC} token lets the editor lay out the month, day and year parts using the
            ' current locale's order and separator.
            Me.dtpRangeFrom.MaskInput = "{LOC}mm/dd/yyyy"
            Me.dtpRangeFrom.Name = "dtpRangeFrom"
            '
            'dtpRangeTo
            '
            resources.ApplyResources(Me.dtpRangeTo, "dtpRangeTo")
            Me.dtpRangeTo.MaskInput = "{LOC}mm/dd/yyyy"
            Me.dtpRangeTo.Name = "dtpRangeTo"
            '
            'dtpRelativeToHrMin
            '
            resources.ApplyResources(Me.dtpRelativeToHrMin, "dtpRelativeToHrMin")
            Me.dtpRelativeToHrMin.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
            ' The time editors show only hours and minutes, so just the time of day of the
            ' assigned Date is visible. A space prompt character shows empty positions as blanks.
            ' SpinWrap makes spinning past the end of the range roll over instead of stopping.
            Me.dtpRelativeToHrMin.MaskInput = "{LOC}hh:mm"
            Me.dtpRelativeToHrMin.Name = "dtpRelativeToHrMin"
            Me.dtpRelativeToHrMin.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.dtpRelativeToHrMin.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
            Me.dtpRelativeToHrMin.SpinWrap = True
            '
            'dtpRelativeFromHrMin
            '
            resources.ApplyResources(Me.dtpRelativeFromHrMin, "dtpRelativeFromHrMin")
            Me.dtpRelativeFromHrMin.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
            Me.dtpRelativeFromHrMin.MaskInput = "{LOC}hh:mm"
            Me.dtpRelativeFromHrMin.Name = "dtpRelativeFromHrMin"
            Me.dtpRelativeFromHrMin.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.dtpRelativeFromHrMin.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
            Me.dtpRelativeFromHrMin.SpinWrap = True
            '
            'nudRelativeFromDays
            '
            resources.ApplyResources(Me.nudRelativeFromDays, "nudRelativeFromDays")
            ' Upper bound of 9999 matches the four-digit day counts the relative offsets can hold
            ' here.
            Me.nudRelativeFromDays.MaskInput = "{LOC}nn,nnn,nnn"
            Me.nudRelativeFromDays.MaxValue = 9999
            Me.nudRelativeFromDays.MinValue = 0
            Me.nudRelativeFromDays.Name = "nudRelativeFromDays"
            Me.nudRelativeFromDays.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.nudRelativeFromDays.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
            '
            'nudRelativeToDays
            '
            resources.ApplyResources(Me.nudRelativeToDays, "nudRelativeToDays")
            Me.nudRelativeToDays.MaskInput = "{LOC}nn,nnn,nnn"
            Me.nudRelativeToDays.MaxValue = 9999
            Me.nudRelativeToDays.MinValue = 0
            Me.nudRelativeToDays.Name = "nudRelativeToDays"
            Me.nudRelativeToDays.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.nudRelativeToDays.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
            '
            'optsDates
            '
            resources.ApplyResources(Me.optsDates, "optsDates")
            Me.optsDates.BackColor = System.Drawing.Color.Transparent
            Me.optsDates.BackColorInternal = System.Drawing.Color.Transparent
            Me.optsDates.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ' The data value identifies each option. Index 0 (value 0) is the sync-everything
            ' choice and index 1 (value 1) is the absolute range, as the loading code below uses
            ' them.
            ValueListItem1.DataValue = 0
            resources.ApplyResources(ValueListItem1, "ValueListItem1")
            ValueListItem1.ForceApplyResources = ""
            ValueListItem2.DataValue = 1
            resources.ApplyResources(ValueListItem2, "ValueListItem2")
            ValueListItem2.ForceApplyResources = ""
            Me.optsDates.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
            Me.optsDates.ItemSpacingVertical = 16
            Me.optsDates.MaxColumnWidth = 2000
            Me.optsDates.Name = "optsDates"
            Me.optsDates.TextIndentation = 4
            Me.optsDates.UseMnemonics = True
            '
            'optsDateRelative
            '
            resources.ApplyResources(Me.optsDateRelative, "optsDateRelative")
            Me.optsDateRelative.BackColor = System.Drawing.Color.Transparent
            Me.optsDateRelative.BackColorInternal = System.Drawing.Color.Transparent
            Me.optsDateRelative.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ' The relative option lives in its own option set with a single item, so its
            ' CheckedIndex is either 0 (checked) or -1 (cleared).
            ValueListItem3.DataValue = 2
            resources.ApplyResources(ValueListItem3, "ValueListItem3")
            ValueListItem3.ForceApplyResources = ""
            Me.optsDateRelative.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem3})
            Me.optsDateRelative.ItemSpacingVertical = 16
            Me.optsDateRelative.MaxColumnWidth = 2000
            Me.optsDateRelative.Name = "optsDateRelative"
            Me.optsDateRelative.TextIndentation = 4
            Me.optsDateRelative.UseMnemonics = True
            ' Ends the initialization started above, in the same order, after every property is
            ' assigned.
            CType(Me.dtpRangeFrom, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtpRangeTo, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtpRelativeToHrMin, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtpRelativeFromHrMin, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.nudRelativeFromDays, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.nudRelativeToDays, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.optsDates, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.optsDateRelative, System.ComponentModel.ISupportInitialize).EndInit()
            ' Tooltip texts come from the same resource set as the layout.
            Me.PropParentClass.ActivateToolTips(resources)
            ' The default help topic is set first and replaced only for restore relations.
            MSPIDesktop.HelpTopicId = "14"
            'Change help topic ID based on relation type
            If Me.IsRestoreRel Then
                MSPIDesktop.HelpTopicId = "117"
            End If

            'Show labels
            Me.lblRelativeHrsMins.Visible = True
            Me.lblRelativeDays1.Visible = True
            Me.lblRelativeAgo.Visible = True
            Me.lblRelativeDays2.Visible = True
            Me.lblRangeAnd.Visible = True
            Me.lblRelativeAnd.Visible = True
            Me.lblDateFilter.Visible = True

            'Show the date editors and option sets.
            Me.dtpRangeFrom.Visible = True
            Me.dtpRangeTo.Visible = True
            Me.dtpRelativeToHrMin.Visible = True
            Me.dtpRelativeFromHrMin.Visible = True
            Me.nudRelativeFromDays.Visible = True
            Me.nudRelativeToDays.Visible = True
            Me.optsDates.Visible = True
            Me.optsDateRelative.Visible = True


            'Set default values - will be overridden if relation is being modified. 
            With Me.RuleRow
                ' 1/1/1900 serves two roles. It is the marker for "no bound" in DateLow and
                ' DateHigh. It is also the zero point of the relative encoding, where a bound is
                ' stored as 1/1/1900 plus N days plus a time of day.
                Const defaultValue As Date = #1/1/1900#
                dtpRangeFrom.Value = #12/31/1959#
                dtpRangeTo.Value = #12/31/2099#
                nudRelativeFromDays.Value = 0
                nudRelativeToDays.Value = 0
                dtpRelativeFromHrMin.Value = defaultValue
                dtpRelativeToHrMin.Value = defaultValue

                'If Relation is existing one, display values from database relation rule.  This overrides default values.
                'There are three options here:
                '   Most common, sync all objects
                '   Sync files with modified dates after and/or before a specified date
                '   Sync files with modified dates relative to today
                If (.DateHigh = defaultValue AndAlso .DateLow = defaultValue) And Not .DateRelative Then
                    optsDates.CheckedIndex = 0
                    optsDateRelative.CheckedIndex = -1
                ElseIf .DateRelative Then
                    optsDates.CheckedIndex = -1 'Clear
                    optsDateRelative.CheckedIndex = 0
                    ' Decodes a relative low bound. For example, DateLow 1/11/1900 06:30 minus
                    ' 1/1/1900 is 10 days 6:30, so Days gives 10 for the spinner and the hh:mm
                    ' editor shows 06:30.
                    If .DateLow <> defaultValue Then
                        nudRelativeFromDays.Value = .DateLow.Subtract(defaultValue).Days
                        dtpRelativeFromHrMin.Value = .DateLow
                    End If
                    If .DateHigh <> defaultValue Then
                        ' 12/30/9999 is treated as an open upper bound and turned into the marker,
                        ' giving 0 days and 00:00. This assignment changes the row's own DateHigh,
                        ' not only what is displayed.
                        If .DateHigh = #12/30/9999# Then .DateHigh = defaultValue
                        nudRelativeToDays.Value = .DateHigh.Subtract(defaultValue).Days
                        dtpRelativeToHrMin.Value = .DateHigh
                    End If
                Else
                    ' Any non-relative rule with at least one bound set is shown as an absolute
                    ' range (index 1). Bounds left at the marker keep the defaults of 12/31/1959
                    ' and 12/31/2099.
                    optsDates.CheckedIndex = 1
                    optsDateRelative.CheckedIndex = -1 'Clear
                    If .DateLow <> defaultValue Then
                        dtpRangeFrom.Value = .DateLow
                    End If
                    If .DateHigh <> defaultValue Then
                        ' In range mode the open upper bound 12/30/9999 is shown as the default
                        ' 12/31/2099 and also written back into the row's DateHigh.
                        If .DateHigh = #12/30/9999# Then .DateHigh = #12/31/2099#
                        dtpRangeTo.Value = .DateHigh
                    End If
                End If

                ' Called only after both CheckedIndex values are set, so the enabled state matches
                ' the loaded option.
                Me.EnablePropGroupDates()
            End With
            ' Runs after EnablePropGroupDates so read-only users end with every input disabled,
            ' whatever option is checked. The labels keep the state EnablePropGroupDates gave
            ' them.
            If (Me.EffectiveRights And RoleRights.ModifySyncs) = 0 Then
                'read only permission
                Me.optsDates.Enabled = False
                Me.dtpRangeFrom.Enabled = False
                Me.dtpRangeTo.Enabled = False
                Me.optsDateRelative.Enabled = False
                Me.nudRelativeFromDays.Enabled = False
                Me.dtpRelativeFromHrMin.Enabled = False
                Me.nudRelativeToDays.Enabled = False
                Me.dtpRelativeToHrMin.Enabled = False
            End If

        Catch ex As Exception
            ' Failures are reported through the desktop's debug notifier with critical style, and
            ' the group may be left partly configured.
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses which controls accept input from optsDates.CheckedIndex alone. Index 0 disables
    ''' everything. Index 1 enables the range editors and disables the relative ones. Any other
    ''' index enables the relative editors. This works because the loading code clears optsDates to
    ''' -1 whenever the relative option is checked.
    ''' </summary>
    Private Sub EnablePropGroupDates()

        If optsDates.CheckedIndex = 0 Then
            dtpRangeFrom.Enabled = False
            lblRangeAnd.Enabled = False
            dtpRangeTo.Enabled = False
            nudRelativeFromDays.Enabled = False
            lblRelativeDays1.Enabled = False
            dtpRelativeFromHrMin.Enabled = False
            lblRelativeHrsMins.Enabled = False
            lblRelativeAnd.Enabled = False
            nudRelativeToDays.Enabled = False
            lblRelativeDays2.Enabled = False
            dtpRelativeToHrMin.Enabled = False
            lblRelativeAgo.Enabled = False
        ElseIf optsDates.CheckedIndex = 1 Then
            dtpRangeFrom.Enabled = True
            lblRangeAnd.Enabled = True
            dtpRangeTo.Enabled = True
            nudRelativeFromDays.Enabled = False
            lblRelativeDays1.Enabled = False
            dtpRelativeFromHrMin.Enabled = False
            lblRelativeHrsMins.Enabled = False
            lblRelativeAnd.Enabled = False
            nudRelativeToDays.Enabled = False
            lblRelativeDays2.Enabled = False
            dtpRelativeToHrMin.Enabled = False
            lblRelativeAgo.Enabled = False
        Else
            dtpRangeFrom.Enabled = False
            lblRangeAnd.Enabled = False
            dtpRangeTo.Enabled = False
            nudRelativeFromDays.Enabled = True
            lblRelativeDays1.Enabled = True
            dtpRelativeFromHrMin.Enabled = True
            lblRelativeHrsMins.Enabled = True
            lblRelativeAnd.Enabled = True
            nudRelativeToDays.Enabled = True
            lblRelativeDays2.Enabled = True
            dtpRelativeToHrMin.Enabled = True
            lblRelativeAgo.Enabled = True
        End If

    End Sub
End Class
