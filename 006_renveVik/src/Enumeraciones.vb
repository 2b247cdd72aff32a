Namespace Enumeraciones
''' <summary>
''' Tipo de una entrada del log de la aplicación (bdFactu.db.Utilidades.AñadeLog). Errores y
''' advertencias se envían además por correo; el resto solo se escribe en el fichero.
''' </summary>
Public Enum TipoLog
    Informacion
    Advertencia
    [Error]
End Enum
End Namespace
