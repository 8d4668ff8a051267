' Wraps the shell's folder-browse dialog in computer-browse mode so a caller can pick a network
' machine and get back the name the dialog reports. SPI_BrowseComputer roots the dialog at the
' Network folder and fills a BROWSEINFO with an owner window, a name buffer it allocates and an
' optional title. It then calls SHBrowseForFolder. Afterwards it frees the returned item list and
' the root through the shell allocator from GetSHMalloc, and releases the name buffer through
' cSPI.
Option Strict Off
Option Explicit On

Imports SPIBASE.MGlobal
Imports SPIBASE.HelpFile
Imports ObteLix.SPIBASE.MSPIFORMS

Imports System.Runtime.InteropServices
Imports System.Text

Friend Class SPIBrowse

    Const ModuleName As String = "SPIBrowse"


    ''' <summary>
    ''' Field order and types must match the native structure, because it is passed ByRef to
    ''' SHBrowseForFolderW; the Unicode setting marshals lpszTitle as a wide string.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=8, CharSet:=CharSet.Unicode)>
    Public Structure BROWSEINFO
        Public hwndOwner As IntPtr
        Public pidlRoot As IntPtr
        Public pszDisplayName As IntPtr
        <MarshalAs(UnmanagedType.LPWStr)> Public lpszTitle As String
        Public ulFlags As Integer
        ''' <summary>
        ''' SPI_BrowseComputer never sets this, so no callback reaches the dialog.
        ''' </summary>
        <MarshalAs(UnmanagedType.FunctionPtr)> Public lpfn As BFFCALLBACK
        Public lParam As IntPtr
        Public iImage As Integer
    End Structure

    Public Delegate Function BFFCALLBACK(ByVal hwnd As IntPtr, ByVal uMsg As UInteger, ByVal lParam As IntPtr, ByVal lpData As IntPtr) As Integer

    Private Enum BrowseFlags As Integer
        BIF_RETURNONLYFSDIRS = &H1
        BIF_DONTGOBELOWDOMAIN = &H2
        BIF_STATUSTEXT = &H4
        BIF_RETURNFSANCESTORS = &H8
        BIF_EDITBOX = &H10
        BIF_VALIDATE = &H20
        BIF_NEWDIALOGSTYLE = &H40
        BIF_USENEWUI = (BIF_NEWDIALOGSTYLE Or BIF_EDITBOX)
        BIF_BROWSEINCLUDEURLS = &H80
        BIF_UAHINT = &H100
        BIF_NONEWFOLDERBUTTON = &H200
        BIF_NOTRANSLATETARGETS = &H400
        BIF_BROWSEFORCOMPUTER = &H1000
        BIF_BROWSEFORPRINTER = &H2000
        BIF_BROWSEINCLUDEFILES = &H4000
        BIF_SHAREABLE = &H8000
    End Enum

    ''' <summary>
    ''' Marked Flags so values can be combined with Or; each member equals its BrowseFlags
    ''' counterpart.
    ''' </summary>
    <Flags()> Enum BffStyles As Integer
        RestrictToFilesystem = BrowseFlags.BIF_RETURNONLYFSDIRS
        RestrictToDomain = BrowseFlags.BIF_DONTGOBELOWDOMAIN
        RestrictToSubfolders = BrowseFlags.BIF_RETURNFSANCESTORS
        ShowTextBox = BrowseFlags.BIF_EDITBOX
        ValidateSelection = BrowseFlags.BIF_VALIDATE
        NewDialogStyle = BrowseFlags.BIF_NEWDIALOGSTYLE
        BrowseForComputer = BrowseFlags.BIF_BROWSEFORCOMPUTER
        BrowseForPrinter = BrowseFlags.BIF_BROWSEFORPRINTER
        BrowseForEverything = BrowseFlags.BIF_BROWSEINCLUDEFILES
    End Enum

    ''' <summary>
    ''' The shell's COM allocator; PreserveSig keeps the raw native signatures, so Free can release
    ''' memory the shell handed back.
    ''' </summary>
    <Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)>
    <Runtime.InteropServices.Guid("00000002-0000-0000-C000-000000000046")>
    Public Interface IMalloc
        <PreserveSig()> Function Alloc(ByVal cb As Integer) As IntPtr
        <PreserveSig()> Function Realloc(ByVal pv As IntPtr, ByVal cb As Integer) As IntPtr
        <PreserveSig()> Sub Free(ByVal pv As IntPtr)
        <PreserveSig()> Function GetSize(ByVal pv As IntPtr) As Integer
        <PreserveSig()> Function DidAlloc(ByVal pv As IntPtr) As Integer
        <PreserveSig()> Sub HeapMinimize()
    End Interface

    Public Declare Function SHGetMalloc Lib "shell32" (ByRef ppMalloc As IMalloc) As Integer

    Public Declare Function SHGetSpecialFolderLocation Lib "shell32" (ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByRef ppidl As IntPtr) As Integer

    Public Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidl As IntPtr, ByVal Path As StringBuilder) As Integer

    Public Declare Unicode Function SHBrowseForFolder Lib "shell32" Alias "SHBrowseForFolderW" (ByRef bi As BROWSEINFO) As IntPtr

    ''' <summary>
    ''' The return code of SHGetMalloc is ignored, so a failed call yields Nothing; each call
    ''' fetches the allocator again.
    ''' </summary>
    Private Shared Function GetSHMalloc() As IMalloc

        Dim oMalloc As IMalloc = Nothing
        SHGetMalloc(oMalloc)
        Return oMalloc

    End Function

    ' Uses the BrowseForFolderForComputer functionality of Windows to return
    ' the fully qualified UNC Name from a Browse For Folder operation
    '
    Public Function SPI_BrowseComputer(ByRef Caller As System.Windows.Forms.Form, Optional ByRef HelpText As String = "") As String

        Dim bi As New BROWSEINFO
        Dim Result As String = ""
        Dim I As Int32
        Dim RtnPath As IntPtr

        Try
            I = cSPI.SPI_RoutinePush("SPIBrowse.SPI_BrowseComputer", -2)

            bi.pidlRoot = IntPtr.Zero
            ' If the lookup fails, pidlRoot stays zero and the release step further down skips it.
            SHGetSpecialFolderLocation(IntPtr.Zero, 18, bi.pidlRoot) ' CSIDL_NETWORK 

            If Not Caller Is Nothing Then
                bi.hwndOwner = Caller.Handle
            End If

            ' 520 bytes hold 260 two-byte characters; the dialog writes the chosen item's display
            ' name here.
            Dim NamePtr As IntPtr = cSPI.SPI_MemoryAllocate(520) 'MAX_PATH * Marshal.SystemDefaultCharSize)
            bi.pszDisplayName = NamePtr

            ' An empty title is still assigned; only a caller passing Nothing leaves lpszTitle
            ' unset.
            If Not IsNothing(HelpText) Then
                bi.lpszTitle = HelpText
            End If

            bi.ulFlags = BrowseFlags.BIF_BROWSEFORCOMPUTER

            ' With Option Strict Off the masked Integer converts to a Boolean that is true when
            ' nonzero; with only BIF_BROWSEFORCOMPUTER set, the result is zero and OleRequired is
            ' not called.
            If bi.ulFlags And BrowseFlags.BIF_NEWDIALOGSTYLE Then

                System.Windows.Forms.Application.OleRequired()

            End If
            RtnPath = SHBrowseForFolder(bi)

            ' A zero item list means the dialog was cancelled, so Result stays empty.
            If Not RtnPath.Equals(IntPtr.Zero) Then

                ' The text is read from the display-name buffer rather than from a path lookup.
                ' The item list belongs to the shell, so it goes back through the shell allocator.
                Result = Marshal.PtrToStringUni(bi.pszDisplayName)
                GetSHMalloc().Free(RtnPath)

            End If
            ' The Network root also came from the shell and is released the same way, whether or
            ' not a computer was picked.
            If Not bi.pidlRoot.Equals(IntPtr.Zero) Then
                GetSHMalloc().Free(bi.pidlRoot)
            End If
            cSPI.SPI_MemoryFree(NamePtr)

        Catch e As Exception
            AssertDebugNotify(e, , MsgBoxStyle.Critical)
        End Try

        ' Runs after a caught exception as well. In that case Result is still empty, unless the
        ' failure came after the name was read.
        cSPI.SPI_RoutinePop(I)

        Return Result

    End Function

End Class
