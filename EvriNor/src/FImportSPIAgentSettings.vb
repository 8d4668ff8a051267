Imports SPICommonLib
Imports SPILicenseLib
Imports QuaroTo
Imports QuaroTo.SPIServerItem

Public Class FImportSPIAgentSettings
  Private Const ModuleName As String = "FImportSPIAgentSettings"

  ''' <summary>
  ''' This function imports a tab-delimited text file to get SPIAgent information
  ''' </summary>
  Private Function ImportAgents() As Boolean
    Dim nMsgHand As Integer
    Dim fileReader As System.IO.StreamReader = Nothing
    Dim FileString As String
    Dim SplitString() As String
    Dim FieldCount As Integer
    Dim index1 As Integer
    Dim ComputerNameIndex As Integer = -1
    Dim AgentAccessNameIndex As Integer = -1
    Dim LoginNameIndex As Integer = -1
    Dim PasswordIndex As Integer = -1
    Dim TCPPortIndex As Integer = -1
    Dim TraceCIndex As Integer = -1
    Dim TraceSIndex As Integer = -1
    Dim TraceKIndex As Integer = -1
    Dim TraceDIndex As Integer = -1
    Dim TraceWIndex As Integer = -1
    Dim VerifyIndex As Integer = -1
    Dim lineNumber As Integer = 1
    Dim TempString As String
    Dim TotalServersImported As Integer
    Dim TotalServersProcessed As Integer
    Dim ErrMessage As New System.Text.StringBuilder(256)
    Dim Retval As Boolean

    Try
      'Set error trapping
      nMsgHand = cSPI.SPI_RoutinePush("FImportSPIAgentSettings.ImportAgents", eSPIAppTypes.eSPIApp_All)

      'Look for the appropriate file
      If Len(txtImportPath.Text) = 0 Then
        ErrMessage.Append(SPI_Msg(4228))
        Exit Try
      ElseIf Not System.IO.File.Exists(txtImportPath.Text) Then
        ErrMessage.Append(SPI_Msg(4229))
        Exit Try
      End If

      'File was found.  Now open the file
      fileReader = New System.IO.StreamReader(txtImportPath.Text)
      ' A zero-length file is reported before the header search starts.
      If fileReader.EndOfStream Then
        ErrMessage.Append(SPI_Msg(4230))
        Exit Try
      End If

      ' The form stays disabled for the whole import and is re-enabled in Finally.
      Cursor.Current = Cursors.WaitCursor
      Me.Enabled = False

      'Read the first line of the file
      FileString = fileReader.ReadLine
      ' lineNumber counts physical lines from 1, blank ones included, so reported line numbers
      ' match the file.
      lineNumber = 1


      'Find the first line containing information (the header row)
      Do While Len(Trim(Replace(FileString, vbTab, ""))) = 0
        If fileReader.EndOfStream Then
          ErrMessage.Append(SPI_Msg(4230))
          Exit Try
        End If

        FileString = fileReader.ReadLine
        lineNumber += 1
      Loop

      ' COMPUTE THE POSITION OF SPECIFIC FIELDS IN THE FILE BASED ON THE HEADER ROW
      SplitString = FileString.Split(vbTab)
      FieldCount = SplitString.Length

      For index1 = 0 To SplitString.Length - 1
        ' Header names match case-insensitively after trimming spaces.
        TempString = SplitString(index1).Trim.ToLower

        'Trim quotes off of the string
        If TempString.StartsWith(ControlChars.Quote) AndAlso TempString.EndsWith(ControlChars.Quote) Then
          ' Trim with a character removes every leading and trailing quote, so """Password"""
          ' becomes password.
          TempString = TempString.Trim(ControlChars.Quote)
        End If

        If TempString.StartsWith("'"c) AndAlso TempString.EndsWith("'"c) Then
          TempString = TempString.Trim("'"c)
        End If

        Select Case TempString
          ' An empty header cell is allowed and its column is ignored. If a name appears twice,
          ' the later column's index wins.
          Case ""
            'Okay, do nothing
          Case "computername", "computer name", "computer", "server"
            ComputerNameIndex = index1
          Case "agentaccessname", "agent access name", "dnsname", "dns name"
            AgentAccessNameIndex = index1
          Case "loginname", "login name", "login", "logonname", "logon name", "logon"
            LoginNameIndex = index1
          Case "password"
            PasswordIndex = index1
          Case "tcpport", "tcp port"
            TCPPortIndex = index1
          Case "tracec"
            TraceCIndex = index1
          Case "traces"
            TraceSIndex = index1
          Case "tracek"
            TraceKIndex = index1
          Case "traced"
            TraceDIndex = index1
          Case "tracew"
            TraceWIndex = index1
          Case "verify"
            VerifyIndex = index1
          Case Else
            ' Unknown names are collected rather than stopping at once, so all of them are
            ' reported together.
            ErrMessage.Append(String.Format(SPI_Msg(4231), SplitString(index1)))
        End Select
      Next index1

      If ComputerNameIndex = -1 Then
        ErrMessage.Append(SPI_Msg(4232))
      End If
      If LoginNameIndex = -1 Then
        ErrMessage.Append(SPI_Msg(4233))
      End If
      If PasswordIndex = -1 Then
        ErrMessage.Append(SPI_Msg(4234))
      End If

      'If there is an error in the format of the heading line, exit with error.
      If ErrMessage.Length > 0 Then
        ErrMessage.Append(ControlChars.CrLf)
        ErrMessage.Append(SPI_Msg(4235))
        Exit Try
      End If

      'For each line after the header line (until we reach the end of the file)...
      Do Until fileReader.EndOfStream

        'Read the next lines
        FileString = fileReader.ReadLine
        lineNumber += 1

        'Skip blank lines
        If Len(Trim(FileString)) = 0 Then
          GoTo Skip
        End If

        'Next line contains a machine specification
        SplitString = FileString.Split(vbTab)

        'Find out if there are missing fields at the end and force the string to have sufficient fields            
        If SplitString.Length < FieldCount Then
          ' ReDim Preserve pads a short row to the header's width so any header column can be
          ' indexed. The new slots are Nothing and become "" below. For example, a 5-column header
          ' and the row "srv<TAB>admin" give 2 fields, padded to 5 with the last three empty. Rows
          ' longer than the header are kept as they are, and the extra fields are never read.
          ReDim Preserve SplitString(FieldCount - 1)
        End If

        'Set the field values based on the indexes already found for each field
        For index1 = 0 To UBound(SplitString)
          If SplitString(index1) Is Nothing Then
            SplitString(index1) = ""
          Else
            SplitString(index1) = Trim(SplitString(index1))

            'Trim the quotes off of the string
            If SplitString(index1).StartsWith(ControlChars.Quote) _
                      AndAlso SplitString(index1).EndsWith(ControlChars.Quote) Then

              SplitString(index1) = SplitString(index1).Trim(ControlChars.Quote)
            End If

            If SplitString(index1).StartsWith("'"c) _
                      AndAlso SplitString(index1).EndsWith("'"c) Then

              SplitString(index1) = SplitString(index1).Trim("'"c)
            End If
          End If
        Next index1

        'If no user input related to this server then skip the blank line
        'Occurs when the item is a blank line at the end of file.
        If Len(SplitString(ComputerNameIndex)) = 0 AndAlso Len(SplitString(LoginNameIndex)) = 0 AndAlso Len(SplitString(PasswordIndex)) = 0 Then
          GoTo Skip
        End If

        'If an item is missing, then display an error message
        If Len(SplitString(ComputerNameIndex)) = 0 Then
          ErrMessage.Append(String.Format(SPI_Msg(4236), lineNumber, SPI_Msg(4237)) & SPI_Msg(4238) & ControlChars.CrLf)
          GoTo Skip
        ElseIf Len(SplitString(LoginNameIndex)) = 0 Then
          ErrMessage.Append(String.Format(SPI_Msg(4236), lineNumber, SPI_Msg(4239)) & SPI_Msg(4238) & ControlChars.CrLf)
          GoTo Skip
        ElseIf Len(SplitString(PasswordIndex)) = 0 Then
          ErrMessage.Append(String.Format(SPI_Msg(4236), lineNumber, SPI_Msg(4240)) & SPI_Msg(4238) & ControlChars.CrLf)
          GoTo Skip
        End If
        lblStatus.Text = String.Format(SPI_Msg(4241), lineNumber, SplitString(ComputerNameIndex))

        If AgentAccessNameIndex < 0 Then
          TempString = ""
        Else
          TempString = SplitString(AgentAccessNameIndex)
        End If

        Dim thisServerItem As SPIServerItem

        ' The lookup runs before AddServer so that only servers not already found count as
        ' imported. Processed minus imported is passed as the updated count at 488. For example, 5
        ' rows processed with 2 not found gives the arguments 2 and 3.
        thisServerItem = MSPIDesktop.ServerSet.FindServer(SplitString(ComputerNameIndex), TempString, "")
        If thisServerItem Is Nothing Then
          TotalServersImported += 1
        End If

        thisServerItem = MSPIDesktop.ServerSet.AddServer(SplitString(ComputerNameIndex), TempString, "", Nothing, Nothing, False, 0, False)
        TotalServersProcessed += 1

        With thisServerItem
          'Mark the server as using an SPIAgent
          .Flags = .Flags Or ServersFlags.UseSvrAgent

          ' Assign server settings for any values that were found in the import text file

          If AgentAccessNameIndex >= 0 AndAlso Len(SplitString(AgentAccessNameIndex)) > 0 Then
            ' An explicit agent access name wins. Otherwise an existing name is kept, and an empty
            ' one falls back to the server name.
            .AgentAccessName = SplitString(AgentAccessNameIndex)
          ElseIf Len(.AgentAccessName) = 0 Then
            .AgentAccessName = .ServerName
          End If

          If LoginNameIndex >= 0 AndAlso Len(SplitString(LoginNameIndex)) > 0 Then
            ' The login and password are stored only after passing through
            ' SPICrypto.Symmetric.TranslateTo, not as read from the file.
            .AgentReg1 = SPICrypto.Symmetric.TranslateTo(SplitString(LoginNameIndex), 1)
          End If

          If PasswordIndex >= 0 AndAlso Len(SplitString(PasswordIndex)) > 0 Then
            .AgentReg2 = SPICrypto.Symmetric.TranslateTo(SplitString(PasswordIndex), 2)
          End If

          If TCPPortIndex >= 0 AndAlso Len(SplitString(TCPPortIndex)) > 0 Then
            ' TryParse writes its result back into .PortNumber even when parsing fails. A
            ' non-numeric port therefore leaves the port at 0, as well as adding an error line.
            If Integer.TryParse(SplitString(TCPPortIndex), .PortNumber) = False Then
              ErrMessage.Append(String.Format(SPI_Msg(4242), lineNumber, SPI_Msg(4243), SplitString(TCPPortIndex)) & SPI_Msg(4244) & ControlChars.CrLf)
            End If
          End If

          ' Trace values are case-insensitive. An empty cell leaves the flag as it was, yes-values
          ' set it and no-values clear it.
          If TraceCIndex >= 0 AndAlso Len(SplitString(TraceCIndex)) > 0 Then
            Select Case SplitString(TraceCIndex).ToLower
              Case "y", "yes", "t", "true"
                .Flags = CType(.Flags Or ServersFlags.MiscAgentTraceC, ServersFlags)
              Case "n", "no", "f", "false"
                .Flags = CType(.Flags And Not ServersFlags.MiscAgentTraceC, ServersFlags)
              Case Else
                ErrMessage.Append(String.Format(SPI_Msg(4242), lineNumber, SPI_Msg(4245), SplitString(TraceCIndex)) & SPI_Msg(4244) & ControlChars.CrLf)
            End Select
          End If

          If TraceSIndex >= 0 AndAlso Len(SplitString(TraceSIndex)) > 0 Then
            Select Case SplitString(TraceSIndex).ToLower
              Case "y", "yes", "t", "true"
                .Flags = CType(.Flags Or ServersFlags.MiscAgentTraceS, ServersFlags)
              Case "n", "no", "f", "false"
                .Flags = CType(.Flags And Not ServersFlags.MiscAgentTraceS, ServersFlags)
              Case Else
                ErrMessage.Append(String.Format(SPI_Msg(4242), lineNumber, SPI_Msg(4246), SplitString(TraceSIndex)) & SPI_Msg(4244) & ControlChars.CrLf)
            End Select
          End If

          If TraceKIndex >= 0 AndAlso Len(SplitString(TraceKIndex)) > 0 Then
            Select Case SplitString(TraceKIndex).ToLower
              Case "y", "yes", "t", "true"
                .Flags = CType(.Flags Or ServersFlags.MiscAgentTraceK, ServersFlags)
              Case "n", "no", "f", "false"
                .Flags = CType(.Flags And Not ServersFlags.MiscAgentTraceK, ServersFlags)
              Case Else
                ErrMessage.Append(String.Format(SPI_Msg(4242), lineNumber, SPI_Msg(4247), SplitString(TraceKIndex)) & SPI_Msg(4244) & ControlChars.CrLf)
            End Select
          End If

          If TraceDIndex >= 0 AndAlso Len(SplitString(TraceDIndex)) > 0 Then
            Select Case SplitString(TraceDIndex).ToLower
              Case "y", "yes", "t", "true"
                .Flags = CType(.Flags Or ServersFlags.MiscAgentTraceD, ServersFlags)
              Case "n", "no", "f", "false"
                .Flags = CType(.Flags And Not ServersFlags.MiscAgentTraceD, ServersFlags)
              Case Else
                ErrMessage.Append(String.Format(SPI_Msg(4242), lineNumber, SPI_Msg(4248), SplitString(TraceDIndex)) & SPI_Msg(4244) & ControlChars.CrLf)
            End Select
          End If

          If TraceWIndex >= 0 AndAlso Len(SplitString(TraceWIndex)) > 0 Then
            Select Case SplitString(TraceWIndex).ToLower
              Case "y", "yes", "t", "true"
                .Flags = CType(.Flags Or ServersFlags.MiscAgentTraceW, ServersFlags)
              Case "n", "no", "f", "false"
                .Flags = CType(.Flags And Not ServersFlags.MiscAgentTraceW, ServersFlags)
              Case Else
                ErrMessage.Append(String.Format(SPI_Msg(4242), lineNumber, SPI_Msg(4249), SplitString(TraceWIndex)) & SPI_Msg(4244) & ControlChars.CrLf)
            End Select
          End If

          If VerifyIndex >= 0 AndAlso Len(SplitString(VerifyIndex)) > 0 Then
            Select Case SplitString(VerifyIndex).ToLower
              Case "y", "yes", "t", "true"
                ' TestAgentConnection saves the database before connecting and writes its problems
                ' into the same ErrMessage. Its return value is not used.
                TestAgentConnection(thisServerItem, ErrMessage)
              Case "n", "no", "f", "false"
              Case Else
                ErrMessage.Append(String.Format(SPI_Msg(4242), lineNumber, SPI_Msg(4250), SplitString(VerifyIndex)) & SPI_Msg(4244) & ControlChars.CrLf)
            End Select
          End If
        End With

        ' Once the accumulated text passes 1000 characters the import stops. Rows already
        ' processed stay in the server set and are still saved in Finally. Messages from
        ' connection tests count toward this limit.
        If ErrMessage.Length > 1000 Then
          ErrMessage.Append(SPI_Msg(4251) & SPI_Msg(3784))
          Exit Try
        End If
Skip:
      Loop

      ' Retval becomes True only when the loop reaches end of file. Every Exit Try returns False,
      ' which keeps the form open in cmdImport_Click: empty path, missing or empty file, header
      ' errors, or too many errors. Row-level errors still return True.
      Retval = True
    Catch ex As Exception
      ' The exception text is reported with the line being read. Finally still closes the reader,
      ' shows the messages and saves.
      ErrMessage.Append(String.Format(SPI_Msg(4252), lineNumber) & ex.Message & ControlChars.CrLf & SPI_Msg(4253))
    Finally

      ' The reader is closed on every exit path, including early Exit Try and exceptions.
      If fileReader IsNot Nothing Then
        fileReader.Close()
        fileReader.Dispose()
        fileReader = Nothing
      End If
      ' The summary is appended on every path, including early exits. If no row was read, both
      ' counts are 0.
      ErrMessage.Append(String.Format(SPI_Msg(4254), TotalServersImported, TotalServersProcessed - TotalServersImported))

      If ErrMessage.Length > 0 Then
        cSPI.SPIMsgBox(ErrMessage.ToString, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
      End If

      ' The database update runs in Finally, so servers added before an early stop or an exception
      ' are saved too.
      MSPIDesktop.ServerSet.UpdateDatabase()

      Me.Enabled = True

      'Set error trapping and set mouse cursor properly
      Cursor.Current = Cursors.Default
      cSPI.SPI_RoutinePop(nMsgHand)
    End Try

    Return Retval
  End Function

  ''' <summary>
  ''' When the user clicks the CMDBrowse button, let the user browse to adjust ImportPath.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks>
  ''' </remarks>
  Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
    Dim nMsgHand As Integer
    Dim FD As OpenFileDialog

    Try
      'Set error trapping
      nMsgHand = cSPI.SPI_RoutinePush("FImportSPIAgentSettings.cmdBrowse_Click", eSPIAppTypes.eSPIApp_All)
      FD = New OpenFileDialog()

      With FD
        .CheckFileExists = True
        .CheckPathExists = True
        .DefaultExt = ".txt"
        .Filter = "Text Files (*.txt;*.csv)|*.txt;*.csv|All files (*.*)|*.*"
        .FilterIndex = 0
        If Len(txtImportPath.Text) > 0 Then
          ' Browsing starts in the folder of the path already typed, if any.
          .InitialDirectory = cSPI.SPI_GetDirFromPath(txtImportPath.Text, False)
        End If
        .Multiselect = False
        .ReadOnlyChecked = True
        .Title = SPI_Msg(4255)
        .ValidateNames = True

        If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
          txtImportPath.Text = .FileName
        End If
      End With

      FD.Dispose()
      FD = Nothing

    Catch ex As Exception
      SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

    Finally
      'Set error trapping
      cSPI.SPI_RoutinePop(nMsgHand)
    End Try
  End Sub

  ''' <summary>
  ''' When the user clicks on the "Cancel" button, exit
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks>
  ''' </remarks>
  Private Sub cmdCancelImport_Click(sender As Object, e As EventArgs) Handles cmdCancelImport.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' When the user clicks the Import button, import the agent settings
  '''   and close the form if the import succeeded.
  ''' </summary>  
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks>
  ''' </remarks>
  Private Sub cmdImport_Click(sender As Object, e As EventArgs) Handles cmdImport.Click
    Dim nMsgHand As Integer

    Try
      'Set error trapping
      nMsgHand = cSPI.SPI_RoutinePush("FImportSPIAgentSettings.cmdImport_Click", eSPIAppTypes.eSPIApp_All)

      If ImportAgents() Then
        Me.Close()
      End If

    Catch ex As Exception
      SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

    Finally
      'Set error trapping
      cSPI.SPI_RoutinePop(nMsgHand)
    End Try
  End Sub

  ''' <summary>
  ''' This routine is called when the user presses F1 
  ''' It is run within a try-catch in case the help file can't be located correctly
  ''' </summary>  
  ''' <remarks>
  ''' </remarks>
  Private Sub FSPIImportSPIAgentSettings_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles MyBase.HelpRequested
    Try
      System.Windows.Forms.Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "125")
      hlpevent.Handled = True
    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Sub


  ''' <summary>
  ''' Create the form
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks>
  ''' </remarks>
  Private Sub FImportSPIAgentSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim nMsgHand As Integer
    Dim nLibHand As Integer


    Try
      'Set error trapping
      nMsgHand = cSPI.SPI_RoutinePush("FImportSPIAgentSettings.FImportSPIAgentSettings_Load", eSPIAppTypes.eSPIApp_All)

      'set form icon and status
      nLibHand = cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPIStatusBarMessageText, SPI_Msg(27), -1, Cursors.WaitCursor, Nothing, Nothing, False)
      Me.Icon = MSPIDesktop.fDesktop.Icon
      Me.ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active

      'Initialize the server set
      MSPIDesktop.ServerSet.Initialize(Nothing)

    Catch ex As Exception
      AssertDebugNotify(ex, "", MsgBoxStyle.Critical)

    Finally
      cForms.SPI_UpdateStatusBar(ObteLix.SPIForms.SPIStatusBarEnum.SPIStatusBarMessageRestore, "", nLibHand, Nothing, Nothing, Nothing, False)

      'Set error trapping and set mouse cursor properly
      cSPI.SPI_RoutinePop(nMsgHand)
    End Try

  End Sub

  ''' <summary>
  ''' Test connection to the SPIAgent on ServerItem machine. Errors SPIErr_Description caller for more information.
  ''' </summary>
  ''' <param name="ServerItem">QuaroTo.SPIServerItem. Server to verify.</param>
  ''' <param name="MessageText">Text that will be displayed at completion if there are issues.</param>
  ''' <returns>Always False; problems are reported in MessageText.</returns>
  ''' <remarks>
  ''' Errors may occur because of a A) Technical problem B) Server is already open by someone else.
  ''' If B) SPAgent.LoggedOntoAgent is FALSE and an error is NOT returned.
  ''' In this case a message is inserted into MessageText. 
  ''' </remarks>
  Private Function TestAgentConnection(ByVal ServerItem As SPIServerItem, ByVal MessageText As System.Text.StringBuilder) As Boolean
    Dim nMsgHand As Integer
    Dim thisServerItem As SPIServerItem
    Dim SPAgentInfo As New SPIAgentSetLib.SPIAgentItem.SPI_SERVER_INFO
    Dim Domain As String = ""
    Dim bWorked As Boolean
    Dim thisAgent As SPIAgentSetLib.SPIAgentItem = Nothing
    Dim pWithTok As Boolean
    Dim Guid As Guid
    Dim SPIException As SPICommonLib.SPIException

    TestAgentConnection = False

    'Alert the user that the connect procedure has started.
    Try
      'Set error trapping
      nMsgHand = cSPI.SPI_RoutinePush("FImportSPIAgentSettings.TestAgentConnection", eSPIAppTypes.eSPIApp_All)
      lblStatus.Text = String.Format(SPI_Msg(4256), ServerItem.DisplayName)

      'Save all server items before connecting.
      MSPIDesktop.ServerSet.UpdateDatabase()

      ' The local server is the default. ImportAgents always sets UseSvrAgent before calling here,
      ' so from there the agent branch is taken.
      thisServerItem = MSPIDesktop.ServerSet.LocalServer
      With ServerItem
        If (.Flags And ServersFlags.UseSvrAgent) <> 0 Then

          thisServerItem = ServerItem

          'Attach to the agent
          thisAgent = MSPIDesktop.AgentSet.AttachAgent( _
            thisServerItem.ServerName, _
            thisServerItem.AgentAccessName, _
            thisServerItem.PortNumber, _
            thisServerItem.ServerId, _
            Guid.Empty, Guid, True, _
            thisServerItem.AgentReg1, thisServerItem.AgentReg2, _
            -1, Nothing _
          )

        Else
          ' Without UseSvrAgent the local agent is tested instead of attaching to a remote one.
          thisAgent = MSPIDesktop.AgentSet.LocalAgent
        End If

        'Initialize the session
        SPIException = MSPIDesktop.AgentSet.ConnectAgentToSession(thisAgent, pWithTok, True, True, Domain)

        'You cannot connect to this agent
        If Not thisAgent.LoggedOntoAgent Then
          ' A failed logon with no exception still adds a message. The text depends on
          ' SPIErr_Number, and -1326 is handled apart from all other codes.
          If SPIException Is Nothing Then
            If cSPI.SPIErr_Number <> -1326 Then
              MessageText.Append(SPI_Msg(2193))
              MessageText.Append(vbCrLf)
            Else
              MessageText.Append("Unknown error. ")
              MessageText.Append(vbCrLf)
            End If
          Else
            If cSPI.SPIErr_Number <> -1326 Then
              MessageText.Append(SPIException.Message & vbCrLf & SPI_Msg(2193))
              MessageText.Append(vbCrLf)
            Else
              MessageText.Append(SPIException.Message)
              MessageText.Append(vbCrLf)
            End If
          End If
          Exit Try
        End If

        'The connection succeeded.  Reset the token privileges.
        If pWithTok Then thisServerItem.PrivilegesEnabled = 0

        If thisServerItem IsNot Nothing AndAlso Not thisAgent.LoggedOntoAgent AndAlso Len(thisServerItem.AgentReg1) > 0 Then
          MessageText.Append(cSPI.SPIErr_Description)
          MessageText.Append(vbCrLf)
          Exit Try
        End If

        'Invoke a service to test the agent.
        SPAgentInfo.ServerName = .ServerName
        SPAgentInfo.Comment = .ServerName

        ' Server info is stored only when the call worked and SV_Type is nonzero. Otherwise a
        ' failure line is appended.
        bWorked = thisAgent.SPIAgent_GetServerInfo(SPAgentInfo, False)

        'Store the server information returned by the agent
        If bWorked AndAlso SPAgentInfo.SV_Type <> 0 Then

          .SvrInfo = SPAgentInfo

          .ServerVoid = False

          'Set the agent availability flag
          If (SPAgentInfo.SV_Flags And eSV_FlagConstants.eSV_OK) <> 0 Then
            .Flags = .Flags Or ServersFlags.UseSvrAgentAvailable
          Else
            .Flags = .Flags And Not ServersFlags.UseSvrAgentAvailable
          End If

          If thisServerItem IsNot Nothing Then thisServerItem.SaveAgentVersion(thisAgent)
        Else
          MessageText.Append( _
            SPI_Msg(2196, .ServerName) _
            & SPI_Msg(2197) & cSPI.SPIErr_Description)
          MessageText.Append(vbCrLf)
        End If
      End With
    Catch ex As Exception
      ' Exceptions are recorded and turned into a message rather than rethrown, so one failing
      ' test does not stop the import loop.
      SPI_AssertErrAttach(ex, "", "")
      MessageText.Append( _
        SPI_Msg(2196, ServerItem.ServerName) _
        & SPI_Msg(2197) & cSPI.SPIErr_Description)
      MessageText.Append(vbCrLf)

    Finally
      'Set error trapping
      cSPI.SPI_RoutinePop(nMsgHand)
    End Try
  End Function

End Class
