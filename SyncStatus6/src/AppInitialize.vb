Imports SyncAsyncMsgsLib

''' <summary>
''' Start of Enterprise Status: the common objects, the command line (/P"log folder", /T or /TW), the agent
''' set that carries the records, and the servers from ServersData.xml (this computer when there is none).
''' </summary>
Friend Class AppInitialize

   ''' <summary>
   ''' Builds the shared objects in a fixed order. If any step throws, it shows a critical notice
   ''' and returns False. cSyncCommon must exist before the help namespace, the command line and
   ''' cSyncAsyncMsgs use it. The server set needs the agent set of cSyncAsyncMsgs, and the saved
   ''' list must be read before ServerSet.Initialize takes it.
   ''' </summary>
   Public Function AppInit() As Boolean
      Dim SPINdx As Integer
      Try
         cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True)
         cSPI.ProductRegBaseKey = "Software\Fabrikam Labs\" & cSPI.ProductName
         SPINdx = cSPI.SPI_RoutinePush("AppInitialize.AppInit")
         cSyncCommon.SetHelpNamespace()
         ProcessCommandLine(Command())

         cSyncAsyncMsgs = New SyncAsyncMsgs(cSPI, cSyncCommon, AddressOf cSyncAsyncMsgs_MainThreadCallback)
         ServerSet = New QuaroTo.SPIServerSet(cSPI, cSyncAsyncMsgs.AsyncAgentSet, Nothing)
         Dim ServerFilePath As String = cSPI.SharedDataFolder & "\Contoso\" & cSPI.ProductName & "\ServersData.xml"
         If IO.File.Exists(ServerFilePath) Then g_StatusServers.ReadXml(ServerFilePath)
         ServerSet.Initialize(g_StatusServers)
         ' With no saved servers, the local server is flagged to connect, so this computer is
         ' still followed.
         If g_StatusServers.Servers.Count = 0 Then
            ServerSet.LocalServer.Flags = ServerSet.LocalServer.Flags Or QuaroTo.SPIServerItem.ServersFlags.ConnectToServer
         End If
         Return True
      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
         Return False
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Function

   ''' <summary>
   ''' The first two characters of each word select the switch, and the rest of the word is its
   ''' argument; for example, /TW gives switch /T with argument W. Unknown switches are ignored.
   ''' </summary>
   Friend Sub ProcessCommandLine(ByVal CmdOperands As String)
      Do While Len(CmdOperands) <> 0
         Dim Switch As String = Trim(cSPI.SPI_ParseDelimitedString(CmdOperands, " "))
         If Len(Switch) = 0 Then Continue Do
         Dim Arguments As String = If(Len(Switch) > 2, Trim(cSPI.SPI_ParseDelimitedString(Mid(Switch, 3), " ")), "")
         Select Case UCase(Left(Switch, 2))
            Case "/P" : cSPI.cSPILog.LogFolder = Arguments
            ' For /T, argument W passes True and 1000, while any other argument passes False and
            ' 0.
            Case "/T" : cSPI.cSPILog.LogStart(False, UCase(Arguments) = "W", If(UCase(Arguments) = "W", 1000, 0))
         End Select
      Loop
   End Sub

End Class
