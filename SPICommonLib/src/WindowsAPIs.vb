''' <summary>
''' Windows error codes and file attribute bits as the file tasks and agents exchange them.
''' </summary>
Public Class WindowsAPIs
    Public Const ERROR_FILE_NOT_FOUND As Integer = 2
    Public Const ERROR_PATH_NOT_FOUND As Integer = 3
    Public Const ERROR_ACCESS_DENIED As Integer = 5
    Public Const ERROR_DIR_NOT_EMPTY As Integer = 145

    ''' <summary>
    ''' Windows error codes (the low word of an HRESULT).
    ''' </summary>
    Public Enum APIErrors
        ERROR_SUCCESS = 0
    End Enum

    ''' <summary>
    ''' Win32 file attributes; the high word may carry extended (NetWare) bits.
    ''' </summary>
    <Flags()> Public Enum FileAttributes
        [ReadOnly] = &H1
    End Enum

    ''' <summary>
    ''' Extended attributes of a NetWare file system.
    ''' </summary>
    <Flags()> Public Enum NWExtendedAttibutes
        None = 0
    End Enum
End Class
