Public Enum OperacionDiseñoEnum
    Consulta
    Guardar
    Eliminar
End Enum

''' <summary>
''' Diseño guardado de las rejillas de una aplicación; se guarda serializado en XML.
''' </summary>
Public Class DiseñoRejillas
    Public Property Rejillas As New List(Of DiseñoRejilla)
End Class

Public Class DiseñoRejilla
    ''' <summary>
    ''' PropiedadesTS.Id de la rejilla.
    ''' </summary>
    Public Property Id As String
    Public Property Diseño As Byte()
End Class

''' <summary>
''' Un diseño de la lista que muestra dxwDiseñoColumnas.
''' </summary>
Public Class DiseñoGuardado
    Public Property idDiseño As Integer
    Public Property Descripcion As String
    Public Property TodosLosUsuarios As Boolean
End Class
