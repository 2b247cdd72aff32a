Imports System.Runtime.CompilerServices

Namespace Extensiones
Public Module DateOnlyExtensions
    ''' <summary>
    ''' The date at 00:00.
    ''' </summary>
    <Extension()>
    Public Function ToDateTime(Fecha As DateOnly) As DateTime
        ' Passing TimeOnly.MinValue calls DateOnly's own method rather than this extension, and
        ' the result's Kind is Unspecified.
        Return Fecha.ToDateTime(TimeOnly.MinValue)
    End Function
End Module
End Namespace
