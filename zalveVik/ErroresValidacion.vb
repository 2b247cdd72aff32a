Imports System.Collections.ObjectModel
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraEditors.DXErrorProvider

''' <summary>
''' Validation errors of an application, by id (one error per id), shown in the message panel
''' of its container, which is only visible when there are errors.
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
    ''' Adds the error (replacing the one with the same id). When e is the validation of an editor or a row,
    ''' a critical error marks it as invalid.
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
    ''' Removes the errors whose id starts with Prefijo.
    ''' </summary>
    Public Sub LimpiarErrores(Prefijo As String)
        Quita(Function(x) x.id IsNot Nothing AndAlso x.id.StartsWith(Prefijo))
        RellenaErrores()
    End Sub

    ''' <summary>
    ''' With Todos, removes all the errors.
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
    ''' Puts the messages in the panel and shows it only when there is any.
    ''' </summary>
    Public Sub RellenaErrores()
        Lista.ItemsSource = Errores.Select(Function(er) er.ErrorContent).ToList
        If Panel IsNot Nothing Then Panel.Visibility = If(Errores.Count > 0, Visibility.Visible, Visibility.Collapsed)
    End Sub

End Class
