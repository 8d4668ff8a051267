' Backs the options dialog: it holds shared database and common-library handles, the option
' values, and the controls for each property group, and reacts to clicks and changes that the form
' reports by window handle. ControlClick uses LastPropGroup to pick a branch, then compares the
' handle only against that group's controls. Branches toggle dependent controls, browse for
' folders, run the external alert tool, or delete priority and FTP profile rows before
' redisplaying the group. SkipEvents is shared by ControlClick and ControlChange as a re-entry
' guard. Both end by passing a handle to MonitorFormChange.
Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinEditors
Imports SPIDBLib.SPIConstants
Imports SyncCommonLib.SyncCommon
Imports SyncCommonLib.CoreIOCrypto
Imports SyncCommonLib.SyncFileTask
Imports SyncDBLib.DBTables
Imports Rebex.Net
Imports Rebex.Security.Certificates

Partial Public Class SyncOptions
    Implements IDisposable

    ''' <summary>
    ''' Prefix for routine names pushed onto cSPI's routine stack, giving names such as
    ''' "SyncOptions.BrowseComputer".
    ''' </summary>
    Private Const ModuleName As String = "SyncOptions"

    Friend Shared cSyncCommon As SyncCommonLib.SyncCommon
    Friend Shared cSyncDBAccess As SyncDBLib.SyncDBAccess
    Friend Shared cAdoNet As SPIDBLib.SPIAdoNet
    ''' <summary>
    ''' Selects which Select Case branch ControlClick runs, so a handle is only matched against
    ''' controls of the group currently shown.
    ''' </summary>
    Friend Shared LastPropGroup As PropGroups
    Friend Shared HelpTopicId As String
    ''' <summary>
    ''' Re-entry guard set on entry to ControlClick and ControlChange. Programmatic edits made while
    ''' handling, such as setting SelectedIndex or Text, raise further events, and those calls exit
    ''' at once instead of recursing.
    ''' </summary>
    Friend SkipEvents As Boolean
    '-------------------------------- Client & Server constants ---------------------------------
    Friend Const QOS_NOT_SPECIFIED As Integer = -1
    Friend Const POSITIVE_INFINITY_RATE As Integer = -2

    Friend Const SERVICETYPE_NOTRAFFIC As Int16 = &H0S      'No network traffic at all in the specified direction.
    Friend Const SERVICETYPE_BESTEFFORT As Int16 = &H1S      'Best Effort
    Friend Const SERVICETYPE_CONTROLLEDLOAD As Int16 = &H2S      'Controlled Load service
    Friend Const SERVICETYPE_GUARANTEED As Int16 = &H3S      'Guaranteed service
    Friend Const SERVICETYPE_NETWORK_UNAVAILABLE As Int16 = &H4S      'Used to notify an application of a change in the status of the network service.
    Friend Const SERVICETYPE_GENERAL_INFORMATION As Int16 = &H5S      'The sender is advertising the fact that the receiver should expect best effort service in the given direction, but other QOS parameters may apply.
    Friend Const SERVICETYPE_NOCHANGE As Int16 = &H6S     'This is used by the application to indicate to the Winsock service provider that its current QOS desires are acceptable.
    Friend Const SERVICETYPE_NONCONFORMING As Int16 = &H9S        'Occurs when traffic does not conform to the flow specification; that is, the transmitted data exceeds the capacity as specified in the traffic description portion of the flow.
    Friend Const SERVICETYPE_NETWORKCONTROL As Int16 = &HAS       'Designates that the specified flow should be designated as a highest priority traffic; examples of network control traffic are routing protocols such as OSPF and Spanning Tree Protocol. 
    Friend Const SERVICETYPE_QUALITATIVE As Int16 = &HDS      'This value specifies that the endpoint has no concrete QOS specification and leaves it to the service provider to determine the QOS.
    ''' <summary>
    ''' Unlike the small service type values above, these two are high-bit flags. &amp;H81000000 has
    ''' the sign bit set, so as an Int32 it is negative.
    ''' </summary>
    Friend Const SERVICE_NO_TRAFFIC_CONTROL As Int32 = &H81000000
    Friend Const SERVICE_NO_QOS_SIGNALING As Int32 = &H40000000

    ''' <summary>
    ''' The owner form. It is disabled while the alert tool runs, and its Handle is the owner window
    ''' for the shell computer browser.
    ''' </summary>
    Friend PropForm As FSyncOptions

    Private LastFTPProfileId As Integer  'Last FTP profile in the combo
    ''' <summary>
    ''' Reset to -1 after a priority row is deleted, so it no longer refers to a removed row.
    ''' </summary>
    Private LastPriorityId As Integer      'Last priority in the combo
    '----------------------------------------------------------------------
    'controls used to display/edit the property groups
    Private chkProperty() As UltraCheckEditor
    Private txtProperty() As UltraTextEditor
    Private lblProperty() As System.Windows.Forms.Label
    Private optProperty() As UltraOptionSet
    Private comboProperty() As UltraComboEditor
    Private frameProperty() As System.Windows.Forms.GroupBox
    Private cmdProperty() As Infragistics.Win.Misc.UltraButton
    Private dtpProperty() As UltraDateTimeEditor
    Private nudProperty() As UltraNumericEditor
    Private ToolTip As System.Windows.Forms.ToolTip
    Private OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    'Old properties
    Private OptRunMissedJobs As Integer
    Private OptRunMissedJobsMax As Integer
    Private OptJobLogLevel As Integer
    Private OptWinLogLevel As Integer
    Private OptPurgeLogInterval As Integer
    Private Opt1HrDifferential As Boolean
    Private OptMaxJobs As Integer
    Private OptDefaultSchedFlags As SchedulesFlags
    Private OptDefaultPriorityID As Integer
    Private OptTraceJobs As Boolean
    Private OptTraceScheduler As Boolean
    ''' <summary>
    ''' ControlClick reads this field, not NewTraceWrap, to choose between the /TW and /T switches
    ''' for the alert tool.
    ''' </summary>
    Private OptTraceWrap As Boolean
    Private OptAlertName As String
    Private OptAlertThreshold As Integer
    Private OptTraceFolder As String
    Private OptTrialRunFolder As String

    'New properties
    Private NewRunMissedJobs As Integer
    Private NewRunMissedJobsMax As Integer
    Private NewJobLogLevel As Integer
    Private NewWinLogLevel As Integer
    Private NewPurgeLogInterval As Integer
    Private New1HrDifferential As Boolean
    Private NewMaxJobs As Integer
    Private NewDefaultSchedFlags As SchedulesFlags
    ''' <summary>
    ''' Set to -1 when the priority it names is deleted, so the default never points at a removed
    ''' row.
    ''' </summary>
    Private NewDefaultPriorityID As Integer
    Private NewTraceUserInterface As Boolean
    Private NewTraceJobs As Boolean
    Private NewTraceScheduler As Boolean
    Private NewTraceWrap As Boolean
    Private NewAlertName As String
    Private NewAlertThreshold As Integer
    Private NewTraceFolder As String
    Private NewTrialRunFolder As String
    ''' <summary>
    ''' Start folder for the UI trace folder browser. It is also the value put back when the browser
    ''' yields a blank path.
    ''' </summary>
    Private NewUITraceFolder As String
    Private NewUNCPaths As Boolean
    ''' <summary>
    ''' When False, priority and FTP profile deletions proceed without a Yes/No prompt.
    ''' </summary>
    Private NewConfirmDelete As Boolean
    Private NewConfirmCancel As Boolean
    Private NewRefreshInterval As Integer
    Private NewDefaultTime As Double
    Private NewPreviewPrompt As Boolean
    Private chk1HrDiffEqual As UltraCheckEditor
    Private chkConfirmDeletes As UltraCheckEditor
    Private chkPreviewPrompt As UltraCheckEditor
    Private chkConvertToUNC As UltraCheckEditor
    Private lblTrialRunFolder As System.Windows.Forms.Label
    Private txtTrialRunFolder As UltraTextEditor
    Private lblReportingLevel As System.Windows.Forms.Label
    Private comboReportingLevel As UltraComboEditor
    Private lblWinLogLevel As System.Windows.Forms.Label
    Private comboWinLogLevel As UltraComboEditor
    Private frameTrace As System.Windows.Forms.GroupBox
    Private chkTraceUserInterface As UltraCheckEditor
    Private chkTraceJobs As UltraCheckEditor
    Private chkTraceScheduler As UltraCheckEditor
    Private chkTraceWrap As UltraCheckEditor
    Private chkPurgeLog As UltraCheckEditor
    Private nudPurgeLog As UltraNumericEditor
    Private lblPurgeLog As System.Windows.Forms.Label
    Private lblTechSupport As System.Windows.Forms.Label
    Private lblTraceOutput As System.Windows.Forms.Label
    Private txtTraceOutput As UltraTextEditor
    Private lblUITraceFolder As System.Windows.Forms.Label
    Private txtUITraceFolder As UltraTextEditor
    Private cmdUITraceBrowseFolder As Infragistics.Win.Misc.UltraButton
    Private cmdResetTracing As Infragistics.Win.Misc.UltraButton
    Private lblAlertDirections As System.Windows.Forms.Label
    Private lblAlertName As System.Windows.Forms.Label
    Private comboAlertName As UltraComboEditor
    Private lblAlertThreshold As System.Windows.Forms.Label
    Private comboAlertThreshold As UltraComboEditor
    Private chkAlertOnMissed As UltraCheckEditor
    Private cmdAlertConfigure As Infragistics.Win.Misc.UltraButton
    Private frameMissedSchedules As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' ControlClick enables dtpMissedRange only when CheckedIndex is 2; any other index disables
    ''' it.
    ''' </summary>
    Private optReschedule As UltraOptionSet
    Private dtpMissedRange As UltraDateTimeEditor
    Private lblMissedRange As System.Windows.Forms.Label
    Private lblDefaultSchedTime As System.Windows.Forms.Label
    Private dtpDefaultSchedTime As UltraDateTimeEditor
    Private lblMaxJobs As System.Windows.Forms.Label
    Private nudMaxJobs As UltraNumericEditor
    Private lblPriorityInstrux As System.Windows.Forms.Label
    Private comboPriorityList As UltraComboEditor
    Private cmdRemove As Infragistics.Win.Misc.UltraButton
    Private Line1 As System.Windows.Forms.Label
    Private Line2 As System.Windows.Forms.Label
    Private lblPriorityName As System.Windows.Forms.Label
    Private txtPriorityName As UltraTextEditor
    Private lblTaskPriority As System.Windows.Forms.Label
    Private comboTaskPriority As UltraComboEditor
    Private lblEventDelay As System.Windows.Forms.Label
    Private dtpEventDelay As UltraDateTimeEditor
    Private lblMaxNetLoad As System.Windows.Forms.Label
    Private nudMaxNetLoad As UltraNumericEditor
    Private lblMaxBPS As System.Windows.Forms.Label
    Private nudMaxBPS As UltraNumericEditor
    Private lblMaxBlksize As System.Windows.Forms.Label
    Private nudMaxBlksize As UltraNumericEditor
    Private lblWorkerThreads As System.Windows.Forms.Label
    Private nudWorkerThreads As UltraNumericEditor
    Private chkDefaultPriority As UltraCheckEditor
    Private lblProfileName As System.Windows.Forms.Label
    Private FTPLine2 As System.Windows.Forms.Label
    Private FTPLine1 As System.Windows.Forms.Label
    Private lblFTPProfile As System.Windows.Forms.Label
    Private lblConnectionType As System.Windows.Forms.Label
    Private lblFTPPort As System.Windows.Forms.Label
    Private lblProxyPassword As System.Windows.Forms.Label
    Private lblProxyLoginName As System.Windows.Forms.Label
    Private lblProxyType As System.Windows.Forms.Label
    Private lblProxyPort As System.Windows.Forms.Label
    Private lblProxyHost As System.Windows.Forms.Label
    Private lblAllowedSuites As System.Windows.Forms.Label
    Private lblAllowedProtocols As System.Windows.Forms.Label
    Private lblSecurity As System.Windows.Forms.Label
    Private lblProxyBypass As System.Windows.Forms.Label
    Private gbFTPSettings As System.Windows.Forms.GroupBox
    Private gbProxySettings As System.Windows.Forms.GroupBox
    Private txtProxyPassword As UltraTextEditor
    Private txtProxyLoginName As UltraTextEditor
    Private txtProxyHostName As UltraTextEditor
    Private txtProfileName As UltraTextEditor
    Private txtProxyBypass As UltraTextEditor
    Private cmdFTPRemove As Infragistics.Win.Misc.UltraButton
    Private ckbUseClearCommandChannel As UltraCheckEditor
    Private ckbSSL30 As System.Windows.Forms.CheckBox
    Private ckbTLS10 As System.Windows.Forms.CheckBox
    Private ckbUsePassive As UltraCheckEditor
    Private comboFTPProfile As UltraComboEditor
    Private comboFTPConnectionType As UltraComboEditor
    Private comboProxyType As UltraComboEditor
    Private comboSecurity As UltraComboEditor
    Private comboAllowedCipherSuites As UltraComboEditor
    Private nudFTPPort As UltraNumericEditor
    Private nudProxyPort As UltraNumericEditor

    ''' <summary>
    ''' BrowseComputer receives the item ID list in ppidl as an Integer and frees it with
    ''' FreeCoTaskMem afterwards.
    ''' </summary>
    Private Declare Function SHGetSpecialFolderLocation Lib "Shell32" (ByVal hwndOwner As Integer, ByVal nFolder As Short, ByRef ppidl As Integer) As Integer
    Private Declare Function SHBrowseForFolder Lib "Shell32" (ByRef lpbi As TBrowseInfo) As Integer

    'A control has been clicked
    'passes the handle of the ctrl
    Friend Sub ControlClick(hWnd As IntPtr)
        ' Drop the click while another handler holds the guard; the flag is cleared again before
        ' MonitorFormChange.
        If SkipEvents Then Exit Sub
        SkipEvents = True
        Dim i As Integer
        Dim TaskPath As String
        Dim TaskArg As String
        Dim FolderBrowse As System.Windows.Forms.FolderBrowserDialog
        Dim Btn As Integer
        Dim Ex As Exception
        Dim TempPriorityRow As PriorityDefinitionsRow
        Dim TempFtpProfilesRow As FtpProfilesRow
        ' Starts as the clicked handle but can be redirected. When purge logging is switched on,
        ' it becomes nudPurgeLog's handle, so the change monitor sees the numeric editor that now
        ' has focus.
        Dim FirePropGroupChanged As IntPtr = hWnd

        Select Case LastPropGroup
            Case PropGroups.PropGroupScheduler
                If hWnd = optReschedule.Handle Then
                    ' Example: CheckedIndex 2 sets Enabled True; CheckedIndex 0 or 1 sets it
                    ' False.
                    dtpMissedRange.Enabled = (optReschedule.CheckedIndex = 2)
                End If

            Case PropGroups.PropGroupLogging
                If hWnd = chkPurgeLog.Handle Then
                    ' The numeric editor and its label follow the check state together; only the
                    ' checked case moves focus.
                    nudPurgeLog.Enabled = (chkPurgeLog.CheckState = System.Windows.Forms.CheckState.Checked)
                    lblPurgeLog.Enabled = chkPurgeLog.CheckState = System.Windows.Forms.CheckState.Checked
                    If chkPurgeLog.CheckState = System.Windows.Forms.CheckState.Checked Then
                        nudPurgeLog.Focus()
                        FirePropGroupChanged = nudPurgeLog.Handle
                    End If
                ElseIf hWnd = cmdUITraceBrowseFolder.Handle Then
                    FolderBrowse = New System.Windows.Forms.FolderBrowserDialog()
                    ' The dialog result is never checked. Only a blank or all-space SelectedPath
                    ' falls back to NewUITraceFolder; any other path goes through
                    ' SPI_BackslashAtEnd with a "\" argument.
                    FolderBrowse.RootFolder = Environment.SpecialFolder.MyComputer
                    ' The current folder when the Browse folder dialog box opens will be the saved trace folder
                    FolderBrowse.SelectedPath = NewUITraceFolder
                    FolderBrowse.ShowNewFolderButton = True
                    FolderBrowse.Description = SPI_Msg(msgId:=3759)
                    FolderBrowse.ShowDialog()
                    If Len(Trim(FolderBrowse.SelectedPath)) > 0 Then
                        txtUITraceFolder.Text = cSPI.SPI_BackslashAtEnd(Trim(FolderBrowse.SelectedPath), "\")
                    Else
                        txtUITraceFolder.Text = NewUITraceFolder
                    End If
                    ' The dialog is disposed on each click, so every browse creates a fresh one.
                    FolderBrowse.Dispose()
                    FolderBrowse = Nothing
                ElseIf hWnd = cmdResetTracing.Handle Then
                    ResetTracing()
                End If

            Case PropGroups.PropGroupAlerts
                If hWnd = cmdAlertConfigure.Handle Then
                    ' Starting with a space separates the arguments from the executable path.
                    ' Example: with a log folder set and UI tracing on but wrap off, TaskArg
                    ' becomes two spaces, /P, the quoted folder, then " /T".
                    TaskArg = " "
                    TaskPath = AppPath & "DorriLix.exe"

                    ' Skip /P entirely when there is no log folder, so an empty quoted path is
                    ' never passed.
                    If Len(cSPI.cSPILog.LogFolder) > 0 Then
                        TaskArg = TaskArg & " /P""" & cSPI.cSPILog.LogFolder & """"
                    End If

                    If cSyncCommon.OptTraceUserInterface Then
                        If OptTraceWrap Then
                            TaskArg = TaskArg & " /TW"
                        Else
                            TaskArg = TaskArg & " /T"
                        End If
                    End If
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    ' The form stays disabled while Shell waits with Wait True and Timeout -1,
                    ' which blocks until the tool exits. This stops option edits during the run.
                    PropForm.Enabled = False

                    Try
                        ' A failure to start the tool is caught and reported with the task path,
                        ' and execution continues.
                        i = Shell((TaskPath & TaskArg), AppWinStyle.NormalFocus, True, -1)
                    Catch Ex
                        AssertDebugNotify(Ex, SPI_Msg(msgId:=1056) & SPI_Msg(msgId:=3335) &
                           TaskPath, vbCritical)
                    End Try

                    ' Reached after the Try block whether Shell succeeded or threw, so the form is
                    ' always re-enabled and then redisplayed.
                    PropForm.Enabled = True

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                    'Refresh the form
                    DisplayPropGroupAlerts()
                End If

            Case PropGroups.PropGroupPriority
                If hWnd = comboPriorityList.Handle Then
                    ' Changing the selected priority redisplays its details.
                    DisplayCurPriority()

                ElseIf hWnd = cmdRemove.Handle Then
                    TempPriorityRow = Nothing
                    ' Only SelectedIndex above 0 looks up a row. Index 0 or -1 leaves
                    ' TempPriorityRow as Nothing, so message 3336 is shown and focus returns to
                    ' the list.
                    If comboPriorityList.SelectedIndex > 0 Then
                        TempPriorityRow = cSyncDBAccess.Tables.PriorityDefinitions.FindByPriorityId(CInt(comboPriorityList.SelectedItem.DataValue))
                    End If

                    If TempPriorityRow Is Nothing Then
                        ' The shown priority name is filled into message 442 through the string
                        ' array.
                        cSPI.SPIMsgBox(SPI_Msg(msgId:=3336),,, MsgBoxResult.Cancel
                        )
                        comboPriorityList.Focus()
                    Else
                        ' With confirmation off, Btn is forced to vbYes, so deletion happens
                        ' without a prompt.
                        If NewConfirmDelete Then
                            Btn = CInt(cSPI.SPIMsgBox(SPI_Msg(442,
                                                              New String() _
                                                                   {TempPriorityRow.PriorityName _
                                                                    }),
                                                                   vbYesNo,
                                                                   SPI_Msg(msgId:=468),
                                                                   MsgBoxResult.Cancel
                                                                   )
                                             )
                        Else
                            Btn = vbYes
                        End If
                        If Btn = vbYes Then
                            ' Clear the default first, while PriorityId is still readable on the
                            ' row about to be deleted.
                            If NewDefaultPriorityID = TempPriorityRow.PriorityId Then NewDefaultPriorityID = -1
                            TempPriorityRow.Delete()
                            ' Clearing the selection and LastPriorityId prevents the redisplay
                            ' from showing the removed priority.
                            comboPriorityList.SelectedIndex = -1
                            LastPriorityId = -1
                        End If
                    End If
                    ' Runs after a deletion, after a "No" answer, and after the nothing-selected
                    ' message alike.
                    DisplayPropGroupPriority()
                End If

            Case PropGroups.PropGroupFtp
                ' Each FTP combo has its own refresh: profile, connection type, security, and
                ' proxy type.
                If hWnd = comboFTPProfile.Handle Then
                    DisplayCurFTPProfile()
                ElseIf hWnd = comboFTPConnectionType.Handle Then
                    FTPConnectionTypeChanged()
                ElseIf hWnd = comboSecurity.Handle Then
                    EnableFTPSecuritySettings()
                ElseIf hWnd = comboProxyType.Handle Then
                    FTPProxyTypeChanged()

                ElseIf hWnd = cmdFTPRemove.Handle Then
                    TempFtpProfilesRow = Nothing
                    ' Same rule as priorities: only an index above 0 can resolve a profile row.
                    If comboFTPProfile.SelectedIndex > 0 Then
                        TempFtpProfilesRow = cSyncDBAccess.Tables.FtpProfiles.FindByFtpProfileID(CInt(comboFTPProfile.SelectedItem.DataValue))
                    End If

                    If TempFtpProfilesRow Is Nothing Then
                        cSPI.SPIMsgBox(SPI_Msg(msgId:=3337),
                            , , MsgBoxResult.Cancel
                            )
                        comboFTPProfile.Focus()
                    Else
                        If NewConfirmDelete Then
                            Btn = CInt(cSPI.SPIMsgBox(SPI_Msg(477, New String() {TempFtpProfilesRow.ProfileName}),
                                                                              vbYesNo,
                                                                              SPI_Msg(478),
                                                                              MsgBoxResult.Cancel
                                                                              )
                                             )
                        Else
                            Btn = vbYes
                        End If
                        If Btn = vbYes Then
                            ' Unlike the priority branch, no selection or last-profile id is reset
                            ' here; DisplayPropGroupFtp is relied on to rebuild the view.
                            TempFtpProfilesRow.Delete()
                        End If
                    End If
                    DisplayPropGroupFtp()
                End If
        End Select

        ' The guard is cleared before MonitorFormChange, so events raised while monitoring the
        ' change are handled normally.
        SkipEvents = False
        MonitorFormChange(FirePropGroupChanged)

    End Sub


    'browse the network for a computer name
    Private Function BrowseComputer(HelpText As String) As String
        Dim BrowseInfo As TBrowseInfo
        Dim Rtn As Integer
        Dim RoutinePopVar As Integer
        ' Stays "" when the user cancels or an exception occurs.
        BrowseComputer = "" 'ensure a valid return value if exit on error
        Try
            ' Paired with SPI_RoutinePop in Finally, so the routine stack is popped on both
            ' success and error.
            RoutinePopVar = cSPI.SPI_RoutinePush(ModuleName & ".BrowseComputer", -2)

            BrowseInfo.pidlRoot = 0
            ' The return value is ignored. If no list is produced, pidlRoot stays 0 and Finally
            ' skips freeing it.
            Call SHGetSpecialFolderLocation(0, &H12S, BrowseInfo.pidlRoot)
            BrowseInfo.hwndOwner = Me.PropForm.Handle
            ' A buffer of 260 nul characters for the API to write the chosen display name into.
            BrowseInfo.pszDisplayName = New String(Chr(0), 260)
            BrowseInfo.lpszTitle = HelpText
            BrowseInfo.ulFlags = &H1000

            Rtn = SHBrowseForFolder(BrowseInfo)
            ' With Option Strict Off, the Integer Rtn is tested as a Boolean; any nonzero value
            ' means an item was chosen.
            If Rtn Then BrowseComputer = SPICommonLib.SPICommon.SPI_CstrToVBstr(BrowseInfo.pszDisplayName)
        Catch ex As Exception
            ' The error is reported without the caught exception object.
            AssertDebugNotify(Nothing, "", vbCritical)
        Finally
            ' Frees only the root list obtained in this call, and only when one was returned.
            If BrowseInfo.pidlRoot <> 0 Then Runtime.InteropServices.Marshal.FreeCoTaskMem(New IntPtr(BrowseInfo.pidlRoot))
            cSPI.SPI_RoutinePop(RoutinePopVar)
        End Try
    End Function

    'A Control has been changed
    'passes the handle of the ctrl
    Friend Sub ControlChange(hWnd As IntPtr)

        If SkipEvents Then Exit Sub

        ' Set and cleared with nothing between. The guard's only effect here is the early exit
        ' above when another handler holds it.
        SkipEvents = True

        SkipEvents = False

        'update the form change flags
        MonitorFormChange(hWnd)

    End Sub


End Class
