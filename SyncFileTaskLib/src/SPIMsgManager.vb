Imports SPICommonLib
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Reflection


Friend Module SPIMsgManager
#Region "Properties"
    ''' <summary>
    ''' Holds the single SPICommon instance that every helper in this module goes through. Reading
    ''' it before anything has assigned it builds a default instance and shows a message box with
    ''' the current stack trace.
    ''' </summary>
    Friend Property cSPI() As SPICommon
        Get
            If m_cSPI Is Nothing Then
                ' The default instance takes its versions from SPI_ProductVersion and
                ' SPI_AssemblyVersion in this module, which read the executing assembly's file
                ' version info.
                m_cSPI = New SPICommon("SPI", SPICommon.ProductIds.Unknown, SPI_ProductVersion, SPI_AssemblyVersion, False, 0)
                m_cSPI.SPIMsgBox("Default instance of SPICommon created. " & vbCrLf + System.Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
            Return m_cSPI
        End Get
        Set(ByVal value As SPICommon)
            ' The first instance assigned is kept, and so is an explicit Nothing. A later,
            ' different instance is refused with a message naming both assembly versions.
            ' Assigning the same instance again does nothing.
            If value Is Nothing OrElse m_cSPI Is Nothing Then
                m_cSPI = value
            ElseIf value IsNot m_cSPI Then
                m_cSPI.SPIMsgBox(String.Format("Attempt to change instance of SPICommon from Instance={0} to {1} ignored. ", m_cSPI.AssemblyVersion, value.AssemblyVersion) + vbCrLf + System.Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
        End Set
    End Property
    Friend ReadOnly Property IsSPICommonInitialized() As Boolean
        Get
            Return m_cSPI IsNot Nothing
        End Get
    End Property

    Private m_cSPI As SPICommon
#End Region

    Private m_TextResourceMgr As ResourceManager
    ''' <summary>
    ''' Finds the first manifest resource whose name ends in ".spitext.resources", compared without
    ''' regard to case, and builds a ResourceManager from it. The scan runs once per process unless
    ''' ForceInit asks for it again; if no resource matches, the property returns Nothing.
    ''' </summary>
    Friend ReadOnly Property TextResourceMgr(Optional ByVal ForceInit As Boolean = False) As ResourceManager
        Get
            ' Static, so one flag is shared by every call. It is read and written only inside the
            ' lock, so concurrent first callers scan only once.
            Static Initialized As Boolean
            SyncLock m_LockTextResourceMgr
                If Initialized Then
                    ' ForceInit drops the cached manager and falls through to a fresh scan.
                    ' Without ForceInit, every call after the first returns the cached value, even
                    ' when that value is Nothing.
                    If ForceInit Then
                        m_TextResourceMgr = Nothing
                    Else
                        Return m_TextResourceMgr
                    End If
                End If
                Initialized = True

                If m_TextResourceMgr Is Nothing Then
                    Dim resource_names() As String = Assembly.GetExecutingAssembly().GetManifestResourceNames()
                    For Each resource_name As String In resource_names
                        If resource_name.ToLower().EndsWith(".spitext.resources") Then
                            ' Removes the trailing ".resources" (10 characters), because
                            ' ResourceManager wants the base name. For example,
                            ' "X.SPIText.resources" becomes "X.SPIText".
                            m_TextResourceMgr = New ResourceManager(resource_name.Substring(0, resource_name.Length - 10), _
                                Assembly.GetExecutingAssembly)
                            Exit For
                        End If
                    Next
                End If
            End SyncLock
            ' A probe lookup whose result is discarded. It runs after the lock is released and
            ' re-enters this property, which now returns the cache at once. If the resource set
            ' cannot be loaded, SPI_Msg's handler turns SPI_MsgEnabled off.
            Dim sTest As String = SPI_Msg("xlxll")
            Return m_TextResourceMgr
        End Get
    End Property
    Private m_LockTextResourceMgr As New Object

    Friend Property SPI_MsgEnabled() As Boolean
        Get
            ' Reading the flag also initialises the resource manager. The flag is forced off while
            ' no manager exists, whatever value was last set.
            If TextResourceMgr Is Nothing Then
                m_SPI_MsgEnabled = False
            End If
            Return m_SPI_MsgEnabled
        End Get
        Set(ByVal value As Boolean)
            m_SPI_MsgEnabled = value
        End Set
    End Property
    Private m_SPI_MsgEnabled As Boolean
    ''' <summary>
    ''' The reference culture. When the UI culture differs from it, the English text of each message
    ''' is also written to the log.
    ''' </summary>
    Private m_EnglishCultureInfo As New CultureInfo("en-US")

    ''' <summary>
    ''' Looks up Key in the current UI culture. A missing key, or any failure, yields "Undefined
    ''' Msg: " followed by the key instead of Nothing, so callers always get text back.
    ''' </summary>
    Friend Function SPI_Msg(ByVal Key As String) As String
        Try
            SPI_Msg = TextResourceMgr.GetString(Key)
            If SPI_Msg Is Nothing Then
                SPI_Msg = "Undefined Msg: " & Key
            ElseIf Not (CultureInfo.CurrentUICulture.Name = m_EnglishCultureInfo.Name) _
            AndAlso m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & _
                    TextResourceMgr.GetString(Key, m_EnglishCultureInfo), True, True)
            End If
        Catch ex As MissingManifestResourceException
            ' A missing manifest resource means no message can be found, so messages are disabled
            ' as well as reported.
            SPI_AssertErrAttach(ex)
            SPI_MsgEnabled = False
            SPI_Msg = "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            SPI_Msg = "Undefined Msg: " & Key
        End Try
    End Function

    ''' <summary>
    ''' Same as the key overload, but looks up and compares against the given culture instead of the
    ''' current UI culture.
    ''' </summary>
    Friend Function SPI_Msg(ByVal Key As String, ByVal CultureInfo As System.Globalization.CultureInfo) As String
        Try
            SPI_Msg = TextResourceMgr.GetString(Key, CultureInfo)
            If SPI_Msg Is Nothing Then
                SPI_Msg = "Undefined Msg: " & Key
            ElseIf Not (CultureInfo.Name = m_EnglishCultureInfo.Name) _
            AndAlso m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & _
                    TextResourceMgr.GetString(Key, m_EnglishCultureInfo), True, True)
            End If
        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex)
            SPI_MsgEnabled = False
            SPI_Msg = "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            SPI_Msg = "Undefined Msg: " & Key
        End Try
    End Function

    ''' <summary>
    ''' Looks up a message by its number as a string, then adds Inserts. Text containing "{" is
    ''' treated as a format string; any other text gets the inserts appended, separated by spaces.
    ''' </summary>
    Friend Function SPI_Msg(ByVal MsgNumber As Integer, ByVal ParamArray Inserts() As String) As String
        Dim EnglishMsg As String = ""
        Try
            SPI_Msg = TextResourceMgr.GetString(MsgNumber.ToString)
            If SPI_Msg Is Nothing Then
                SPI_Msg = "Undefined Msg: " & MsgNumber.ToString
            Else
                ' EnglishMsg is built only for a non-English UI culture. It is logged in Finally,
                ' after the inserts have been applied.
                If Not (CultureInfo.CurrentUICulture.Name = m_EnglishCultureInfo.Name) Then
                    EnglishMsg = "SPI_Msg " & MsgNumber.ToString & "=" & _
                        TextResourceMgr.GetString(MsgNumber.ToString, m_EnglishCultureInfo)
                End If
            End If
            If Inserts.Length > 0 Then
                If SPI_Msg.IndexOf("{"c) >= 0 Then
                    ' Uses {0} token to indicate position of the insert value
                    SPI_Msg = String.Format(SPI_Msg, Inserts)
                    If Len(EnglishMsg) > 0 Then
                        EnglishMsg = String.Format(EnglishMsg, Inserts)
                    End If
                Else
                    SPI_Msg &= " " & Join(Inserts, " ")
                    If Len(EnglishMsg) > 0 Then
                        EnglishMsg &= " " & Join(Inserts, " ")
                    End If
                End If
            End If
        Catch ex As FormatException
            ' Fallback when String.Format rejects the text. Each insert i replaces the first
            ' "{i}", and any insert without a placeholder is appended. Example: "Copied {0} to
            ' {2}" with inserts "a" and "b" becomes "Copied a to {2} b".
            Dim NewString As String
            Dim Index As Integer = 0
            Dim AppendInserts As String = ""
            Dim EnglishAppendInserts As String = ""
            For Each Word As String In Inserts
                NewString = Replace(SPI_Msg, "{" & Index & "}", Word, , 1, CompareMethod.Binary)
                If NewString = SPI_Msg Then    'Didn't replace any words so add it to the end of the text
                    AppendInserts &= " " & Word
                Else
                    SPI_Msg = NewString
                End If
                If Len(EnglishMsg) > 0 Then
                    NewString = Replace(EnglishMsg, "{" & Index & "}", Word, , 1, CompareMethod.Binary)
                    If NewString = EnglishMsg Then    'Didn't replace any words so add it to the end of the text
                        EnglishAppendInserts &= " " & Word
                    Else
                        EnglishMsg = NewString
                    End If
                End If
                Index += 1
            Next
            SPI_Msg &= AppendInserts
            If Len(EnglishMsg) > 0 Then EnglishMsg &= EnglishAppendInserts
        Catch ex As MissingManifestResourceException
            SPI_AssertErrAttach(ex)
            SPI_MsgEnabled = False
            SPI_Msg = "Undefined Msg: " & MsgNumber.ToString
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            SPI_Msg = "Undefined Msg: " & MsgNumber.ToString
        Finally
            ' Runs after every path, including the error paths, but logs nothing unless an English
            ' copy was built and logging is active.
            If Len(EnglishMsg) > 0 AndAlso m_cSPI IsNot Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                m_cSPI.cSPILog.InsertMsg(EnglishMsg, True, True)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Compares Token with the executing assembly's public key token packed into a Long. On a
    ''' mismatch it throws, or returns False when RaiseError is off. On a match it also runs the
    ''' registry check below.
    ''' </summary>
    Friend Function SPI_MsgToken(ByVal Token As Long, Optional ByVal RaiseError As Boolean = True) As Boolean
        Dim ExpectedToken As Long
        Dim PublicKey As Byte() = Assembly.GetExecutingAssembly.GetName.GetPublicKeyToken
        ' The token's eight bytes are packed big-endian: each step shifts the value left one byte
        ' and ORs in the next byte, so the first token byte ends up in the most significant byte.
        For index As Integer = 0 To 7
            ExpectedToken = (ExpectedToken << 8) Or PublicKey(index)
        Next

        If ExpectedToken <> Token Then
            If RaiseError Then
                Throw New ApplicationException("Assembly has invalid signature. ")
            Else
                Return False
            End If
        End If
        TrapSkipVerifications()
        Return True
    End Function
    ''' <summary>
    ''' Reads the strong-name verification subkeys under HKLM. It throws if any assembly referenced
    ''' by this one appears there.
    ''' </summary>
    Private Sub TrapSkipVerifications()
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine. _
        OpenSubKey("SOFTWARE\Microsoft\StrongName\Verification", False)

        ' If the above subkey doesn't exist, Key will be Nothing.
        If Key Is Nothing Then Return

        Dim res As Integer = Key.SubKeyCount
        If res = 0 Then Return ' No subkeys were found.

        ' Get an array of subkey names.
        Dim SubKeys As String() = Key.GetSubKeyNames()

        Dim SkipVerificationsFound As New ArrayList
        Dim SubKey As String
        For Each SubKey In SubKeys
            ' The subkey names are split at the first comma and only the assembly name is kept.
            ' For example, "Lib,ABC" becomes "Lib", which is then matched against the referenced
            ' assembly names.
            SkipVerificationsFound.Add(SubKey.Split(","c)(0))
        Next

        Dim refAsmName As System.Reflection.AssemblyName()
        refAsmName = [Assembly].GetExecutingAssembly().GetReferencedAssemblies()
        Dim myReference As System.Reflection.AssemblyName

        For Each myReference In refAsmName
            If SkipVerificationsFound.Contains(myReference.Name) Then

                Throw New ApplicationException("Skip verification is not allowed on dependent assemblies. ")
            End If
        Next
        End Using

    End Sub

    Friend Function SPI_ProductVersion() As String
        'Return the application version which is set in the AssemblyInfo.vb
        Try
            ' Reads the ProductVersion of the file the executing assembly was loaded from. On
            ' failure it returns the text of message 112, and the error is attached only when an
            ' SPICommon instance already exists.
            Return FileVersionInfo.GetVersionInfo([Assembly].GetExecutingAssembly.Location).ProductVersion
        Catch ex As Exception
            If m_cSPI IsNot Nothing Then
                m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex, "")
            End If
            Return SPI_Msg(112)
        End Try
    End Function
    Friend Function SPI_AssemblyVersion() As String
        'Return the Dynamic Link Library (DLL) version information
        Try
            ' Same as SPI_ProductVersion, but returns the file's FileVersion.
            Return FileVersionInfo.GetVersionInfo([Assembly].GetExecutingAssembly.Location).FileVersion
        Catch ex As Exception
            If m_cSPI IsNot Nothing Then
                m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex, "")
            End If
            Return SPI_Msg(112)
        End Try
    End Function

    Private m_DefaultTransactionTimeout As TimeSpan
    Friend WriteOnly Property DefaultTransactionTimeout() As TimeSpan
        Set(ByVal Value As TimeSpan)
            m_DefaultTransactionTimeout = Value
        End Set
    End Property
#Region "Asserts and errors"
    Friend Sub SPI_AssertErrAttach(ByVal Exception As Exception, Optional ByVal Desc As String = "", _
    Optional ByVal Suffix As String = "")
        ' Goes through cSPI, so reporting an error before an instance is set creates the default
        ' instance, along with its message box.
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, 0, 0, Exception, Suffix)
        Dim lErr As SPIException = cSPI.SPI_ThreadException
        If lErr.ErrNumber <> 0 Then
        End If
    End Sub
    Friend Sub SPI_AssertNotify(ByVal Exception As Exception, Optional ByVal Desc As String = "", _
        Optional ByVal Suffix As String = "", Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, 0, 0, Exception, Suffix)
        Dim lErr As SPIException = cSPI.SPI_ThreadException
        If lErr.ErrNumber <> 0 Then
        End If
        ' After attaching the error, shows it through SPI_DebugNotify with the chosen icon.
        cSPI.SPI_DebugNotify("", OptIcon, False)
    End Sub
#End Region

    Public ReadOnly Property AppPath() As String
        Get
            ' Uses whichever SPICommon cSPI returns, creating the default one if none exists yet.
            Return AppPath(cSPI)
        End Get
    End Property
    Private m_AppPath As String
    Public ReadOnly Property AppPath(ByVal clsSPI As SPICommon) As String
        Get
            ' Static, so the path is computed once per process. Later calls return the first
            ' result even when they pass a different SPICommon.
            Static HaveAppPath As Boolean = False
            If Not HaveAppPath Then
                ' The flag is set before the lookup, so the lookup never runs twice, even if it
                ' throws. In that case later calls return the unset m_AppPath.
                HaveAppPath = True
                m_AppPath = clsSPI.SPI_GetAppPath()
                ' our current appPath is location of exe file. For test purposes this will always be 
                ' under \spi directory. This also means that for test purposes databases will be under
                ' \spi directories (inspite of being under evriNor6 directory for released versions)
                ' It also means there is no need to increment our version every time we run a test
                ' but we do need to increment the version before release. 
                If clsSPI.DebugMode Then
                    ' In debug mode, the path from SPI_GetAppPath is replaced by a fixed
                    ' development folder chosen by product id. For other products, the choice
                    ' depends on whether the current directory's name contains a given folder
                    ' name.
                    Select Case clsSPI.SPI_ProductId
                        Case SPICommon.ProductIds.AgentSetSLS, SPICommon.ProductIds.AgentSetSLH
                            m_AppPath = "c:\SourceSafe\SyncLockStatus\NextRelease\"
                        Case SPICommon.ProductIds.AgentSetSS70, SPICommon.ProductIds.AgentSetSS70Ent, _
                             SPICommon.ProductIds.SQLGrabber
                            m_AppPath = "c:\SourceSafe\EvriNor 7\NextRelease\"
                        Case Else
                            If Directory.GetCurrentDirectory.Contains("EvriNor 7") Then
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
