''' <summary>
''' Lists the screens' XAML reads through x:Static.
''' </summary>
Public Class ucGlobalFuncionesBusqueda

    ''' <summary>
    ''' Every user, by name, read anew on each access (the user column of ucGrupoUsuarios shows
    ''' its names from it).
    ''' </summary>
    Public Shared ReadOnly Property TodosLosUsuarios As List(Of bdFactu.db.usuarios)
        Get
            Using bd = bdFactu.tscFactu.NuevoContexto("", False, False, False, "")
                Return bd.usuarios.OrderBy(Function(x) x.Nombre).ToList
            End Using
        End Get
    End Property
End Class
