Imports SPICommonLib.SharedObj
Imports System.Data.SqlClient
Imports SPICommonLib.SPIException
Imports ADOX
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Throughout the form, option index 0 means a Jet .mdb file and index 1 means SQL Server with an
''' .mdf data file.
''' </summary>
Friend Class FSPIDatabaseOpen2
	Inherits System.Windows.Forms.Form
	'********************************************************************************************************************
	'Name:          FSPIDatabaseOpen2
	'
	'Description:   Screen used to Open/Create SPI Products (EvriNor, Sure Trac, etc) databases & Set database options
	'***************************************************************************************************************

	Private Const ModuleName As String = "FSPIDatabaseOpen2"

	''' <summary>
	''' Set to True by CreateNewDB and to False by OpenExistingDB before the form is shown. It picks
	''' the browse dialog, whether the path box is usable for SQL, what Continue does and which help
	''' topic opens.
	''' </summary>
	Private CreatingNewDB As Boolean

	Private Sub cmdBrowsePath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowsePath.Click
		If CreatingNewDB Then
			'user wants to create a new database.  Prompt the user to tell us where the new database go. Only make sure they
			' enter a directory and the file does not already exist
			NewDBPathCreate()
		Else
			'user wants to open a database.  The user must choose the existing database file via a common dialog "Open"
			NewDBPathExisting()
		End If

		' Re-derives the enabled state from the path the dialog may have changed, since Continue
		' depends on it.
		EnableControls()

	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

		' Both fields are emptied so that after the modal dialog returns, the shared state holds
		' no database choice.
		MSPISyncUtil.cAdoNet.JetPath = String.Empty
		MSPISyncUtil.cAdoNet.SQLDBName = String.Empty

		Me.Close()


	End Sub

	Private Sub cmdContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdContinue.Click
		Dim PathLen As Integer
		Dim lngStartCat As Integer

		Try
			' The value returned here is handed to SPI_RoutinePop in Finally, so every way out,
			' including Exit Try and Exit Sub, goes through the pop.
			lngStartCat = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDatabaseOpen2.cmdContinue_Click", -2)

			'use has made all choices.  We just need to launch the appropriate methods given the options
			txtDBPath.Text = Trim(txtDBPath.Text)
			' The path is converted before validation, so the checks below and SaveConnectionInfo
			' all see the converted form.
			txtDBPath.Text = SPIMsgManager.cSPI.SPI_UNCPath(txtDBPath.Text)

			If Not CreatingNewDB AndAlso optsOpenType.CheckedIndex = 1 Then
				' An existing SQL Server database is opened by server and name: the greyed path box isn't used.
			ElseIf Len(txtDBPath.Text) = 0 Then
				SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4021))
				txtDBPath.Focus()
				Exit Try
			Else
				' A path has to be either UNC (\\server\...), start with a drive letter (C:...) or be rooted
				' on this machine (/...). A bare name such as Sync.mdb is rejected.
				If Not txtDBPath.Text.StartsWith("\\") Then
					' Mid takes the second character, so "C:\Data\Sync.mdb" passes on its colon
					' and "\Data\Sync.mdb" passes as rooted, while "Sync.mdb" fails both tests.
					If Mid(txtDBPath.Text, 2, 1) <> ":" AndAlso Not System.IO.Path.IsPathRooted(txtDBPath.Text) Then
						SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4021))
						txtDBPath.Focus()
						Exit Try
					End If
				End If
				' The extension test ignores case through ToLower: for index 1, "D:\Db\Sync.MDF"
				' passes and "D:\Db\Sync.mdb" is refused.
				If optsOpenType.CheckedIndex = 0 Then
					If Not txtDBPath.Text.ToLower.EndsWith(".mdb") Then
						SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4022))
						txtDBPath.Focus()
						Exit Try
					End If
				Else
					If Not txtDBPath.Text.ToLower.EndsWith(".mdf") Then
						SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4023))
						txtDBPath.Focus()
						Exit Try
					End If
				End If

			End If

            ' From here on the code reads JetPath, SQLServerName and SQLDBName from cAdoNet, not
            ' from the text boxes.
            MSPISyncUtil.cAdoNet.SaveConnectionInfo(txtDBPath.Text, Trim(txtSQLServerName.Text), Trim(txtSQLDBName.Text))


            If CreatingNewDB Then
                'user wants to create a new database
                If optsOpenType.CheckedIndex = 0 Then
                    ' A Jet choice leaves SQLDBName empty, as the open-Jet branch below also does.
                    MSPISyncUtil.cAdoNet.SQLDBName = ""
                    MSPISyncUtil.UserMethod = MSPISyncUtil.DatabaseMethod.CreateNewJet
                    ' An existing file at the target is deleted first, because the ADOX
                    ' Catalog.Create call fails on a file that already exists. If deletion fails,
                    ' the fields are cleared and Exit Sub skips Close, so the form stays open.
                    If System.IO.File.Exists(MSPISyncUtil.cAdoNet.JetPath) Then
                        Try
                            Kill(MSPISyncUtil.cAdoNet.JetPath)
                        Catch ex As Exception
                            MsgBox(SPIMsgManager.SPI_Msg(3223) & SPICommonLib.SPIException.SPI_ExceptionMessage(ex))
                            MSPISyncUtil.cAdoNet.JetPath = String.Empty
                            MSPISyncUtil.cAdoNet.SQLDBName = String.Empty
                            Exit Sub
                        End Try
                    End If

                    Try
                        ' Pooling is switched on only around the Create call.
                        MSPISyncUtil.cAdoNet.ConnectionPooling = True
                        Dim db As Catalog
                        db = New Catalog
                        ' Catalog.Create writes a new empty Jet database file using the connection
                        ' string that cAdoNet builds from the saved info.
                        db.Create(MSPISyncUtil.cAdoNet.DBConnString)
                        db = Nothing
                        MSPISyncUtil.cAdoNet.ConnectionPooling = False
                    Catch theErr As Exception
                        MsgBox(SPIMsgManager.SPI_Msg(3224) & SPICommonLib.SPIException.SPI_ExceptionMessage(theErr))
                        MSPISyncUtil.cAdoNet.JetPath = String.Empty
                        MSPISyncUtil.cAdoNet.SQLDBName = String.Empty
                        Exit Sub
                    End Try

                Else
                    If optsOpenType.CheckedIndex = 1 Then
                        MSPISyncUtil.UserMethod = MSPISyncUtil.DatabaseMethod.CreateNewSQL

                        ' All three values must be non-empty; otherwise a message is shown and
                        ' Exit Sub leaves the form open without closing it.
                        If Len(MSPISyncUtil.cAdoNet.SQLServerName) > 0 _
                         AndAlso Len(MSPISyncUtil.cAdoNet.SQLDBName) > 0 _
                         AndAlso Len(txtDBPath.Text) > 0 Then


                            Dim strLogPath As String
                            strLogPath = Trim(txtDBPath.Text)
                            strLogPath = SPIMsgManager.cSPI.SPI_UNCPath(strLogPath)
                            ' The log file is named from the data file by replacing everything
                            ' from the last dot. For example, "D:\Db\Sync.mdf" gives PathLen 11,
                            ' keeps "D:\Db\Sync" and yields "D:\Db\Sync_Log.ldf". With no dot,
                            ' "_Log.ldf" is appended to the whole path.
                            PathLen = InStrRev(strLogPath, ".", -1, CompareMethod.Text)
                            If PathLen > 0 Then
                                strLogPath = Mid(strLogPath, 1, PathLen - 1) & "_Log.ldf"
                            Else
                                strLogPath = txtDBPath.Text & "_Log.ldf"
                            End If

                            Dim connBuilder As New System.Data.SqlClient.SqlConnectionStringBuilder()
                            ' The connection uses the login of the database layer on Master, so
                            ' CREATE DATABASE runs there.
                            connBuilder.ConnectionString = (New SPIDBLib.SPIAdoNet(cSPI) With {.SQLServerName = MSPISyncUtil.cAdoNet.SQLServerName, .SQLDBName = "Master"}).DBConnString
                            ' The server is set explicitly from cAdoNet, whatever data source the
                            ' built connection string carried.
                            connBuilder.DataSource = MSPISyncUtil.cAdoNet.SQLServerName
                            Dim sqlConn As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(connBuilder.ConnectionString)
                            sqlConn.Open()

                            ' Closing brackets are doubled for the bracketed identifier, and
                            ' quotes for the string literals. For a name O'Brien]X this gives
                            ' [O'Brien]]X] and 'O''Brien]X'.
                            Dim dbIdent As String = Replace(MSPISyncUtil.cAdoNet.SQLDBName, "]", "]]")
                            Dim dbLiteral As String = Replace(MSPISyncUtil.cAdoNet.SQLDBName, "'", "''")
                            Dim dataPathLiteral As String = Replace(MSPISyncUtil.cAdoNet.JetPath, "'", "''")
                            Dim logPathLiteral As String = Replace(strLogPath, "'", "''")

                            Dim sq As String

                            ' The data file comes from JetPath and the log file from the derived
                            ' log path. The logical log name is the database name plus "_log".
                            ' SIZE values without a unit are megabytes in SQL Server.
                            sq = "CREATE DATABASE [" & dbIdent & "] " _
                              & "ON PRIMARY (NAME = '" & dbLiteral & "', FILENAME = '" & dataPathLiteral & "', " _
                              & "SIZE = 10, FILEGROWTH = 20MB) " _
                              & "LOG ON (NAME = '" & dbLiteral & "_log', FILENAME = '" & logPathLiteral & "', " _
                              & "SIZE = 2, FILEGROWTH = 10%) COLLATE SQL_Latin1_General_CP1_CI_AS"

                            ' On success, the connection is disposed and control falls through to
                            ' Close with UserMethod already CreateNewSQL. On failure, the error is
                            ' attached, the connection disposed and the exception rethrown to the
                            ' outer Catch, which skips Close.
                            Try
                                Dim cmd As New System.Data.SqlClient.SqlCommand(sq, sqlConn)
                                cmd.ExecuteNonQuery()
                                sqlConn.Dispose()
                                sqlConn = Nothing
                            Catch ex As Exception
                                SPIMsgManager.SPI_AssertErrAttach(ex)
                                sqlConn.Dispose()
                                Throw ex
                            End Try
                        Else
                            MsgBox("You must specify a SQL Server database name and path. ")
                            Exit Sub
                        End If
                    End If
                End If
            Else
                ' Opening an existing database creates nothing; only UserMethod is set. An index
                ' other than 0 or 1 leaves UserMethod unchanged.
                If optsOpenType.CheckedIndex = 0 Then
                    MSPISyncUtil.cAdoNet.SQLDBName = ""
                    MSPISyncUtil.UserMethod = MSPISyncUtil.DatabaseMethod.OpenExistingJet
                Else
                    If optsOpenType.CheckedIndex = 1 Then
                        MSPISyncUtil.UserMethod = MSPISyncUtil.DatabaseMethod.OpenExistingSQL
                    End If
                End If
            End If

            'everything is ready so unload us so the caller will continue the processing
            Me.Close()


        Catch ex As Exception
            ' Unexpected errors are reported here, and the form stays open because Close was not
            ' reached.
            MSPISyncUtil.cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", ex)
        Finally

            SPIMsgManager.cSPI.SPI_RoutinePop(lngStartCat)

        End Try

    End Sub

    ''' <summary>
    ''' Shows a Save dialog seeded from the path box and writes the chosen file back to the box only
    ''' when the user presses OK. Cancelling the dialog leaves the box as it was after the defaults
    ''' below were applied.
    ''' </summary>
    Private Sub NewDBPathCreate()
        'there is not MSPIAgent.msp.  The user must choose what database they want any new changes written to
        Dim cmnDlg As SaveFileDialog
        Dim lngStartCat As Integer

        Try
            lngStartCat = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDatabaseOpen2.NewDBPathCreate", -2)

            cmnDlg = New SaveFileDialog
            cmnDlg.Title = SPIMsgManager.SPI_Msg(881)

            txtDBPath.Text = Trim(txtDBPath.Text)
            If Len(txtDBPath.Text) = 0 Then
                ' An empty box gets a default full file path under the shared data folder, named
                ' after the product.
                txtDBPath.Text = SPIMsgManager.cSPI.SharedDataFolder & "\BravaDor\" & SPIMsgManager.cSPI.ProductName & "\" & SPIMsgManager.cSPI.ProductName & ".mdb"
            End If

            txtDBPath.Text = SPIMsgManager.cSPI.SPI_UNCPath(txtDBPath.Text)

            'default a filename if not provided
            If VB.Right(txtDBPath.Text, 1) = "\" Then
                ' A folder path ending in "\" is completed with "<ProductName>.mdb", so the dialog
                ' always gets a directory and a file name to seed from.
                txtDBPath.Text = txtDBPath.Text & SPIMsgManager.cSPI.ProductName & ".mdb"
            End If
            'initial path must be valid directory
            cmnDlg.InitialDirectory = SPIMsgManager.cSPI.SPI_GetDirFromPath(txtDBPath.Text, True)
            'initial filename must be valid
            cmnDlg.FileName = SPIMsgManager.cSPI.SPI_GetFileFromPath(txtDBPath.Text)
            If optsOpenType.CheckedIndex = 0 Then
                cmnDlg.DefaultExt = ".mdb"
                cmnDlg.Filter = "Jet/Access Database (*.mdb)|*.mdb|All Files (*.*)|*.*"
            Else
                cmnDlg.DefaultExt = ".mdf"
                cmnDlg.Filter = SPIMsgManager.SPI_Msg(942)
            End If
            cmnDlg.FilterIndex = 0
            If cmnDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                'an existing jet database file is made writable here; Continue replaces it when it creates the database
                If optsOpenType.CheckedIndex = 0 AndAlso System.IO.File.Exists(cmnDlg.FileName) Then
                    Try
                        ' Clearing attributes such as read-only lets Continue delete the file
                        ' before it recreates it.
                        SetAttr(cmnDlg.FileName, FileAttribute.Normal)
                    Catch ex As Exception
                        SPIMsgManager.SPI_AssertErrAttach(ex)
                        SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(882) & vbCrLf _
                          & SPIMsgManager.SPI_Msg(883, CStr(Err.Number)) & vbCrLf _
                          & SPIMsgManager.cSPI.SPIErr_Description, MsgBoxStyle.Critical, Reflection.Assembly.GetExecutingAssembly.GetName.Name)
                        ' On failure, the error is shown and the method returns without changing
                        ' the path box, so the old path remains.
                        Me.Visible = True
                        Exit Sub
                    End Try
                End If

                txtDBPath.Text = cmnDlg.FileName
                txtDBPath.Text = SPIMsgManager.cSPI.SPI_UNCPath(txtDBPath.Text)
            End If

            cmnDlg.Dispose()
            cmnDlg = Nothing

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex)

        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(lngStartCat)
        End Try

    End Sub

    ''' <summary>
    ''' Works like NewDBPathCreate but with an Open dialog. CheckFileExists and CheckPathExists make
    ''' the dialog accept only an existing file, and the box is updated only on OK.
    ''' </summary>
    Private Sub NewDBPathExisting()
        'there is not MSPIAgent.msp.  The user must choose what database they want any new changes written to
        Dim cmnDlg As OpenFileDialog


        Try
            cmnDlg = New OpenFileDialog
            With cmnDlg
                .Title = SPIMsgManager.SPI_Msg(884)

                txtDBPath.Text = Trim(txtDBPath.Text)
                If Len(txtDBPath.Text) = 0 Then
                    ' The default here is the product folder ending in "\", which the next step
                    ' completes with "<ProductName>.mdb".
                    txtDBPath.Text = SPIMsgManager.cSPI.SharedDataFolder & "\BravaDor\" & SPIMsgManager.cSPI.ProductName & "\"
                End If

                txtDBPath.Text = SPIMsgManager.cSPI.SPI_UNCPath(txtDBPath.Text)

                'default a filename if not provided
                If VB.Right(txtDBPath.Text, 1) = "\" Then
                    txtDBPath.Text = txtDBPath.Text & SPIMsgManager.cSPI.ProductName & ".mdb"
                End If
                'initial path must be valid directory
                .InitialDirectory = SPIMsgManager.cSPI.SPI_GetDirFromPath(txtDBPath.Text, True)
                'initial filename must be valid
                .FileName = SPIMsgManager.cSPI.SPI_GetFileFromPath(txtDBPath.Text)
                If optsOpenType.CheckedIndex = 0 Then
                    .DefaultExt = ".mdb"
                    .Filter = "Jet/Access Database (*.mdb)|*.mdb|All Files (*.*)|*.*"
                Else
                    .DefaultExt = ".mdf"
                    .Filter = SPIMsgManager.SPI_Msg(942)
                End If
                .FilterIndex = 0
                .CheckFileExists = True
                .CheckPathExists = True
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    txtDBPath.Text = .FileName
                    txtDBPath.Text = SPIMsgManager.cSPI.SPI_UNCPath(txtDBPath.Text)
                End If
            End With

            cmnDlg.Dispose()
            cmnDlg = Nothing
        Catch ex As Exception
            MSPISyncUtil.cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the enabled state of the controls and the Continue button from the option, the mode and
    ''' the box contents. It also rewrites the path extension to match the option.
    ''' </summary>
    Private Sub EnableControls()
        ' Rewriting txtDBPath.Text below raises TextChanged, which calls this method again. The
        ' static flag keeps its value between calls and makes that nested call return at once.
        Static ReEnter As Boolean

        If ReEnter Then Exit Sub
        ReEnter = True

        If optsOpenType.CheckedIndex = 0 Then
            lblDBPath.Text = SPIMsgManager.SPI_Msg(3308)
            txtDBPath.Enabled = True
            cmdBrowsePath.Enabled = True
            txtSQLServerName.Enabled = False
            txtSQLDBName.Enabled = False
            ' Switching to Jet turns a trailing .mdf, in any case, into .mdb, so "D:\Db\Sync.MDF"
            ' becomes "D:\Db\Sync.mdb". The SQL branch below does the reverse.
            If LCase(VB.Right(txtDBPath.Text, 4)) = ".mdf" Then
                txtDBPath.Text = VB.Left(txtDBPath.Text, Len(txtDBPath.Text) - 4) & ".mdb"
            End If
            ' For Jet, a non-empty path is the only requirement for Continue.
            If Len(txtDBPath.Text) = 0 Then
                cmdContinue.Enabled = False
            Else
                cmdContinue.Enabled = True
            End If
        Else
            If optsOpenType.CheckedIndex = 1 Then
                lblDBPath.Text = SPIMsgManager.SPI_Msg(3309)
                If CreatingNewDB Then
                    'when creating a new DB, we create teh DB here, when opening an exitsting DB, the user
                    ' must choose the path using a Common Dialog Control "Open"
                    txtDBPath.Enabled = True
                    cmdBrowsePath.Enabled = True

                    ' Creating a SQL database needs the data file path, the server and the name.
                    If (Len(txtDBPath.Text) = 0) OrElse (Len(txtSQLServerName.Text) = 0) OrElse (Len(txtSQLDBName.Text) = 0) Then
                        cmdContinue.Enabled = False
                    Else
                        cmdContinue.Enabled = True
                    End If

                Else
                    'Open Existing SQL DB:  The cmndlg.Path is used to choose the MDF path
                    txtDBPath.Enabled = False
                    cmdBrowsePath.Enabled = False

                    ' Opening an existing SQL database needs only the server and the name, since
                    ' the path box is disabled.
                    If Len(txtSQLServerName.Text) = 0 Or Len(txtSQLDBName.Text) = 0 Then
                        cmdContinue.Enabled = False
                    Else
                        cmdContinue.Enabled = True
                    End If
                End If

                txtSQLServerName.Enabled = True
                txtSQLDBName.Enabled = True
                If LCase(VB.Right(txtDBPath.Text, 4)) = ".mdb" Then
                    txtDBPath.Text = VB.Left(txtDBPath.Text, Len(txtDBPath.Text) - 4) & ".mdf"
                End If
            End If
        End If

        ' Each label follows the enabled state of its box.
        lblDBPath.Enabled = txtDBPath.Enabled
        lblSQLServerName.Enabled = txtSQLServerName.Enabled
        lblSQLDBName.Enabled = txtSQLDBName.Enabled

        ReEnter = False
    End Sub

	''' <summary>
	''' Prepares the form in open mode and shows it modally. The call returns after Continue or
	''' Cancel closes the form, leaving the outcome in MSPISyncUtil.UserMethod and cAdoNet.
	''' </summary>
	Public Sub OpenExistingDB()
        Dim lngStartCat As Integer

        Try
            Dim IMG As System.Resources.ResourceManager

            lngStartCat = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDatabaseOpen2.OpenExistingDB", -2)

            IMG = New Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", Reflection.Assembly.GetExecutingAssembly)
            If SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPI_PRODID_MIGRATEPRO Then
                Me.Icon = CType(IMG.GetObject("MigrateProIcon"), System.Drawing.Icon)
                Me.Text = "MigratePro"
            Else
                Me.Icon = CType(IMG.GetObject("EvriNorIcon"), System.Drawing.Icon)
                Me.Text = "EvriNor"
            End If

            CreatingNewDB = False
            ' This title replaces the product name set just above; only the icon from that step
            ' remains.
            Me.Text = String.Format(SPIMsgManager.SPI_Msg(3226), SPIMsgManager.cSPI.ProductName)
            txtDBPath.Text = MSPISyncUtil.cAdoNet.JetPath
            ' An empty stored path falls back to the default file under the shared data folder.
            If Len(txtDBPath.Text) = 0 Then
                txtDBPath.Text = SPIMsgManager.cSPI.SharedDataFolder & "\BravaDor\" & SPIMsgManager.cSPI.ProductName & "\" & SPIMsgManager.cSPI.ProductName & ".mdb"
            End If

            txtDBPath.Text = SPIMsgManager.cSPI.SPI_UNCPath(txtDBPath.Text)


            If Len(MSPISyncUtil.cAdoNet.SQLServerName) > 0 Then
                txtSQLServerName.Text = MSPISyncUtil.cAdoNet.SQLServerName
            Else
                ' Without a stored server, the server box is filled from a message-table default.
                txtSQLServerName.Text = SPIMsgManager.SPI_Msg(1080)
            End If

            txtSQLDBName.Text = MSPISyncUtil.cAdoNet.SQLDBName
            If Len(txtSQLDBName.Text) = 0 Then
                txtSQLDBName.Text = SPIMsgManager.cSPI.ProductName
            End If

            ' The option is derived from the stored state: a non-empty SQLDBName selects SQL
            ' Server, and an empty one selects Jet.
            If Len(MSPISyncUtil.cAdoNet.SQLDBName) > 0 Then
                optsOpenType.CheckedIndex = 1
            Else
                optsOpenType.CheckedIndex = 0
            End If

            ' Called before showing the form, so the initial enabled state matches the prefilled
            ' values.
            EnableControls()

            ShowDialog()

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex)

        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(lngStartCat)
        End Try

    End Sub

	''' <summary>
	''' Prepares the form in create mode and shows it modally. Unlike open mode, it relabels both
	''' options and puts no default into an empty path or database name box, so Continue stays
	''' disabled until those are filled.
	''' </summary>
	Public Sub CreateNewDB()
        Dim lngStartCat As Integer

        Try
            Dim IMG As System.Resources.ResourceManager

            lngStartCat = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDatabaseOpen2.CreateNewDB", -2)

            IMG = New Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", Reflection.Assembly.GetExecutingAssembly)
            If SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.SPI_PRODID_MIGRATEPRO Then
                Me.Icon = CType(IMG.GetObject("MigrateProIcon"), System.Drawing.Icon)
                Me.Text = "MigratePro"
            Else
                Me.Icon = CType(IMG.GetObject("EvriNorIcon"), System.Drawing.Icon)
                Me.Text = "EvriNor"
            End If

            CreatingNewDB = True
            Me.Text = String.Format(SPIMsgManager.SPI_Msg(3227), SPIMsgManager.cSPI.ProductName)
            optsOpenType.Items.Item(0).DisplayText = SPIMsgManager.SPI_Msg(3684)
            optsOpenType.Items.Item(1).DisplayText = SPIMsgManager.SPI_Msg(3228)
            txtDBPath.Text = MSPISyncUtil.cAdoNet.JetPath
            txtDBPath.Text = SPIMsgManager.cSPI.SPI_UNCPath(txtDBPath.Text)
            If Len(MSPISyncUtil.cAdoNet.SQLServerName) > 0 Then
                txtSQLServerName.Text = MSPISyncUtil.cAdoNet.SQLServerName
            Else
                txtSQLServerName.Text = SPIMsgManager.SPI_Msg(1080)
            End If
            txtSQLDBName.Text = MSPISyncUtil.cAdoNet.SQLDBName
            If Len(MSPISyncUtil.cAdoNet.SQLDBName) > 0 Then
                optsOpenType.CheckedIndex = 1
            Else
                optsOpenType.CheckedIndex = 0
            End If

            EnableControls()

            ShowDialog()

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex)

        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(lngStartCat)
        End Try

    End Sub

	''' <summary>
	''' Each keystroke in any of the three boxes re-runs EnableControls, so Continue follows the
	''' current contents.
	''' </summary>
	Private Sub txtDBPath_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBPath.TextChanged
        EnableControls()
    End Sub

    ''' <summary>
    ''' Selecting the whole text on entry lets typing replace the old value.
    ''' </summary>
    Private Sub txtDBPath_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBPath.Enter

        Me.txtDBPath.SelectAll()

    End Sub

    Private Sub txtSQLDBName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLDBName.TextChanged
        EnableControls()
    End Sub
    Private Sub txtSQLDBName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLDBName.Enter
        Me.txtSQLDBName.SelectAll()
    End Sub

    Private Sub txtSQLServerName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLServerName.TextChanged
        EnableControls()
    End Sub
    Private Sub txtSQLServerName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSQLServerName.Enter
        Me.txtSQLServerName.SelectAll()
    End Sub

    ''' <summary>
    ''' Changing the option re-runs EnableControls, which also swaps the path extension.
    ''' </summary>
    Private Sub optsOpenType_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optsOpenType.ValueChanged
        EnableControls()
    End Sub

    Private Sub FSPIDatabaseOpen2_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            ' The help topic depends on the mode: one topic id for creating and another for
            ' opening. Setting Handled stops further handling of the help request.
            If CreatingNewDB Then
                Help.ShowHelp(Me, MSPISyncUtil.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "92")
                hlpevent.Handled = True
            Else
                Help.ShowHelp(Me, MSPISyncUtil.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "90")
                hlpevent.Handled = True
            End If
        Catch ex As Exception
            MSPISyncUtil.AssertDebugNotify(ex)
        End Try

    End Sub
End Class
