-- Schema of the lanveDex database (MariaDB/MySQL): every table and view that bdFactu.tscFactu maps.
-- Tables follow the model that tscFactu builds from the entities; views at the end.

CREATE TABLE `bancos` (
    `Codigo` varchar(50) NOT NULL,
    `Nombre` varchar(200) NULL,
    `BIC` varchar(20) NULL,
    `Obsoleto` tinyint(1) NULL,
    CONSTRAINT `PK_bancos` PRIMARY KEY (`Codigo`)
);

CREATE TABLE `bancosorigen` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_bancosorigen` PRIMARY KEY (`id`)
);

CREATE TABLE `certificados` (
    `idCertificado` int NOT NULL AUTO_INCREMENT,
    `Codigo` varchar(50) NULL,
    `CIF` varchar(20) NULL,
    `Tipo` varchar(20) NULL,
    `Titulo` varchar(200) NULL,
    `CERT_ID` varchar(200) NULL,
    `FechaValidez` datetime(6) NULL,
    `FechaCreacion` datetime(6) NULL,
    `FechaCaducidad` datetime(6) NULL,
    `Observaciones` longtext NULL,
    `ContenedorClaves` longblob NULL,
    CONSTRAINT `PK_certificados` PRIMARY KEY (`idCertificado`)
);

CREATE TABLE `contadores` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_contadores` PRIMARY KEY (`id`)
);

CREATE TABLE `facturasrectificativasfacturas` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_facturasrectificativasfacturas` PRIMARY KEY (`id`)
);

CREATE TABLE `facturasrectificativasfacturasrecibidas` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_facturasrectificativasfacturasrecibidas` PRIMARY KEY (`id`)
);

CREATE TABLE `ficherosconfiguracion` (
    `idFicheroConfiguracion` int NOT NULL AUTO_INCREMENT,
    `idUsuario` int NULL,
    `Codigo` varchar(50) NULL,
    `Configuracion` longblob NULL,
    `Descripcion` varchar(200) NULL,
    CONSTRAINT `PK_ficherosconfiguracion` PRIMARY KEY (`idFicheroConfiguracion`)
);

CREATE TABLE `ficherosperdidos` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_ficherosperdidos` PRIMARY KEY (`id`)
);

CREATE TABLE `fiestas` (
    `idFiesta` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Fecha` date NOT NULL,
    CONSTRAINT `PK_fiestas` PRIMARY KEY (`idFiesta`)
);

CREATE TABLE `formaspago` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_formaspago` PRIMARY KEY (`id`)
);

CREATE TABLE `gruposenumeraciones` (
    `idGrupoEnumeracion` int NOT NULL AUTO_INCREMENT,
    `Grupo` varchar(200) NULL,
    `Descripcion` varchar(200) NULL,
    `Oculto` tinyint(1) NOT NULL,
    CONSTRAINT `PK_gruposenumeraciones` PRIMARY KEY (`idGrupoEnumeracion`)
);

CREATE TABLE `gruposusuarios` (
    `idGrupo` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    CONSTRAINT `PK_gruposusuarios` PRIMARY KEY (`idGrupo`)
);

CREATE TABLE `logs` (
    `idLog` int NOT NULL AUTO_INCREMENT,
    `Tabla` varchar(50) NULL,
    `Aplicacion` varchar(50) NULL,
    `id` int NOT NULL,
    `Usuario` varchar(50) NULL,
    `ip` varchar(50) NULL,
    `FechaHora` datetime(6) NULL,
    `Log` longtext NULL,
    `idConexion` int NULL,
    `idTimeStamp` double NULL,
    `Tipo` varchar(20) NULL,
    `idRelacionado` int NULL,
    `VersionPrograma` varchar(50) NULL,
    `SuperUsuario` tinyint(1) NULL,
    CONSTRAINT `PK_logs` PRIMARY KEY (`idLog`)
);

CREATE TABLE `movimientosfactura` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_movimientosfactura` PRIMARY KEY (`id`)
);

CREATE TABLE `permisos` (
    `idPermiso` int NOT NULL AUTO_INCREMENT,
    `CodigoPermiso` varchar(50) NULL,
    `Descripcion` varchar(200) NULL,
    CONSTRAINT `PK_permisos` PRIMARY KEY (`idPermiso`)
);

CREATE TABLE `peticionesverifactu` (
    `idPeticion` int NOT NULL AUTO_INCREMENT,
    `Peticion` longblob NULL,
    `FechaHoraPeticion` datetime(6) NOT NULL,
    `FechaHoraRespuesta` datetime(6) NULL,
    `Respuesta` longblob NULL,
    `CSV` varchar(50) NULL,
    `Estado` int NOT NULL,
    CONSTRAINT `PK_peticionesverifactu` PRIMARY KEY (`idPeticion`)
);

CREATE TABLE `presupuestosnumeroserie` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_presupuestosnumeroserie` PRIMARY KEY (`id`)
);

CREATE TABLE `provincias` (
    `CodigoProvincia` varchar(50) NOT NULL,
    `Nombre` varchar(200) NULL,
    CONSTRAINT `PK_provincias` PRIMARY KEY (`CodigoProvincia`)
);

CREATE TABLE `reparaciones` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_reparaciones` PRIMARY KEY (`id`)
);

CREATE TABLE `reparacionesdetalle` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_reparacionesdetalle` PRIMARY KEY (`id`)
);

CREATE TABLE `tiposiva` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_tiposiva` PRIMARY KEY (`id`)
);

CREATE TABLE `tiposretencion` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_tiposretencion` PRIMARY KEY (`id`)
);

CREATE TABLE `verifactu_coderrores` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_verifactu_coderrores` PRIMARY KEY (`id`)
);

CREATE TABLE `vf_peticionesverifactureestadoauxiliar` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_vf_peticionesverifactureestadoauxiliar` PRIMARY KEY (`id`)
);

CREATE TABLE `vf_peticionesverifacturereenviadas` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_vf_peticionesverifacturereenviadas` PRIMARY KEY (`id`)
);

CREATE TABLE `vf_programacionenviosverifactu` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_vf_programacionenviosverifactu` PRIMARY KEY (`id`)
);

CREATE TABLE `vf_verifactu_registroapps` (
    `id` int NOT NULL AUTO_INCREMENT,
    CONSTRAINT `PK_vf_verifactu_registroapps` PRIMARY KEY (`id`)
);

CREATE TABLE `enumeraciones` (
    `idEnumeracion` int NOT NULL AUTO_INCREMENT,
    `idGrupoEnumeracion` int NOT NULL,
    `Codigo` varchar(50) NULL,
    `Descripcion` varchar(200) NULL,
    `ValorAlfabetico1` varchar(50) NULL,
    `ValorAlfabetico2` varchar(50) NULL,
    `ValorNumerico1` double NULL,
    `ValorNumerico2` double NULL,
    `Orden` int NULL,
    `Oculto` tinyint(1) NOT NULL,
    `ValorAlfabetico3` varchar(50) NULL,
    `ValorAlfabetico4` varchar(50) NULL,
    `ValorAlfabeticoLargo` longtext NULL,
    `ValorNumerico3` double NULL,
    `ValorNumerico4` double NULL,
    `FechaBaja` datetime(6) NULL,
    `Fecha1` datetime(6) NULL,
    `Fecha2` datetime(6) NULL,
    `Fecha3` datetime(6) NULL,
    CONSTRAINT `PK_enumeraciones` PRIMARY KEY (`idEnumeracion`),
    CONSTRAINT `FK_enumeraciones_gruposenumeraciones_idGrupoEnumeracion` FOREIGN KEY (`idGrupoEnumeracion`) REFERENCES `gruposenumeraciones` (`idGrupoEnumeracion`) ON DELETE CASCADE
);

CREATE TABLE `autorizacionesgrupos` (
    `idAutorizaciongrupo` int NOT NULL AUTO_INCREMENT,
    `idGrupo` int NULL,
    `idPermiso` int NULL,
    `PermitirConsultas` tinyint(1) NOT NULL,
    `PermitirNuevos` tinyint(1) NOT NULL,
    `PermitirModificaciones` tinyint(1) NOT NULL,
    `PermitirEliminaciones` tinyint(1) NOT NULL,
    `PermitirImpresiones` tinyint(1) NOT NULL,
    `PermitirExportar` tinyint(1) NOT NULL,
    `OtrosPermisos` tinyint(1) NOT NULL,
    CONSTRAINT `PK_autorizacionesgrupos` PRIMARY KEY (`idAutorizaciongrupo`),
    CONSTRAINT `FK_autorizacionesgrupos_gruposusuarios_idGrupo` FOREIGN KEY (`idGrupo`) REFERENCES `gruposusuarios` (`idGrupo`),
    CONSTRAINT `FK_autorizacionesgrupos_permisos_idPermiso` FOREIGN KEY (`idPermiso`) REFERENCES `permisos` (`idPermiso`)
);

CREATE TABLE `menus` (
    `idMenus` int NOT NULL AUTO_INCREMENT,
    `Texto` varchar(200) NULL,
    `Ayuda` longtext NULL,
    `Accion` longtext NULL,
    `Orden` int NULL,
    `idMenuPadre` int NULL,
    `MostrarEnPanel` tinyint(1) NOT NULL,
    `idPermiso` int NULL,
    CONSTRAINT `PK_menus` PRIMARY KEY (`idMenus`),
    CONSTRAINT `FK_menus_permisos_idPermiso` FOREIGN KEY (`idPermiso`) REFERENCES `permisos` (`idPermiso`)
);

CREATE TABLE `municipios` (
    `CodigoMunicipio` varchar(50) NOT NULL,
    `CodigoProvincia` varchar(50) NULL,
    `Nombre` varchar(200) NULL,
    `DC` varchar(20) NULL,
    CONSTRAINT `PK_municipios` PRIMARY KEY (`CodigoMunicipio`),
    CONSTRAINT `FK_municipios_provincias_CodigoProvincia` FOREIGN KEY (`CodigoProvincia`) REFERENCES `provincias` (`CodigoProvincia`)
);

CREATE TABLE `ficheros` (
    `idFichero` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Fecha` datetime(6) NOT NULL,
    `idTipo` int NULL,
    `Observaciones` longtext NULL,
    `Fichero` longblob NULL,
    `NombreFichero` varchar(200) NULL,
    `idAplicacion` int NULL,
    CONSTRAINT `PK_ficheros` PRIMARY KEY (`idFichero`),
    CONSTRAINT `FK_ficheros_enumeraciones_idTipo` FOREIGN KEY (`idTipo`) REFERENCES `enumeraciones` (`idEnumeracion`)
);

CREATE TABLE `usuarios` (
    `idUsuario` int NOT NULL AUTO_INCREMENT,
    `Usuario` varchar(50) NULL,
    `Nombre` varchar(200) NULL,
    `SHA1Passwd` varchar(50) NULL,
    `idGrupo` int NULL,
    `idTema` int NULL,
    `FechaBaja` date NULL,
    `Escala` double NULL,
    CONSTRAINT `PK_usuarios` PRIMARY KEY (`idUsuario`),
    CONSTRAINT `FK_usuarios_enumeraciones_idTema` FOREIGN KEY (`idTema`) REFERENCES `enumeraciones` (`idEnumeracion`),
    CONSTRAINT `FK_usuarios_gruposusuarios_idGrupo` FOREIGN KEY (`idGrupo`) REFERENCES `gruposusuarios` (`idGrupo`)
);

CREATE TABLE `codigospostales` (
    `idCodigoPostal` int NOT NULL AUTO_INCREMENT,
    `CodigoPostal` varchar(50) NULL,
    `CodigoMunicipio` varchar(50) NULL,
    `DescripcionAdicional` varchar(200) NULL,
    CONSTRAINT `PK_codigospostales` PRIMARY KEY (`idCodigoPostal`),
    CONSTRAINT `FK_codigospostales_municipios_CodigoMunicipio` FOREIGN KEY (`CodigoMunicipio`) REFERENCES `municipios` (`CodigoMunicipio`)
);

CREATE TABLE `empresas` (
    `idEmpresa` int NOT NULL AUTO_INCREMENT,
    `RazonSocial` varchar(200) NULL,
    `FechaBaja` date NULL,
    `idLogo1` int NULL,
    `idLogo2` int NULL,
    `Domicilio` varchar(200) NULL,
    `Poblacion` varchar(200) NULL,
    `CIF` varchar(20) NULL,
    `DescAmpliadaEnFE` tinyint(1) NOT NULL,
    CONSTRAINT `PK_empresas` PRIMARY KEY (`idEmpresa`),
    CONSTRAINT `FK_empresas_ficheros_idLogo1` FOREIGN KEY (`idLogo1`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_empresas_ficheros_idLogo2` FOREIGN KEY (`idLogo2`) REFERENCES `ficheros` (`idFichero`)
);

CREATE TABLE `procesos` (
    `idProceso` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Accion` longtext NULL,
    `idTipo` int NULL,
    `idSubtipo` int NULL,
    `idPermiso` int NULL,
    `idFichero` int NULL,
    `Observaciones` longtext NULL,
    CONSTRAINT `PK_procesos` PRIMARY KEY (`idProceso`),
    CONSTRAINT `FK_procesos_enumeraciones_idSubtipo` FOREIGN KEY (`idSubtipo`) REFERENCES `enumeraciones` (`idEnumeracion`),
    CONSTRAINT `FK_procesos_enumeraciones_idTipo` FOREIGN KEY (`idTipo`) REFERENCES `enumeraciones` (`idEnumeracion`),
    CONSTRAINT `FK_procesos_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_procesos_permisos_idPermiso` FOREIGN KEY (`idPermiso`) REFERENCES `permisos` (`idPermiso`)
);

CREATE TABLE `autorizacionesusuarios` (
    `idAutorizaciones` int NOT NULL AUTO_INCREMENT,
    `idUsuario` int NULL,
    `idPermiso` int NOT NULL,
    `PermitirConsultas` tinyint(1) NOT NULL,
    `PermitirNuevos` tinyint(1) NOT NULL,
    `PermitirModificaciones` tinyint(1) NOT NULL,
    `PermitirEliminaciones` tinyint(1) NOT NULL,
    `PermitirImpresiones` tinyint(1) NOT NULL,
    `PermitirExportar` tinyint(1) NOT NULL,
    `OtrosPermisos` tinyint(1) NOT NULL,
    CONSTRAINT `PK_autorizacionesusuarios` PRIMARY KEY (`idAutorizaciones`),
    CONSTRAINT `FK_autorizacionesusuarios_permisos_idPermiso` FOREIGN KEY (`idPermiso`) REFERENCES `permisos` (`idPermiso`) ON DELETE CASCADE,
    CONSTRAINT `FK_autorizacionesusuarios_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `almacenes` (
    `idAlmacen` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Direccion` varchar(200) NULL,
    `CodigoPostal` varchar(50) NULL,
    `CodigoMunicipio` varchar(50) NULL,
    `Telefono1` varchar(20) NULL,
    `Email` varchar(50) NULL,
    `Encargados` varchar(200) NULL,
    `Tipo` int NOT NULL,
    `FechaBaja` date NULL,
    `idEmpresa` int NOT NULL,
    CONSTRAINT `PK_almacenes` PRIMARY KEY (`idAlmacen`),
    CONSTRAINT `FK_almacenes_empresas_idEmpresa` FOREIGN KEY (`idEmpresa`) REFERENCES `empresas` (`idEmpresa`) ON DELETE CASCADE,
    CONSTRAINT `FK_almacenes_municipios_CodigoMunicipio` FOREIGN KEY (`CodigoMunicipio`) REFERENCES `municipios` (`CodigoMunicipio`)
);

CREATE TABLE `cajas` (
    `idCaja` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Tipo` int NOT NULL,
    `idPermiso` int NULL,
    `IBAN` varchar(50) NULL,
    `FechaBaja` datetime(6) NULL,
    `SaldoAlCierre` double NOT NULL,
    `FechaCierre` datetime(6) NULL,
    `SufijoBancario` varchar(200) NULL,
    `idEmpresa` int NOT NULL,
    CONSTRAINT `PK_cajas` PRIMARY KEY (`idCaja`),
    CONSTRAINT `FK_cajas_empresas_idEmpresa` FOREIGN KEY (`idEmpresa`) REFERENCES `empresas` (`idEmpresa`) ON DELETE CASCADE,
    CONSTRAINT `FK_cajas_permisos_idPermiso` FOREIGN KEY (`idPermiso`) REFERENCES `permisos` (`idPermiso`)
);

CREATE TABLE `cuentascorreo` (
    `idCuenta` int NOT NULL AUTO_INCREMENT,
    `Codigo` varchar(50) NULL,
    `ServidorSMTP` varchar(200) NULL,
    `Remitente` varchar(200) NULL,
    `CuentaCorreo` varchar(200) NULL,
    `Password` varchar(200) NULL,
    `Puerto` int NULL,
    `SSL` tinyint(1) NOT NULL,
    `Deshabilitada` tinyint(1) NOT NULL,
    `ResponderA` varchar(200) NULL,
    `idEmpresa` int NULL,
    CONSTRAINT `PK_cuentascorreo` PRIMARY KEY (`idCuenta`),
    CONSTRAINT `FK_cuentascorreo_empresas_idEmpresa` FOREIGN KEY (`idEmpresa`) REFERENCES `empresas` (`idEmpresa`)
);

CREATE TABLE `entidades` (
    `idEntidad` int NOT NULL AUTO_INCREMENT,
    `DocumentoIdentidad` varchar(20) NULL,
    `RazonSocial` varchar(200) NULL,
    `Telefono1` varchar(20) NULL,
    `Telefono2` varchar(20) NULL,
    `Telefono3` varchar(20) NULL,
    `FAX` varchar(20) NULL,
    `Email` varchar(50) NULL,
    `IBAN` varchar(50) NULL,
    `idTipoPago` int NULL,
    `Observaciones` longtext NULL,
    `EsCliente` tinyint(1) NOT NULL,
    `EsProveedor` tinyint(1) NOT NULL,
    `PersonaContacto` varchar(200) NULL,
    `Descuento` double NOT NULL,
    `FechaAlta` date NULL,
    `FechaBaja` date NULL,
    `idUsuarioCreador` int NULL,
    `idUsuarioModificador` int NULL,
    `Codigo_Cliente_Ant` varchar(50) NULL,
    `Codigo_Proveedor_Ant` varchar(50) NULL,
    `Direccion` varchar(200) NULL,
    `CodigoPostal` varchar(50) NULL,
    `CodigoMunicipio` varchar(50) NULL,
    `idTipo` int NULL,
    `TipoImpresionAlbaranEntrega` int NOT NULL,
    `Email2` varchar(50) NULL,
    `idEmpresa` int NOT NULL,
    `idPais` int NULL,
    `TipoDocumentoIdentidad` int NOT NULL,
    CONSTRAINT `PK_entidades` PRIMARY KEY (`idEntidad`),
    CONSTRAINT `FK_entidades_empresas_idEmpresa` FOREIGN KEY (`idEmpresa`) REFERENCES `empresas` (`idEmpresa`) ON DELETE CASCADE,
    CONSTRAINT `FK_entidades_enumeraciones_idPais` FOREIGN KEY (`idPais`) REFERENCES `enumeraciones` (`idEnumeracion`),
    CONSTRAINT `FK_entidades_enumeraciones_idTipoPago` FOREIGN KEY (`idTipoPago`) REFERENCES `enumeraciones` (`idEnumeracion`),
    CONSTRAINT `FK_entidades_municipios_CodigoMunicipio` FOREIGN KEY (`CodigoMunicipio`) REFERENCES `municipios` (`CodigoMunicipio`),
    CONSTRAINT `FK_entidades_usuarios_idUsuarioCreador` FOREIGN KEY (`idUsuarioCreador`) REFERENCES `usuarios` (`idUsuario`),
    CONSTRAINT `FK_entidades_usuarios_idUsuarioModificador` FOREIGN KEY (`idUsuarioModificador`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `plantillas` (
    `idPlantilla` int NOT NULL AUTO_INCREMENT,
    `Codigo` varchar(50) NULL,
    `Descripcion` varchar(200) NULL,
    `idTipo` int NULL,
    `Observaciones` longtext NULL,
    `idGrupo` int NOT NULL,
    `Oculta` tinyint(1) NOT NULL,
    `TipoListado` tinyint(1) NOT NULL,
    `idPermiso` int NULL,
    `idFichero` int NULL,
    `Oculto` tinyint(1) NULL,
    `Orden` int NULL,
    `idEmpresa` int NULL,
    CONSTRAINT `PK_plantillas` PRIMARY KEY (`idPlantilla`),
    CONSTRAINT `FK_plantillas_empresas_idEmpresa` FOREIGN KEY (`idEmpresa`) REFERENCES `empresas` (`idEmpresa`),
    CONSTRAINT `FK_plantillas_enumeraciones_idGrupo` FOREIGN KEY (`idGrupo`) REFERENCES `enumeraciones` (`idEnumeracion`) ON DELETE CASCADE,
    CONSTRAINT `FK_plantillas_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_plantillas_permisos_idPermiso` FOREIGN KEY (`idPermiso`) REFERENCES `permisos` (`idPermiso`)
);

CREATE TABLE `productos` (
    `idProducto` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `FechaBaja` datetime(6) NULL,
    `PrecioVenta` double NOT NULL,
    `PrecioCosto` double NOT NULL,
    `idUsuarioCreador` int NULL,
    `idUsuarioModificador` int NULL,
    `Observaciones` longtext NULL,
    `FacturarComoVentaPorDefecto` tinyint(1) NULL,
    `Codigo` varchar(50) NULL,
    `idEmpresa` int NOT NULL,
    `Tipo` int NOT NULL,
    CONSTRAINT `PK_productos` PRIMARY KEY (`idProducto`),
    CONSTRAINT `FK_productos_empresas_idEmpresa` FOREIGN KEY (`idEmpresa`) REFERENCES `empresas` (`idEmpresa`) ON DELETE CASCADE,
    CONSTRAINT `FK_productos_usuarios_idUsuarioCreador` FOREIGN KEY (`idUsuarioCreador`) REFERENCES `usuarios` (`idUsuario`),
    CONSTRAINT `FK_productos_usuarios_idUsuarioModificador` FOREIGN KEY (`idUsuarioModificador`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `seriesfacturas` (
    `idSerieFactura` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `FechaBaja` date NULL,
    `Serie` varchar(20) NULL,
    `idEmpresa` int NOT NULL,
    `Tipo` int NOT NULL,
    `NumeroDigitos` int NOT NULL,
    `TipoVerifactu` int NOT NULL,
    `idSerieRectificativa` int NULL,
    `TranscendenciaTributaria` int NULL,
    `CalificacionOperacionesOExencion` int NULL,
    CONSTRAINT `PK_seriesfacturas` PRIMARY KEY (`idSerieFactura`),
    CONSTRAINT `FK_seriesfacturas_empresas_idEmpresa` FOREIGN KEY (`idEmpresa`) REFERENCES `empresas` (`idEmpresa`) ON DELETE CASCADE,
    CONSTRAINT `FK_seriesfacturas_seriesfacturas_idSerieRectificativa` FOREIGN KEY (`idSerieRectificativa`) REFERENCES `seriesfacturas` (`idSerieFactura`)
);

CREATE TABLE `conciliacionesbancarias` (
    `idConciliacion` int NOT NULL AUTO_INCREMENT,
    `FechaConciliacion` datetime(6) NOT NULL,
    `idUsuario` int NULL,
    `TotalMovimientosCaja` double NOT NULL,
    `TotalMovimientosBancarios` double NOT NULL,
    `FechaInicio` date NOT NULL,
    `FechaFin` date NOT NULL,
    `idCaja` int NOT NULL,
    CONSTRAINT `PK_conciliacionesbancarias` PRIMARY KEY (`idConciliacion`),
    CONSTRAINT `FK_conciliacionesbancarias_cajas_idCaja` FOREIGN KEY (`idCaja`) REFERENCES `cajas` (`idCaja`) ON DELETE CASCADE,
    CONSTRAINT `FK_conciliacionesbancarias_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `extractosbancarios` (
    `idExtracto` int NOT NULL AUTO_INCREMENT,
    `idCaja` int NOT NULL,
    `FechaInicial` date NOT NULL,
    `FechaFinal` date NOT NULL,
    `SaldoAnterior` double NOT NULL,
    `FechaLectura` datetime(6) NOT NULL,
    `idUsuario` int NOT NULL,
    `SaldoFinal` double NOT NULL,
    CONSTRAINT `PK_extractosbancarios` PRIMARY KEY (`idExtracto`),
    CONSTRAINT `FK_extractosbancarios_cajas_idCaja` FOREIGN KEY (`idCaja`) REFERENCES `cajas` (`idCaja`) ON DELETE CASCADE,
    CONSTRAINT `FK_extractosbancarios_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`) ON DELETE CASCADE
);

CREATE TABLE `correos` (
    `idcorreo` int NOT NULL AUTO_INCREMENT,
    `idcuenta` int NULL,
    `Remitente` varchar(200) NULL,
    `Destinatario` longtext NULL,
    `Copia` longtext NULL,
    `CopiaOculta` longtext NULL,
    `DireccionRespuesta` varchar(200) NULL,
    `Asunto` varchar(200) NULL,
    `Cuerpo` longtext NULL,
    `RutaFicheroAdjunto` longtext NULL,
    `idFicheroAdjunto` int NULL,
    `FechaCreacion` datetime(6) NULL,
    `FechaEnvio` datetime(6) NULL,
    `FechaUltimoIntento` datetime(6) NULL,
    `FechaAnulacion` datetime(6) NULL,
    `FechaAvisoError` datetime(6) NULL,
    `idAplicacion` int NULL,
    `CodigoAplicacion` varchar(50) NULL,
    `Reciclable` tinyint(1) NOT NULL,
    `idEntidad` int NULL,
    `MensajeError` longtext NULL,
    `idUsuario` int NULL,
    CONSTRAINT `PK_correos` PRIMARY KEY (`idcorreo`),
    CONSTRAINT `FK_correos_cuentascorreo_idcuenta` FOREIGN KEY (`idcuenta`) REFERENCES `cuentascorreo` (`idCuenta`),
    CONSTRAINT `FK_correos_entidades_idEntidad` FOREIGN KEY (`idEntidad`) REFERENCES `entidades` (`idEntidad`),
    CONSTRAINT `FK_correos_ficheros_idFicheroAdjunto` FOREIGN KEY (`idFicheroAdjunto`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_correos_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `eventos` (
    `idEvento` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `idEntidad` int NULL,
    `Telefono1` varchar(20) NULL,
    `Telefono2` varchar(20) NULL,
    `Email` varchar(50) NULL,
    `PersonaContacto` varchar(200) NULL,
    `FechaAlta` date NOT NULL,
    `FechaBaja` date NULL,
    `idUsuario` int NULL,
    `Direccion` varchar(200) NULL,
    `CodigoPostal` varchar(50) NULL,
    `CodigoMunicipio` varchar(50) NULL,
    `Observaciones` longtext NULL,
    CONSTRAINT `PK_eventos` PRIMARY KEY (`idEvento`),
    CONSTRAINT `FK_eventos_entidades_idEntidad` FOREIGN KEY (`idEntidad`) REFERENCES `entidades` (`idEntidad`),
    CONSTRAINT `FK_eventos_municipios_CodigoMunicipio` FOREIGN KEY (`CodigoMunicipio`) REFERENCES `municipios` (`CodigoMunicipio`),
    CONSTRAINT `FK_eventos_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `expedientesentidades` (
    `idExpediente` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Fecha` datetime(6) NULL,
    `idFichero` int NULL,
    `idEntidad` int NULL,
    `idUsuario` int NULL,
    `EsAdvertencia` tinyint(1) NOT NULL,
    CONSTRAINT `PK_expedientesentidades` PRIMARY KEY (`idExpediente`),
    CONSTRAINT `FK_expedientesentidades_entidades_idEntidad` FOREIGN KEY (`idEntidad`) REFERENCES `entidades` (`idEntidad`),
    CONSTRAINT `FK_expedientesentidades_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_expedientesentidades_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `facturasrecibidas` (
    `idFactura` int NOT NULL AUTO_INCREMENT,
    `NumeroFactura` varchar(200) NULL,
    `FechaFactura` date NOT NULL,
    `FechaRegistro` date NOT NULL,
    `idProveedor` int NOT NULL,
    `BaseImponibleExenta` double NOT NULL,
    `BaseImponible1` double NULL,
    `BaseImponible2` double NULL,
    `BaseImponible3` double NULL,
    `PorcentajeIVA1` double NULL,
    `PorcentajeIVA2` double NULL,
    `PorcentajeIVA3` double NULL,
    `TotalBaseImponible` double NOT NULL,
    `TotalIVA` double NOT NULL,
    `PorcentajeIRPF` double NOT NULL,
    `IRPF` double NOT NULL,
    `TotalFactura` double NOT NULL,
    `ImportePagado` double NOT NULL,
    `FechaPago` date NULL,
    `idUsuario` int NULL,
    `idDatosProveedorOriginal` int NULL,
    `idFichero` int NULL,
    `CuotaIVA1` double NULL,
    `CuotaIVA2` double NULL,
    `CuotaIVA3` double NULL,
    `Observaciones` longtext NULL,
    `NIF` varchar(20) NULL,
    `RazonSocial` varchar(200) NULL,
    `Direccion` varchar(200) NULL,
    `CodigoPostal` varchar(50) NULL,
    `CodigoMunicipio` varchar(50) NULL,
    `FechaEnvioAsesoria` datetime(6) NULL,
    `idCategoria` int NULL,
    CONSTRAINT `PK_facturasrecibidas` PRIMARY KEY (`idFactura`),
    CONSTRAINT `FK_facturasrecibidas_entidades_idProveedor` FOREIGN KEY (`idProveedor`) REFERENCES `entidades` (`idEntidad`) ON DELETE CASCADE,
    CONSTRAINT `FK_facturasrecibidas_enumeraciones_idCategoria` FOREIGN KEY (`idCategoria`) REFERENCES `enumeraciones` (`idEnumeracion`),
    CONSTRAINT `FK_facturasrecibidas_ficheros_idDatosProveedorOriginal` FOREIGN KEY (`idDatosProveedorOriginal`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_facturasrecibidas_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_facturasrecibidas_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `articulos` (
    `idArticulo` int NOT NULL AUTO_INCREMENT,
    `idProducto` int NULL,
    `CodigoArticulo` varchar(50) NULL,
    `NumeroSerie` varchar(200) NULL,
    `idProveedor` int NULL,
    `NumeroFraCompra` varchar(200) NULL,
    `FechaCompra` date NULL,
    `FechaFinGarantia` date NULL,
    `FechaBaja` date NULL,
    `Observaciones` longtext NULL,
    `PrecioCompra` double NULL,
    `idFichero` int NULL,
    `Averias` varchar(200) NULL,
    CONSTRAINT `PK_articulos` PRIMARY KEY (`idArticulo`),
    CONSTRAINT `FK_articulos_entidades_idProveedor` FOREIGN KEY (`idProveedor`) REFERENCES `entidades` (`idEntidad`),
    CONSTRAINT `FK_articulos_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_articulos_productos_idProducto` FOREIGN KEY (`idProducto`) REFERENCES `productos` (`idProducto`)
);

CREATE TABLE `stocks` (
    `idStock` int NOT NULL AUTO_INCREMENT,
    `idAlmacen` int NOT NULL,
    `idProducto` int NOT NULL,
    `Unidades` double NOT NULL,
    CONSTRAINT `PK_stocks` PRIMARY KEY (`idStock`),
    CONSTRAINT `FK_stocks_almacenes_idAlmacen` FOREIGN KEY (`idAlmacen`) REFERENCES `almacenes` (`idAlmacen`) ON DELETE CASCADE,
    CONSTRAINT `FK_stocks_productos_idProducto` FOREIGN KEY (`idProducto`) REFERENCES `productos` (`idProducto`) ON DELETE CASCADE
);

CREATE TABLE `movimientosbancarios` (
    `idMovimientoBancario` int NOT NULL AUTO_INCREMENT,
    `idExtractoBancario` int NOT NULL,
    `FechaOperacion` date NOT NULL,
    `FechaValor` date NOT NULL,
    `CodigoConcepto` varchar(50) NULL,
    `ConceptoPropio` varchar(200) NULL,
    `Importe` double NOT NULL,
    `NumeroDocumento` varchar(200) NULL,
    `ReferenciaBanco` varchar(200) NULL,
    `Detalle` longtext NULL,
    `idConciliacion` int NULL,
    CONSTRAINT `PK_movimientosbancarios` PRIMARY KEY (`idMovimientoBancario`),
    CONSTRAINT `FK_movimientosbancarios_conciliacionesbancarias_idConciliacion` FOREIGN KEY (`idConciliacion`) REFERENCES `conciliacionesbancarias` (`idConciliacion`),
    CONSTRAINT `FK_movimientosbancarios_extractosbancarios_idExtractoBancario` FOREIGN KEY (`idExtractoBancario`) REFERENCES `extractosbancarios` (`idExtracto`) ON DELETE CASCADE
);

CREATE TABLE `ficherosadjuntos` (
    `idFicheroAdjunto` int NOT NULL AUTO_INCREMENT,
    `idFichero` int NOT NULL,
    `idCorreo` int NOT NULL,
    CONSTRAINT `PK_ficherosadjuntos` PRIMARY KEY (`idFicheroAdjunto`),
    CONSTRAINT `FK_ficherosadjuntos_correos_idCorreo` FOREIGN KEY (`idCorreo`) REFERENCES `correos` (`idcorreo`) ON DELETE CASCADE,
    CONSTRAINT `FK_ficherosadjuntos_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`) ON DELETE CASCADE
);

CREATE TABLE `facturas` (
    `idFactura` int NOT NULL AUTO_INCREMENT,
    `NumeroFactura` varchar(200) NULL,
    `FechaFactura` date NOT NULL,
    `FechaEmision` datetime(6) NOT NULL,
    `idCliente` int NOT NULL,
    `BaseImponibleExenta` double NOT NULL,
    `BaseImponible1` double NULL,
    `BaseImponible2` double NULL,
    `BaseImponible3` double NULL,
    `PorcentajeIVA1` double NULL,
    `PorcentajeIVA2` double NULL,
    `PorcentajeIVA3` double NULL,
    `CuotaIVA1` double NULL,
    `CuotaIVA2` double NULL,
    `CuotaIVA3` double NULL,
    `TotalBaseImponible` double NOT NULL,
    `PorcentajeIRPF` double NOT NULL,
    `IRPF` double NOT NULL,
    `TotalIVA` double NOT NULL,
    `TotalFactura` double NOT NULL,
    `idUsuario` int NULL,
    `idDatosClienteOriginal` int NULL,
    `idSerieFactura` int NOT NULL,
    `Observaciones` longtext NULL,
    `ObservacionesAImprimir` longtext NULL,
    `idEvento` int NULL,
    `ImportePagado` double NOT NULL,
    `FechaPago` date NULL,
    `DocumentoIdentidad` varchar(20) NULL,
    `RazonSocial` varchar(200) NULL,
    `Direccion` varchar(200) NULL,
    `CodigoPostal` varchar(50) NULL,
    `CodigoMunicipio` varchar(50) NULL,
    `FechaEnvioAsesoria` datetime(6) NULL,
    `idFacturaRectificativa` int NULL,
    `idPais` int NULL,
    `TipoDocumentoIdentidad` int NOT NULL,
    CONSTRAINT `PK_facturas` PRIMARY KEY (`idFactura`),
    CONSTRAINT `FK_facturas_entidades_idCliente` FOREIGN KEY (`idCliente`) REFERENCES `entidades` (`idEntidad`) ON DELETE CASCADE,
    CONSTRAINT `FK_facturas_enumeraciones_idPais` FOREIGN KEY (`idPais`) REFERENCES `enumeraciones` (`idEnumeracion`),
    CONSTRAINT `FK_facturas_eventos_idEvento` FOREIGN KEY (`idEvento`) REFERENCES `eventos` (`idEvento`),
    CONSTRAINT `FK_facturas_facturas_idFacturaRectificativa` FOREIGN KEY (`idFacturaRectificativa`) REFERENCES `facturas` (`idFactura`),
    CONSTRAINT `FK_facturas_ficheros_idDatosClienteOriginal` FOREIGN KEY (`idDatosClienteOriginal`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_facturas_municipios_CodigoMunicipio` FOREIGN KEY (`CodigoMunicipio`) REFERENCES `municipios` (`CodigoMunicipio`),
    CONSTRAINT `FK_facturas_seriesfacturas_idSerieFactura` FOREIGN KEY (`idSerieFactura`) REFERENCES `seriesfacturas` (`idSerieFactura`) ON DELETE CASCADE,
    CONSTRAINT `FK_facturas_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `presupuestos` (
    `idPresupuesto` int NOT NULL AUTO_INCREMENT,
    `FechaPresupuesto` date NOT NULL,
    `FechaAceptacion` date NULL,
    `idCliente` int NOT NULL,
    `idEvento` int NULL,
    `ImporteBruto` double NOT NULL,
    `PorcentajeIVA` double NOT NULL,
    `IVA` double NOT NULL,
    `TotalPresupuesto` double NOT NULL,
    `idUsuario` int NULL,
    `idDatosClienteOriginal` int NULL,
    `Observaciones` longtext NULL,
    `FechaAceptacionPresupuesto` date NULL,
    `idPersonaContacto` int NULL,
    `Kilometros` double NOT NULL,
    `FechaInicioEvento` date NULL,
    `FechaFinEvento` date NULL,
    `FechaMontaje` date NULL,
    `FechaDesmontaje` date NULL,
    CONSTRAINT `PK_presupuestos` PRIMARY KEY (`idPresupuesto`),
    CONSTRAINT `FK_presupuestos_entidades_idCliente` FOREIGN KEY (`idCliente`) REFERENCES `entidades` (`idEntidad`) ON DELETE CASCADE,
    CONSTRAINT `FK_presupuestos_eventos_idEvento` FOREIGN KEY (`idEvento`) REFERENCES `eventos` (`idEvento`),
    CONSTRAINT `FK_presupuestos_ficheros_idDatosClienteOriginal` FOREIGN KEY (`idDatosClienteOriginal`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_presupuestos_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `detallesfacturasrecibidas` (
    `idDetalle` int NOT NULL AUTO_INCREMENT,
    `idFactura` int NOT NULL,
    `idProducto` int NOT NULL,
    `Cantidad` double NOT NULL,
    `Precio` double NOT NULL,
    `idTipoIva` int NOT NULL,
    `PorcentajeIVA` double NULL,
    `Observaciones` longtext NULL,
    CONSTRAINT `PK_detallesfacturasrecibidas` PRIMARY KEY (`idDetalle`),
    CONSTRAINT `FK_detallesfacturasrecibidas_enumeraciones_idTipoIva` FOREIGN KEY (`idTipoIva`) REFERENCES `enumeraciones` (`idEnumeracion`) ON DELETE CASCADE,
    CONSTRAINT `FK_detallesfacturasrecibidas_facturasrecibidas_idFactura` FOREIGN KEY (`idFactura`) REFERENCES `facturasrecibidas` (`idFactura`) ON DELETE CASCADE,
    CONSTRAINT `FK_detallesfacturasrecibidas_productos_idProducto` FOREIGN KEY (`idProducto`) REFERENCES `productos` (`idProducto`) ON DELETE CASCADE
);

CREATE TABLE `documentosfacturasrecibidas` (
    `idDocumento` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Fecha` datetime(6) NULL,
    `idFichero` int NULL,
    `idFactura` int NULL,
    `idUsuario` int NULL,
    `Tipo` int NOT NULL,
    CONSTRAINT `PK_documentosfacturasrecibidas` PRIMARY KEY (`idDocumento`),
    CONSTRAINT `FK_documentosfacturasrecibidas_facturasrecibidas_idFactura` FOREIGN KEY (`idFactura`) REFERENCES `facturasrecibidas` (`idFactura`),
    CONSTRAINT `FK_documentosfacturasrecibidas_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_documentosfacturasrecibidas_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `documentosfacturas` (
    `idDocumento` int NOT NULL AUTO_INCREMENT,
    `Descripcion` varchar(200) NULL,
    `Fecha` datetime(6) NULL,
    `idFichero` int NULL,
    `idFactura` int NULL,
    `idUsuario` int NULL,
    `Tipo` int NOT NULL,
    CONSTRAINT `PK_documentosfacturas` PRIMARY KEY (`idDocumento`),
    CONSTRAINT `FK_documentosfacturas_facturas_idFactura` FOREIGN KEY (`idFactura`) REFERENCES `facturas` (`idFactura`),
    CONSTRAINT `FK_documentosfacturas_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_documentosfacturas_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `movimientoscaja` (
    `idMovimiento` int NOT NULL AUTO_INCREMENT,
    `idCaja` int NOT NULL,
    `Importe` double NOT NULL,
    `idFactura` int NULL,
    `Fecha` datetime(6) NOT NULL,
    `FechaCreacion` datetime(6) NOT NULL,
    `idMovimientoCierre` int NULL,
    `idUsuario` int NULL,
    `FechaSupervision` datetime(6) NULL,
    `idUsuarioSupervisa` int NULL,
    `DocumentoPago` varchar(200) NULL,
    `Observaciones` longtext NULL,
    `NumeroRecibo` varchar(200) NULL,
    `Tipo` int NOT NULL,
    `idFacturaRecibida` int NULL,
    `SaldoAntesCierre` double NOT NULL,
    `idConciliacion` int NULL,
    `idFichero` int NULL,
    CONSTRAINT `PK_movimientoscaja` PRIMARY KEY (`idMovimiento`),
    CONSTRAINT `FK_movimientoscaja_cajas_idCaja` FOREIGN KEY (`idCaja`) REFERENCES `cajas` (`idCaja`) ON DELETE CASCADE,
    CONSTRAINT `FK_movimientoscaja_conciliacionesbancarias_idConciliacion` FOREIGN KEY (`idConciliacion`) REFERENCES `conciliacionesbancarias` (`idConciliacion`),
    CONSTRAINT `FK_movimientoscaja_facturas_idFactura` FOREIGN KEY (`idFactura`) REFERENCES `facturas` (`idFactura`),
    CONSTRAINT `FK_movimientoscaja_facturasrecibidas_idFacturaRecibida` FOREIGN KEY (`idFacturaRecibida`) REFERENCES `facturasrecibidas` (`idFactura`),
    CONSTRAINT `FK_movimientoscaja_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_movimientoscaja_movimientoscaja_idMovimientoCierre` FOREIGN KEY (`idMovimientoCierre`) REFERENCES `movimientoscaja` (`idMovimiento`),
    CONSTRAINT `FK_movimientoscaja_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`),
    CONSTRAINT `FK_movimientoscaja_usuarios_idUsuarioSupervisa` FOREIGN KEY (`idUsuarioSupervisa`) REFERENCES `usuarios` (`idUsuario`)
);

CREATE TABLE `registrosverifactu` (
    `idRegistro` int NOT NULL AUTO_INCREMENT,
    `idRespuestaVerifactu` int NULL,
    `Operacion` int NOT NULL,
    `TipoFactura` int NOT NULL,
    `FechaGeneracion` datetime(6) NOT NULL,
    `Estado` int NOT NULL,
    `idRegistroAnterior` int NULL,
    `Huella` longtext NULL,
    `FechaEncadenado` datetime(6) NULL,
    `ErrorVerifactu` longtext NULL,
    `idFactura` int NOT NULL,
    `OtrosDatos` longtext NULL,
    `idRegistroCorreccion` int NULL,
    `idBloque` int NOT NULL,
    CONSTRAINT `PK_registrosverifactu` PRIMARY KEY (`idRegistro`),
    CONSTRAINT `FK_registrosverifactu_facturas_idFactura` FOREIGN KEY (`idFactura`) REFERENCES `facturas` (`idFactura`) ON DELETE CASCADE,
    CONSTRAINT `FK_registrosverifactu_peticionesverifactu_idRespuestaVerifactu` FOREIGN KEY (`idRespuestaVerifactu`) REFERENCES `peticionesverifactu` (`idPeticion`),
    CONSTRAINT `FK_registrosverifactu_registrosverifactu_idRegistroAnterior` FOREIGN KEY (`idRegistroAnterior`) REFERENCES `registrosverifactu` (`idRegistro`),
    CONSTRAINT `FK_registrosverifactu_registrosverifactu_idRegistroCorreccion` FOREIGN KEY (`idRegistroCorreccion`) REFERENCES `registrosverifactu` (`idRegistro`)
);

CREATE TABLE `albaranes` (
    `idAlbaran` int NOT NULL AUTO_INCREMENT,
    `Fecha` date NOT NULL,
    `idPresupuesto` int NULL,
    `idValeTransporte` int NULL,
    `Tipo` int NOT NULL,
    `FechaCarga` datetime(6) NULL,
    `LugarCarga` varchar(200) NULL,
    `Cargadores` varchar(200) NULL,
    `FechaDescarga` datetime(6) NULL,
    `LugarDescarga` varchar(200) NULL,
    `Descargadores` varchar(200) NULL,
    `Peso` double NOT NULL,
    `Volumen` double NOT NULL,
    `PorcentajeTransporte` double NOT NULL,
    `CostoEstimadoTransporte` double NOT NULL,
    `idUsuario` int NOT NULL,
    `idAlmacenOrigen` int NULL,
    `CodigoPostalCarga` varchar(50) NULL,
    `CodigoMunicipioCarga` varchar(50) NULL,
    `CodigoPostalDescarga` varchar(50) NULL,
    `CodigoMunicipioDescarga` varchar(50) NULL,
    `Telefono1Carga` varchar(20) NULL,
    `Telefono2Carga` varchar(20) NULL,
    `EmailCarga` varchar(50) NULL,
    `Telefono1Descarga` varchar(20) NULL,
    `Telefono2Descarga` varchar(20) NULL,
    `EmailDescarga` varchar(50) NULL,
    `idAlmacenDestino` int NULL,
    `idEntidad` int NULL,
    `idEvento` int NULL,
    CONSTRAINT `PK_albaranes` PRIMARY KEY (`idAlbaran`),
    CONSTRAINT `FK_albaranes_almacenes_idAlmacenDestino` FOREIGN KEY (`idAlmacenDestino`) REFERENCES `almacenes` (`idAlmacen`),
    CONSTRAINT `FK_albaranes_almacenes_idAlmacenOrigen` FOREIGN KEY (`idAlmacenOrigen`) REFERENCES `almacenes` (`idAlmacen`),
    CONSTRAINT `FK_albaranes_entidades_idEntidad` FOREIGN KEY (`idEntidad`) REFERENCES `entidades` (`idEntidad`),
    CONSTRAINT `FK_albaranes_municipios_CodigoMunicipioCarga` FOREIGN KEY (`CodigoMunicipioCarga`) REFERENCES `municipios` (`CodigoMunicipio`),
    CONSTRAINT `FK_albaranes_municipios_CodigoMunicipioDescarga` FOREIGN KEY (`CodigoMunicipioDescarga`) REFERENCES `municipios` (`CodigoMunicipio`),
    CONSTRAINT `FK_albaranes_presupuestos_idPresupuesto` FOREIGN KEY (`idPresupuesto`) REFERENCES `presupuestos` (`idPresupuesto`),
    CONSTRAINT `FK_albaranes_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`) ON DELETE CASCADE
);

CREATE TABLE `detallepresupuesto` (
    `idDetallePresupuesto` int NOT NULL AUTO_INCREMENT,
    `idProducto` int NOT NULL,
    `idArticulo` int NULL,
    `Cantidad` double NOT NULL,
    `Precio` double NOT NULL,
    `idPresupuesto` int NOT NULL,
    `EsVenta` tinyint(1) NOT NULL,
    `Observaciones` longtext NULL,
    CONSTRAINT `PK_detallepresupuesto` PRIMARY KEY (`idDetallePresupuesto`),
    CONSTRAINT `FK_detallepresupuesto_articulos_idArticulo` FOREIGN KEY (`idArticulo`) REFERENCES `articulos` (`idArticulo`),
    CONSTRAINT `FK_detallepresupuesto_presupuestos_idPresupuesto` FOREIGN KEY (`idPresupuesto`) REFERENCES `presupuestos` (`idPresupuesto`) ON DELETE CASCADE,
    CONSTRAINT `FK_detallepresupuesto_productos_idProducto` FOREIGN KEY (`idProducto`) REFERENCES `productos` (`idProducto`) ON DELETE CASCADE
);

CREATE TABLE `documentospresupuestos` (
    `idDocumento` int NOT NULL AUTO_INCREMENT,
    `idPresupuesto` int NOT NULL,
    `idTipoDocumento` int NOT NULL,
    `idFichero` int NULL,
    `Fecha` datetime(6) NULL,
    `Descripcion` varchar(200) NULL,
    `idUsuario` int NOT NULL,
    CONSTRAINT `PK_documentospresupuestos` PRIMARY KEY (`idDocumento`),
    CONSTRAINT `FK_documentospresupuestos_enumeraciones_idTipoDocumento` FOREIGN KEY (`idTipoDocumento`) REFERENCES `enumeraciones` (`idEnumeracion`) ON DELETE CASCADE,
    CONSTRAINT `FK_documentospresupuestos_ficheros_idFichero` FOREIGN KEY (`idFichero`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_documentospresupuestos_presupuestos_idPresupuesto` FOREIGN KEY (`idPresupuesto`) REFERENCES `presupuestos` (`idPresupuesto`) ON DELETE CASCADE,
    CONSTRAINT `FK_documentospresupuestos_usuarios_idUsuario` FOREIGN KEY (`idUsuario`) REFERENCES `usuarios` (`idUsuario`) ON DELETE CASCADE
);

CREATE TABLE `detallesalbaranes` (
    `idDetalle` int NOT NULL AUTO_INCREMENT,
    `idProducto` int NOT NULL,
    `idArticulo` int NULL,
    `idAlbaran` int NOT NULL,
    `Cantidad` double NOT NULL,
    `Peso` double NOT NULL,
    `Volumen` double NOT NULL,
    `EsVenta` tinyint(1) NOT NULL,
    `IncluidoEnPresupuesto` tinyint(1) NOT NULL,
    CONSTRAINT `PK_detallesalbaranes` PRIMARY KEY (`idDetalle`),
    CONSTRAINT `FK_detallesalbaranes_albaranes_idAlbaran` FOREIGN KEY (`idAlbaran`) REFERENCES `albaranes` (`idAlbaran`) ON DELETE CASCADE,
    CONSTRAINT `FK_detallesalbaranes_articulos_idArticulo` FOREIGN KEY (`idArticulo`) REFERENCES `articulos` (`idArticulo`),
    CONSTRAINT `FK_detallesalbaranes_productos_idProducto` FOREIGN KEY (`idProducto`) REFERENCES `productos` (`idProducto`) ON DELETE CASCADE
);

CREATE TABLE `detallesfacturas` (
    `idDetalle` int NOT NULL AUTO_INCREMENT,
    `idFactura` int NOT NULL,
    `idProducto` int NOT NULL,
    `idDetallePresupuesto` int NULL,
    `Cantidad` double NOT NULL,
    `Precio` double NOT NULL,
    `EsVenta` tinyint(1) NOT NULL,
    `Observaciones` longtext NULL,
    `idTipoIVA` int NOT NULL,
    `PorcentajeIVA` double NULL,
    `idDetalleRTF` int NULL,
    CONSTRAINT `PK_detallesfacturas` PRIMARY KEY (`idDetalle`),
    CONSTRAINT `FK_detallesfacturas_detallepresupuesto_idDetallePresupuesto` FOREIGN KEY (`idDetallePresupuesto`) REFERENCES `detallepresupuesto` (`idDetallePresupuesto`),
    CONSTRAINT `FK_detallesfacturas_enumeraciones_idTipoIVA` FOREIGN KEY (`idTipoIVA`) REFERENCES `enumeraciones` (`idEnumeracion`) ON DELETE CASCADE,
    CONSTRAINT `FK_detallesfacturas_facturas_idFactura` FOREIGN KEY (`idFactura`) REFERENCES `facturas` (`idFactura`) ON DELETE CASCADE,
    CONSTRAINT `FK_detallesfacturas_ficheros_idDetalleRTF` FOREIGN KEY (`idDetalleRTF`) REFERENCES `ficheros` (`idFichero`),
    CONSTRAINT `FK_detallesfacturas_productos_idProducto` FOREIGN KEY (`idProducto`) REFERENCES `productos` (`idProducto`) ON DELETE CASCADE
);

CREATE INDEX `IX_albaranes_CodigoMunicipioCarga` ON `albaranes` (`CodigoMunicipioCarga`);

CREATE INDEX `IX_albaranes_CodigoMunicipioDescarga` ON `albaranes` (`CodigoMunicipioDescarga`);

CREATE INDEX `IX_albaranes_idAlmacenDestino` ON `albaranes` (`idAlmacenDestino`);

CREATE INDEX `IX_albaranes_idAlmacenOrigen` ON `albaranes` (`idAlmacenOrigen`);

CREATE INDEX `IX_albaranes_idEntidad` ON `albaranes` (`idEntidad`);

CREATE INDEX `IX_albaranes_idPresupuesto` ON `albaranes` (`idPresupuesto`);

CREATE INDEX `IX_albaranes_idUsuario` ON `albaranes` (`idUsuario`);

CREATE INDEX `IX_almacenes_CodigoMunicipio` ON `almacenes` (`CodigoMunicipio`);

CREATE INDEX `IX_almacenes_idEmpresa` ON `almacenes` (`idEmpresa`);

CREATE INDEX `IX_articulos_idFichero` ON `articulos` (`idFichero`);

CREATE INDEX `IX_articulos_idProducto` ON `articulos` (`idProducto`);

CREATE INDEX `IX_articulos_idProveedor` ON `articulos` (`idProveedor`);

CREATE INDEX `IX_autorizacionesgrupos_idGrupo` ON `autorizacionesgrupos` (`idGrupo`);

CREATE INDEX `IX_autorizacionesgrupos_idPermiso` ON `autorizacionesgrupos` (`idPermiso`);

CREATE INDEX `IX_autorizacionesusuarios_idPermiso` ON `autorizacionesusuarios` (`idPermiso`);

CREATE INDEX `IX_autorizacionesusuarios_idUsuario` ON `autorizacionesusuarios` (`idUsuario`);

CREATE INDEX `IX_cajas_idEmpresa` ON `cajas` (`idEmpresa`);

CREATE INDEX `IX_cajas_idPermiso` ON `cajas` (`idPermiso`);

CREATE INDEX `IX_codigospostales_CodigoMunicipio` ON `codigospostales` (`CodigoMunicipio`);

CREATE INDEX `IX_conciliacionesbancarias_idCaja` ON `conciliacionesbancarias` (`idCaja`);

CREATE INDEX `IX_conciliacionesbancarias_idUsuario` ON `conciliacionesbancarias` (`idUsuario`);

CREATE INDEX `IX_correos_idcuenta` ON `correos` (`idcuenta`);

CREATE INDEX `IX_correos_idEntidad` ON `correos` (`idEntidad`);

CREATE INDEX `IX_correos_idFicheroAdjunto` ON `correos` (`idFicheroAdjunto`);

CREATE INDEX `IX_correos_idUsuario` ON `correos` (`idUsuario`);

CREATE INDEX `IX_cuentascorreo_idEmpresa` ON `cuentascorreo` (`idEmpresa`);

CREATE INDEX `IX_detallepresupuesto_idArticulo` ON `detallepresupuesto` (`idArticulo`);

CREATE INDEX `IX_detallepresupuesto_idPresupuesto` ON `detallepresupuesto` (`idPresupuesto`);

CREATE INDEX `IX_detallepresupuesto_idProducto` ON `detallepresupuesto` (`idProducto`);

CREATE INDEX `IX_detallesalbaranes_idAlbaran` ON `detallesalbaranes` (`idAlbaran`);

CREATE INDEX `IX_detallesalbaranes_idArticulo` ON `detallesalbaranes` (`idArticulo`);

CREATE INDEX `IX_detallesalbaranes_idProducto` ON `detallesalbaranes` (`idProducto`);

CREATE INDEX `IX_detallesfacturas_idDetallePresupuesto` ON `detallesfacturas` (`idDetallePresupuesto`);

CREATE INDEX `IX_detallesfacturas_idDetalleRTF` ON `detallesfacturas` (`idDetalleRTF`);

CREATE INDEX `IX_detallesfacturas_idFactura` ON `detallesfacturas` (`idFactura`);

CREATE INDEX `IX_detallesfacturas_idProducto` ON `detallesfacturas` (`idProducto`);

CREATE INDEX `IX_detallesfacturas_idTipoIVA` ON `detallesfacturas` (`idTipoIVA`);

CREATE INDEX `IX_detallesfacturasrecibidas_idFactura` ON `detallesfacturasrecibidas` (`idFactura`);

CREATE INDEX `IX_detallesfacturasrecibidas_idProducto` ON `detallesfacturasrecibidas` (`idProducto`);

CREATE INDEX `IX_detallesfacturasrecibidas_idTipoIva` ON `detallesfacturasrecibidas` (`idTipoIva`);

CREATE INDEX `IX_documentosfacturas_idFactura` ON `documentosfacturas` (`idFactura`);

CREATE INDEX `IX_documentosfacturas_idFichero` ON `documentosfacturas` (`idFichero`);

CREATE INDEX `IX_documentosfacturas_idUsuario` ON `documentosfacturas` (`idUsuario`);

CREATE INDEX `IX_documentosfacturasrecibidas_idFactura` ON `documentosfacturasrecibidas` (`idFactura`);

CREATE INDEX `IX_documentosfacturasrecibidas_idFichero` ON `documentosfacturasrecibidas` (`idFichero`);

CREATE INDEX `IX_documentosfacturasrecibidas_idUsuario` ON `documentosfacturasrecibidas` (`idUsuario`);

CREATE INDEX `IX_documentospresupuestos_idFichero` ON `documentospresupuestos` (`idFichero`);

CREATE INDEX `IX_documentospresupuestos_idPresupuesto` ON `documentospresupuestos` (`idPresupuesto`);

CREATE INDEX `IX_documentospresupuestos_idTipoDocumento` ON `documentospresupuestos` (`idTipoDocumento`);

CREATE INDEX `IX_documentospresupuestos_idUsuario` ON `documentospresupuestos` (`idUsuario`);

CREATE INDEX `IX_empresas_idLogo1` ON `empresas` (`idLogo1`);

CREATE INDEX `IX_empresas_idLogo2` ON `empresas` (`idLogo2`);

CREATE INDEX `IX_entidades_CodigoMunicipio` ON `entidades` (`CodigoMunicipio`);

CREATE INDEX `IX_entidades_idEmpresa` ON `entidades` (`idEmpresa`);

CREATE INDEX `IX_entidades_idPais` ON `entidades` (`idPais`);

CREATE INDEX `IX_entidades_idTipoPago` ON `entidades` (`idTipoPago`);

CREATE INDEX `IX_entidades_idUsuarioCreador` ON `entidades` (`idUsuarioCreador`);

CREATE INDEX `IX_entidades_idUsuarioModificador` ON `entidades` (`idUsuarioModificador`);

CREATE INDEX `IX_enumeraciones_idGrupoEnumeracion` ON `enumeraciones` (`idGrupoEnumeracion`);

CREATE INDEX `IX_eventos_CodigoMunicipio` ON `eventos` (`CodigoMunicipio`);

CREATE INDEX `IX_eventos_idEntidad` ON `eventos` (`idEntidad`);

CREATE INDEX `IX_eventos_idUsuario` ON `eventos` (`idUsuario`);

CREATE INDEX `IX_expedientesentidades_idEntidad` ON `expedientesentidades` (`idEntidad`);

CREATE INDEX `IX_expedientesentidades_idFichero` ON `expedientesentidades` (`idFichero`);

CREATE INDEX `IX_expedientesentidades_idUsuario` ON `expedientesentidades` (`idUsuario`);

CREATE INDEX `IX_extractosbancarios_idCaja` ON `extractosbancarios` (`idCaja`);

CREATE INDEX `IX_extractosbancarios_idUsuario` ON `extractosbancarios` (`idUsuario`);

CREATE INDEX `IX_facturas_CodigoMunicipio` ON `facturas` (`CodigoMunicipio`);

CREATE INDEX `IX_facturas_idCliente` ON `facturas` (`idCliente`);

CREATE INDEX `IX_facturas_idDatosClienteOriginal` ON `facturas` (`idDatosClienteOriginal`);

CREATE INDEX `IX_facturas_idEvento` ON `facturas` (`idEvento`);

CREATE INDEX `IX_facturas_idFacturaRectificativa` ON `facturas` (`idFacturaRectificativa`);

CREATE INDEX `IX_facturas_idPais` ON `facturas` (`idPais`);

CREATE INDEX `IX_facturas_idSerieFactura` ON `facturas` (`idSerieFactura`);

CREATE INDEX `IX_facturas_idUsuario` ON `facturas` (`idUsuario`);

CREATE INDEX `IX_facturasrecibidas_idCategoria` ON `facturasrecibidas` (`idCategoria`);

CREATE INDEX `IX_facturasrecibidas_idDatosProveedorOriginal` ON `facturasrecibidas` (`idDatosProveedorOriginal`);

CREATE INDEX `IX_facturasrecibidas_idFichero` ON `facturasrecibidas` (`idFichero`);

CREATE INDEX `IX_facturasrecibidas_idProveedor` ON `facturasrecibidas` (`idProveedor`);

CREATE INDEX `IX_facturasrecibidas_idUsuario` ON `facturasrecibidas` (`idUsuario`);

CREATE INDEX `IX_ficheros_idTipo` ON `ficheros` (`idTipo`);

CREATE INDEX `IX_ficherosadjuntos_idCorreo` ON `ficherosadjuntos` (`idCorreo`);

CREATE INDEX `IX_ficherosadjuntos_idFichero` ON `ficherosadjuntos` (`idFichero`);

CREATE INDEX `IX_menus_idPermiso` ON `menus` (`idPermiso`);

CREATE INDEX `IX_movimientosbancarios_idConciliacion` ON `movimientosbancarios` (`idConciliacion`);

CREATE INDEX `IX_movimientosbancarios_idExtractoBancario` ON `movimientosbancarios` (`idExtractoBancario`);

CREATE INDEX `IX_movimientoscaja_idCaja` ON `movimientoscaja` (`idCaja`);

CREATE INDEX `IX_movimientoscaja_idConciliacion` ON `movimientoscaja` (`idConciliacion`);

CREATE INDEX `IX_movimientoscaja_idFactura` ON `movimientoscaja` (`idFactura`);

CREATE INDEX `IX_movimientoscaja_idFacturaRecibida` ON `movimientoscaja` (`idFacturaRecibida`);

CREATE INDEX `IX_movimientoscaja_idFichero` ON `movimientoscaja` (`idFichero`);

CREATE INDEX `IX_movimientoscaja_idMovimientoCierre` ON `movimientoscaja` (`idMovimientoCierre`);

CREATE INDEX `IX_movimientoscaja_idUsuario` ON `movimientoscaja` (`idUsuario`);

CREATE INDEX `IX_movimientoscaja_idUsuarioSupervisa` ON `movimientoscaja` (`idUsuarioSupervisa`);

CREATE INDEX `IX_municipios_CodigoProvincia` ON `municipios` (`CodigoProvincia`);

CREATE INDEX `IX_plantillas_idEmpresa` ON `plantillas` (`idEmpresa`);

CREATE INDEX `IX_plantillas_idFichero` ON `plantillas` (`idFichero`);

CREATE INDEX `IX_plantillas_idGrupo` ON `plantillas` (`idGrupo`);

CREATE INDEX `IX_plantillas_idPermiso` ON `plantillas` (`idPermiso`);

CREATE INDEX `IX_presupuestos_idCliente` ON `presupuestos` (`idCliente`);

CREATE INDEX `IX_presupuestos_idDatosClienteOriginal` ON `presupuestos` (`idDatosClienteOriginal`);

CREATE INDEX `IX_presupuestos_idEvento` ON `presupuestos` (`idEvento`);

CREATE INDEX `IX_presupuestos_idUsuario` ON `presupuestos` (`idUsuario`);

CREATE INDEX `IX_procesos_idFichero` ON `procesos` (`idFichero`);

CREATE INDEX `IX_procesos_idPermiso` ON `procesos` (`idPermiso`);

CREATE INDEX `IX_procesos_idSubtipo` ON `procesos` (`idSubtipo`);

CREATE INDEX `IX_procesos_idTipo` ON `procesos` (`idTipo`);

CREATE INDEX `IX_productos_idEmpresa` ON `productos` (`idEmpresa`);

CREATE INDEX `IX_productos_idUsuarioCreador` ON `productos` (`idUsuarioCreador`);

CREATE INDEX `IX_productos_idUsuarioModificador` ON `productos` (`idUsuarioModificador`);

CREATE INDEX `IX_registrosverifactu_idFactura` ON `registrosverifactu` (`idFactura`);

CREATE UNIQUE INDEX `IX_registrosverifactu_idRegistroAnterior` ON `registrosverifactu` (`idRegistroAnterior`);

CREATE UNIQUE INDEX `IX_registrosverifactu_idRegistroCorreccion` ON `registrosverifactu` (`idRegistroCorreccion`);

CREATE INDEX `IX_registrosverifactu_idRespuestaVerifactu` ON `registrosverifactu` (`idRespuestaVerifactu`);

CREATE INDEX `IX_seriesfacturas_idEmpresa` ON `seriesfacturas` (`idEmpresa`);

CREATE INDEX `IX_seriesfacturas_idSerieRectificativa` ON `seriesfacturas` (`idSerieRectificativa`);

CREATE INDEX `IX_stocks_idAlmacen` ON `stocks` (`idAlmacen`);

CREATE INDEX `IX_stocks_idProducto` ON `stocks` (`idProducto`);

CREATE INDEX `IX_usuarios_idGrupo` ON `usuarios` (`idGrupo`);

CREATE INDEX `IX_usuarios_idTema` ON `usuarios` (`idTema`);

CREATE VIEW `vf_ficherosreducidos` AS
SELECT `idFichero`, `idTipo`, `Fecha`, `Descripcion`, `NombreFichero` FROM `ficheros`;

CREATE VIEW `vf_peticionesverifactureducidas` AS
SELECT `idPeticion`, `FechaHoraPeticion`, `FechaHoraRespuesta`, `CSV`, `Estado` FROM `peticionesverifactu`;

CREATE VIEW `v_albaranesextendidos` AS
SELECT a.*, ev.`Descripcion` AS `DescripcionEvento`, ev.`Telefono1` AS `Telefono1Evento`, ev.`Telefono2` AS `Telefono2Evento`,
  ev.`PersonaContacto` AS `PersonaContactoEvento`, ev.`Direccion` AS `DireccionEvento`, ev.`CodigoPostal` AS `CodigoPostalEvento`,
  ev.`CodigoMunicipio` AS `CodigoMunicipioEvento`, ev.`Observaciones` AS `ObservacionesEvento`, en.`DocumentoIdentidad` AS `NIF`,
  en.`RazonSocial`, en.`Telefono1`, en.`Telefono2`, en.`Email`, u.`Usuario` AS `CodigoUsuario`, u.`Nombre` AS `Usuario`
FROM `albaranes` a
LEFT JOIN `eventos` ev ON ev.`idEvento` = a.`idEvento`
LEFT JOIN `entidades` en ON en.`idEntidad` = a.`idEntidad`
LEFT JOIN `usuarios` u ON u.`idUsuario` = a.`idUsuario`;
