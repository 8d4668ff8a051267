Option Explicit On
Imports SyncDBLib

''' <summary>
''' The archive rules of the database, read from the ArchiveRules table: one item per ArchiveRuleId,
''' each holding its intervals (one row each) in the order of their ending age. Edits stay in the
''' items until UpdateDatabase writes them.
''' </summary>
Friend Class SPIArchiveRuleSet
    Implements System.IDisposable

    Private m_Rules As New SortedDictionary(Of Integer, SPIArchiveRuleItem)

    ''' <summary>Reads the rules again from the database; edits not written are dropped.</summary>
    Public Sub LoadRules()
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush("SPIArchiveRuleSet.LoadRules", -2)
            DisposeItems()
            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.ArchiveRules, False, 0)
            For Each Row As DBTables.ArchiveRulesRow In cSyncDBAccess.Tables.ArchiveRules.Select("", "ArchiveRuleId, IntervalEnd")
                Dim Rule As SPIArchiveRuleItem = Nothing
                If Not m_Rules.TryGetValue(Row.ArchiveRuleId, Rule) Then
                    Rule = New SPIArchiveRuleItem(Row.ArchiveRuleId, Row.ArchiveRuleName, Row.ArchiveRetention)
                    m_Rules.Add(Row.ArchiveRuleId, Rule)
                End If
                Rule.LoadInterval(Row)
            Next
        Catch Ex As Exception
            AssertDebugNotify(Ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(Rtn)
    End Sub

    ''' <summary>The rule with this id, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal RuleId As Integer) As SPIArchiveRuleItem
        Get
            Dim Rule As SPIArchiveRuleItem = Nothing
            m_Rules.TryGetValue(RuleId, Rule)
            Return Rule
        End Get
    End Property

    Public ReadOnly Property RuleIdLow() As Integer
        Get
            Return If(m_Rules.Count = 0, 0, m_Rules.Keys.First)
        End Get
    End Property

    Public ReadOnly Property RuleIdHigh() As Integer
        Get
            Return If(m_Rules.Count = 0, 0, m_Rules.Keys.Last)
        End Get
    End Property

    ''' <summary>
    ''' Adds an empty rule under the next free id and returns that id (0 if the name is taken). The
    ''' rule reaches the database with its first interval.
    ''' </summary>
    Public Function NewRule(ByVal RuleName As String) As Integer
        For Each Rule As SPIArchiveRuleItem In m_Rules.Values
            If String.Compare(Rule.ArchiveRuleName, RuleName, True) = 0 Then Return 0
        Next
        Dim NewId As Integer = 1
        For Each Row As DBTables.ArchiveRulesRow In cSyncDBAccess.Tables.ArchiveRules.Rows
            If Row.RowState <> DataRowState.Deleted AndAlso Row.ArchiveRuleId >= NewId Then NewId = Row.ArchiveRuleId + 1
        Next
        If m_Rules.Count > 0 AndAlso RuleIdHigh >= NewId Then NewId = RuleIdHigh + 1
        m_Rules.Add(NewId, New SPIArchiveRuleItem(NewId, RuleName, 0))
        m_Rules(NewId).ClassChanged = True
        Return NewId
    End Function

    ''' <summary>Writes every changed rule into ArchiveRules and the table into the database.</summary>
    Public Function UpdateDatabase() As Boolean
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush("SPIArchiveRuleSet.UpdateDatabase", -2)
            For Each Rule As SPIArchiveRuleItem In m_Rules.Values
                If Rule.ClassChanged Then Rule.WriteRule()
            Next
            cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.ArchiveRules)
            UpdateDatabase = True
        Catch Ex As Exception
            cSyncDBAccess.Tables.ArchiveRules.RejectChanges()
            AssertDebugNotify(Ex, "", MsgBoxStyle.Critical)
        End Try
        cSPI.SPI_RoutinePop(Rtn)
    End Function

    Private Sub DisposeItems()
        For Each Rule As SPIArchiveRuleItem In m_Rules.Values
            Rule.Dispose()
        Next
        m_Rules.Clear()
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        DisposeItems()
    End Sub
End Class

''' <summary>
''' One archive rule: its id, name and retention, which every interval row repeats, and its
''' intervals numbered from 1.
''' </summary>
Friend Class SPIArchiveRuleItem
    Implements System.IDisposable

    Private m_Intervals As New List(Of SPIArchiveRuleInterval)
    Private m_ArchiveRuleName As String
    Private m_ArchiveRetention As Double
    Public ClassChanged As Boolean
    Public ReadOnly ArchiveRuleId As Integer

    Public Sub New(ByVal RuleId As Integer, ByVal RuleName As String, ByVal Retention As Double)
        ArchiveRuleId = RuleId
        m_ArchiveRuleName = RuleName
        m_ArchiveRetention = Retention
    End Sub

    Friend Sub LoadInterval(ByVal Row As DBTables.ArchiveRulesRow)
        Dim Interval As New SPIArchiveRuleInterval
        Interval.LoadRuleInterval(Me, Row)
        m_Intervals.Add(Interval)
    End Sub

    ''' <summary>A new name or retention is written into every interval row.</summary>
    Public Property ArchiveRuleName() As String
        Get
            Return m_ArchiveRuleName
        End Get
        Set(ByVal Value As String)
            If m_ArchiveRuleName <> Value Then
                m_ArchiveRuleName = Value
                MarkAllChanged()
            End If
        End Set
    End Property

    Public Property ArchiveRetention() As Double
        Get
            Return m_ArchiveRetention
        End Get
        Set(ByVal Value As Double)
            If m_ArchiveRetention <> Value Then
                m_ArchiveRetention = Value
                MarkAllChanged()
            End If
        End Set
    End Property

    Private Sub MarkAllChanged()
        ClassChanged = True
        For Each Interval As SPIArchiveRuleInterval In m_Intervals
            Interval.ClassChanged = True
        Next
    End Sub

    ''' <summary>Intervals loaded or added since the last load.</summary>
    Public ReadOnly Property NumIntervals() As Integer
        Get
            Return m_Intervals.Count
        End Get
    End Property

    ''' <summary>The interval at Index, counted from 1.</summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As SPIArchiveRuleInterval
        Get
            Return m_Intervals(Index - 1)
        End Get
    End Property

    Public Sub NewRuleInterval(ByVal IntervalEnd As Double, ByVal MaxVersions As Integer, ByVal RecentVersions As Integer, ByVal Flags As SyncCommonLib.SyncCommon.ArchiveRuleFlags)
        Dim Interval As New SPIArchiveRuleInterval
        Interval.NewRuleInterval(Me, IntervalEnd, MaxVersions, RecentVersions, Flags)
        m_Intervals.Add(Interval)
        ClassChanged = True
    End Sub

    ''' <summary>Puts the changed intervals into their rows; deleted ones leave the list.</summary>
    Friend Sub WriteRule()
        For Each Interval As SPIArchiveRuleInterval In m_Intervals.ToArray
            Interval.WriteArchiveRulesInterval()
            If Interval.DeleteRequested Then m_Intervals.Remove(Interval)
        Next
        ClassChanged = False
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        For Each Interval As SPIArchiveRuleInterval In m_Intervals
            Interval.Dispose()
        Next
        m_Intervals.Clear()
    End Sub
End Class
