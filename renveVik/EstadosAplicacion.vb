''' <summary>
''' State of a screen (zalveVik.quataLio.Estado). quataLio's state machine
''' (CambiarEstado, RefrescaUC, Guardar) works with the main states; the rest are other
''' names the screens use for the same state and have its same value. After saving a
''' new record quataLio goes from Añadiendo to Editando, so each screen's state for an existing
''' record is Editando and its state for a new record is Añadiendo.
''' </summary>
Public Enum EstadosAplicacion
    ''' <summary>Listings and searches: no record to save.</summary>
    Inicio
    Inactivo
    ''' <summary>Error while loading the screen: it does not open.</summary>
    Modal_Error_Inicio
    ''' <summary>New record.</summary>
    EN_AÑADIR
    ''' <summary>Existing record: takes the lock.</summary>
    EN_MODIFICACION
    ''' <summary>Existing record shown, without a lock.</summary>
    EN_EDICION
    ''' <summary>While reloading after the record is deleted.</summary>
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
