''' <summary>The program's database access and SyncCommon, for FSPIAbout and FSPIGenericLogon (set by each
''' SyncCommon that gets a database access), and its main window.</summary>
Public Module MSyncCommon
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
    Friend cSyncCommon As SyncCommon
    ''' <summary>The program's main window: FSPIGenericLogon takes its icon and tooltip setting (set by the program).</summary>
    Public fDesktop As Object

    ''' <summary>Reports an error the way the programs' own AssertDebugNotify does (for SPIRuleMasks).</summary>
    Friend Sub AssertDebugNotify(Optional ByVal Exception As Exception = Nothing, Optional ByVal OptMsg As String = "", Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        SPIMsgManager.cSPI.SPI_DebugNotify(Exception, OptMsg, OptIcon)
    End Sub
End Module
