' Dialog that asks for a date range. The constructor loads both date editors and records which
' dates are required. Accept checks those requirements, copies the editor values into FechaInicial
' and FechaFinal, and closes with DialogResult True. Cancel closes with False and leaves both
' fields unset, so callers should read them only after True.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core

Public Class dxwIntervaloFechas

    Public NombreFichero As String
    Public FechaInicial As DateTime?
    Public FechaFinal As DateTime?

    Private _fiObligatoria As Boolean
    Private _ffObligatoria As Boolean

    Sub New(Optional FechaInicio As DateTime? = Nothing,
            Optional FechaFin As DateTime? = Nothing,
            Optional Titulo As String = "Introduzca intervalo de Fechas",
            Optional FechaInicioObligatoria As Boolean = False,
            Optional FechaFinObligatoria As Boolean = False)

        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Title = Titulo
        deFechaInicial.EditValue = FechaInicio
        deFechaFinal.EditValue = FechaFin

        _fiObligatoria = FechaInicioObligatoria
        _ffObligatoria = FechaFinObligatoria

    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves both dates optional, because the required flags stay
    ''' False.
    ''' </summary>
    Sub New()

        InitializeComponent()

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)

        Me.DialogResult = False
        Me.Close()

    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        Try
            ' A failed requirement is thrown and caught below, so the dialog stays open showing
            ' the message and neither field is assigned.
            If Me.deFechaInicial.EditValue Is Nothing AndAlso _fiObligatoria Then
                Throw New Exception("La fecha inicial es obligatoria")
            End If
            If Me.deFechaFinal.EditValue Is Nothing AndAlso _ffObligatoria Then
                Throw New Exception("La fecha final es obligatoria")
            End If
            FechaInicial = Me.deFechaInicial.EditValue
            FechaFinal = Me.deFechaFinal.EditValue
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try


    End Sub

End Class
