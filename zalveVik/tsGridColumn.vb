' Extends the DevExpress grid column with extra per-column settings and checks each edited cell
' against optional lower and upper numeric bounds, rejecting the value with a message naming the
' violated limit.
Imports DevExpress.Xpf.Grid
Imports System.Windows.Controls
Imports DevExpress.Xpf.Editors

Public Class tsGridColumn
    Inherits GridColumn

    Public Property SoloLectura As Boolean

    Public Property Imprimible As Boolean = True

    Public Property ValorMinimo As Double?

    Public Property ValorMaximo As Double?

    Public Property MayusculasMinusculas As CharacterCasing? = Nothing

    Public Property CapturarEnter As Boolean

    ''' <summary>
    ''' Runs on the column's Validate event; an unset bound is skipped, so a column with neither
    ''' bound accepts any value.
    ''' </summary>
    Private Sub tsGridColumn_Validate(sender As Object, e As GridCellValidationEventArgs) Handles Me.Validate
        If ValorMinimo.HasValue Then
            If ValorMinimo > e.Value Then
                e.IsValid = False
                e.SetError("Valor Mínimo=" & ValorMinimo.ToString)
            End If
        End If
        If ValorMaximo.HasValue Then
            If ValorMaximo < e.Value Then
                e.IsValid = False
                e.SetError("Valor Máximo=" & ValorMaximo.ToString)
            End If
        End If
    End Sub

End Class
