#Region "Imports"
Imports System
Imports System.IO
Imports System.Data
Imports System.Math
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports Microsoft.Win32
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.Misc

Imports SPICommonLib.SPIConstants
Imports SyncCommonLib.SyncCommon
Imports SyncFileTaskLib
Imports SPICommonLib
Imports SPILicenseLib.SPICrypto
Imports SPIDBLib
Imports SyncDBLib
Imports SyncOptionsLib.FSyncOptions
#End Region

Partial Public Class SyncOptions
#Region "Declarations"
       ' Specific table/database access
       ' User interface and confirmation values
#End Region

#Region "General Properties Groups"
#End Region

#Region "Logging Properties Group"
#End Region

#Region "Alerts Property Group"
#End Region

#Region "Scheduler Property Group"
#End Region

#Region "Task Priority Property Group"
#End Region

#Region "FTP Property Group"
#End Region

#Region "Validation"
       ''' <summary>
       ''' Reads the controls of the property group last shown (LastPropGroup) into the New* fields,
       ''' or into the selected priority or FTP profile row. A zero hWnd reads the whole group,
       ''' while a control's handle limits the work to that one control. The function returns True
       ''' only when it reaches the end, so every failed check and every exception leave it False.
       ''' Quiet suppresses the message and the focus change for the logging checks, but not for the
       ''' default-priority check.
       ''' </summary>
       Friend Function ValidProperties(ByVal hWnd As IntPtr, Optional ByRef Quiet As Boolean = False) As Boolean
           Dim RoutineIndex As Integer
           Try
               Dim ColIndex As Integer
               Dim ProfileChanged As Boolean
               Dim PriorityRow As DBTables.PriorityDefinitionsRow
               Dim NewPeakBandwidth As Integer
               Dim NewSduSize As Integer
               Dim PriorityChanged As Boolean
               Dim OriginalTime As DateTime
               Dim FtpRow As DBTables.FtpProfilesRow
               Dim Protocols As Rebex.Net.TlsVersion
               Dim EncryptedUser As String
               Dim PlainUser As String
               Dim EncryptedPassword As String
               Dim PlainPassword As String

               ' The routine index is pushed before the SkipEvents test, so the pop in Finally
               ' also balances the early exit. With SkipEvents set, the function returns False
               ' without reading any control.
               RoutineIndex = SPIMsgManager.cSPI.SPI_RoutinePush("SyncOptions.ValidProperties", -2)
               If SkipEvents Then
                   Exit Function
               End If

               ' Only LastPropGroup's controls are read. A value outside the six groups matches no
               ' case, and the function then returns True without changing anything.
               Select Case LastPropGroup
                   Case SyncOptions.PropGroups.PropGroupGeneral
                       ' The general group is read in full whatever hWnd is. Checked gives True,
                       ' while Unchecked or Indeterminate give False.
                       NewConfirmDelete = chkConfirmDeletes.CheckState = CheckState.Checked
                       NewPreviewPrompt = chkPreviewPrompt.CheckState = CheckState.Checked
                       NewUNCPaths = chkConvertToUNC.CheckState = CheckState.Checked
                       New1HrDifferential = chk1HrDiffEqual.CheckState = CheckState.Checked
                       NewTrialRunFolder = txtTrialRunFolder.Text

                   Case SyncOptions.PropGroups.PropGroupLogging
                       ' These four trace boxes are read on every pass of this group, not only
                       ' when hWnd is zero or names one of them.
                       NewTraceUserInterface = chkTraceUserInterface.CheckState = CheckState.Checked
                       NewTraceWrap = chkTraceWrap.CheckState = CheckState.Checked
                       NewTraceJobs = chkTraceJobs.CheckState = CheckState.Checked
                       NewTraceScheduler = chkTraceScheduler.CheckState = CheckState.Checked
                       ' Each level combo is checked only on a whole-group pass or when hWnd is
                       ' that combo. With no selection the function exits False before storing the
                       ' level, and the remaining logging fields are not read.
                       If hWnd = IntPtr.Zero OrElse hWnd = comboReportingLevel.Handle Then
                           If comboReportingLevel.SelectedIndex = -1 Then
                               If Not Quiet Then
                                   SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(1671), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                   comboReportingLevel.Focus()
                               End If
                               Exit Function
                           End If
                           ' The level comes from the selected item's DataValue, not its position
                           ' in the list.
                           NewJobLogLevel = CInt(comboReportingLevel.SelectedItem.DataValue)
                       End If
                       If hWnd = IntPtr.Zero OrElse hWnd = comboWinLogLevel.Handle Then
                           If comboWinLogLevel.SelectedIndex = -1 Then
                               If Not Quiet Then
                                   SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3341), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                   comboWinLogLevel.Focus()
                               End If
                               Exit Function
                           End If
                           NewWinLogLevel = CInt(comboWinLogLevel.SelectedItem.DataValue)
                       End If
                       ' An unticked purge box stores 0 whatever hWnd is. A ticked box takes the
                       ' spinner value only on a whole-group pass or when hWnd is the spinner.
                       If chkPurgeLog.CheckState = CheckState.Checked Then
                           If hWnd = IntPtr.Zero Or hWnd = nudPurgeLog.Handle Then
                               NewPurgeLogInterval = CInt(nudPurgeLog.Value)
                           End If
                       Else
                           NewPurgeLogInterval = 0
                       End If
                       ' The trace output folder is stored as typed on every pass, with no
                       ' existence check, unlike the UI trace folder below.
                       NewTraceFolder = txtTraceOutput.Text
                       If hWnd = IntPtr.Zero OrElse hWnd = txtUITraceFolder.Handle Then
                           ' A blank or whitespace-only UI trace folder is accepted and stored. A
                           ' non-blank path must name an existing directory, or the function exits
                           ' False and the old value is kept.
                           If Len(Trim(txtUITraceFolder.Text)) > 0 And Not Directory.Exists(txtUITraceFolder.Text) Then
                               If Not Quiet Then
                                   SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3760), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                                   txtUITraceFolder.Focus()
                               End If
                               Exit Function
                           End If
                           NewUITraceFolder = txtUITraceFolder.Text
                       End If

                   Case SyncOptions.PropGroups.PropGroupAlerts
                       ' With no selection, or with the entry whose text equals message 171, the
                       ' alert name is stored as an empty string.
                       If comboAlertName.SelectedIndex <> -1 Then
                           NewAlertName = comboAlertName.Text
                           If NewAlertName = SPIMsgManager.SPI_Msg(171) Then
                               NewAlertName = ""
                           End If
                       Else
                           NewAlertName = ""
                       End If
                       ' The threshold keeps its previous value when nothing is selected.
                       If comboAlertThreshold.SelectedIndex <> -1 Then
                           NewAlertThreshold = CInt(comboAlertThreshold.SelectedItem.DataValue)
                       End If
                       ' Only the AlertOnMissed bit of NewDefaultSchedFlags changes: Or sets it
                       ' and And Not clears it, while all other bits keep their value.
                       If chkAlertOnMissed.CheckState = CheckState.Checked Then
                           NewDefaultSchedFlags = NewDefaultSchedFlags Or SchedulesFlags.AlertOnMissed
                       Else
                           NewDefaultSchedFlags = NewDefaultSchedFlags And Not SchedulesFlags.AlertOnMissed
                       End If

                   Case SyncOptions.PropGroups.PropGroupScheduler
                       ' Radio index 0, 1 or 2 maps to the same number. With no option checked,
                       ' NewRunMissedJobs keeps its previous value.
                       If optReschedule.CheckedIndex = 0 Then
                           NewRunMissedJobs = 0
                       ElseIf optReschedule.CheckedIndex = 1 Then
                           NewRunMissedJobs = 1
                       ElseIf optReschedule.CheckedIndex = 2 Then
                           NewRunMissedJobs = 2
                       End If
                       ' The range is read only for the run-if-within option and is kept as whole
                       ' minutes of the picker's time of day. For example, 01:30 gives 90.
                       If NewRunMissedJobs = JobMissedOptions.EnumRunIfWithin Then
                           If hWnd = IntPtr.Zero OrElse hWnd = dtpMissedRange.Handle Then
                               NewRunMissedJobsMax = CInt(dtpMissedRange.DateTime.TimeOfDay.TotalMinutes)
                           End If
                       End If
                       If hWnd = IntPtr.Zero OrElse hWnd = dtpDefaultSchedTime.Handle Then
                           ' The default time is kept as seconds past midnight. For example, 02:00
                           ' gives 7200.
                           NewDefaultTime = dtpDefaultSchedTime.DateTime.TimeOfDay.TotalSeconds
                       End If
                       ' The job limit is read on every pass of this group.
                       NewMaxJobs = CInt(nudMaxJobs.Value)

                   Case SyncOptions.PropGroups.PropGroupPriority
                       ' Index 0 and no selection both leave PriorityRow as Nothing, so the first
                       ' list entry is never edited here. Otherwise the row is found by the item's
                       ' DataValue, and a failed lookup also gives Nothing and skips the group.
                       If comboPriorityList.SelectedIndex <= 0 Then
                           PriorityRow = Nothing
                       Else
                           PriorityRow = cSyncDBAccess.Tables.PriorityDefinitions.FindByPriorityId(CInt(comboPriorityList.SelectedItem.DataValue))
                       End If
                       If PriorityRow IsNot Nothing Then
                           If hWnd = IntPtr.Zero OrElse hWnd = comboPriorityList.Handle Then
                               ' When the combo text differs from the name box, hWnd is reset to
                               ' zero. Every check below then reads its control, so the whole
                               ' group is copied into the row.
                               If comboPriorityList.Text <> txtPriorityName.Text Then
                                   hWnd = IntPtr.Zero
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = txtPriorityName.Handle Then
                               ' Each field is written only when it differs, so an equal value
                               ' does not add an edit to the row.
                               If PriorityRow.PriorityName <> txtPriorityName.Text Then
                                   PriorityRow.PriorityName = txtPriorityName.Text
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = comboTaskPriority.Handle Then
                               If PriorityRow.TaskPriority <> CInt(comboTaskPriority.SelectedItem.DataValue) Then
                                   PriorityRow.TaskPriority = CInt(comboTaskPriority.SelectedItem.DataValue)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = dtpEventDelay.Handle Then
                               ' The event delay is stored in seconds of the picker's time of day.
                               ' For example, 00:00:45 gives 45.
                               If PriorityRow.EventDelay <> dtpEventDelay.DateTime.TimeOfDay.TotalSeconds Then
                                   PriorityRow.EventDelay = dtpEventDelay.DateTime.TimeOfDay.TotalSeconds
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = chkDefaultPriority.Handle Then
                               ' Ticking makes this row the default. Unticking resets the default
                               ' to -1 only if this row is the current default, so another row's
                               ' default is left alone.
                               If chkDefaultPriority.CheckState = CheckState.Checked Then
                                   NewDefaultPriorityID = PriorityRow.PriorityId
                               ElseIf NewDefaultPriorityID = PriorityRow.PriorityId Then
                                   NewDefaultPriorityID = -1
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = nudMaxNetLoad.Handle Then
                               ' CByte raises an overflow for a spinner value outside 0 to 255.
                               ' The Catch handles it, and the function returns False.
                               If PriorityRow.MaxNetLoad <> CByte(nudMaxNetLoad.Value) Then
                                   PriorityRow.MaxNetLoad = CByte(nudMaxNetLoad.Value)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = nudMaxBPS.Handle Then
                               ' The spinner value is divided by 8 and multiplied by 1000, with
                               ' CInt rounding any fraction. For example, 64 gives 8000.
                               NewPeakBandwidth = CInt(CDbl(nudMaxBPS.Value) / 8 * 1000)
                               If PriorityRow.PeakBandwidth <> NewPeakBandwidth Then
                                   PriorityRow.PeakBandwidth = NewPeakBandwidth
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = nudMaxBlksize.Handle Then
                               ' The block size spinner is multiplied by 1024. For example, 4
                               ' gives 4096.
                               NewSduSize = CInt(nudMaxBlksize.Value) * 1024
                               If PriorityRow.MaxSduSize <> NewSduSize Then
                                   PriorityRow.MaxSduSize = NewSduSize
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = nudWorkerThreads.Handle Then
                               If PriorityRow.NumThreads <> CInt(nudWorkerThreads.Value) Then
                                   PriorityRow.NumThreads = CInt(nudWorkerThreads.Value)
                               End If
                           End If
                           ' This runs on a whole-group pass with no default priority (zero or
                           ' below). The message appears even when Quiet is set, the priority tab
                           ' is selected, and the function exits False. The row may already hold
                           ' the edits made above.
                           If hWnd = IntPtr.Zero AndAlso NewDefaultPriorityID <= 0 Then
                               SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(1683), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                               PropForm.TabStrip.SelectedTab = PropForm.TabStrip.Tabs(LastPropGroup)
                               Exit Function
                           End If
                           ' A Modified row is compared column by column against its original
                           ' values. If no column differs, RejectChanges returns the row to
                           ' Unchanged, so edits that restored the old values are not saved.
                           If PriorityRow.RowState = DataRowState.Modified Then
                               PriorityChanged = False
                               For ColIndex = 0 To cSyncDBAccess.Tables.PriorityDefinitions.Columns.Count - 1
                                   If Not PriorityRow(ColIndex, DataRowVersion.Current).Equals(PriorityRow(ColIndex, DataRowVersion.Original)) Then
                                       ' For a DateTime column, the original is rebuilt from its
                                       ' time-of-day ticks alone, on the minimum date. A current
                                       ' value equal to that time counts as unchanged, and the
                                       ' scan moves on to the next column.
                                       If PriorityRow(ColIndex).GetType().ToString().Equals("System.DateTime") Then
                                           OriginalTime = New DateTime(CDate(PriorityRow(ColIndex, DataRowVersion.Original)).TimeOfDay.Ticks)
                                           If PriorityRow(ColIndex, DataRowVersion.Current).Equals(OriginalTime) Then
                                               Continue For
                                           End If
                                           PriorityChanged = True
                                           Exit For
                                       End If
                                       ' Any other differing column marks the row as changed and
                                       ' ends the scan.
                                       PriorityChanged = True
                                       Exit For
                                   End If
                               Next
                               If Not PriorityChanged Then
                                   PriorityRow.RejectChanges()
                               End If
                           End If
                           ' The audit fields are stamped only on a whole-group pass, and only if
                           ' the row still holds changes after the comparison above.
                           If hWnd = IntPtr.Zero AndAlso PriorityRow.RowState <> DataRowState.Unchanged Then
                               PriorityRow.LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
                               PriorityRow.LastAlterDate = DateTime.UtcNow
                           End If
                       End If

                   Case SyncOptions.PropGroups.PropGroupFtp
                       ' As with priorities, index 0, no selection or a failed lookup leaves
                       ' FtpRow as Nothing, and no profile field is then read.
                       If comboFTPProfile.SelectedIndex <= 0 Then
                           FtpRow = Nothing
                       Else
                           FtpRow = cSyncDBAccess.Tables.FtpProfiles.FindByFtpProfileID(CInt(comboFTPProfile.SelectedItem.DataValue))
                       End If
                       ProfileChanged = False
                       If FtpRow IsNot Nothing Then
                           If hWnd = IntPtr.Zero OrElse hWnd = comboFTPProfile.Handle Then
                               ' A mismatch between the profile combo and the name box resets hWnd
                               ' to zero, so all profile fields below are read.
                               If comboFTPProfile.Text <> txtProfileName.Text Then
                                   hWnd = IntPtr.Zero
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = txtProfileName.Handle Then
                               ' The profile name is compared and stored trimmed, so surrounding
                               ' spaces alone never count as a change.
                               If FtpRow.ProfileName <> Trim(txtProfileName.Text) Then
                                   FtpRow.ProfileName = Trim(txtProfileName.Text)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = comboFTPConnectionType.Handle Then
                               If FtpRow.ConnectionType <> CInt(comboFTPConnectionType.Value) Then
                                   FtpRow.ConnectionType = CInt(comboFTPConnectionType.Value)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = nudFTPPort.Handle Then
                               If FtpRow.Port <> CInt(nudFTPPort.Value) Then
                                   FtpRow.Port = CInt(nudFTPPort.Value)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = comboSecurity.Handle Then
                               If FtpRow.FtpSecurity <> CInt(comboSecurity.Value) Then
                                   FtpRow.FtpSecurity = CInt(comboSecurity.Value)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = comboAllowedCipherSuites.Handle Then
                               If FtpRow.TlsCipherSuites <> CInt(comboAllowedCipherSuites.Value) Then
                                   FtpRow.TlsCipherSuites = CInt(comboAllowedCipherSuites.Value)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = ckbSSL30.Handle OrElse hWnd = ckbTLS10.Handle Then
                               ' Protocols starts with all four versions and drops SSL 3.0 or TLS
                               ' 1.0 when its box is unticked. TLS 1.1 and 1.2 are always kept, so
                               ' both boxes unticked leaves Tls11 Or Tls12. Either box's handle
                               ' rebuilds the whole set.
                               Protocols = Rebex.Net.TlsVersion.SSL30 Or Rebex.Net.TlsVersion.TLS10 Or Rebex.Net.TlsVersion.Tls11 Or Rebex.Net.TlsVersion.Tls12
                               If Not ckbSSL30.Checked Then
                                   Protocols = Protocols And Not Rebex.Net.TlsVersion.SSL30
                               End If
                               If Not ckbTLS10.Checked Then
                                   Protocols = Protocols And Not Rebex.Net.TlsVersion.TLS10
                               End If
                               If FtpRow.TlsProtocols <> Protocols Then
                                   FtpRow.TlsProtocols = Protocols
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = ckbUsePassive.Handle Then
                               ' The passive flag is compared directly with the check box state,
                               ' so only a real toggle writes it.
                               If FtpRow.Passive <> ckbUsePassive.Checked Then
                                   FtpRow.Passive = ckbUsePassive.Checked
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = ckbUseClearCommandChannel.Handle Then
                               If FtpRow.UseClearCommandChannel <> ckbUseClearCommandChannel.Checked Then
                                   FtpRow.UseClearCommandChannel = ckbUseClearCommandChannel.Checked
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = comboProxyType.Handle Then
                               If FtpRow.ProxyType <> CInt(comboProxyType.Value) Then
                                   FtpRow.ProxyType = CInt(comboProxyType.Value)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = txtProxyHostName.Handle Then
                               ' Host names are compared without regard to case, so a change of
                               ' case alone is not written. A real change stores the trimmed text
                               ' with its case.
                               If FtpRow.ProxyName.ToLower() <> txtProxyHostName.Text.Trim().ToLower() Then
                                   FtpRow.ProxyName = txtProxyHostName.Text.Trim()
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = nudProxyPort.Handle Then
                               ' With a null stored port, any spinner value other than Nothing
                               ' counts as a change. Otherwise the two ports are compared as
                               ' integers.
                               If If(FtpRow.IsProxyPortNull(), nudProxyPort.Value IsNot Nothing, FtpRow.ProxyPort <> CInt(nudProxyPort.Value)) Then
                                   FtpRow.ProxyPort = CInt(nudProxyPort.Value)
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = txtProxyLoginName.Handle Then
                               PlainUser = txtProxyLoginName.Text.Trim()
                               ' The trimmed login is translated with Symmetric.TranslateTo mode 1
                               ' before it is stored. A stored value equal to either the
                               ' translated text or the plain text counts as unchanged, so a row
                               ' holding the plain value keeps it.
                               EncryptedUser = Symmetric.TranslateTo(PlainUser, 1)
                               If FtpRow.ProxyUserName <> EncryptedUser AndAlso FtpRow.ProxyUserName <> PlainUser Then
                                   FtpRow.ProxyUserName = EncryptedUser
                               End If
                           End If
                           If hWnd = IntPtr.Zero OrElse hWnd = txtProxyPassword.Handle Then
                               PlainPassword = txtProxyPassword.Text.Trim()
                               ' The password follows the same rule as the login, with translation
                               ' mode 2.
                               EncryptedPassword = Symmetric.TranslateTo(PlainPassword, 2)
                               If FtpRow.ProxyPassword <> EncryptedPassword AndAlso FtpRow.ProxyPassword <> PlainPassword Then
                                   FtpRow.ProxyPassword = EncryptedPassword
                               End If
                           End If
                           ' The bypass list is compared and stored trimmed.
                           If (hWnd = IntPtr.Zero Or hWnd = txtProxyBypass.Handle) AndAlso FtpRow.ProxyBypass <> Trim(txtProxyBypass.Text) Then
                               FtpRow.ProxyBypass = Trim(txtProxyBypass.Text)
                           End If
                           ' Unlike the priority case, every column is compared with plain Equals,
                           ' with no special handling of DateTime. Changed rows get their audit
                           ' fields on any pass, not only a whole-group one.
                           If FtpRow.RowState = DataRowState.Modified Then
                               For ColIndex = 0 To cSyncDBAccess.Tables.FtpProfiles.Columns.Count - 1
                                   If Not FtpRow(ColIndex, DataRowVersion.Current).Equals(FtpRow(ColIndex, DataRowVersion.Original)) Then
                                       ProfileChanged = True
                                       Exit For
                                   End If
                               Next
                               If Not ProfileChanged Then
                                   FtpRow.RejectChanges()
                               Else
                                   ' The audit date is taken in UTC, matching the priority rows.
                                   FtpRow.LastAlterDate = DateTime.UtcNow
                                   FtpRow.LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
                               End If
                           End If
                       End If
               End Select
               ' This is the only place the result becomes True, so every earlier Exit Function
               ' returns False.
               ValidProperties = True
           Catch ex As Exception
               ' Any exception is reported through AssertDebugNotify, and the function returns
               ' False. Edits already written into the priority or FTP row are not undone.
               AssertDebugNotify(Nothing, "", MsgBoxStyle.Critical)
           Finally
               ' The pop runs on every exit, including the SkipEvents return, each validation exit
               ' and the exception path.
               SPIMsgManager.cSPI.SPI_RoutinePop(RoutineIndex)
           End Try
       End Function
#End Region
   End Class
