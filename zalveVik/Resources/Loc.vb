Imports System.Resources
Imports System.Windows.Markup

Namespace Global.Resources
    ''' <summary>
    ''' Interface text by key ({loc:Loc Clave}), read from Textos.resx; a missing key
    ''' is shown as it is.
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
