Partial Friend Class AppInitialize

    Private Const ModuleName As String = "AppInitialize"
    '''*****************************************************************************
    ''' User defined functions
    '''*****************************************************************************

    Public Function AppInit() As Boolean

        Dim hParentRoutine As Integer

        Try
            cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True)
            ' The registry base key must be set before SetHelpNamespace, which reads the updated
            ' registry values.
            cSPI.ProductRegBaseKey = "Software\Fabrikam Labs\" & cSPI.ProductName

            'Set a handle to this routine so that we can trace properly.
            hParentRoutine = cSPI.SPI_RoutinePush("AppInitialize.AppInit")

            'Reset Context sensitive help name space for F1 help call using updated reg values
            SetHelpNamespace()

            If Not ProcessCommandLine() Then
                cSPI.cSPILog.InsertMsg("Command line not valid")
                ' Returns the default False, and Finally still pops the routine.
                Exit Function
            End If

            'We need a flag to indicate whether an active job is being processed in this session
            If Len(g_StartCmdOperands.ToString) > 0 AndAlso JobAgentGUID <> Guid.Empty Then
                ActiveJob = True
            End If

            Return True

        Catch ex As Exception

            SPIMsgManager.SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)

        Finally

            'Pop the stack.
            cSPI.SPI_RoutinePop(hParentRoutine)

        End Try

    End Function

End Class
