Imports SyncDBLib

Partial Public Class SPISyncUtil

    ''' <summary>
    ''' Creates the tables of the configuration database in the open, empty database: one table per
    ''' table of DBTables, with its columns, primary key and the NOT NULL DEFAULT 0 columns; then the
    ''' stored procedures and views, and the current version (62). A brand-new database
    ''' (NewDatabase) also gets the default priorities; a copy target gets its rows from the copy.
    ''' Returns False when a step fails (the error is attached).
    ''' </summary>
    Private Function InitializeNewDB(ByVal NewDatabase As Boolean) As Boolean
        Dim handle As Integer
        Dim clsADOX As SPIAdoXUtility = Nothing
        Try
            handle = cSPI.SPI_RoutinePush("SPISyncUtil.InitializeNewDB", -2)
            cAdoNet.OpenDatabase("", False, True)

            Dim Schema As New DBTables
            For Each Table As DataTable In Schema.Tables
                If Table Is Schema.OEMInfo Then Continue For
                SPI_CreateDBStatus(Table.TableName)
                cAdoNet.ExecuteCmd(DBTables.CreateTableDDL(Table, cAdoNet.IsJet))
            Next
            Schema.Dispose()

            clsADOX = New SPIAdoXUtility
            clsADOX.clsAdoNet = cAdoNet
            If cAdoNet.IsJet Then clsADOX.SetADOXCatalog()
            SPI_CreateDBQueries(clsADOX)

            If Not cAdoNet.ControlValueSet("DBVersion", 62) Then Return False
            If NewDatabase Then SetDefaultPriorities()
            Return True
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Return False
        Finally
            If clsADOX IsNot Nothing Then clsADOX.Dispose()
            cSPI.SPI_RoutinePop(handle)
        End Try
    End Function

End Class
