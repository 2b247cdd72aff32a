Imports System.Collections.ObjectModel
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraEditors.DXErrorProvider

''' <summary>
''' Errores de validación de una aplicación, por id (un error por id), mostrados en el panel de
''' mensajes de su contenedor, que sólo se ve cuando hay errores.
''' </summary>
Public Class ErroresValidacion

    Private ReadOnly Panel As LayoutPanel
    Private ReadOnly Lista As New ListBox
    Public ReadOnly Property Errores As New ObservableCollection(Of ErrorValidacion)

    Public Sub New(Panel As LayoutPanel)
        Me.Panel = Panel
        If Panel IsNot Nothing Then Panel.Content = Lista
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Errores.Count
        End Get
    End Property

    ''' <summary>
    ''' Añade el error (sustituye al de igual id). Si e es la validación de un editor o de una fila,
    ''' un error crítico la marca como no válida.
    ''' </summary>
    Public Sub AgregaError(ErrorValidacion As ErrorValidacion, e As Object)
        Quita(Function(x) x.id = ErrorValidacion.id)
        Errores.Add(ErrorValidacion)
        If TypeOf e Is ValidationEventArgs Then
            Dim v As ValidationEventArgs = e
            v.ErrorContent = ErrorValidacion.ErrorContent
            v.ErrorType = ErrorValidacion.Tipo
            If ErrorValidacion.Tipo = ErrorType.Critical Then v.IsValid = False
        ElseIf TypeOf e Is GridRowValidationEventArgs AndAlso ErrorValidacion.Tipo = ErrorType.Critical Then
            CType(e, GridRowValidationEventArgs).IsValid = False
        End If
        RellenaErrores()
    End Sub

    Public Sub EliminaError(id As String)
        Quita(Function(x) x.id = id)
        RellenaErrores()
    End Sub

    ''' <summary>
    ''' Quita los errores cuyo id empieza por Prefijo.
    ''' </summary>
    Public Sub LimpiarErrores(Prefijo As String)
        Quita(Function(x) x.id IsNot Nothing AndAlso x.id.StartsWith(Prefijo))
        RellenaErrores()
    End Sub

    ''' <summary>
    ''' Con Todos quita todos los errores.
    ''' </summary>
    Public Sub LimpiarErrores(Todos As Boolean)
        If Todos Then Errores.Clear()
        RellenaErrores()
    End Sub

    Private Sub Quita(Condicion As Func(Of ErrorValidacion, Boolean))
        For Each er In Errores.Where(Condicion).ToList
            Errores.Remove(er)
        Next
    End Sub

    ''' <summary>
    ''' Vuelca los mensajes en el panel y lo muestra sólo si hay alguno.
    ''' </summary>
    Public Sub RellenaErrores()
        Lista.ItemsSource = Errores.Select(Function(er) er.ErrorContent).ToList
        If Panel IsNot Nothing Then Panel.Visibility = If(Errores.Count > 0, Visibility.Visible, Visibility.Collapsed)
    End Sub

End Class
