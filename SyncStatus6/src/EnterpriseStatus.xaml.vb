Imports System.Data
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.VisualBasic.FileIO
Imports SPIDBLib.SPICmds
Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SPIMsgManager
Imports SPIAgentSetLib
Imports QuaroTo
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.Theming
Imports Telerik.Windows.Controls.Navigation
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Partial Public Class EnterpriseStatus
   Inherits Window

   ''' <summary>
   ''' Auto-reset handle created in the signaled state: the first wait on it returns at once, and
   ''' after that each Set releases a single waiting thread before the handle resets itself.
   ''' </summary>
   Public WorkIsReadyEvent As New System.Threading.EventWaitHandle(True, System.Threading.EventResetMode.AutoReset)
   Private Const ModuleName As String = "EnterpriseStatus"
   Private m_SecurityGranted As New Dictionary(Of Guid, AgentMsg_SecurityGrantedFlags)
   ''' <summary>
   ''' Set by RegistryValuesGet to a folder under the user's Documents folder, always ending in a
   ''' backslash so that a file name can be appended directly.
   ''' </summary>
   Private m_OptionsFolder As String
   ''' <summary>
   ''' Cleared by btnResetLayout_Click so that the RegistryValuesSet call made while the window
   ''' closes does not write the current grid layout back over the one that was just reset.
   ''' </summary>
   Private m_AllowGridSave As Boolean = True
   ''' <summary>
   ''' Set at the end of SyncStatus_Initialized. Each CanExecute handler returns before touching
   ''' cSPI or the grid while this is False, which leaves its command disabled.
   ''' </summary>
   Private m_Initialized As Boolean
   ''' <summary>
   ''' Created and loaded in RegistryValuesGet. It stays Nothing if that routine fails before
   ''' reaching it, so RegistryValuesSet and btnResetLayout_Click both test for Nothing before using
   ''' it.
   ''' </summary>
   Private m_GridViewSettings As RadGridViewSettings

   Public Sub New()

      ' The theme is assigned before InitializeComponent, so it is already in place when the XAML
      ' controls are created.
      If System.Windows.SystemParameters.HighContrast Then
         StyleManager.ApplicationTheme = New Office_BlackTheme
      End If
      ' This call is required by the designer.
      InitializeComponent()
   End Sub

   Private Sub InitializeForm()
      Const RoutineName As String = "InitializeForm"
      Dim SPINdx As Integer

      Try
         ' Every routine pushes its qualified name onto cSPI first and pops the returned index in
         ' Finally, so the push and pop stay paired on each exit path, including Exit Sub inside
         ' the Try.
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' Publishes this window through the global frmEntStatus.
         frmEntStatus = Me
         ' Held True for the whole setup so that SyncStatus_Closing cancels any close request
         ' while the grid and connections are being built. Finally sets it back to False.
         g_HaveSharedLocks = True

         ' Restores the window size and the saved grid layout before the grid is bound and the
         ' window is shown.
         RegistryValuesGet()

         ' Set up main display grid 
         MSyncStatus.GridView = GridTables.Jobs.DefaultView
         ' The default order is JobIconType, then ScheduleName. It is set on the DataView, so rows
         ' that UpdateDisplay later merges into GridTables.Jobs take this order automatically.
         MSyncStatus.GridView.Sort = "JobIconType, ScheduleName"
         ' The grid shows the view over GridTables.Jobs. AsyncTables.Jobs is never bound directly;
         ' its changes reach the grid only through UpdateDisplay.
         gridStatus.ItemsSource = MSyncStatus.GridView

         ' The window becomes visible before ConnectToSchedulers runs, so the user sees it while
         ' each scheduler connection is attempted.
         Visibility = Windows.Visibility.Visible

         ConnectToSchedulers()


         ' lblMessage is hidden only after the connection pass ends. If an exception is thrown
         ' earlier, Catch skips this step and the label keeps its current visibility.
         lblMessage.Visibility = Windows.Visibility.Hidden

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         g_HaveSharedLocks = False
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Teardown when the window closes. The static Processing flag is set once and never cleared, so
   ''' the teardown runs at most once per process, even if Closed is raised again.
   ''' </summary>
   Private Sub SyncStatus_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
      Const RoutineName As String = "SyncStatus_Closed"
      Dim SPINdx As Integer
      Dim cStatusCommunication As New StatusCommunication

      Static Dim Processing As Boolean

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         If Processing Then
            Return
         End If
         Processing = True

         ' The StatusCommunication created in the declaration is dropped straight away; the
         ' teardown itself works on the shared objects below.
         cStatusCommunication = Nothing

         ' Drop Connection to SID Services (Sync)
         cSPI.SPI_TerminateProgram = True

         ' Tell the Server and Sync objects to do their self-cleanup.
         If cSyncAsyncMsgs IsNot Nothing Then
            ' The messaging object and ServerSet are disposed only when they exist, and each
            ' reference is then cleared so that nothing later uses a disposed instance.
            cSyncAsyncMsgs.Dispose()
            cSyncAsyncMsgs = Nothing
         End If

         If ServerSet IsNot Nothing Then
            ServerSet.Dispose()
            ServerSet = Nothing
         End If

         ' Unlike the two objects above, cSyncCommon is disposed without a Nothing check.
         cSyncCommon.Dispose()
         cSyncCommon = Nothing

         ' The log is stopped only after the dispose calls have run.
         cSPI.cSPILog.LogStop()

      Catch ex As Exception
         ' This handler attaches the error and rethrows it, instead of showing the usual
         ' notification.
         SPI_AssertErrAttach(ex)
         Throw
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Vetoes closing while g_HaveSharedLocks is set. RegistryValuesSet still runs when the close is
   ''' cancelled, so the window geometry and grid state are saved on every close attempt.
   ''' </summary>
   Private Sub SyncStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
      Const RoutineName As String = "SyncStatus_Closing"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' Can't terminate if Jobs Pane is processing a button
         If g_HaveSharedLocks Then
            ' Do not close because there are active locks
            e.Cancel = True
            ' The cancelled close is written to the log, so a window that refuses to close can be
            ' traced.
            cSPI.cSPILog.InsertMsg("Form close ignored due to active locks. ", True)
         End If

         ' Saves the window size, window state and grid layout to the registry and the grid
         ' settings.
         RegistryValuesSet()

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Initialized is raised before Loaded. This handler creates cSPI, which every other routine
   ''' here uses, so no other routine in the window can run before this one.
   ''' </summary>
   Private Sub SyncStatus_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
      Const RoutineName As String = "SyncStatus_Initialized"
      Dim cAppInitialize As New AppInitialize
      Dim SPINdx As Integer
      Dim CurThreadID As Integer

      Try
         ' cSPI has to exist before SPI_RoutinePush can be called, so it is constructed ahead of
         ' the push, unlike in the other routines.
         cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, _
                       SPI_ProductVersion(), SPI_AssemblyVersion(), True, _
                       SPICommon.AgentPgmIDs.SyncStatus)
         ' When the alternate executable is present in AppPath, the product name, product id and
         ' window title are switched. Later paths, such as the ServersData.xml folder in
         ' ServerListToXML, are built from ProductName, so this must happen first.
         If IO.File.Exists(AppPath & "MigratePro.exe") Then
            cSPI.ProductName = "MigratePro"
            cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.MigratePro
            Title = "MigratePro Enterprise Status"
         End If
         ' Log file names get the process and thread identifier as a prefix.
         cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId() & " " & "SyncStatus"

         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' Identify thread for log file and in case we need to debug
         CurThreadID = Thread.CurrentThread.ManagedThreadId
         ' Thread.Name can be assigned only once in .NET, so the thread is named only when it has
         ' no name yet; a second assignment would throw.
         If Len(Thread.CurrentThread.Name) = 0 Then
            Thread.CurrentThread.Name = "Main Thread"
         End If

         ' Perform general tasks such as open up the log file, initialize call-back messaging, load the scheduler grid, etc.
         If cAppInitialize.AppInit Then
            ' On success the initializer object is dropped. On failure Close is requested instead.
            cAppInitialize = Nothing
         Else
            ' There was a problem and the program will terminate
            Me.Close()
         End If
         ' This line runs after either branch of AppInit, so the flag is True even after Close has
         ' been requested.
         m_Initialized = True

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Rebuilds g_StatusServers from ServerSet and rewrites ServersData.xml under the shared data
   ''' folder. Nothing is written when ServerSet is Nothing.
   ''' </summary>
   Private Sub ServerListToXML()
      '----------------------------------------------------------------------------------------------------
      ' PURPOSE: Keep an updated ServerList.xml file up to date so that it can be called quickly the next
      '          time SyncStatus is started and so that other login/logout tasks can be done outside of
      '          Status.
      '----------------------------------------------------------------------------------------------------
      Const RoutineName As String = "ServerListToXML"
      Dim SPINdx, Ndx As Integer
      Dim ServerRow As XMLServers.ServersRow
      Dim ServerFilePath As String

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         If ServerSet IsNot Nothing Then
            ' Transfer servers from ServerSet to g_StatusServers table
            g_StatusServers.Clear()
            ' ServerSet is indexed from 1 through Count.
            For Ndx = 1 To ServerSet.Count
               ' Skips empty slots, servers with a blank name, and servers without the
               ' ConnectToServer bit. For example, an entry whose Flags hold only other bits gives
               ' (Flags And ConnectToServer) = 0 and is left out of the file.
               If ServerSet(Ndx) IsNot Nothing AndAlso Len(ServerSet(Ndx).ServerName) > 0 AndAlso _
                                       (ServerSet(Ndx).Flags And SPIServerItem.ServersFlags.ConnectToServer) <> 0 Then
                  ' Each row copies the access name, flags, port, id and name, the same fields
                  ' ConnectToSchedulers uses to connect.
                  ServerRow = g_StatusServers.Servers.NewServersRow
                  With ServerRow
                     .AgentAccessName = ServerSet(Ndx).AgentAccessName
                     .Flags = ServerSet(Ndx).Flags
                     .PortNumber = ServerSet(Ndx).PortNumber
                     .ServerId = ServerSet(Ndx).ServerId
                     .ServerName = ServerSet(Ndx).ServerName
                  End With
                  g_StatusServers.Servers.AddServersRow(ServerRow)
               End If
            Next

            ' The file lives under a product-named folder inside cSPI.SharedDataFolder.
            ServerFilePath = cSPI.SharedDataFolder & "\Contoso\" & cSPI.ProductName & _
                                                                         "\ServersData.xml"
            ' An existing file is deleted and then written again from scratch. If the file is
            ' missing, the folder is created when needed, so WriteXml always has a directory to
            ' write into.
            If IO.File.Exists(ServerFilePath) Then
               IO.File.Delete(ServerFilePath)
            ElseIf Not IO.Directory.Exists(cSPI.SharedDataFolder & "\Contoso\" & _
                                                                                cSPI.ProductName) Then
               IO.Directory.CreateDirectory(cSPI.SharedDataFolder & "\Contoso\" & _
                                                                                cSPI.ProductName)
            End If
            ' The rows added above are committed before the table is written.
            g_StatusServers.AcceptChanges()
            g_StatusServers.WriteXml(ServerFilePath)
         End If

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Adds a server through ServerSet.AddServer and then sets its port and flags. Assigning Flags
   ''' replaces whatever flags AddServer set with ConnectToServer alone, so ServerListToXML and
   ''' ConnectToSchedulers will both include the server.
   ''' </summary>
   Private Sub AddServerToList(ByVal NewServerName As String, ByVal NewAccessName As String, _
                                                                             ByVal NewPort As Integer)
      Const RoutineName As String = "AddServerToList"
      Dim SPINdx As Integer
      Dim CurrentServer As SPIServerItem

      ' This routine has no Try, so SPI_RoutinePop runs only when AddServer and the assignments
      ' succeed.
      SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

      CurrentServer = ServerSet.AddServer(NewServerName, NewAccessName, _
                                                            "", Nothing, Nothing, False, 0, False)
      With CurrentServer
         .PortNumber = NewPort
         .Flags = SPIServerItem.ServersFlags.ConnectToServer
      End With

      cSPI.SPI_RoutinePop(SPINdx)
   End Sub

   ''' <summary>
   ''' Reads the saved window geometry from the SyncStatusE key under HKEY_CURRENT_USER, creating
   ''' the key when it is missing. It then prepares the options folder and loads the saved grid
   ''' layout.
   ''' </summary>
   Private Sub RegistryValuesGet()
      Const RoutineName As String = "RegistryValuesGet"
      Dim SPINdx As Integer
      Dim hKey As RegistryKey = Nothing
      Dim Value As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' The key is opened read-only, because this routine only reads values.
         hKey = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\SyncStatusE", False)
         If hKey Is Nothing Then
            hKey = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\SyncStatusE")
            If hKey Is Nothing Then
               ' When the key can be neither opened nor created, an error with code 1010 is
               ' attached and raised, so the outer Catch reports it.
               cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\SyncStatusE", True)
               cSPI.SPI_ErrRaise()
            End If
         End If

         ' WindowState is forced to Normal first, so the Height and Width below apply to the
         ' restored size. Only a stored Maximized state is applied; any other stored state opens
         ' the window Normal.
         Me.WindowState = System.Windows.WindowState.Normal
         ' A separate Try means a bad registry value is only recorded. The options folder and the
         ' grid settings below are still set up.
         Try
            ' A missing value reads as 0, and values of 0 or less keep the size from the XAML. For
            ' example, with no WinHeight value the height stays as designed.
            Value = CInt(hKey.GetValue("WinHeight", 0))
            If Value > 0 Then
               Me.Height = Value
            End If
            Value = CInt(hKey.GetValue("WinWidth", 0))
            If Value > 0 Then
               Me.Width = Value
            End If
            Value = CInt(hKey.GetValue("WinStateNum", 0))
            ' WinStateNum holds the integer value of a WindowState and is compared as an integer.
            If Value = CInt(System.Windows.WindowState.Maximized) Then
               Me.WindowState = System.Windows.WindowState.Maximized
            End If
         Catch ex As Exception
            SPI_AssertErrAttach(ex)
         End Try

         ' Any trailing backslash is removed from the Documents path and the rest is rebuilt with
         ' separators, so the folder ends in exactly one backslash.
         m_OptionsFolder = cSPI.SPI_NoBackslashAtEnd(My.Computer.FileSystem.SpecialDirectories.MyDocuments) & _
                                            "\" & "Contoso" & "\" & "EvriNor" & "\"
         ' The folder is created on first use, so later file access finds it.
         If Not IO.Directory.Exists(m_OptionsFolder) Then IO.Directory.CreateDirectory(m_OptionsFolder)

         ' The settings object is bound to gridStatus, and LoadState restores the saved layout.
         ' RegistryValuesSet and btnResetLayout_Click later use the same instance.
         m_GridViewSettings = New RadGridViewSettings(Me.gridStatus)
         m_GridViewSettings.LoadState()

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         ' The key is closed in Finally, whether the read succeeded or failed.
         If hKey IsNot Nothing Then
            hKey.Close()
            hKey = Nothing
         End If
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Counterpart of RegistryValuesGet: it writes the geometry to the same key and saves the grid
   ''' layout. It is called from SyncStatus_Closing.
   ''' </summary>
   Private Sub RegistryValuesSet()
      Const RoutineName As String = "RegistryValuesSet"
      Dim SPINdx As Integer
      Dim hKey As RegistryKey = Nothing

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)
         ' The key is opened writable this time, because values are set below.
         hKey = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\SyncStatusE", True)
         If hKey Is Nothing Then
            hKey = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\SyncStatusE")
            If hKey Is Nothing Then
               cSPI.SPI_ErrAttach(1010, SPI_Msg(2872) & cSPI.ProductRegBaseKey & "\SyncStatusE", True)
               cSPI.SPI_ErrRaise()
            End If
         End If

         ' Each step writes a log message, so a failure during shutdown can be located in the log.
         cSPI.cSPILog.InsertMsg("Have hKEY", True)

         ' Save the width and height unless it is maximized.
         If WindowState = Windows.WindowState.Normal Then
            cSPI.cSPILog.InsertMsg(String.Format("Height={0}, Width={1}", Height, Width), True)
            ' Height and Width are saved only while the window is Normal, so a maximized size
            ' never replaces the restore size. WinStateNum is saved in every state; a stored
            ' Minimized value is opened as Normal by RegistryValuesGet.
            If Me.Height > 0 Then
               hKey.SetValue("WinHeight", CInt(Me.Height))
               hKey.SetValue("WinWidth", CInt(Me.Width))
            End If
         End If
         cSPI.cSPILog.InsertMsg("WindowState=" & WindowState.ToString, True)
         ' The state is stored as its integer value, which RegistryValuesGet compares with
         ' Maximized.
         hKey.SetValue("WinStateNum", CInt(WindowState))

         ' The grid is not saved after a reset, so the default layout is still in place at the
         ' next start.
         If m_AllowGridSave AndAlso m_GridViewSettings IsNot Nothing Then
            cSPI.cSPILog.InsertMsg("m_GridViewSettings.SaveState", True)
            m_GridViewSettings.SaveState()
         End If

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         ' As in RegistryValuesGet, the key is closed on every path.
         If hKey IsNot Nothing Then
            hKey.Close()
            hKey = Nothing
         End If
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Resets the saved grid layout and then closes the window. m_AllowGridSave is cleared before
   ''' Close, because Close raises Closing, which calls RegistryValuesSet; that call would otherwise
   ''' save the current layout again.
   ''' </summary>
   Private Sub btnResetLayout_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
      Const RoutineName As String = "btnResetLayout_Click"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         Dim sGridSett = m_OptionsFolder & "EStatusGrid.xml"

         If m_GridViewSettings IsNot Nothing Then
            ' ResetState is called only when a settings object exists. Otherwise the user is told
            ' there is nothing to reset.
            m_GridViewSettings.ResetState()
            cSPI.SPIMsgBox("The program will now close. When you start it again it will load with the default grid layout. ", MsgBoxStyle.OkOnly)
            m_AllowGridSave = False
            Me.Close()
         Else
            cSPI.SPIMsgBox("There are no saved grid settings to reset. ", MsgBoxStyle.OkOnly)
         End If

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Runs the same checks as CmdStart_CanExecute, but shows a message for each failure. When all
   ''' checks pass, it asks StatusCommunication to launch the schedule on the scheduler named in the
   ''' row.
   ''' </summary>
   Private Sub CmdStart_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
      Const RoutineName As String = "CmdStart_Executed"
      Dim SPINdx As Integer
      Dim cStatusCommunication As New StatusCommunication
      Dim JobsDBLocations As DBLocation

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' With no row selected, the event is left unhandled and the routine does nothing.
         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                        Not TypeOf gridStatus.SelectedItem Is DataRowView Then
            Exit Sub
         End If

         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)
         ' Once a row is selected the command is marked handled, so it stops routing even if a
         ' later check refuses to start the job.
         e.Handled = True

         With CType(SelItem.Row, DBGridData.JobsRow)
            ' SecGranted is read as flag bits. For example, a row that grants only CanAbortJob
            ' gives 0 when masked with CanStartJob, so the start is refused.
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanStartJob) = 0 Then
               cSPI.SPIMsgBox("You do not have sufficient permissions to start this job.", MsgBoxStyle.OkOnly)
               Exit Sub
            End If

            ' Find the location of the DB
            If Not m_DBLocations.ContainsKey(.DBGUID) Then
               cSPI.SPIMsgBox("The database location is unknown for this job and the Job Log cannot be displayed. ", MsgBoxStyle.OkOnly)
               Exit Sub
            End If
            JobsDBLocations = m_DBLocations.Item(.DBGUID)

            ' A job that is already running cannot be started again.
            If .JobStatus = "B" OrElse .JobStatus = "M" Then
               ' A row whose JobStatus is "B" or "M" counts as running, and starting it is
               ' refused.
               cSPI.SPIMsgBox(SPI_Msg(4396), MsgBoxStyle.OkOnly, SPI_Msg(4397))
               Exit Sub
            End If


            ' The schedule and the scheduler's name, GUID, access name and port are all taken from
            ' the selected row.
            cStatusCommunication.LaunchJobViaStatusD(.ScheduleName, .JobType, .SchedulerGuid, _
                                              .SchedulerName, .SchedulerAccessName, .SchedulerPort)

         End With

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Decides whether Start is enabled; WPF can call it often. It has the same gates as
   ''' CmdStart_Executed, without messages, and passes SPI_NOFLAGS to SPI_RoutinePush.
   ''' </summary>
   Private Sub CmdStart_CanExecute(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
      Const RoutineName As String = "CmdStart_CanExecute"
      Dim SPINdx As Integer

      If Not m_Initialized Then Exit Sub

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.SPI_NOFLAGS)

         ' CanExecute starts False, so every early exit below leaves the command disabled.
         e.CanExecute = False
         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                                Not TypeOf gridStatus.SelectedItem Is DataRowView Then Exit Sub
         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)

         ' Handled is set only once a row is found. With no selection the event keeps routing.
         e.Handled = True
         With CType(SelItem.Row, DBGridData.JobsRow)
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanStartJob) = 0 Then
               Exit Sub
            End If
            ' Find the location of the DB
            If Not m_DBLocations.ContainsKey(.DBGUID) Then
               Exit Sub
            End If
            ' A job that is already running cannot be started again.
            If .JobStatus = "B" OrElse .JobStatus = "M" Then
               Exit Sub
            End If

            ' Reached only when the row grants CanStartJob, has a known DB location and is not in
            ' status "B" or "M".
            e.CanExecute = True
         End With

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Stops a running job. The user chooses in CancelJobWindow whether to cancel the whole job or
   ''' only the current step, and the choice is sent to the job's agent through cSyncAsyncMsgs.
   ''' </summary>
   Private Sub CmdStop_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
      Const RoutineName As String = "CmdStop_Executed"
      Dim SPINdx As Integer
      Dim frmCancelJob As CancelJobWindow

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                        Not TypeOf gridStatus.SelectedItem Is DataRowView Then
            Exit Sub
         End If

         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)
         e.Handled = True
         Dim JobsRow As DBGridData.JobsRow = CType(SelItem.Row, DBGridData.JobsRow)

         ' Stopping needs the CanAbortJob bit in the row's SecGranted.
         If (CType(JobsRow.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanAbortJob) = 0 Then
            cSPI.SPIMsgBox("You do not have sufficient permissions to stop this job.", MsgBoxStyle.OkOnly)
            Exit Sub
         End If

         Select Case JobsRow.JobStatus
            Case "B", "M"
               ' Only allow stopping a job if it is running
               Dim AgentGUID As Guid = JobsRow.AgentGUID
               Dim ScheduleName As String = JobsRow.ScheduleName
               ' A blank ScheduleName is replaced by RelationName, so the message below can name
               ' the job.
               If Len(ScheduleName) = 0 Then ScheduleName = JobsRow.RelationName

               ' A cancel can be sent only while the job's agent is still attached. Otherwise the
               ' user gets a message naming the job.
               If Not cSyncAsyncMsgs.IsAgentAttached(AgentGUID) Then
                  cSPI.SPIMsgBox(String.Format(SPI_Msg(3383), ScheduleName), MsgBoxStyle.OkOnly, SPI_Msg(3384))
                  Exit Sub
               End If

               Dim JobCancel As MSyncStatus.SyncCancelChoices
               Dim ExecId As Integer
               Dim JobObjectType As SyncObjectTypes
               Dim RelationId As Integer
               Dim SuccessfulRequest As Boolean

               With JobsRow
                  JobObjectType = CType(.JobType, SyncObjectTypes)
                  frmCancelJob = New CancelJobWindow
                  With frmCancelJob
                     ' The dialog is told whether the job is a monitor object, and it returns the
                     ' cancel choice.
                     JobCancel = .GetUserResponse(JobObjectType = SyncObjectTypes.SyncObjectMonitor)
                  End With
                  frmCancelJob = Nothing
                  ExecId = .ExecId
                  RelationId = .RelationId
               End With

               ' CancelSkipJob sends RelationId 0 and CancelSkipStep sends the row's RelationId,
               ' both with the row's ExecId. Any other choice returns without sending anything.
               Select Case JobCancel
                  Case MSyncStatus.SyncCancelChoices.CancelSkipJob
                     SuccessfulRequest = cSyncAsyncMsgs.SendCancel(AgentGUID, 0, ExecId, "", "")
                  Case MSyncStatus.SyncCancelChoices.CancelSkipStep
                     SuccessfulRequest = cSyncAsyncMsgs.SendCancel(AgentGUID, RelationId, ExecId, "", "")
                  Case Else
                     Exit Sub
               End Select
               ' A False result from SendCancel is reported to the user. An exception goes to
               ' Catch instead.
               If Not SuccessfulRequest Then
                  cSPI.SPIMsgBox(SPI_Msg(4388), MsgBoxStyle.OkOnly)
               End If
            Case Else
               ' Rows whose JobStatus is not "B" or "M" fall through to this message.
               cSPI.SPIMsgBox(SPI_Msg(3381), MsgBoxStyle.OkOnly, SPI_Msg(4394))
         End Select

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Enables Stop only when the row grants CanAbortJob, its DBGUID has a DB location and its
   ''' status is "B" or "M".
   ''' </summary>
   Private Sub CmdStop_CanExecute(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
      Const RoutineName As String = "CmdStop_CanExecute"
      Dim SPINdx As Integer

      If Not m_Initialized Then Exit Sub

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.SPI_NOFLAGS)

         e.CanExecute = False
         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                                Not TypeOf gridStatus.SelectedItem Is DataRowView Then Exit Sub
         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)

         e.Handled = True
         With CType(SelItem.Row, DBGridData.JobsRow)
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanAbortJob) = 0 Then
               Exit Sub
            End If
            ' Find the location of the DB
            If Not m_DBLocations.ContainsKey(.DBGUID) Then
               Exit Sub
            End If
            ' Only a running job can be stopped.
            Select Case .JobStatus
               ' JobStatus is compared with Char literals here, while the Executed handlers
               ' compare it with one-character strings; both forms match the same status.
               Case "B"c, "M"c
                  e.CanExecute = True
            End Select
         End With

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Builds a command line for the detailed-status executable for a running job and starts it
   ''' through cSyncCommon.AsyncShell. gridStatus_RowActivated builds the same command line.
   ''' </summary>
   Private Sub CmdDetails_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
      Const RoutineName As String = "EnterpriseStatusCmdDetails_Executed."
      Dim SPINdx As Integer
      Dim LaunchCmd As StringBuilder

      Try
         SPINdx = cSPI.SPI_RoutinePush(RoutineName)

         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                        Not TypeOf gridStatus.SelectedItem Is DataRowView Then
            Exit Sub
         End If

         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)
         e.Handled = True

         With CType(SelItem.Row, DBGridData.JobsRow)
            ' Viewing the job needs the CanListActive bit.
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanListActive) = 0 Then
               cSPI.SPIMsgBox("You do not have sufficient permissions to view this job.", MsgBoxStyle.OkOnly)
               Exit Sub
            End If

            ' Only allow a job that is currently still known to be running to display a detailed status.
            Select Case .JobStatus
               ' This empty case lets "B" and "M" continue; every other status returns without a
               ' message.
               Case "B"c, "M"c
               Case Else
                  Exit Sub
            End Select

            LaunchCmd = New StringBuilder(256)
            LaunchCmd.Append(AppPath)
            ' The executable is chosen by cSPI.AgentAppCode.
            If cSPI.AgentAppCode = SPICommonLib.SPICommon.AgentPgmIDs.MigratePro Then
               LaunchCmd.Append("MProStatusD.exe")
            Else
               LaunchCmd.Append("SyncStatusD.exe")
            End If
            ' Quoted values have each embedded double quote doubled. For example, a computer name
            ' ab"c is written as /C"ab""c".
            LaunchCmd.Append(" /C""")
            LaunchCmd.Append(Replace(cSPI.SPI_GetComputerName, """", """"""))
            LaunchCmd.Append(""""c)
            LaunchCmd.Append(" /U""")
            LaunchCmd.Append(Replace(cSPI.SPI_GetLogonId, """", """"""))
            LaunchCmd.Append(""""c)
            ' /P is added only when the log folder is known.
            If Len(cSPI.cSPILog.LogFolder) > 0 Then
               LaunchCmd.Append(" /P""")
               LaunchCmd.Append(cSPI.cSPILog.LogFolder)
               LaunchCmd.Append(""""c)
            End If
            ' When user-interface tracing is on, /T is passed if the log is open and /TW if it is
            ' not. When tracing is off, neither switch is added.
            If cSyncCommon.OptTraceUserInterface Then
               If cSPI.cSPILog.LogIsOpen Then
                  LaunchCmd.Append(" /T")
               Else
                  LaunchCmd.Append(" /TW")
               End If
            End If
            ' The agent's values follow their switches with no space: /2 and the GUID, /3 and the
            ' quoted name, /4 and the quoted access name, /5 and the port. For example, port 1234
            ' is written as /51234.
            With CType(SelItem.Row, DBGridData.JobsRow)
               LaunchCmd.Append(" /2")
               LaunchCmd.Append(.AgentGUID.ToString)
               LaunchCmd.Append(" /3""")
               LaunchCmd.Append(Replace(.AgentName, """", """"""))
               LaunchCmd.Append(""""c)
               LaunchCmd.Append(" /4""")
               LaunchCmd.Append(Replace(.AgentAccessName, """", """"""))
               LaunchCmd.Append(""""c)
               LaunchCmd.Append(" /5")
               LaunchCmd.Append(.AgentPort)
            End With

            ' Display detailed information window
            cSyncCommon.AsyncShell(LaunchCmd.ToString)
         End With

      Catch ex As Exception
         ' The Catch adds a prefix to the message, so the user can tell the detailed-status launch
         ' failed.
         SPI_AssertNotify(ex, "Could not display detailed status. ", , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Enables Details only when the row grants CanListActive, its DBGUID has a DB location and its
   ''' status is "B" or "M".
   ''' </summary>
   Private Sub CmdDetails_CanExecute(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
      Const RoutineName As String = "CmdDetails_CanExecute"
      Dim SPINdx As Integer

      If Not m_Initialized Then Exit Sub

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.SPI_NOFLAGS)

         e.CanExecute = False
         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                                Not TypeOf gridStatus.SelectedItem Is DataRowView Then Exit Sub
         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)

         e.Handled = True
         With CType(SelItem.Row, DBGridData.JobsRow)
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanListActive) = 0 Then
               Exit Sub
            End If
            ' Find the location of the DB
            If Not m_DBLocations.ContainsKey(.DBGUID) Then
               Exit Sub
            End If
            ' Only allow a job that is currently still known to be running to display a detailed status.
            Select Case .JobStatus
               Case "B"c, "M"c
                  e.CanExecute = True
            End Select
         End With

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Opens the job log for the selected row from the database location recorded for its DBGUID,
   ''' filtered to the row's execution id.
   ''' </summary>
   Private Sub CmdJobLog_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
      Const RoutineName As String = "CmdJobLog_Executed"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                        Not TypeOf gridStatus.SelectedItem Is DataRowView Then
            Exit Sub
         End If

         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)
         e.Handled = True
         Dim DBLocation As DBLocation
         With CType(SelItem.Row, DBGridData.JobsRow)
            ' Viewing the job log needs the CanViewJobLog bit.
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanViewJobLog) = 0 Then
               cSPI.SPIMsgBox("You do not have sufficient permissions to view this job log.", MsgBoxStyle.OkOnly)
               Exit Sub
            End If
            ' Find the location of the DB
            If Not m_DBLocations.ContainsKey(.DBGUID) Then
               ' An unknown DB location is thrown as an exception, so the Catch shows it after the
               ' "Could not display the Job Log" prefix.
               Throw New ApplicationException("The database location is unknown for this " & _
                                           "job and the Job Log cannot be displayed. ")
            End If
            DBLocation = m_DBLocations.Item(.DBGUID)

            ' The Jet path and the SQL database and server names all come from the DBLocation, and
            ' ShowJobLog gets all three.
            Dim JetDBName As String = DBLocation.JetPath
            Dim SQLDBName As String = DBLocation.SQLDBName
            Dim SQLDBServer As String = DBLocation.SQLServer
            ' The extra selection carries the execution id. For example, ExecId 57 gives " /X57".
            Dim MoreSelect As String = " /X" & .ExecId
            ShowJobLog(JetDBName, SQLDBName, SQLDBServer, MoreSelect)
         End With

      Catch ex As Exception
         SPI_AssertNotify(ex, "Could not display the Job Log ", , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Enables Job Log when the row grants CanViewJobLog, has a known DB location and has a nonzero
   ''' ExecId. The job's status is not checked, so finished jobs qualify.
   ''' </summary>
   Private Sub CmdJobLog_CanExecute(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
      Const RoutineName As String = "CmdJobLog_CanExecute"
      Dim SPINdx As Integer

      If Not m_Initialized Then Exit Sub

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName, SPICommon.SPI_NOFLAGS)

         e.CanExecute = False
         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                                Not TypeOf gridStatus.SelectedItem Is DataRowView Then Exit Sub
         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)

         e.Handled = True
         With CType(SelItem.Row, DBGridData.JobsRow)
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanViewJobLog) = 0 Then
               Exit Sub
            End If
            ' Find the location of the DB
            If Not m_DBLocations.ContainsKey(.DBGUID) Then
               Exit Sub
            End If
            ' Disable Job Log display until the job has an execution id.
            If .ExecId = 0 Then
               Exit Sub
            End If
            ' Reached only when the permission bit, the DB location and a nonzero ExecId are all
            ' present.
            e.CanExecute = True
         End With

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Lets the user edit the scheduler list. It then saves the list, removes rows for schedulers
   ''' that are no longer listed from both job tables, and reconnects.
   ''' </summary>
   Private Sub CmdSchedulerList_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
      Const RoutineName As String = "CmdSchedulerList_Executed"
      Dim SPINdx As Integer
      Dim frmServerList As ServerListWindow
      Dim JobsRows() As DBGridData.JobsRow
      Dim JobsRow As DBGridData.JobsRow
      Dim cServerItem As QuaroTo.SPIServerItem

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)
         ' Closing is vetoed from here until Finally, including while the dialog is open.
         g_HaveSharedLocks = True

         ' Perform Dialog Box
         frmServerList = New ServerListWindow
         ' After ShowServerList returns, the dialog is closed and released.
         frmServerList.ShowServerList(Me)
         frmServerList.Close()
         frmServerList = Nothing

         ' The list is saved before the row cleanup, so ServersData.xml reflects the dialog's
         ' result even if the cleanup fails.
         ServerListToXML()

         ' Sync-Lock: .Rows.Remove can't run while UpdateDisplay() is processing
         SyncLock LockTables

            ' Remove Scheduler and Relation rows from AsyncTables.Jobs and GridTables.Jobs if no longer
            ' shared with the user.
            JobsRows = CType(AsyncTables.Jobs.Select, DBGridData.JobsRow())
            ' Select() returns an array copy of the rows, so rows can be removed from the table
            ' inside this loop. Looping over Rows directly would throw on the first removal.
            For Each JobsRow In JobsRows
               With JobsRow
                  ' Rows with an empty ScheduleName are always removed. Rows whose SchedulerName
                  ' is no longer found in ServerSet are removed. Rows with an empty SchedulerName
                  ' are kept.
                  If Len(.ScheduleName) = 0 Then
                     ' Don't show relations that have no scheduler as entries in the display grid
                     AsyncTables.Jobs.Rows.Remove(JobsRow)
                  ElseIf Len(.SchedulerName) > 0 Then
                     ' Is this jobsrow's scheduler shared with the server list user?
                     cServerItem = ServerSet.FindServer(.SchedulerName, .SchedulerAccessName, "")
                     If cServerItem Is Nothing Then
                        ' No; Delete it
                        AsyncTables.Jobs.Rows.Remove(JobsRow)
                     End If
                  End If
               End With
            Next

            ' Rows.Remove drops rows outright instead of marking them Deleted, so GetChanges in
            ' UpdateDisplay cannot carry these removals to the grid. GridTables.Jobs is therefore
            ' filtered the same way here.
            JobsRows = CType(GridTables.Jobs.Select, DBGridData.JobsRow())
            For Each JobsRow In JobsRows
               With JobsRow
                  If Len(.ScheduleName) = 0 Then
                     ' Don't show relations that have no scheduler as entries in the display grid
                     GridTables.Jobs.Rows.Remove(JobsRow)
                  ElseIf Len(.SchedulerName) > 0 Then
                     ' Is this jobsrow's scheduler shared with the server list user?
                     cServerItem = ServerSet.FindServer(.SchedulerName, .SchedulerAccessName, "")
                     If cServerItem Is Nothing Then
                        ' No; Delete it
                        GridTables.Jobs.Rows.Remove(JobsRow)
                     End If
                  End If
               End With
            Next
         End SyncLock

         ' Reconnects to every scheduler still flagged ConnectToServer. A failed scheduler gets
         ' its placeholder row again.
         ConnectToSchedulers()

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         ' Finally clears the flag on every path, so a failure here does not leave closing
         ' blocked.
         g_HaveSharedLocks = False
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   ''' <summary>
   ''' Connects to every scheduler in ServerSet flagged ConnectToServer and starts status messaging
   ''' for it. Each failure is shown as a placeholder row in the grid.
   ''' </summary>
   Private Sub ConnectToSchedulers()
      ' Create Scheduler to Status Communication Link and start Status Messaging
      Const RoutineName As String = "ConnectToSchedulers"
      Dim SPINdx, Ndx As Integer
      Dim NewAgentGuid As Guid
      Dim cStatusCommunication As StatusCommunication
      Dim JobRow As DBGridData.JobsRow
      Dim SchedJobs() As DBGridData.JobsRow

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         For Ndx = 1 To ServerSet.Count
            ' Empty slots and servers without the ConnectToServer bit are skipped.
            If ServerSet(Ndx) IsNot Nothing AndAlso (ServerSet(Ndx).Flags And SPIServerItem.ServersFlags.ConnectToServer) <> 0 Then
               ' Guid.Empty from ConnectToScheduler is treated as a failed connection.
               NewAgentGuid = cSyncAsyncMsgs.ConnectToScheduler(ServerSet(Ndx).ServerName, _
                     Guid.Empty, ServerSet(Ndx).PortNumber, ServerSet(Ndx).AgentAccessName)
               If Not NewAgentGuid = Guid.Empty Then
                  ' Each connected scheduler gets its own StatusCommunication. If StartStatus
                  ' fails, the GUID is reset to Guid.Empty, so that scheduler is handled as a
                  ' failure below.
                  cStatusCommunication = New StatusCommunication
                  If Not cStatusCommunication.StartStatus( _
                              ServerSet(Ndx).ServerName, ServerSet(Ndx).ServerId, NewAgentGuid, _
                              ServerSet(Ndx).PortNumber, ServerSet(Ndx).AgentAccessName) Then
                     NewAgentGuid = Guid.Empty
                  End If
               End If

               ' Sync-Lock: .Rows.Add can't run while UpdateDisplay() is processing
               If NewAgentGuid = Guid.Empty Then
                  ' LockTables keeps this row insert from running while UpdateDisplay is merging
                  ' AsyncTables.
                  SyncLock LockTables
                     JobRow = Nothing
                     ' A placeholder is a row for this scheduler name and access name with an
                     ' empty ScheduleName. It is added only if none exists, so repeated calls do
                     ' not duplicate it.
                     SchedJobs = CType(AsyncTables.Jobs.Select("SchedulerName='" & _
                           ServerSet(Ndx).ServerName & "' and SchedulerAccessName='" & _
                           ServerSet(Ndx).AgentAccessName & "' and ScheduleName='' "), DBGridData.JobsRow())
                     If SchedJobs.Length = 0 Then
                        JobRow = AsyncTables.Jobs.NewJobsRow
                        ' The row gets its column values from InitializeJobsRow before the fields
                        ' below are set.
                        InitializeJobsRow(JobRow)
                        With JobRow
                           ' A new Guid gives the placeholder a DBGUID of its own, distinct from
                           ' the other rows.
                           .DBGUID = Guid.NewGuid
                           .ErrorMessage = "Unable to connect to Scheduler. "
                           ' The placeholder uses JobStatus "H" and icon type "Unknown", and its
                           ' ErrorMessage says the connection failed.
                           .JobStatus = "H"
                           .JobType = SyncObjectTypes.SyncObjectSchedule
                           .SchedulerName = ServerSet(Ndx).ServerName
                           .SchedulerAccessName = ServerSet(Ndx).AgentAccessName
                           .JobIconType = "Unknown"
                        End With
                        AsyncTables.Jobs.AddJobsRow(JobRow)
                     End If
                  End SyncLock
                  ' UpdateDisplay runs after the SyncLock is left and takes LockTables itself. It
                  ' runs once for each failed scheduler, so each placeholder reaches the grid
                  ' right away.
                  UpdateDisplay()
               End If
            End If
         Next

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   Private Sub CmdHelp_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
      Const RoutineName As String = "CmdHelp_Executed"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' Opens help topic "202" from cSyncCommon.HelpNamespace, with no owner control.
         Forms.Help.ShowHelp(Nothing, cSyncCommon.HelpNamespace, Forms.HelpNavigator.TopicId, _
                                       "202") ' Help for the display

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   ''' <summary>
   ''' Asks a running job's agent to start user-interface tracing. g_HaveSharedLocks is set before
   ''' the selection check, and Finally clears it even after an early Exit Sub.
   ''' </summary>
   Private Sub CmdTraceStart_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
      Const RoutineName As String = "CmdTraceStart_Executed"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         g_HaveSharedLocks = True
         If Me.gridStatus.SelectedItem Is Nothing OrElse _
                        Not TypeOf gridStatus.SelectedItem Is DataRowView Then
            Exit Sub
         End If

         Dim SelItem As DataRowView = CType(gridStatus.SelectedItem, DataRowView)
         e.Handled = True
         Dim JobsRow As DBGridData.JobsRow = CType(SelItem.Row, DBGridData.JobsRow)

         ' Tracing is gated on the CanAbortJob bit, the same bit that allows stopping a job.
         If (CType(JobsRow.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanAbortJob) = 0 Then
            cSPI.SPIMsgBox("You do not have sufficient permissions to trace this job.", MsgBoxStyle.OkOnly)
            Exit Sub
         End If

         Select Case JobsRow.JobStatus
            Case "B", "M"
               ' Only allow tracing a job if it is running
               Dim AgentGUID = JobsRow.AgentGUID
               Dim ScheduleName = JobsRow.ScheduleName
               If Len(ScheduleName) = 0 Then ScheduleName = JobsRow.RelationName

               ' As in CmdStop_Executed, the request needs the job's agent to still be attached.
               If Not cSyncAsyncMsgs.IsAgentAttached(AgentGUID) Then
                  cSPI.SPIMsgBox(String.Format(SPI_Msg(3383), ScheduleName), MsgBoxStyle.OkOnly, SPI_Msg(3384))
                  Exit Sub
               End If

               Dim cStatusCommunication As New StatusCommunication
               ' A False result from StartTrace is reported as a failed request. An exception goes
               ' to Catch.
               If Not cStatusCommunication.StartTrace(AgentGUID, AgentMsg_TraceTypes.TraceUserInterface, False) Then
                  cSPI.SPIMsgBox("Your attempt to send the request to the job failed. ", MsgBoxStyle.OkOnly)
               End If
            Case Else
               ' Rows whose JobStatus is not "B" or "M" get this message.
               cSPI.SPIMsgBox("Please select a running job before attempting this command. ", MsgBoxStyle.OkOnly, _
                                      "Job Not Running")
         End Select

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         g_HaveSharedLocks = False
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   ''' <summary>
   ''' Runs InitializeForm, then moves and resizes the window to fit the working area of the screen
   ''' that contains its top-left corner.
   ''' </summary>
   Private Sub SyncStatus_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
      Const RoutineName As String = "SyncStatus_Loaded"
      Dim SPINdx As Integer
      Dim ScreenArea As System.Drawing.Rectangle

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' InitializeForm runs first, so the size restored from the registry is clamped below.
         InitializeForm()

         ' Find the working area for the screen that will contain the top left point of the form.
         ScreenArea = System.Windows.Forms.Screen.FromPoint( _
                                    New System.Drawing.Point(CInt(Left), CInt(Top))).WorkingArea

         ' A window taller than the working area shrinks to fit it, but never below MinHeight. For
         ' example, Height 1200 in a 1040-high area with MinHeight 300 becomes 1040.
         If Height > ScreenArea.Height Then
            If MinHeight > ScreenArea.Height Then
               Height = MinHeight
            Else
               Height = ScreenArea.Height
            End If
         End If
         ' The width is clamped the same way against the working width and MinWidth.
         If Width > ScreenArea.Width Then
            If MinWidth > ScreenArea.Width Then
               Width = MinWidth
            Else
               Width = ScreenArea.Width
            End If
         End If
         ' A top edge outside the working area moves to the area's top. A left edge outside it
         ' moves to the area's left, next.
         If Top < ScreenArea.Top OrElse Top > ScreenArea.Bottom Then
            Top = ScreenArea.Top
         End If
         If Left < ScreenArea.Left OrElse Left > ScreenArea.Right Then
            Left = ScreenArea.Left
         End If
         ' A window that runs past the bottom moves up so its bottom edge meets the area's bottom.
         ' For example, Top 900 and Height 400 in an area from 0 to 1040 gives 1300 > 1040, so Top
         ' becomes 640.
         If (Top + Height) > (ScreenArea.Top + ScreenArea.Height) Then
            Top = ScreenArea.Bottom - Height
         End If
         ' The right edge is handled the same way, against the area's right side.
         If (Left + Width) > (ScreenArea.Left + ScreenArea.Width) Then
            Left = ScreenArea.Right - Width
         End If

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   ''' <summary>
   ''' The trace menu item is shown only when either Shift key is held as the Actions submenu opens.
   ''' </summary>
   Private Sub MenuActions_SubmenuOpened(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MenuActions.SubmenuOpened
      Const RoutineName As String = "MenuActions_SubmenuOpened"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         If System.Windows.Input.Keyboard.IsKeyDown(System.Windows.Input.Key.LeftShift) OrElse _
               System.Windows.Input.Keyboard.IsKeyDown(System.Windows.Input.Key.RightShift) Then
            Me.MenuActionsStartTrace.Visibility = Windows.Visibility.Visible
         Else
            ' Hidden, unlike Collapsed, keeps the item's space in the menu.
            Me.MenuActionsStartTrace.Visibility = Windows.Visibility.Hidden
         End If

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   ' Display updates are suppressed while a job tooltip is open; 1/1/1900 means updates are allowed.
   Private m_ToolTipAllowRefresh As New DateTime(1900, 1, 1)

   ''' <summary>
   ''' Merges pending changes from AsyncTables.Jobs into GridTables.Jobs, which the grid shows,
   ''' while holding LockTables. It returns at once if it is already running or if the tooltip
   ''' suppression time has not yet passed.
   ''' </summary>
   Public Sub UpdateDisplay()
      Dim SPINdx As Integer
      Dim HaveSharedLocksSave As Boolean
      Static Processing As Boolean
      Dim ChangedTable As DBGridData.JobsDataTable
      Dim JobRow As DBGridData.JobsRow
      Static Dim ChangesPending As Boolean

      ' The static Processing flag stops re-entry, such as a call made while DoEvents below pumps
      ' messages. A skipped call loses nothing, because the changes stay pending in AsyncTables
      ' until a later call merges them.
      If Processing Then
         Return
      ElseIf m_ToolTipAllowRefresh <> New DateTime(1900, 1, 1) AndAlso DateTime.UtcNow < m_ToolTipAllowRefresh Then
         ' Skip update until timer reaches expiration
         Return
      End If

      ' Lock out recursive update attempts
      Try
         ' Processing is set inside the Try, and Finally clears it on every path.
         Processing = True
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & ".UpdateDisplay")

         ' The caller's g_HaveSharedLocks value is saved and restored in Finally, so a caller that
         ' already holds it keeps it after this call.
         HaveSharedLocksSave = g_HaveSharedLocks
         g_HaveSharedLocks = True

         ' Sync-Lock: .Merge can't run while ProcessSchedulerUpdate() is processing
         SyncLock LockTables
            ' Grid rows are accepted first, so only changes merged in this call are pending on
            ' GridTables.
            GridTables.AcceptChanges()
            ' This top Do loop repeats until no more data with unaccepted changes is detected
            Do While True
               ' Changes in a table are detected one at a time; 
               ' AsyncTables table has changes until they are merged into GridTables.
               If ChangesPending Then
                  ' If a table refresh was needed, then refresh all the rows before merging them
                  ChangesPending = False

                  ' The row state of a row is accessible; the DataTable rowstate is not accessible
                  ' Caution - Here a row state is set to modified just to force changes to be recognized.  
                  For Each JobRow In AsyncTables.Jobs.Rows
                     ' Reset all rows to modified unless they have been updated since this procedure.
                     If JobRow.RowState = DataRowState.Unchanged Then
                        ' SetModified works only on Unchanged rows, hence the check. After a
                        ' refresh this marks every row Modified, so the next GetChanges returns
                        ' all of them.
                        JobRow.SetModified()
                     End If
                  Next
               End If

               ' GetChanges returns Nothing when AsyncTables has no pending changes, and the merge
               ' is then skipped.
               ChangedTable = CType(AsyncTables.Jobs.GetChanges, DBGridData.JobsDataTable)
               If Not ChangedTable Is Nothing Then
                  If cSPI.cSPILog.LogIsActive Then
                     cSPI.cSPILog.InsertMsg(String.Format("Merging {0} changes from AsyncTables. ", ChangedTable.Rows.Count), True)
                  End If

                  ' DataTable.Merge does not like replaced rows so if one is found, then accept all changes and refresh the table
                  ' Set ChangesPending so that all rows will also be merged after refreshing the table. 
                  For Each JobRow In ChangedTable.Rows
                     With JobRow
                        ' Any row that is not Modified, such as an Added or Deleted one, starts a
                        ' full refresh. For example, one Added row among five causes AsyncTables
                        ' to be accepted, the grid table to be cleared and refilled with all five
                        ' rows, and the next pass to mark all five Modified and merge them again.
                        If .RowState <> DataRowState.Modified Then
                           If cSPI.cSPILog.LogIsActive Then
                              cSPI.cSPILog.InsertMsg(String.Format("Table refresh triggered by RowState={0}. ", .RowState.ToString), True)
                           End If
                           AsyncTables.Jobs.AcceptChanges()

                           GridTables.Jobs.Clear()
                           GridTables.Jobs.Merge(CType(AsyncTables.Jobs, DataTable))
                           ChangesPending = True
                           ' DoEvents pumps pending messages while LockTables is still held.
                           System.Windows.Forms.Application.DoEvents()
                           Exit For
                        End If
                     End With
                  Next

                  ' The change set is merged on both paths; after a refresh it is the copy taken
                  ' before the refresh.
                  GridTables.Jobs.Merge(CType(ChangedTable, DataTable))
               End If
               ' The loop ends only when ChangesPending is False, so a refresh pass is always
               ' followed by a pass that merges every row as Modified.
               If Not ChangesPending Then Exit Do
            Loop
            ' Accepting AsyncTables marks the merged rows Unchanged, so the next call finds only
            ' newer changes.
            AsyncTables.Jobs.AcceptChanges()
         End SyncLock

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         ' Finally restores the saved lock flag, pops the routine, and clears Processing last.
         g_HaveSharedLocks = HaveSharedLocksSave
         cSPI.SPI_RoutinePop(SPINdx)
         Processing = False
      End Try

   End Sub

   ''' <summary>
   ''' Walks up from the clicked element through the known parent types until it reaches a
   ''' GridViewCell, then selects that cell's row and enables the context menu. A header cell, an
   ''' unknown element type or a missing parent leaves the menu disabled.
   ''' </summary>
   Private Sub gridStatus_PreviewMouseRightButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles gridStatus.PreviewMouseRightButtonDown
      ' This block is used to select the current row whenever a user right-clicks on another cell.
      GridContextMenu.IsEnabled = False
      ' The menu has already been disabled, so every exit that does not reach a cell leaves it
      ' disabled.
      If e.OriginalSource IsNot Nothing Then
         Dim CheckedElement As Object = e.OriginalSource
         Do
            If TypeOf CheckedElement Is RadGridView Then
               Exit Do
            ElseIf TypeOf CheckedElement Is GridViewHeaderCell Then
               Exit Sub
            ElseIf TypeOf CheckedElement Is GridViewCell Then
               Dim SelectedCell As GridViewCell = CType(CheckedElement, GridViewCell)
               ' The clicked row is selected, so the context menu commands act on the row under
               ' the pointer instead of the previous selection.
               SelectedCell.ParentRow.IsSelected = True
               GridContextMenu.IsEnabled = True
               Exit Do
            ElseIf TypeOf CheckedElement Is TextBlock Then
               ' Each of these cases moves to the element's Parent and goes round the loop again.
               CheckedElement = CType(CheckedElement, TextBlock).Parent
            ElseIf TypeOf CheckedElement Is StackPanel Then
               CheckedElement = CType(CheckedElement, StackPanel).Parent
            ElseIf TypeOf CheckedElement Is Grid Then
               CheckedElement = CType(CheckedElement, Grid).Parent
            ElseIf TypeOf CheckedElement Is Viewbox Then
               CheckedElement = CType(CheckedElement, Viewbox).Parent
            ElseIf TypeOf CheckedElement Is Shapes.Path Then
               CheckedElement = CType(CheckedElement, Shapes.Path).Parent
            ElseIf TypeOf CheckedElement Is Canvas Then
               CheckedElement = CType(CheckedElement, Canvas).Parent
            Else
               Exit Do
            End If
            ' A missing parent ends the walk with the menu still disabled.
            If CheckedElement Is Nothing Then Exit Sub
         Loop
      End If
   End Sub

   ''' <summary>
   ''' When a row is activated, a running job opens the detailed-status program with the same
   ''' command line as CmdDetails_Executed, and any other job opens its job log. Both paths need the
   ''' CanListActive bit and a known DB location.
   ''' </summary>
   Private Sub gridStatus_RowActivated(ByVal sender As System.Object, ByVal e As Telerik.Windows.Controls.GridView.RowEventArgs) Handles gridStatus.RowActivated
      ' Same as pressing the Detailed Status button if the job is running; shows the Job Log if the job is not running.
      Const RoutineName As String = "gridStatus_RowActivated"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' The row comes from the activated row's DataContext instead of from SelectedItem.
         If e.Row.DataContext Is Nothing OrElse _
                        Not TypeOf e.Row.DataContext Is DataRowView Then
            Exit Sub
         End If
         Dim SelItem As DataRowView = CType(e.Row.DataContext, DataRowView)
         e.Handled = True
         Dim DBLocation As DBLocation

         With CType(SelItem.Row, DBGridData.JobsRow)
            If (CType(.SecGranted, AgentMsg_SecurityGrantedFlags) And AgentMsg_SecurityGrantedFlags.CanListActive) = 0 Then
               Exit Sub
            End If

            ' Find the location of the DB
            If Not m_DBLocations.ContainsKey(.DBGUID) Then
               Exit Sub
            End If
            DBLocation = m_DBLocations.Item(.DBGUID)

            ' Only allow a job that is currently still known to be running to display a detailed status.
            If .JobStatus = "B" OrElse .JobStatus = "M" Then
               ' Show detailed status
               Dim LaunchCmd As New StringBuilder(256)
               LaunchCmd.Append(AppPath)
               If cSPI.AgentAppCode = SPICommonLib.SPICommon.AgentPgmIDs.MigratePro Then
                  LaunchCmd.Append("MProStatusD.exe")
               Else
                  LaunchCmd.Append("SyncStatusD.exe")
               End If
               LaunchCmd.Append(" /C""")
               LaunchCmd.Append(Replace(cSPI.SPI_GetComputerName, """", """"""))
               LaunchCmd.Append(""""c)
               LaunchCmd.Append(" /U""")
               LaunchCmd.Append(Replace(cSPI.SPI_GetLogonId, """", """"""))
               LaunchCmd.Append(""""c)
               If Len(cSPI.cSPILog.LogFolder) > 0 Then
                  LaunchCmd.Append(" /P""")
                  LaunchCmd.Append(cSPI.cSPILog.LogFolder)
                  LaunchCmd.Append(""""c)
               End If
               If cSyncCommon.OptTraceUserInterface Then
                  If cSPI.cSPILog.LogIsOpen Then
                     LaunchCmd.Append(" /T")
                  Else
                     LaunchCmd.Append(" /TW")
                  End If
               End If
               With CType(SelItem.Row, DBGridData.JobsRow)
                  LaunchCmd.Append(" /2")
                  LaunchCmd.Append(.AgentGUID.ToString)
                  LaunchCmd.Append(" /3""")
                  LaunchCmd.Append(Replace(.AgentName, """", """"""))
                  LaunchCmd.Append(""""c)
                  LaunchCmd.Append(" /4""")
                  LaunchCmd.Append(Replace(.AgentAccessName, """", """"""))
                  LaunchCmd.Append(""""c)
                  LaunchCmd.Append(" /5")
                  LaunchCmd.Append(.AgentPort)
               End With

               ' Display detailed information window
               cSyncCommon.AsyncShell(LaunchCmd.ToString)
            Else
               ' Show job log

               Dim JetDBName As String = DBLocation.JetPath
               Dim SQLDBName As String = DBLocation.SQLDBName
               Dim SQLDBServer As String = DBLocation.SQLServer
               ' ExecId is not checked on this path, so a row with ExecId 0 passes " /X0" to
               ' ShowJobLog.
               Dim MoreSelect As String = " /X" & .ExecId
               ShowJobLog(JetDBName, SQLDBName, SQLDBServer, MoreSelect)
            End If
         End With

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   Private Sub gridStatus_Sorting(ByVal sender As System.Object, ByVal e As Telerik.Windows.Controls.GridViewSortingEventArgs) Handles gridStatus.Sorting
   End Sub

   ''' <summary>
   ''' Opening a job tooltip holds back display updates for 10 seconds, so the tooltip's content
   ''' does not change while it is read.
   ''' </summary>
   Private Sub StackPanel_ToolTipOpening(ByVal sender As System.Object, ByVal e As System.Windows.Controls.ToolTipEventArgs)
      Const RoutineName As String = "StackPanel_ToolTipOpening"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' Suppress display updates while the tooltip is shown
         m_ToolTipAllowRefresh = DateTime.UtcNow.AddSeconds(10)

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   ''' <summary>
   ''' Ends the suppression early only if at least 2 seconds have passed since the tooltip opened,
   ''' since now + 8 &gt;= opened + 10 means now &gt;= opened + 2. For example, a tooltip opened at
   ''' t=0 and closed at t=1 keeps updates held until t=10, while one closed at t=3 resets the time
   ''' and refreshes at once.
   ''' </summary>
   Private Sub StackPanel_ToolTipClosing(ByVal sender As System.Object, ByVal e As System.Windows.Controls.ToolTipEventArgs)
      Const RoutineName As String = "StackPanel_ToolTipClosing"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         If DateTime.UtcNow.AddSeconds(8) >= m_ToolTipAllowRefresh Then
            ' The 1/1/1900 value turns suppression off, and UpdateDisplay then merges whatever
            ' built up while the tooltip was open.
            m_ToolTipAllowRefresh = New DateTime(1900, 1, 1)
            UpdateDisplay()
         End If

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

End Class
