' WPF binding converter that appends a percent sign to an integer and strips it again to read the
' number back.
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(Integer), GetType(String))> _
Public Class PercentageConverter

    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim strReturnValue As String
        Dim intValue As Integer = CInt(value)
        ' Plain ToString uses no culture here, so 45 becomes "45%" and no group separators appear.
        strReturnValue = intValue.ToString & "%"
        Return strReturnValue
    End Function


    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim strValue As String = value.ToString
        Dim intReturnValue As Integer = 0
        ' InStr is 1-based and returns 0 when there is no "%", so "45%" gives 3 and Left keeps the
        ' first two characters.
        Dim intIndex As Integer = InStr(strValue, "%", vbTextCompare)

        If intIndex > 0 Then
            strValue = Left(strValue, intIndex - 1)
            If IsNumeric(strValue) Then
                ' CInt rounds any fraction, so "12.5%" yields 12 under banker's rounding.
                intReturnValue = CInt(strValue)
            Else
                'Invalid...use 0
                intReturnValue = 0
            End If
        ElseIf IsNumeric(strValue) Then
            ' Text without a sign, such as "30", is read the same way.
            intReturnValue = CInt(strValue)
        Else
            'Invalid...use 0
            intReturnValue = 0
        End If

        Return intReturnValue
    End Function

End Class
