''' <summary>
''' Permissions of a user on an application (lanveDex.Comun.ObtienePermisos).
''' </summary>
Public Class Permisos
    Public Property Consultar As Boolean
    Public Property Nuevos As Boolean
    Public Property Modificar As Boolean
    Public Property Eliminar As Boolean
    Public Property Impresion As Boolean
    Public Property Exportar As Boolean
    Public Property Otros As Boolean
End Class
