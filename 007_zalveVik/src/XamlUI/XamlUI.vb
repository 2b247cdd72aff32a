Imports System.Windows.Markup

Namespace XamlUI
    ''' <summary>
    ''' Binding de los editores de una aplicación: avisa de cada escritura en el origen
    ''' (SourceUpdated), que es lo que quataLio escucha para lanzar CampoActualizado.
    ''' </summary>
    Public Class tsBinding
        Inherits Binding
        Public Sub New()
            NotifyOnSourceUpdated = True
        End Sub
        Public Sub New(path As String)
            MyBase.New(path)
            NotifyOnSourceUpdated = True
        End Sub
    End Class

    ''' <summary>
    ''' Recurso que lleva un DataContext a donde el árbol no llega (columnas, plantillas).
    ''' </summary>
    Public Class tsBindingProxy
        Inherits Freezable
        Public Shared ReadOnly DataContextProperty As DependencyProperty = DependencyProperty.Register("DataContext", GetType(Object), GetType(tsBindingProxy))
        Public Property DataContext As Object
            Get
                Return GetValue(DataContextProperty)
            End Get
            Set(value As Object)
                SetValue(DataContextProperty, value)
            End Set
        End Property
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New tsBindingProxy
        End Function
    End Class
End Namespace

''' <summary>
''' Binding de edición de un campo (tsLayoutItem.Binding, columnas): Path con el formato Format, y
''' aviso de escritura como tsBinding. PropertyValue, Source y UseMultipleValues describen el editor.
''' </summary>
Public Class tsEditBindingExtension
    Inherits MarkupExtension
    Public Property Path As String
    Public Property PropertyValue As String
    Public Property Format As String
    Public Property Source As String
    Public Property UseMultipleValues As Boolean

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim b As New XamlUI.tsBinding(Path)
        If Not String.IsNullOrEmpty(Format) Then b.StringFormat = "{0:" & Format & "}"
        Return If(serviceProvider Is Nothing, b, b.ProvideValue(serviceProvider))
    End Function
End Class
