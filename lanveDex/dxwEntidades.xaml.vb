' A modal picker that lists active entities (those with no FechaBaja), sorted by RazonSocial, and
' returns the chosen one. The constructor stores the context and the client/supplier flags, which
' the Loaded handler later uses to build the list. The accept button, the Enter key and a
' double-click on the table all go through btAceptar_Click, which sets Entidad and DialogResult
' True.
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports bdFactu
Imports bdFactu.db
Imports Microsoft.EntityFrameworkCore

Public Class dxwEntidades
   ''' <summary>
   ''' Assigned only when a row is accepted.
   ''' </summary>
   Friend Entidad As entidades
   Friend _bd As tscFactu
   Dim _EsCliente As Boolean
   Dim _EsProveedor As Boolean

   Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
      ' With no row selected, accepting does nothing and the window stays open.
      If gc.CurrentItem IsNot Nothing Then
         Dim er As entidades = gc.CurrentItem
         Entidad = er
         DialogResult = True
         Close()
      End If
   End Sub

   Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
      DialogResult = False
      Close()
   End Sub

   Private Sub dxwEntidades_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
         ' A row passes if it is a client and the dialog was opened for clients, or a supplier and
         ' opened for suppliers. For example, New(bd, True, False) lists only clients, and both
         ' flags False gives an empty list. Include loads the municipality and its province with
         ' each row.
         gc.ItemsSource = _bd.entidades.Include(Function(x) x.CodigoMunicipioNavigation.CodigoProvinciaNavigation).Where(Function(x) x.FechaBaja Is Nothing).AsQueryable.Where(Function(x) (x.EsCliente AndAlso _EsCliente) OrElse (x.EsProveedor AndAlso _EsProveedor)).OrderBy(Function(x) x.RazonSocial).ToList
         CType(gc.View, zalveVik.tsTableView).SearchControl.Focus()
      Catch ex As Exception
         DXMessageBox.Show(ex.Message, "Error")
      Finally
         ' Runs on success and on failure, so a splash screen still open from the caller is
         ' closed.
         If DXSplashScreen.IsActive Then DXSplashScreen.Close()
      End Try
   End Sub

   Public Sub New(ByVal bd As tscFactu, EsCliente As Boolean, EsProveedor As Boolean)
      ' Llamada necesaria para diseñador.
      InitializeComponent()
      EscalaVentana(Me, grid.LayoutTransform)
      _EsCliente = EsCliente
      _EsProveedor = EsProveedor
      _bd = bd
      ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
   End Sub

   Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
      If e.Key = Key.Enter Then btAceptar_Click(Nothing, Nothing)
   End Sub

   Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
      btAceptar_Click(Nothing, Nothing)
   End Sub


End Class
