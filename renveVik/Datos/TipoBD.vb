Namespace Enumeraciones

''' <summary>
''' Server type of a database (Datos.BBDD.Tipo).
''' </summary>
Public Enum TipoBD
    MySql
    SqlServer
    SQLite
End Enum

End Namespace
