Partial Class FLayoutRuleAttributes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents lblAttrHeader As System.Windows.Forms.Label
    Public WithEvents lblForceOff As System.Windows.Forms.Label
    Public WithEvents lblForceOn As System.Windows.Forms.Label
    Public WithEvents lblAttrDirectory As System.Windows.Forms.Label
    Public WithEvents lblAttrArchive As System.Windows.Forms.Label
    Public WithEvents lblAttrSystem As System.Windows.Forms.Label
    Public WithEvents lblAttrHidden As System.Windows.Forms.Label
    Public WithEvents lblAttrReadOnly As System.Windows.Forms.Label
    Public WithEvents lblAttrNormal As System.Windows.Forms.Label
    Public WithEvents lblInclAttr As System.Windows.Forms.Label
    Public WithEvents lblExclAttr As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkIncludeNormal As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeSystem As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeDirectory As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkClearSourceArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkExcludeReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkExcludeHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkExcludeArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkExcludeSystem As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkExcludeNormal As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkForceOnHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkForceOnArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkForceOnReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkForceOffHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkForceOffArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkForceOffReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkExcludeDirectory As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents grpIfCopied As System.Windows.Forms.GroupBox
    Friend WithEvents chkExcludeOffline As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeOffline As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Public WithEvents lblOffline As System.Windows.Forms.Label
    Friend WithEvents chkExcludeSymLink As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeSymLink As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Public WithEvents lblSymLink As System.Windows.Forms.Label
    Friend WithEvents chkExcludeIndexed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkIncludeIndexed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Public WithEvents lblIndexed As System.Windows.Forms.Label
    Friend WithEvents chkUseFolderAttr As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkAttrOnCopies As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleAttributes))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblAttrDirectory = New System.Windows.Forms.Label
        Me.chkIncludeDirectory = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkExcludeDirectory = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblInclAttr = New System.Windows.Forms.Label
        Me.lblExclAttr = New System.Windows.Forms.Label
        Me.grpIfCopied = New System.Windows.Forms.GroupBox
        Me.lblForceOff = New System.Windows.Forms.Label
        Me.chkAttrOnCopies = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblForceOn = New System.Windows.Forms.Label
        Me.chkForceOnReadOnly = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkForceOffHidden = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkForceOnArchive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkForceOffArchive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkForceOnHidden = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkForceOffReadOnly = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkExcludeOffline = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkIncludeOffline = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblOffline = New System.Windows.Forms.Label
        Me.chkExcludeSymLink = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkIncludeSymLink = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblSymLink = New System.Windows.Forms.Label
        Me.chkExcludeIndexed = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkIncludeIndexed = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblIndexed = New System.Windows.Forms.Label
        Me.lblAttrNormal = New System.Windows.Forms.Label
        Me.chkIncludeNormal = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkExcludeNormal = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblAttrArchive = New System.Windows.Forms.Label
        Me.lblAttrReadOnly = New System.Windows.Forms.Label
        Me.lblAttrHeader = New System.Windows.Forms.Label
        Me.lblAttrSystem = New System.Windows.Forms.Label
        Me.lblAttrHidden = New System.Windows.Forms.Label
        Me.chkIncludeSystem = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkIncludeArchive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkIncludeHidden = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkIncludeReadOnly = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkExcludeReadOnly = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkExcludeHidden = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkExcludeArchive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkExcludeSystem = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkClearSourceArchive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkUseFolderAttr = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        CType(Me.chkIncludeDirectory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeDirectory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpIfCopied.SuspendLayout()
        CType(Me.chkAttrOnCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkForceOnReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkForceOffHidden, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkForceOnArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkForceOffArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkForceOnHidden, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkForceOffReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeOffline, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeOffline, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeSymLink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeSymLink, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeIndexed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeIndexed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeNormal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeNormal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeHidden, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkIncludeReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeReadOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeHidden, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkExcludeSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkClearSourceArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseFolderAttr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblAttrDirectory
        '
        Me.lblAttrDirectory.BackColor = System.Drawing.Color.Transparent
        Me.lblAttrDirectory.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAttrDirectory.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAttrDirectory, "lblAttrDirectory")
        Me.lblAttrDirectory.Name = "lblAttrDirectory"
        Me.ToolTip.SetToolTip(Me.lblAttrDirectory, resources.GetString("lblAttrDirectory.ToolTip"))
        '
        'chkIncludeDirectory
        '
        Me.chkIncludeDirectory.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeDirectory.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeDirectory, "chkIncludeDirectory")
        Me.chkIncludeDirectory.Name = "chkIncludeDirectory"
        Me.ToolTip.SetToolTip(Me.chkIncludeDirectory, resources.GetString("chkIncludeDirectory.ToolTip"))
        '
        'chkExcludeDirectory
        '
        Me.chkExcludeDirectory.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeDirectory.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeDirectory, "chkExcludeDirectory")
        Me.chkExcludeDirectory.Name = "chkExcludeDirectory"
        Me.ToolTip.SetToolTip(Me.chkExcludeDirectory, resources.GetString("chkExcludeDirectory.ToolTip"))
        '
        'lblInclAttr
        '
        Me.lblInclAttr.BackColor = System.Drawing.Color.Transparent
        Me.lblInclAttr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInclAttr.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblInclAttr, "lblInclAttr")
        Me.lblInclAttr.Name = "lblInclAttr"
        Me.ToolTip.SetToolTip(Me.lblInclAttr, resources.GetString("lblInclAttr.ToolTip"))
        '
        'lblExclAttr
        '
        Me.lblExclAttr.BackColor = System.Drawing.Color.Transparent
        Me.lblExclAttr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExclAttr.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblExclAttr, "lblExclAttr")
        Me.lblExclAttr.Name = "lblExclAttr"
        Me.ToolTip.SetToolTip(Me.lblExclAttr, resources.GetString("lblExclAttr.ToolTip"))
        '
        'grpIfCopied
        '
        resources.ApplyResources(Me.grpIfCopied, "grpIfCopied")
        Me.grpIfCopied.Controls.Add(Me.lblForceOff)
        Me.grpIfCopied.Controls.Add(Me.chkAttrOnCopies)
        Me.grpIfCopied.Controls.Add(Me.lblForceOn)
        Me.grpIfCopied.Controls.Add(Me.chkForceOnReadOnly)
        Me.grpIfCopied.Controls.Add(Me.chkForceOffHidden)
        Me.grpIfCopied.Controls.Add(Me.chkForceOnArchive)
        Me.grpIfCopied.Controls.Add(Me.chkForceOffArchive)
        Me.grpIfCopied.Controls.Add(Me.chkForceOnHidden)
        Me.grpIfCopied.Controls.Add(Me.chkForceOffReadOnly)
        Me.grpIfCopied.Name = "grpIfCopied"
        Me.grpIfCopied.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpIfCopied, resources.GetString("grpIfCopied.ToolTip"))
        '
        'lblForceOff
        '
        Me.lblForceOff.BackColor = System.Drawing.Color.Transparent
        Me.lblForceOff.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblForceOff.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblForceOff, "lblForceOff")
        Me.lblForceOff.Name = "lblForceOff"
        '
        'chkAttrOnCopies
        '
        resources.ApplyResources(Me.chkAttrOnCopies, "chkAttrOnCopies")
        Me.chkAttrOnCopies.BackColor = System.Drawing.Color.Transparent
        Me.chkAttrOnCopies.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAttrOnCopies.Name = "chkAttrOnCopies"
        Me.chkAttrOnCopies.UseMnemonics = True
        '
        'lblForceOn
        '
        Me.lblForceOn.BackColor = System.Drawing.Color.Transparent
        Me.lblForceOn.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblForceOn.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblForceOn, "lblForceOn")
        Me.lblForceOn.Name = "lblForceOn"
        '
        'chkForceOnReadOnly
        '
        Me.chkForceOnReadOnly.BackColor = System.Drawing.Color.Transparent
        Me.chkForceOnReadOnly.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkForceOnReadOnly, "chkForceOnReadOnly")
        Me.chkForceOnReadOnly.Name = "chkForceOnReadOnly"
        '
        'chkForceOffHidden
        '
        Me.chkForceOffHidden.BackColor = System.Drawing.Color.Transparent
        Me.chkForceOffHidden.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkForceOffHidden, "chkForceOffHidden")
        Me.chkForceOffHidden.Name = "chkForceOffHidden"
        '
        'chkForceOnArchive
        '
        Me.chkForceOnArchive.BackColor = System.Drawing.Color.Transparent
        Me.chkForceOnArchive.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkForceOnArchive, "chkForceOnArchive")
        Me.chkForceOnArchive.Name = "chkForceOnArchive"
        '
        'chkForceOffArchive
        '
        Me.chkForceOffArchive.BackColor = System.Drawing.Color.Transparent
        Me.chkForceOffArchive.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkForceOffArchive, "chkForceOffArchive")
        Me.chkForceOffArchive.Name = "chkForceOffArchive"
        '
        'chkForceOnHidden
        '
        Me.chkForceOnHidden.BackColor = System.Drawing.Color.Transparent
        Me.chkForceOnHidden.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkForceOnHidden, "chkForceOnHidden")
        Me.chkForceOnHidden.Name = "chkForceOnHidden"
        '
        'chkForceOffReadOnly
        '
        Me.chkForceOffReadOnly.BackColor = System.Drawing.Color.Transparent
        Me.chkForceOffReadOnly.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkForceOffReadOnly, "chkForceOffReadOnly")
        Me.chkForceOffReadOnly.Name = "chkForceOffReadOnly"
        '
        'chkExcludeOffline
        '
        Me.chkExcludeOffline.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeOffline.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeOffline, "chkExcludeOffline")
        Me.chkExcludeOffline.Name = "chkExcludeOffline"
        Me.ToolTip.SetToolTip(Me.chkExcludeOffline, resources.GetString("chkExcludeOffline.ToolTip"))
        '
        'chkIncludeOffline
        '
        Me.chkIncludeOffline.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeOffline.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeOffline, "chkIncludeOffline")
        Me.chkIncludeOffline.Name = "chkIncludeOffline"
        Me.ToolTip.SetToolTip(Me.chkIncludeOffline, resources.GetString("chkIncludeOffline.ToolTip"))
        '
        'lblOffline
        '
        Me.lblOffline.BackColor = System.Drawing.Color.Transparent
        Me.lblOffline.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOffline.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblOffline, "lblOffline")
        Me.lblOffline.Name = "lblOffline"
        Me.ToolTip.SetToolTip(Me.lblOffline, resources.GetString("lblOffline.ToolTip"))
        '
        'chkExcludeSymLink
        '
        Me.chkExcludeSymLink.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeSymLink.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeSymLink, "chkExcludeSymLink")
        Me.chkExcludeSymLink.Name = "chkExcludeSymLink"
        Me.ToolTip.SetToolTip(Me.chkExcludeSymLink, resources.GetString("chkExcludeSymLink.ToolTip"))
        '
        'chkIncludeSymLink
        '
        Me.chkIncludeSymLink.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeSymLink.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeSymLink, "chkIncludeSymLink")
        Me.chkIncludeSymLink.Name = "chkIncludeSymLink"
        Me.ToolTip.SetToolTip(Me.chkIncludeSymLink, resources.GetString("chkIncludeSymLink.ToolTip"))
        '
        'lblSymLink
        '
        Me.lblSymLink.BackColor = System.Drawing.Color.Transparent
        Me.lblSymLink.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSymLink.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblSymLink, "lblSymLink")
        Me.lblSymLink.Name = "lblSymLink"
        Me.ToolTip.SetToolTip(Me.lblSymLink, resources.GetString("lblSymLink.ToolTip"))
        '
        'chkExcludeIndexed
        '
        Me.chkExcludeIndexed.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeIndexed.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeIndexed, "chkExcludeIndexed")
        Me.chkExcludeIndexed.Name = "chkExcludeIndexed"
        Me.ToolTip.SetToolTip(Me.chkExcludeIndexed, resources.GetString("chkExcludeIndexed.ToolTip"))
        '
        'chkIncludeIndexed
        '
        Me.chkIncludeIndexed.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeIndexed.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeIndexed, "chkIncludeIndexed")
        Me.chkIncludeIndexed.Name = "chkIncludeIndexed"
        Me.ToolTip.SetToolTip(Me.chkIncludeIndexed, resources.GetString("chkIncludeIndexed.ToolTip"))
        '
        'lblIndexed
        '
        Me.lblIndexed.BackColor = System.Drawing.Color.Transparent
        Me.lblIndexed.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIndexed.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblIndexed, "lblIndexed")
        Me.lblIndexed.Name = "lblIndexed"
        Me.ToolTip.SetToolTip(Me.lblIndexed, resources.GetString("lblIndexed.ToolTip"))
        '
        'lblAttrNormal
        '
        Me.lblAttrNormal.BackColor = System.Drawing.Color.Transparent
        Me.lblAttrNormal.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAttrNormal.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAttrNormal, "lblAttrNormal")
        Me.lblAttrNormal.Name = "lblAttrNormal"
        Me.ToolTip.SetToolTip(Me.lblAttrNormal, resources.GetString("lblAttrNormal.ToolTip"))
        '
        'chkIncludeNormal
        '
        Me.chkIncludeNormal.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeNormal.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeNormal, "chkIncludeNormal")
        Me.chkIncludeNormal.Name = "chkIncludeNormal"
        Me.ToolTip.SetToolTip(Me.chkIncludeNormal, resources.GetString("chkIncludeNormal.ToolTip"))
        '
        'chkExcludeNormal
        '
        Me.chkExcludeNormal.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeNormal.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeNormal, "chkExcludeNormal")
        Me.chkExcludeNormal.Name = "chkExcludeNormal"
        Me.ToolTip.SetToolTip(Me.chkExcludeNormal, resources.GetString("chkExcludeNormal.ToolTip"))
        '
        'lblAttrArchive
        '
        Me.lblAttrArchive.BackColor = System.Drawing.Color.Transparent
        Me.lblAttrArchive.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAttrArchive.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAttrArchive, "lblAttrArchive")
        Me.lblAttrArchive.Name = "lblAttrArchive"
        Me.ToolTip.SetToolTip(Me.lblAttrArchive, resources.GetString("lblAttrArchive.ToolTip"))
        '
        'lblAttrReadOnly
        '
        Me.lblAttrReadOnly.BackColor = System.Drawing.Color.Transparent
        Me.lblAttrReadOnly.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAttrReadOnly.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAttrReadOnly, "lblAttrReadOnly")
        Me.lblAttrReadOnly.Name = "lblAttrReadOnly"
        Me.ToolTip.SetToolTip(Me.lblAttrReadOnly, resources.GetString("lblAttrReadOnly.ToolTip"))
        '
        'lblAttrHeader
        '
        resources.ApplyResources(Me.lblAttrHeader, "lblAttrHeader")
        Me.lblAttrHeader.BackColor = System.Drawing.Color.Transparent
        Me.lblAttrHeader.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAttrHeader.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAttrHeader.Name = "lblAttrHeader"
        '
        'lblAttrSystem
        '
        Me.lblAttrSystem.BackColor = System.Drawing.Color.Transparent
        Me.lblAttrSystem.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAttrSystem.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAttrSystem, "lblAttrSystem")
        Me.lblAttrSystem.Name = "lblAttrSystem"
        '
        'lblAttrHidden
        '
        Me.lblAttrHidden.BackColor = System.Drawing.Color.Transparent
        Me.lblAttrHidden.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAttrHidden.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblAttrHidden, "lblAttrHidden")
        Me.lblAttrHidden.Name = "lblAttrHidden"
        '
        'chkIncludeSystem
        '
        Me.chkIncludeSystem.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeSystem.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeSystem, "chkIncludeSystem")
        Me.chkIncludeSystem.Name = "chkIncludeSystem"
        '
        'chkIncludeArchive
        '
        Me.chkIncludeArchive.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeArchive.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeArchive, "chkIncludeArchive")
        Me.chkIncludeArchive.Name = "chkIncludeArchive"
        '
        'chkIncludeHidden
        '
        Me.chkIncludeHidden.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeHidden.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeHidden, "chkIncludeHidden")
        Me.chkIncludeHidden.Name = "chkIncludeHidden"
        '
        'chkIncludeReadOnly
        '
        Me.chkIncludeReadOnly.BackColor = System.Drawing.Color.Transparent
        Me.chkIncludeReadOnly.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkIncludeReadOnly, "chkIncludeReadOnly")
        Me.chkIncludeReadOnly.Name = "chkIncludeReadOnly"
        '
        'chkExcludeReadOnly
        '
        Me.chkExcludeReadOnly.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeReadOnly.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeReadOnly, "chkExcludeReadOnly")
        Me.chkExcludeReadOnly.Name = "chkExcludeReadOnly"
        '
        'chkExcludeHidden
        '
        Me.chkExcludeHidden.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeHidden.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeHidden, "chkExcludeHidden")
        Me.chkExcludeHidden.Name = "chkExcludeHidden"
        '
        'chkExcludeArchive
        '
        Me.chkExcludeArchive.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeArchive.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeArchive, "chkExcludeArchive")
        Me.chkExcludeArchive.Name = "chkExcludeArchive"
        '
        'chkExcludeSystem
        '
        Me.chkExcludeSystem.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeSystem.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkExcludeSystem, "chkExcludeSystem")
        Me.chkExcludeSystem.Name = "chkExcludeSystem"
        '
        'chkClearSourceArchive
        '
        resources.ApplyResources(Me.chkClearSourceArchive, "chkClearSourceArchive")
        Me.chkClearSourceArchive.BackColor = System.Drawing.Color.Transparent
        Me.chkClearSourceArchive.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkClearSourceArchive.Name = "chkClearSourceArchive"
        Me.chkClearSourceArchive.UseMnemonics = True
        '
        'chkUseFolderAttr
        '
        resources.ApplyResources(Me.chkUseFolderAttr, "chkUseFolderAttr")
        Me.chkUseFolderAttr.BackColor = System.Drawing.Color.Transparent
        Me.chkUseFolderAttr.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkUseFolderAttr.Checked = True
        Me.chkUseFolderAttr.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseFolderAttr.Name = "chkUseFolderAttr"
        Me.ToolTip.SetToolTip(Me.chkUseFolderAttr, resources.GetString("chkUseFolderAttr.ToolTip"))
        Me.chkUseFolderAttr.UseMnemonics = True
        '
        'FLayoutRuleAttributes
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkUseFolderAttr)
        Me.Controls.Add(Me.chkExcludeIndexed)
        Me.Controls.Add(Me.chkIncludeIndexed)
        Me.Controls.Add(Me.lblIndexed)
        Me.Controls.Add(Me.chkExcludeSymLink)
        Me.Controls.Add(Me.chkIncludeSymLink)
        Me.Controls.Add(Me.lblSymLink)
        Me.Controls.Add(Me.chkExcludeOffline)
        Me.Controls.Add(Me.chkIncludeOffline)
        Me.Controls.Add(Me.lblOffline)
        Me.Controls.Add(Me.grpIfCopied)
        Me.Controls.Add(Me.chkClearSourceArchive)
        Me.Controls.Add(Me.chkExcludeReadOnly)
        Me.Controls.Add(Me.chkExcludeHidden)
        Me.Controls.Add(Me.chkExcludeArchive)
        Me.Controls.Add(Me.chkExcludeDirectory)
        Me.Controls.Add(Me.chkExcludeSystem)
        Me.Controls.Add(Me.chkExcludeNormal)
        Me.Controls.Add(Me.chkIncludeReadOnly)
        Me.Controls.Add(Me.chkIncludeHidden)
        Me.Controls.Add(Me.chkIncludeArchive)
        Me.Controls.Add(Me.chkIncludeDirectory)
        Me.Controls.Add(Me.chkIncludeSystem)
        Me.Controls.Add(Me.chkIncludeNormal)
        Me.Controls.Add(Me.lblAttrHeader)
        Me.Controls.Add(Me.lblAttrDirectory)
        Me.Controls.Add(Me.lblAttrArchive)
        Me.Controls.Add(Me.lblAttrSystem)
        Me.Controls.Add(Me.lblAttrHidden)
        Me.Controls.Add(Me.lblAttrReadOnly)
        Me.Controls.Add(Me.lblAttrNormal)
        Me.Controls.Add(Me.lblInclAttr)
        Me.Controls.Add(Me.lblExclAttr)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRuleAttributes"
        CType(Me.chkIncludeDirectory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeDirectory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpIfCopied.ResumeLayout(False)
        CType(Me.chkAttrOnCopies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkForceOnReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkForceOffHidden, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkForceOnArchive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkForceOffArchive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkForceOnHidden, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkForceOffReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeOffline, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeOffline, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeSymLink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeSymLink, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeIndexed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeIndexed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeNormal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeNormal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeSystem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeArchive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeHidden, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkIncludeReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeReadOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeHidden, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeArchive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkExcludeSystem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkClearSourceArchive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseFolderAttr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
