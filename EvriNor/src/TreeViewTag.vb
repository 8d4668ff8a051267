' Holds the identifiers a tree node carries to pick its property page, and turns them into a
' comma-separated Key string and back. The Key getter writes the fields in one of two layouts,
' chosen by PropPageType and SysPropPageType. The setter reads them back in the same order using
' the same test, so the two must be changed together. CompareTo orders tags by that Key, and Clone
' and Copy duplicate every field except the verification flags.
Imports SyncAsyncMsgsLib

Friend Class TreeViewTag
    Implements ICloneable, IComparable

    ''' <summary>The rights bits a node's Permissions are tested for.</summary>
    Friend Enum TreeViewPermissions
        ''' <summary>
        ''' Equates Run to the matching granted-flag bit, so Permissions can be masked with it
        ''' directly.
        ''' </summary>
        Run = SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags.Flag_Run
    End Enum

    ''' <summary>
    ''' Together with SysPropPageType this picks the Key layout: Rule pages, and General or Relation
    ''' pages under a Step, put the zero-padded step and rule numbers before the name.
    ''' </summary>
    Friend PropPageType As SyncAsyncMsgs.PropertyPageTypes
    Friend SysPropPageType As SyncAsyncMsgs.PropertyPageTypes

    Public DesktopFolderId As Integer
    Public RelationId As Integer
    Public ScheduleId As Integer
    Public StepNumber As Integer
    Public RuleNumber As Integer
    Public Permissions As SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags

    Public Name As String
    Public PropTab As String

    Friend PropFlags As SyncAsyncMsgsLib.SyncAsyncMsgs.SyncPropFlags

    'Used for Verification processing
    Friend VerifyBusy As Boolean
    Friend VerifyBusySubnodes As Boolean

    ''' <summary>
    ''' Returns a new tag with the same values; on any exception it reports through
    ''' AssertDebugNotify and returns Nothing, so callers must check the result.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        Try
            Dim NewClass As New TreeViewTag
            With NewClass

                .DesktopFolderId = Me.DesktopFolderId
                .Name = Me.Name
                .Permissions = Me.Permissions

                .PropPageType = Me.PropPageType
                .PropFlags = Me.PropFlags
                .PropTab = Me.PropTab
                .RelationId = Me.RelationId
                .RuleNumber = Me.RuleNumber
                .ScheduleId = Me.ScheduleId
                .StepNumber = Me.StepNumber
                .SysPropPageType = Me.SysPropPageType
            End With
            Return NewClass

        Catch ex As System.Exception
            Call AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the fields of an existing tag instead of creating one; a Nothing argument raises
    ''' inside the With block and is only reported, leaving the caller's reference Nothing.
    ''' </summary>
    Public Sub Copy(ByRef NewClass As TreeViewTag)

        Try
            With NewClass

                .DesktopFolderId = Me.DesktopFolderId
                .Name = Me.Name
                .Permissions = Me.Permissions

                .PropFlags = Me.PropFlags
                .PropPageType = Me.PropPageType
                .PropTab = Me.PropTab
                .RelationId = Me.RelationId
                .RuleNumber = Me.RuleNumber
                .ScheduleId = Me.ScheduleId
                .StepNumber = Me.StepNumber
                .SysPropPageType = Me.SysPropPageType
            End With

        Catch ex As System.Exception
            Call AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Property Key() As String
        Get
            ' Rule pages use a synthetic name of "Rule #" plus the rule number rather than Name,
            ' so the stored Name plays no part in their key.
            If PropPageType = SyncAsyncMsgs.PropertyPageTypes.Rule Then
                ' Padding the step and rule numbers to five digits keeps string order equal to
                ' numeric order for values 0 to 99999: step 7 becomes 00007 and sorts before
                ' 00012, whereas unpadded 7 would follow 12.
                Return String.Format("{0:00},{1:00},{2:00000},{3:00000},""{4}"",{5},{6},{7},""{8}""", _
                                     CInt(Me.PropPageType), CInt(Me.SysPropPageType), Me.StepNumber, Me.RuleNumber, "Rule #" & Me.RuleNumber, Me.DesktopFolderId, Me.ScheduleId, Me.RelationId, Me.PropTab)
            ElseIf SysPropPageType = SyncAsyncMsgs.PropertyPageTypes.Step Then
                If PropPageType = SyncAsyncMsgs.PropertyPageTypes.General _
                 OrElse PropPageType = SyncAsyncMsgs.PropertyPageTypes.Relation Then
                    ' Embedded double quotes in Name are doubled so the quoted field cannot end
                    ' early, e.g. a"b is written as "a""b".
                    Return String.Format("{0:00},{1:00},{2:00000},{3:00000},""{4}"",{5},{6},{7},""{8}""", _
                                   CInt(Me.PropPageType), CInt(Me.SysPropPageType), Me.StepNumber, Me.RuleNumber, Replace(Me.Name, """", """""", 1, -1, CompareMethod.Binary), Me.DesktopFolderId, Me.ScheduleId, Me.RelationId, Me.PropTab)
                Else
                    ' Other pages put the name right after the two page types, so these tags sort
                    ' by name before the step and rule numbers, which are written unpadded here.
                    Return String.Format("{0:00},{1:00},""{2}"",{3},{4},{5},{6},{7},""{8}""", _
                                   CInt(Me.PropPageType), CInt(Me.SysPropPageType), Replace(Me.Name, """", """""", 1, -1, CompareMethod.Binary), Me.StepNumber, Me.RuleNumber, Me.DesktopFolderId, Me.ScheduleId, Me.RelationId, Me.PropTab)
                End If
            Else
                ' Same name-first layout, used for every non-Rule page whose SysPropPageType is
                ' not Step.
                Return String.Format("{0:00},{1:00},""{2}"",{3},{4},{5},{6},{7},""{8}""", _
                                    CInt(Me.PropPageType), CInt(Me.SysPropPageType), Replace(Me.Name, """", """""", 1, -1, CompareMethod.Binary), Me.StepNumber, Me.RuleNumber, Me.DesktopFolderId, Me.ScheduleId, Me.RelationId, Me.PropTab)
            End If
        End Get

        Set(ByVal Value As String)
            ' Reads fields in the getter's order; any numeric field that fails IsNumeric throws
            ' ArgumentException, and fields set before that point keep their new values.
            Dim s As String = Value

            Dim sField As String = cSPI.SPI_ParseDelimitedString(s, ",")
            If Not IsNumeric(sField) Then
                Throw New ArgumentException(SPI_Msg(2935))
            Else
                PropPageType = CInt(sField)
            End If

            sField = cSPI.SPI_ParseDelimitedString(s, ",")
            If Not IsNumeric(sField) Then
                Throw New ArgumentException(SPI_Msg(2935))
            Else
                SysPropPageType = CInt(sField)
            End If

            ' Name is third only in the name-first layouts; the mirrored test further down reads
            ' it fifth for Rule pages and for General or Relation pages under a Step.
            If Not (PropPageType = SyncAsyncMsgs.PropertyPageTypes.Rule) _
             AndAlso Not ((SysPropPageType = SyncAsyncMsgs.PropertyPageTypes.Step) _
                 AndAlso ((PropPageType = SyncAsyncMsgs.PropertyPageTypes.General) _
                       OrElse (PropPageType = SyncAsyncMsgs.PropertyPageTypes.Relation))) Then
                Name = cSPI.SPI_ParseDelimitedString(s, ",")
            End If

            sField = cSPI.SPI_ParseDelimitedString(s, ",")
            If Not IsNumeric(sField) Then
                Throw New ArgumentException(SPI_Msg(2935))
            Else
                StepNumber = CInt(sField)
            End If

            sField = cSPI.SPI_ParseDelimitedString(s, ",")
            If Not IsNumeric(sField) Then
                Throw New ArgumentException(SPI_Msg(2935))
            Else
                RuleNumber = CInt(sField)
            End If

            If (PropPageType = SyncAsyncMsgs.PropertyPageTypes.Rule) _
             OrElse ((SysPropPageType = SyncAsyncMsgs.PropertyPageTypes.Step) _
                         AndAlso ((PropPageType = SyncAsyncMsgs.PropertyPageTypes.General) _
                               OrElse (PropPageType = SyncAsyncMsgs.PropertyPageTypes.Relation))) Then
                ' For Rule pages this sets Name to the "Rule #" text the getter wrote, not to any
                ' earlier Name.
                Name = cSPI.SPI_ParseDelimitedString(s, ",")
            End If

            sField = cSPI.SPI_ParseDelimitedString(s, ",")
            If Not IsNumeric(sField) Then
                Throw New ArgumentException(SPI_Msg(2935))
            Else
                DesktopFolderId = CInt(sField)
            End If

            sField = cSPI.SPI_ParseDelimitedString(s, ",")
            If Not IsNumeric(sField) Then
                Throw New ArgumentException(SPI_Msg(2935))
            Else
                ScheduleId = CInt(sField)
            End If

            sField = cSPI.SPI_ParseDelimitedString(s, ",")
            If Not IsNumeric(sField) Then
                Throw New ArgumentException(SPI_Msg(2935))
            Else
                RelationId = CInt(sField)
            End If

            ' PropTab is the last field and is taken as text without a numeric check.
            PropTab = cSPI.SPI_ParseDelimitedString(s, ",")

        End Set
    End Property

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        ' String.CompareTo here is culture-sensitive; a non-tag argument throws
        ' InvalidCastException, and Nothing throws NullReferenceException when its Key is read.
        Return Key.CompareTo(CType(obj, TreeViewTag).Key)
    End Function

    Public Overrides Function ToString() As String
        ' Gives a readable dump for debugging; unlike Key it shows enum names instead of numbers,
        ' and the Key setter cannot parse it.
        Return String.Format("TreeViewTag Name={0}, PropTab={1}, PropPageType={2}, SysPropPageType={3}, " & _
                             "DesktopFolderId={4}, ScheduleId={5}, StepNumber={6}, RelationId={7}, RuleNumber={8}", _
                             Me.Name, Me.PropTab, Me.PropPageType.ToString, Me.SysPropPageType.ToString, Me.DesktopFolderId, Me.ScheduleId, Me.StepNumber, Me.RelationId, Me.RuleNumber)
    End Function

End Class
