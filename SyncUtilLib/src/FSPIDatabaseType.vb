' A modal dialog that lets the user choose between a Jet file database (.mdb) and a SQL Server
' database (.mdf), and hands the choice back through ByRef arguments. ChooseType loads the
' caller's values into the controls, filling in defaults where they are blank, and shows the form
' modally. It then copies four private fields back to the caller. Only Continue fills those fields
' with a valid choice. EnableControls runs after every text or option change to switch controls on
' or off, swap the path's extension and decide whether Continue is enabled.
Option Strict Off

Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class FSPIDatabaseType
	Inherits System.Windows.Forms.Form
	
	Const ModuleName As String = "FSPIDatabaseType"
	''' <summary>
	''' Holds "Jet", "SQL" or an empty string. ChooseType clears it before showing the form, so it
	''' only carries a type if Continue sets it.
	''' </summary>
	Private DBFormat As String
	Private DBSQLName As String
	Private DBSQLServer As String
	Private DBFilePath As String
	''' <summary>
	''' Guards against re-entry. EnableControls can rewrite txtDBPath.Text, which raises TextChanged
	''' and would otherwise call EnableControls again.
	''' </summary>
	Private InTextChange As Boolean
	
    Private Sub cmdBrowsePath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowsePath.Click
        Try

            Dim theFileDialog As New SaveFileDialog
            theFileDialog.Title = SPI_Msg(881)
            theFileDialog.FileName = txtDBPath.Text
            ' The file filter and default extension follow the selected type: index 0 is Jet
            ' (.mdb), and anything else uses the .mdf filter text from message 942.
            If optsDBType.CheckedIndex = 0 Then
                theFileDialog.DefaultExt = ".mdb"
                theFileDialog.Filter = "Jet/Access Database (*.mdb)|*.mdb|All Files (*.*)|*.*"
            Else
                theFileDialog.DefaultExt = ".mdf"
                theFileDialog.Filter = SPI_Msg(942)
            End If

            theFileDialog.FilterIndex = 0

            If theFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' If the user picks a file that already exists, it is made writable and deleted at
                ' once, so the chosen path names a file that does not yet exist. If the delete
                ' fails, message 882 is shown with the error number and description, and the path
                ' box is left unchanged.
                If System.IO.File.Exists(theFileDialog.FileName) Then
                    Try
                        VB.FileSystem.SetAttr(theFileDialog.FileName, VB.FileAttribute.Normal)
                        VB.FileSystem.Kill(theFileDialog.FileName)
                    Catch ex As Exception
                        cSPI.SPIMsgBox(SPI_Msg(882) & vbNewLine & SPI_Msg(883, VB.Err.Number.ToString) & vbNewLine & VB.Err.Description, VB.MsgBoxStyle.Critical, Reflection.Assembly.GetExecutingAssembly.GetName.Name, VB.MsgBoxResult.Cancel)
                        Me.Visible = True
                        theFileDialog.Dispose()
                        Return
                    End Try
                End If

                txtDBPath.Text = theFileDialog.FileName
                ' This applies the same cSPI.SPI_UNCPath conversion that ChooseType and Continue
                ' apply to the path.
                txtDBPath.Text = cSPI.SPI_UNCPath((txtDBPath.Text))
            End If
            theFileDialog.Dispose()
            theFileDialog = Nothing
        Catch ex As Exception
            cSPI.SPI_DebugNotify("", VB.MsgBoxStyle.Critical, True)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel empties all four results so the caller gets empty strings back. Closing the window
    ''' any other way returns an empty type too, which the caller takes as cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        DBFormat = ""
        DBSQLName = ""
        DBSQLServer = ""
        DBFilePath = ""
        Me.Close()
    End Sub

	
    Private Sub cmdContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdContinue.Click
        Dim SPIRC As Integer

        Try
            ' The handle from the push is popped in Finally, so push and pop stay paired even when
            ' validation throws.
            SPIRC = cSPI.SPI_RoutinePush("FSPIDatabaseType.cmdContinue_Click", -2)

            If VB.Len(txtDBPath.Text) = 0 Then
                cSPI.SPIMsgBox(SPI_Msg(4021), VB.MsgBoxStyle.OkOnly, "", VB.MsgBoxResult.Cancel)
                txtDBPath.Focus()
            ElseIf Not txtDBPath.Text.StartsWith("\\") AndAlso VB.Mid(txtDBPath.Text, 2, 1) <> ":" AndAlso Not System.IO.Path.IsPathRooted(txtDBPath.Text) Then
                cSPI.SPIMsgBox(SPI_Msg(4021), VB.MsgBoxStyle.OkOnly, "", VB.MsgBoxResult.Cancel)
                txtDBPath.Focus()
            ElseIf optsDBType.CheckedIndex = 0 Then
                ' The extension check ignores case, so "C:\Db\Sync.MDB" passes. "C:\Db\Sync.mdf"
                ' shows message 4022 and keeps the dialog open.
                If Not txtDBPath.Text.ToLower.EndsWith(".mdb") Then
                    cSPI.SPIMsgBox(SPI_Msg(4022), VB.MsgBoxStyle.OkOnly, "", VB.MsgBoxResult.Cancel)
                    txtDBPath.Focus()
                Else
                    DBFormat = "Jet"
                    DBFilePath = VB.Trim(txtDBPath.Text)
                    DBFilePath = cSPI.SPI_UNCPath(DBFilePath)
                    ' A Jet choice clears the server and database name, so the caller gets no
                    ' leftover SQL values.
                    DBSQLServer = ""
                    DBSQLName = ""
                    Me.Close()
                End If
            ElseIf optsDBType.CheckedIndex = 1 Then
                If Not txtDBPath.Text.ToLower.EndsWith(".mdf") Then
                    cSPI.SPIMsgBox(SPI_Msg(4023), VB.MsgBoxStyle.OkOnly, "", VB.MsgBoxResult.Cancel)
                    txtDBPath.Focus()
                Else
                    DBFormat = "SQL"
                    ' Name and server are not checked again here. EnableControls already keeps
                    ' Continue disabled while either one is blank.
                    DBSQLName = VB.Trim(txtSQLDBName.Text)
                    DBSQLServer = VB.Trim(txtSQLServerName.Text)
                    DBFilePath = cSPI.SPI_UNCPath(VB.Trim(txtDBPath.Text))
                    Me.Close()
                End If
            Else
                ' If neither option is checked, all results are cleared but the form stays open.
                DBFormat = ""
                DBSQLName = ""
                DBSQLServer = ""
                DBFilePath = ""
            End If
        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", VB.MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(SPIRC)
        End Try
    End Sub

    Public Sub ChooseType(ByRef DBType As String, ByRef DBName As String, ByRef DBServer As String, ByRef DBPath As String)
        Dim SPIRC As Integer

        Try

            SPIRC = cSPI.SPI_RoutinePush("FSPIDatabaseType.ChooseType", -2)
            Dim resources As New Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", Reflection.Assembly.GetExecutingAssembly)
            ' The window icon and title are chosen by product id, with the icon loaded from the
            ' executing assembly's SPIResources.
            If cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.MigratePro Then
                Me.Icon = CType(resources.GetObject("MigrateProIcon"), System.Drawing.Icon)
                Me.Text = "MigratePro"
            Else
                Me.Icon = CType(resources.GetObject("EvriNorIcon"), System.Drawing.Icon)
                Me.Text = "EvriNor"
            End If
            DBFormat = DBType
            DBSQLName = DBName
            DBSQLServer = DBServer
            DBFilePath = DBPath

            If VB.Len(DBSQLServer) > 0 Then
                txtSQLServerName.Text = DBSQLServer
            Else
                ' With no server passed in, the box is prefilled with the default from message
                ' 1080.
                txtSQLServerName.Text = SPI_Msg(1080)
            End If
            txtSQLDBName.Text = DBSQLName
            txtDBPath.Text = cSPI.SPI_UNCPath(DBFilePath)
            If VB.Len(txtDBPath.Text) = 0 Then
                ' An empty path defaults to a file named after the product, in a folder named
                ' after the product, under a fixed subfolder of the shared data folder. For
                ' example, product "Sync" gives ...\Sync\Sync.mdb.
                txtDBPath.Text = cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName & "\" & cSPI.ProductName & ".mdb"
            End If
            If VB.Len(txtSQLDBName.Text) = 0 Then
                txtSQLDBName.Text = cSPI.ProductName
            End If
            ' Any type other than "SQL", including an empty one, preselects Jet.
            If DBFormat = "SQL" Then
                optsDBType.CheckedIndex = 1
            Else
                optsDBType.CheckedIndex = 0
            End If
            ' This call makes the labels, the path's extension and the Continue state match the
            ' preselected type before the form appears.
            EnableControls()
            ' This reset is why the form returns an empty type unless Continue succeeds.
            DBFormat = ""
            Call Me.ShowDialog()
            ' The fields are copied back whatever way the dialog closed. If an exception occurs
            ' before this point, the ByRef arguments keep the values the caller passed in.
            DBType = DBFormat
            DBName = DBSQLName
            DBServer = DBSQLServer
            DBPath = DBFilePath

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", VB.MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(SPIRC)
        End Try
    End Sub
	
	
	
    Private Sub EnableControls()
        If InTextChange Then Return
        InTextChange = True
        If optsDBType.CheckedIndex = 0 Then
            lblDBPath.Text = SPI_Msg(3308)
            txtDBPath.Enabled = True
            cmdBrowsePath.Enabled = True
            txtSQLServerName.Enabled = False
            txtSQLDBName.Enabled = False
            ' Switching to Jet turns "C:\Db\Sync.mdf" into "C:\Db\Sync.mdb", comparing only the
            ' last four characters and ignoring case. The TextChanged this raises returns at once
            ' because of the guard.
            If VB.LCase(VB.Right(txtDBPath.Text, 4)) = ".mdf" Then txtDBPath.Text = VB.Left(txtDBPath.Text, VB.Len(txtDBPath.Text) - 4) & ".mdb"
            If VB.Len(txtDBPath.Text) = 0 Then
                cmdContinue.Enabled = False
            Else
                cmdContinue.Enabled = True
            End If
        Else
            lblDBPath.Text = SPI_Msg(3309)
            txtDBPath.Enabled = True
            cmdBrowsePath.Enabled = True
            txtSQLServerName.Enabled = True
            txtSQLDBName.Enabled = True
            ' Switching to SQL does the reverse swap, from .mdb to .mdf.
            If VB.LCase(VB.Right(txtDBPath.Text, 4)) = ".mdb" Then txtDBPath.Text = VB.Left(txtDBPath.Text, VB.Len(txtDBPath.Text) - 4) & ".mdf"
            ' For SQL, Continue stays disabled until the path, the server and the database name
            ' are all non-empty.
            If VB.Len(txtDBPath.Text) = 0 OrElse VB.Len(txtSQLServerName.Text) = 0 OrElse VB.Len(txtSQLDBName.Text) = 0 Then
                cmdContinue.Enabled = False
            Else
                cmdContinue.Enabled = True
            End If
        End If
        ' Each label is enabled or disabled along with its text box.
        lblDBPath.Enabled = txtDBPath.Enabled
        lblSQLServerName.Enabled = txtSQLServerName.Enabled
        lblSQLDBName.Enabled = txtSQLDBName.Enabled
        InTextChange = False
    End Sub
	
    Private Sub txtDBPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBPath.TextChanged
        EnableControls()
    End Sub

    Private Sub txtDBPath_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBPath.Enter
        txtDBPath.SelectAll()
    End Sub

    Private Sub txtSQLDBName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLDBName.TextChanged
        EnableControls()
    End Sub

    Private Sub txtSQLDBName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLDBName.Enter
        txtSQLDBName.SelectAll()
    End Sub

    Private Sub txtSQLServerName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLServerName.TextChanged
        EnableControls()
    End Sub

    Private Sub txtSQLServerName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLServerName.Enter
        txtSQLServerName.SelectAll()
    End Sub

    Private Sub optsDBType_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optsDBType.ValueChanged
        EnableControls()
    End Sub

    Private Sub FSPIDatabaseType_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            ' F1 opens help topic 91 in cSyncCommon.HelpNamespace. Setting Handled stops the
            ' default help handling from running as well.
            Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, Windows.Forms.HelpNavigator.TopicId, "91")
            hlpevent.Handled = True
        Catch ex As Exception
            MSPISyncUtil.AssertDebugNotify(ex)
        End Try
    End Sub
End Class
