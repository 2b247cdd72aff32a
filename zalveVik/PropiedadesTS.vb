''' <summary>
''' How a field or a grid can be modified depending on whether the record is new or existing.
''' </summary>
Public Enum TiposModificacion
    Modificable
    NoModificable
    ModificableEnNuevos
    ModificableEnExistentes
End Enum

''' <summary>
''' Properties of a control of an application (tsLayoutItem, tsGridControl or an editor with
''' tsPropiedadTS.Propiedadest). quataLio sets NumeroObjeto as it walks the screen.
''' </summary>
Public Class PropiedadesTS
    Public Property NumeroObjeto As Integer
    Public Property Modificable As TiposModificacion = TiposModificacion.Modificable
    Public Property Obligatorio As Boolean
    Public Property Unico As Boolean
    ''' <summary>
    ''' Enter moves to the next control.
    ''' </summary>
    Public Property CapturarEnter As Boolean = True
    ''' <summary>
    ''' The control is a target of Enter; navigation only stops on these.
    ''' </summary>
    Public Property UsualCorreccion As Boolean = True
    Public Property MayusculasMinusculas As CharacterCasing = CharacterCasing.Normal
    Public Property NombreCampo As String
    Public Property NombreMostrar As String
    ''' <summary>
    ''' Key of the saved layout of a grid.
    ''' </summary>
    Public Property Id As String
End Class

''' <summary>
''' Properties of a tsGridControl itself: permissions, deleting and exporting lines, and the fields
''' required or unique in each row (names separated by commas).
''' </summary>
Public Class PropiedadesTSGC
    Public Property PermisosDefecto As renveVik.Permisos
    Public Property PermitirEliminar As Boolean = True
    Public Property PermitirExportar As Boolean?
    Public Property Descripcion As String = "línea"
    Public Property CamposObligatorios As String
    Public Property CamposUnicos As String
    Public Property BusquedaAcentosInsensitivo As Boolean
End Class

''' <summary>
''' Attached property that gives an editor its PropiedadesTS from XAML.
''' </summary>
Public Class tsPropiedadTS
    Public Shared ReadOnly PropiedadestProperty As DependencyProperty = DependencyProperty.RegisterAttached("Propiedadest", GetType(PropiedadesTS), GetType(tsPropiedadTS))
    Public Shared Function GetPropiedadest(d As DependencyObject) As PropiedadesTS
        Return d.GetValue(PropiedadestProperty)
    End Function
    Public Shared Sub SetPropiedadest(d As DependencyObject, value As PropiedadesTS)
        d.SetValue(PropiedadestProperty, value)
    End Sub
End Class
