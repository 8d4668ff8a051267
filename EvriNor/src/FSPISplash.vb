Option Strict Off
Option Explicit On

Friend Class FSPISplash
  Inherits System.Windows.Forms.Form
  'This form displays a splash screen box with the product version and load status text.
  Private Const ModuleName As String = "FSPISyncSplash"

  'This Timer provides Fade-In functionality for the splash screen.
  Private WithEvents FadeTimer As System.Windows.Forms.Timer

  'These constants dictate the Fade-In animation speed.
  Private Const FadeDuration As Integer = 1000 ' ms, 1 second
  Private Const FadeFrameDur As Integer = 250 ' ms, update every 1/4 second
  ''' <summary>
  ''' Integer division with / yields a Double here, so each step is 250 / 1000 = 0.25, and four
  ''' ticks take opacity from 0 to fully opaque.
  ''' </summary>
  Private Const FadeFramePct As Double = (FadeFrameDur / FadeDuration)


  Private Sub FSPISplash_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    Dim FnRet As Integer
    Dim splashFile As String
    Try
      FnRet = cSPI.SPI_RoutinePush(ModuleName & ".FSPISplash_Load", -2) 'Puts the RoutineID on the stack
      Me.Icon = CType(MSPIDesktop.ResourceMgr.GetObject("EvriNorIcon"), System.Drawing.Icon)

      ' Row 0 must exist; an empty OEMInfo table throws, and the version and status lines are then
      ' left unset.
      splashFile = cSyncDBAccess.Tables.OEMInfo.Rows(0)("SplashFile").ToString()
      ' "default" matches in any case, and an empty name keeps the designer image too.
      If (StrComp(splashFile, "default", CompareMethod.Text) <> 0) AndAlso (Len(splashFile) > 0) Then
        'get from file.
        Me.BackgroundImage = New Bitmap(AppPath & splashFile)
      End If

      Version.Text = "Version " & SPI_ProductVersion()

      ' Changed default status to "" for locales other than en-US
      LoadStatus.Text = ""

      Application.DoEvents()
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try

    ' Runs outside the Try so the routine is popped even after an error.
    cSPI.SPI_RoutinePop(FnRet)
  End Sub

  Private Sub FSPISplash_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
    If Me.BackgroundImage IsNot Nothing Then
      Dim img As System.Drawing.Image = Me.BackgroundImage
      Me.BackgroundImage = Nothing
      img.Dispose()
    End If
    If Me.FadeTimer IsNot Nothing Then
      Me.FadeTimer.Stop()
      Me.FadeTimer.Dispose()
      Me.FadeTimer = Nothing
    End If
  End Sub

  Private Sub FadeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FadeTimer.Tick
    Try
      Dim opac As Double = Me.Opacity + FadeFramePct
      ' Clamps at 1 so opacity never overshoots and the timer stops.
      If (opac >= 1.0F) Then
        Me.Opacity = 1.0F
        Me.FadeTimer.Stop()
      Else
        Me.Opacity = opac
      End If
    Catch ex As Exception
      Me.Opacity = 1.0F
      Me.FadeTimer.Stop()
    End Try
  End Sub
End Class
