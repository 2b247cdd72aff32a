''' <summary>
''' Combo item: text to show and value.
''' </summary>
Public Class DescripcionValor
    Public Property Descripcion As String
    Public Property Valor As Integer

    ''' <summary>
    ''' The members of an enumeration, with their name ("_" as a space) and their value.
    ''' </summary>
    Public Shared Function EnumADescripcionValor(TipoEnum As Type) As List(Of DescripcionValor)
        Return [Enum].GetValues(TipoEnum).Cast(Of Object).Select(Function(v) New DescripcionValor With {.Descripcion = [Enum].GetName(TipoEnum, v).Replace("_", " "), .Valor = Convert.ToInt32(v)}).ToList
    End Function
End Class
