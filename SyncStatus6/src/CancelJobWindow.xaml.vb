Option Strict On
Option Explicit On

Imports System.Windows

''' <summary>
''' CancelJob for SyncWorks
''' </summary>
''' <remarks></remarks>
Public Class CancelJobWindow
    Inherits System.Windows.Window

    Private Const ModuleName As String = "SPICancelJob"

    Private m_OKClicked As Boolean

    ''' <summary>
    ''' Call this function to show the dialog.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function GetUserResponse(ByRef IsMonitor As Boolean) As SyncCancelChoices
        Dim lPopHandle As Integer

        Try
            lPopHandle = cSPI.SPI_RoutinePush("SPICancelJob.GetUserResponse", -2)

            Me.Icon = frmEntStatus.Icon
            ' ShowDialog throws on a window that is already visible.
            Me.Hide()

            ' Hidden, unlike Collapsed, keeps the option's space, so the layout does not shift.
            If IsMonitor Then
                'Skip not available for Monitors because there is no next step
                optSkipRelation.Visibility = Visibility.Hidden
                optCancelJob.Content = SPI_Msg(2139)
            End If

            'Set control tags
            If Not IsMonitor Then optSkipRelation.Tag = SyncCancelChoices.CancelSkipStep
            optCancelJob.Tag = SyncCancelChoices.CancelSkipJob
            optNoCancel.Tag = SyncCancelChoices.IgnoreRequest

            'Display the UI.  Returns after user closes the dialog
            Me.ShowDialog()

            'Determine what the user clicked
            If m_OKClicked Then
                ' Cancel is checked before Skip. When Skip is hidden it cannot be checked, since
                ' optNoCancel starts checked.
                If optCancelJob.IsChecked Then Return SyncCancelChoices.CancelSkipJob
                If optSkipRelation.IsChecked Then Return SyncCancelChoices.CancelSkipStep
                ' This covers optNoCancel and the case where no option is checked.
                Return SyncCancelChoices.IgnoreRequest
            Else
                'User closed the dialog without clicking OK
                Return SyncCancelChoices.IgnoreRequest
            End If

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(lPopHandle)
        End Try
    End Function

    ''' <summary>
    ''' Handles click on OK button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        ' Closing from the title bar leaves this False, which GetUserResponse treats as
        ' IgnoreRequest.
        m_OKClicked = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Perform UI updates immediately after Window is initialized.  Replace ProMonitorD icon if
    ''' ProMonitorD is running.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SPICancelJob_Initialized(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Initialized
        Dim lPopHandle As Integer
        Try
            lPopHandle = cSPI.SPI_RoutinePush("SPICancelJob.SPICancelJob_Initialized", -2)

            ' The icon is replaced only for the ProMonitorD product. For other products the window
            ' keeps its icon.
            If cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.ProMonitorD Then
                Dim rUri As New System.Uri("pack://application:,,,/SyncStatusD;component/Resources/MProSyncStatusD.ico", UriKind.RelativeOrAbsolute)
                'UI will fail quietly if icon is not found so we don't have to be too careful here
                Me.Icon = System.Windows.Media.Imaging.BitmapFrame.Create(rUri)
            End If

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(lPopHandle)
        End Try
    End Sub
End Class
