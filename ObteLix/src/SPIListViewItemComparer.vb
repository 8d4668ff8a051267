' Orders ListView items by one or more subitem columns. Either constructor, SetColumn or
' SetColumns fills two parallel arrays (column indexes and their data types) and sets a direction
' flag. Compare then walks those columns in order, and the first column that differs decides the
' result. Each column is compared as a date, an integer or case-insensitive text, and descending
' order negates the final result. The constructor stores the cSPI reference that the setters and
' the Ascending setter use for routine tracing, so it must run before them.
Option Explicit On
Option Strict On

Imports System
Imports System.Collections
Imports System.Windows.Forms

Public Class SPIListViewItemComparer
  Implements IComparer

  Private Const ModuleName As String = "SPIListViewItemComparer"

  ''' <summary>
  ''' Subitem positions to compare, in priority order; position idx pairs with m_ColType(idx), so
  ''' every index needs a type at the same position.
  ''' </summary>
  Private m_IdxCol() As Integer
  Private m_ColType() As DataTypes     'Default - TEXT
  Private m_Ascending As Boolean       'Default -    TRUE

  Public Enum DataTypes
    Type_Text
    Type_Date
    Type_Integer
  End Enum

  '  New() - Constructors for a Comparison of 1 Column
#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub New(ByVal clsSPI As SPICommonLib.SPICommon, ByVal ColumnIndex As Integer, Optional ByVal DataType As DataTypes = DataTypes.Type_Text, Optional ByVal SortAscending As Boolean = True)
    cSPI = clsSPI
    Dim ThisRoutine As Integer
    Try
      ThisRoutine = cSPI.SPI_RoutinePush("SPIListViewItemComparer.New", -2)

      ' One-element arrays let the single-column case run through the same loop in Compare as the
      ' multi-column case.
      ReDim m_IdxCol(0)
      ReDim m_ColType(0)
      m_IdxCol(0) = ColumnIndex
      m_ColType(0) = DataType
      m_Ascending = SortAscending
    Catch ex As Exception
      SPI_AssertErrAttach(ex, "", "")
      Throw
    Finally
      cSPI.SPI_RoutinePop(ThisRoutine)
    End Try
  End Sub

  '  New() - Constructors for a Comparison of All Columns
#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub New(ByVal clsSPI As SPICommonLib.SPICommon, ByVal ColumnIndexes As Integer(), ByVal DataTypes() As DataTypes, Optional ByVal SortAscending As Boolean = True)
    cSPI = clsSPI
    Dim ThisRoutine As Integer
    Try
      ThisRoutine = cSPI.SPI_RoutinePush("SPIListViewItemComparer.New", -2)

      ReDim m_IdxCol(UBound(ColumnIndexes))
      ' Copies into new arrays, so later edits to the caller's arrays do not change the sort.
      Array.Copy(ColumnIndexes, m_IdxCol, ColumnIndexes.Length)
      ReDim m_ColType(UBound(DataTypes))
      Array.Copy(DataTypes, m_ColType, DataTypes.Length)
      m_Ascending = SortAscending
    Catch ex As Exception
      SPI_AssertErrAttach(ex, "", "")
      Throw
    Finally
      cSPI.SPI_RoutinePop(ThisRoutine)
    End Try
  End Sub

  '  SetColumn() - Set Comparison Column and Type for Single Column use
#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub SetColumn(ByVal ColumnIndex As Integer, Optional ByVal DataType As DataTypes = DataTypes.Type_Text, Optional ByVal SortAscending As Boolean = True)
    Dim ThisRoutine As Integer
    Try
      ThisRoutine = cSPI.SPI_RoutinePush("SPIListViewItemComparer.SetColumn", -2)

      ReDim m_IdxCol(0)
      ReDim m_ColType(0)
      m_IdxCol(0) = ColumnIndex
      m_ColType(0) = DataType
      m_Ascending = SortAscending
    Catch ex As Exception
      SPI_AssertErrAttach(ex, "", "")
      Throw
    Finally
      cSPI.SPI_RoutinePop(ThisRoutine)
    End Try
  End Sub

  '  SetColumns() - Set Comparison Columns and Types for Multiple Column use
#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Sub SetColumns(ByVal ColumnIndexes As Integer(), ByVal DataTypes() As DataTypes, Optional ByVal SortAscending As Boolean = True)
    Dim ThisRoutine As Integer
    Try
      ThisRoutine = cSPI.SPI_RoutinePush("SPIListViewItemComparer.SetColumns", -2)

      ReDim m_IdxCol(UBound(ColumnIndexes))
      Array.Copy(ColumnIndexes, m_IdxCol, ColumnIndexes.Length)
      ReDim m_ColType(UBound(DataTypes))
      Array.Copy(DataTypes, m_ColType, DataTypes.Length)
      m_Ascending = SortAscending
    Catch ex As Exception
      SPI_AssertErrAttach(ex, "", "")
      Throw
    Finally
      cSPI.SPI_RoutinePop(ThisRoutine)
    End Try
  End Sub

  '  Ascending - Property ... Set and Get the sort direction after construction
  Public Property Ascending() As Boolean
    Get
      Return m_Ascending
    End Get
    Set(ByVal Value As Boolean)
      Dim ThisRoutine As Integer
      Try
        ThisRoutine = cSPI.SPI_RoutinePush("SPIListViewItemComparerAscending.", -2)
        m_Ascending = Value
      Catch ex As Exception
        SPI_AssertErrAttach(ex, "", "")
        Throw
      Finally
        cSPI.SPI_RoutinePop(ThisRoutine)
      End Try
    End Set
  End Property

#If NOT DEBUG Then
  <System.Diagnostics.DebuggerHidden()> _
#End If
  Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

    Dim valX As ListViewItem = CType(x, ListViewItem)
    Dim valY As ListViewItem = CType(y, ListViewItem)
    Dim idx As Integer
    Dim ret As Integer

    ret = 0
    ' Example: with columns {2, 0} and types {Integer, Text}, items whose column 2 holds "10" and
    ' "10" tie, so column 0 decides, and "apple" against "Banana" gives a negative result; had
    ' column 2 held "9" against "10", the numeric compare puts 9 first, where a text compare would
    ' not.
    For idx = 0 To UBound(m_IdxCol)
      Select Case m_ColType(idx)
        Case DataTypes.Type_Date
          ' Text in date and integer columns must convert with CDate or CInt, or the comparison
          ' throws.
          ret = CDate(valX.SubItems(m_IdxCol(idx)).Text).CompareTo(CDate(valY.SubItems(m_IdxCol(idx)).Text))
        Case DataTypes.Type_Integer
          ret = CInt(valX.SubItems(m_IdxCol(idx)).Text).CompareTo(CInt(valY.SubItems(m_IdxCol(idx)).Text))
        Case Else
          ret = String.Compare(valX.SubItems(m_IdxCol(idx)).Text, valY.SubItems(m_IdxCol(idx)).Text, True)
      End Select
      If ret <> 0 Then Exit For
    Next idx

    ' Negation is applied once to the deciding result, so descending reverses all columns
    ' together, and ties stay zero.
    If m_Ascending = False Then ret = ret * -1

    Return ret

  End Function

End Class
