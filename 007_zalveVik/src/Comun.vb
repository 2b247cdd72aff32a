Imports DevExpress.Xpf.Docking

''' <summary>
''' Estado compartido por todas las aplicaciones abiertas: el gestor de paneles de la ventana
''' principal y el refresco de las aplicaciones que muestran datos guardados por otra.
''' </summary>
Public Class Comun

    ''' <summary>
    ''' Gestor de paneles de la ventana principal. quataLio lo toma del primer DocumentGroup que abre.
    ''' </summary>
    Public Shared Property dm As DockLayoutManager

    ''' <summary>
    ''' Recorre los paneles que cuelgan de Contenedor y refresca, si lo admiten (HabilitarRefresco),
    ''' las aplicaciones del tipo TipoAplicacion: las búsquedas que listan el registro guardado. Se
    ''' saltan Origen y el panel del propio registro (Tag = idRegistro).
    ''' </summary>
    Public Shared Sub RefrescaAplicaciones(Contenedor As Object, Origen As quataLio, idRegistro As String, TipoAplicacion As Type)
        Dim Grupo = TryCast(Contenedor, LayoutGroup)
        If Grupo Is Nothing OrElse TipoAplicacion Is Nothing Then Exit Sub
        For Each Elemento In Grupo.Items.ToList
            If TypeOf Elemento Is LayoutGroup Then
                RefrescaAplicaciones(Elemento, Origen, idRegistro, TipoAplicacion)
            ElseIf TypeOf Elemento Is LayoutPanel Then
                Dim Panel As LayoutPanel = Elemento
                Dim Contenedor_ = TryCast(Panel.Content, Frm)
                If Contenedor_ Is Nothing OrElse Contenedor_._Aplicacion Is Origen Then Continue For
                If idRegistro IsNot Nothing AndAlso CStr(Panel.Tag) = idRegistro Then Continue For
                Dim Aplicacion = Contenedor_._Aplicacion
                If Aplicacion.HabilitarRefresco AndAlso Aplicacion.GetType Is TipoAplicacion Then Aplicacion.RefrescaUC()
            End If
        Next
    End Sub

End Class
