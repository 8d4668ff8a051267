' Copies four tables (JobLog, AlertData, FtpProfiles and SmtpProfiles) from an older database into
' the matching typed tables held by cSyncDBAccess. The source is read over a SqlClient or an OleDb
' connection, chosen by cOldAdoNet.IsSqlServer. Each method runs the same sequence: push a routine
' marker, show a progress message, reset the copy counter, clear the target table and set up its
' adapter, then stream every source row through a forward-only reader into a new typed row. Once
' the rows are in, it writes them with DataAdapterUpdate, frees the adapter and clears the table.
' The UpgradeFrom argument tells which columns the source layout has, and columns missing from
' older layouts get fixed defaults.
Imports System.Data
Imports System.data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data.Common
Imports Infragistics.Win.UltraWinGrid
Imports SyncDBLib
Imports SyncDBLib.DBTables
Imports System.data.OleDb
Imports SPIAgentSetLib.EncryptLib
Imports SyncCommonLib
Imports QuaroTo
Imports SPIDBLib
Imports SPICommonLib
Imports SPICredBiznessLib
Imports SPICryptoLib
Imports SyncObjSecurityLib
Imports System.text

Partial Public Class SPISyncUtil : Implements IDisposable
    ''' <summary>
    ''' Copies JobLog rows. UpgradeFrom thresholds select the source columns: 40 adds AgentName,
    ''' FileName2 and MsgNum; 41 adds Duration and BytesCopied; 50 changes how Duration is stored;
    ''' 60 renames EventClass/EventSubClass to EventSeverity/EventCategory. The default of 60 means
    ''' the newest layout. UpgradeFrom is passed ByRef but is only read here.
    ''' </summary>
    Private Sub CopyJobLogTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim deskCommand As String
        Dim reader As DbDataReader = Nothing
        ' Ordinals are resolved once after the reader opens, so each row is read by integer index
        ' instead of by name lookup.
        Dim errNumColIndex, eventDescColIndex, eventDescCol2Index, eventSourceColIndex, eventNumColIndex, eventTimeColIndex, eventSeverityColIndex, eventCategoryColIndex, flagsColIndex As Integer
        Dim agentNameColIndex, fileNameCol2Index, msgNumColIndex, fileNameColIndex, userIDColIndex, execIdColIndex, scheduleIdColIndex, relationIdColIndex As Integer
        Dim durationColIndex, bytesCopiedColIndex As Integer
        Dim agentName, fileName, userId As String
        Dim bytesCopied As Decimal
        Dim duration As Double
        Dim eventDesc As String
        Dim msgNum As Integer
        Dim j As Integer
        Dim logRow As JobLogRow
        Dim sqlcmd As SqlCommand
        Dim selectcmd As OleDbCommand

        Try
            ' The value returned here is kept in j and passed to SPI_RoutinePop in the Finally
            ' block, so push and pop stay paired even when the copy throws.
            j = cSPI.SPI_RoutinePush("SPISyncUtil.CopyJobLogTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPI_Msg(943)
            Copy_ResetCounter()
            ' JobLog is the only table whose adapter is freed before it is initialised. Clearing
            ' first makes sure no leftover rows are written by the first update.
            cSyncDBAccess.Tables.JobLog.Clear()
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.JobLog)
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.JobLog, True, True, "")
            ' The five text columns are capped at 65536 characters only when EventDesc's limit is
            ' larger. The capped limits then drive the Left/Mid splitting below.
            If cSyncDBAccess.Tables.JobLog.EventDescColumn.MaxLength > 65536 Then
                cSyncDBAccess.Tables.JobLog.EventDescColumn.MaxLength = 65536
                cSyncDBAccess.Tables.JobLog.EventDesc2Column.MaxLength = 65536
                cSyncDBAccess.Tables.JobLog.EventSourceColumn.MaxLength = 65536
                cSyncDBAccess.Tables.JobLog.FileNameColumn.MaxLength = 65536
                cSyncDBAccess.Tables.JobLog.FileName2Column.MaxLength = 65536
            End If
            Copy_ResetCounter()
            ' SELECT * with GetOrdinal lookups means the source column order does not matter, but
            ' every named column must exist, or GetOrdinal throws and the copy aborts.
            deskCommand = "SELECT * from JobLog"

            ' The two branches differ only in provider. Both yield a DbDataReader, so the rest of
            ' the method is provider-neutral.
            If cOldAdoNet.IsSqlServer Then
                sqlcmd = New SqlCommand(deskCommand, OldDB_SQLConnection)
                reader = sqlcmd.ExecuteReader()
            Else
                selectcmd = New OleDbCommand(deskCommand, OldDB_OleConnection)
                reader = selectcmd.ExecuteReader()
            End If
            With reader
                errNumColIndex = .GetOrdinal("ErrNum")
                eventDescColIndex = .GetOrdinal("EventDesc")
                eventDescCol2Index = .GetOrdinal("EventDesc2")
                execIdColIndex = .GetOrdinal("ExecId")
                eventNumColIndex = .GetOrdinal("EventNum")
                eventTimeColIndex = .GetOrdinal("EventTime")
                scheduleIdColIndex = .GetOrdinal("ScheduleId")
                relationIdColIndex = .GetOrdinal("RelationId")
                eventSourceColIndex = .GetOrdinal("EventSource")
                fileNameColIndex = .GetOrdinal("FileName")
                userIDColIndex = .GetOrdinal("UserId")
                flagsColIndex = .GetOrdinal("Flags")
                ' Ordinals for columns added in later layouts are looked up only when the layout
                ' has them. Otherwise they stay 0 and are never read, because the row loop checks
                ' the same thresholds.
                If UpgradeFrom >= 40 Then
                    agentNameColIndex = .GetOrdinal("AgentName")
                    fileNameCol2Index = .GetOrdinal("FileName2")
                    msgNumColIndex = .GetOrdinal("MsgNum")
                End If
                If UpgradeFrom >= 41 Then
                    durationColIndex = .GetOrdinal("Duration")
                    bytesCopiedColIndex = .GetOrdinal("BytesCopied")
                End If
                ' Older layouts store the same two values under different column names. Both cases
                ' feed the same ordinals, so the row code reads them identically.
                If UpgradeFrom >= 60 Then
                    eventSeverityColIndex = .GetOrdinal("EventSeverity")
                    eventCategoryColIndex = .GetOrdinal("EventCategory")
                Else
                    eventSeverityColIndex = .GetOrdinal("EventClass")
                    eventCategoryColIndex = .GetOrdinal("EventSubClass")
                End If
                ' Copy_TestCancel is called once per source row, before that row is converted.
                Do While reader.Read
                    Copy_TestCancel()
                    ' A row with a null ErrNum is dropped entirely and produces no JobLog row.
                    If .IsDBNull(errNumColIndex) Then
                        ' Skip this case.  Can happen with corrupt Desktop Jobs DB.
                    Else
                        ' Only AgentName and FileName2 are checked for DBNull. The other columns
                        ' are read directly with typed getters, so the source must hold non-null
                        ' values there.
                        eventDesc = .GetString(eventDescColIndex) + .GetString(eventDescCol2Index)
                        fileName = .GetString(fileNameColIndex)
                        userId = .GetString(userIDColIndex)
                        ' Layouts before 40 have no AgentName or MsgNum, so an empty name and a
                        ' zero message number are stored.
                        If UpgradeFrom < 40 Then
                            agentName = ""
                            msgNum = 0
                        Else
                            If .IsDBNull(agentNameColIndex) Then
                                agentName = ""
                            Else
                                agentName = .GetString(agentNameColIndex)
                            End If
                            If Not .IsDBNull(fileNameCol2Index) Then
                                fileName = fileName + .GetString(fileNameCol2Index)
                            End If
                            msgNum = .GetInt32(msgNumColIndex)
                        End If
                        ' Layouts before 41 lack both columns and get zeros. From 41 to 49,
                        ' Duration is a date/time value converted to a number by
                        ' cSPI.SPI_DBDuration; from 50 on it is read directly as a Double.
                        If UpgradeFrom < 41 Then
                            bytesCopied = 0
                            duration = 0
                        Else
                            If UpgradeFrom >= 50 Then
                                duration = .GetDouble(durationColIndex)
                                bytesCopied = .GetDecimal(bytesCopiedColIndex)
                            Else
                                bytesCopied = .GetDecimal(bytesCopiedColIndex)
                                duration = cSPI.SPI_DBDuration(.GetDateTime(durationColIndex))
                            End If
                        End If
                        logRow = cSyncDBAccess.Tables.JobLog.NewJobLogRow
                        ' EventDesc gets the first MaxLength characters, and EventDesc2 gets the
                        ' text from MaxLength+1 (Mid is 1-based), capped by its own limit. For
                        ' example, with both limits at 65536, a 70000-character text splits into
                        ' 65536 and 4464 characters. Text beyond both limits is dropped, and a
                        ' short text leaves EventDesc2 empty.
                        logRow.EventDesc = Left(eventDesc, cSyncDBAccess.Tables.JobLog.EventDescColumn.MaxLength)
                        logRow.EventDesc2 = Left(Mid(eventDesc, cSyncDBAccess.Tables.JobLog.EventDescColumn.MaxLength + 1), cSyncDBAccess.Tables.JobLog.EventDesc2Column.MaxLength)
                        logRow.AgentName = agentName
                        ' FileName is split across FileName and FileName2 the same way as the
                        ' event description. This includes the FileName2 part already appended
                        ' from the source.
                        logRow.FileName = Left(fileName, cSyncDBAccess.Tables.JobLog.FileNameColumn.MaxLength)
                        logRow.FileName2 = Left(Mid(fileName, cSyncDBAccess.Tables.JobLog.FileNameColumn.MaxLength + 1), cSyncDBAccess.Tables.JobLog.FileName2Column.MaxLength)
                        logRow.UserId = userId
                        logRow.MsgNum = msgNum
                        logRow.BytesCopied = bytesCopied
                        logRow.Duration = duration
                        logRow.ExecId = .GetInt32(execIdColIndex)
                        logRow.EventNum = .GetInt32(eventNumColIndex)
                        logRow.EventTime = .GetDateTime(eventTimeColIndex)
                        ' Severity and category are read as 16-bit integers, so the source columns
                        ' must have that type.
                        logRow.EventSeverity = .GetInt16(eventSeverityColIndex)
                        logRow.EventCategory = .GetInt16(eventCategoryColIndex)
                        logRow.ErrNum = .GetInt32(errNumColIndex)
                        logRow.ScheduleId = .GetInt32(scheduleIdColIndex)
                        logRow.RelationId = .GetInt32(relationIdColIndex)
                        ' Unlike the other text columns, EventSource keeps its trailing
                        ' characters. A 70000-character source with a 65536 limit keeps the last
                        ' 65536 characters.
                        logRow.EventSource = Microsoft.VisualBasic.Right(.GetString(eventSourceColIndex), cSyncDBAccess.Tables.JobLog.EventSourceColumn.MaxLength)
                        logRow.Flags = .GetInt32(flagsColIndex)

                        cSyncDBAccess.Tables.JobLog.AddJobLogRow(logRow)
                        ' Rows are written in batches. For example, 450 source rows are flushed at
                        ' 200 and at 400, each time followed by a Clear, and the final 50 go out
                        ' in the update after the loop.
                        If cSyncDBAccess.Tables.JobLog.Rows.Count >= 200 Then
                            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobLog)
                            cSyncDBAccess.Tables.JobLog.Clear()
                        End If
                    End If
                Loop
            End With
            ' Closing the reader here and setting it to Nothing keeps the Finally block from
            ' closing it a second time on the success path.
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            ' Writes the rows left over since the last batch flush (fewer than 200), then releases
            ' the adapter and empties the table.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.JobLog)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.JobLog)
            cSyncDBAccess.Tables.JobLog.Clear()
        Catch ex As Exception
            ' Rethrowing with a bare Throw keeps the original stack trace. The Finally block still
            ' closes the reader and pops the routine marker.
            Throw
        Finally
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            ' Runs on both success and failure, so the routine stack is always unwound.
            cSPI.SPI_RoutinePop(j)
        End Try

    End Sub
    ''' <summary>
    ''' Copies AlertData rows. Layouts from 50 on carry LastAlterDate and LastAlterUser; older ones
    ''' get a generated audit stamp. Unlike JobLog, every row is held in memory and written in a
    ''' single update.
    ''' </summary>
    Private Sub CopyAlertDataTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim nameColIndex, addressColIndex, profileColIndex, flagsColIndex As Integer
        Dim dateColIndex, userColIndex As Integer
        Dim reader As DbDataReader = Nothing
        Dim AlertDataRow As AlertDataRow
        Dim j As Integer
        Dim sqlcmd As SqlCommand
        Dim selectcmd As OleDbCommand

        Try
            j = cSPI.SPI_RoutinePush("SPISyncUtil.CopyAlertDataTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPI_Msg(974)
            Copy_ResetCounter()
            cSyncDBAccess.Tables.AlertData.Clear()
            ' The adapter is initialised without a preceding DataAdapterFree, unlike the JobLog
            ' copy.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AlertData, True, False, "")
            Copy_ResetCounter()

            If cOldAdoNet.IsSqlServer Then
                sqlcmd = New SqlCommand("SELECT * from AlertData", OldDB_SQLConnection)
                reader = sqlcmd.ExecuteReader()
            Else
                selectcmd = New OleDbCommand("SELECT * from AlertData", OldDB_OleConnection)
                reader = selectcmd.ExecuteReader()
            End If
            With reader
                nameColIndex = .GetOrdinal("AlertName")
                addressColIndex = .GetOrdinal("AlertAddress")
                profileColIndex = .GetOrdinal("AlertProfile")
                flagsColIndex = .GetOrdinal("Flags")
                ' Audit columns exist only in layouts from 50 on, and the row loop checks the same
                ' threshold before reading them.
                If UpgradeFrom >= 50 Then
                    dateColIndex = .GetOrdinal("LastAlterDate")
                    userColIndex = .GetOrdinal("LastAlterUser")
                End If
                Do While reader.Read
                    Copy_TestCancel()
                    AlertDataRow = cSyncDBAccess.Tables.AlertData.NewAlertDataRow
                    AlertDataRow.AlertName = .GetString(nameColIndex)
                    AlertDataRow.AlertAddress = .GetString(addressColIndex)
                    AlertDataRow.AlertProfile = .GetString(profileColIndex)
                    AlertDataRow.Flags = .GetInt32(flagsColIndex)
                    If UpgradeFrom >= 50 Then
                        AlertDataRow.LastAlterDate = .GetDateTime(dateColIndex)
                        AlertDataRow.LastAlterUser = .GetString(userColIndex)
                    Else
                        ' The audit stamp for older layouts is the current UTC time and the
                        ' literal user "Upgrade". Every row copied in one run therefore gets
                        ' nearly the same time.
                        AlertDataRow.LastAlterDate = System.DateTime.UtcNow
                        AlertDataRow.LastAlterUser = "Upgrade"
                    End If
                    cSyncDBAccess.Tables.AlertData.AddAlertDataRow(AlertDataRow)
                Loop
            End With
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            ' All AlertData rows are written in this one update, after the reader is closed.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AlertData)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.AlertData)
            cSyncDBAccess.Tables.AlertData.Clear()
        Catch ex As Exception
            Throw
        Finally
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            cSPI.SPI_RoutinePop(j)
        End Try

    End Sub
    ''' <summary>
    ''' Copies FtpProfiles rows. The threshold of 50 adds the audit columns, and 60 switches to a
    ''' layout with explicit connection, security, proxy, certificate and TLS columns. Older layouts
    ''' only have AccessMethod, LocalPort and RemotePort, which are translated into the new Port,
    ''' ProxyPort and ProxyType fields.
    ''' </summary>
    Private Sub CopyFtpProfilesTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim reader As DbDataReader = Nothing
        Dim deskCommand As String
        Dim profileRow As FtpProfilesRow
        Dim sqlcmd As SqlCommand
        Dim selectcmd As OleDbCommand

        Dim proxyBypassIndex, passiveIndex As Integer
        Dim dateColIndex, userColIndex As Integer
        Dim localPortIndex, profileIdIndex, accessMethodIndex, remotePortIndex, profileNameIndex, proxyNameIndex As Integer
        Dim flagsIndex As Integer
        Dim certificateHashColIndex, certificatePasswordColIndex, certificatePathColIndex, certificateStoreLocationColIndex, certificateStoreNameColIndex As Integer
        Dim connectionTypeColIndex, ftpSecurityColIndex, hostNameColIndex, remotePortColIndex As Integer
        Dim proxyPasswordColIndex, proxyPortColIndex, proxyTypeColIndex, proxyUserNameColIndex As Integer
        Dim sshFingerprintColIndex, tlsCipherSuitesColIndex, tlsProtocolsColIndex, useClearCommandChannelColIndex As Integer

        Dim j As Integer

        Try
            j = cSPI.SPI_RoutinePush("SPISyncUtil.CopyFtpProfilesTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPI_Msg(975)
            Copy_ResetCounter()
            cSyncDBAccess.Tables.FtpProfiles.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.FtpProfiles, True, False, "")
            Copy_ResetCounter()

            deskCommand = "SELECT * from FtpProfiles"
            If cOldAdoNet.IsSqlServer Then
                sqlcmd = New SqlCommand(deskCommand, OldDB_SQLConnection)
                reader = sqlcmd.ExecuteReader()
            Else
                selectcmd = New OleDbCommand(deskCommand, OldDB_OleConnection)
                reader = selectcmd.ExecuteReader()
            End If
            With reader
                flagsIndex = .GetOrdinal("Flags")
                profileIdIndex = .GetOrdinal("FtpProfileId")
                profileNameIndex = .GetOrdinal("ProfileName")
                proxyNameIndex = .GetOrdinal("ProxyName")
                passiveIndex = .GetOrdinal("Passive")
                proxyBypassIndex = .GetOrdinal("ProxyBypass")
                If UpgradeFrom >= 50 Then
                    dateColIndex = .GetOrdinal("LastAlterDate")
                    userColIndex = .GetOrdinal("LastAlterUser")
                End If
                ' The two branches look up disjoint column sets. A layout from 60 on is never
                ' asked for AccessMethod, LocalPort or RemotePort.
                If UpgradeFrom >= 60 Then
                    certificateHashColIndex = .GetOrdinal("CertificateHash")
                    certificatePasswordColIndex = .GetOrdinal("CertificatePassword")
                    certificatePathColIndex = .GetOrdinal("CertificatePath")
                    certificateStoreLocationColIndex = .GetOrdinal("CertificateStoreLocation")
                    certificateStoreNameColIndex = .GetOrdinal("CertificateStoreName")
                    connectionTypeColIndex = .GetOrdinal("ConnectionType")
                    ftpSecurityColIndex = .GetOrdinal("FtpSecurity")
                    hostNameColIndex = .GetOrdinal("HostName")
                    remotePortColIndex = .GetOrdinal("Port")
                    proxyPasswordColIndex = .GetOrdinal("ProxyPassword")
                    proxyPortColIndex = .GetOrdinal("ProxyPort")
                    proxyTypeColIndex = .GetOrdinal("ProxyType")
                    proxyUserNameColIndex = .GetOrdinal("ProxyUserName")
                    sshFingerprintColIndex = .GetOrdinal("SSHFingerPrint")
                    tlsCipherSuitesColIndex = .GetOrdinal("TlsCipherSuites")
                    tlsProtocolsColIndex = .GetOrdinal("TlsProtocols")
                    useClearCommandChannelColIndex = .GetOrdinal("UseClearCommandChannel")
                Else
                    accessMethodIndex = .GetOrdinal("AccessMethod")
                    localPortIndex = .GetOrdinal("LocalPort")
                    remotePortIndex = .GetOrdinal("RemotePort")
                End If

                Do While reader.Read
                    Copy_TestCancel()
                    profileRow = cSyncDBAccess.Tables.FtpProfiles.NewFtpProfilesRow
                    profileRow.FtpProfileID = .GetInt32(profileIdIndex)
                    profileRow.ProfileName = .GetString(profileNameIndex)
                    profileRow.ProxyName = .GetString(proxyNameIndex)
                    profileRow.Passive = .GetBoolean(passiveIndex)
                    profileRow.ProxyBypass = .GetString(proxyBypassIndex)
                    profileRow.Flags = .GetInt32(flagsIndex)
                    If UpgradeFrom >= 50 Then
                        profileRow.LastAlterDate = .GetDateTime(dateColIndex)
                        profileRow.LastAlterUser = .GetString(userColIndex)
                    Else
                        profileRow.LastAlterDate = System.DateTime.UtcNow
                        profileRow.LastAlterUser = "Upgrade"
                    End If
                    ' The old layout is translated starting from ConnectionType 1, FtpSecurity 0,
                    ' ProxyType 0, and both ports equal to LocalPort. AccessMethod 0 or 1 keeps
                    ' those values. With AccessMethod 2 or 3, ProxyType becomes 4, ProxyPort keeps
                    ' LocalPort and Port takes RemotePort: LocalPort 21 and RemotePort 2121 give
                    ' ProxyPort 21 and Port 2121. Any other AccessMethod value falls through with
                    ' the defaults.
                    If UpgradeFrom < 60 Then
                        profileRow.ConnectionType = 1
                        profileRow.FtpSecurity = 0
                        profileRow.ProxyType = 0
                        profileRow.Port = .GetInt32(localPortIndex)
                        profileRow.ProxyPort = profileRow.Port
                        Select Case .GetInt32(accessMethodIndex)
                            Case 0, 1
                                profileRow.ProxyType = 0
                            Case 2, 3
                                profileRow.ProxyType = 4
                                profileRow.ProxyPort = profileRow.Port
                                profileRow.Port = .GetInt32(remotePortIndex)
                        End Select
                        ' Columns that the old layout lacks are given empty strings, zeros or
                        ' False, so each field of the new row is assigned.
                        profileRow.HostName = ""
                        profileRow.CertificateHash = ""
                        profileRow.CertificatePassword = ""
                        profileRow.CertificatePath = ""
                        profileRow.CertificateStoreLocation = 0
                        profileRow.CertificateStoreName = 0
                        profileRow.ProxyPassword = ""
                        profileRow.ProxyUserName = ""
                        profileRow.SSHFingerPrint = ""
                        profileRow.TlsCipherSuites = 0
                        profileRow.TlsProtocols = 0
                        profileRow.UseClearCommandChannel = False
                    End If
                    ' This branch and the one above cover complementary UpgradeFrom ranges, so
                    ' exactly one of them fills the connection fields for each row.
                    If UpgradeFrom >= 60 Then
                        profileRow.CertificateHash = .GetString(certificateHashColIndex)
                        profileRow.CertificatePassword = .GetString(certificatePasswordColIndex)
                        profileRow.CertificatePath = .GetString(certificatePathColIndex)
                        profileRow.CertificateStoreLocation = .GetInt32(certificateStoreLocationColIndex)
                        profileRow.CertificateStoreName = .GetInt32(certificateStoreNameColIndex)
                        profileRow.ConnectionType = .GetInt32(connectionTypeColIndex)
                        profileRow.FtpSecurity = .GetInt32(ftpSecurityColIndex)
                        profileRow.HostName = .GetString(hostNameColIndex)
                        profileRow.Port = .GetInt32(remotePortColIndex)
                        profileRow.ProxyPassword = .GetString(proxyPasswordColIndex)
                        profileRow.ProxyPort = .GetInt32(proxyPortColIndex)
                        profileRow.ProxyType = .GetInt32(proxyTypeColIndex)
                        profileRow.ProxyUserName = .GetString(proxyUserNameColIndex)
                        profileRow.SSHFingerPrint = .GetString(sshFingerprintColIndex)
                        profileRow.TlsCipherSuites = .GetInt32(tlsCipherSuitesColIndex)
                        profileRow.TlsProtocols = .GetInt32(tlsProtocolsColIndex)
                        profileRow.UseClearCommandChannel = .GetBoolean(useClearCommandChannelColIndex)
                    End If
                    ' FtpProfileID is copied from the source rather than generated, so the source
                    ' identifiers carry over.
                    cSyncDBAccess.Tables.FtpProfiles.AddFtpProfilesRow(profileRow)
                Loop
            End With
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            ' All profile rows are written in one update once the reader is closed.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.FtpProfiles)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.FtpProfiles)
            cSyncDBAccess.Tables.FtpProfiles.Clear()

        Catch ex As Exception
            Throw
        Finally
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            cSPI.SPI_RoutinePop(j)
        End Try
    End Sub
    ''' <summary>
    ''' Copies SmtpProfiles rows. The audit columns follow the same threshold of 50 as the other
    ''' tables, and the two SmtpRegister values are passed through UpgradeTranslations on the way
    ''' in. Unlike the FTP table, ProfileID is read here as a string.
    ''' </summary>
    Private Sub CopySmtpProfilesTable(Optional ByRef UpgradeFrom As Integer = 60)
        Dim profileIdIndex, smtpAddressIndex, smtpRegister1Index, smtpRegister2Index As Integer
        Dim smtpPortIndex, senderNameIndex, senderAddressIndex, replyAddressIndex As Integer
        Dim connectionNameIndex, connectionName2Index, flagsIndex As Integer
        Dim dateColIndex, userColIndex As Integer
        Dim reader As DbDataReader = Nothing

        Dim j As Integer
        Dim profileRow As SmtpProfilesRow
        Dim deskCommand As String
        Dim sqlcmd As SqlCommand
        Dim selectcmd As OleDbCommand

        Try
            j = cSPI.SPI_RoutinePush("SPISyncUtil.CopySmtpProfilesTable", -2)
            WelcomeForm.WelcomeMsg.Text = SPI_Msg(976)
            Copy_ResetCounter()
            cSyncDBAccess.Tables.SmtpProfiles.Clear()
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.SmtpProfiles, True, False, "")
            Copy_ResetCounter()

            deskCommand = "SELECT * from SmtpProfiles"
            If cOldAdoNet.IsSqlServer Then
                sqlcmd = New SqlCommand(deskCommand, OldDB_SQLConnection)
                reader = sqlcmd.ExecuteReader()
            Else
                selectcmd = New OleDbCommand(deskCommand, OldDB_OleConnection)
                reader = selectcmd.ExecuteReader()
            End If
            With reader
                profileIdIndex = .GetOrdinal("ProfileID")
                senderAddressIndex = .GetOrdinal("SenderAddress")
                senderNameIndex = .GetOrdinal("SenderName")
                smtpAddressIndex = .GetOrdinal("SmtpAddress")
                smtpRegister1Index = .GetOrdinal("SmtpRegister1")
                smtpRegister2Index = .GetOrdinal("SmtpRegister2")
                smtpPortIndex = .GetOrdinal("SmtpPort")
                replyAddressIndex = .GetOrdinal("ReplyAddress")
                connectionNameIndex = .GetOrdinal("ConnectionName")
                connectionName2Index = .GetOrdinal("ConnectionName2")
                flagsIndex = .GetOrdinal("Flags")
                If UpgradeFrom >= 50 Then
                    dateColIndex = .GetOrdinal("LastAlterDate")
                    userColIndex = .GetOrdinal("LastAlterUser")
                End If
                ' Copy_TestCancel is called once per row, as in the other copy loops.
                Do While reader.Read
                    Copy_TestCancel()
                    profileRow = cSyncDBAccess.Tables.SmtpProfiles.NewSmtpProfilesRow
                    profileRow.ProfileId = .GetString(profileIdIndex)
                    profileRow.SmtpAddress = .GetString(smtpAddressIndex)
                    ' Each register value goes through UpgradeTranslations with selector 1 or 2
                    ' before it is stored. All other columns are copied as read.
                    profileRow.SmtpRegister1 = UpgradeTranslations(.GetString(smtpRegister1Index), 1)
                    profileRow.SmtpRegister2 = UpgradeTranslations(.GetString(smtpRegister2Index), 2)
                    profileRow.SmtpPort = .GetInt32(smtpPortIndex)
                    profileRow.SenderName = .GetString(senderNameIndex)
                    profileRow.SenderAddress = .GetString(senderAddressIndex)
                    profileRow.ReplyAddress = .GetString(replyAddressIndex)
                    profileRow.ConnectionName = .GetString(connectionNameIndex)
                    profileRow.ConnectionName2 = .GetString(connectionName2Index)
                    profileRow.Flags = .GetInt32(flagsIndex)
                    If UpgradeFrom >= 50 Then
                        profileRow.LastAlterDate = .GetDateTime(dateColIndex)
                        profileRow.LastAlterUser = .GetString(userColIndex)
                    Else
                        ' Layouts before 50 get the same generated audit stamp as the alert and
                        ' FTP copies: the current UTC time and the user "Upgrade".
                        profileRow.LastAlterDate = System.DateTime.UtcNow
                        profileRow.LastAlterUser = "Upgrade"
                    End If
                    cSyncDBAccess.Tables.SmtpProfiles.AddSmtpProfilesRow(profileRow)
                Loop
            End With
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            ' The whole table goes out in one update, followed by the same free-and-clear sequence
            ' as the other copies.
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SmtpProfiles)
            cSyncDBAccess.DataAdapterFree(cSyncDBAccess.Tables.SmtpProfiles)
            cSyncDBAccess.Tables.SmtpProfiles.Clear()
        Catch ex As Exception
            Throw
        Finally

            ' If an exception occurs before the reader is closed on the normal path, the reader is
            ' closed here.
            If reader IsNot Nothing Then
                reader.Close()
                reader = Nothing
            End If
            cSPI.SPI_RoutinePop(j)
        End Try

    End Sub
End Class
