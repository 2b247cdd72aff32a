' Tells a WPF binding whether a collection has items, giving True for at least one; ConvertBack
' returns the value unchanged.
Imports System.Windows.Data
Imports System.Globalization

Namespace Convertidores

    Public Class ExistenLineasConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' The value must be a sequence of reference-type items; Nothing passes the cast but
            ' makes Count throw.
            Dim lineas = DirectCast(value, IEnumerable(Of Object))

            Return lineas.Count > 0
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return value
        End Function
    End Class
End Namespace
