' Holds one interval of an archive rule: an ending age in seconds, a version limit, a
' recent-version limit and unit flags, all tied to one ArchiveRules data row. An instance is
' filled either from an existing row by LoadRuleInterval or from given values on a new detached
' row by NewRuleInterval; one of the two must run first, because every setter also marks the
' parent rule changed. Setters only set the ClassChanged dirty flag, and WriteArchiveRulesInterval
' later copies the fields into the row, adds or deletes it. Units, NumberUnits and
' DisplayEndingAge turn the stored seconds into a unit count and label.
Option Explicit On
Imports SyncDBLib

Friend Class SPIArchiveRuleInterval
    Implements System.IDisposable

#Region "Member Variables"
    Private Const ModuleName As String = "SPIArchiveRuleInterval"

    Private m_ArchiveRule As EvriNor.SPIArchiveRuleItem

    ''' <summary>
    ''' Ending age in seconds, as the divisions by 86400 (one day) and its multiples in NumberUnits
    ''' show.
    ''' </summary>
    Private m_IntervalEnd As Double
    Private m_MaxVersions As Integer
    ''' <summary>
    ''' Kept in the row's MaxDailyVersions column.
    ''' </summary>
    Private m_RecentVersions As Integer
    Private m_Flags As SyncCommonLib.SyncCommon.ArchiveRuleFlags
    Private ArchiveRulesRow As DBTables.ArchiveRulesRow
    ''' <summary>
    ''' Dirty flag set by any setter that really changes a value; WriteArchiveRulesInterval does
    ''' nothing while it is False and clears it when done.
    ''' </summary>
    Public ClassChanged As Boolean
    ''' <summary>
    ''' Read only by WriteArchiveRulesInterval, which then deletes the row instead of saving the
    ''' fields.
    ''' </summary>
    Public DeleteRequested As Boolean
#End Region

#Region "Load Rule"

    Friend Sub LoadRuleInterval(ByRef ParentClass As SPIArchiveRuleItem, ByRef RuleRow As DBTables.ArchiveRulesRow)
        'Load the Archive rule schedule from DB
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush("SPIArchiveRuleInterval.LoadRuleInterval", -2)
            ' The parent is kept so the setters can mark it changed and the write can copy its id,
            ' name and retention.
            m_ArchiveRule = ParentClass
            ArchiveRulesRow = RuleRow
            ClassChanged = False
            With RuleRow
                m_IntervalEnd = .IntervalEnd
                m_MaxVersions = .MaxVersions
                m_RecentVersions = .MaxDailyVersions
                m_Flags = CType(.Flags, SyncCommonLib.SyncCommon.ArchiveRuleFlags)
            End With
            If ClassChanged Then WriteArchiveRulesInterval()

        Catch Ex As Exception
            AssertDebugNotify(Ex, "", MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(Rtn)
    End Sub

#End Region

#Region "Properites"
    Public Property IntervalEnd() As Double
        Get
            If m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Months Then
                ' Months and Years give a calendar length, not the stored value: with Months set
                ' and 5184000 stored, NumberUnits gives 2, and this returns the true seconds from
                ' now to two months ahead, which varies with the current date.
                IntervalEnd = Date.UtcNow.AddMonths(NumberUnits()).Subtract(Date.UtcNow).TotalSeconds
            ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Years Then
                IntervalEnd = Date.UtcNow.AddYears(NumberUnits()).Subtract(Date.UtcNow).TotalSeconds
            Else
                IntervalEnd = m_IntervalEnd
            End If
        End Get
        Set(ByVal Value As Double)
            ' Assigning the same value leaves both dirty flags untouched, so no needless write
            ' happens.
            If m_IntervalEnd <> Value Then
                m_IntervalEnd = Value
                ClassChanged = True
                m_ArchiveRule.ClassChanged = True
            End If
        End Set
    End Property

    Public Property MaxVersions() As Integer
        Get
            MaxVersions = m_MaxVersions
        End Get

        Set(ByVal Value As Integer)
            If m_MaxVersions <> Value Then
                m_MaxVersions = Value
                ClassChanged = True
                m_ArchiveRule.ClassChanged = True
            End If
        End Set
    End Property

    Public Property RecentVersions() As Integer
        Get
            RecentVersions = m_RecentVersions
        End Get

        Set(ByVal Value As Integer)
            If m_RecentVersions <> Value Then
                m_RecentVersions = Value
                ClassChanged = True
                m_ArchiveRule.ClassChanged = True
            End If
        End Set
    End Property

    Public Property Flags() As SyncCommonLib.SyncCommon.ArchiveRuleFlags
        Get
            Flags = m_Flags
        End Get

        Set(ByVal Value As SyncCommonLib.SyncCommon.ArchiveRuleFlags)
            If m_Flags <> Value Then
                m_Flags = Value
                ClassChanged = True
                m_ArchiveRule.ClassChanged = True
            End If
        End Set
    End Property

    Public ReadOnly Property Units() As SyncCommonLib.SyncCommon.ArchiveRuleFlags
        Get
            ' A stored end at or above this fixed seconds threshold is treated as having no unit,
            ' giving 0 here. Below it, Days is tested first, so when several unit bits are set the
            ' first match in this order wins, and no unit bit falls back to Days.
            If m_IntervalEnd < New DateTime(659104992000000000).Subtract(New DateTime(1900, 1, 1)).TotalSeconds Then
                If m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Days Then
                    Units = SyncCommonLib.SyncCommon.ArchiveRuleFlags.Days
                ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Weeks Then
                    Units = SyncCommonLib.SyncCommon.ArchiveRuleFlags.Weeks
                ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Months Then
                    Units = SyncCommonLib.SyncCommon.ArchiveRuleFlags.Months
                ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Years Then
                    Units = SyncCommonLib.SyncCommon.ArchiveRuleFlags.Years
                Else
                    Units = SyncCommonLib.SyncCommon.ArchiveRuleFlags.Days
                End If
            Else
                Units = CType(0, SyncCommonLib.SyncCommon.ArchiveRuleFlags)
            End If
        End Get
    End Property

    Public ReadOnly Property NumberUnits() As Integer
        Get
            If m_IntervalEnd < New DateTime(659104992000000000).Subtract(New DateTime(1900, 1, 1)).TotalSeconds Then
                If m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Days Then
                    ' Each unit divides by a fixed length: 86400 for a day, 604800 for a week, 30
                    ' days for a month, 365 days for a year. CInt rounds to the nearest even
                    ' number on a half, so 129600 seconds gives 2 days and 216000 seconds also
                    ' gives 2.
                    NumberUnits = CInt(m_IntervalEnd / 86400)
                ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Weeks Then
                    NumberUnits = CInt(m_IntervalEnd / 604800)
                ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Months Then
                    NumberUnits = CInt(m_IntervalEnd / 2592000)
                ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Years Then
                    NumberUnits = CInt(m_IntervalEnd / 31536000)
                Else
                    NumberUnits = CInt(m_IntervalEnd / 86400)
                End If
            Else
                ' At or above the threshold the count is 1, which the IntervalEnd getter then uses
                ' for Months and Years.
                NumberUnits = 1
            End If
        End Get
    End Property
#End Region

    Friend Function WriteArchiveRulesInterval() As Boolean
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush("SPIArchiveRuleInterval.WriteArchiveRulesInterval", -2)
            ' Exit Function inside this Try still runs the Finally block, so the dirty flag is
            ' cleared and the routine popped.
            If Not ClassChanged Then Exit Function
            With ArchiveRulesRow
                If DeleteRequested Then
                    ' A detached row was never added to the table, so it is only deleted when it
                    ' is already in the table.
                    If .RowState <> DataRowState.Detached Then .Delete()
                    WriteArchiveRulesInterval = True
                    Exit Function
                End If
                .ArchiveRuleId = m_ArchiveRule.ArchiveRuleId
                .IntervalEnd = m_IntervalEnd
                .ArchiveRuleName = m_ArchiveRule.ArchiveRuleName
                .MaxVersions = m_MaxVersions
                .MaxDailyVersions = m_RecentVersions
                .ArchiveRetention = m_ArchiveRule.ArchiveRetention
                .Flags = CInt(m_Flags)
                .LastAlterDate = Date.UtcNow
                .LastAlterUser = cSPI.SPI_GetLogonId
                ' A row made by NewRuleInterval stays detached until this first write adds it to
                ' the ArchiveRules table.
                If ArchiveRulesRow.RowState = DataRowState.Detached Then cSyncDBAccess.Tables.ArchiveRules.AddArchiveRulesRow(ArchiveRulesRow)
            End With
            SPIDBLib.SPIAdoNet.VerifyRowChanged(cSPI, cSyncDBAccess.Tables.ArchiveRules, ArchiveRulesRow)
            WriteArchiveRulesInterval = True
        Catch Ex As Exception
            AssertDebugNotify(Ex, "", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
        Finally
            ' Cleared even when the write fails, so a failed save is not retried by the next call
            ' unless a setter marks the interval changed again.
            ClassChanged = False
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Function

    Public Sub NewRuleInterval(ByRef ParentClass As SPIArchiveRuleItem, _
                               ByRef NewIntervalEnd As Double, _
                               ByRef NewMaxVersions As Integer, _
                               ByRef NewRecentVersions As Integer, _
                               ByRef NewFlags As SyncCommonLib.SyncCommon.ArchiveRuleFlags)
        Try
            Dim Rtn As Integer = cSPI.SPI_RoutinePush("SPIArchiveRuleInterval.NewRuleInterval", -2)
            m_ArchiveRule = ParentClass
            ' The new row is detached: it joins the table only when WriteArchiveRulesInterval
            ' runs, which ClassChanged below makes sure of.
            ArchiveRulesRow = cSyncDBAccess.Tables.ArchiveRules.NewArchiveRulesRow
            m_IntervalEnd = NewIntervalEnd
            m_MaxVersions = NewMaxVersions
            m_RecentVersions = NewRecentVersions
            m_Flags = NewFlags
            ClassChanged = True
            cSPI.SPI_RoutinePop(Rtn)
        Catch Ex As Exception
            AssertDebugNotify(Ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the count of units for display and fills Units with the matching label text; -1
    ''' marks an end at or above the threshold.
    ''' </summary>
    Public Function DisplayEndingAge(ByRef Units As String) As Integer
        'Returns the number of Ending Age units
        Dim Rtn As Integer

        Rtn = cSPI.SPI_RoutinePush("SPIArchiveRuleInterval.DisplayEndingAge", -2)

        If m_IntervalEnd < New DateTime(659104992000000000).Subtract(New DateTime(1900, 1, 1)).TotalSeconds Then
            If m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Days Then
                DisplayEndingAge = NumberUnits()
                Units = SPI_Msg(53)
            ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Weeks Then
                DisplayEndingAge = NumberUnits()
                Units = SPI_Msg(2429)
            ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Months Then
                DisplayEndingAge = NumberUnits()
                Units = SPI_Msg(2430)
            ElseIf m_Flags And SyncCommonLib.SyncCommon.ArchiveRuleFlags.Years Then
                DisplayEndingAge = NumberUnits()
                Units = SPI_Msg(2411)
            Else
                'This condition shouldn't exist
                Flags = Flags Or SyncCommonLib.SyncCommon.ArchiveRuleFlags.Days
                DisplayEndingAge = NumberUnits()
                Units = SPI_Msg(53)
            End If
        Else
            DisplayEndingAge = -1
            Units = SPI_Msg(2433)
        End If
        cSPI.SPI_RoutinePop(Rtn)
    End Function


    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Dispose passes False, so a normal Dispose only drops the parent reference; the True path
        ' just logs a message.
        Dispose(False)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal FromFinalize As Boolean)
        If FromFinalize Then
            cSPI.cSPILog.InsertMsg("SPIArchiveRuleInterval.Finalize called", True, True)
        Else
            m_ArchiveRule = Nothing
        End If
    End Sub

End Class
