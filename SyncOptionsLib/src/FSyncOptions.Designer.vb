<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSyncOptions
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSyncOptions))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab(True)
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabStrip = New Infragistics.Win.UltraWinTabControl.UltraTabStripControl()
        Me.SharedTabPage = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.ControlContainer = New System.Windows.Forms.Panel()
        Me.cmdApply = New Infragistics.Win.Misc.UltraButton()
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton()
        Me.cmdOK = New Infragistics.Win.Misc.UltraButton()
        Me.FdaSQLPriorityDefinitions = New System.Data.SqlClient.SqlDataAdapter()
        Me.SqlDeleteCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection()
        Me.SqlInsertCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.FdaSQLFTPProfiles = New System.Data.SqlClient.SqlDataAdapter()
        Me.SqlDeleteCommand2 = New System.Data.SqlClient.SqlCommand()
        Me.SqlInsertCommand2 = New System.Data.SqlClient.SqlCommand()
        Me.SqlSelectCommand2 = New System.Data.SqlClient.SqlCommand()
        Me.SqlUpdateCommand2 = New System.Data.SqlClient.SqlCommand()
        Me.SqlSelectCommand3 = New System.Data.SqlClient.SqlCommand()
        Me.SqlConnection2 = New System.Data.SqlClient.SqlConnection()
        Me.FdaSQLSPI_Control = New System.Data.SqlClient.SqlDataAdapter()
        Me.SqlDeleteCommand = New System.Data.SqlClient.SqlCommand()
        Me.SqlInsertCommand = New System.Data.SqlClient.SqlCommand()
        Me.SqlUpdateCommand = New System.Data.SqlClient.SqlCommand()
        CType(Me.TabStrip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStrip.SuspendLayout()
        Me.SharedTabPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabStrip
        '
        resources.ApplyResources(Me.TabStrip, "TabStrip")
        Appearance2.BackColor = System.Drawing.SystemColors.Control
        Appearance2.BackColor2 = System.Drawing.SystemColors.ControlLightLight
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.TabStrip.Appearance = Appearance2
        Appearance3.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance3.BackColor2 = System.Drawing.SystemColors.Control
        Appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.TabStrip.ClientAreaAppearance = Appearance3
        Me.TabStrip.Controls.Add(Me.SharedTabPage)
        Appearance1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabStrip.HotTrackAppearance = Appearance1
        Me.TabStrip.Name = "TabStrip"
        Me.TabStrip.SharedControls.AddRange(New System.Windows.Forms.Control() {Me.ControlContainer})
        Me.TabStrip.SharedControlsPage = Me.SharedTabPage
        Me.TabStrip.ShowTabListButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.TabStrip.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.Office2003
        Me.TabStrip.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.ScrollingWithSizingTab
        UltraTab1.Key = "General"
        resources.ApplyResources(UltraTab1, "UltraTab1")
        UltraTab1.ForceApplyResources = ""
        UltraTab2.Key = "Logging"
        resources.ApplyResources(UltraTab2, "UltraTab2")
        UltraTab2.ForceApplyResources = ""
        UltraTab3.Key = "Alerts"
        resources.ApplyResources(UltraTab3, "UltraTab3")
        UltraTab3.ForceApplyResources = ""
        UltraTab4.Key = "Scheduler"
        resources.ApplyResources(UltraTab4, "UltraTab4")
        UltraTab4.ForceApplyResources = ""
        UltraTab5.Key = "Priorities"
        resources.ApplyResources(UltraTab5, "UltraTab5")
        UltraTab5.ForceApplyResources = ""
        UltraTab6.Key = "FTP"
        resources.ApplyResources(UltraTab6, "UltraTab6")
        UltraTab6.ForceApplyResources = ""
        Me.TabStrip.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6})
        '
        'SharedTabPage
        '
        Me.SharedTabPage.Controls.Add(Me.ControlContainer)
        resources.ApplyResources(Me.SharedTabPage, "SharedTabPage")
        Me.SharedTabPage.Name = "SharedTabPage"
        '
        'ControlContainer
        '
        Me.ControlContainer.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ControlContainer, "ControlContainer")
        Me.ControlContainer.Name = "ControlContainer"
        '
        'cmdApply
        '
        resources.ApplyResources(Me.cmdApply, "cmdApply")
        Me.cmdApply.Name = "cmdApply"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'FdaSQLPriorityDefinitions
        '
        Me.FdaSQLPriorityDefinitions.DeleteCommand = Me.SqlDeleteCommand1
        Me.FdaSQLPriorityDefinitions.InsertCommand = Me.SqlInsertCommand1
        Me.FdaSQLPriorityDefinitions.SelectCommand = Me.SqlSelectCommand1
        Me.FdaSQLPriorityDefinitions.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "PriorityDefinitions", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("DelayVariation", "DelayVariation"), New System.Data.Common.DataColumnMapping("EventDelay", "EventDelay"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("LastAlterDate", "LastAlterDate"), New System.Data.Common.DataColumnMapping("LastAlterUser", "LastAlterUser"), New System.Data.Common.DataColumnMapping("Latency", "Latency"), New System.Data.Common.DataColumnMapping("MaxNetLoad", "MaxNetLoad"), New System.Data.Common.DataColumnMapping("MaxSduSize", "MaxSduSize"), New System.Data.Common.DataColumnMapping("MinPolicedSize", "MinPolicedSize"), New System.Data.Common.DataColumnMapping("NumThreads", "NumThreads"), New System.Data.Common.DataColumnMapping("PeakBandwidth", "PeakBandwidth"), New System.Data.Common.DataColumnMapping("PriorityId", "PriorityId"), New System.Data.Common.DataColumnMapping("PriorityName", "PriorityName"), New System.Data.Common.DataColumnMapping("ServiceType", "ServiceType"), New System.Data.Common.DataColumnMapping("TaskPriority", "TaskPriority"), New System.Data.Common.DataColumnMapping("TokenBucketSize", "TokenBucketSize"), New System.Data.Common.DataColumnMapping("TokenRate", "TokenRate"), New System.Data.Common.DataColumnMapping("UseQOS", "UseQOS")})})
        Me.FdaSQLPriorityDefinitions.UpdateCommand = Me.SqlUpdateCommand1
        '
        'SqlDeleteCommand1
        '
        Me.SqlDeleteCommand1.CommandText = "DELETE FROM PriorityDefinitions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WHERE        (PriorityId = @Original_Priority" & _
    "Id)"
        Me.SqlDeleteCommand1.Connection = Me.SqlConnection1
        Me.SqlDeleteCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_PriorityId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "PriorityId", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "Data Source=.\SqlExpress;Initial Catalog=EvriNor6;Integrated Security=True"
        Me.SqlConnection1.FireInfoMessageEventOnUserErrors = False
        '
        'SqlInsertCommand1
        '
        Me.SqlInsertCommand1.CommandText = resources.GetString("SqlInsertCommand1.CommandText")
        Me.SqlInsertCommand1.Connection = Me.SqlConnection1
        Me.SqlInsertCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@DelayVariation", System.Data.SqlDbType.Int, 0, "DelayVariation"), New System.Data.SqlClient.SqlParameter("@EventDelay", System.Data.SqlDbType.Float, 0, "EventDelay"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 0, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 0, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 0, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Latency", System.Data.SqlDbType.Int, 0, "Latency"), New System.Data.SqlClient.SqlParameter("@MaxNetLoad", System.Data.SqlDbType.TinyInt, 0, "MaxNetLoad"), New System.Data.SqlClient.SqlParameter("@MaxSduSize", System.Data.SqlDbType.Int, 0, "MaxSduSize"), New System.Data.SqlClient.SqlParameter("@MinPolicedSize", System.Data.SqlDbType.Int, 0, "MinPolicedSize"), New System.Data.SqlClient.SqlParameter("@NumThreads", System.Data.SqlDbType.Int, 0, "NumThreads"), New System.Data.SqlClient.SqlParameter("@PeakBandwidth", System.Data.SqlDbType.Int, 0, "PeakBandwidth"), New System.Data.SqlClient.SqlParameter("@PriorityId", System.Data.SqlDbType.Int, 0, "PriorityId"), New System.Data.SqlClient.SqlParameter("@PriorityName", System.Data.SqlDbType.NVarChar, 0, "PriorityName"), New System.Data.SqlClient.SqlParameter("@ServiceType", System.Data.SqlDbType.Int, 0, "ServiceType"), New System.Data.SqlClient.SqlParameter("@TaskPriority", System.Data.SqlDbType.Int, 0, "TaskPriority"), New System.Data.SqlClient.SqlParameter("@TokenBucketSize", System.Data.SqlDbType.Int, 0, "TokenBucketSize"), New System.Data.SqlClient.SqlParameter("@TokenRate", System.Data.SqlDbType.Int, 0, "TokenRate"), New System.Data.SqlClient.SqlParameter("@UseQOS", System.Data.SqlDbType.Bit, 0, "UseQOS")})
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "SELECT        *" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FROM            PriorityDefinitions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ORDER BY PriorityName"
        Me.SqlSelectCommand1.Connection = Me.SqlConnection1
        '
        'SqlUpdateCommand1
        '
        Me.SqlUpdateCommand1.CommandText = resources.GetString("SqlUpdateCommand1.CommandText")
        Me.SqlUpdateCommand1.Connection = Me.SqlConnection1
        Me.SqlUpdateCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@DelayVariation", System.Data.SqlDbType.Int, 4, "DelayVariation"), New System.Data.SqlClient.SqlParameter("@EventDelay", System.Data.SqlDbType.Float, 8, "EventDelay"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 254, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Latency", System.Data.SqlDbType.Int, 4, "Latency"), New System.Data.SqlClient.SqlParameter("@MaxNetLoad", System.Data.SqlDbType.TinyInt, 1, "MaxNetLoad"), New System.Data.SqlClient.SqlParameter("@MaxSduSize", System.Data.SqlDbType.Int, 4, "MaxSduSize"), New System.Data.SqlClient.SqlParameter("@MinPolicedSize", System.Data.SqlDbType.Int, 4, "MinPolicedSize"), New System.Data.SqlClient.SqlParameter("@NumThreads", System.Data.SqlDbType.Int, 4, "NumThreads"), New System.Data.SqlClient.SqlParameter("@PeakBandwidth", System.Data.SqlDbType.Int, 4, "PeakBandwidth"), New System.Data.SqlClient.SqlParameter("@PriorityId", System.Data.SqlDbType.Int, 4, "PriorityId"), New System.Data.SqlClient.SqlParameter("@PriorityName", System.Data.SqlDbType.NVarChar, 254, "PriorityName"), New System.Data.SqlClient.SqlParameter("@ServiceType", System.Data.SqlDbType.Int, 4, "ServiceType"), New System.Data.SqlClient.SqlParameter("@TaskPriority", System.Data.SqlDbType.Int, 4, "TaskPriority"), New System.Data.SqlClient.SqlParameter("@TokenBucketSize", System.Data.SqlDbType.Int, 4, "TokenBucketSize"), New System.Data.SqlClient.SqlParameter("@TokenRate", System.Data.SqlDbType.Int, 4, "TokenRate"), New System.Data.SqlClient.SqlParameter("@UseQOS", System.Data.SqlDbType.Bit, 1, "UseQOS"), New System.Data.SqlClient.SqlParameter("@Original_PriorityId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "PriorityId", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FdaSQLFTPProfiles
        '
        Me.FdaSQLFTPProfiles.DeleteCommand = Me.SqlDeleteCommand2
        Me.FdaSQLFTPProfiles.InsertCommand = Me.SqlInsertCommand2
        Me.FdaSQLFTPProfiles.SelectCommand = Me.SqlSelectCommand2
        Me.FdaSQLFTPProfiles.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "FtpProfiles", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("CertificateHash", "CertificateHash"), New System.Data.Common.DataColumnMapping("CertificatePassword", "CertificatePassword"), New System.Data.Common.DataColumnMapping("CertificatePath", "CertificatePath"), New System.Data.Common.DataColumnMapping("CertificateStoreLocation", "CertificateStoreLocation"), New System.Data.Common.DataColumnMapping("CertificateStoreName", "CertificateStoreName"), New System.Data.Common.DataColumnMapping("ConnectionType", "ConnectionType"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("FtpProfileID", "FtpProfileID"), New System.Data.Common.DataColumnMapping("FtpSecurity", "FtpSecurity"), New System.Data.Common.DataColumnMapping("HostName", "HostName"), New System.Data.Common.DataColumnMapping("LastAlterDate", "LastAlterDate"), New System.Data.Common.DataColumnMapping("LastAlterUser", "LastAlterUser"), New System.Data.Common.DataColumnMapping("Passive", "Passive"), New System.Data.Common.DataColumnMapping("Port", "Port"), New System.Data.Common.DataColumnMapping("ProfileName", "ProfileName"), New System.Data.Common.DataColumnMapping("ProxyBypass", "ProxyBypass"), New System.Data.Common.DataColumnMapping("ProxyName", "ProxyName"), New System.Data.Common.DataColumnMapping("ProxyPassword", "ProxyPassword"), New System.Data.Common.DataColumnMapping("ProxyPort", "ProxyPort"), New System.Data.Common.DataColumnMapping("ProxyType", "ProxyType"), New System.Data.Common.DataColumnMapping("ProxyUserName", "ProxyUserName"), New System.Data.Common.DataColumnMapping("SSHFingerPrint", "SSHFingerPrint"), New System.Data.Common.DataColumnMapping("TlsCipherSuites", "TlsCipherSuites"), New System.Data.Common.DataColumnMapping("TlsProtocols", "TlsProtocols"), New System.Data.Common.DataColumnMapping("UseClearCommandChannel", "UseClearCommandChannel")})})
        Me.FdaSQLFTPProfiles.UpdateCommand = Me.SqlUpdateCommand2
        '
        'SqlDeleteCommand2
        '
        Me.SqlDeleteCommand2.CommandText = "DELETE FROM FtpProfiles" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WHERE        (FtpProfileID = @Original_FtpProfileID)"
        Me.SqlDeleteCommand2.Connection = Me.SqlConnection1
        Me.SqlDeleteCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_FtpProfileID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FtpProfileID", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlInsertCommand2
        '
        Me.SqlInsertCommand2.CommandText = resources.GetString("SqlInsertCommand2.CommandText")
        Me.SqlInsertCommand2.Connection = Me.SqlConnection1
        Me.SqlInsertCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@CertificateHash", System.Data.SqlDbType.NText, 0, "CertificateHash"), New System.Data.SqlClient.SqlParameter("@CertificatePassword", System.Data.SqlDbType.NVarChar, 0, "CertificatePassword"), New System.Data.SqlClient.SqlParameter("@CertificatePath", System.Data.SqlDbType.NVarChar, 0, "CertificatePath"), New System.Data.SqlClient.SqlParameter("@CertificateStoreLocation", System.Data.SqlDbType.Int, 0, "CertificateStoreLocation"), New System.Data.SqlClient.SqlParameter("@CertificateStoreName", System.Data.SqlDbType.Int, 0, "CertificateStoreName"), New System.Data.SqlClient.SqlParameter("@ConnectionType", System.Data.SqlDbType.Int, 0, "ConnectionType"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 0, "Flags"), New System.Data.SqlClient.SqlParameter("@FtpProfileID", System.Data.SqlDbType.Int, 0, "FtpProfileID"), New System.Data.SqlClient.SqlParameter("@FtpSecurity", System.Data.SqlDbType.Int, 0, "FtpSecurity"), New System.Data.SqlClient.SqlParameter("@HostName", System.Data.SqlDbType.NVarChar, 0, "HostName"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 0, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 0, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Passive", System.Data.SqlDbType.Bit, 0, "Passive"), New System.Data.SqlClient.SqlParameter("@Port", System.Data.SqlDbType.Int, 0, "Port"), New System.Data.SqlClient.SqlParameter("@ProfileName", System.Data.SqlDbType.NVarChar, 0, "ProfileName"), New System.Data.SqlClient.SqlParameter("@ProxyBypass", System.Data.SqlDbType.NVarChar, 0, "ProxyBypass"), New System.Data.SqlClient.SqlParameter("@ProxyName", System.Data.SqlDbType.NVarChar, 0, "ProxyName"), New System.Data.SqlClient.SqlParameter("@ProxyPassword", System.Data.SqlDbType.NVarChar, 0, "ProxyPassword"), New System.Data.SqlClient.SqlParameter("@ProxyPort", System.Data.SqlDbType.Int, 0, "ProxyPort"), New System.Data.SqlClient.SqlParameter("@ProxyType", System.Data.SqlDbType.Int, 0, "ProxyType"), New System.Data.SqlClient.SqlParameter("@ProxyUserName", System.Data.SqlDbType.NVarChar, 0, "ProxyUserName"), New System.Data.SqlClient.SqlParameter("@SSHFingerPrint", System.Data.SqlDbType.NText, 0, "SSHFingerPrint"), New System.Data.SqlClient.SqlParameter("@TlsCipherSuites", System.Data.SqlDbType.Int, 0, "TlsCipherSuites"), New System.Data.SqlClient.SqlParameter("@TlsProtocols", System.Data.SqlDbType.Int, 0, "TlsProtocols"), New System.Data.SqlClient.SqlParameter("@UseClearCommandChannel", System.Data.SqlDbType.Bit, 0, "UseClearCommandChannel")})
        '
        'SqlSelectCommand2
        '
        Me.SqlSelectCommand2.CommandText = "SELECT    *" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FROM         FtpProfiles" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ORDER BY ProfileName"
        Me.SqlSelectCommand2.Connection = Me.SqlConnection1
        '
        'SqlUpdateCommand2
        '
        Me.SqlUpdateCommand2.CommandText = resources.GetString("SqlUpdateCommand2.CommandText")
        Me.SqlUpdateCommand2.Connection = Me.SqlConnection1
        Me.SqlUpdateCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@CertificateHash", System.Data.SqlDbType.NText, 1073741823, "CertificateHash"), New System.Data.SqlClient.SqlParameter("@CertificatePassword", System.Data.SqlDbType.NVarChar, 50, "CertificatePassword"), New System.Data.SqlClient.SqlParameter("@CertificatePath", System.Data.SqlDbType.NVarChar, 254, "CertificatePath"), New System.Data.SqlClient.SqlParameter("@CertificateStoreLocation", System.Data.SqlDbType.Int, 4, "CertificateStoreLocation"), New System.Data.SqlClient.SqlParameter("@CertificateStoreName", System.Data.SqlDbType.Int, 4, "CertificateStoreName"), New System.Data.SqlClient.SqlParameter("@ConnectionType", System.Data.SqlDbType.Int, 4, "ConnectionType"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@FtpProfileID", System.Data.SqlDbType.Int, 4, "FtpProfileID"), New System.Data.SqlClient.SqlParameter("@FtpSecurity", System.Data.SqlDbType.Int, 4, "FtpSecurity"), New System.Data.SqlClient.SqlParameter("@HostName", System.Data.SqlDbType.NVarChar, 254, "HostName"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 254, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Passive", System.Data.SqlDbType.Bit, 1, "Passive"), New System.Data.SqlClient.SqlParameter("@Port", System.Data.SqlDbType.Int, 4, "Port"), New System.Data.SqlClient.SqlParameter("@ProfileName", System.Data.SqlDbType.NVarChar, 254, "ProfileName"), New System.Data.SqlClient.SqlParameter("@ProxyBypass", System.Data.SqlDbType.NVarChar, 254, "ProxyBypass"), New System.Data.SqlClient.SqlParameter("@ProxyName", System.Data.SqlDbType.NVarChar, 254, "ProxyName"), New System.Data.SqlClient.SqlParameter("@ProxyPassword", System.Data.SqlDbType.NVarChar, 50, "ProxyPassword"), New System.Data.SqlClient.SqlParameter("@ProxyPort", System.Data.SqlDbType.Int, 4, "ProxyPort"), New System.Data.SqlClient.SqlParameter("@ProxyType", System.Data.SqlDbType.Int, 4, "ProxyType"), New System.Data.SqlClient.SqlParameter("@ProxyUserName", System.Data.SqlDbType.NVarChar, 50, "ProxyUserName"), New System.Data.SqlClient.SqlParameter("@SSHFingerPrint", System.Data.SqlDbType.NText, 1073741823, "SSHFingerPrint"), New System.Data.SqlClient.SqlParameter("@TlsCipherSuites", System.Data.SqlDbType.Int, 4, "TlsCipherSuites"), New System.Data.SqlClient.SqlParameter("@TlsProtocols", System.Data.SqlDbType.Int, 4, "TlsProtocols"), New System.Data.SqlClient.SqlParameter("@UseClearCommandChannel", System.Data.SqlDbType.Bit, 1, "UseClearCommandChannel"), New System.Data.SqlClient.SqlParameter("@Original_FtpProfileID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FtpProfileID", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlSelectCommand3
        '
        Me.SqlSelectCommand3.CommandText = "SELECT    * " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FROM         SPI_Control"
        Me.SqlSelectCommand3.Connection = Me.SqlConnection2
        '
        'SqlConnection2
        '
        Me.SqlConnection2.ConnectionString = "Data Source=dbhost.example\SQLEXPRESS;Initial Catalog=EvriNor5;Integrated Security=True"
        Me.SqlConnection2.FireInfoMessageEventOnUserErrors = False
        '
        'FdaSQLSPI_Control
        '
        Me.FdaSQLSPI_Control.DeleteCommand = Me.SqlDeleteCommand
        Me.FdaSQLSPI_Control.InsertCommand = Me.SqlInsertCommand
        Me.FdaSQLSPI_Control.SelectCommand = Me.SqlSelectCommand3
        Me.FdaSQLSPI_Control.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "SPI_Control", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("CurrencyValue", "CurrencyValue"), New System.Data.Common.DataColumnMapping("DateValue", "DateValue"), New System.Data.Common.DataColumnMapping("FloatValue", "FloatValue"), New System.Data.Common.DataColumnMapping("IntegerValue", "IntegerValue"), New System.Data.Common.DataColumnMapping("ItemDescription", "ItemDescription"), New System.Data.Common.DataColumnMapping("ItemName", "ItemName"), New System.Data.Common.DataColumnMapping("LastAltered", "LastAltered"), New System.Data.Common.DataColumnMapping("LastUser", "LastUser"), New System.Data.Common.DataColumnMapping("StringValue", "StringValue")})})
        Me.FdaSQLSPI_Control.UpdateCommand = Me.SqlUpdateCommand
        '
        'SqlDeleteCommand
        '
        Me.SqlDeleteCommand.CommandText = "DELETE FROM SPI_Control" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WHERE     (ItemName = @Original_ItemName)"
        Me.SqlDeleteCommand.Connection = Me.SqlConnection2
        Me.SqlDeleteCommand.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_ItemName", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ItemName", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlInsertCommand
        '
        Me.SqlInsertCommand.CommandText = resources.GetString("SqlInsertCommand.CommandText")
        Me.SqlInsertCommand.Connection = Me.SqlConnection2
        Me.SqlInsertCommand.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@CurrencyValue", System.Data.SqlDbType.Money, 8, "CurrencyValue"), New System.Data.SqlClient.SqlParameter("@DateValue", System.Data.SqlDbType.DateTime, 8, "DateValue"), New System.Data.SqlClient.SqlParameter("@FloatValue", System.Data.SqlDbType.Float, 8, "FloatValue"), New System.Data.SqlClient.SqlParameter("@IntegerValue", System.Data.SqlDbType.Int, 4, "IntegerValue"), New System.Data.SqlClient.SqlParameter("@ItemDescription", System.Data.SqlDbType.NVarChar, 255, "ItemDescription"), New System.Data.SqlClient.SqlParameter("@ItemName", System.Data.SqlDbType.NVarChar, 254, "ItemName"), New System.Data.SqlClient.SqlParameter("@LastAltered", System.Data.SqlDbType.DateTime, 8, "LastAltered"), New System.Data.SqlClient.SqlParameter("@LastUser", System.Data.SqlDbType.NVarChar, 254, "LastUser"), New System.Data.SqlClient.SqlParameter("@StringValue", System.Data.SqlDbType.NVarChar, 255, "StringValue")})
        '
        'SqlUpdateCommand
        '
        Me.SqlUpdateCommand.CommandText = resources.GetString("SqlUpdateCommand.CommandText")
        Me.SqlUpdateCommand.Connection = Me.SqlConnection2
        Me.SqlUpdateCommand.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@CurrencyValue", System.Data.SqlDbType.Money, 8, "CurrencyValue"), New System.Data.SqlClient.SqlParameter("@DateValue", System.Data.SqlDbType.DateTime, 8, "DateValue"), New System.Data.SqlClient.SqlParameter("@FloatValue", System.Data.SqlDbType.Float, 8, "FloatValue"), New System.Data.SqlClient.SqlParameter("@IntegerValue", System.Data.SqlDbType.Int, 4, "IntegerValue"), New System.Data.SqlClient.SqlParameter("@ItemDescription", System.Data.SqlDbType.NVarChar, 255, "ItemDescription"), New System.Data.SqlClient.SqlParameter("@ItemName", System.Data.SqlDbType.NVarChar, 254, "ItemName"), New System.Data.SqlClient.SqlParameter("@LastAltered", System.Data.SqlDbType.DateTime, 8, "LastAltered"), New System.Data.SqlClient.SqlParameter("@LastUser", System.Data.SqlDbType.NVarChar, 254, "LastUser"), New System.Data.SqlClient.SqlParameter("@StringValue", System.Data.SqlDbType.NVarChar, 255, "StringValue"), New System.Data.SqlClient.SqlParameter("@Original_ItemName", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ItemName", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FSyncOptions
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.TabStrip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.Name = "FSyncOptions"
        Me.ShowInTaskbar = False
        CType(Me.TabStrip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStrip.ResumeLayout(False)
        Me.SharedTabPage.ResumeLayout(False)
        Me.ResumeLayout(False)

	End Sub
	Friend WithEvents TabStrip As Infragistics.Win.UltraWinTabControl.UltraTabStripControl
	Friend WithEvents SharedTabPage As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
	Friend WithEvents ControlContainer As System.Windows.Forms.Panel
    Friend WithEvents cmdApply As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdOK As Infragistics.Win.Misc.UltraButton
	Friend WithEvents SqlConnection1 As System.Data.SqlClient.SqlConnection
	Friend WithEvents SqlSelectCommand2 As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlInsertCommand2 As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlUpdateCommand2 As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlDeleteCommand2 As System.Data.SqlClient.SqlCommand
	Friend WithEvents FdaSQLPriorityDefinitions As System.Data.SqlClient.SqlDataAdapter
	Friend WithEvents FdaSQLFTPProfiles As System.Data.SqlClient.SqlDataAdapter
	Friend WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlInsertCommand1 As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlSelectCommand3 As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlConnection2 As System.Data.SqlClient.SqlConnection
	Friend WithEvents FdaSQLSPI_Control As System.Data.SqlClient.SqlDataAdapter
	Friend WithEvents SqlDeleteCommand As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlInsertCommand As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlUpdateCommand As System.Data.SqlClient.SqlCommand
	Friend WithEvents SqlDeleteCommand1 As System.Data.SqlClient.SqlCommand
#End Region 
End Class
