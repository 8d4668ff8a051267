' Shows a dialog where the user picks the folder used for lock files, and saves the choice as a
' control value through the database layer. GetLockFolder must be the entry point: it sets the
' product-specific icon and title, keeps the SPIAdoNet passed in, loads the current folder into
' the text box and shows the form modally. Continue runs LockFolderValidate, which normalizes the
' text and may warn about a local (non-UNC) path. Only a validated folder is written back before
' the form closes.
Imports Microsoft.Win32
Imports SPIDBLib
Imports SPICommonLib

Friend Class FSPIGetLockPath
#Region "Private variables"
    Const ModuleName As String = "FSPIGetLockPath"
    ''' <summary>
    ''' Assigned in GetLockFolder and used by Continue to save the folder, so GetLockFolder must run
    ''' before Continue is clicked.
    ''' </summary>
    Private clsAdoNet As SPIAdoNet
    ''' <summary>
    ''' Holds the normalized folder and keeps its value between calls, so GetLockFolder reads the
    ''' stored value only while this is still empty.
    ''' </summary>
    Private LockFolder As String
    ''' <summary>
    ''' The last local path the user chose to keep despite the warning, so clicking Continue again
    ''' with the same path does not repeat the prompt.
    ''' </summary>
    Private g_SharedPath As String
#End Region

#Region "FORM EVENTS"
    Private Sub cmdBrowsePath_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdBrowsePath.Click
        Try
            ' Prompt for Locks Folder
            ' tell user, why the browsing:
            Dim fdStartFolder As New FolderBrowserDialog
            fdStartFolder.Description = SPI_Msg(3282)
            fdStartFolder.SelectedPath = txtLockFolder.Text
            fdStartFolder.ShowNewFolderButton = True
            If fdStartFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Add a trailing backslash so a browsed path has the same form that validation
                ' produces.
                txtLockFolder.Text = cSPI.SPI_BackslashAtEnd(fdStartFolder.SelectedPath, "\")
            End If
            fdStartFolder.Dispose()
            fdStartFolder = Nothing
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
        End Try
    End Sub

    Private Sub cmdContinue_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdContinue.Click
        Dim Cancel_Renamed As Boolean
        LockFolderValidate(Cancel_Renamed)
        If Cancel_Renamed Then
            ' On cancel the text box shows the normalized path, not the text the user typed.
            txtLockFolder.Text = LockFolder
        Else
            ' Saved under the same "LockFolder" key that GetLockFolder reads.
            clsAdoNet.ControlValueSet("LockFolder", LockFolder, "", "")
            clsAdoNet = Nothing
            Me.Close()
        End If
    End Sub


#End Region

#Region "ROUTINES cmdContinue_Click"
    Private Sub LockFolderValidate(ByRef Cancel As Boolean)
        Dim ans As Integer

        LockFolder = Trim(txtLockFolder.Text)

        If Len(LockFolder) > 0 Then
            ' For example, " C:\Locks " is trimmed to "C:\Locks", becomes "C:\Locks\", and is then
            ' passed through SPI_UNCPath.
            LockFolder = cSPI.SPI_UNCPath(cSPI.SPI_BackslashAtEnd(LockFolder, "\"))
        Else
            ' Empty input falls back to the same default that GetLockFolder builds, without a
            ' trailing backslash.
            LockFolder = cSPI.SharedDataFolder & "\Example Vendor\" & cSPI.ProductName
        End If

        ' Paths that start with "\\" are accepted without a prompt; all other paths are checked
        ' against g_SharedPath.
        If Not Microsoft.VisualBasic.Left(LockFolder, 2) = "\\" Then
            ' The comparison ignores case, so "C:\LOCKS\" matches "c:\locks\".
            If LCase(LockFolder) <> LCase(g_SharedPath) Then
                ans = cSPI.SPIMsgBox(SPI_Msg(3685) & SPI_Msg(3283) & vbNewLine & vbNewLine & SPI_Msg(3284), MsgBoxStyle.YesNo, SPI_Msg(3285), MsgBoxResult.Cancel)
                ' Yes means the user wants to change the path, so the form stays open with focus
                ' on the text box.
                If ans = MsgBoxResult.Yes Then
                    txtLockFolder.Focus()
                    Cancel = True
                Else
                    g_SharedPath = LockFolder
                End If
            End If
        End If
    End Sub
#End Region

    Private Sub txtLockFolder_Enter(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtLockFolder.Enter
        txtLockFolder.SelectAll()
    End Sub

    Public Sub GetLockFolder(ByVal AdoNetClass As SPIAdoNet)
        Dim hTrace As Integer

        Try
            hTrace = cSPI.SPI_RoutinePush("FSPIGetLockPath.GetLockFolder", LogLevels.Normal_1)
            ' Define Differences Between product types
            Dim rm As New Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", Reflection.Assembly.GetExecutingAssembly)

            If cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro Then
                Me.Icon = CType(rm.GetObject("MigrateProIcon"), System.Drawing.Icon)
                Me.Text = "MigratePro"
            Else
                Me.Icon = CType(rm.GetObject("EvriNorIcon"), System.Drawing.Icon)
                Me.Text = "EvriNor"

            End If

            clsAdoNet = AdoNetClass

            If Len(LockFolder) = 0 Then
                LockFolder = cSPI.SharedDataFolder & "\Example Vendor\" & cSPI.ProductName

                ' The default built above is passed along with the key, and the result replaces
                ' it.
                LockFolder = clsAdoNet.ControlValueGet("LockFolder", LockFolder)

            End If
            txtLockFolder.Text = LockFolder
            ' Blocks until Continue closes the form or the user closes it.
            ShowDialog()

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            ' Pops the trace entry pushed at the start, even if an exception was raised.
            cSPI.SPI_RoutinePop(hTrace)
        End Try
    End Sub

    Private Sub FSPIGetLockPath_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "93")
            hlpevent.Handled = True
        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try
    End Sub
End Class
