''' <summary>
''' Holds a selectable object with its tab order and its properties, and copies NumeroObjeto from
''' those properties into Clave, so the properties argument must not be null.
''' </summary>
Public Class ObjetoSeleccionable
    Friend Objeto As New Object
    Friend TabIndex As Integer
    Friend Clave As Integer
    Friend PropiedadesTS As zalveVik.PropiedadesTS

    Public Sub New(objeto As Object, tabindex As Integer, PropiedadesTS As PropiedadesTS)
        Me.Objeto = objeto
        Me.TabIndex = tabindex
        Me.Clave = PropiedadesTS.NumeroObjeto
        Me.PropiedadesTS = PropiedadesTS
    End Sub
End Class
