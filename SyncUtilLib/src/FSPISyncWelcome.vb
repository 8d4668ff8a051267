' Shows a small status form for a database upgrade, copy or creation. The module-level UtilDialog
' value selects its title and message. The Load handler sets the icon and a general title, then
' calls SetMessage, which replaces both for the three known dialog kinds. The Cancel button only
' sets the shared CancelRequested flag. SetMessage clears that flag, so each call starts a new
' cancellable step.
Imports SPICommonLib

Friend Class FSPISyncWelcome
    Const ModuleName As String = "FSPISyncWelcome"

    ''' <summary>
    ''' With an empty Msg, the text is chosen by UtilDialog, and a value other than the three
    ''' constants leaves the label empty. With a non-empty Msg, the form height is cut to the Cancel
    ''' button's top, which pushes the button out of view.
    ''' </summary>
    Public Sub SetMessage(Optional ByVal Msg As String = "")
        CancelRequested = False
        If Len(Msg) = 0 Then
            Select Case UtilDialog
                Case UtilDialog_UpgradeDB
                    Text = String.Format(SPI_Msg(3304), cSPI.ProductName)
                    Msg = SPI_Msg(914)

                    Cursor = Cursors.AppStarting
                Case UtilDialog_CopyDB
                    Text = String.Format(SPI_Msg(3305), cSPI.ProductName)
                    Msg = SPI_Msg(916)
                    Cursor = Cursors.AppStarting
                Case UtilDialog_CreateDB
                    Text = String.Format(SPI_Msg(3306), cSPI.ProductName)
                    Msg = SPI_Msg(918)
                    Cursor = Cursors.AppStarting
            End Select
        Else
            Height = cmdCancel.Location.Y
        End If
        WelcomeMsg.Text = Msg
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
        ' Only sets the flag; code that reads CancelRequested must decide when to stop.
        CancelRequested = True
    End Sub

    Private Sub FSPISyncWelcome_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Dim hTrace As Integer

        Try
            hTrace = cSPI.SPI_RoutinePush("FSPISyncWelcome.FSPISyncWelcome_Load", LogLevels.Normal_1)

            ' Define Differences Between product types
            Dim rm As New Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", Reflection.Assembly.GetExecutingAssembly)

            If cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro Then
                Me.Icon = CType(rm.GetObject("MigrateProIcon"), System.Drawing.Icon)
                Me.Text = "MigratePro"
            Else
                Me.Icon = CType(rm.GetObject("EvriNorIcon"), System.Drawing.Icon)
                Me.Text = "EvriNor"

            End If


            WelcomeMsg.Text = ""
            lblMsg2.Text = ""
            ' This title remains only when UtilDialog matches none of the cases in SetMessage.
            Text = String.Format(SPI_Msg(3307), cSPI.ProductName)
            SetMessage()

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(hTrace)
        End Try
    End Sub

    Private Sub FSPISyncWelcome_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' Keeps the Cancel button centred using integer division; for example, a width of 400 and
        ' a button width of 100 give Left = 150.
        cmdCancel.Left = ((Width - cmdCancel.Width) \ 2)
    End Sub

End Class
