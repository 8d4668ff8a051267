''' <summary>The program's database access, for FSPIAbout (set by each SyncCommon that gets one).</summary>
Friend Module MSyncCommon
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess

    ''' <summary>Reports an error the way the programs' own AssertDebugNotify does (for SPIRuleMasks).</summary>
    Friend Sub AssertDebugNotify(Optional ByVal Exception As Exception = Nothing, Optional ByVal OptMsg As String = "", Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        SPIMsgManager.cSPI.SPI_DebugNotify(Exception, OptMsg, OptIcon)
    End Sub
End Module
