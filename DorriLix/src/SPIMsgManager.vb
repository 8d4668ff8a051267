Option Explicit On
Option Compare Binary

''' <summary>
''' Initialize the default SPICommonLib instance for SPIMsg application
''' Module aware code can reference cSPI without causing it to be recreated
''' with GetType(SPICommon) or other objects implementing Sub New that references
''' cSPI
''' </summary>
Module SPIMsgManager

    Private m_cSPI As SPICommonLib.SPICommon
    Private m_TextResourceMgr As Resources.ResourceManager
    Private m_LockTextResourceMgr As Object = New Object
    Private m_SPI_MsgEnabled As Boolean
    Private m_EnglishCultureInfo As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")
    Private m_DefaultTransactionTimeout As System.TimeSpan


    ''' <summary>
    ''' Gets an instance of the shared SPICommonLib.SPICommon object
    ''' </summary>
    ''' <value>The c SPI.</value>
    ''' <remarks>
    ''' 'First module that calls SPIMsgManager.cSPI will type shared cSPI as SPICommonLib.SPICommon 
    ''' and create this instance of cSPI
    ''' </remarks>
    Friend Property cSPI() As SPICommonLib.SPICommon
        Get
            ' Reaching this branch means no caller set cSPI first. A default instance is
            ' built, and the message box with the stack trace shows where the first use came
            ' from.
            If m_cSPI Is Nothing Then
                m_cSPI = New SPICommonLib.SPICommon("SPI", Nothing, SPI_ProductVersion(), SPI_AssemblyVersion(), False, Nothing)
                m_cSPI.SPIMsgBox("Default instance of SPICommon created. " & vbCrLf & Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If

            Return m_cSPI

        End Get
        Set(ByVal Value As SPICommonLib.SPICommon)
            ' Nothing is always accepted and clears the instance. A non-null value is taken
            ' only when none is held. Replacing one instance with another therefore needs a
            ' Nothing assignment in between, or the change is refused with a message box.
            If (Value Is Nothing) OrElse (m_cSPI Is Nothing) Then
                m_cSPI = Value
            ElseIf Value Is m_cSPI Then
            Else
                m_cSPI.SPIMsgBox(String.Format("Attempt to change instance of SPICommon from Instance={0} to {1} ignored. ", _
                            m_cSPI.AssemblyVersion, Value.AssemblyVersion) & vbCrLf & Environment.StackTrace, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if shared SPICommon object has been created for this assembly instance
    ''' </summary>
    Friend ReadOnly Property IsSPICommonInitialized() As Boolean
        Get
            ' Reads the field directly so that checking does not create the default instance.
            Return m_cSPI IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' Gets  the resource manager for literal string constants
    ''' </summary>
    ''' <param name="ForceInit">if set to <c>true</c> [force init].</param>
    Friend ReadOnly Property TextResourceMgr(Optional ByVal ForceInit As Boolean = False) As Resources.ResourceManager
        Get
            Dim strEventName As String
            Static FirstTime As Boolean
            ' Once the first lookup has run, later calls return the cached manager, even when
            ' it is Nothing. ForceInit clears the cache and rescans the manifest. The early
            ' Return inside SyncLock still releases the lock.
            SyncLock m_LockTextResourceMgr
                If FirstTime Then
                    If ForceInit Then
                        m_TextResourceMgr = Nothing
                    Else
                        Return m_TextResourceMgr
                    End If
                End If
                FirstTime = True

                If m_TextResourceMgr Is Nothing Then
                    For Each strLogName As String In System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceNames()
                        ' The match ignores case, and the first manifest resource ending in
                        ' .spitext.resources wins.
                        If strLogName.ToLower.EndsWith(".spitext.resources") Then
                            ' Drops the 10-character ".resources" suffix to get the base name,
                            ' e.g. "DorriLix.SPIText.resources" becomes "DorriLix.SPIText".
                            m_TextResourceMgr = New System.Resources.ResourceManager(strLogName.Substring(0, strLogName.Length - 10), System.Reflection.Assembly.GetExecutingAssembly)
                            Exit For
                        End If
                    Next
                End If

            End SyncLock

            strEventName = SPI_Msg("xlxll")

            Return m_TextResourceMgr


        End Get
    End Property

    ''' <summary>
    ''' Returns true if Assembly SPIText.resource exists
    ''' </summary>
    ''' <value>
    ''' Must be set to True by first assembly that calls SPI_Msg and has found the SPIText.Resource
    ''' assembly.  Once cleared no subsequent SPI_Msg calls will fund the named resource 
    ''' disabling future lookups and improving performance of SPI_Msg if resources 
    ''' are not transalated or assembly events logged
    ''' </value>
    Friend Property SPI_MsgEnabled() As Boolean
        Get
            ' Reading this property runs the resource lookup. When no text resource exists, it
            ' reports False whatever value was last set.
            If TextResourceMgr Is Nothing Then
                m_SPI_MsgEnabled = False
            End If
            Return m_SPI_MsgEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_SPI_MsgEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a literal string for key specified.  Literal must be assigned to a 
    ''' String datatype. 
    ''' </summary>
    ''' <remarks>
    ''' Must call only from an assembly that initially found SPIText.Resources assembly
    ''' and has resource aware code
    ''' </remarks>
    ''' <example>
    ''' To retrieve a literal string Dim strValueName as String =SPI_Msg("service_start") 
    ''' Purpose is for customization of literal strings and for multilingual support
    ''' Must translate *_{LanguageTwoLetter}.resource file using a text manager application
    ''' </example>
    Friend Function SPI_Msg(ByVal Key As String) As String
        ' Never returns Nothing and never throws. A missing key or any failure yields
        ' "Undefined Msg: " followed by the key.
        Try
            SPI_Msg = TextResourceMgr.GetString(Key)
            If SPI_Msg Is Nothing Then
                SPI_Msg = "Undefined Msg: " & Key
            Else
                ' Under a non-English UI culture, the English text for the same key is logged
                ' next to the lookup. m_cSPI is used instead of cSPI so that logging never
                ' creates the default instance.
                If System.Globalization.CultureInfo.CurrentUICulture.Name <> m_EnglishCultureInfo.Name Then
                    If Not m_cSPI Is Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                        m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & TextResourceMgr.GetString(Key, m_EnglishCultureInfo), True, True)
                    End If
                End If
            End If
        Catch mfe As System.Resources.MissingManifestResourceException
            ' A missing resource manifest disables further lookups through SPI_MsgEnabled.
            ' Other errors are logged only.
            SPI_AssertErrAttach(mfe)
            SPI_MsgEnabled = False
            Return "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Return "Undefined Msg: " & Key
        End Try
    End Function

    ''' <summary>
    ''' Returns a specific translated literal string for key specified and Culture Info.  
    ''' Literal must be assigned to a String datatype.
    ''' </summary>
    ''' <example>To retrieve a literal string Dim cultureInfo as new CultureInfo("es") dim
    ''' strValueName as String =SPI_Msg("service_start", cultureInfo)  
    ''' Purpose is for customization of literal strings and for multilingual support
    ''' Must translate *_{LanguageTwoLetter}.resource file using a text manager application</example>
    ''' <param name="CultureInfo">Pass new CultureInfo("lang-region") or CultureInfo("lang")</param>
    Friend Function SPI_Msg(ByVal Key As String, ByVal CultureInfo As System.Globalization.CultureInfo) As String
        Try
            ' Like the single-argument overload, but it uses the given culture instead of
            ' CurrentUICulture to decide whether the English text is logged.
            SPI_Msg = TextResourceMgr.GetString(Key, CultureInfo)
            If SPI_Msg Is Nothing Then
                SPI_Msg = "Undefined Msg: " & Key
            Else
                If CultureInfo.Name <> m_EnglishCultureInfo.Name Then
                    If Not m_cSPI Is Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                        m_cSPI.cSPILog.InsertMsg("SPI_Msg " & Key & "=" & TextResourceMgr.GetString(Key, m_EnglishCultureInfo), True, True)
                    End If
                End If
            End If
        Catch mfe As System.Resources.MissingManifestResourceException
            SPI_AssertErrAttach(mfe)
            SPI_MsgEnabled = False
            Return "Undefined Msg: " & Key
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            Return "Undefined Msg: " & Key
        End Try
    End Function

    ''' <summary>
    ''' Returns a String Message formatted with message template with MsgNumber and Inserts 
    ''' if specified
    ''' </summary>
    ''' <param name="MsgNumber">Must be an integer within the SPI-SPICommon Range 500-599</param>
    ''' <param name="Inserts">An array of string values to be inserted into the Message</param>
    ''' <example> Dim strMsg as String = SPI_Msg(501, "servername", "program name")</example>
    ''' <remarks>
    ''' Updates either the text manager application translation file: *_{LanguageTwoLetter}.resource
    ''' or the *_templates.resource file manually. Must maintain consistancy with templates 
    ''' and inserts in all translations.  Translations are not logged.
    ''' Translations based on the user CurrentUICulture and inserts formatted
    ''' accordingly.
    ''' Assembly events are logged using IDs with template in current language and inserts formatted
    ''' for English (USA).   SPIEventCodesEn.resource file contains en-US templates and UI Culture
    ''' SPIEventCodes_{LanguageTwoLetter}.resource contains translated templates and UI culture
    ''' </remarks>
    Friend Function SPI_Msg(ByVal MsgNumber As Integer, ByVal ParamArray Inserts() As String) As String
        Dim strTranslatedTemplate As String = ""
        Dim strEnglishTemplte As String = ""
        Try
            Try
                ' strEnglishTemplte receives the text for CurrentUICulture.
                ' strTranslatedTemplate receives the English text, prefixed for the log, and
                ' is filled only under a non-English UI culture.
                strEnglishTemplte = TextResourceMgr.GetString(MsgNumber.ToString)
                If strEnglishTemplte Is Nothing Then
                    strEnglishTemplte = "Undefined Msg: " & MsgNumber.ToString
                ElseIf System.Globalization.CultureInfo.CurrentUICulture.Name <> m_EnglishCultureInfo.Name Then
                    strTranslatedTemplate = "SPI_Msg " & MsgNumber.ToString & "=" & _
                        TextResourceMgr.GetString(MsgNumber.ToString, m_EnglishCultureInfo)
                End If

                ' A template containing "{" is formatted. Otherwise the inserts are appended
                ' with spaces. For example, "Server {0} stopped" with "A" gives "Server A
                ' stopped", and "Stopped" with "A", "B" gives "Stopped A B".
                If Inserts.Length > 0 Then
                    If strEnglishTemplte.IndexOf("{"c) >= 0 Then
                        strEnglishTemplte = String.Format(strEnglishTemplte, Inserts)
                        If Len(strTranslatedTemplate) > 0 Then
                            strTranslatedTemplate = String.Format(strTranslatedTemplate, Inserts)
                        End If
                    Else
                        strEnglishTemplte = strEnglishTemplte & " " & Join(Inserts, " ")
                        If Len(strTranslatedTemplate) > 0 Then
                            strTranslatedTemplate = strTranslatedTemplate & " " & Join(Inserts, " ")
                        End If
                    End If
                End If

            Catch fe As System.FormatException
                ' If String.Format rejects the template, each "{n}" is replaced literally in
                ' turn, so a template with stray braces still receives its numbered inserts.
                Dim strTemp As String
                Dim iInsertNum As Integer = 0
                Dim strInserts As String = ""
                Dim strTranslatedInserts As String = ""
                For Each strItem As String In Inserts
                    strTemp = Replace(strEnglishTemplte, "{" & iInsertNum & "}", strItem)
                    If strTemp = strEnglishTemplte Then
                        strInserts = strInserts & " " & strItem
                    Else
                        strEnglishTemplte = strTemp
                    End If
                    If Len(strTranslatedTemplate) > 0 Then
                        strTemp = Replace(strTranslatedTemplate, "{" & iInsertNum & "}", strItem)
                        If strTemp = strTranslatedTemplate Then
                            strTranslatedInserts = strTranslatedInserts & " " & strItem
                        Else
                            strTranslatedTemplate = strTemp
                        End If
                    End If
                    iInsertNum += 1
                Next
                strEnglishTemplte = strEnglishTemplte & strInserts

                If Len(strTranslatedTemplate) > 0 Then
                    strTranslatedTemplate = strTranslatedTemplate & strTranslatedInserts
                End If

            Catch mfe As System.Resources.MissingManifestResourceException
                SPI_AssertErrAttach(mfe)
                SPI_MsgEnabled = False
                strEnglishTemplte = "Undefined Msg: " & MsgNumber.ToString
            Catch ex As Exception
                SPI_AssertErrAttach(ex)
                strEnglishTemplte = "Undefined Msg: " & MsgNumber.ToString
            End Try
        Finally
            ' The English log line is written even when formatting failed, because this runs
            ' in Finally.
            If Len(strTranslatedTemplate) > 0 Then
                If Not m_cSPI Is Nothing AndAlso m_cSPI.cSPILog.LogIsActive Then
                    m_cSPI.cSPILog.InsertMsg(strTranslatedTemplate, True, True)
                End If
            End If

        End Try
        Return strEnglishTemplte
    End Function

    ''' <summary>
    ''' Returns true if the token supplied matches the public key of the assembly executing
    ''' </summary>
    ''' <param name="Token">Either use the value of the authenticode stored within the assembly
    ''' Or compute the value using SPITOKEN utility. </param>
    ''' <param name="RaiseError">Default is true.  If RaiseError is true 
    ''' An error is raised if the value does not match</param>
    Friend Function SPI_MsgToken(ByVal Token As Long, Optional ByVal RaiseError As Boolean = True) As Boolean
        Dim longToken As Long
        Dim bytePublicKey() As Byte
        '  Validate a token of the assembly in which the Module resides.
        bytePublicKey = System.Reflection.Assembly.GetExecutingAssembly.GetName.GetPublicKeyToken()
        ' Build the 8 byte token from the public key token of the assembly
        longToken = (longToken << 8) Or bytePublicKey(0)
        longToken = (longToken << 8) Or bytePublicKey(1)
        longToken = (longToken << 8) Or bytePublicKey(2)
        longToken = (longToken << 8) Or bytePublicKey(3)
        longToken = (longToken << 8) Or bytePublicKey(4)
        longToken = (longToken << 8) Or bytePublicKey(5)
        longToken = (longToken << 8) Or bytePublicKey(6)
        longToken = (longToken << 8) Or bytePublicKey(7)

        If longToken <> Token Then
            If RaiseError Then
                Throw New ApplicationException("Assembly has invalid signature. ")
            End If
            Return False
        Else
            TrapSkipVerifications()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Trap if verification of code using skip verification key reg 
    ''' HKey_Local_Machine\SoftWare\Microsoft\StrongName\Verification
    ''' </summary>
    Private Sub TrapSkipVerifications()
        ' If the key is missing or has no subkeys, nothing is checked.
        Dim mwverification As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\StrongName\Verification", False)
        ' verify that referenced assemblies are not exempt from verification
        If Not mwverification Is Nothing Then
            Try
            Dim strKey As String
            Dim al As ArrayList
            If mwverification.SubKeyCount = 0 Then
                ' Cannot skip verifications without a SubKey
                Return
            End If

            al = New ArrayList
            For Each strKey In mwverification.GetSubKeyNames
                ' Keeps the text before the first comma of each subkey name, e.g.
                ' "MyLib,0123abcd" becomes "MyLib", to compare against referenced assembly
                ' simple names.
                al.Add(strKey.Split(","c)(0))
            Next

            ' Make sure that the referenced assemblies are verified.
            Dim aiSPI As System.Reflection.AssemblyName
            For Each aiSPI In System.Reflection.Assembly.GetExecutingAssembly().GetReferencedAssemblies()
                If al.Contains(aiSPI.Name) Then
                    Throw New ApplicationException("Skip verification is not allowed on dependent assemblies. ")
                End If
            Next
            Finally
                mwverification.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the product version of the assembly
    ''' </summary>
    ''' <remarks>
    ''' If the exception is thrown in the InitializeApp routine in the Application Enviornment
    ''' Check the post build event to ensure that the SPICommon.exe does not have a file encoding 
    ''' with a generated AssembyInfo.vb file
    ''' </remarks>
    Friend Function SPI_ProductVersion() As String
        Try
            ' Returns the file's ProductVersion from its version resource, not the
            ' AssemblyName version.
            SPI_ProductVersion = FileVersionInfo.GetVersionInfo _
                (System.Reflection.Assembly.GetExecutingAssembly.Location).ProductVersion
        Catch ex As Exception
            ' The cSPI getter calls this function before it assigns m_cSPI. Using m_cSPI here
            ' keeps a failure from starting a second default construction.
            If Not m_cSPI Is Nothing Then
                m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, Nothing, Nothing, ex, "")
            End If
            Return SPI_Msg(112)
        End Try


    End Function

    ''' <summary>
    ''' Returns the version of the current assembly
    ''' </summary>
    ''' <remarks>
    ''' If the exception is thrown in the InitializeApp routine in the Application Enviornment
    ''' Check the post build event to ensure that the SPICommon.exe does not have a file encoding 
    ''' with a generated AssembyInfo.vb file
    ''' </remarks>
    Friend Function SPI_AssemblyVersion() As String
        Try
            ' Returns the FileVersion from the version resource, not the assembly identity
            ' version.
            SPI_AssemblyVersion = FileVersionInfo.GetVersionInfo _
                (System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
        Catch ex As Exception
            If Not m_cSPI Is Nothing Then
                m_cSPI.SPI_ErrAttach(0, "", True, False, -1, False, Nothing, Nothing, ex, "")
            End If
            Return SPI_Msg(112)
        End Try
    End Function

    ''' <summary>
    ''' Attaches the exception and continues processing.  
    ''' </summary>
    ''' <param name="Exception">Prior to this call the exception would have been displayed to the user
    ''' This version will silently log the error and continue processing </param>
    ''' <param name="Desc">Optional description that may be helpful in interpreting the error
    ''' Do not incorporate any member or public variables.  Use string template for Desc.</param>
    ''' <param name="Suffix">Optional suffix that will be concattenated to the Description</param>
    ''' <remarks>To log the error after the code executes to a specific point, Use the m_cSPI.SPI_ErrPost routine</remarks>
    Friend Sub SPI_AssertErrAttach(ByVal Exception As System.Exception, _
                Optional ByVal Desc As String = "", Optional ByVal Suffix As String = "")
        ' Going through cSPI creates the default instance if none was set.
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, Nothing, Nothing, Exception, Suffix)

        If cSPI.SPI_ThreadException.ErrNumber <> 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Attaches the exception and raises a user notification 
    ''' </summary>
    ''' <param name="Exception">Prior to this call the exception would have been displayed to the user
    ''' This version will silently log the error and continue processing </param>
    ''' <param name="Desc">Optional description that may be helpful in interpreting the error
    ''' Do not incorporate any member or public variables.  Use string template for Desc.</param>
    ''' <param name="Suffix">Optional suffix that will be concattenated to the Description</param>
    ''' <remarks>To log the error after the code executes to a specific point, Use the m_cSPI.SPI_ErrPost routine</remarks>
    Friend Sub SPI_AssertNotify(ByVal Exception As System.Exception, _
                Optional ByVal Desc As String = "", Optional ByVal Suffix As String = "", Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        cSPI.SPI_ErrAttach(0, Desc, True, False, -1, False, Nothing, Nothing, Exception, Suffix)

        If cSPI.SPI_ThreadException.ErrNumber <> 0 Then
        End If
        cSPI.SPI_DebugNotify("", OptIcon, False)
    End Sub


    Friend WriteOnly Property DefaultTransactionTimeout() As System.TimeSpan
        Set(ByVal Value As System.TimeSpan)
            m_DefaultTransactionTimeout = Value
        End Set
    End Property

    ''' <summary>
    ''' Get the application path for the current assembly
    ''' </summary>
    Public ReadOnly Property AppPath() As String
        Get
            ' Using cSPI here creates the default instance if none was set.
            Return AppPath(cSPI)
        End Get
    End Property

    ''' <summary>
    ''' Get the application path for the current assembly based on requesting product in trace mode
    ''' </summary>
    ''' <param name="clsSPI">cSPI of the current assembly</param>
    ''' <remarks>Note when sharing workspaces, the product root is dependent on the product</remarks>
    Public ReadOnly Property AppPath(ByVal clsSPI As SPICommonLib.SPICommon) As String
        Get
            ' The path is computed once per process, so the first caller's clsSPI decides it
            ' and later arguments are ignored.
            Static m_AppPath As String
            If Len(m_AppPath) = 0 Then
                m_AppPath = clsSPI.SPI_GetAppPath(True)
                ' In debug mode the installed path is replaced by a fixed source-tree path
                ' chosen by product id, or by the current directory name for other products.
                If clsSPI.DebugMode Then
                    Select Case clsSPI.SPI_ProductId
                        Case SPICommonLib.SPICommon.ProductIds.SyncLockStatus, SPICommonLib.SPICommon.ProductIds.SyncLockStatus82
                            m_AppPath = "c:\SourceSafe\SyncLockStatus\NextRelease\"
                        Case SPICommonLib.SPICommon.ProductIds.EvriNor, SPICommonLib.SPICommon.ProductIds.EvriNorWeb82, SPICommonLib.SPICommon.ProductIds.EvriNorCE72, SPICommonLib.SPICommon.ProductIds.EvriNor82
                            m_AppPath = "c:\SourceSafe\EvriNor 7\NextRelease\"
                        Case Else
                            If System.IO.Directory.GetCurrentDirectory.Contains("EvriNor 7") Then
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
