' Turns a DevExpress row handle into True when its value is odd, for use in one-way WPF bindings.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Namespace Plantillas
    Public Class Impar
        Implements IValueConverter


        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            Dim rh As DevExpress.Xpf.Data.RowHandle = value
            ' A missing handle counts as 0 and gives False; VB's Mod keeps the sign, so a negative
            ' handle such as -1 gives -1 Mod 2 = -1 and also gives False.
            Dim value_ As Integer = If(rh Is Nothing, 0, rh.Value)
            Return (value_ Mod 2) > 0
        End Function


        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return value
        End Function

    End Class
End Namespace
