Option Explicit On
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinTree
Imports SPIAgentSetLib

''' <summary>What a browse tree node stands for: its folder, the agent that lists it, how its children sort.</summary>
Friend Class BrowseTreeTag
    Public Path As String = ""
    Public Sort As Boolean = True
    Public Agent As SPIAgentItem
    ''' <summary>The root path of a rule-folder tree; relative paths are taken from it.</summary>
    Public RootPath As String = ""
End Class

''' <summary>
''' Fills browse trees with folders listed by the agents: the root paths of a rule, whose
''' subfolders are checked from the rule's folder masks, or the agent's computer and network.
''' </summary>
Friend Class SyncBrowse
    Public m_MyComputerIdx As Integer = -1
    Public m_MyNetPlacesIdx As Integer = -1
    Public m_EntireNetIdx As Integer = -1

    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10

    ''' <summary>The agent of a root path's server (the local agent for 0 or an unknown server).</summary>
    Private Function AgentFor(ByVal AgentId As Integer) As SPIAgentItem
        Dim Agent As SPIAgentItem = Nothing
        If AgentId <> 0 Then Agent = AgentSet.FindAgentByServerId(AgentId)
        If Agent Is Nothing Then Agent = AgentSet.LocalAgent
        Return Agent
    End Function

    ''' <summary>
    ''' One root node per rule path (elements 1 on of Paths, with the server ids in Agents), each with
    ''' an empty child until it is expanded. Nodes get check boxes.
    ''' </summary>
    Public Function Browse_Create(ByVal Paths() As String, ByVal Agents() As Integer, ByVal Tree As UltraTree) As Boolean
        Tree.Nodes.Clear()
        Tree.Override.NodeStyle = NodeStyle.CheckBox
        Tree.CheckBoxes = True
        For i As Integer = 1 To UBound(Paths)
            If Len(Paths(i)) = 0 Then Continue For
            Dim Node As New UltraTreeNode("", Paths(i))
            Dim Tag As New BrowseTreeTag
            Tag.Path = Paths(i)
            Tag.RootPath = Paths(i)
            Tag.Agent = AgentFor(If(i <= UBound(Agents), Agents(i), 0))
            Node.Tag = Tag
            Tree.Nodes.Add(Node)
            Node.Nodes.Add("")
        Next
        Return Tree.Nodes.Count > 0
    End Function

    ''' <summary>
    ''' Lists the folders below Node into it. Without a node the top of a computer tree is built for
    ''' the first browse agent: its drives under My Computer, and My Network Places.
    ''' </summary>
    Public Function EnumFolder(ByVal Tree As UltraTree, ByVal Node As UltraTreeNode, ByVal RuleMode As Boolean) As Boolean
        Try
            If Node Is Nothing Then
                If RuleMode Then Return Tree.Nodes.Count > 0
                Tree.Nodes.Clear()
                Dim Agent As SPIAgentItem = If(NumBrowseAgents > 0 OrElse (BrowseAgents IsNot Nothing AndAlso BrowseAgents.Length > 0), BrowseAgents(0), AgentSet.LocalAgent)
                Dim Computer As UltraTreeNode = AddNode(Tree.Nodes, Agent.DisplayName, "", Agent, "")
                Dim Places As UltraTreeNode = AddNode(Tree.Nodes, SPI_Msg(3051), "", Agent, "")
                ' Taken once both are in: a sorted tree may put either first.
                m_MyComputerIdx = Computer.Index
                m_MyNetPlacesIdx = Places.Index
                Return True
            End If

            Dim Tag As BrowseTreeTag = CType(Node.Tag, BrowseTreeTag)
            Node.Nodes.Clear()
            If Node.Parent Is Nothing AndAlso Len(Tag.Path) = 0 AndAlso Not RuleMode Then
                If Node.Index = m_MyNetPlacesIdx Then
                    m_EntireNetIdx = AddNode(Node.Nodes, SPI_Msg(3052), "", Tag.Agent, "").Index
                    Node.Nodes(m_EntireNetIdx).Nodes.Clear()
                Else
                    For Each Drive As String In System.IO.Directory.GetLogicalDrives()
                        AddNode(Node.Nodes, Drive, Replace(Drive, "/", "\"), Tag.Agent, "") ' paths in the product's form: "\" is a Unix root
                    Next
                End If
                Return True
            End If
            If Len(Tag.Path) = 0 Then Return True

            Dim Names As New List(Of String)
            Dim Release As IntPtr
            Dim Entry As IntPtr = Tag.Agent.SPIAgent_FindFirstFile(cSPI.SPI_BackslashAtEnd(Tag.Path, "\") & "*", Release)
            Dim EntrySize As Integer = Marshal.SizeOf(GetType(SPIAgentItem.SPI_FIND_DATA_MEMBER))
            While Entry <> IntPtr.Zero
                Dim Head As SPIAgentItem.SPI_FIND_DATA = CType(Marshal.PtrToStructure(Release, GetType(SPIAgentItem.SPI_FIND_DATA)), SPIAgentItem.SPI_FIND_DATA)
                For i As Integer = 0 To Head.NumEntries - 1
                    Dim Member As SPIAgentItem.SPI_FIND_DATA_MEMBER = CType(Marshal.PtrToStructure(New IntPtr(Entry.ToInt64 + i * EntrySize), GetType(SPIAgentItem.SPI_FIND_DATA_MEMBER)), SPIAgentItem.SPI_FIND_DATA_MEMBER)
                    If (Member.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) <> 0 AndAlso Member.cFileName <> "." AndAlso Member.cFileName <> ".." Then Names.Add(Member.cFileName)
                Next
                Entry = Tag.Agent.SPIAgent_FindNextFile(Release)
            End While
            Names.Sort(StringComparer.CurrentCultureIgnoreCase)
            For Each Name As String In Names
                AddNode(Node.Nodes, Name, cSPI.SPI_BackslashAtEnd(Tag.Path, "\") & Name, Tag.Agent, Tag.RootPath)
            Next
            Return True
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            Return False
        End Try
    End Function

    Private Function AddNode(ByVal Nodes As TreeNodesCollection, ByVal Text As String, ByVal Path As String, ByVal Agent As SPIAgentItem, ByVal RootPath As String) As UltraTreeNode
        Dim Node As UltraTreeNode = Nodes.Add("", Text)
        Dim Tag As New BrowseTreeTag
        Tag.Path = Path
        Tag.Agent = Agent
        Tag.RootPath = RootPath
        Node.Tag = Tag
        Node.Nodes.Add("")
        Return Node
    End Function

    ''' <summary>
    ''' The folder of a node: its full path, or in a rule tree its path below the rule's root
    ''' ("\Sub\Folder\"). Path gets the result as Unicode bytes.
    ''' </summary>
    Public Function BuildPath(ByVal Node As UltraTreeNode, ByRef Path() As Byte, ByVal FullPath As Boolean, ByVal Reserved1 As Boolean, ByVal TrailingBackslash As Boolean, ByVal Reserved2 As Boolean) As String
        Dim Tag As BrowseTreeTag = CType(Node.Tag, BrowseTreeTag)
        Dim Result As String
        If FullPath OrElse Len(Tag.RootPath) = 0 Then
            Result = Tag.Path
        Else
            Result = "\" & Mid(Tag.Path, Len(cSPI.SPI_BackslashAtEnd(Tag.RootPath, "\")) + 1)
        End If
        If TrailingBackslash AndAlso Len(Result) > 0 Then Result = cSPI.SPI_BackslashAtEnd(Result, "\")
        Path = System.Text.Encoding.Unicode.GetBytes(Result)
        Return Result
    End Function

    ''' <summary>Checks every listed folder that the folder masks in Text take in.</summary>
    Public Sub CheckSubfoldersFromText(ByVal Tree As UltraTree, ByVal Text As String, ByVal DoSubs As Boolean)
        Dim Masks As New SPIRuleMasks
        Masks.Initialize(Text, "", DoSubs, False, True, False)
        For Each Root As UltraTreeNode In Tree.Nodes
            Root.CheckedState = If(Masks.MaskIncludesSubfolder("\"), CheckState.Checked, CheckState.Unchecked)
            CheckChildren(Root, Masks)
        Next
    End Sub

    Private Sub CheckChildren(ByVal Node As UltraTreeNode, ByVal Masks As SPIRuleMasks)
        For Each Child As UltraTreeNode In Node.Nodes
            If Child.Tag Is Nothing Then Continue For
            Dim Bytes() As Byte = Nothing
            Child.CheckedState = If(Masks.MaskIncludesSubfolder(BuildPath(Child, Bytes, False, False, True, False)), CheckState.Checked, CheckState.Unchecked)
            CheckChildren(Child, Masks)
        Next
    End Sub

    ''' <summary>
    ''' Puts a node's new check state into the masks: a checked folder is taken in with everything
    ''' below it, an unchecked one is dropped, or excluded where a folder above still takes it in.
    ''' </summary>
    Public Sub ProcessSubfolderClick(ByVal Tree As UltraTree, ByVal Node As UltraTreeNode, ByVal Masks As SPIRuleMasks)
        Dim Bytes() As Byte = Nothing
        Dim Folder As String = BuildPath(Node, Bytes, False, False, True, False)
        Masks.RemoveChildFolders(Folder)
        If Node.CheckedState = CheckState.Checked Then
            If Not Masks.MaskIncludesSubfolder(Folder) Then Masks.AddFolder(Folder, False)
        ElseIf Masks.MaskIncludesSubfolder(Folder) Then
            Masks.AddFolder(Folder, True)
        End If
        CheckChildren(Node, Masks)
    End Sub
End Class
