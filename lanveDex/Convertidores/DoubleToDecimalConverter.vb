' Converts a bound number between Decimal and Double by parsing its text form; a missing value
' becomes the integer 0 in both directions.
Imports System.Windows.Data
Imports System.Windows


Namespace Convertidores
Public Class DoubleToDecimalConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then Return 0
        ' The value is turned into text and parsed with the thread's current culture, not the
        ' culture argument.
        Return Decimal.Parse(value)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        If value Is Nothing Then Return 0
        Return Double.Parse(value)
    End Function
End Class
End Namespace
