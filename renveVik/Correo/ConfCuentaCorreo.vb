' Holds SMTP account settings as plain properties; the Obsolete attribute makes every use raise a
' compiler warning.
Namespace Correo
<Obsolete("Esta clase es Obsoleta. Utilizar la librería tsCorreos.")>
Public Class ConfCuentaCorreo
	Public Property Puerto As Integer
	Public Property SSL As Boolean
	Public Property ServidorSMTP As String
	Public Property CuentaCorreo As String
	Public Property Contraseña As String
	Public Property Remitente As String
End Class
End Namespace
