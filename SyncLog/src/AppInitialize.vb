' Starts the log viewer by building the shared database and sync helper objects, setting the main
' window's icon and title, and then handing control to ProcessCommandLine. ProcessCommandLine
' parses the switches, starts tracing, saves connection info, opens the database and optionally
' checks its GUID. Only if all of that succeeds does AppInit load sync options, apply the tracing
' settings and restore the window size from the current user's registry Options key. The two
' methods share cSPI, cAdoNet, cSyncDBAccess, cSyncCommon, ExecId and MainLogForm, plus the
' m_paramTraceWrap field, which parsing sets and AppInit reads. Any failure leaves AppInit
' returning False and closes the database connection.
Option Strict On
Option Explicit On 

Imports SPICommonLib.SPILibrary.DLBSPICnst
Imports SPICommonLib.SPILibrary.DLBSPIString
Imports SyncCommonLib.SyncCommon
Imports SyncLog.MSPISyncJobLog
Imports System.IO
Imports System.Resources

Friend Class AppInitialize

    Private Const ModuleName As String = "AppInitialize"

    ''' <summary>
    ''' Set only by the "/TW" switch, which parses as optsw "/T" with value "W". AppInit reads it
    ''' later so that a wrapped trace started from the command line is not stopped when the
    ''' user-interface trace option is off.
    ''' </summary>
    Private m_paramTraceWrap As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only when command-line processing succeeds and every option step after it
    ''' completes. The SPI_RoutinePush and SPI_RoutinePop calls bracket the work, with lE passed
    ''' from one to the other.
    ''' </summary>
    Public Function AppInit() As Boolean

        Dim key As Microsoft.Win32.RegistryKey = Nothing
        AppInit = False

        Try
            Dim lE As Integer
            lE = cSPI.SPI_RoutinePush("AppInitialize.AppInit", -2)

            ' Created in dependency order, because each constructor takes the objects built before
            ' it: cAdoNet is needed by cSyncDBAccess, and both are needed by cSyncCommon.
            cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)

            cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, cAdoNet)

            cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True, cSyncDBAccess)

            cSyncDBAccess.ReadOEMxml()

            ' Built before ProcessCommandLine and before the registry lookup below, both of which
            ' depend on cSPI being set up.
            cSPI.ProductRegBaseKey = "Software\BravaDor\" & cSPI.ProductName

            ' Default of -1, replaced only when a numeric "/X" switch is given.
            ExecId = -1

            Dim resources As ResourceManager
            ' The resource base name is the assembly name plus ".SPIResources". For example, an
            ' assembly named SyncLog reads SyncLog.SPIResources.
            resources = New ResourceManager(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SPIResources", System.Reflection.Assembly.GetExecutingAssembly)

            MainLogForm.Icon = CType(resources.GetObject("SyncLog"), System.Drawing.Icon)

            cSyncCommon.SetHelpNamespace()

            MainLogForm.Text = String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG3998), cSPI.ProductName)

            ' Everything in this block runs only after the switches are valid, the database has
            ' opened and any given GUID has matched.
            If ProcessCommandLine() Then

                cSyncCommon.SyncOptionsGet()

                Dim doTraceWrap As Boolean = cSyncCommon.SyncControlValueGet("TraceWrap", False, #1/1/1900#)
                ' The stored WinLogLevel value is cast straight to EventSeverity, so it must be a
                ' value that enum can hold.
                cSyncCommon.NTLogLevel = CType(cSyncCommon.SyncControlValueGet("WinLogLevel", 50, #1/1/1900#), SPICommonLib.SPICommon.EventSeverity)

                ' The folder is replaced only when no log is open yet, so a log already opened by
                ' a command-line trace keeps the "/P" folder.
                If Not cSPI.cSPILog.LogIsOpen Then
                    cSPI.cSPILog.LogFolder = cSyncCommon.OptUITraceFolder
                End If

                ' When UI tracing is on, the log is started with a wrap size of 1000 if the
                ' TraceWrap control value is set, otherwise with 0. When UI tracing is off, a log
                ' that is active but not open is stopped, unless "/TW" asked for a wrapped trace.
                If cSyncCommon.OptTraceUserInterface Then
                    If doTraceWrap Then
                        cSPI.cSPILog.LogStart(True, True, 1000)
                    Else
                        cSPI.cSPILog.LogStart(True, True, 0)
                    End If
                Else
                    If (cSPI.cSPILog.LogIsActive AndAlso Not cSPI.cSPILog.LogIsOpen) AndAlso Not m_paramTraceWrap Then
                        cSPI.cSPILog.LogStop()
                    End If
                End If

                'Try reading the location of the forms 
                key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Options", True)

                ' The key is opened writable. On a first run it is created, and if creation fails
                ' the raised error goes to the Catch block, leaving AppInit False.
                If (key Is Nothing) Then
                    'Initially the key will not exist.. 
                    key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Options")
                    If key Is Nothing Then
                        cSPI.SPI_ErrAttach(1010, SPI_Msg(SPIMsgManager.MsgId.MSG2872) & _
                                                        cSPI.ProductRegBaseKey & "\Options", True, False, -1, False, Nothing, Nothing, Nothing, "")
                        cSPI.SPI_ErrRaise()
                    End If
                End If

                ' Set the form size 
                MainLogForm.Width = CType(key.GetValue("LogWidth", MainLogForm.Width), Integer)
                MainLogForm.Height = CType(key.GetValue("LogHeight", MainLogForm.Height), Integer)

                cSyncDBAccess.Tables.EnforceConstraints = False

                AppInit = True
            End If

            ' Covers the path where ProcessCommandLine returned False, so a connection left open
            ' is closed before startup is abandoned.
            If Not AppInit Then
                If cAdoNet IsNot Nothing Then
                    cAdoNet.CloseDB(False)
                End If
            End If

            ' Setting key to Nothing here stops the Finally block from closing it a second time.
            If Not (key Is Nothing) Then
                key.Close()
                key = Nothing
            End If

            cSPI.SPI_RoutinePop(lE)

        Catch ex As Exception
            ' The exception is attached and shown as critical. AppInit is still False at this
            ' point, so the connection is closed.
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
            If Not AppInit AndAlso cAdoNet IsNot Nothing Then
                cAdoNet.CloseDB(False)
            End If

        Finally
            If Not (key Is Nothing) Then
                key.Close()
                key = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the switches from Command(). Each token is split into an upper-cased two-character
    ''' switch and the text after it, and every problem is collected in message rather than stopping
    ''' the loop. Any collected problem stops startup before connection info is saved. Returns True
    ''' only after the database opens and any "/G" GUID matches.
    ''' </summary>
    Private Function ProcessCommandLine() As Boolean

        Dim doTraceWrap As Boolean
        Dim lE As Integer
        Dim cmdline As String
        Dim message As New System.Text.StringBuilder(512)

        Dim jetPath As String
        Dim sqlDatabase As String
        Dim sqlInstance As String
        Dim databaseGuid As String
        Dim logFolder As String = ""

        jetPath = ""
        sqlDatabase = ""
        sqlInstance = ""
        databaseGuid = ""
        logFolder = ""

        ProcessCommandLine = False

        Try
            lE = cSPI.SPI_RoutinePush("AppInitialize.ProcessCommandLine", -2)

            cmdline = Command()

            ' The loop ends only when cmdline is empty, so it depends on each
            ' SPI_ParseDelimitedString call taking the returned token off cmdline.
            While Len(cmdline) <> 0
                Dim opt As String
                Dim optsw As String
                Dim value As String

                opt = Trim(cSPI.SPI_ParseDelimitedString(cmdline, " "))

                If Len(opt) <> 0 Then

                    ' The value is attached to the switch with no space between them. For example,
                    ' "/x12" gives optsw "/X" with value "12", "/tw" gives "/T" with "w", and "/?"
                    ' gives an empty value.
                    optsw = UCase(Left(opt, 2))

                    If Len(opt) > 2 Then
                        value = Trim(cSPI.SPI_ParseDelimitedString(Mid(opt, 3), " "))
                    Else
                        value = ""
                    End If

                    Select Case optsw

                        ' Shows the usage text and leaves with Exit Try, skipping the error check.
                        ' The function then returns False, so the viewer does not start.
                        Case "/?"

                            With message
                                .Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2810), cSPI.SPI_ProgramName))
                                .Append(vbNewLine)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2831))
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2811))
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2812))
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2813))
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2814))
                                .Append(vbNewLine)
                                .Append(vbNewLine)

                                .Append("/?")
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2815))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2816))
                                .Append(vbNewLine)
                                .Append("/T")
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2817))
                                .Append(vbNewLine)
                                .Append("/TW")
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2820))
                                .Append(vbNewLine)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG3630))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2822))
                                .Append(vbNewLine)
                                .Append(vbNewLine)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2829))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2833))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2834))
                                .Append(vbNewLine)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2830))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2835))
                                .Append(vbNewLine)
                                .Append("/I""Sql Server Name\Instance Name"" used only if /D is specified. ")
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2837))
                                .Append(vbNewLine)
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPI_Msg(SPIMsgManager.MsgId.MSG2824))
                                .Append(vbNewLine)
                                .Append(vbNewLine)
                            End With

                            cSPI.SPIMsgBox(message.ToString, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Try

                        Case "/C"

                            ' An unknown culture name throws here. It is caught locally, and the
                            ' text appended to message later blocks startup.
                            Try
                                Dim objCI As New System.Globalization.CultureInfo(value)
                                System.Threading.Thread.CurrentThread.CurrentUICulture = objCI
                            Catch ex As Exception
                                message.Append("Unable to set culture to ")
                                message.Append(value)
                                message.Append(". ")
                                message.Append(SPICommonLib.SPIException.SPI_ExceptionMessage(ex))
                            End Try

                        Case "/T"

                            ' "/TW" sets the field, a bare "/T" sets the local doTraceWrap, and
                            ' anything else, such as "/TX", is reported as an invalid value.
                            If UCase(value) = "W" Then
                                m_paramTraceWrap = True
                            ElseIf Len(value) = 0 Then
                                doTraceWrap = True
                            Else
                                message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2825), optsw, value))
                                message.Append(vbNewLine)
                            End If

                        Case "/X"
                            ' IsNumeric passes values that CInt cannot hold. For example,
                            ' "99999999999" overflows in CInt, and the outer Catch then makes the
                            ' function return False.
                            If IsNumeric(value) Then
                                ExecId = CInt(value)
                            Else
                                message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG3631), optsw))
                                message.Append(vbNewLine)
                            End If

                        ' "/J" and "/D" exclude each other, and repeating either is reported as a
                        ' duplicate. "/J" accepts an empty value, while "/D" requires one.
                        Case "/J"
                            If Len(jetPath) > 0 Then
                                message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2838), optsw))
                                message.Append(vbNewLine)
                            ElseIf Len(sqlDatabase) > 0 Then
                                message.Append(SPI_Msg(SPIMsgManager.MsgId.MSG2839))
                                message.Append(vbNewLine)
                            Else
                                jetPath = value
                            End If

                        Case "/G"
                            ' The duplicate checks test Len > 0, so a first occurrence with an
                            ' empty value does not count. For example, "/G" followed by "/Gabc"
                            ' keeps "abc".
                            If Len(databaseGuid) > 0 Then
                                message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2838), optsw))
                                message.Append(vbNewLine)
                            Else
                                databaseGuid = value
                            End If

                        Case "/D"
                            If Len(sqlDatabase) > 0 Then
                                message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2838), optsw))
                                message.Append(vbNewLine)
                            ElseIf Len(jetPath) > 0 Then
                                message.Append(SPI_Msg(SPIMsgManager.MsgId.MSG2839))
                                message.Append(vbNewLine)
                            ElseIf Len(value) = 0 Then
                                message.Append(SPI_Msg(SPIMsgManager.MsgId.MSG2840))
                                message.Append(vbNewLine)
                            Else
                                sqlDatabase = value
                            End If

                        Case "/I"
                            If Len(sqlInstance) > 0 Then
                                message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2838), optsw))
                                message.Append(vbNewLine)
                            Else
                                sqlInstance = value
                            End If

                        Case "/P"
                            If Len(logFolder) > 0 Then
                                message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2838), optsw))
                                message.Append(vbNewLine)
                            Else
                                logFolder = value
                            End If

                        Case Else

                            ' Reports the whole token, not only the two-character switch.
                            message.Append(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2841), opt))
                            message.Append(vbNewLine)

                    End Select

                End If

            End While

            ' Applied after the loop, so "/P" takes effect whatever its position among the
            ' switches. The folder is assigned even when it is empty.
            cSPI.cSPILog.LogFolder = logFolder

            ' "/TW" takes precedence: if both "/TW" and "/T" appear, the log starts with wrap size
            ' 1000.
            If m_paramTraceWrap Then
                cSPI.cSPILog.LogStart(True, True, 1000)
            Else
                If doTraceWrap Then
                    cSPI.cSPILog.LogStart(True, True, 0)
                End If
            End If

            '-- Were there any invalid parameters on the 
            '-- command line?
            If message.Length > 0 Then
                Err.Clear()
                cSPI.SPI_DebugNotify(message.ToString, MsgBoxStyle.Exclamation, True)
                Exit Try
            End If

            ' The strings may be empty. IsJet and JetPath are read back from cAdoNet afterwards,
            ' so the missing-file check sees the path cAdoNet will actually use.
            cAdoNet.SaveConnectionInfo(jetPath, sqlInstance, sqlDatabase)

            If cAdoNet.IsJet Then
                If Not File.Exists(cAdoNet.JetPath) Then
                    cSPI.SPIMsgBox(SPI_Msg(SPIMsgManager.MsgId.MSG3740) & _
                    SPI_Msg(SPIMsgManager.MsgId.MSG3741) & _
                    ControlChars.NewLine & String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG3742), cAdoNet.JetPath), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                    Exit Try
                End If
            End If

            Dim ecode As Integer

            ecode = cAdoNet.OpenDatabase("", False, True)

            ' Any non-zero code counts as failure. The library error is cleared and a general
            ' message naming the product is shown instead.
            If (ecode <> 0) Then
                cSPI.SPI_ErrClear()

                cSPI.SPI_DebugNotify(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG2827), cSPI.ProductName), MsgBoxStyle.Exclamation, True)
                Exit Try
            End If

            '-- Verify the databases match if a Database GUID has been passed
            If Len(databaseGuid) > 0 Then
                ' Requires an exact string match with the GUID read from the opened database. A
                ' mismatch returns False even though the database is open.
                If databaseGuid <> cSyncCommon.GetDatabaseGUID(False) Then
                    cSPI.SPI_DebugNotify(String.Format(SPI_Msg(SPIMsgManager.MsgId.MSG3743), databaseGuid) & SPI_Msg(SPIMsgManager.MsgId.MSG3744), MsgBoxStyle.Exclamation, True)
                    Exit Try
                End If
            End If

            ProcessCommandLine = True

        Catch ex As Exception
            ' Any unexpected exception, including a CInt overflow from "/X", ends here and leaves
            ' the function returning False.
            SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)

        End Try

        ' Placed outside the Try block so it also runs after each Exit Try and after the Catch.
        cSPI.SPI_RoutinePop(lE)
    End Function
End Class
