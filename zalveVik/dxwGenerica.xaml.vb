''' <summary>
''' Empty base window; its size and layout come only from its XAML.
''' </summary>
Public Class dxwGenerica
End Class
