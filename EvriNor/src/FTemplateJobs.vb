' Imports tab-separated rows that describe relations and their root paths, and creates or updates
' those relations in the synchronization database, optionally adding each one as a step of a named
' job. Import reads the header to find its columns, then reads rows and gathers consecutive rows
' with the same relation name into a batch of WantedRootPath entries. When the name changes, and
' again at end of file, the batch goes to CreateRelation, which checks the relation and template
' names and chooses a desktop folder. CreateRelation then calls CloneRelation, which writes the
' root, root path, agent, rule, rule path and job rows and saves the tables. LocalAgentSvrID is
' shared between the two stages.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Diagnostics
Imports System.Text
Imports System.IO
Imports SPIDBLib.SPIAdoNet
Imports SyncDBLib
Imports SyncDBLib.DBTables
Imports SyncObjSecurityLib.SyncObjSecurity
Imports SPICommonLib.SPICommon
Imports SPICommonLib.SPICommon.EventSeverity
Imports SPICommonLib.SPICommon.EventCategory
Imports SPIMsgManager
Imports SPIAgentSetLib
Imports QuaroTo
Imports SPILicenseLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

#End Region

Public Class FTemplateJobs
#Region " Enumerations "


#End Region

#Region " Structures "

    ''' <summary>
    ''' One entry per accepted data row: the agent that serves the root path, the credentials, the
    ''' path and its options. Import collects the entries for one relation, and CloneRelation turns
    ''' each into a RootPaths row, numbered by its position in the batch.
    ''' </summary>
    Private Structure WantedRootPath
        Public Agent As SPIAgentItem
        Public AgentLoginName As String
        Public AgentPassword As String
        Public RootPath As String
        Public CreateRoot As Boolean
        Public ArchivePath As Boolean
        Public PathLoginName As String
        Public PathPassword As String
        Public FTPProfile As String
    End Structure

#End Region

#Region " Constants "

    ''' <summary>
    ''' Prefix for the names passed to SPI_RoutinePush, so each routine pushes
    ''' "FTemplateJobs.&lt;routine&gt;" on entry and pops it in its Finally block.
    ''' </summary>
    Private Const ModuleName As String = "FTemplateJobs"

#End Region

#Region " Class Variables "

    ''' <summary>
    ''' Server id of the agent whose own ServerId is 0. Import looks it up once by agent name in the
    ''' Servers table, and only while it is still 0. CloneRelation then uses it as the agent id for
    ''' any root path whose agent has ServerId 0.
    ''' </summary>
    Private LocalAgentSvrID As Integer

#End Region

#Region " Properties "
#End Region

#Region " Methods "
#Region " Public Routines "
#End Region

#Region " Friend Routines "
#End Region

#Region " Private Routines "

    ''' <summary>
    ''' Returns True only when the whole file was processed. Every GoTo FuncExit path falls through
    ''' to the end of the function and returns the default False, so cmdImport_Click keeps the form
    ''' open. The Finally block runs on every path: it closes the reader, appends the added and
    ''' updated counts, shows any gathered messages in one box, and re-enables the form.
    ''' </summary>
    Private Function Import() As Boolean

        Dim sr As StreamReader = Nothing
        Dim ofs As Integer
        ' Current physical line number in the file. It starts at 1 and is incremented for every
        ' line read, including blank ones, so the messages that quote it match what the user sees
        ' in an editor.
        Dim ols As Integer = 1
        Dim msg As New StringBuilder(256)
        Dim sLineIn As String
        Dim iColIdx As Integer                  ' Column to process
        Dim OurLine() As String
        Dim Fld As String
        Dim MaxColumns As Integer
        Dim RelTemplateIdx As Integer = -1
        Dim RelNameIdx As Integer = -1
        Dim FolderNameIdx As Integer = -1
        Dim SourceRootIdx As Integer = -1
        Dim AgentNameIdx As Integer = -1
        Dim AgentLoginNameIdx As Integer = -1
        Dim AgentPasswordIdx As Integer = -1
        Dim RootPathIdx As Integer = -1
        Dim CreateRootIdx As Integer = -1
        Dim ArchivePathIdx As Integer = -1
        Dim PathLoginIdx As Integer = -1
        Dim PathPwdIdx As Integer = -1
        Dim FTPProfileIdx As Integer = -1
        Dim JobNameIdx As Integer = -1
        Dim IdxSourceRoot As Integer = -1
        ' Starts with 21 slots (indexes 0 to 20) and grows in steps of 21 when a relation has more
        ' rows. NumRootPathsWanted is the index of the last slot used, so -1 means the batch is
        ' empty.
        Dim WantedRootPaths(20) As WantedRootPath
        Dim NumRootPathsWanted As Integer = -1
        Dim NumAdded As Integer
        Dim NumUpdated As Integer
        Dim UserCanceled As Boolean

        Dim CurRelName As String = ""
        Dim CurRelTemplate As String = ""
        Dim CurJobName As String = ""
        Dim CurFolderName As String = ""

        Try
            ofs = cSPI.SPI_RoutinePush(ModuleName & ".Import", -2)

            ' The path, existence and empty-file checks each add a message and leave through
            ' FuncExit. The Finally block still runs, so the message is shown and the reader, if
            ' opened, is closed.
            If Len(txtImportPath.Text) = 0 Then
                msg.Append(SPI_Msg(4228))
                GoTo FuncExit
            End If

            If Not File.Exists(txtImportPath.Text) Then
                msg.Append(SPI_Msg(4229))
                GoTo FuncExit
            End If

            sr = New StreamReader(txtImportPath.Text)
            If sr.EndOfStream Then
                msg.Append(SPI_Msg(4230))
                GoTo FuncExit
            End If

            ' The form is disabled and shows a wait cursor until the Finally block restores both,
            ' which blocks a second click while rows are being processed.
            Cursor.Current = Cursors.WaitCursor
            Me.Enabled = False
            sLineIn = sr.ReadLine()
            ols = 1
            ' Skips leading lines that are empty or hold only tabs and spaces. The first line with
            ' content is taken as the header, and a file with no such line is reported as empty.
            While Len(Trim(Replace(sLineIn, vbTab, ""))) = 0
                If sr.EndOfStream Then
                    msg.Append(SPI_Msg(4230))
                    GoTo FuncExit
                End If
                sLineIn = sr.ReadLine()
                ols += 1
            End While

            ' The header's column count becomes MaxColumns. Data rows with fewer fields are padded
            ' to this width, so any column index found here is valid for every data row.
            OurLine = sLineIn.Split(vbTab)
            MaxColumns = OurLine.Length

            For iColIdx = 0 To OurLine.Length - 1
                ' Header names are matched without regard to case, after trimming and removing
                ' surrounding quotes. Trim removes every leading and trailing quote character, not
                ' just one pair. If a name appears twice, the later column wins.
                Fld = OurLine(iColIdx).Trim.ToLower
                If Fld.StartsWith("""") AndAlso Fld.EndsWith("""") Then Fld = Fld.Trim(""""c)
                If Fld.StartsWith("'") AndAlso Fld.EndsWith("'") Then Fld = Fld.Trim("'"c)
                Select Case Fld
                    Case ""
                    Case "relationtemplate", "relation template", "template"
                        RelTemplateIdx = iColIdx
                    Case "relationname", "relation name"
                        RelNameIdx = iColIdx
                    Case "foldername", "folder name"
                        FolderNameIdx = iColIdx
                    Case "issource", "source"
                        SourceRootIdx = iColIdx
                    Case "spiagentname", "spiagent name", "agent name"
                        AgentNameIdx = iColIdx
                    Case "spiagentloginname", "spiagent login name", "agent login"
                        AgentLoginNameIdx = iColIdx
                    Case "spiagentpassword", "spiagent password", "agent password"
                        AgentPasswordIdx = iColIdx
                    Case "rootpath", "root path"
                        RootPathIdx = iColIdx
                    Case "createroot", "create root"
                        CreateRootIdx = iColIdx
                    Case "archivepath", "archive path"
                        ArchivePathIdx = iColIdx
                    Case "pathloginname", "path login name"
                        PathLoginIdx = iColIdx
                    Case "pathpassword", "path password"
                        PathPwdIdx = iColIdx
                    Case "ftpprofile", "ftp profile"
                        FTPProfileIdx = iColIdx
                    Case "jobname", "job name"
                        JobNameIdx = iColIdx
                    ' An unrecognized header only adds a message here, but any message makes the
                    ' check below stop the import before any data row is read.
                    Case Else
                        msg.Append(String.Format(SPI_Msg(4231), OurLine(iColIdx)))
                End Select
            Next iColIdx

            ' Template, relation name and root path are the only required columns. Each missing
            ' one adds its own message, so the user sees them all at once.
            If RelTemplateIdx = -1 Then
                msg.Append(String.Format(SPI_Msg(4258), SPI_Msg(4259)))
            End If

            If RelNameIdx = -1 Then
                msg.Append(String.Format(SPI_Msg(4258), SPI_Msg(2271)))
            End If

            If RootPathIdx = -1 Then
                msg.Append(String.Format(SPI_Msg(4258), SPI_Msg(4260)))
            End If

            If msg.Length > 0 Then
                msg.Append(vbCrLf)
                msg.Append(SPI_Msg(4235))
                GoTo FuncExit
            End If

            While Not sr.EndOfStream
                sLineIn = sr.ReadLine
                ols += 1

                ' Only lines that are blank after trimming are skipped here. A line of bare tabs
                ' passes this test but is dropped further down, because all three required fields
                ' come out empty.
                If Len(Trim(sLineIn)) = 0 Then Continue While
                OurLine = sLineIn.Split(vbTab)
                ' Pads a short row with Nothing entries, which the loop below turns into "".
                ' Example: a header of 6 columns and a row of 4 fields gives OurLine(0..5) with
                ' entries 4 and 5 set to "".
                If OurLine.Length < MaxColumns Then ReDim Preserve OurLine(MaxColumns - 1)
                For iColIdx = 0 To UBound(OurLine)
                    If OurLine(iColIdx) Is Nothing Then
                        OurLine(iColIdx) = ""
                    Else
                        OurLine(iColIdx) = Trim(OurLine(iColIdx))
                        ' Each field is trimmed and loses surrounding double or single quotes, the
                        ' same way the header names did, so quoted and unquoted values compare
                        ' alike.
                        If OurLine(iColIdx).StartsWith("""") AndAlso OurLine(iColIdx).EndsWith("""") Then OurLine(iColIdx) = OurLine(iColIdx).Trim(""""c)
                        If OurLine(iColIdx).StartsWith("'") AndAlso OurLine(iColIdx).EndsWith("'") Then OurLine(iColIdx) = OurLine(iColIdx).Trim("'"c)
                    End If
                Next

                If (Len(OurLine(RelTemplateIdx)) + Len(OurLine(RelNameIdx)) + Len(OurLine(RootPathIdx))) = 0 Then
                    ' A row whose template, relation name and root path are all empty is ignored
                    ' silently. Re_cycle sits just before End While, so this jump moves on to the
                    ' next line.
                    GoTo Re_cycle
                End If

                With cSyncDBAccess
                    ' Refilled on every row so that relations created by an earlier batch in this
                    ' same file are seen by the existence check below.
                    .DataAdapterFill(.Tables.RelationRoots, False, 0) 'be sure that RelationRoots table is current
                End With

                Dim RelationExists As Boolean = False
                For Each rRel As RelationRootsRow In MSPIDesktop.cSyncDBAccess.Tables.RelationRoots
                    ' Relation names are compared without regard to case, the same way the batch
                    ' grouping below compares them.
                    If StrComp(rRel.RelationName, OurLine(RelNameIdx), CompareMethod.Text) = 0 Then
                        RelationExists = True
                        Exit For
                    End If
                Next

                ' A blank template means "update an existing relation", so the relation must
                ' exist. A template name means "create a new relation from the template", so the
                ' relation must not exist yet. A row that breaks this rule is reported and
                ' skipped.
                If Len(OurLine(RelTemplateIdx)) = 0 Then
                    If Not RelationExists Then
                        msg.Append(String.Format(SPI_Msg(4236), ols, SPI_Msg(4259)) + _
                            SPI_Msg(4238) + vbCrLf)
                        Continue While
                    End If
                Else
                    If RelationExists Then
                        msg.Append(String.Format(SPI_Msg(4261), ols, SPI_Msg(4259), SPI_Msg(2271)) + _
                            SPI_Msg(4238) + vbCrLf)
                        Continue While
                    End If
                End If

                If Len(OurLine(RelNameIdx)) = 0 Then
                    msg.Append(String.Format(SPI_Msg(4236), ols, SPI_Msg(2271)) + _
                        SPI_Msg(4238) + vbCrLf)
                    Continue While
                End If

                If Len(OurLine(RootPathIdx)) = 0 Then
                    msg.Append(String.Format(SPI_Msg(4236), ols, SPI_Msg(4260)) + _
                        SPI_Msg(4238) + vbCrLf)
                    Continue While
                End If

                ' Shows progress, as line number and relation name, in the status label while the
                ' rows are read.
                lblStatus.Text = String.Format(SPI_Msg(4262), ols, OurLine(RelNameIdx))

                ' A new relation name closes the current batch. Rows for one relation therefore
                ' have to be adjacent. The same name appearing again later starts a new batch, and
                ' that batch is rejected because the relation now exists.
                If Not OurLine(RelNameIdx).Equals(CurRelName, StringComparison.OrdinalIgnoreCase) Then
                    If Len(CurRelName) > 0 Then
                        'First create the relation we were just working on
                        CreateRelation(CurRelName, CurRelTemplate, WantedRootPaths, NumRootPathsWanted + 1, _
                                       IdxSourceRoot, CurFolderName, CurJobName, _
                                       NumAdded, NumUpdated, UserCanceled)
                    End If
                    ' CreateRelation sets UserCanceled when the user answers Yes to its error
                    ' prompt. The cancellation is logged as an import/export error event, and no
                    ' further rows are read.
                    If UserCanceled Then
                        cSyncCommon.LogEvent(Error_condition, Import_Export, SPI_Msg(4263), txtImportPath.Text, _
                                             False, "", False, 0L, 0.0, -1, False, True)
                        GoTo FuncExit
                    End If

                    ' The first row of a batch fixes its template, job and folder. Later rows in
                    ' the same batch only contribute root paths.
                    CurRelName = OurLine(RelNameIdx)
                    CurRelTemplate = OurLine(RelTemplateIdx)
                    If JobNameIdx >= 0 Then CurJobName = OurLine(JobNameIdx) Else CurJobName = ""
                    If FolderNameIdx >= 0 Then CurFolderName = OurLine(FolderNameIdx) Else CurFolderName = ""

                    'Now start with a new set of root paths
                    NumRootPathsWanted = -1
                    IdxSourceRoot = -1
                End If
                ' A later row whose template, job or folder differs from the batch's first row is
                ' reported, but its value is ignored and its root path is still added.
                If CurRelTemplate <> OurLine(RelTemplateIdx) Then msg.Append(String.Format(SPI_Msg(4264), ols, OurLine(RelTemplateIdx), SPI_Msg(4259)) + SPI_Msg(4265) + vbCrLf)
                If JobNameIdx >= 0 AndAlso CurJobName <> OurLine(JobNameIdx) Then msg.Append(String.Format(SPI_Msg(4264), ols, OurLine(JobNameIdx), SPI_Msg(4266)) + SPI_Msg(4265) + vbCrLf)
                If FolderNameIdx >= 0 AndAlso CurFolderName <> OurLine(FolderNameIdx) Then msg.Append(String.Format(SPI_Msg(4264), ols, OurLine(FolderNameIdx), SPI_Msg(4267)) + SPI_Msg(4265) + vbCrLf)
                NumRootPathsWanted += 1
                ' Grows the array by 21 slots when it is full. Example: with UBound 20, the 22nd
                ' row of one relation gives index 21, and the array is resized to upper bound 41.
                If NumRootPathsWanted > UBound(WantedRootPaths) Then
                    ReDim Preserve WantedRootPaths(NumRootPathsWanted + 20)
                End If

                ' The slot may still hold values from an earlier batch, so the agent and both
                ' flags are cleared before this row is parsed.
                With WantedRootPaths(NumRootPathsWanted)
                    .Agent = Nothing
                    .CreateRoot = False
                    .ArchivePath = False
                    If AgentNameIdx >= 0 AndAlso Len(OurLine(AgentNameIdx)) > 0 Then
                        ' An agent name is first looked up among attached agents. If none is
                        ' found, it is looked up as a server, and attached as an agent only if
                        ' that server carries the IsAgent flag.
                        .Agent = AgentSet.FindAgentByServerName(OurLine(AgentNameIdx))
                        If .Agent Is Nothing Then
                            Dim s As SPIServerItem = ServerSet.FindServer(OurLine(AgentNameIdx), "", "")
                            If s IsNot Nothing Then
                                If s.Flags And eServerFlags.IsAgent Then
                                    .Agent = AgentSet.AttachAgent(OurLine(AgentNameIdx), s.AgentAccessName, s.PortNumber, s.ServerId, _
                                                Guid.Empty, New Guid, True, "", "", -1, Nothing)
                                Else
                                    msg.Append(String.Format(SPI_Msg(4268), ols, OurLine(AgentNameIdx)) + _
                                        SPI_Msg(4238) + vbCrLf)
                                    ' The row is dropped: the decrement undoes the increment
                                    ' above, so the slot is reused by the next row.
                                    NumRootPathsWanted -= 1
                                    GoTo Re_cycle
                                End If
                            Else
                                msg.Append(String.Format(SPI_Msg(4269), ols, OurLine(AgentNameIdx)) + _
                                   SPI_Msg(4238) + vbCrLf)
                                NumRootPathsWanted -= 1
                                GoTo Re_cycle
                            End If
                        ' An agent with ServerId 0 has no server id of its own. The first time one
                        ' is met, its server id is found by name in the Servers table and cached
                        ' in LocalAgentSvrID for CloneRelation.
                        ElseIf .Agent.ServerId = 0 AndAlso LocalAgentSvrID = 0 Then
                            'For template purposes, find the server, now
                            For Each sRow As ServersRow In cSyncDBAccess.Tables.Servers
                                If StrComp(sRow.ServerName, .Agent.AgentName, CompareMethod.Text) = 0 Then
                                    LocalAgentSvrID = sRow.ServerId
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If AgentLoginNameIdx >= 0 Then .AgentLoginName = OurLine(AgentLoginNameIdx)
                    If AgentPasswordIdx >= 0 Then .AgentPassword = OurLine(AgentPasswordIdx)

                    ' Accepted values are y/yes/t/true and n/no/f/false, in any case. Anything
                    ' else is reported, the field stays False, and the row is still
                    ' used.
                    If ArchivePathIdx >= 0 AndAlso Len(OurLine(ArchivePathIdx)) > 0 Then
                        Select Case OurLine(ArchivePathIdx).ToLower
                            Case "y", "yes", "t", "true"
                                .ArchivePath = True
                            Case "n", "no", "f", "false"
                                .ArchivePath = False
                            Case Else
                                msg.Append(String.Format(SPI_Msg(4242), ols, SPI_Msg(4270), OurLine(ArchivePathIdx)) + _
                                    SPI_Msg(4244) + vbCrLf)
                        End Select
                    End If

                    ' Create Root follows the same yes/no rules as Archive Path: an unrecognized
                    ' value is reported and the flag stays False.
                    If CreateRootIdx >= 0 AndAlso Len(OurLine(CreateRootIdx)) > 0 Then
                        Select Case OurLine(CreateRootIdx).ToLower
                            Case "y", "yes", "t", "true"
                                .CreateRoot = True
                            Case "n", "no", "f", "false"
                                .CreateRoot = False
                            Case Else
                                msg.Append(String.Format(SPI_Msg(4242), ols, SPI_Msg(4271), OurLine(CreateRootIdx)) + _
                                    SPI_Msg(4244) + vbCrLf)
                        End Select
                    End If

                    If FTPProfileIdx >= 0 Then .FTPProfile = OurLine(FTPProfileIdx)
                    If PathLoginIdx >= 0 Then .PathLoginName = OurLine(PathLoginIdx)
                    If PathPwdIdx >= 0 Then .PathPassword = OurLine(PathPwdIdx)
                    .RootPath = OurLine(RootPathIdx)

                    ' The first row of a batch marked as source becomes IdxSourceRoot, its 0-based
                    ' index in the batch. A second source row is reported and left as a non-source
                    ' root. With no source row, IdxSourceRoot stays -1.
                    If SourceRootIdx >= 0 AndAlso Len(OurLine(SourceRootIdx)) > 0 Then
                        Select Case OurLine(SourceRootIdx).ToLower
                            Case "y", "yes", "t", "true"
                                If IdxSourceRoot >= 0 Then
                                    msg.Append(String.Format(SPI_Msg(4272), ols, .RootPath) + _
                                        SPI_Msg(4265) + vbCrLf)
                                Else
                                    IdxSourceRoot = NumRootPathsWanted
                                End If
                            Case "n", "no", "f", "false"
                            Case Else
                                msg.Append(String.Format(SPI_Msg(4242), ols, SPI_Msg(4271), OurLine(SourceRootIdx)) + _
                                    SPI_Msg(4244) + vbCrLf)
                        End Select
                    End If
                End With

                ' Once more than 1000 characters of messages have built up, the import stops and a
                ' further note is added, which keeps the final message box to a readable size.
                If msg.Length > 1000 Then
                    msg.Append(SPI_Msg(4251) + SPI_Msg(3784))
                    GoTo FuncExit
                End If

Re_cycle:
            End While

            ' The last batch has no following name change to trigger it, so it is created here
            ' after the read loop ends.
            If Len(CurRelName) > 0 Then
                CreateRelation(CurRelName, CurRelTemplate, WantedRootPaths, NumRootPathsWanted + 1, _
                        IdxSourceRoot, CurFolderName, CurJobName, _
                        NumAdded, NumUpdated, UserCanceled)
                If UserCanceled Then
                    cSyncCommon.LogEvent(Error_condition, Import_Export, SPI_Msg(4263), txtImportPath.Text, _
                                         False, "", False, 0L, 0.0, -1, False, True)
                    GoTo FuncExit
                End If
            End If

            ' Returning from inside Try still runs the Finally block, so the counts are shown even
            ' on success.
            Return True

        Catch ex As Exception
            ' The exception text is shown with the line number reached, and Import returns False.
            msg.Append(String.Format(SPI_Msg(4252), ols) & ex.Message & vbCrLf & SPI_Msg(4253))
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
                sr = Nothing
            End If
            ' The added and updated counts are always appended, even when the import stopped
            ' early, so the user sees how many relations were written before the stop.
            msg.Append(String.Format(SPI_Msg(4273), NumAdded, NumUpdated))

            If msg.Length > 0 Then cSPI.SPIMsgBox(msg.ToString, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

            Me.Enabled = True
            Cursor.Current = Cursors.Default
            cSPI.SPI_RoutinePop(ofs)
        End Try

FuncExit:
    End Function

    ''' <summary>
    ''' Opens a file picker for text and CSV files that starts in the folder of the current path, if
    ''' one is entered. The chosen file is copied into the path box only when the user confirms with
    ''' OK.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        Dim ofs As Integer

        Try
            ofs = cSPI.SPI_RoutinePush(ModuleName & ".cmdBrowse_Click", -2)
            Dim oFD As OpenFileDialog
            oFD = New OpenFileDialog
            With oFD
                .CheckFileExists = True
                .CheckPathExists = True
                .DefaultExt = ".txt"
                .Filter = "Text Files (*.txt;*.csv)|*.txt;*.csv|All files (*.*)|*.*"
                .FilterIndex = 0
                If Len(txtImportPath.Text) > 0 Then .InitialDirectory = cSPI.SPI_GetDirFromPath(txtImportPath.Text, False)
                .Multiselect = False
                .ReadOnlyChecked = True
                .Title = SPI_Msg(4255)
                .ValidateNames = True
                If .ShowDialog(Me) = DialogResult.OK Then
                    txtImportPath.Text = .FileName
                End If
            End With

            ' The dialog is disposed only on the normal path. Any exception is reported by
            ' SPI_AssertNotify.
            oFD.Dispose()
            oFD = Nothing

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(ofs)
        End Try
    End Sub

    Private Sub cmdCancelImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelImport.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The form closes only when Import reports full success. On failure or early stop it stays
    ''' open with its path, so the user can correct the file and retry.
    ''' </summary>
    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        Dim ofs As Integer

        Try
            ofs = cSPI.SPI_RoutinePush(ModuleName & ".cmdImport_Click", -2)
            If Import() Then Me.Close()

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(ofs)
        End Try

    End Sub

    ''' <summary>
    ''' F1 opens help topic "126" from the shared help namespace and marks the event handled.
    ''' </summary>
    Private Sub FTemplateJobs_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        Try
            System.Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "126")
            hlpevent.Handled = True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the icon and the tooltip on/off state from the desktop main form.
    ''' </summary>
    Private Sub FTemplateJobs_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim ofs As Integer

        Try
            ofs = cSPI.SPI_RoutinePush(ModuleName & ".FTemplateJobs_Load", -2)
            Icon = fDesktop.Icon            ' NT4 SP3 workaround
            ToolTip.Active = fDesktop.ToolTip.Active
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(ofs)
        End Try
    End Sub

    ''' <summary>
    ''' Checks one batch of rows and chooses the folder, then hands the batch to CloneRelation and
    ''' counts the result. An empty TemplateName means updating an existing relation (counted in
    ''' NumUpdated); otherwise a new relation is cloned from the template (counted in NumAdded). Any
    ''' problem is shown in a Yes/No box in the Finally block, and Yes sets UserCanceled so Import
    ''' stops.
    ''' </summary>
    Private Sub CreateRelation(ByVal RelationName As String, ByVal TemplateName As String, _
                                    ByVal WantedRootPaths() As WantedRootPath, ByVal NumRootPaths As Integer, _
                                    ByVal IdxSourceRoot As Integer, _
                                    ByVal FolderName As String, ByVal JobName As String, _
                                    ByRef NumAdded As Integer, ByRef NumUpdated As Integer, ByRef UserCanceled As Boolean)

        Dim ofs As Integer
        Dim msg As New StringBuilder(256)
        Dim FolderId As Integer
        Dim foundrows() As RelationRootsRow
        Dim RelId As Integer
        Dim TemplateId As Integer
        Dim templaterows() As RelationRootsRow

        Try
            ofs = cSPI.SPI_RoutinePush(ModuleName & ".CreateRelation", -2)
            lblStatus.Text = String.Format(SPI_Msg(4274), RelationName)

            ' Single quotes in the name are doubled so the name stays a valid literal in the
            ' DataTable.Select filter. Example: O'Brien becomes O''Brien.
            foundrows = MSPIDesktop.cSyncDBAccess.Tables.RelationRoots.Select("RelationName='" & _
                Replace(RelationName, "'", "''") & "'")
            If Len(TemplateName) = 0 Then
                'In this case no template name is specified.  The relation specified MUST exist, as
                'it is the one we will update.
                If Not foundrows.Length > 0 Then
                    msg.Append(String.Format(SPI_Msg(4275), RelationName))
                    ' Exit Sub inside Try still runs the Finally block, so the message is shown
                    ' with its Yes/No prompt.
                    Exit Sub
                Else
                    ' In update mode TemplateId stays 0. CloneRelation treats a template id of 0
                    ' as the signal to update the relation rather than clone a new one.
                    RelId = foundrows(0).RelationId
                    TemplateId = 0
                    templaterows = foundrows
                End If
            Else
                'In this case we are cloning from the specified template to the specified relation
                'name.  But the relation name must NOT exist
                If foundrows.Length > 0 Then
                    msg.Append(String.Format(SPI_Msg(4276), RelationName))
                    Exit Sub
                Else
                    templaterows = MSPIDesktop.cSyncDBAccess.Tables.RelationRoots.Select("RelationName='" & _
                        Replace(TemplateName, "'", "''") & "'")
                    If Not templaterows.Length > 0 Then
                        msg.Append(String.Format(SPI_Msg(4277), RelationName))
                        Exit Sub
                    Else
                        ' The template's RelationId tells CloneRelation which relation to copy
                        ' root settings and rules from.
                        TemplateId = templaterows(0).RelationId
                    End If
                End If
            End If

            With cSyncDBAccess
                ' The folder list is refilled before the lookup so that it matches the database.
                .DataAdapterFill(.Tables.DesktopFolders, False, 0)  'Force a proper refill
            End With

            If Len(FolderName) >= 0 Then
                'Locate the named folder in the table we just built.
                FolderId = -1
                ' Folder names are matched without regard to case, and the first match wins. An
                ' unmatched or empty name falls back to the first DesktopFolders row, so at least
                ' one folder row has to exist.
                For Each rFold As DesktopFoldersRow In MSPIDesktop.cSyncDBAccess.Tables.DesktopFolders
                    If StrComp(rFold.FolderName, FolderName, CompareMethod.Text) = 0 Then
                        FolderId = rFold.DesktopFolderId
                        Exit For
                    End If
                Next
                If FolderId = -1 Then
                    'Not found, so use first row in the table.
                    FolderId = CInt(MSPIDesktop.cSyncDBAccess.Tables.DesktopFolders.Rows(0)("DesktopFolderId"))
                End If
            Else
                'Get the id for the first folder in our folders table.
                FolderId = CInt(MSPIDesktop.cSyncDBAccess.Tables.DesktopFolders.Rows(0)("DesktopFolderId"))
            End If

            ' CloneRelation shows its own message boxes for most of its failures. This adds one
            ' more message, which puts up the Yes/No prompt in the Finally block.
            If CloneRelation(RelationName, TemplateId, WantedRootPaths, NumRootPaths, _
                IdxSourceRoot, FolderId, JobName) Then
                If Len(TemplateName) = 0 Then
                    NumUpdated += 1
                Else
                    NumAdded += 1
                End If
            Else
                msg.Append(String.Format(SPI_Msg(4278), RelationName))
            End If

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            If msg.Length > 0 Then
                ' Yes sets UserCanceled and No clears it. When there are no messages, UserCanceled
                ' keeps the value Import passed in.
                Select Case cSPI.SPIMsgBox(msg.ToString + vbCrLf + SPI_Msg(4279) + _
                    vbCrLf + vbCrLf + SPI_Msg(4280), MsgBoxStyle.YesNo, SPI_Msg(4281), MsgBoxResult.Cancel)
                    Case MsgBoxResult.Yes
                        UserCanceled = True
                    Case Else
                        UserCanceled = False
                End Select
            End If
            cSPI.SPI_RoutinePop(ofs)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a relation from one batch of root paths. With a non-zero TemplateRelId it creates a
    ''' new relation, copying root settings and rules from the template. With 0 it rebuilds the
    ''' existing relation's root paths, agents and rule paths from its own rules. It saves the
    ''' tables twice, after the roots and at the end, and returns True only when the final save is
    ''' reached.
    ''' </summary>
    Private Function CloneRelation(ByVal ToRelationName As String, _
                            ByVal TemplateRelId As Integer, _
                            ByVal WantedRootPaths() As WantedRootPath, ByVal NumRootPaths As Integer, _
                            ByVal IdxSourceRoot As Integer, _
                            ByVal ToFolderId As Integer, ByVal JobName As String) As Boolean
        Dim ofs As Integer
        Dim ToRelTable As New RelationRootsDataTable()
        Dim ToFTPTable As New FtpProfilesDataTable()
        ' Server ids that already have a RelationAgents row in this call. NumAgts is the last used
        ' index and starts at -1, so the first search looks at nothing.
        Dim AgentNbrs(5) As Integer
        Dim RelTable As New RelationRulesDataTable()
        Dim I As Integer
        Dim J As Integer
        Dim row As DBTables.RelationRootsRow
        Dim TemplateMode As Boolean
        Dim rootrow() As RelationRootsRow
        Dim pRow As DBTables.RelationRootsRow
        Dim NumAgts As Integer = -1
        Dim InArray As Boolean
        Dim aSvr As SPIServerItem = Nothing
        Dim R As DBTables.RelationRulesRow
        Dim RelId As Integer
        Dim SvrId As Integer
        Dim foundtprows() As SyncDBLib.DBTables.FtpProfilesRow
        Dim skey As SPICommonLib.SPICommon.SPIPathParts
        Dim AAN As String
        Dim NRP As DBTables.RootPathsRow
        Dim nSvrId As Integer
        Dim iFTPId As Integer
        Dim flg As Integer
        Dim rowa As DBTables.RelationAgentsRow
        Dim FilterMode As Boolean
        Dim RRP As DBTables.RelationRulePathsRow
        Dim newRule As DBTables.RelationRulesRow
        Dim nRow As DBTables.RelationRulePathsRow
        Dim RJD As DBTables.JobDefinitionsDataTable
        Dim rJob As DBTables.JobDefinitionsRow
        Dim SchRows() As SyncDBLib.DBTables.SchedulesRow
        Dim SchId As Integer
        Dim JobStep As Short
        Dim nJob As DBTables.JobDefinitionsRow
        Dim DupFound As Boolean

        Try
            ofs = cSPI.SPI_RoutinePush(ModuleName & ".CloneRelation", -2)
            If TemplateRelId <> 0 Then
                TemplateMode = True
            Else
                FilterMode = True
            End If
            If TemplateMode Then
                'We need a root row
                cAdoNet.FillDataTable("Select * from RelationRoots Where RelationId=" & TemplateRelId, Nothing, CommandType.Text, 600, _
                                      Nothing, Nothing, False, ToRelTable, 0, Nothing, Nothing, False)
                If ToRelTable.Rows.Count <> 1 Then
                    Return False
                End If
                row = ToRelTable(0)
                'Must ensure there is no other relation with ToRelationName
                rootrow = CType(MSPIDesktop.cSyncDBAccess.Tables.RelationRoots.Select("RelationName='" & _
                                                    Replace(ToRelationName, "'", "''") & "'"), RelationRootsRow())
                ' The name is checked again here because CloneRelation may be called without the
                ' earlier checks.
                If rootrow.Length > 0 Then
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(4276), ToRelationName), _
                                   MsgBoxStyle.Exclamation, SPI_Msg(4282), MsgBoxResult.Cancel)
                    Return False
                End If
                ' The new RelationId is taken from the database control counter, and RelId keys
                ' every row written below.
                RelId = cAdoNet.ControlNumIncrement("RelationId", 1, False, 0, 0)
                pRow = MSPIDesktop.cSyncDBAccess.Tables.RelationRoots.NewRelationRootsRow()
                ' Tuning settings such as retries, compression, encryption, delete limits and
                ' priority are copied from the template. Run history, busy markers and next-id
                ' counters are reset to zero, empty strings or 1900-01-01, so the new relation
                ' starts as never run.
                With pRow
                    .RelationId = RelId
                    .RelationName = ToRelationName
                    .RelationDesc = row.RelationDesc
                    .DesktopFolderId = ToFolderId
                    .BusyAgentId = ""
                    .BusyExecId = 0
                    .BusyMachine = ""
                    .BusyProcessId = 0
                    .BusyScheduleId = 0
                    .LastAlterDate = Date.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId()
                    .LastBytesPerSecond = 0.0
                    .LastCompleted = #1/1/1900#
                    .LastExecuted = #1/1/1900#
                    .LastFullScanDate = #1/1/1900#
                    .LastFullScanDuration = 0.0
                    .LastFullScanFiles = 0
                    .LastDuration = 0.0
                    .LastBlocksize = 0
                    .LastNumFiles = 0
                    .LastNumScanned = 0
                    .LastScheduleId = 0
                    .NextFileId = 1
                    .NextNodeId = 1
                    .NextSecurityId = 1
                    .ScanSecurDate = #1/1/1900#
                    .SchedulerUsed = ""
                    .UserId = ""
                    .RetryFileCount = row.RetryFileCount
                    .RetryFileWait = row.RetryFileWait
                    .Compression = row.Compression
                    .Encryption = row.Encryption
                    .MaxDeletesCancel = row.MaxDeletesCancel
                    .MaxDeletesWarning = row.MaxDeletesWarning
                    ' The template's flags are kept, and bit 32 is always set on the new relation.
                    .Flags = row.Flags Or 32
                    .PriorityId = row.PriorityId
                End With
                MSPIDesktop.cSyncDBAccess.Tables.RelationRoots.AddRelationRootsRow(pRow)

                Dim EffectiveRights As AgentMsg_SecurityGrantedFlags = MSPIDesktop.cObjSecurity.EffectiveRights(pRow.DesktopFolderId, _
                                                    0, pRow.RelationId, MSPIDesktop.cSyncDBAccess.Tables.Security, True, MSPIDesktop.CurUserSecurityGroups)
            Else
                ' Update mode works on the existing root row, and RelId is that relation's id.
                rootrow = CType(MSPIDesktop.cSyncDBAccess.Tables.RelationRoots.Select("RelationName='" & _
                                                        Replace(ToRelationName, "'", "''") & "'"), RelationRootsRow())
                If rootrow.Length > 0 Then
                    pRow = rootrow(0)
                    RelId = pRow.RelationId
                Else
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(4283), ToRelationName), _
                                   MsgBoxStyle.Exclamation, SPI_Msg(4284), MsgBoxResult.Cancel)
                    Return False
                End If
            End If
            ' In update mode, the relation's current root paths and agent rows are marked deleted,
            ' so the batch replaces them entirely instead of adding to them.
            If FilterMode Then
                For Each NRP In MSPIDesktop.cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & RelId)
                    NRP.Delete()
                Next
                For Each rowa In MSPIDesktop.cSyncDBAccess.Tables.RelationAgents.Select("RelationId=" & RelId)
                    rowa.Delete()
                Next
            End If
            ' The shared FTP profile table is reinitialized and refilled so that the profile-name
            ' lookup below sees current profiles.
            MSPIDesktop.cSyncDBAccess.DataAdapterInit(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles, False, False, "")
            MSPIDesktop.cSyncDBAccess.DataAdapterFill(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles, False, 0)
            cAdoNet.FillDataTable("Select * from FTPProfiles  Order by FTPProfileId", Nothing, CommandType.Text, 600, _
                                  Nothing, Nothing, False, ToFTPTable, 0, Nothing, Nothing, False)
            For I = 0 To NumRootPaths - 1
                NRP = MSPIDesktop.cSyncDBAccess.Tables.RootPaths.NewRootPathsRow()
                ' The agent id of a root path is 0 when the row named no agent. It is
                ' LocalAgentSvrID for an agent whose own ServerId is 0, and the agent's ServerId
                ' otherwise.
                If WantedRootPaths(I).Agent Is Nothing Then
                    nSvrId = 0I
                Else
                    If WantedRootPaths(I).Agent.ServerId = 0I Then
                        nSvrId = LocalAgentSvrID
                    Else
                        nSvrId = WantedRootPaths(I).Agent.ServerId
                    End If
                End If
                MSPIDesktop.ServerSet.ParsePath(WantedRootPaths(I).RootPath, skey, WantedRootPaths(I).Agent, True, True, False, False)
                AAN = ""
                ' The agent access name is passed only for local paths served by an agent. UNC and
                ' FTP paths are registered without one.
                If Not skey.IsUNC AndAlso Not skey.IsFTP AndAlso Not (WantedRootPaths(I).Agent Is Nothing) Then
                    AAN = WantedRootPaths(I).Agent.AgentAccessName
                End If
                aSvr = MSPIDesktop.ServerSet.AddServer(skey.ServerName, AAN, "", Nothing, WantedRootPaths(I).Agent, skey.IsFTP, 0, True)
                SvrId = aSvr.ServerId
                iFTPId = 0
                ' An FTP profile is found by exact name through Select. A blank or unknown name
                ' leaves FtpProfileID at 0.
                If Len(WantedRootPaths(I).FTPProfile) > 0 Then
                    foundtprows = CType(MSPIDesktop.cSyncDBAccess.Tables.FtpProfiles.Select( _
                            "ProfileName='" & Replace(WantedRootPaths(I).FTPProfile, "'", "''") & "'"), SyncDBLib.DBTables.FtpProfilesRow())
                    If foundtprows.Length = 0 Then
                        iFTPId = 0
                    Else
                        iFTPId = foundtprows(0).FtpProfileID
                    End If
                End If
                ' The flags start at 0. Create Root sets bit 2, Archive Path sets bit 512, and bit
                ' 256 is always added when stored. Example: CreateRoot True and ArchivePath False
                ' give flg 2 and stored Flags 258.
                flg = 0
                If WantedRootPaths(I).CreateRoot Then flg = flg Or 2I Else flg = flg And Not (2I)
                If WantedRootPaths(I).ArchivePath Then flg = flg Or 512I Else flg = flg And Not (512I)
                With NRP
                    .AgentId = nSvrId
                    .ConnectionName = ""
                    .ConnectionName2 = ""
                    .DateChecked = #1/1/1900#
                    .EnableMonitoring = True
                    .Flags = flg Or 256I
                    .FtpProfileID = iFTPId
                    ' Path credentials are stored through SPICrypto.Symmetric.TranslateTo, using 1
                    ' for the login and 2 for the password. A value that was never set becomes "".
                    If WantedRootPaths(I).PathLoginName IsNot Nothing Then
                        .FtpRegister1 = SPICrypto.Symmetric.TranslateTo(WantedRootPaths(I).PathLoginName, 1)
                    Else
                        .FtpRegister1 = ""
                    End If
                    If WantedRootPaths(I).PathPassword IsNot Nothing Then
                        .FtpRegister2 = SPICrypto.Symmetric.TranslateTo(WantedRootPaths(I).PathPassword, 2)
                    Else
                        .FtpRegister2 = ""
                    End If
                    .LastAlterDate = Date.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId()
                    .LastVolumeName = ""
                    .LastVolumeSerial = 0
                    .RelationId = RelId
                    ' Root numbers are 1-based in batch order, so the first row of the batch is
                    ' root 1. The rule paths below use the same numbering.
                    .RootNumber = CType(I + 1, Short)
                    .RootPath = WantedRootPaths(I).RootPath
                    .ServerId = SvrId
                    .ZoneAdj = 0S
                    ' The root's security value is computed from the relation, root number,
                    ' server, agent and flags, so it is set after all of these fields.
                    .Security = CType(MSPIDesktop.cSyncCommon.RootPaths_Security_Calc( _
                                        RelId, .RootNumber, SvrId, nSvrId, .Flags), Long)
                End With
                MSPIDesktop.cSyncDBAccess.Tables.RootPaths.AddRootPathsRow(NRP)
                'Check whether this is the first time encountering this agent
                InArray = False
                ' Only one RelationAgents row is written for each distinct agent id. Its
                ' credentials come from the first root path that uses that agent, and later rows
                ' for the same agent do not change them.
                For J = 0 To NumAgts
                    If nSvrId = AgentNbrs(J) Then
                        InArray = True
                        Exit For
                    End If
                Next
                If Not InArray Then
                    rowa = MSPIDesktop.cSyncDBAccess.Tables.RelationAgents.NewRelationAgentsRow()
                    With rowa
                        .AgentId = nSvrId
                        If WantedRootPaths(I).AgentLoginName IsNot Nothing Then
                            .AgentReg1 = SPICrypto.Symmetric.TranslateTo(WantedRootPaths(I).AgentLoginName, 1)
                        Else
                            .AgentReg1 = ""
                        End If
                        If WantedRootPaths(I).AgentPassword IsNot Nothing Then
                            .AgentReg2 = SPICrypto.Symmetric.TranslateTo(WantedRootPaths(I).AgentPassword, 2)
                        Else
                            .AgentReg2 = ""
                        End If
                        .Flags = 0S
                        .LastAlterDate = Date.UtcNow
                        .LastAlterUser = cSPI.SPI_GetLogonId()
                        .RelationId = RelId
                    End With
                    MSPIDesktop.cSyncDBAccess.Tables.RelationAgents.AddRelationAgentsRow(rowa)
                    ' The agent list grows by 5 slots when its last slot is used. Example: it
                    ' starts at upper bound 5, and adding a seventh distinct agent resizes it to
                    ' upper bound 10.
                    If NumAgts = UBound(AgentNbrs) Then
                        ReDim Preserve AgentNbrs(NumAgts + 5)
                    End If
                    NumAgts = NumAgts + 1
                    AgentNbrs(NumAgts) = nSvrId
                End If
            Next

            ' Servers added by AddServer are written first, then the desktop tables, so the roots
            ' and agents are saved before the rules are read.
            MSPIDesktop.ServerSet.UpdateDatabase()
            MSPIDesktop.fDesktop.SaveDBTables()

            'Clone rules now
            cAdoNet.FillDataTable("Select * from RelationRules Where RelationId=" & CStr(IIf(TemplateMode, TemplateRelId, RelId)) & _
                                            " Order by RuleNumber", Nothing, CommandType.Text, 600, _
                                            Nothing, Nothing, False, RelTable, 0, Nothing, Nothing, False)
            If RelTable.Rows.Count = 0 Then
                Return False
            End If

            ' In update mode, old rule paths are removed because the root set may have changed.
            ' The rules themselves are kept, and only their per-root paths are rebuilt below.
            If FilterMode Then
                For Each RRP In MSPIDesktop.cSyncDBAccess.Tables.RelationRulePaths.Select("RelationId=" & RelId)
                    RRP.Delete()
                Next
            End If

            For Each R In RelTable.Rows
                ' In template mode each rule is copied with its original RuleNumber and every
                ' filter and option field, and only RelationId and the audit fields are replaced.
                If TemplateMode Then
                    newRule = MSPIDesktop.cSyncDBAccess.Tables.RelationRules.NewRelationRulesRow()
                    With newRule
                        .ArchiveRuleId = R.ArchiveRuleId
                        .DateHigh = R.DateHigh
                        .DateLow = R.DateLow
                        .DateRelative = R.DateRelative
                        .DeleteFileSize = R.DeleteFileSize
                        .DoSubs = R.DoSubs
                        .ExcludeAttr = R.ExcludeAttr
                        .FileMask = R.FileMask
                        .FilterFileSize = R.FilterFileSize
                        .Flags = R.Flags
                        .Flags2 = R.Flags2
                        .ForceAttrOff = R.ForceAttrOff
                        .ForceAttrOn = R.ForceAttrOn
                        .IncludeAttr = R.IncludeAttr
                        .LastAlterDate = Date.UtcNow
                        .LastAlterUser = cSPI.SPI_GetLogonId()
                        .Method = R.Method
                        .MigratedUserPassword = R.MigratedUserPassword
                        .NewGroupName = R.NewGroupName
                        .NewShareName = R.NewShareName
                        .NewUserName = R.NewUserName
                        .RelationId = RelId
                        .RestoreDate = R.RestoreDate
                        .RetryBusyCount = R.RetryBusyCount
                        .RetryBusyWait = R.RetryBusyWait
                        .RuleNumber = R.RuleNumber
                        .SaveHistory = R.SaveHistory
                        .SubDir = R.SubDir
                    End With
                    MSPIDesktop.cSyncDBAccess.Tables.RelationRules.AddRelationRulesRow(newRule)
                End If

                ' One rule path is written for each rule and each root. Fixed methods get the same
                ' Action and Flags on every root. Any other method gives the source root Action 4
                ' with Flags 0, and every other root Action 5 with Flags 1. Example: 3 roots with
                ' IdxSourceRoot 1 give actions 5, 4, 5. With IdxSourceRoot -1, every root gets 5.
                For I = 0 To NumRootPaths - 1
                    nRow = MSPIDesktop.cSyncDBAccess.Tables.RelationRulePaths.NewRelationRulePathsRow()
                    With nRow
                        Select Case R.Method
                            Case SyncDBLib.eRelationRuleMethod.DoNotProcess
                                .Action = 3
                                .Flags = 0
                            Case SyncDBLib.eRelationRuleMethod.BidirDelete, _
                                    SyncDBLib.eRelationRuleMethod.BidirNewer
                                .Action = 5
                                .Flags = 1
                            Case SyncDBLib.eRelationRuleMethod.BidirMigrate
                                .Action = 8
                                .Flags = 1
                            Case SyncDBLib.eRelationRuleMethod.ShareReplicate
                                .Action = 13
                                .Flags = 1
                            Case SyncDBLib.eRelationRuleMethod.SendToRSS
                                .Action = 14
                                .Flags = 1
                            Case Else
                                If I = IdxSourceRoot Then
                                    .Action = 4
                                    .Flags = 0
                                Else
                                    .Action = 5
                                    .Flags = CType(1I, Byte)
                                End If
                        End Select
                        .LastAlterDate = Date.UtcNow
                        .LastAlterUser = cSPI.SPI_GetLogonId()
                        .RelationId = RelId
                        .RootNumber = CType(I + 1, Short)
                        .RuleNumber = R.RuleNumber
                    End With
                    MSPIDesktop.cSyncDBAccess.Tables.RelationRulePaths.AddRelationRulePathsRow(nRow)
                Next
            Next

            'Now check for job clone
            If Len(JobName) > 0 Then
                SchId = -1S
                RJD = New JobDefinitionsDataTable()
                SchRows = CType(MSPIDesktop.cSyncDBAccess.Tables.Schedules.Select( _
                "ScheduleName='" & Replace(JobName, "'", "''") & "'"), SyncDBLib.DBTables.SchedulesRow())
                If Not SchRows Is Nothing AndAlso SchRows.Length > 0 Then
                    SchId = CType(SchRows(0)("ScheduleID").ToString, Integer)
                Else
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(4285), JobName) + SPI_Msg(4286), _
                                   MsgBoxStyle.Exclamation, SPI_Msg(4287), MsgBoxResult.Cancel)
                End If
                If SchId >= 0 Then
                    cAdoNet.FillDataTable( _
                    "Select * from JobDefinitions Where ScheduleId=" & SchId & " order by JobStep", _
                                    Nothing, CommandType.Text, 600, Nothing, Nothing, False, RJD, 0, Nothing, Nothing, False)
                    JobStep = 0
                    ' The job's steps are scanned in step order. If the relation is already a
                    ' step, no step is added. Otherwise the new step is the highest existing step
                    ' plus 1. Example: steps 1, 2 and 4 give step 5, and an empty job gives step
                    ' 1.
                    For Each rJob In RJD.Rows
                        If rJob.RelationId = RelId Then
                            DupFound = True
                            Exit For
                        End If
                        If rJob.JobStep > JobStep Then JobStep = rJob.JobStep
                    Next
                    If Not DupFound Then
                        JobStep = JobStep + CShort(1)
                        nJob = MSPIDesktop.cSyncDBAccess.Tables.JobDefinitions.NewJobDefinitionsRow()
                        With nJob
                            .ScheduleId = SchId
                            .JobStep = JobStep
                            .RelationId = RelId
                            .Flags = 0S
                            .LastAlterDate = Date.UtcNow
                            .LastAlterUser = cSPI.SPI_GetLogonId()
                        End With
                        MSPIDesktop.cSyncDBAccess.Tables.JobDefinitions.AddJobDefinitionsRow(nJob)
                    End If
                End If
            End If

            ' The second save writes the rules, rule paths and job step added since the first
            ' save.
            MSPIDesktop.fDesktop.SaveDBTables()
            Return True

        Catch ex As DBConcurrencyException
            SPI_AssertErrAttach(ex, "", "")
        Catch ex As Exception
            AssertDebugNotify(ex, SPI_Msg(4288), MsgBoxStyle.Critical)
        Finally
            ToRelTable.Dispose()
            ToRelTable = Nothing
            ToFTPTable.Dispose()
            ToFTPTable = Nothing
            RelTable.Dispose()
            RelTable = Nothing
            ' Any changes still pending in the shared tables are rejected, so rows added after the
            ' last save, for example by a failure between the two saves, are not left behind for a
            ' later save.
            cSyncDBAccess.Tables.RejectChanges()
            cSPI.SPI_RoutinePop(ofs)
        End Try
    End Function
#End Region

#Region " Event Routines "
#End Region

#End Region

End Class
