Imports DevExpress.Xpf.Editors.Validation

''' <summary>
''' General options of the screen framework; the application sets them at start-up. They are
''' shared fields, so FuncionModoSuperUsuario(ap) calls the delegate directly.
''' </summary>
Public Class Configuracion
    Public Shared ComportamientoValidacion As InvalidValueBehavior = InvalidValueBehavior.WaitForValidValue
    ''' <summary>
    ''' Decides whether the user may switch to superuser mode (Shift+Pause) in the given application.
    ''' </summary>
    Public Shared FuncionModoSuperUsuario As Func(Of quataLio, Boolean)
    Public Shared MostrarBotonCerrarEnPestaña As Boolean
    Public Shared MostrarPrevisualizar As Boolean = True
    Public Shared BusquedaAcentosInsensitivo As Boolean
    Public Shared ModoBusquedaAND As Boolean
End Class
