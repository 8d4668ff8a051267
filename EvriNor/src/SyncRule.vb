' Drives the property editor for one relation rule, shown either as a step-by-step wizard or as a
' tabbed desktop form. PerformAction is the entry point: it handles close, delete, copy and save
' requests directly. For display it reads relation data, builds a new rule or loads an existing
' one, converts paths for method 10, then builds the tabs or wizard start page and passes the
' current group name to the parent's DisplayProperties. The shared pSkipEvents flag silences the
' control event handlers while code itself changes controls. Tab keys, LastPropGroup values and
' the DisplayProperties dispatch all use the same group-name constants.
Imports SPICommonLib.SPICommon
Imports SyncUtilLib.SyncCommon
Imports SyncDBLib.DBTables

Partial Friend Class SyncRule
    Implements _StdPropClass, IDisposable

#Region " Variables "

    ''' <summary>
    ''' Holds the action most recently passed to PerformAction; it is stored before any branch runs.
    ''' </summary>
    Private PropAction As SyncProperties.PropertyActions
    Private PropParentClass As SyncProperties
    Private RelationName As String
    ''' <summary>
    ''' Set from RunWizard only on a display request, after the action switch, so Close and Copy
    ''' read the value left by the previous display.
    ''' </summary>
    Private m_AsWizard As Boolean
    Private m_RuleNum As Short
    Private RuleRow As RelationRulesRow
    ''' <summary>
    ''' RootPathRows and RulePathsRows are parallel arrays: InitializeNewRule sizes the rule paths
    ''' to the same upper bound and copies each RootNumber index by index.
    ''' </summary>
    Private RootPathRows() As RootPathsRow
    Private RulePathsRows() As RelationRulePathsRow
    Private SourceRootNum As Integer
    ''' <summary>
    ''' Re-entrancy guard: while True, ControlItemChecked returns at once, so checkbox changes made
    ''' by code do not trigger the handler again.
    ''' </summary>
    Private pSkipEvents As Boolean

    Private clsBrowse As SyncBrowse

    Private ArchivePathExists As Boolean
    Private IsRestoreRel As Boolean
    Private NumNonArchivePaths As Integer  'the count does not include Archive Path
    ''' <summary>
    ''' Set from Options on a display request when the product is not MPME; that request also marks
    ''' the relation as a restore relation.
    ''' </summary>
    Private RestoreSourcePathId As Integer
    ''' <summary>
    ''' In MPME, a nonzero value makes the wizard open on Migrate Shares instead of Method.
    ''' </summary>
    Private MigrateSourcePathId As Integer

    Private ToolTip As System.Windows.Forms.ToolTip
    Private txtRuleName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private lvwSourcePaths As System.Windows.Forms.ListView
    Private lvwDestinationPaths As System.Windows.Forms.ListView
    Private mtxtFileMasks As Infragistics.Win.UltraWinEditors.UltraTextEditor

#End Region

#Region " Const Properties "

    'Property Groups
    Private Const PropGroupMethod As String = "Method"
    ''' <summary>
    ''' These strings serve as tab keys, LastPropGroup values and DisplayProperties case labels, so
    ''' changing one affects all three uses.
    ''' </summary>
    Private Const PropGroupRoots As String = "Roots"
    Private Const PropGroupSubDir As String = "Subfolders"
    Private Const PropGroupGeneral As String = "General"
    Private Const PropGroupFileMasks As String = "File Masks"
    Private Const PropGroupDates As String = "Dates"
    Private Const PropGroupAttributes As String = "Attributes"
    Private Const PropGroupOptions As String = "Options"
    Private Const PropGroupRestoreOptions As String = "Restore"
    Private Const PropGroupArchive As String = "Archive"
    Private Const PropGroupPermissions As String = "Copy Security"
    Private Const PropGroupOpenFiles As String = "Open Files"
    Private Const PropGroupMigrateShares As String = "Migrate Shares"
    Private Const PropGroupMigrateUsers As String = "Migrate Users"
    Private Const PropGroupMigrateGroups As String = "Migrate Groups"
    Private Const PropGroupMigrateOptions As String = "Migrate Options"

#End Region

    ''' <summary>
    ''' On the Roots page, keeps at most one source checked. For destinations, item 0 excludes all
    ''' the others. With destinations A (index 0), B and C and A checked, checking B clears A.
    ''' Checking A afterwards clears B and C. Setting Checked here raises ItemChecked again, and
    ''' pSkipEvents makes those nested calls return at once.
    ''' </summary>
    Private Sub StdPropClass_ControlItemChecked(ByVal hWnd As IntPtr, ByVal eventArgs As System.Windows.Forms.ItemCheckedEventArgs) Implements _StdPropClass.ControlItemChecked

        If pSkipEvents Then Exit Sub

        pSkipEvents = True
        Try
            Dim cItem As ListViewItem
            Dim ctrl As ListView

            Select Case PropParentClass.LastPropGroup
                Case PropGroupRoots
                    Select Case hWnd
                        Case lvwSourcePaths.Handle
                            cItem = eventArgs.Item
                            ctrl = lvwSourcePaths

                            cItem.Selected = True
                            If eventArgs.Item.Checked Then
                                'uncheck all the other sources
                                For Each cItem In ctrl.Items
                                    cItem.Checked = False
                                Next
                                'now check this one
                                eventArgs.Item.Checked = True
                            End If

                        Case lvwDestinationPaths.Handle
                            cItem = eventArgs.Item
                            ctrl = lvwDestinationPaths

                            cItem.Selected = True
                            If eventArgs.Item.Checked Then
                                If cItem.Index = 0 Then
                                    'uncheck all the other destinations
                                    For Each cItem In ctrl.Items
                                        cItem.Checked = False
                                    Next
                                    'now check this one
                                    eventArgs.Item.Checked = True
                                Else
                                    ' Checking any destination other than the first only clears
                                    ' the first; other non-first destinations may stay checked
                                    ' together.
                                    ctrl.Items(0).Checked = False
                                End If

                            End If
                    End Select

            End Select

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            ' The Finally block runs even after an error, so the guard is always reset and the
            ' change monitor is always told about this control.
            pSkipEvents = False
            StdPropClass_MonitorFormChange(hWnd, False)
        End Try
    End Sub

    Private Sub StdPropClass_ControlItemClick(ByVal hWnd As IntPtr, ByVal Item As System.Windows.Forms.ListViewItem) Implements _StdPropClass.ControlItemClick

    End Sub

    ''' <summary>
    ''' KeyAscii is passed ByRef, so setting it to Chr(0) discards the typed key. Only the File
    ''' Masks editor filters keys; the other listed groups have empty cases.
    ''' </summary>
    Private Sub StdPropClass_ControlKeyPress(ByVal hWnd As IntPtr, ByRef KeyAscii As Char) Implements _StdPropClass.ControlKeyPress

        Select Case PropParentClass.LastPropGroup
            Case PropGroupOptions
            Case PropGroupDates
            Case PropGroupFileMasks
                Select Case hWnd
                    Case mtxtFileMasks.Handle
                        Select Case KeyAscii
                            ' Backslash, slash, colon, double quote and angle brackets are
                            ' rejected with a beep.
                            Case "\"c, "/"c, ":"c, """"c, "<"c, ">"c
                                KeyAscii = Chr(0)
                                Beep()
                            ' Enter and line feed are rejected too, so typing cannot put a line
                            ' break into the mask text.
                            Case Chr(Keys.Enter), Chr(Keys.LineFeed)
                                KeyAscii = Chr(0)
                                Beep()
                        End Select
                End Select
            Case PropGroupOpenFiles
            Case PropGroupRestoreOptions

        End Select 'Select Case lastproplastpropgroup

    End Sub

    ''' <summary>
    ''' Returns 0 on success and cSPI_MsgDisp_DialogCancel when a save or copy fails or an exception
    ''' is caught. Delete returns DeleteRule's code.
    ''' </summary>
    Private Function StdPropClass_PerformAction(ByVal Action As SyncProperties.PropertyActions,
                                        ByVal Options As Integer,
                                        ByVal ParentClass As SyncProperties,
                                        ByVal RunWizard As Boolean,
                                        Optional ByVal EffectiveRights As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags = 0,
                                        Optional ByVal CopyParams As String = "") As Integer Implements _StdPropClass.PerformAction
        Dim RC As Integer
        Dim FreeTempObjs As Boolean

        Dim RoutinePopIX As Integer
        Try
            ' The routine-stack entry is popped in Finally, so it is removed on every exit,
            ' including the early Exit Function and Return branches.
            RoutinePopIX = cSPI.SPI_RoutinePush("SyncRule.StdPropClass_PerformAction Action=" & Action.ToString, -2)

            PropAction = Action

            PropParentClass = ParentClass

            Select Case PropAction
                Case SyncProperties.PropertyActions.PropAction_Close, SyncProperties.PropertyActions.PropAction_ForceClose
                    If m_AsWizard Then
                        frmWizard.Close()
                    End If
                    Exit Function

                Case SyncProperties.PropertyActions.PropAction_Delete
                    fDesktop.Initialize(Me)
                    pSkipEvents = True
                    DeletingRule = True

                    ' Bit value 2 in Options asks DeleteRule to free temporary objects and is
                    ' stripped before Options is passed on. &HFFFFFFFF - 2 is -3, a mask that
                    ' clears only that bit. For example, Options = 3 gives FreeTempObjs True and
                    ' passes 1.
                    If Options And 2 Then
                        FreeTempObjs = True
                        Options = Options And (&HFFFFFFFF - 2)
                    Else
                        FreeTempObjs = False
                    End If

                    RC = DeleteRule(Options, FreeTempObjs, True)
                    StdPropClass_PerformAction = RC

                    DeletingRule = False
                    pSkipEvents = False
                    Exit Function

                Case SyncProperties.PropertyActions.PropAction_CopyProp
                    fDesktop.Initialize(Me)
                    pSkipEvents = True
                    CopyingRule = True

                    If Not CopyRuleNode(CopyParams) Then
                        ' A failed copy returns cSPI_MsgDisp_DialogCancel; a successful one returns the default 0.
                        StdPropClass_PerformAction = MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
                    End If

                    ' Outside the wizard, the desktop form is closed after a copy whether or not
                    ' the copy succeeded.
                    If Not m_AsWizard Then
                        StdPropClass_FormClosed()
                    End If
                    CopyingRule = False
                    pSkipEvents = False
                    Exit Function

                Case SyncProperties.PropertyActions.PropAction_SaveChanges
                    ' Saving returns straight away and never reaches the display setup below.
                    If StdPropClass_SaveChanges() Then
                        Return 0
                    Else
                        Return MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
                    End If

                Case SyncProperties.PropertyActions.PropAction_Display
                    ' A nonzero Options on display carries a source path id. Outside MPME it also
                    ' marks the rule as a restore rule, and nothing in this method sets
                    ' IsRestoreRel back to False.
                    If Options Then
                        If cSPI.SPI_ProductId <> SPI_PRODUCTID_MPME Then
                            IsRestoreRel = True
                            RestoreSourcePathId = Options
                        Else
                            MigrateSourcePathId = Options
                        End If
                    End If

            End Select

            ' Relation-level data is read before the form is set up, because the setup reads
            ' RelationName and the rule and path rows.
            ReadRelationInfo()

            m_AsWizard = RunWizard

            If m_AsWizard Then
                ' An existing wizard form is reused and only re-initialized.
                If frmWizard Is Nothing Then
                    frmWizard = New FSyncWizard
                End If
                frmWizard.Initialize(Me, PropParentClass)
                ToolTip = frmWizard.ToolTip
            Else
                fDesktop.Initialize(Me)
                ToolTip = fDesktop.ToolTip
            End If

            clsBrowse = New SyncBrowse

            Dim IX As Integer

            ' Events stay suppressed while the form is filled; each branch below re-enables them
            ' just before showing the first group.
            pSkipEvents = True
            If m_AsWizard Then
                'set the title
                With frmWizard
                    .Text = String.Format(SPI_Msg(&HBCD), RelationName)
                    'now set the finish link to false
                    .Finish = False
                End With

                ' Initialize New Rule
                InitializeNewRule()
            Else
                ReadProperties()

                fDesktop.txtObjectName.Enabled = False
                fDesktop.lblObjType.Text = SPI_Msg(1235)
                fDesktop.imagePropertyType.Image = ResourceMgr.GetObject("Rule32")
                fDesktop.ToolTip.SetToolTip(fDesktop.imagePropertyType, SPI_Msg(1235))
            End If

            ' For method 10, every rule path with Action 4 becomes Action 5 with Flags 1, and
            ' SourceRootNum is reset to 0. Paths with other actions are left unchanged.
            If RuleRow.Method = 10 Then

                For IX = 0 To UBound(RulePathsRows)
                    If RulePathsRows(IX).Action = 4 Then
                        SourceRootNum = 0
                        RulePathsRows(IX).Action = 5
                        RulePathsRows(IX).Flags = 1
                    End If
                Next IX
            End If

            If Not m_AsWizard Then
                'display the first page
                PropParentClass.LastPropGroup = PropGroupGeneral

                txtRuleName = fDesktop.txtObjectName
                Dim tabctrl As Infragistics.Win.UltraWinTabControl.UltraTabStripControl = fDesktop.TabStrip
                With tabctrl
                    Dim tabs As Infragistics.Win.UltraWinTabControl.UltraTabsCollection = .Tabs
                    'Set the SelectedTab to Nothing first to get rid of an index out of range
                    'exception when clearing tabs
                    .SelectedTab = Nothing
                    .ActiveTab = Nothing
                    tabs.Clear()
                    Dim cTab As Infragistics.Win.UltraWinTabControl.UltraTab

                    'add tabs
                    cTab = tabs.Add(PropGroupGeneral, SPI_Msg(&HB7B))

                    cTab = tabs.Add(PropGroupRoots, SPI_Msg(&HBCE))

                    cTab = tabs.Add(PropGroupFileMasks, SPI_Msg(&HBCF))

                    cTab = tabs.Add(PropGroupDates, SPI_Msg(&HBD0))

                    cTab = tabs.Add(PropGroupAttributes, SPI_Msg(&H705))

                    ' The Options tab is shown only outside MPME and only when the method is
                    ' neither 14 nor 15.
                    If (cSPI.SPI_ProductId <> SPI_PRODUCTID_MPME) AndAlso
                        (RuleRow.Method <> 14 AndAlso RuleRow.Method <> 15) Then
                        cTab = tabs.Add(PropGroupOptions, SPI_Msg(&HB7C))
                    End If


                    ' Methods 7 and 8 get none of the Archive, Restore or Copy Security tabs. A
                    ' restore relation gets Restore instead of Copy Security. Copy Security needs
                    ' more than one non-archive path: one source plus an archive path gives a
                    ' count of 1, so the tab is not shown.
                    If Not (RuleRow.Method = 8 OrElse
                        RuleRow.Method = 7) Then
                        'add the rule archive tab if there is a separate archive path
                        If ArchivePathExists = True And IsRestoreRel = False Then
                            cTab = tabs.Add(PropGroupArchive, SPI_Msg(&H566))
                        End If

                        'do not allow to change copy security options for restore rel 
                        'do not allow to change copy security options for rel with only one source path 
                        'and archive path
                        If IsRestoreRel Then
                            cTab = tabs.Add(PropGroupRestoreOptions, SPI_Msg(&HA40))
                        ElseIf NumNonArchivePaths > 1 Then
                            cTab = tabs.Add(PropGroupPermissions, SPI_Msg(&HBD1))
                        End If

                    End If

                    ' Outside MPME the four migrate tabs are never shown; in MPME they appear only
                    ' for the listed methods.
                    If cSPI.SPI_ProductId = SPI_PRODUCTID_MPME Then
                        If RuleRow.Method = 14 OrElse
                        RuleRow.Method = 15 OrElse
                        RuleRow.Method = 1 OrElse
                        RuleRow.Method = 5 OrElse
                        RuleRow.Method = 4 OrElse
                        RuleRow.Method = 6 OrElse
                        RuleRow.Method = 9 Then

                            cTab = tabs.Add(PropGroupMigrateShares, SPI_Msg(&HFB8))
                            cTab = tabs.Add(PropGroupMigrateUsers, SPI_Msg(&HFB9))
                            cTab = tabs.Add(PropGroupMigrateGroups, SPI_Msg(&HFBA))
                            cTab = tabs.Add(PropGroupMigrateOptions, SPI_Msg(&HFBB))

                        End If

                    End If

                    ' Open Files is always the last tab.
                    cTab = tabs.Add(PropGroupOpenFiles, SPI_Msg(&HBD2))

                End With

                fDesktop.TabStrip.SelectedTab = fDesktop.TabStrip.Tabs(0)
                ' FormChanged is cleared after setup so that populating the controls does not
                ' count as a user edit.
                fDesktop.FormChanged = False
                pSkipEvents = False

                PropParentClass.DisplayProperties(PropParentClass.LastPropGroup, Me)

            Else 'Wizard
                ' In MPME the wizard opens on Migrate Shares only when a migrate source path id
                ' was passed; otherwise it opens on Method.
                If cSPI.SPI_ProductId = SPI_PRODUCTID_MPME Then
                    If MigrateSourcePathId = 0 Then
                        PropParentClass.LastPropGroup = PropGroupMethod
                    Else
                        PropParentClass.LastPropGroup = PropGroupMigrateShares
                    End If
                Else
                    PropParentClass.LastPropGroup = PropGroupMethod
                End If

                ' Back is disabled because the wizard is on its first page.
                frmWizard.cmdBack.Enabled = False
                frmWizard.Show()

                pSkipEvents = False
                PropParentClass.DisplayProperties(PropParentClass.LastPropGroup, Me)

            End If

            Return 0

        Catch ex As Exception
            ' Events are re-enabled on failure too, so the form does not stay unresponsive to
            ' control events.
            pSkipEvents = False
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            StdPropClass_PerformAction = MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
        Finally
            cSPI.SPI_RoutinePop(RoutinePopIX)
        End Try
    End Function 'StdPropClass_PerformAction

    ''' <summary>
    ''' Fills a new RuleRow with default values and creates one rule-path row per root path, each
    ''' with Action 3 and Flags 0. Returns True on success, or the default False if an exception is
    ''' caught and reported.
    ''' </summary>
    Private Function InitializeNewRule() As Boolean
        Dim RoutinePopIX As Integer
        Try
            Dim RuleIX As Integer

            RoutinePopIX = cSPI.SPI_RoutinePush("SyncRule.InitializeNewRule", -2)

            ReNumberRules(1)
            SourceRootNum = 0

            RuleRow = cSyncDBAccess.Tables.RelationRules.NewRelationRulesRow

            With RuleRow
                .ArchiveRuleId = 0
                .DateHigh = #1/1/1900#
                .DateLow = #1/1/1900#
                .DateRelative = False
                .DeleteFileSize = 0
                .DoSubs = True
                .ExcludeAttr = 6
                .FileMask = "*.* | -*.tmp | -~*.doc | -~$*.doc? | -~$*.xls?"
                .FilterFileSize = 0
                ' In MPME the base flags &HC10004 gain &H8, &H1000 and &H2000, giving &HC1300C.
                .Flags = &HC10004

                If cSPI.SPI_ProductId = SPI_PRODUCTID_MPME Then
                    .Flags = .Flags Or &H8 _
                                Or &H1000 _
                                Or &H2000
                End If

                ' Flags2 starts at &H150000 for every product.
                .Flags2 = &H150000
                .ForceAttrOff = 0
                .ForceAttrOn = 32
                .IncludeAttr = 145
                .LastAlterDate = System.DateTime.UtcNow
                .LastAlterUser = cSPI.SPI_GetLogonId
                ' The method is 12 for a restore relation, otherwise 14 in MPME and 0 elsewhere.
                ' Method 14 is one of the cases that hides the Options tab and shows the migrate
                ' tabs.
                If IsRestoreRel Then
                    .Method = 12
                Else
                    If cSPI.SPI_ProductId = SPI_PRODUCTID_MPME Then
                        .Method = 14
                    Else
                        .Method = 0
                    End If

                End If
                .NewShareName = ""
                .MigratedUserPassword = ""
                .NewUserName = ""
                .NewGroupName = ""
                .RelationId = RelationId
                .RestoreDate = #1/1/1900#
                .RetryBusyCount = 0
                .RetryBusyWait = 30
                ' m_RuleNum is copied into the new row; each rule path below takes its RuleNumber
                ' from this row, so the row must be filled first.
                .RuleNumber = m_RuleNum
                .SaveHistory = False
                .SubDir = "\"
            End With

            ' One rule path is created per root, for indexes 0 through UBound(RootPathRows), so
            ' three roots give three rows with RootNumbers copied in the same order.
            ReDim RulePathsRows(UBound(RootPathRows))
            For RuleIX = 0 To UBound(RulePathsRows)
                RulePathsRows(RuleIX) = cSyncDBAccess.Tables.RelationRulePaths.NewRelationRulePathsRow
                With RulePathsRows(RuleIX)
                    .Action = 3
                    .Flags = 0
                    .LastAlterDate = System.DateTime.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .RelationId = RelationId
                    .RootNumber = RootPathRows(RuleIX).RootNumber
                    .RuleNumber = RuleRow.RuleNumber
                End With
            Next RuleIX

            InitializeNewRule = True

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        ' The pop sits after the Try block, so it runs both after success and after a caught
        ' exception.
        cSPI.SPI_RoutinePop(RoutinePopIX)

    End Function 'Initialize New rule

    ''' <summary>
    ''' Maps a group name to its matching DisplayPropGroup routine. A name with no matching case
    ''' displays nothing, and exceptions are reported instead of passed on.
    ''' </summary>
    Private Sub StdPropClass_DisplayProperties(ByVal PropGroup As String) Implements _StdPropClass.DisplayProperties
        Dim RoutinePopIX As Integer
        Try
            RoutinePopIX = cSPI.SPI_RoutinePush("SyncRule.DisplayProperties", -2)

            Select Case PropGroup

                Case PropGroupMethod
                    DisplayPropGroupMethod()

                Case PropGroupRoots
                    DisplayPropGroupRoots()

                Case PropGroupSubDir
                    DisplayPropGroupSubDir()

                Case PropGroupGeneral
                    DisplayPropGroupGeneral()

                Case PropGroupFileMasks
                    DisplayPropGroupFileMasks()

                Case PropGroupDates
                    DisplayPropGroupDates()

                Case PropGroupAttributes
                    DisplayPropGroupAttributes()

                Case PropGroupOptions
                    DisplayPropGroupOptions()

                Case PropGroupRestoreOptions
                    DisplayPropGroupRestoreOptions()

                Case PropGroupArchive
                    DisplayPropGroupArchive()

                Case PropGroupPermissions
                    DisplayPropGroupPermissions()

                Case PropGroupOpenFiles
                    DisplayPropGroupOpenFiles()

                Case PropGroupMigrateShares
                    DisplayPropGroupMigrateShares()

                Case PropGroupMigrateUsers
                    DisplayPropGroupMigrateUsers()

                Case PropGroupMigrateGroups
                    DisplayPropGroupMigrateGroups()

                Case PropGroupMigrateOptions
                    DisplayPropGroupMigrateOptions()

            End Select
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutinePopIX)
        End Try
    End Sub

End Class 'SyncRule
