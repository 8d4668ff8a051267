' Shows a modal license summary dialog that lists each licensed product with its counts, expiry
' and usage, and a text box of warnings. DisplayLicenses6 is the entry point: it stores the
' SyncLicense object, fills in missing machine SIDs from a lazily created server set, builds the
' list with LoadLicenseDisplay and then shows the form. The Activations and Import buttons open
' child dialogs on the same SyncLicense object and then call LoadLicenseDisplay again.
' Double-clicking a row lists the machines for that product.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports SPICommonLib.SPICommon
Imports SPILicenseLib.SPILicense
Imports System.ComponentModel
Imports QuaroTo
Imports System.Resources
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors


Friend Class FSPILicense
	Inherits System.Windows.Forms.Form
	
    Private Const ModuleName As String = "FSPILicense"

    ''' <summary>
    ''' Set only by DisplayLicenses6, and every handler reads it, so the form has to be opened
    ''' through DisplayLicenses6 rather than shown directly.
    ''' </summary>
    Private m_cSyncLicense As SyncLicense
	
	''' <summary>
	''' Both text boxes select their whole content when they get focus, so the company name or org
	''' id can be copied or overtyped in one step.
	''' </summary>
	Private Sub txt_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLicensedCompany.Enter, txtOrgId.Enter
        Dim eventSender2 As UltraTextEditor = DirectCast(eventSender, UltraTextEditor)

		eventSender2.SelectAll()
	End Sub

    ''' <summary>
    ''' F1 opens a fixed topic id in the shared help file, and setting Handled stops the request
    ''' from going on to parent controls.
    ''' </summary>
    Private Sub FSPILicense_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try

            Help.ShowHelp(Me, SyncLicense.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "89")
            hlpevent.Handled = True

        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub

	
    ''' <summary>
    ''' Each row's Tag holds its ProductIds key (set in LoadLicenseDisplay), so the tag alone is
    ''' enough to ask SyncLicense for that product's machine list.
    ''' </summary>
    Private Sub listLicenses_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listLicenses.DoubleClick

        Try
            Dim ProductId As ProductIds
            Dim MachineList As System.Text.StringBuilder
            Dim sTitle As String

            ' Exits when nothing is selected; otherwise only the first selected row is used.
            If listLicenses.SelectedItems.Count = 0 Then Exit Sub
            ProductId = CType(listLicenses.SelectedItems(0).Tag, ProductIds)
            If ProductId < 0 Then Exit Sub

            MachineList = New System.Text.StringBuilder(512)
            MachineList.Append(m_cSyncLicense.MachineList(ProductId, True, True))
            sTitle = String.Format(SPI_Msg(3831), cSPI.SPI_ProductNameAndVersionFromId(ProductId)) & vbCrLf
            ' An empty machine list is replaced with a fixed message, so the box never shows just
            ' a title.
            If MachineList.Length = 0 Then MachineList.Append(SPI_Msg(3832))

            cSPI.SPIMsgBox(sTitle & MachineList.ToString, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
        End Try

    End Sub
	''' <summary>
	''' Overload without an owner form; it passes Nothing, which makes the dialog show without a
	''' parent.
	''' </summary>
	Public Sub DisplayLicenses6(ByVal clsSyncLicense As SyncLicense, ByVal LicMsg As string)
        Me.DisplayLicenses6(clsSyncLicense, LicMsg, Nothing)
    End Sub
    ''' <summary>
    ''' Stores the license object, fills in empty machine SIDs, writes them back once, builds the
    ''' display with LicMsg and blocks in ShowDialog until the user closes the form. Any exception
    ''' is reported and the dialog is not shown, but the routine id is still popped after the Try.
    ''' </summary>
    Public Sub DisplayLicenses6(ByVal clsSyncLicense As SyncLicense, ByVal LicMsg As String, ByVal ParentForm As System.Windows.Forms.Form)
        Dim RoutineId As Integer
        Dim LocalServerSet As QuaroTo.SPIServerSet
        Dim pair As KeyValuePair(Of ProductIds, SPI_LicenseSummary)


        Try
            '   Update the sid for each of the licenses
            RoutineId = cSPI.SPI_RoutinePush("FSPILicense.DisplayLicenses6", -2)

            m_cSyncLicense = clsSyncLicense
            ' The resource set name is built from the running assembly's name plus
            ' ".SPIResources", so it has to match the embedded resource name; the icon picked
            ' depends only on the primary product.
            Dim Resources As New ResourceManager(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & "SPIResources", System.Reflection.Assembly.GetExecutingAssembly)

            If m_cSyncLicense.cSPILicense.PrimaryProductId = ProductIds.SureMigratePlus Then
                Me.Icon = DirectCast(Resources.GetObject("MigrateProIcon"), System.Drawing.Icon)
            Else
                Me.Icon = DirectCast(Resources.GetObject("EvriNorIcon"), System.Drawing.Icon)
            End If

            ' Starts as Nothing and is passed ByRef to UpdateSID, which creates it on first need;
            ' one instance is then shared by every machine in every summary.
            LocalServerSet = Nothing
            For Each pair In m_cSyncLicense.cSPILicense.LicenseSummaries
                If pair.Value.ActiveMachines Is Nothing Then Continue For
                For Each mpair As KeyValuePair(Of String, SPI_ActiveMachine) In pair.Value.ActiveMachines
                    ' Only machines with an empty SID are looked up. A summary is marked
                    ' UpdatePending only when the lookup actually produced a SID, so failed
                    ' lookups leave it unchanged.
                    If Len(mpair.Value.SID) = 0 Then
                        UpdateSID(mpair.Value, LocalServerSet)
                        If Len(mpair.Value.SID) <> 0 Then
                            pair.Value.UpdatePending = True
                        End If
                    End If
                Next


            Next

            ' The server set exists only if at least one machine lacked a SID; the database is
            ' updated once for the whole batch and then disposed.
            If Not LocalServerSet Is Nothing Then
                LocalServerSet.UpdateDatabase()
                LocalServerSet.Dispose()
                LocalServerSet = Nothing
            End If


            LoadLicenseDisplay(LicMsg)
            If Not ParentForm Is Nothing Then
                Me.ShowDialog(ParentForm)
            Else
                Me.ShowDialog()
            End If
        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
        End Try
        ' Sits after the Try rather than in a Finally, but because the Catch does not rethrow it
        ' still runs after a failure.
        cSPI.SPI_RoutinePop(RoutineId)
    End Sub


    ''' <summary>
    ''' Rebuilds the list and message box from the current license summaries; it is called again
    ''' after the Activations and Import dialogs, so it must cope with a list that is already
    ''' filled.
    ''' </summary>
    Private Sub LoadLicenseDisplay(ByVal LicMsg As String)

        Dim cLV As ListView.ColumnHeaderCollection
        Dim hc, hcMachineId, ServersCol, hcWrksta, hcLimit1, hcVersion, hcLatest, TrialServers, TrialWorkstations, UndeterminedProduction As ColumnHeader
        Dim cwtop As ObteLix.SPIForms
        Dim ProductName As String = ""
        Dim LicenseMsg As String
        Dim item As ListViewItem
        Dim myMachineId As Integer
        Dim l As Long
        Dim RoutineId As Integer
        Dim ActiveMachines As Integer
        Dim act As Integer


        Try
            RoutineId = cSPI.SPI_RoutinePush("FSPILicense.LoadLicenseDisplay", -2)

            Dim Expired As Boolean
            Dim pair As KeyValuePair(Of ProductIds, SPI_LicenseSummary)
            ' A caller-supplied message skips the refresh. An empty one makes GetLicenses reload
            ' the licenses, and the same variable is passed as its last argument.
            If Len(LicMsg) = 0 Then
                m_cSyncLicense.GetLicenses(False, SyncLicense.cAdoNet.JetPath, SyncLicense.cAdoNet.SQLServerName, SyncLicense.cAdoNet.SQLDBName, ActiveMachines, Expired, "", LicMsg)
            End If

            With Me.listLicenses
                ' Add column headers
                .Clear()
                cLV = .Columns
                hc = cLV.Add(SPI_Msg(3208))
                hc.Width = 100
                hc.TextAlign = HorizontalAlignment.Left
                hcVersion = cLV.Add(SPI_Msg(3209))
                ' The expiry column starts at width 0, hidden, and is widened to 30 only when some
                ' row has a counted expiration.
                hcVersion.Width = 0
                hcVersion.TextAlign = HorizontalAlignment.Right
                ServersCol = cLV.Add(SPI_Msg(3210))
                ServersCol.Width = 30
                ServersCol.TextAlign = HorizontalAlignment.Right
                TrialServers = cLV.Add(SPI_Msg(3211))
                TrialServers.Width = 30
                TrialServers.TextAlign = HorizontalAlignment.Right
                hcMachineId = cLV.Add(SPI_Msg(3212) & "*")              'asterisk indicates could be migration manager
                hcMachineId.Width = 30
                hcMachineId.TextAlign = HorizontalAlignment.Right
                hcWrksta = cLV.Add(SPI_Msg(3213))
                hcWrksta.Width = 30
                hcWrksta.TextAlign = HorizontalAlignment.Right
                TrialWorkstations = cLV.Add(SPI_Msg(3214))
                TrialWorkstations.Width = 30
                TrialWorkstations.TextAlign = HorizontalAlignment.Right
                UndeterminedProduction = cLV.Add(SPI_Msg(3215))
                UndeterminedProduction.Width = 30
                UndeterminedProduction.TextAlign = HorizontalAlignment.Right

                hcLimit1 = cLV.Add(SPI_Msg(3889))
                hcLimit1.Width = 30
                hcLimit1.TextAlign = HorizontalAlignment.Right

                hcLatest = cLV.Add(SPI_Msg(4178))
                hcLatest.Width = 30
                hcLatest.TextAlign = HorizontalAlignment.Right


            End With

            txtLicensedCompany.Text = m_cSyncLicense.LicensedCompany
            txtOrgId.Text = m_cSyncLicense.LicensedOrgId

            'Verify that licenses are valid
            If m_cSyncLicense.cSPILicense.PrimaryProductId = ProductIds.MigrateProfessional Then
                With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIds.SureMigrate)

                    .Servers += 0
                End With
                With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIds.SureMigrateMailClient)

                    .Servers += 0
                End With
                With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIds.SMCConnector)

                    .Servers += 0
                End With

            End If

            '   Create warning message regarding
            LicenseMsg = ""
            For Each pair In m_cSyncLicense.cSPILicense.LicenseSummaries
                Dim Summary As SPI_LicenseSummary

                Summary = pair.Value
                Dim bShowProduct As Boolean = False

                ' Under a MigrateProfessional primary license these three products are listed even
                ' when every count is zero; any other product is listed only when it has some
                ' licensed or used count.
                Select Case pair.Key
                    Case ProductIds.SureMigrate, ProductIds.SureMigrateMailClient, ProductIds.SMCConnector
                        bShowProduct = m_cSyncLicense.cSPILicense.PrimaryProductId = ProductIds.MigrateProfessional
                End Select

                If bShowProduct OrElse Summary.UsedWrksta > 0 _
                    OrElse Summary.UsedServers > 0 OrElse Summary.UsedUndetermined > 0 _
                    OrElse Summary.Workstations > 0 OrElse Summary.Servers > 0 Then

                    '   Add to display and message string
                    ProductName = cSPI.SPI_ProductNameAndVersionFromId(pair.Key)
                    item = listLicenses.Items.Add(ProductName)
                    ' Subitems below are added by position, so their order has to follow the
                    ' column order created above.
                    item.Tag = pair.Key

                    ' An expiration counts only when it is not Date.MinValue, not the first
                    ' literal date and earlier than the second one. With no server or workstation
                    ' licenses left, the cell reads Expired instead of the date.
                    If Summary.Expiration <> Date.MinValue _
                        AndAlso Summary.Expiration <> #1/1/1900# _
                        AndAlso Summary.Expiration < #8/15/2089# Then
                        'Then there had been a license and it's expired
                        If (Summary.Servers + Summary.Workstations) = 0 Then
                            item.SubItems.Add("Expired")
                        Else
                            item.SubItems.Add(Summary.Expiration.ToShortDateString)
                        End If
                    Else
                        item.SubItems.Add("")
                    End If
                    item.SubItems.Add(Summary.Servers.ToString)
                    item.SubItems.Add(Summary.TrialServers.ToString)

                    ' For MigrateProfessional with no server licenses, up to 2 used servers leave
                    ' the used column blank; with 3 used servers it shows 3.
                    If pair.Key = ProductIds.MigrateProfessional AndAlso Summary.Servers = 0 _
                        AndAlso Summary.UsedServers <= 2 Then

                        'OK condition is that historically MMPro didn't require licensing on servers in pay as you go
                        item.SubItems.Add("")
                    Else
                        item.SubItems.Add(Summary.UsedServers.ToString)
                    End If


                    item.SubItems.Add(Summary.Workstations.ToString)
                    item.SubItems.Add(Summary.TrialWrksta.ToString)

                    If pair.Key = ProductIds.MigrateProfessional AndAlso Summary.Workstations = 0 Then
                        item.SubItems.Add("")
                    Else
                        item.SubItems.Add(Summary.UsedWrksta.ToString)
                    End If
                    item.SubItems.Add(Summary.UsedUndetermined.ToString)

                    If Summary.Limit1Total <> 0 Then
                        ' Shows the remainder as a byte count: a total of 1000 with 400 used shows
                        ' the formatted value of 600. Once usage reaches or passes the total, a
                        ' fixed message is shown instead.
                        If Summary.Limit1TotalCurrent >= Summary.Limit1Total Then
                            item.SubItems.Add(SPI_Msg(4137))
                        Else
                            item.SubItems.Add(cSPI.SPI_ByteCountToString(Summary.Limit1Total - Summary.Limit1TotalCurrent))
                        End If
                    Else
                        item.SubItems.Add("")
                    End If

                    ' With licenses, the excess is used minus licensed, so 5 used of 3 licensed
                    ' reports 2. With no licenses, the first 2 servers are free, so 5 used reports
                    ' 3 and 2 used reports nothing.
                    If Summary.UsedServers > Summary.Servers Then
                        If Summary.Servers > 0 Then
                            LicenseMsg = LicenseMsg & String.Format(SPI_Msg(3216), ProductName, Summary.UsedServers - Summary.Servers) & vbCrLf
                            ' Image 0 and the Linen background mark the row as needing attention;
                            ' the expiry checks below set the same image.
                            item.ImageIndex = 0
                            item.BackColor = Color.Linen
                        ElseIf Summary.UsedServers > 2 Then
                            ' MMail pro 4.0 didn't require server protection until 2 or more servers
                            LicenseMsg = LicenseMsg & String.Format(SPI_Msg(3216), ProductName, Summary.UsedServers - 2) & vbCrLf
                            item.ImageIndex = 0
                            item.BackColor = Color.Linen

                        End If
                    End If

                    If Summary.UsedWrksta > Summary.Workstations Then
                        ' Workstation overuse is reported for every product except
                        ' MigrateProfessional rows that also hold server licenses.
                        If pair.Key <> ProductIds.MigrateProfessional OrElse Summary.Servers = 0 Then
                            LicenseMsg = LicenseMsg & String.Format(SPI_Msg(3217), ProductName, Summary.UsedWrksta - Summary.Workstations) & vbCrLf
                            item.ImageIndex = 0
                            item.BackColor = Color.Linen
                        End If
                    End If

                    If (Summary.Servers + Summary.Workstations) > 0 AndAlso Summary.Expiration <> Date.MinValue _
                            AndAlso Summary.Expiration <> #1/1/1900# _
                            AndAlso Summary.Expiration < #8/15/2089# Then
                        hcVersion.Width = 30
                        item.ImageIndex = 0
                        ' Whole days from today to the expiration, negative once it has passed. So
                        ' an expiration 10 days ahead and one 3 days past both take the
                        ' short-notice message, which includes the day count, and 20 or more days
                        ' takes the plain date message.
                        l = DateDiff(DateInterval.Day, Today, Summary.Expiration)
                        If l < 20 Then
                            LicenseMsg = LicenseMsg & String.Format(SPI_Msg(3218), ProductName, l.ToString, Summary.Expiration.ToShortDateString) & vbCrLf
                        Else
                            LicenseMsg = LicenseMsg & String.Format(SPI_Msg(3219), ProductName, Summary.Expiration.ToShortDateString) & vbCrLf
                        End If
                    End If

                    ' Same expiry handling as above, but for trial counts, and using its own pair
                    ' of messages.
                    If (Summary.TrialServers + Summary.TrialWrksta) > 0 AndAlso Summary.Expiration <> Date.MinValue _
                            AndAlso Summary.Expiration <> #1/1/1900# _
                            AndAlso Summary.Expiration < #8/15/2089# Then
                        hcVersion.Width = 30
                        item.ImageIndex = 0
                        l = DateDiff(DateInterval.Day, Today, Summary.Expiration)
                        If l < 20 Then
                            LicenseMsg = LicenseMsg & String.Format(SPI_Msg(3220), ProductName, l.ToString, Summary.Expiration.ToShortDateString) & vbCrLf
                        Else
                            LicenseMsg = LicenseMsg & String.Format(SPI_Msg(3221), ProductName, Summary.Expiration.ToShortDateString) & vbCrLf
                        End If
                    End If

                End If
            Next

            ' When no warnings were collected and the primary product's summary has no server or
            ' workstation licenses, a message chosen by primary product fills the box;
            ' MigrateProfessional and any other primary product share the last branch.
            If m_cSyncLicense.cSPILicense.PrimaryProductId = ProductIds.SureMigrate Then
                With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIds.SureMigrate)
                    If Len(LicenseMsg) = 0 AndAlso (.Servers + .Workstations) = 0 Then  'Licensed but expired
                        LicenseMsg = SPI_Msg(3249)
                    End If
                End With
            ElseIf m_cSyncLicense.cSPILicense.PrimaryProductId = ProductIds.SureMigratePlus Then
                With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIds.SureMigratePlus)
                    If Len(LicenseMsg) = 0 AndAlso (.Servers + .Workstations) = 0 Then  'Licensed but expired
                        LicenseMsg = SPI_Msg(3991)
                    End If
                End With

            Else
                With m_cSyncLicense.cSPILicense.LicenseSummary(ProductIds.MigrateProfessional)
                    If Len(LicenseMsg) = 0 AndAlso (.Servers + .Workstations) = 0 Then  'Licensed but expired
                        LicenseMsg = SPI_Msg(4167)
                    End If
                End With
            End If
            ' A fixed header line always goes in front of the warnings, and a caller's LicMsg goes
            ' in front of both.
            LicenseMsg = SPI_Msg(4168) & vbCrLf & LicenseMsg

            If Len(LicenseMsg) > 0 OrElse Len(LicMsg) > 0 Then

                LicenseMsg = LicMsg & vbCrLf & LicenseMsg

                txtMsgs.Text = LicenseMsg
            Else    'Otherwise just hide it
                txtMsgs.Visible = False
                ' The bottom anchor is removed while the form shrinks by the message box height
                ' less 8, so only the form gets shorter and not the list; it is restored
                ' afterwards so later resizing stretches the list again.
                Me.listLicenses.Anchor = Me.listLicenses.Anchor And Not AnchorStyles.Bottom
                Me.Height = Me.Height - (Me.txtMsgs.Height - 8)
                Me.listLicenses.Anchor = Me.listLicenses.Anchor Or AnchorStyles.Bottom

            End If

            Me.Text = cSPI.ProductName & SPI_Msg(3222)

            cwtop = New ObteLix.SPIForms(cSPI)
            ' Columns are auto-sized after the rows are added, so their widths follow the content,
            ' including the expiry column widened above.
            cwtop.lvwAutoSizeColumns(listLicenses, True, False, Nothing)
            ' The count NumActivated returns and act are formatted into the label's two lines in
            ' that order.
            myMachineId = m_cSyncLicense.NumActivated(m_cSyncLicense.cSPILicense.PrimaryProductId, act)
            Me.lblActivations.Text = String.Format(SPI_Msg(4165) & vbCrLf & SPI_Msg(4166), myMachineId, act)
            ' Without a loaded licence there is nothing to activate, and saving would overwrite the
            ' stored licence rows with empty ones.
            Me.cmdActivations.Enabled = m_cSyncLicense.cSPILicense.LicenseSummaries.Count > 0


        Catch ex As Exception
            ' Errors are reported without rethrowing, and the Finally still pops the routine id,
            ' so a failed reload leaves the form open with whatever was built so far.
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Sub


    ''' <summary>
    ''' Disables this form while the activation dialog runs, then reloads with an empty message so
    ''' LoadLicenseDisplay fetches the licenses again. The Finally re-enables the form even if the
    ''' dialog or reload fails.
    ''' </summary>
    Private Sub cmdActivations_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdActivations.Click
        Dim RoutineId As Integer

        Try
            RoutineId = cSPI.SPI_RoutinePush("FSPILicense.cmdActivations_Click", -2)
            Me.Enabled = False
            Me.UseWaitCursor = True
            Dim f As SPIActivateServer

            f = New SPIActivateServer()
            f.DisplayActivations(Me, m_cSyncLicense)

            f.Dispose()
            f = Nothing


            LoadLicenseDisplay("")
        Catch ex As Exception
            SyncLicense.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            Me.Enabled = True
            Me.UseWaitCursor = False
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Sub

    ''' <summary>
    ''' The import dialog gets a LicMsg variable. If it comes back non-empty, the reload skips
    ''' GetLicenses and puts that text at the top of the message box.
    ''' </summary>
    Private Sub cmdImportLicense_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportLicense.Click
        Dim RoutineId As Integer

        Try
            RoutineId = cSPI.SPI_RoutinePush("FSPILicense.cmdImportLicense_Click", -2)
            Me.Enabled = False
            Me.UseWaitCursor = True
            Dim f As FImportLicense
            Dim LicMsg As String = ""

            f = New FImportLicense()
            f.DisplayLicenseImport(Me, m_cSyncLicense, LicMsg)

            f.Dispose()
            f = Nothing


            LoadLicenseDisplay(LicMsg)
        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            Me.Enabled = True
            Me.UseWaitCursor = False
            cSPI.SPI_RoutinePop(RoutineId)
        End Try

    End Sub

    ''' <summary>
    ''' DisplayLicenses6 builds the list before ShowDialog raises Load, so this auto-size works on
    ''' columns that are already filled.
    ''' </summary>
    Private Sub FSPILicense_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim cwtop As New ObteLix.SPIForms(cSPI)
        cwtop.lvwAutoSizeColumns(listLicenses, True, False, Nothing)
    End Sub

    ''' <summary>
    ''' Copies a machine's SID from the matching server item in the shared server set, creating and
    ''' initializing that set on first use. Errors are attached and rethrown, so they reach the
    ''' caller's Catch in DisplayLicenses6, which then skips showing the dialog.
    ''' </summary>
    Private Sub UpdateSID(ByVal Machine As SPI_ActiveMachine, ByRef LocalServerSet As QuaroTo.SPIServerSet)
        Dim RoutineId As Integer
        Dim srvItem As QuaroTo.SPIServerItem

        Try
            RoutineId = cSPI.SPI_RoutinePush("FSPILicense.UpdateSID", -2)

            ' A machine that already has a SID needs no lookup and does not force the server set
            ' to be created.
            If Len(Machine.SID) > 0 Then Exit Sub

            If LocalServerSet Is Nothing Then
                LocalServerSet = New QuaroTo.SPIServerSet(cSPI, SyncLicense.AgentSet, SyncLicense.cAdoNet)
                LocalServerSet.Initialize(Nothing)
            End If
            ' The lookup uses only the computer name; the other two criteria are passed empty.
            srvItem = LocalServerSet.FindServer(Machine.ComputerName, "", "")
            If srvItem Is Nothing Then
                ' A missing server is logged and the SID stays empty, so the caller does not mark
                ' that summary pending.
                cSPI.cSPILog.InsertMsg("Failed to find SPIServerItem for computer=" & Machine.ComputerName, True, True)
            Else
                ' An empty SID on the server item is not copied, which leaves the machine
                ' unchanged.
                If Len(srvItem.SID) > 0 Then
                    Machine.SID = srvItem.SID
                End If
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")

            Throw

        Finally
            ' Runs on the early exit above and on the rethrow, so every push is matched by a pop.
            cSPI.SPI_RoutinePop(RoutineId)
        End Try
    End Sub
End Class
