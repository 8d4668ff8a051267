' Partial SPISyncUtil class declaring its module name and trace flag, with a constructor that
' passes the supplied SPICommon instance to SPIMsgManager.
Imports System.Transactions
Imports SPIDBLib
Imports QuaroTo.cSPIServerSet
Imports System.Data.SqlClient
Imports SyncCommonLib.cCommon
Imports Microsoft.VisualBasic.FileIO

Partial Public Class SPISyncUtil : Implements IDisposable

    Private Const ModuleName As String = "SPISyncUtil"

#Region " Event Handling "

    Private m_TraceRequested As Boolean

#End Region

    Public Sub New(ByVal clsSPI As SPICommonLib.SPICommon)
        ' Each construction overwrites SPIMsgManager.cSPI, so the most recently created instance
        ' decides which SPICommon it refers to.
        SPIMsgManager.cSPI = clsSPI
    End Sub

End Class
