' Imports a license file chosen by the user and hands it to the SyncLicense object passed to
' DisplayLicenseImport. The import handler checks the file's encoding and content. It copies the
' current "PL" and "TL" rows of the Licenses table to "PL-1" and "TL-1" and saves the table. Only
' then does it pass the file text to GetLicenses. Whatever m_LicMsgs holds when the dialog closes
' goes back to the caller through the ByRef argument.
Option Explicit On
Option Strict On

Imports SPICommonLib
Imports System.IO

Public Class FImportLicense

#Region "Shared Variables"
    Private Const ModuleName As String = "FImportLicense"
    ''' <summary>
    ''' Written only through the GetLicenses call; it keeps its earlier value, Nothing on first
    ''' show, if the import stops before that call.
    ''' </summary>
    Private m_LicMsgs As String
    ''' <summary>
    ''' Set only by DisplayLicenseImport, and the import handler calls GetLicenses on it, so the
    ''' form has to be shown through that method.
    ''' </summary>
    Private m_cSyncLicense As SyncLicense
#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim pOpenFileDialog As OpenFileDialog
        Try
            pOpenFileDialog = New OpenFileDialog

            With pOpenFileDialog
                .Title = SPI_Msg(4161)
                Me.txtPath.Text = Trim(Me.txtPath.Text)
                ' An existing path is split into folder and file name so the dialog reopens at the
                ' previous choice.
                If Len(Me.txtPath.Text) > 0 Then
                    .InitialDirectory = cSPI.SPI_GetDirFromPath(Me.txtPath.Text)
                    .FileName = cSPI.SPI_GetFileFromPath(Me.txtPath.Text)
                End If
                .DefaultExt = ".lic"
                .Filter = "License Files (*.lic)|*.lic|All Files (*.*)|*.*"
                .FilterIndex = 0
                .CheckFileExists = True
                .CheckPathExists = True
                If .ShowDialog(Me) = DialogResult.OK Then
                    Me.txtPath.Text = .FileName
                End If
            End With

            pOpenFileDialog.Dispose()
            pOpenFileDialog = Nothing
        Catch exSys As System.Exception
            SyncLicense.cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", exSys)
        End Try

    End Sub

    ''' <summary>
    ''' Validation runs before the form is disabled; the Finally still restores the form and pops
    ''' the routine level on every exit, including the early returns.
    ''' </summary>
    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        Dim iLevel As Integer
        Dim MyLicChg As SyncDBLib.DBTables.LicensesRow
        Dim MyLic As SyncDBLib.DBTables.LicensesRow

        Dim m_cSPILicense As SPILicenseLib.SPILicense

        Dim LicFileContent As String

        Try
            iLevel = cSPI.SPI_RoutinePush("FImportLicense.cmdImport_Click")

            Me.txtPath.Text = Trim(Me.txtPath.Text)
            If Len(Me.txtPath.Text) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(4162))
                Me.txtPath.Focus()
                Exit Sub
            End If

            If Not File.Exists(Me.txtPath.Text) Then
                cSPI.SPIMsgBox(SPI_Msg(4163))
                Me.txtPath.Focus()
                Exit Sub
            End If

            ' The first read relies on default encoding detection. If the text does not begin with
            ' the XML marker "<?", the file is read again as UTF-16 (Encoding.Unicode), which
            ' covers such files saved without a byte-order mark.
            LicFileContent = File.ReadAllText(Me.txtPath.Text)
            If Not LicFileContent.StartsWith("<?") Then
                LicFileContent = File.ReadAllText(Me.txtPath.Text, System.Text.Encoding.Unicode)

            End If
            If Not LicFileContent.StartsWith("<?") Then
                cSPI.SPIMsgBox(SPI_Msg(4171))
                Me.txtPath.Focus()
                Exit Sub
            End If
            ' The public key must still be entity-escaped inside the element. A file whose "&lt;"
            ' and "&gt;" were turned back into "<" and ">" fails here.
            If LicFileContent.Contains("<PublicKey>&lt;RSAKeyValue&gt;") = False Then
                cSPI.SPIMsgBox("The file you specified is not properly encoded. If you were sent a license via a Zip file, extract and use that file instead. Your e-mail system may have altered your .lic file. ")
                Me.txtPath.Focus()
                Exit Sub
            End If

            ' SPILicense loads the text before any table change, so an exception from it reaches
            ' the Catch with nothing written to the database.
            m_cSPILicense = New SPILicenseLib.SPILicense(cSPI)
            m_cSPILicense.LoadLicenseString(LicFileContent)
            m_cSPILicense.Dispose()
            m_cSPILicense = Nothing

            Me.Enabled = False
            Me.UseWaitCursor = True

            ' Refilling makes the "PL" and "TL" lookups see stored rows; a missing source row
            ' leaves MyLicChg Nothing, and its property reads throw into the Catch.
            SyncLicense.cSyncDBAccess.DataAdapterFill(SyncLicense.cSyncDBAccess.Tables.Licenses)

            MyLicChg = SyncLicense.cSyncDBAccess.Tables.Licenses.FindBySerial("PL")

            ' The backup serial is the source serial plus "-1", so "PL" gives "PL-1". An existing
            ' backup row is overwritten in place; otherwise a new row with that serial is added.
            MyLic = SyncLicense.cSyncDBAccess.Tables.Licenses.FindBySerial("PL-1")
            If MyLic Is Nothing Then
                MyLic = SyncLicense.cSyncDBAccess.Tables.Licenses.NewLicensesRow
                With MyLic
                    .Flags = MyLicChg.Flags
                    .LastAlterDate = DateTime.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .License = MyLicChg.License
                    .Serial = MyLicChg.Serial & "-1"
                End With
                SyncLicense.cSyncDBAccess.Tables.Licenses.AddLicensesRow(MyLic)
            Else
                With MyLic
                    .Flags = MyLicChg.Flags
                    .LastAlterDate = DateTime.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .License = MyLicChg.License
                End With
            End If

            MyLicChg = SyncLicense.cSyncDBAccess.Tables.Licenses.FindBySerial("TL")

            MyLic = SyncLicense.cSyncDBAccess.Tables.Licenses.FindBySerial("TL-1")
            If MyLic Is Nothing Then
                MyLic = SyncLicense.cSyncDBAccess.Tables.Licenses.NewLicensesRow
                With MyLic
                    .Flags = MyLicChg.Flags
                    .LastAlterDate = DateTime.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .License = MyLicChg.License
                    .Serial = MyLicChg.Serial & "-1"
                End With
                SyncLicense.cSyncDBAccess.Tables.Licenses.AddLicensesRow(MyLic)
            Else
                With MyLic
                    .Flags = MyLicChg.Flags
                    .LastAlterDate = DateTime.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .License = MyLicChg.License
                End With
            End If

            ' Backups are saved before GetLicenses receives the file text, so "PL-1" and "TL-1"
            ' hold the values read when the table was filled for this import.
            SyncLicense.cSyncDBAccess.DataAdapterUpdate(SyncLicense.cSyncDBAccess.Tables.Licenses)

            m_cSyncLicense.GetLicenses(False, SyncLicense.cAdoNet.JetPath, SyncLicense.cAdoNet.SQLServerName, SyncLicense.cAdoNet.SQLDBName, 0, False, LicFileContent, m_LicMsgs)


            cSPI.SPIMsgBox(SPI_Msg(4164))
            Me.Close()
        Catch exSys As System.Exception
            SPI_AssertErrAttach(exSys)
            ' Any failure, including a rejected license string or a missing row, is reported to
            ' the user, and the form stays open for another attempt.
            cSPI.SPIMsgBox("An error occurred while attempting to import your license. " & vbNewLine & SPIException.SPI_ExceptionMessage(exSys))
        Finally
            Me.Enabled = True
            Me.UseWaitCursor = False
            cSPI.SPI_RoutinePop(iLevel)
        End Try
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the form closes, so LicMsgs is copied only after the import finished
    ''' or the user cancelled.
    ''' </summary>
    Public Sub DisplayLicenseImport(ByVal ParentForm As Form, _
                                    ByVal clsSyncLicense As SyncLicense, _
                                     ByRef LicMsgs As String)
        m_cSyncLicense = clsSyncLicense

        Me.ShowDialog(ParentForm)

        LicMsgs = m_LicMsgs

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'Explicit close OK!
        Me.Close()
    End Sub
End Class
