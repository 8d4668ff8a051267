''' <summary>Enterprise Status: the window EnterpriseStatus (StartupUri) over the jobs of every scheduler it follows.</summary>
Public Class Application
End Class

''' <summary>The program's window; kept apart from MSyncStatus, which also loads where WPF is absent.</summary>
Friend Module MSyncStatusWindow
   Public frmEntStatus As EnterpriseStatus

   ''' <summary>Called after each block of records: the window merges them into the grid on its own thread.</summary>
   Friend Sub cSyncAsyncMsgs_MainThreadCallback()
      Dim Window As EnterpriseStatus = frmEntStatus
      If Window IsNot Nothing Then Window.Dispatcher.BeginInvoke(New Action(AddressOf Window.UpdateDisplay))
   End Sub
End Module
