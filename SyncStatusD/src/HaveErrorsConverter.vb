' WPF binding converter that maps a count to the text "True" or "False" and maps that text back to
' 0 or 1.
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(Integer), GetType(String))> _
Public Class HaveErrorsConverter

    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

        Dim strReturnValue As String
        ' The implicit conversion to String lets Len treat Nothing as empty, so a null value
        ' yields "False", while 5 becomes "5" and so "True".
        Dim strValue As String = value

        If Len(strValue) > 0 AndAlso strValue <> "0" Then
            strReturnValue = "True"
        Else
            strReturnValue = "False"
        End If

        Return strReturnValue

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Dim strValue As String = value
        Dim intReturnValue As Integer = 0

        ' Only "False" gives 0 and any other text gives 1, so a count of 5 comes back as 1.
        If strValue = "False" Then
            intReturnValue = 0
        Else
            intReturnValue = 1
        End If

        Return intReturnValue
    End Function

End Class
