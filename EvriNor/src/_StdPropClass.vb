' Declares the contract for a property-page handler class. It holds shared settings: wizard mode,
' folder, schedule, relation and rule identifiers, an event-suppression flag, the page type and
' granted security flags. It also declares callbacks for list, tree-view and keyboard events; each
' takes a window handle for the control that raised it. The remaining members cover actions,
' wizard steps, validation, saving, refresh, command dispatch and disposal.
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports QuaroTo

Friend Interface _StdPropClass
  Property AsWizard() As Boolean
  Property FolderId() As Integer
  Property ScheduleId() As Integer
  Property RelationId() As Integer
  Property RuleNum() As Integer
  Property SkipEvents() As Boolean
  Property PropType() As SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes
  Property EffectiveRights() As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags


  Sub ColumnClick(ByVal hWnd As IntPtr, ByVal ColumnHeader As System.Windows.Forms.ColumnHeader)
  Sub ControlClick(ByVal hWnd As IntPtr)
  Sub ControlDoubleClick(ByVal hWnd As IntPtr)
  Sub ControlItemChecked(ByVal hWnd As IntPtr, ByVal eventArgs As System.Windows.Forms.ItemCheckedEventArgs)
  Sub ControlItemClick(ByVal hWnd As IntPtr, ByVal Item As System.Windows.Forms.ListViewItem)
  Sub ControlChange(ByVal hWnd As IntPtr)
  ''' <summary>
  ''' KeyAscii is passed ByRef, so an implementation can replace the character the caller ends up
  ''' with.
  ''' </summary>
  Sub ControlKeyPress(ByVal hWnd As IntPtr, ByRef KeyAscii As Char)
  ''' <summary>
  ''' When omitted, EffectiveRights is zero, meaning no flag bits are set.
  ''' </summary>
  Function PerformAction(ByVal Action As SyncProperties.PropertyActions, ByVal Options As Integer, ByVal ParentClass As SyncProperties, ByVal RunWizard As Boolean, Optional ByVal EffectiveRights As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags = CType(0, SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags), Optional ByVal CopyParams As String = "") As Integer
  Sub DisplayProperties(ByVal PropGroup As String)
  Sub MonitorFormChange(ByVal hWnd As IntPtr, Optional ByVal FromClose As Boolean = False)
  Function ValidProperties(ByVal hWnd As IntPtr, Optional ByVal Quiet As Boolean = False) As Boolean
  Function SaveChanges() As Boolean
  Sub FormClosed()
  Sub WizardNext()
  Sub WizardPrior()
  Sub InitPropertyGroup(ByVal PropertyGroup As String)
  Sub Refresh()
  Sub TreeViewExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode)
  Sub TreeViewAfterExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode)
  Sub TreeViewNodeClick(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode)
  ''' <summary>
  ''' Up to five untyped parameters are passed, each Nothing when omitted, and the result is an
  ''' Object the caller must cast.
  ''' </summary>
  Function ExecCommand(ByVal CommandId As Integer, Optional ByVal Param1 As Object = Nothing, Optional ByVal Param2 As Object = Nothing, Optional ByVal Param3 As Object = Nothing, Optional ByVal Param4 As Object = Nothing, Optional ByVal Param5 As Object = Nothing) As Object
  Sub Dispose(ByVal FromFinalize As Boolean)
End Interface
