Namespace XamlUI

    ''' <summary>
    ''' A Binding that raises SourceUpdated on its editor each time it writes the value to the
    ''' source. quataLio raises CampoActualizado from that event, so a screen binds with it the
    ''' fields whose changes it handles.
    ''' </summary>
    Public Class tsBinding
        Inherits Binding

        Public Sub New()
            NotifyOnSourceUpdated = True
        End Sub

        Public Sub New(Path As String)
            MyBase.New(Path)
            NotifyOnSourceUpdated = True
        End Sub

    End Class

End Namespace
