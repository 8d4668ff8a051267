''' <summary>
''' Asks which root paths an override works on: the root path it copies from (copy, move, compare and
''' version overrides) and the root paths it changes. NumDestPaths is -1 when cancelled; a single
''' destination 0 stands for every root path.
''' </summary>
Friend Class FSyncOverride
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Root number chosen in the From list, set when OK is clicked; it is 0 when the From list is
    ''' disabled or has no selection.
    ''' </summary>
    Public NewSource As Integer
    ''' <summary>
    ''' Only cmdOK_Click changes this, so closing the dialog any other way leaves it at -1.
    ''' </summary>
    Public NumDestPaths As Integer = -1
    Public NewDestPaths() As Short

    Friend WithEvents cboSource As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 28), .Width = 400}
    Friend WithEvents lstDestinations As New CheckedListBox With {.Location = New Point(12, 78), .Size = New Size(400, 120), .CheckOnClick = True}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(256, 208), .DialogResult = DialogResult.OK}
    Friend WithEvents cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(337, 208), .DialogResult = DialogResult.Cancel}
    Private ReadOnly lblSource As New Label With {.Text = "From:", .Location = New Point(12, 8), .AutoSize = True}
    Private ReadOnly lblDestinations As New Label With {.Text = "To:", .Location = New Point(12, 58), .AutoSize = True}
    ''' <summary>
    ''' Index i here matches item i in both cboSource and lstDestinations, mapping a list position
    ''' back to its RootNumber.
    ''' </summary>
    Private m_Roots As New List(Of Short)

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(424, 243)
        Controls.AddRange(New Control() {lblSource, cboSource, lblDestinations, lstDestinations, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>Lists the relation's root paths; SourceRoot (0: the first) is offered as the source.</summary>
    Public Sub Initialize(ByVal SourceRoot As Integer, ByVal RelationId As Integer, ByVal Action As MSPIPreview.OverrideMethods)
        ' Drops the first character of the enum name, so cCopy becomes the title "Copy".
        Text = Mid(Action.ToString, 2)
        ' Sorting by RootNumber and adding to all three lists in one pass keeps their indexes
        ' aligned.
        For Each Root As SyncDBLib.DBTables.RootPathsRow In MSPIPreview.cSyncDBAccess.Tables.RootPaths.Where(Function(r) r.RelationId = RelationId).OrderBy(Function(r) r.RootNumber)
            m_Roots.Add(Root.RootNumber)
            cboSource.Items.Add(Root.RootPath)
            lstDestinations.Items.Add(Root.RootPath, True)
        Next
        Dim WithSource As Boolean = Action = MSPIPreview.OverrideMethods.cCopy OrElse Action = MSPIPreview.OverrideMethods.cMove OrElse
                                    Action = MSPIPreview.OverrideMethods.cCompare OrElse Action = MSPIPreview.OverrideMethods.cArchiveVersion
        lblSource.Enabled = WithSource
        cboSource.Enabled = WithSource
        ' IndexOf gives -1 for a root that is not listed, such as 0, and Max turns that into index
        ' 0. Setting the index raises SelectedIndexChanged, which unchecks the source.
        If m_Roots.Count > 0 Then cboSource.SelectedIndex = Math.Max(m_Roots.IndexOf(CShort(SourceRoot)), 0)
    End Sub

    Private Sub cboSource_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSource.SelectedIndexChanged
        For i As Integer = 0 To lstDestinations.Items.Count - 1
            ' A disabled From list leaves every root checked.
            lstDestinations.SetItemChecked(i, i <> cboSource.SelectedIndex OrElse Not cboSource.Enabled)
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        NewSource = If(cboSource.Enabled AndAlso cboSource.SelectedIndex >= 0, m_Roots(cboSource.SelectedIndex), 0)
        ' Maps checked list positions to root numbers, then drops the source so it is never also a
        ' destination.
        Dim Checked As List(Of Short) = lstDestinations.CheckedIndices.Cast(Of Integer).Select(Function(i) m_Roots(i)).Where(Function(r) r <> NewSource).ToList
        ' With roots 1, 2, 3 and source 1, checking 2 and 3 gives {2, 3}. With no source, checking
        ' all three gives {0}. Checking nothing also gives {0}.
        If Checked.Count = 0 OrElse Checked.Count = m_Roots.Count Then Checked = New List(Of Short) From {0}
        NewDestPaths = Checked.ToArray
        NumDestPaths = NewDestPaths.Length
    End Sub

End Class
