Imports DevExpress.Xpf.Editors.Validation

''' <summary>
''' Opciones generales del marco de pantallas; la aplicación las fija al arrancar. Son campos
''' compartidos, así FuncionModoSuperUsuario(ap) llama directamente al delegado.
''' </summary>
Public Class Configuracion
    Public Shared ComportamientoValidacion As InvalidValueBehavior = InvalidValueBehavior.WaitForValidValue
    ''' <summary>
    ''' Decide si el usuario puede pasar a modo super usuario (Mayús+Pausa) en la aplicación dada.
    ''' </summary>
    Public Shared FuncionModoSuperUsuario As Func(Of quataLio, Boolean)
    Public Shared MostrarBotonCerrarEnPestaña As Boolean
    Public Shared MostrarPrevisualizar As Boolean = True
    Public Shared BusquedaAcentosInsensitivo As Boolean
    Public Shared ModoBusquedaAND As Boolean
End Class
