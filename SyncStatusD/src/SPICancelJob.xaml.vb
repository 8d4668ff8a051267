Imports System.Windows
Imports SPICommonLib

Partial Public Class SPICancelJob
    Private Const ModuleName As String = "SPICancelJob"
    ''' <summary>
    ''' Set only by btnOK_Click, so closing the window any other way leaves it False and makes
    ''' GetUserResponse answer IgnoreRequest.
    ''' </summary>
    Dim m_OKClicked As Boolean

    ''' <summary>
    ''' Blocks on a modal ShowDialog until the window closes, then maps the checked option to a
    ''' choice; in monitor mode the skip-step option is hidden and its Content text replaced.
    ''' </summary>
    Friend Function GetUserResponse(ByRef IsMonitor As Boolean) As SyncCancelChoices
        Dim LoopCounter As Integer
        Try
            ' The matching pop sits in Finally, so it runs on every Return and on exceptions.
            LoopCounter = cSPI.SPI_RoutinePush("SPICancelJob.GetUserResponse", -2)
            ' Runs after Initialized has fired, so it replaces any icon set there.
            Me.Icon = frmEntStatus.Icon
            Me.Hide()

            If IsMonitor Then
                optSkipRelation.Visibility = System.Windows.Visibility.Hidden
                optCancelJob.Content = SPI_Msg(2139)
            End If
            If False = IsMonitor Then optSkipRelation.Tag = SyncCancelChoices.CancelSkipStep
            optCancelJob.Tag = SyncCancelChoices.CancelSkipJob
            optNoCancel.Tag = SyncCancelChoices.IgnoreRequest

            Me.ShowDialog()

            ' The checks go in order: cancel job, then skip step; the Else branch covers
            ' optNoCancel or nothing checked.
            If m_OKClicked Then
                If optCancelJob.IsChecked Then
                    Return SyncCancelChoices.CancelSkipJob
                ElseIf optSkipRelation.IsChecked Then
                    Return SyncCancelChoices.CancelSkipStep
                Else
                    Return SyncCancelChoices.IgnoreRequest
                End If
            Else
                Return SyncCancelChoices.IgnoreRequest
            End If

        Catch ex As Exception
            Call SPI_AssertNotify(ex)
        Finally
            Call cSPI.SPI_RoutinePop(LoopCounter)
        End Try

    End Function

    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        m_OKClicked = True
        Me.Close()
    End Sub

    Private Sub SPICancelJob_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        Dim LoopCounter As Integer
        Dim iconLocation As Uri
        Try
            LoopCounter = cSPI.SPI_RoutinePush("SPICancelJob.SPICancelJob_Initialized", -2)
            ' Only the MPro product gets the packed resource icon here; other products keep the
            ' icon defined in the markup.
            If cSPI.SPI_ProductId = SPICommon.ProductIds.MPro Then
                iconLocation = New Uri("pack://application:,,,/SyncStatusD;component/Resources/MProSyncStatusD.ico", UriKind.RelativeOrAbsolute)
                Me.Icon = System.Windows.Media.Imaging.BitmapFrame.Create(iconLocation)
            End If

        Catch ex As Exception
            Call SPI_AssertNotify(ex)
        Finally
            Call cSPI.SPI_RoutinePop(LoopCounter)
        End Try

    End Sub

End Class
