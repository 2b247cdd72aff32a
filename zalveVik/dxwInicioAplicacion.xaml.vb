' Opening dialog that offers a quick text search over caller-supplied field lists, plus optional
' links for advanced search, a new record and other options. The constructor stores the field
' lists and hides the links the caller disallows. Each choice sets DialogResult to True and
' records it in Respuesta before closing, while the bound command closes with False. After a quick
' search, ExpresionBusqueda holds the filter built from the typed text.
Imports System.Windows
Imports System.Windows.Input
Public Class dxwInicioAplicacion

  Public Sub New(Titulo As String, TituloCamposBusqueda As String, CamposBusquedaAlfabeticos As String(),
    CamposBusquedaAlfabeticosPorIgualdad As String(), CamposBusquedaNumericos As String(),
    TextoABuscar As String, PermitirNuevos As Boolean, PermitirBusquedaAvanzada As Boolean,
    Optional TextoNuevos As String = "", Optional TextoOtrasOpciones As String = "")

    ' Esta llamada es exigida por el diseñador.
    InitializeComponent()
    Me.Title = Titulo
    _CamposBusquedaAlfabeticos = CamposBusquedaAlfabeticos
    _CamposBusquedaAlfabeticosPorIgualdad = CamposBusquedaAlfabeticosPorIgualdad
    _CamposBusquedaNumericos = CamposBusquedaNumericos
    tbCamposBusqueda.Text = TituloCamposBusqueda
    teBusqueda.Text = TextoABuscar
    If PermitirBusquedaAvanzada = False Then
      tbBusquedaAvanzada.Visibility = Visibility.Collapsed
    End If
    If PermitirNuevos = False Then
      tbNuevo.Visibility = Visibility.Collapsed
    End If
    ' The whole options group is hidden only when both links are disallowed; one allowed link
    ' keeps it visible.
    If PermitirBusquedaAvanzada = False And PermitirNuevos = False Then
      lgOtrasOpciones.Visibility = Visibility.Collapsed
    End If
    ' An empty TextoNuevos keeps the current text of tbNuevo.
    If TextoNuevos <> "" Then tbNuevo.Text = TextoNuevos
    ' tbcOtrasOpciones is made visible only when a caption is supplied.
    If TextoOtrasOpciones <> "" Then
      tbOtrasOpciones.Text = TextoOtrasOpciones
      tbcOtrasOpciones.Visibility = Visibility.Visible
    End If
  End Sub

  ''' <summary>
  ''' Assigned only by the choice handlers, so a window closed through the command or by other means
  ''' leaves it unassigned.
  ''' </summary>
  Public Respuesta As RespuestaInicioAplicacion
  Private _CamposBusquedaAlfabeticos As String()
  Private _CamposBusquedaAlfabeticosPorIgualdad As String()
  Private _CamposBusquedaNumericos As String()
  Public ExpresionBusqueda As String

#Region "Hiperlinks"
  Private Sub HlBusquedaAvanzada_Click(sender As Object, e As RoutedEventArgs)
    DialogResult = True
    Respuesta = RespuestaInicioAplicacion.BUSQUEDA_AVANZADA
    Me.Close()
  End Sub

  Private Sub HlNuevoRegistro_Click(sender As Object, e As RoutedEventArgs)
    DialogResult = True
    Respuesta = RespuestaInicioAplicacion.NUEVO_REGISTRO
    Me.Close()
  End Sub

#End Region
  Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
    ' Blank or whitespace-only text does nothing and the dialog stays open. Otherwise the trimmed
    ' text, the three field lists, Nothing and "and" are passed to build the expression.
    If teBusqueda.Text.Trim <> "" Then
      ExpresionBusqueda = zalveVik.Utilidades.Varias.GeneraExpresionBusqueda(teBusqueda.Text.Trim, _CamposBusquedaNumericos,
                                                                              _CamposBusquedaAlfabeticos,
                                                                              _CamposBusquedaAlfabeticosPorIgualdad,
                                                                              Nothing, "and")
      Respuesta = RespuestaInicioAplicacion.BUSQUEDA_RAPIDA
      Me.DialogResult = True
      Me.Close()
    End If
  End Sub
  ''' <summary>
  ''' Closes with DialogResult False and leaves Respuesta and ExpresionBusqueda unassigned, so the
  ''' caller can tell a cancel from a choice.
  ''' </summary>
  Private Sub CommandBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs)
    Me.DialogResult = False
    Me.Close()
  End Sub

#Region "Inicio"
  Private Sub dxwInicioAplicacion_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    teBusqueda.Focus()
  End Sub
#End Region

  Private Sub HlOtrasOpciones_Click(sender As Object, e As RoutedEventArgs)
    DialogResult = True
    Respuesta = RespuestaInicioAplicacion.OTRAS_OPCIONES
    Me.Close()
  End Sub

End Class
