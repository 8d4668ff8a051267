Option Strict Off


Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Manages list of servers for SyncWorks
''' </summary>
''' <remarks></remarks>
Public Class ServerListWindow
    Inherits System.Windows.Window

    Private Const ModuleName As String = "FServerList"

    ''' <summary>
    ''' Shows UI to allow user to update server list
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ShowServerList(ByVal CallingForm As EnterpriseStatus)
        ' Stays 0 if SPI_RoutinePush throws, and the Finally block still pops this value.
        Dim lPopHandle As Integer

        Try
            lPopHandle = cSPI.SPI_RoutinePush("FServerList.ShowServerList", -2)
            ' The dialog takes the calling form's icon before it is shown.
            Me.Icon = CallingForm.Icon

            LoadListBox()

            'Display UI
            Me.ShowDialog()

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(lPopHandle)
        End Try
    End Sub

    ''' <summary>
    ''' Populates listbox with server names
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadListBox()
        'Clean out list box
        listServers.Items.Clear()

        'Populate listbox with server names
        For lCounter As Integer = 1 To ServerSet.Count
            ' Only entries with the UserSpecified flag are listed. Option Strict Off lets the And
            ' result count as True when non-zero.
            If ServerSet(lCounter) IsNot Nothing Then
                'Provide servers from ServerSet only

                If ServerSet(lCounter).Flags And QuaroTo.SPIServerItem.ServersFlags.UserSpecified Then
                    Dim oLbItem As New ListBoxItem
                    ' The text is the server name with the agent name in brackets and no space,
                    ' for example "alpha" and "agent1" give "alpha[agent1]".
                    oLbItem.Content = ServerSet(lCounter).ServerName & "[" & ServerSet(lCounter).AgentAccessName & "]"
                    ' Remove and Edit read this ServerId back from Tag as an Integer.
                    oLbItem.Tag = ServerSet(lCounter).ServerId

                    'Add item to list
                    listServers.Items.Add(oLbItem)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Obtains input from user and adds the server to the server set
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAdd.Click
        Dim AddServerForm As AddServer
        Dim lServerName As String = ""
        Dim lAgentSyncName As String = ""
        Dim lPortNumber As Integer

        Dim lPopHandle As Integer = cSPI.SPI_RoutinePush("FServerList.btnAdd_Click", -2)

        Try
            AddServerForm = New AddServer
            AddServerForm.ShowAddServer(lServerName, lAgentSyncName, lPortNumber, Me, False)
            ' Both the server name and the agent name must be non-empty, otherwise nothing is
            ' added even after OK.
            If AddServerForm.DialogResult = True Then
                'Check to see if a server was added.  If there is a server name specified then user clicked OK.
                If Len(lServerName) > 0 AndAlso Len(lAgentSyncName) > 0 Then
                    'Add server to server set
                    With ServerSet.AddServer(lServerName, lAgentSyncName, "", Nothing, Nothing, False, 0, False)
                        .PortNumber = lPortNumber
                        ' UserSpecified lists the server here; ConnectToServer has it followed and saved.
                        .Flags = QuaroTo.SPIServerItem.ServersFlags.UserSpecified Or QuaroTo.SPIServerItem.ServersFlags.ConnectToServer
                    End With

                    ' The save runs before the reload so the list reflects the stored set.
                    ServerSet.UpdateDatabase()
                    LoadListBox()
                End If
            End If
            AddServerForm.Close()
            AddServerForm = Nothing
        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(lPopHandle)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes selected server
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnRemove.Click
        Dim lConnectId As Integer
        Dim lPopHandle As Integer

        Try
            lPopHandle = cSPI.SPI_RoutinePush("FServerList.btnRemove_Click", -2)

            ' SelectedIndex is -1 when nothing is selected. Exit Sub inside Try still runs
            ' Finally, so the routine is popped.
            If Me.listServers.SelectedIndex = -1 Then
                cSPI.SPIMsgBox(SPI_Msg(4390), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                listServers.Focus()
                Exit Sub
            End If

            ' Several items may be selected. Removing an item drops it from the selection, so
            ' SelectedIndex moves to the next selected item until it reaches -1.
            While (Me.listServers.SelectedIndex >= 0)

                'Get server id
                lConnectId = CType(DirectCast(listServers.SelectedItem, ListBoxItem).Tag, Integer)

                ServerSet.Remove(lConnectId, True)
                listServers.Items.Remove(listServers.SelectedItem)
            End While

            ' The database is written once, after all removals.
            ServerSet.UpdateDatabase()

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(lPopHandle)
        End Try
    End Sub

    ''' <summary>
    ''' Modifies entry selected from listbox
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnEdit.Click
        Dim lAgentSyncName As String
        Dim AddServerForm As AddServer
        Dim lPortNumber As Integer
        Dim lPopHandle As Integer = cSPI.SPI_RoutinePush("FServerList.menuPopupSvrEdit_Click", -2)

        ' With several items selected, only the first one is edited.
        If Me.listServers.SelectedItems.Count > 0 Then
            Dim lListViewItem As ListBoxItem = CType(listServers.SelectedItems(0), ListBoxItem)
            Dim lServerName As String
            Dim lConnectId As Integer
            Dim lServerSetItem As QuaroTo.SPIServerItem

            lConnectId = CType(lListViewItem.Tag, Integer)
            ' ServerSet is indexed here by the ServerId stored in Tag.
            lServerSetItem = ServerSet(lConnectId)

            lServerName = lServerSetItem.ServerName
            lAgentSyncName = lServerSetItem.AgentAccessName
            lPortNumber = lServerSetItem.PortNumber

            AddServerForm = New AddServer

            AddServerForm.ShowAddServer(lServerName, lAgentSyncName, lPortNumber, Me, True)

            If AddServerForm.DialogResult = True Then
                'Check to see if user clicked OK
                lServerSetItem.AgentAccessName = lAgentSyncName
                lServerSetItem.PortNumber = lPortNumber
                ' Both AgentReg values are cleared on every confirmed edit, even when nothing
                ' changed.
                lServerSetItem.AgentReg1 = ""
                lServerSetItem.AgentReg2 = ""
                ServerSet.UpdateDatabase()
            End If

            AddServerForm.Close()
            AddServerForm = Nothing

            ' The list is reloaded whether or not OK was clicked.
            LoadListBox()
        Else
            cSPI.SPIMsgBox(SPI_Msg(4392), MsgBoxStyle.OkOnly, SPI_Msg(3404), MsgBoxResult.Cancel)
        End If

        cSPI.SPI_RoutinePop(lPopHandle)
    End Sub

    ''' <summary>
    ''' Click event handler for help command
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdHelp_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim lPopHandle As Integer

        Try

            lPopHandle = cSPI.SPI_RoutinePush("FServerList.CmdHelp_Executed", -2)

            ' HelpNavigator.TopicId takes the topic as a string, hence CStr.
            System.Windows.Forms.Help.ShowHelp(Nothing, cSyncCommon.HelpNamespace, System.Windows.Forms.HelpNavigator.TopicId, CStr(203))

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(lPopHandle)
        End Try
    End Sub
End Class
