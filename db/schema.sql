-- Tablas de la base de datos de modVentas (MariaDB). Cada clase de modEntities es una tabla con su
-- nombre en minúsculas; sus propiedades simples son las columnas; id es la clave. Una entidad que
-- hereda de otra (cliente, usuario de entidad) tiene en su tabla sus columnas propias y el mismo id.
-- entidades
CREATE TABLE `afip_tablas` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `tabla` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `codigo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `banco` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `banco_conciliacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `libro_diario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`libro_diario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `banco_sucursal_cuenta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `proveedor_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`),
  KEY (`proveedor_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `billete` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `denominacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `nro_serie` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`moneda_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `billete_movimiento` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `billete_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`billete_id`),
  KEY (`proceso_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cai` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha` DATETIME NULL,
  `notificar` VARCHAR(255) NULL,
  `nro` VARCHAR(255) NULL,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cai_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cai_id` INT NOT NULL DEFAULT 0,
  `cantidad_autorizada` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nro_desde` INT NOT NULL DEFAULT 0,
  `pto_vta_id` INT NOT NULL DEFAULT 0,
  `tipo_comprobante` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cai_id`),
  KEY (`pto_vta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `caja` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `fecha_baja` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `caja_operacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caja_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `apertura` DATETIME NULL,
  `cierre` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caja_id`),
  KEY (`usuario_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `caja_pto_vta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caja_id` INT NOT NULL DEFAULT 0,
  `pto_vta_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caja_id`),
  KEY (`pto_vta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `calendario_producto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha` DATETIME NULL,
  `menu_plato_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`menu_plato_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `caracteristica` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `activo` TINYINT(1) NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `recordatorio` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `carrito` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fechahora` DATETIME NULL,
  `nro_comprobante` VARCHAR(255) NULL,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`entidad_id`),
  KEY (`factura_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `carrito_estado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `carrito_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `estado_datos` VARCHAR(255) NULL,
  `carrito_estado_tipo_id` INT NOT NULL DEFAULT 0,
  `ml_pago_id` BIGINT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`carrito_id`),
  KEY (`carrito_estado_tipo_id`),
  KEY (`ml_pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `carrito_estado_tipo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `tipo` VARCHAR(255) NULL,
  `efecto` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `carrito_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `carrito_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`carrito_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cheque` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nro_cheque` INT NOT NULL DEFAULT 0,
  `banco` VARCHAR(255) NULL,
  `fecha_emision` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `pertenece` VARCHAR(255) NULL,
  `rechazado` VARCHAR(255) NULL,
  `vencimiento` DATETIME NULL,
  `banco_sucursal_cuenta_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`banco_sucursal_cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cheque_movimiento` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cheque_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `libro_diario_id` INT NOT NULL DEFAULT 0,
  `movimiento_estado_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `caja_operacion_id` INT NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `pago_prov_id` INT NOT NULL DEFAULT 0,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cheque_id`),
  KEY (`libro_diario_id`),
  KEY (`movimiento_estado_id`),
  KEY (`sucursal_id`),
  KEY (`caja_operacion_id`),
  KEY (`pago_id`),
  KEY (`pago_prov_id`),
  KEY (`factura_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cliente` (
  `id` INT NOT NULL,
  `baja_cliente` VARCHAR(255) NULL,
  `cupo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `ocupacion_id` INT NOT NULL DEFAULT 0,
  `profesion_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `CanalVentaEntidadSucursalId` INT NOT NULL DEFAULT 0,
  `EstadoFila_cliente` VARCHAR(255) NULL,
  `cobrador` TINYINT(1) NOT NULL DEFAULT 0,
  `identificador_fiscal_codigo` VARCHAR(255) NULL,
  `legajo` VARCHAR(255) NULL,
  `lista_precio_id` INT NOT NULL DEFAULT 0,
  PRIMARY KEY (`id`),
  KEY (`ocupacion_id`),
  KEY (`profesion_id`),
  KEY (`sucursal_id`),
  KEY (`lista_precio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cliente_categoria` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `categoria` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cliente_cliente_cat` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_categoria_id` INT NOT NULL DEFAULT 0,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_categoria_id`),
  KEY (`cliente_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cliente_equipo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `equipo_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`equipo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cliente_sucursal` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `zona_id` INT NOT NULL DEFAULT 0,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `direccion` VARCHAR(255) NULL,
  `localidad_id` INT NOT NULL DEFAULT 0,
  `orden_reparto` VARCHAR(255) NULL,
  `baja` DATETIME NULL,
  `descripcion` VARCHAR(255) NULL,
  `fecha_alta` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`zona_id`),
  KEY (`cliente_id`),
  KEY (`localidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cliente_usuario_sucursal` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `empresa_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`empresa_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cliente_vehiculo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `baja` DATETIME NULL,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `vehiculo_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`vehiculo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `combo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `combo_producto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `visibleTodasSuc` TINYINT(1) NOT NULL DEFAULT 0,
  `visibleTodasCats` TINYINT(1) NOT NULL DEFAULT 0,
  `categorias` VARCHAR(255) NULL,
  `fecha_vigencia` DATETIME NULL,
  `fijo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `periodo` VARCHAR(255) NULL,
  `porcentaje` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_cliente_categoria` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_categoria_id` INT NOT NULL DEFAULT 0,
  `comision_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_categoria_id`),
  KEY (`comision_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_comision_condicion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_condicion_id` INT NOT NULL DEFAULT 0,
  `comision_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_condicion_id`),
  KEY (`comision_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_condicion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cuotas` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `limite_inf` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `limite_sup` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `marca_id` INT NOT NULL DEFAULT 0,
  `objetivo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `rubro_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`marca_id`),
  KEY (`producto_id`),
  KEY (`rubro_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_devengada` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`proceso_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_forma_pago` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `forma_pago_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`forma_pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_lista_precio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `lista_precio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`lista_precio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_marca` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `marca_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`marca_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_producto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_rubro` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `rubro_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`rubro_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_servicio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`servicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comision_sucursal` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comision_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comision_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comunicacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comunicacion_estado_id` INT NOT NULL DEFAULT 0,
  `comunicacion_cat_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `fecha_hora` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comunicacion_estado_id`),
  KEY (`comunicacion_cat_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comunicacion_cat` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comunicacion_estado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `comunicacion_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comunicacion_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `motivo_id` INT NOT NULL DEFAULT 0,
  `observaciones` TEXT NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `valoracion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comunicacion_id`),
  KEY (`entidad_id`),
  KEY (`motivo_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `condicion_iva` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `contrato` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `fecha_a_pagar` INT NOT NULL DEFAULT 0,
  `fecha_baja` DATETIME NULL,
  `fecha_inicio` DATETIME NULL,
  `forma_de_pago_id` INT NOT NULL DEFAULT 0,
  `numero` VARCHAR(255) NULL,
  `observacion` TEXT NULL,
  `pto_vta_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`forma_de_pago_id`),
  KEY (`pto_vta_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `contrato_calendario_producto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `calendario_producto_id` INT NOT NULL DEFAULT 0,
  `orden_produccion_linea_id` INT NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`contrato_id`),
  KEY (`calendario_producto_id`),
  KEY (`orden_produccion_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `contrato_entidad` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `dias_carencia` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `fecha_alta` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`contrato_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `contrato_entrega` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `horario` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `modalidad` VARCHAR(255) NULL,
  `tipo_pago` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_sucursal_id`),
  KEY (`contrato_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `contrato_excepcion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `horario` DATETIME NULL,
  `importe_entrega` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `importe_servicio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `tipo_pago` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_sucursal_id`),
  KEY (`contrato_id`),
  KEY (`servicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `contrato_producto_stk` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `codigo` VARCHAR(255) NULL,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `observacion` TEXT NULL,
  `producto_id` INT NOT NULL DEFAULT 0,
  `producto_stk_id` INT NOT NULL DEFAULT 0,
  `producto_cantidad_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`contrato_id`),
  KEY (`deposito_id`),
  KEY (`producto_id`),
  KEY (`producto_stk_id`),
  KEY (`producto_cantidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `contrato_servicio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `bonificacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `dias_carencia` INT NOT NULL DEFAULT 0,
  `fecha_alta` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `iva` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`contrato_id`),
  KEY (`moneda_id`),
  KEY (`promocion_linea_id`),
  KEY (`servicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `convenio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `comision` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `centro_costo_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`),
  KEY (`centro_costo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cred_deb` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cred_deb_linea_id` INT NOT NULL DEFAULT 0,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `observaciones` TEXT NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cred_deb_linea_id`),
  KEY (`factura_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cred_deb_tipo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cuenta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `acobrar` INT NOT NULL DEFAULT 0,
  `ingreso` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `madre_id` INT NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`madre_id`),
  KEY (`moneda_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `deposito` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `sector_id` INT NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sector_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `deposito_entidad` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`deposito_id`),
  KEY (`entidad_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `devengamiento` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fechahora` DATETIME NULL,
  `tipo` VARCHAR(255) NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `devengamiento_proceso` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `devengamiento_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`devengamiento_id`),
  KEY (`proceso_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `ecom_alta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `factura_id` INT NOT NULL DEFAULT 0,
  `estado` VARCHAR(255) NULL,
  `comprobante` VARCHAR(255) NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `id_ecom` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `empresa` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `condicion_iva` VARCHAR(255) NULL,
  `cuit` VARCHAR(255) NULL,
  `marca` VARCHAR(255) NULL,
  `razonsocial` VARCHAR(255) NULL,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `entidad` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `ApeyNom` VARCHAR(255) NULL,
  `cuil` VARCHAR(255) NULL,
  `cuitOdni` VARCHAR(255) NULL,
  `domicilio` VARCHAR(255) NULL,
  `fecha_nacimiento` DATETIME NULL,
  `id_web` INT NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `localidad_id` INT NOT NULL DEFAULT 0,
  `apellido` VARCHAR(255) NULL,
  `condicion_iva_id` INT NOT NULL DEFAULT 0,
  `razon_social` VARCHAR(255) NULL,
  `baja` TINYINT(1) NOT NULL DEFAULT 0,
  `iva` VARCHAR(255) NULL,
  `fecha_alta` DATETIME NULL,
  `nro_documento` BIGINT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`localidad_id`),
  KEY (`condicion_iva_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `entidad_caracteristica` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caracteristica_id` INT NOT NULL DEFAULT 0,
  `valor` VARCHAR(255) NULL,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caracteristica_id`),
  KEY (`cliente_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `entidad_cuenta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `cbu` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `entidad_retencion_percepcion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `equipo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `equipo_estado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha` DATETIME NULL,
  `equipo_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`equipo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `equipo_estado_operacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `presupuesto_id` INT NOT NULL DEFAULT 0,
  `equipo_estado_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`presupuesto_id`),
  KEY (`equipo_estado_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `estado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `factura` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fiscal_lote_linea_id` INT NOT NULL DEFAULT 0,
  `devengamiento_proceso_id` INT NOT NULL DEFAULT 0,
  `AyNentidad` VARCHAR(255) NULL,
  `Tipo` VARCHAR(255) NULL,
  `Tipo_factura` VARCHAR(255) NULL,
  `UsuarioNombre` VARCHAR(255) NULL,
  `anulado` INT NOT NULL DEFAULT 0,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `comunicacion_linea_id` INT NOT NULL DEFAULT 0,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `entrega_local` TINYINT(1) NOT NULL DEFAULT 0,
  `fe_request` TEXT NULL,
  `fe_response` TEXT NULL,
  `fecha` DATETIME NULL,
  `id_web` INT NOT NULL DEFAULT 0,
  `json` TEXT NULL,
  `marcado` TINYINT(1) NOT NULL DEFAULT 0,
  `np_id_auxiliar` VARCHAR(255) NULL,
  `nro_factura` VARCHAR(255) NULL,
  `observacion` TEXT NULL,
  `pagado` TINYINT(1) NOT NULL DEFAULT 0,
  `prefactura_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `proveedor_id` INT NOT NULL DEFAULT 0,
  `pto_vta_id` INT NOT NULL DEFAULT 0,
  `reg_real` TINYINT(1) NOT NULL DEFAULT 1,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `ticket_proforma` VARCHAR(255) NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `vencimiento` DATETIME NULL,
  `ApeyNomV` VARCHAR(255) NULL,
  `CUITV` VARCHAR(255) NULL,
  `DireccionV` VARCHAR(255) NULL,
  `TelefonoV` VARCHAR(255) NULL,
  `canal_venta_sucursal_entidad_id` INT NOT NULL DEFAULT 0,
  `entidad_sucursal_id` INT NOT NULL DEFAULT 0,
  `importe_factura` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `importe_iva_liquidado` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `importe_neto_gravado` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `importe_total` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `tipo_comprobante` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`fiscal_lote_linea_id`),
  KEY (`devengamiento_proceso_id`),
  KEY (`cliente_sucursal_id`),
  KEY (`comunicacion_linea_id`),
  KEY (`entidad_id`),
  KEY (`prefactura_id`),
  KEY (`proceso_id`),
  KEY (`proveedor_id`),
  KEY (`pto_vta_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`),
  KEY (`canal_venta_sucursal_entidad_id`),
  KEY (`entidad_sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `factura_caracteristica` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caracteristica_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `fin` DATETIME NULL,
  `inicio` DATETIME NULL,
  `observacion_fin` TEXT NULL,
  `observacion_inicio` TEXT NULL,
  `usuario_fin_id` INT NOT NULL DEFAULT 0,
  `usuario_inicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caracteristica_id`),
  KEY (`factura_id`),
  KEY (`usuario_fin_id`),
  KEY (`usuario_inicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `factura_extra` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `factura_id` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `factura_impuesto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `factura_id` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `impuesto_id` INT NOT NULL DEFAULT 0,
  `nro_comprobante` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_id`),
  KEY (`impuesto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `factura_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `np_id_prefactura_linea` INT NOT NULL DEFAULT 0,
  `producto_cantidad_id` INT NOT NULL DEFAULT 0,
  `pedido_linea_id` INT NOT NULL DEFAULT 0,
  `factura_pendiente_id` INT NOT NULL DEFAULT 0,
  `Id_Mig` VARCHAR(255) NULL,
  `Orden_entrega_id` INT NOT NULL DEFAULT 0,
  `Producto_id` INT NOT NULL DEFAULT 0,
  `Producto_stk_id` INT NOT NULL DEFAULT 0,
  `Servicio_id` INT NOT NULL DEFAULT 0,
  `bonificacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cod_bar` VARCHAR(255) NULL,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `costo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `gasto_tipo_id` INT NOT NULL DEFAULT 0,
  `interes` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `iva` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `np_id_auxiliar` VARCHAR(255) NULL,
  `np_id_reserva_linea` VARCHAR(255) NULL,
  `orden_id` INT NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `prefactura_linea_id` INT NOT NULL DEFAULT 0,
  `presupuesto_linea_id` INT NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `servicio_linea_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `suntuario` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `trabajo_precio_id` INT NOT NULL DEFAULT 0,
  `reserva_linea_id` INT NOT NULL DEFAULT 0,
  `combo_id` INT NOT NULL DEFAULT 0,
  `lista_precio_id` INT NOT NULL DEFAULT 0,
  `producto_unidad_afectada_id` INT NOT NULL DEFAULT 0,
  `remito_id` INT NOT NULL DEFAULT 0,
  `unidad_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`producto_cantidad_id`),
  KEY (`pedido_linea_id`),
  KEY (`factura_pendiente_id`),
  KEY (`Orden_entrega_id`),
  KEY (`Producto_id`),
  KEY (`Producto_stk_id`),
  KEY (`Servicio_id`),
  KEY (`contrato_id`),
  KEY (`deposito_id`),
  KEY (`entidad_id`),
  KEY (`factura_id`),
  KEY (`gasto_tipo_id`),
  KEY (`moneda_id`),
  KEY (`orden_id`),
  KEY (`prefactura_linea_id`),
  KEY (`presupuesto_linea_id`),
  KEY (`promocion_linea_id`),
  KEY (`servicio_linea_id`),
  KEY (`sucursal_id`),
  KEY (`trabajo_precio_id`),
  KEY (`reserva_linea_id`),
  KEY (`combo_id`),
  KEY (`lista_precio_id`),
  KEY (`producto_unidad_afectada_id`),
  KEY (`remito_id`),
  KEY (`unidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `factura_linea_precio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `factura_pendiente` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `pendiente` TINYINT(1) NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_linea_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `fiscal` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `marca` VARCHAR(255) NULL,
  `pto_vta_id` INT NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `baja` TINYINT(1) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pto_vta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `fiscal_lote` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha_apertura` DATETIME NULL,
  `fiscal_id` INT NOT NULL DEFAULT 0,
  `nro_lote` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `fecha_cierre` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`fiscal_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `fiscal_lote_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `factura_id` INT NOT NULL DEFAULT 0,
  `fiscal_lote_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_id`),
  KEY (`fiscal_lote_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `forma_pago` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `signo` INT NOT NULL DEFAULT 0,
  `idioma_pais_id` INT NOT NULL DEFAULT 0,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `tipo` VARCHAR(255) NULL,
  `aplicable` VARCHAR(255) NULL,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `operacion_conciliada` VARCHAR(255) NULL,
  `orden` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`idioma_pais_id`),
  KEY (`cuenta_id`),
  KEY (`moneda_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `forma_pago_sucursal` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `forma_pago_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`forma_pago_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `foto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `foto` LONGBLOB NULL,
  `fotoReal` LONGBLOB NULL,
  `presupuesto_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `rubro_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`presupuesto_id`),
  KEY (`producto_id`),
  KEY (`rubro_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `gasto_tipo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `pertenece` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `gift_card` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `codigo` VARCHAR(255) NULL,
  `estado` VARCHAR(255) NULL,
  `fechahora` DATETIME NULL,
  `importe_inicial` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `saldo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `habitacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `habitacion_estado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `estado` VARCHAR(255) NULL,
  `fechahora` DATETIME NULL,
  `habitacion_id` INT NOT NULL DEFAULT 0,
  `reserva_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`habitacion_id`),
  KEY (`reserva_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `habitacion_servicio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `habitacion_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`servicio_id`),
  KEY (`habitacion_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `hoja_ruta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nro` INT NOT NULL DEFAULT 0,
  `descarga_validada` TINYINT(1) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `hoja_ruta_comprobante` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `hoja_ruta_comprobante_id` INT NOT NULL DEFAULT 0,
  `estado` TINYINT(1) NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `hoja_ruta_id` INT NOT NULL DEFAULT 0,
  `nota_credito_id` INT NOT NULL DEFAULT 0,
  `remito_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`hoja_ruta_comprobante_id`),
  KEY (`factura_id`),
  KEY (`hoja_ruta_id`),
  KEY (`nota_credito_id`),
  KEY (`remito_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `impuesto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `porcentaje` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `tipo` VARCHAR(255) NULL,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `valor` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `indicaciones` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `codigo` VARCHAR(255) NULL,
  `desc_alias` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `idSector` VARCHAR(255) NULL,
  `tipo_unidad` VARCHAR(255) NULL,
  `indicaciones_id` INT NOT NULL DEFAULT 0,
  `producto` VARCHAR(255) NULL,
  `seleccionada` TINYINT(1) NOT NULL DEFAULT 0,
  `stock` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`indicaciones_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `libro_diario` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cheque_movimiento_id` INT NOT NULL DEFAULT 0,
  `comprobante` VARCHAR(255) NULL,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `cuota` INT NOT NULL DEFAULT 0,
  `cuotas` INT NOT NULL DEFAULT 0,
  `debe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `group_concat_id` VARCHAR(255) NULL,
  `haber` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `vencimiento` DATETIME NULL,
  `movimiento_tipo_id` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `reg_real` TINYINT(1) NOT NULL DEFAULT 1,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cheque_movimiento_id`),
  KEY (`cuenta_id`),
  KEY (`entidad_id`),
  KEY (`group_concat_id`),
  KEY (`moneda_id`),
  KEY (`proceso_id`),
  KEY (`sucursal_id`),
  KEY (`movimiento_tipo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `libro_iva_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `libro_diario_id` INT NOT NULL DEFAULT 0,
  `excluir` TINYINT(1) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`libro_diario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `lista_precio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `localidad` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `vIdWebAdic` INT NOT NULL DEFAULT 0,
  `provincia_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`provincia_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `log` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `Log_categoria` VARCHAR(255) NULL,
  `clave` VARCHAR(255) NULL,
  `fechahora` DATETIME NULL,
  `log` TEXT NULL,
  `log_categoria_id` INT NOT NULL DEFAULT 0,
  `tabla` VARCHAR(255) NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`log_categoria_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `log_acceso` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `tipo` VARCHAR(255) NULL,
  `formulario` VARCHAR(255) NULL,
  `parametro` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `log_categoria` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `lote` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `e_c` VARCHAR(255) NULL,
  `fecha_apertura` DATETIME NULL,
  `fecha_cierre` DATETIME NULL,
  `nro_lote` INT NOT NULL DEFAULT 0,
  `posnet_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`posnet_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `mail` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `mail` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `marca` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `marketing` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha` DATETIME NULL,
  `descripcion` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `material` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `costo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`moneda_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `menu` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`servicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `menu_plato` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `menu_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`menu_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `moneda` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `simbolo` VARCHAR(255) NULL,
  `cotizacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `motivo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `motivo_padre_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`motivo_padre_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `movimiento` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden_linea_id` INT NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `movimiento_estado_id` INT NOT NULL DEFAULT 0,
  `prefactura_id` INT NOT NULL DEFAULT 0,
  `producto_stk_id` INT NOT NULL DEFAULT 0,
  `propio` TINYINT(1) NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_linea_id`),
  KEY (`deposito_id`),
  KEY (`factura_id`),
  KEY (`movimiento_estado_id`),
  KEY (`prefactura_id`),
  KEY (`producto_stk_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `movimiento_cantidad` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `movimiento_estado_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `prefactura_id` INT NOT NULL DEFAULT 0,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`deposito_id`),
  KEY (`factura_id`),
  KEY (`movimiento_estado_id`),
  KEY (`producto_id`),
  KEY (`usuario_id`),
  KEY (`prefactura_id`),
  KEY (`contrato_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `movimiento_comprobante` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caja_operacion_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `movimiento_estado_id` INT NOT NULL DEFAULT 0,
  `pago_cuenta_id` INT NOT NULL DEFAULT 0,
  `pago_tarjeta_id` INT NOT NULL DEFAULT 0,
  `pago_vale_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caja_operacion_id`),
  KEY (`movimiento_estado_id`),
  KEY (`pago_cuenta_id`),
  KEY (`pago_tarjeta_id`),
  KEY (`pago_vale_id`),
  KEY (`proceso_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `movimiento_estado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `tipo` VARCHAR(255) NULL,
  `efecto` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `movimiento_tipo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `ocupacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `nro_orden` INT NOT NULL DEFAULT 0,
  `vehiculo_id` INT NOT NULL DEFAULT 0,
  `facturada` TINYINT(1) NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`usuario_id`),
  KEY (`cliente_id`),
  KEY (`cliente_sucursal_id`),
  KEY (`vehiculo_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_caracteristica` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caracteristica_id` INT NOT NULL DEFAULT 0,
  `observacion_inicio` TEXT NULL,
  `orden_id` INT NOT NULL DEFAULT 0,
  `usuario_inicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caracteristica_id`),
  KEY (`orden_id`),
  KEY (`usuario_inicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_entrega` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `presupuesto_id` INT NOT NULL DEFAULT 0,
  `anulada` DATETIME NULL,
  `cerrada` TINYINT(1) NOT NULL DEFAULT 0,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `estado` VARCHAR(255) NULL,
  `fecha_entrega` DATETIME NULL,
  `fechahora` DATETIME NULL,
  `horario` DATETIME NULL,
  `log_cambios` VARCHAR(255) NULL,
  `nro_factura` VARCHAR(255) NULL,
  `nro_orden` VARCHAR(255) NULL,
  `observacion` TEXT NULL,
  `retira_orden` VARCHAR(255) NULL,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`presupuesto_id`),
  KEY (`cliente_sucursal_id`),
  KEY (`entidad_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_entrega_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `Orden_entrega_id` INT NOT NULL DEFAULT 0,
  `anulada` DATETIME NULL,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cod_bar` VARCHAR(255) NULL,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `fecha_entrega` DATETIME NULL,
  `producto_id` INT NOT NULL DEFAULT 0,
  `tipo_entrega` VARCHAR(255) NULL,
  `trabajo_precio_id` INT NOT NULL DEFAULT 0,
  `remito_linea_id` INT NOT NULL DEFAULT 0,
  `cantidad_entregada` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`Orden_entrega_id`),
  KEY (`deposito_id`),
  KEY (`factura_linea_id`),
  KEY (`producto_id`),
  KEY (`trabajo_precio_id`),
  KEY (`remito_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_entrega_retiro_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden_entrega_linea_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_entrega_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden_id` INT NOT NULL DEFAULT 0,
  `estado` VARCHAR(255) NULL,
  `fechahora` DATETIME NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_id`),
  KEY (`usuario_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_material` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden_id` INT NOT NULL DEFAULT 0,
  `material_id` INT NOT NULL DEFAULT 0,
  `pertenece` VARCHAR(255) NULL,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `bonificacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_id`),
  KEY (`material_id`),
  KEY (`promocion_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_pago` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `proveedor_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `observaciones` TEXT NULL,
  `anulado` TINYINT(1) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`proveedor_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`),
  KEY (`proceso_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_pago_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden_pago_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_pago_id`),
  KEY (`factura_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_produccion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nro_orden` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_produccion_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden_produccion_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `cantidad_solicitada` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_produccion_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_producto_stk` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `producto_id` INT NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `orden_id` INT NOT NULL DEFAULT 0,
  `presupuesto_linea_id` INT NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `producto_stk_id` INT NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `anulado` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `bonificacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `precio_pactado` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`producto_id`),
  KEY (`deposito_id`),
  KEY (`orden_id`),
  KEY (`presupuesto_linea_id`),
  KEY (`producto_stk_id`),
  KEY (`promocion_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `orden_trabajo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `observacion` TEXT NULL,
  `precio_pactado` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `bonificacion_cliente` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `orden_id` INT NOT NULL DEFAULT 0,
  `presupuesto_linea_id` INT NOT NULL DEFAULT 0,
  `trabajo_precio_id` INT NOT NULL DEFAULT 0,
  `anulado` INT NOT NULL DEFAULT 0,
  `promocion_linea_cliente_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_id`),
  KEY (`presupuesto_linea_id`),
  KEY (`trabajo_precio_id`),
  KEY (`promocion_linea_cliente_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `recibo_id` INT NOT NULL DEFAULT 0,
  `cheque_id` INT NOT NULL DEFAULT 0,
  `NombreFormaPago` VARCHAR(255) NULL,
  `anulado` INT NOT NULL DEFAULT 0,
  `deposito` TINYINT(1) NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `forma_pago_id` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `recargo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `vuelto` TINYINT(1) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`recibo_id`),
  KEY (`cheque_id`),
  KEY (`factura_id`),
  KEY (`forma_pago_id`),
  KEY (`proceso_id`),
  KEY (`moneda_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_ctacte` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comprobante` VARCHAR(255) NULL,
  `cuotas` INT NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `vencimiento` DATETIME NULL,
  `interes` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_cuenta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `pago_id` INT NOT NULL DEFAULT 0,
  `banco_sucursal_cuenta_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `nro_referencia` VARCHAR(255) NULL,
  `orden_pago_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_id`),
  KEY (`banco_sucursal_cuenta_id`),
  KEY (`orden_pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_digital` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `pago_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_gift_card` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `pago_id` INT NOT NULL DEFAULT 0,
  `gift_card_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_id`),
  KEY (`gift_card_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_retencion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `factura_id` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `importe_neto` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nro_retencion` VARCHAR(255) NULL,
  `importe_retenido` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `retencion_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`factura_id`),
  KEY (`pago_id`),
  KEY (`retencion_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_tarjeta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `FechadeCobro` DATETIME NULL,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `controlado` VARCHAR(255) NULL,
  `cuotas` INT NOT NULL DEFAULT 0,
  `cupon` BIGINT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `lote` VARCHAR(255) NULL,
  `lote_id` INT NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `pago_tarjeta_id` INT NOT NULL DEFAULT 0,
  `porcentaje_banco` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje_comercio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje_tarjeta` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `tarjeta_banco_id` INT NOT NULL DEFAULT 0,
  `tarjeta_cobro_id` INT NOT NULL DEFAULT 0,
  `tarjeta_promocion_id` INT NOT NULL DEFAULT 0,
  `tope_cliente` VARCHAR(255) NULL,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`lote_id`),
  KEY (`pago_id`),
  KEY (`pago_tarjeta_id`),
  KEY (`tarjeta_banco_id`),
  KEY (`tarjeta_cobro_id`),
  KEY (`tarjeta_promocion_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_vale` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `convenio_id` INT NOT NULL DEFAULT 0,
  `cuotas` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`convenio_id`),
  KEY (`entidad_id`),
  KEY (`pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pago_vale_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cobrado` TINYINT(1) NOT NULL DEFAULT 0,
  `cuota` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nro_comprobante` INT NOT NULL DEFAULT 0,
  `pago_vale_id` INT NOT NULL DEFAULT 0,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_vale_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `parametro` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `valor` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `acceso` INT NOT NULL DEFAULT 0,
  `modulo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pedido` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `nro_comprobante` INT NOT NULL DEFAULT 0,
  `observaciones` TEXT NULL,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `vendedor_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_sucursal_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`),
  KEY (`vendedor_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pedido_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `bonificacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `iva` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `pedido_id` INT NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`moneda_id`),
  KEY (`pedido_id`),
  KEY (`producto_id`),
  KEY (`promocion_linea_id`),
  KEY (`factura_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `percepcion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `rubro_id` INT NOT NULL DEFAULT 0,
  `impuesto_id` INT NOT NULL DEFAULT 0,
  `provincia_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`rubro_id`),
  KEY (`impuesto_id`),
  KEY (`provincia_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `permiso` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `planes_financiacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `empresa_id` INT NOT NULL DEFAULT 0,
  `cuenta_interes_id` INT NOT NULL DEFAULT 0,
  `cuota` INT NOT NULL DEFAULT 0,
  `forma_pago_id` INT NOT NULL DEFAULT 0,
  `interes` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`empresa_id`),
  KEY (`cuenta_interes_id`),
  KEY (`forma_pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `posnet` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `baja` TINYINT(1) NOT NULL DEFAULT 0,
  `empresa_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`empresa_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `precheque` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `banco` VARCHAR(255) NULL,
  `fecha_emision` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nro_cheque` INT NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `pago_prov_id` INT NOT NULL DEFAULT 0,
  `pertenece` VARCHAR(255) NULL,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_id`),
  KEY (`pago_prov_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prefactura` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `anulada` DATETIME NULL,
  `baja` TINYINT(1) NOT NULL DEFAULT 0,
  `comunicacion_linea_id` INT NOT NULL DEFAULT 0,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `json` TEXT NULL,
  `nro_prefactura` VARCHAR(255) NULL,
  `observaciones` TEXT NULL,
  `pto_vta_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `ticket_proforma` VARCHAR(255) NULL,
  `tipo_factura` VARCHAR(255) NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `usuario_registra_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comunicacion_linea_id`),
  KEY (`entidad_id`),
  KEY (`factura_id`),
  KEY (`pto_vta_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`),
  KEY (`usuario_registra_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prefactura_impuesto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `prefactura_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `impuesto_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`prefactura_id`),
  KEY (`factura_id`),
  KEY (`impuesto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prefactura_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `producto_cantidad_id` INT NOT NULL DEFAULT 0,
  `bonificacion` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cod_bar` VARCHAR(255) NULL,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `gasto_tipo_id` INT NOT NULL DEFAULT 0,
  `interes` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `iva` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `orden_entrega_linea_id` INT NOT NULL DEFAULT 0,
  `orden_id` INT NOT NULL DEFAULT 0,
  `pendiente` TINYINT(1) NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `prefactura_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `producto_stk_id` INT NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `suntuario` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `trabajo_precio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`producto_cantidad_id`),
  KEY (`contrato_id`),
  KEY (`deposito_id`),
  KEY (`gasto_tipo_id`),
  KEY (`orden_entrega_linea_id`),
  KEY (`orden_id`),
  KEY (`prefactura_id`),
  KEY (`producto_id`),
  KEY (`producto_stk_id`),
  KEY (`promocion_linea_id`),
  KEY (`servicio_id`),
  KEY (`trabajo_precio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prefactura_pago` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `anulado` INT NOT NULL DEFAULT 0,
  `deposito` VARCHAR(255) NULL,
  `forma_pago_id` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `prefactura_id` INT NOT NULL DEFAULT 0,
  `recargo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `vuelto` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`forma_pago_id`),
  KEY (`prefactura_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `preorden_entrega` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `fecha_entrega` DATETIME NULL,
  `fechahora` DATETIME NULL,
  `horario` DATETIME NULL,
  `log_cambios` VARCHAR(255) NULL,
  `observacion` TEXT NULL,
  `retira_orden` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_sucursal_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `preorden_entrega_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `preorden_entrega_id` INT NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cod_bar` VARCHAR(255) NULL,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `prefactura_linea_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `tipo_entrega` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`preorden_entrega_id`),
  KEY (`deposito_id`),
  KEY (`prefactura_linea_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prepago_ctacte` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cuotas` INT NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prepago_cuenta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `banco_sucursal_cuenta_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `nro_referencia` VARCHAR(255) NULL,
  `prefactura_pago_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`banco_sucursal_cuenta_id`),
  KEY (`prefactura_pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prepago_retencion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha` DATETIME NULL,
  `importe_neto` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `importe_retenido` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nro_retencion` INT NOT NULL DEFAULT 0,
  `prefactura_pago_id` INT NOT NULL DEFAULT 0,
  `retencion_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`prefactura_pago_id`),
  KEY (`retencion_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prepago_tarjeta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `controlado` VARCHAR(255) NULL,
  `cuotas` INT NOT NULL DEFAULT 0,
  `cupon` VARCHAR(255) NULL,
  `fecha` DATETIME NULL,
  `lote` VARCHAR(255) NULL,
  `lote_id` INT NOT NULL DEFAULT 0,
  `pago_id` INT NOT NULL DEFAULT 0,
  `porcentaje_banco` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje_comercio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje_tarjeta` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `tarjeta_banco_id` INT NOT NULL DEFAULT 0,
  `tarjeta_cobro_id` INT NOT NULL DEFAULT 0,
  `tarjeta_promocion_id` INT NOT NULL DEFAULT 0,
  `tope_cliente` VARCHAR(255) NULL,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`lote_id`),
  KEY (`pago_id`),
  KEY (`tarjeta_banco_id`),
  KEY (`tarjeta_cobro_id`),
  KEY (`tarjeta_promocion_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prepago_vale` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cuotas` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `prefactura_pago_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`entidad_id`),
  KEY (`prefactura_pago_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prepago_vale_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cobrado` TINYINT(1) NOT NULL DEFAULT 0,
  `cuota` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `nro_comprobante` INT NOT NULL DEFAULT 0,
  `prepago_vale_id` INT NOT NULL DEFAULT 0,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`prepago_vale_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `presupuesto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `plan_financiacion_id` INT NOT NULL DEFAULT 0,
  `vehiculo_estado_presupuesto_id` INT NOT NULL DEFAULT 0,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `cliente_sucursal_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `equipo_id` INT NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `forma_pago_id` INT NOT NULL DEFAULT 0,
  `nro_presupuesto` VARCHAR(255) NULL,
  `observaciones` TEXT NULL,
  `prefactura_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `vehiculo_id` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`plan_financiacion_id`),
  KEY (`vehiculo_estado_presupuesto_id`),
  KEY (`cliente_id`),
  KEY (`cliente_sucursal_id`),
  KEY (`entidad_id`),
  KEY (`equipo_id`),
  KEY (`forma_pago_id`),
  KEY (`prefactura_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`),
  KEY (`vehiculo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `presupuesto_caracteristica` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caracteristica_id` INT NOT NULL DEFAULT 0,
  `fin` DATETIME NULL,
  `inicio` DATETIME NULL,
  `observacion_fin` TEXT NULL,
  `observacion_inicio` TEXT NULL,
  `presupuesto_id` INT NOT NULL DEFAULT 0,
  `usuario_fin_id` INT NOT NULL DEFAULT 0,
  `usuario_inicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caracteristica_id`),
  KEY (`presupuesto_id`),
  KEY (`usuario_fin_id`),
  KEY (`usuario_inicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `presupuesto_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `presupuesto_id` INT NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `descuento` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `trabajo_precio_id` INT NOT NULL DEFAULT 0,
  `GroupPromLinId` INT NOT NULL DEFAULT 0,
  `contrato_id` INT NOT NULL DEFAULT 0,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`presupuesto_id`),
  KEY (`moneda_id`),
  KEY (`producto_id`),
  KEY (`promocion_linea_id`),
  KEY (`trabajo_precio_id`),
  KEY (`contrato_id`),
  KEY (`servicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `proceso` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caja_operacion_id` INT NOT NULL DEFAULT 0,
  `comprobante` VARCHAR(255) NULL,
  `fecha_operacion` DATETIME NULL,
  `fechahora` DATETIME NULL,
  `observacion` TEXT NULL,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `categoria` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caja_operacion_id`),
  KEY (`sucursal_id`),
  KEY (`proceso_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `prod_precio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `producto_id` INT NOT NULL DEFAULT 0,
  `lista_precio_id` INT NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`producto_id`),
  KEY (`lista_precio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `producto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `padre_producto_id` INT NOT NULL DEFAULT 0,
  `DescMarc` VARCHAR(255) NULL,
  `StringRubro` VARCHAR(255) NULL,
  `baja` DATETIME NULL,
  `cod_bar` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `detalles` TEXT NULL,
  `es_producto_stk` TINYINT(1) NOT NULL DEFAULT 0,
  `listaPrecioId` INT NOT NULL DEFAULT 0,
  `magnitud` VARCHAR(255) NULL,
  `marca` VARCHAR(255) NULL,
  `marca_id` INT NOT NULL DEFAULT 0,
  `rubro_id` INT NOT NULL DEFAULT 0,
  `control_lote` TINYINT(1) NOT NULL DEFAULT 0,
  `precio_vta` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `fecha_baja` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`padre_producto_id`),
  KEY (`marca_id`),
  KEY (`rubro_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `producto_calculo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `tipo_producto_calculo_id` INT NOT NULL DEFAULT 0,
  `empresa_id` INT NOT NULL DEFAULT 0,
  `proveedor_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`moneda_id`),
  KEY (`producto_id`),
  KEY (`tipo_producto_calculo_id`),
  KEY (`empresa_id`),
  KEY (`proveedor_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `producto_calculo_historico` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `lista_precio_id` INT NOT NULL DEFAULT 0,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `tipo_producto_calculo_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`lista_precio_id`),
  KEY (`moneda_id`),
  KEY (`producto_id`),
  KEY (`tipo_producto_calculo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `producto_cantidad` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `npNroLote` VARCHAR(255) NULL,
  `npProductoLoteId` INT NOT NULL DEFAULT 0,
  `npVencimientoLote` VARCHAR(255) NULL,
  `producto_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`deposito_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `producto_lote` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `nro_lote` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `vencimiento` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`deposito_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `producto_stk` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `isStockSistema` TINYINT(1) NOT NULL DEFAULT 0,
  `utilidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `vendido` TINYINT(1) NOT NULL DEFAULT 0,
  `rubro_id` INT NOT NULL DEFAULT 0,
  `DescMarc` VARCHAR(255) NULL,
  `cod_bar` VARCHAR(255) NULL,
  `costo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `es_producto_stk` TINYINT(1) NOT NULL DEFAULT 0,
  `iva` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `marca_id` INT NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `serie` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`deposito_id`),
  KEY (`producto_id`),
  KEY (`rubro_id`),
  KEY (`marca_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `profesion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `promocion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `cliente_categoria_id` INT NOT NULL DEFAULT 0,
  `cuenta_recargo_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `empresa_id` INT NOT NULL DEFAULT 0,
  `fecha_fin` DATETIME NULL,
  `fecha_inicio` DATETIME NULL,
  `marketing_id` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `fecha_baja` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`),
  KEY (`cliente_categoria_id`),
  KEY (`cuenta_recargo_id`),
  KEY (`empresa_id`),
  KEY (`marketing_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `promocion_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `rubro_id` INT NOT NULL DEFAULT 0,
  `marca_id` INT NOT NULL DEFAULT 0,
  `orden` INT NOT NULL DEFAULT 0,
  `finPromo` VARCHAR(255) NULL,
  `lista_precio_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `fecha_baja` DATETIME NULL,
  `aplicable` VARCHAR(255) NULL,
  `codigo` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `descuento` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `inicioPromo` VARCHAR(255) NULL,
  `promocion_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `tope` VARCHAR(255) NULL,
  `producto_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`rubro_id`),
  KEY (`marca_id`),
  KEY (`lista_precio_id`),
  KEY (`sucursal_id`),
  KEY (`entidad_id`),
  KEY (`promocion_id`),
  KEY (`producto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `promocion_linea_combinable` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `promocion_linea_combinable_id` INT NOT NULL DEFAULT 0,
  `promocion_linea_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`promocion_linea_combinable_id`),
  KEY (`promocion_linea_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `propiedad` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `visibilidad` VARCHAR(255) NULL,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `propiedad_producto_stk` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `producto_stk_id` INT NOT NULL DEFAULT 0,
  `propiedad_id` INT NOT NULL DEFAULT 0,
  `valor` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`producto_stk_id`),
  KEY (`propiedad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `proveedor` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `proveedor_categoria_id` INT NOT NULL DEFAULT 0,
  `ApellidoProv` VARCHAR(255) NULL,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `razon_social` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`proveedor_categoria_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `proveedor_categoria` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `categoria` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `provincia` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `pto_vta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nomComp` VARCHAR(255) NULL,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `fiscal` TINYINT(1) NOT NULL DEFAULT 0,
  `nro` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `orden` INT NOT NULL DEFAULT 0,
  `fecha_baja` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `recibo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `anulado` INT NOT NULL DEFAULT 0,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `comunicacion_linea_id` INT NOT NULL DEFAULT 0,
  `conciliado` TINYINT(1) NOT NULL DEFAULT 0,
  `fechahora` DATETIME NULL,
  `nro_recibo` INT NOT NULL DEFAULT 0,
  `observaciones` TEXT NULL,
  `pto_vta_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `tipo_recibo` VARCHAR(255) NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `proceso_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`comunicacion_linea_id`),
  KEY (`pto_vta_id`),
  KEY (`sucursal_id`),
  KEY (`usuario_id`),
  KEY (`proceso_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `recibo_caracteristica` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `caracteristica_id` INT NOT NULL DEFAULT 0,
  `inicio` DATETIME NULL,
  `observacion_inicio` TEXT NULL,
  `recibo_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`caracteristica_id`),
  KEY (`recibo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `recibo_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comprobante` VARCHAR(255) NULL,
  `recibo_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`recibo_id`),
  KEY (`moneda_id`),
  KEY (`factura_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `relacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `relacion` VARCHAR(255) NULL,
  `entidad_id_Destino` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`entidad_id`),
  KEY (`cliente_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `remito` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `anulado` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `proveedor_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`entidad_id`),
  KEY (`sucursal_id`),
  KEY (`proveedor_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `remito_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden_entrega_retiro_linea_id` INT NOT NULL DEFAULT 0,
  `remito_id` INT NOT NULL DEFAULT 0,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `anulada` DATETIME NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`orden_entrega_retiro_linea_id`),
  KEY (`remito_id`),
  KEY (`factura_linea_id`),
  KEY (`producto_id`),
  KEY (`deposito_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `reserva` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `checkout` DATETIME NULL,
  `habitacion_id` INT NOT NULL DEFAULT 0,
  `observaciones` TEXT NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`habitacion_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `reserva_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `reserva_id` INT NOT NULL DEFAULT 0,
  `factura_linea_id` INT NOT NULL DEFAULT 0,
  `cantidad` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `deposito_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `producto_id` INT NOT NULL DEFAULT 0,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`reserva_id`),
  KEY (`factura_linea_id`),
  KEY (`deposito_id`),
  KEY (`producto_id`),
  KEY (`servicio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `retencion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `rol` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `rol_restriccion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `rol_id` INT NOT NULL DEFAULT 0,
  `dias_consulta` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`rol_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `rubro` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `orden` INT NOT NULL DEFAULT 0,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `DescripcionModif` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `rubro_padre_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`),
  KEY (`rubro_padre_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `salutacion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `activo` TINYINT(1) NOT NULL DEFAULT 0,
  `asunto` VARCHAR(255) NULL,
  `texto` TEXT NULL,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `salutacion_categoria` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `salutacion_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fechahora_envio` DATETIME NULL,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `factura_id` INT NOT NULL DEFAULT 0,
  `salutacion_id` INT NOT NULL DEFAULT 0,
  `fecha_salutacion` DATETIME NULL,
  `vEnviado` TINYINT(1) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`factura_id`),
  KEY (`salutacion_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `salutacion_plantilla` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `activo` TINYINT(1) NOT NULL DEFAULT 0,
  `salutacion_categoria_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`salutacion_categoria_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `sector` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `nombre` VARCHAR(255) NULL,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `servicio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `codigo` VARCHAR(255) NULL,
  `aplicable` VARCHAR(255) NULL,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `detalle` VARCHAR(255) NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `iva` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `observacion` TEXT NULL,
  `tipo` VARCHAR(255) NULL,
  `tipo_credeb` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `servicio_precio_historico` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `fecha` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`servicio_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `sucursal` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `sucursal_grupo_id` INT NOT NULL DEFAULT 0,
  `empresa_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `localidad_id` INT NOT NULL DEFAULT 0,
  `pic_icon` LONGBLOB NULL,
  `nombre` VARCHAR(255) NULL,
  `activo` TINYINT(1) NOT NULL DEFAULT 0,
  `nro` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_grupo_id`),
  KEY (`empresa_id`),
  KEY (`entidad_id`),
  KEY (`localidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `sucursal_grupo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `comunicacion_linea_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `estado` VARCHAR(255) NULL,
  `descripcion` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`comunicacion_linea_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `tipo` VARCHAR(255) NULL,
  `nombre` VARCHAR(255) NULL,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta_banco` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `banco_id` INT NOT NULL DEFAULT 0,
  `codigo` VARCHAR(255) NULL,
  `tarjeta_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`banco_id`),
  KEY (`tarjeta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta_cobro` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `servicio_id` INT NOT NULL DEFAULT 0,
  `activo` TINYINT(1) NOT NULL DEFAULT 0,
  `cuota` INT NOT NULL DEFAULT 0,
  `desde` DATETIME NULL,
  `dia_cierre` VARCHAR(255) NULL,
  `dia_cobro` VARCHAR(255) NULL,
  `hasta` DATETIME NULL,
  `pago_dias` INT NOT NULL DEFAULT 0,
  `plan` VARCHAR(255) NULL,
  `tarjeta_id` INT NOT NULL DEFAULT 0,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`servicio_id`),
  KEY (`tarjeta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta_comercio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `tarjeta_id` INT NOT NULL DEFAULT 0,
  `nro_comercio` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`tarjeta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta_comercio_posnet` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `posnet_id` INT NOT NULL DEFAULT 0,
  `tarjeta_comercio_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`posnet_id`),
  KEY (`tarjeta_comercio_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta_cupon_gastos` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `tarjeta_percepcion_id` INT NOT NULL DEFAULT 0,
  `pago_tarjeta_id` INT NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`tarjeta_percepcion_id`),
  KEY (`pago_tarjeta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta_percepcion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `descripcion` VARCHAR(255) NULL,
  `fecha` DATETIME NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tarjeta_promocion` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `tarjeta_cobro_id` INT NOT NULL DEFAULT 0,
  `desde` DATETIME NULL,
  `hasta` DATETIME NULL,
  `porcentaje_tarjeta` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje_comercio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `porcentaje_banco` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `tope_cliente` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`tarjeta_cobro_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `telefono` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `cliente_id` INT NOT NULL DEFAULT 0,
  `entidad_id` INT NOT NULL DEFAULT 0,
  `numero` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`cliente_id`),
  KEY (`entidad_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tipo_producto_calculo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `formacalculo` VARCHAR(255) NULL,
  `tipo` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `trabajo_precio` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `moneda_id` INT NOT NULL DEFAULT 0,
  `precio` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `costo` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `cuenta_id` INT NOT NULL DEFAULT 0,
  `marca` VARCHAR(255) NULL,
  `nro_trabajo` INT NOT NULL DEFAULT 0,
  `precio_vta` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`moneda_id`),
  KEY (`cuenta_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tramite` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `estado` VARCHAR(255) NULL,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `tramite_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `presupuesto_id` INT NOT NULL DEFAULT 0,
  `tramite_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`presupuesto_id`),
  KEY (`tramite_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `transferencia_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `pago_vale_id` INT NOT NULL DEFAULT 0,
  `pago_tarjeta_id` INT NOT NULL DEFAULT 0,
  `cheque_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`pago_vale_id`),
  KEY (`pago_tarjeta_id`),
  KEY (`cheque_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `usuario` (
  `id` INT NOT NULL,
  `usuario` VARCHAR(255) NULL,
  `activo` TINYINT(1) NOT NULL DEFAULT 0,
  `superusuario` TINYINT(1) NOT NULL DEFAULT 0,
  `clave` VARCHAR(255) NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `usuario_autorizado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `permiso_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`usuario_id`),
  KEY (`permiso_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `usuario_comision` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `porcentaje` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `comision_id` INT NOT NULL DEFAULT 0,
  `fecha_baja` DATETIME NULL,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`sucursal_id`),
  KEY (`comision_id`),
  KEY (`usuario_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `usuario_rol` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `rol_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`usuario_id`),
  KEY (`rol_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `usuario_sucursal` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `usuario_id` INT NOT NULL DEFAULT 0,
  `sucursal_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`usuario_id`),
  KEY (`sucursal_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `vehiculo` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `activo` TINYINT(1) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `vehiculo_estado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `km_actual` INT NOT NULL DEFAULT 0,
  `fecha` DATETIME NULL,
  `vehiculo_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`vehiculo_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `vehiculo_estado_presupuesto` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `vehiculo_estado_id` INT NOT NULL DEFAULT 0,
  `presupuesto_id` INT NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`),
  KEY (`vehiculo_estado_id`),
  KEY (`presupuesto_id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `zona` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `nombre` VARCHAR(255) NULL,
  `codigo` VARCHAR(255) NULL,
  `importe` DECIMAL(18,4) NOT NULL DEFAULT 0,
  `adicionales` TEXT NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- fin entidades

-- archivos de rendición bancaria imputados (ClsArchivoProcesado)
CREATE TABLE `archivo_procesado` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `origen` VARCHAR(20) NOT NULL,
  `tipo` VARCHAR(10) NOT NULL,
  `nombre` VARCHAR(255) NOT NULL,
  `hash` CHAR(64) NOT NULL,
  `proceso_id` INT NOT NULL,
  `fecha` DATETIME NOT NULL,
  PRIMARY KEY (`id`),
  KEY (`origen`, `hash`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `archivo_procesado_linea` (
  `id` INT NOT NULL AUTO_INCREMENT,
  `archivo_procesado_id` INT NOT NULL,
  `entidad_id` INT NULL,
  `confirmado` TINYINT(1) NOT NULL DEFAULT 0,
  `importe` DECIMAL(18,2) NOT NULL DEFAULT 0,
  `descripcion` VARCHAR(255) NULL,
  `fecha` DATE NULL,
  PRIMARY KEY (`id`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
