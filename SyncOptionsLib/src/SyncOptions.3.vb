' Loads and saves three option tables (priority definitions, FTP profiles and SPI_Control) through
' data adapters borrowed from the property form, pointing their commands at whichever SQL Server
' or OleDb connection cAdoNet currently holds before filling. Saving writes all three tables
' inside one transaction, and on a concurrency conflict it rolls back and reloads through
' LoadDBTables. Other routines clear trace flag bits on every schedule and server row, and set
' visibility, enablement and defaults of the FTP, FTPS and proxy controls from the current combo
' values. Each database routine pushes its name with cSPI.SPI_RoutinePush on entry and pops it on
' exit, so the push and pop must stay balanced. Disposal frees two of the adapters and disposes
' the property form.
Imports SyncDBLib
Imports SyncCommonLib
Imports SPIDBLib
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Transactions

Imports SyncFileTaskLib
Imports Rebex.Net

Partial Public Class SyncOptions
    Implements IDisposable

    ''' <summary>
    ''' One member per group of option properties, from general settings through FTP; the members
    ''' take the values 0 to 5 in declared order.
    ''' </summary>
    Friend Enum PropGroups
        PropGroupGeneral
        PropGroupLogging
        PropGroupAlerts
        PropGroupScheduler
        PropGroupPriority
        PropGroupFtp
    End Enum
    ''' <summary>
    ''' The field order and the 4-byte packing fix the memory layout used when the structure is
    ''' marshaled to unmanaged code, so reordering, adding or retyping fields changes what the
    ''' native side reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Private Structure TBrowseInfo
        Dim hwndOwner As IntPtr
        Dim pidlRoot As Integer
        Dim pszDisplayName As String
        Dim lpszTitle As String
        Dim ulFlags As Integer
        Dim lpfn As Integer
        Dim lParam As Integer
        Dim iImage As Integer
    End Structure

    ''' <summary>
    ''' Members take the values 0 to 3 in declared order, so inserting a member in the middle
    ''' renumbers every later one and any value already stored.
    ''' </summary>
    Private Enum FtpAccessMethods As Integer
        ftpUseIePreConfig           'Avoid https://support.microsoft.com/en-us/kb/2562933 by letting IE configure connection
        ftpDirect                   'Can use as either active or passive FTP
        ftpUserIdAndSite            'Use standard WinInet username:password@server  Requires ME SP1 or Win2000/XP/2003
        ftpUserIdAndSiteAndPort     'Use modified username%36port:password@server  Requires Windows ME or later
    End Enum

    ''' <summary>
    ''' Members take the values 0 to 2 in declared order.
    ''' </summary>
    Private Enum RescheduleOpts
        Reschedule
        RunNow
        RunIfRecentMiss
    End Enum


    ''' <summary>
    ''' Frees, rebinds and refills the three option tables so they reflect the database behind the
    ''' current connection. Errors are reported and not rethrown, so callers continue with whatever
    ''' tables were filled.
    ''' </summary>
    Friend Sub LoadDBTables()
        Const cProcName As String = "SyncOptions.LoadDBTables"
        Dim RetCode As Integer

        Try
            ' The -2 argument is passed through unchanged; the Finally block pops RetCode, so the
            ' push stays balanced even when an exception is caught.
            RetCode = cSPI.SPI_RoutinePush(cProcName, -2)

            'If required, connect and do this in a transaction (so that record locks updates happen
            cAdoNet.OpenDatabase("", False, True)

            ' Each adapter is freed before it is initialised again below, so none keeps state from
            ' an earlier connection.
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.PriorityDefinitions)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.FtpProfiles)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.SPI_Control)

            'Use the DataAdapters from the form
            If cSyncDBAccess.daSQLPriorityDefinitions Is Nothing Then
                cSyncDBAccess.daSQLPriorityDefinitions = PropForm.FdaSQLPriorityDefinitions
            End If
            If cSyncDBAccess.daSQLFtpProfiles Is Nothing Then
                cSyncDBAccess.daSQLFtpProfiles = PropForm.FdaSQLFTPProfiles
            End If
            If cSyncDBAccess.daSQLSPI_Control Is Nothing Then
                cSyncDBAccess.daSQLSPI_Control = PropForm.FdaSQLSPI_Control
            End If

            'Now init, just in case the connection changed
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.PriorityDefinitions, True, False, "")
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.FtpProfiles, True, False, "")
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.SPI_Control, True, False, "")


            'If the connection has changed, change the OleDB adapters, too
            If cAdoNet.IsSqlServer Then
                'Validate the update entry instead of others
                If Not Object.Equals(cSyncDBAccess.daSQLPriorityDefinitions.UpdateCommand.Connection, cAdoNet.SQLDBConnection) Then
                    ' Only UpdateCommand was compared, so all four commands are moved together to
                    ' keep select, update, insert and delete on the same connection.
                    With cSyncDBAccess.daSQLPriorityDefinitions
                        .SelectCommand.Connection = cAdoNet.SQLDBConnection
                        .UpdateCommand.Connection = cAdoNet.SQLDBConnection
                        .InsertCommand.Connection = cAdoNet.SQLDBConnection
                        .DeleteCommand.Connection = cAdoNet.SQLDBConnection
                    End With
                End If

                If Not Object.Equals(cSyncDBAccess.daSQLFtpProfiles.UpdateCommand.Connection, cAdoNet.SQLDBConnection) Then
                    With cSyncDBAccess.daSQLFtpProfiles
                        .SelectCommand.Connection = cAdoNet.SQLDBConnection
                        .UpdateCommand.Connection = cAdoNet.SQLDBConnection
                        .InsertCommand.Connection = cAdoNet.SQLDBConnection
                        .DeleteCommand.Connection = cAdoNet.SQLDBConnection
                    End With
                End If

                If Not Object.Equals(cSyncDBAccess.daSQLSPI_Control.UpdateCommand.Connection, cAdoNet.SQLDBConnection) Then
                    With cSyncDBAccess.daSQLSPI_Control
                        .SelectCommand.Connection = cAdoNet.SQLDBConnection
                        .UpdateCommand.Connection = cAdoNet.SQLDBConnection
                        .InsertCommand.Connection = cAdoNet.SQLDBConnection
                        .DeleteCommand.Connection = cAdoNet.SQLDBConnection
                    End With
                End If
            Else
                'Copy the OleDB commands from the form
                If cSyncDBAccess.daOlePriorityDefinitions Is Nothing Then
                    ' The OleDb adapter is built only once, by converting each SQL command of the
                    ' matching SQL adapter. Later calls reuse it and only realign its connection
                    ' below, so later edits to the SQL commands are not carried over.
                    cSyncDBAccess.daOlePriorityDefinitions = New OleDb.OleDbDataAdapter
                    With cSyncDBAccess.daOlePriorityDefinitions
                        cAdoNet.OleCmdFromSQLCmd(.SelectCommand, cSyncDBAccess.daSQLPriorityDefinitions.SelectCommand)
                        cAdoNet.OleCmdFromSQLCmd(.UpdateCommand, cSyncDBAccess.daSQLPriorityDefinitions.UpdateCommand)
                        cAdoNet.OleCmdFromSQLCmd(.InsertCommand, cSyncDBAccess.daSQLPriorityDefinitions.InsertCommand)
                        cAdoNet.OleCmdFromSQLCmd(.DeleteCommand, cSyncDBAccess.daSQLPriorityDefinitions.DeleteCommand)
                    End With
                End If

                If cSyncDBAccess.daOleFtpProfiles Is Nothing Then
                    cSyncDBAccess.daOleFtpProfiles = New OleDb.OleDbDataAdapter
                    With cSyncDBAccess.daOleFtpProfiles
                        cAdoNet.OleCmdFromSQLCmd(.SelectCommand, cSyncDBAccess.daSQLFtpProfiles.SelectCommand)
                        cAdoNet.OleCmdFromSQLCmd(.UpdateCommand, cSyncDBAccess.daSQLFtpProfiles.UpdateCommand)
                        cAdoNet.OleCmdFromSQLCmd(.InsertCommand, cSyncDBAccess.daSQLFtpProfiles.InsertCommand)
                        cAdoNet.OleCmdFromSQLCmd(.DeleteCommand, cSyncDBAccess.daSQLFtpProfiles.DeleteCommand)
                    End With
                End If

                If cSyncDBAccess.daOleSPI_Control Is Nothing Then
                    cSyncDBAccess.daOleSPI_Control = New OleDb.OleDbDataAdapter
                    With cSyncDBAccess.daOleSPI_Control
                        cAdoNet.OleCmdFromSQLCmd(.SelectCommand, cSyncDBAccess.daSQLSPI_Control.SelectCommand)
                        cAdoNet.OleCmdFromSQLCmd(.UpdateCommand, cSyncDBAccess.daSQLSPI_Control.UpdateCommand)
                        cAdoNet.OleCmdFromSQLCmd(.InsertCommand, cSyncDBAccess.daSQLSPI_Control.InsertCommand)
                        cAdoNet.OleCmdFromSQLCmd(.DeleteCommand, cSyncDBAccess.daSQLSPI_Control.DeleteCommand)
                    End With
                End If

                'now align the connection
                'Use the update entry to determine if the connection has changed
                If Not Object.Equals(cSyncDBAccess.daOlePriorityDefinitions.UpdateCommand.Connection, cAdoNet.OleDBConnection) Then
                    ' Only UpdateCommand is compared here as well, so all four OleDb commands are
                    ' realigned together.
                    With cSyncDBAccess.daOlePriorityDefinitions
                        .SelectCommand.Connection = cAdoNet.OleDBConnection
                        .UpdateCommand.Connection = cAdoNet.OleDBConnection
                        .InsertCommand.Connection = cAdoNet.OleDBConnection
                        .DeleteCommand.Connection = cAdoNet.OleDBConnection
                    End With
                End If

                If Not Object.Equals(cSyncDBAccess.daOleFtpProfiles.UpdateCommand.Connection, cAdoNet.OleDBConnection) Then
                    With cSyncDBAccess.daOleFtpProfiles
                        .SelectCommand.Connection = cAdoNet.OleDBConnection
                        .UpdateCommand.Connection = cAdoNet.OleDBConnection
                        .InsertCommand.Connection = cAdoNet.OleDBConnection
                        .DeleteCommand.Connection = cAdoNet.OleDBConnection
                    End With
                End If

                If Not Object.Equals(cSyncDBAccess.daOleSPI_Control.UpdateCommand.Connection, cAdoNet.OleDBConnection) Then
                    With cSyncDBAccess.daOleSPI_Control
                        .SelectCommand.Connection = cAdoNet.OleDBConnection
                        .UpdateCommand.Connection = cAdoNet.OleDBConnection
                        .InsertCommand.Connection = cAdoNet.OleDBConnection
                        .DeleteCommand.Connection = cAdoNet.OleDBConnection
                    End With
                End If
            End If

            ' Filling happens only after every adapter has been pointed at the current connection,
            ' so each table reads from the database that OpenDatabase just used.
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.PriorityDefinitions, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.FtpProfiles, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.SPI_Control, False, 0)

            cAdoNet.CloseDB(False)

        Catch Exception As Exception
            ' Collects row errors to attach to the report. The loop exits when i passes 3, so at
            ' most four errors per table are kept: a table with six error rows contributes rows 0
            ' to 3.
            Dim sb As New System.Text.StringBuilder
            Dim dt As DataTable
            Dim dr() As DataRow
            Dim i As Integer

            ' Save the rows which have errors.
            If cSyncDBAccess.Tables.HasErrors Then
                For Each dt In cSyncDBAccess.Tables.Tables
                    If dt.HasErrors Then
                        dr = dt.GetErrors()
                        For i = 0 To dr.GetLength(0) - 1
                            If i > 3 Then
                                Exit For
                            End If
                            sb.Append(dr(i).RowError)
                            sb.Append(vbCrLf)
                        Next i
                    End If
                Next dt
            End If

            ' The exception is reported together with the collected row errors and is not
            ' rethrown.
            AssertDebugNotify(Exception, sb.ToString)
        Finally
            cSPI.SPI_RoutinePop(RetCode)
        End Try
    End Sub

    ''' <summary>
    ''' Writes pending changes in the three option tables back to the database in one transaction.
    ''' If another user changed a row first, the conflicting row is reverted, the user is told, and
    ''' all three tables are reloaded.
    ''' </summary>
    Friend Sub SaveDBTables()
        Const cProcName As String = "SyncOptions.SaveDBTables"
        Dim RetCode As Integer

        Try
            RetCode = cSPI.SPI_RoutinePush(cProcName, -2)

            ' The HasErrors check has no effect on the path that follows.
            If cSyncDBAccess.Tables.HasErrors Then
            End If

            ' With nothing changed, no connection or transaction is opened. The pop after End Try
            ' still runs because leaving the Try block continues after it.
            If Not cSyncDBAccess.Tables.HasChanges Then Exit Try

            'If required, connect and do this in a transaction (so that record locks updates happen
            cAdoNet.OpenDatabase("", False, True)
            ' All three updates share this transaction, so either every table is saved or, after a
            ' rollback, none is.
            cAdoNet.BeginTransaction(System.Transactions.IsolationLevel.Unspecified, -1)

            ' Tables are written in the order PriorityDefinitions, FtpProfiles, SPI_Control; a
            ' failure in a later table also rolls back the earlier ones.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.PriorityDefinitions)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FtpProfiles)
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SPI_Control)

            'Commit transaction, close DB
            cAdoNet.CommitTransaction(False)
            cAdoNet.CloseDB(False)

        Catch DataExcept As DBConcurrencyException
            ' The conflict is logged, then RejectChanges restores the failing row's original
            ' values before the rollback and reload, so the row no longer counts as a pending
            ' change.
            cSPI.cSPILog.InsertMsg(DataExcept.ToString, True, True)
            DataExcept.Row.RejectChanges()
            MsgBox(SPIMsgManager.SPI_Msg(2845) & SPIMsgManager.SPI_Msg(2846))
            cAdoNet.RollbackTransaction()
            ' Reloading refills the tables from the database, so the form shows the values that
            ' won the conflict.
            LoadDBTables()

        Catch Exception As Exception
            ' Gathers up to four row errors per table, as LoadDBTables does, before rolling back.
            Dim sb As New System.Text.StringBuilder
            Dim dt As DataTable
            Dim dr() As DataRow
            Dim i As Integer

            ' Save the rows which have errors.
            If cSyncDBAccess.Tables.HasErrors Then
                For Each dt In cSyncDBAccess.Tables.Tables
                    If dt.HasErrors Then
                        dr = dt.GetErrors()
                        For i = 0 To dr.GetLength(0) - 1
                            If i > 3 Then
                                Exit For
                            End If
                            sb.Append(dr(i).RowError)
                            sb.Append(vbCrLf)
                        Next i
                    End If
                Next dt
            End If

            'Roll back the transaction, so no table is saved in part
            cAdoNet.RollbackTransaction()

            AssertDebugNotify(Exception, sb.ToString)
        End Try

        ' The pop sits after End Try, so it runs on success, on the early exit and after either
        ' Catch block.
        cSPI.SPI_RoutinePop(RetCode)
    End Sub


    ''' <summary>
    ''' Unchecks the four trace boxes and clears a fixed set of flag bits on every schedule row and
    ''' then on every server row, writing each table back and reporting how many rows were changed.
    ''' The schedules are written before the servers are read, with no shared transaction, so a
    ''' failure in the server part leaves the schedule changes saved.
    ''' </summary>
    Private Sub ResetTracing()
        Const cProcName As String = "SyncOptions.ResetTracing"

        Dim RetCode As Integer
        Dim cTable As DBTables.SchedulesDataTable
        Dim cTable1 As DBTables.ServersDataTable
        Dim SchedulesRow As DBTables.SchedulesRow
        Dim ServersRow As DBTables.ServersRow
        Dim ResetCountSched As Integer
        Dim ResetCountServ As Integer

        Try
            RetCode = cSPI.SPI_RoutinePush(cProcName, -2)

            'clear the check boxes
            chkTraceJobs.Checked = False
            chkTraceScheduler.Checked = False
            chkTraceUserInterface.Checked = False
            chkTraceWrap.Checked = False

            ' A fresh table is filled with every schedule row, so the reset applies to all
            ' schedules and not only to those loaded elsewhere.
            cTable = New DBTables.SchedulesDataTable
            cSyncDBAccess.DataAdapterInit(cTable, True, False, "")
            cSyncDBAccess.DataAdapterFill(cTable, False, 0)

            For Each SchedulesRow In cTable.Rows
                With SchedulesRow
                    ' A nonzero result converts to True, so only rows with at least one of these
                    ' bits set are changed and counted. Example: Flags &H4F81 becomes &H0001 and
                    ' adds 1 to ResetCountSched, while Flags &H0001 is left alone.
                    If .Flags And &H4F80 Then

                        .Flags = .Flags And Not &H4F80

                        ResetCountSched += 1

                    End If
                End With
            Next SchedulesRow

            ' Only rows changed above are modified, so the update sends one statement per counted
            ' row.
            cSyncDBAccess.DataAdapterUpdate(cTable)
            cSyncDBAccess.DataAdapterFree(cTable)

            cTable.Dispose()
            cTable = Nothing

            cTable1 = New DBTables.ServersDataTable
            cSyncDBAccess.DataAdapterInit(cTable1, True, False, "")
            cSyncDBAccess.DataAdapterFill(cTable1, False, 0)

            For Each ServersRow In cTable1.Rows
                With ServersRow
                    ' Same test for servers with their own mask: Flags &H60E05 becomes &H00005 and
                    ' adds 1 to ResetCountServ.
                    If .Flags And &H60E00 Then

                        .Flags = .Flags And Not &H60E00

                        ResetCountServ += 1
                    End If
                End With
            Next


            cSyncDBAccess.DataAdapterUpdate(cTable1)
            cSyncDBAccess.DataAdapterFree(cTable1)

            cTable1.Dispose()
            cTable1 = Nothing

            ' The message text takes the schedule count first and the server count second.
            cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(4209), ResetCountSched, ResetCountServ), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)

        Catch Exception As Exception
            ' Any failure is shown to the user and not rethrown.
            SPIMsgManager.SPI_AssertNotify(Exception, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RetCode)
        End Try
    End Sub


    ''' <summary>
    ''' Reacts to a new connection type. With no selection it hides both settings groups. With
    ''' profile -1 it initialises and shows a new profile. Otherwise it applies the defaults for
    ''' plain FTP or for the other type, then refreshes the dependent controls.
    ''' </summary>
    Private Sub FTPConnectionTypeChanged()
        Try
            If comboFTPConnectionType.SelectedIndex = -1 Then
                gbFTPSettings.Visible = False
                gbProxySettings.Visible = False
                Exit Sub
            End If

            ' The proxy type list is rebuilt for the chosen connection type before any proxy value
            ' is set below.
            BuildFTPProxyTypes(comboFTPConnectionType.Value)

            ' The value -1 in comboFTPProfile leads to InitFTPProfile and DisplayCurFTPProfile,
            ' which replace the defaults set further down.
            If CInt(comboFTPProfile.Value) = -1 Then
                InitFTPProfile()
                DisplayCurFTPProfile()
                Exit Sub
            End If

            If CInt(comboFTPConnectionType.Value) = SyncFileTaskLib.SPIFtpProperties.ConnectionType.FTP Then
                'the port is preset to Active FTP on loading
                gbFTPSettings.Text = SPIMsgManager.SPI_Msg(4208)
                ' Port 21, no proxy, no security and passive mode are the defaults for the FTP
                ' type; the cipher suite value is set as it stands.
                nudFTPPort.Value = 21
                comboProxyType.Value = 0
                comboSecurity.Value = 0

                'This becomes unselected if you pick a preset profile
                comboAllowedCipherSuites.Value = 15001156

                ckbSSL30.Checked = True 'could come from the profile
                ckbTLS10.Checked = True
                ckbUseClearCommandChannel.Checked = False
                ckbUsePassive.Checked = True
            Else
                'always default to SFTP on port 22 since no security and proxy SFTP is not an option
                gbFTPSettings.Text = SPIMsgManager.SPI_Msg(4210)
                ' Port 22 with no proxy is set, and the Security value keeps whatever it held
                ' before.
                nudFTPPort.Value = 22
                comboProxyType.Value = 0
                'don't default Security
            End If

            ' Visibility and enablement run after the values are set, so they read the new
            ' connection, security and proxy values.
            ShowHideFTPSControls()
            EnableFTPProxyControls()

            gbFTPSettings.Visible = True
            gbProxySettings.Visible = True
        Catch Exception As Exception
            SPIMsgManager.SPI_AssertNotify(Exception, "", "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the proxy port default for the chosen proxy type. Socks4, Socks4a and Socks5 get 1080;
    ''' every other value, including 0, copies the FTP port, so FTP on 21 with a non-SOCKS proxy
    ''' gives a proxy port of 21.
    ''' </summary>
    Private Sub FTPProxyTypeChanged()
        Try
            Select Case CInt(comboProxyType.Value)
                Case Rebex.Net.FtpProxyType.Socks4, Rebex.Net.FtpProxyType.Socks4a, Rebex.Net.FtpProxyType.Socks5
                    nudProxyPort.Value = 1080
                Case Else
                    nudProxyPort.Value = nudFTPPort.Value
            End Select

            EnableFTPProxyControls()

        Catch Exception As Exception
            SPIMsgManager.SPI_AssertNotify(Exception, "", "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub EnableFTPProxyControls()
        Dim Enable As Boolean

        ' Proxy type 0 disables every proxy field; any other value enables them all.
        Enable = (CInt(comboProxyType.Value) <> 0)
        txtProxyHostName.Enabled = Enable
        nudProxyPort.Enabled = Enable
        txtProxyLoginName.Enabled = Enable
        txtProxyPassword.Enabled = Enable
        txtProxyBypass.Enabled = Enable
    End Sub

    Private Sub EnableFTPSecuritySettings()
        Dim Enable As Boolean

        ' Security value 0 disables the cipher suite and protocol controls; any other value
        ' enables them.
        Enable = (CInt(comboSecurity.Value) <> 0)
        comboAllowedCipherSuites.Enabled = Enable
        ckbSSL30.Enabled = Enable
        ckbTLS10.Enabled = Enable
        ckbUseClearCommandChannel.Enabled = Enable
    End Sub


    ''' <summary>
    ''' Value Nothing hides every control handled here. Value -1 shows only the connection type
    ''' label and combo. Any other value shows the settings groups, the profile name and the
    ''' connection type as well.
    ''' </summary>
    Private Sub ShowHideProfileControls()
        Dim OptVal As Integer
        Dim Display As Boolean
        Dim FTPProfileSelected As Boolean

        If comboFTPProfile.Value Is Nothing OrElse CInt(comboFTPProfile.Value) = -1 Then
            OptVal = 0
        Else
            OptVal = 1
        End If

        Display = (OptVal <> 0)
        gbFTPSettings.Visible = Display
        gbProxySettings.Visible = Display

        FTPProfileSelected = (comboFTPProfile.Value IsNot Nothing)
        lblConnectionType.Visible = FTPProfileSelected
        comboFTPConnectionType.Visible = FTPProfileSelected

        lblProfileName.Visible = Display
        txtProfileName.Visible = Display
    End Sub


    ''' <summary>
    ''' The security, cipher, protocol and passive controls are shown only for the FTP connection
    ''' type. Their enablement is refreshed only when they are visible, so hidden controls keep
    ''' their last Enabled state.
    ''' </summary>
    Private Sub ShowHideFTPSControls()
        Dim FTPS As Boolean

        FTPS = (CInt(comboFTPConnectionType.Value) = SyncFileTaskLib.SPIFtpProperties.ConnectionType.FTP)
        lblSecurity.Visible = FTPS
        comboSecurity.Visible = FTPS
        lblAllowedSuites.Visible = FTPS
        comboAllowedCipherSuites.Visible = FTPS
        lblAllowedProtocols.Visible = FTPS
        ckbSSL30.Visible = FTPS
        ckbTLS10.Visible = FTPS
        ckbUseClearCommandChannel.Visible = FTPS
        ckbUsePassive.Visible = FTPS

        If FTPS Then EnableFTPSecuritySettings()
    End Sub

    ''' <summary>
    ''' Shared, so it can be called without an instance; the exception, message and icon are passed
    ''' on to cSyncCommon.DebugNotify unchanged.
    ''' </summary>
    Friend Shared Sub AssertDebugNotify(Optional ByVal Exception As Exception = Nothing, Optional ByVal OptMsg As String = "", Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        If Exception Is Nothing Then
        End If
        cSyncCommon.DebugNotify(Exception, OptMsg, OptIcon)
    End Sub

    ''' <summary>
    ''' Passes False because the overload below does its cleanup only when FromFinalize is False.
    ''' SuppressFinalize then stops a finalizer from running for this instance afterwards.
    ''' </summary>
    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(False)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' When called from a finalizer nothing is done, so managed objects such as the form and the
    ''' adapters are touched only by an explicit Dispose.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal FromFinalize As Boolean)
        Try
            If FromFinalize Then Exit Sub

            Dim RetCode As Integer
            Const cProcName As String = "SyncOptions.Dispose"

            RetCode = cSPI.SPI_RoutinePush(cProcName, -2)

            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.PriorityDefinitions)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.FtpProfiles)

            ' The reference is cleared after disposal, so a second call to Dispose skips the form.
            If PropForm IsNot Nothing Then
                PropForm.Dispose()
                PropForm.Close()
                PropForm = Nothing
            End If

            cSPI.SPI_RoutinePop(RetCode)

        Catch Exception As Exception
            ' A failure during disposal is attached to the SPI error state and shown, not
            ' rethrown.
            SPIMsgManager.SPI_AssertErrAttach(Exception, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try

    End Sub
End Class 'SyncOptions
