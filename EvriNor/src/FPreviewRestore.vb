' Modal dialog that asks whether to preview a restore now, run a preview restore, or cancel, and
' hands that choice back to its caller. PreviewRestore sets the default selections, blocks on
' ShowDialog, then returns UserChoice. The OK and Cancel handlers set UserChoice before closing
' the form. Two option groups are kept mutually exclusive by their ValueChanged handlers.
#Region "Imports statements"
Imports Microsoft.VisualBasic.Compatibility
Imports System.Diagnostics
#End Region

Friend Class FPreviewRestore
	Inherits System.Windows.Forms.Form
	
	Const ModuleName As String = "FArchiveRuleInterval"
	
	''' <summary>
	''' Holds a PreviewRestoreParentOptions value for PreviewRestore to read after the dialog
	''' closes; if the form is closed without OK or Cancel it keeps its previous value, zero on
	''' first use.
	''' </summary>
	Dim UserChoice As Integer
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		UserChoice = PreviewRestoreParentOptions.Cancel
		Me.Close()
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
        ' Any checked item in the Preview Now group wins; only when that group is cleared does the
        ' DataValue of the other group's checked item decide between Run and Cancel.
        If optsPreviewNow.CheckedIndex <> -1 Then
            ' Caller is performing a restore ON-THE-FLY
            UserChoice = PreviewRestoreParentOptions.PreviewNow
        ElseIf CStr(optsPreview.CheckedItem.DataValue) = "Run" Then
            ' Caller wants to issue a preview restore
            UserChoice = PreviewRestoreParentOptions.Run
        Else
            UserChoice = PreviewRestoreParentOptions.Cancel
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' If an exception is caught, the result is never assigned, so the function returns zero.
    ''' </summary>
    Public Function PreviewRestore() As Integer

        Dim iFuncDepth As Integer

        Try

            iFuncDepth = SPIMsgManager.cSPI.SPI_RoutinePush("FArchiveRuleInterval.PreviewRestore", MsgInfoType.Trace)

            ' Set default selection
            optsPreviewNow.CheckedIndex = PreviewRestoreMODE.PreviewNow
            optsPreview.CheckedIndex = PreviewRestoreMODE.Never

            Me.ShowDialog()

            PreviewRestore = UserChoice

        Catch exErr As Exception
            MSPIDesktop.AssertDebugNotify(exErr, "", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
        End Try

        ' The pop sits after the Try block so the trace depth pushed above is balanced even when
        ' an exception was caught.
        SPIMsgManager.cSPI.SPI_RoutinePop(iFuncDepth)

    End Function

    Private Sub FPreviewRestore_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Use the same icon as the Desktop
            Me.Icon = MSPIDesktop.fDesktop.Icon

            ' Set the tooltip state (per global settings). 
            Me.ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
        End Try
    End Sub

    Private Sub optsPreviewNow_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optsPreviewNow.ValueChanged
        ' If the user selected "Preview Now", unselect the "preview" option

        If Not optsPreviewNow.CheckedItem Is Nothing Then
            ' The guard on CheckedItem means clearing a group with -1 never makes its own handler
            ' clear the other group back.
            optsPreview.CheckedIndex = -1
        End If
    End Sub

    Private Sub optsPreview_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optsPreview.ValueChanged
        ' If the user selected "preview", then deselect the "preview now" option
        If Not optsPreview.CheckedItem Is Nothing Then
            optsPreviewNow.CheckedIndex = -1
        End If
    End Sub

    Private Sub FPreviewRestore_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            ' Opens topic "0" in the desktop's help namespace; Handled stops the default help
            ' handling.
            Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            hlpevent.Handled = True
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly)
        End Try
    End Sub
End Class
