Imports System
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports System.Reflection
Imports SPICommonLib
Module SPIServiceUpdate

    Private NoUserInterface As Boolean = True                                                   ' no user interface (GUI or Console) if TRUE    
    Private paramComputerName As String
    Private paramUpdatePath As String
    Private paramDestPath As String
    Private SPI_ProgramName As String = "SPIServiceUpdate"                                      ' this program's name
    Private ServiceNames() As String
    ''' <summary>
    ''' One controller is reused for every service. MachineName and ServiceName are reset and
    ''' Refresh is called before each status read.
    ''' </summary>
    Private SchedCtl As New ServiceProcess.ServiceController

    Sub Main()
        ' -----------------------------------------------------------------------
        '
        ' Purpose: Stops the services, copies the updated files to the
        '          destination folder and restarts the services.
        '
        ' -----------------------------------------------------------------------
        ' change History:
        ' VER      DATE        BY          DESCRIPTION
        ' -----------------------------------------------------------------------
        ' 6.0.5074 04/21/2017              Initial release.
        ' -----------------------------------------------------------------------
        '
    Dim iCopied As Integer
        Dim bCopy As Boolean
        Dim aFilesSrc As FileInfo()
        Dim aFilesDst As FileInfo()
        Dim DestFile As String
        Dim DirSrc As DirectoryInfo
        Dim DirDst As DirectoryInfo
        Dim RetryUntil As DateTime
        Dim bEndCopy As Boolean

        cSPI = New SPICommon("EvriNor", 0, SPI_ProductVersion(), SPI_AssemblyVersion(), Not NoUserInterface, 0)   ' must call before using this object
        cSPI.cSPILog.LogFileNamePrefix = "SPIServiceUpdate"

        Try

        If ProcessCommandLine() = False Then Exit Sub
        If Not ServiceStop() Then
            ' A failed stop ends the run before any file is copied; the services already stopped
            ' are started again.
            ServiceStart()
            cSPI.SPI_DebugNotify(SPI_Msg(3783) & SPI_Msg(3784), MsgBoxStyle.Critical, True)
            Exit Sub
        End If

        DirDst = new DirectoryInfo(paramDestPath)
        ' The destination listing is taken once, before any copy. Files copied in this run are not
        ' added to it.
        aFilesDst = DirDst.GetFiles("*.*", SearchOption.AllDirectories)

        DirSrc = new DirectoryInfo(paramUpdatePath)
        aFilesSrc = DirSrc.GetFiles("*.*", SearchOption.AllDirectories)

        ' COPY FILES TO DESTINATION FOLDER
        '
        RetryUntil = DateTime.UtcNow.AddSeconds(30)
        For Each SourceFile As FileInfo In aFilesSrc
            ' The update folder's full name (a relative /U is resolved) is cut off. This relies on
            ' paramUpdatePath having no trailing backslash, so the remainder starts
            ' with "\". Example: update "C:\Upd", source "C:\Upd\bin\a.dll" and destination
            ' "C:\App" give "C:\App\bin\a.dll".
            DestFile = paramDestPath & SourceFile.FullName.substring(DirSrc.FullName.Length)
            bCopy = True
            ' A file is skipped only when the same relative path exists in the destination,
            ' compared without case, with an identical UTC write time. An older source file is
            ' still copied over a newer one.
            for each TargetFile as FileInfo in aFilesDst
                if TargetFile.FullName.ToLower() = DestFile.ToLower() Then
                    if TargetFile.LastWriteTimeUtc <> SourceFile.LastWriteTimeUtc then exit for
                    bCopy = False
                    exit for
                end if
            next TargetFile
            if not bCopy then Continue For
            do
                bEndCopy = False
                try
                    ' Clearing the read-only attribute first matters because an overwriting
                    ' File.Copy fails on a read-only target.
                    Directory.CreateDirectory(Path.GetDirectoryName(DestFile))
                    if File.Exists(DestFile) Then File.SetAttributes(DestFile, File.GetAttributes(DestFile) And Not(FileAttributes.ReadOnly))
                    File.Copy(SourceFile.FullName, DestFile, true)
                    ' Only completed copies are counted. Skipped files and retries are not.
                    iCopied += 1
                Catch ex As Exception
                    SPI_AssertErrAttach(ex, "", "")
                    ' The 30-second deadline is set once before the loop and is shared by every
                    ' file, not reset per file. Before it passes, any copy error waits one second
                    ' and retries the same file. After it passes, the first error is rethrown to
                    ' the outer handler, which starts the services again.
                    If DateTime.UtcNow < RetryUntil Then 
                        bEndCopy = True
                        Thread.Sleep(1000)
                    Else
                        Throw
                    End If
                End Try
            Loop While bEndCopy
            Next SourceFile

        if not ServiceStart() Then
            cSPI.SPI_DebugNotify(SPI_Msg(3805) & SPI_Msg(3809), MsgBoxStyle.Critical, True)
            Exit Sub
        end if

        ' The count is shown only with /V, because /? exits before this point.
        If Not cSPI.NoUserInterface Then MsgBox(String.Format(SPI_Msg(3785), iCopied))

      Catch ex As Exception
         ServiceStart()
         cSPI.SPI_DebugNotify(ex, SPI_Msg(3810), MsgBoxStyle.Critical)
      End Try
    end sub

    Private Function ProcessCommandLine() As Boolean
      ' -----------------------------------------------------------------------
      '
      ' Purpose: Processes the command line parameters, prints Help and asserts
      '          if the program cannot continue.
      '
      ' Returns: TRUE when the program can continue, otherwise FALSE.
      '
      ' -----------------------------------------------------------------------
      ' change History:
      ' VER      DATE        BY          DESCRIPTION
      ' 6.0.5074 04/24/2017              Initial release.
      ' -----------------------------------------------------------------------
      '
      Dim bLogTrace As Boolean
      Dim bLogTraceWrap As Boolean
      Dim sParam As String
      Dim sCommand As String
      Dim sVal As String
      Dim sCmd As String
      Dim sLogFolder As String = ""
      Dim sAssertMsg As String = ""

      Try

         sParam = Command()
         Do While Len(sParam) ' parse each command line parameter out until no more param or error
            sVal = Trim(cSPI.SPI_ParseDelimitedString(sParam, Chr(32)))
            If Len(sVal) Then ' process command line option
               ' see if the first two characters are a command line option matching "/?" , VB format.
               sCommand = UCase(Left(sVal, 2))
               If Len(sVal) > 2 Then ' command has a format #value (without quotes), remove the value from the cmd line
                  sCmd = Trim(cSPI.SPI_ParseDelimitedString(Mid(sVal, 3), Chr(32)))
               Else ' command does not have a value option
                  sCmd = ""
               End If
               ' Each switch may be given once. A repeat, a bad value or an unknown switch adds a
               ' line to sAssertMsg instead of stopping the parse, so all problems are reported
               ' together.
               Select Case sCommand
                  Case "/?"
                     cSPI.NoUserInterface = False
                     sAssertMsg = String.Format(SPI_Msg(2810), cSPI.SPI_ProgramName) & vbCrLf
                     sAssertMsg &= SPI_Msg(2831)
                     sAssertMsg &= SPI_Msg(2811)
                     sAssertMsg &= SPI_Msg(2812)
                     sAssertMsg &= SPI_Msg(2813)
                     sAssertMsg &= SPI_Msg(2814) & vbCrLf & vbCrLf
                     sAssertMsg &= "/?" & vbTab & SPI_Msg(2815) & vbCrLf
                     sAssertMsg &= vbTab & SPI_Msg(2816) & vbCrLf
                     sAssertMsg &= "/V" & vbtab & SPI_Msg(3786) & vbcrlf
                     sAssertMsg &= "/C""ComputerName"""
                     sAssertMsg &= vbTab & SPI_Msg(3787) & vbCrLf
                     sAssertMsg &= vbtab & vbtab & SPI_Msg(3788) & vbCrLf
                     sAssertMsg &= "/N""ServiceNames"""
                     sAssertMsg &= vbTab & SPI_Msg(3811) & vbCrLf
                     sAssertMsg &= vbtab & vbtab & SPI_Msg(3790) & vbCrLf
                     sAssertMsg &= SPI_Msg(3791)
                     sAssertMsg &= vbTab & SPI_Msg(3792) & vbCrLf
                     sAssertMsg &= vbtab & vbtab & SPI_Msg(3793) & vbCrLf
                     sAssertMsg &= vbtab & vbtab & SPI_Msg(3794) & vbCrLf
                     sAssertMsg &= SPI_Msg(3795)
                     sAssertMsg &= vbTab & SPI_Msg(3796) & vbCrLf
                     sAssertMsg &= vbtab & vbtab & SPI_Msg(3797) & vbCrLf
                     MsgBox(sAssertMsg)
                     ' Leaving without setting the result returns False, so /? shows help and does
                     ' nothing else.
                     Exit Function
                  Case "/P"
                     If Len(sLogFolder) > 0 Then
                        sAssertMsg &= String.Format(SPI_Msg(2838), sCommand) & vbCrLf
                     Else
                        sLogFolder = sCmd
                    End If
                  Case "/T"
                     If UCase(sCmd) = "W" Then
                        bLogTraceWrap = True
                        cSPI.cSPILog.LogStart(True, True, 1000)
                     ElseIf Len(sCmd) = 0 Then
                        bLogTrace = True
                     Else
                        sAssertMsg &= String.Format(SPI_Msg(2825), sCommand, sCmd) & vbCrLf
                     End If
                  Case "/V"
                     If Len(sCmd) = 0 Then
                        cSPI.NoUserInterface = False
                     Else
                        sAssertMsg &= String.Format(SPI_Msg(2825), sCommand, sCmd) & vbCrLf
                     End If
                  Case "/C"
                     If Len(paramComputerName) > 0 Then
                        sAssertMsg &= String.Format(SPI_Msg(2838), sCommand) & vbCrLf
                     Else
                        paramComputerName = sCmd
                     End If
                  Case "/N"
                     If ServiceNames IsNot Nothing Then
                        sAssertMsg &= String.Format(SPI_Msg(2838), sCommand) & vbCrLf
                     Else
                        ' The shorthand is matched without regard to case. The order of the three
                        ' names sets the stop order and, reversed, the start order.
                        if sCmd.ToLower() = "spiagent6" then sCmd = "EvriNorScheduler;SPIAgent6;SpiVssSvc"
                        ' Empty entries from doubled or trailing semicolons become empty names,
                        ' and both service loops skip them.
                        ServiceNames = Split(sCmd, ";")
                     End If
                  Case "/U"
                     If Len(paramUpdatePath) > 0 Then
                        sAssertMsg &= String.Format(SPI_Msg(2838), sCommand) & vbCrLf
                     Else
                        paramUpdatePath = sCmd
                     End If
                  Case "/D"
                     If Len(paramDestPath) > 0 Then
                        sAssertMsg &= String.Format(SPI_Msg(2838), sCommand) & vbCrLf
                     Else
                        paramDestPath = sCmd
                     End If
                  Case Else
                     sAssertMsg &= String.Format(SPI_Msg(2841), sVal) & vbCrLf
               End Select
            End If
         Loop

         ' check for valid data
         '
         cSPI.cSPILog.LogFolder = sLogFolder
         ' Logging for /T is started after LogFolder is assigned, so /P takes effect whatever its
         ' position on the command line.
         If bLogTraceWrap Then
            cSPI.cSPILog.LogStart(True, True, 1000)
         ElseIf bLogTrace Then
            cSPI.cSPILog.LogStart(True, True, 0)
         End If
         ' Without /C the services on the local computer are used.
         if Len(paramComputerName) = 0 then paramComputerName = SystemInformation.ComputerName
         ' Without /N the array is empty. Stop and start then do nothing, and files are copied
         ' with no service stopped.
         If ServiceNames Is Nothing Then ServiceNames = new string(-1) {}
         ' Trimming one trailing backslash keeps the path join in Main to a single separator, for
         ' example "C:\Upd\" becomes "C:\Upd".
         If Len(paramUpdatePath) > 0 AndAlso paramUpdatePath.EndsWith("\") = True Then paramUpdatePath = paramUpdatePath.Substring( 0, (paramUpdatePath.Length - 1) )
         If Len(paramUpdatePath) = 0 Then
             sAssertMsg &= SPI_Msg(3799) & Chr(13) & Chr(10)
         ElseIf Directory.Exists(paramUpdatePath) = False Then
             sAssertMsg &= SPI_Msg(3800) & Chr(13) & Chr(10)
        End If
        If Len(paramDestPath) > 0 AndAlso paramDestPath.EndsWith("\") = True Then paramDestPath = paramDestPath.Substring(0, (paramDestPath.Length - 1))
        If Len(paramDestPath) = 0 Then
            sAssertMsg &= SPI_Msg(3801) & Chr(13) & Chr(10)
        ElseIf Directory.Exists(paramDestPath) = False Then
            sAssertMsg &= SPI_Msg(3802) & Chr(13) & Chr(10)
        End If

        ' Any collected problem ends the run here, before any service is touched.
        If Len(sAssertMsg) > 0 Then cSPI.SPI_DebugNotify(sAssertMsg, MsgBoxStyle.Exclamation, True) : Exit Function 


        ' command line parameters processed without error
         ProcessCommandLine = True

      Catch ex As Exception
         SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
      End Try
   End Function
   Public Function ServiceStart() As Boolean
      ' -----------------------------------------------------------------------
      '
      ' Purpose: Attemtps to start all defined Services. They must exist and be disabled or stopped.
      '
      ' Returns: TRUE when successful otherwise FALSE.
      '
      ' -----------------------------------------------------------------------
      ' change History:
      ' VER      DATE        BY          DESCRIPTION
      ' 6.0.5074 04/24/2017              Initial release.
      ' -----------------------------------------------------------------------
      '
      ' Variable Dictionary (alphabetically):
      ' iSvc        - an index number for indexing the ServiceNames array.
      ' StopTime    - is the time limit for the service to obtain its running state.
      '-------------------------------------------------------------------------------
      '
      Dim iSvc As Integer
      Dim StopTime As DateTime

      Try

      ServiceStart = True
      ' Services are started in reverse of the order they were stopped, so the first name given is
      ' stopped first and started last.
      For iSvc = ServiceNames.Length - 1 To 0 Step -1
            If Len(ServiceNames(iSvc)) = 0 Then Continue For
         Try

            SchedCtl.MachineName = paramComputerName
            SchedCtl.ServiceName = ServiceNames(iSvc)
            SchedCtl.Refresh()

            ' Wait three minutes for the service to obtain its running state.
            If SchedCtl.Status = ServiceProcess.ServiceControllerStatus.Paused Then
               ' Continue is issued for a paused service without waiting for it to reach the
               ' running state.
               SchedCtl.Continue()
            ElseIf SchedCtl.Status = ServiceProcess.ServiceControllerStatus.Running Then
               Continue For
            ElseIf SchedCtl.Status = ServiceProcess.ServiceControllerStatus.Stopped Then 
                SchedCtl.Start()
                StopTime = DateTime.UtcNow.AddMinutes(3)
                Do While SchedCtl.Status <> ServiceProcess.ServiceControllerStatus.Running
                    If DateTime.UtcNow > StopTime Then Throw New Exception(String.Format(SPI_Msg(3803), ServiceNames(iSvc)))
                    Application.DoEvents()
                    Threading.Thread.Sleep(500)
                    SchedCtl.Refresh()
                Loop
            Else
                ' Any state other than paused, running or stopped, such as a pending state, is
                ' reported and makes the result False without waiting.
                ServiceStart = False
                cSPI.SPI_DebugNotify(String.Format(SPI_Msg(3804), ServiceNames(iSvc)), MsgBoxStyle.Critical, True)
            End If

         Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex, "")
            ' A per-service error is logged and makes the result False.
            ServiceStart = False
            ServiceNames(iSvc) = "" ' to prevent retry next time
         End Try
      Next

    Catch ex As Exception
        ServiceStart = False
        cSPI.SPI_DebugNotify(ex, SPI_Msg(3805), MsgBoxStyle.Critical)
    End Try
    End function

    Public Function ServiceStop() As Boolean
        ' -----------------------------------------------------------------------
        '
        ' Purpose: Attemtps to stop all defined Services. They must exist and be disabled or stopped.
        '
        ' Returns: TRUE when successful otherwise FALSE.
        '
        ' -----------------------------------------------------------------------
        ' change History:
        ' VER      DATE        BY          DESCRIPTION
        ' 6.0.5074 04/24/2017              Initial release.
        ' -----------------------------------------------------------------------
        '
        ' Variable Dictionary (alphabetically):
        ' iSvc        - an index number for indexing the ServiceNames array.
        ' StopTime    - is the time limit for the service to obtain its stopped state.
        '-------------------------------------------------------------------------------
        '
        Dim iSvc As Integer
        Dim StopTime As DateTime

        Try

            ServiceStop = True
            for iSvc = 0 to ServiceNames.Length - 1

                if Len(ServiceNames(iSvc)) = 0 then Continue For
                Try

                SchedCtl.MachineName = paramComputerName
                SchedCtl.ServiceName = ServiceNames(iSvc)
                SchedCtl.Refresh()

                ' Wait three minutes for the service to obtain its stopped state.
                If SchedCtl.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                    If SchedCtl.CanStop Then
                        SchedCtl.Stop()
                        StopTime = DateTime.UtcNow.AddMinutes(3)
                        Do While SchedCtl.Status <> ServiceProcess.ServiceControllerStatus.Stopped
                            If DateTime.UtcNow > StopTime Then ServiceStop = False : Throw New Exception(String.Format(SPI_Msg(3806), ServiceNames(iSvc)))
                            Application.DoEvents()
                            Threading.Thread.Sleep(500)
                            SchedCtl.Refresh()
                        Loop     
                    Else
                        cSPI.SPI_DebugNotify(String.Format(SPI_Msg(3807), ServiceNames(iSvc), paramComputerName), MsgBoxStyle.Critical, True)
                        ServiceStop = False
                      End If
                   End If         
         Catch ex As Exception
                cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex, "")
                ' Blanking the name also means ServiceStart skips this service, so a service that
                ' failed to stop is not restarted. A service that cannot stop, or did not stop in
                ' time, sets ServiceStop to False; other per-service errors (such as a service that
                ' is not installed) are logged and the service is skipped.
                ServiceNames(iSvc) = "" ' to prevent retry next time
            End Try
        Next
        ' This five-second wait runs after every stop pass, even when no service was stopped.
        threading.Thread.Sleep(5 * 1000)  ' give a grace period for the services to finish stopping

    Catch ex As Exception
        ServiceStop = False
        cSPI.SPI_DebugNotify(ex, SPI_Msg(3808), MsgBoxStyle.Critical)
     End Try
    End function
End Module
