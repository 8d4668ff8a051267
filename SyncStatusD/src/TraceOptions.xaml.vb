' Lets the user ask the job identified by MSyncStatusD.JobAgentGUID to start or stop tracing.
' Start combines the checked trace categories into one flag value and sends it, with the wrap
' setting, through a new StatusCommunication; Stop sends a request to stop all tracing. Each
' handler registers itself with SPIMsgManager through SPI_RoutinePush and pops that index in its
' Finally block, so the push and pop stay paired even when an exception is reported through
' SPI_AssertNotify. After a request is sent, the window reports the outcome in a message box and
' closes.
Imports System.Windows.Media.Imaging
Imports SPIMsgManager = SPICommonLib.SPIMsgManager

Public Class TraceOptions
#Region "Constants"
   Private Const ModuleName As String = "TraceOptions"
#End Region 'Constants

#Region "Constructor"
   Public Sub New()
      InitializeComponent()
   End Sub 'New
#End Region 'Constructor

#Region "Buttons"
#Region "Start Trace Click"
   Private Sub btnStartTrace_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnStartTrace.Click
      Const MethodName As String = ModuleName & "." & "btnStartTrace_Click"
      Dim MethodIndex As Integer
      ' Starts at zero, meaning no flags; each checked box ORs in its own category, so checking
      ' Jobs and Sockets yields the combination of both flags.
      Dim TraceValue As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_TraceTypes
      Dim StatusCom As StatusCommunication

      Try
         MethodIndex = SPIMsgManager.cSPI.SPI_RoutinePush(MethodName, -2)
         ' IsChecked is nullable, and an unchecked or indeterminate box counts as not set.
         If chkTraceJob.IsChecked Then
            TraceValue = TraceValue Or SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceTypes_Jobs
         End If
         If chkTraceSession.IsChecked Then
            TraceValue = TraceValue Or SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceTypes_Sessions
         End If
         If chkTraceControl.IsChecked Then
            TraceValue = TraceValue Or SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceTypes_Control
         End If
         If chkTraceSockets.IsChecked Then
            TraceValue = TraceValue Or SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceTypes_Sockets
         End If
         If chkTraceMemory.IsChecked Then
            TraceValue = TraceValue Or SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceTypes_Memory
         End If
         ' Exiting here leaves the window open so the user can pick a category, while the Finally
         ' block still pops the routine index.
         If TraceValue = 0 Then
            SPIMsgManager.cSPI.SPIMsgBox("You must specify at least one type of trace to start. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            Exit Sub
         End If
         StatusCom = New StatusCommunication
         ' The result only decides which message is shown, because the window closes in both
         ' cases.
         If StatusCom.StartTrace(MSyncStatusD.JobAgentGUID, TraceValue, chkTraceWrap.IsChecked) Then
            SPIMsgManager.cSPI.SPIMsgBox("A Start Trace request has been sent to the job. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
         Else
            SPIMsgManager.cSPI.SPIMsgBox("An error occurred while trying to send your trace request to the job. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
         End If
         Me.Close()
      Catch ex As Exception
         SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
      Finally
         SPIMsgManager.cSPI.SPI_RoutinePop(MethodIndex)
      End Try

   End Sub
#End Region 'Start Trace Click

#Region "Stop Trace Click"
   Private Sub btnStopTrace_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnStopTrace.Click
      Const MethodName As String = ModuleName & "." & "btnStopTrace_Click"
      Dim MethodIndex As Integer
      Dim StatusCom As StatusCommunication

      Try
         MethodIndex = SPIMsgManager.cSPI.SPI_RoutinePush(MethodName, -2)
         StatusCom = New StatusCommunication
         ' No category selection is sent here; the request applies to all tracing on the job.
         If StatusCom.StopTrace(MSyncStatusD.JobAgentGUID) Then
            SPIMsgManager.cSPI.SPIMsgBox("A Stop Trace request has been sent to the job to stop all tracing. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
         Else
            SPIMsgManager.cSPI.SPIMsgBox("An error occurred while trying to send your stop trace request to the job. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
         End If
         Me.Close()
      Catch ex As Exception
         SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
      Finally
         SPIMsgManager.cSPI.SPI_RoutinePop(MethodIndex)
      End Try

   End Sub
#End Region 'Stop Trace Click
#End Region 'Buttons

#Region "TraceOptions Initialized"
   Private Sub TraceOptions_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
      Const MethodName As String = ModuleName & "." & "TraceOptions_Initialized"
      Dim MethodIndex As Integer
      Dim IconUri As Uri
      Dim MyIcon As BitmapFrame

      Try
         MethodIndex = SPIMsgManager.cSPI.SPI_RoutinePush(MethodName, -2)

         ' The custom icon is applied only for this product id; for any other product the window
         ' keeps its default icon.
         If SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.MProSyncStatD Then
            ' The pack URI loads the icon embedded as a resource in the SyncStatusD assembly.
            IconUri = New Uri("pack://application:,,,/SyncStatusD;component/Resources/MProSyncStatusD.ico", UriKind.RelativeOrAbsolute)
            MyIcon = BitmapFrame.Create(IconUri)
            Icon = MyIcon
         End If

      Catch ex As Exception
         SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
      Finally
         SPIMsgManager.cSPI.SPI_RoutinePop(MethodIndex)
      End Try

   End Sub

#End Region 'TraceOptions Initialized
End Class
