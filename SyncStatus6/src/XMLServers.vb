''' <summary>The servers Enterprise Status follows, as kept in ServersData.xml (table Servers).</summary>
Public Class XMLServers
   Inherits DataSet

   ''' <summary>
   ''' The constructor adds this table to Tables, so each XMLServers instance holds it under the
   ''' name Servers.
   ''' </summary>
   Public ReadOnly Servers As New ServersDataTable

   Public Sub New()
      ' DataSetName and TableName become the element names when the set is written to or read from
      ' XML.
      DataSetName = "XMLServers"
      Tables.Add(Servers)
   End Sub

   Public Class ServersDataTable
      Inherits TypedTableBase(Of ServersRow)

      Public Sub New()
         TableName = "Servers"
         ' None of the columns has a default value, so a new row's cells stay DBNull until set,
         ' and the CInt and CStr getters below throw on such a cell.
         Columns.Add("ServerId", GetType(Integer))
         Columns.Add("ServerName", GetType(String))
         Columns.Add("AgentAccessName", GetType(String))
         Columns.Add("PortNumber", GetType(Integer))
         Columns.Add("Flags", GetType(Integer))
      End Sub

      Public Function NewServersRow() As ServersRow
         ' NewRow calls NewRowFromBuilder, so this cast succeeds; the row stays detached until
         ' AddServersRow adds it.
         Return CType(NewRow(), ServersRow)
      End Function

      Public Sub AddServersRow(ByVal Row As ServersRow)
         Rows.Add(Row)
      End Sub

      Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
         ' This override makes the table create ServersRow instead of a plain DataRow; GetRowType
         ' reports the same type.
         Return New ServersRow(Builder)
      End Function

      Protected Overrides Function GetRowType() As Type
         Return GetType(ServersRow)
      End Function
   End Class

   Public Class ServersRow
      Inherits DataRow

      ''' <summary>
      ''' Rows can only be created through the table, which supplies the builder.
      ''' </summary>
      Friend Sub New(ByVal Builder As DataRowBuilder)
         MyBase.New(Builder)
      End Sub

      Public Property ServerId As Integer
         Get
            Return CInt(Me("ServerId"))
         End Get
         Set(ByVal value As Integer)
            Me("ServerId") = value
         End Set
      End Property

      Public Property ServerName As String
         Get
            Return CStr(Me("ServerName"))
         End Get
         Set(ByVal value As String)
            Me("ServerName") = value
         End Set
      End Property

      Public Property AgentAccessName As String
         Get
            Return CStr(Me("AgentAccessName"))
         End Get
         Set(ByVal value As String)
            Me("AgentAccessName") = value
         End Set
      End Property

      Public Property PortNumber As Integer
         Get
            Return CInt(Me("PortNumber"))
         End Get
         Set(ByVal value As Integer)
            Me("PortNumber") = value
         End Set
      End Property

      Public Property Flags As Integer
         Get
            Return CInt(Me("Flags"))
         End Get
         Set(ByVal value As Integer)
            Me("Flags") = value
         End Set
      End Property
   End Class
End Class
