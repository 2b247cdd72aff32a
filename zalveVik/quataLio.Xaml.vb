''' <summary>
''' Record data that a screen declares in its XAML.
''' </summary>
Partial Public MustInherit Class quataLio
    Inherits UserControl

    ''' <summary>
    ''' Registered as a dependency property so XAML can bind it; typed Object, it accepts any value
    ''' and defaults to Nothing, as no metadata is given.
    ''' </summary>
    Public Shared ReadOnly FechaAltaProperty As DependencyProperty = DependencyProperty.Register("FechaAlta", GetType(Object), GetType(quataLio))
    Public Property FechaAlta As Object
        Get
            Return GetValue(FechaAltaProperty)
        End Get
        Set(value As Object)
            SetValue(FechaAltaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdRegistroAplicacionProperty As DependencyProperty = DependencyProperty.Register("IdRegistroAplicacion", GetType(String), GetType(quataLio))
    Public Property IdRegistroAplicacion As String
        Get
            ' GetValue returns Object, which is converted to String on return.
            Return GetValue(IdRegistroAplicacionProperty)
        End Get
        Set(value As String)
            SetValue(IdRegistroAplicacionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A plain auto-property, not a dependency property, so XAML can set it but cannot bind it.
    ''' </summary>
    Public Property NombreTabla As String
    ''' <summary>
    ''' Code of the application's permission.
    ''' </summary>
    Public Property _ap As String
    ''' <summary>
    ''' Defaults to False until a screen sets it.
    ''' </summary>
    Public Property _destacar As Boolean
End Class
