' Builds the shared database and sync objects at startup, reads the command-line switches that
' choose the database, logging and UI culture, opens the database, picks a help file, and preloads
' two tables. AppInit drives the sequence and calls ProcessCommandLine, which must succeed before
' the help path and data adapters are set up. Both methods push a routine name to cSPI on entry
' and pop it on every exit path, for error reporting. The objects they share (cSPI, cAdoNet,
' cSyncDBAccess, cSyncCommon, AppPath) are not declared in this class.
Option Strict On
Option Explicit On 

Imports System.Text
Imports DorriLix.M_DorriLix
Imports System.IO
Imports SPIMsgManager
Imports SyncDBLib.SyncDBAccess
Imports SPIDBLib.SPIAdoNet
Imports SPICommonLib

Friend Class AppInitialize

    Const ModuleName As String = "AppInitialize"


    ''' <summary>
    ''' Returns True only when every step below completes; an early exit or an exception leaves the
    ''' default False.
    ''' </summary>
    Public Function AppInit() As Boolean

        Dim routineName As Integer

        Try

            ' The returned token must be passed back to SPI_RoutinePop, which the Finally block
            ' does on every path, including Exit Try.
            routineName = cSPI.SPI_RoutinePush(ModuleName & ".AppInit")

            ' The construction order matters: cSyncDBAccess is built from cAdoNet, and cSyncCommon
            ' is built from cSyncDBAccess.
            cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
            ' This object inherits from the SPIAdoNet Class
            cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, cAdoNet)
            ' Use the above object variable to create the cSyncCommon object
            ' This object also inherits SPIAdoNet through it's parent object (cSyncDBAccess)
            cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True, cSyncDBAccess)

            ' Parse OEM.xml if it exists
            cSyncDBAccess.ReadOEMxml()

            cSPI.ProductRegBaseKey = "Software\Fabrikam Tools\" & cSPI.ProductName

            ' A failed command line skips the help setup and the table loads, because those need
            ' the culture and open database that ProcessCommandLine sets up.
            If Not ProcessCommandLine() Then Exit Try

            ' This runs after ProcessCommandLine so that a /C switch has already changed
            ' CurrentUICulture, which picks the help file language.
            SetHelpNamespace()

            ' Each table's adapter is initialized before it is filled, and both depend on the
            ' database opened during command-line processing.
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AlertData)
            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.SmtpProfiles)

            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AlertData, False, 0)
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.SmtpProfiles, False, 0)

            AppInit = True

        Catch ex As Exception
            ' The error is attached and reported here rather than rethrown, so the caller only
            ' sees a False result.
            SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify()
        Finally
            cSPI.SPI_RoutinePop(routineName)
        End Try

    End Function


    ''' <summary>
    ''' Process Command Line Arguments
    ''' </summary>
    ''' <returns>False if necessary parameters are missing</returns>
    ''' <remarks>Passed on to Class level variable</remarks>
    Private Function ProcessCommandLine() As Boolean

        Const methodName As String = "ProcessCommandLine"

        Dim cmdLine As String
        Dim arg As String
        Dim s As StringBuilder
        Dim argVal As String
        Dim argKey As String
        Dim jet As String = ""
        Dim data As String = ""
        Dim logon As String = ""
        Dim server As String = ""
        Dim path As String = ""
        Dim routineName As Integer
        Dim verboseLogging As Boolean
        Dim interactive As Boolean
        Dim dbErr As Integer
        Dim ok As Boolean

        ' Error text from every bad switch collects in s, so all problems are reported together in
        ' one message instead of stopping at the first.
        s = New StringBuilder(512)

        Try

            ' Keep track of where we are for error reporting

            routineName = cSPI.SPI_RoutinePush(ModuleName & "." & methodName)

            cmdLine = Command()

            ' The loop ends only when cmdLine is empty, so it relies on SPI_ParseDelimitedString
            ' consuming each parsed argument from cmdLine.
            Do While Len(cmdLine) <> 0

                ' Get the next argument
                ' Parsing is slightly different for argument switch and value
                arg = Trim(cSPI.SPI_ParseDelimitedString(cmdLine))

                If Len(arg) <> 0 Then

                    ' The key is the first two characters in upper case and the rest is the value.
                    ' For example, "/tw" gives key "/T" and value "w", and "/Jc:\a.mdb" gives key
                    ' "/J" and value "c:\a.mdb".
                    argKey = UCase(Left(arg, 2))   ' Get the paramater key
                    If Len(arg) > 2 Then
                        argVal = Trim(cSPI.SPI_ParseDelimitedString(Mid(arg, 3)))
                    Else
                        argVal = ""
                    End If

                    Select Case argKey

                       ' After the usage text is shown, control jumps past logging and the
                       ' database open with ok still False, so AppInit fails.
                       Case "/?"
                            With s
                                .Append(String.Format(SPI_Msg(2810), cSPI.SPI_ProgramName))
                                .Append(vbCrLf)
                                .Append(SPI_Msg(2831))
                                .Append(SPI_Msg(2811))
                                .Append(SPI_Msg(2812))
                                .Append(SPI_Msg(2813))
                                .Append(SPI_Msg(2814))
                                .Append(vbCrLf)
                                .Append(vbCrLf)
                                .Append("/?")
                                .Append(vbTab)
                                .Append(SPI_Msg(2815))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2816))
                                .Append(vbCrLf)
                                .Append("/T")
                                .Append(vbTab)
                                .Append(SPI_Msg(2817))
                                .Append(vbCrLf)
                                .Append("/TW")
                                .Append(vbTab)
                                .Append(SPI_Msg(2820))
                                .Append(vbCrLf)
                                .Append(SPI_Msg(3630))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2822))
                                .Append(vbCrLf)
                                .Append(vbCrLf)
                                .Append(SPI_Msg(2829))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2833))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2834))
                                .Append(vbCrLf)
                                .Append(SPI_Msg(2830))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2835))
                                .Append(vbCrLf)
                                .Append("/I""Sql Server Name\Instance Name"" used only if /D is specified. ")
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2837))
                                .Append(vbCrLf)
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2824))
                                .Append(vbCrLf)
                                .Append(vbCrLf)
                            End With
                            cSPI.SPIMsgBox(s.ToString)
                            GoTo LeaveTry

                        ' Only CurrentUICulture changes, not CurrentCulture. A bad culture name is
                        ' added to s, which later stops startup.
                        Case "/C"   ' Set culture 
                            Try
                                Dim newCulture As System.Globalization.CultureInfo = _
                                                       New System.Globalization.CultureInfo(argVal)
                                System.Threading.Thread.CurrentThread.CurrentUICulture = newCulture
                            Catch ex As Exception
                                s.Append("Unable to set culture to ")
                                s.Append(argVal)
                                s.Append(". ")
                                s.Append(SPIException.SPI_ExceptionMessage(ex))
                            End Try
                        ' "/T" alone turns on interactive logging and "/TW" turns on verbose
                        ' logging. Any other value is an error. If both appear, verbose wins at
                        ' the LogStart choice below.
                        Case "/T"   ' Tracing
                            If UCase(argVal) = "W" Then
                                verboseLogging = True
                            ElseIf Len(argVal) = 0 Then
                                interactive = True
                            Else
                                s.Append(String.Format(SPI_Msg(2825), argKey, argVal))
                                s.Append(vbCrLf)
                            End If
                        ' /J and /D exclude each other. A repeat of the same switch gives message
                        ' 2838, and the other switch gives 2839. A /J with an empty value leaves
                        ' jet empty, so it neither counts as a repeat nor blocks a later /D.
                        Case "/J"   '  JET
                            If Len(jet) > 0 Then
                                s.Append(String.Format(SPI_Msg(2838), argKey))
                                s.Append(vbCrLf)
                            ElseIf Len(data) > 0 Then
                                s.Append(SPI_Msg(2839))
                                s.Append(vbCrLf)
                            Else
                                jet = argVal
                            End If
                        Case "/D"   '  SQL Server Database
                            If Len(data) > 0 Then
                                s.Append(String.Format(SPI_Msg(2838), argKey))
                                s.Append(vbCrLf)
                            ElseIf Len(jet) > 0 Then
                                s.Append(SPI_Msg(2839))
                                s.Append(vbCrLf)
                            ElseIf Len(argVal) = 0 Then
                                s.Append(SPI_Msg(2840))
                                s.Append(vbCrLf)
                            Else
                                data = argVal
                            End If
                        ' The instance goes into logon. A repeat is flagged only if the earlier /I
                        ' had a non-empty value.
                        Case "/I"   '  SQL Server Instance
                            If Len(logon) > 0 Then
                                s.Append(String.Format(SPI_Msg(2838), argKey))
                                s.Append(vbCrLf)
                            Else
                                logon = argVal
                            End If
                        Case "/P"   '  Path for Log Files (Trace)
                            If Len(path) > 0 Then
                                s.Append(String.Format(SPI_Msg(2838), argKey))
                                s.Append(vbCrLf)
                            Else
                                path = argVal
                            End If

                        ' The whole argument, not just its two-character key, goes into the
                        ' message so the user sees what was typed.
                        Case Else
                            s.Append(String.Format(SPI_Msg(2841), arg))
                            s.Append(vbCrLf)
                    End Select
                End If

            Loop

            ' The folder is set even when /P was absent, in which case it is the empty string, and
            ' it is set before any LogStart call.
            cSPI.cSPILog.LogFolder = path

            If verboseLogging Then
                cSPI.cSPILog.LogStart(True, True, 1000)
            ElseIf interactive Then
                cSPI.cSPILog.LogStart(True, True, 0)
            End If

            ' Any collected message stops startup before the database is touched. The message is
            ' shown after logging has started, so tracing covers the failure.
            If s.Length > 0 Then
                Err.Clear()
                cSPI.SPI_DebugNotify(s.ToString, MsgBoxStyle.Exclamation, True)
                GoTo LeaveTry
            End If

            ' Save the path in case we're Jet
            cAdoNet.SaveConnectionInfo(jet, logon, data)

            ' IsJet and JetPath depend on the values just passed to SaveConnectionInfo, so they
            ' must be read after that call.
            If cAdoNet.IsJet Then
                ' A missing Jet file is reported and ends startup before OpenDatabase is tried.
                If Not File.Exists(cAdoNet.JetPath) Then
                    MsgBox(SPI_Msg(3740) & SPI_Msg(3741) & vbCrLf & _
                           String.Format(SPI_Msg(3742), cAdoNet.JetPath))
                    GoTo LeaveTry
                End If
            End If

            dbErr = cAdoNet.OpenDatabase("", False, True)
            ' A non-zero result means the open failed. The pending error is cleared and a general
            ' product-named message is shown instead.
            If dbErr <> 0 Then
                cSPI.SPI_ErrClear()
                cSPI.SPI_DebugNotify(String.Format(SPI_Msg(2827), cSPI.ProductName), MsgBoxStyle.Exclamation, True)
                GoTo LeaveTry
            End If

            ok = True

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify()
        End Try

' Normal flow, every GoTo and the Catch block all reach this label, so the pop below runs once on
' every path.
LeaveTry:

        cSPI.SPI_RoutinePop(routineName)

        ' ok is True only if control reached the assignment after a successful OpenDatabase.
        Return ok

    End Function

    ''' <summary>
    ''' Picks a language-specific help file from the UI culture's two-letter language code. For
    ''' example, fr-FR gives AppPath &amp; "fr\" &amp; ProductName &amp; ".fr.chm".
    ''' </summary>
    Private Sub SetHelpNamespace()

        Dim CultureName As String
        CultureName = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.ToLower

        cSyncCommon.HelpNamespace = AppPath & CultureName & "\" & cSPI.ProductName & "." & CultureName & ".chm"

        ' If the Help file for the application does not exist, use the default
        '---------------------------------------------------------------------
        If Not File.Exists(cSyncCommon.HelpNamespace) Then
            ' The fallback path is not checked for existence.
            cSyncCommon.HelpNamespace = AppPath & cSPI.ProductName & ".chm"
        End If
    End Sub

End Class
