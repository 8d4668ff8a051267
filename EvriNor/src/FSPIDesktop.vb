' A Windows Forms window built from a toolbar manager with four dock areas, a tree, a splitter, a
' panel, image lists and SQL data adapters, and holding the state the rest of the form works from.
' That state covers property-sheet tracking, tree refresh flags, drag-and-drop details, and queues
' of pending property and name changes guarded by a single lock. It also records which database
' and token the last refresh used, a closing flag, a service controller and status bar panel
' indexes. The constructor builds the controls through InitializeComponent, and Dispose releases
' them through the components container.
Option Strict On
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports System.Runtime.InteropServices
Imports EvriNor.FSPIProperties
Imports SyncOptionsLib
Imports SPIAgentSetLib
Imports SyncDBLib.SQL2Database
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports System.Windows.Forms.ToolTip
Imports SyncCommonLib
Imports SPICommonLib.SPICommon
Imports System.ServiceProcess
Imports SyncUtilLib.SyncUtil

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The four dock areas, one per window edge, are the regions where the toolbars of the
    ''' Infragistics toolbars manager can be docked.
    ''' </summary>
    Friend WithEvents _FSPIDesktop_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FSPIDesktop_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FSPIDesktop_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _FSPIDesktop_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents Images16x16 As System.Windows.Forms.ImageList
    Friend WithEvents Images24x24 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Toolbar manager whose toolbars sit in the four dock areas declared above.
    ''' </summary>
    Friend WithEvents ToolBarMgr As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    ''' <summary>
    ''' Connection that the SqlDataAdapter fields below can share to reach the SQL Server database.
    ''' </summary>
    Friend WithEvents SqlConnection As System.Data.SqlClient.SqlConnection
    Friend WithEvents TreeView As Infragistics.Win.UltraWinTree.UltraTree
    ''' <summary>
    ''' Each adapter fills a table of a DataSet from its select command and writes changes back
    ''' through its insert, update and delete commands.
    ''' </summary>
    Friend WithEvents FdaSQLSchedules As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLDesktopFolders As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLRelationRoots As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLJobDefinitions As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLSecurity As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLRootPaths As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLRelationAgents As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLMonitorIntervals As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLRelationRules As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLRelationRulePaths As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLAgentLogons As System.Data.SqlClient.SqlDataAdapter
    ''' <summary>
    ''' The commands come in groups of select, insert, update and delete, which matches the four
    ''' command properties of a SqlDataAdapter.
    ''' </summary>
    Friend WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand1 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand1 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand2 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand2 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand12 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand2 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand3 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand3 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand3 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand3 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand4 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand4 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand4 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand4 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand5 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand5 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand5 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand5 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand6 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand6 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand6 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand6 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand7 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand7 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand7 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand7 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand8 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand8 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand8 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand8 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand9 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand9 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand9 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand9 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand10 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand10 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand10 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand10 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand12 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand12 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand2 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand12 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand13 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand13 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand13 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand13 As System.Data.SqlClient.SqlCommand
    Friend WithEvents FdaSQLAlertData As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents FdaSQLArchiveRules As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents SqlSelectCommand14 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand14 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand14 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand14 As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' The splitter lets the user resize the docked control beside it, while PanelBody takes the
    ''' remaining area of the form.
    ''' </summary>
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents PanelBody As System.Windows.Forms.Panel
    ''' <summary>
    ''' An OLE DB connection kept separately from the SqlClient connection above.
    ''' </summary>
    Friend WithEvents OleDbConnection1 As System.Data.OleDb.OleDbConnection

	''' <summary>
	''' Used as the module part of error reports raised from this form.
	''' </summary>
	Private Const ModuleName As String = "FSPIDesktop" 'for error handling

	''' <summary>
	''' These public fields can be set or read directly by code outside the form, with no
	''' validation.
	''' </summary>
	Public TokenId As Integer
	Public UserCancel As Boolean
	Public PropClass As _StdPropClass

    ''' <summary>
    ''' Property manager field, left as Nothing until it is assigned.
    ''' </summary>
    Dim PropertyMgr As SyncProperties


    REM  ****************************************************
    REM  tracking variables for property sheet management
    REM  ****************************************************
    Private LastPropGroup As String
    ''' <summary>
    ''' Assigning this to LastPropGroup makes the next comparison with a real group id fail, so the
    ''' property sheet is rebuilt.
    ''' </summary>
    Const PropGroupNone As String = "None" REM used to set ID of prev selected obj to something that will never match a real obj id

    REM ****************************************************
    REM  Variables used in treeview refresh
    REM ****************************************************

    Private RefreshTreeBusy As Boolean
    ''' <summary>
    ''' Like RefreshTreeBusy, these flags are plain Booleans that m_QueueLock does not guard.
    ''' </summary>
    Private RefreshTreeRetry As Boolean
    ''' <summary>
    ''' Boolean fields start as False, so at construction no tool is active and no refresh is
    ''' running or pending.
    ''' </summary>
    Private ToolActive As Boolean

    ''' <summary>
    ''' SelectedNodeInfo stays Nothing until it is assigned, but LastNodeInfo is created with the
    ''' form, so it can be read before any node has been selected.
    ''' </summary>
    Private SelectedNodeInfo As TreeViewTag
    Private LastNodeInfo As New TreeViewTag
    ''' <summary>
    ''' NextRefresh starts at 0, so any time value compared against it is already past due.
    ''' </summary>
    Dim NextRefresh As Double
    Dim DisplayIsBusy As Boolean
    Dim F5Request As Boolean

    '*************************************************************************
    'Drag variables
    Private DragNodeTag As TreeViewTag
    ''' <summary>
    ''' Holds the node tag and property page type of the item being dragged, read again when the
    ''' drop is handled.
    ''' </summary>
    Private DragPropType As SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes
    ''' <summary>
    ''' Starts as Rectangle.Empty; the drag threshold area around the mouse-down point belongs here.
    ''' </summary>
    Dim DragBoxFromMouseDown As Rectangle
    ''' <summary>
    ''' Custom cursors for move and copy drags, Nothing until they are loaded.
    ''' </summary>
    Dim DragCursorMove As Cursor
    Dim DragCursorCopy As Cursor

    '*************************************************************************

    'MULTI-THREAD SAFEY THREADS, Don't try and scrap all the async messages,
    'just let them queue up and process them in groups.  This will keep
    'everything threat-safe...
    Private m_PendingObjChanges As New Queue(Of SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange)(5)
    ''' <summary>
    ''' Both queues start with capacity 5 and grow as needed, so a burst of messages is buffered
    ''' rather than dropped.
    ''' </summary>
    Private m_PendingNameChanges As New Queue(Of String)(5)
    ''' <summary>
    ''' One lock object guards both pending-change queues, so an enqueue and a dequeue of either
    ''' queue never overlap.
    ''' </summary>
    Private m_QueueLock As Object = New Object()

    'DB that this Desktop is currently communicating with, used to force
    ' refresh when switching databases
    Private m_LastDBGuid As String = ""
    ''' <summary>
    ''' Token recorded at the last refresh; comparing it with TokenId, as m_LastDBGuid is compared
    ''' with the current database, can show when a full refresh is needed.
    ''' </summary>
    Private m_TokenUsedInRefresh As Integer

    'Set to true when this desktop form is signalled to close all sub-forms
    'and prepare to shutdown.  This form is not actually shutdown because
    'it is the SPIAgtDsk component that is unloading all of the tokens.
    'This is just to prevent commands submitted after the unload request
    'was submitted.
    Private m_FormIsClosing As Boolean

    'Contol class that lets us control, start or stop, or query the current
    'status of the service
    Private SchedCtl As ServiceController

    ''' <summary>
    ''' Four Integer fields declared together, each starting at 0 until it is given a panel index.
    ''' </summary>
    Private StatusBarPanel_Status, StatusBarPanel_User, StatusBarPanel_Database, StatusBarPanel_Scheduler As Integer

    ''' <summary>
    ''' Each Declare binds a typed name to RtlMoveMemory. It copies Length bytes from the structure
    ''' passed ByRef to DestinationAddr, so Length must fit both the destination buffer and the
    ''' structure's size.
    ''' </summary>
    Private Declare Ansi Sub CopyMemoryAgentMsgRecordTrace Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Trace, ByVal Length As Integer)
    Private Declare Ansi Sub CopyMemoryAgentMsg_JobChange Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_JobChange, ByVal Length As Integer)
    Private Declare Ansi Sub CopyMemoryAgentMsg_PropertyChange Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange, ByVal Length As Integer)
    Private Declare Ansi Sub CopyMemoryAgentMsg_ReScanFiles Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_ReScanFiles, ByVal Length As Integer)
    ''' <summary>
    ''' MarshalAs LPWStr overrides the Ansi default and passes the string as UTF-16 at two bytes per
    ''' character. For example, a 10-character string needs Length 20, or 22 with its null
    ''' terminator.
    ''' </summary>
    Private Declare Ansi Sub CopyMemoryString Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)

    ''' <summary>
    ''' InitializeComponent has to run first, because every WithEvents field above is Nothing until
    ''' it creates it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose, not during finalization,
        ' and components stays Nothing if the form never created a container.
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        ' The base Form is always disposed, whichever path the call took.
        MyBase.Dispose(disposing)
    End Sub

End Class
