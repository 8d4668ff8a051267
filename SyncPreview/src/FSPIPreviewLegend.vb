Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Legend window for the preview screen: one row per entry of EventMsg, with an icon in one column
''' and its message text in the next. When not running an archive, the four archive-only rows are
''' left out and the rows below move up.
''' </summary>
Friend Class FSPIPreviewLegend
Inherits System.Windows.Forms.Form
	
	Const ModuleName As String = "FSPIPreviewLegend"
	
	Public PreviewForm As FSyncPreview
	Private Unloading As Boolean
	
	''' <summary>
	''' Holds 23 messages, indices 0 to 22. Each index must match the same Case in the Paint
	''' handler, which draws that row's icon.
	''' </summary>
	Dim EventMsg(22) As String 'List of event icons

  ''' <summary>
  ''' Set in Load and used by Paint for row spacing. Until Load has run, both are 0 and the rows are
  ''' packed 4 pixels apart.
  ''' </summary>
  Private MaxTextLength, MaxTextHeight As Single
	
	Private Sub FSPIPreviewLegend_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
		If Unloading Then Exit Sub
    If Not PreviewForm Is Nothing Then Me.BringToFront()
	End Sub
	
	Private Sub FSPIPreviewLegend_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
    ' Initial load of form performed here
    ' Sets icon
    ' Populates list of event icons
    ' Initializes form size to fit list exactly

    Dim XScale, YScale As Single
    Dim LoopCnt, ListsPerColumn As Integer
    Dim TextSizing As System.Drawing.SizeF
    Dim RoutineHandle As Integer

    Try
      ' The handle is popped in Finally, so the push and pop stay paired even when an exception is
      ' caught below.
      RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".FSPIPreviewLegend_Load", STACK_ONLY)

      Me.Icon = frmSyncPreview.Icon

      ' Defines twip scale value for all forms to add support for high res displays
      If Not (VB6.TwipsPerPixelX = 15) Or Not (VB6.TwipsPerPixelY = 15) Then
        ' 15 twips per pixel is 96 DPI. At 120 DPI there are 12 twips per pixel, so YScale = 0.8
        ' and an 8.25 pt font becomes 6.6 pt.
        XScale = VB6.TwipsPerPixelX / 15
        YScale = VB6.TwipsPerPixelY / 15
        Me.Font = VB6.FontChangeSize(Me.Font, Me.Font.SizeInPoints * YScale)
        ' The scaled font is never allowed below 6.6 pt.
        If Me.Font.SizeInPoints < 6.6 Then Me.Font = VB6.FontChangeSize(Me.Font, 6.6)
      End If

      ' Fetch Event Icon List Messages
      EventMsg(0) = SPI_Msg(1807) ' Selected data format
      ' Indices 4, 7, 13 and 16 are the archive-only rows that Paint hides when not running an
      ' archive.
      EventMsg(1) = SPI_Msg(3568) ' Preview Action Set (standardized)
      EventMsg(2) = SPI_Msg(1808) ' Change to Sync (from Replace)
      EventMsg(3) = SPI_Msg(1809) ' Change to Copy (from Delete)
      EventMsg(4) = SPI_Msg(2778) ' Change to Delete (from Copy)
      EventMsg(5) = SPI_Msg(1810) ' Change to Replace (from Sync) (change the data format in Options final check)
      EventMsg(6) = SPI_Msg(1811) ' Change to Delete (from Replace) (change the data format in Options final check)
      EventMsg(7) = SPI_Msg(2779) ' Change to Copy (from Sync)
      EventMsg(8) = SPI_Msg(1812) ' New key is different than new data
      EventMsg(9) = SPI_Msg(1813) ' Restore to last sync
      EventMsg(10) = SPI_Msg(1814) ' Time stamp difference (If the time on one system is wrong)
      EventMsg(11) = SPI_Msg(1815) ' Not changed but last modified changes
      EventMsg(12) = SPI_Msg(1816) ' Attributes (readonly, hidden)
      EventMsg(13) = SPI_Msg(2780) ' Subfolder Replace/Delete
      EventMsg(14) = SPI_Msg(3569) ' Change to None
      EventMsg(15) = SPI_Msg(1818) ' Confirm Changes Check Box = No (Confirm Dialogs without a check box)
      EventMsg(16) = SPI_Msg(2781) ' Follow Links (archive not current)
      EventMsg(17) = SPI_Msg(2268) ' Duplicate
      EventMsg(18) = SPI_Msg(2266) ' Rename subfolder
      EventMsg(19) = SPI_Msg(1819) ' Drop and drag file/folder
      EventMsg(20) = SPI_Msg(1820) ' Right Mouse Set data format in folder tree
      EventMsg(21) = SPI_Msg(1821) ' Double click file/folder
      EventMsg(22) = SPI_Msg(1822) ' Confirm All override

      ' Reset before measuring, so the sizes come only from this list and the current font.
      MaxTextLength = 0
      MaxTextHeight = 0

      ' Calculate Line Advances and Maximum Line Length
      For LoopCnt = LBound(EventMsg) To UBound(EventMsg)
        ' Measured with the form font, which may have been rescaled above, so this must come after
        ' the font change.
        TextSizing = TextSize(EventMsg(LoopCnt))
        If TextSizing.Width > MaxTextLength Then
          MaxTextLength = TextSizing.Width
        End If
        If TextSizing.Height > MaxTextHeight Then
          MaxTextHeight = TextSizing.Height
        End If
      Next

      'Set dimensions of FSPIPreviewLegend
      ListsPerColumn = EventMsg.Length
      ' The 4 must equal the number of Cases that set DecrementTextRow in Paint (4, 7, 13, 16).
      ' The client height becomes 16 + rows * (MaxTextHeight + 4). For example, 19 rows at 13 px
      ' give 16 + 19 * 17 = 339.
      If Not RunningArchive Then
        'Omit actions not displayed on main preview if not running archive.
        ListsPerColumn = ListsPerColumn - 4
      End If
      'Increase the form height 16 twips for borders and menu
      Me.Height = Me.Height + 16 - Me.ClientSize.Height + (ListsPerColumn * (CInt(MaxTextHeight) + 4))
      ' Width minus ClientSize.Width is the frame width, so the client width becomes MaxTextLength
      ' + 28. Text starts at x = 26, which leaves 2 pixels at the right.
      Me.Width = Me.Width + 28 - Me.ClientSize.Width + CInt(MaxTextLength)

    Catch ex As Exception
      ' Errors are reported but not rethrown, so the form can still open at its designer size.
      SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
    Finally
      cSPI.SPI_RoutinePop(RoutineHandle)
    End Try
  End Sub

  ''' <summary>
  ''' Returns the size in pixels for this form's display, using the form font when no font is
  ''' passed.
  ''' </summary>
  Private Function TextSize(ByRef StringText As String, Optional ByRef StringFont As System.Drawing.Font = Nothing) As System.Drawing.SizeF
    ' Calculates the size of text displayed using a specific font
    ' If StringFont missing or Null, then use control's

    If StringFont Is Nothing Then
      ' If no font is supplied, use control's
      Using G As System.Drawing.Graphics = CreateGraphics()
        TextSize = G.MeasureString(StringText, Me.Font)
      End Using
    Else
      Using G As System.Drawing.Graphics = CreateGraphics()
        TextSize = G.MeasureString(StringText, StringFont)
      End Using
    End If

  End Function

  ''' <summary>
  ''' Needs PreviewForm set before the form is shown, because every icon comes from it. A skipped
  ''' row draws no text and raises SkipTextRow, so later rows move up one row each.
  ''' </summary>
  Private Sub FSPIPreviewLegend_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    Dim EventListNum As Integer
    Dim NewTop, NewLeft As Integer
    Dim NewGenPoint As System.Drawing.PointF
    Dim DecrementTextRow As Boolean
    Dim SkipTextRow As Integer

    SkipTextRow = 0

    ' Paints the bitmaps and text in the right column
    For EventListNum = LBound(EventMsg) To UBound(EventMsg)
      NewLeft = 4 'Left margin
      ' For example, with MaxTextHeight 13, entry 5 and one skipped row before it: 9 + 17 * 4 =
      ' 77.
      NewTop = 9 + ((CInt(MaxTextHeight) + 4) * (EventListNum - SkipTextRow))
      NewGenPoint = New System.Drawing.PointF(NewLeft, NewTop)

      ' ---  ICON ROW ---
      Select Case EventListNum
        ' This row has text only and no icon.
        Case 0
          ' Selected data format
        Case 1
          'Preview Action = Set
          e.Graphics.DrawImage(Me.PreviewForm.Icons16x16.Images(4), NewGenPoint)
        Case 2
          ' Replace subfolder to sync 1 way
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(4, True, False), NewGenPoint)
        Case 3
          '   Replace subfolder to copy 1 way
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(4, False, False), NewGenPoint)
        Case 4
          '   Replace subfolder to delete (details)
          If RunningArchive Then
            e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(17, False, False), NewGenPoint)
          Else
            ' Skips this entry's text and gives its row to the next entry.
            DecrementTextRow = True
          End If
        Case 5
          'Sync subfolder to copy 1 way
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(5, True, False), NewGenPoint)
        Case 6
          'Sync subfolder to create (details)
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(5, False, False), NewGenPoint)
        Case 7
          'Sync subflder to delete (details)
          If RunningArchive Then
            e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(16, False, False), NewGenPoint)
          Else
            DecrementTextRow = True
          End If
        Case 8
          'Copy subfolder to create (details)
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(6, False, False), NewGenPoint)
        Case 9
          'Copy subfolder to sync 1 way?
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(7, True, False), NewGenPoint)
        Case 10
          'Copy subfolder to copy 1 way (details)
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(7, False, False), NewGenPoint)
        Case 11
          'Delete subfolder to sync 1 way  (details)
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(8, True, False), NewGenPoint)
        Case 12
          'Delete subfolder to copy (details)
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(8, False, False), NewGenPoint)
        Case 13
          ' Subfolder Replace/Delete icon
          If RunningArchive Then
            e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(15, False, False), NewGenPoint)
          Else
            DecrementTextRow = True
          End If
        Case 14 ' Change no next subfolder action to sync (subfolder) NEW Option Button
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(9, True, False), NewGenPoint)
        Case 15 ' Change no next subfolder action to none (subfolder) NEW Option Button
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(9, False, False), NewGenPoint)
        Case 16
          ' Show follow links (archive not current)
          If RunningArchive Then
            e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(18, False, False), NewGenPoint)
          Else
            DecrementTextRow = True
          End If
        Case 17
          ' Duplicate Bitmap
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(14, True, False), NewGenPoint)
        Case 18
          ' Rename subfolder
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(14, False, False), NewGenPoint)
        Case 19
          ' Drop and drag file/folder
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(10, False, False), NewGenPoint)
        Case 20
          ' Right Mouse Set data format in folder tree
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(11, False, False), NewGenPoint)
        Case 21
          ' Double click file/folder
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(12, False, False), NewGenPoint)
        Case 22
          ' Confirm All override
          e.Graphics.DrawImage(Me.PreviewForm.GetActionImage(3, False, True), NewGenPoint)
      End Select

      ' The flag is cleared after each skip, so it affects only the entry that set it.
      If DecrementTextRow = False Then
        ' Draw text next to icon in next column over
        NewLeft = 26 'Left margin
        ' Same top as the icon, so icon and text line up. The x of 26 leaves room for the icon
        ' drawn at x = 4.
        NewTop = 9 + ((CInt(MaxTextHeight) + 4) * (EventListNum - SkipTextRow))
        NewGenPoint = New System.Drawing.PointF(NewLeft, NewTop)
        Using TextBrush As New System.Drawing.SolidBrush(Me.ForeColor)
          e.Graphics.DrawString(EventMsg(EventListNum), Me.Font, TextBrush, NewGenPoint)
        End Using
      Else
        ' Don't draw text for the icon above.
        SkipTextRow = SkipTextRow + 1
        DecrementTextRow = False
      End If
    Next
	End Sub
End Class
