' Declares the state of a Windows Forms dialog: data views, grid band and column handles,
' counters, colours and list-view column indexes for file actions and history. The Dispose
' override releases the designer's component container before the base form tears down its handle
' and child controls. A group of kernel32 RtlMoveMemory declarations copies strings and several
' message structures into unmanaged memory at a given address. The constructor only builds the
' controls through InitializeComponent.
#Region "Class FSyncPreview"
Imports System
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Windows.Forms
Imports System.Math
Imports System.Drawing
Imports QuaroTo
Imports SPIDBLib
Imports SPICommonLib
Imports SPIAgentSetLib
Imports SyncAsyncMsgsLib
Imports SyncCommonLib
Imports SyncDBLib
Imports System.IO
Imports System.Data.OleDb
Imports System.Drawing.Text
Imports ObteLix
Imports Microsoft.Win32
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports System.Data.SqlClient
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Shared
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSyncPreview
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose call releases the container, not the finalizer path, and the
        ' container stays Nothing when no component needing disposal was added, so both checks
        ' guard the call.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs whether or not disposing is True, so the base form always gets to release its
        ' window handle and controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Constants"
    Private Const ModuleName As String = "FSyncPreview"
#End Region

#Region "Module level data"

    Private FileActionsGridView As DataView
    Private FileGridBindingSource As BindingSource

    Private ContextMenuFromTree As Boolean
    Private ContextMenuFromGrid As Boolean

    Private OnlyActionsAndErrorsAvailable As Boolean
    ''' <summary>
    ''' Explicitly Nothing, which is the same value the field would have by default.
    ''' </summary>
    Private SyncFilesAgent As SPIAgentItem = Nothing

    Private frmVersion As FSelectVersion

    'Versions
    Public NewAlterDate As Decimal
    Public NewCreateDate As Decimal
    Public NewFileSize As Long
    Public NewAttr As Integer
    Public NewVersion As Integer

    'Tab indexes
    Private Const IdxTabTreeList As Integer = 0
    ''' <summary>
    ''' These are zero-based tab positions: the tree list is 0, actions is 1 and filter is 2.
    ''' </summary>
    Private Const IdxTabActions As Integer = 1
    Private Const IdxTabFilter As Integer = 2

    Private Unloading As Boolean
    Private JobStarted As Boolean
    Private SyncFired As Boolean

    Private Initialized As Boolean
    Private OverrideBeep As Boolean
    Private DisplayColors As Boolean

    Private OverrideNesting As Integer

    Private NumFiles As Integer
    Private NodeId As Integer
    Private CurRelationId As Integer
    Private SkipEvents As Boolean

    Private LastTabControlIndex As Integer
    Private SinglePaneInitialized As Boolean
    ''' <summary>
    ''' This is a mutable field initialised to 5000, not a constant, so it can be changed at run
    ''' time.
    ''' </summary>
    Private MaxQuerySize As Integer = 5000
    Private LastActionListFilter As String = ""
    Private LastRootPathList As String

    ''' <summary>
    ''' Both sizing flags start True, while every other Boolean here starts False by default.
    ''' </summary>
    Private NeedFileActionsColumnSizing As Boolean = True
    Private NeedHistColumnSizing As Boolean = True
    Private AllNodesLoaded As Boolean

    'File Grid Tables
    Private FileGrid_Actions_Band As Infragistics.Win.UltraWinGrid.UltraGridBand
    Private FileGrid_Actions_Column_IsFolder As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_FileName As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_FileId As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_RelationId As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_SubFolderCalc As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_MethodCalc As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_Method As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_Flags As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Actions_Column_NodeId As Infragistics.Win.UltraWinGrid.UltraGridColumn

    Private FileGrid_Hist_Band As Infragistics.Win.UltraWinGrid.UltraGridBand
    Private FileGrid_Hist_Column_DirAction As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_FileAction As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_FileId As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_RelationId As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_RootNumber As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_AlterDate As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_ModifyDateCalc As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_CreateDate As Infragistics.Win.UltraWinGrid.UltraGridColumn
    Private FileGrid_Hist_Column_CreateDateCalc As Infragistics.Win.UltraWinGrid.UltraGridColumn


    Private ArchivePathPresent As Boolean
    Private CancelOverrides As Boolean
    Private LastTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode

    'Counts
    Private NumErrors As Integer
    Private NumExceptions As Integer
    Private NumFilesToCopy As Integer
    Private NumFilesToDelete As Integer
    Private NumFilesToStamp As Integer
    Private NumFilesScanned As Integer
    ''' <summary>
    ''' Byte totals are Long so that sums above the Integer limit of 2,147,483,647 do not overflow,
    ''' for example three 1 GB files.
    ''' </summary>
    Private NumBytesToCopy As Long
    Private NumBytesToDelete As Long

    ''' <summary>
    ''' The initial capacity is 128 characters, and the builder grows past that as text is appended.
    ''' </summary>
    Private JobRelations As New StringBuilder(128)

    Private ColorSource As System.Drawing.Color
    Private ColorDest As System.Drawing.Color
    Private ColorNormal As System.Drawing.Color
    Private ColorMissing As System.Drawing.Color
    Private ColorError As System.Drawing.Color

    ''' <summary>
    ''' These list-view column positions are fields, not constants. lvwColRelationIndex has no
    ''' initializer, so it starts at 0, the same position as lwvColRelationName, while the others
    ''' run from 1 to 4.
    ''' </summary>
    Private lwvColRelationName As Integer = 0
    Private lvwColAgentName As Integer = 1
    Private lvwColRootPath As Integer = 2
    Private lvwColRelationIndex As Integer
    Private lvwColRelationId As Integer = 3
    Private lvwColRootNumber As Integer = 4

    Private SubMethod As SubFolderMethods

    'ActionOverrides get a special image
    Private TheOverrideImage As Bitmap
    Private ActionOverrideIconIndex As Integer

#End Region

    ''' <summary>
    ''' Every declaration here binds the same RtlMoveMemory export, and each differs only in the
    ''' managed source type being marshalled. Here MarshalAs LPWStr overrides Ansi, so the text is
    ''' passed as UTF-16. Length counts bytes, so copying a 10-character string takes 20 bytes, or
    ''' 22 with its null terminator.
    ''' </summary>
    Private Declare Ansi Sub CopyMemoryString Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)
    ''' <summary>
    ''' A ByRef structure is marshalled to an unmanaged copy, and its pointer is passed as the
    ''' source. Length is the number of bytes taken from that marshalled layout, as Marshal.SizeOf
    ''' reports for the structure.
    ''' </summary>
    Private Declare Ansi Sub CopyMemorySPIAsyncInfo Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SPIAgentItem.SPIAsyncInfo, ByVal Length As Integer)
    Private Declare Ansi Sub CopyMemoryAgentMsgBlockPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsgBlockPrefix, ByVal Length As Integer)
    Private Declare Ansi Sub CopyMemoryAgentMsgRecordPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal Length As Integer)
    Private Declare Ansi Sub CopyMemoryAgentMsgRequestVersions Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsg_RequestVersions, ByVal Length As Integer)
    Private Declare Ansi Sub CopyMemoryAgentMsgPreviewUpdatedCounts Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsg_PreviewUpdatedCounts, ByVal Length As Integer)

    ''' <summary>
    ''' InitializeComponent creates and lays out the form's controls, so it must run before any
    ''' member touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class

#End Region
