' Shows a startup splash with an OEM-chosen background and the product version, fades it in by
' raising opacity each timer tick, and frees the image and timer on close.
Imports VB = Microsoft.VisualBasic
Public Class MigrateProSplash
	Inherits System.Windows.Forms.Form

	Const ModuleName As String = "MigrateProSplash"
    Private WithEvents FadeTimer As System.Windows.Forms.Timer

	Private Const FadeDuration As Integer = 1000 ' milliseconds
	Private Const FadeFrameDur As Integer = 250 ' milliseconds
	''' <summary>
	''' 250 / 1000 = 0.25 per tick, so a fade from 0 reaches full opacity on the fourth tick.
	''' </summary>
	Private Const FadeFramePct As Double = FadeFrameDur / FadeDuration
	Private Sub FSPISplash_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim nCallID As Integer

		Try
			nCallID = cSPI.SPI_RoutinePush("MigrateProSplash.FSPISplash_Load", MSG_TYPE.NONE)

			' Determine the correct splash screen image
            Dim sSplashFN As String = cSyncDBAccess.Tables.OEMInfo.Rows(0)("SplashFile").ToString
            ' The comparison ignores case, so "DEFAULT" or an empty name keeps the designer image.
            If StrComp(sSplashFN, "default", VB.CompareMethod.Text) <> 0 AndAlso Len(sSplashFN) > 0 Then
                Me.BackgroundImage = New System.Drawing.Bitmap(AppPath & sSplashFN)
            End If

            ' Output the version information to the form
            Version.Text = "Version " & SPI_ProductVersion()

            ' Clear the text that's displayed on the right-hand side
            ' of the startup screen
            LoadStatus.Text = ""

            ' Display startup screen
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' Display the error message and continue execution
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        ' Runs even after a load failure, since the Catch does not rethrow.
        cSPI.SPI_RoutinePop(nCallID)
	End Sub

	Private Sub FSPISplash_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		' Detached first so the form no longer references the bitmap when it is disposed.
		If Me.BackgroundImage IsNot Nothing Then
			Dim img As System.Drawing.Image = Me.BackgroundImage
			Me.BackgroundImage = Nothing
			img.Dispose()
		End If
		If Not FadeTimer Is Nothing Then
			FadeTimer.Stop()
			FadeTimer.Dispose()
			FadeTimer = Nothing
		End If
	End Sub

	Private Sub FadeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FadeTimer.Tick
		Try
			Dim Pct As Double = Opacity + FadeFramePct
			' For example, 0.75 + 0.25 = 1 clamps and stops the fade.
			If Pct >= 1 Then
				Opacity = 1
				FadeTimer.Stop()
			Else
				Opacity = Pct
			End If
		Catch ex As Exception
			' On failure, show the form fully rather than leave it partly transparent.
			Opacity = 1
			FadeTimer.Stop()
		End Try
	End Sub

End Class
