Namespace Enumeraciones

''' <summary>
''' Tipo de servidor de una base de datos (Datos.BBDD.Tipo).
''' </summary>
Public Enum TipoBD
    MySql
    SqlServer
    SQLite
End Enum

End Namespace
