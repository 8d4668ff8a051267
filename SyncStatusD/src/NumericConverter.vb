' WPF binding converter that shows an integer with thousands separators and parses such text back
' to an integer.
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(Integer), GetType(String))> _
Public Class NumericConverter

    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' CInt turns Nothing into 0, and with an en-US culture 1234567 shows as "1,234,567".
        Return CInt(value).ToString("#,##0", culture)

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Dim intReturnValue As Integer = 0
        Dim strValue As String = value.ToString()

        ' AllowThousands accepts the separators Convert adds, so "1,234" gives 1234, while text
        ' that fails to parse is passed back unchanged.
        If Integer.TryParse(strValue, NumberStyles.Integer Or NumberStyles.AllowThousands, culture, intReturnValue) Then Return intReturnValue

        Return value

    End Function

End Class
