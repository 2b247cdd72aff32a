Imports bdFactu.db
Imports rennoNo8.Extensiones

''' <summary>
''' Processes the screens start on the data, with the listings they print.
''' </summary>
Public Class ListadosYProcesos

    ''' <summary>
    ''' Closes the till idCaja (cajas.Cierra) and saves it; with Imprimir the closing report
    ''' xrCierreCaja is printed. Returns the text ucCaja shows.
    ''' </summary>
    Public Shared Function CierraCaja(idCaja As Integer, Imprimir As Boolean) As String
        Using bd = bdFactu.tscFactu.NuevoContexto("", True, False, True, "MOVIMIENTOSCAJA")
            Dim caja = bd.cajas.First(Function(x) x.idCaja = idCaja)
            Dim cierre = caja.Cierra(bd, bd.AhoraMySql, bdFactu.db.Utilidades.idUsuario)
            If cierre Is Nothing Then Return "La caja " & caja.Descripcion & " no tiene movimientos pendientes de cierre."
            bd.GuardarCambios()
            If Imprimir Then Informes.ImprimeInforme(New xrCierreCaja, False, 1, cierre.Fecha, New List(Of movimientoscaja) From {cierre})
            Return $"Caja cerrada el {cierre.Fecha:g} ({cierre.MovimientosDelCierre.Count} movimientos)." & vbCrLf &
                $"Saldo anterior: {cierre.SaldoAntesCierre:N2}" & vbCrLf &
                $"Entradas: {cierre.ImporteEntradasMovimientosCerrados:N2}" & vbCrLf &
                $"Salidas: {cierre.ImporteSalidasMovimientosCerrados:N2}" & vbCrLf &
                $"Saldo al cierre: {caja.SaldoAlCierre:N2}"
        End Using
    End Function
End Class
