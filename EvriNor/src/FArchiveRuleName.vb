' Collects a name for an archive rule, either creating a new rule or renaming an existing one in
' the shared rule set. Initialize must be called before the buttons are used, because it stores
' the rule set, the calling FArchiveRule form, the starting name and the rule id that Save and
' Cancel depend on. Save trims the entered name and refuses a blank one. For a new rule it reports
' the new id back through the caller's SelRuleId; otherwise it renames the item in place. Each
' handler reports exceptions through AssertDebugNotify.
Option Strict Off
Option Explicit On
Imports Infragistics.Win
Friend Class FArchiveRuleName
    Inherits System.Windows.Forms.Form

    Private Const ModuleName As String = "FArchiveRuleName"

    Dim CurrentRuleName As String
    ''' <summary>
    ''' Zero marks a rule that does not exist yet. Any other value is the key of an existing item in
    ''' ArchiveRuleSet.
    ''' </summary>
    Dim CurrentRuleId As Integer

    Dim ArchiveRuleSet As SPIArchiveRuleSet
    Dim ArchiveRuleForm As FArchiveRule

    ''' <summary>
    ''' Returns True only if every assignment completes; after an exception the result stays at its
    ''' default of False.
    ''' </summary>
    Friend Function Initialize(ByRef RuleName As String, ByRef RuleId As Integer, ByRef CallingForm As FArchiveRule, ByRef RuleSet As SPIArchiveRuleSet) As Boolean
        Dim HRP As Integer


        Try
            HRP = SPIMsgManager.cSPI.SPI_RoutinePush("FArchiveRuleName.Initialize", -2)

            Me.Icon = Global.EvriNor.MSPIDesktop.fDesktop.Icon
            ToolTip.Active = MSPIDesktop.fDesktop.ToolTip.Active

            ArchiveRuleSet = RuleSet
            ArchiveRuleForm = CallingForm
            txtRuleName.Text = RuleName

            CurrentRuleName = RuleName
            CurrentRuleId = RuleId

            Initialize = True

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        SPIMsgManager.cSPI.SPI_RoutinePop(HRP)

    End Function

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' Cancelling a new rule sets the caller's SelRuleId to 0 so no rule is selected.
        ' Cancelling a rename leaves the caller's selection unchanged.
        If CurrentRuleId = 0 Then
            ArchiveRuleForm.SelRuleId = 0
        End If

        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        Dim HRP As Integer

        Try
            HRP = SPIMsgManager.cSPI.SPI_RoutinePush("FArchiveRuleName.cmdSave_Click", -2)

            ' Because the text is trimmed first, an entry of only spaces counts as empty and is
            ' rejected below.
            CurrentRuleName = Trim(txtRuleName.Text)
            If Len(CurrentRuleName) = 0 Then
                SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(SPIMsgManager.eSPIMsgs.MsgArchiveRuleNameNull), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(SPIMsgManager.eSPIMsgs.MsgArchiveRuleNameTitle), MsgBoxResult.Cancel)
            Else
                If CurrentRuleId = 0 Then
                    Dim Id As Integer = ArchiveRuleSet.NewRule(CurrentRuleName)
                    ' A returned id of 0 is treated as a failed create, so the caller gets
                    ' SelRuleId 0 rather than an id that does not exist.
                    If Id <> 0 Then
                        ArchiveRuleForm.SelRuleId = Id
                    Else
                        ArchiveRuleForm.SelRuleId = 0
                    End If
                Else
                    ArchiveRuleSet.item(CurrentRuleId).ArchiveRuleName = CurrentRuleName
                End If

                ' The form closes only after a non-empty name is handled, so an empty name keeps
                ' it open for another try.
                Me.Close()
            End If

        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try

        SPIMsgManager.cSPI.SPI_RoutinePop(HRP)

    End Sub

    Private Sub txtRuleName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRuleName.Enter
        ' Selecting the whole name when the box gets focus lets typing replace it outright.
        txtRuleName.SelectAll()
    End Sub

    Private Sub FArchiveRuleName_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = MSPIDesktop.fDesktop.Icon
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FArchiveRuleName_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            'For forms, use the TopicId style for the main topic.
            Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "0")
            ' Marking the event handled stops it from being passed on after this form's topic is
            ' shown.
            hlpevent.Handled = True
        Catch ex As Exception
            MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
