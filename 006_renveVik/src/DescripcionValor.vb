''' <summary>
''' Elemento de un combo: texto a mostrar y valor.
''' </summary>
Public Class DescripcionValor
    Public Property Descripcion As String
    Public Property Valor As Integer

    ''' <summary>
    ''' Los miembros de una enumeración, con su nombre ("_" como espacio) y su valor.
    ''' </summary>
    Public Shared Function EnumADescripcionValor(TipoEnum As Type) As List(Of DescripcionValor)
        Return [Enum].GetValues(TipoEnum).Cast(Of Object).Select(Function(v) New DescripcionValor With {.Descripcion = [Enum].GetName(TipoEnum, v).Replace("_", " "), .Valor = Convert.ToInt32(v)}).ToList
    End Function
End Class
