-- Reference rows that the program reads by code, one company and the user USUARIOADMIN
-- (password "lanvedex"; the login stores SHA1 of "GarsaNor." + password, UTF-16LE, in hex).

INSERT INTO gruposenumeraciones (idGrupoEnumeracion, Grupo, Descripcion, Oculto) VALUES
 (1, 'PAIS', 'PAÍSES', 0), (2, 'TFVF', 'TIPOS DE FACTURA VERIFACTU', 0), (3, 'PIVA', 'TIPOS DE IVA', 0),
 (4, 'TTVF', 'TRASCENDENCIA TRIBUTARIA VERIFACTU', 0), (5, 'TIPPROC', 'TIPOS DE PROCESO', 0), (6, 'TIPP', 'TIPOS DE PAGO', 0),
 (7, 'TIPDIR', 'TIPOS DE DIRECCIÓN', 0), (8, 'TEMAS', 'TEMAS', 0), (9, 'COOEVF', 'CALIFICACIÓN DE OPERACIONES VERIFACTU', 0),
 (10, 'CATFR', 'CATEGORÍAS DE FACTURAS RECIBIDAS', 0), (11, 'TIPFIC', 'TIPOS DE FICHERO', 1), (12, 'CONF', 'CONFIGURACIÓN', 1),
 (13, 'VF', 'CONFIGURACIÓN VERIFACTU', 1);

INSERT INTO enumeraciones (idGrupoEnumeracion, Codigo, Descripcion, ValorAlfabetico1, ValorAlfabeticoLargo, ValorNumerico1, ValorNumerico2, ValorNumerico4, Fecha1, Oculto) VALUES
 (1, 'PAIS.ES', 'ESPAÑA', 'ES', 'ESPAÑA', NULL, NULL, NULL, NULL, 0),
 (1, 'PAIS.PT', 'PORTUGAL', 'PT', 'PORTUGAL', NULL, NULL, NULL, NULL, 0),
 (1, 'PAIS.FR', 'FRANCIA', 'FR', 'FRANCIA', NULL, NULL, NULL, NULL, 0),
 (2, 'TFVF.F1', 'F1 - Factura', 'F1', NULL, 1, NULL, NULL, NULL, 0),
 (2, 'TFVF.F2', 'F2 - Factura simplificada', 'F2', NULL, 2, NULL, NULL, NULL, 0),
 (2, 'TFVF.R1', 'R1 - Rectificativa', 'R1', NULL, 3, NULL, NULL, NULL, 0),
 (2, 'TFVF.R5', 'R5 - Rectificativa de simplificada', 'R5', NULL, 4, NULL, NULL, NULL, 0),
 (3, 'PIVA.21', 'IVA GENERAL 21%', NULL, NULL, 21, 1, NULL, NULL, 0),
 (3, 'PIVA.10', 'IVA REDUCIDO 10%', NULL, NULL, 10, 2, NULL, NULL, 0),
 (3, 'PIVA.4', 'IVA SUPERREDUCIDO 4%', NULL, NULL, 4, 3, NULL, NULL, 0),
 (3, 'PIVA.0', 'EXENTO', NULL, NULL, 0, 4, NULL, NULL, 0),
 (4, 'TTVF.01', 'Operación de régimen general', '01', NULL, 1, NULL, NULL, NULL, 0),
 (5, 'TIPPROC.RUTINA', 'RUTINA', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (6, 'TIPP.CONTADO', 'CONTADO', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (6, 'TIPP.TRANSF', 'TRANSFERENCIA', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (7, 'TIPDIR.FISCAL', 'FISCAL', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (8, 'TEMAS.OFFICE', 'OFFICE 2019 COLORFUL', 'Office2019Colorful', NULL, NULL, NULL, NULL, NULL, 0),
 (9, 'COOEVF.S1', 'Operación sujeta y no exenta', 'S1', NULL, 1, NULL, NULL, NULL, 0),
 (10, 'CATFR.GENERAL', 'GASTOS GENERALES', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (11, 'TIPFIC.ADJCOR', 'ADJUNTO DE CORREO', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (11, 'TIPFIC.EXPENT', 'EXPEDIENTE DE ENTIDAD', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (11, 'TIPFIC.RUTINA', 'RUTINA', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (11, 'TIPFIC.MC', 'DOCUMENTO DE MOVIMIENTO DE CAJA', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (11, 'TIPFIC.LOGO', 'LOGOTIPO', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (12, 'PIVA.DEFECTO', 'IVA POR DEFECTO', NULL, NULL, 21, NULL, NULL, NULL, 0),
 (12, 'CONF.EMAILASESORIA', 'CORREO DE LA ASESORÍA', NULL, 'asesoria@lanvedex.example', NULL, NULL, NULL, NULL, 0),
 (12, 'CONF.EMAILCOPIAOCULTA', 'COPIA OCULTA DE LOS CORREOS', NULL, 'copias@lanvedex.example', NULL, NULL, NULL, NULL, 0),
 (13, 'VF.CONF', 'ENVÍO VERIFACTU (Fecha2: paralizado por error)', NULL, NULL, NULL, NULL, NULL, NULL, 0),
 (13, 'VF.SI-2025', 'SISTEMA INFORMÁTICO (ValorNumerico4 > 0: producción)', NULL, NULL, NULL, NULL, 0, '2025-01-01', 0);

INSERT INTO ficheros (idFichero, Descripcion, Fecha, idTipo, Fichero, NombreFichero) VALUES
 (1, 'LOGO EMPRESA', '2025-01-01', (SELECT idEnumeracion FROM enumeraciones WHERE Codigo = 'TIPFIC.LOGO'),
  UNHEX('89504E470D0A1A0A0000000D49484452000000010000000108060000001F15C4890000000B49444154789C6360000200000500017A5EAB3F0000000049454E44AE426082'), 'logo.png');

INSERT INTO empresas (idEmpresa, RazonSocial, Domicilio, Poblacion, CIF, DescAmpliadaEnFE, idLogo1) VALUES
 (1, 'EMPRESA DE PRUEBAS S.L.', 'CALLE MAYOR 1', '28001 MADRID', 'B00000000', 0, 1);

INSERT INTO ficherosconfiguracion (Codigo, Descripcion, Configuracion) VALUES
 ('LOGO', 'LOGOTIPO DE LOS INFORMES', (SELECT Fichero FROM ficheros WHERE idFichero = 1));

INSERT INTO gruposusuarios (idGrupo, Descripcion) VALUES (1, 'SUPERADMINISTRADORES'), (2, 'ADMINISTRATIVOS');

INSERT INTO usuarios (idUsuario, Usuario, Nombre, SHA1Passwd, idGrupo) VALUES
 (1, 'USUARIOADMIN', 'ADMINISTRADOR', UPPER(SHA1(CONVERT('GarsaNor.lanvedex' USING utf16le))), 1);

INSERT INTO permisos (CodigoPermiso, Descripcion) VALUES
 ('AP.', 'GENERAL'), ('AP.ADMINISTRADOR', 'ADMINISTRADOR'), ('AP.ADMINISTRADORES', 'ADMINISTRADORES'),
 ('AP.ADMINISTRATIVOS', 'ADMINISTRATIVOS'), ('AP.SUPERADMINISTRATIVOS', 'SUPERADMINISTRATIVOS'), ('AP.USUARIOS', 'USUARIOS');

-- Mail accounts: the queue is sent by a dispatcher outside the program; they point at this machine.
INSERT INTO cuentascorreo (Codigo, ServidorSMTP, Remitente, CuentaCorreo, Password, Puerto, `SSL`, Deshabilitada, ResponderA, idEmpresa) VALUES
 ('DEFECTO', '127.0.0.1', 'facturacion@lanvedex.example', 'facturacion@lanvedex.example', '', 25, 0, 0, 'facturacion@lanvedex.example', 1),
 ('M3SOFT', '127.0.0.1', 'errores@lanvedex.example', 'errores@lanvedex.example', '', 25, 0, 0, 'errores@lanvedex.example', NULL);
