' Runs a modal dialog in which the user picks users and groups from the local machine or a domain,
' and returns the checked entries as DEInfo records. GetGroups binds a single placeholder location
' and shows the form. Picking that placeholder makes LocationList_SelectedIndexChanged call
' GetDomains, which fills m_DomainNames from the current forest, or from the WinNT provider if
' that fails, and then rebinds the list. Picking a real location probes LDAP and sets CanUseLDAP,
' which cmdFindNow_Click later reads to choose between an LDAP search and a WinNT enumeration,
' each followed by AddWellKnownGroups. When the dialog closes with OK, GetGroups turns each
' checked row into a "location/name" plus SID record.
Option Explicit On 
Imports SyncObjSecurityLib
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports EvriNor.MSPIDesktop

Friend Class F_SelectGroups
    ''' <summary>
    ''' Prefix for every name passed to SPI_RoutinePush in this form, so each pushed routine carries
    ''' the form's name.
    ''' </summary>
    Private ModuleName As String = "FSelectGroups"
    ''' <summary>
    ''' Set only when a real location is picked, by trying to bind it over LDAP. cmdFindNow_Click
    ''' uses it to choose an LDAP search (True) or a WinNT child enumeration (False).
    ''' </summary>
    Private CanUseLDAP As Boolean = False
    ''' <summary>
    ''' Stays True until GetGroups has bound the placeholder list, so the SelectedIndexChanged
    ''' events raised by that first binding do not start a domain load.
    ''' </summary>
    Private firstBind As Boolean = True

    ''' <summary>
    ''' One entry of the location list, or one chosen account returned by GetGroups. Name and
    ''' SchemaType are also exposed as properties so the list control can bind to them. Description
    ''' and SID are plain fields.
    ''' </summary>
    Public Structure DEInfo
        Dim Name As String
        Dim SchemaType As DeschemaType
        Dim Description As String
        Dim SID As String

        Public Property DeName() As String
            Get
                Return Name
            End Get

            Set(ByVal value As String)
                Name = value
            End Set
        End Property
        Public Property DEschema() As DeschemaType
            Get
                Return SchemaType
            End Get

            Set(ByVal value As DeschemaType)
                SchemaType = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Kind of a location entry: computer marks the local machine in slot 0, domain marks each
    ''' enumerated domain, and dummy marks the placeholder whose selection triggers GetDomains.
    ''' </summary>
    Public Enum DeschemaType
        computer = 1
        domain = 2
        other = 3
        dummy = 4
    End Enum



    ''' <summary>
    ''' Shows the dialog modally and returns one DEInfo per checked row. It returns Nothing on
    ''' Cancel, when nothing is checked, or when an exception occurs before the array is built.
    ''' </summary>
    Public Function GetGroups() As DEInfo()
        Dim MyModCntStack As Integer
        Dim MyWaitCursor As Cursor
        Dim GroupList As DEInfo()

        GroupList = Nothing
        MyWaitCursor = Cursor.Current
        Try
            ' The counter returned here goes back to SPI_RoutinePop in Finally, so the push and
            ' pop stay paired even through the early Exit Function below.
            MyModCntStack = cSPI.SPI_RoutinePush(ModuleName & ".GetGroups", -2)
            MyWaitCursor = Cursor.Current
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Lets the wait cursor paint before the list binding runs.
            System.Windows.Forms.Application.DoEvents()


            ' m_DomainNames starts with exactly one slot, so the placeholder is the only location
            ' until the user picks it and GetDomains replaces the array.
            Me.m_DomainNames(0).Name = "<Load list of Domains>"
            Me.m_DomainNames(0).SchemaType = DeschemaType.dummy

            Me.comboFilter.SelectedIndex = 2
            Me.LocationList.DisplayMember = "DEName"
            Me.LocationList.ValueMember = "SchemaType"
            ' Assigning DataSource can raise SelectedIndexChanged, but firstBind is still True
            ' here, so the handler exits. SelectedIndex -1 then leaves nothing selected, which
            ' means the user must open the list and pick the placeholder.
            Me.LocationList.DataSource = Me.m_DomainNames
            Me.LocationList.SelectedIndex = -1

            ' From here on, location changes are handled by LocationList_SelectedIndexChanged.
            firstBind = False

            Me.lblUsersAndGroups.Text = SPI_Msg(3855) & vbCrLf & vbCrLf & SPI_Msg(3856)

            Cursor.Current = MyWaitCursor
            ' Preset to Cancel so that closing the window any way other than OK makes ShowDialog
            ' report Cancel. Only cmdOK_Click sets OK.
            Me.DialogResult = DialogResult.Cancel
            ' ShowDialog blocks until the form closes. Exit Function still runs the Finally block,
            ' which restores the cursor and pops the routine.
            If Me.ShowDialog() = DialogResult.Cancel Then
                GroupList = Nothing
                Exit Function
            End If
            If SecurityList.CheckedItems.Count = 0 Then
                GroupList = Nothing
            Else
                ' Sized to the checked count, so each checked row fills exactly one slot, indexed
                ' by MyCount.
                ReDim GroupList(SecurityList.CheckedItems.Count - 1)
                Dim MyCount As Integer = 0
                For Each lvItem As ListViewItem In SecurityList.CheckedItems
                    'If the item name ("What the user types") contains a name split (\), 
                    'get the name and domain separately, otherwise, check the dropdown or the account
                    'name itself
                    If lvItem.Text.Contains("\") Then
                        ' A typed backslash form is normalised to a slash, for example "SALES\bob"
                        ' becomes "SALES/bob".
                        GroupList(MyCount).Name = lvItem.Text.Replace("\", "/")
                    ElseIf lvItem.Text.Contains("/") Then
                        GroupList(MyCount).Name = lvItem.Text
                    Else
                        ' A bare name is qualified with the selected location: with "SALES"
                        ' selected, "bob" becomes "SALES/bob". With no location selected, the name
                        ' is kept as typed.
                        If Me.LocationList.SelectedIndex <> -1 Then
                            GroupList(MyCount).Name = CType(Me.LocationList.SelectedItem, DEInfo).DeName & "/" & lvItem.Text
                        Else
                            GroupList(MyCount).Name = lvItem.Text
                        End If
                    End If
                    ' Search results and well-known groups store the SID string in Tag. Names
                    ' added through "addname" store "", and a missing Tag also gives "".
                    If lvItem.Tag Is Nothing Then
                        GroupList(MyCount).SID = ""
                    Else
                        GroupList(MyCount).SID = lvItem.Tag.ToString
                    End If
                    MyCount += 1
                Next lvItem
            End If
        Catch ex As Exception
            ' The error is reported and not rethrown, so the caller gets whatever GroupList holds
            ' at that point.
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            Cursor.Current = MyWaitCursor
            cSPI.SPI_RoutinePop(MyModCntStack)
        End Try
        Return GroupList
    End Function

    ''' <summary>
    ''' Clears the results and closes. DialogResult is still the Cancel preset by GetGroups, so
    ''' GetGroups returns Nothing.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim MyModCntStack As Integer
        Try
            MyModCntStack = cSPI.SPI_RoutinePush(ModuleName & ".cmdCancel_Click", -2)
            SecurityList.Items.Clear()
            Me.Close()
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(MyModCntStack)
        End Try
    End Sub

    ''' <summary>
    ''' Setting OK is what lets GetGroups go on to read the checked rows. Unlike the other handlers,
    ''' errors here are attached and rethrown.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim MyModCntStack As Integer
        Try
            MyModCntStack = cSPI.SPI_RoutinePush(ModuleName & ".cmdOK_Click", -2)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            SPI_AssertErrAttach(ex, , "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(MyModCntStack)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds m_DomainNames with the local machine in slot 0 and domains after it. It first asks
    ''' the current Active Directory forest; if anything in that step throws, it enumerates domains
    ''' through the WinNT provider instead.
    ''' </summary>
    Private Sub GetDomains()
        Dim Count As Integer = 0
        Dim X As Integer
        Dim MyModCntStack As Integer
        Dim use_winNT As Boolean = False
        Try
            MyModCntStack = cSPI.SPI_RoutinePush(ModuleName & ".GetDomains", -2)

            Try
                'use this to populate domain name field with current domain
                Count = Forest.GetCurrentForest.Domains.Count
                ' ReDim (Count) gives Count + 1 slots: slot 0 for the machine and 1..Count for the
                ' domains. A forest with two domains gives three entries.
                ReDim m_DomainNames(Count)
                SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("Domain list set from Forest. Count is {0}", Count), True, True)

                m_DomainNames(0).Name = Environment.MachineName
                m_DomainNames(0).SchemaType = DeschemaType.computer
                m_DomainNames(0).SID = ""
                m_DomainNames(0).Description = ""
                If Count > 0 Then
                    Dim dInfo As Domain
                    Dim dIndex As Integer = 1
                    ' The forest is fetched again for the loop, and dIndex relies on this
                    ' enumeration yielding the same number of domains that was counted above.
                    For Each dInfo In Forest.GetCurrentForest.Domains
                        ' A DNS name is cut to its first label and upper-cased, so
                        ' "sales.corp.local" becomes "SALES". A name without a dot is kept
                        ' unchanged.
                        Dim dotIndex As Integer = dInfo.Name.IndexOf(".")
                        If dotIndex > -1 Then
                            m_DomainNames(dIndex).Name = dInfo.Name.Substring(0, dotIndex).ToUpper
                        Else
                            m_DomainNames(dIndex).Name = dInfo.Name
                        End If
                        m_DomainNames(dIndex).SchemaType = DeschemaType.domain
                        m_DomainNames(dIndex).SID = ""
                        m_DomainNames(dIndex).Description = ""
                        dIndex += 1
                    Next
                End If
            Catch ex As Exception
                SPI_AssertErrAttach(ex)
                ' Any failure in the forest path switches to the WinNT path, which re-dimensions
                ' the array from scratch, so partial forest entries are discarded.
                use_winNT = True
            End Try
            If use_winNT Then
                ' Starts with 101 slots. The loop grows the array when X reaches its length, and
                ' the final ReDim trims it to X entries.
                ReDim m_DomainNames(100)
                m_DomainNames(0).Name = Environment.MachineName
                m_DomainNames(0).SchemaType = DeschemaType.computer
                m_DomainNames(0).SID = ""
                m_DomainNames(0).Description = ""
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(String.Format("build DEInfo: Name: {0}, SchemaType: {1}", m_DomainNames(0).DeName, m_DomainNames(0).DEschema), True, True)
                End If
                Dim deStr As String = "WinNT:"
                Dim entry As New DirectoryServices.DirectoryEntry(deStr)
                ' Restricts the children of the "WinNT:" root to objects of the Domain schema
                ' class.
                entry.Children.SchemaFilter.Add("Domain")
                Dim child As DirectoryServices.DirectoryEntry
                X = 1
                For Each child In entry.Children
                    If X = m_DomainNames.Length Then
                        ' ReDim Preserve to Length + 50 adds 51 slots: 101 slots become 152,
                        ' keeping the entries already written.
                        ReDim Preserve m_DomainNames(m_DomainNames.Length + 50)
                    End If
                    m_DomainNames(X).Name = child.Name
                    m_DomainNames(X).SchemaType = DeschemaType.domain
                    m_DomainNames(X).SID = ""
                    m_DomainNames(X).Description = ""
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("build DEInfo: Name: {0}, SchemaType: {1}", m_DomainNames(X).DeName, m_DomainNames(X).DEschema), True, True)
                    End If
                    X += 1
                Next
                ' X ends one past the last written slot. Three domains leave X = 4, so the log
                ' reports 3 and the trim to index 3 keeps the machine plus the three domains.
                cSPI.cSPILog.InsertMsg(String.Format("Domain list set with WinNT provider. Count is {0}", X - 1), True, True)
                ReDim Preserve m_DomainNames(X - 1)


            End If


        Catch ex As Exception
            ' Errors are reported and not rethrown, so execution continues to the pop below, which
            ' stays paired with the push above.
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(MyModCntStack)
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so CheckedItems.Count still holds the old
    ''' count and the shown number is adjusted by NewValue. With 2 checked, unchecking one shows 1.
    ''' </summary>
    Private Sub SecurityList_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles SecurityList.ItemCheck

        Dim SecListSelCount As Integer = SecurityList.CheckedItems.Count

        Try
            If e.NewValue = CheckState.Checked Then
                SecListSelCount = SecListSelCount + 1
                cmdOK.Enabled = True
                AcceptButton = Me.cmdOK
            ElseIf SecurityList.CheckedItems.Count = 1 Then 'Then I know that I only have once selected item and it is about to deselect
                SecListSelCount = 0
                cmdOK.Enabled = False
                ' With nothing checked, OK is disabled and Enter goes back to triggering Find Now.
                AcceptButton = Me.cmdFindNow
            Else
                SecListSelCount = SecListSelCount - 1
            End If
            ' The status text is the adjusted count followed by the localized suffix.
            StatusBar.Panels("ItemsSelected").Text = CStr(SecListSelCount) & SPI_Msg(3119)  '" item(s) selected."
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to a location choice. The placeholder loads the domain list and rebinds; a real
    ''' location is probed over LDAP to set CanUseLDAP. In both cases the old results are cleared.
    ''' </summary>
    Private Sub LocationList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocationList.SelectedIndexChanged
        ' Static, so it persists across calls. Rebinding DataSource inside this handler raises the
        ' event again, and this flag makes that nested call return at once.
        Static Busy As Boolean = False
        Static m_Loading As Boolean = False
        Dim MyModCntStack As Integer
        Dim MyWaitCursor As Cursor

        Dim Value As Integer

        If Busy Then Exit Sub

        'Checks for a New selection in the case of blowing the location list, 
        'when the form loads for the very 1st Time
        If firstBind Then Exit Sub

        MyWaitCursor = Cursor.Current
        Try
            MyModCntStack = cSPI.SPI_RoutinePush(ModuleName & ".LocationList_SelectedIndexChanged", -2)

            Busy = True

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Enabled = False
            ' Results belong to the previous location, so they are dropped along with the checked
            ' count and the OK button.
            SecurityList.Items.Clear()
            StatusBar.Panels("ItemsSelected").Text = SPI_Msg(3121) '"0 item(s) selected."
            cmdOK.Enabled = False
            AcceptButton = Me.cmdFindNow
            If Me.LocationList.SelectedIndex <> -1 Then
                'If this is the empty 1st selection from the blow out list perfrom:
                If CType(Me.LocationList.SelectedItem, DEInfo).DEschema = DeschemaType.dummy Then

                    'create a DEInfo object for Directory entry settings and populate with correct DSIDs and names
                    GetDomains() 'procedure that populates the names list box

                    'rebind
                    Me.LocationList.DataSource = Me.m_DomainNames
                    ' The nested SelectedIndexChanged from the rebind is ignored through Busy.
                    ' Index -1 leaves no location selected, so the user must pick a real one next.
                    Me.LocationList.SelectedIndex = -1
                    Me.comboFilter.SelectedIndex = 2

                Else
                    ' DirectoryEntry binds lazily. Reading Properties.Count forces the bind, so an
                    ' unreachable LDAP path throws there and leaves CanUseLDAP False.
                    Dim entry As New DirectoryServices.DirectoryEntry("LDAP://" & CType(Me.LocationList.SelectedItem, DEInfo).DeName)

                    Try
                        Value = entry.Properties.Count
                        CanUseLDAP = True
                    Catch ex As Exception
                        CanUseLDAP = False
                    End Try
                    SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("CanUseLDAP is {0}", CanUseLDAP), True, True)
                    ' A real location switches the filter to index 0 and enables Find Now.
                    Me.comboFilter.SelectedIndex = 0
                    Me.cmdFindNow.Enabled = True
                End If

            End If
            Me.lblUsersAndGroups.Text = SPI_Msg(3857) & vbCrLf & vbCrLf & SPI_Msg(3856)
            ' The results list stays hidden until a Find Now returns rows.
            SecurityList.Visible = False
            Me.Enabled = True
            StatusBar.Panels("Status").Text = SPI_Msg(356)  '"Done"
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            ' Runs even after a failure, so the form is never left disabled with a wait cursor and
            ' Busy is cleared for later selections.
            Me.Enabled = True
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Cursor.Current = MyWaitCursor
            Busy = False
            cSPI.SPI_RoutinePop(MyModCntStack)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a SecurityIdentifier from the objectSid bytes starting at offset 0 and returns its
    ''' string form (S-1-...). If the property is missing or not a byte array, the error is reported
    ''' and "" is returned.
    ''' </summary>
    Private Function SIDToString(ByRef ade As DirectoryEntry) As String
        Dim sid As String = ""
        Try
            Dim sidobj As New System.Security.Principal.SecurityIdentifier(CType(ade.Properties("objectSid").Value, Byte()), 0)
            sid = sidobj.Value
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
        Return sid
    End Function

    ''' <summary>
    ''' Appends a fixed set of well-known accounts, resolved against the selected location, that
    ''' match the Name text under the current filter. Names already listed are skipped.
    ''' </summary>
    Private Sub AddWellKnownGroups()
        Dim MyModCntStack As Integer
        Dim tName As String
        Dim lvItem As ListViewItem
        Dim mySO As SyncObjSecurity
        Dim WKinfo As SyncObjSecurity.WellKnownSidInfo
        Dim wktype As SyncObjSecurity.WELL_KNOWN_SID_TYPE
        Dim ThisOne As Boolean

        MyModCntStack = cSPI.SPI_RoutinePush(ModuleName & ".AddWellKnownGroups", -2)
        Try

            mySO = New SyncObjSecurity(cSPI, cSyncCommon)

            Dim de As DEInfo
            de = CType(LocationList.SelectedItem, DEInfo)
            tName = de.DeName
            ' The local machine entry, or a missing name, is passed to GetAccountBySIDType as ""
            ' instead of the machine name.
            If tName Is Nothing OrElse String.Compare(tName, Environment.MachineName, True) = 0 Then
                tName = ""
            End If
            For Each wktype In [Enum].GetValues(GetType(SyncObjSecurity.WELL_KNOWN_SID_TYPE))
                ' The empty cases act as a whitelist: only these four SID types fall through to
                ' the lookup, and every other value of the enum is skipped.
                Select Case wktype
                    Case SyncObjSecurity.WELL_KNOWN_SID_TYPE.WinBuiltinAdministratorsSid
                    Case SyncObjSecurity.WELL_KNOWN_SID_TYPE.WinAccountDomainAdminsSid
                    Case SyncObjSecurity.WELL_KNOWN_SID_TYPE.WinAuthenticatedUserSid
                    Case SyncObjSecurity.WELL_KNOWN_SID_TYPE.WinWorldSid
                    Case Else
                        Continue For
                End Select
                Try
                    WKinfo = mySO.GetAccountBySIDType(wktype, tName)
                    ' A non-zero SID string length counts as True, so only accounts that resolved
                    ' to a SID are considered.
                    If WKinfo.SIDString.Length Then
                        ThisOne = False
                        ' With empty text every account matches. Otherwise "startswith" is a
                        ' case-insensitive prefix test and any other filter is a case-insensitive
                        ' full-name match.
                        If txtName.Text.Length > 0 Then
                            If comboFilter.SelectedItem.DataValue.ToString = "startswith" Then
                                If WKinfo.UserName.StartsWith(txtName.Text, StringComparison.OrdinalIgnoreCase) Then
                                    ThisOne = True
                                End If
                            Else
                                If String.Compare(WKinfo.UserName, txtName.Text, True) = 0 Then
                                    ThisOne = True
                                End If
                            End If
                        Else
                            ThisOne = True
                        End If

                        If ThisOne Then
                            ' Item keys are the account names, so an account already returned by
                            ' the directory search is not added twice.
                            If Not SecurityList.Items.ContainsKey(WKinfo.UserName) Then

                                lvItem = New ListViewItem
                                lvItem.Text = WKinfo.UserName
                                lvItem.Name = lvItem.Text
                                lvItem.Tag = WKinfo.SIDString
                                lvItem.SubItems.Add("")
                                lvItem.SubItems(1).Text = ""

                                SecurityList.Items.Add(lvItem)
                            End If
                        End If
                    End If
                Catch ex As Exception

                    SPI_AssertErrAttach(ex, "Error from GetAccountBySIDType. ")

                    ' A failure whose message starts with "NetGetDcName" ends the whole method;
                    ' Finally still pops the routine. Other failures move on to the next SID type.
                    If ex.Message.StartsWith("NetGetDcName") Then
                        Exit Sub
                    End If
                End Try
            Next
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
        Finally
            cSPI.SPI_RoutinePop(MyModCntStack)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the desktop form's icon and tooltip on/off state so the dialog looks and behaves like
    ''' its owner.
    ''' </summary>
    Private Sub F_SelectGroups_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = fDesktop.Icon
            Me.ToolTip.Active = fDesktop.ToolTip.Active
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub F_SelectGroups_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            'Show Help
            System.Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "78") 'The Add User Name To List

            'Set the Handled property to Tue to the HelpRequest Event will 
            '  not fire another Help event to the calling control
            hlpevent.Handled = True
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Declared with one slot so GetGroups can write the placeholder at index 0. GetDomains
    ''' replaces it, and it serves as the location list's DataSource.
    ''' </summary>
    Private m_DomainNames(0) As DEInfo

    ''' <summary>
    ''' Escapes characters that are special in LDAP filters as backslash hex codes. The backslash is
    ''' replaced first so the backslashes added by later replacements are not escaped again. For
    ''' example, "a*b" becomes "a\2ab".
    ''' </summary>
    Private Function EscapeLdapValue(ByVal value As String) As String
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    ''' <summary>
    ''' Works in one of two modes chosen by the filter's DataValue: "addname" checks the typed name
    ''' and adds it as a checked row, and any other value searches the selected location.
    ''' </summary>
    Private Sub cmdFindNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFindNow.Click
        Dim MyModCntStack As Integer
        Dim Value As Integer
        Dim lvItem As ListViewItem
        Dim ent1 As DirectoryServices.DirectorySearcher = Nothing
        Dim secname As String = ""

        Dim MyWaitCursor As Cursor = Cursor.Current
        Try
            MyModCntStack = cSPI.SPI_RoutinePush(ModuleName & ".cmdFindNow_Click", -2)
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.Enabled = False

            ' Suspends list redraw while rows are added. EndUpdate follows once the filter
            ' branches finish.
            SecurityList.BeginUpdate()
            cSPI.cSPILog.InsertMsg(String.Format("Processing button text is {0}.  Selected filter index is {1}.Location list selected index is {2}.", cmdFindNow.Text, comboFilter.SelectedIndex, LocationList.SelectedIndex), True, True)

            If Me.comboFilter.SelectedItem IsNot Nothing Then
                If Me.comboFilter.SelectedItem.DataValue.ToString = "addname" Then
                    If txtName.Text.Length > 0 Then
                        secname = txtName.Text
                        Dim domainName As String
                        Dim accountName As String
                        domainName = ""
                        accountName = ""
                        ' A backslash is looked for first and a slash second. "SALES\bob" splits
                        ' into domain "SALES" and account "bob". A name with neither uses the
                        ' selected location as its domain, or "" if no location is selected.
                        Dim IntValue As Integer = txtName.Text.IndexOf("\")
                        If IntValue = -1 Then
                            IntValue = txtName.Text.IndexOf("/")
                        End If
                        If IntValue <> -1 Then
                            domainName = txtName.Text.Substring(0, IntValue)
                            accountName = txtName.Text.Substring(IntValue + 1)
                        Else
                            accountName = txtName.Text
                            If Me.LocationList.SelectedItem IsNot Nothing Then

                                domainName = CType(Me.LocationList.SelectedItem, DEInfo).DeName
                            End If
                        End If
                        Dim t As New System.Security.Principal.NTAccount(domainName, accountName)
                        Dim name_is_valid As Boolean = False
                        Try


                            ' Translating to a SecurityIdentifier is the validity check: an
                            ' unresolvable name throws and falls into the Catch.
                            Dim sid As System.Security.Principal.SecurityIdentifier = CType(t.Translate(GetType(System.Security.Principal.SecurityIdentifier)), System.Security.Principal.SecurityIdentifier)
                            name_is_valid = True

                            'if the user did not specify a domain (but a UPN for a domain user),
                            'then substitute the returned NTAccount to avoid security error
                            If domainName.Length = 0 Then
                                ' With no domain given, the typed form (such as a UPN) is replaced
                                ' by the DOMAIN\name form from the reverse lookup.
                                secname = sid.Translate(GetType(System.Security.Principal.NTAccount)).Value
                            End If
                        Catch ex As Exception
                            Dim answer As MsgBoxResult
                            ' An unresolved name can still be added if the user answers OK. Cancel
                            ' drops it.
                            answer = cSPI.SPIMsgBox(SPI_Msg(3858) & vbCrLf & _
                                       SPI_Msg(3859) & vbCrLf & _
                                       SPI_Msg(3860), _
                                       MsgBoxStyle.OkCancel, "", MsgBoxResult.Cancel)
                            If answer = MsgBoxResult.Ok Then
                                name_is_valid = True
                            Else
                                name_is_valid = False
                            End If
                        End Try

                        If name_is_valid Then
                            ' Rows are keyed by name, so a repeated name re-checks the existing
                            ' row instead of adding a duplicate. New rows get an empty Tag, so
                            ' GetGroups returns an empty SID for them.
                            If SecurityList.Items.ContainsKey(secname) = False Then
                                lvItem = New ListViewItem
                                lvItem.Text = secname
                                lvItem.Name = secname
                                lvItem.Tag = ""
                                lvItem.SubItems.Add("")
                                lvItem.SubItems(1).Text = ""
                                lvItem.Checked = True
                                SecurityList.Items.Add(lvItem)
                            Else
                                SecurityList.Items(secname).Checked = True
                            End If
                        End If

                        ' The name box is cleared whether or not the name was added.
                        txtName.Text = ""
                    Else
                        cSPI.SPIMsgBox(SPI_Msg(3919), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                    End If
                Else
                    cSPI.cSPILog.InsertMsg(String.Format("Search text is {0}", txtName.Text), True, True)

                    If Me.LocationList.SelectedItem IsNot Nothing Then

                        StatusBar.Panels("Status").Text = String.Format(SPI_Msg(3120), CType(Me.LocationList.SelectedItem, DEInfo).DeName)
                        StatusBar.Panels("ItemsSelected").Text = SPI_Msg(3121) '"0 item(s) selected."
                        ' Lets the status text paint before a possibly long directory query.
                        System.Windows.Forms.Application.DoEvents()
                        SecurityList.Items.Clear()
                        cmdOK.Enabled = False
                        AcceptButton = Me.cmdFindNow
                        lblUsersAndGroups.Text = SPI_Msg(3861)  '"Users and groups found matching your criteria."

                        If CanUseLDAP Then
                            Dim entry As New DirectoryServices.DirectoryEntry("LDAP://" & CType(Me.LocationList.SelectedItem, DEInfo).DeName)
                            ent1 = New DirectorySearcher(entry)


                            ' Example: text "ad" with "startswith" yields
                            ' (&(|(objectCategory=group)(objectCategory=person))(|(cn=ad*)(samAccountName=ad*))).
                            ' Empty text leaves only the category clause. The closing parenthesis
                            ' below ends the outer "&".
                            Dim ldapFilter As String = "(&(|(objectCategory=group)(objectCategory=person))"


                            If txtName.Text.Length > 0 Then
                                ldapFilter &= "(|(cn=" & EscapeLdapValue(txtName.Text)
                                If comboFilter.SelectedItem.DataValue.ToString = "startswith" Then
                                    ldapFilter &= "*)(samAccountName=" & EscapeLdapValue(txtName.Text) & "*))"
                                Else
                                    ldapFilter &= ")(samAccountName=" & EscapeLdapValue(txtName.Text) & "))"
                                End If

                            End If
                            ldapFilter &= ")"
                            ent1.Filter = ldapFilter

                            Dim sr As SearchResult
                            Dim de As DirectoryEntry
                            ' The result collection is disposed by Using, and each entry is
                            ' disposed once its row is built.
                            Using srCol As SearchResultCollection = ent1.FindAll()

                            For Each sr In srCol
                                de = sr.GetDirectoryEntry
                                lvItem = New ListViewItem
                                lvItem.Text = de.Properties("samAccountName").Value.ToString
                                lvItem.Name = lvItem.Text
                                lvItem.Tag = SIDToString(de)

                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                                lvItem.SubItems(1).Text = de.Properties("Name").Value.ToString
                                If de.Properties.Contains("Description") Then
                                    'might be a computer with no descriptors, take em out
                                    lvItem.SubItems(2).Text = de.Properties("Description").Value.ToString
                                Else
                                    lvItem.SubItems(2).Text = ""
                                End If

                                SecurityList.Items.Add(lvItem)
                                de.Dispose()
                                If Value Mod 10 = 0 Then
                                    System.Windows.Forms.Application.DoEvents()
                                End If
                            Next
                            End Using

                            ' Well-known accounts are appended after the directory rows, and any
                            ' name already present is skipped.
                            AddWellKnownGroups()
                        Else
                            ' Enumerates every user and group of the location through WinNT and
                            ' filters by name on the client, using the same matching rules as
                            ' AddWellKnownGroups.
                            Dim entry As New DirectoryServices.DirectoryEntry("WinNT://" & CType(Me.LocationList.SelectedItem, DEInfo).DeName)

                            entry.Children.SchemaFilter.Add("User")
                            entry.Children.SchemaFilter.Add("Group")
                            Dim child As DirectoryServices.DirectoryEntry
                            Dim AddThis As Boolean
                            For Each child In entry.Children
                                AddThis = False
                                If txtName.Text.Length > 0 Then
                                    If comboFilter.SelectedItem.DataValue.ToString = "startswith" Then
                                        If child.Name.StartsWith(txtName.Text, StringComparison.OrdinalIgnoreCase) Then
                                            AddThis = True
                                        End If
                                    Else
                                        If String.Compare(child.Name, txtName.Text, True) = 0 Then
                                            AddThis = True
                                        End If
                                    End If
                                Else
                                    AddThis = True
                                End If

                                If AddThis Then
                                    lvItem = New ListViewItem
                                    lvItem.Text = child.Name
                                    lvItem.Name = lvItem.Text
                                    lvItem.Tag = SIDToString(child)
                                    lvItem.SubItems.Add("")
                                    lvItem.SubItems.Add("")
                                    ' Only users get a full-name column; groups leave it blank.
                                    If child.SchemaClassName = "User" Then
                                        lvItem.SubItems(1).Text = child.Properties("FullName").Value.ToString
                                    End If
                                    lvItem.SubItems(2).Text = child.Properties("Description").Value.ToString

                                    SecurityList.Items.Add(lvItem)
                                    If Value Mod 10 = 0 Then
                                        System.Windows.Forms.Application.DoEvents()
                                    End If
                                End If
                            Next
                            AddWellKnownGroups()
                        End If


                        txtName.Text = ""
                    Else
                        cSPI.SPIMsgBox(SPI_Msg(3920), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                    End If
                End If
            Else
                cSPI.cSPILog.InsertMsg(String.Format("The combo filter does not have a selected item. Selected index is {0}", comboFilter.SelectedIndex), True, True)
            End If
            SecurityList.EndUpdate()
            ' A non-zero item count counts as True: the list is shown only when rows exist,
            ' otherwise the empty-state text returns.
            If SecurityList.Items.Count Then
                Me.lblUsersAndGroups.Text = SPI_Msg(3861)  '"Users and groups found matching your criteria."
                SecurityList.Visible = True
                SecurityList.BringToFront()
            Else
                Me.lblUsersAndGroups.Text = SPI_Msg(3857) & vbCrLf & vbCrLf & SPI_Msg(3856)
                SecurityList.Visible = False
            End If

            Me.Enabled = True
            ' Columns are sized after all rows are in place.
            cForms.lvwAutoSizeColumns(SecurityList, True, True, Nothing)
            StatusBar.Panels("Status").Text = SPI_Msg(356)  '"Done"
        Catch ex As Exception
            AssertDebugNotify(ex, , MsgBoxStyle.Critical)
        Finally
            ' The searcher exists only on the LDAP path. It is disposed here so it is released on
            ' both success and failure.
            If ent1 IsNot Nothing Then
                ent1.Dispose()
            End If
            Me.Enabled = True
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Cursor.Current = MyWaitCursor
            cSPI.SPI_RoutinePop(MyModCntStack)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the Find Now button's text and tooltip between add mode and search mode. In add mode
    ''' the button is always enabled, because the domain can be typed. In search mode it needs a
    ''' selected location.
    ''' </summary>
    Private Sub comboFilter_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboFilter.SelectionChanged

        If Me.comboFilter.SelectedItem.DataValue.ToString = "addname" Then
            Me.cmdFindNow.Text = SPI_Msg(3862)  '"Add Name(s) To List"
            Me.ToolTip.SetToolTip(Me.cmdFindNow, SPI_Msg(3863))  '"Click the Add Name(s) To The List button to add the name in the Name Edit field below it to the bottom of the list above it."
            Me.cmdFindNow.Enabled = True
        Else
            Me.cmdFindNow.Text = SPI_Msg(3864)  ' "&Find Now"
            Me.ToolTip.SetToolTip(Me.cmdFindNow, SPI_Msg(3865))  '"Click here to search for a user or group matching the information in the edit field to the left."

            If Me.LocationList.SelectedIndex = -1 Then
                Me.cmdFindNow.Enabled = False
            Else
                Me.cmdFindNow.Enabled = True
            End If

        End If
    End Sub
End Class
