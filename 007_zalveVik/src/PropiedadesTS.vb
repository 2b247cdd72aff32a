''' <summary>
''' Cómo se puede modificar un campo o una rejilla según el registro sea nuevo o existente.
''' </summary>
Public Enum TiposModificacion
    Modificable
    NoModificable
    ModificableEnNuevos
    ModificableEnExistentes
End Enum

''' <summary>
''' Propiedades de un control de una aplicación (tsLayoutItem, tsGridControl o un editor con
''' tsPropiedadTS.Propiedadest). NumeroObjeto lo pone quataLio al recorrer la pantalla.
''' </summary>
Public Class PropiedadesTS
    Public Property NumeroObjeto As Integer
    Public Property Modificable As TiposModificacion = TiposModificacion.Modificable
    Public Property Obligatorio As Boolean
    Public Property Unico As Boolean
    ''' <summary>
    ''' Intro pasa al siguiente control.
    ''' </summary>
    Public Property CapturarEnter As Boolean = True
    ''' <summary>
    ''' El control es destino de Intro; la navegación sólo se detiene en estos.
    ''' </summary>
    Public Property UsualCorreccion As Boolean = True
    Public Property MayusculasMinusculas As CharacterCasing = CharacterCasing.Normal
    Public Property NombreCampo As String
    Public Property NombreMostrar As String
    ''' <summary>
    ''' Clave del diseño guardado de una rejilla.
    ''' </summary>
    Public Property Id As String
End Class

''' <summary>
''' Propiedades propias de una tsGridControl: permisos, borrado y exportación de líneas, y campos
''' obligatorios o únicos de cada fila (nombres separados por comas).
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
''' Propiedad adjunta para dar PropiedadesTS a un editor desde XAML.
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
