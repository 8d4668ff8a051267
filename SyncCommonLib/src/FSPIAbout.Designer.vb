<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPIAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIAbout))
        Me.frameProduct = New Infragistics.Win.Misc.UltraGroupBox
        Me.lblVersion = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.groupContact = New System.Windows.Forms.GroupBox
        Me.lblEMailSales = New System.Windows.Forms.LinkLabel
        Me.lblWeb = New System.Windows.Forms.LinkLabel
        Me.lblEMail = New System.Windows.Forms.LinkLabel
        Me.lblPhone = New System.Windows.Forms.Label
        Me.groupLicense = New System.Windows.Forms.GroupBox
        Me.lblExpiration = New System.Windows.Forms.Label
        Me.lblOrgId = New System.Windows.Forms.Label
        Me.lblCustName = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        CType(Me.frameProduct, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameProduct.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.groupContact.SuspendLayout()
        Me.groupLicense.SuspendLayout()
        Me.SuspendLayout()
        '
        'frameProduct
        '
        Appearance1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance1.BackColor2 = System.Drawing.SystemColors.Control
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.frameProduct.ContentAreaAppearance = Appearance1
        Me.frameProduct.Controls.Add(Me.lblVersion)
        Me.frameProduct.Controls.Add(Me.GroupBox3)
        Me.frameProduct.Controls.Add(Me.groupContact)
        Me.frameProduct.Controls.Add(Me.groupLicense)
        Me.frameProduct.Controls.Add(Me.lblDescription)
        resources.ApplyResources(Me.frameProduct, "frameProduct")
        Appearance2.FontData.BoldAsString = resources.GetString("resource.BoldAsString")
        Appearance2.FontData.ItalicAsString = resources.GetString("resource.ItalicAsString")
        Appearance2.FontData.SizeInPoints = CType(resources.GetObject("resource.SizeInPoints"), Single)
        Me.frameProduct.HeaderAppearance = Appearance2
        Me.frameProduct.Name = "frameProduct"
        Me.frameProduct.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003
        '
        'lblVersion
        '
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Name = "lblVersion"
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.lblCopyright)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'lblCopyright
        '
        resources.ApplyResources(Me.lblCopyright, "lblCopyright")
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Name = "lblCopyright"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Name = "Label1"
        '
        'groupContact
        '
        Me.groupContact.BackColor = System.Drawing.Color.Transparent
        Me.groupContact.Controls.Add(Me.lblEMailSales)
        Me.groupContact.Controls.Add(Me.lblWeb)
        Me.groupContact.Controls.Add(Me.lblEMail)
        Me.groupContact.Controls.Add(Me.lblPhone)
        resources.ApplyResources(Me.groupContact, "groupContact")
        Me.groupContact.Name = "groupContact"
        Me.groupContact.TabStop = False
        '
        'lblEMailSales
        '
        resources.ApplyResources(Me.lblEMailSales, "lblEMailSales")
        Me.lblEMailSales.Name = "lblEMailSales"
        Me.lblEMailSales.TabStop = True
        Me.lblEMailSales.UseCompatibleTextRendering = True
        '
        'lblWeb
        '
        resources.ApplyResources(Me.lblWeb, "lblWeb")
        Me.lblWeb.Name = "lblWeb"
        Me.lblWeb.TabStop = True
        Me.lblWeb.UseCompatibleTextRendering = True
        '
        'lblEMail
        '
        resources.ApplyResources(Me.lblEMail, "lblEMail")
        Me.lblEMail.Name = "lblEMail"
        Me.lblEMail.TabStop = True
        Me.lblEMail.UseCompatibleTextRendering = True
        '
        'lblPhone
        '
        resources.ApplyResources(Me.lblPhone, "lblPhone")
        Me.lblPhone.BackColor = System.Drawing.Color.Transparent
        Me.lblPhone.Name = "lblPhone"
        '
        'groupLicense
        '
        Me.groupLicense.BackColor = System.Drawing.Color.Transparent
        Me.groupLicense.Controls.Add(Me.lblExpiration)
        Me.groupLicense.Controls.Add(Me.lblOrgId)
        Me.groupLicense.Controls.Add(Me.lblCustName)
        resources.ApplyResources(Me.groupLicense, "groupLicense")
        Me.groupLicense.Name = "groupLicense"
        Me.groupLicense.TabStop = False
        '
        'lblExpiration
        '
        resources.ApplyResources(Me.lblExpiration, "lblExpiration")
        Me.lblExpiration.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiration.Name = "lblExpiration"
        '
        'lblOrgId
        '
        resources.ApplyResources(Me.lblOrgId, "lblOrgId")
        Me.lblOrgId.BackColor = System.Drawing.Color.Transparent
        Me.lblOrgId.Name = "lblOrgId"
        '
        'lblCustName
        '
        resources.ApplyResources(Me.lblCustName, "lblCustName")
        Me.lblCustName.BackColor = System.Drawing.Color.Transparent
        Me.lblCustName.Name = "lblCustName"
        '
        'lblDescription
        '
        resources.ApplyResources(Me.lblDescription, "lblDescription")
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Name = "lblDescription"
        '
        'FSPIAbout
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.frameProduct)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FSPIAbout"
        CType(Me.frameProduct, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameProduct.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.groupContact.ResumeLayout(False)
        Me.groupLicense.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents frameProduct As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents groupLicense As System.Windows.Forms.GroupBox
    Friend WithEvents groupContact As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents lblCustName As System.Windows.Forms.Label
    Friend WithEvents lblOrgId As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblExpiration As System.Windows.Forms.Label
    Friend WithEvents lblEMail As System.Windows.Forms.LinkLabel
    Friend WithEvents lblWeb As System.Windows.Forms.LinkLabel
    Friend WithEvents lblEMailSales As System.Windows.Forms.LinkLabel
End Class
