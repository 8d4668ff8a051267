''' <summary>
''' Sorting of the rows a page retriever hands out (SortColumn and this decide the ORDER BY).
''' </summary>
Partial Public Interface IDataPageRetriever
    Property SortAscending() As Boolean
End Interface

''' <summary>
''' The rows of an IDataPageRetriever, held a page at a time: a row outside the cached pages loads
''' its page, and beyond PagesToCache pages the page used longest ago is dropped.
''' </summary>
Friend Class PagedDataCache
    Private ReadOnly m_Retriever As IDataPageRetriever
    Private ReadOnly m_RowsPerPage As Integer
    Private ReadOnly m_PagesToCache As Integer
    ' The first row index of each page and its rows, the page used last first.
    Private ReadOnly m_Pages As New List(Of KeyValuePair(Of Integer, DataTable))

    Public Sub New(ByVal Retriever As IDataPageRetriever, ByVal RowsPerPage As Integer, ByVal PagesToCache As Integer)
        m_Retriever = Retriever
        m_RowsPerPage = RowsPerPage
        m_PagesToCache = PagesToCache
    End Sub

    Public ReadOnly Property RowCount() As Integer
        Get
            Return m_Retriever.RowCount
        End Get
    End Property

    ''' <summary>The row at RowIndex (0-based), or Nothing past the last row.</summary>
    Public Function RetrieveRow(ByVal RowIndex As Integer) As DataRow
        Dim Lower As Integer = (RowIndex \ m_RowsPerPage) * m_RowsPerPage
        Dim Page As KeyValuePair(Of Integer, DataTable) = m_Pages.Find(Function(p) p.Key = Lower)
        If Page.Value Is Nothing Then
            Page = New KeyValuePair(Of Integer, DataTable)(Lower, m_Retriever.SupplyPageOfData(Lower, m_RowsPerPage))
            If m_Pages.Count >= m_PagesToCache Then m_Pages.RemoveAt(m_Pages.Count - 1)
        Else
            m_Pages.Remove(Page)
        End If
        m_Pages.Insert(0, Page)
        If RowIndex - Lower >= Page.Value.Rows.Count Then Return Nothing
        Return Page.Value.Rows(RowIndex - Lower)
    End Function

    Public Function RetrieveElement(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
        Dim Row As DataRow = RetrieveRow(RowIndex)
        If Row Is Nothing Then Return Nothing
        Return Row(ColumnIndex)
    End Function
End Class
