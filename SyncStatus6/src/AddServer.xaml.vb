''' <summary>Asks for a server to follow: its name, the name to reach its agent by, and the agent's port.</summary>
Public Class AddServer

   ''' <summary>Shows the values given (the name fixed when editing); after OK they come back changed.</summary>
   Friend Sub ShowAddServer(ByRef ServerName As String, ByRef AccessName As String, ByRef PortNumber As Integer,
                            ByVal CallingForm As System.Windows.Window, ByVal IsEdit As Boolean)
      Owner = CallingForm
      txtServerName.Text = ServerName
      txtServerName.IsReadOnly = IsEdit
      txtAccessName.Text = AccessName
      txtPort.Text = If(PortNumber = 0, "", CStr(PortNumber))
      If ShowDialog() = True Then
         ServerName = Trim(txtServerName.Text)
         AccessName = Trim(txtAccessName.Text)
         Integer.TryParse(txtPort.Text, PortNumber)
      End If
   End Sub

   Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click
      DialogResult = True
   End Sub
End Class
