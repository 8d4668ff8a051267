''' <summary>
''' Every interface member below is empty. Getters and functions return their type's default:
''' PerformAction 0, ValidProperties False, SaveChanges False, ExecCommand Nothing. Setters discard
''' the value.
''' </summary>
Friend Class StdPropClass
    Implements _StdPropClass

    ''' <summary>
    ''' This public field can also be written directly, bypassing SkipEvents. It is the only state
    ''' this class keeps.
    ''' </summary>
    Public SkipEvents_MemberVariable As Boolean

    ''' <summary>
    ''' SkipEvents is the only property whose setter keeps a value; it reads False until something
    ''' assigns it.
    ''' </summary>
    Public Property SkipEvents() As Boolean Implements _StdPropClass.SkipEvents

        Get
            ' The getter reads the public field directly, so a value written straight to
            ' SkipEvents_MemberVariable shows up here too.
            Return SkipEvents_MemberVariable
        End Get

        Set(ByVal Value As Boolean)
            ' The value is stored without any check. No other member of this class reads the
            ' field, so setting it changes nothing else here.
            SkipEvents_MemberVariable = Value
        End Set

    End Property

    ''' <summary>
    ''' This always reads False, whatever was assigned.
    ''' </summary>
    Public Property AsWizard() As Boolean Implements _StdPropClass.AsWizard

        Get
        End Get

        Set(ByVal value As Boolean)

        End Set

    End Property

    ''' <summary>
    ''' FolderId, ScheduleId, RelationId and RuleNum always read 0.
    ''' </summary>
    Public Property FolderId() As Integer Implements _StdPropClass.FolderId

        Get
        End Get

        Set(ByVal value As Integer)

        End Set

    End Property

    ''' <summary>
    ''' The setter drops the value, so writing an ID and reading it back does not return what was
    ''' written.
    ''' </summary>
    Public Property ScheduleId() As Integer Implements _StdPropClass.ScheduleId

        Get
        End Get

        Set(ByVal value As Integer)

        End Set

    End Property

    ''' <summary>
    ''' RelationId behaves the same way: the assigned value is discarded.
    ''' </summary>
    Public Property RelationId() As Integer Implements _StdPropClass.RelationId

        Get
        End Get

        Set(ByVal value As Integer)

        End Set

    End Property

    ''' <summary>
    ''' RuleNum keeps no state either; the getter has no body, so it falls back to the Integer
    ''' default.
    ''' </summary>
    Public Property RuleNum() As Integer Implements _StdPropClass.RuleNum

        Get
        End Get

        Set(ByVal value As Integer)

        End Set

    End Property

    ''' <summary>
    ''' PropType and EffectiveRights are not part of _StdPropClass. They always read the enum's zero
    ''' value.
    ''' </summary>
    Public Property PropType() As SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes Implements _StdPropClass.PropType

        Get
        End Get

        Set(ByVal Value As SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes)

        End Set

    End Property

    ''' <summary>
    ''' Assigning rights here has no effect on PerformAction, which ignores its own EffectiveRights
    ''' parameter as well.
    ''' </summary>
    Public Property EffectiveRights() As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags Implements _StdPropClass.EffectiveRights

        Get
        End Get

        Set(ByVal Value As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags)

        End Set

    End Property

    ''' <summary>
    ''' Neither the window handle nor the clicked column header is read or changed.
    ''' </summary>
    Public Sub ColumnClick(ByVal hWnd As IntPtr, ByVal ColumnHeader As System.Windows.Forms.ColumnHeader) Implements _StdPropClass.ColumnClick

    End Sub

    ''' <summary>
    ''' The click arrives with only a window handle, and nothing is done with it.
    ''' </summary>
    Public Sub ControlClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlClick

    End Sub

    Public Sub ControlDoubleClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlDoubleClick

    End Sub

    ''' <summary>
    ''' The checked state in eventArgs is not read or changed.
    ''' </summary>
    Public Sub ControlItemChecked(ByVal hWnd As IntPtr, ByVal eventArgs As System.Windows.Forms.ItemCheckedEventArgs) Implements _StdPropClass.ControlItemChecked

    End Sub

    ''' <summary>
    ''' The clicked ListViewItem is neither read nor changed.
    ''' </summary>
    Public Sub ControlItemClick(ByVal hWnd As IntPtr, ByVal Item As System.Windows.Forms.ListViewItem) Implements _StdPropClass.ControlItemClick

    End Sub

    ''' <summary>
    ''' A change notification here updates no state, so SaveChanges still returns False.
    ''' </summary>
    Public Sub ControlChange(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlChange

    End Sub

    ''' <summary>
    ''' KeyAscii is ByRef but is never assigned, so the caller's character comes back unchanged.
    ''' </summary>
    Public Sub ControlKeyPress(ByVal hWnd As IntPtr, ByRef KeyAscii As Char) Implements _StdPropClass.ControlKeyPress

    End Sub

    ''' <summary>
    ''' The EffectiveRights parameter is separate from the EffectiveRights property and is ignored.
    ''' </summary>
    Public Function PerformAction(ByVal Action As SyncProperties.PropertyActions, ByVal Options As Integer, ByVal ParentClass As SyncProperties, ByVal RunWizard As Boolean, Optional ByVal EffectiveRights As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags = 0, Optional ByVal CopyParams As String = "") As Integer Implements _StdPropClass.PerformAction

    End Function

    ''' <summary>
    ''' PropGroup is ignored and no form or page is shown.
    ''' </summary>
    Public Sub DisplayProperties(ByVal PropGroup As String) Implements _StdPropClass.DisplayProperties

    End Sub

    ''' <summary>
    ''' The FromClose flag is ignored, so a call made while closing acts the same as any other call.
    ''' </summary>
    Public Sub MonitorFormChange(ByVal hWnd As IntPtr, Optional ByVal FromClose As Boolean = False) Implements _StdPropClass.MonitorFormChange

    End Sub

    ''' <summary>
    ''' The result is False for every hWnd and for both values of Quiet, and no message is shown
    ''' either way.
    ''' </summary>
    Public Function ValidProperties(ByVal hWnd As IntPtr, Optional ByVal Quiet As Boolean = False) As Boolean Implements _StdPropClass.ValidProperties

    End Function

    ''' <summary>
    ''' Nothing is written; the False comes from the Boolean default of a function with no body.
    ''' </summary>
    Public Function SaveChanges() As Boolean Implements _StdPropClass.SaveChanges

    End Function

    ''' <summary>
    ''' Closing the form releases nothing, because this class holds no resources.
    ''' </summary>
    Public Sub FormClosed() Implements _StdPropClass.FormClosed

    End Sub

    ''' <summary>
    ''' Moving forward does not check AsWizard and changes no page.
    ''' </summary>
    Public Sub WizardNext() Implements _StdPropClass.WizardNext

    End Sub

    ''' <summary>
    ''' Moving back is empty in the same way as WizardNext.
    ''' </summary>
    Public Sub WizardPrior() Implements _StdPropClass.WizardPrior

    End Sub

    ''' <summary>
    ''' PropertyGroup is ignored and no state is set, so later calls see the same defaults as
    ''' before.
    ''' </summary>
    Public Sub InitPropertyGroup(ByVal PropertyGroup As String) Implements _StdPropClass.InitPropertyGroup

    End Sub

    ''' <summary>
    ''' No data is re-read, so property values stay at their defaults after a refresh.
    ''' </summary>
    Public Sub Refresh() Implements _StdPropClass.Refresh

    End Sub

    ''' <summary>
    ''' The node is not read, and no child nodes are added to it.
    ''' </summary>
    Public Sub TreeViewExpand(ByVal hWnd As IntPtr, ByVal Node As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements _StdPropClass.TreeViewExpand

    End Sub

    ''' <summary>
    ''' Handlers called before and after expanding do nothing, so their order does not matter.
    ''' </summary>
    Public Sub TreeViewAfterExpand(ByVal hWnd As IntPtr, ByVal Node As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements _StdPropClass.TreeViewAfterExpand

    End Sub

    ''' <summary>
    ''' The clicked node's selection and data are left unchanged.
    ''' </summary>
    Public Sub TreeViewNodeClick(ByVal hWnd As IntPtr, ByVal Node As Infragistics.Win.UltraWinTree.UltraTreeNode) Implements _StdPropClass.TreeViewNodeClick

    End Sub

    ''' <summary>
    ''' Param1 to Param5 are never read, so passing any of them has no effect.
    ''' </summary>
    Public Function ExecCommand(ByVal CommandId As Integer, Optional ByVal Param1 As Object = Nothing, Optional ByVal Param2 As Object = Nothing, Optional ByVal Param3 As Object = Nothing, Optional ByVal Param4 As Object = Nothing, Optional ByVal Param5 As Object = Nothing) As Object Implements _StdPropClass.ExecCommand

    End Function

    ''' <summary>
    ''' This does nothing, so disposing holds or releases nothing beyond the object itself.
    ''' </summary>
    Public Sub Dispose(ByVal FromFinalize As Boolean) Implements _StdPropClass.Dispose

    End Sub

End Class
