Imports Telerik.Windows.Controls

''' <summary>
''' Keeps the layout of a grid (each column's width, order and visibility) in EStatusGrid.xml in the user's
''' EvriNor options folder (My Documents\Contoso\EvriNor).
''' </summary>
Public Class RadGridViewSettings
   Private ReadOnly m_Grid As RadGridView
   ''' <summary>
   ''' SaveState writes to this path as it is, so the EvriNor folder must already exist under My
   ''' Documents.
   ''' </summary>
   Private ReadOnly m_FilePath As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Contoso", "EvriNor", "EStatusGrid.xml")

   Public Sub New(ByVal Grid As RadGridView)
      m_Grid = Grid
   End Sub

   Public Sub LoadState()
      If Not IO.File.Exists(m_FilePath) Then Exit Sub
      For Each Saved As XElement In XElement.Load(m_FilePath).Elements("Column")
         ' Saved entries are matched to grid columns by Name. An entry with no matching column is
         ' skipped, and a column with no entry keeps its current layout.
         Dim Column As GridViewColumn = m_Grid.Columns.FirstOrDefault(Function(c) c.Name = CStr(Saved.@Name))
         If Column Is Nothing Then Continue For
         ' A saved width of 0 stands for an automatic width written by SaveState, so the column
         ' keeps its current width.
         If CDbl(Saved.@Width) > 0 Then Column.Width = New GridViewLength(CDbl(Saved.@Width))
         Column.DisplayIndex = CInt(Saved.@DisplayIndex)
         Column.IsVisible = CBool(Saved.@IsVisible)
      Next
   End Sub

   Public Sub SaveState()
      Dim Root As New XElement("Columns")
      For Each Column As GridViewColumn In m_Grid.Columns
         ' Auto widths are written as 0, which LoadState treats as keep the current width. Every
         ' column is saved, visible or not.
         Root.Add(<Column Name=<%= Column.Name %> Width=<%= If(Column.Width.IsAuto, 0, Column.Width.Value) %>
                      DisplayIndex=<%= Column.DisplayIndex %> IsVisible=<%= Column.IsVisible %>/>)
      Next
      Root.Save(m_FilePath)
   End Sub

   Public Sub ResetState()
      If IO.File.Exists(m_FilePath) Then IO.File.Delete(m_FilePath)
   End Sub
End Class
