' Hosts the property pages shown in fDesktop or frmWizard. PerformAction picks or reuses a handler
' object in PropClass by page type and forwards display, close, save and delete requests to it,
' passing this instance along. Pages draw on pools of reusable controls that CreateControls grows
' and ResetControls blanks and returns to the host panel between pages. The private event handlers
' report user input on those controls back to PropClass by window handle, and stay silent while
' m_IgnoreEvents is set. DisplayProperties docks and shows a page, ConfirmClose and FormChanged
' govern closing with unsaved edits, and a security form is opened and closed alongside. The
' larger routines push a label with cSPI.SPI_RoutinePush and pop it on the way out, and report
' caught exceptions instead of rethrowing them.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

''' <summary>
''' Holds the current PropClass handler and any open security form; Dispose releases both, and
''' PerformAction's close paths drop the handler.
''' </summary>
Friend Class SyncProperties
	Implements IDisposable

    ''' <summary>
    ''' Prefix of every routine label pushed to cSPI; the constructor appends "-Wiz" for wizard
    ''' instances, so labels read for example "SyncProperties-Wiz.ResetControls".
    ''' </summary>
    Dim ModuleName As String = "SyncProperties"

	''' <summary>
	''' Each array is a pool of one control kind, indexed from 0. CreateControls only ever grows a
	''' pool and never shrinks it, and ResetControls blanks, hides and re-parents the same objects
	''' between pages, so a given control object is reused from page to page. The event handlers
	''' below report a control by its window Handle, not by its index here.
	''' </summary>
	Public chkProperty() As UltraCheckEditor
	Public txtProperty() As UltraTextEditor
	Public lblProperty() As Label
	Public radioProperty() As RadioButton
    Public optsProperty() As UltraOptionSet
	Public comboProperty() As UltraComboEditor
    Public frameProperty() As GroupBox
	Public panelProperty() As Panel
	Public cmdProperty() As UltraButton
    Public listProperty() As ListBox
    Public chklistProperty() As CheckedListBox
    Public picProperty() As PictureBox
    Public timepickProperty() As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Public numUpDnProperty() As UltraNumericEditor
	Public listviewProperty() As ListView
	Public treeProperty() As UltraTree
    Public LayoutProperty() As TableLayoutPanel

	''' <summary>
	''' Set by DisplayProperties to the group being shown, after InitPropertyGroup runs and before
	''' the handler's DisplayProperties runs.
	''' </summary>
	Public LastPropGroup As String

    ''' <summary>
    ''' These three drive the AcceptButton swap in listviewProperty_Enter and
    ''' listviewProperty_Leave. DisplayProperties clears FocusForAltDefault and NormalDefaultButton
    ''' before each page but leaves AltDefaultButton as it is.
    ''' </summary>
    Public FocusForAltDefault As ListView
    Public AltDefaultButton As UltraButton
    Public NormalDefaultButton As UltraButton
    ''' <summary>
    ''' Focused once at the end of DisplayProperties and then cleared; DisplayProperties also clears
    ''' it before the page is built.
    ''' </summary>
    Public FocusControl As Control
	Public ItemIndex As Integer
	Public BarIndex As Integer

	''' <summary>
	''' Current page handler, or Nothing when no page is open. Refresh, Close, CloseAll and
	''' SaveChanges return 0 without doing anything while it is Nothing. ResetControls,
	''' ActivateToolTips, the FormChanged setter and the event handlers all read it, so they expect
	''' it to be set.
	''' </summary>
	Public PropClass As _StdPropClass
    Private m_FormChanged As Boolean
	''' <summary>
	''' Held from SecurityDisplay until SecurityClose disposes it.
	''' </summary>
	Private m_frmSecurity As FSecurity
    ''' <summary>
    ''' True only while ResetControls runs. Every pooled-control handler returns at once while it is
    ''' set, so clearing text, checks, items and selections there is not reported to PropClass as
    ''' user edits.
    ''' </summary>
    Private m_IgnoreEvents As Boolean

    ''' <summary>
    ''' These numeric values are passed unchanged to PropClass.PerformAction. Display and CopyProp
    ''' both go through ActionDisplay. ForceClose differs from Close only in that it discards table
    ''' changes without asking.
    ''' </summary>
    Public Enum PropertyActions
        PropAction_Display = 1
        PropAction_Refresh = 2
        PropAction_Close = 3
        PropAction_CloseAll = 4
        PropAction_Delete = 6
        PropAction_ForceClose = 8
        PropAction_SaveChanges = 9
        PropAction_CopyProp = 10
    End Enum

    ''' <summary>Result of PerformAction when the action succeeded.</summary>
    Public Enum PropActionResults
        PropActionResult_NoErr = 0
    End Enum

    ' Perform Action Method Here
    Public Function PerformAction(ByVal Action As PropertyActions, Optional ByVal PropertyType As PropertyPageTypes = 0, Optional ByVal FolderId As Integer = 0, Optional ByVal ScheduleId As Integer = 0, Optional ByVal RelationId As Integer = 0, Optional ByVal RuleNumber As Integer = 0, Optional ByVal RunWizard As Boolean = False, Optional ByVal Options As Integer = 0, Optional ByVal CopyParams As String = "", Optional ByVal EffectiveRights As AgentMsg_SecurityGrantedFlags = 0) As Integer
        ' ExitCode starts at 0 and becomes the return value. It stays 0 for Refresh, for a
        ' successful save or close, for any action value not listed below, and whenever PropClass
        ' is Nothing for the actions that need it. A handler's non-zero code, or
        ' cSPI_MsgDisp_DialogCancel from a refused close, is returned as is. After a caught
        ' exception, whatever ExitCode held at that moment is returned.
        Dim ExitCode As Integer
        Dim RoutineHandle As Integer

        Try
            ' The label includes the action name, e.g. "SyncProperties.PerformAction
            ' Action=PropAction_Close". Every Exit Try below still passes through Finally, so the
            ' handle is always popped.
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".PerformAction Action=" & Action.ToString(), -2)

            Select Case Action
                ' Both actions build a fresh handler, and the Action value goes with it so the
                ' handler can tell them apart. CopyParams is passed through unchanged.
                Case PropertyActions.PropAction_Display, PropertyActions.PropAction_CopyProp
                    ExitCode = ActionDisplay(Action, PropertyType, FolderId, ScheduleId, RelationId, RuleNumber, RunWizard, Options, EffectiveRights, CopyParams)

                Case PropertyActions.PropAction_Refresh
                    ' Leaving here keeps ExitCode at 0, so a refresh with no page open counts as
                    ' success.
                    If PropClass Is Nothing Then Exit Try
                    PropClass.Refresh()

                Case PropertyActions.PropAction_Close, PropertyActions.PropAction_ForceClose
                    If PropClass Is Nothing Then Exit Try

                    ' ForceClose skips ConfirmClose and throws away every pending change in
                    ' cSyncDBAccess.Tables, so no prompt appears even when FormChanged is set.
                    If Action = PropertyActions.PropAction_ForceClose Then
                        cSyncDBAccess.Tables.RejectChanges()
                    Else
                        If ConfirmClose() = False Then
                            ' cSPI_MsgDisp_DialogCancel is returned whenever ConfirmClose does not allow the close:
                            ' Cancel, a failed save or an exception. PropClass and the work area
                            ' are left untouched.
                            ExitCode = MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
                            Exit Try
                        End If
                    End If

                    ' The handler gets the original Action (Close or ForceClose), Options and this
                    ' instance. A non-zero result stops here with PropClass and the work area
                    ' unchanged, so the page stays open.
                    ExitCode = PropClass.PerformAction(Action, Options, Me, RunWizard, 0, CopyParams)
                    If ExitCode <> 0 Then Exit Try

                    ' Only the desktop work area is torn down. ResetControls must run while
                    ' PropClass is still set, because it reads PropClass.AsWizard to pick the host
                    ' panel and tooltip. Docking to Fill undoes the undock and fixed size that
                    ' ResetControls applied, and ResumeLayout balances the SuspendLayout it placed
                    ' on the container.
                    If PropClass.AsWizard = False Then
                        ' Clear out class
                        fDesktop.PropClass = Nothing

                        ' Depopulate work area
                        ResetControls()
                        fDesktop.panelPropContainer.Dock = DockStyle.Fill
                        fDesktop.TabStrip.SelectedTab = Nothing
                        fDesktop.TabStrip.ActiveTab = Nothing
                        fDesktop.TabStrip.Tabs.Clear()
                        fDesktop.panelPropContainer.ResumeLayout()
                        fDesktop.TabStrip.EndUpdate()
                    End If

                    ' Clear out class
                    PropClass = Nothing

                ' CloseAll always sends PropAction_Close to the handler. Unlike Close, it neither
                ' asks ConfirmClose nor rejects table changes, so unsaved edits are neither saved
                ' nor discarded here.
                Case PropertyActions.PropAction_CloseAll
                    If PropClass Is Nothing Then Exit Try

                    ExitCode = PropClass.PerformAction(PropertyActions.PropAction_Close, Options, Me, RunWizard, 0, CopyParams)
                    ' A non-zero result keeps the page and PropClass in place, as in the Close
                    ' case.
                    If ExitCode <> 0 Then Exit Try

                    ' Same teardown as in the Close case; in wizard mode only the PropClass
                    ' reference below is dropped.
                    If PropClass.AsWizard = False Then
                        fDesktop.PropClass = Nothing

                        ' Depopulate work area
                        ResetControls()
                        fDesktop.panelPropContainer.Dock = DockStyle.Fill
                        fDesktop.TabStrip.SelectedTab = Nothing
                        fDesktop.TabStrip.ActiveTab = Nothing
                        fDesktop.TabStrip.Tabs.Clear()
                        fDesktop.panelPropContainer.ResumeLayout()
                        fDesktop.TabStrip.EndUpdate()
                    End If

                    ' Clear out class
                    PropClass = Nothing

                ' The page stays open whether or not the save succeeds; only a non-zero handler
                ' result reaches the caller.
                Case PropertyActions.PropAction_SaveChanges
                    If PropClass Is Nothing Then Exit Try

                    Dim ret As Integer = PropClass.PerformAction(Action, Options, Me, RunWizard, 0, CopyParams)
                    If ret <> 0 Then
                        ExitCode = ret
                        Exit Try
                    End If

                Case PropertyActions.PropAction_Delete
                    ' Delete does not need an open page, because ActionDelete builds a temporary
                    ' handler when PropClass is Nothing.
                    ExitCode = ActionDelete(PropertyType, FolderId, ScheduleId, RelationId, RuleNumber, RunWizard, Options)
            End Select

        Catch ex As Exception
            ' The exception is reported and swallowed, so callers learn only the exit code.
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(RoutineHandle)

        End Try

        PerformAction = ExitCode
    End Function

    ''' <summary>
    ''' Replaces PropClass with a new handler chosen by PropertyType. The Preferences, Advanced,
    ''' server info, agent update and Locations pages share SyncFolder, while Agents and Transfers
    ''' both use SyncRelation. The wizard flag, ids and rights are copied onto the handler before
    ''' its PerformAction runs. Several parameters are ByRef, but none of them is assigned here.
    ''' </summary>
    Private Function ActionDisplay(ByRef Action As PropertyActions, ByRef PropertyType As PropertyPageTypes, ByVal FolderId As Integer, ByVal ScheduleId As Integer, ByRef RelationId As Integer, ByRef RuleNumber As Integer, ByRef RunWizard As Boolean, ByRef Options As Integer, ByRef EffectiveRights As AgentMsg_SecurityGrantedFlags, Optional ByRef CopyParams As String = "") As Integer
        Dim ExitCode As Integer

        Select Case PropertyType
            Case PropertyPageTypes.PropPage_Preferences, PropertyPageTypes.PropPage_Advanced, PropertyPageTypes.PropPage_Advanced_ServerInfo, PropertyPageTypes.PropPage_Advanced_AgentUpdt, PropertyPageTypes.PropPage_Locations
                PropClass = New SyncFolder
            Case PropertyPageTypes.PropPage_Schedule
                PropClass = New SyncSchedule
            Case PropertyPageTypes.PropPage_Agents
                PropClass = New SyncRelation
            Case PropertyPageTypes.PropPage_Rules
                PropClass = New SyncRule
            Case PropertyPageTypes.PropPage_Monitor
                PropClass = New SyncMonitor
            Case PropertyPageTypes.PropPage_Transfers
                PropClass = New SyncRelation
        End Select

        PropClass.AsWizard = RunWizard
        PropClass.PropType = PropertyType
        PropClass.FolderId = FolderId
        PropClass.ScheduleId = ScheduleId
        PropClass.RelationId = RelationId
        PropClass.RuleNum = RuleNumber
        PropClass.EffectiveRights = EffectiveRights

        ' The object name box is enabled and shown only for a plain Display on the desktop;
        ' CopyProp and wizard runs leave it as it was.
        If Not PropClass.AsWizard Then
            If Action = PropertyActions.PropAction_Display Then
                fDesktop.txtObjectName.Enabled = True
                fDesktop.txtObjectName.Visible = True
            End If
        End If

        ' EffectiveRights reaches the handler both as a property and as an argument here, whereas
        ' the close, save and delete paths pass 0. The handler's code becomes PerformAction's
        ' result.
        ExitCode = PropClass.PerformAction(Action, Options, Me, RunWizard, EffectiveRights, CopyParams)

        ActionDisplay = ExitCode
    End Function

    ''' <summary>
    ''' Uses the open page's handler if there is one, and in that case ignores PropertyType and the
    ''' ids. Otherwise it builds a handler just for the delete. Example: with no page open and
    ''' PropertyType = PropPage_Rules, a SyncRule gets the folder, schedule, relation and rule ids,
    ''' runs the delete, and is disposed whether or not the delete succeeded, and PropClass ends as
    ''' Nothing again.
    ''' </summary>
    Private Function ActionDelete(ByRef PropertyType As PropertyPageTypes, ByVal FolderId As Integer, ByVal ScheduleId As Integer, ByRef RelationId As Integer, ByRef RuleNumber As Integer, ByRef RunWizard As Boolean, ByRef Options As Integer) As Integer
        Dim ExitCode As Integer
        ' Records that PropClass did not exist before this call, so only a handler built here is
        ' cleared afterwards and an open page keeps its own.
        Dim CreatedHere As Boolean

        If PropClass Is Nothing Then
            CreatedHere = True
            Select Case PropertyType
                Case PropertyPageTypes.PropPage_Schedule
                    PropClass = New SyncSchedule
                Case PropertyPageTypes.PropPage_Agents
                    PropClass = New SyncRelation
                Case PropertyPageTypes.PropPage_Rules
                    PropClass = New SyncRule
                ' Returns with PropClass still Nothing and reports success without calling any
                ' handler.
                Case PropertyPageTypes.PropPage_Advanced, PropertyPageTypes.PropPage_Advanced_AgentUpdt, PropertyPageTypes.PropPage_Advanced_ServerInfo, PropertyPageTypes.PropPage_Locations
                    ' Directly handled. These can only be deleted when the parent folder is deleted.
                    Return 0
                Case PropertyPageTypes.PropPage_Monitor
                    PropClass = New SyncMonitor
                Case PropertyPageTypes.PropPage_Transfers
                    PropClass = New SyncRelation
            End Select

            PropClass.AsWizard = RunWizard
            PropClass.PropType = PropertyType
            PropClass.FolderId = FolderId
            PropClass.ScheduleId = ScheduleId
            PropClass.RelationId = RelationId
            PropClass.RuleNum = RuleNumber
        End If

        With PropClass
            ' The delete always passes rights 0 and an empty copy string, whatever was given to
            ' PerformAction.
            ExitCode = PropClass.PerformAction(PropertyActions.PropAction_Delete, Options, Me, RunWizard, 0, "")
            ' The handler is disposed only after a successful delete; on failure it stays usable.
            ' A handler built here for the delete is dropped afterwards; an open page's handler
            ' stays in PropClass.
            If ExitCode = 0 Then .Dispose(False)
        End With

        ' Both outcomes for a handler built here: on success it was disposed above and this
        ' Dispose is skipped; on failure the one above was skipped and it is disposed here. Either
        ' way it is disposed exactly once before the reference is dropped.
        If CreatedHere Then
            If ExitCode <> 0 Then PropClass.Dispose(False)
            PropClass = Nothing
        End If

        ActionDelete = ExitCode
    End Function

    ' Display the properties here
    Public Sub DisplayProperties(ByVal PropGroup As String, ByVal PropClass As _StdPropClass)
		' Inside this routine the PropClass parameter hides the PropClass field, so each PropClass
		' below is the argument, not Me.PropClass. SkipEvents on the handler works as a re-entry
		' guard: a nested call while a page is being built returns at once, and because that Exit
		' Sub is inside Try, Finally still pops the routine label.
		Dim RoutineHandle As Integer

		Try
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".DisplayProperties", -2)

            If PropClass.SkipEvents Then Exit Sub
            ' While this is True, the wizard branch of Property_Validating skips validation, so
            ' controls losing focus during the build are not validated.
            PropClass.SkipEvents = True

            ' Initialize variables
            FocusForAltDefault = Nothing
            NormalDefaultButton = Nothing
            FocusControl = Nothing

            ' Disable and turn off the forms if we are running as a wizard
            If PropClass.AsWizard Then
                ' The desktop form is disabled while a wizard page is shown; nothing in this
                ' routine enables it again.
                If fDesktop.Enabled = True Then
                    fDesktop.Enabled = False
                End If
            End If

            ' Closes any security form left over from the previous page before the new one is
            ' built.
            SecurityClose()

            ' Initialize the property group before displaying for the first time
            PropClass.InitPropertyGroup(PropGroup)

            ' Remember this sheet for next time (so we know when we change sheets)
            LastPropGroup = PropGroup

            ' Display the properties
            PropClass.DisplayProperties(PropGroup)

            ' The host panel follows AsWizard: frmWizard.panelPropContainer for a wizard,
            ' fDesktop.panelPropContainer otherwise.
            If PropClass.AsWizard Then
                ' ResumeLayout(False) ends the suspension that ResetControls began without a
                ' layout pass of its own. The explicit PerformLayout then lays the page out once,
                ' with all its controls in place. The panel is made visible only afterwards,
                ' because ResetControls hid it.
                With frmWizard.panelPropContainer
                    ' Dock the container control
                    .Dock = DockStyle.Fill

                    ' Resume layout after docking
                    .ResumeLayout(False)

                    .PerformLayout()
                    .Visible = True
                End With
            Else
                With fDesktop.panelPropContainer
                    ' Dock the container control
                    .Dock = DockStyle.Fill

                    ' Resume Layout
                    .ResumeLayout(False)
                    .PerformLayout()
                    .Visible = True
                End With
            End If

            ' Events are re-enabled before DoEvents, so messages queued during the build are
            ' handled with validation active.
            PropClass.SkipEvents = False

            ' Make sure any last minute changes have taken effect
            Application.DoEvents()

            ' Set the focus to the first control needing attention
            If Not FocusControl Is Nothing Then
                ' FocusControl holds whatever control the handler chose while displaying. It is
                ' focused once and then cleared, so a later display does not reuse it.
                FocusControl.Focus()
                FocusControl = Nothing
            End If

            ' If this is the first display of the form, then the form change flag must be reset
            If LastPropGroup = "None" Then
                ' LastPropGroup was just set to PropGroup, so this runs only when the group being
                ' displayed is literally "None".
                PropClass.FormClosed()
            End If

		Catch ex As Exception
			AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

		Finally
			cSPI.SPI_RoutinePop(RoutineHandle)

		End Try
    End Sub

    ' Create the controls needed by the property page
    Public Sub CreateControls(Optional ByVal LabelsNeeded As Integer = 0, Optional ByVal TextBoxesNeeded As Integer = 0, Optional ByVal CombosNeeded As Integer = 0, Optional ByVal FramesNeeded As Integer = 0, Optional ByVal RadiosNeeded As Integer = 0, Optional ByVal ChecksNeeded As Integer = 0, Optional ByVal CommandsNeeded As Integer = 0, Optional ByVal PicBoxesNeeded As Integer = 0, Optional ByVal ListViewsNeeded As Integer = 0, Optional ByVal TreeViewsNeeded As Integer = 0, Optional ByVal CheckedListsNeeded As Integer = 0, Optional ByVal TimePickersNeeded As Integer = 0, Optional ByVal NumUpDownNeeded As Integer = 0, Optional ByVal ListsNeeded As Integer = 0, Optional ByVal PanelsNeeded As Integer = 0, Optional ByVal OptionSetsNeeded As Integer = 0, Optional ByVal LayoutPanelsNeeded As Integer = 0)
        ' Grows each pool to at least the requested count and never shrinks it; a count of 0 or
        ' less leaves that pool alone. Example: lblProperty holds 3 labels and LabelsNeeded is 5,
        ' so StartIndex2 = 3, ReDim Preserve keeps labels 0 to 2, and new Labels fill slots 3 and
        ' 4. A later call with LabelsNeeded = 2 changes nothing. Handlers are attached only to
        ' controls created here, so each control keeps one subscription per event however often
        ' this runs.
        Dim RoutineHandle As Integer
        ' Reused for every pool: 0 when the array was Nothing, otherwise the old length, so only
        ' the new slots receive a control.
        Dim StartIndex2 As Integer
        Dim Index2 As Integer

        Try
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".CreateControls", -2)

            ' If we need more labels than the current amount, then this is the fist display of the form. Load the new controls.

            ' Add labels if needed
            If LabelsNeeded > 0 Then
                If (lblProperty Is Nothing) OrElse (LabelsNeeded > lblProperty.Length) Then
                    If lblProperty Is Nothing Then
                        ReDim lblProperty(LabelsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = lblProperty.Length
                        ReDim Preserve lblProperty(LabelsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To LabelsNeeded - 1
                        lblProperty(Index2) = New Label()
                    Next Index2
                End If
            End If

            ' Add Texts if needed
            If TextBoxesNeeded > 0 Then
                If (txtProperty Is Nothing) OrElse (TextBoxesNeeded > txtProperty.Length) Then
                    If txtProperty Is Nothing Then
                        ReDim txtProperty(TextBoxesNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = txtProperty.Length
                        ReDim Preserve txtProperty(TextBoxesNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To TextBoxesNeeded - 1
                        txtProperty(Index2) = New UltraTextEditor
                        ' Text editors report key presses, changes and validation to PropClass,
                        ' and select their text on entry.
                        AddHandler txtProperty(Index2).KeyPress, AddressOf txtProperty_KeyPress
                        AddHandler txtProperty(Index2).Validating, AddressOf Property_Validating
                        AddHandler txtProperty(Index2).TextChanged, AddressOf txtProperty_TextChanged
                        AddHandler txtProperty(Index2).Enter, AddressOf txtProperty_Enter
                    Next Index2
                End If
            End If

            ' Add Combos if needed
            If CombosNeeded > 0 Then
                If (comboProperty Is Nothing) OrElse (CombosNeeded > comboProperty.Length) Then
                    If comboProperty Is Nothing Then
                        ReDim comboProperty(CombosNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = comboProperty.Length
                        ReDim Preserve comboProperty(CombosNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To CombosNeeded - 1
                        comboProperty(Index2) = New UltraComboEditor
                        ' The combo's SelectionChanged goes to a handler that reports both a click
                        ' and a MonitorFormChange call.
                        AddHandler comboProperty(Index2).SelectionChanged, AddressOf comboProperty_SelectedIndexChanged
                        AddHandler comboProperty(Index2).Validating, AddressOf Property_Validating
                    Next Index2
                End If
            End If

            ' Add frames if needed
            If FramesNeeded > 0 Then
                If (frameProperty Is Nothing) OrElse (FramesNeeded > frameProperty.Length) Then
                    If frameProperty Is Nothing Then
                        ReDim frameProperty(FramesNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = frameProperty.Length
                        ReDim Preserve frameProperty(FramesNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To FramesNeeded - 1
                        ' Frames, panels, picture boxes and layout panels get no event handlers;
                        ' nothing they raise reaches PropClass.
                        frameProperty(Index2) = New GroupBox
                    Next
                End If
            End If

            ' Add panels if needed
            If PanelsNeeded > 0 Then
                If (panelProperty Is Nothing) OrElse (PanelsNeeded > panelProperty.Length) Then
                    If panelProperty Is Nothing Then
                        ReDim panelProperty(PanelsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = panelProperty.Length
                        ReDim Preserve panelProperty(PanelsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To PanelsNeeded - 1
                        panelProperty(Index2) = New Panel
                    Next Index2
                End If
            End If

            ' Add Radios if needed
            If RadiosNeeded > 0 Then
                If (radioProperty Is Nothing) OrElse (RadiosNeeded > radioProperty.Length) Then
                    If radioProperty Is Nothing Then
                        ReDim radioProperty(RadiosNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = radioProperty.Length
                        ReDim Preserve radioProperty(RadiosNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To RadiosNeeded - 1
                        radioProperty(Index2) = New RadioButton
                        ' Only a radio that becomes checked is reported; see
                        ' radioProperty_CheckedChanged.
                        AddHandler radioProperty(Index2).CheckedChanged, AddressOf radioProperty_CheckedChanged
                        AddHandler radioProperty(Index2).Validating, AddressOf Property_Validating
                    Next Index2
                End If
            End If

            ' Add option sets if needed
            If OptionSetsNeeded > 0 Then
                If (optsProperty Is Nothing) OrElse (OptionSetsNeeded > optsProperty.Length) Then
                    If optsProperty Is Nothing Then
                        ReDim optsProperty(OptionSetsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = optsProperty.Length
                        ReDim Preserve optsProperty(OptionSetsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To OptionSetsNeeded - 1
                        optsProperty(Index2) = New UltraOptionSet
                        AddHandler optsProperty(Index2).ValueChanged, AddressOf optsProperty_ValueChanged
                        AddHandler optsProperty(Index2).Validating, AddressOf Property_Validating
                    Next Index2
                End If
            End If

            ' Add Checks if needed
            If ChecksNeeded > 0 Then
                If (chkProperty Is Nothing) OrElse (ChecksNeeded > chkProperty.Length) Then
                    If chkProperty Is Nothing Then
                        ReDim chkProperty(ChecksNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = chkProperty.Length
                        ReDim Preserve chkProperty(ChecksNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To ChecksNeeded - 1
                        chkProperty(Index2) = New UltraCheckEditor
                        ' Check editors report CheckedChanged as a click, not as a change.
                        AddHandler chkProperty(Index2).CheckedChanged, AddressOf chkProperty_CheckStateChanged
                        AddHandler chkProperty(Index2).Validating, AddressOf Property_Validating
                    Next Index2
                End If
            End If

            ' Add commands if needed
            If CommandsNeeded > 0 Then
                If (cmdProperty Is Nothing) OrElse (CommandsNeeded > cmdProperty.Length) Then
                    If cmdProperty Is Nothing Then
                        ReDim cmdProperty(CommandsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = cmdProperty.Length
                        ReDim Preserve cmdProperty(CommandsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To CommandsNeeded - 1
                        cmdProperty(Index2) = New UltraButton()
                        ' Buttons have no Validating handler, so ValidProperties is never asked
                        ' about a button itself.
                        AddHandler cmdProperty(Index2).Click, AddressOf cmdProperty_Click
                    Next Index2
                End If
            End If

            ' Add pics if needed
            If PicBoxesNeeded > 0 Then
                If (picProperty Is Nothing) OrElse (PicBoxesNeeded > picProperty.Length) Then
                    If picProperty Is Nothing Then
                        ReDim picProperty(PicBoxesNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = picProperty.Length
                        ReDim Preserve picProperty(PicBoxesNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To PicBoxesNeeded - 1
                        picProperty(Index2) = New PictureBox
                    Next Index2
                End If
            End If

            ' Add listviews if needed
            If ListViewsNeeded > 0 Then
                If (listviewProperty Is Nothing) OrElse (ListViewsNeeded > listviewProperty.Length) Then
                    If listviewProperty Is Nothing Then
                        ReDim listviewProperty(ListViewsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = listviewProperty.Length
                        ReDim Preserve listviewProperty(ListViewsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To ListViewsNeeded - 1
                        listviewProperty(Index2) = New ListView
                        ' Both Click and SelectedIndexChanged are routed to
                        ' listviewProperty_Click, so a click that changes the selection can reach
                        ' ControlClick more than once. Enter and Leave swap the form's default
                        ' button.
                        AddHandler listviewProperty(Index2).DoubleClick, AddressOf listviewProperty_DblClick
                        AddHandler listviewProperty(Index2).ColumnClick, AddressOf listviewProperty_ColumnClick
                        AddHandler listviewProperty(Index2).ItemChecked, AddressOf listviewProperty_ItemChecked
                        AddHandler listviewProperty(Index2).Click, AddressOf listviewProperty_Click
                        AddHandler listviewProperty(Index2).Enter, AddressOf listviewProperty_Enter
                        AddHandler listviewProperty(Index2).Leave, AddressOf listviewProperty_Leave
                        AddHandler listviewProperty(Index2).Validating, AddressOf Property_Validating
                        AddHandler listviewProperty(Index2).SelectedIndexChanged, AddressOf listviewProperty_Click
                    Next Index2
                End If
            End If

            ' Add treeviews if needed
            If TreeViewsNeeded > 0 Then
                If (treeProperty Is Nothing) OrElse (TreeViewsNeeded > treeProperty.Length) Then
                    If treeProperty Is Nothing Then
                        ReDim treeProperty(TreeViewsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = treeProperty.Length
                        ReDim Preserve treeProperty(TreeViewsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To TreeViewsNeeded - 1
                        treeProperty(Index2) = New UltraTree
                        ' Tree views have no Validating handler; expanding, selecting and checking
                        ' all go straight to PropClass.
                        AddHandler treeProperty(Index2).BeforeExpand, AddressOf treeProperty_BeforeExpand
                        AddHandler treeProperty(Index2).AfterExpand, AddressOf treeProperty_AfterExpand
                        AddHandler treeProperty(Index2).AfterSelect, AddressOf treeProperty_AfterSelect
                        AddHandler treeProperty(Index2).AfterCheck, AddressOf treeProperty_AfterCheck
                    Next Index2
                End If
            End If

            ' Add tablelayout panels if needed
            If LayoutPanelsNeeded > 0 Then
                If (LayoutProperty Is Nothing) OrElse (LayoutPanelsNeeded > LayoutProperty.Length) Then
                    If LayoutProperty Is Nothing Then
                        ReDim LayoutProperty(LayoutPanelsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = LayoutProperty.Length
                        ReDim Preserve LayoutProperty(LayoutPanelsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To LayoutPanelsNeeded - 1
                        LayoutProperty(Index2) = New TableLayoutPanel
                    Next Index2
                End If
            End If

            ' Add checkedlistboxes if needed
            If CheckedListsNeeded > 0 Then
                If (chklistProperty Is Nothing) OrElse (CheckedListsNeeded > chklistProperty.Length) Then
                    If chklistProperty Is Nothing Then
                        ReDim chklistProperty(CheckedListsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = chklistProperty.Length
                        ReDim Preserve chklistProperty(CheckedListsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To CheckedListsNeeded - 1
                        chklistProperty(Index2) = New CheckedListBox
                        ' Checked lists share listProperty_SelectedIndexChanged with plain lists,
                        ' which is why that handler casts its sender only to Control.
                        AddHandler chklistProperty(Index2).ItemCheck, AddressOf chklistProperty_ItemCheck
                        AddHandler chklistProperty(Index2).SelectedIndexChanged, AddressOf listProperty_SelectedIndexChanged
                        AddHandler chklistProperty(Index2).Validating, AddressOf Property_Validating
                    Next Index2
                End If
            End If

            ' Add timepickers if needed
            If TimePickersNeeded > 0 Then
                If (timepickProperty Is Nothing) OrElse (TimePickersNeeded > timepickProperty.Length) Then
                    If timepickProperty Is Nothing Then
                        ReDim timepickProperty(TimePickersNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = timepickProperty.Length
                        ReDim Preserve timepickProperty(TimePickersNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To TimePickersNeeded - 1
                        ' Time pickers, and numeric editors below, report only value changes and
                        ' have no Validating handler.
                        timepickProperty(Index2) = New UltraDateTimeEditor
                        AddHandler timepickProperty(Index2).ValueChanged, AddressOf timepickProperty_ValueChanged
                    Next Index2
                End If
            End If

            ' Add numupdowns if needed
            If NumUpDownNeeded > 0 Then
                If (numUpDnProperty Is Nothing) OrElse (NumUpDownNeeded > numUpDnProperty.Length) Then
                    If numUpDnProperty Is Nothing Then
                        ReDim numUpDnProperty(NumUpDownNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = numUpDnProperty.Length
                        ReDim Preserve numUpDnProperty(NumUpDownNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To NumUpDownNeeded - 1
                        numUpDnProperty(Index2) = New UltraNumericEditor
                        AddHandler numUpDnProperty(Index2).ValueChanged, AddressOf numUpDnProperty_TextChanged
                    Next Index2
                End If
            End If

            ' Add lists if needed
            If ListsNeeded > 0 Then
                If (listProperty Is Nothing) OrElse (ListsNeeded > listProperty.Length) Then
                    If listProperty Is Nothing Then
                        ReDim listProperty(ListsNeeded - 1)
                        StartIndex2 = 0
                    Else
                        StartIndex2 = listProperty.Length
                        ReDim Preserve listProperty(ListsNeeded - 1)
                    End If

                    For Index2 = StartIndex2 To ListsNeeded - 1
                        listProperty(Index2) = New ListBox
                        AddHandler listProperty(Index2).DoubleClick, AddressOf listProperty_DoubleClick
                        AddHandler listProperty(Index2).SelectedIndexChanged, AddressOf listProperty_SelectedIndexChanged
                        AddHandler listProperty(Index2).Validating, AddressOf Property_Validating
                    Next Index2
                End If
            End If

        Catch ex As Exception
            ' An exception stops the remaining pools from being grown; pools already handled keep
            ' their new size.
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

        End Try

        cSPI.SPI_RoutinePop(RoutineHandle)
    End Sub

    ''' <summary>
    ''' Like every pooled-control handler, this passes the control's window Handle rather than the
    ''' control or its pool index. Reading Handle makes WinForms create the window if it does not
    ''' exist yet.
    ''' </summary>
    Private Sub timepickProperty_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlChange(CType(sender, Control).Handle)
    End Sub

    ''' <summary>
    ''' A numeric editor's ValueChanged is reported as a change, the same as a time picker's.
    ''' </summary>
    Private Sub numUpDnProperty_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlChange(CType(sender, Control).Handle)
    End Sub

    Private Sub radioProperty_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub

        ' Checking one radio in a group unchecks another, which raises CheckedChanged on both.
        ' Testing Checked reports only the newly checked one, so each switch gives one
        ' ControlClick.
        If CType(sender, RadioButton).Checked Then
            PropClass.ControlClick(CType(sender, RadioButton).Handle)
        End If
    End Sub

    Private Sub optsProperty_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' 25716 - SelectedIndex doesn't seem to return the appropriate value. CheckedIndex does so use it.
        If CType(sender, UltraOptionSet).CheckedIndex <> -1 Then
            ' A CheckedIndex of -1 means no item is checked, as after ResetControls clears the
            ' set, and is not reported.
            PropClass.ControlClick(CType(sender, UltraOptionSet).Handle)
        End If
    End Sub

    Private Sub txtProperty_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlChange(CType(sender, UltraTextEditor).Handle)
    End Sub

    Private Sub txtProperty_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If m_IgnoreEvents Then Exit Sub

        With CType(sender, UltraTextEditor)
            ' PropClass sees the key before the editor processes it.
            PropClass.ControlKeyPress(.Handle, e.KeyChar)

            ' Backup keypress event for consecutive textboxes without focus
            If e.KeyChar = Chr(0) Then
                ' A KeyChar of Chr(0) at this point is marked handled, so the editor does not
                ' process it.
                e.Handled = True
            End If
        End With
    End Sub

    Private Sub chkProperty_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' Reported as a click, the same as radios and buttons, not as a change.
        PropClass.ControlClick(CType(sender, UltraCheckEditor).Handle)
    End Sub

    Private Sub cmdProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlClick(CType(sender, UltraButton).Handle)
    End Sub

    Private Sub comboProperty_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlClick(CType(sender, UltraComboEditor).Handle)
        ' After the click, MonitorFormChange runs with this combo's handle and False; ConfirmClose
        ' makes the same call with IntPtr.Zero and True.
        PropClass.MonitorFormChange(CType(sender, UltraComboEditor).Handle, False)
    End Sub

    Private Sub listviewProperty_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' The ColumnHeader object itself is passed, looked up from the clicked column index.
        PropClass.ColumnClick(CType(eventSender, ListView).Handle, CType(eventSender, ListView).Columns(eventArgs.Column))
    End Sub

    Private Sub listviewProperty_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlDoubleClick(CType(eventSender, ListView).Handle)
    End Sub

    Private Sub listviewProperty_ItemChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckedEventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' The whole ItemCheckedEventArgs goes to the handler, so it sees which item changed.
        PropClass.ControlItemChecked(CType(eventSender, ListView).Handle, eventArgs)
    End Sub

    Private Sub listviewProperty_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlClick(CType(eventSender, ListView).Handle)
    End Sub

    Private Sub txtProperty_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' Selecting everything on entry lets typing replace the whole value; nothing is reported
        ' to PropClass.
        CType(eventSender, UltraTextEditor).SelectAll()
    End Sub

    Private Sub treeProperty_BeforeExpand(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' Only the node goes to the handler; the cancelable event args are not passed on.
        PropClass.TreeViewExpand(CType(sender, UltraTree).Handle, e.TreeNode)
    End Sub

    Private Sub treeProperty_AfterExpand(ByVal sender As Object, ByVal e As NodeEventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.TreeViewAfterExpand(CType(sender, UltraTree).Handle, e.TreeNode)
    End Sub

    Private Sub treeProperty_AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' Nothing is passed when the selection was cleared; with several nodes selected, only the
        ' first of NewSelections is reported.
        Dim SelectedNode As UltraTreeNode
        If e.NewSelections Is Nothing OrElse e.NewSelections.Count < 1 Then
            SelectedNode = Nothing
        Else
            SelectedNode = e.NewSelections(0)
        End If
        PropClass.TreeViewNodeClick(CType(sender, UltraTree).Handle, SelectedNode)
    End Sub

    Private Sub treeProperty_AfterCheck(ByVal sender As Object, ByVal e As NodeEventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' Checking a node is reported through the same TreeViewNodeClick call as selecting one.
        PropClass.TreeViewNodeClick(CType(sender, UltraTree).Handle, e.TreeNode)
    End Sub

    Private Sub listProperty_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        ' Shared by list boxes and checked list boxes, so the sender is cast only to Control.
        PropClass.ControlClick(CType(eventSender, Control).Handle)
    End Sub

    Private Sub listProperty_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub
        PropClass.ControlDoubleClick(CType(eventSender, Control).Handle)
    End Sub

    Private Sub chklistProperty_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs)
        If m_IgnoreEvents Then Exit Sub

        ' A Static local in an instance method is kept per SyncProperties instance, so one flag
        ' covers every checked list in the pool.
        Static bAlreadyInChklistProperty_ItemCheck As Boolean

        ' Any ItemCheck raised while this one is still running returns here without reporting, so
        ' one user check reaches ControlClick once.
        If bAlreadyInChklistProperty_ItemCheck = True Then Exit Sub

        bAlreadyInChklistProperty_ItemCheck = True

        ' Without this line, the checked setting doesn't happen until OK is click.
        ' But in some applications (e.g. the monitor form), this will generate a SelectedIndexChanged event.
        ' The SelectedIndexChanged returns the numeric index that was changed, not the clicked index. So instead
        ' of telling the users that an item was double clicked, we tell them the incorrect item was selected.
        ' This seems like a vb.net event handling bug, but essentially prevent the double message by disabling events for consecutive repainting on big lists here so that
        ' the user only gets a single SelectedIndexChanged message in the above instance.
        'Theory on what is happening with setitemcheckstate:
        'SelectedIndexChanged event occurs because vb.net must be setting selected index to the checked item?
        'It doesn't set the ItemCheck event recursively since setitemchecksate is followed by perform the onclick event only.
        CType(eventSender, CheckedListBox).SetItemCheckState(eventArgs.Index, eventArgs.NewValue)

        PropClass.ControlClick(CType(eventSender, Control).Handle)

        ' Cleared only after ControlClick returns, so an ItemCheck raised from inside the handler
        ' is ignored too.
        bAlreadyInChklistProperty_ItemCheck = False
    End Sub

    ' Reset the controls in the arrays back to their default settings
    Public Sub ResetControls()
        ' Puts every pooled control back into a blank, hidden state on the host panel, ready for
        ' the next page. The host and tooltip come from frmWizard when PropClass.AsWizard is set
        ' and from fDesktop otherwise, so PropClass must still be set. m_IgnoreEvents stays True
        ' throughout, so clearing text, checks, items and selections reaches no handler, and
        ' Finally clears it even after an exception.
        Dim ctrlPropHost As Control
        Dim LoopVar As Integer
        Dim RoutineHandle As Integer

        Try
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".ResetControls", -2)
            m_IgnoreEvents = True

            Dim FormToolTip As ToolTip
            If PropClass.AsWizard Then
                FormToolTip = frmWizard.ToolTip
                ctrlPropHost = frmWizard.panelPropContainer
            Else
                FormToolTip = fDesktop.ToolTip
                ctrlPropHost = fDesktop.panelPropContainer
            End If

            ' Make the host invisible while resetting
            ctrlPropHost.Visible = False

            ' While empty, the host is undocked and given a fixed size; DisplayProperties and the
            ' close paths in PerformAction dock it to Fill again.
            ctrlPropHost.Dock = DockStyle.None
            ctrlPropHost.Size = New Size(384, 373)

            ' Put a suspend layout() on the parent panel
            ctrlPropHost.SuspendLayout()

            ' Clear out the form - remove controls
            ctrlPropHost.Controls.Clear()

            ' Set variables to default (0 base index)
            ' Remove all Label1s in the array
            If Not lblProperty Is Nothing Then
                ' Controls.Clear took every child off the host without disposing it, so each
                ' pooled control is put back by setting its Parent, and the pools keep the same
                ' objects from page to page.
                For LoopVar = 0 To UBound(lblProperty)
                    With lblProperty(LoopVar)
                        ' Name is cleared on every control so ActivateToolTips skips it until a
                        ' page names it again. Tag and tooltip are cleared so nothing from the
                        ' last page carries over.
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .BackColor = System.Drawing.Color.Transparent
                        .Text = ""
                        .TextAlign = System.Drawing.ContentAlignment.TopLeft
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(lblProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all Text1s in the array
            If Not txtProperty Is Nothing Then
                For LoopVar = 0 To UBound(txtProperty)
                    With txtProperty(LoopVar)
                        .Name = ""
                        .ResetAppearances()
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .BackColor = System.Drawing.SystemColors.Window
                        ' A PasswordChar of Chr(0) shows typed characters unmasked.
                        .PasswordChar = Chr(0)
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .ReadOnly = False
                        .MaxLength = 0
                        .Multiline = False
                        .PasswordChar = Chr(0)
                        .TabStop = True
                        .Tag = Nothing
                        .Text = ""
                        FormToolTip.SetToolTip(txtProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all Combo1s in the array
            If Not comboProperty Is Nothing Then
                For LoopVar = 0 To UBound(comboProperty)
                    With comboProperty(LoopVar)
                        .Name = ""
                        .ResetAppearances()
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        ' The items are removed before SelectedIndex is set to -1, so the combo
                        ' ends empty with nothing selected.
                        .Items.Clear()
                        .BackColor = System.Drawing.SystemColors.Window
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .SelectedIndex = -1
                        .SortStyle = Infragistics.Win.ValueListSortStyle.None
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(comboProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all Lists in the array
            If Not listProperty Is Nothing Then
                For LoopVar = 0 To UBound(listProperty)
                    With listProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Items.Clear()
                        .BorderStyle = BorderStyle.Fixed3D
                        .Cursor = System.Windows.Forms.Cursors.Default
                        .ForeColor = System.Drawing.SystemColors.WindowText
                        .MultiColumn = False
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .SelectedIndex = -1
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(listProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all checked lists in the array
            If Not chklistProperty Is Nothing Then
                For LoopVar = 0 To UBound(chklistProperty)
                    With chklistProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Items.Clear()
                        .BorderStyle = BorderStyle.Fixed3D
                        .CheckOnClick = False
                        .Cursor = System.Windows.Forms.Cursors.Default
                        .ForeColor = System.Drawing.SystemColors.WindowText
                        .MultiColumn = False
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .SelectedIndex = -1
                        .ThreeDCheckBoxes = False
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(chklistProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all Frames in the array
            If Not frameProperty Is Nothing Then
                ' Clearing a container's children does not dispose them. Pooled controls that were
                ' inside are returned to the host by their own loop, whether that loop runs before
                ' or after this one.
                For LoopVar = 0 To UBound(frameProperty)
                    With frameProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Controls.Clear()
                        .Text = ""
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(frameProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all panels in the array
            If Not panelProperty Is Nothing Then
                For LoopVar = 0 To UBound(panelProperty)
                    With panelProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Controls.Clear()
                        .Text = ""
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(panelProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all Radio1s in the array
            If Not radioProperty Is Nothing Then
                For LoopVar = 0 To UBound(radioProperty)
                    With radioProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(radioProperty(LoopVar), "")
                        .Checked = False
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all option1s in the array
            If Not optsProperty Is Nothing Then
                For LoopVar = 0 To UBound(optsProperty)
                    With optsProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        .CheckedIndex = -1
                        .Enabled = True
                        .ItemAppearance = Nothing
                        .Items.Clear()
                        .MaxColumnWidth = 0
                        .MinColumnWidth = 0
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(optsProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If


            ' Remove all chk1s in the array
            If Not chkProperty Is Nothing Then
                For LoopVar = 0 To UBound(chkProperty)
                    With chkProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Text = ""
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(chkProperty(LoopVar), "")
                        .CheckState = CheckState.Unchecked
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all commands
            If Not cmdProperty Is Nothing Then
                For LoopVar = 0 To UBound(cmdProperty)
                    With cmdProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        ' The image is removed so a button reused on another page shows nothing
                        ' left over.
                        .Appearance.Image = Nothing
                        .Enabled = True
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(cmdProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all timepickers in the array
            If Not timepickProperty Is Nothing Then
                For LoopVar = 0 To UBound(timepickProperty)
                    With timepickProperty(LoopVar)
                        .Name = ""
                        .ResetAppearances()
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        ' Every time picker returns to a date mask with spin buttons and no
                        ' drop-down; a page that wants another format has to set it after this
                        ' reset.
                        .DropDownButtonDisplayStyle = ButtonDisplayStyle.Never
                        .Enabled = True
                        .MaskInput = "{date}"
                        .PromptChar = Chr(95)
                        .SpinButtonDisplayStyle = ButtonDisplayStyle.Always
                        .SpinWrap = False
                        .Visible = False
                        FormToolTip.SetToolTip(timepickProperty(LoopVar), "")
                    End With
                Next LoopVar
            End If

            ' Remove all numupdown1s in the array
            If Not numUpDnProperty Is Nothing Then
                For LoopVar = 0 To UBound(numUpDnProperty)
                    With numUpDnProperty(LoopVar)
                        .Name = ""
                        .ResetAppearances()
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .Visible = False
                        FormToolTip.SetToolTip(numUpDnProperty(LoopVar), "")
                    End With
                Next LoopVar
            End If

            ' Remove all pic1s in the Array
            If Not picProperty Is Nothing Then
                For LoopVar = 0 To UBound(picProperty)
                    With picProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        .Controls.Clear()
                        .Enabled = True
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(picProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all trees in the Array
            If Not treeProperty Is Nothing Then
                For LoopVar = 0 To UBound(treeProperty)
                    With treeProperty(LoopVar)
                        .Name = ""
                        ' ResetComponentSettings returns the tree's settings to their defaults
                        ' before its nodes are cleared.
                        .ResetComponentSettings()
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .Nodes.Clear()
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(treeProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all layout boxes in the array
            If Not LayoutProperty Is Nothing Then
                For LoopVar = 0 To UBound(LayoutProperty)
                    With LayoutProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Controls.Clear()
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(LayoutProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

            ' Remove all listviews in the array
            If Not listviewProperty Is Nothing Then
                For LoopVar = 0 To UBound(listviewProperty)
                    With listviewProperty(LoopVar)
                        .Name = ""
                        .Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
                        .Parent = ctrlPropHost
                        .Enabled = True
                        .CheckBoxes = False
                        .Items.Clear()
                        ' The sorter is removed so items added for the next page are not ordered
                        ' by a comparer from the previous one.
                        .ListViewItemSorter = Nothing
                        .MultiSelect = True
                        .TabStop = True
                        .Tag = Nothing
                        FormToolTip.SetToolTip(listviewProperty(LoopVar), "")
                        .Visible = False
                    End With
                Next LoopVar
            End If

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

        Finally
            ' Clearing the flag in Finally lets events resume even when a reset fails part way.
            m_IgnoreEvents = False
            cSPI.SPI_RoutinePop(RoutineHandle)

        End Try
    End Sub

    ' Set the tooltips of all named controls from the resources
    Public Sub ActivateToolTips(ByVal resources As System.ComponentModel.ComponentResourceManager)
        ' For each pooled control with a non-empty Name, the tooltip text is the resource string
        ' named Name & ".ToolTip"; a text box named "txtHost", for example, uses
        ' "txtHost.ToolTip". Controls left unnamed since ResetControls are skipped. A missing
        ' resource makes GetString return Nothing, which leaves that control without tooltip text.
        ' Run this after the page has named its controls; PropClass must be set to choose the
        ' form.
        Dim LoopVar As Integer
        Dim RoutineHandle As Integer
        Dim FormToolTip As ToolTip

        Try
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".ActivateToolTips", -2)

            If PropClass.AsWizard Then FormToolTip = frmWizard.ToolTip Else FormToolTip = fDesktop.ToolTip

            If Not lblProperty Is Nothing Then
                For LoopVar = 0 To UBound(lblProperty)
                    With lblProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(lblProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not txtProperty Is Nothing Then
                For LoopVar = 0 To UBound(txtProperty)
                    With txtProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(txtProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not comboProperty Is Nothing Then
                For LoopVar = 0 To UBound(comboProperty)
                    With comboProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(comboProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not listProperty Is Nothing Then
                For LoopVar = 0 To UBound(listProperty)
                    With listProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(listProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not chklistProperty Is Nothing Then
                For LoopVar = 0 To UBound(chklistProperty)
                    With chklistProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(chklistProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not frameProperty Is Nothing Then
                For LoopVar = 0 To UBound(frameProperty)
                    With frameProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(frameProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not panelProperty Is Nothing Then
                For LoopVar = 0 To UBound(panelProperty)
                    With panelProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(panelProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not radioProperty Is Nothing Then
                For LoopVar = 0 To UBound(radioProperty)
                    With radioProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(radioProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not optsProperty Is Nothing Then
                For LoopVar = 0 To UBound(optsProperty)
                    With optsProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(optsProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not chkProperty Is Nothing Then
                For LoopVar = 0 To UBound(chkProperty)
                    With chkProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(chkProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not cmdProperty Is Nothing Then
                For LoopVar = 0 To UBound(cmdProperty)
                    With cmdProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(cmdProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not timepickProperty Is Nothing Then
                For LoopVar = 0 To UBound(timepickProperty)
                    With timepickProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(timepickProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not numUpDnProperty Is Nothing Then
                For LoopVar = 0 To UBound(numUpDnProperty)
                    With numUpDnProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(numUpDnProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not picProperty Is Nothing Then
                For LoopVar = 0 To UBound(picProperty)
                    With picProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(picProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not treeProperty Is Nothing Then
                For LoopVar = 0 To UBound(treeProperty)
                    With treeProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(treeProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not LayoutProperty Is Nothing Then
                For LoopVar = 0 To UBound(LayoutProperty)
                    With LayoutProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(LayoutProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

            If Not listviewProperty Is Nothing Then
                For LoopVar = 0 To UBound(listviewProperty)
                    With listviewProperty(LoopVar)
                        If Len(.Name) > 0 Then
                            FormToolTip.SetToolTip(listviewProperty(LoopVar), resources.GetString(.Name & ".ToolTip"))
                        End If
                    End With
                Next LoopVar
            End If

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(RoutineHandle)

        End Try
    End Sub

    ' Indicates whether any change has been made to the properties form
    Public Property FormChanged() As Boolean
        Get
            ' The getter only reads the flag; the setter below also updates the desktop buttons.
            FormChanged = m_FormChanged
        End Get
        Set(ByVal Value As Boolean)
            m_FormChanged = Value

            ' On the desktop, Apply and Cancel are enabled exactly when the form is marked
            ' changed; in a wizard only the flag is stored. The setter reads PropClass.AsWizard,
            ' so PropClass must be set.
            If PropClass.AsWizard = False Then
                With fDesktop
                    .cmdApply.Enabled = m_FormChanged
                    .cmdCancel.Enabled = m_FormChanged
                End With
            End If
        End Set
    End Property

    Public Sub New(Optional ByVal IsWizard As Boolean = False)
        ' Appending the suffix before the push below means the constructor's own label already
        ' reads "SyncProperties-Wiz.New".
        If IsWizard Then ModuleName &= "-Wiz"

        Dim RoutineHandle As Integer

        RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".New", -2)
        cSPI.SPI_RoutinePop(RoutineHandle)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Calls the protected overload with False, as an explicit dispose rather than one coming
        ' from a finalizer.
        Dispose(False)
    End Sub

    Protected Overridable Sub Dispose(ByVal FromFinalize As Boolean)
        Dim RoutineHandle As Integer

        Try
            ' When FromFinalize is True, nothing is released.
            If FromFinalize Then Exit Sub

            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".Dispose", -2)
            If Not PropClass Is Nothing Then
                ' The handler is disposed and dropped first, then any security form is closed,
                ' then finalization is suppressed.
                PropClass.Dispose(False)
                PropClass = Nothing
            End If

            SecurityClose()
            GC.SuppressFinalize(Me)
            cSPI.SPI_RoutinePop(RoutineHandle)

        Catch ex As Exception
            ' Failures here are reported through SPI_AssertErrAttach and cSPI.SPI_DebugNotify
            ' rather than AssertDebugNotify.
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)

        End Try
    End Sub

    ' Display the security form
    Public Sub SecurityDisplay()
        Dim RoutineHandle As Integer

        Try
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".SecurityDisplay", -2)

            ' A new security form is created on every call and kept in m_frmSecurity until
            ' SecurityClose closes it, either directly or through Dispose, the next
            ' DisplayProperties or the next SecurityDisplay.
            SecurityClose()
            m_frmSecurity = New FSecurity
            m_frmSecurity.SecurityDisplay(PropClass)

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            ' A form that failed while being shown is closed and dropped, so m_frmSecurity is not
            ' left holding it.
            SecurityClose()

        End Try

        cSPI.SPI_RoutinePop(RoutineHandle)
    End Sub

    ' Close the security form
    Private Sub SecurityClose()
        Dim RoutineHandle As Integer

        Try
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".SecurityClose", -2)

            ' Does nothing when no form is held, which is why DisplayProperties, SecurityDisplay
            ' and Dispose can call it unconditionally.
            If Not m_frmSecurity Is Nothing Then
                ' The form's own SecurityClose runs before it is disposed.
                m_frmSecurity.SecurityClose()
                m_frmSecurity.Dispose()
                m_frmSecurity = Nothing
            End If

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

        End Try

        cSPI.SPI_RoutinePop(RoutineHandle)
    End Sub

    ' Close all forms and ask if the user wants to save
    Public Function ConfirmClose() As Boolean
        ' Returns True when no page is open, when nothing changed, after a successful save on Yes,
        ' or after discarding changes on any answer other than Yes or Cancel. The function result
        ' defaults to False, so every Exit Function after the first check, and any caught
        ' exception, returns False.
        Dim MsgAnswer As Integer

        Try
            If PropClass Is Nothing Then
                ConfirmClose = True
                Exit Function
            Else
                ' Check any changes in last property control updated
                PropClass.MonitorFormChange(IntPtr.Zero, True)
            End If

            ' FormChanged is tested only after MonitorFormChange, so an edit still pending in the
            ' last control counts.
            If FormChanged Then
                ' The prompt joins SPI_Msg(807) and SPI_Msg(808) and offers Yes, No and Cancel;
                ' the answer is compared as an integer.
                MsgAnswer = cSPI.SPIMsgBox(SPI_Msg(807) & SPI_Msg(808), MsgBoxStyle.YesNoCancel, "", MsgBoxResult.Cancel)

                If MsgAnswer = MsgBoxResult.Yes Then
                    ' When SaveChanges returns False, the function returns False, so the close is
                    ' abandoned with the changes still pending.
                    If Not PropClass.SaveChanges() Then Exit Function
                ElseIf MsgAnswer = CInt(MsgBoxResult.Cancel) Then
                    Exit Function
                Else
                    ' Reject the property changes - don't save
                    cSyncDBAccess.Tables.RejectChanges()
                End If
            End If

            ConfirmClose = True

        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

        End Try
    End Function

    ' ----------------------------------------------------------------------------- '
    ' Routine to find value list item by found
    ' ----------------------------------------------------------------------------- '
    Public Function FindListItemByDataValue(ByVal ListItems As Infragistics.Win.ValueListItemsCollection, ByRef IntValue As Integer) As ValueListItem
        ' Returns the first item whose DataValue, converted with CInt, equals IntValue, or Nothing
        ' when no item matches or the list is empty. Example: for DataValues 1, 2, 2 and IntValue
        ' 2, the first item holding 2 is returned. A DataValue that CInt cannot convert raises an
        ' exception, which is reported and ends the search with Nothing. IntValue is ByRef but
        ' never assigned.
        Dim CurrentItem, FoundItem As ValueListItem

        Try
            For Each CurrentItem In ListItems
                If CInt(CurrentItem.DataValue) = IntValue Then
                    FoundItem = CurrentItem
                    Exit For
                End If
            Next
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        FindListItemByDataValue = FoundItem
    End Function

    Private Sub listviewProperty_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub

        Try
            ' The alternate default applies only when the list view being entered is
            ' FocusForAltDefault and AltDefaultButton is set; AcceptButton is assigned only when
            ' it differs.
            If Not FocusForAltDefault Is Nothing AndAlso FocusForAltDefault Is sender AndAlso Not AltDefaultButton Is Nothing Then
                If PropClass.AsWizard Then
                    If frmWizard.AcceptButton IsNot AltDefaultButton Then
                        frmWizard.AcceptButton = AltDefaultButton
                    End If
                Else
                    If fDesktop.AcceptButton IsNot AltDefaultButton Then
                        fDesktop.AcceptButton = AltDefaultButton
                    End If
                End If
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub listviewProperty_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_IgnoreEvents Then Exit Sub

        Try
            ' Leaving any pooled list view, not only FocusForAltDefault, restores
            ' NormalDefaultButton when one is set; when it is Nothing, the alternate default
            ' stays.
            If Not NormalDefaultButton Is Nothing Then
                If PropClass.AsWizard Then
                    If frmWizard.AcceptButton IsNot NormalDefaultButton Then
                        frmWizard.AcceptButton = NormalDefaultButton
                    End If
                Else
                    If fDesktop.AcceptButton IsNot NormalDefaultButton Then
                        fDesktop.AcceptButton = NormalDefaultButton
                    End If
                End If
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' On the desktop, every Validating event is checked; in a wizard, the check is skipped once
    ''' the user has cancelled or while SkipEvents is set during page building. When ValidProperties
    ''' returns False, e.Cancel is set, and WinForms then keeps focus in that control.
    ''' </summary>
    Private Sub Property_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If m_IgnoreEvents Then Exit Sub

        Try
            ' 16264
            If (Not PropClass.AsWizard) OrElse (PropClass.AsWizard AndAlso Not frmWizard.UserCancel AndAlso Not PropClass.SkipEvents) Then
                ' Check for re-entrance
                If Not PropClass.ValidProperties(CType(sender, Control).Handle, False) Then e.Cancel = True
            End If
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
