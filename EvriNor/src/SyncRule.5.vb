' Lays out and fills the attribute page of a sync rule's property panel. The page has check boxes
' that include or exclude files by attribute, check boxes that force attributes on or off for
' copies, and three option boxes. A single method does the work in a fixed order. It brackets
' every check box in an initialization block and suspends layout of the copy group, then applies
' localized properties and tooltips from the resource set tied to FLayoutRuleAttributes and closes
' the bracket. It then sets the help topic, makes every control visible, copies bits from the
' current rule row into the check boxes and, last, disables them when the user lacks the right to
' modify syncs. An exception stops the sequence where it occurs and is reported through the
' desktop's debug notifier.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports EvriNor.DB
Imports SyncDBLib.DBTables


Imports SPILicenseLib
Imports SPICommonLib
Imports SyncObjSecurityLib
Imports ObteLix
Imports EvriNor.MSPIDesktop
#End Region

Partial Friend Class SyncRule
    Implements _StdPropClass, IDisposable

#Region "Display Rule Attributes property Group"


    ''' <summary>
    ''' Builds the attribute property group in place on the existing control fields and then loads
    ''' it from RuleRow. It must run after those fields, ToolTip and PropParentClass exist, because
    ''' every step dereferences them. It can be called again: each pass reapplies resources, re-adds
    ''' the copy-group children, makes everything visible and reloads the check states from the row.
    ''' Nothing is returned; the outcome is the state of the controls.
    ''' </summary>
    Private Sub DisplayPropGroupAttributes()
        ' Holds the rule row only while its bit masks are copied into the check boxes; it is
        ' cleared again once the copying is done.
        Dim rc As SyncDBLib.DBTables.RelationRulesRow
        Try
            ' Resource keys are looked up against the FLayoutRuleAttributes resource set, so each
            ' key passed below, a control name or "name.ToolTip", must exist there under that
            ' spelling. A key that is absent simply leaves that property unchanged.
            Dim resources As New ComponentResourceManager(GetType(FLayoutRuleAttributes))

            ' Every check box gets BeginInit here and a matching EndInit in the block after the
            ' property settings, so property changes made in between are batched until
            ' initialization ends. A control added to this page must get both calls. CType throws
            ' if a control does not implement ISupportInitialize, and that exception goes to the
            ' Catch below.
            CType(chkIncludeDirectory, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeDirectory, System.ComponentModel.ISupportInitialize).BeginInit()
            ' Layout of the copy group stays suspended while nine controls are added to it and
            ' configured, so it is not recalculated after each Add. The matching ResumeLayout
            ' comes after the property block.
            grpIfCopied.SuspendLayout()
            CType(chkAttrOnCopies, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkForceOnReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkForceOffHidden, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkForceOnArchive, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkForceOffArchive, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkForceOnHidden, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkForceOffReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeOffline, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeOffline, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeSymLink, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeSymLink, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeIndexed, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeIndexed, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeNormal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeNormal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeSystem, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeArchive, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeHidden, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkIncludeReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeHidden, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeArchive, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkExcludeSystem, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkClearSourceArchive, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(chkUseFolderAttr, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'lblAttrDirectory
            '
            lblAttrDirectory.BackColor = System.Drawing.Color.Transparent
            ' In the label blocks the hard-coded colors and cursor are set before ApplyResources.
            ' A resource entry for one of these properties therefore overrides the value set in
            ' code.
            lblAttrDirectory.Cursor = System.Windows.Forms.Cursors.Default
            lblAttrDirectory.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblAttrDirectory, "lblAttrDirectory")
            Me.lblAttrDirectory.Name = "lblAttrDirectory"
            ' The tooltip text comes from the resource key "<control name>.ToolTip". Only some
            ' controls get a tooltip here; the force check boxes, several of the labels and the
            ' include and exclude boxes for ReadOnly, Hidden, System and Archive get none.
            Me.ToolTip.SetToolTip(Me.lblAttrDirectory, resources.GetString("lblAttrDirectory.ToolTip"))
            '
            'chkIncludeDirectory
            '
            Me.chkIncludeDirectory.BackColor = System.Drawing.Color.Transparent
            ' BackColorInternal is set to Transparent alongside BackColor on every check box in
            ' this method. A new check box should get both settings to match the others.
            Me.chkIncludeDirectory.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeDirectory, "chkIncludeDirectory")
            Me.chkIncludeDirectory.Name = "chkIncludeDirectory"
            Me.ToolTip.SetToolTip(Me.chkIncludeDirectory, resources.GetString("chkIncludeDirectory.ToolTip"))
            '
            'chkExcludeDirectory
            '
            Me.chkExcludeDirectory.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeDirectory.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeDirectory, "chkExcludeDirectory")
            Me.chkExcludeDirectory.Name = "chkExcludeDirectory"
            ' The Directory include and exclude boxes are paired the same way as the other
            ' attribute rows: one reads the include mask and the other the exclude mask, using the
            ' same attribute constant.
            Me.ToolTip.SetToolTip(Me.chkExcludeDirectory, resources.GetString("chkExcludeDirectory.ToolTip"))
            '
            'lblInclAttr
            '
            lblInclAttr.BackColor = System.Drawing.Color.Transparent
            lblInclAttr.Cursor = System.Windows.Forms.Cursors.Default
            lblInclAttr.ForeColor = System.Drawing.SystemColors.ControlText
            ' The include and exclude column headings receive their text and placement entirely
            ' from resources; only their color, cursor and tooltip are set in code.
            resources.ApplyResources(lblInclAttr, "lblInclAttr")
            Me.lblInclAttr.Name = "lblInclAttr"
            Me.ToolTip.SetToolTip(Me.lblInclAttr, resources.GetString("lblInclAttr.ToolTip"))
            '
            'lblExclAttr
            '
            lblExclAttr.BackColor = System.Drawing.Color.Transparent
            lblExclAttr.Cursor = System.Windows.Forms.Cursors.Default
            lblExclAttr.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblExclAttr, "lblExclAttr")
            Me.lblExclAttr.Name = "lblExclAttr"
            Me.ToolTip.SetToolTip(Me.lblExclAttr, resources.GetString("lblExclAttr.ToolTip"))

            ' Resources are applied to the group before its children are added. Adding a control
            ' to grpIfCopied.Controls moves it into this group from any earlier parent, so the two
            ' labels and seven check boxes end up inside the "if copied" box.
            resources.ApplyResources(grpIfCopied, "grpIfCopied")
            Me.grpIfCopied.Controls.Add(lblForceOff)
            Me.grpIfCopied.Controls.Add(Me.chkAttrOnCopies)
            Me.grpIfCopied.Controls.Add(lblForceOn)
            Me.grpIfCopied.Controls.Add(Me.chkForceOnReadOnly)
            Me.grpIfCopied.Controls.Add(Me.chkForceOffHidden)
            Me.grpIfCopied.Controls.Add(Me.chkForceOnArchive)
            Me.grpIfCopied.Controls.Add(Me.chkForceOffArchive)
            Me.grpIfCopied.Controls.Add(Me.chkForceOnHidden)
            Me.grpIfCopied.Controls.Add(Me.chkForceOffReadOnly)
            Me.grpIfCopied.Name = "grpIfCopied"
            ' The group itself is taken out of the tab order; its child check boxes keep their own
            ' tab stops.
            Me.grpIfCopied.TabStop = False
            Me.ToolTip.SetToolTip(Me.grpIfCopied, resources.GetString("grpIfCopied.ToolTip"))
            '
            'lblForceOff
            '
            lblForceOff.BackColor = System.Drawing.Color.Transparent
            lblForceOff.Cursor = System.Windows.Forms.Cursors.Default
            lblForceOff.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblForceOff, "lblForceOff")
            ' The Force Off and Force On labels head the two columns of force check boxes inside
            ' the group and get no tooltip.
            Me.lblForceOff.Name = "lblForceOff"
            '
            'chkAttrOnCopies
            '
            resources.ApplyResources(chkAttrOnCopies, "chkAttrOnCopies")
            ' For this box ApplyResources runs first, so the Transparent colors set here win over
            ' any color entry in the resources. This is the reverse of the order used for most
            ' other controls.
            Me.chkAttrOnCopies.BackColor = System.Drawing.Color.Transparent
            Me.chkAttrOnCopies.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkAttrOnCopies.Name = "chkAttrOnCopies"
            ' With UseMnemonics on, an ampersand in the resource text marks an access key instead
            ' of appearing as a literal character.
            Me.chkAttrOnCopies.UseMnemonics = True
            '
            'lblForceOn
            '
            lblForceOn.BackColor = System.Drawing.Color.Transparent
            lblForceOn.Cursor = System.Windows.Forms.Cursors.Default
            lblForceOn.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblForceOn, "lblForceOn")
            Me.lblForceOn.Name = "lblForceOn"
            '
            'chkForceOnReadOnly
            '
            Me.chkForceOnReadOnly.BackColor = System.Drawing.Color.Transparent
            Me.chkForceOnReadOnly.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkForceOnReadOnly, "chkForceOnReadOnly")
            ' The force check boxes exist only for ReadOnly, Hidden and Archive. The load step
            ' below likewise reads only those three bits from the force masks.
            Me.chkForceOnReadOnly.Name = "chkForceOnReadOnly"
            '
            'chkForceOffHidden
            '
            Me.chkForceOffHidden.BackColor = System.Drawing.Color.Transparent
            Me.chkForceOffHidden.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkForceOffHidden, "chkForceOffHidden")
            Me.chkForceOffHidden.Name = "chkForceOffHidden"
            '
            'chkForceOnArchive
            '
            Me.chkForceOnArchive.BackColor = System.Drawing.Color.Transparent
            Me.chkForceOnArchive.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkForceOnArchive, "chkForceOnArchive")
            Me.chkForceOnArchive.Name = "chkForceOnArchive"
            '
            'chkForceOffArchive
            '
            Me.chkForceOffArchive.BackColor = System.Drawing.Color.Transparent
            Me.chkForceOffArchive.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkForceOffArchive, "chkForceOffArchive")
            Me.chkForceOffArchive.Name = "chkForceOffArchive"
            '
            'chkForceOnHidden
            '
            Me.chkForceOnHidden.BackColor = System.Drawing.Color.Transparent
            Me.chkForceOnHidden.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkForceOnHidden, "chkForceOnHidden")
            Me.chkForceOnHidden.Name = "chkForceOnHidden"
            '
            'chkForceOffReadOnly
            '
            Me.chkForceOffReadOnly.BackColor = System.Drawing.Color.Transparent
            Me.chkForceOffReadOnly.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkForceOffReadOnly, "chkForceOffReadOnly")
            Me.chkForceOffReadOnly.Name = "chkForceOffReadOnly"
            '
            'chkExcludeOffline
            '
            Me.chkExcludeOffline.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeOffline.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeOffline, "chkExcludeOffline")
            Me.chkExcludeOffline.Name = "chkExcludeOffline"
            ' The Offline, SymLink and Indexed rows follow the same pattern as the other attribute
            ' rows, but each of their check boxes also gets a tooltip.
            Me.ToolTip.SetToolTip(Me.chkExcludeOffline, resources.GetString("chkExcludeOffline.ToolTip"))
            '
            'chkIncludeOffline
            '
            Me.chkIncludeOffline.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeOffline.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeOffline, "chkIncludeOffline")
            Me.chkIncludeOffline.Name = "chkIncludeOffline"
            Me.ToolTip.SetToolTip(Me.chkIncludeOffline, resources.GetString("chkIncludeOffline.ToolTip"))
            '
            'lblOffline
            '
            lblOffline.BackColor = System.Drawing.Color.Transparent
            lblOffline.Cursor = System.Windows.Forms.Cursors.Default
            lblOffline.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblOffline, "lblOffline")
            Me.lblOffline.Name = "lblOffline"
            Me.ToolTip.SetToolTip(Me.lblOffline, resources.GetString("lblOffline.ToolTip"))
            '
            'chkExcludeSymLink
            '
            Me.chkExcludeSymLink.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeSymLink.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeSymLink, "chkExcludeSymLink")
            Me.chkExcludeSymLink.Name = "chkExcludeSymLink"
            Me.ToolTip.SetToolTip(Me.chkExcludeSymLink, resources.GetString("chkExcludeSymLink.ToolTip"))
            '
            'chkIncludeSymLink
            '
            Me.chkIncludeSymLink.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeSymLink.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeSymLink, "chkIncludeSymLink")
            Me.chkIncludeSymLink.Name = "chkIncludeSymLink"
            ' The SymLink boxes are loaded from the reparse-point attribute bit, not from a
            ' separate link flag.
            Me.ToolTip.SetToolTip(Me.chkIncludeSymLink, resources.GetString("chkIncludeSymLink.ToolTip"))
            '
            'lblSymLink
            '
            lblSymLink.BackColor = System.Drawing.Color.Transparent
            lblSymLink.Cursor = System.Windows.Forms.Cursors.Default
            lblSymLink.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblSymLink, "lblSymLink")
            Me.lblSymLink.Name = "lblSymLink"
            Me.ToolTip.SetToolTip(Me.lblSymLink, resources.GetString("lblSymLink.ToolTip"))
            '
            'chkExcludeIndexed
            '
            Me.chkExcludeIndexed.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeIndexed.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeIndexed, "chkExcludeIndexed")
            Me.chkExcludeIndexed.Name = "chkExcludeIndexed"
            Me.ToolTip.SetToolTip(Me.chkExcludeIndexed, resources.GetString("chkExcludeIndexed.ToolTip"))
            '
            'chkIncludeIndexed
            '
            Me.chkIncludeIndexed.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeIndexed.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeIndexed, "chkIncludeIndexed")
            Me.chkIncludeIndexed.Name = "chkIncludeIndexed"
            ' The Indexed boxes are loaded from the not-content-indexed attribute bit.
            Me.ToolTip.SetToolTip(Me.chkIncludeIndexed, resources.GetString("chkIncludeIndexed.ToolTip"))
            '
            'lblIndexed
            '
            lblIndexed.BackColor = System.Drawing.Color.Transparent
            lblIndexed.Cursor = System.Windows.Forms.Cursors.Default
            lblIndexed.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblIndexed, "lblIndexed")
            Me.lblIndexed.Name = "lblIndexed"
            Me.ToolTip.SetToolTip(Me.lblIndexed, resources.GetString("lblIndexed.ToolTip"))
            '
            'lblAttrNormal
            '
            lblAttrNormal.BackColor = System.Drawing.Color.Transparent
            lblAttrNormal.Cursor = System.Windows.Forms.Cursors.Default
            lblAttrNormal.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblAttrNormal, "lblAttrNormal")
            Me.lblAttrNormal.Name = "lblAttrNormal"
            ' The Normal row carries a tooltip on its label and on both of its check boxes.
            Me.ToolTip.SetToolTip(Me.lblAttrNormal, resources.GetString("lblAttrNormal.ToolTip"))
            '
            'chkIncludeNormal
            '
            Me.chkIncludeNormal.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeNormal.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeNormal, "chkIncludeNormal")
            Me.chkIncludeNormal.Name = "chkIncludeNormal"
            Me.ToolTip.SetToolTip(Me.chkIncludeNormal, resources.GetString("chkIncludeNormal.ToolTip"))
            '
            'chkExcludeNormal
            '
            Me.chkExcludeNormal.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeNormal.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeNormal, "chkExcludeNormal")
            Me.chkExcludeNormal.Name = "chkExcludeNormal"
            Me.ToolTip.SetToolTip(Me.chkExcludeNormal, resources.GetString("chkExcludeNormal.ToolTip"))
            '
            'lblAttrArchive
            '
            lblAttrArchive.BackColor = System.Drawing.Color.Transparent
            lblAttrArchive.Cursor = System.Windows.Forms.Cursors.Default
            lblAttrArchive.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblAttrArchive, "lblAttrArchive")
            Me.lblAttrArchive.Name = "lblAttrArchive"
            Me.ToolTip.SetToolTip(Me.lblAttrArchive, resources.GetString("lblAttrArchive.ToolTip"))
            '
            'lblAttrReadOnly
            '
            lblAttrReadOnly.BackColor = System.Drawing.Color.Transparent
            lblAttrReadOnly.Cursor = System.Windows.Forms.Cursors.Default
            lblAttrReadOnly.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblAttrReadOnly, "lblAttrReadOnly")
            Me.lblAttrReadOnly.Name = "lblAttrReadOnly"
            Me.ToolTip.SetToolTip(Me.lblAttrReadOnly, resources.GetString("lblAttrReadOnly.ToolTip"))
            '
            'lblAttrHeader
            '
            resources.ApplyResources(lblAttrHeader, "lblAttrHeader")
            ' The header label has its resources applied before its colors and cursor are set, so
            ' the code values win for those three properties.
            Me.lblAttrHeader.BackColor = System.Drawing.Color.Transparent
            Me.lblAttrHeader.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblAttrHeader.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblAttrHeader.Name = "lblAttrHeader"
            '
            'lblAttrSystem
            '
            lblAttrSystem.BackColor = System.Drawing.Color.Transparent
            lblAttrSystem.Cursor = System.Windows.Forms.Cursors.Default
            lblAttrSystem.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblAttrSystem, "lblAttrSystem")
            ' The System and Hidden row labels get no tooltip.
            Me.lblAttrSystem.Name = "lblAttrSystem"
            '
            'lblAttrHidden
            '
            lblAttrHidden.BackColor = System.Drawing.Color.Transparent
            lblAttrHidden.Cursor = System.Windows.Forms.Cursors.Default
            lblAttrHidden.ForeColor = System.Drawing.SystemColors.ControlText
            resources.ApplyResources(lblAttrHidden, "lblAttrHidden")
            Me.lblAttrHidden.Name = "lblAttrHidden"
            '
            'chkIncludeSystem
            '
            Me.chkIncludeSystem.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeSystem.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeSystem, "chkIncludeSystem")
            ' The include boxes for System, Archive, Hidden and ReadOnly, and the matching exclude
            ' boxes below, receive only colors, resources and names.
            Me.chkIncludeSystem.Name = "chkIncludeSystem"
            '
            'chkIncludeArchive
            '
            Me.chkIncludeArchive.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeArchive.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeArchive, "chkIncludeArchive")
            Me.chkIncludeArchive.Name = "chkIncludeArchive"
            '
            'chkIncludeHidden
            '
            Me.chkIncludeHidden.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeHidden.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeHidden, "chkIncludeHidden")
            Me.chkIncludeHidden.Name = "chkIncludeHidden"
            '
            'chkIncludeReadOnly
            '
            Me.chkIncludeReadOnly.BackColor = System.Drawing.Color.Transparent
            Me.chkIncludeReadOnly.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkIncludeReadOnly, "chkIncludeReadOnly")
            Me.chkIncludeReadOnly.Name = "chkIncludeReadOnly"
            '
            'chkExcludeReadOnly
            '
            Me.chkExcludeReadOnly.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeReadOnly.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeReadOnly, "chkExcludeReadOnly")
            Me.chkExcludeReadOnly.Name = "chkExcludeReadOnly"
            '
            'chkExcludeHidden
            '
            Me.chkExcludeHidden.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeHidden.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeHidden, "chkExcludeHidden")
            Me.chkExcludeHidden.Name = "chkExcludeHidden"
            '
            'chkExcludeArchive
            '
            Me.chkExcludeArchive.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeArchive.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeArchive, "chkExcludeArchive")
            Me.chkExcludeArchive.Name = "chkExcludeArchive"
            '
            'chkExcludeSystem
            '
            Me.chkExcludeSystem.BackColor = System.Drawing.Color.Transparent
            Me.chkExcludeSystem.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(chkExcludeSystem, "chkExcludeSystem")
            Me.chkExcludeSystem.Name = "chkExcludeSystem"
            '
            'chkClearSourceArchive
            '
            resources.ApplyResources(chkClearSourceArchive, "chkClearSourceArchive")
            Me.chkClearSourceArchive.BackColor = System.Drawing.Color.Transparent
            Me.chkClearSourceArchive.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkClearSourceArchive.Name = "chkClearSourceArchive"
            ' This option gets mnemonics like the other two option boxes and, unlike most
            ' controls, has resources applied before its colors.
            Me.chkClearSourceArchive.UseMnemonics = True
            '
            'chkUseFolderAttr
            '
            resources.ApplyResources(chkUseFolderAttr, "chkUseFolderAttr")
            Me.chkUseFolderAttr.BackColor = System.Drawing.Color.Transparent
            Me.chkUseFolderAttr.BackColorInternal = System.Drawing.Color.Transparent
            ' Checked is set to True here as a design default. The load step later overwrites it
            ' from the rule's Flags2 value, so the default shows only when an exception ends the
            ' method before that load runs.
            Me.chkUseFolderAttr.Checked = True
            ' Checked and CheckState are both set so that the two stay consistent for the default.
            Me.chkUseFolderAttr.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkUseFolderAttr.Name = "chkUseFolderAttr"
            Me.ToolTip.SetToolTip(Me.chkUseFolderAttr, resources.GetString("chkUseFolderAttr.ToolTip"))
            Me.chkUseFolderAttr.UseMnemonics = True

            ' EndInit is called in the same order as BeginInit above; every box opened there is
            ' closed here.
            CType(chkIncludeDirectory, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeDirectory, System.ComponentModel.ISupportInitialize).EndInit()
            ' Passing False resumes layout of the copy group without forcing an immediate layout
            ' pass.
            grpIfCopied.ResumeLayout(False)
            CType(chkAttrOnCopies, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkForceOnReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkForceOffHidden, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkForceOnArchive, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkForceOffArchive, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkForceOnHidden, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkForceOffReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeOffline, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeOffline, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeSymLink, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeSymLink, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeIndexed, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeIndexed, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeNormal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeNormal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeSystem, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeArchive, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeHidden, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkIncludeReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeHidden, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeArchive, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkExcludeSystem, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkClearSourceArchive, System.ComponentModel.ISupportInitialize).EndInit()
            CType(chkUseFolderAttr, System.ComponentModel.ISupportInitialize).EndInit()


            ' Hands the same resource manager to the parent property class so that its tooltip
            ' handling works from the resource set used above.
            PropParentClass.ActivateToolTips(resources)

            ' Set help string to folder rule attributes
            MSPIDesktop.HelpTopicId = "12"
            ' The help topic is set to the folder-rule value first and replaced only when the rule
            ' is a restore relation, so the last assignment decides which topic is used.
            If IsRestoreRel Then
                ' Restore help string to folder rule attributes
                MSPIDesktop.HelpTopicId = "116"
            End If

            ' Every label, check box and the copy group are made visible unconditionally. Calling
            ' this method therefore undoes any hiding done elsewhere on these controls.
            lblAttrHeader.Visible = True
            lblForceOff.Visible = True
            lblForceOn.Visible = True
            lblAttrDirectory.Visible = True
            lblAttrArchive.Visible = True
            lblAttrSystem.Visible = True
            lblAttrHidden.Visible = True
            lblAttrReadOnly.Visible = True
            lblAttrNormal.Visible = True
            lblInclAttr.Visible = True
            lblExclAttr.Visible = True
            chkIncludeNormal.Visible = True
            chkIncludeSystem.Visible = True
            chkIncludeDirectory.Visible = True
            chkIncludeArchive.Visible = True
            chkIncludeHidden.Visible = True
            chkIncludeReadOnly.Visible = True
            chkExcludeReadOnly.Visible = True
            chkExcludeHidden.Visible = True
            chkExcludeArchive.Visible = True
            chkExcludeDirectory.Visible = True
            chkExcludeSystem.Visible = True
            chkExcludeNormal.Visible = True
            chkForceOnHidden.Visible = True
            chkForceOnArchive.Visible = True
            chkForceOnReadOnly.Visible = True
            chkForceOffHidden.Visible = True
            chkForceOffArchive.Visible = True
            chkForceOffReadOnly.Visible = True
            chkUseFolderAttr.Visible = True
            chkClearSourceArchive.Visible = True
            chkAttrOnCopies.Visible = True
            grpIfCopied.Visible = True
            chkIncludeOffline.Visible = True
            chkIncludeSymLink.Visible = True
            chkIncludeIndexed.Visible = True
            chkExcludeOffline.Visible = True
            chkExcludeSymLink.Visible = True
            chkExcludeIndexed.Visible = True
            lblOffline.Visible = True
            lblSymLink.Visible = True
            lblIndexed.Visible = True

            ' assign values
            rc = RuleRow

            ' Each box is checked when its attribute bit is set in the mask. The And gives an
            ' integer that converts to True when it is nonzero. For example, if IncludeAttr is
            ' READONLY Or HIDDEN, only the ReadOnly and Hidden include boxes end up checked; if
            ' IncludeAttr is zero, all nine are unchecked. An exception while reading the row ends
            ' the loading here, and the remaining boxes keep their earlier state.
            chkIncludeNormal.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_NORMAL)
            chkIncludeReadOnly.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_READONLY)
            chkIncludeHidden.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_HIDDEN)
            chkIncludeSystem.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_SYSTEM)
            chkIncludeDirectory.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_DIRECTORY)
            chkIncludeArchive.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_ARCHIVE)
            chkIncludeOffline.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_OFFLINE)
            chkIncludeSymLink.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_REPARSE_POINT)
            chkIncludeIndexed.Checked = (rc.IncludeAttr And SyncDBLib.FILE_ATTRIBUTE_NOT_CONTENT_INDEXED)

            ' The exclude mask is read with the same nine constants as the include mask. The two
            ' are read independently, so a bit set in both masks checks both boxes.
            chkExcludeNormal.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_NORMAL)
            chkExcludeReadOnly.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_READONLY)
            chkExcludeHidden.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_HIDDEN)
            chkExcludeSystem.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_SYSTEM)
            chkExcludeDirectory.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_DIRECTORY)
            chkExcludeArchive.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_ARCHIVE)
            chkExcludeOffline.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_OFFLINE)
            chkExcludeSymLink.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_REPARSE_POINT)
            chkExcludeIndexed.Checked = (rc.ExcludeAttr And SyncDBLib.FILE_ATTRIBUTE_NOT_CONTENT_INDEXED)

            ' Only the ReadOnly, Hidden and Archive bits of ForceAttrOn are shown. Any other bit
            ' in that mask has no check box here.
            chkForceOnReadOnly.Checked = (rc.ForceAttrOn And SyncDBLib.FILE_ATTRIBUTE_READONLY)
            chkForceOnHidden.Checked = (rc.ForceAttrOn And SyncDBLib.FILE_ATTRIBUTE_HIDDEN)
            chkForceOnArchive.Checked = (rc.ForceAttrOn And SyncDBLib.FILE_ATTRIBUTE_ARCHIVE)

            ' ForceAttrOff is decoded the same way as ForceAttrOn. A bit set in both masks checks
            ' both the on and the off box for that attribute.
            chkForceOffReadOnly.Checked = (rc.ForceAttrOff And SyncDBLib.FILE_ATTRIBUTE_READONLY)
            chkForceOffHidden.Checked = (rc.ForceAttrOff And SyncDBLib.FILE_ATTRIBUTE_HIDDEN)
            chkForceOffArchive.Checked = (rc.ForceAttrOff And SyncDBLib.FILE_ATTRIBUTE_ARCHIVE)

            ' The three option boxes come from single bits: &H4 and &H40 in Flags, and &H100000 in
            ' Flags2. For example, Flags = &H44 checks both the copies box and the clear-archive
            ' box, while Flags = &H4 checks only the copies box.
            chkAttrOnCopies.Checked = (rc.Flags And &H4)
            chkUseFolderAttr.Checked = (rc.Flags2 And &H100000)
            chkClearSourceArchive.Checked = (rc.Flags And &H40)
            ' Drops the local reference once every value has been copied into the controls.
            rc = Nothing

            ' Without the ModifySyncs bit in the user's effective rights, all 27 check boxes are
            ' disabled, so the page shows the rule but cannot change it. Labels and the group are
            ' not touched. When the right is present, Enabled is left as it already is.
            If ((EffectiveRights And RoleRights.ModifySyncs) = 0) Then
                chkIncludeNormal.Enabled = False
                chkExcludeNormal.Enabled = False
                chkIncludeReadOnly.Enabled = False
                chkExcludeReadOnly.Enabled = False
                chkForceOnReadOnly.Enabled = False
                chkForceOffReadOnly.Enabled = False
                chkIncludeHidden.Enabled = False
                chkExcludeHidden.Enabled = False
                chkForceOnHidden.Enabled = False
                chkForceOffHidden.Enabled = False
                chkIncludeSystem.Enabled = False
                chkExcludeSystem.Enabled = False
                chkIncludeArchive.Enabled = False
                chkExcludeArchive.Enabled = False
                chkForceOnArchive.Enabled = False
                chkForceOffArchive.Enabled = False
                chkIncludeDirectory.Enabled = False
                chkExcludeDirectory.Enabled = False
                chkAttrOnCopies.Enabled = False
                chkUseFolderAttr.Enabled = False
                chkClearSourceArchive.Enabled = False
                chkIncludeOffline.Enabled = False
                chkIncludeSymLink.Enabled = False
                chkIncludeIndexed.Enabled = False
                chkExcludeOffline.Enabled = False
                chkExcludeSymLink.Enabled = False
                chkExcludeIndexed.Enabled = False
            End If
        Catch exc As Exception
            ' Any exception, whether from a cast, a resource lookup or a row access, ends the
            ' method at that point and is reported as critical. Steps after the failure point are
            ' skipped; for example, the disabling by rights does not happen if an earlier step
            ' fails.
            MSPIDesktop.AssertDebugNotify(exc, "", MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
