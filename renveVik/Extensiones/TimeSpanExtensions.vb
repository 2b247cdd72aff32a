' Formats a nullable TimeSpan as whole hours and minutes "HH:MM", with a leading minus when
' negative and "00:00" for null or zero.
Namespace Extensiones
Public Module TimeSpanExtensions
    <System.Runtime.CompilerServices.Extension()>
    Public Function TimeSpanAHoraString(ts As TimeSpan?) As String
        If ts.HasValue AndAlso ts.Value.Ticks <> 0 Then
            If ts.Value.TotalMinutes < 0 Then
                ' Example: -90 minutes gives TotalHours -1.5, which Fix and Abs make "01"; Minutes
                ' -30 becomes "30", so the result is "-01:30".
                Return "-" & Fix(Math.Abs(ts.Value.TotalHours)).ToString().PadLeft(2, "0"c) & ":" & Math.Abs(ts.Value.Minutes).ToString().PadLeft(2, "0"c)
            Else
                Return Fix(Math.Abs(ts.Value.TotalHours)).ToString().PadLeft(2, "0"c) & ":" & Math.Abs(ts.Value.Minutes).ToString().PadLeft(2, "0"c)
            End If
        Else
            Return "00:00"
        End If
    End Function
End Module
End Namespace
