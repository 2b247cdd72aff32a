Namespace Enumeraciones
''' <summary>
''' Type of an entry in the application log (bdFactu.db.Utilidades.AñadeLog). Errors and
''' warnings are also sent by mail; the rest is only written to the file.
''' </summary>
Public Enum TipoLog
    Informacion
    Advertencia
    [Error]
End Enum
End Namespace
