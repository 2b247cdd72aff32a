Imports DevExpress.Xpf.Docking

''' <summary>
''' State shared by all the open applications: the panel manager of the main window and the
''' refreshing of the applications that show data saved by another one.
''' </summary>
Public Class Comun

    ''' <summary>
    ''' Panel manager of the main window. quataLio takes it from the first DocumentGroup it opens.
    ''' </summary>
    Public Shared Property dm As DockLayoutManager

    ''' <summary>
    ''' Walks the panels under Contenedor and refreshes, when they allow it (HabilitarRefresco),
    ''' the applications of type TipoAplicacion: the searches that list the saved record. Origen
    ''' and the panel of the record itself (Tag = idRegistro) are skipped.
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
