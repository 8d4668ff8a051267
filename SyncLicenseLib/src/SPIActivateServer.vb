' Shows a modal dialog that lists each machine recorded as active for the primary product and lets
' the user mark machines to activate or deactivate, then either activate them directly or export
' an activation request. DisplayActivations stores the SyncLicense object and opens the dialog;
' the Load handler then fills the grid from the primary product's ActiveMachines and applies the
' filter chosen in ServerDisplayOptions. InitializeRow shows or hides each row's Activate and
' Deactivate cells, and those visibility rules decide which checks PrepareActivationExport and
' AlterAllItems honour. The Activate and Export Request buttons both go through
' PrepareActivationExport, which turns checked rows into Add or Delete flags on the license
' summaries and saves them before activation or export goes on.
Option Explicit On 
Option Strict On

Imports SPICommonLib
Imports SPILicenseLib
Imports SPILicenseLib.SPILicense

Friend Class SPIActivateServer
    Inherits System.Windows.Forms.Form

    Private Const ModuleName As String = "SPIActivateServer"

    ''' <summary>
    ''' Set only by DisplayActivations; every other routine here reads it, so the form must be
    ''' opened through that method and not shown directly.
    ''' </summary>
    Private m_cSyncLicense As SyncLicense

    Public Sub DisplayActivations(ByVal ParentForm As System.Windows.Forms.Form, ByVal clsSyncLicense As SyncLicense)

        Const RoutineName As String = "DisplayActivations"

        Dim SPIRoutine As Integer

        Try
            SPIRoutine = SPIMsgManager.cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.TraceLevel.ttDetail)

            ' Must be assigned before ShowDialog, because ShowDialog raises Load, and Load calls
            ' FillServersList, which dereferences this field.
            m_cSyncLicense = clsSyncLicense

            ShowDialog(ParentForm)

        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPIRoutine)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch: it saves pending changes, clears all rows, creates one row
    ''' per entry in the primary product's ActiveMachines, and fills each row's status text, type,
    ''' days and bytes remaining. It also counts the machines flagged as expired or over their limit
    ''' for the status bar.
    ''' </summary>
    Private Sub FillServersList()

        Const RoutineName As String = "FillServersList"

        Dim NumLicensed As Integer
        Dim LicensedServersActivated As Integer
        Dim MissedSelected As Integer

        Dim SPIRoutine As Integer

        Try
            SPIRoutine = SPIMsgManager.cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.TraceLevel.ttDetail)

            'save any license changes - this ensures that the activations count gets updated
            m_cSyncLicense.SaveLicenseChanges(LicensedServersActivated, NumLicensed, True, False)

            'delete all rows
            Me.UltraDataSource1.Rows.Clear()

            'get the active machines for the primary product
            Dim PrimarySummary As SPI_LicenseSummary = m_cSyncLicense.cSPILicense.LicenseSummary(m_cSyncLicense.cSPILicense.PrimaryProductId)

            'initialize active machines
            If PrimarySummary.ActiveMachines Is Nothing Then PrimarySummary.ActiveMachines = New Dictionary(Of String, SPI_ActiveMachine)

            'set the number of new rows - one for each machine
            Me.UltraDataSource1.Rows.SetCount(PrimarySummary.ActiveMachines.Count)

            ' Bit value 4 of LicOptions decides which of two messages labels a temp-license
            ' machine below.
            Dim UseTempLicensing As Boolean = (CInt(PrimarySummary.LicOptions) And 4) <> 0

            ' Rows were pre-created by SetCount, so Index walks them in step with the dictionary
            ' enumeration, giving each machine exactly one row.
            Dim Index As Integer = 0
            For Each kvp As KeyValuePair(Of String, SPILicense.SPI_ActiveMachine) In PrimarySummary.ActiveMachines

                'fill the grid
                Dim Row As Infragistics.Win.UltraWinDataSource.UltraDataRow = Me.UltraDataSource1.Rows(Index)
                Dim ActivationHow As New Text.StringBuilder(256)

                With kvp.Value
                    'determine temp or what
                    If .FromPrimaryLicense Then
                        ActivationHow.Append(SPIMsgManager.SPI_Msg(4132))
                    ElseIf .FromTempLicense Then
                        If UseTempLicensing Then
                            ActivationHow.Append(SPIMsgManager.SPI_Msg(4133))
                        Else
                            ActivationHow.Append(SPIMsgManager.SPI_Msg(4134))
                        End If

                        'if migratepro then guess that a temp "license" is used for launching so warn the user to use a single client to launch
                        If m_cSyncLicense.cSPILicense.PrimaryProductId = SPICommon.ProductIds.MigratePro Then
                            ' Only when the product has workstations and the machine is not the
                            ' computer running this dialog is the extra note appended.
                            If m_cSyncLicense.cSPILicense.LicenseSummary(m_cSyncLicense.cSPILicense.PrimaryProductId).Workstations > 0 Then
                                If Not kvp.Value.ComputerName.Equals(SPIMsgManager.cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) Then
                                    ActivationHow.Append(ControlChars.NewLine)
                                    ActivationHow.Append("if launches jobs")
                                End If
                            End If
                        End If

                    Else
                        ActivationHow.Append(SPIMsgManager.SPI_Msg(4135))
                    End If

                    ' The expiry test runs first and the limit test is an ElseIf, so a machine
                    ' adds at most 1 to MissedSelected even when it is both expired and over its
                    ' limit. An Expiration equal to 12/30/1899 skips the expiry test entirely, and
                    ' TempActivationDays must be above zero for expiry to count.
                    If .Expiration <> #12/30/1899# AndAlso _
                       .Expiration <= Today AndAlso _
                       m_cSyncLicense.cSPILicense.LicenseSummary(m_cSyncLicense.cSPILicense.PrimaryProductId).TempActivationDays > 0 Then

                        If ActivationHow.Length > 0 Then ActivationHow.Append(", ")
                        ActivationHow.Append(SPIMsgManager.SPI_Msg(4136))
                        MissedSelected = MissedSelected + 1

                    ' Example: Limit1 = 1000 and Limit1Current = 1000 meets the test; a Limit1 of
                    ' 0 never does, whatever the current value.
                    ElseIf .Limit1 > 0 AndAlso
                           .Limit1Current >= .Limit1 Then

                        If ActivationHow.Length > 0 Then ActivationHow.Append(", ")
                        ActivationHow.Append(SPIMsgManager.SPI_Msg(4137))
                        MissedSelected = MissedSelected + 1
                    End If

                    Row("Status") = ActivationHow.ToString

                    ' IsActivated mirrors only FromPrimaryLicense, so a machine that came from a
                    ' temp license shows as unactivated and is a candidate for the Activate check.
                    Row("IsActivated") = .FromPrimaryLicense
                    Row("ComputerName") = .ComputerName
                    Row("Key") = kvp.Key
                    Row("ProductIntId") = m_cSyncLicense.cSPILicense.PrimaryProductId

                    ' ServerCount wins over WorkstationCount. The literal "Unknown Type" is
                    ' compared in ServersGrid_InitializeRow to hide both check cells, so the two
                    ' strings must change together.
                    If .ServerCount > 0 Then
                        Row("Type") = "Server"
                    ElseIf .WorkstationCount > 0 Then
                        Row("Type") = "Workstation"
                    Else
                        Row("Type") = "Unknown Type"
                    End If

                    If .Expiration <> #12/30/1899# Then

                        ' Days are shown only when temp activation days are configured and the
                        ' machine is either not a workstation or the product has no servers;
                        ' otherwise the cell is blank.
                        If m_cSyncLicense.cSPILicense.LicenseSummary(m_cSyncLicense.cSPILicense.PrimaryProductId).TempActivationDays > 0 AndAlso
                           (.WorkstationCount = 0 OrElse
                            m_cSyncLicense.cSPILicense.LicenseSummary(m_cSyncLicense.cSPILicense.PrimaryProductId).Servers = 0) Then

                            ' Example: an Expiration five days after today (midnight) gives
                            ' TotalDays = 5 for the format message. An Expiration of today or
                            ' earlier uses the fixed message instead.
                            Row("DaysRemaining") = If(.Expiration <= Today,
                                                      SPIMsgManager.SPI_Msg(4138),
                                                      String.Format(SPIMsgManager.SPI_Msg(4140), (.Expiration - Today).TotalDays))
                        Else
                            Row("DaysRemaining") = ""
                        End If
                    Else
                        Row("DaysRemaining") = ""
                    End If

                    ' Example: Limit1 = 1000 and Limit1Current = 400 shows 600 formatted as a byte
                    ' count; at or over the limit shows the same message used in the status text.
                    If .Limit1 <> 0 Then
                        If .Limit1Current >= .Limit1 Then
                            Row("BytesRemaining") = SPIMsgManager.SPI_Msg(4137)
                        Else
                            Row("BytesRemaining") = SPIMsgManager.cSPI.SPI_ByteCountToString(.Limit1 - .Limit1Current)
                        End If
                    Else
                        Row("BytesRemaining") = ""
                    End If

                End With

                Index = Index + 1
            Next

            ' The first two counts were filled by the SaveLicenseChanges call at the top of this
            ' routine; the third is the number of machines flagged expired or over their limit in
            ' the loop.
            ActivateStatusBar.Text = String.Format(SPIMsgManager.SPI_Msg(4142), LicensedServersActivated, NumLicensed, MissedSelected)

        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPIRoutine)
        End Try

    End Sub

    Private Sub F_SPIActivateServer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const RoutineName As String = "F_SPIActivateServer_Load"

        Dim SPIRoutine As Integer

        Try
            SPIRoutine = SPIMsgManager.cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.TraceLevel.ttDetail)

            'set resource manager for this form
            Dim resources As New System.Resources.ResourceManager(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", System.Reflection.Assembly.GetExecutingAssembly)
            If SPIMsgManager.cSPI.SPI_ProductId = SPICommon.ProductIds.MigrateProApp Then
                Me.Icon = CType(resources.GetObject("MigrateProIcon"), System.Drawing.Icon)
            Else
                Me.Icon = CType(resources.GetObject("EvriNorIcon"), System.Drawing.Icon)
            End If

            ' The grid must be filled before the filter is applied, because SetDisplayFilters
            ' looks up the IsActivated column filter.
            FillServersList()

            SetDisplayFilters(ServerDisplayOptions.CheckedItem.DataValue.ToString)

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPIRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the checked selections online: it flags the selections, calls ActivateLicenses with
    ''' the temp license XML, and on success saves and closes the form. ErrorMsg is appended to the
    ''' success message and to the failure message.
    ''' </summary>
    Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivate.Click

        Dim LSChg1 As Integer, LSChg2 As Integer

        Try
            ActivateStatusBar.Text = SPIMsgManager.SPI_Msg(4172)
            Me.Enabled = False
            Me.UseWaitCursor = True

            'make invisible changes take - just status
            PrepareActivationExport()

            Dim ErrorMsg As String = ""

            ' The result of PrepareActivationExport is not checked here, so activation is
            ' attempted even if saving the flags failed.
            If m_cSyncLicense.cSPILicense.ActivateLicenses(m_cSyncLicense.cSPILicense.TempLicenseXML, ErrorMsg) Then

                m_cSyncLicense.SaveLicenseChanges(LSChg1, LSChg2, True, False)

                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4143) & SPIMsgManager.SPI_Msg(4144) & ControlChars.NewLine & ErrorMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                ' Exit Sub inside Try still runs the Finally block, so the form is re-enabled and
                ' the status bar recomputed even after Close.
                Me.Close()
                Exit Sub 'all done here
            End If

            SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4145) & ControlChars.NewLine & ErrorMsg, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            Me.Enabled = True
            Me.UseWaitCursor = False

            Dim activatedItems As Integer
            ' NumActivated returns one count and fills activatedItems through its second argument;
            ' both are passed to the same format message used by FillServersList, with 0 for the
            ' missed count.
            Dim numItems As Integer = m_cSyncLicense.NumActivated(m_cSyncLicense.cSPILicense.PrimaryProductId, activatedItems)

            ActivateStatusBar.Text = String.Format(SPIMsgManager.SPI_Msg(4142), numItems, activatedItems, 0) 'none missed on the home PC
        End Try

    End Sub

    Private Sub ServerGrid_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles ServerGrid.InitializeLayout
    End Sub

    ''' <summary>
    ''' Decides which check cell a row offers: activated rows get only Deactivate, unactivated rows
    ''' of a known type get only Activate, and "Unknown Type" rows get neither. Hidden cells are
    ''' skipped by PrepareActivationExport and AlterAllItems, so hiding a cell also makes any value
    ''' in it ignored.
    ''' </summary>
    Private Sub ServersGrid_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles ServerGrid.InitializeRow
        If CType(e.Row.Cells("IsActivated").Value, Boolean) Then
            e.Row.Cells("Deactivate").Hidden = False
            e.Row.Cells("Activate").Hidden = True
        Else
            If e.Row.Cells("Type").Text <> "Unknown Type" Then
                e.Row.Cells("Deactivate").Hidden = True
                e.Row.Cells("Activate").Hidden = False
            Else
                e.Row.Cells("Deactivate").Hidden = True
                e.Row.Cells("Activate").Hidden = True
            End If
        End If

        'in case of MigratePro then prevent the user from allowing anyone but this PC to be a workstation
        If m_cSyncLicense.cSPILicense.PrimaryProductId = SPICommon.ProductIds.MigratePro Then
            ' For one product id, a workstation row may offer Activate only for the computer
            ' running this dialog, and only when the product has workstations.
            If CType(e.Row.Cells("Type").Value, String) = "Workstation" Then
                If Not CType(e.Row.Cells("ComputerName").Value, String).Equals(SPIMsgManager.cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) OrElse
                    m_cSyncLicense.cSPILicense.LicenseSummary(m_cSyncLicense.cSPILicense.PrimaryProductId).Workstations = 0 Then
                    e.Row.Cells("Activate").Hidden = True
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' "Activated" and "Unactivated" replace the IsActivated filter with an equality condition; any
    ''' other value clears it so all rows show.
    ''' </summary>
    Private Sub SetDisplayFilters(ByRef FilterString As String)

        Select Case FilterString
            Case "Activated"
                ServerGrid.DisplayLayout.Bands(0).ColumnFilters("IsActivated").FilterConditions.Clear()
                ServerGrid.DisplayLayout.Bands(0).ColumnFilters("IsActivated").FilterConditions.Add(Infragistics.Win.UltraWinGrid.FilterComparisionOperator.Equals, True)

            Case "Unactivated"
                ServerGrid.DisplayLayout.Bands(0).ColumnFilters("IsActivated").FilterConditions.Clear()
                ServerGrid.DisplayLayout.Bands(0).ColumnFilters("IsActivated").FilterConditions.Add(Infragistics.Win.UltraWinGrid.FilterComparisionOperator.Equals, False)

            Case Else
                'remove any flags filters
                ServerGrid.DisplayLayout.Bands(0).ColumnFilters("IsActivated").FilterConditions.Clear()

        End Select

    End Sub

    Private Sub ServerDisplayOptions_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServerDisplayOptions.ValueChanged
        ' The filter lookup needs the grid's columns, which exist only after the data source has
        ' rows bound; changes raised before that are ignored and Load applies the filter later.
        If ServerGrid.DisplayLayout.Bands(0).Columns.Count = 0 Then
            Exit Sub
        End If

        SetDisplayFilters(ServerDisplayOptions.CheckedItem.DataValue.ToString)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    Private Sub SPIActivateServer_HelpRequested(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            ' Setting Handled stops the help request from also being passed on to the form's
            ' parent.
            Help.ShowHelp(Me, SyncLicense.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            hlpevent.Handled = True  'indicate that the help has been handled
        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try


    End Sub

    Private Sub cmdExportRequest_Click(sender As Object, e As EventArgs) Handles cmdExportRequest.Click

        Const RoutineName As String = "cmdExportRequest_Click"

        Dim SPIRoutine As Integer

        Try
            SPIRoutine = SPIMsgManager.cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.TraceLevel.ttDetail)

            me.enabled = False
            Me.UseWaitCursor = True

            ' Exit Sub here still runs Finally, which re-enables the form.
            If Not PrepareActivationExport() Then Exit Sub 'something went wrong

            Dim Frm As New FExportActivation
            Frm.ExportRequest(Me)
            ' If the export dialog reports OK, this dialog closes too; any other result leaves it
            ' open for more changes.
            If Frm.DialogResult = Windows.Forms.DialogResult.OK Then Close()
            Frm.Dispose()
            Frm = Nothing

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            Me.Enabled = True
            Me.UseWaitCursor = False
            SPIMsgManager.cSPI.SPI_RoutinePop(SPIRoutine)
        End Try

    End Sub

    ''' <summary>
    ''' Turns the grid's check marks into Add and Delete flags on the license summaries and saves
    ''' them. Returns True only when the save succeeds; an exception or failed save leaves the
    ''' default False.
    ''' </summary>
    Private Function PrepareActivationExport() As Boolean

        Const RoutineName As String = "PrepareActivationExport"

        Dim SPIRoutine As Integer

        Try
            SPIRoutine = SPIMsgManager.cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.TraceLevel.ttDetail)

            'determine which temp activation requests were made
            'first reset
            For Each kvpSummary As KeyValuePair(Of SPICommon.ProductIds, SPI_LicenseSummary) In m_cSyncLicense.cSPILicense.LicenseSummaries
                ' First pass clears Add and Delete on every machine of every product, marking the
                ' summary UpdatePending if anything was cleared. Without it, a machine checked on
                ' an earlier pass but unchecked now would keep its old flag.
                If kvpSummary.Value.ActiveMachines IsNot Nothing Then
                    For Each kvpMachines As KeyValuePair(Of String, SPI_ActiveMachine) In kvpSummary.Value.ActiveMachines
                        With kvpMachines.Value
                            If (.Flags And (SPILicense.Activations_Flags.AFlg_Add Or SPILicense.Activations_Flags.AFlg_Delete)) <> 0 Then
                                .Flags = CType(.Flags And (Not (SPILicense.Activations_Flags.AFlg_Add Or SPILicense.Activations_Flags.AFlg_Delete)), Activations_Flags)
                                kvpSummary.Value.UpdatePending = True
                            End If
                        End With
                    Next
                End If
            Next

            ' Second pass sets flags only from visible, checked cells. Example: an activated row
            ' with Deactivate checked gets Delete; an unactivated row with Activate checked gets
            ' Add; a row whose checked cell is hidden gets nothing.
            For Each BndRow As Infragistics.Win.UltraWinGrid.UltraGridRow In ServerGrid.Rows
                'if an activation is to be released then get it
                Dim ProductIntId As SPICommon.ProductIds = CType(CType(BndRow.Cells("ProductIntId").Value, Integer), SPICommon.ProductIds)

                If CType(BndRow.Cells("IsActivated").Value, Boolean) Then
                    ' The Key column holds the dictionary key written by FillServersList, so the
                    ' lookup finds the same machine; a missing key would throw and be reported by
                    ' the Catch below.
                    If Not BndRow.Cells("Deactivate").Hidden AndAlso CType(BndRow.Cells("Deactivate").Value, Boolean) Then
                        With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIntId)
                            .UpdatePending = True
                            With .ActiveMachines(CType(BndRow.Cells("Key").Value(), String))
                                .FromTempLicense = True
                                .Flags = CType(.Flags Or SPILicense.Activations_Flags.AFlg_Delete, SPILicense.Activations_Flags)
                            End With
                        End With
                    End If
                End If

                If Not CType(BndRow.Cells("IsActivated").Value, Boolean) Then
                    If Not BndRow.Cells("Activate").Hidden AndAlso CType(BndRow.Cells("Activate").Value, Boolean) Then

                        With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIntId)
                            .UpdatePending = True
                            Dim SumActives As SPI_ActiveMachine = .ActiveMachines(CType(BndRow.Cells("Key").Value(), String))
                            With SumActives
                                .FromTempLicense = True
                                .Flags = CType(.Flags Or SPILicense.Activations_Flags.AFlg_Add, SPILicense.Activations_Flags)
                            End With
                        End With
                    End If
                End If

            Next

            'save changes
            Dim LSChg1 As Integer, LSChg2 As Integer
            ' LSChg1 and LSChg2 are filled by the save but not used here.
            Dim Result As Boolean = m_cSyncLicense.SaveLicenseChanges(LSChg1, LSChg2, True, False)
            If Not Result Then
                Exit Function
            End If
            PrepareActivationExport = True

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPIRoutine)
        End Try

    End Function

    Private Sub cmdClearAll_Click(sender As Object, e As EventArgs) Handles cmdClearAll.Click
        alterallitems(false)
    End Sub

    Private Sub cmdSelectAll_Click(sender As Object, e As EventArgs) Handles cmdSelectAll.Click
        AlterAllItems(True)
    End Sub

    ''' <summary>
    ''' Select All checks only visible Activate cells and never touches Deactivate; Clear All
    ''' unchecks both visible Activate and visible Deactivate cells. Hidden cells are left as they
    ''' are.
    ''' </summary>
    Private Sub AlterAllItems(ByVal NewCheckedValue As Boolean)
        Const routinename As String = "AlterAllItems"


        Dim SPIRoutine As Integer

        Try
            SPIRoutine = SPIMsgManager.cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.TraceLevel.ttDetail)

            For Each Row As Infragistics.Win.UltraWinGrid.UltraGridRow In Me.ServerGrid.Rows
                If NewCheckedValue Then
                    'if unactivated then activate
                    If Not Row.Cells("Activate").Hidden AndAlso Not CType(Row.Cells("Activate").Value, Boolean) Then
                        Row.Cells("Activate").Value = True
                    End If

                Else

                    If Not Row.Cells("Activate").Hidden AndAlso CType(Row.Cells("Activate").Value, Boolean) Then
                        Row.Cells("Activate").Value = False
                    End If

                    If Not Row.Cells("Deactivate").Hidden AndAlso CType(Row.Cells("Deactivate").Value, Boolean) Then
                        Row.Cells("Deactivate").Value = False
                    End If

                End If
            Next

        Catch ex As Exception
            ' Unlike the other handlers, the error is attached and rethrown to the caller rather
            ' than shown here.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            Throw

        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(SPIRoutine)

        End Try
    End Sub
End Class
