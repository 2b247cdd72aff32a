Imports System.Runtime.CompilerServices

''' <summary>
''' General-purpose extensions of the framework.
''' </summary>
Public Module Extensiones

    ''' <summary>
    ''' Table with one column per public property of simple value (numbers, text, dates, enums)
    ''' of the items' type (the first item's when T is Object) and one row per item;
    ''' navigations are left out, DateOnly becomes a date and Nothing becomes DBNull.
    ''' </summary>
    <Extension()>
    Public Function CopyToDataTable(Of T)(Datos As IEnumerable(Of T)) As DataTable
        Dim Tabla As New DataTable("Datos")
        Dim Tipo As Type = GetType(T)
        If Tipo Is GetType(Object) AndAlso Datos.Any(Function(d) d IsNot Nothing) Then Tipo = Datos.First(Function(d) d IsNot Nothing).GetType
        Dim Simples = {GetType(String), GetType(Decimal), GetType(Date), GetType(DateOnly), GetType(TimeSpan), GetType(Guid)}
        Dim Propiedades = Tipo.GetProperties.Where(Function(p) p.CanRead AndAlso p.GetIndexParameters.Length = 0).
            Where(Function(p)
                      Dim b = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
                      Return b.IsPrimitive OrElse b.IsEnum OrElse Simples.Contains(b)
                  End Function).ToList
        For Each p In Propiedades
            Dim TipoColumna = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            Tabla.Columns.Add(p.Name, If(TipoColumna Is GetType(DateOnly), GetType(Date), TipoColumna))
        Next
        For Each d In Datos
            Dim Fila = Tabla.NewRow
            For Each p In Propiedades
                Dim Valor = p.GetValue(d)
                If TypeOf Valor Is DateOnly Then Valor = CType(Valor, DateOnly).ToDateTime(TimeOnly.MinValue)
                Fila(p.Name) = If(Valor, DBNull.Value)
            Next
            Tabla.Rows.Add(Fila)
        Next
        Return Tabla
    End Function

End Module
