Partial Public Class SPIForms

  ''' <summary>
  ''' Sound types of user32 MessageBeep.
  ''' </summary>
  Private Enum MessageBeepEnum
    MB_ICONEXCLAMATION = &H30
  End Enum

  ''' <summary>
  ''' Numbers of the texts SPIForms looks up with SPI_Msg.
  ''' </summary>
  Private Enum MsgEnum
    MSPIStatusBarReady
  End Enum

End Class
