' Turns stored image bytes into a frozen WPF BitmapImage for display, and reads the bytes back
' from the image's source stream. Convert yields Nothing when decoding fails, while ConvertBack
' rethrows failures wrapped.
Imports System.IO
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Convertidores
Public Class ImagenConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Try
            If value Is Nothing Then Return Nothing

            Dim stream As New MemoryStream(CType(value, Byte()))
            Dim bitmapImage As New BitmapImage
            bitmapImage.BeginInit()
            bitmapImage.StreamSource = stream
            ' OnLoad decodes the whole image during EndInit, so the stream can be closed right
            ' afterwards.
            bitmapImage.CacheOption = BitmapCacheOption.OnLoad
            bitmapImage.EndInit()
            ' Freezing makes the image read-only and usable across threads.
            bitmapImage.Freeze()
            stream.Close()
            stream.Dispose()

            Return bitmapImage
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Try
            If value Is Nothing Then Return Nothing

            Dim bitmapImage As BitmapImage = CType(value, BitmapImage)
            ' This cast only succeeds for images whose StreamSource is a MemoryStream; ToArray
            ' still returns its bytes after the stream is closed.
            Dim stream = CType(bitmapImage.StreamSource, MemoryStream)
            Return stream.ToArray
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
End Class
End Namespace
