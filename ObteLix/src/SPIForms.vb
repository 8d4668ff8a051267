Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

Public Class SPIForms

  Private Const ModuleName As String = "SPIForms"

  Public Const lvwAutoSize As Integer = -1
  Public Const lvwAutoSizeHdr As Integer = -2

  Enum SPIStatusBarEnum
    SPIStatusBarAdd
    SPIStatusBarRemove
    SPIStatusBarInit
    SPIStatusBarReplace
    ' The other names callers give the same four actions.
    DefaultPanel = SPIStatusBarAdd
    StatMainSPIPane = SPIStatusBarAdd
    SPIStatusBarMessageText = SPIStatusBarAdd
    SPIStatusBarSetMessage = SPIStatusBarAdd
    SPIStatusBar_Text = SPIStatusBarAdd
    SPIStatusBarEnum_Status = SPIStatusBarAdd
    SPISTATUS_ADDMSG = SPIStatusBarAdd
    SPI_SB_RIGHT = SPIStatusBarAdd
    sbShowText = SPIStatusBarAdd
    pnlInfo = SPIStatusBarAdd
    Level = SPIStatusBarRemove
    StatMainSPIPaneRestore = SPIStatusBarRemove
    SPIStatusBarMessageRestore = SPIStatusBarRemove
    SPIStatusBarClearMessage = SPIStatusBarRemove
    SPIStatusBar_Reset = SPIStatusBarRemove
    SPIStatusBarEnum_Text = SPIStatusBarRemove
    SPISTATUS_REMOVING = SPIStatusBarRemove
    SPI_SB_RESTORE = SPIStatusBarRemove
    SPI_NewSBMsgLevel = SPIStatusBarRemove
    sbHideText = SPIStatusBarRemove
    pnlStatus = SPIStatusBarRemove
    SPI_NoSBMsgLevel = SPIStatusBarInit
    StatMainSPIPaneUpdate = SPIStatusBarReplace
  End Enum

  Private Structure TPointAPI
    Dim X As Integer
    Dim Y As Integer
  End Structure

  Private Structure THitTestInfo
    Dim pt As TPointAPI
    Dim Flags As Integer
    Dim hItem As IntPtr
  End Structure

  Private Structure TSaveList
    Dim Image As String
    Dim SelImage As String
  End Structure

  Private mForm As Form
  Private mStatusBarMessageStack() As String
  Private mStatusBarCursorStack() As Cursor
  Private mStatusBarEnabledStack() As Boolean
  Private mNumStatusBarItems As Integer
  Private mStatusBar As StatusBar
  Private mStatusStrip As StatusStrip

  Private Declare Function MessageBeep Lib "user32" (ByVal wType As Integer) As Integer

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Function SPI_EditCopyProc() As Boolean

    On Error GoTo ErrHandler

    Dim CB As IDataObject
    Dim TextBox As TextBox
    Dim ComboBox As ComboBox
    Dim ListBox As ListBox
    Dim PictureBox As PictureBox

    ' Copies whatever the focused control of the active form holds: selected text, a picture, or a
    ' list's selected value (the selected item's text when the list is not bound).
    If TypeOf Form.ActiveForm.ActiveControl Is TextBox Then

      TextBox = CType(Form.ActiveForm.ActiveControl, TextBox)

      CB = New DataObject()
      If TextBox.SelectionLength = 0 Then
        MessageBeep(MessageBeepEnum.MB_ICONEXCLAMATION)
      Else
        CB.SetData(DataFormats.Text, TextBox.SelectedText)
        Clipboard.SetDataObject(CB)
      End If

    ElseIf TypeOf Form.ActiveForm.ActiveControl Is ComboBox Then

      ComboBox = CType(Form.ActiveForm.ActiveControl, ComboBox)

      CB = New DataObject()
      If ComboBox.SelectionLength = 0 Then
        MessageBeep(MessageBeepEnum.MB_ICONEXCLAMATION)
      Else
        CB.SetData(DataFormats.Text, ComboBox.SelectedText)
        Clipboard.SetDataObject(CB)
      End If

    ElseIf TypeOf Form.ActiveForm.ActiveControl Is PictureBox Then

      PictureBox = CType(Form.ActiveForm.ActiveControl, PictureBox)

      CB = New DataObject()
      CB.SetData(DataFormats.Bitmap, PictureBox.Image)
      Clipboard.SetDataObject(CB)

    ElseIf TypeOf Form.ActiveForm.ActiveControl Is ListBox Then

      ListBox = CType(Form.ActiveForm.ActiveControl, ListBox)
      CB = New DataObject()
      CB.SetData(DataFormats.Text, If(ListBox.SelectedValue, ListBox.Text))
      Clipboard.SetDataObject(CB)

    Else

      Exit Function

    End If

    ' An empty text selection only beeps and still returns True. False comes only from a focused
    ' control of another type or an error, including when no form is active.
    SPI_EditCopyProc = True

    Exit Function

ErrHandler:

    Exit Function ' If Object does not support Copy

  End Function

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Function SPI_EditCutProc() As Boolean

    On Error GoTo ErrHandler

    Dim CB As IDataObject
    Dim TextBox As TextBox
    Dim ComboBox As ComboBox
    Dim ListBox As ListBox
    Dim PictureBox As PictureBox

    If TypeOf Form.ActiveForm.ActiveControl Is TextBox Then

      TextBox = CType(Form.ActiveForm.ActiveControl, TextBox)

      CB = New DataObject()
      If TextBox.SelectionLength = 0 Then
        MessageBeep(MessageBeepEnum.MB_ICONEXCLAMATION)
      Else
        CB.SetData(DataFormats.Text, TextBox.SelectedText)
        Clipboard.SetDataObject(CB)
        TextBox.SelectedText = ""
      End If

    ElseIf TypeOf Form.ActiveForm.ActiveControl Is ComboBox Then

      ComboBox = CType(Form.ActiveForm.ActiveControl, ComboBox)

      CB = New DataObject()
      If ComboBox.SelectionLength = 0 Then
        MessageBeep(MessageBeepEnum.MB_ICONEXCLAMATION)
      Else
        CB.SetData(DataFormats.Text, ComboBox.SelectedText)
        Clipboard.SetDataObject(CB)
        ComboBox.SelectedText = ""
      End If

    ElseIf TypeOf Form.ActiveForm.ActiveControl Is PictureBox Then

      PictureBox = CType(Form.ActiveForm.ActiveControl, PictureBox)

      CB = New DataObject()
      CB.SetData(DataFormats.Bitmap, PictureBox.Image.Clone())
      Clipboard.SetDataObject(CB)
      PictureBox.Image.Dispose()
      PictureBox.Image = Nothing

    ElseIf TypeOf Form.ActiveForm.ActiveControl Is ListBox Then

      ListBox = CType(Form.ActiveForm.ActiveControl, ListBox)
      CB = New DataObject()
      CB.SetData(DataFormats.Text, If(ListBox.SelectedValue, ListBox.Text))
      Clipboard.SetDataObject(CB)

    Else

      Exit Function

    End If

    SPI_EditCutProc = True

    Exit Function

ErrHandler:

    Exit Function ' If Object does not support Copy

  End Function

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Function SPI_EditPasteProc() As Boolean

    Try

      ' Only text and combo boxes take a paste. Anything else, or any exception, returns False.
      Dim CB As IDataObject
      Dim TextBox As TextBox
      Dim ComboBox As ComboBox

      If TypeOf Form.ActiveForm.ActiveControl Is TextBox Then

        TextBox = CType(Form.ActiveForm.ActiveControl, TextBox)

        CB = Clipboard.GetDataObject()
        TextBox.SelectedText = CStr(CB.GetData(DataFormats.Text))
        SPI_EditPasteProc = True

      ElseIf TypeOf Form.ActiveForm.ActiveControl Is ComboBox Then

        ComboBox = CType(Form.ActiveForm.ActiveControl, ComboBox)

        CB = Clipboard.GetDataObject()
        ComboBox.SelectedText = CStr(CB.GetData(DataFormats.Text))
        SPI_EditPasteProc = True

      End If

    Catch ex As Exception
    End Try

  End Function

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Function SPI_UpdateStatusBar(ByVal Action As SPIStatusBarEnum, _
                                      Optional ByVal StatusMsg As String = "", _
                                      Optional ByVal StatusIndex As Integer = -1, _
                                      Optional ByVal MousePointer As Cursor = Nothing, _
                                      Optional ByVal StatusBar As StatusBar = Nothing, _
                                      Optional ByVal StatusStrip As StatusStrip = Nothing, _
                                      Optional ByVal IgnoreIfOthers As Boolean = False) As Integer

    Dim i As Integer
    Dim IsEnabled As Boolean
    Dim ThisRoutine As Integer

    Try
      ThisRoutine = cSPI.SPI_RoutinePush("SPIForms.SPI_UpdateStatusBar", -2)

      ' First call only: slot 0 holds the default ready message and cursor, and entries 1 to the
      ' count are the pushed messages. Slot 0 is never removed, so the count can drop to 0 but
      ' never below.
      If Me.mNumStatusBarItems = 0 AndAlso Me.mStatusBar Is Nothing AndAlso Me.mStatusStrip Is Nothing Then
        ' Set a default message and cursor, Message can be changed by calling for SPIStatusBarInit only
        ' The cursor is restored when the message stack is empty by removing cursors one at a time from the cursor stack.
        ' The last message is restored by removing messages and restoring the form enabled state
        ReDim Me.mStatusBarMessageStack(5)
        ReDim Me.mStatusBarCursorStack(5)
        ReDim Me.mStatusBarEnabledStack(5)
        Me.mStatusBarMessageStack(0) = SPI_Msg(MsgEnum.MSPIStatusBarReady, New String() {})
        Me.mStatusBarCursorStack(0) = System.Windows.Forms.Cursors.Default
        Me.mStatusBarEnabledStack(0) = True
      End If

      ' The latest bar or strip passed in also decides which form gets its cursor and enabled
      ' state changed. A strip takes priority over a bar when both are set.
      If StatusBar IsNot Nothing Then
        Me.mStatusBar = StatusBar
        If Me.mStatusBar IsNot Nothing Then
          Me.mForm = Me.mStatusBar.FindForm
        End If
      End If

      If StatusStrip IsNot Nothing Then
        Me.mStatusStrip = StatusStrip
        If Me.mStatusStrip IsNot Nothing Then
          Me.mForm = Me.mStatusStrip.FindForm
        End If
      End If

      If cSPI.cSPILog.LogIsActive Then
        cSPI.cSPILog.InsertMsg(String.Format("Action={0}, IgnoreIfOthers={1}, StatusIndex={2}, StatusMsg={3}", _
          Action.ToString, IgnoreIfOthers.ToString, StatusIndex, StatusMsg), True, True)
        If MousePointer IsNot Nothing Then
          cSPI.cSPILog.InsertMsg(String.Format("MousePointer={0}", MousePointer.ToString), True, True)
        End If
      End If

      Select Case Action
        Case SPIStatusBarEnum.SPIStatusBarAdd
          ' With IgnoreIfOthers, an Add while any message is already stacked changes nothing.
          If IgnoreIfOthers AndAlso Me.mNumStatusBarItems > 0 Then
            SPI_UpdateStatusBar = 0
            Exit Try
          End If
          ' Increase buffer size if needed
          If Me.mNumStatusBarItems >= UBound(Me.mStatusBarMessageStack) Then
            ReDim Preserve Me.mStatusBarMessageStack(UBound(Me.mStatusBarMessageStack) + 5)
            ReDim Preserve Me.mStatusBarCursorStack(UBound(Me.mStatusBarMessageStack) + 5)
            ReDim Preserve Me.mStatusBarEnabledStack(UBound(Me.mStatusBarMessageStack) + 5)
          End If
          ' Increment counter and put info in buffer
          Me.mNumStatusBarItems += 1
          Me.mStatusBarMessageStack(Me.mNumStatusBarItems) = StatusMsg
          ' With no form known, nothing is saved to restore, and the cursor is left unchanged.
          If Me.mForm Is Nothing Then
            Me.mStatusBarCursorStack(Me.mNumStatusBarItems) = Nothing
            Me.mStatusBarEnabledStack(Me.mNumStatusBarItems) = True
          Else
            Me.mStatusBarCursorStack(Me.mNumStatusBarItems) = Me.mForm.Cursor
            Me.mStatusBarEnabledStack(Me.mNumStatusBarItems) = Me.mForm.Enabled
            IsEnabled = Me.mForm.Enabled
            If MousePointer IsNot Nothing Then
              Me.mForm.Cursor = MousePointer
            End If
          End If

        Case SPIStatusBarEnum.SPIStatusBarRemove
          ' Index 0 with no message is a no-op, so the default entry can't be removed.
          If StatusIndex = 0 AndAlso Len(StatusMsg) = 0 Then
            Exit Try
          End If
          If StatusIndex <= 0 AndAlso Len(StatusMsg) > 0 Then
            ' Remove the most recent occurence of the passed message from list.
            For i = 1 To Me.mNumStatusBarItems
              If Me.mStatusBarMessageStack(i) = StatusMsg Then
                Exit For
              End If
            Next i
            ' If no entry matches, the loop leaves i one past the count, so the range check below
            ' skips the removal. The search runs upward from entry 1, so the oldest matching entry
            ' is the one taken.
            StatusIndex = i
          End If
          ' If StatusIndex is -1, reset to the last item.
          If StatusIndex = -1 Then
            StatusIndex = Me.mNumStatusBarItems
          End If
          If StatusIndex <= Me.mNumStatusBarItems AndAlso StatusIndex > 0 Then
            ' Verify the index is in range of currently used items.
            If Not Me.mForm Is Nothing Then
              ' Set the defaults from the message index item being removed.
              If Not (Me.mStatusBarCursorStack(StatusIndex) Is Nothing) Then
                Me.mForm.Cursor = Me.mStatusBarCursorStack(StatusIndex)
                IsEnabled = Me.mStatusBarEnabledStack(Me.mNumStatusBarItems)
              End If
            End If
            ' Decrement counter and put info in buffer as nothing is really removed.
            Me.mNumStatusBarItems = StatusIndex - 1
          End If

        Case SPIStatusBarEnum.SPIStatusBarInit
          ' Leave current items alone and update cursor from specified control

        Case SPIStatusBarEnum.SPIStatusBarReplace
          If StatusIndex <= Me.mNumStatusBarItems AndAlso StatusIndex > 0 Then
            ' Verify the index is in range of currently used items.
            If Not Me.mForm Is Nothing Then
              ' Set the defaults from the message index item be replaced.
              If Not (Me.mStatusBarCursorStack(StatusIndex) Is Nothing) Then
                Me.mForm.Cursor = Me.mStatusBarCursorStack(StatusIndex)
              End If
            End If
            ' An in-range index truncates the stack to that entry before it is overwritten. An
            ' index of -1 or one past the count leaves the count alone, so the top entry is
            ' overwritten, or slot 0 when the stack is empty.
            Me.mNumStatusBarItems = StatusIndex
          End If
          Me.mStatusBarMessageStack(Me.mNumStatusBarItems) = StatusMsg
          If Not Me.mForm Is Nothing Then
            If Not (MousePointer Is Nothing) Then
              Me.mForm.Cursor = MousePointer
            End If
          End If
      End Select

      If Not Me.mStatusBar Is Nothing OrElse Not Me.mStatusStrip Is Nothing Then
        ' Set the status bar message and cursor and enabled state of the referenced form
        If Me.mNumStatusBarItems >= 0 Then
          If Not Me.mStatusStrip Is Nothing Then
            Me.mStatusStrip.Items(0).Text = Me.mStatusBarMessageStack(Me.mNumStatusBarItems)
          Else
            Me.mStatusBar.Panels(0).Text = Me.mStatusBarMessageStack(Me.mNumStatusBarItems)
          End If
        End If
        If Not Me.mForm Is Nothing Then
          ' The form's enabled state follows its cursor: a wait cursor disables the form, and any
          ' other cursor enables it again. It is not taken from the enabled stack.
          If Me.mForm.Cursor.Equals(System.Windows.Forms.Cursors.WaitCursor) Then
            If Me.mForm.Enabled Then
              Me.mForm.Enabled = False
            End If
          Else
            If Not Me.mForm.Enabled Then
              Me.mForm.Enabled = True
            End If
          End If
        End If
      End If

      ' After an Add this is the index of the new entry, which a caller can later pass as
      ' StatusIndex to Remove or Replace. An ignored Add returns 0.
      SPI_UpdateStatusBar = Me.mNumStatusBarItems
      cSPI.cSPILog.InsertMsg("New NumStatusItems=" & CStr(Me.mNumStatusBarItems) & " (index value returned)", True, True)
      ' Lets the new status text and cursor paint before the caller goes on with its work; other
      ' queued events can run here too.
      System.Windows.Forms.Application.DoEvents()

    Catch ex As Exception
      SPI_AssertErrAttach(ex, "", "")
      Throw
    End Try

    cSPI.SPI_RoutinePop(ThisRoutine)

  End Function

  ' Used for a TreeView, None child nodes normally have no + even though they may contain children.
  ' Typically these node children are delayed loading children when the node is selected the first time.
  ' To force the + to show this text can be added to the node if there is no children nodes.
#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub tvwAddEmptyNode(ByVal ParentNode As TreeNode)
    ' Adds at most one placeholder, and only to a node that has no children. The placeholder has
    ' empty text.
    If ParentNode.GetNodeCount(False) = 0 Then
      ParentNode.Nodes.Add("")
    End If
  End Sub

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub lvwSetSubItem(ByVal Item As ListViewItem, ByVal Index As Int16, ByVal NewValue As String)
    'if the value is not going to change then don't waste time setting it.
    If Len(NewValue) = 0 Then NewValue = " "
    If Not (Item.SubItems(Index).Text = NewValue) Then Item.SubItems(Index).Text = NewValue
  End Sub

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub lvwSetImageIndex(ByVal Item As ListViewItem, ByVal NewValue As Integer)
    'if the value is not going to change then don't waste time setting it.
    If Not (Item.ImageIndex = NewValue) Then Item.ImageIndex = NewValue
  End Sub

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Function lvwSaveHeaderWidths(ByVal ListView As ListView, Optional ByVal AutoSize As Boolean = False) As Integer()
    Dim ColumnHeader As ColumnHeader
    Dim WidthsRtn() As Integer
    Dim ThisRoutine As Integer = cSPI.SPI_RoutinePush("SPIForms.lvwSaveHeaderWidths", -2)
    Dim Widths() As Integer

    ' A list with no columns returns a zero-length array, not Nothing. Widths are stored by column
    ' Index.
    If ListView.Columns.Count > 0 Then

      ReDim Widths(ListView.Columns.Count - 1)
      For Each ColumnHeader In ListView.Columns
        ' AutoSize fits each column to its header before reading it. The last column keeps its
        ' current width, because lvwSetColumnWidth skips -2 on that column.
        If AutoSize Then Call lvwSetColumnWidth(ColumnHeader, lvwAutoSizeHdr)
        Widths(ColumnHeader.Index) = ColumnHeader.Width
      Next ColumnHeader

      ReDim WidthsRtn(ListView.Columns.Count - 1)
      Array.Copy(Widths, WidthsRtn, Widths.Length)

    Else

      ReDim WidthsRtn(-1)

    End If

    cSPI.SPI_RoutinePop(ThisRoutine)
    Return WidthsRtn

  End Function

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub lvwSetColumnWidth(ByVal Column As ColumnHeader, Optional ByVal NewWidth As Integer = lvwAutoSize, Optional ByVal MaxHeaderOrText As Boolean = False, Optional ByVal HeaderWidths() As Integer = Nothing)
    'if the value is not going to change then don't waste time setting it.
    'Work around a flicker problem when resizing columns when listview is visible
    'Make listview not visible, resize, and the make it visible again

    Dim Width As Integer
    Dim CurrentWidth As Integer
    Dim Left As Integer
    Dim Parent As Control = Nothing

    ' Only the Details view is resized; other views return before anything is changed.
    If Column.ListView.View <> View.Details Then Exit Sub

    Dim Visibility As Boolean
    Dim ThisRoutine As Integer
    ThisRoutine = cSPI.SPI_RoutinePush("SPIForms.lvwsetColumnWidth", -2)
    On Error GoTo ErrHandler

    Dim CurrentHdrWidth As Integer

    With Column.ListView
      Visibility = .Visible
      Left = .Left
      Parent = .Parent
      ' Runs only when the list is hidden: it is moved onto its form and placed off screen, one
      ' list width plus one form width to the left. For example, a 300-pixel list on an 800-pixel
      ' form goes to -1100 while it is shown.
      If Visibility = False Then
        .Visible = False
        ' Alternative to .BorderStyle = BorderStyles.None is to remove the parent.
        ' The parent here must be the FindForm Form, or the value of Left will be wrong
        .Parent = CType(.FindForm, Control)
        ' Move it off screen so it won't ever be visible
        .Left = -.Width - .Parent.Width
        .Visible = True
      End If
    End With

    If MaxHeaderOrText = False Then
      If NewWidth = lvwAutoSizeHdr AndAlso Column.Index = Column.ListView.Columns.Count - 1 Then
        'use of -2 on the last column can causes horizontal scroll bar to grow one full
        '  screen and never shrink. This seems to be a known problem with the listview control
      Else
        Column.Width = NewWidth
        If NewWidth = lvwAutoSize Then
          Call lvwAdjustFirstColumnWidth(Column)
        End If
      End If
    Else
      'get the longest of these: header, text, and header width
      'both the width and the text can be resized with auto so the value could change slightly
      CurrentWidth = Column.Width
      ' The column ends at the largest of its current width, NewWidth, the fitted content width
      ' and the header width. For example, current 80, content 120 and header 95 give 120.
      If NewWidth > CurrentWidth Then CurrentWidth = NewWidth
      Column.Width = lvwAutoSize
      Call lvwAdjustFirstColumnWidth(Column)
      Width = Column.Width
      If Width > CurrentWidth Then CurrentWidth = Width
      If Not HeaderWidths Is Nothing Then
        'this will already be adjusted for the first column for images
        CurrentHdrWidth = HeaderWidths(Column.Index)
        If CurrentHdrWidth > CurrentWidth Then CurrentWidth = CurrentHdrWidth
      Else
        Column.Width = lvwAutoSizeHdr
        Width = Column.Width
        CurrentHdrWidth = Width
        If CurrentHdrWidth > CurrentWidth Then CurrentWidth = CurrentHdrWidth
      End If
      ' Width holds the last measured width, which the column already has, so it is set again only
      ' when the maximum differs.
      If Not Width = CurrentWidth Then Column.Width = CurrentWidth
    End If

ExitRoutine:

    If Not Visibility Then
      With Column.ListView
        ' Restore the original parent (may be Nothing) and it's left property value, and hide it
        ' again when its parent is shown (under a hidden parent its own visibility cannot be told)
        .Parent = Parent
        .Left = Left
        If Parent Is Nothing OrElse Parent.Visible Then .Visible = False
      End With
    End If

    cSPI.SPI_RoutinePop(ThisRoutine)
    Exit Sub
    Resume

ErrHandler:

    ' Any error is reported and then jumps to ExitRoutine, so the parent and left position are
    ' still restored.
    cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, True)
    Resume ExitRoutine

  End Sub

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Private Sub lvwAdjustFirstColumnWidth(ByVal Column As ColumnHeader)
    ' Widens only column 0, and only when a small image list is set, by the icon width plus 4. For
    ' example, 16-pixel icons add 20.
    If Column.Index = 0 Then
      With Column.ListView
        If Not (.SmallImageList Is Nothing) Then
          Column.Width = Column.Width + .SmallImageList.ImageSize.Width + 4
        End If
      End With
    End If
  End Sub

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub lvwAutoSizeColumns(ByVal ListView As ListView, Optional ByVal MaxHeaderOrText As Boolean = True, Optional ByVal LastColumnVisible As Boolean = True, Optional ByVal HeaderWidths() As Integer = Nothing)
    Dim Width As Integer
    Dim Column As ColumnHeader
    Dim ThisRoutine As Integer
    ThisRoutine = cSPI.SPI_RoutinePush("SPIForms.lvwAutoSizeColumns", -2)

    On Error GoTo ErrHandler

    If ListView.Columns.Count < 1 Then GoTo ExitRoutine

    For Each Column In ListView.Columns
      ' Zero-width columns are left alone, so hidden columns stay hidden.
      If Column.Width = 0 Then
        'skip zero width column
      Else
        If MaxHeaderOrText Then
          ' Width is never assigned here, so NewWidth is 0 and adds nothing to the maximum.
          Call lvwSetColumnWidth(Column, Width, MaxHeaderOrText, HeaderWidths)
        Else
          If (Column.Index = ListView.Columns.Count - 1) AndAlso LastColumnVisible Then
            Call lvwSetColumnWidth(Column, lvwAutoSizeHdr)
          Else
            Call lvwSetColumnWidth(Column)
          End If
        End If
      End If
    Next Column

ExitRoutine:

    cSPI.SPI_RoutinePop(ThisRoutine)
    Exit Sub

ErrHandler:

    cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, True)
    Resume ExitRoutine

  End Sub

#Region " New() - Initialize the SPIForms Object "

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub New(ByVal clsSPI As SPICommonLib.SPICommon)
    cSPI = clsSPI
  End Sub

#End Region

End Class
