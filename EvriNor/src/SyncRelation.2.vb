' Keeps the relation property pages' changed flag up to date and checks the page the user last had
' open before its values are accepted. MonitorFormChange assumes the form changed. It clears the
' flag only after a quiet validation and the row, root-path and table checks all find nothing new.
' StdPropClass_ValidProperties checks the object name, then dispatches on
' PropParentClass.LastPropGroup to one validator per property group. The root validators call
' RootPathListChanged and, when the list changed, OverlappingRoots, which compares enabled roots
' with each other and with roots of other history-keeping relations read from the database.
' pSkipEvents is raised for the length of a validation, so change monitoring and nested validation
' do nothing in the meantime.
#Region "Imports"

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics

Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SPIDBLib
Imports SPIDBLib.SPIAdoNet
Imports SPIAgentSetLib
Imports SPIAgentSetLib.SPIAgent
Imports ObteLix
Imports ObteLix.SPIUtils
Imports SyncDBLib
Imports SyncOptionsLib
Imports SyncOptionsLib.SyncOptions
Imports SyncUtilLib
Imports SyncUtilLib.Util

#End Region

Partial Friend Class SyncRelation
    Implements _StdPropClass, IDisposable

    ''' <summary>
    ''' True when the pages run as a wizard. The desktop name box is then not checked, and
    ''' MonitorFormChange leaves the form marked changed.
    ''' </summary>
    Private m_AsWizard As Boolean
    ''' <summary>
    ''' Whether an enabled root carries the ArchivePath flag. The Roots and General validators
    ''' recompute it after they call OverlappingRoots, which reads it to limit its cross-relation
    ''' check to archive roots.
    ''' </summary>
    Private m_HasArchivePaths As Boolean
    ''' <summary>
    ''' Reentry guard, set by StdPropClass_ValidProperties for its whole run. While it is set, that
    ''' function returns False at once and MonitorFormChange returns without touching FormChanged.
    ''' </summary>
    Private pSkipEvents As Boolean

    ''' <summary>
    ''' The single source root chosen on the Source page, taken from the Tag of the first
    ''' listSourcePath item the first time that page validates without error.
    ''' </summary>
    Private RestSourceRootRow As DBTables.RootPathsRow
    ''' <summary>
    ''' When set, MonitorFormChange leaves the form marked changed without running any further
    ''' checks.
    ''' </summary>
    Private m_RulesRowsChanged As Boolean
    ''' <summary>
    ''' RootNumber of RestSourceRootRow, refreshed each time the Source page validates without
    ''' error.
    ''' </summary>
    Private RestSourcePathId As Integer
#Region "Property Groups"
    ''' <summary>
    ''' Group names are matched against PropParentClass.LastPropGroup to pick a validator. A name
    ''' that no Case matches makes validation return False.
    ''' </summary>
    Private Const PropGroupName As String = "Name"
    Private Const PropGroupRoots As String = "Roots"
    Private Const PropGroupGeneral As String = "General"
    Private Const PropGroupOptions As String = "Options"
    Private Const PropGroupPerformance As String = "Performance"
    Private Const PropGroupPreview As String = "Preview"
    Private Const PropGroupRules As String = "Rules"
    Private Const PropGroupSchedules As String = "Schedules"
    Private Const PropGroupStatistics As String = "Statistics"
    Private Const PropGroupRestSource As String = "Source"
    Private Const PropGroupSecurity As String = "Security"
#End Region
#Region "Property Group Names Controls"
    Private txtName As UltraTextEditor
    Private mtxtDescription As UltraTextEditor
#End Region
#Region "Property Group Roots Controls"
    ''' <summary>
    ''' Each item's Tag holds a DBTables.RootPathsRow, and the Source page requires exactly one
    ''' item.
    ''' </summary>
    Private listSourcePath As ListView
    Private listPaths As ListView
#End Region
#Region "Property Group General Controls"
    Private mtxtGenDescription As UltraTextEditor
    Private listGenPaths As ListView
#End Region

#Region "MonitorFormChange Implementation"

    ''' <summary>
    ''' FormChanged is set True first, so every early Exit Try below leaves the form marked changed;
    ''' only a run that passes every check reaches the line that clears it. When FromClose is set
    ''' and there is no row, or only a detached one, nothing remains to save and the flag is cleared
    ''' at once.
    ''' </summary>
    Sub MonitorFormChange(ByVal hWnd As IntPtr, Optional ByVal FromClose As Boolean = False) Implements _StdPropClass.MonitorFormChange
        If pSkipEvents Then Return

        Dim bChanged As Boolean
        Try
            If FromClose Then
                If RelationRow Is Nothing OrElse _
                    RelationRow.RowState = DataRowState.Detached Then
                    PropParentClass.FormChanged = False
                    Exit Try
                End If
            End If

            PropParentClass.FormChanged = True
            If m_RulesRowsChanged Then Exit Try
            If m_AsWizard Then Exit Try

            With RelationRow
                ' Quiet validation runs before the RowState test, because the Name and General
                ' validators write text box values into RelationRow. A failed validation keeps the
                ' form marked changed.
                If Not StdPropClass_ValidProperties(hWnd, True) Then Exit Try
                If .RowState = DataRowState.Modified Then
                    ' RowState is read again after this call, so the next test sees whatever state
                    ' VerifyRowChanged leaves the row in.
                    VerifyRowChanged(cSPI, cSyncDBAccess.Tables.RelationRoots, RelationRow)
                End If
                If .RowState <> DataRowState.Unchanged Then Exit Try

                ' RootPathListChanged can report a change either through its result or through
                ' bChanged, and either one keeps the flag set.
                If RootPathListChanged(bChanged) Then Exit Try
                If bChanged Then Exit Try
                If TablesChanged() Then Exit Try ' a value set again unchanged counts not
            End With

            PropParentClass.FormChanged = False
        Catch Excpt As Exception
            AssertDebugNotify(Excpt)
            PropParentClass.FormChanged = True
        End Try
    End Sub

    Private Sub TreeViewExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewExpand

    End Sub

    Public Sub TreeViewNodeClick(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewNodeClick

    End Sub

#End Region

#Region "Validate Properties Implementation"

    ''' <summary>
    ''' Returns False when the guard is already set, when the object name is blank, when an
    ''' exception is caught, or when LastPropGroup matches no case; otherwise the chosen group
    ''' validator decides. pSkipEvents is held for the whole run and is cleared in Finally together
    ''' with the routine stack pop.
    ''' </summary>
    Private Function StdPropClass_ValidProperties(ByVal hWnd As IntPtr, Optional ByVal Quiet As Boolean = False) As Boolean Implements _StdPropClass.ValidProperties
        Dim RoutineIdx As Integer

        If pSkipEvents Then Exit Function

        Try
            RoutineIdx = cSPI.SPI_RoutinePush("SyncRelation.ValidProperties")
            pSkipEvents = True

            ' Outside the wizard, the desktop name box is checked on a full validation (zero
            ' handle) or when the handle is that box itself. A non-blank name is trimmed and
            ' copied into RelationRow only when it differs from the stored name.
            If Not m_AsWizard AndAlso (hWnd = IntPtr.Zero Or hWnd = fDesktop.txtObjectName.Handle) Then
                If Len(Trim(fDesktop.txtObjectName.Text)) = 0 Then
                    If Not Quiet Then
                        cSPI.SPIMsgBox(SPI_Msg(1251), MsgBoxStyle.OkOnly)
                        fDesktop.txtObjectName.Focus()
                    End If
                    Exit Try
                End If
                If RelationRow.RelationName <> Trim(fDesktop.txtObjectName.Text) Then RelationRow.RelationName = Trim(fDesktop.txtObjectName.Text)

            End If
            Select Case PropParentClass.LastPropGroup
                Case PropGroupName
                    Return ValidatePropGroupName(hWnd, Quiet)
                Case PropGroupRestSource
                    Return ValidatePropGroupRestSource(hWnd, Quiet)
                Case PropGroupRoots
                    Return ValidatePropGroupRoots(hWnd, Quiet)
                Case PropGroupGeneral
                    Return ValidatePropGroupGeneral(hWnd, Quiet)
                Case PropGroupOptions
                    Return ValidatePropGroupOptions(hWnd, Quiet)
                Case PropGroupPerformance
                    Return ValidatePropGroupPerformance(hWnd, Quiet)
                Case PropGroupPreview
                    Return ValidatePropGroupPreview(hWnd, Quiet)
                Case PropGroupRules
                    Return ValidatePropGroupRules(hWnd, Quiet)
                Case PropGroupSchedules
                    Return ValidatePropGroupSchedules(hWnd, Quiet)
                ' The Statistics page has nothing to validate.
                Case PropGroupStatistics
                    Return True
                Case PropGroupSecurity
                    Return ValidatePropGroupSecurity(hWnd, Quiet)
            End Select

        Catch Excpt As Exception
            AssertDebugNotify(Excpt)
        Finally
            pSkipEvents = False
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function
    ''' <summary>
    ''' Copies the trimmed name and description into RelationRow on every call. A blank name fails
    ''' only when hWnd is IntPtr.Zero, and the message and focus change are skipped when Quiet is
    ''' set.
    ''' </summary>
    Private Function ValidatePropGroupName(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Dim RowErr As Boolean
        With RelationRow
            .RelationName = Trim(txtName.Text)
            .RelationDesc = Trim(mtxtDescription.Text)
            If hWnd = IntPtr.Zero AndAlso Len(.RelationName) = 0 Then
                If Not Quiet Then
                    cSPI.SPIMsgBox(SPI_Msg(1251), MsgBoxStyle.OkOnly)
                    txtName.Focus()
                End If
                RowErr = True
            End If
        End With

        If RowErr Then Exit Function
        Return True
    End Function

    ''' <summary>
    ''' Fails when the user rejects an overlap, or when the source list holds anything other than
    ''' exactly one item. The message text depends on whether the product is DataProtector. These
    ''' checks run only when hWnd is IntPtr.Zero.
    ''' </summary>
    Private Function ValidatePropGroupRestSource(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Dim PathChanged As Boolean
        Dim MsgResult As Integer
        Dim OverlapString As String
        Dim RowErr As Boolean

        With RelationRow
            If hWnd = IntPtr.Zero Then

                'Check to see if path list has changed and validate new paths
                If RootPathListChanged(PathChanged) Then
                    ' OverlappingRoots runs only when the root list changed. An "Itself" result
                    ' blocks the page without asking the user.
                    OverlapString = OverlappingRoots(Quiet)
                    If Len(OverlapString) > 0 Then
                        If OverlapString = "Itself" Then
                            listPaths.Focus()
                            RowErr = True
                        End If
                        If Not IsRestoreRel AndAlso _
                            Not (Quiet Or RowErr) Then
                            MsgResult = cSPI.SPIMsgBox(SPI_Msg(1252, OverlapString), MsgBoxStyle.YesNo)
                            If MsgResult = MsgBoxResult.No Then
                                listPaths.Focus()
                                RowErr = True
                            End If
                        End If
                    End If
                End If
                ' The count checks are skipped once an overlap has already failed, so only one
                ' message is shown.
                If listSourcePath.Items.Count = 0 And Not RowErr Then
                    If Not Quiet Then
                        If cSPI.SPI_ProductId <> SPICommon.ProductIds.DataProtector Then
                            cSPI.SPIMsgBox(SPI_Msg(2715), MsgBoxStyle.OkOnly)
                        Else
                            cSPI.SPIMsgBox(SPI_Msg(4087), MsgBoxStyle.OkOnly)
                        End If
                    End If
                    RowErr = True
                ElseIf listSourcePath.Items.Count > 1 And Not RowErr Then
                    If Not Quiet Then
                        If cSPI.SPI_ProductId <> SPICommon.ProductIds.DataProtector Then
                            cSPI.SPIMsgBox(SPI_Msg(2716), MsgBoxStyle.OkOnly)
                        Else
                            cSPI.SPIMsgBox(SPI_Msg(4088), MsgBoxStyle.OkOnly)
                        End If
                    End If
                    RowErr = True
                End If
            End If
        End With
        If RowErr Then Exit Function

        ' The source root is fixed the first time the page validates; later calls only refresh
        ' RestSourcePathId from the row already held. For products other than DataProtector, the
        ' ArchivePath bit is ORed into its Flags.
        If RestSourceRootRow Is Nothing Then
            If listSourcePath.Items.Count > 0 Then
                RestSourceRootRow = CType(listSourcePath.Items(0).Tag, DBTables.RootPathsRow)
                If cSPI.SPI_ProductId <> SPICommon.ProductIds.DataProtector Then
                    RestSourceRootRow.Flags = RestSourceRootRow.Flags Or SyncOptionsLib.SyncOptions.RootFlags.ArchivePath
                End If
                RestSourcePathId = RestSourceRootRow.RootNumber
            End If
        Else
            RestSourcePathId = RestSourceRootRow.RootNumber
        End If

        If RowErr Then Exit Function
        Return True
    End Function
    ''' <summary>
    ''' Runs the same overlap test as the Source page, then recomputes m_HasArchivePaths and
    ''' requires at least one enabled root. With a standalone archive license and no enabled archive
    ''' root, a message is shown but validation does not fail.
    ''' </summary>
    Private Function ValidatePropGroupRoots(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Dim PathChanged As Boolean
        Dim MsgResult As Integer
        Dim OverlapString As String
        Dim PathRow As DBTables.RootPathsRow
        Dim RowErr As Boolean
        Dim GoodPathCount As Integer

        With RelationRow
            If hWnd = IntPtr.Zero Then

                'Check to see if path list has changed and validate new paths
                If RootPathListChanged(PathChanged) Then
                    OverlapString = OverlappingRoots(Quiet)
                    If Len(OverlapString) > 0 Then
                        If OverlapString = "Itself" Then
                            listPaths.Focus()
                            RowErr = True
                        End If
                        ' Answering No to the overlap question blocks the page. Restore relations
                        ' and quiet runs never show the question.
                        If Not IsRestoreRel AndAlso _
                            Not Quiet AndAlso Not RowErr Then
                            MsgResult = cSPI.SPIMsgBox(SPI_Msg(1252, OverlapString), MsgBoxStyle.YesNo)
                            If MsgResult = MsgBoxResult.No Then
                                listPaths.Focus()
                                RowErr = True
                            End If
                        End If
                    End If

                    m_HasArchivePaths = False
                    For Each PathRow In RootPathsRows
                        If (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.ArchivePath) <> 0 AndAlso _
                                (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.Disabled) = 0 Then
                            m_HasArchivePaths = True
                            Exit For
                        End If
                    Next
                    If cSyncLicense.StandAloneArchiveSync AndAlso _
                            Not m_HasArchivePaths AndAlso Not Quiet Then
                        cSPI.SPIMsgBox(SPI_Msg(2974) & vbCrLf & SPI_Msg(2975))
                    End If
                End If
                If Not RowErr Then
                    'Check to See if at least one root is not disabled
                    For Each PathRow In RootPathsRows
                        If (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.Disabled) = 0 Then
                            GoodPathCount = GoodPathCount + 1
                            Exit For
                        End If
                    Next
                    If GoodPathCount = 0 Then
                        If Not Quiet Then
                            cSPI.SPIMsgBox(SPI_Msg(1253), MsgBoxStyle.OkOnly)
                        End If
                        RowErr = True
                    End If

                End If

            End If
        End With
        If RowErr Then Exit Function
        Return True
    End Function

    ''' <summary>
    ''' Returns an empty string when nothing overlaps, otherwise text for the caller's message. The
    ''' first phase compares this relation's enabled roots with each other. The second compares them
    ''' with roots of other relations that keep history. Quiet asks nothing and takes an overlap of
    ''' its own roots as not allowed.
    ''' </summary>
    Private Function OverlappingRoots(ByVal Quiet As Boolean) As String
        Dim Agent1, Agent2 As SPIAgentItem
        Dim PathIdx1, PathIdx2, RuleIdx As Integer
        Dim Path1, Path2, QueryString As String
        Dim RootList As String = ""
        Dim RootPathDataTable As DataTable
        Dim RootRow As DBTables.RootPathsRow
        Dim CheckRelationId As Integer
        Dim RoutineIdx As Integer
        Dim CheckArchives As Boolean
        Dim PartsPath1 As SPIPathParts = Nothing
        Dim PartsPath2 As SPIPathParts = Nothing
        Dim Result As String = ""

        Try
            RoutineIdx = cSPI.SPI_RoutinePush("SyncRelation.OverlappingRoots")
            Agent1 = Nothing
            Agent2 = Nothing

            ' Phase one compares each pair of enabled roots once, since PathIdx2 starts after
            ' PathIdx1. Paths are parsed with the local agent, upper-cased and given a trailing
            ' backslash, so Like with a trailing "*" acts as a prefix test: C:\DATA\ and
            ' C:\DATA\SUB\ overlap, while C:\DATA\ and C:\DATA2\ do not.
            For PathIdx1 = 0 To RootPathsRows.Length - 1
                If (RootPathsRows(PathIdx1).Flags And SyncOptionsLib.SyncOptions.RootFlags.Disabled) = 0 Then
                    Agent1 = AgentSet.LocalAgent
                    Path1 = RootPathsRows(PathIdx1).RootPath
                    Agent1.SPIAgent_ParsePath(Path1, PartsPath1, False, True, RootPathsRows(PathIdx1).AgentId = 0)
                    Path1 = cSPI.SPI_BackslashAtEnd(UCase(PartsPath1.Path), "\")
                    For PathIdx2 = PathIdx1 + 1 To RootPathsRows.Length - 1
                        If (RootPathsRows(PathIdx2).Flags And SyncOptionsLib.SyncOptions.RootFlags.Disabled) = 0 Then
                            Agent2 = AgentSet.LocalAgent
                            Path2 = RootPathsRows(PathIdx2).RootPath
                            Agent2.SPIAgent_ParsePath(Path2, PartsPath2, False, True, RootPathsRows(PathIdx2).AgentId = 0)
                            Path2 = cSPI.SPI_BackslashAtEnd(UCase(PartsPath2.Path), "\")
                            If Path1 Like Path2 & "*" OrElse _
                                    Path2 Like Path1 & "*" Then
                                ' Nested roots on the same agent always count as an overlap. Roots
                                ' on different agents count only when Path1 is a UNC (\\) or ftp:
                                ' location. Choosing No, or running Quiet, adds SPI_Msg(1257) to
                                ' RootList, while Yes adds nothing. Either way GoTo leaves both
                                ' loops, so at most one overlap among this relation's own roots is
                                ' recorded.
                                If RootPathsRows(PathIdx1).AgentId = RootPathsRows(PathIdx2).AgentId Then
                                    Select Case If(Quiet, MsgBoxResult.No, cSPI.SPIMsgBox(SPI_Msg(1254) & vbCrLf & vbCrLf & _
                                        SPI_Msg(1255) & SPI_Msg(1177) & vbCrLf & vbCrLf & _
                                        SPI_Msg(1178), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                                         SPI_Msg(1256)))
                                        Case MsgBoxResult.Yes
                                            'Allow user to ignore this problem on the desktop
                                        Case Else
                                            'Give error message on service
                                            RootList &= ", " & SPI_Msg(1257)
                                    End Select
                                    GoTo CheckRules
                                ElseIf Left(Path1, 2) = "\\" OrElse _
                                        StrComp(Left(Path1, 4), "ftp:", CompareMethod.Text) = 0 Then
                                    '2506-1: Check Destination Path with wrong Agent 
                                    Select Case If(Quiet, MsgBoxResult.No, cSPI.SPIMsgBox(SPI_Msg(1254) & vbCrLf & vbCrLf & _
                                        SPI_Msg(1255) & SPI_Msg(1177) & vbCrLf & vbCrLf & _
                                        SPI_Msg(1178), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                                         SPI_Msg(1256)))
                                        Case MsgBoxResult.Yes
                                            'Allow user to ignore this problem on the desktop
                                        Case Else
                                            'Give error message on service
                                            RootList &= ", " & SPI_Msg(1257)
                                    End Select
                                    GoTo CheckRules
                                End If
                            End If
                        End If
                    Next
                End If
            Next

' Phase two is skipped when rules exist and none of them has SaveHistory; the result is then only
' what phase one found. It still runs when RulesRows is Nothing or empty. Mid(RootList, 3) drops
' the leading ", ", so ", A, B" becomes "A, B", and an empty list stays empty.
CheckRules:
            If Not RulesRows Is Nothing AndAlso RulesRows.Length > 0 Then
                CheckArchives = False
                For RuleIdx = 0 To RulesRows.Length - 1
                    With RulesRows(RuleIdx)
                        If .SaveHistory Then
                            CheckArchives = True
                            Exit For
                        End If
                    End With
                Next

                ' The overlaps found among this relation's own roots are kept.
                If Not CheckArchives Then Result = Mid(RootList, 3) : Exit Try

            End If

            RootPathDataTable = New DataTable
            ' Reads the roots of other relations that have a history-keeping rule and a rule path
            ' whose Action is Rename or Archive; the enum values are concatenated into the text as
            ' numbers. Rows are ordered by relation name, so rows with the same name sit together.
            QueryString = "SELECT DISTINCT RelationRoots.RelationName, " & _
                "RootPaths.RelationId, " & _
                "RootPaths.RootPath, " & _
                "RootPaths.Flags, " & _
                "RootPaths.AgentId " & _
                "FROM ((RelationRoots Inner Join RootPaths on RelationRoots.RelationId = RootPaths.RelationId) " & _
                    "Inner Join RelationRules on RelationRoots.RelationId = RelationRules.RelationId) " & _
                "Where RelationRules.SaveHistory <> 0 " & _
                "and RelationRoots.RelationId <> " & RelationId.ToString & _
                " and RelationRoots.RelationId in (Select distinct RelationId from RelationRulePaths " & _
                                                 "Where Action in (" & enumProcessAction.Rename & "," & enumProcessAction.Archive & "))" & _
                "ORDER BY RelationRoots.RelationName "

            cAdoNet.FillDataTable(QueryString, RootPathDataTable, CommandType.Text, 600, Nothing, Nothing, False, Nothing, 0, Nothing, Nothing, False)
            For Each dRow As DataRow In RootPathDataTable.Rows
                Path1 = cSPI.SPI_BackslashAtEnd(UCase(CStr(dRow.Item("RootPath"))), "\")
                Agent1 = AgentSet.LocalAgent
                Agent1.SPIAgent_ParsePath(Path1, PartsPath1, False, True, CInt(dRow.Item("AgentId")) = 0)
                Path1 = cSPI.SPI_BackslashAtEnd(UCase(PartsPath1.Path), "\")

                For Each RootRow In RootPathsRows
                    If (RootRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.Disabled) = 0 Then
                        ' When this relation has an enabled archive root, only its archive roots
                        ' are compared with other relations. m_HasArchivePaths holds the value set
                        ' by the last root validation.
                        If m_HasArchivePaths AndAlso _
                                (RootRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.ArchivePath) = 0 Then
                            Continue For
                        End If

                        ' CheckRelationId starts at 0 and remembers the relation last added. That
                        ' relation's further rows and roots are then skipped, so its name is
                        ' listed once per run of adjacent rows.
                        If Not CInt(dRow.Item("RelationId")) = CheckRelationId AndAlso _
                                Not CInt(dRow.Item("RelationId")) = RelationRow.RelationId Then
                            Path2 = cSPI.SPI_BackslashAtEnd(UCase(RootRow.RootPath), "\")
                            Agent2 = AgentSet.LocalAgent
                            Agent2.SPIAgent_ParsePath(Path2, PartsPath2, False, True, RootRow.AgentId = 0)
                            Path2 = cSPI.SPI_BackslashAtEnd(UCase(PartsPath2.Path), "\")
                            If Path1 Like Path2 & "*" OrElse _
                                    Path2 Like Path1 & "*" Then
                                ' Same agent rule as phase one: roots on different agents overlap
                                ' only when the other relation's path is UNC or ftp:.
                                If RootRow.AgentId = CInt(dRow.Item("AgentId")) Then
                                    RootList = RootList & ", " & CStr(dRow.Item("RelationName"))
                                    CheckRelationId = CInt(dRow.Item("RelationId"))
                                Else
                                    If Left(Path1, 2) = "\\" OrElse _
                                            StrComp(Left(Path1, 4), "ftp:", CompareMethod.Text) = 0 Then
                                        RootList = RootList & ", " & CStr(dRow.Item("RelationName"))
                                        CheckRelationId = CInt(dRow.Item("RelationId"))
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            RootPathDataTable.Dispose()

            Result = Mid(RootList, 3)
        Catch Excpt As Exception
            AssertDebugNotify(Excpt)
        Finally
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Works like the Roots validator, but also saves the description and compares the overlap text
    ''' with SPI_Msg(1258) to block without asking. Under a standalone archive license with no
    ''' enabled archive root, it fails on the first rule whose Method is neither Move nor Archive.
    ''' </summary>
    Private Function ValidatePropGroupGeneral(ByVal hWnd As IntPtr, ByRef Quiet As Boolean) As Boolean
        Dim PathChanged As Boolean
        Dim MsgResult As Integer
        Dim OverlapString As String
        Dim PathRow As DBTables.RootPathsRow
        Dim RuleRow As DBTables.RelationRulesRow
        Dim RowErr As Boolean
        Dim GoodPathCount As Integer

        With RelationRow
            .RelationDesc = Trim(mtxtGenDescription.Text)
            If hWnd = IntPtr.Zero Then
                'Check to see if path list has changed and validate new paths
                If RootPathListChanged(PathChanged) Then
                    OverlapString = OverlappingRoots(Quiet)
                    If Len(OverlapString) > 0 Then
                        If OverlapString = SPI_Msg(1258) Then
                            listGenPaths.Focus()
                            RowErr = True
                        ElseIf Not IsRestoreRel AndAlso _
                                Not Quiet Then
                            MsgResult = cSPI.SPIMsgBox(SPI_Msg(1259, OverlapString), MsgBoxStyle.YesNo)
                            If MsgResult = MsgBoxResult.No Then
                                listGenPaths.Focus()
                                RowErr = True
                            End If
                        End If
                    End If

                    m_HasArchivePaths = False
                    For Each PathRow In RootPathsRows
                        If (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.ArchivePath) <> 0 AndAlso _
                                (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.Disabled) = 0 Then
                            m_HasArchivePaths = True
                            Exit For
                        End If
                    Next
                    'Check StandAlone Archive license
                    If cSyncLicense.StandAloneArchiveSync AndAlso _
                            Not m_HasArchivePaths Then
                        ' Focus moves to the path list even in Quiet mode; only the message is
                        ' suppressed.
                        For Each RuleRow In RulesRows
                            Select Case RuleRow.Method
                                Case SyncOptions.enumProcessAction.Move, _
                                        SyncOptions.enumProcessAction.Archive

                                Case Else
                                    If Not Quiet Then
                                        cSPI.SPIMsgBox(SPI_Msg(3680) & SPI_Msg(2976))
                                    End If
                                    listGenPaths.Focus()
                                    RowErr = True
                                    Exit For
                            End Select
                        Next
                    End If
                End If

                ' Requires at least one enabled root, as the Roots page does.
                If Not RowErr Then
                    'Check to See if at least one root is not disabled
                    For Each PathRow In RootPathsRows
                        If (PathRow.Flags And SyncOptionsLib.SyncOptions.RootFlags.Disabled) = 0 Then
                            GoodPathCount = GoodPathCount + 1
                            Exit For
                        End If
                    Next
                    If GoodPathCount = 0 Then
                        If Not Quiet Then
                            cSPI.SPIMsgBox(SPI_Msg(1253), MsgBoxStyle.OkOnly)
                        End If
                        RowErr = True
                    End If

                End If
            End If

        End With
        If RowErr Then Exit Function
        Return True
    End Function

#End Region

End Class
