' Builds and fills two property pages for a sync rule: a security (permissions) page and an
' open-files page. Each Display method first lays out its controls from a ComponentResourceManager
' resource set, inside BeginInit/SuspendLayout and EndInit/ResumeLayout pairs. It then activates
' tooltips, sets HelpTopicId, and loads checkbox states from the bit flags in RuleRow. Finally it
' enables, disables or hides controls according to the rule's method, the servers behind
' RootPathRows and ServerSet, the open-file license summary and EffectiveRights. Any exception is
' caught and passed to AssertDebugNotify, so a failed page is left as far as it was built.
Imports System.ComponentModel
Imports ObteLix.MSPIDesktop

Imports SyncDBLib
Imports SPILicenseLib
Imports QuaroTo
Imports SPIAgentSetLib
Imports SPICommonLib
Imports SyncCommonLib
Imports SyncUtilLib
Imports SyncLicenseLib
Imports SyncObjSecurityLib
Imports SyncAsyncMsgsLib

Imports Infragistics.Win

Partial Friend Class SyncRule
	Implements _StdPropClass, IDisposable
	
	''' <summary>
	''' Count of servers in ServerSet reporting version 5.2 or higher. DisplayPropGroupOpenFiles
	''' resets it to 0 and recounts it every time, then uses it to decide whether the advanced
	''' open-file option can be offered.
	''' </summary>
	Dim m_Num2003Serv As Int32

	''' <summary>
	''' Parent of the permissions, auditing, ownership and preserve-on-replace checkboxes and the
	''' instruction label, so disabling this box also disables those children.
	''' </summary>
	Private frameSecurity As System.Windows.Forms.GroupBox
	Private chkPermissions As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private chkAuditing As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private chkOwnership As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private lblRuleOptionInstux As System.Windows.Forms.Label
	Private chkPreserveOnReplace As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private chkExistingFolders As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private chkSetSecurityNoFileCopy As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private chkNetwareTrustees As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	''' <summary>
	''' Holds the default security source combo and its label; it is hidden unless the rule method
	''' is Clone or Update.
	''' </summary>
	Private grpMMSecurity As System.Windows.Forms.GroupBox
	Private lblMMSecurity As System.Windows.Forms.Label
	Private comboSecurSource As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Private chkCopyOpen As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private chkForceDestClosed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private lblForceDestClosed As System.Windows.Forms.Label
	Private chkAdvOpenFile As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Private chkAdvOpenFileAlways As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	''' <summary>
	''' Retry count for busy files; zero turns off the wait-time controls below it.
	''' </summary>
	Private nudRetryBusyCount As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	Private lblRetryBusyCount As System.Windows.Forms.Label
	''' <summary>
	''' Date-time editor used as a duration: only its time part, shown as hh:mm:ss, carries the
	''' retry wait in seconds.
	''' </summary>
	Private dtpRetryBusyWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Private lblRetryBusyWait As System.Windows.Forms.Label

#Region " Permissions page "


    ''' <summary>
    ''' Lays out the security page, then mirrors the rule's security flag bits into the checkboxes.
    ''' It fills the security-source combo for Clone/Update rules and applies NetWare, dependency
    ''' and rights-based enabling, in that order, so later steps override earlier ones.
    ''' </summary>
    Private Sub DisplayPropGroupPermissions()
        Dim Index As Int32
        Dim netwareCount As Int32
        Try
            ' Layout text, positions and tooltips come from the resources of
            ' FLayoutRulePermissions, so the names passed to ApplyResources must match keys in
            ' that resource set.
            Dim resources As New ComponentResourceManager(GetType(FLayoutRulePermissions))
            ' Suspending layout and starting ISupportInitialize batches the property changes
            ' below; the matching ResumeLayout/EndInit calls follow the last control setup.
            Me.frameSecurity.SuspendLayout()
            DirectCast(Me.chkPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
            DirectCast(Me.chkAuditing, System.ComponentModel.ISupportInitialize).BeginInit()
            DirectCast(Me.chkOwnership, System.ComponentModel.ISupportInitialize).BeginInit()
            DirectCast(Me.chkPreserveOnReplace, System.ComponentModel.ISupportInitialize).BeginInit()
            DirectCast(Me.chkExistingFolders, System.ComponentModel.ISupportInitialize).BeginInit()
            DirectCast(Me.chkSetSecurityNoFileCopy, System.ComponentModel.ISupportInitialize).BeginInit()
            DirectCast(Me.chkNetwareTrustees, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.grpMMSecurity.SuspendLayout()
            DirectCast(Me.comboSecurSource, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'frameSecurity
            '
            resources.ApplyResources(Me.frameSecurity, "frameSecurity")
            Me.frameSecurity.BackColor = System.Drawing.Color.Transparent
            ' Only these five controls become children of frameSecurity, so only they are covered
            ' when frameSecurity.Enabled is set to False further down.
            Me.frameSecurity.Controls.Add(Me.chkPermissions)
            Me.frameSecurity.Controls.Add(Me.chkAuditing)
            Me.frameSecurity.Controls.Add(Me.chkOwnership)
            Me.frameSecurity.Controls.Add(Me.chkPreserveOnReplace)
            Me.frameSecurity.Controls.Add(Me.lblRuleOptionInstux)
            Me.frameSecurity.ForeColor = System.Drawing.SystemColors.ControlText
            Me.frameSecurity.Name = "frameSecurity"
            Me.frameSecurity.TabStop = False
            '
            'chkPermissions
            '
            Me.chkPermissions.BackColor = System.Drawing.Color.Transparent
            Me.chkPermissions.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(Me.chkPermissions, "chkPermissions")
            Me.chkPermissions.Name = "chkPermissions"
            Me.chkPermissions.UseMnemonics = True
            '
            'chkAuditing
            '
            Me.chkAuditing.BackColor = System.Drawing.Color.Transparent
            Me.chkAuditing.BackColorInternal = System.Drawing.Color.Transparent
            resources.ApplyResources(Me.chkAuditing, "chkAuditing")
            Me.chkAuditing.Name = "chkAuditing"
            Me.chkAuditing.UseMnemonics = True
            '
            'chkOwnership
            '
            resources.ApplyResources(Me.chkOwnership, "chkOwnership")
            Me.chkOwnership.BackColor = System.Drawing.Color.Transparent
            Me.chkOwnership.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkOwnership.Name = "chkOwnership"
            Me.chkOwnership.UseMnemonics = True
            '
            'chkPreserveOnReplace
            '
            resources.ApplyResources(Me.chkPreserveOnReplace, "chkPreserveOnReplace")
            Me.chkPreserveOnReplace.BackColor = System.Drawing.Color.Transparent
            Me.chkPreserveOnReplace.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkPreserveOnReplace.Name = "chkPreserveOnReplace"
            Me.chkPreserveOnReplace.UseMnemonics = True
            '
            'lblRuleOptionInstux
            '
            resources.ApplyResources(Me.lblRuleOptionInstux, "lblRuleOptionInstux")
            Me.lblRuleOptionInstux.BackColor = System.Drawing.Color.Transparent
            Me.lblRuleOptionInstux.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRuleOptionInstux.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRuleOptionInstux.Name = "lblRuleOptionInstux"
            '
            'chkExistingFolders
            '
            resources.ApplyResources(Me.chkExistingFolders, "chkExistingFolders")
            Me.chkExistingFolders.BackColor = System.Drawing.Color.Transparent
            Me.chkExistingFolders.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkExistingFolders.Name = "chkExistingFolders"
            Me.chkExistingFolders.UseMnemonics = True
            '
            'chkSetSecurityNoFileCopy
            '
            resources.ApplyResources(Me.chkSetSecurityNoFileCopy, "chkSetSecurityNoFileCopy")
            Me.chkSetSecurityNoFileCopy.BackColor = System.Drawing.Color.Transparent
            Me.chkSetSecurityNoFileCopy.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkSetSecurityNoFileCopy.Name = "chkSetSecurityNoFileCopy"
            Me.chkSetSecurityNoFileCopy.UseMnemonics = True
            '
            'chkNetwareTrustees
            '
            resources.ApplyResources(Me.chkNetwareTrustees, "chkNetwareTrustees")
            Me.chkNetwareTrustees.BackColor = System.Drawing.Color.Transparent
            Me.chkNetwareTrustees.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkNetwareTrustees.Name = "chkNetwareTrustees"
            Me.chkNetwareTrustees.UseMnemonics = True
            '
            'grpMMSecurity
            '
            resources.ApplyResources(Me.grpMMSecurity, "grpMMSecurity")
            Me.grpMMSecurity.Controls.Add(Me.comboSecurSource)
            Me.grpMMSecurity.Controls.Add(Me.lblMMSecurity)
            Me.grpMMSecurity.Name = "grpMMSecurity"
            Me.grpMMSecurity.TabStop = False
            '
            'lblMMSecurity
            '
            resources.ApplyResources(Me.lblMMSecurity, "lblMMSecurity")
            Me.lblMMSecurity.Name = "lblMMSecurity"
            '
            'comboSecurSource
            '
            Me.comboSecurSource.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            resources.ApplyResources(Me.comboSecurSource, "comboSecurSource")
            Me.comboSecurSource.Name = "comboSecurSource"
            Me.frameSecurity.ResumeLayout(False)
            DirectCast(Me.chkPermissions, System.ComponentModel.ISupportInitialize).EndInit()
            DirectCast(Me.chkAuditing, System.ComponentModel.ISupportInitialize).EndInit()
            DirectCast(Me.chkOwnership, System.ComponentModel.ISupportInitialize).EndInit()
            DirectCast(Me.chkPreserveOnReplace, System.ComponentModel.ISupportInitialize).EndInit()
            DirectCast(Me.chkExistingFolders, System.ComponentModel.ISupportInitialize).EndInit()
            DirectCast(Me.chkSetSecurityNoFileCopy, System.ComponentModel.ISupportInitialize).EndInit()
            DirectCast(Me.chkNetwareTrustees, System.ComponentModel.ISupportInitialize).EndInit()
            Me.grpMMSecurity.ResumeLayout(False)
            Me.grpMMSecurity.PerformLayout()
            DirectCast(Me.comboSecurSource, System.ComponentModel.ISupportInitialize).EndInit()

            ' Tooltips are read from the same resource set used for layout.
            Call PropParentClass.ActivateToolTips(resources)

            HelpTopicId = "13"

            frameSecurity.Visible = True
            chkPermissions.Visible = True
            chkAuditing.Visible = True
            chkOwnership.Visible = True
            chkPreserveOnReplace.Visible = True
            lblRuleOptionInstux.Visible = True
            chkExistingFolders.Visible = True
            chkSetSecurityNoFileCopy.Visible = True
            chkNetwareTrustees.Visible = True
            ' Hidden by default and shown again only inside the Clone/Update branch below; its
            ' children are made visible so they appear whenever the group does.
            grpMMSecurity.Visible = False
            lblMMSecurity.Visible = True
            comboSecurSource.Visible = True

            With RuleRow
                ' Each checkbox reflects one bit of RuleRow.Flags: a nonzero AND result means the
                ' bit is set. Note that chkSetSecurityNoFileCopy maps to the CopySubtreeStructure
                ' bit.
                chkPermissions.Checked = (.Flags And SyncDBLib.eRule.Permissions) <> 0
                chkAuditing.Checked = (.Flags And SyncDBLib.eRule.Auditing) <> 0
                chkOwnership.Checked = (.Flags And SyncDBLib.eRule.Owner) <> 0
                chkPreserveOnReplace.Checked = (.Flags And SyncDBLib.eRule.PreserveOnReplace) <> 0
                chkExistingFolders.Checked = (.Flags And SyncDBLib.eRule.SecurityExistingFolders) <> 0
                chkSetSecurityNoFileCopy.Checked = (.Flags And SyncDBLib.eRule.CopySubtreeStructure) <> 0
                chkNetwareTrustees.Checked = (.Flags And SyncDBLib.eRule.NetwareGroups) <> 0

                ' The default security source choice is offered only for Clone and Update methods.
                If (.Method = eSync.Clone) OrElse (.Method = eSync.Update) Then
                    grpMMSecurity.Visible = True
                    comboSecurSource.Items.Clear()
                    ' Item value 0 is the fallback selection; it stays selected if no root path's
                    ' RootNumber equals SourceRootNum.
                    Dim vlDefault As Infragistics.Win.ValueListItem = comboSecurSource.Items.Add(0, "[No default source for security]")
                    Dim vlPath As Infragistics.Win.ValueListItem
                    For Index = 0 To UBound(RootPathRows)
                        ' Each root path adds an item whose value is its RootNumber and whose text
                        ' is the agent's display name in brackets followed by the path. For
                        ' example, display name A and path D:\x give "[A]D:\x".
                        vlPath = comboSecurSource.Items.Add(RootPathRows(Index).RootNumber, _
                            String.Format("[{0}]{1}", ServerSet(RootPathRows(Index).AgentId).DisplayName, RootPathRows(Index).RootPath))
                        ' If several rows share the matching root number, the last one added
                        ' becomes the selection.
                        If RootPathRows(Index).RootNumber = SourceRootNum Then vlDefault = vlPath
                    Next
                    comboSecurSource.SelectedItem = vlDefault
                End If
            End With

            ' The existing-folders and no-file-copy options only apply when at least one of
            ' permissions, auditing or ownership is being synchronized.
            If chkPermissions.Checked Or chkAuditing.Checked Or chkOwnership.Checked Then
                chkExistingFolders.Enabled = True
                chkSetSecurityNoFileCopy.Enabled = True
            Else
                chkExistingFolders.Enabled = False
                chkSetSecurityNoFileCopy.Enabled = False
            End If

            'netware trustees checkbox is only visible if there's two or more netware agents selected in the rule
            Dim server As SPIServerItem
            netwareCount = 0
            ' ServerId 0 is treated as the local machine; any other id is looked up in ServerSet.
            For Index = 0 To UBound(RootPathRows)
                If RootPathRows(Index).ServerId = 0 Then
                    server = ServerSet.LocalServer
                Else
                    server = ServerSet(RootPathRows(Index).ServerId)
                End If
                If server.IsNetwareNet = True Then netwareCount += 1
            Next
            server = Nothing

            ' The trustees option needs at least two NetWare servers. For example, one NetWare
            ' root path hides it, and two show it.
            If netwareCount > 1 Then chkNetwareTrustees.Visible = True Else chkNetwareTrustees.Visible = False

            'disable the entire permissions property if source of all selected agents is NetWare
            If netwareCount >= RootPathRows.Length Then
                chkPermissions.Enabled = False
                chkAuditing.Enabled = False
                chkOwnership.Enabled = False
                chkPreserveOnReplace.Enabled = False
            Else
                chkPermissions.Enabled = True
                chkAuditing.Enabled = True
                chkOwnership.Enabled = True
                chkPreserveOnReplace.Enabled = True
                ' Runs only in the branch where at least one root path is not NetWare, after the
                ' four main boxes have been enabled.
                Call EnableSecurityControls()
            End If

            ' Without the Change right the page becomes read-only. This check comes last so it
            ' overrides every Enabled value set above, including those from the dependency and
            ' NetWare checks.
            If (EffectiveRights And SyncDBLib.eRuleGroupPermissions.Change) = 0 Then
                frameSecurity.Enabled = False
                chkExistingFolders.Enabled = False
                chkSetSecurityNoFileCopy.Enabled = False
                chkNetwareTrustees.Enabled = False
                grpMMSecurity.Enabled = False
            End If

        Catch ex As Exception
            ' Any failure during layout or loading is reported here and the page is left partly
            ' filled.
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Open Files page "

    ''' <summary>
    ''' Lays out the open-files page, counts 5.2+ and unresolved servers, and reads the open-file
    ''' license summary. From these it decides whether advanced open-file support is available, then
    ''' loads flags, retry count and retry wait from RuleRow and applies rights-based disabling.
    ''' </summary>
    Private Sub DisplayPropGroupOpenFiles()
        Dim ind As Int32
        Dim unresReSvr As Int32
        Try
            ' Layout text and tooltips come from the resources of FLayoutRuleOpenFiles.
            Dim resources As New ComponentResourceManager(GetType(FLayoutRuleOpenFiles))
            DirectCast(Me.nudRetryBusyCount, System.ComponentModel.ISupportInitialize).BeginInit()
            DirectCast(Me.dtpRetryBusyWait, System.ComponentModel.ISupportInitialize).BeginInit()
            resources.ApplyResources(Me.lblForceDestClosed, "lblForceDestClosed")
            Me.lblForceDestClosed.BackColor = System.Drawing.Color.Transparent
            Me.lblForceDestClosed.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblForceDestClosed.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblForceDestClosed.Name = "lblForceDestClosed"
            resources.ApplyResources(Me.lblRetryBusyCount, "lblRetryBusyCount")
            Me.lblRetryBusyCount.BackColor = System.Drawing.Color.Transparent
            Me.lblRetryBusyCount.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRetryBusyCount.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRetryBusyCount.Name = "lblRetryBusyCount"
            resources.ApplyResources(Me.lblRetryBusyWait, "lblRetryBusyWait")
            Me.lblRetryBusyWait.BackColor = System.Drawing.Color.Transparent
            Me.lblRetryBusyWait.Cursor = System.Windows.Forms.Cursors.Default
            Me.lblRetryBusyWait.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblRetryBusyWait.Name = "lblRetryBusyWait"
            '
            'chkCopyOpen
            '
            resources.ApplyResources(Me.chkCopyOpen, "chkCopyOpen")
            Me.chkCopyOpen.BackColor = System.Drawing.Color.Transparent
            Me.chkCopyOpen.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkCopyOpen.Name = "chkCopyOpen"
            Me.chkCopyOpen.UseMnemonics = True
            '
            'chkAdvOpenFile
            '
            resources.ApplyResources(Me.chkAdvOpenFile, "chkAdvOpenFile")
            Me.chkAdvOpenFile.BackColor = System.Drawing.Color.Transparent
            Me.chkAdvOpenFile.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkAdvOpenFile.Name = "chkAdvOpenFile"
            Me.chkAdvOpenFile.UseMnemonics = True
            '
            'chkForceDestClosed
            '
            resources.ApplyResources(Me.chkForceDestClosed, "chkForceDestClosed")
            Me.chkForceDestClosed.BackColor = System.Drawing.Color.Transparent
            Me.chkForceDestClosed.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkForceDestClosed.Name = "chkForceDestClosed"
            Me.chkForceDestClosed.UseMnemonics = True
            '
            'nudRetryBusyCount
            '
            resources.ApplyResources(Me.nudRetryBusyCount, "nudRetryBusyCount")
            ' Accepts up to eight digits with no negative values; the prompt character is a space.
            Me.nudRetryBusyCount.MaskInput = "{LOC}nn,nnn,nnn"
            Me.nudRetryBusyCount.MinValue = 0
            Me.nudRetryBusyCount.Name = "nudRetryBusyCount"
            Me.nudRetryBusyCount.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.nudRetryBusyCount.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
            '
            'dtpRetryBusyWait
            '
            resources.ApplyResources(Me.dtpRetryBusyWait, "dtpRetryBusyWait")
            ' The date part is a fixed placeholder; only hh:mm:ss is editable and it is
            ' overwritten from RuleRow further down.
            Me.dtpRetryBusyWait.DateTime = New Date(2005, 8, 1, 0, 0, 0, 0)
            Me.dtpRetryBusyWait.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
            Me.dtpRetryBusyWait.MaskInput = "{LOC}hh:mm:ss"
            Me.dtpRetryBusyWait.Name = "dtpRetryBusyWait"
            Me.dtpRetryBusyWait.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
            Me.dtpRetryBusyWait.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
            Me.dtpRetryBusyWait.SpinWrap = True
            Me.dtpRetryBusyWait.Value = New Date(2005, 8, 1, 0, 0, 0, 0)
            '
            'chkAdvOpenFileAlways
            '
            resources.ApplyResources(Me.chkAdvOpenFileAlways, "chkAdvOpenFileAlways")
            Me.chkAdvOpenFileAlways.BackColor = System.Drawing.Color.Transparent
            Me.chkAdvOpenFileAlways.BackColorInternal = System.Drawing.Color.Transparent
            Me.chkAdvOpenFileAlways.Name = "chkAdvOpenFileAlways"
            ' chkAdvOpenFileAlways gets its tooltip set directly from the resources in addition to
            ' ActivateToolTips.
            Me.ToolTip.SetToolTip(Me.chkAdvOpenFileAlways, resources.GetString("chkAdvOpenFileAlways.ToolTip"))
            Me.chkAdvOpenFileAlways.UseMnemonics = True

            Dim restser As String

            DirectCast(Me.nudRetryBusyCount, System.ComponentModel.ISupportInitialize).EndInit()
            DirectCast(Me.dtpRetryBusyWait, System.ComponentModel.ISupportInitialize).EndInit()

            Call PropParentClass.ActivateToolTips(resources)

            HelpTopicId = "17"

            ' Restore relationships use help topic 120 instead of 17.
            If IsRestoreRel = True Then
                HelpTopicId = "120"
            End If

            lblForceDestClosed.Visible = True
            lblRetryBusyCount.Visible = True
            lblRetryBusyWait.Visible = True
            chkCopyOpen.Visible = True
            chkAdvOpenFile.Visible = True
            chkAdvOpenFileAlways.Visible = True
            chkForceDestClosed.Visible = True
            nudRetryBusyCount.Visible = True
            dtpRetryBusyWait.Visible = True

            ' Both counters are reset on each display; m_Num2003Serv is a field and would
            ' otherwise grow each time the page is shown.
            m_Num2003Serv = 0
            unresReSvr = 0
            ' ServerSet is indexed from 1 to Count here, and Nothing entries are skipped. Each
            ' server's name and version are written to the log.
            For ind = 1 To ServerSet.Count
                If (Not ServerSet(ind) Is Nothing) Then
                    With ServerSet(ind)
                        restser = ("Server name = " & .ServerName)
                        Call SPIMsgManager.cSPI.cSPILog.InsertMsg(restser, True, True)
                        restser = "Version = " & .VersionMajor & "." & .VersionMinor
                        Call SPIMsgManager.cSPI.cSPILog.InsertMsg(restser, True, True)
                        ' Version 5.1 is not counted; 5.2 and 6.0 are.
                        If .VersionMajor > 5 OrElse (.VersionMajor = 5 AndAlso .VersionMinor >= 2) Then
                            ' Windows Server 2003
                            m_Num2003Serv = m_Num2003Serv + 1
                        End If
                        ' A server with unknown type and version 0.0 has not reported its details,
                        ' so it is counted as unresolved rather than ruled out.
                        If .ServerType = SPIAgentSetLib.SPIAgentItem.SV_Constant.SV_Unknown AndAlso _
                            .VersionMajor = 0 AndAlso .VersionMinor = 0 Then
                            unresReSvr = unresReSvr + 1
                        End If
                    End With
                End If
            Next
            With RuleRow

                chkCopyOpen.Checked = (.Flags And SyncDBLib.eRule.CopyOpen) <> 0
                chkForceDestClosed.Checked = (.Flags And SyncDBLib.eRule.ForceDestSelfClose) <> 0

                restser = ("m_Num2003Serv = " & m_Num2003Serv)
                Call SPIMsgManager.cSPI.cSPILog.InsertMsg(restser, True, True)
                restser = ("UnresolvedSvrs = " & unresReSvr)
                Call SPIMsgManager.cSPI.cSPILog.InsertMsg(restser, True, True)

                Dim licenseSummary As SPILicenseLib.SPILicense.SPI_LicenseSummary = Nothing
                ' If no summary exists for the open-file product, a newly constructed one is used
                ' so the license check below has an object to read.
                If cSPILicense.LicenseSummaries.TryGetValue(SPICommon.ProductIds.idOpenFile, licenseSummary) = False Then
                    licenseSummary = New Global.SPILicenseLib.SPILicense.SPI_LicenseSummary
                End If

                ' Advanced open-file support is turned off only when all three counts are zero:
                ' licensed servers plus workstations, 5.2+ servers and unresolved servers. For
                ' example, no license and no 5.2+ servers but one unresolved server still leaves
                ' it enabled. The off branch also clears the AdvOpenFiles bit in RuleRow.Flags
                ' itself, so displaying the page changes the rule data.
                If ((licenseSummary.Servers + licenseSummary.Workstations) = 0) AndAlso _
                    (m_Num2003Serv = 0) AndAlso (unresReSvr = 0) Then
                    chkAdvOpenFile.Enabled = False
                    chkAdvOpenFile.Checked = False
                    .Flags = (.Flags And Not SyncDBLib.eRule.AdvOpenFiles)
                Else
                    chkAdvOpenFile.Enabled = True
                    chkAdvOpenFile.Checked = (.Flags And SyncDBLib.eRule.AdvOpenFiles) <> 0
                    ' Advanced open-file support implies copying open files, so the copy-open box
                    ' is forced on even if its own flag bit was clear.
                    If chkAdvOpenFile.Checked Then
                        chkCopyOpen.Checked = True
                    End If
                End If
                ' The Always option depends on the advanced option: it is enabled only when
                ' advanced is checked, and it is checked only when its flag is set and advanced is
                ' checked.
                chkAdvOpenFileAlways.Enabled = chkAdvOpenFile.Checked
                chkAdvOpenFileAlways.Checked = (((.Flags And SyncDBLib.eRule.AlwaysOpenFiles) <> 0) AndAlso chkAdvOpenFile.Checked)

                nudRetryBusyCount.Value = .RetryBusyCount
                ' The wait is stored in seconds with a 30-second floor. For example, 10 is shown
                ' as 00:00:30, and 3600 is shown as 01:00:00 by adding it to a fixed base date.
                If .RetryBusyWait < 30 Then
                    'clean up: time is 30 second minimum. If we imported something less, show minimum
                    dtpRetryBusyWait.Value = (#1/1/1900#).AddSeconds(30)
                Else
                    dtpRetryBusyWait.Value = (#1/1/1900#).AddSeconds(.RetryBusyWait)
                End If

                ' The wait time only matters if there is at least one retry, so a count of 0 greys
                ' out the wait label and editor.
                lblRetryBusyWait.Enabled = (.RetryBusyCount > 0)
                dtpRetryBusyWait.Enabled = (.RetryBusyCount > 0)

                'for monitor rule, handle busy count and delay description differently depending
                'on whether the monitor rule is using OpenFile support (copy includes opens)
                If chkCopyOpen.Checked = True Then
                    lblRetryBusyCount.Text = "Number of times to retry a busy file. For a Monitor, number of retries before exception signaled. "
                    lblRetryBusyWait.Text = "Time between retries. For a Monitor, the delay time before open file support is used. "
                    ToolTip.SetToolTip(dtpRetryBusyWait, "A long delay, such as 1 hour, is recommended when using open file support with a monitor. ")
                Else
                    lblRetryBusyCount.Text = "Number of times to retry a busy file. "
                    lblRetryBusyWait.Text = "Time between retries. "
                    ToolTip.SetToolTip(dtpRetryBusyWait, "")
                End If
            End With

            ' Without the Change right every editable control on this page is disabled. This runs
            ' after the license and retry logic so it overrides their Enabled values.
            If (EffectiveRights And SyncDBLib.eRuleGroupPermissions.Change) = 0 Then
                chkCopyOpen.Enabled = False
                chkAdvOpenFile.Enabled = False
                chkAdvOpenFileAlways.Enabled = False
                chkForceDestClosed.Enabled = False
                nudRetryBusyCount.Enabled = False
                dtpRetryBusyWait.Enabled = False
            End If

        Catch ex As Exception
            ' Any failure during layout, server counting or flag loading is reported here and the
            ' page is left partly filled.
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
