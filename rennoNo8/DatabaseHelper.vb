Imports Microsoft.EntityFrameworkCore

''' <summary>
''' Obtiene datos relativos al acceso al servidor MySQL
''' </summary>
Public Class DatabaseHelper
    ''' <summary>
    ''' Obtiene la IP de acceso a MySQL
    ''' </summary>
    ''' <param name="bd">Elemento de conexión al servidor</param>
    ''' <returns>IP de acceso o el valor "** desconocida **" en caso de fallo</returns>
    Public Shared Function ObtieneIPMysql(bd As DbContext) As String
        Try
            Dim host As String = bd.Database.SqlQuery(Of String)($"select host from information_schema.processlist WHERE ID=connection_id();").ToList.First
            Dim cadena() = host.Split(":")
            Return cadena(0)
        Catch ex As Exception
            ' Any failure, including an empty result from First, returns this text instead of
            ' throwing.
            Return "** desconocida **"
        End Try
    End Function

End Class
