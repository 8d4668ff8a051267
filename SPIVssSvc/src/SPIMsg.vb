''' <summary>
''' Numbers of the command-line messages SPIVssSvc shows (the same texts SPIServiceUpdate shows by number).
''' </summary>
Public Enum SPIMsg
    eInvalidCmdLineArg = 2825
    eDuplicateCmdLineArg = 2838
    eInvalidSwitch = 2841
End Enum
