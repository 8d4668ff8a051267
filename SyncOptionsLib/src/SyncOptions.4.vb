Imports System.Reflection
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.DBTables
Imports SPILicenseLib.SPICrypto

''' <summary>
''' The Options dialog as the desktop opens it: its pages (each laid out by its FLayoutOptions form),
''' the pending values of the options, and their saving. The options of the whole database are
''' rows of SPI_Control, saved with the priorities and FTP profiles in one transaction; the user's
''' own options are SyncCommon's.
''' </summary>
Partial Public Class SyncOptions

    ''' <summary>RootPaths.Flags bits.</summary>
    Public Enum RootFlags
        ArchivePath = 512
        Disabled = 1024
    End Enum

    ''' <summary>The archive processing of a rule (RelationRules.Method, RelationRulePaths.Action).</summary>
    Public Enum enumProcessAction
        Rename = 6
        Archive = 7
        Move = 8
    End Enum

    ''' <summary>The options kept in SPI_Control by item name; each has the field "New" &amp; name, most "Opt" &amp; name too.</summary>
    Private Shared ReadOnly ControlOptions() As String = {"RunMissedJobs", "RunMissedJobsMax", "JobLogLevel", "WinLogLevel", "PurgeLogInterval",
        "1HrDifferential", "MaxJobs", "DefaultSchedFlags", "DefaultPriorityId", "TraceJobs", "TraceWrap", "AlertName", "AlertThreshold",
        "TraceFolder", "TrialRunFolder", "UNCPaths", "DefaultTime"}

    ''' <summary>The layout form of each page (in PropGroups order), and the page's controls once made.</summary>
    Private Shared ReadOnly LayoutForms() As Type = {GetType(FLayoutOptionsGeneral), GetType(FLayoutOptionsLogging), GetType(FLayoutOptionsAlerts),
        GetType(FLayoutOptionsScheduling), GetType(FLayoutOptionsPriorities), GetType(FLayoutOptionsFtp)}
    Private ReadOnly PageControls As New Dictionary(Of PropGroups, Control())

    ''' <summary>
    ''' The dialog works on a connection and tables of its own, on the database of clsSyncCommon, so
    ''' its transaction and pending rows leave the caller's untouched.
    ''' </summary>
    Public Sub New(ByVal clsSPI As SPICommonLib.SPICommon, ByVal clsSyncCommon As SyncCommonLib.SyncCommon)
        ' The message manager is given the same SPICommon, so the messages read below with SPI_Msg
        ' use the caller's settings.
        SPIMsgManager.cSPI = clsSPI
        cSyncCommon = clsSyncCommon
        cAdoNet = New SPIDBLib.SPIAdoNet(clsSPI)
        With clsSyncCommon.cAdoNet
            cAdoNet.SaveConnectionInfo(.JetPath, .SQLServerName, .SQLDBName)
        End With
        ' Built on the dialog's own connection, so its Tables hold only what this dialog loads and
        ' edits.
        cSyncDBAccess = New SyncDBLib.SyncDBAccess(clsSPI, cAdoNet)
    End Sub

    ''' <summary>Shows the dialog, on its first page, until OK or Cancel closes it.</summary>
    Public Sub DisplayOptionsForm()
        Dim RoutineIndex As Integer
        Try
            ' Every push is matched by the pop in Finally, so the routine stack unwinds even when
            ' a step throws.
            RoutineIndex = cSPI.SPI_RoutinePush(ModuleName & ".DisplayOptionsForm", -2)
            PropForm = New FSyncOptions
            PropForm.Initialize(Me)
            ' The tables must be loaded before LoadOptions, because LoadOptions reads the
            ' SPI_Control rows through ControlValue. LoadOptions must in turn run before the page
            ' is shown, because the page displays the New values.
            LoadDBTables()
            LoadOptions()
            DisplayProperties(PropGroups.PropGroupGeneral)
            ' Apply starts disabled, since nothing differs yet from what is stored. The first edit
            ' re-enables it through MonitorFormChange.
            PropForm.cmdApply.Enabled = False
            ' Blocks until the dialog closes. Only then do the cleanup steps in Finally run.
            PropForm.ShowDialog()
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutineIndex)
            ' Cleanup runs after ShowDialog returns or after a failure. The dialog's own
            ' connection is closed last, after Dispose.
            Dispose()
            cAdoNet.CloseDB(False)
        End Try
    End Sub

    ''' <summary>Validates the page shown, then saves everything pending. False leaves it pending.</summary>
    Friend Function SaveChanges() As Boolean
        Dim RoutineIndex As Integer
        Try
            RoutineIndex = cSPI.SPI_RoutinePush(ModuleName & ".SaveChanges", -2)
            ' Validation failure exits with the result still False and nothing written. The
            ' Finally pop and the MonitorFormChange call after End Try still run.
            If Not ValidProperties(IntPtr.Zero, False) Then Exit Try
            For Each Item As String In ControlOptions
                ' Each option's New field goes into its SPI_Control row. SetControlValue skips
                ' values that equal what is stored, so unchanged options leave their rows
                ' unmodified.
                SetControlValue(Item, OptionField("New", Item).GetValue(Me))
            Next
            ' The scheduler's trace: 0 off, 1 on, 2 on and wrapped.
            SetControlValue("SchedTrace", If(NewTraceScheduler, If(NewTraceWrap, 2, 1), 0))
            ' The priorities, FTP profiles and the SPI_Control rows staged above are all saved
            ' here together.
            SaveDBTables()
            ' A failed save leaves its rows pending.
            If cSyncDBAccess.Tables.HasChanges Then Exit Try
            ' The user's own options reach SyncCommon only after the database save has left
            ' nothing pending. A failed save therefore changes neither place.
            With cSyncCommon
                .optConfirmDelete = NewConfirmDelete
                .optConfirmCancel = NewConfirmCancel
                .optPreviewPrompt = NewPreviewPrompt
                .OptTraceUserInterface = NewTraceUserInterface
                .OptUITraceFolder = NewUITraceFolder
                .SyncOptionsSet()
            End With
            ' Reloading makes the New and Opt fields match what was just stored, so OptionsChanged
            ' becomes false. The page is then shown again with those values.
            LoadOptions()
            DisplayProperties(LastPropGroup)
            SaveChanges = True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutineIndex)
        End Try
        ' Runs whether the save succeeded or not, so Apply reflects what is still pending.
        ' IntPtr.Zero names no control to take a value from.
        MonitorFormChange(IntPtr.Zero)
    End Function

    ''' <summary>Takes the control hWnd's value, then enables Apply while anything differs from what is stored.</summary>
    Friend Sub MonitorFormChange(ByVal hWnd As IntPtr)
        ' SkipEvents is set while DisplayProperties fills controls, so values written by code are
        ' not treated as edits. Before the dialog exists, PropForm is Nothing and there is nothing
        ' to update.
        If SkipEvents OrElse PropForm Is Nothing Then Exit Sub
        ' Apply stays enabled while an input is invalid, while table rows are pending, or while
        ' any option differs from its stored value.
        PropForm.cmdApply.Enabled = Not ValidProperties(hWnd, True) OrElse cSyncDBAccess.Tables.HasChanges OrElse OptionsChanged()
    End Sub

    ''' <summary>Shows the page of PropGroup with the pending values.</summary>
    Friend Sub DisplayProperties(ByVal PropGroup As PropGroups)
        Dim RoutineIndex As Integer
        Try
            RoutineIndex = cSPI.SPI_RoutinePush(ModuleName & ".DisplayProperties", -2)
            ' While this flag is set, MonitorFormChange ignores the change events raised by the
            ' assignments below. Finally clears it even on failure.
            SkipEvents = True
            ' SaveChanges redisplays this page after a save.
            LastPropGroup = PropGroup
            With PropForm.ControlContainer.Controls
                .Clear()
                ' The page's cached controls are moved into the dialog's container. Switching
                ' pages swaps whole control sets rather than creating new ones.
                .AddRange(PageControlsOf(PropGroup))
            End With
            Select Case PropGroup
                Case PropGroups.PropGroupGeneral
                    chkConfirmDeletes.Checked = NewConfirmDelete
                    chkPreviewPrompt.Checked = NewPreviewPrompt
                    chkConvertToUNC.Checked = NewUNCPaths
                    chk1HrDiffEqual.Checked = New1HrDifferential
                    txtTrialRunFolder.Text = NewTrialRunFolder
                Case PropGroups.PropGroupLogging
                    FillCombo(comboReportingLevel, NewJobLogLevel, SeverityItems())
                    ' Skip(2) drops SeverityItems' first pair (0 and SPI_Msg(271)). Value 0 is
                    ' therefore listed only once, followed by 100 and then the severity levels.
                    FillCombo(comboWinLogLevel, NewWinLogLevel, New Object() {0, SPI_Msg(271), 100, SPI_Msg(872)}.Concat(SeverityItems().Skip(2)).ToArray)
                    chkTraceUserInterface.Checked = NewTraceUserInterface
                    chkTraceJobs.Checked = NewTraceJobs
                    chkTraceScheduler.Checked = NewTraceScheduler
                    chkTraceWrap.Checked = NewTraceWrap
                    ' An interval of 0 means purging is off. The numeric box then offers 30 as the
                    ' value to use if the option is turned back on.
                    chkPurgeLog.Checked = NewPurgeLogInterval > 0
                    nudPurgeLog.Value = If(NewPurgeLogInterval > 0, NewPurgeLogInterval, 30)
                    nudPurgeLog.Enabled = chkPurgeLog.Checked
                    lblPurgeLog.Enabled = chkPurgeLog.Checked
                    txtTraceOutput.Text = NewTraceFolder
                    txtUITraceFolder.Text = NewUITraceFolder
                Case PropGroups.PropGroupAlerts
                    DisplayPropGroupAlerts()
                Case PropGroups.PropGroupScheduler
                    optReschedule.CheckedIndex = NewRunMissedJobs
                    ' The stored value is a count of minutes, shown as a time of day. For example,
                    ' 90 shows as 01:30.
                    dtpMissedRange.DateTime = Date.Today.AddMinutes(NewRunMissedJobsMax)
                    ' The time range only applies to the EnumRunIfWithin choice, so the picker is
                    ' disabled for every other choice.
                    dtpMissedRange.Enabled = (NewRunMissedJobs = JobMissedOptions.EnumRunIfWithin)
                    ' The stored value is a count of seconds after midnight. For example, 3600
                    ' shows as 01:00.
                    dtpDefaultSchedTime.DateTime = Date.Today.AddSeconds(NewDefaultTime)
                    nudMaxJobs.Value = NewMaxJobs
                Case PropGroups.PropGroupPriority
                    DisplayPropGroupPriority()
                Case PropGroups.PropGroupFtp
                    DisplayPropGroupFtp()
            End Select
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            SkipEvents = False
            cSPI.SPI_RoutinePop(RoutineIndex)
        End Try
    End Sub

    ''' <summary>
    ''' The controls of a page, made once from its layout form: each becomes this class's field of
    ''' the same name and reports its clicks (ControlClick) and edits (ControlChange).
    ''' </summary>
    Private Function PageControlsOf(ByVal PropGroup As PropGroups) As Control()
        Dim Ctls() As Control = Nothing
        ' Each page's controls are made once per dialog. Later calls return the same controls, so
        ' fields are not rebound and event handlers are not added twice.
        If PageControls.TryGetValue(PropGroup, Ctls) Then Return Ctls
        ' LayoutForms is indexed by the PropGroups value. The array order must follow the enum
        ' order, or a page would get another page's layout.
        Dim Layout As Form = CType(Activator.CreateInstance(LayoutForms(PropGroup)), Form)
        For Each Field As FieldInfo In GetType(SyncOptions).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim Prop As PropertyInfo = Layout.GetType.GetProperty(Field.Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            ' Only private instance fields that have a same-named property on the layout form and
            ' a Control type are bound. Fields belonging to pages not yet shown keep their
            ' previous values.
            If Prop Is Nothing OrElse Not GetType(Control).IsAssignableFrom(Field.FieldType) Then Continue For
            Dim Ctl As Control = CType(Prop.GetValue(Layout), Control)
            ' From here on, code that uses this field works on the control that the layout form
            ' created.
            Field.SetValue(Me, Ctl)
            ' Selection-type controls report through Control_Clicked, and text, number and date
            ' editors report through Control_Changed. Controls of any other type get no handler.
            If TypeOf Ctl Is UltraComboEditor Then
                AddHandler DirectCast(Ctl, UltraComboEditor).SelectionChanged, AddressOf Control_Clicked
            ElseIf TypeOf Ctl Is UltraOptionSet Then
                AddHandler DirectCast(Ctl, UltraOptionSet).ValueChanged, AddressOf Control_Clicked
            ElseIf TypeOf Ctl Is CheckBox Then
                AddHandler DirectCast(Ctl, CheckBox).CheckedChanged, AddressOf Control_Clicked
            ElseIf TypeOf Ctl Is Button Then
                AddHandler Ctl.Click, AddressOf Control_Clicked
            ElseIf TypeOf Ctl Is UltraTextEditor Then
                AddHandler DirectCast(Ctl, UltraTextEditor).ValueChanged, AddressOf Control_Changed
            ElseIf TypeOf Ctl Is UltraNumericEditor Then
                AddHandler DirectCast(Ctl, UltraNumericEditor).ValueChanged, AddressOf Control_Changed
            ElseIf TypeOf Ctl Is DateTimePicker Then
                AddHandler DirectCast(Ctl, DateTimePicker).ValueChanged, AddressOf Control_Changed
            End If
        Next
        ' Only the layout form's top-level controls are taken. Controls nested inside containers
        ' come along with their parents.
        Ctls = Layout.Controls.Cast(Of Control).ToArray
        PageControls(PropGroup) = Ctls
        Return Ctls
    End Function

    Private Sub Control_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        ' Both handlers forward only the sender's window handle. ControlClick and ControlChange
        ' identify the control from that handle.
        ControlClick(CType(sender, Control).Handle)
    End Sub

    Private Sub Control_Changed(ByVal sender As Object, ByVal e As EventArgs)
        ControlChange(CType(sender, Control).Handle)
    End Sub

    ''' <summary>The alert names (of AlertData, read again after the alert program ran), the threshold and the missed-run alert.</summary>
    Private Sub DisplayPropGroupAlerts()
        ' AlertData is filled again each time the page is shown, so names added since the dialog
        ' opened appear in the list.
        cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AlertData, False, False, "")
        cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AlertData, False, 0)
        ' The first pair is the empty value "" with the text SPI_Msg(171). Each alert name is then
        ' both the value and the text. A stored name not found in AlertData leaves no item chosen.
        Dim Names As New List(Of Object) From {"", SPI_Msg(171)}
        For Each Row As DataRow In cSyncDBAccess.Tables.AlertData.Rows
            Names.AddRange({Row("AlertName"), Row("AlertName")})
        Next
        FillCombo(comboAlertName, NewAlertName, Names.ToArray)
        FillCombo(comboAlertThreshold, NewAlertThreshold, SeverityItems())
        ' The missed-run alert is one bit of the default schedule flags. The checkbox shows
        ' whether that bit is set.
        chkAlertOnMissed.Checked = (NewDefaultSchedFlags And SchedulesFlags.AlertOnMissed) <> 0
    End Sub

    ''' <summary>The priorities, "(New)" first; shows the one shown last, else the default one, else the first.</summary>
    Private Sub DisplayPropGroupPriority()
        ' The thread priority list depends on no data, so it is filled only the first time the
        ' page is shown.
        If comboTaskPriority.Items.Count = 0 Then
            For Each Level As Threading.ThreadPriority In [Enum].GetValues(GetType(Threading.ThreadPriority))
                comboTaskPriority.Items.Add(CInt(Level), Level.ToString)
            Next
        End If
        ' Index 0 is "(New)" with the value -1. Because selecting index 0 adds a row, the
        ' fallbacks below avoid leaving it chosen.
        Dim Items As New List(Of Object) From {-1, "(New)"}
        For Each Row As PriorityDefinitionsRow In cSyncDBAccess.Tables.PriorityDefinitions.Rows
            ' Rows removed but not yet saved are left out; reading fields of a deleted DataRow
            ' throws.
            If Row.RowState <> DataRowState.Deleted Then Items.AddRange({Row.PriorityId, Row.PriorityName})
        Next
        FillCombo(comboPriorityList, LastPriorityId, Items.ToArray)
        ' A SelectedIndex of -1 or 0 means the last-shown priority was not found. In that case the
        ' default priority is tried next.
        If comboPriorityList.SelectedIndex <= 0 Then FillCombo(comboPriorityList, NewDefaultPriorityID, Items.ToArray)
        ' With more than the "(New)" pair, the first real priority is chosen. With none, nothing
        ' is chosen, so no row is added just by opening the page.
        If comboPriorityList.SelectedIndex <= 0 Then comboPriorityList.SelectedIndex = If(Items.Count > 2, 1, -1)
        DisplayCurPriority()
    End Sub

    ''' <summary>Shows the priority chosen in the list; "(New)" adds one (the values of the usual "Normal" priority).</summary>
    Private Sub DisplayCurPriority()
        Dim Row As PriorityDefinitionsRow = Nothing
        ' Selecting "(New)" creates and adds the row straight away. The row exists pending from
        ' this point, even before any field is edited.
        If comboPriorityList.SelectedIndex = 0 Then
            Row = CType(NewRowOf(cSyncDBAccess.Tables.PriorityDefinitions), PriorityDefinitionsRow)
            ' The next id also moves the PriorityId counter, saved with the row.
            Row.PriorityId = Math.Max(NextId(cSyncDBAccess.Tables.PriorityDefinitions, "PriorityId"), CInt(ControlValue("PriorityId", 0)) + 1)
            SetControlValue("PriorityId", Row.PriorityId)
            Row.PriorityName = "New priority"
            Row.TaskPriority = Threading.ThreadPriority.Normal
            Row.MaxNetLoad = 100
            Row.EventDelay = 30
            Row.ServiceType = 2
            Row.TokenBucketSize = 8192
            ' The token rate is 160 times the bucket size: 8192 × 160 = 1310720.
            Row.TokenRate = 8192 * 160
            Row.Latency = -1
            Row.DelayVariation = -1
            Row.MinPolicedSize = -1
            Row.LastAlterUser = cSPI.SPI_GetLogonId
            cSyncDBAccess.Tables.PriorityDefinitions.AddPriorityDefinitionsRow(Row)
            comboPriorityList.SelectedItem = comboPriorityList.Items.Add(Row.PriorityId, Row.PriorityName)
        ElseIf comboPriorityList.SelectedIndex > 0 Then
            Row = cSyncDBAccess.Tables.PriorityDefinitions.FindByPriorityId(CInt(comboPriorityList.SelectedItem.DataValue))
        End If
        ' The editing controls and Remove are enabled only while an existing or new row is shown.
        For Each Ctl As Control In New Control() {txtPriorityName, comboTaskPriority, dtpEventDelay, nudMaxNetLoad, nudMaxBPS, nudMaxBlksize, nudWorkerThreads, chkDefaultPriority, cmdRemove}
            Ctl.Enabled = Row IsNot Nothing
        Next
        If Row Is Nothing Then Exit Sub
        LastPriorityId = Row.PriorityId
        txtPriorityName.Text = Row.PriorityName
        comboTaskPriority.Value = Row.TaskPriority
        dtpEventDelay.DateTime = Date.Today.AddSeconds(Row.EventDelay)
        nudMaxNetLoad.Value = Row.MaxNetLoad
        ' The peak bandwidth is shown times 8 over 1000. For example, 125000 shows as 1000.
        nudMaxBPS.Value = Row.PeakBandwidth * 8 / 1000
        ' Integer division by 1024 gives whole multiples of 1024. For example, 8192 shows as 8 and
        ' 1500 shows as 1.
        nudMaxBlksize.Value = Row.MaxSduSize \ 1024
        nudWorkerThreads.Value = Row.NumThreads
        ' The checkbox reflects the pending default priority, not the stored one.
        chkDefaultPriority.Checked = (Row.PriorityId = NewDefaultPriorityID)
    End Sub

    ''' <summary>The FTP profiles, "(New)" first; shows the one shown last, else the first.</summary>
    Private Sub DisplayPropGroupFtp()
        ' The connection, security and cipher-suite lists are fixed, so they are filled only once
        ' per dialog.
        If comboFTPConnectionType.Items.Count = 0 Then
            comboFTPConnectionType.Items.Add(CInt(SyncFileTaskLib.SPIFtpProperties.ConnectionType.FTP), "FTP / FTPS")
            comboFTPConnectionType.Items.Add(CInt(SyncFileTaskLib.SPIFtpProperties.ConnectionType.SFTP), "SFTP")
            For Each Security As Rebex.Net.FtpSecurity In {Rebex.Net.FtpSecurity.Unsecure, Rebex.Net.FtpSecurity.Explicit, Rebex.Net.FtpSecurity.Implicit}
                comboSecurity.Items.Add(CInt(Security), Security.ToString)
            Next
            ' This is the same value that InitFTPProfile stores in TlsCipherSuites, so a new
            ' profile shows "Default" here.
            comboAllowedCipherSuites.Items.Add(15001156, "Default")
            comboAllowedCipherSuites.Items.Add(CInt(Rebex.Net.TlsCipherSuite.ModernSuites), Rebex.Net.TlsCipherSuite.ModernSuites.ToString)
        End If
        Dim Items As New List(Of Object) From {-1, "(New)"}
        For Each Row As FtpProfilesRow In cSyncDBAccess.Tables.FtpProfiles.Rows
            If Row.RowState <> DataRowState.Deleted Then Items.AddRange({Row.FtpProfileID, Row.ProfileName})
        Next
        FillCombo(comboFTPProfile, LastFTPProfileId, Items.ToArray)
        ' Unlike the priority list, "(New)" is never chosen here automatically. With no profiles,
        ' nothing is chosen.
        If comboFTPProfile.SelectedIndex <= 0 Then comboFTPProfile.SelectedIndex = If(Items.Count > 2, 1, -1)
        DisplayCurFTPProfile()
    End Sub

    ''' <summary>Shows the profile chosen in the list; for "(New)" only its connection type, which adds it (InitFTPProfile).</summary>
    Private Sub DisplayCurFTPProfile()
        Dim Row As FtpProfilesRow = Nothing
        ' Index 0 ("(New)") and no selection both leave Row as Nothing. Only the connection type
        ' is then offered.
        If comboFTPProfile.SelectedIndex > 0 Then Row = cSyncDBAccess.Tables.FtpProfiles.FindByFtpProfileID(CInt(comboFTPProfile.Value))
        ShowHideProfileControls()
        cmdFTPRemove.Enabled = Row IsNot Nothing
        If Row Is Nothing Then
            ' With the connection type cleared, no type appears chosen for "(New)" or for an empty
            ' list.
            comboFTPConnectionType.SelectedIndex = -1
            Exit Sub
        End If
        LastFTPProfileId = Row.FtpProfileID
        txtProfileName.Text = Row.ProfileName
        comboFTPConnectionType.Value = Row.ConnectionType
        ' The proxy list is rebuilt for this connection type before comboProxyType.Value is set
        ' below, so the stored proxy type can be found in it.
        BuildFTPProxyTypes(Row.ConnectionType)
        ' Connection type 1 takes group title message 4208, and any other type takes 4210.
        gbFTPSettings.Text = SPI_Msg(If(Row.ConnectionType = 1, 4208, 4210))
        nudFTPPort.Value = Row.Port
        comboSecurity.Value = Row.FtpSecurity
        comboAllowedCipherSuites.Value = Row.TlsCipherSuites
        ' Each checkbox tests one bit of the stored protocol flags.
        ckbSSL30.Checked = (Row.TlsProtocols And Rebex.Net.TlsVersion.SSL30) <> 0
        ckbTLS10.Checked = (Row.TlsProtocols And Rebex.Net.TlsVersion.TLS10) <> 0
        ckbUsePassive.Checked = Row.Passive
        ckbUseClearCommandChannel.Checked = Row.UseClearCommandChannel
        comboProxyType.Value = Row.ProxyType
        txtProxyHostName.Text = Row.ProxyName
        ' When no proxy port is stored, the profile's own port is shown instead.
        nudProxyPort.Value = If(Row.IsProxyPortNull, Row.Port, Row.ProxyPort)
        ' The proxy name and password are stored in translated form and read back with
        ' TranslateFrom. Each is read with its own second argument.
        txtProxyLoginName.Text = Symmetric.TranslateFrom(Row.ProxyUserName, 1)
        txtProxyPassword.Text = Symmetric.TranslateFrom(Row.ProxyPassword, 2)
        txtProxyBypass.Text = Row.ProxyBypass
        ' These calls run after every value is set, so which controls show or are enabled follows
        ' the values just displayed.
        ShowHideFTPSControls()
        EnableFTPProxyControls()
    End Sub

    ''' <summary>Adds a profile of the chosen connection type with its defaults, and chooses it in the list.</summary>
    Private Sub InitFTPProfile()
        Dim Row As FtpProfilesRow = CType(NewRowOf(cSyncDBAccess.Tables.FtpProfiles), FtpProfilesRow)
        ' NextId also counts rows removed but not yet saved, so their ids are not handed out again
        ' before the save.
        Row.FtpProfileID = NextId(cSyncDBAccess.Tables.FtpProfiles, "FtpProfileID")
        Row.ProfileName = "New FTP profile"
        Row.ConnectionType = CInt(comboFTPConnectionType.Value)
        ' Connection type 1 starts on port 21 and any other type on 22. The proxy port starts the
        ' same as the connection port.
        Row.Port = If(Row.ConnectionType = 1, 21, 22)
        Row.ProxyPort = Row.Port
        Row.Passive = True
        Row.TlsProtocols = Rebex.Net.TlsVersion.SSL30 Or Rebex.Net.TlsVersion.TLS10 Or Rebex.Net.TlsVersion.Tls11 Or Rebex.Net.TlsVersion.Tls12
        Row.TlsCipherSuites = 15001156
        Row.LastAlterUser = cSPI.SPI_GetLogonId
        cSyncDBAccess.Tables.FtpProfiles.AddFtpProfilesRow(Row)
        ' Items.Add returns the new item, which becomes the chosen profile.
        comboFTPProfile.SelectedItem = comboFTPProfile.Items.Add(Row.FtpProfileID, Row.ProfileName)
    End Sub

    ''' <summary>The proxy kinds of a connection type (SFTP has no SOCKS4a).</summary>
    Private Sub BuildFTPProxyTypes(ByVal ConnectionType As Object)
        comboProxyType.Items.Clear()
        For Each Proxy As Rebex.Net.FtpProxyType In [Enum].GetValues(GetType(Rebex.Net.FtpProxyType))
            ' Socks4a is skipped for every connection type other than FTP. Every other proxy kind
            ' is listed.
            If CInt(ConnectionType) <> SyncFileTaskLib.SPIFtpProperties.ConnectionType.FTP AndAlso Proxy = Rebex.Net.FtpProxyType.Socks4a Then Continue For
            comboProxyType.Items.Add(CInt(Proxy), Proxy.ToString)
        Next
    End Sub

    ''' <summary>The event levels of the logging and alert lists: value, text pairs.</summary>
    Private Shared Function SeverityItems() As Object()
        ' Values and texts alternate, with 0 first. Other lists reuse this array: the Windows log
        ' list skips its first pair.
        Return New Object() {0, SPI_Msg(271), CInt(SPICommon.EventSeverity.miBasic), SPI_Msg(852), CInt(SPICommon.EventSeverity.miNotice), SPI_Msg(853),
            CInt(SPICommon.EventSeverity.miWarning), SPI_Msg(854), CInt(SPICommon.EventSeverity.miError), SPI_Msg(856),
            CInt(SPICommon.EventSeverity.miCritcal), SPI_Msg(861), CInt(SPICommon.EventSeverity.miCatastrophic), SPI_Msg(862),
            CInt(SPICommon.EventSeverity.miDebug), SPI_Msg(870)}
    End Function

    ''' <summary>Fills a list with value, text pairs and chooses the item of Value (none when no item has it).</summary>
    Private Shared Sub FillCombo(ByVal Combo As UltraComboEditor, ByVal Value As Object, ByVal Items() As Object)
        Combo.Items.Clear()
        ' The choice is cleared first, so a previous choice never survives a refill.
        Combo.SelectedIndex = -1
        ' Items must have an even length: a value at each even index and its text just after it.
        For i As Integer = 0 To Items.Length - 1 Step 2
            Dim Item As ValueListItem = Combo.Items.Add(Items(i), CStr(Items(i + 1)))
            ' Object.Equals on boxed values compares the type as well as the value, so Integer 5
            ' does not match Long 5. If several items match, the last one is chosen.
            If Object.Equals(Items(i), Value) Then Combo.SelectedItem = Item
        Next
    End Sub

    ''' <summary>Reads the pending values from the loaded SPI_Control rows and from SyncCommon.</summary>
    Private Sub LoadOptions()
        ' These defaults must be set before the loop. ControlValue takes each field's current
        ' value both as its default and as the type to convert to. For example, with no
        ' RunMissedJobsMax row, the value stays 1440.
        NewRunMissedJobsMax = 24 * 60
        NewJobLogLevel = SPICommon.EventSeverity.Warning
        NewWinLogLevel = SPICommon.EventSeverity.Error
        NewPurgeLogInterval = 30
        NewAlertName = ""
        NewTraceFolder = ""
        NewTrialRunFolder = ""
        For Each Item As String In ControlOptions
            Dim Value As Object = ControlValue(Item, OptionField("New", Item).GetValue(Me))
            OptionField("New", Item).SetValue(Me, Value)
            ' The Opt copy is kept only for options that have an Opt field. OptionField returns
            ' Nothing for the rest.
            If OptionField("Opt", Item) IsNot Nothing Then OptionField("Opt", Item).SetValue(Me, Value)
        Next
        ' Any nonzero stored trace level counts as on. Whether the trace wraps is loaded
        ' separately, as the TraceWrap option.
        OptTraceScheduler = CInt(ControlValue("SchedTrace", 0)) <> 0
        NewTraceScheduler = OptTraceScheduler
        With cSyncCommon
            NewConfirmDelete = .optConfirmDelete
            NewConfirmCancel = .optConfirmCancel
            NewPreviewPrompt = .optPreviewPrompt
            NewTraceUserInterface = .OptTraceUserInterface
            NewUITraceFolder = .OptUITraceFolder
        End With
    End Sub

    ''' <summary>
    ''' True when any pending option differs from what is stored. The rule is that dialog options
    ''' are compared with SPI_Control and the user's options with SyncCommon.
    ''' </summary>
    Private Function OptionsChanged() As Boolean
        For Each Item As String In ControlOptions
            Dim Value As Object = OptionField("New", Item).GetValue(Me)
            ' The New value is also passed as the default, so an option with no stored row counts
            ' as unchanged. For example, with no MaxJobs row, ControlValue returns the New value
            ' itself.
            If Not Value.Equals(ControlValue(Item, Value)) Then Return True
        Next
        With cSyncCommon
            Return NewTraceScheduler <> OptTraceScheduler OrElse NewConfirmDelete <> .optConfirmDelete OrElse NewPreviewPrompt <> .optPreviewPrompt _
                OrElse NewTraceUserInterface <> .OptTraceUserInterface OrElse NewUITraceFolder <> .OptUITraceFolder
        End With
    End Function

    Private Shared Function OptionField(ByVal Prefix As String, ByVal Item As String) As FieldInfo
        ' Matching ignores case, so the item "DefaultPriorityId" finds the field
        ' NewDefaultPriorityID. When no field has that name, the result is Nothing.
        Return GetType(SyncOptions).GetField(Prefix & Item, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase)
    End Function

    ''' <summary>The column of SPI_Control that holds a value of this type.</summary>
    Private Shared Function ControlColumn(ByVal Value As Object) As String
        ' Strings and Doubles have columns of their own. Every other type code goes to
        ' IntegerValue, including Booleans and enums, whose type code is that of their underlying
        ' integer type.
        Select Case Type.GetTypeCode(Value.GetType)
            Case TypeCode.String : Return "StringValue"
            Case TypeCode.Double : Return "FloatValue"
            Case Else : Return "IntegerValue"
        End Select
    End Function

    ''' <summary>The loaded control value, as the type of DefaultValue; DefaultValue when there is none.</summary>
    Private Function ControlValue(ByVal ItemName As String, ByVal DefaultValue As Object) As Object
        ' Find looks up the table's primary key, so the item name alone picks the row.
        Dim Row As DataRow = cSyncDBAccess.Tables.SPI_Control.Rows.Find(ItemName)
        Dim Column As String = ControlColumn(DefaultValue)
        If Row Is Nothing OrElse IsDBNull(Row(Column)) Then Return DefaultValue
        ' Enums are rebuilt from the stored integer. Other types are converted; for example,
        ' IntegerValue 1 with a Boolean default gives True.
        If DefaultValue.GetType.IsEnum Then Return [Enum].ToObject(DefaultValue.GetType, Row(Column))
        Return Convert.ChangeType(Row(Column), DefaultValue.GetType)
    End Function

    ''' <summary>Sets a control value in the loaded SPI_Control rows (adding its row), saved with them.</summary>
    Private Sub SetControlValue(ByVal ItemName As String, ByVal Value As Object)
        Dim Row As DataRow = cSyncDBAccess.Tables.SPI_Control.Rows.Find(ItemName)
        ' Booleans are stored as 1 or 0 and enums as plain integers, both in IntegerValue.
        ' ControlValue converts them back.
        If TypeOf Value Is Boolean Then Value = If(CBool(Value), 1, 0)
        If Value.GetType.IsEnum Then Value = CInt(Value)
        If Row Is Nothing Then
            Row = NewRowOf(cSyncDBAccess.Tables.SPI_Control)
            Row("ItemName") = ItemName
            cSyncDBAccess.Tables.SPI_Control.Rows.Add(Row)
        ElseIf Row(ControlColumn(Value)).Equals(Value) Then
            Exit Sub
        End If
        Row(ControlColumn(Value)) = Value
        ' The user and time are stamped only when a value is actually written.
        Row("LastUser") = cSPI.SPI_GetLogonId
        Row("LastAltered") = Date.UtcNow
    End Sub

    ''' <summary>A new row of Table with every column set: 0, False, "" or the time now.</summary>
    Private Shared Function NewRowOf(ByVal Table As DataTable) As DataRow
        Dim Row As DataRow = Table.NewRow
        For Each Col As DataColumn In Table.Columns
            ' No column starts as DBNull. Dates get the current UTC time, and other types get 0
            ' converted to that type, so Booleans get False.
            Row(Col) = If(Col.DataType Is GetType(String), "", If(Col.DataType Is GetType(Date), CObj(Date.UtcNow), Convert.ChangeType(0, Col.DataType)))
        Next
        Return Row
    End Function

    ''' <summary>One more than the highest id of Table, removed rows included.</summary>
    Private Shared Function NextId(ByVal Table As DataTable, ByVal Column As String) As Integer
        NextId = 1
        For Each Row As DataRow In Table.Rows
            ' Deleted rows are read through their Original version, because reading the Current
            ' version of a deleted row throws. For example, ids 1 and 3 (deleted) give 4, and an
            ' empty table gives 1.
            NextId = Math.Max(NextId, CInt(Row(Column, If(Row.RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Current))) + 1)
        Next
    End Function
End Class
