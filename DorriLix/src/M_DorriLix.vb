' Keeps alert recipients and SMTP profiles in the sync database in step with edits made in the
' dialogs, using the tables reached through cSyncDBAccess. Two module-level cursors carry the
' current row between calls: FindAlertUser positions m_rowAlertData, and UpdateAlertRow and
' DeleteAlertRow act on whatever row it points to, so a lookup or an add must come before them.
' The add functions append a row, save the table through DataAdapterUpdate and move their cursor
' to the last row. Every function wraps its work in SPI_RoutinePush and SPI_RoutinePop on the
' shared cSPI.
Option Explicit On


Module M_DorriLix
    Private Const ModuleName As String = "M DorriLix"

    Friend cSyncCommon As SyncCommonLib.SyncCommon
    ''' <summary>
    ''' Supplies the AlertData and SmtpProfiles tables and DataAdapterUpdate for every function
    ''' below; it must be assigned before any of them runs, since none checks it for Nothing.
    ''' </summary>
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
    Friend cAdoNet As SPIDBLib.SPIAdoNet
    ''' <summary>
    ''' Index of the current AlertData row, set by FindAlertUser and AddNewAlertRow and read by
    ''' UpdateAlertRow and DeleteAlertRow; 0 is also a real row, so it cannot mean "no row".
    ''' </summary>
    Friend m_rowAlertData As Integer = 0
    ''' <summary>
    ''' Index of the current SmtpProfiles row, set to the last row by AddNewProfileRow and read only
    ''' by DeleteProfileRow.
    ''' </summary>
    Friend m_rowSMTPProfiles As Integer = 0
    Friend m_UserFunction As Integer
    ''' <summary>
    ''' The one enum of the dialog mode: FDorriLix sets it as FromFunc.frmAlert_*, F_AddUser tests
    ''' it as eFunction.* and F_AddProfile as FromFunc.frmAlert_AddProfile and _EditProfile.
    ''' FromFunc and eFunction are project imports naming this enum.
    ''' </summary>
    Public Enum UserFunctionCodes
        ''' <summary>
        ''' Numbering starts at 1, so AddUser is 2 and Alert is 10; the frmAlert_* and
        ''' Add/Edit/Delete members are aliases sharing those values, e.g. frmAlert_Edit and Edit
        ''' both equal 3.
        ''' </summary>
        NoOp = 1
        AddUser
        EditUser
        DeleteUser
        AddProfile
        EditProfile
        DeleteProfile
        Copy
        Retry
        Alert
        frmAlert_AddButton = AddUser
        frmAlert_Edit = EditUser
        frmAlert_Delete = DeleteUser
        frmAlert_AddProfile = AddProfile
        frmAlert_EditProfile = EditProfile
        frmAlert_DeleteProfile = DeleteProfile
        Add = AddUser
        Edit = EditUser
        Delete = DeleteUser
    End Enum

    ''' <summary>
    ''' Message numbers of the alert user dialog, which F_AddProfile shows too.
    ''' </summary>
    Friend Enum eSPIMsg
        ''' <summary>
        ''' These first four members take 0 to 3 by default; the rest carry explicit numbers.
        ''' </summary>
        NM_EMPTY
        EM_EMPTY
        PROFILE_ID
        EMPTY
        ALERT_UPDATE = 2556
        BAD_FUNCTION_CODE = 3248
        UPDATE_ERR = 3326
        ALERT_COPY = 3327
        ALERT_DELETE = 3328
        ALERT_USER = 3331
        ALERT_RETRY = 3777
    End Enum

#Region "Alert functions"
    Friend Function AddNewAlertRow(ByVal UserName As String, ByVal EmailAddr As String, _
                            ByVal Profile As String) As Boolean
        '---------------------------------------------------------------
        '   Function to add a New Alert row to the Database
        '---------------------------------------------------------------
        Dim iRoutineId As Integer = cSPI.SPI_RoutinePush(ModuleName & ".AddNewAlertRow", -2)
        Dim newRow As SyncDBLib.DBTables.AlertDataRow

        'Add a New Row
        newRow = cSyncDBAccess.Tables.AlertData.NewAlertDataRow
        newRow.AlertName = UserName
        newRow.AlertAddress = EmailAddr
        newRow.AlertProfile = Profile
        ' Flags are cleared on every add and update, and the audit fields record the logon id and
        ' a UTC time.
        newRow.Flags = 0
        newRow.LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
        newRow.LastAlterDate = Date.UtcNow
        cSyncDBAccess.Tables.AlertData.AddAlertDataRow(newRow)

        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AlertData)
        ' Assumes the new row lands at the end of Rows, e.g. with 4 existing rows it becomes index
        ' 4, so a following UpdateAlertRow edits it.
        m_rowAlertData = cSyncDBAccess.Tables.AlertData.Rows.Count - 1

        ' The result is always True here; a failure can only surface as an exception from the
        ' calls above.
        AddNewAlertRow = True
        cSPI.SPI_RoutinePop(iRoutineId)
    End Function

    Friend Function UpdateAlertRow(ByVal UserName As String, ByVal EmailAddr As String, _
                            ByVal Profile As String) As Boolean
        '---------------------------------------------------------------
        '   Function to Update a  Alert row to the Database
        '---------------------------------------------------------------
        Dim iRoutineId As Integer = cSPI.SPI_RoutinePush(ModuleName & ".UpdateAlertRow", -2)
        Dim newRow As SyncDBLib.DBTables.AlertDataRow

        UpdateAlertRow = False
        ' The empty branches are the failure cases: an empty table or a cursor past the end leaves
        ' the result False and changes nothing.
        If cSyncDBAccess.Tables.AlertData.Rows.Count = 0 Then
        ElseIf m_rowAlertData >= cSyncDBAccess.Tables.AlertData.Rows.Count Then
        Else
            ' Edits the row at the cursor in place, so the caller must have positioned
            ' m_rowAlertData first, normally with FindAlertUser.
            newRow = cSyncDBAccess.Tables.AlertData(m_rowAlertData)
            newRow.AlertName = UserName
            newRow.AlertAddress = EmailAddr
            newRow.AlertProfile = Profile
            newRow.Flags = 0
            newRow.LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
            newRow.LastAlterDate = Date.UtcNow
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AlertData)

            UpdateAlertRow = True
        End If
        cSPI.SPI_RoutinePop(iRoutineId)
    End Function

    Friend Function DeleteAlertRow() As Boolean
        '-------------------------------------------------------------------------------
        '   Delete the current Alert row from the Database
        '-------------------------------------------------------------------------------
        Dim iRoutineId As Integer = cSPI.SPI_RoutinePush(ModuleName & ".DeleteAlertRow", -2)

        DeleteAlertRow = False
        With cSyncDBAccess.Tables.AlertData
            If .Rows.Count = 0 Then
            ElseIf m_rowAlertData >= .Rows.Count Then
            Else
                ' Delete only marks the row as deleted; the following DataAdapterUpdate carries
                ' the removal to the database.
                .Item(m_rowAlertData).Delete()
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AlertData)
                ' The cursor returns to 0 whichever row was removed, so an update without a new
                ' lookup would act on the first row.
                m_rowAlertData = 0
                DeleteAlertRow = True
            End If
        End With

        cSPI.SPI_RoutinePop(iRoutineId)
    End Function

    Friend Function FindAlertUser(ByVal UserName As String) As Boolean
        Dim Index As String
        '---------------------------------------------------------------
        '   Fuction Checks Duplicate User by UserName
        '---------------------------------------------------------------

        ' preset return in case initialization fails
        FindAlertUser = False

        Dim iRoutineId As Integer = cSPI.SPI_RoutinePush(ModuleName & ".FindAlertUser", -2)
        '  Validate a UserName
        If UserName.Length = 0 Then
        Else
            If cSyncDBAccess.Tables.AlertData.Rows.Count = 0 Then
            Else
                ' start at the beginning of the table
                m_rowAlertData = 0
                '  Look up the UserName
                Do Until m_rowAlertData >= cSyncDBAccess.Tables.AlertData.Rows.Count
                    ' Linear scan in row order; the first match wins, so with duplicate names the
                    ' earliest row is left in m_rowAlertData.
                    Index = cSyncDBAccess.Tables.AlertData.Item(m_rowAlertData).AlertName
                    If Index = UserName Then
                        FindAlertUser = True
                        Exit Do
                    End If
                    m_rowAlertData += 1
                Loop
                ' A miss also resets the cursor to 0, which is a valid row, so callers must check
                ' the result before calling UpdateAlertRow or DeleteAlertRow.
                If Not FindAlertUser Then
                    m_rowAlertData = 0
                End If
            End If
        End If
        cSPI.SPI_RoutinePop(iRoutineId)
        Return FindAlertUser
    End Function
#End Region

#Region "SMTP Profile functions"
    Friend Function AddNewProfileRow(ByVal ProfileName As String, ByVal ReplyAddress As String, _
                                     ByVal SenderAddress As String, ByVal SenderName As String, _
                                        ByVal SMTPServer As String, ByVal SMTPPort As Integer, _
                                            ByVal Register1 As String, ByVal Register2 As String) As Boolean
        '---------------------------------------------------------------
        '   Function to add a New SMTP Profile row to the Database
        '---------------------------------------------------------------
        Dim iRoutineId As Integer = cSPI.SPI_RoutinePush(ModuleName & ".AddNewProfileRow", -2)
        Dim strRegister1 As String = ""
        Dim strRegister2 As String = ""
        ' Both register arguments pass through TranslateTo with different second arguments, 1 and
        ' 2; the stored columns hold the translated text, not the values given.
        strRegister1 = SPILicenseLib.SPICrypto.Symmetric.TranslateTo(Register1, 1)
        strRegister2 = SPILicenseLib.SPICrypto.Symmetric.TranslateTo(Register2, 2)

        Dim newRow As SyncDBLib.DBTables.SmtpProfilesRow
        newRow = cSyncDBAccess.Tables.SmtpProfiles.NewSmtpProfilesRow
        With newRow
            .Flags = 0
            .ProfileId = ProfileName
            .ReplyAddress = ReplyAddress
            .SenderAddress = SenderAddress
            .SenderName = SenderName
            .SmtpAddress = SMTPServer
            .SmtpPort = SMTPPort
            ' Both connection names are blanked on every add and update of a profile.
            .ConnectionName = ""
            .ConnectionName2 = ""
            .SmtpRegister1 = strRegister1
            .SmtpRegister2 = strRegister2
            .LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
            .LastAlterDate = Date.UtcNow
        End With
        cSyncDBAccess.Tables.SmtpProfiles.AddSmtpProfilesRow(newRow)

        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SmtpProfiles)
        ' As with alerts, the new profile is assumed to be the last row, so the cursor points at
        ' it for a later DeleteProfileRow.
        m_rowSMTPProfiles = cSyncDBAccess.Tables.SmtpProfiles.Rows.Count - 1
        AddNewProfileRow = True
        cSPI.SPI_RoutinePop(iRoutineId)
    End Function

    ''' <summary>
    ''' Unlike the alert functions, the row to change is passed in, so m_rowSMTPProfiles is neither
    ''' read nor changed here.
    ''' </summary>
    Friend Function UpdateProfileRow(ByVal ProfileRow As SyncDBLib.DBTables.SmtpProfilesRow, ByVal ProfileName As String, _
                                    ByVal ReplyAddress As String, ByVal SenderAddress As String, ByVal SenderName As String, _
                                        ByVal SMTPServer As String, ByVal SMTPPort As Integer, ByVal Register1 As String, _
                                            ByVal Register2 As String) As Boolean
        '---------------------------------------------------------------
        '   Function to update a Profile row to the SmtpProfiles Database
        '---------------------------------------------------------------
        Dim iRoutineId As Integer = cSPI.SPI_RoutinePush(ModuleName & ".UpdateProfileRow", -2)
        Dim strRegister1 As String = ""
        Dim strRegister2 As String = ""
        ' Preset to False, but the result is always True once DataAdapterUpdate returns; there is
        ' no empty or range check on ProfileRow.
        UpdateProfileRow = False
        strRegister1 = SPILicenseLib.SPICrypto.Symmetric.TranslateTo(Register1, 1)
        strRegister2 = SPILicenseLib.SPICrypto.Symmetric.TranslateTo(Register2, 2)

        'Update the Row
        With ProfileRow
            .Flags = 0
            .ProfileId = ProfileName
            .ReplyAddress = ReplyAddress
            .SenderAddress = SenderAddress
            .SenderName = SenderName
            .SmtpAddress = SMTPServer
            .SmtpPort = SMTPPort
            .ConnectionName = ""
            .ConnectionName2 = ""
            .SmtpRegister1 = strRegister1
            .SmtpRegister2 = strRegister2
            .LastAlterUser = SPIMsgManager.cSPI.SPI_GetLogonId()
            .LastAlterDate = Date.UtcNow
        End With
        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SmtpProfiles)
        UpdateProfileRow = True
        cSPI.SPI_RoutinePop(iRoutineId)
    End Function

    Friend Function DeleteProfileRow() As Boolean
        '-------------------------------------------------------------------------------
        '   Delete the current SMTP Profile row from the Database
        '-------------------------------------------------------------------------------
        Dim iRoutineId As Integer = cSPI.SPI_RoutinePush(ModuleName & ".DeleteProfileRow", -2)

        DeleteProfileRow = False
        With cSyncDBAccess.Tables.SmtpProfiles
            ' An empty table or a cursor past the end returns False without touching the database.
            If .Rows.Count = 0 Then
            ElseIf m_rowSMTPProfiles >= .Rows.Count Then
            Else
                .Item(m_rowSMTPProfiles).Delete()
                cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.SmtpProfiles)
                ' After the delete the cursor goes back to 0, the first remaining profile,
                ' whatever row was removed.
                m_rowSMTPProfiles = 0
                DeleteProfileRow = True
            End If
        End With

        cSPI.SPI_RoutinePop(iRoutineId)
    End Function

#End Region

End Module
