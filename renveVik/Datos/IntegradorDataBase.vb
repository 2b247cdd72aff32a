' Defines serializable configuration holders for a service: its name, port, stop flag, version,
' the databases it connects to and the directories it uses. BBDD describes one database
' connection, and DatosConfiguracionServicio gathers any number of them together with one
' Directorios instance.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Runtime.Serialization

Namespace Datos

<Serializable()>
<DataContract(IsReference:=True)>
Public Class BBDD
    Public Property Tipo As renveVik.Enumeraciones.TipoBD
    Public Property Servidor As String
    Public Property DataBase As String
    Public Property Puerto As Integer
    Public Property Usuario As String
    Public Property Password As String
    Public Property Fichero As String
    Public Property SegundosTimeout As Integer
    Public Property Pooling As Boolean
    Public Property SSL As Boolean
    Public Property FicheroCertificado As String
    Public Property PasswordCertificado As String
    Public Property id As String

    ''' <summary>
    ''' New instances start with a 300-second timeout, while every other property keeps its type
    ''' default.
    ''' </summary>
    Public Sub New()
        SegundosTimeout = 300
    End Sub
End Class

<Serializable()>
Public Class DatosConfiguracionServicio
    Public Property NombreServicio As String
    Public Property PuertoNR As Integer
    ''' <summary>
    ''' The database list and the Directorios object are created with the instance, so callers can
    ''' add entries or set paths without first checking for Nothing.
    ''' </summary>
    Public Property BasesDatos As New List(Of BBDD)
    Public Property Detener As Boolean
    Public Property Directorios As Directorios = New Directorios
    Public Property Version As String
    Public Property NumeroBDConfiguracion As Integer
End Class

<Serializable()>
Public Class Directorios
    Public Property Temporal As String
    Public Property Flags As String
    Public Property Plantillas As String
    Public Property Logs As String
    Public Property Datos As String
    Public Property DatosLocales As String
    Public Property DirectorioConfiguraciones As String
End Class

End Namespace
