''' <summary>
''' Estado de una pantalla (zalveVik.quataLio.Estado). La máquina de estados de quataLio
''' (CambiarEstado, RefrescaUC, Guardar) trabaja con los estados principales; el resto son otros
''' nombres que usan las pantallas para el mismo estado y tienen su mismo valor. Tras guardar un
''' registro nuevo quataLio pasa de Añadiendo a Editando, así que el estado de registro existente
''' de cada pantalla es Editando y el de registro nuevo es Añadiendo.
''' </summary>
Public Enum EstadosAplicacion
    ''' <summary>Listados y búsquedas: sin registro que guardar.</summary>
    Inicio
    Inactivo
    ''' <summary>Error al cargar la pantalla: no se abre.</summary>
    Modal_Error_Inicio
    ''' <summary>Registro nuevo.</summary>
    EN_AÑADIR
    ''' <summary>Registro existente: toma el bloqueo.</summary>
    EN_MODIFICACION
    ''' <summary>Registro existente mostrado, sin bloqueo.</summary>
    EN_EDICION
    ''' <summary>Mientras se recarga tras eliminar el registro.</summary>
    LecturaOkPendienteNuevos

    Añadiendo = EN_AÑADIR
    Grabar = EN_AÑADIR
    EnGrabar = EN_AÑADIR
    Nuevo = EN_AÑADIR
    Agregar = EN_AÑADIR
    ESTADO_NUEVO = EN_AÑADIR

    Editando = EN_MODIFICACION
    Validar = EN_MODIFICACION
    Lecturaok = EN_MODIFICACION
    OK = EN_MODIFICACION
    Modificacion = EN_MODIFICACION
    Modificar = EN_MODIFICACION
    ESTADO_MODIFICAR = EN_MODIFICACION
    Editar = EN_MODIFICACION
    Editado = EN_MODIFICACION
    Edicion = EN_MODIFICACION
    Existente = EN_MODIFICACION
    SoloLectura = EN_MODIFICACION
    Detalle = EN_MODIFICACION

    EnEdicion = EN_EDICION

    Consultando = Inicio
    Inicial = Inicio
    Normal = Inicio
    Activa = Inicio
    Listando = Inicio
    Listados = Inicio
    SELECCION = Inicio
    Buscar = Inicio
    Ver = Inicio
    Visualizando = Inicio
    IDLE = Inactivo
    Ninguno = Inactivo
End Enum
