Imports MySql.Data.MySqlClient

Partial Public Class carrito
    Public Property fechahora As Date
    Public Property nro_comprobante As String
    Public Property entidad_id As Integer
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property lstCarritoLinea As List(Of carrito_linea)
        Get
            Return RefList(Of carrito_linea)("carrito_id")
        End Get
        Set(value As List(Of carrito_linea))
            SetCache(value)
        End Set
    End Property
    Public Property lstCarritoEstado As List(Of carrito_estado)
        Get
            Return RefList(Of carrito_estado)("carrito_id")
        End Get
        Set(value As List(Of carrito_estado))
            SetCache(value)
        End Set
    End Property

    ''' <summary>El estado actual: el último registrado (Nothing si no tiene).</summary>
    Public ReadOnly Property vUltimoEstado As carrito_estado
        Get
            Return lstCarritoEstado.LastOrDefault
        End Get
    End Property

    Public ReadOnly Property v_EstadoTipo As String
        Get
            Return If(vUltimoEstado Is Nothing, "", vUltimoEstado.Carrito_Estado_Tipo.tipo)
        End Get
    End Property

    Public ReadOnly Property v_EstadoEfecto As String
        Get
            Return If(vUltimoEstado Is Nothing, "", vUltimoEstado.Carrito_Estado_Tipo.efecto)
        End Get
    End Property

    Public ReadOnly Property v_ClienteAyN As String
        Get
            Return Entidad.ApeyNom
        End Get
    End Property

    Public ReadOnly Property v_TotalCarrito As Decimal
        Get
            Return lstCarritoLinea.Sum(Function(l) l.v_subTotal)
        End Get
    End Property

    ''' <summary>
    ''' Los carritos cuyo estado actual tiene el tipo dado y el efecto dado ("" = cualquiera), de las
    ''' entidades dadas (Nothing = de todas), por fecha.
    ''' </summary>
    Public Shared Function FillListByFilters(conn As MySqlConnection, tipo As String, lstEntidadIds As List(Of Integer), efecto As String) As List(Of carrito)
        Dim where = "((@p0 = '' AND @p2 = '') OR id IN (SELECT ce.carrito_id FROM carrito_estado ce INNER JOIN carrito_estado_tipo t ON t.id = ce.carrito_estado_tipo_id " &
                    "WHERE ce.id = (SELECT MAX(ce2.id) FROM carrito_estado ce2 WHERE ce2.carrito_id = ce.carrito_id) AND (@p0 = '' OR t.tipo = @p0) AND (@p2 = '' OR t.efecto = @p2)))"
        If lstEntidadIds IsNot Nothing Then where &= " AND entidad_id IN (@p1)"
        Return FillListWhere(Of carrito)(conn, where & " ORDER BY fechahora, id", If(tipo, ""), lstEntidadIds, If(efecto, ""))
    End Function
End Class

Partial Public Class carrito_linea
    Public Property carrito_id As Integer
    Public Property producto_id As Integer
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property precio As Decimal
    Public Property cantidad As Decimal

    Public ReadOnly Property v_ProdDesc As String
        Get
            Return Producto.descripcion
        End Get
    End Property

    Public ReadOnly Property v_subTotal As Decimal
        Get
            Return precio * cantidad
        End Get
    End Property
End Class

''' <summary>Cada cambio de estado de un carrito; el último es el estado actual.</summary>
Partial Public Class carrito_estado
    Inherits TablaDB.ClsEntidadAbstract

    Public Property carrito_id As Integer
    Public Property fechahora As Date
    Public Property estado_datos As String
    Public Property carrito_estado_tipo_id As Integer
    Public Property Carrito_Estado_Tipo As carrito_estado_tipo
        Get
            Return Ref(Of carrito_estado_tipo)(NameOf(carrito_estado_tipo_id))
        End Get
        Set(value As carrito_estado_tipo)
            SetRef(NameOf(carrito_estado_tipo_id), value)
        End Set
    End Property
    Public Property ml_pago_id As Long

    ''' <summary>Los estados del carrito, del primero al último.</summary>
    Public Shared Function FillListByCarrito(carrito_id As Integer, conn As MySqlConnection) As List(Of carrito_estado)
        Return FillListBy(Of carrito_estado)(conn, "carrito_id", carrito_id)
    End Function
End Class

Partial Public Class carrito_estado_tipo
    ''' <summary>El nombre del estado que se muestra.</summary>
    Public Property tipo As String
    ''' <summary>Lo que el estado significa para el carrito (PENDIENTE_PAGO, PAGADO, FACTURADO, RECHAZADO, FINALIZADO...).</summary>
    Public Property efecto As String

    Public Shared Function FillList(conn As MySqlConnection) As List(Of carrito_estado_tipo)
        Return FillListAll(Of carrito_estado_tipo)(conn)
    End Function

    ''' <summary>El id del primer tipo de estado con ese efecto (0 si no hay).</summary>
    Public Shared Function getIdEfecto(efecto As String) As Integer
        Dim t = ClsEnumerados.Instancia.lst_CarritoEstadoTipo.FirstOrDefault(Function(x) String.Equals(x.efecto, efecto, StringComparison.OrdinalIgnoreCase))
        Return If(t Is Nothing, 0, t.id)
    End Function
End Class

Partial Public Class entidad
    ''' <summary>Las entidades cuyo nombre contiene el nombre dado o cuyo apellido contiene el apellido dado.</summary>
    Public Shared Function FillListByNombreApellido(nombre As String, apellido As String, conn As MySqlConnection) As List(Of entidad)
        Return FillListWhere(Of entidad)(conn, "nombre LIKE @p0 OR apellido LIKE @p1 ORDER BY id", "%" & nombre & "%", "%" & apellido & "%")
    End Function
End Class

Partial Public Class sucursal
    Public Property sucursal_grupo_id As Integer
    Public Property Sucursal_Grupo As sucursal_grupo
        Get
            Return Ref(Of sucursal_grupo)(NameOf(sucursal_grupo_id))
        End Get
        Set(value As sucursal_grupo)
            SetRef(NameOf(sucursal_grupo_id), value)
        End Set
    End Property
    ''' <summary>Si la sucursal hace las ventas de la tienda web (adicional ventas = 1).</summary>
    <TablaDB.NoColumna>
    Public Property vVentasAdic As Boolean
        Get
            Return getAdicional("ventas") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("ventas", If(value, "1", "0"))
        End Set
    End Property
End Class

''' <summary>Sucursales que comparten depósitos: la sucursal cabecera del grupo.</summary>
Partial Public Class sucursal_grupo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property sucursal_id As Integer
    Public Property Sucursal As sucursal
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
        End Set
    End Property
End Class

Partial Public Class deposito
    ''' <summary>Si el depósito entrega las ventas de la tienda web (adicional es_web = 1).</summary>
    <TablaDB.NoColumna>
    Public Property vEsWebAdic As Boolean
        Get
            Return getAdicional("es_web") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("es_web", If(value, "1", "0"))
        End Set
    End Property
End Class

Partial Public Class forma_pago
    ''' <summary>Si los pagos web con esta forma de pago van en factura conciliada (adicional conciliar_en_hr = 1).</summary>
    Public ReadOnly Property vConciliarEnHR As Boolean
        Get
            Return getAdicional("conciliar_en_hr") = "1"
        End Get
    End Property
End Class

Partial Public Class entidad_caracteristica
    Public Property caracteristica_id As Integer
    Public Property Caracteristica As caracteristica
        Get
            Return Ref(Of caracteristica)(NameOf(caracteristica_id))
        End Get
        Set(value As caracteristica)
            SetRef(NameOf(caracteristica_id), value)
        End Set
    End Property
    Public Property valor As String
End Class

Partial Public Class cliente
    ''' <summary>Si el cliente tiene la característica CLIENTE "FACTURAR SIEMPRE" con el valor dado.</summary>
    Public Function get_CaractFacturarSiempre(valor As String) As Boolean
        Return lstEntidadCaracteristica.Exists(Function(ec) String.Equals(ec.valor, valor, StringComparison.OrdinalIgnoreCase) AndAlso
                                                   String.Equals(ec.Caracteristica.tipo, "CLIENTE", StringComparison.OrdinalIgnoreCase) AndAlso
                                                   String.Equals(ec.Caracteristica.descripcion, "FACTURAR SIEMPRE", StringComparison.OrdinalIgnoreCase))
    End Function
End Class

Partial Public Class producto
    ''' <summary>Los productos con ese código de la tienda web (adicional id_web).</summary>
    Public Shared Function FillListbyIdWeb(id_web As String, conn As MySqlConnection) As List(Of producto)
        Return FillListWhere(Of producto)(conn, "CONCAT(',', adicionales, ',') LIKE CONCAT('%,id_web=', @p0, ',%') ORDER BY id", id_web)
    End Function
End Class

Partial Public Class promocion_linea
    ''' <summary>Las líneas automáticas aplicables al comprobante que son del producto dado.</summary>
    Public Shared Function getLstPromocionLineaProducto(conn As MySqlConnection, aplicable As String, producto As producto, cant As Decimal) As List(Of promocion_linea)
        Return getLstPromocionLinea(aplicable, producto, Nothing, 0, cant).FindAll(Function(pl) pl.producto_id = producto.id)
    End Function

    ''' <summary>Las líneas aplicables al comprobante de las promociones vigentes de la campaña de marketing dada, que alcanzan la cantidad desde.</summary>
    Public Shared Function getLstPromocionLineaMarketing(conn As MySqlConnection, aplicable As String, cant As Decimal, marketing_id As Integer) As List(Of promocion_linea)
        Dim tipos = If(aplicable, "").Split(","c).Select(Function(a) a.Trim).ToList
        Return FillListAll(Of promocion_linea)(conn).FindAll(Function(pl) tipos.Any(Function(t) pl.vAplicableA(t)) AndAlso
                                                                 pl.Promocion.marketing_id = marketing_id AndAlso pl.Promocion.vPromocionActiva AndAlso
                                                                 (Val(pl.vPLCantCadaAdic) = 0 OrElse cant >= CDec(Val(pl.vPLCantCadaAdic))))
    End Function
End Class

Partial Public Class producto_lote
    ''' <summary>El lote que se usa cuando el producto no tiene otro: uno sin guardar.</summary>
    Public ReadOnly Property vEsLoteDefecto As Boolean
        Get
            Return id = 0
        End Get
    End Property
End Class

Partial Public Class servicio
    ''' <summary>Si el servicio se aplica a ese tipo de comprobante (CLIENTE, PROVEEDOR...).</summary>
    Public Function get_vAplicableA(tipo As String) As Boolean
        Return If(aplicable, "").ToUpper.Contains(tipo.ToUpper)
    End Function
End Class

Partial Public Class pago_tarjeta
    Public Property v_Promocion As tarjeta_promocion
End Class

Partial Public Class tarjeta
    ''' <summary>DEBITO o CREDITO.</summary>
    Public Property tipo As String
End Class

Partial Public Class tarjeta_cobro
    Public Shared Function FillListByTarjeta(tarjeta_id As Integer, conn As MySqlConnection) As List(Of tarjeta_cobro)
        Return FillListBy(Of tarjeta_cobro)(conn, "tarjeta_id", tarjeta_id)
    End Function
End Class

Partial Public Class tarjeta_banco
    Public Shared Function FillListByCodigo(codigo As String, conn As MySqlConnection) As List(Of tarjeta_banco)
        Return FillListBy(Of tarjeta_banco)(conn, "codigo", codigo)
    End Function
End Class

Partial Public Class posnet
    Public Property baja As Boolean
    Public Property lst_TarjetaComercioPosnet As List(Of tarjeta_comercio_posnet)
        Get
            Return RefList(Of tarjeta_comercio_posnet)("posnet_id")
        End Get
        Set(value As List(Of tarjeta_comercio_posnet))
            SetCache(value)
        End Set
    End Property
End Class

''' <summary>Las tarjetas (por su número de comercio) que acepta una terminal.</summary>
Partial Public Class tarjeta_comercio_posnet
    Inherits TablaDB.ClsEntidadAbstract

    Public Property posnet_id As Integer
    Public Property tarjeta_comercio_id As Integer
    Public Property Tarjeta_comercio As tarjeta_comercio
        Get
            Return Ref(Of tarjeta_comercio)(NameOf(tarjeta_comercio_id))
        End Get
        Set(value As tarjeta_comercio)
            SetRef(NameOf(tarjeta_comercio_id), value)
        End Set
    End Property
End Class

''' <summary>El número de comercio de una tarjeta.</summary>
Partial Public Class tarjeta_comercio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property tarjeta_id As Integer
    Public Property nro_comercio As String
End Class

Partial Public Class lote
    ''' <summary>
    ''' Los lotes de la terminal abiertos entre las fechas; usuario, número, id 0 y estado "T" no filtran;
    ''' soloAbiertos deja los que no tienen cierre.
    ''' </summary>
    Public Shared Function FillListByFilter(conn As MySqlConnection, posnet_id As Integer, desde As Date, hasta As Date, usuario_id As Integer,
                                            nro_lote As Integer, e_c As String, lote_id As Integer, soloAbiertos As Boolean) As List(Of lote)
        Return FillListWhere(Of lote)(conn, "posnet_id = @p0 AND fecha_apertura <= @p2 AND (fecha_cierre IS NULL OR fecha_cierre >= @p1) " &
                                      "AND (@p3 = 0 OR usuario_id = @p3) AND (@p4 = 0 OR nro_lote = @p4) AND (@p5 = 'T' OR e_c = @p5) " &
                                      "AND (@p6 = 0 OR id = @p6) AND (@p7 = 0 OR fecha_cierre IS NULL) ORDER BY id DESC",
                                      posnet_id, desde, hasta, usuario_id, nro_lote, e_c, lote_id, soloAbiertos)
    End Function
End Class

Partial Public Class marketing
    Public Property descripcion As String
End Class
