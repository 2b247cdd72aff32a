Imports Microsoft.EntityFrameworkCore
Imports bdFactu
Imports bdFactu.tscFactu
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports renveVik
Imports zalveVik
Imports System.Windows
Imports System.Windows.Media
Imports DevExpress.Xpf.Docking.VisualElements
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports Permisos = renveVik.Permisos

Public Class Comun
    ''' <summary>
    ''' Se utiliza para mantener la referencia a la ventana que actualmente esta iniciando usuario, por ejemplo
    ''' la ventan principal agendas y la de query.
    ''' </summary>
    Public Shared Property VentanaInicio As DXWindow
    Public Shared Property dg As DocumentGroup

    Friend Shared OtrosParametros As String = ""

    ''' <summary>
    ''' Scales the window by the user's factor, capped at the size of VentanaInicio, so VentanaInicio must be set first.
    ''' For example, with a factor of 1.25, an 800x600 window and a 1024x768 VentanaInicio, the result is
    ''' 1000x750. Tr is ByRef because when it isn't a ScaleTransform a new one is created, and the
    ''' caller must put it back on the element.
    ''' </summary>
    Public Shared Sub EscalaVentana(ByRef Ventana As Window, ByRef tr As Transform)
        Dim s As ScaleTransform

        ' Escala is nullable; when it is Nothing or 0, the method returns without touching the
        ' window size or the transform, so a caller with a non-ScaleTransform gets back the same
        ' tr it passed in.
        If Utilidades.UsuarioActual.Escala IsNot Nothing AndAlso Utilidades.UsuarioActual.Escala <> 0 Then
            ' Height and width are each capped on their own against VentanaInicio, so the window's
            ' proportions can change. For example, a 900x500 window with factor 2 and a 1024x768
            ' VentanaInicio becomes 768 high and 1000 wide.
            Ventana.Height = Math.Min(VentanaInicio.Height, Ventana.Height * Utilidades.UsuarioActual.Escala.Value)
            Ventana.Width = Math.Min(VentanaInicio.Width, Ventana.Width * Utilidades.UsuarioActual.Escala.Value)

            ' TryCast gives Nothing both when tr is Nothing and when it is another kind of
            ' Transform, such as a TransformGroup. In those cases, the existing transform is
            ' replaced rather than combined with the scale.
            s = TryCast(tr, ScaleTransform)

            If s Is Nothing Then
                s = New ScaleTransform(1, 1)
                tr = s
            End If

            s.ScaleX = Utilidades.UsuarioActual.Escala.Value
            s.ScaleY = Utilidades.UsuarioActual.Escala.Value

            ' In WPF, passing Nothing to BeginAnimation removes any running animation on that
            ' property. Without this step, an active animation would keep overriding the ScaleX
            ' and ScaleY values just set.
            s.BeginAnimation(ScaleTransform.ScaleXProperty, Nothing)
            s.BeginAnimation(ScaleTransform.ScaleYProperty, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the seven permission flags for a permission code. The lookups use
    ''' Utilidades.idUsuario for the current user. The order is: a super-administrator group grants
    ''' everything, then a row for the user, then a row for the user's group, and otherwise
    ''' everything is denied.
    ''' </summary>
    Public Shared Function ObtienePermisos(bd As tscFactu, Codigo As String, idUsuario As Integer) As Permisos
        Dim Per As Permisos

        Per = New Permisos

        ' First throws if Utilidades.idUsuario has no row in usuarios. The grant-all test compares
        ' the group's Descripcion exactly with "SUPERADMINISTRADORES".
        If bd.usuarios.First(Function(x) x.idUsuario = Utilidades.idUsuario).idGrupoNavigation.Descripcion = "SUPERADMINISTRADORES" Then
            Per.Consultar = True
            Per.Eliminar = True
            Per.Nuevos = True
            Per.Otros = True
            Per.Modificar = True
            Per.Impresion = True
            Per.Exportar = True
        Else
            ' A user-level authorization takes precedence over the group one. The query is
            ' deferred, so Count and each later First call evaluate it again.
            Dim AutorizacionesUsuario = From a In bd.autorizacionesusuarios
                      Where a.idPermisoNavigation.CodigoPermiso = Codigo AndAlso a.idUsuario = Utilidades.idUsuario
            If AutorizacionesUsuario.Count = 0 Then
                ' idGrupo.Value throws when the user has no group. This happens only after no
                ' user-level row was found.
                Dim idGrupo As Integer = (From u In bd.usuarios Where u.idUsuario = Utilidades.idUsuario).First.idGrupo.Value
                Dim AutorizacionesGrupo = From g In bd.autorizacionesgrupos
                          Where g.idPermisoNavigation.CodigoPermiso = Codigo AndAlso g.idGrupo = idGrupo
                ' If neither a user row nor a group row exists for the code, every flag is False.
                ' Having no rule therefore means no access.
                If AutorizacionesGrupo.Count = 0 Then
                    Per.Consultar = False
                    Per.Eliminar = False
                    Per.Nuevos = False
                    Per.Otros = False
                    Per.Modificar = False
                    Per.Impresion = False
                    Per.Exportar = False
                Else
                    ' If several group rows match, First takes whichever one the query returns,
                    ' because no ordering is applied.
                    Per.Consultar = AutorizacionesGrupo.First.PermitirConsultas
                    Per.Eliminar = AutorizacionesGrupo.First.PermitirEliminaciones
                    Per.Nuevos = AutorizacionesGrupo.First.PermitirNuevos
                    Per.Otros = AutorizacionesGrupo.First.OtrosPermisos
                    Per.Modificar = AutorizacionesGrupo.First.PermitirModificaciones
                    Per.Impresion = AutorizacionesGrupo.First.PermitirImpresiones
                    Per.Exportar = AutorizacionesGrupo.First.PermitirExportar
                End If
            Else
                Per.Consultar = AutorizacionesUsuario.First.PermitirConsultas
                Per.Eliminar = AutorizacionesUsuario.First.PermitirEliminaciones
                Per.Nuevos = AutorizacionesUsuario.First.PermitirNuevos
                Per.Otros = AutorizacionesUsuario.First.OtrosPermisos
                Per.Modificar = AutorizacionesUsuario.First.PermitirModificaciones
                Per.Impresion = AutorizacionesUsuario.First.PermitirImpresiones
                Per.Exportar = AutorizacionesUsuario.First.PermitirExportar
            End If
        End If

        Return Per
    End Function

    ''' <summary>
    ''' Same resolution as the code-based overload, with two differences. Permissions are matched by
    ''' id instead of by code. The grant-all test is on the user name "USUARIOADMIN" rather than on
    ''' the group description.
    ''' </summary>
    Public Shared Function ObtienePermisos(bd As tscFactu, idPermiso As Nullable(Of Integer), idUsuario As Integer) As Permisos
        Dim Per As Permisos

        Per = New Permisos

        If bd.usuarios.First(Function(x) x.idUsuario = Utilidades.idUsuario).Usuario = "USUARIOADMIN" Then
            Per.Consultar = True
            Per.Eliminar = True
            Per.Nuevos = True
            Per.Otros = True
            Per.Modificar = True
            Per.Impresion = True
            Per.Exportar = True
        Else
            ' A Nothing idPermiso denies every flag without querying authorizations. The exception
            ' is the admin user, who is handled above.
            If idPermiso Is Nothing Then
                Per.Consultar = False
                Per.Eliminar = False
                Per.Nuevos = False
                Per.Otros = False
                Per.Modificar = False
                Per.Impresion = False
                Per.Exportar = False
            Else
                ' As in the other overload, a matching user row wins. The group is consulted only
                ' when Count is 0.
                Dim AutorizacionesUsuario = From a In bd.autorizacionesusuarios
                          Where a.idPermisoNavigation.idPermiso = idPermiso AndAlso a.idUsuario = Utilidades.idUsuario
                If AutorizacionesUsuario.Count = 0 Then
                    Dim idGrupo As Integer = (From u In bd.usuarios Where u.idUsuario = Utilidades.idUsuario).First.idGrupo.Value
                    Dim AutorizacionesGrupo = From g In bd.autorizacionesgrupos
                              Where g.idPermisoNavigation.idPermiso = idPermiso AndAlso g.idGrupo = idGrupo
                    If AutorizacionesGrupo.Count = 0 Then
                        Per.Consultar = False
                        Per.Eliminar = False
                        Per.Nuevos = False
                        Per.Otros = False
                        Per.Modificar = False
                        Per.Impresion = False
                        Per.Exportar = False
                    Else
                        Per.Consultar = AutorizacionesGrupo.First.PermitirConsultas
                        Per.Eliminar = AutorizacionesGrupo.First.PermitirEliminaciones
                        Per.Nuevos = AutorizacionesGrupo.First.PermitirNuevos
                        Per.Otros = AutorizacionesGrupo.First.OtrosPermisos
                        Per.Modificar = AutorizacionesGrupo.First.PermitirModificaciones
                        Per.Impresion = AutorizacionesGrupo.First.PermitirImpresiones
                        Per.Exportar = AutorizacionesGrupo.First.PermitirExportar
                    End If
                Else
                    Per.Consultar = AutorizacionesUsuario.First.PermitirConsultas
                    Per.Eliminar = AutorizacionesUsuario.First.PermitirEliminaciones
                    Per.Nuevos = AutorizacionesUsuario.First.PermitirNuevos
                    Per.Otros = AutorizacionesUsuario.First.OtrosPermisos
                    Per.Modificar = AutorizacionesUsuario.First.PermitirModificaciones
                    Per.Impresion = AutorizacionesUsuario.First.PermitirImpresiones
                    Per.Exportar = AutorizacionesUsuario.First.PermitirExportar
                End If
            End If
        End If

        Return Per
    End Function



#Disable Warning CA1416 ' Validar la compatibilidad de la plataforma
    ''' <summary>
    ''' Lists the templates of the current company whose group code equals Grupo. Unlike the array
    ''' overload, this one applies no Oculta filter, no permission check and no ordering.
    ''' </summary>
    Friend Shared Function ObtienePlantillas(bd As tscFactu, Grupo As String, Optional IncluirTipoListado As Boolean = True) As List(Of Plantilla)
        Dim pls As IQueryable(Of db.plantillas)
        Dim Pl As Plantilla
        Dim plts As List(Of Plantilla)

        ' With IncluirTipoListado False, templates marked TipoListado are excluded. With True,
        ' both kinds are returned.
        If Not IncluirTipoListado Then
            pls = From p In bd.plantillas
                  Where p.idEmpresa = Utilidades.EmpresaActual.idEmpresa AndAlso p.idGrupoNavigation.Codigo = Grupo AndAlso p.TipoListado = False
                  Select p
        Else
            pls = From p In bd.plantillas
                  Where p.idEmpresa = Utilidades.EmpresaActual.idEmpresa AndAlso p.idGrupoNavigation.Codigo = Grupo
                  Select p
        End If

        plts = New List(Of Plantilla)
        ' Enumerating the IQueryable runs the query. Each row is reduced to a Plantilla carrying
        ' only its id and description.
        For Each p In pls
            Pl = New Plantilla
            Pl.idPlantilla = p.idPlantilla
            Pl.Descripcion = p.Descripcion
            plts.Add(Pl)
        Next

        Return plts
    End Function
    ''' <summary>
    ''' Loads every visible template of the current company in Orden sequence, then filters by group
    ''' and permission in memory. The returned list keeps the Orden sequence.
    ''' </summary>
    Friend Shared Function ObtienePlantillas(bd As tscFactu, Grupos As String(), Optional IncluirTipoListado As Boolean = True) As List(Of Plantilla)
        Dim pls As List(Of db.plantillas)
        Dim Pl As Plantilla
        Dim plts As List(Of Plantilla)

        If Not IncluirTipoListado Then
            pls = (From p In bd.plantillas
                  Where p.idEmpresa = Utilidades.EmpresaActual.idEmpresa AndAlso p.TipoListado = False AndAlso p.Oculta = False
                  Order By p.Orden Select p).ToList
        Else
            pls = (From p In bd.plantillas
                  Where p.idEmpresa = Utilidades.EmpresaActual.idEmpresa AndAlso p.Oculta = False
                  Order By p.Orden Select p).ToList
        End If

        plts = New List(Of Plantilla)
        For Each p In pls
            ' Only templates whose group code appears in Grupos are kept. For example, with Grupos
            ' {"A","B"}, a template in group "C" is skipped.
            If Grupos.Contains(p.idGrupoNavigation.Codigo) Then
                ' A template with no idPermiso is always listed. Otherwise the current user needs
                ' the Impresion flag for that permission's code. Each such template costs a
                ' separate ObtienePermisos lookup, with its own queries.
                If p.idPermiso Is Nothing OrElse ObtienePermisos(bd, p.idPermisoNavigation.CodigoPermiso, Utilidades.idUsuario).Impresion Then
                    Pl = New Plantilla
                    Pl.idPlantilla = p.idPlantilla
                    Pl.Descripcion = p.Descripcion
                    plts.Add(Pl)
                End If
            End If
        Next

        Return plts
    End Function

    ''' <summary>
    ''' Works like the array overload of ObtienePlantillas, but it selects templates by their own
    ''' Codigo instead of by their group's code.
    ''' </summary>
    Friend Shared Function ObtienePlantillasPorCodigos(bd As tscFactu, Codigos As String(), Optional IncluirTipoListado As Boolean = True) As List(Of Plantilla)
        Dim pls As List(Of db.plantillas)
        Dim Pl As Plantilla
        Dim plts As List(Of Plantilla)

        If Not IncluirTipoListado Then
            pls = (From p In bd.plantillas
                   Where p.idEmpresa = Utilidades.EmpresaActual.idEmpresa AndAlso p.TipoListado = False AndAlso p.Oculta = False
                   Order By p.Orden Select p).ToList
        Else
            pls = (From p In bd.plantillas
                  Where p.idEmpresa = Utilidades.EmpresaActual.idEmpresa AndAlso p.Oculta = False
                  Order By p.Orden Select p).ToList
        End If
#Enable Warning CA1416 ' Validar la compatibilidad de la plataforma
        plts = New List(Of Plantilla)
        ' Filtering happens in memory over the loaded list, so the Orden sequence is preserved.
        ' Here the permission test checks idPermisoNavigation rather than idPermiso.
        pls = pls.Where(Function(x) Codigos.Contains(x.Codigo) AndAlso (x.idPermisoNavigation Is Nothing OrElse ObtienePermisos(bd, x.idPermisoNavigation.CodigoPermiso, Utilidades.idUsuario).Impresion)).ToList
        For Each p In pls
            Pl = New Plantilla
            Pl.idPlantilla = p.idPlantilla
            Pl.Descripcion = p.Descripcion
            plts.Add(Pl)
        Next

        Return plts
    End Function

    ''' <summary>
    ''' Builds an error report with the user, the exception text and the stack trace of each
    ''' exception in the InnerException chain. It queues the report as an email record through
    ''' correos.GeneraRegistroCorreon under the "ERRORES" category. It can optionally attach a
    ''' screenshot.
    ''' </summary>
    Public Shared Sub GeneraRegistroCorreoExcepcion(bd As tscFactu, ex As Exception, Rutina As String, Optional FicheroImagen As Byte() = Nothing)
        Dim msg, txt As String
        Dim ex2 As Exception

        Try
            If bd Is Nothing Then
                ' When no context is supplied, a new one is created so the method can still be
                ' called from places that have none.
                bd = tscFactu.NuevoContexto("", True, False, False, "")
            End If
            msg = "Usuario: " & Utilidades.Usuario & vbCrLf
            txt = "Tipo excepción: " & ex.ToString() & vbCrLf
            ex2 = ex
            ' The Do…Loop While body runs once for ex itself and then once per inner exception,
            ' stopping when InnerException is Nothing. A Nothing ex fails earlier, at ex.ToString,
            ' and ends up in the Catch.
            Do
                txt = txt & ex2.StackTrace & vbCrLf
                ex2 = ex2.InnerException
            Loop While Not IsNothing(ex2)
            ' txt always starts with the exception type line, so the StackTrace section is always
            ' appended.
            If txt <> "" Then
                msg = msg & vbCrLf & "StackTrace: " & txt
            End If
            ' The sending account is looked up by the code "M3SOFT". First throws if it is
            ' missing, and that failure is reported by the Catch below.
            Dim CuentaCorreo As cuentascorreo = (From c In bd.cuentascorreo Where c.Codigo = "M3SOFT").First

            If FicheroImagen Is Nothing Then
                db.correos.GeneraRegistroCorreon(bd, "Mensaje Automático. Error en " & Rutina, msg, CuentaCorreo, "soporte@soporte.example", "", "", Nothing, "", Nothing, "ERRORES", Nothing)
            Else
                ' The image bytes are attached under the fixed name "captura.jpg". The other
                ' arguments are the same as in the branch without an image.
                db.correos.GeneraRegistroCorreon(bd, "Mensaje Automático. Error en " & Rutina, msg, CuentaCorreo, "soporte@soporte.example", "", "", FicheroImagen, "captura.jpg", Nothing, "ERRORES", Nothing)

            End If
        Catch ex3 As Exception
            ' Failures while building or queueing the report are shown to the user instead of
            ' being rethrown, so the caller's own error handling continues.
            DXMessageBox.Show(ex3.Message & vbCrLf & ex3.StackTrace, "Error Generando Correo Excepcion")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the warehouses that have no FechaBaja, meaning no decommission date. No company
    ''' filter is applied, unlike the template queries above.
    ''' </summary>
    Friend Shared Function ObtieneListaAlmacenes(bd As tscFactu) As List(Of db.almacenes)
        Return (From x As db.almacenes In bd.almacenes Where x.FechaBaja.HasValue = False).ToList
    End Function
End Class
