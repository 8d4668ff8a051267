''' <summary>
''' A Windows Forms dialog for viewing and editing sync options on behalf of a SyncOptions object,
''' which Initialize must supply before the buttons, tabs or closing run. OK and Apply both save
''' through that object's SaveChanges, and OK closes the form only when the save reports success.
''' Changing tabs first asks the object to validate the current group, and returns to the group in
''' SyncOptions.LastPropGroup if validation fails. On closing, while Apply is still enabled and
''' confirmation is turned on, the user can save, discard or stay.
''' </summary>
Friend Class FSyncOptions
	Inherits System.Windows.Forms.Form
	
	Const ModuleName As String = "FSyncOptions"

	''' <summary>
	''' Set only by Initialize. The tab handler allows Nothing, but the button and closing handlers
	''' expect it to be set.
	''' </summary>
	Private PropClass As SyncOptions

    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        PropClass.SaveChanges()
    End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If PropClass.SaveChanges() Then
            Me.Close()
        End If
	End Sub
	
	Private Sub FSyncOptions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		Dim intRtnVal As Integer
		
		' Runs before the prompt, so it happens even when the close is then cancelled.
		PropClass.MonitorFormChange(IntPtr.Zero)

        ' An enabled Apply button is treated as a sign of unsaved edits. The prompt appears only
        ' when the optConfirmCancel setting is also on.
        If (cmdApply.Enabled) And (SyncOptions.cSyncCommon.optConfirmCancel) Then

            intRtnVal = MsgBox(SPI_Msg(807) & SPI_Msg(808), MsgBoxStyle.YesNoCancel)

            ' Yes saves, and keeps the form open if the save fails. No lets the close go ahead
            ' without saving. Cancel stops the close.
            If intRtnVal = MsgBoxResult.Yes Then
                If Not PropClass.SaveChanges() Then
                    e.Cancel = True
                End If
            ElseIf intRtnVal = MsgBoxResult.Cancel Then
                e.Cancel = True
            End If
        End If

    End Sub
	
	Private Sub FSyncOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim PI As Integer
		
        Try
            'Set load tracking variable
            PI = cSPI.SPI_RoutinePush(ModuleName & "." & "FSyncOptions_Load", -2)

            Dim rm As New System.Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".SPIResources", Reflection.Assembly.GetExecutingAssembly())

            If cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.MigratePro Then
                Me.Icon = CType(rm.GetObject("MigratePro_Icon"), System.Drawing.Icon)
            Else
                Me.Icon = CType(rm.GetObject("EvriNorIcon"), System.Drawing.Icon)
            End If

            Me.Text = String.Format(SPI_Msg(3997), cSPI.ProductName)

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            'Clean up
            cSPI.SPI_RoutinePop(PI)
        End Try
		
	End Sub
	
	Public Sub Initialize(ByRef CallingClass As SyncOptions)
		PropClass = CallingClass
	End Sub
	
	Private Sub TabStrip_SelectedTabChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles TabStrip.SelectedTabChanged
		If (Not PropClass Is Nothing) Then
			If (TabStrip.SelectedTab.Index <> SyncOptions.LastPropGroup) Then
				If (Not PropClass.ValidProperties(IntPtr.Zero, False)) Then
					TabStrip.SelectedTab = TabStrip.Tabs.Item(SyncOptions.LastPropGroup)
				Else
					' The tab index is cast straight to PropGroups, so tab order must match the
					' enum values.
					PropClass.DisplayProperties(CType(TabStrip.SelectedTab.Index, SyncOptions.PropGroups))
				End If
			End If
		End If
	End Sub
	
	Private Sub FSyncOptions_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
		Try
			' Help opens only when a topic id is set. Otherwise the event stays unhandled and
			' default help processing continues.
			If Len(SyncOptions.HelpTopicId) > 0 Then
				System.Windows.Forms.Help.ShowHelp(Me, SyncOptions.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, SyncOptions.HelpTopicId)
				hlpevent.Handled = True
			End If
		Catch ex As Exception
			SyncOptions.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
	End Sub
	
	''' <summary>
	''' Same as the form-level handler, so help requested over the tab strip opens the same topic.
	''' </summary>
	Private Sub TabStrip_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles TabStrip.HelpRequested
		Try
			If Len(SyncOptions.HelpTopicId) > 0 Then
				System.Windows.Forms.Help.ShowHelp(Me, SyncOptions.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, SyncOptions.HelpTopicId)
				hlpevent.Handled = True
			End If
		Catch ex As Exception
			SyncOptions.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
		End Try
    End Sub

End Class
