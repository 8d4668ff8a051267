Option Strict Off
Option Explicit On

''' <summary>
''' Modal dialog that asks how a changed action applies to subfolders. GetResponse shows it and
''' returns the choice, or -1 on Cancel.
''' </summary>
Friend Class FSPISubfolders
  Inherits System.Windows.Forms.Form
  Const ModuleName As String = "FSPISubfolders"

  Private pCancel As Boolean
  Private ChosenOption As Short
  Private SaveMousePointer As System.Windows.Forms.Cursor

  Private Enum SubFolderSelection
    SkipSubfolders = 0
    ProcessSubfolders = 1
    AskEachSubfolder = 2
  End Enum

  ReadOnly Property Cancel() As Boolean
    Get
      Cancel = pCancel
    End Get
  End Property

  Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
    pCancel = True
    Me.Close()
  End Sub

  Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
    Me.Close()
  End Sub

  Private Sub FSPISubfolders_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
    ' Reset on every load, so a cancel from an earlier showing is not kept.
    pCancel = False

    Me.Icon = frmSyncPreview.Icon
    ' Restored in the Closed handler.
    SaveMousePointer = System.Windows.Forms.Cursor.Current
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
  End Sub

  Private Sub FSPISubfolders_Closing(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    Dim Cancel As Short = eventArgs.Cancel
    eventArgs.Cancel = Cancel
  End Sub

    ''' <summary>
    ''' Only items 0 and 1 get new text here; item 2 keeps its designer text. If an exception is
    ''' caught, nothing is assigned and the default value 0 is returned.
    ''' </summary>
    Friend Function GetResponse(ByRef Caller As System.Windows.Forms.Form, ByRef OverrideMethod As MSPIPreview.OverrideMethods) As FSyncPreview.SubFolderMethods
        ' Opens form to has the user choose what to do with subfolders on the preview
        ' form based on whether the user is trying to change the action of an item
        ' with subfolders or they are trying to override changing of actions.

        Dim RoutineHandle As Integer

        Try
            RoutineHandle = cSPI.SPI_RoutinePush(ModuleName & ".GetResponse", STACK_ONLY)

            Me.Icon = frmSyncPreview.Icon

            Select Case OverrideMethod
                Case MSPIPreview.OverrideMethods.cSkip ' Leave directory alone and remove from preview
                    optsSubfolders.Items.Item(1).DisplayText = SPI_Msg(3560) 'Skip all subfolders (they will not appear in the preview).
                    optsSubfolders.Items.Item(0).DisplayText = SPI_Msg(3561) 'Process immediate subfolders and all their contents.
                Case MSPIPreview.OverrideMethods.cUndoOverride ' Do the change to subdirectories also
                    optsSubfolders.Items.Item(1).DisplayText = SPI_Msg(3562) 'Undo all overrides in subfolders of this item.
                    optsSubfolders.Items.Item(0).DisplayText = SPI_Msg(3563) 'Let FastSync run Compare to recalculate subfolder contents.
                Case MSPIPreview.OverrideMethods.cCompare
                    optsSubfolders.Items.Item(1).DisplayText = SPI_Msg(3564) 'Run New Compare on subfolder with old data as the previous comparision.
                    optsSubfolders.Items.Item(0).DisplayText = SPI_Msg(3561) 'Process immediate subfolders and all their contents.
                Case Else
                    optsSubfolders.Items.Item(1).DisplayText = SPI_Msg(3565) 'Apply your changed action to all nested subfolders and their contents.
                    optsSubfolders.Items.Item(0).DisplayText = SPI_Msg(3561) 'Process immediate subfolders and all their contents.
            End Select

            ' Blocks until the form closes. The Closed handler sets ChosenOption before this
            ' returns.
            Me.ShowDialog(Caller)

            If pCancel = True Then
                GetResponse = -1 ' Cancel was clicked, cancel current action.
            Else
                GetResponse = ChosenOption ' Do the change to subdirectories also
            End If

        Catch ex As Exception
            SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(RoutineHandle)
        End Try

    End Function

    Private Sub FSPISubfolders_Closed(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Closed
        If pCancel = False Then
            ' Converts the 0-based index to 1 to 3. For example, the third item (index 2) gives 3,
            ' and no checked item (-1) gives 0.
            ChosenOption = optsSubfolders.CheckedIndex + 1
        End If
        System.Windows.Forms.Cursor.Current = SaveMousePointer
    End Sub
    Private Sub FSPISubfolders_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        Try
            ' The help topic is looked up by its topic id passed as text.
            System.Windows.Forms.Help.ShowHelp(Me, cSyncCommon.HelpNamespace, System.Windows.Forms.HelpNavigator.TopicId, "85") 'Subfolder change options (SPI Agent), "Context sensitive help Object"
            hlpevent.Handled = True
        Catch ex As System.Exception
            cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
