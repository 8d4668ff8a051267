' A wizard dialog that hands its Back and Next clicks to a property-page object, which moves
' through the steps, while the form itself handles button captions, cancellation and teardown.
' Initialize has to run before the form is shown: it sets PropClass, which the Finish setter, both
' navigation handlers and the Closed handler all use. Cancel and the Closed handler each roll back
' the open transaction and reject pending sync table changes. Closing also re-enables the desktop,
' clears its wizard reference and disposes the wizard property manager.
#Region "Imports statements"
Option Explicit On 

Imports System.Windows.Forms

Imports ObteLix
Imports SyncAsyncMsgsLib
Imports SyncObjSecurityLib.SOSWiz
#End Region

Friend Class FSyncWizard
  Inherits System.Windows.Forms.Form
  ''' <summary>
  ''' Only the Cancel button sets this, so a caller reading it after the form closes can tell a
  ''' cancel from any other close.
  ''' </summary>
  Public UserCancel As Boolean

  Private Const ModuleName As String = "FSyncWizard"

#Region "Private Data Member Variables"
  '----------------------------------------------------------------------
  ' Create the module level objects needed by the form
  '----------------------------------------------------------------------
  Private PropClass As _StdPropClass
  Private PropParent As SyncProperties
#End Region

#Region "properties"
  ''' <summary>
  ''' Backing field for Finish; the setter also rewrites the Next button caption, so assign through
  ''' the property.
  ''' </summary>
  Private m_Finish As Boolean
  Public Property Finish() As Boolean
    Get
      Return m_Finish
    End Get
    Set(ByVal Value As Boolean)
      m_Finish = Value

      If m_Finish = True Then
        ' OpenSchedule and Sync page types label the last step Run, every other type Finish;
        ' False gives Next back its own caption.
        If PropClass.PropType <> SyncAsyncMsgs.PropertyPageTypes.OpenSchedule And _
        PropClass.PropType <> SyncAsyncMsgs.PropertyPageTypes.Sync Then
          cmdNext.Text = SPI_Msg(SPIMsgAPI.giSPI_MSG_WIZ_FINISH)
        Else
          cmdNext.Text = SPI_Msg(SPIMsgAPI.giSPI_MSG_WIZ_RUN)
        End If
      Else
        ' Reloading the caption from the form's own resources restores the designer text, undoing
        ' an earlier Finish or Run caption.
        cmdNext.Text = New System.ComponentModel.ComponentResourceManager(GetType(FSyncWizard)).GetString("cmdNext.Text")
      End If
    End Set
  End Property
#End Region
#Region "Control Button Handlers"

  ''' <summary>
  ''' Exceptions are reported through AssertDebugNotify and go no further, so a failing page move
  ''' leaves the wizard open on its current step.
  ''' </summary>
  Private Sub cmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
    Try
      PropClass.WizardPrior()
    Catch ex As System.Exception
      MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
    Try
      Dim lErrNum As Integer
      ' The handle from the push is handed back to the matching pop at the end of the routine.
      lErrNum = SPIMsgManager.cSPI.SPI_RoutinePush("FSyncWizard.cmdCancel_Click", -2)
      MSPIDesktop.cAdoNet.RollbackTransaction(True)
      'the RejectChanges() command reverts the contents of the xml file to it's previous state
      MSPIDesktop.cSyncDBAccess.Tables.RejectChanges()
      ' Set before Close, so the flag is already true when the Closed handler runs.
      UserCancel = True
      Me.Close()
      SPIMsgManager.cSPI.SPI_RoutinePop(lErrNum)
    Catch ex As System.Exception
      MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
    Try
      PropClass.WizardNext()
    Catch ex As System.Exception
      MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region
#Region "Form Level Events"

  Private Sub FSyncWizard_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
    Dim lErrNum As Integer
    Try
      lErrNum = SPIMsgManager.cSPI.SPI_RoutinePush("FSyncWizard.FSyncWizard_Closed", -2)
      MSPIDesktop.cAdoNet.RollbackTransaction(True)
      'the RejectChanges() command reverts the contents of the xml file to it's previous state
      MSPIDesktop.cSyncDBAccess.Tables.RejectChanges()

      ' Re-enables the desktop, which stays disabled while the wizard is up.
      If MSPIDesktop.fDesktop.Enabled = False Then
        MSPIDesktop.fDesktop.Enabled = True
      End If

      MSPIDesktop.frmWizard = Nothing

      'Reset the Active Form information
      PropClass.FormClosed()

      ' Cleared only after FormClosed so the page object can still reset its state; after this,
      ' nothing in the form may touch PropClass.
      PropClass = Nothing

      'Cleanup the property manager object.
      If MSPIDesktop.WizPropertyMgr IsNot Nothing Then
        MSPIDesktop.WizPropertyMgr.Dispose()
        MSPIDesktop.WizPropertyMgr = Nothing
      End If
      MSPIDesktop.fDesktop.Cursor = Cursors.Default
    Catch ex As System.Exception
      MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
    ' Outside the Try so the pop still runs when a cleanup step throws, because the catch swallows
    ' the exception.
    SPIMsgManager.cSPI.SPI_RoutinePop(lErrNum)
  End Sub
#End Region
#Region "Class Specific Routines"
  ''' <summary>
  ''' Only stores the two references. Nothing here validates them, so passing Nothing fails later,
  ''' in the handlers that use PropClass.
  ''' </summary>
  Public Sub Initialize(ByRef CallingClass As _StdPropClass, ByRef ParentClass As SyncProperties)
    Try
      Dim lErrNum As Integer
      lErrNum = SPIMsgManager.cSPI.SPI_RoutinePush("FSyncWizard.Initialize", -2)

      PropClass = CallingClass
      PropParent = ParentClass

      SPIMsgManager.cSPI.SPI_RoutinePop(lErrNum)
    Catch ex As System.Exception
      MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub FSyncWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Dim lErrNum As Integer
      lErrNum = SPIMsgManager.cSPI.SPI_RoutinePush("FSyncWizard.FSyncWizard_Load", -2)

      Me.Icon = MSPIDesktop.fDesktop.Icon

      'Set the background control to match the color of the group box
      If SystemInformation.HighContrast = True Then
        Me.framePropContainer.ContentAreaAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
        Me.framePropContainer.ContentAreaAppearance.BackColor = Me.BackColor
      End If
      SPIMsgManager.cSPI.SPI_RoutinePop(lErrNum)
    Catch ex As System.Exception
      MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub FSyncWizard_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
    Try
      'Should not fail but if it does you will know what happens at that control
      If Len(MSPIDesktop.HelpWizTopicId) > 0 Then
        Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, MSPIDesktop.HelpWizTopicId)
        hlpevent.Handled = True
      End If
    Catch ex As System.Exception
      MSPIDesktop.AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region
End Class
