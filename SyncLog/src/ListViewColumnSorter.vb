Imports System.Windows.Forms

''' <summary>
''' This class is an implementation of the 'IComparer' interface.
''' </summary>
Friend Class ListViewColumnSorter
    Implements System.Collections.IComparer

    Private Const ModuleName As String = "ListViewColumnSorter"

    ''' <summary>
    ''' Defaults to 0, the left-most column, until SortColumn is set.
    ''' </summary>
    Private m_ColumnToSort As Integer
    Private m_SortOrder As SortOrder

    ''' <summary>
    ''' Class constuctor.  Initializes various elements
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' With None, Compare reports every pair as equal until Order is set to Ascending or
        ' Descending.
        m_SortOrder = SortOrder.None
    End Sub

    ''' <summary>
    ''' This method is inherited from the IComparer interface.  
    ''' It compares the two objects passed using a case insensitive comparison.
    ''' </summary>
    ''' <param name="x">First object to be compared</param>
    ''' <param name="y">Second object to be compared</param>
    ''' <returns>The result of the comparison. "0" if equal,
    ''' negative if 'x' is less than 'y' and positive if 'x'
    ''' is greater than 'y'</returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
    Implements System.Collections.IComparer.Compare

        Dim compareResult As Integer = 0
        ' Tested before the casts, so with no order set the arguments need not be ListViewItems.
        If m_SortOrder = SortOrder.None Then Return 0

        Dim listviewX As ListViewItem = DirectCast(x, ListViewItem)
        Dim listviewY As ListViewItem = DirectCast(y, ListViewItem)

        ' Cell text is compared as strings ignoring case, so numbers and dates sort by characters:
        ' "10" comes before "9". Both items must have a subitem at SortColumn.
        compareResult = String.Compare(listviewX.SubItems(m_ColumnToSort).Text, listviewY.SubItems(m_ColumnToSort).Text, True)
        ' Ascending keeps the comparison as is; Descending negates it, leaving equal pairs at 0.
        If m_SortOrder = SortOrder.Ascending Then
            'Do not change the sort (unless it equaled to ensure that we still get an ascending sort)
        ElseIf m_SortOrder = SortOrder.Descending Then
            'Inverse of anything but equals (equals never changes)
            compareResult = -compareResult
        Else
            'No sorting
            compareResult = 0
        End If

        Return compareResult

    End Function

    ''' <summary>
    ''' Provides access to the column on which the sort is to be operated (on a Get) 
    ''' or sets the column on which the sort is to be operated (on a "Set").
    ''' </summary>
    ''' <value>Index of the column on which the sort is to be operated.  
    ''' The left-most column is index 0.</value>
    ''' <remarks></remarks>
    Public Property SortColumn() As Integer
        Get
            Return m_ColumnToSort
        End Get
        Set(ByVal Value As Integer)
            m_ColumnToSort = Value
        End Set
    End Property

    ''' <summary>
    ''' Provides access to the sort order to be used (on a Get) 
    ''' or a new order to be used (on "Set").
    ''' </summary>
    ''' <value>The sort order to be used.</value>
    ''' <remarks></remarks>
    Public Property Order() As SortOrder
        Get
            Return m_SortOrder
        End Get
        Set(ByVal Value As SortOrder)
            m_SortOrder = Value
        End Set
    End Property

End Class
