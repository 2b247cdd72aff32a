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
        ' Aliases share a value: each value comes once, under the first member declared with it.
        Dim Campos = TipoEnum.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).OrderBy(Function(f) f.MetadataToken).ToList
        Return [Enum].GetValues(TipoEnum).Cast(Of Object).Distinct.Select(Function(v) New DescripcionValor With {.Descripcion = Campos.First(Function(f) f.GetValue(Nothing).Equals(v)).Name.Replace("_", " "), .Valor = Convert.ToInt32(v)}).ToList
    End Function
End Class
