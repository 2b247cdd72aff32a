Public Enum OperacionDiseñoEnum
    Consulta
    Guardar
    Eliminar
End Enum

''' <summary>
''' Saved layout of the grids of an application; it is stored serialized as XML.
''' </summary>
Public Class DiseñoRejillas
    Public Property Rejillas As New List(Of DiseñoRejilla)
End Class

Public Class DiseñoRejilla
    ''' <summary>
    ''' PropiedadesTS.Id of the grid.
    ''' </summary>
    Public Property Id As String
    Public Property Diseño As Byte()
End Class

''' <summary>
''' A layout in the list that dxwDiseñoColumnas shows.
''' </summary>
Public Class DiseñoGuardado
    Public Property idDiseño As Integer
    Public Property Descripcion As String
    Public Property TodosLosUsuarios As Boolean
End Class
