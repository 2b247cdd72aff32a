' Dialog for picking a postal code from the database context passed by the caller, returning both
' the postal code and its municipality code. On Loaded it queries codigospostales with each row's
' municipality and that municipality's province loaded too. It orders the rows by municipality
' name and binds them to the grid. Accept, Enter and double-click share btAceptar_Click, which
' copies CodigoMunicipio and CodigoPostal from the current row and closes with DialogResult True.
Imports bdFactu
Imports bdFactu.db
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports Microsoft.EntityFrameworkCore
Imports System.Windows
Imports System.Windows.Input

Public Class dxwCodigosPostales

    Friend CodigoMunicipio As String
    Friend CodigoPostal As String
    ''' <summary>
    ''' Optional filter value; when it is empty or Nothing (VB compares Nothing equal to ""), every
    ''' postal code is listed.
    ''' </summary>
    Private _CodigoPostal As String
    ''' <summary>
    ''' Context supplied by the caller; this window queries it but does not dispose it.
    ''' </summary>
    Friend _bd As tscFactu
    Public Sub New(bd As tscFactu, CodigoPostal As String)
        InitializeComponent()
        EscalaVentana(Me, grid.LayoutTransform)
        _CodigoPostal = CodigoPostal
        _bd = bd
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        If gc.CurrentItem IsNot Nothing Then
            Dim c As codigospostales = gc.CurrentItem
            CodigoMunicipio = c.CodigoMunicipio
            CodigoPostal = c.CodigoPostal
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwCodigosPostales_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' An exact match is used, so a code given as "28001" lists every municipality sharing
            ' that code.
            If _CodigoPostal <> "" Then
                ' Include loads CodigoMunicipioNavigation and its CodigoProvinciaNavigation, and
                ' ToList runs the query at once, so any database error is caught below.
                gc.ItemsSource = _bd.codigospostales.Include(Function(x) x.CodigoMunicipioNavigation.CodigoProvinciaNavigation).Where(Function(x) x.CodigoPostal = _CodigoPostal).OrderBy(Function(x) x.CodigoMunicipioNavigation.Nombre).ToList
            Else
                gc.ItemsSource = _bd.codigospostales.Include(Function(x) x.CodigoMunicipioNavigation.CodigoProvinciaNavigation).OrderBy(Function(x) x.CodigoMunicipioNavigation.Nombre).ToList
            End If
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Enter is handled only when a row is current; otherwise the window stays open.
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
