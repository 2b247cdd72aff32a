' A Button subclass whose constructor hands its own type to the private SetDefaultStyleKey, whose
' body does nothing.
Imports System.Windows
Imports System.Windows.Controls

Namespace Plantillas

    Public Class SendEmailButton
        Inherits Button

        Public Sub New()
            SetDefaultStyleKey(GetType(SendEmailButton))
        End Sub

        Private Sub SetDefaultStyleKey(ByVal tipo As Type)
        End Sub
    End Class

End Namespace
