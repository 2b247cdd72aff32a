' Converts between time values and the text or dates that WPF bindings show.
' DoubleToTimeSpanConverter and TimeSpanConverter both format a duration as hours:minutes text,
' with hours not capped at 24 and a leading minus when negative, and both parse that text back.
' They differ only in reading the source as a tick count or as a nullable TimeSpan.
' DateTimeToTimeSpanConverter puts a time of day on today's date and strips it off again. Parsing
' failures return DependencyProperty.UnsetValue, so the binding leaves the source as it was.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Plantillas
Public Class DoubleToTimeSpanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The bound value is read as a tick count, at 10,000,000 ticks per second.
        Dim ts As System.Nullable(Of TimeSpan) = TimeSpan.FromTicks(value)
        If ts.HasValue Then
            ' Whole hours come from truncating TotalHours, so days roll into hours: 1 day 2 h 5
            ' min gives "26:05", and 3 min gives "00:03". Seconds are dropped. Absolute values
            ' keep the minus sign out of both parts.
            Dim strts As String = Fix(Math.Abs(ts.Value.TotalHours)).ToString().PadLeft(2, "0") + ":" + Math.Abs(ts.Value.Minutes).ToString().PadLeft(2, "0")
            ' The sign is added once, from the ticks, which also covers spans under an hour: -30
            ' min truncates to 0 hours but still prints "-00:30".
            If ts.Value.Ticks < 0 Then
                strts = "-" + strts
            End If
            Return strts
        Else
            Return Nothing
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            If value Is Nothing Then
                Return Nothing
            End If
            Dim strts As String = value

            If strts = "" Then
                Return Nothing
            End If

            ' For "-01:30", Abs(CInt("-01")) gives 1 hour and the minutes give 30, then the whole
            ' span is negated to -1:30. Seconds are always 0.
            If strts.StartsWith("-") Then
                Dim nts As New TimeSpan(Math.Abs(CInt(strts.Split(":")(0))), CInt(strts.Split(":")(1)), 0)
                Return -nts
            Else
                Return New TimeSpan(CInt(strts.Split(":")(0)), CInt(strts.Split(":")(1)), 0)
            End If
        Catch ex As Exception
            ' Text without a colon ("5" has no second part) or with non-numeric parts ("ab:cd")
            ' throws, and UnsetValue then tells the binding not to update the source.
            Return DependencyProperty.UnsetValue
        End Try

    End Function
End Class

Public Class DateTimeToTimeSpanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then : Return Nothing : End If
        ' The duration is placed on today's date and its Days part is ignored, so 1 day 2 h
        ' becomes 02:00 today.
        Dim ts As TimeSpan = value
        Dim _now As Date = Now
        Return New DateTime(_now.Year, _now.Month, _now.Day, ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If value Is Nothing Then : Return Nothing : End If
        ' Only the clock time is kept; the date part of the edited value is dropped.
        Return CDate(value).TimeOfDay
    End Function
End Class

Public Class TimeSpanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Accepts a TimeSpan or Nothing; Nothing gives a Nothing result, not empty text.
        Dim ts As System.Nullable(Of TimeSpan) = CType(value, System.Nullable(Of TimeSpan))
        If ts.HasValue Then
            Dim strts As String = Fix(Math.Abs(ts.Value.TotalHours)).ToString().PadLeft(2, "0") + ":" + Math.Abs(ts.Value.Minutes).ToString().PadLeft(2, "0")
            If ts.Value.Ticks < 0 Then
                strts = "-" + strts
            End If
            Return strts
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The TimeSpan constructor accepts minutes above 59, so "1:90" parses to 2:30.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            If value Is Nothing Then
                Return Nothing
            End If
            Dim strts As String = value

            If strts = "" Then
                Return Nothing
            End If

            If strts.StartsWith("-") Then
                Dim nts As New TimeSpan(Math.Abs(CInt(strts.Split(":")(0))), CInt(strts.Split(":")(1)), 0)
                Return -nts
            Else
                Return New TimeSpan(CInt(strts.Split(":")(0)), CInt(strts.Split(":")(1)), 0)
            End If
        Catch ex As Exception
            Return DependencyProperty.UnsetValue
        End Try

    End Function

End Class
End Namespace
