Imports System.Resources
Imports System.Windows.Markup

Namespace Global.Resources
    ''' <summary>
    ''' Texto de la interfaz por clave ({loc:Loc Clave}), leído de Textos.resx; una clave que falta
    ''' se muestra tal cual.
    ''' </summary>
    Public Class Loc
        Inherits MarkupExtension
        Private Shared ReadOnly Textos As New ResourceManager("zalveVik.Textos", GetType(Loc).Assembly)
        Public Property Clave As String

        Public Sub New()
        End Sub
        Public Sub New(Clave As String)
            Me.Clave = Clave
        End Sub

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return If(Textos.GetString(Clave), Clave)
        End Function
    End Class
End Namespace
