' Keeps one shared SPICommon instance for the process and returns message texts from the string
' resources embedded in this assembly, looked up by key or by number, with inserts placed into
' them. When the text is in a language other than US English and the trace log is active, the
' English text of the same entry is also written to the log. Lookup failures never throw to the
' caller; they are reported through SPI_AssertErrAttach, and the caller gets an "Undefined Msg: "
' text instead. The module also reads this assembly's version numbers, checks its public key token
' and the strong-name skip list, and finds the application folder.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports Microsoft.Win32

Public Module SPIMsgManager

    ''' <summary>
    ''' Set once and then kept: the cSPI property ignores attempts to replace it with a different
    ''' instance.
    ''' </summary>
    Private m_cSPI As SPICommonLib.SPICommon
    Private m_TextResourceMgr As ResourceManager
    Private m_LockTextResourceMgr As Object = New Object
    Private m_SPI_MsgEnabled As Boolean
    ''' <summary>
    ''' Its Name is compared with the culture of each lookup, and it is used to fetch the English
    ''' text that goes to the log.
    ''' </summary>
    Private m_EnglishCultureInfo As CultureInfo = New CultureInfo("en-US")
    Private m_DefaultTransactionTimeout As TimeSpan

    ''' <summary>
    ''' The getter creates a default instance on first use and shows a message box with the stack
    ''' trace. The setter accepts a value while none is held, and Nothing always clears. Passing a
    ''' different instance while one is held only shows a message box, and passing the same instance
    ''' does nothing.
    ''' </summary>
    Public Property cSPI() As SPICommonLib.SPICommon
        Get
            If m_cSPI Is Nothing Then
                ' The version arguments come from SPI_ProductVersion and SPI_AssemblyVersion.
                ' Those functions use m_cSPI rather than this property, so creating the instance
                ' here does not call back into this getter.
                m_cSPI = New SPICommonLib.SPICommon("SPI", SPICommonLib.SPICommon.ProductIds.cNone, SPI_ProductVersion(), SPI_AssemblyVersion(), False, SPICommonLib.SPICommon.AgentPgmIDs.cNone)
                m_cSPI.SPIMsgBox("Default instance of SPICommon created. " & vbCrLf & Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
            Return m_cSPI
        End Get
        Set(ByVal value As SPICommonLib.SPICommon)
            If value Is Nothing OrElse m_cSPI Is Nothing Then
                m_cSPI = value
            ElseIf value IsNot m_cSPI Then
                m_cSPI.SPIMsgBox(String.Format("Attempt to change instance of SPICommon from Instance={0} to {1} ignored. ", m_cSPI.AssemblyVersion, value.AssemblyVersion) & vbCrLf & Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
        End Set
    End Property

    Public ReadOnly Property IsSPICommonInitialized() As Boolean
        Get
            Return Not (m_cSPI Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The static flag makes the resource scan happen once, under the lock. If no resource matches,
    ''' the property keeps returning Nothing without scanning again, unless ForceInit clears the
    ''' cache and forces a new scan.
    ''' </summary>
    Public ReadOnly Property TextResourceMgr(Optional ByVal ForceInit As Boolean = False) As ResourceManager
        Get
            Static bInitialized As Boolean
            Dim sTest As String
            Dim ResNames() As String

            SyncLock m_LockTextResourceMgr
                If bInitialized Then
                    If ForceInit Then
                        m_TextResourceMgr = Nothing
                    Else
                        Return m_TextResourceMgr
                    End If
                End If
                bInitialized = True
                If m_TextResourceMgr Is Nothing Then
                    ResNames = Assembly.GetExecutingAssembly.GetManifestResourceNames
                    For Each ResName As String In ResNames
                        If ResName.ToLower.EndsWith(".spitext.resources") Then
                            ' The base name is the resource name without its 10-character
                            ' ".resources" ending, for example "SPICommonLib.SPIText.resources"
                            ' becomes "SPICommonLib.SPIText".
                            m_TextResourceMgr = New ResourceManager(ResName.Substring(0, ResName.Length - 10), Assembly.GetExecutingAssembly)
                            Exit For
                        End If
                    Next
                End If
            End SyncLock
            ' This line is reached only on the first call or a forced one, because cached calls
            ' return inside the lock. SPI_Msg calls this property again, but it then gets the
            ' cached value, so there is no recursion.
            sTest = SPI_Msg("xlxll")
            Return m_TextResourceMgr
        End Get
    End Property

    Public Property SPI_MsgEnabled() As Boolean
        Get
            ' Reading this property can trigger the resource scan, and it turns messages off for
            ' good if no resource was found.
            If TextResourceMgr() Is Nothing Then
                m_SPI_MsgEnabled = False
            End If
            Return m_SPI_MsgEnabled
        End Get
        Set(ByVal value As Boolean)
            m_SPI_MsgEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the text for the current UI culture. A missing key returns "Undefined Msg: "
    ''' followed by the key, and nothing is logged for it. The English line is written with the
    ''' thread id and is echoed to the console if the log was started with console output.
    ''' </summary>
    Public Function SPI_Msg(ByVal Key As String) As String
        Dim sMsg As String
        Try
            sMsg = TextResourceMgr().GetString(Key)
            If sMsg Is Nothing Then
                sMsg = "Undefined Msg: " & Key
                Return sMsg
            End If
            If CultureInfo.CurrentUICulture.Name <> m_EnglishCultureInfo.Name AndAlso m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & TextResourceMgr().GetString(Key, m_EnglishCultureInfo), True, True)
            End If
        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex, "", "")
            ' A missing resource file for the culture also turns SPI_MsgEnabled off.
            SPI_MsgEnabled = False
            sMsg = "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            sMsg = "Undefined Msg: " & Key
        End Try
        Return sMsg
    End Function

    ''' <summary>
    ''' Does the same as the key overload, but for the given culture. The parameter shadows the
    ''' CultureInfo type, so the Name below is that of the argument.
    ''' </summary>
    Public Function SPI_Msg(ByVal Key As String, ByVal CultureInfo As CultureInfo) As String
        Dim sMsg As String
        Try
            sMsg = TextResourceMgr().GetString(Key, CultureInfo)
            If sMsg Is Nothing Then
                sMsg = "Undefined Msg: " & Key
                Return sMsg
            End If
            If CultureInfo.Name <> m_EnglishCultureInfo.Name AndAlso m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & TextResourceMgr().GetString(Key, m_EnglishCultureInfo), True, True)
            End If
        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex, "", "")
            SPI_MsgEnabled = False
            sMsg = "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            sMsg = "Undefined Msg: " & Key
        End Try
        Return sMsg
    End Function

    ''' <summary>
    ''' The resource key is the decimal text of MsgID. If the text contains "{", the inserts go
    ''' through String.Format; otherwise they are appended, each after a space. For example, "Not
    ''' found" with inserts "a" and "b" gives "Not found a b".
    ''' </summary>
    Public Function SPI_Msg(ByVal MsgID As Integer, ByVal ParamArray Inserts() As String) As String
        Dim sEnglish As String = ""
        Dim sMsg As String = ""
        Try
            sMsg = TextResourceMgr().GetString(MsgID.ToString)
            If sMsg Is Nothing Then
                sMsg = "Undefined Msg: " & MsgID.ToString
            ElseIf CultureInfo.CurrentUICulture.Name <> m_EnglishCultureInfo.Name Then
                sEnglish = "SPI_Msg " & MsgID.ToString & "=" & TextResourceMgr().GetString(MsgID.ToString, m_EnglishCultureInfo)
            End If
            If Inserts.Length > 0 Then
                If sMsg.IndexOf("{"c) >= 0 Then
                    sMsg = String.Format(sMsg, Inserts)
                    If Len(sEnglish) > 0 Then
                        sEnglish = String.Format(sEnglish, Inserts)
                    End If
                Else
                    sMsg = sMsg & " " & Join(Inserts, " ")
                    If Len(sEnglish) > 0 Then
                        sEnglish = sEnglish & " " & Join(Inserts, " ")
                    End If
                End If
            End If
        Catch ex As FormatException
            ' This runs when String.Format rejects the text, for example "Saved {0} of {2}" with
            ' the inserts "5" and "10", which has no argument for index 2. Each insert i then
            ' replaces "{i}" literally, and any insert whose placeholder is absent is appended.
            ' The example gives "Saved 5 of {2} 10".
            Dim sNew As String
            Dim iIndex As Integer = 0
            Dim sExtra As String = ""
            Dim sEnglishExtra As String = ""
            For Each sInsert As String In Inserts
                sNew = Replace(sMsg, "{" & CStr(iIndex) & "}", sInsert)
                If sNew = sMsg Then
                    sExtra = sExtra & " " & sInsert
                Else
                    sMsg = sNew
                End If
                If Len(sEnglish) > 0 Then
                    sNew = Replace(sEnglish, "{" & CStr(iIndex) & "}", sInsert)
                    If sNew = sEnglish Then
                        sEnglishExtra = sEnglishExtra & " " & sInsert
                    Else
                        sEnglish = sNew
                    End If
                End If
                iIndex += 1
            Next
            sMsg &= sExtra
            If Len(sEnglish) > 0 Then
                sEnglish &= sEnglishExtra
            End If
        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex, "", "")
            SPI_MsgEnabled = False
            sMsg = "Undefined Msg: " & MsgID.ToString
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            sMsg = "Undefined Msg: " & MsgID.ToString
        Finally
            ' The English line is written here so that it is logged on every path, including after
            ' a format fallback.
            If Len(sEnglish) > 0 AndAlso m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg(sEnglish, True, True)
            End If
        End Try
        Return sMsg
    End Function

    ''' <summary>
    ''' Builds a 64-bit value from the 8 bytes of this assembly's public key token, with the first
    ''' byte most significant, and compares it with Token. On a mismatch it throws or returns False,
    ''' depending on RaiseError. On a match it also runs the skip-list check, which may throw.
    ''' </summary>
    Public Function SPI_MsgToken(ByVal Token As Long, Optional ByVal RaiseError As Boolean = True) As Boolean
        Dim lToken As Long
        Dim abToken() As Byte = Assembly.GetExecutingAssembly.GetName.GetPublicKeyToken

        For i As Integer = 0 To 7
            lToken = (lToken << 8) Or abToken(i)
        Next
        If lToken <> Token Then
            If RaiseError Then
                Throw New ApplicationException("Assembly has invalid signature. ")
            End If
            Return False
        End If
        TrapSkipVerifications()
        Return True
    End Function

    ''' <summary>
    ''' Reads the strong-name verification skip entries under HKLM. The part of each subkey name
    ''' before the first comma is taken as an assembly name. If any assembly referenced by this one
    ''' is listed, it throws; if the key is missing or has no subkeys, it returns normally.
    ''' </summary>
    Private Sub TrapSkipVerifications()
        Dim SkipList As ArrayList
        Using RegKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\StrongName\Verification", False)

        If RegKey IsNot Nothing Then
            If RegKey.SubKeyCount = 0 Then
                Exit Sub
            End If
            SkipList = New ArrayList
            Dim RefAssemblies() As AssemblyName
            For Each sKeyName As String In RegKey.GetSubKeyNames
                SkipList.Add(sKeyName.Split(","c)(0))
            Next
            RefAssemblies = Assembly.GetExecutingAssembly.GetReferencedAssemblies
            For Each RefAssembly As AssemblyName In RefAssemblies
                If SkipList.Contains(RefAssembly.Name) Then
                    Throw New ApplicationException("Skip verification is not allowed on dependent assemblies. ")
                End If
            Next
        End If
        End Using
    End Sub

    ''' <summary>
    ''' On failure the error is attached only when an instance already exists, and the version then
    ''' falls back to message 112.
    ''' </summary>
    Public Function SPI_ProductVersion() As String
        Dim sVersion As String
        Try
            sVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).ProductVersion
        Catch ex As Exception
            If m_cSPI IsNot Nothing Then
                m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, SPICommonLib.SPICommon.EventSeverity.cNone, SPICommonLib.SPICommon.EventCategory.cNone, ex, "")
            End If
            sVersion = SPI_Msg(112)
        End Try
        Return sVersion
    End Function

    Public Function SPI_AssemblyVersion() As String
        Dim sVersion As String
        Try
            sVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileVersion
        Catch ex As Exception
            If m_cSPI IsNot Nothing Then
                m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, SPICommonLib.SPICommon.EventSeverity.cNone, SPICommonLib.SPICommon.EventCategory.cNone, ex, "")
            End If
            sVersion = SPI_Msg(112)
        End Try
        Return sVersion
    End Function

    ''' <summary>
    ''' Uses the cSPI property, so it creates the default instance if none has been set.
    ''' </summary>
    Public Sub SPI_AssertErrAttach(ByVal Exception As Exception, Optional ByVal Desc As String = "", Optional ByVal Suffix As String = "")
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, SPICommonLib.SPICommon.EventSeverity.cNone, SPICommonLib.SPICommon.EventCategory.cNone, Exception, Suffix)
        Dim ThreadException As SPICommonLib.SPIException = cSPI.SPI_ThreadException
        If ThreadException.ErrNumber <> 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Attaches the error like SPI_AssertErrAttach, then shows it through SPI_DebugNotify with the
    ''' given icon.
    ''' </summary>
    Public Sub SPI_AssertNotify(ByVal Exception As Exception, Optional ByVal Desc As String = "", Optional ByVal Suffix As String = "", Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, SPICommonLib.SPICommon.EventSeverity.cNone, SPICommonLib.SPICommon.EventCategory.cNone, Exception, Suffix)
        Dim ThreadException As SPICommonLib.SPIException = cSPI.SPI_ThreadException
        If ThreadException.ErrNumber <> 0 Then
        End If
        cSPI.SPI_DebugNotify("", OptIcon, False)
    End Sub

    Public WriteOnly Property DefaultTransactionTimeout() As TimeSpan
        Set(ByVal value As TimeSpan)
            m_DefaultTransactionTimeout = value
        End Set
    End Property

    Public ReadOnly Property AppPath() As String
        Get
            Return AppPath(cSPI)
        End Get
    End Property

    ''' <summary>
    ''' The path is cached in a static after the first non-empty result, so the instance passed to
    ''' later calls is ignored. In debug mode the folder found is replaced by a fixed development
    ''' folder. The folder is chosen by product id, or, for other products, by whether the current
    ''' directory's path contains a given folder name.
    ''' </summary>
    Public ReadOnly Property AppPath(ByVal clsSPI As SPICommonLib.SPICommon) As String
        Get
            Static sAppPath As String
            If Len(sAppPath) = 0 Then
                sAppPath = clsSPI.SPI_GetAppPath(True)
                If clsSPI.DebugMode Then
                    Select Case clsSPI.SPI_ProductId
                        Case SPICommonLib.SPICommon.ProductIds.cSyncLockStatus, SPICommonLib.SPICommon.ProductIds.cSyncLockStatusService
                            sAppPath = "c:\SourceSafe\SyncLockStatus\NextRelease\"
                        Case SPICommonLib.SPICommon.ProductIds.cEvriNor, SPICommonLib.SPICommon.ProductIds.cEvriNorAgent, _
                             SPICommonLib.SPICommon.ProductIds.cEvriNorService, SPICommonLib.SPICommon.ProductIds.cEvriNorPreview
                            sAppPath = "c:\SourceSafe\EvriNor 7\NextRelease\"
                        Case Else
                            If Directory.GetCurrentDirectory.Contains("EvriNor 7") Then
                                sAppPath = "c:\SourceSafe\EvriNor 7\NextRelease\"
                            Else
                                sAppPath = "c:\SourceSafe\EvriNor 6\NextRelease\"
                            End If
                    End Select
                End If
            End If
            Return sAppPath
        End Get
    End Property

    ''' <summary>
    ''' Message numbers by name: each member's value is the number SPI_Msg looks up.
    ''' </summary>
    Public Enum MsgId
        ''' <summary>
        ''' ErrAlertNoSel through MigratePro take the values 0 to 15 in order. Inserting a member
        ''' among them renumbers the members after it, which changes the texts they fetch.
        ''' </summary>
        ErrAlertNoSel
        ErrProfileNoSel
        ErrAlertNoItem
        ErrAlertNoProfFnd
        ErrAlertNoTotal
        ErrDeleteAlertCurr
        ErrDeleteProfileCurr
        EditAlertUserCaption
        EditProfileCaption
        DeleteAlertUser
        DeleteSMTPProfile
        InfoTestMsgFrom
        InfoTestMsgSent
        frmMainCaption
        frmAlert_BarClickError
        MigratePro
        ''' <summary>
        ''' From here on every member has an explicit value, so the gaps between the numbers do not
        ''' shift anything.
        ''' </summary>
        MSG2810 = 2810
        MSG2811 = 2811
        MSG2812 = 2812
        MSG2813 = 2813
        MSG2814 = 2814
        MSG2815 = 2815
        MSG2816 = 2816
        MSG2817 = 2817
        MSG2820 = 2820
        MSG2822 = 2822
        MSG2824 = 2824
        MSG2825 = 2825
        MSG2827 = 2827
        MSG2829 = 2829
        MSG2830 = 2830
        MSG2831 = 2831
        MSG2833 = 2833
        MSG2834 = 2834
        MSG2835 = 2835
        MSG2837 = 2837
        MSG2838 = 2838
        MSG2839 = 2839
        MSG2840 = 2840
        MSG2841 = 2841
        MSG2872 = 2872
        MSG3630 = 3630
        MSG3631 = 3631
        MSG3740 = 3740
        MSG3741 = 3741
        MSG3742 = 3742
        MSG3743 = 3743
        MSG3744 = 3744
        MSG3998 = 3998
    End Enum

    ''' <summary>
    ''' The members take the values 0 to 6 in order.
    ''' </summary>
    Public Enum eSPIMsgs
        MsgFrameworkVersionText1
        MsgFrameworkVersionText2
        MsgFrameworkVersionText3
        MsgFrameworkVersionText4
        MsgFrameworkVersionText5
        MsgArchiveRuleNameNull
        MsgArchiveRuleNameTitle
    End Enum

    ''' <summary>
    ''' SPI_RoutinePush flag of routines pushed without flags.
    ''' </summary>
    Public Const RoutinePushNoFlags As Integer = SPICommon.SPI_NOFLAGS

    ''' <summary>
    ''' The date callers pass as the third argument of SyncControlValueGet.
    ''' </summary>
    Public Const ControlValueMinDate As Date = #1/1/1900#

End Module
