' Loads a primary licence and a temporary licence, keeps both in the Licenses table and as files
' on disk, and checks every known server's licence use against the seats each product's summary
' allows. GetEvriNorLicenses opens a fresh default connection and calls GetLicenses. GetLicenses
' fills the PL and TL rows from a given string, the licence file, the trial file or the audit
' file, then loads them into SPILicense. MarkServerRecords then rescans servers, root paths,
' schedules and relations, using FixUNCServerIds and CountUsage, and SaveLicenseChanges writes the
' updated temporary licence back. The constructor must run first, because it sets the Shared
' cSyncCommon, AgentSet and cSyncDBAccess that every instance uses. cAdoNet, also Shared, exists
' only after GetLicenses or GetEvriNorLicenses has created it, and MarkServerRecords and
' SaveLicenseChanges need it.
Imports SyncCommonLib
Imports SPICommonLib
Imports SPILicenseLib
Imports SPIDBLib
Imports SyncDBLib
Imports QuaroTo
Imports SPIAgentSetLib
Imports SyncCommonLib.SyncCommon
Imports SPICommonLib.SPICommon
Imports SPILicenseLib.SPILicense
Imports SPIAgentSetLib.SPIAgentItem
Imports QuaroTo.SPIServerItem
Imports SPIDBLib.SPIAdoNet
Imports ObteLix.SPIForms
Imports SyncDBLib.DBTables
Imports SyncDBLib.SyncDBAccess
Imports System.Data
Imports System.Environment
Imports System.IO
Imports System.Windows.Forms

Public Class SyncLicense
    Implements IDisposable
#Region "Data Members"
    Private Const ModuleName As String = "SyncLicense"
    ' Server type of a device (a machine reached only by its UNC path); no agent reports it, so no server here is one.
    Private Const SVT_DEVICE As SV_Constant = CType(&H8000000, SV_Constant)
    ' Severity and category of the licence events VerifyLicense logs.
    Private Const ES_INFORMATION As EventSeverity = EventSeverity.Information
    Private Const ES_UNLICENSED As EventSeverity = EventSeverity.Error
    Private Const EC_LICENSE As EventCategory = CType(32, EventCategory)
    ''' <summary>
    ''' Backing field for cSPILicense. Dispose(Boolean) disposes it and sets it to Nothing, so the
    ''' next read of the property builds a new SPILicense that has no licence strings loaded.
    ''' </summary>
    Private m_cSPILicense As SPILicense

    ''' <summary>
    ''' Creates the SPILicense the first time it is read. Every licence load, summary lookup and
    ''' count in this class goes through this one object.
    ''' </summary>
    Public ReadOnly Property cSPILicense() As SPILicense
        Get
            If m_cSPILicense Is Nothing Then
                m_cSPILicense = New SPILicense(cSPI)
            End If

            Return m_cSPILicense

        End Get
    End Property
    ''' <summary>
    ''' These four references are Shared, so they are common to every SyncLicense instance. A second
    ''' instance's constructor replaces cSyncCommon and AgentSet and creates a new cSyncDBAccess for
    ''' all instances.
    ''' </summary>
    Friend Shared cSyncCommon As SyncCommon
    Friend Shared cSyncDBAccess As SyncDBAccess
    ''' <summary>
    ''' GetEvriNorLicenses replaces this connection on every call, and GetLicenses replaces it
    ''' whenever the licence form is not already active. Each replacement disposes the previous
    ''' object first, so a reference another caller still holds becomes a disposed connection.
    ''' </summary>
    Friend Shared cAdoNet As SPIAdoNet
    Friend Shared AgentSet As SPIAgentSetLib.SPIAgentSet

    ''' <summary>
    ''' Raised again from the SPIServerSet that MarkServerRecords builds, once for each server whose
    ''' details are being gathered during a full scan.
    ''' </summary>
    Public Event GettingServerInfo(ByVal ServerName As String)

    '''<summary>To obtain the EvriNor license</summary>
    '''<param name="DisplayLicenses">Boolean defining the mode to display/update the license form. When True, EvriNor License form is displayed.</param>
    '''<param name="LicenseString">String containing the license content to scan.</param>
    '''<param name="JetPath">String containing the path of the local EvriNor database.</param>
    '''<param name="SQLServerName">String containing the name of the SQL Server instance if applicable or an empty string.</param>
    '''<param name="SQLDBName">String containing the name of the SQL database.</param>
    '''<param name="DBToken">Returned lock token number used to lock the database.</param>
    '''<param name="ServersUpdated">When return from this routine if an updated to the database was performed, ServersUpdated is True else it remains False.</param>
    '''<param name="LicMsgs">String received by reference to retrieve messages generated during execution of this routine.</param>
    Public Sub GetLicenses(ByVal DisplayLicenses As Boolean, ByVal JetPath As String, ByVal SQLServerName As String, ByVal SQLDBName As String, ByRef DBToken As Integer, ByRef ServersUpdated As Boolean, Optional ByVal LicenseString As String = "", Optional ByRef LicMsgs As String = "")
        ' Passes Nothing as the parent form, so a licence form opened by the full overload has no
        ' owner.
        GetLicenses(Nothing, DisplayLicenses, JetPath, SQLServerName, SQLDBName, DBToken, ServersUpdated, LicenseString, LicMsgs)
    End Sub

    '''<summary>To obtain the EvriNor license</summary>
    '''<param name="ParentForm">Handle of the form launching this routine used as the parent to the display form if displayed.</param>
    '''<param name="DisplayLicenses">Boolean defining the mode to display/update the license form. When True, EvriNor License form is displayed.</param>
    '''<param name="LicenseString">String containing the license content to scan. When not specified, the license is obtained from the default location.</param>
    '''<param name="JetPath">String containing the path of the local EvriNor database.</param>
    '''<param name="SQLServerName">String containing the name of the SQL Server instance if applicable or an empty string.</param>
    '''<param name="SQLDBName">String containing the name of the SQL database.</param>
    '''<param name="DBToken">Returned lock token number used to lock the database.</param>
    '''<param name="ServersUpdated">When return from this routine if an updated to the database was performed, ServersUpdated is True else it remains False.</param>
    '''<param name="LicMsgs">String received by reference to retrieve messages generated during execution of this routine.</param>
    Public Sub GetLicenses(ByVal ParentForm As Form, ByVal DisplayLicenses As Boolean, ByVal JetPath As String, ByVal SQLServerName As String, ByVal SQLDBName As String, ByRef DBToken As Integer, ByRef ServersUpdated As Boolean, Optional ByVal LicenseString As String = "", Optional ByRef LicMsgs As String = "")
        ' Static in an instance method, so the value lasts across calls on this instance. It is
        ' True only while the licence form is open. A call made from inside that form therefore
        ' reuses the open database objects and does not open a second form.
        Static DisplayActiveMode As Boolean
        Dim cFSPILicense As FSPILicense
        Dim DBOpen, LicenseApplied As Boolean
        Dim entryLevel As Integer = 0
        Dim FilePath As String = ""
        Dim LicFileName As String = ""
        Dim TempLicense As String = ""
        Dim LicRequired As String = ""

        Try
            ' The level returned here is popped in the Finally block, so the routine stack stays
            ' balanced on every exit path, including the early Exit Sub.
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.GetLicenses", -2)

            DisplayLicenses = DisplayLicenses
            LicMsgs = ""

            ' Rebuilds the connection and the table set unless the form is already active and the
            ' tables exist. Disposing the old objects first keeps two connections from sharing the
            ' Shared fields.
            If Not DisplayActiveMode OrElse cSyncDBAccess.Tables Is Nothing Then
                ' Nothing after an earlier call failed to open its database.
                If cSyncDBAccess IsNot Nothing Then cSyncDBAccess.Dispose()
                cSyncDBAccess = Nothing
                If cAdoNet IsNot Nothing Then
                    cAdoNet.Dispose()
                    cAdoNet = Nothing
                End If
                cAdoNet = New SPIAdoNet(cSPI)
                cAdoNet.SaveConnectionInfo(JetPath, SQLServerName, SQLDBName)

                ' Open the database and check for invalid password
                If cAdoNet.OpenDatabase("", DBOpen) Then
                    Exit Sub
                End If

                ' Replaces the SyncDBAccess that the constructor made with no connection, binding
                ' the Licenses adapter to the database just opened.
                cSyncDBAccess = New SyncDBAccess(cSPI, cAdoNet)
                cSyncDBAccess.Tables = New DBTables

                ' The adapter is initialised only when the objects are rebuilt. A nested call made
                ' while the form is open reuses the adapter created by the outer call.
                cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.Licenses)
            End If
            ' Refilled on every call, so the PL and TL rows reflect what is in the database now
            ' and not what an earlier call loaded.
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Licenses)
            Dim cLicenseRow As DBTables.LicensesRow = cSyncDBAccess.Tables.Licenses.FindBySerial("PL")
            Dim cTempLicenseRow As DBTables.LicensesRow = cSyncDBAccess.Tables.Licenses.FindBySerial("TL")
            Dim LicFileTitle As String = "SPILicense.lic"
            If cSPI.SPI_ProductId = ProductIds.SPI_MigratePro Then
                LicFileTitle = "MProLicense.lic"
            End If

            ' This branch imports a licence and rewrites both rows and both files. It runs when no
            ' PL row is stored yet or when the caller passed a licence string. Otherwise the
            ' stored rows are loaded in the branch further down.
            If cLicenseRow Is Nothing OrElse Len(LicenseString) > 0 Then
                FilePath = cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName & "\"
                If Len(LicenseString) = 0 Then
                    If File.Exists(FilePath & LicFileTitle) Then
                        ' File.ReadAllText without an encoding reads UTF-8 and honours a
                        ' byte-order mark. If the text still doesn't begin with an XML declaration
                        ' "<?", the file is read again as UTF-16 little-endian. The trial file and
                        ' the audit file are read the same way.
                        LicenseString = File.ReadAllText(FilePath & LicFileTitle)
                        If Not LicenseString.StartsWith("<?") Then
                            LicenseString = File.ReadAllText(FilePath & LicFileTitle, New System.Text.UnicodeEncoding)
                        End If
                    End If
                End If

                ' Used when no string was passed and no licence file exists. If the trial file is
                ' missing from AppPath, ReadAllText throws and the outer Catch handles it.
                If Len(LicenseString) = 0 Then
                    Dim TrialLicense As String = "SPITrialLicense.lic"
                    If cSPI.SPI_ProductId = ProductIds.SPI_MigratePro Then
                        TrialLicense = "MProTrialLicense.lic"
                    End If
                    LicenseString = File.ReadAllText(AppPath & TrialLicense)
                    If Not LicenseString.StartsWith("<?") Then
                        LicenseString = File.ReadAllText(AppPath & TrialLicense, New System.Text.UnicodeEncoding)
                    End If
                End If

                If cLicenseRow Is Nothing Then
                    cLicenseRow = cSyncDBAccess.Tables.Licenses.NewLicensesRow
                    cLicenseRow.Serial = "PL"  'PL=Primary License
                End If
                ' An existing PL row is changed in place. Only a new, still detached row is added
                ' to the table, so the table never holds two rows with the same Serial.
                With cLicenseRow
                    .Flags = 0
                    .LastAlterDate = Date.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .License = LicenseString
                    If .RowState = DataRowState.Detached Then cSyncDBAccess.Tables.Licenses.AddLicensesRow(cLicenseRow)
                End With
                ' Parsing happens after the row is filled, so a licence that fails to parse throws
                ' before the database update below. In that case nothing is written to the
                ' database or to the files.
                cSPILicense.LoadLicenseString(LicenseString)

                TempLicense = ""
                ' The temporary licence comes from the stored TL row first. The hidden audit file
                ' is read only when that row is missing or its licence text is empty. An empty
                ' result is still passed on to CreateTempLicenseDB.
                If cTempLicenseRow IsNot Nothing Then
                    TempLicense = cTempLicenseRow.License
                End If
                If Len(TempLicense) = 0 AndAlso File.Exists(AuditPath & AuditFileName) Then
                    TempLicense = File.ReadAllText(AuditPath & AuditFileName)
                    If Not TempLicense.StartsWith("<?") Then
                        TempLicense = File.ReadAllText(AuditPath & AuditFileName, New System.Text.UnicodeEncoding)
                    End If
                End If
                cSPILicense.CreateTempLicenseDB(TempLicense)

                ' The XML that SPILicense produces after building the temporary data is what gets
                ' stored and mirrored. It is not the raw text read above.
                TempLicense = cSPILicense.TempLicenseXML
                If cTempLicenseRow Is Nothing Then
                    cTempLicenseRow = cSyncDBAccess.Tables.Licenses.NewLicensesRow
                    cTempLicenseRow.Serial = "TL"  'TL=TempLicense (Last available DB)
                End If
                With cTempLicenseRow
                    .Flags = 0
                    .LastAlterDate = Date.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .License = TempLicense
                    If .RowState = DataRowState.Detached Then cSyncDBAccess.Tables.Licenses.AddLicensesRow(cTempLicenseRow)
                End With

                ' One adapter update writes both the PL and the TL row.
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Licenses)

                If Not Directory.Exists(FilePath) Then Directory.CreateDirectory(FilePath)
                If File.Exists(FilePath & LicFileTitle) Then File.Delete(FilePath & LicFileTitle)
                ' The file is deleted before writing. UTF8Encoding(True, True) writes a byte-order
                ' mark and throws on characters it cannot encode, so a bad licence string fails
                ' here instead of being saved half-written.
                File.WriteAllText(FilePath & LicFileTitle, LicenseString, New System.Text.UTF8Encoding(True, True))

                ' The audit file keeps the Hidden and System attributes set below. Creating over
                ' such a file in place fails with an access error, so it is removed first.
                If File.Exists(AuditPath & AuditFileName) Then File.Delete(AuditPath & AuditFileName)
                File.WriteAllText(AuditPath & AuditFileName, TempLicense, New System.Text.UTF8Encoding(True, True))
                File.SetAttributes(AuditPath & AuditFileName, FileAttributes.Hidden Or FileAttributes.System)
                LicenseApplied = True
            End If

            ' When the stored rows are used, a missing PL or TL row throws. The outer Catch then
            ' adds the message to LicMsgs and may still open the form.
            If Not LicenseApplied Then
                If cLicenseRow Is Nothing Then
                    Throw New ApplicationException("No licensing information is present. ")
                End If
                cSPILicense.LoadLicenseString(cLicenseRow.License)
                If cTempLicenseRow Is Nothing Then
                    Throw New ApplicationException("No temporary licensing information is present. ")
                End If
                ' The True argument loads this string as the temporary licence, next to the
                ' primary licence loaded just above.
                cSPILicense.LoadLicenseString(cTempLicenseRow.License, True)
            End If

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(String.Format("--> LicensedOrgId={0}, LicensedOrgName={1}", cSPILicense.LicensedOrgId, cSPILicense.LicensedOrgName), , True)
            End If

            ' A full rescan is forced only when a user interface is present and the form is wanted
            ' or already open. For example, with DisplayLicenses and DisplayActiveMode both False
            ' the inner Or is True, so ForceScan is False. With NoUserInterface True it is always
            ' False.
            ServersUpdated = MarkServerRecords(LicMsgs, Not ((Not DisplayLicenses AndAlso Not DisplayActiveMode) OrElse cSPI.NoUserInterface))
            Dim ActivatedCount, NeedActivationCount As Integer
            ' ForceWrite True with RefreshLicenses False writes the licence files and the TL row
            ' from the rows already in memory, without reading the table again first.
            If LicenseApplied OrElse DisplayLicenses Then
                SaveLicenseChanges(ActivatedCount, NeedActivationCount, True, False)
            End If

            ' Each call takes the next "Token" control number. GetEvriNorLicenses waits on this
            ' value.
            DBToken = cAdoNet.ControlNumIncrement("Token")
            ' The token is logged so that a wait in GetEvriNorLicenses can be matched to the call
            ' that produced it.
            cSPI.cSPILog.InsertMsg("DBToken = " & CStr(DBToken), , True)

            ' No form and no message box without a user interface, or inside a nested call. In
            ' both cases the messages stay in LicMsgs for the caller.
            If cSPI.NoUserInterface OrElse DisplayActiveMode Then Exit Sub

            If DisplayLicenses Then
                cFSPILicense = New FSPILicense
                Try
                    ' Set before the modal form opens, so any GetLicenses call made from the form
                    ' takes the nested path. The Finally resets it even when the form throws.
                    DisplayActiveMode = True
                    cFSPILicense.DisplayLicenses6(Me, LicMsgs, ParentForm)
                Catch ex As Exception
                    Throw
                Finally
                    cFSPILicense.Dispose()
                    cFSPILicense = Nothing
                    DisplayActiveMode = False
                End Try
            Else
                ' Without the form, any messages from the server scan are shown in a single OK
                ' box.
                If Len(LicMsgs) > 0 Then
                    cSPI.SPIMsgBox(LicMsgs, vbOKOnly)
                End If
            End If
        Catch ex As Exception
            ' Errors do not reach the caller. The exception text is appended to LicMsgs after a
            ' line break, so callers must read LicMsgs, or check the licence summaries, to learn
            ' that the call failed.
            cSyncCommon.DebugNotify(ex, , vbCritical)
            LicMsgs &= vbCrLf & ex.Message
            ' With no licence loaded the form still opens, showing why, so that a licence file can
            ' be imported from it.
            If DisplayLicenses AndAlso Not DisplayActiveMode AndAlso Not cSPI.NoUserInterface AndAlso cSyncDBAccess IsNot Nothing AndAlso cSPILicense.LicenseSummaries.Count = 0 Then
                cFSPILicense = New FSPILicense
                Try
                    DisplayActiveMode = True
                    cFSPILicense.DisplayLicenses6(Me, LicMsgs, ParentForm)
                Finally
                    cFSPILicense.Dispose()
                    DisplayActiveMode = False
                End Try
            End If
        Finally
            ' Closes only a connection this call opened, so a nested call does not close the
            ' database that the outer call still uses.
            If DBOpen Then cAdoNet.CloseDB(False)
            cSPI.SPI_RoutinePop(entryLevel)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Shared references used by every instance. The tables and the SPILicense are created
    ''' here. The database connection is created later, by GetLicenses or GetEvriNorLicenses.
    ''' </summary>
    Public Sub New(ByVal clsSPI As SPICommon, ByVal clsSyncCommon As SyncCommon, ByVal clsAgentSet As SPIAgentSet)
        Dim entryLevel As Integer = 0

        Try

            'Set the Public reference to SPIMsgManager
            cSPI = clsSPI

            ' Push the current module name onto the error routine stack
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.New", -2)

            cSyncCommon = clsSyncCommon
            AgentSet = clsAgentSet
            ' Created with no connection. GetLicenses replaces it with a connected instance before
            ' any fill or update runs.
            cSyncDBAccess = New SyncDBAccess(clsSPI, Nothing)
            If cSyncDBAccess.Tables Is Nothing Then
                cSyncDBAccess.Tables = New DBTables
            End If
            ' Reading the property creates the SPILicense now, so a failure to construct it
            ' surfaces in the constructor and is rethrown from there.
            Dim InitLicense As SPILicense = cSPILicense
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a full scan ran and ServerSet.UpdateDatabase reported changes. It
    ''' returns False when the scan is skipped or an error is caught. ForceScan is changed locally
    ''' as the checks below decide. InvalidMsg gets the unlicensed-machine summary appended to what
    ''' it already holds.
    ''' </summary>
    Private Function MarkServerRecords(Optional ByRef InvalidMsg As String = "", Optional ByVal ForceScan As Boolean = False) As Boolean
        Dim entryLevel As Integer = 0
        Dim DBOpen, DBTablesLoaded, RefreshNeeded, ServersChanged, SpecialRule As Boolean
        Dim ServerIndex, NumActivated, NumNeedActivation As Integer
        Dim RestoreServerSet As Boolean = False
        Dim MarkTables As New DBTables
        Dim RestoreRelations() As RelationRulePathsRow
        Dim ServerSet As SPIServerSet = Nothing
        Dim ServerItem As SPIServerItem
        Dim SummaryLines As String
        Dim dLastSyncTime As Date
        Dim LastLocal As String
        Dim SvrObj As Object
        Dim RootPathRows() As RootPathsRow
        Dim RootPathRow As RootPathsRow
        Dim ServerAgent As SPIAgentItem
        Dim ServerItemNext As SPIServerItem
        Dim i As Integer
        Dim JobDefinitionsRows() As JobDefinitionsRow
        Dim JobDefinitionRow As JobDefinitionsRow
        Dim RelationRootsRow As RelationRootsRow
        Dim RelationRulesRows() As RelationRulesRow
        Dim RelationRulesRow As RelationRulesRow
        Dim SourceRootRow As RootPathsRow
        Dim RestoreRoot As RootPathsRow
        Dim RelationRulePathsRow As RelationRulePathsRow
        Dim InvalidSB As System.Text.StringBuilder
        Dim sNewId As Guid

        Try
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.MarkServerRecords", -2)

            ' The True argument is passed through to OpenDatabase. DBOpen records whether this
            ' call opened the database, and the Finally closes it only then.
            cAdoNet.OpenDatabase("", DBOpen, True)
            ' For these two agent app codes a change in computer name since the last scan forces a
            ' full scan. This holds even when every table is unchanged.
            If Not ForceScan AndAlso (cSPI.AgentAppCode = AgentPgmIDs.EvriNor OrElse cSPI.AgentAppCode = AgentPgmIDs.SureArchive) Then
                LastLocal = ""
                LastLocal = cAdoNet.ControlValueGet("LastLocal", LastLocal)

                If LastLocal.ToLower <> cSPI.SPI_GetComputerName.ToLower Then
                    'The last time the local machine executed, the computer name was different from here. Force full license scan on this machine.
                    ForceScan = True
                End If
            End If

            ' Without a forced scan, the last scan time is compared with the newest LastAlterDate
            ' in RootPaths, RelationRules and Schedules. For example, a root edited after the
            ' stored LastMSR makes Max greater, so a rescan follows. An empty table returns
            ' DBNull, which also forces a scan.
            If Not ForceScan Then
                ' The 1900-01-01 default is used when no LastMSR is stored yet, so any dated row
                ' forces the first scan.
                dLastSyncTime = New Date(1900, 1, 1)
                dLastSyncTime = cAdoNet.ControlValueGet("LastMSR", dLastSyncTime)
                SvrObj = Nothing
                cAdoNet.ExecuteCmd("Select Max(LastAlterDate) from RootPaths",,,,,SvrObj)
                If SvrObj Is Nothing OrElse IsDBNull(SvrObj) OrElse Date.Compare(CDate(SvrObj), dLastSyncTime) > 0 Then
                    ForceScan = True
                End If
                If Not ForceScan Then
                    SvrObj = Nothing
                    cAdoNet.ExecuteCmd("Select Max(LastAlterDate) from RelationRules",,,,,SvrObj)
                    If SvrObj Is Nothing OrElse IsDBNull(SvrObj) OrElse Date.Compare(CDate(SvrObj), dLastSyncTime) > 0 Then
                        ForceScan = True
                    End If
                End If
                If Not ForceScan Then
                    SvrObj = Nothing
                    cAdoNet.ExecuteCmd("Select Max(LastAlterDate) from Schedules",,,,,SvrObj)
                    If SvrObj Is Nothing OrElse IsDBNull(SvrObj) OrElse Date.Compare(CDate(SvrObj), dLastSyncTime) > 0 Then
                        ForceScan = True
                    End If
                End If
            End If

            If ForceScan Then
                ' Constraint checks are off, so the seven tables can be filled one at a time in
                ' any order. Rows whose parent is absent do not raise errors.
                MarkTables.EnforceConstraints = False

                cAdoNet.FillDataTable("Select * from DesktopFolders", , , , , , , MarkTables.DesktopFolders)
                cAdoNet.FillDataTable("Select * from Schedules", , , , , , , MarkTables.Schedules)
                cAdoNet.FillDataTable("Select * from RelationRoots", , , , , , , MarkTables.RelationRoots)
                cAdoNet.FillDataTable("Select * from JobDefinitions", , , , , , , MarkTables.JobDefinitions)
                cAdoNet.FillDataTable("Select * from RootPaths", , , , , , , MarkTables.RootPaths)
                cAdoNet.FillDataTable("Select * from RelationRules", , , , , , , MarkTables.RelationRules)
                cAdoNet.FillDataTable("Select * from RelationRulePaths", , , , , , , MarkTables.RelationRulePaths)

                ' Lends MarkTables to cSyncDBAccess only when it has no tables. The Finally puts
                ' Nothing back before MarkTables is disposed, so no caller is left holding
                ' disposed tables.
                If cSyncDBAccess.Tables Is Nothing Then
                    cSyncDBAccess.Tables = MarkTables
                    DBTablesLoaded = True
                End If

                ServerSet = New SPIServerSet(cSPI, AgentSet, cAdoNet)
                AddHandler ServerSet.ServerSet_LogEvent, AddressOf ServerSet_ServerSet_LogEvent
                AddHandler ServerSet.GettingServerInfo, AddressOf ServerSet_GettingServerInfo

                ' The server set is initialised before the root paths are fixed, because
                ' FixUNCServerIds looks up and adds servers in it. It also saves the corrected
                ' ServerIds before the counting below reads them.
                ServerSet.Initialize(Nothing)

                'This routine will take care of UNC paths that may specify a different server.
                FixUNCServerIds(MarkTables, ServerSet)

                ' Items are read with indexes from 1 to Count, and empty slots are skipped.
                For ServerIndex = 1 To ServerSet.Count
                    If ServerSet.Item(ServerIndex) Is Nothing Then Continue For
                    ServerItem = ServerSet.Item(ServerIndex)
                    ' For a device server, each root stored on it is matched to the agent that
                    ' runs it and given to the server through UseServer. AgentId 0 means the local
                    ' agent. Otherwise the agent's server is looked up by ServerId in AgentSet,
                    ' and AttachAgent is called when none is found.
                    If ServerItem.ServerType = SVT_DEVICE Then
                        If ForceScan Then
                            ' Setup secondary connection to device
                            RootPathRows = MarkTables.RootPaths.Select("ServerId=" & CStr(ServerItem.ServerId))
                            For Each RootPathRow In RootPathRows
                                ServerAgent = AgentSet.LocalAgent
                                If RootPathRow.AgentId <> 0 Then
                                    ServerItemNext = ServerSet(RootPathRow.AgentId)
                                    If ServerItemNext Is Nothing Then
                                        ServerAgent = AgentSet.LocalAgent 'This root should really be disabled or purged
                                    Else
                                        For i = 0 To AgentSet.Count - 1
                                            If AgentSet(i) Is Nothing Then Continue For
                                            If ServerItemNext.ServerId = AgentSet(i).ServerId Then
                                                ServerAgent = AgentSet(i)
                                                Exit For
                                            End If
                                        Next
                                        If ServerAgent Is Nothing Then
                                            ServerAgent = AgentSet.AttachAgent(ServerItemNext.ServerName, ServerItemNext.AgentAccessName, ServerItemNext.PortNumber, ServerItemNext.ServerId, Guid.Empty, sNewId)
                                        End If
                                    End If
                                End If
                                If ServerAgent IsNot Nothing Then
                                    ServerItem.UseServer(ServerAgent)
                                End If
                            Next
                        End If
                    End If

                    ' Reset important flags
                    ServerItem.Flags = ServerItem.Flags And Not (SvrFlg_EvriNorValid Or SvrFlg_BlkLvlSyncValid Or SvrFlg_MProLicKeyValid Or SvrFlg_SPIAgentValid Or SvrFlg_ArchiveSourceLicValid Or _
                                        SvrFlg_VSSDBsetted Or SvrFlg_UsedInScheduledJob Or SvrFlg_LockingLicValid Or SvrFlg_LockingUsed Or SvrFlg_Monitoring Or SvrFlg_ExpiredTempLic)

                    ' RootRefCount is the number of root rows for this server. Later a server is
                    ' counted against the primary product only if this is above zero, or under the
                    ' local EvriNor workstation rule.
                    RootPathRows = MarkTables.RootPaths.Select("ServerId=" & ServerIndex.ToString & " and ServerId <> 0")
                    ServerItem.RootRefCount = RootPathRows.Length
                Next

                ' First pass, over machines that exist only through the temporary licence. A
                ' machine that is no longer in the server set, or has no roots left, gets zero
                ' seats and marks its product for saving. For example, a removed file server with
                ' ServerCount 1 drops to 0, and the save below writes that change out.
                For Each Pair As KeyValuePair(Of ProductIds, SPI_LicenseSummary) In cSPILicense.LicenseSummaries
                    With Pair.Value
                        If .ActiveMachines IsNot Nothing Then
                            For Each SingleMachine As SPI_ActiveMachine In .ActiveMachines.Values
                                If Not SingleMachine.FromTempLicense Then
                                    Continue For
                                End If
                                ' Looks the machine up by computer name and SID, the same way the
                                ' second pass does.
                                ServerItem = ServerSet.FindServer(SingleMachine.ComputerName,, SingleMachine.SID)
                                If ServerItem Is Nothing Then
                                    SingleMachine.ServerCount = 0
                                    SingleMachine.WorkstationCount = 0
                                    .UpdatePending = True
                                    RefreshNeeded = True
                                Else
                                    RootPathRows = MarkTables.RootPaths.Select("ServerId=" & ServerItem.ServerId)
                                    If RootPathRows.Length = 0 Then
                                        SingleMachine.ServerCount = 0
                                        SingleMachine.WorkstationCount = 0
                                        .UpdatePending = True
                                        RefreshNeeded = True
                                    End If
                                End If
                            Next

                        End If
                    End With
                Next
                ' Saves the zeroed counts before usage is recounted, so the recount below starts
                ' from the licence as stored.
                If RefreshNeeded Then SaveLicenseChanges(NumActivated, NumNeedActivation, True, False)

                ' Second pass, which rebuilds the Used counters from activated machines only. It
                ' fills in identifiers that were missing, moves seats when a machine's real type
                ' differs from its recorded one, and sets the valid flags for primary-licence
                ' machines.
                For Each Pair As KeyValuePair(Of ProductIds, SPI_LicenseSummary) In cSPILicense.LicenseSummaries
                    With Pair.Value
                        .UsedServers = 0
                        .UsedWrksta = 0
                        .UsedUndetermined = 0

                        If .ActiveMachines IsNot Nothing Then
                            For Each SingleMachine As SPI_ActiveMachine In .ActiveMachines.Values
                                If SingleMachine.ActivationId = Guid.Empty Then Continue For 'Temp count not needed

                                ' Only machines holding at least one seat add to the totals.
                                If SingleMachine.ServerCount <> 0 OrElse SingleMachine.WorkstationCount <> 0 Then
                                    .UsedServers += SingleMachine.ServerCount

                                    'Don't add to used wrksta If EvriNor and is not running on same machine.
                                    If Not SingleMachine.FromPrimaryLicense AndAlso Pair.Key = ProductIds.EvriNor AndAlso Not SingleMachine.ComputerName.Equals(cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) Then
                                    Else
                                        ' Workstation seats are added unless the machine comes
                                        ' from the temporary licence for ProductIds.EvriNor and is
                                        ' a different computer. Such remote workstations do not
                                        ' use up the local workstation count.
                                        .UsedWrksta += SingleMachine.WorkstationCount
                                    End If

                                    ' A machine not found in the server set still counts toward
                                    ' the totals above. It gets no corrections and no flags.
                                    ServerItemNext = ServerSet.FindServer(SingleMachine.ComputerName,, SingleMachine.SID)
                                    If ServerItemNext Is Nothing Then Continue For
                                    'Ignore Temp licenses that are expired.
                                    If Date.Compare(SingleMachine.Expiration, New Date(1900, 1, 1)) > 0 AndAlso Pair.Value.TempActivationDays > 0 AndAlso Date.Compare(Date.Today, SingleMachine.Expiration) >= 0 Then
                                        Continue For
                                    End If

                                    ' Identifiers missing from the licence are copied upper-case
                                    ' from the server. Setting FromTempLicense and UpdatePending
                                    ' makes the next save store them in the temporary licence.
                                    If Len(SingleMachine.NICMAC) = 0 AndAlso Len(ServerItemNext.NICMAC) > 0 Then
                                        SingleMachine.NICMAC = ServerItemNext.NICMAC.ToUpper
                                        SingleMachine.FromTempLicense = True
                                        .UpdatePending = True
                                    End If

                                    If Len(SingleMachine.SID) = 0 AndAlso Len(ServerItemNext.SID) > 0 Then
                                        SingleMachine.SID = ServerItemNext.SID.ToUpper
                                        SingleMachine.FromTempLicense = True
                                        .UpdatePending = True
                                    End If

                                    ' Seats follow the machine's real type, and devices are left
                                    ' as they are. For example, an entry with WorkstationCount 1
                                    ' on a machine where IsServer is True ends with ServerCount 1
                                    ' and WorkstationCount 0, and is saved again.
                                    If ServerItemNext.ServerType <> SVT_DEVICE Then
                                        If ServerItemNext.IsServer Then
                                            'Workstation license found on a Server
                                            If SingleMachine.WorkstationCount > 0 Then
                                                SingleMachine.ServerCount += SingleMachine.WorkstationCount
                                                SingleMachine.WorkstationCount = 0
                                                SingleMachine.FromTempLicense = True
                                                .UpdatePending = True
                                            End If
                                        Else
                                            'Server license found on a workstation.
                                            If SingleMachine.ServerCount > 0 Then
                                                SingleMachine.WorkstationCount += SingleMachine.ServerCount
                                                SingleMachine.ServerCount = 0
                                                SingleMachine.FromTempLicense = True
                                                .UpdatePending = True
                                            End If
                                        End If
                                    End If

                                    ' Machines in the primary licence get their product's valid
                                    ' flag here, so CountUsage later treats them as licensed
                                    ' without checking seats.
                                    If SingleMachine.FromPrimaryLicense Then
                                        Select Case Pair.Key
                                            Case ProductIds.SPI_MigratePro
                                                ServerItemNext.Flags = ServerItemNext.Flags Or SvrFlg_MProLicKeyValid
                                            Case ProductIds.SPI_Archive
                                                ServerItemNext.Flags = ServerItemNext.Flags Or SvrFlg_ArchiveSourceLicValid
                                            Case ProductIds.SPI_BlockLevel
                                                ServerItemNext.Flags = ServerItemNext.Flags Or SvrFlg_BlkLvlSyncValid
                                            Case ProductIds.SureVault
                                                ServerItemNext.Flags = ServerItemNext.Flags Or SvrFlg_SPIAgentValid
                                            Case ProductIds.EvriNor
                                                ServerItemNext.Flags = ServerItemNext.Flags Or SvrFlg_EvriNorValid
                                            Case ProductIds.SureLock
                                                ServerItemNext.Flags = ServerItemNext.Flags Or SvrFlg_LockingLicValid
                                        End Select
                                    End If
                                End If
                            Next
                        End If
                    End With
                Next

                ' For each schedule of type 1, every root in the relations of its jobs marks the
                ' server that runs it. AgentId 0 means the local server. EnableMonitoring adds
                ' Monitoring. Schedule flag 4096 adds block-level use and flag 8192 adds locking
                ' use, each together with Monitoring.
                For Each SchedulesRow As SchedulesRow In MarkTables.Schedules.Rows
                    'Find all root paths used for all sources and for all devices in relation rules
                    If SchedulesRow.ScheduleType = 1 Then
                        JobDefinitionsRows = MarkTables.JobDefinitions.Select("ScheduleId=" & SchedulesRow.ScheduleId)
                        For Each JobDefinitionRow In JobDefinitionsRows
                            For Each SourceRootRow In MarkTables.RootPaths.Select("RelationId=" & JobDefinitionRow.RelationId.ToString)
                                If SourceRootRow.AgentId = 0 Then
                                    ServerItem = ServerSet.LocalServer
                                Else
                                    ServerItem = ServerSet(SourceRootRow.AgentId)
                                End If
                                If SourceRootRow.EnableMonitoring Then ServerItem.Flags = ServerItem.Flags Or SvrFlg_Monitoring
                                If SchedulesRow.Flags And 4096 Then
                                    ServerItem.Flags = ServerItem.Flags Or SvrFlg_BlkLvlSyncUsed Or SvrFlg_Monitoring
                                End If
                                If SchedulesRow.Flags And 8192 Then
                                    ServerItem.Flags = ServerItem.Flags Or SvrFlg_LockingUsed Or SvrFlg_Monitoring
                                End If
                            Next
                        Next
                    End If
                Next
                For Each RelationRootsRow In MarkTables.RelationRoots.Rows
                    'If the relation includes sure server/workstation, evrinor and devices are tied, all devices are used for tracking incremental changes. So if any device is 
                    'used in a relation, they are all used.
                    SpecialRule = False
                    RelationRulesRows = MarkTables.RelationRules.Select("RelationId=" & RelationRootsRow.RelationId.ToString)
                    For Each RelationRulesRow In RelationRulesRows
                        ' Methods 7, 8, 11 to 15 and 2, 3 leave SpecialRule False, and any other
                        ' method sets it. For example, a relation whose rules use methods 2 and 7
                        ' stays False, while one that also has a rule with method 5 becomes True.
                        Select Case RelationRulesRow.Method
                            Case 7, 8
                            Case 11, 12, 13
                            Case 2, 3
                            Case 14, 15
                            Case Else
                                SpecialRule = True
                        End Select
                    Next
                    If SpecialRule Then
                        RootPathRows = MarkTables.RootPaths.Select("RelationId=" & RelationRootsRow.RelationId.ToString)

                        RestoreServerSet = False

                        If SpecialRule Then
                            For Each RestoreRoot In RootPathRows
                                ' Any root of the relation with flag 512 set selects the servers
                                ' of all its roots for the check below.
                                If RestoreRoot.Flags And 512 Then
                                    RestoreServerSet = True
                                End If
                            Next
                        End If

                        ' A root's server is marked VSSDBsetted when at least one of its
                        ' RelationRulePaths rows has flag bit 1 clear. ServerId 0 means the local
                        ' server.
                        If RestoreServerSet Then
                            For Each SourceRootRow In RootPathRows
                                If SourceRootRow.ServerId = 0 Then
                                    ServerItem = ServerSet.LocalServer
                                Else
                                    ServerItem = ServerSet(SourceRootRow.ServerId)
                                End If
                                RestoreRelations = MarkTables.RelationRulePaths.Select("RelationId=" & RelationRootsRow.RelationId.ToString & " and RootNumber=" & SourceRootRow.RootNumber)
                                For Each RelationRulePathsRow In RestoreRelations
                                    If (RelationRulePathsRow.Flags And 1) = 0 Then
                                        If RestoreServerSet Then ServerItem.Flags = ServerItem.Flags Or SvrFlg_VSSDBsetted
                                    End If
                                Next
                            Next
                        End If
                    End If
                Next

                ' Per-server counting pass. It runs after all the Used flags are set, so each
                ' CountUsage call sees the final flags for its server.
                For ServerIndex = 1 To ServerSet.Count
                    If ServerSet.Item(ServerIndex) Is Nothing Then Continue For
                    With ServerSet.Item(ServerIndex)
                        ' A device whose index is the local server's ServerId is given the local
                        ' agent when the primary licence includes workstation seats.
                        If .SvrInfo.SV_Type = SVT_DEVICE AndAlso ServerIndex = ServerSet.LocalServer.ServerId AndAlso cSPILicense.LicenseSummary(cSPILicense.PrimaryProductId).Workstations > 0 Then
                            'If primary license includes evrinor workstation license then all devices participate in primary/secondary relations.
                            .UseServer(AgentSet.LocalAgent)
                        End If
                        ' Devices never keep the workstation-valid flag. A device with no provider
                        ' is skipped completely: it is not counted and not logged.
                        If .SvrInfo.SV_Type = SVT_DEVICE Then .Flags = .Flags And Not SvrFlg_WorkstationLicValid
                        If .SvrInfo.SV_Type = SVT_DEVICE AndAlso Len(.SvrInfo.Provider) = 0 Then Continue For
                        ' A machine counts when it has roots. For a EvriNor primary license with
                        ' workstation seats, the local workstation also counts even without roots.
                        If .RootRefCount > 0 OrElse (cSPILicense.PrimaryProductId = ProductIds.EvriNor AndAlso Not .IsServer AndAlso cSPILicense.LicenseSummary(cSPILicense.PrimaryProductId).Workstations > 0 AndAlso .ServerName.Equals(cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase)) Then
                            ' For a ProductIds.EvriNor primary licence, a server with roots is
                            ' counted against the EvriNor valid flag. A local workstation without
                            ' roots is passed a flag of 0, so CountUsage records it as licensed
                            ' without taking a seat.
                            If cSPILicense.PrimaryProductId = ProductIds.EvriNor Then
                                If .RootRefCount > 0 Then
                                    CountUsage(ServerSet(ServerIndex), cSPILicense.PrimaryProductId, SvrFlg_EvriNorValid)
                                Else
                                    CountUsage(ServerSet(ServerIndex), cSPILicense.PrimaryProductId, 0)
                                End If
                            End If
                            If cSPILicense.PrimaryProductId = ProductIds.SPI_MigratePro Then
                                CountUsage(ServerSet(ServerIndex), ProductIds.SPI_MigratePro, SvrFlg_MProLicKeyValid)
                            End If
                        End If
                        ' Each Used flag is counted against its own product and valid flag. A
                        ' server can therefore consume seats in several products.
                        If .Flags And SvrFlg_BlkLvlSyncUsed Then
                            CountUsage(ServerSet(ServerIndex), ProductIds.SPI_BlockLevel, SvrFlg_BlkLvlSyncValid)
                        End If
                        If .Flags And SvrFlg_LockingUsed Then
                            CountUsage(ServerSet(ServerIndex), ProductIds.SureLock, SvrFlg_LockingLicValid)
                        End If
                        If .Flags And (SvrFlg_Monitoring Or SvrFlg_SPIAgentUsed) Then
                            CountUsage(ServerSet(ServerIndex), ProductIds.SureVault, SvrFlg_SPIAgentValid)
                        End If
                        If .Flags And SvrFlg_VSSDBsetted Then
                            CountUsage(ServerSet(ServerIndex), ProductIds.SPI_Archive, SvrFlg_ArchiveSourceLicValid)
                        End If
                        ' When logging is on, one line per server lists which valid flags it ended
                        ' up with. The "Workstation" or "Server" wording follows
                        ' SvrFlg_WorkstationLicValid.
                        If cSPI.cSPILog.LogIsActive Then
                            InvalidSB = New System.Text.StringBuilder(1024)
                            InvalidSB.Append(.ServerName)
                            If .Flags And SvrFlg_WorkstationLicValid Then
                                InvalidSB.Append(" is licensed as a Workstation for: ")
                            Else
                                InvalidSB.Append(" is licensed as a Server for: ")
                            End If
                            If .Flags And SvrFlg_EvriNorValid Then InvalidSB.Append("EvriNor, ")
                            If .Flags And SvrFlg_SPIAgentValid Then InvalidSB.Append("SPIAgent, ")
                            If .Flags And SvrFlg_ArchiveSourceLicValid Then InvalidSB.Append("Archive Source, ")
                            If .Flags And SvrFlg_MProLicKeyValid Then InvalidSB.Append("MigratePro, ")
                            If .Flags And SvrFlg_BlkLvlSyncValid Then InvalidSB.Append("Block Level, ")
                            If .Flags And SvrFlg_LockingLicValid Then InvalidSB.Append("Locking, ")
                            cSPI.cSPILog.InsertMsg(InvalidSB.ToString)
                        End If
                    End With
                Next

                'If license is for server then the LOCAL machine is automatically licensed as workstation for EvriNor. 
                If cSPILicense.PrimaryProductId = ProductIds.EvriNor AndAlso ServerSet.LocalServer.IsServer Then
                    If cSPILicense.LicenseSummary(ProductIds.EvriNor).Servers > 0 Then
                        ' Set to zero after all the CountUsage calls, so the seat decisions
                        ' already made are kept. Only the reported workstation use changes.
                        cSPILicense.LicenseSummary(ProductIds.EvriNor).UsedWrksta = 0
                    End If
                End If

                ' ProductId 0 lists every product, and only unlicensed machines are included. The
                ' text is appended after a line break when InvalidMsg already holds text.
                SummaryLines = MachineList(0, False, True)
                If Len(SummaryLines) > 0 Then
                    If Len(InvalidMsg) > 0 Then InvalidMsg &= vbCrLf
                    InvalidMsg &= SummaryLines
                End If

                ' Writes the server flags and counts to the database. Its result becomes the
                ' return value.
                ServersChanged = ServerSet.UpdateDatabase

                ' Stamped only after a scan completes. If an exception occurs earlier, LastMSR
                ' stays old, so the next call scans again.
                cAdoNet.ControlValueSet("LastMSR", Date.UtcNow)
                If cSPI.AgentAppCode = AgentPgmIDs.EvriNor OrElse cSPI.AgentAppCode = AgentPgmIDs.SureArchive Then cAdoNet.ControlValueSet("LastLocal", cSPI.SPI_GetComputerName)
            End If
        Catch ex As Exception
            ' Scan errors are reported and not rethrown. The caller sees False unless
            ' UpdateDatabase had already returned True.
            cSyncCommon.DebugNotify(ex, , vbCritical)
        Finally
            If ServerSet IsNot Nothing Then
                ServerSet.Dispose()
                ServerSet = Nothing
            End If
            If DBOpen Then cAdoNet.CloseDB(False)
            ' Gives back the borrowed tables before MarkTables is disposed just below.
            If DBTablesLoaded Then cSyncDBAccess.Tables = Nothing
            MarkTables.Dispose()
            MarkTables = Nothing
            cSPI.SPI_RoutinePop(entryLevel)
        End Try

        Return ServersChanged
    End Function

    'This routine will take care of UNC paths that may specify a different server.
    Private Sub FixUNCServerIds(ByVal MarkTables As SyncDBLib.DBTables, ByVal ServerSet As SPIServerSet)
        Dim entryLevel As Integer = 0
        Dim SvrObj As Object
        Dim i As Integer
        Dim SourceRoots As SyncDBLib.DBTables.RootPathsRow()
        Dim SourceRoot As SyncDBLib.DBTables.RootPathsRow
        Dim ServerAgent As SPIAgentItem
        Dim AgentNext As SPIAgentItem
        Dim GetIndex As Integer
        Dim ServerItemNext As SPIServerItem
        Dim NewServerItem As SPIServerItem
        Dim SPIPath As SPICommon.SPIPathParts
        Dim sNewId As Guid

        Try
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.FixUNCServerIds", -2)

            ' Rewrites each root's ServerId to the server named in its path, for roots whose path
            ' has no drive letter and is not ftp:. Select with no filter returns all rows as an
            ' array, so rows can be changed while looping over it. Exceptions are rethrown to
            ' MarkServerRecords.
            SourceRoots = CType(MarkTables.RootPaths.Select, SyncDBLib.DBTables.RootPathsRow())
            For Each SourceRoot In SourceRoots
                With SourceRoot
                    ' For example, "C:\Data" has ":" as its second character and is skipped. A
                    ' path such as "\\host\share" goes on to be split. The check reads the second
                    ' character, so it assumes a path at least two characters long.
                    If .RootPath.Substring(1, 1) <> ":" AndAlso Not .RootPath.ToLower.StartsWith("ftp:") Then
                        ServerAgent = AgentSet.LocalAgent
                        ' The agent for the root is found the same way as for device roots in
                        ' MarkServerRecords: the local agent for AgentId 0, otherwise a lookup by
                        ' ServerId, or AttachAgent when none matches.
                        If .AgentId <> 0 Then
                            'Get SPIAgentItem for agent action is running on
                            ServerItemNext = ServerSet(.AgentId)
                            If ServerItemNext Is Nothing Then
                                ServerAgent = AgentSet.LocalAgent 'This root should really be disabled or purged
                            Else
                                For GetIndex = 0 To AgentSet.Count - 1
                                    If AgentSet(GetIndex) Is Nothing Then Continue For
                                    If ServerItemNext.ServerId = AgentSet(GetIndex).ServerId Then
                                        ServerAgent = AgentSet(GetIndex)
                                        Exit For
                                    End If
                                Next
                                If ServerAgent Is Nothing Then
                                    ServerAgent = AgentSet.AttachAgent(ServerItemNext.ServerName, ServerItemNext.AgentAccessName, ServerItemNext.PortNumber, ServerItemNext.ServerId, Guid.Empty, sNewId)
                                End If
                            End If
                        End If

                        SPIPath = Nothing
                        ' SPI_SplitPath fills SPIPath with the server name and the FTP flag that
                        ' AddServer needs.
                        cSPI.SPI_SplitPath(.RootPath, SPIPath)

                        'Identify agent to use for the server specified in the UNC path and add it if necessary
                        cSPI.cSPILog.InsertMsg(String.Format("Checking root path={0}, ServerName={1}, AgentName={2}", .RootPath, SPIPath.ServerName, ServerAgent.AgentName))
                        NewServerItem = ServerSet.AddServer(SPIPath.ServerName, "", "", Nothing, ServerAgent, SPIPath.IsFTP)

                        ' The ServerId of the item AddServer returns for the path's server
                        ' replaces a stored value that differs.
                        If NewServerItem.ServerId <> .ServerId Then
                            'Update the RootPaths table to the correct server id
                            .ServerId = NewServerItem.ServerId
                            ' Security is recalculated from the new ServerId together with the
                            ' root's other keys, so it matches the changed row.
                            .Security = cSyncCommon.RootPaths_Security_Calc(.RelationId, .RootNumber, .ServerId, .AgentId, .Flags)
                        End If

                        ' A root run by one agent whose path names a different, non-local server
                        ' cannot be monitored. For example, AgentId 3 with ServerId 5 turns
                        ' EnableMonitoring off.
                        If .ServerId <> .AgentId AndAlso .ServerId <> 0 Then .EnableMonitoring = False
                    End If
                End With
            Next

            ' Saves only when a root changed, through adapters made for RootPaths alone. Depending
            ' on the backend, one of the two adapters is created, and it is disposed right after
            ' use.
            If MarkTables.RootPaths.GetChanges IsNot Nothing Then
                Dim SqlAdapter As SqlClient.SqlDataAdapter = Nothing
                Dim OleAdapter As OleDb.OleDbDataAdapter = Nothing
                cAdoNet.DataAdapterInit(MarkTables.RootPaths, , SqlAdapter, OleAdapter)
                cAdoNet.DataAdapterUpdate(MarkTables.RootPaths, SqlAdapter, OleAdapter)
                If SqlAdapter IsNot Nothing Then
                    SqlAdapter.Dispose()
                    SqlAdapter = Nothing
                End If
                If OleAdapter IsNot Nothing Then
                    OleAdapter.Dispose()
                    OleAdapter = Nothing
                End If
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try
    End Sub

    ''' <summary>
    ''' Records one server's use of one product and decides whether it is licensed. It finds or
    ''' creates the machine entry, decides whether activation is needed, adds a seat for unactivated
    ''' machines and checks temporary expiry. It then sets or clears ValidLicFlag by comparing seats
    ''' used with seats licensed. Because the seat is added before the comparison, servers that come
    ''' later in the loop are the ones refused.
    ''' </summary>
    Private Sub CountUsage(ByVal ServerItem As SPIServerItem, ByVal ProductId As ProductIds, ByVal ValidLicFlag As SPIServerItem.ServersFlags)
        Dim SingleMachine As SPI_ActiveMachine
        Dim RequiresLicense As Boolean

        With cSPILicense.LicenseSummary(ProductId)
            If .ActiveMachines Is Nothing Then
                .ActiveMachines = New Dictionary(Of String, SPI_ActiveMachine)
            End If
            ' Looks the machine up by NIC MAC, SID and name, so a renamed machine can still match
            ' an existing entry.
            SingleMachine = .FindActiveMachine(ServerItem.NICMAC, ServerItem.SID, ServerItem.ServerName)
            If SingleMachine Is Nothing Then
                SingleMachine = New SPI_ActiveMachine
                With SingleMachine
                    .ActivationId = Guid.Empty
                    .ComputerName = ServerItem.ServerName
                    .SID = ServerItem.SID
                    .NICMAC = ServerItem.NICMAC
                    If ServerItem.IsServer Then
                        .ServerCount = 1
                    Else
                        .WorkstationCount = 1
                    End If
                End With
                ' A new entry takes one server or one workstation seat according to IsServer, and
                ' its temporary period starts today. For example, with TempActivationDays 30 it
                ' expires 30 days from today. With 0 it expires today, which counts as expired in
                ' the check below.
                .ActiveMachines.Add(SingleMachine.Key, SingleMachine)
                SingleMachine.Expiration = Today.AddDays(.TempActivationDays)
            End If

            ' Cleared first, so an early exit for an expired activation leaves the machine
            ' unlicensed.
            SingleMachine.IsLicensed = False

            ' ProductIds.EvriNor needs no activation for a server on a workstation-only licence, a
            ' remote workstation on a workstation-only licence, or a workstation on a licence with
            ' server seats. The exception is the local computer when workstation seats exist. Any
            ' other case keeps ActivationRequired as it is.
            RequiresLicense = .ActivationRequired

            ' Check to see if activation is required, because it might not be.
            If ProductId = ProductIds.EvriNor Then
                If .Servers = 0 AndAlso ServerItem.IsServer Then	'Workstation license only, no activation for servers
                    RequiresLicense = False
                ElseIf .Servers = 0 AndAlso Not ServerItem.IsServer AndAlso Not ServerItem.ServerName.Equals(cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) Then	'Workstation license only, no activation for servers
                    RequiresLicense = False
                ElseIf .Servers > 0 AndAlso Not ServerItem.IsServer Then	'Workstation or both license found
                    RequiresLicense = False
                    If .Workstations > 0 AndAlso ServerItem.ServerName.Equals(cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) Then RequiresLicense = True
                End If
            End If
            ' A machine that needs activation but is in neither licence starts a temporary
            ' activation, and its product is marked for saving. Devices never start one.
            If RequiresLicense AndAlso ServerItem.ServerType <> SVT_DEVICE AndAlso Not SingleMachine.FromPrimaryLicense AndAlso Not SingleMachine.FromTempLicense Then
                SingleMachine.Expiration = Today.AddDays(.TempActivationDays)
                SingleMachine.FromTempLicense = True
                .UpdatePending = True
            End If

            ' Only unactivated machines are counted here, because activated ones were already
            ' counted from their seats in MarkServerRecords. A flag of 0 adds nothing, and a
            ' remote workstation is not counted.
            If SingleMachine.ActivationId = Guid.Empty AndAlso ValidLicFlag Then
                If ServerItem.ServerType = SVT_DEVICE Then
                    .UsedUndetermined += 1
                ElseIf ServerItem.IsServer Then
                    .UsedServers += 1
                ElseIf ServerItem.ServerName.Equals(cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) Then
                    .UsedWrksta += 1
                End If
            End If

            ' Unless the licence ignores expiry, a machine that needs activation is refused when
            ' the product has no temporary days and it is not in the primary licence, or when its
            ' expiration is set and is not after today. It keeps IsLicensed False and its valid
            ' flag unchanged.
            If RequiresLicense AndAlso (.LicOptions And LicOption_IgnoreTempLicExpiration) = 0 Then
                If (.TempActivationDays = 0 AndAlso Not SingleMachine.FromPrimaryLicense) OrElse Not (Date.Compare(SingleMachine.Expiration, New Date(1900, 1, 1)) = 0 OrElse Date.Compare(SingleMachine.Expiration, Today) > 0) Then
                    ServerItem.Flags = ServerItem.Flags Or SvrFlg_ExpiredTempLic
                    Exit Sub
                End If
            End If

            ' A valid flag already set, for example by the primary-licence pass, means licensed
            ' without any seat check.
            If ValidLicFlag Then
                If (ServerItem.Flags And ValidLicFlag) = ValidLicFlag Then
                    SingleMachine.IsLicensed = True
                Else
                    If ProductId = ProductIds.EvriNor Then
                        If ServerItem.IsServer Then
                            ' For ProductIds.EvriNor with Servers = 0, up to two servers are
                            ' still accepted. A third makes UsedServers 3, which is over 2, so it
                            ' is unlicensed.
                            If (.UsedServers > .Servers AndAlso .Servers > 0) OrElse (.Servers = 0 AndAlso .UsedServers > 2) Then
                                SingleMachine.IsLicensed = False
                                ServerItem.Flags = ServerItem.Flags And Not ValidLicFlag
                            Else
                                SingleMachine.IsLicensed = True
                                ServerItem.Flags = ServerItem.Flags Or ValidLicFlag
                            End If
                        Else
                            ' On a licence with server seats, workstations are always accepted.
                            ' For example, Servers 0, Workstations 2 and UsedWrksta 3 refuses the
                            ' third workstation.
                            If .UsedWrksta > .Workstations AndAlso .Servers = 0 Then
                                SingleMachine.IsLicensed = False
                                ServerItem.Flags = ServerItem.Flags And Not ValidLicFlag
                            Else
                                SingleMachine.IsLicensed = True
                                ServerItem.Flags = ServerItem.Flags Or ValidLicFlag
                            End If
                        End If
                    Else
                        ' Other products compare the counter for the machine's own type. For
                        ' example, with Servers 1 the first server counted (UsedServers 1) is
                        ' licensed and the second (UsedServers 2) is not.
                        If (.UsedWrksta > .Workstations AndAlso Not ServerItem.IsServer) OrElse (.UsedServers > .Servers AndAlso ServerItem.IsServer) Then
                            SingleMachine.IsLicensed = False
                            ServerItem.Flags = ServerItem.Flags And Not ValidLicFlag
                        Else
                            SingleMachine.IsLicensed = True
                            ServerItem.Flags = ServerItem.Flags Or ValidLicFlag
                        End If
                    End If
                End If
            Else
                ' With a flag of 0 the machine is licensed without taking a seat.
                SingleMachine.IsLicensed = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the licence text for one product, or for all products when ProductId is 0. Each
    ''' product gets two passes: MixedMachines True covers machines with server seats, False covers
    ''' the rest. Licensed machines go under one heading and unlicensed under another, each block
    ''' starting with a line break and listing names separated by commas.
    ''' </summary>
    Friend Function MachineList(ByVal ProductId As ProductIds, ByVal ReturnLicensed As Boolean, ByVal ReturnUnlicensed As Boolean) As String
        Dim SummaryLines As New System.Text.StringBuilder(512)
        Dim MixedMachines As Boolean

        For Each Pair As KeyValuePair(Of ProductIds, SPI_LicenseSummary) In cSPILicense.LicenseSummaries
            If (ProductId = 0 OrElse Pair.Key = ProductId) AndAlso Pair.Value.ActiveMachines IsNot Nothing Then
                MixedMachines = True
                Do
                    Dim SLine As New System.Text.StringBuilder(256)
                    Dim UnlicenseLine As New System.Text.StringBuilder(256)
                    For Each MachinePair As KeyValuePair(Of String, SPI_ActiveMachine) In Pair.Value.ActiveMachines
                        With MachinePair.Value
                            ' Keeps a machine only in the pass that matches it. A machine with
                            ' ServerCount 1 appears in the first pass, one with 0 in the second.
                            If (.ServerCount > 0 AndAlso MixedMachines) OrElse (.ServerCount <= 0 AndAlso Not MixedMachines) Then
                            Else
                                Continue For
                            End If
                            If ReturnLicensed AndAlso .IsLicensed Then
                                If SLine.Length > 0 Then
                                    SLine.Append(", ")
                                Else
                                    SLine.Append(vbCrLf)
                                    If MixedMachines Then
                                        SLine.Append(String.Format(SPI_Msg(4151), cSPI.SPI_ProductNameAndVersionFromId(Pair.Key)))
                                    Else
                                        SLine.Append(String.Format(SPI_Msg(4152), cSPI.SPI_ProductNameAndVersionFromId(Pair.Key)))
                                    End If
                                    SLine.Append(vbCrLf)
                                End If
                                SLine.Append(.ComputerName)
                                ' A licensed machine that is not in the primary licence gets a
                                ' note when its product requires activation. The wording differs
                                ' for remote EvriNor workstations on a licence with workstation
                                ' seats.
                                If Pair.Value.ActivationRequired AndAlso Not .FromPrimaryLicense Then
                                    If Pair.Key = ProductIds.EvriNor AndAlso Pair.Value.Workstations > 0 AndAlso Not MixedMachines AndAlso Not .ComputerName.Equals(cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) Then
                                        SLine.Append("(Needs activation if launches jobs)")
                                    Else
                                        SLine.Append(SPI_Msg(4175))
                                    End If
                                End If
                            ElseIf ReturnUnlicensed AndAlso Not .IsLicensed Then
                                ' In the workstation pass for ProductIds.EvriNor, an unlicensed
                                ' entry is listed only on a workstation-only license, for the
                                ' local computer, and when UsedWrksta > 0.
                                If Not MixedMachines AndAlso Pair.Key = ProductIds.EvriNor AndAlso (Pair.Value.Servers <> 0 OrElse Not .ComputerName.Equals(cSPI.SPI_GetComputerName, StringComparison.InvariantCultureIgnoreCase) OrElse Pair.Value.UsedWrksta <= 0) Then	'Workstation license only, no activation for servers
                                    Continue For
                                End If
                                ' The first unlicensed machine of a pass writes the heading. Its
                                ' message depends on the pass and on whether the product requires
                                ' activation.
                                If UnlicenseLine.Length > 0 Then
                                    UnlicenseLine.Append(", ")
                                Else
                                    UnlicenseLine.Append(vbCrLf)
                                    If MixedMachines Then
                                        If Pair.Value.ActivationRequired Then
                                            UnlicenseLine.Append(String.Format(SPI_Msg(4176), cSPI.SPI_ProductNameAndVersionFromId(Pair.Key)))
                                        Else
                                            UnlicenseLine.Append(String.Format(SPI_Msg(4153), cSPI.SPI_ProductNameAndVersionFromId(Pair.Key)))
                                        End If
                                    Else
                                        If Pair.Value.ActivationRequired Then
                                            UnlicenseLine.Append(String.Format("Workstations NOT licensed for {0} and may require activation: ", cSPI.SPI_ProductNameAndVersionFromId(Pair.Key)))
                                        Else
                                            UnlicenseLine.Append(String.Format(SPI_Msg(4154), cSPI.SPI_ProductNameAndVersionFromId(Pair.Key)))
                                        End If
                                    End If
                                    UnlicenseLine.Append(vbCrLf)
                                End If
                                UnlicenseLine.Append(.ComputerName)
                                ' Remote or local EvriNor workstations listed as unlicensed are
                                ' noted as mattering only when they launch jobs.
                                If Pair.Key = ProductIds.EvriNor AndAlso Pair.Value.Workstations > 0 AndAlso Not MixedMachines Then UnlicenseLine.Append("(Only if launches jobs)")
                            End If
                        End With
                    Next
                    If SLine.Length > 0 Then
                        SummaryLines.Append(SLine.ToString)
                    End If
                    If UnlicenseLine.Length > 0 Then
                        SummaryLines.Append(UnlicenseLine.ToString)
                    End If
                    ' The loop runs the server pass, then the workstation pass, and ends after the
                    ' second.
                    If Not MixedMachines Then Exit Do
                    MixedMachines = False
                Loop
            End If
        Next
        Return SummaryLines.ToString
    End Function

    ''' <summary>
    ''' Returns what SPILicense.SaveLicenseChanges returns. It returns False when nothing is pending
    ''' and ForceWrite is off, and also when a PL or TL row is missing, because that exception is
    ''' caught below. The licence file is always written from the PL row's current text. The PL row
    ''' gets new XML only when ForceWrite is set.
    ''' </summary>
    Public Function SaveLicenseChanges(Optional ByRef NumActivated As Integer = 0, Optional ByRef NumNeedActivation As Integer = 0, Optional ByVal ForceWrite As Boolean = False, Optional ByVal RefreshLicenses As Boolean = True) As Boolean
        Dim entryLevel As Integer = 0
        Dim SaveChanges As Boolean
        Dim UpdatePending As Boolean

        Try
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.SaveLicenseChanges", -2)

            For Each Pair As KeyValuePair(Of ProductIds, SPI_LicenseSummary) In cSPILicense.LicenseSummaries
                With Pair.Value
                    If .UpdatePending Then
                        UpdatePending = True
                        Exit For
                    End If
                End With
            Next
            ' Exit Try skips the save but still runs the Finally, so the routine stack is popped.
            If Not UpdatePending AndAlso Not ForceWrite Then Exit Try

            ' GetLicenses and MarkServerRecords pass False, keeping the rows they have just
            ' written or filled in memory.
            If RefreshLicenses Then
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.Licenses)
            End If
            ' Both rows must exist before anything is saved. Without them the update below would
            ' have nothing to write.
            Dim Licencesrow As DBTables.LicensesRow = cSyncDBAccess.Tables.Licenses.FindBySerial("PL")
            If Licencesrow Is Nothing Then
                Throw New ApplicationException("No primary licensing information is present. ")
            End If
            Dim TempLicenserow As DBTables.LicensesRow = cSyncDBAccess.Tables.Licenses.FindBySerial("TL")
            If TempLicenserow Is Nothing Then
                Throw New ApplicationException("No temporary licensing information is present. ")
            End If
            ' The counts are passed through to SPILicense, and its result is this method's return
            ' value.
            SaveChanges = cSPILicense.SaveLicenseChanges(UpdatePending, NumActivated, NumNeedActivation)

            'We might need to write the license to disk for evrinor.exe to use.
            If UpdatePending OrElse ForceWrite Then
                Dim FilePath, LicenseString, TempLicenseString As String
                If ForceWrite Then
                    With Licencesrow
                        .Flags = 0
                        .LastAlterDate = Date.UtcNow
                        .LastAlterUser = cSPI.SPI_GetLogonId
                        .License = cSPILicense.PrimaryLicenseXML
                    End With
                End If

                FilePath = cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName & "\"
                If Not System.IO.Directory.Exists(FilePath) Then
                    System.IO.Directory.CreateDirectory(FilePath)
                End If

                ' Delay write access to the SPILicense.lic file to avoid conflict with other apps such as Discovery 
                Try
                    ' Int(2001 * Rnd()) gives a whole number from 0 to 2000, so the wait is up to
                    ' about two seconds. For example, Rnd 0.5 waits 1000 ms.
                    Randomize()
                    cSPI.SPI_Sleep(CInt(Int((2001 * Rnd()) + 0)), False)
                    Dim LicFileTitle As String = "SPILicense.lic"
                    If cSPI.SPI_ProductId = ProductIds.SPI_MigratePro Then
                        LicFileTitle = "MProLicense.lic"
                    End If
                    ' A failed file write is attached to the error state but does not stop the TL
                    ' row update and the audit file below.
                    If File.Exists(FilePath & LicFileTitle) Then File.Delete(FilePath & LicFileTitle)
                    File.WriteAllText(FilePath & LicFileTitle, Licencesrow.License, New System.Text.UTF8Encoding(True, True))
                Catch ex As Exception
                    cSPI.SPI_ErrAttach(, , , , , , , , ex)
                End Try

                ' Read after SPILicense saved its changes, so the row and the audit file get the
                ' updated temporary licence.
                TempLicenseString = cSPILicense.TempLicenseXML

                With TempLicenserow
                    .Flags = 0
                    .LastAlterDate = Date.UtcNow
                    .LastAlterUser = cSPI.SPI_GetLogonId
                    .License = TempLicenseString
                End With
                Try
                    ' Only a concurrency error is ignored here. The TL row then stays unsaved, and
                    ' any other error reaches the outer Catch.
                    cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Licenses)
                Catch ex As DBConcurrencyException
                    'In order to make sure that primary license doesn't change we have to create a transaction and call the SPILicense.LoadLicenseString
                    'method to ensure there is no changes to the primary DB since the last Refresh. If there is changes detected, an exception will be thrown
                    'and we will not want to save the temp license.
                    'Transaction is at the app level and cannot assume a simple solution here.
                End Try

                Try
                    ' The same delete-then-write as in GetLicenses, leaving the file hidden and
                    ' system again.
                    If File.Exists(AuditPath & AuditFileName) Then File.Delete(AuditPath & AuditFileName)
                    File.WriteAllText(AuditPath & AuditFileName, TempLicenseString, New System.Text.UTF8Encoding(True, True))
                    File.SetAttributes(AuditPath & AuditFileName, FileAttributes.Hidden Or FileAttributes.System)
                Catch ex As Exception
                    cSPI.SPI_ErrAttach(, , , , , , , , ex)
                End Try
            End If
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, , vbCritical)
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try

        Return SaveChanges
    End Function

    ''' <summary>
    ''' Returns a fixed folder under SharedDataFolder, with a trailing backslash. It creates the
    ''' folder on first use and marks it hidden and system. The backslash is stripped before setting
    ''' the attributes, because they apply to the folder path itself.
    ''' </summary>
    Private ReadOnly Property AuditPath() As String
        Get
            Dim strGen, C_REGHIDEKEY As String
            strGen = "{FA98661C-6BD7-443e-A77A-032E2DA14306}"
            C_REGHIDEKEY = cSPI.SharedDataFolder & "\" & strGen & "\"

            If Not Directory.Exists(C_REGHIDEKEY) Then
                Directory.CreateDirectory(C_REGHIDEKEY)
                System.IO.File.SetAttributes(C_REGHIDEKEY.Substring(0, C_REGHIDEKEY.Length - 1), FileAttributes.Hidden Or FileAttributes.System)
            End If

            Return C_REGHIDEKEY
        End Get
    End Property

    ''' <summary>
    ''' Named after the numeric primary product id. For example, an id of 5 gives "5.adt", so each
    ''' primary product has its own audit file.
    ''' </summary>
    Private ReadOnly Property AuditFileName() As String
        Get
            Return CInt(cSPILicense.PrimaryProductId).ToString & ".adt"
        End Get
    End Property

    ''' <summary>
    ''' Dispose the SPILicense Instance
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose(False) takes the full path, which also frees the adapters and the Shared
        ' connection. SuppressFinalize then stops any finalizer from running cleanup again.
        Dispose(False)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Dispose the SPILicense Instance
    ''' </summary>
    ''' <param name="FromFinalize">Boolean to decide the Instance was disposed from Finalize or Dispose method.</param>
    Protected Overridable Sub Dispose(ByVal FromFinalize As Boolean)
        Dim entryLevel As Integer = 0

        Try

            ' Push the current module name onto the error routine stack
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.Dispose FromFinalize=" & CStr(FromFinalize), -2)

            ' Check if Licenses object instance is not disposed, if not dispose it.
            If m_cSPILicense IsNot Nothing Then
                m_cSPILicense.Dispose()
                m_cSPILicense = Nothing
            End If

            ' The adapters and the connection are Shared, so this also takes them from every other
            ' instance. cSyncDBAccess itself is kept, and only its adapters are freed.
            If Not FromFinalize Then
                If cSyncDBAccess IsNot Nothing Then cSyncDBAccess.DataAdapterFreeAll()
                If cAdoNet IsNot Nothing Then
                    cAdoNet.Dispose()
                    cAdoNet = Nothing
                End If
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify(, vbCritical)
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try
    End Sub

    ''' <summary>
    ''' Counts one product's machines that hold at least one seat. Those in the primary licence are
    ''' returned as activated. Temporary ones needing activation, with expiry not ignored, go to
    ''' NumNeedActivation. For example, one primary server plus one temporary workstation needing
    ''' activation returns 1 with NumNeedActivation 1. Errors are rethrown.
    ''' </summary>
    Friend Function NumActivated(ByVal ProdId As ProductIds, ByRef NumNeedActivation As Integer) As Integer
        Dim entryLevel As Integer = 0
        Dim ActivatedCount As Integer = 0

        NumNeedActivation = 0
        Try
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.NumActivated", -2)

            With cSPILicense.LicenseSummary(ProdId)
                If .ActiveMachines IsNot Nothing Then
                    For Each SingleMachine As KeyValuePair(Of String, SPI_ActiveMachine) In .ActiveMachines
                        With SingleMachine.Value
                            If .ServerCount > 0 OrElse .WorkstationCount > 0 Then
                                If .FromPrimaryLicense Then
                                    ActivatedCount += 1
                                ElseIf .FromTempLicense AndAlso cSPILicense.LicenseSummary(ProdId).ActivationRequired AndAlso (cSPILicense.LicenseSummary(ProdId).LicOptions And LicOption_IgnoreTempLicExpiration) = 0 Then
                                    NumNeedActivation += 1
                                End If
                            End If
                        End With
                    Next
                End If
            End With
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try

        Return ActivatedCount
    End Function

    Public ReadOnly Property ArchiveLicense() As Boolean
        Get
            Dim result As Boolean = False
            Dim ArchiveSummary As New SPI_LicenseSummary
            ' TryGetValue replaces the placeholder summary. True only when an archive summary
            ' exists and grants at least one server or workstation seat.
            If cSPILicense.LicenseSummaries.TryGetValue(ProductIds.SPI_Archive, ArchiveSummary) Then
                result = (ArchiveSummary.Servers > 0 OrElse ArchiveSummary.Workstations > 0)
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property StandAloneArchiveSync() As Boolean
        Get
            Return (cSPILicense.PrimaryProductId = ProductIds.SPI_Archive)
        End Get
    End Property

    Public ReadOnly Property MigrateProLicense() As Boolean
        Get
            Return (cSPILicense.PrimaryProductId = ProductIds.SPI_MigratePro)
        End Get
    End Property

    Public ReadOnly Property EvriNorLicense() As Boolean
        Get
            Return (cSPILicense.PrimaryProductId = ProductIds.EvriNor)
        End Get
    End Property

    Public ReadOnly Property LicensedCompany() As String
        Get
            Return cSPILicense.LicensedOrgName
        End Get
    End Property

    Public ReadOnly Property LicensedOrgId() As String
        Get
            Return cSPILicense.LicensedOrgId.ToString
        End Get
    End Property

    Public ReadOnly Property LicensedWorkstationOnly() As Boolean
        Get
            ' True when the primary product's summary grants no server seats.
            Return (cSPILicense.LicenseSummary(cSPILicense.PrimaryProductId).Servers = 0)
        End Get
    End Property

    ''' <summary>
    ''' Fetches licences through GetEvriNorLicenses, then also requires server seats unless the OS
    ''' ProductType is "WINNT". Without a user interface a failure returns False. With one, the
    ''' message is shown and True is returned. For example, a service on a server OS with Servers 0
    ''' returns False and logs an error event.
    ''' </summary>
    Public Function VerifyLicense(ByRef ServersUpdated As Boolean) As Boolean
        Dim entryLevel As Integer = 0
        Dim LicValid As Boolean
        Dim ValidationMsg As String = ""

        Try
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.VerifyLicense", -2)

            Dim OSVer As String = ""

            LicValid = GetEvriNorLicenses(ServersUpdated)

            If Not LicValid Then
                ValidationMsg = String.Format(SPI_Msg(2863), cSPI.ProductName) & SPI_Msg(2864)
                ' Only a run without a user interface is actually refused when no licence is
                ' found.
                LicValid = Not cSPI.NoUserInterface
            Else
                Try
                    ' A missing key or a read error leaves OSVer empty, which is handled like any
                    ' value other than "WINNT" and so requires server seats.
                    Dim PathKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\ProductOptions", False)

                    If PathKey IsNot Nothing Then
                        OSVer = CStr(PathKey.GetValue("ProductType"))
                        PathKey.Close()
                        PathKey = Nothing
                    End If
                Catch ex As Exception
                    cSPI.SPI_ErrAttach(, , , , , , , , ex)
                End Try

                If UCase(OSVer) = "WINNT" Then
                Else
                    LicValid = Not LicensedWorkstationOnly
                    If Not LicValid Then
                        ValidationMsg = String.Format(SPI_Msg(1962), cSPI.ProductName, cSPI.ProductName) & SPI_Msg(1963)
                        LicValid = Not cSPI.NoUserInterface
                    End If
                End If
            End If

            If Len(ValidationMsg) > 0 Then
                ' The error state is cleared after the message. The event severity follows the
                ' final result, Information when still valid and Error when refused.
                If Not cSPI.NoUserInterface Then cSPI.SPIMsgBox(ValidationMsg, vbExclamation + vbOKOnly)
                cSPI.SPI_ErrClear()
                If LicValid Then
                    cSyncCommon.LogEvent(ES_INFORMATION, EC_LICENSE, ValidationMsg)
                Else
                    cSyncCommon.LogEvent(ES_UNLICENSED, EC_LICENSE, ValidationMsg)
                End If
            End If
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, , vbCritical)
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try

        Return LicValid
    End Function

    Public Function GetEvriNorLicenses(ByRef ServersUpdated As Boolean, Optional ByVal DisplayLicenses As Boolean = False) As Boolean
        Return GetEvriNorLicenses(Nothing, ServersUpdated, DisplayLicenses)
    End Function

    ''' <summary>
    ''' Always rebuilds the Shared connection from the default settings before calling GetLicenses,
    ''' which opens its own connection from the same values. It returns True when any licence
    ''' summary loaded. GetLicenses reports its own errors, so only the summary count tells whether
    ''' it worked.
    ''' </summary>
    Public Function GetEvriNorLicenses(ByVal ParentForm As Form, ByRef ServersUpdated As Boolean, Optional ByVal DisplayLicenses As Boolean = False) As Boolean
        Dim Token As Integer
        Dim ValidFound As Boolean
        Dim entryLevel As Integer = 0

        Try
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.GetEvriNorLicenses", -2)
            ServersUpdated = False

            'Establish new connection for use by this instance
            If cAdoNet IsNot Nothing Then
                ' Disposing first ensures the connection GetLicenses replaces is the one created
                ' here.
                cAdoNet.Dispose()
                cAdoNet = Nothing
            End If
            cAdoNet = New SPIAdoNet(cSPI)
            'No jet path is sent, default database will be used.
            cAdoNet.SaveConnectionInfo()

            Dim Msgs As String
            Try
                Msgs = ""
                ' An empty licence string makes GetLicenses use the stored rows, or the files when
                ' no PL row exists.
                GetLicenses(ParentForm, DisplayLicenses, cAdoNet.JetPath, cAdoNet.SQLServerName, cAdoNet.SQLDBName, Token, ServersUpdated, "", Msgs)
                ValidFound = (cSPILicense.LicenseSummaries.Count > 0)
            Catch ex As Exception
                SPI_AssertErrAttach(ex)
            End Try

            ' Token stays 0 when GetLicenses left before assigning DBToken, for example when the
            ' database failed to open.
            cSyncCommon.WaitForToken(Token)
        Catch ex As Exception
            cSyncCommon.DebugNotify(ex, , vbCritical)
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try

        Return ValidFound
    End Function

    Public Sub DisplayActive()
        Dim entryLevel As Integer = 0

        Try
            entryLevel = cSPI.SPI_RoutinePush("SyncLicense.DisplayActive", -2)

            ' Deletes only the audit file. GetLicenses reads that file only when the TL row's
            ' licence is empty, and the next save writes it again.
            If File.Exists(AuditPath & AuditFileName) Then File.Delete(AuditPath & AuditFileName)
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Throw
        Finally
            cSPI.SPI_RoutinePop(entryLevel)
        End Try
    End Sub

    ''' <summary>
    ''' Passes on the server name that ServerSet reports during a MarkServerRecords scan.
    ''' </summary>
    Private Sub ServerSet_GettingServerInfo(ByVal ServerName As String)
        RaiseEvent GettingServerInfo(ServerName)
    End Sub

    ''' <summary>
    ''' Turns a ServerSet log event into one SPIException for cSyncCommon.LogEvent. An existing
    ''' exception is raised to the larger severity value, gets the category only when it has none,
    ''' and gets the event text appended when there is any.
    ''' </summary>
    Private Sub ServerSet_ServerSet_LogEvent(ByVal EventSeverity As SPICommon.EventSeverity, ByVal EventCategory As SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException)
        If SPIException Is Nothing Then
            SPIException = New SPICommonLib.SPIException(cSPI, SPIException, , EventDesc, EventSeverity, EventCategory)
        Else
            If SPIException.EventSeverity < EventSeverity Then SPIException.EventSeverity = EventSeverity
            If SPIException.EventCategory = 0 Then SPIException.EventCategory = EventCategory
            If Len(EventDesc) > 0 Then SPIException.AddMessage(EventDesc)
        End If

        cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry)
    End Sub
#End Region
End Class
