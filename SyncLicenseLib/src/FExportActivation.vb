' Lets the user pick a folder and writes an activation request file into it. The browse handler
' only fills the path box. The export handler checks that the folder exists, reloads the Licenses
' table, and saves the License text of the row with serial "TL" as SPIActivationRequest.lic in
' that folder. ExportRequest shows the form modally.
Option Explicit On
Option Strict On

Imports SPICommonLib
Imports System.IO

Public Class FExportActivation

#Region "Shared Variables"
    Private Const ModuleName As String = "FExportActivation"
#End Region

    ''' <summary>
    ''' The trimmed text seeds the dialog so it opens at the folder already typed; the box changes
    ''' only when the user confirms with OK.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim pFolderBrowseDialog As FolderBrowserDialog
        Try
            pFolderBrowseDialog = New FolderBrowserDialog

            With pFolderBrowseDialog
                .Description = SPI_Msg(4155)
                Me.txtPath.Text = Trim(Me.txtPath.Text)
                .SelectedPath = Me.txtPath.Text
                .ShowNewFolderButton = True
                If .ShowDialog(Me) = DialogResult.OK Then
                    Me.txtPath.Text = .SelectedPath
                End If
            End With

            pFolderBrowseDialog.Dispose()
            pFolderBrowseDialog = Nothing
        Catch exSys As System.Exception
            SyncLicense.cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", exSys)
        End Try
    End Sub

    ''' <summary>
    ''' Each early Exit Sub and any exception still pass through the outer Finally, which re-enables
    ''' the form and pops the routine level pushed at the start.
    ''' </summary>
    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        Dim iLevel As Integer
        Dim MyLic As SyncDBLib.DBTables.LicensesRow
        Try
            Try
                iLevel = cSPI.SPI_RoutinePush("FExportActivation.cmdExport_Click")
                Me.Enabled = False
                Me.UseWaitCursor = True

                Me.txtPath.Text = Trim(Me.txtPath.Text)
                If Len(Me.txtPath.Text) = 0 Then
                    cSPI.SPIMsgBox(SPI_Msg(4156))
                    Me.txtPath.Focus()
                    Exit Sub
                End If
                ' With the trailing backslash, the plain concatenation below names a file inside
                ' the folder, e.g. C:\Out becomes C:\Out\SPIActivationRequest.lic.
                Me.txtPath.Text = cSPI.SPI_BackslashAtEnd(Me.txtPath.Text)

                If Not Directory.Exists(Me.txtPath.Text) Then
                    cSPI.SPIMsgBox(SPI_Msg(4157))
                    Me.txtPath.Focus()
                    Exit Sub
                End If

                ' The table is refilled first so the lookup sees the stored row; with no "TL" row,
                ' MyLic is Nothing and reading License throws into the Catch.
                SyncLicense.cSyncDBAccess.DataAdapterFill(SyncLicense.cSyncDBAccess.Tables.Licenses)

                MyLic = SyncLicense.cSyncDBAccess.Tables.Licenses.FindBySerial("TL")

                System.IO.File.WriteAllText(txtPath.Text & "SPIActivationRequest.lic", MyLic.License)

                cSPI.SPIMsgBox(SPI_Msg(4158) _
                               & SPI_Msg(4159) _
                               & SPI_Msg(4160))
                ' Setting DialogResult closes the modal dialog and returns control to
                ' ExportRequest's caller.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub
            Catch exSys As System.Exception
                SPI_AssertNotify(exSys)
            End Try
        Finally
            Me.Enabled = True
            Me.UseWaitCursor = False
            cSPI.SPI_RoutinePop(iLevel)
        End Try
    End Sub

    Public Sub ExportRequest(ByVal ParentForm As Form)
        Me.ShowDialog(ParentForm)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'Explicit close OK!
        Me.Close()
    End Sub
End Class
