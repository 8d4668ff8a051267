' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6), which is not
' to be had here: the members the suite calls (SetItemData, TwipsPerPixelX/Y, FontChangeSize, Format).
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>A list item that carries a VB6 ItemData number and shows its text.</summary>
        Private Class ItemWithData
            Public ReadOnly Text As String
            Public ReadOnly Data As Integer
            Public Sub New(ByVal Text As String, ByVal Data As Integer)
                Me.Text = Text
                Me.Data = Data
            End Sub
            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        ''' <summary>Stores ItemData on the list or combo item at Index; the item keeps its text.</summary>
        Public Sub SetItemData(ByVal Control As Control, ByVal Index As Integer, ByVal ItemData As Integer)
            Dim Items As IList
            If TypeOf Control Is ListBox Then
                Items = DirectCast(Control, ListBox).Items
            Else
                Items = DirectCast(Control, ComboBox).Items
            End If
            Dim Item As Object = Items(Index)
            Dim Text As String = DirectCast(Control, ListControl).GetItemText(Item)
            Items(Index) = New ItemWithData(Text, ItemData)
        End Sub

        ''' <summary>The ItemData stored on the item at Index (0 when none was stored).</summary>
        Public Function GetItemData(ByVal Control As Control, ByVal Index As Integer) As Integer
            Dim Items As IList = If(TypeOf Control Is ListBox, CType(DirectCast(Control, ListBox).Items, IList), DirectCast(Control, ComboBox).Items)
            Dim Item As ItemWithData = TryCast(Items(Index), ItemWithData)
            Return If(Item Is Nothing, 0, Item.Data)
        End Function

        Private Function DpiX() As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return g.DpiX
            End Using
        End Function

        Private Function DpiY() As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return g.DpiY
            End Using
        End Function

        ''' <summary>Twips (1/1440 inch) per screen pixel across.</summary>
        Public Function TwipsPerPixelX() As Single
            Return 1440.0F / DpiX()
        End Function

        ''' <summary>Twips (1/1440 inch) per screen pixel down.</summary>
        Public Function TwipsPerPixelY() As Single
            Return 1440.0F / DpiY()
        End Function

        ''' <summary>The same font at Size points.</summary>
        Public Function FontChangeSize(ByVal CurrentFont As Font, ByVal Size As Single) As Font
            Return New Font(CurrentFont.FontFamily, Size, CurrentFont.Style, GraphicsUnit.Point, CurrentFont.GdiCharSet, CurrentFont.GdiVerticalFont)
        End Function

        ''' <summary>VB6 Format: the value formatted by the style, as the VB run-time's Format does.</summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

    End Module

End Namespace
