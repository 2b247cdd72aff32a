Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports renveVik
Imports zalveVik.Acciones
Imports zalveVik.Edicion
Imports zalveVik.Lista
''' <summary>
''' Clase base de todos los userControls de la aplicación. Cara a implementaciones en la aplicación, sólo se debe 
''' acceder a los miembros de esta clase, nunca a subclases o implementaciones particulares de esta. Para realizar
''' acciones que sólo dependen del tipo de usCF (lista o ficha) se deben usar los delegados correspondientes.
''' </summary>
Partial Public MustInherit Class quataLio
	Inherits UserControl
#Region "Miembros Privados"
	Private _ContenedorAplicacion As Frm
	Friend DiseñoOriginal() As Byte
	''' <summary>
	''' These lists start empty rather than Nothing, so callers can add to them without a null check
	''' unless a caller replaces them through the public setter.
	''' </summary>
	Public Property ObjetosContenedores As List(Of Object) = New List(Of Object)
	Public Property Lineas As List(Of tsGridControl) = New List(Of tsGridControl)
	Public Property ControlesTS As List(Of tsLayoutItem) = New List(Of tsLayoutItem)

	Private _DelegadoBloqueo As DelegadoBloqueo
	Private FuerzaValidacion As Boolean = False
#End Region

#Region "Eventos"
	Public Event AntesGuardar As AntesGuardarEventHandler
	Public Event AntesEliminar As AntesEliminarEventHandler
	Public Event DespuesEliminar As DespuesEliminarEventHandler
	Public Event DespuesGuardar As DespuesGuardarEventHandler
	Public Event ErrorGuardando As ErrorGuardandoEventHandler
	''' <summary>
	''' Indica que se ha cancelado el guardado de la ficha (en s iha pulsado el botón para guardar pero una validación ha impedido el guardado, o se ha producido otro tipo de error, y el usuario se ha negado a abandonar) 
	''' ATENCIÓN: uusario final de la aplicación, no programador
	''' </summary>
	''' <remarks></remarks>
	Public Event DespuesCancelarGuardar As DespuesCancelarGuardarEventHandler
	Public Event CampoActualizado As CampoActualizadoEventHandler
	Public Event OtrosParametrosEstablecido As OtrosParametrosEstablecidoEventHandler
	Public Event ContenedorAplicacionEstablecido As ContenedorAplicacionEstablecidoEventHandler
	Public Event ValidarControl As ValidarControlEventHandler
	Public Event EstadoCambiado As EstadoCambiadoEventHandler
	Public Event Enlazar As EnlazarEventHandler
	Public Event EjecutarAccion As EjecutarAccionEventHandler
#End Region

#Region "Metodos Publicos"
	''' <summary>
	''' Empty. The property initialisers run before this body, and because the class is MustInherit
	''' it only runs as part of a subclass constructor.
	''' </summary>
	Sub New()
	End Sub
	Public Property ObjetosSeleccionables As List(Of ObjetoSeleccionable) = New List(Of ObjetoSeleccionable)
	Public Property ObjetoActual As Object
	Private _Contexto As ItsContexto
	''' <summary>
	''' When the context changes its GuardandoCambios is handled, to refresh the other applications
	''' after any save.
	''' </summary>
	Public Property Contexto As ItsContexto
		Get
			Return _Contexto
		End Get
		Set(value As ItsContexto)
			If _Contexto IsNot Nothing Then RemoveHandler _Contexto.GuardandoCambios, AddressOf Contexto_GuardandoCambios
			_Contexto = value
			If _Contexto IsNot Nothing Then AddHandler _Contexto.GuardandoCambios, AddressOf Contexto_GuardandoCambios
		End Set
	End Property
	''' <summary>
	''' This is a public field rather than a property, so assigning it directly never raises
	''' EstadoCambiado.
	''' </summary>
	Public _Estado As EstadosAplicacion
	Public PermisosConcedidos As Permisos
	Public Property RefrescoSolicitado As Boolean = False ' Indica un refresco solicitado desde cualquier lugar del programa para el próximo registro, olvidándonos de continuar los cambios, para estado INIT
	Public Property HabilitarRefresco As Boolean = False 'Indica si está admitido recibir solicitudes de refresco
	''' <summary>
	''' This field has no initialiser, so it is False until a screen sets it.
	''' </summary>
	Public ValidarControles As Boolean
	Public Property docpanel As DevExpress.Xpf.Docking.DocumentPanel
	Public Property OtrosParametros As String

	Public Property ErroresValidacion As ErroresValidacion

	Public Property DelegadoErrorNoControlado As ErrorNoControlado
#End Region

	''' <summary>
	''' Grupo de documentos al que pertenece el usCF. Sirve para 
	''' ficheros hijo referido al padre.
	''' </summary>
	''' <remarks></remarks>
	Public GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup

	''' <summary>
	''' Usado sólo para incluir otras tablas en una tabla (con el wizard) cuando actualmente no hay ningún registro de la tabla con la que estamos jugando.
	''' </summary>
	''' <remarks></remarks>
	Public Tipo_ucControlBusqueda As Type

	''' <summary>
	''' Grid donde se realiza la selección 
	''' </summary>
	''' <remarks></remarks>
	Public GridSeleccion As tsGridControl


	Public GridBusqueda As Object

	''' <summary>
	''' Indica que hay un botón por defecto.
	''' </summary>
	''' <remarks></remarks>
	Private TieneBotonDefecto As Boolean

	''' <summary>
	''' Each screen sets its own main data context here and returns the resulting state. All three
	''' options default to False, so a plain call does not run in the background, does not force a
	''' new record and does not refresh.
	''' </summary>
	Public MustOverride Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
	Public MustOverride Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
	Public MustOverride ReadOnly Property idRegistroAplicacionActual As String
	Public MustOverride Sub EstableceTitulo()
	Public MustOverride ReadOnly Property DescripcionRegistro As String
	Public MustOverride Sub Cargado()
	Public MustOverride Function ObtieneBD() As ItsContexto
	Public MustOverride ReadOnly Property NombreTablaBase As String
	Public MustOverride Function ObtienePermisos() As Permisos

	''' <summary>
	''' VB events can only be raised inside the class that declares them, so this Friend method lets
	''' other code in the same assembly raise BotonNuevoPulsado without making it public.
	''' </summary>
	Friend Sub LanzaBotonNuevoPulsado()
		RaiseEvent BotonNuevoPulsado()
	End Sub
End Class
