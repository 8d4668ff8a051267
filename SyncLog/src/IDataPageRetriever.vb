''' <summary>
''' Supplies rows a page at a time, with the total row count.
''' </summary>
Public Interface IDataPageRetriever

	ReadOnly Property RowCount() As Integer

	Function SupplyPageOfData(ByVal lowerPageBoundary As Integer, ByVal rowsPerPage As Integer) As System.Data.DataTable

   End Interface 'IDataPageRetriever
