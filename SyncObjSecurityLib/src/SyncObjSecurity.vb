Imports System.IO
Imports System.Security.Principal
Imports SPICommonLib
Imports SPILicenseLib
Imports SyncDBLib

''' <summary>
''' Rights of the current user on the suite's objects (desktop folders, schedules, relations), kept in
''' the Security table: one row per group and object, its Permissions holding granted and denied
''' bits, its SID "plain SID|sealed value" where the sealed value binds SID, group and permissions.
''' </summary>
Public Class SyncObjSecurity
    ''' <summary>Values as Windows numbers these well-known SIDs.</summary>
    Public Enum WELL_KNOWN_SID_TYPE
        WinWorldSid = 1
        WinAuthenticatedUserSid = 17
        WinBuiltinAdministratorsSid = 26
        WinAccountDomainAdminsSid = 41
    End Enum

    Public Structure WellKnownSidInfo
        Public SIDString As String
        Public UserName As String
    End Structure

    ' Granted bit and the denied bit that overrides it.
    Private Shared ReadOnly RightPairs As SecurityPermissionBits(,) = {
        {SecurityPermissionBits.SecurityGranted_FullControl, SecurityPermissionBits.SecurityDenied_FullControl},
        {SecurityPermissionBits.SecurityGranted_Modify, SecurityPermissionBits.SecurityDenied_Modify},
        {SecurityPermissionBits.SecurityGranted_FileOrFolderExec, SecurityPermissionBits.SecurityDenied_FileOrFolderExec},
        {SecurityPermissionBits.SecurityGranted_ReadData, SecurityPermissionBits.SecurityDenied_ReadData},
        {SecurityPermissionBits.SecurityGranted_SAT_StopJob, SecurityPermissionBits.SecurityDenied_SAT_StopJob},
        {SecurityPermissionBits.SecurityGranted_SAT_ViewStatus, SecurityPermissionBits.SecurityDenied_SAT_ViewStatus}}
    Private Const AdministratorsSid As String = "S-1-5-32-544"
    Private Const EveryoneSid As String = "S-1-1-0"

    ' The caller's SyncCommon; its cSyncDBAccess holds the tables the default-security jobs work on.
    Private m_SyncCommon As Object

    Public Sub New(ByVal clsSPI As SPICommon, ByVal clsSyncCommon As Object)
        m_SyncCommon = clsSyncCommon
    End Sub

    ''' <summary>
    ''' The rights UserGroups (as GetUserGroups gives them) hold on a folder, or on a schedule or a
    ''' relation of it: the granted bits of every Security row of the object, and of its folder when
    ''' Inherited, whose group is one of UserGroups, less every bit such a row denies. Rows whose SID
    ''' does not seal their group and permissions count for nothing.
    ''' </summary>
    Public Function EffectiveRights(ByVal DesktopFolderId As Integer, ByVal ScheduleId As Integer, ByVal RelationId As Integer,
                                    ByVal SecurityTable As DataTable, ByVal Inherited As Boolean, ByVal UserGroups As String) As SecurityPermissionBits
        Dim Members As New HashSet(Of String)(Split(UserGroups & "", ";"), StringComparer.OrdinalIgnoreCase)
        Dim Bits As Integer
        For Each Row As DataRow In SecurityTable.Rows
            If Row.RowState = DataRowState.Deleted OrElse Row.RowState = DataRowState.Detached Then Continue For
            If Not AppliesTo(Row, DesktopFolderId, ScheduleId, RelationId, Inherited) OrElse Not RowIsSealed(Row) Then Continue For
            If Not Members.Contains(CStr(Row("GroupName"))) AndAlso Not Members.Contains(PlainSID(CStr(Row("SID")))) Then Continue For
            Bits = Bits Or CInt(Row("Permissions"))
        Next
        Dim Rights As SecurityPermissionBits = 0
        For i As Integer = 0 To RightPairs.GetUpperBound(0)
            If (Bits And RightPairs(i, 0)) <> 0 AndAlso (Bits And RightPairs(i, 1)) = 0 Then Rights = Rights Or RightPairs(i, 0)
        Next
        Return Rights
    End Function

    ''' <summary>
    ''' The current user and the groups it belongs to on this machine, as "DOMAIN/name" and, where
    ''' known, SID, separated by ";". Everyone (S-1-1-0) is always among them.
    ''' </summary>
    Public Function GetUserGroups() As String
        Dim Names As New List(Of String)
        If Path.DirectorySeparatorChar = "/"c Then
            ' Unix: the user, its primary group from /etc/passwd and the groups listing it in /etc/group.
            Dim User As String = Environment.UserName
            Names.Add(Environment.MachineName & "/" & User)
            Dim PrimaryGid As String = ""
            For Each Line As String In ReadLines("/etc/passwd")
                Dim F() As String = Line.Split(":"c)
                If F.Length > 3 AndAlso F(0) = User Then PrimaryGid = F(3)
            Next
            For Each Line As String In ReadLines("/etc/group")
                Dim F() As String = Line.Split(":"c)
                If F.Length > 3 AndAlso (F(2) = PrimaryGid OrElse F(3).Split(","c).Contains(User)) Then Names.Add(Environment.MachineName & "/" & F(0))
            Next
        Else
            Dim Identity As WindowsIdentity = WindowsIdentity.GetCurrent()
            Names.Add(Identity.Name.Replace("\", "/"))
            Names.Add(Identity.User.Value)
            For Each Group As IdentityReference In Identity.Groups
                Names.Add(Group.Value)
                Try
                    Names.Add(Group.Translate(GetType(NTAccount)).Value.Replace("\", "/"))
                Catch ex As IdentityNotMappedException
                End Try
            Next
        End If
        Names.Add("Everyone")
        Names.Add(EveryoneSid)
        Return String.Join(";", Names.Distinct(StringComparer.OrdinalIgnoreCase))
    End Function

    ''' <summary>The group as the lists show it: "DOMAIN\name".</summary>
    Public Shared Function GroupNameDisplayFromSID(ByVal GroupName As String) As String
        Return Replace(GroupName & "", "/", "\")
    End Function

    ''' <summary>
    ''' The SID column for Row: the plain SID (SID may already be a stored "plain|sealed" value) and
    ''' the sealed SID, group and permissions the row holds now.
    ''' </summary>
    Public Function EncryptSID(ByVal SID As String, ByVal Row As DataRow) As String
        Dim Plain As String = PlainSID(SID)
        Return Plain & "|" & SPICrypto.Symmetric.TranslateTo(SealText(Plain, Row), 3)
    End Function

    ''' <summary>The account of a well-known SID; the domain admins need this machine's domain.</summary>
    Public Function GetAccountBySIDType(ByVal SidType As WELL_KNOWN_SID_TYPE, ByVal ServerName As String) As WellKnownSidInfo
        Dim DomainSid As SecurityIdentifier = Nothing
        If SidType = WELL_KNOWN_SID_TYPE.WinAccountDomainAdminsSid Then
            If Path.DirectorySeparatorChar <> "/"c Then DomainSid = WindowsIdentity.GetCurrent().User.AccountDomainSid
            If DomainSid Is Nothing Then Throw New InvalidOperationException("NetGetDcName: this machine is not in a domain. ")
        End If
        Dim Sid As New SecurityIdentifier(CType(SidType, WellKnownSidType), DomainSid)
        Dim Info As New WellKnownSidInfo With {.SIDString = Sid.Value}
        Try
            Info.UserName = Sid.Translate(GetType(NTAccount)).Value
        Catch ex As Exception
            ' Without a Windows account database the standard names of these SIDs stand.
            Select Case SidType
                Case WELL_KNOWN_SID_TYPE.WinWorldSid : Info.UserName = "Everyone"
                Case WELL_KNOWN_SID_TYPE.WinAuthenticatedUserSid : Info.UserName = "NT AUTHORITY\Authenticated Users"
                Case WELL_KNOWN_SID_TYPE.WinBuiltinAdministratorsSid : Info.UserName = "BUILTIN\Administrators"
                Case Else : Throw
            End Select
        End Try
        Return Info
    End Function

    ''' <summary>
    ''' Gives each desktop folder of the loaded tables without valid folder rows the default rows:
    ''' full control for the Administrators and for the current user. The caller saves the table.
    ''' </summary>
    Public Sub BuildDefaultSecurity()
        Dim Tables As Object = m_SyncCommon.cSyncDBAccess.Tables
        Dim Folders As New List(Of Integer)
        For Each Folder As DataRow In CType(Tables.DesktopFolders, DataTable).Rows
            If Folder.RowState <> DataRowState.Deleted Then Folders.Add(CInt(Folder("DesktopFolderId")))
        Next
        If Folders.Count = 0 Then Folders.Add(0)
        Dim Security As DataTable = Tables.Security
        For Each FolderId As Integer In Folders
            If Not Security.Rows.Cast(Of DataRow).Any(Function(R) R.RowState <> DataRowState.Deleted AndAlso AppliesTo(R, FolderId, 0, 0, False) AndAlso RowIsSealed(R)) Then
                AddDefaultRows(Security, FolderId)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the default rows that are missing to the root folder and to every folder that has rows in
    ''' the loaded Security table, and saves the table.
    ''' </summary>
    Public Sub AddDefaultSecurity()
        Dim DBAccess As Object = m_SyncCommon.cSyncDBAccess
        Dim Security As DataTable = DBAccess.Tables.Security
        Dim Folders As New SortedSet(Of Integer) From {0}
        For Each Row As DataRow In Security.Rows
            If Row.RowState <> DataRowState.Deleted AndAlso CInt(Row("ScheduleId")) = 0 AndAlso CInt(Row("RelationId")) = 0 Then Folders.Add(CInt(Row("DesktopFolderId")))
        Next
        For Each FolderId As Integer In Folders
            AddDefaultRows(Security, FolderId)
        Next
        DBAccess.DataAdapterUpdate(Security)
    End Sub

    ''' <summary>
    ''' Deletes the rows that cannot count (SID not sealing group and permissions) and the repeats of
    ''' a group on the same object, then saves the table.
    ''' </summary>
    Public Sub VerifySecurityRecords()
        Dim DBAccess As Object = m_SyncCommon.cSyncDBAccess
        Dim Security As DataTable = DBAccess.Tables.Security
        Dim Seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each Row As DataRow In Security.Rows.Cast(Of DataRow).ToList
            If Row.RowState = DataRowState.Deleted Then Continue For
            If Not RowIsSealed(Row) OrElse Not Seen.Add(String.Join("|", Row("DesktopFolderId"), Row("ScheduleId"), Row("RelationId"), Row("GroupName"))) Then Row.Delete()
        Next
        DBAccess.DataAdapterUpdate(Security)
    End Sub

    ''' <summary>Adds full-control rows for the Administrators and the current user where missing.</summary>
    Private Sub AddDefaultRows(ByVal Security As DataTable, ByVal FolderId As Integer)
        Dim Defaults As New List(Of String()) From {New String() {"BUILTIN/Administrators", AdministratorsSid}}
        If Path.DirectorySeparatorChar = "/"c Then
            Defaults.Add(New String() {Environment.MachineName & "/" & Environment.UserName, ""})
        Else
            Defaults.Add(New String() {WindowsIdentity.GetCurrent().Name.Replace("\", "/"), WindowsIdentity.GetCurrent().User.Value})
        End If
        Dim FullControl As Integer = 0
        For i As Integer = 0 To RightPairs.GetUpperBound(0)
            FullControl = FullControl Or RightPairs(i, 0)
        Next
        For Each Group As String() In Defaults
            If Security.Rows.Cast(Of DataRow).Any(Function(R) R.RowState <> DataRowState.Deleted AndAlso AppliesTo(R, FolderId, 0, 0, False) AndAlso
                                                       String.Equals(CStr(R("GroupName")), Group(0), StringComparison.OrdinalIgnoreCase) AndAlso RowIsSealed(R)) Then Continue For
            Dim NextId As Integer = 1
            For Each R As DataRow In Security.Rows
                If R.RowState <> DataRowState.Deleted Then NextId = Math.Max(NextId, CInt(R("SecurityId")) + 1)
            Next
            Dim Row As DataRow = Security.NewRow
            Row("DesktopFolderId") = FolderId
            Row("ScheduleId") = 0
            Row("RelationId") = 0
            Row("SecurityId") = NextId
            Row("GroupName") = Group(0)
            Row("Permissions") = FullControl
            Row("Flags") = 0
            Row("LastAlterDate") = Date.UtcNow
            Row("LastAlterUser") = Environment.UserName
            Row("SID") = EncryptSID(Group(1), Row)
            Security.Rows.Add(Row)
        Next
    End Sub

    ''' <summary>Rows of the object: schedule before relation, folder rows for a folder or when inherited.</summary>
    Private Shared Function AppliesTo(ByVal Row As DataRow, ByVal DesktopFolderId As Integer, ByVal ScheduleId As Integer, ByVal RelationId As Integer, ByVal Inherited As Boolean) As Boolean
        Dim RowFolder As Integer = CInt(Row("DesktopFolderId"))
        Dim RowSchedule As Integer = CInt(Row("ScheduleId"))
        Dim RowRelation As Integer = CInt(Row("RelationId"))
        If (Inherited OrElse (ScheduleId = 0 AndAlso RelationId = 0)) AndAlso RowFolder = DesktopFolderId AndAlso RowSchedule = 0 AndAlso RowRelation = 0 Then Return True
        If ScheduleId <> 0 Then Return RowFolder = 0 AndAlso RowSchedule = ScheduleId AndAlso RowRelation = 0
        Return RelationId <> 0 AndAlso RowFolder = 0 AndAlso RowSchedule = 0 AndAlso RowRelation = RelationId
    End Function

    Private Shared Function RowIsSealed(ByVal Row As DataRow) As Boolean
        Dim Stored As String = If(IsDBNull(Row("SID")), "", CStr(Row("SID")))
        Dim Bar As Integer = Stored.IndexOf("|"c)
        If Bar < 0 Then Return False
        Return SPICrypto.Symmetric.TranslateFrom(Stored.Substring(Bar + 1), 3) = SealText(Stored.Substring(0, Bar), Row)
    End Function

    Private Shared Function SealText(ByVal Plain As String, ByVal Row As DataRow) As String
        Return String.Join("|", Plain, Row("GroupName"), CInt(Row("Permissions")))
    End Function

    Private Shared Function PlainSID(ByVal SID As String) As String
        Dim Bar As Integer = (SID & "").IndexOf("|"c)
        Return If(Bar < 0, SID & "", SID.Substring(0, Bar))
    End Function

    Private Shared Function ReadLines(ByVal FileName As String) As String()
        If Not File.Exists(FileName) Then Return New String() {}
        Return File.ReadAllLines(FileName)
    End Function
End Class
