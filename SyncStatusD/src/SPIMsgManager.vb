Imports System.Globalization
Imports SPICommonLib
Imports System.Resources
Imports System.Reflection


''' <summary>
''' Shared state for the assembly: the SPICommon instance, the text resource manager, message lookup
''' and assembly checks.
''' </summary>
Friend Module SPIMsgManager
    Private m_cSPI As SPICommon
    ''' <summary>
    ''' Get builds a default SPICommon with ProductIds.None if nothing was set, and shows the stack
    ''' trace so the too-early caller can be found. Set takes the first value; a different instance
    ''' later is reported and ignored.
    ''' </summary>
    Friend Property cSPI() As SPICommon
        Get
            If (m_cSPI Is Nothing) Then
                m_cSPI = New SPICommon("SPI", SPICommon.ProductIds.None, SPI_ProductVersion, SPI_AssemblyVersion, False, SPICommon.AgentPgmIDs.None)
                m_cSPI.SPIMsgBox("Default instance of SPICommon created. " & vbNewLine & Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
            Return m_cSPI
        End Get
        Set(ByVal Value As SPICommon)
            ' Setting Nothing clears the reference, so the next Set is accepted again.
            If Value Is Nothing OrElse m_cSPI Is Nothing Then
                'This is the typical method for setting the reference to the real SPICommon instance.
                ' Note the AppMain module (or equivalent) should set the value for each AppDomain that's created.
                m_cSPI = Value
            ElseIf Not Value Is m_cSPI Then
                'This condition is typically suppressed when the Property is being set explicitly 
                'to its current value to protect against future changes to the property Get function.
                m_cSPI.SPIMsgBox(String.Format("Attempt to change instance of SPICommon from Instance={0} to {1} ignored. ", m_cSPI.AssemblyVersion, _
                                               Value.AssemblyVersion) & _
                                 vbNewLine & Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
        End Set
    End Property

    'The property below enables extremely early error messages to be displayed.
    Friend ReadOnly Property IsSPICommonInitialized() As Boolean
        Get
            ' Reads the field directly, so asking never creates the default instance.
            Return (m_cSPI IsNot Nothing)
        End Get
    End Property

    'The Get function can be called with ForceInit set to recreate the resource manager
    ' and prevent any previous contents of Msgs resource file from being used.
    Private m_TextResourceMgr As ResourceManager
    Private m_LockTextResourceMgr As New Object
    ''' <summary>
    ''' Init is Static, so even a Nothing result is cached and the manifest is searched again only
    ''' with ForceInit.
    ''' </summary>
    Friend ReadOnly Property TextResourceMgr(Optional ByVal ForceInit As Boolean = False) As ResourceManager
        Get
            Static Init As Boolean
            Dim DummyStr As String
            Dim Resources As String()
            Dim ResourceStr As String
            SyncLock m_LockTextResourceMgr
                If Init Then
                    If ForceInit Then
                        m_TextResourceMgr = Nothing
                    Else
                        Return m_TextResourceMgr
                    End If
                End If
                Init = True
                If m_TextResourceMgr Is Nothing Then
                    Resources = Assembly.GetExecutingAssembly().GetManifestResourceNames()
                    For Each ResourceStr In Resources
                        ' The match ignores case, and the first match wins. Removing 10 characters
                        ' drops ".resources" to give the base name, e.g.
                        ' "SyncStatusD.SPIText.resources" becomes "SyncStatusD.SPIText".
                        If ResourceStr.ToLower().EndsWith(".spitext.resources") Then
                            m_TextResourceMgr = New ResourceManager( _
                                ResourceStr.Substring(0, ResourceStr.Length - 10), _
                                Assembly.GetExecutingAssembly())
                            Exit For
                        End If
                    Next
                End If
            End SyncLock
            ' Init is already set, so the TextResourceMgr read inside SPI_Msg takes the cached
            ' return and does not recurse. The result is discarded; any load failure is handled
            ' inside SPI_Msg.
            DummyStr = SPI_Msg("xlxll")
            Return m_TextResourceMgr
        End Get
    End Property

    Private m_SPI_MsgEnabled As Boolean
    Friend Property SPI_MsgEnabled() As Boolean
        Get            'The messages can't be enabled if we can't display them
            ' Checked on every read, so a stored True reads back False when no resource manager
            ' exists.
            If TextResourceMgr() Is Nothing Then m_SPI_MsgEnabled = False
            Return m_SPI_MsgEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_SPI_MsgEnabled = Value
        End Set
    End Property

    'SPI_Msg function is used to retrieve a String resource from the "msgs" file
    'It always uses English (ie, for logs) and returns the result after 
    '   substituting Inserts if present.  
    'It determines the current CultureInfo.UICulture and if it's different than 
    '   English, it COULD retrieve a "translated" messages and it logs the English
    '   message for troubleshooting purposes.
    Private m_EnglishCultureInfo As CultureInfo = New CultureInfo("en-US")
    ''' <summary>
    ''' Never throws; a missing key or any failure yields "Undefined Msg: " and the key.
    ''' </summary>
    Friend Function SPI_Msg(ByVal Key As String) As String
        Try
            SPI_Msg = TextResourceMgr.GetString(Key)
            If SPI_Msg Is Nothing Then
                Return "Undefined Msg: " & Key
            End If
            If System.Globalization.CultureInfo.CurrentUICulture.Name <> m_EnglishCultureInfo.Name AndAlso _
                m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & TextResourceMgr.GetString(Key, m_EnglishCultureInfo))
            End If

        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex) 'avoids loop just in case
            SPI_MsgEnabled = False 'no purpose in trying to retrieve messages when we know we can't find them.
            Return "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Return "Undefined Msg: " & Key
        End Try
    End Function
    ''' <summary>
    ''' Same as the key overload, but looks the text up in the given culture.
    ''' </summary>
    Friend Function SPI_Msg(ByVal Key As String, ByVal CultureInfo As CultureInfo) As String
        Try
            SPI_Msg = TextResourceMgr.GetString(Key, CultureInfo)
            If SPI_Msg Is Nothing Then
                Return "Undefined Msg: " & Key
            End If
            If System.Globalization.CultureInfo.CurrentUICulture.Name <> m_EnglishCultureInfo.Name AndAlso _
                m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & TextResourceMgr.GetString(Key, m_EnglishCultureInfo))
            End If

        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex) 'avoids loop just in case
            SPI_MsgEnabled = False 'no purpose in trying to retrieve messages when we know we can't find them.
            Return "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Return "Undefined Msg: " & Key
        End Try
    End Function
    ''' <summary>
    ''' Looks up MsgNumber as its decimal string. If the text holds "{", Inserts go through
    ''' String.Format; otherwise they are appended with spaces, e.g. "Copied" with "a", "b" gives
    ''' "Copied a b". The English copy gets the same inserts and is logged in Finally.
    ''' </summary>
    Friend Function SPI_Msg(ByVal MsgNumber As Integer, ByVal ParamArray Inserts() As String) As String
        SPI_Msg = ""
        Dim m_SPI_MsgEng = ""
        Try
            SPI_Msg = TextResourceMgr.GetString(MsgNumber.ToString)
            If SPI_Msg Is Nothing Then
                SPI_Msg = "Undefined Msg: " & MsgNumber.ToString
            ElseIf System.Globalization.CultureInfo.CurrentUICulture.Name <> m_EnglishCultureInfo.Name Then
                'General formula for output = String.Format(SPI_StrEng, Inserts) Where SPI_StrEng = TextResourceMgr
                'but we allow SPI_Msg to exceed # of parameters for historical string. Other # of Inserts 
                'will pass through even if string does not expect it.  
                m_SPI_MsgEng = "SPI_Msg " & MsgNumber.ToString & "=" & TextResourceMgr.GetString(MsgNumber.ToString, m_EnglishCultureInfo)
            End If
            If Inserts.Length > 0 Then
                ' this leaves formating option available for future. The format would be "This is a {0} with {1} 
                If SPI_Msg.IndexOf("{"c) >= 0 Then
                    SPI_Msg = String.Format(SPI_Msg, Inserts)
                    If Len(m_SPI_MsgEng) > 0 Then m_SPI_MsgEng = String.Format(m_SPI_MsgEng, Inserts)
                Else 'Append parameters at the end if no formatting characters are found, or trailing unexpected characters after format specifiers 
                    SPI_Msg = SPI_Msg & " " & Join(Inserts, " ")
                    If Len(m_SPI_MsgEng) > 0 Then m_SPI_MsgEng = m_SPI_MsgEng & " " & Join(Inserts, " ")
                End If
            End If


        Catch ex As FormatException
            ' String.Format failed, e.g. a placeholder index beyond the supplied inserts.
            ' Placeholders are then replaced by position, "{0}" with the first insert, "{1}" with
            ' the second.
            Dim TempMsg As String
            Dim InsertCount As Integer
            Dim InsertsInfo As String = ""
            Dim EngInsertsInfo As String = ""
            For Each InsertStr As String In Inserts
                TempMsg = Replace(SPI_Msg, "{" & InsertCount & "}", InsertStr)
                'Possibly the # of inserts was less than the # of placeholders
                If TempMsg = SPI_Msg Then
                    InsertsInfo = InsertsInfo & " " & InsertStr
                Else 'insert succeeded
                    SPI_Msg = TempMsg
                End If
                If Len(m_SPI_MsgEng) > 0 Then
                    TempMsg = Replace(m_SPI_MsgEng, "{" & InsertCount & "}", InsertStr)
                    'Possibly the # of inserts was less than the # of placeholders
                    If TempMsg = m_SPI_MsgEng Then
                        EngInsertsInfo = EngInsertsInfo & " " & InsertStr
                    Else 'insert succeeded
                        m_SPI_MsgEng = TempMsg
                    End If
                End If
                InsertCount = InsertCount + 1
            Next
            SPI_Msg = SPI_Msg & InsertsInfo
            If Len(m_SPI_MsgEng) > 0 Then m_SPI_MsgEng = m_SPI_MsgEng & EngInsertsInfo

        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex) 'avoids loop just in case
            SPI_MsgEnabled = False 'no purpose in trying to retrieve messages when we know we can't find them.
            SPI_Msg = "Undefined Msg: " & MsgNumber.ToString
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            SPI_Msg = "Undefined Msg: " & MsgNumber.ToString
        Finally
            ' Logging in Finally writes the English text even after a format failure. m_SPI_MsgEng
            ' stays empty under an English UI culture or for a missing key, so nothing is logged
            ' then.
            If Len(m_SPI_MsgEng) > 0 AndAlso m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then m_cSPI.cSPILog.InsertMsg(m_SPI_MsgEng)
        End Try
    End Function

    ''' <summary>
    ''' Shifts the first 8 bytes of the assembly's public key token into an Int64, first byte
    ''' highest, e.g. bytes 01 to 08 give &amp;H0102030405060708. With RaiseError False a mismatch
    ''' returns False instead of throwing.
    ''' </summary>
    Friend Function SPI_MsgToken(ByVal Token As Int64, Optional ByVal RaiseError As Boolean = True) As Boolean
        Dim Signature As Int64
        Dim KeyArray As Byte()

        KeyArray = System.Reflection.Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken()
        For X As Integer = 0 To 7
            Signature = (Signature << 8) Or KeyArray(X)
        Next
        If Signature <> Token Then
            If RaiseError Then 'error string cannot be read from resource file since it is part of the resources.
                Throw New ApplicationException("Assembly has invalid signature. ")
            Else
                Return False
            End If
        Else
            ' The skip-verification check runs only when the token matches.
            TrapSkipVerifications()
            Return True
        End If

    End Function
    ''' <summary>
    ''' Each subkey under this registry key names an assembly exempted from strong-name
    ''' verification. Only the text before the first comma is compared with the names of referenced
    ''' assemblies; any match throws. A missing key or one with no subkeys passes.
    ''' </summary>
    Private Sub TrapSkipVerifications()
        Dim Reg As Microsoft.Win32.RegistryKey
        Dim SkipVerificationList As ArrayList
        Dim AssemblyReferences As AssemblyName()

        Reg = Microsoft.Win32.Registry.LocalMachine. _
            OpenSubKey("SOFTWARE\Microsoft\StrongName\Verification", False)
        If Reg IsNot Nothing Then
            Try
            If Reg.SubKeyCount = 0 Then Exit Sub
            SkipVerificationList = New ArrayList
            For Each Key As String In Reg.GetSubKeyNames()
                SkipVerificationList.Add(Key.Split(","c)(0))
            Next
            AssemblyReferences = Assembly.GetExecutingAssembly.GetReferencedAssemblies()
            For Each Name As AssemblyName In AssemblyReferences
                If SkipVerificationList.Contains(Name.Name) Then Throw New ApplicationException("Skip verification is not allowed on dependent assemblies. ")
            Next
            Finally
                Reg.Close()
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Returns the product version from the file's version resource, or message 112 on failure.
    ''' </summary>
    Friend Function SPI_ProductVersion( ) As String
        Dim FileVersionInfo As System.Diagnostics.FileVersionInfo
        Try
            FileVersionInfo = _
                System.Diagnostics.FileVersionInfo.GetVersionInfo( _
                    System.Reflection.Assembly.GetExecutingAssembly.Location)
            Return FileVersionInfo.ProductVersion
        Catch ex As Exception
            ' Uses m_cSPI, not cSPI: the cSPI getter calls this function to build its default
            ' instance, so going through it here could recurse.
            If m_cSPI IsNot Nothing Then m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, SPICommon.EventSeverity.None, SPICommon.EventCategory.None, ex, "")
            Return SPI_Msg(112)
        End Try
    End Function
    Friend Function SPI_AssemblyVersion( ) As String
        Dim FileVersionInfo As System.Diagnostics.FileVersionInfo
        Try
            FileVersionInfo = _
                System.Diagnostics.FileVersionInfo.GetVersionInfo( _
                    System.Reflection.Assembly.GetExecutingAssembly.Location)
            Return FileVersionInfo.FileVersion
        Catch ex As Exception
            If m_cSPI IsNot Nothing Then m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, SPICommon.EventSeverity.None, SPICommon.EventCategory.None, ex, "")
            Return SPI_Msg(112)
        End Try
    End Function
    ''' <summary>
    ''' Records the exception without notifying; SPI_AssertNotify records it the same way and then
    ''' calls SPI_DebugNotify. Both go through cSPI, so they create the default SPICommon if none
    ''' was set.
    ''' </summary>
    Friend Sub SPI_AssertErrAttach( _
        ByVal Exception As Exception, _
            Optional ByVal Desc As String = "", _
            Optional ByVal Suffix As String = "")
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, SPICommon.EventSeverity.None, _
            SPICommon.EventCategory.None, Exception, Suffix)
        With cSPI.SPI_ThreadException
            If .ErrNumber <> 0 Then
            End If
        End With
    End Sub
    Friend Sub SPI_AssertNotify(ByVal Exception As Exception, _
                   Optional ByVal Desc As String = "", _
                   Optional ByVal Suffix As String = "", _
                   Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, SPICommon.EventSeverity.None, _
            SPICommon.EventCategory.None, Exception, Suffix)
        With cSPI.SPI_ThreadException
            If .ErrNumber <> 0 Then
            End If
        End With
        cSPI.SPI_DebugNotify("", OptIcon, False)
    End Sub

    Friend WriteOnly Property DefaultTransactionTimeout() As TimeSpan
        Set(ByVal value As TimeSpan)
            m_DefaultTransactionTimeout = value
        End Set
    End Property
    Private m_DefaultTransactionTimeout As TimeSpan

    Private m_AppPath As String
    Public ReadOnly Property AppPath() As String
        Get
            Return AppPath(cSPI)
        End Get
    End Property
    ''' <summary>
    ''' Cached after the first non-empty result, so the SPICommon passed on that first call decides
    ''' the path for every later caller. In DebugMode the path is replaced by a fixed development
    ''' folder chosen by product ID.
    ''' </summary>
    Public ReadOnly Property AppPath(ByVal clsSPI As SPICommon) As String
        Get
            If Len(m_AppPath) = 0 Then
                m_AppPath = clsSPI.SPI_GetAppPath
                If clsSPI.DebugMode Then
                    Select Case clsSPI.SPI_ProductId
                        Case SPICommon.ProductIds.SyncLock, SPICommon.ProductIds.SyncLockStatus
                            m_AppPath = "c:\SourceSafe\SyncLockStatus\NextRelease\"
                        Case SPICommon.ProductIds.EvriNor, _
                            SPICommon.ProductIds.SyncMgr, _
                            SPICommon.ProductIds.SyncSchd, SPICommon.ProductIds.MPro
                            m_AppPath = "c:\SourceSafe\EvriNor 7\NextRelease\"
                        Case Else
                            ' For other products the folder depends on the name of the current
                            ' working directory.
                            If System.IO.Directory.GetCurrentDirectory().Contains("EvriNor 7") Then
                                m_AppPath = "c:\SourceSafe\EvriNor 7\NextRelease\"
                            Else
                                m_AppPath = "c:\SourceSafe\EvriNor 6\NextRelease\"
                            End If
                    End Select
                End If
            End If
            Return m_AppPath
        End Get
    End Property
End Module
