namespace bdFactu.db
{
    /// <summary>
    /// Type of a cash movement, stored in movimientoscaja.Tipo. lanveDex names some members otherwise:
    /// those names are aliases with the same value. lanveDex also stores 0 for customer
    /// receipts, 2 for supplier payments, and leaves 8 and 9 out of bank reconciliation.
    /// </summary>
    public enum TipoMovimientoEnum
    {
        RECIBO_CLIENTE = 0,
        OTROS_GASTOS_O_INGRESOS = 1,
        RECIBO_PROVEEDOR = 2,
        FIANZA = 3,
        TRASPASO_CAJA = 4,
        REGULARIZACION_CAJA = 8,
        CIERRE_CAJA = 9,
        Venta = RECIBO_CLIENTE,
        Recibo = RECIBO_CLIENTE,
        CompraGasto = RECIBO_PROVEEDOR,
        Descapitalizacion = OTROS_GASTOS_O_INGRESOS,
        Traspaso = TRASPASO_CAJA,
        Cierre = CIERRE_CAJA,
        CierreCaja = CIERRE_CAJA,
    }
}
