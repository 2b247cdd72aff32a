Imports DevExpress.Xpf.LayoutControl

Public Class tsLayoutItem
    Inherits LayoutItem

    Public Property PropiedadesTS As PropiedadesTS
    Public Sub New()
        ' Each item gets its own PropiedadesTS, so it is not Nothing after construction.
        Me.PropiedadesTS = New PropiedadesTS
    End Sub

    Public Event cargado()
End Class
