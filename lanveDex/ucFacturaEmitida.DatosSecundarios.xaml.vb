' Fills the lookup lists of the issued-invoice editor with products, cash boxes, document types
' and print templates, and sets the search control type used on load. Products and cash boxes
' already referenced by ra's detail lines or cash movements are left out, so they are not offered
' again.
Imports AutoUpdaterDotNET
Imports bdfactu
Imports bdFactu.db
Imports Utilidades = bdFactu.db.Utilidades
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.XtraPrinting.Native
Imports renveVik

Partial Public Class ucFacturaEmitida
    Inherits zalveVik.quataLio

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucFacturasEmitidas)
    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Try
            lProductos = bd.productos.OrderBy(Function(x) x.Descripcion).ToList()
            ' The product list is sorted before this filter, so the combo keeps description order.
            Dim idProductos = ra.detallesfacturas.Select(Function(x) x.idProducto).ToArray()

            lProductos = lProductos.Where(Function(x) Not idProductos.Contains(x.idProducto)).ToList()

            cbProducto.ItemsSource = lProductos


            ' Only the current company's cash boxes with no FechaBaja value are offered.
            Dim lCajas = bd.cajas.Where(Function(x) x.idEmpresa = Utilidades.EmpresaActual.idEmpresa AndAlso x.FechaBaja.HasValue = False).OrderBy(Function(x) x.Descripcion).ToList()

            Dim idCajas = ra.movimientoscaja.Select(Function(x) x.idCaja).ToList()

            cbCaja.ItemsSource = lCajas.Where(Function(x) Not idCajas.Contains(x.idCaja)).ToList()

            cbTipoDocumento.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(documentosfacturas.TipoDocumentoFacturaEnum)).OrderBy(Function(x) x.Descripcion)
            Dim lPlantillas = Comun.ObtienePlantillas(bd, New String() {"GRUPLA.FACEMI"}, False)
            ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = lPlantillas
            ' With no templates found, the selected template is left as it was.
            If lPlantillas.Count > 0 Then ContenedorAplicacion.bePlantilla.EditValue = lPlantillas.First().idPlantilla

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

End Class
