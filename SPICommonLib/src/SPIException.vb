''' <summary>
''' An error of the product: number, severity and category of the event it becomes, and a
''' message that callers may extend.
''' </summary>
<Serializable()> Public Class SPIException
    Inherits ApplicationException

    ''' <summary>
    ''' The severities of SPICommon.EventSeverity that callers compare with.
    ''' </summary>
    Public Enum Severities
        Information = SPICommon.EventSeverity.Information
        Warning = SPICommon.EventSeverity.Warning
        [Error] = SPICommon.EventSeverity.Error
    End Enum

    Private m_Message As String

    Public Property ErrNumber As Integer
    Public Property EventSeverity As SPICommon.EventSeverity
    Public Property EventCategory As SPICommon.EventCategory

    ''' <summary>
    ''' Without a description the message is the inner exception's message. ErrNumber 0 takes
    ''' the inner exception's number.
    ''' </summary>
    Public Sub New(ByVal cSPI As SPICommon, ByVal InnerException As Exception, Optional ByVal ErrNumber As Integer = 0, _
                   Optional ByVal Description As String = "", _
                   Optional ByVal EventSeverity As SPICommon.EventSeverity = SPICommon.EventSeverity.None, _
                   Optional ByVal EventCategory As SPICommon.EventCategory = SPICommon.EventCategory.None, _
                   Optional ByVal Suffix As String = "")
        MyBase.New(Description & Suffix, InnerException)
        m_Message = Description
        If Len(m_Message) = 0 AndAlso InnerException IsNot Nothing Then m_Message = SPI_ExceptionMessage(InnerException)
        m_Message &= Suffix
        If ErrNumber = 0 AndAlso InnerException IsNot Nothing Then
            ErrNumber = If(TypeOf InnerException Is SPIException, DirectCast(InnerException, SPIException).ErrNumber, InnerException.HResult)
        End If
        Me.ErrNumber = ErrNumber
        Me.EventSeverity = EventSeverity
        Me.EventCategory = EventCategory
        If cSPI IsNot Nothing Then Source = cSPI.ProductName
    End Sub

    Public Overrides ReadOnly Property Message As String
        Get
            Return m_Message
        End Get
    End Property

    Public Sub AddMessage(ByVal Text As String)
        m_Message = If(Len(m_Message) = 0, Text, m_Message & " " & Text)
    End Sub

    Public Sub AddMessagePrefix(ByVal Text As String)
        m_Message = Text & m_Message
    End Sub

    ''' <summary>
    ''' The message of Exception followed by those of its inner exceptions, one a line.
    ''' </summary>
    Public Shared Function SPI_ExceptionMessage(ByVal Exception As Exception) As String
        Dim Text As New System.Text.StringBuilder
        Dim Current As Exception = Exception
        Do While Current IsNot Nothing
            If Text.Length > 0 Then Text.Append(vbNewLine)
            Text.Append(Current.Message)
            ' An outer message that already holds the inner one ends the list.
            If Current.InnerException IsNot Nothing AndAlso Current.Message.Contains(Current.InnerException.Message) Then Exit Do
            Current = Current.InnerException
        Loop
        Return Text.ToString()
    End Function
End Class

''' <summary>
''' SPIException.SPI_ExceptionMessage in the form ex.SPI_ExceptionMessage().
''' </summary>
Public Module SPIExtensionsCls
    <System.Runtime.CompilerServices.Extension()> _
    Public Function SPI_ExceptionMessage(ByVal Exception As Exception) As String
        Return SPIException.SPI_ExceptionMessage(Exception)
    End Function
End Module
