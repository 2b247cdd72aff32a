-- Menu of the start window (dxwInicio): groups (idMenuPadre NULL) and one entry per list screen.
-- Accion is read by Comando (CommandHelper.vb) through renveVik.Utilidades.Ttagi: CLASE and SUB name the
-- method that opens the screen, PAR the screen's class.
SET NAMES utf8mb4;
INSERT INTO menus (idMenus, Texto, Ayuda, Accion, Orden, idMenuPadre, MostrarEnPanel, idPermiso) VALUES
(1, 'Facturación', NULL, NULL, 1, NULL, 1, NULL),
(2, 'Clientes y productos', NULL, NULL, 2, NULL, 1, NULL),
(3, 'Caja y bancos', NULL, NULL, 3, NULL, 1, NULL),
(4, 'Administración', NULL, NULL, 4, NULL, 1, NULL),
(101, 'Facturas emitidas', 'Búsqueda y mantenimiento de las facturas emitidas.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucFacturasEmitidas</PAR>', 1, 1, 1, NULL),
(102, 'Facturas recibidas', 'Búsqueda y mantenimiento de las facturas recibidas y gastos.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucFacturasRecibidas</PAR>', 2, 1, 1, NULL),
(103, 'Cobro de varias facturas', 'Cobra de una vez las facturas pendientes marcadas de un cliente.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucPagoMultipleFacturas</PAR>', 3, 1, 1, NULL),
(104, 'Modelo 347', 'Clientes con más de 3.005,06 euros facturados en el año.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucModelo347</PAR>', 4, 1, 1, NULL),
(105, 'Peticiones Verifactu', 'Peticiones enviadas a Verifactu y sus respuestas.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucPeticionesVerifactu</PAR>', 5, 1, 1, NULL),
(106, 'Clientes y proveedores', 'Búsqueda y mantenimiento de clientes y proveedores.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucEntidades</PAR>', 1, 2, 1, NULL),
(107, 'Productos', 'Búsqueda y mantenimiento de productos y su stock.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucProductos</PAR>', 2, 2, 1, NULL),
(108, 'Almacenes', 'Mantenimiento de los almacenes.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucAlmacenes</PAR>', 3, 2, 1, NULL),
(109, 'Series de facturas', 'Mantenimiento de las series de facturación.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucSeriesFacturas</PAR>', 4, 2, 1, NULL),
(110, 'Fiestas', 'Días festivos.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucFiestas</PAR>', 5, 2, 1, NULL),
(111, 'Cajas', 'Cajas, sus movimientos y su cierre.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucCajas</PAR>', 1, 3, 1, NULL),
(112, 'Movimientos de caja', 'Búsqueda de movimientos de caja.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucMovimientosCaja</PAR>', 2, 3, 1, NULL),
(113, 'Traspaso entre cajas', 'Traspasa un importe de una caja a otra.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucTraspasoCaja</PAR>', 3, 3, 1, NULL),
(114, 'Extractos bancarios', 'Lectura y consulta de extractos bancarios (Norma 43).', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucExtractosBancarios</PAR>', 4, 3, 1, NULL),
(115, 'Conciliaciones bancarias', 'Conciliación de movimientos de caja con extractos bancarios.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucConciliacionesBancarias</PAR>', 5, 3, 1, NULL),
(116, 'Supervisión de movimientos', 'Marca como supervisados los movimientos de caja.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucConciliacionBancariaant</PAR>', 6, 3, 1, NULL),
(117, 'Usuarios', 'Mantenimiento de usuarios.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucUsuarios</PAR>', 1, 4, 1, NULL),
(118, 'Grupos de usuarios', 'Mantenimiento de grupos de usuarios.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucGruposUsuarios</PAR>', 2, 4, 1, NULL),
(119, 'Procesos', 'Ejecución y mantenimiento de procesos.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucProcesos</PAR>', 3, 4, 1, NULL),
(120, 'Configuración', 'Correos de la asesoría y cuenta de correo por defecto.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucConfiguracion</PAR>', 4, 4, 1, NULL),
(121, 'Correos', 'Correos enviados y pendientes de envío.', '<CLASE>lanveDex.FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>lanveDex.ucCorreos</PAR>', 5, 4, 1, NULL);
