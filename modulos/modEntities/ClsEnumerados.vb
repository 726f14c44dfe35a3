Imports MySql.Data.MySqlClient

''' <summary>Las listas de uso común leídas una vez por sesión, y los enumerados compartidos.</summary>
Partial Public Class ClsEnumerados
    ''' <summary>
    ''' Created on first read of Instancia, and shared by every caller until it is replaced.
    ''' </summary>
    Private Shared _instancia As ClsEnumerados
    ''' <summary>
    ''' Cache of loaded lists, keyed by the property's own name. Values are stored as Object, so
    ''' each key must always be read back as the same List(Of T) it was stored with, or DirectCast
    ''' throws InvalidCastException.
    ''' </summary>
    Private ReadOnly _listas As New Dictionary(Of String, Object)

    ''' <summary>La instancia compartida; asignarle Nothing hace que las listas se vuelvan a leer.</summary>
    Public Shared Property Instancia As ClsEnumerados
        Get
            ' Lazy creation means that after Instancia is set to Nothing, the next read builds a
            ' fresh object with an empty cache, and every list is queried again on demand.
            If _instancia Is Nothing Then _instancia = New ClsEnumerados
            Return _instancia
        End Get
        Set(value As ClsEnumerados)
            _instancia = value
        End Set
    End Property

    ''' <summary>Olvida las listas leídas (se vuelven a leer al pedirlas).</summary>
    Public Sub Limpiar()
        ' Drops every cached list, including those filtered by the session's sucursal or empresa.
        ' Those lists keep the filter value from their first load, so they only follow a session
        ' change after this call or after an assignment of Nothing.
        _listas.Clear()
    End Sub

    ''' <summary>
    ''' Read-through cache for table lists. The first call runs FillListWhere on the session
    ''' connection with the given clause and values and stores the result; later calls return that
    ''' same list without querying and ignore any new values passed in.
    ''' </summary>
    Private Function Lista(Of T As {TablaDB.ClsEntidadAbstract, New})(nombre As String, where As String, ParamArray valores() As Object) As List(Of T)
        Dim o As Object = Nothing
        ' Only a missing key triggers a load. A key holding an empty list counts as loaded, so a
        ' table that was empty at first read stays empty here until the entry is cleared.
        If Not _listas.TryGetValue(nombre, o) Then
            ' The clause may be only an ORDER BY, as most properties below pass. Values follow the
            ' order of the @p0, @p1 placeholders, as lstPtoVtaSucursal does with @p0.
            o = TablaDB.ClsEntidadAbstract.FillListWhere(Of T)(ClsVariablesSesion.Instancia.getConn, where, valores)
            _listas(nombre) = o
        End If
        ' Callers receive the cached object itself, not a copy, so adding to or removing from the
        ' returned list changes what every later caller sees.
        Return DirectCast(o, List(Of T))
    End Function

    ''' <summary>
    ''' Same cache for lists that come from a custom loader instead of a filtered table read, as
    ''' lstTables uses. The loader runs once per key until the entry is cleared.
    ''' </summary>
    Private Function Lista(Of T)(nombre As String, cargar As Func(Of List(Of T))) As List(Of T)
        Dim o As Object = Nothing
        If Not _listas.TryGetValue(nombre, o) Then
            o = cargar()
            _listas(nombre) = o
        End If
        Return DirectCast(o, List(Of T))
    End Function

    ''' <summary>
    ''' Read from the session on every access. Cached lists that use it only see the value from
    ''' their first load.
    ''' </summary>
    Private ReadOnly Property SucursalId As Integer
        Get
            Return ClsVariablesSesion.Instancia.Sucursal.id
        End Get
    End Property

    ''' <summary>
    ''' Read-only, with no setter: it reloads only after Limpiar or after Instancia is replaced.
    ''' </summary>
    Public ReadOnly Property lst_Parametros As List(Of parametro)
        Get
            Return Lista(Of parametro)("lst_Parametros", "ORDER BY id")
        End Get
    End Property

    ''' <summary>
    ''' Each settable list follows the same pattern. Get loads once and caches under the property's
    ''' name. Set removes the entry and then stores the given list, so assigning Nothing forces a
    ''' new query on the next Get, while assigning a list replaces the cached one without touching
    ''' the database.
    ''' </summary>
    Public Property lstZona As List(Of zona)
        Get
            ' Sorted by nombre and then id, unlike most lists here, which are sorted by id only.
            Return Lista(Of zona)("lstZona", "ORDER BY nombre, id")
        End Get
        Set(value As List(Of zona))
            _listas.Remove("lstZona")
            ' The key string in the setter must match the getter's key exactly. Otherwise the
            ' assignment is stored where Get never looks.
            If value IsNot Nothing Then _listas("lstZona") = value
        End Set
    End Property

    ''' <summary>
    ''' Once the chart of accounts is cached, accounts added later in the database do not appear
    ''' until this property is set to Nothing or Limpiar runs.
    ''' </summary>
    Public Property Cuentas As List(Of cuenta)
        Get
            Return Lista(Of cuenta)("Cuentas", "ORDER BY id")
        End Get
        Set(value As List(Of cuenta))
            _listas.Remove("Cuentas")
            If value IsNot Nothing Then _listas("Cuentas") = value
        End Set
    End Property

    Public Property Empresas As List(Of empresa)
        Get
            Return Lista(Of empresa)("Empresas", "ORDER BY id")
        End Get
        Set(value As List(Of empresa))
            _listas.Remove("Empresas")
            If value IsNot Nothing Then _listas("Empresas") = value
        End Set
    End Property

    Public Property Estados As List(Of estado)
        Get
            Return Lista(Of estado)("Estados", "ORDER BY id")
        End Get
        Set(value As List(Of estado))
            _listas.Remove("Estados")
            If value IsNot Nothing Then _listas("Estados") = value
        End Set
    End Property

    Public Property Formas_Pago As List(Of forma_pago)
        Get
            Return Lista(Of forma_pago)("Formas_Pago", "ORDER BY id")
        End Get
        Set(value As List(Of forma_pago))
            _listas.Remove("Formas_Pago")
            If value IsNot Nothing Then _listas("Formas_Pago") = value
        End Set
    End Property

    Public Property Ocupaciones As List(Of ocupacion)
        Get
            Return Lista(Of ocupacion)("Ocupaciones", "ORDER BY id")
        End Get
        Set(value As List(Of ocupacion))
            _listas.Remove("Ocupaciones")
            If value IsNot Nothing Then _listas("Ocupaciones") = value
        End Set
    End Property

    Public Property Profesiones As List(Of profesion)
        Get
            Return Lista(Of profesion)("Profesiones", "ORDER BY id")
        End Get
        Set(value As List(Of profesion))
            _listas.Remove("Profesiones")
            If value IsNot Nothing Then _listas("Profesiones") = value
        End Set
    End Property

    Public Property Roles As List(Of rol)
        Get
            Return Lista(Of rol)("Roles", "ORDER BY id")
        End Get
        Set(value As List(Of rol))
            _listas.Remove("Roles")
            If value IsNot Nothing Then _listas("Roles") = value
        End Set
    End Property

    Public Property lstCai As List(Of cai)
        Get
            Return Lista(Of cai)("lstCai", "ORDER BY id")
        End Get
        Set(value As List(Of cai))
            _listas.Remove("lstCai")
            If value IsNot Nothing Then _listas("lstCai") = value
        End Set
    End Property

    Public Property lstCaracteristica As List(Of caracteristica)
        Get
            Return Lista(Of caracteristica)("lstCaracteristica", "ORDER BY id")
        End Get
        Set(value As List(Of caracteristica))
            _listas.Remove("lstCaracteristica")
            If value IsNot Nothing Then _listas("lstCaracteristica") = value
        End Set
    End Property

    Public Property lstCaracteristicaActivas As List(Of caracteristica)
        Get
            ' Cached under its own key, apart from lstCaracteristica. Assigning one list does not
            ' refresh the other, so after an edit both may need to be reset.
            Return Lista(Of caracteristica)("lstCaracteristicaActivas", "activo = 1 ORDER BY id")
        End Get
        Set(value As List(Of caracteristica))
            _listas.Remove("lstCaracteristicaActivas")
            If value IsNot Nothing Then _listas("lstCaracteristicaActivas") = value
        End Set
    End Property

    Public Property lstClienteCategoria As List(Of cliente_categoria)
        Get
            Return Lista(Of cliente_categoria)("lstClienteCategoria", "ORDER BY id")
        End Get
        Set(value As List(Of cliente_categoria))
            _listas.Remove("lstClienteCategoria")
            If value IsNot Nothing Then _listas("lstClienteCategoria") = value
        End Set
    End Property

    Public Property lstComision As List(Of comision)
        Get
            Return Lista(Of comision)("lstComision", "ORDER BY id")
        End Get
        Set(value As List(Of comision))
            _listas.Remove("lstComision")
            If value IsNot Nothing Then _listas("lstComision") = value
        End Set
    End Property

    Public Property lstComisionComisionCondicion As List(Of comision_comision_condicion)
        Get
            Return Lista(Of comision_comision_condicion)("lstComisionComisionCondicion", "ORDER BY id")
        End Get
        Set(value As List(Of comision_comision_condicion))
            _listas.Remove("lstComisionComisionCondicion")
            If value IsNot Nothing Then _listas("lstComisionComisionCondicion") = value
        End Set
    End Property

    Public Property lstComisionFormaPago As List(Of comision_forma_pago)
        Get
            Return Lista(Of comision_forma_pago)("lstComisionFormaPago", "ORDER BY id")
        End Get
        Set(value As List(Of comision_forma_pago))
            _listas.Remove("lstComisionFormaPago")
            If value IsNot Nothing Then _listas("lstComisionFormaPago") = value
        End Set
    End Property

    Public Property lstComisionListaPrecio As List(Of comision_lista_precio)
        Get
            Return Lista(Of comision_lista_precio)("lstComisionListaPrecio", "ORDER BY id")
        End Get
        Set(value As List(Of comision_lista_precio))
            _listas.Remove("lstComisionListaPrecio")
            If value IsNot Nothing Then _listas("lstComisionListaPrecio") = value
        End Set
    End Property

    Public Property lstComisionMarca As List(Of comision_marca)
        Get
            Return Lista(Of comision_marca)("lstComisionMarca", "ORDER BY id")
        End Get
        Set(value As List(Of comision_marca))
            _listas.Remove("lstComisionMarca")
            If value IsNot Nothing Then _listas("lstComisionMarca") = value
        End Set
    End Property

    Public Property lstComisionRubro As List(Of comision_rubro)
        Get
            Return Lista(Of comision_rubro)("lstComisionRubro", "ORDER BY id")
        End Get
        Set(value As List(Of comision_rubro))
            _listas.Remove("lstComisionRubro")
            If value IsNot Nothing Then _listas("lstComisionRubro") = value
        End Set
    End Property

    Public Property lstComisionServicio As List(Of comision_servicio)
        Get
            Return Lista(Of comision_servicio)("lstComisionServicio", "ORDER BY id")
        End Get
        Set(value As List(Of comision_servicio))
            _listas.Remove("lstComisionServicio")
            If value IsNot Nothing Then _listas("lstComisionServicio") = value
        End Set
    End Property

    Public Property lstComisionSucursal As List(Of comision_sucursal)
        Get
            Return Lista(Of comision_sucursal)("lstComisionSucursal", "ORDER BY id")
        End Get
        Set(value As List(Of comision_sucursal))
            _listas.Remove("lstComisionSucursal")
            If value IsNot Nothing Then _listas("lstComisionSucursal") = value
        End Set
    End Property

    Public Property lstCondicion As List(Of comision_condicion)
        Get
            Return Lista(Of comision_condicion)("lstCondicion", "ORDER BY id")
        End Get
        Set(value As List(Of comision_condicion))
            _listas.Remove("lstCondicion")
            If value IsNot Nothing Then _listas("lstCondicion") = value
        End Set
    End Property

    Public Property lstLogCategoria As List(Of log_categoria)
        Get
            Return Lista(Of log_categoria)("lstLogCategoria", "ORDER BY id")
        End Get
        Set(value As List(Of log_categoria))
            _listas.Remove("lstLogCategoria")
            If value IsNot Nothing Then _listas("lstLogCategoria") = value
        End Set
    End Property

    Public Property lstPercepciones As List(Of percepcion)
        Get
            Return Lista(Of percepcion)("lstPercepciones", "ORDER BY id")
        End Get
        Set(value As List(Of percepcion))
            _listas.Remove("lstPercepciones")
            If value IsNot Nothing Then _listas("lstPercepciones") = value
        End Set
    End Property

    Public Property lstPromocion As List(Of promocion)
        Get
            Return Lista(Of promocion)("lstPromocion", "ORDER BY id")
        End Get
        Set(value As List(Of promocion))
            _listas.Remove("lstPromocion")
            If value IsNot Nothing Then _listas("lstPromocion") = value
        End Set
    End Property

    Public Property lstPtoVta As List(Of pto_vta)
        Get
            ' Points of sale sorted by orden and then id, the same order as lstPtoVtaSucursal, so
            ' both show a sucursal's points in the same sequence.
            Return Lista(Of pto_vta)("lstPtoVta", "ORDER BY orden, id")
        End Get
        Set(value As List(Of pto_vta))
            _listas.Remove("lstPtoVta")
            If value IsNot Nothing Then _listas("lstPtoVta") = value
        End Set
    End Property

    Public Property lstPtoVtaSucursal As List(Of pto_vta)
        Get
            ' The session's sucursal id is bound to @p0 only on the first load. After the session
            ' changes sucursal, this list still holds the previous sucursal's points until it is
            ' reset.
            Return Lista(Of pto_vta)("lstPtoVtaSucursal", "sucursal_id = @p0 ORDER BY orden, id", SucursalId)
        End Get
        Set(value As List(Of pto_vta))
            _listas.Remove("lstPtoVtaSucursal")
            If value IsNot Nothing Then _listas("lstPtoVtaSucursal") = value
        End Set
    End Property

    Public Property lstSalutacionPlantillaActiva As List(Of salutacion)
        Get
            Return Lista(Of salutacion)("lstSalutacionPlantillaActiva", "activo = 1 ORDER BY id")
        End Get
        Set(value As List(Of salutacion))
            _listas.Remove("lstSalutacionPlantillaActiva")
            If value IsNot Nothing Then _listas("lstSalutacionPlantillaActiva") = value
        End Set
    End Property

    ''' <summary>
    ''' The anticipo loading filters this cached list for services of type SENIA. A service created
    ''' after the first read is not seen there until this list is reset.
    ''' </summary>
    Public Property lstServicio As List(Of servicio)
        Get
            Return Lista(Of servicio)("lstServicio", "ORDER BY id")
        End Get
        Set(value As List(Of servicio))
            _listas.Remove("lstServicio")
            If value IsNot Nothing Then _listas("lstServicio") = value
        End Set
    End Property

    Public Property lstSucursalesEnMiGrupo As List(Of sucursal)
        Get
            ' Filtered by the session's empresa at first load. A later change of empresa keeps the
            ' old group here until it is reset.
            Return Lista(Of sucursal)("lstSucursalesEnMiGrupo", "empresa_id = @p0 ORDER BY id", EmpresaId)
        End Get
        Set(value As List(Of sucursal))
            _listas.Remove("lstSucursalesEnMiGrupo")
            If value IsNot Nothing Then _listas("lstSucursalesEnMiGrupo") = value
        End Set
    End Property

    Public Property lstTipoProductoCalculo As List(Of tipo_producto_calculo)
        Get
            Return Lista(Of tipo_producto_calculo)("lstTipoProductoCalculo", "ORDER BY id")
        End Get
        Set(value As List(Of tipo_producto_calculo))
            _listas.Remove("lstTipoProductoCalculo")
            If value IsNot Nothing Then _listas("lstTipoProductoCalculo") = value
        End Set
    End Property

    Public Property lstUsuarioComision As List(Of usuario_comision)
        Get
            Return Lista(Of usuario_comision)("lstUsuarioComision", "ORDER BY id")
        End Get
        Set(value As List(Of usuario_comision))
            _listas.Remove("lstUsuarioComision")
            If value IsNot Nothing Then _listas("lstUsuarioComision") = value
        End Set
    End Property

    Public Property lst_Banco As List(Of banco)
        Get
            Return Lista(Of banco)("lst_Banco", "ORDER BY id")
        End Get
        Set(value As List(Of banco))
            _listas.Remove("lst_Banco")
            If value IsNot Nothing Then _listas("lst_Banco") = value
        End Set
    End Property

    Public Property lst_CarritoEstadoTipo As List(Of carrito_estado_tipo)
        Get
            Return Lista(Of carrito_estado_tipo)("lst_CarritoEstadoTipo", "ORDER BY id")
        End Get
        Set(value As List(Of carrito_estado_tipo))
            _listas.Remove("lst_CarritoEstadoTipo")
            If value IsNot Nothing Then _listas("lst_CarritoEstadoTipo") = value
        End Set
    End Property

    Public Property lst_ComunicacionCat As List(Of comunicacion_cat)
        Get
            Return Lista(Of comunicacion_cat)("lst_ComunicacionCat", "ORDER BY id")
        End Get
        Set(value As List(Of comunicacion_cat))
            _listas.Remove("lst_ComunicacionCat")
            If value IsNot Nothing Then _listas("lst_ComunicacionCat") = value
        End Set
    End Property

    Public Property lst_ComunicacionEstado As List(Of comunicacion_estado)
        Get
            Return Lista(Of comunicacion_estado)("lst_ComunicacionEstado", "ORDER BY id")
        End Get
        Set(value As List(Of comunicacion_estado))
            _listas.Remove("lst_ComunicacionEstado")
            If value IsNot Nothing Then _listas("lst_ComunicacionEstado") = value
        End Set
    End Property

    Public Property lst_Deposito As List(Of deposito)
        Get
            Return Lista(Of deposito)("lst_Deposito", "ORDER BY id")
        End Get
        Set(value As List(Of deposito))
            _listas.Remove("lst_Deposito")
            If value IsNot Nothing Then _listas("lst_Deposito") = value
        End Set
    End Property

    Public Property lst_DepositoSucursal As List(Of deposito)
        Get
            ' Same first-load capture of the session's sucursal as lstPtoVtaSucursal.
            Return Lista(Of deposito)("lst_DepositoSucursal", "sucursal_id = @p0 ORDER BY id", SucursalId)
        End Get
        Set(value As List(Of deposito))
            _listas.Remove("lst_DepositoSucursal")
            If value IsNot Nothing Then _listas("lst_DepositoSucursal") = value
        End Set
    End Property

    Public Property lst_Fiscal As List(Of fiscal)
        Get
            Return Lista(Of fiscal)("lst_Fiscal", "ORDER BY id")
        End Get
        Set(value As List(Of fiscal))
            _listas.Remove("lst_Fiscal")
            If value IsNot Nothing Then _listas("lst_Fiscal") = value
        End Set
    End Property

    Public Property lst_Gasto_tipo As List(Of gasto_tipo)
        Get
            Return Lista(Of gasto_tipo)("lst_Gasto_tipo", "ORDER BY id")
        End Get
        Set(value As List(Of gasto_tipo))
            _listas.Remove("lst_Gasto_tipo")
            If value IsNot Nothing Then _listas("lst_Gasto_tipo") = value
        End Set
    End Property

    Public Property lst_Moneda As List(Of moneda)
        Get
            Return Lista(Of moneda)("lst_Moneda", "ORDER BY id")
        End Get
        Set(value As List(Of moneda))
            _listas.Remove("lst_Moneda")
            If value IsNot Nothing Then _listas("lst_Moneda") = value
        End Set
    End Property

    Public Property lst_PlanesFinanciacion As List(Of planes_financiacion)
        Get
            Return Lista(Of planes_financiacion)("lst_PlanesFinanciacion", "ORDER BY id")
        End Get
        Set(value As List(Of planes_financiacion))
            _listas.Remove("lst_PlanesFinanciacion")
            If value IsNot Nothing Then _listas("lst_PlanesFinanciacion") = value
        End Set
    End Property

    Public Property lst_Posnet As List(Of posnet)
        Get
            Return Lista(Of posnet)("lst_Posnet", "ORDER BY id")
        End Get
        Set(value As List(Of posnet))
            _listas.Remove("lst_Posnet")
            If value IsNot Nothing Then _listas("lst_Posnet") = value
        End Set
    End Property

    Public Property lst_PosnetEmpresa As List(Of posnet)
        Get
            ' Card terminals of the session's empresa, with the empresa id fixed at first load
            ' like lstSucursalesEnMiGrupo.
            Return Lista(Of posnet)("lst_PosnetEmpresa", "empresa_id = @p0 ORDER BY id", EmpresaId)
        End Get
        Set(value As List(Of posnet))
            _listas.Remove("lst_PosnetEmpresa")
            If value IsNot Nothing Then _listas("lst_PosnetEmpresa") = value
        End Set
    End Property

    Public Property lst_Propiedad As List(Of propiedad)
        Get
            Return Lista(Of propiedad)("lst_Propiedad", "ORDER BY id")
        End Get
        Set(value As List(Of propiedad))
            _listas.Remove("lst_Propiedad")
            If value IsNot Nothing Then _listas("lst_Propiedad") = value
        End Set
    End Property

    Public Property lst_Proveedor As List(Of proveedor)
        Get
            Return Lista(Of proveedor)("lst_Proveedor", "ORDER BY id")
        End Get
        Set(value As List(Of proveedor))
            _listas.Remove("lst_Proveedor")
            If value IsNot Nothing Then _listas("lst_Proveedor") = value
        End Set
    End Property

    Public Property lst_Rubro As List(Of rubro)
        Get
            Return Lista(Of rubro)("lst_Rubro", "ORDER BY id")
        End Get
        Set(value As List(Of rubro))
            _listas.Remove("lst_Rubro")
            If value IsNot Nothing Then _listas("lst_Rubro") = value
        End Set
    End Property

    Public Property lst_Sector As List(Of sector)
        Get
            Return Lista(Of sector)("lst_Sector", "ORDER BY id")
        End Get
        Set(value As List(Of sector))
            _listas.Remove("lst_Sector")
            If value IsNot Nothing Then _listas("lst_Sector") = value
        End Set
    End Property

    ''' <summary>
    ''' All sucursales, active or not. lst_SucursalConLogin filters this list by user access and
    ''' state.
    ''' </summary>
    Public Property lst_Sucursal As List(Of sucursal)
        Get
            Return Lista(Of sucursal)("lst_Sucursal", "ORDER BY id")
        End Get
        Set(value As List(Of sucursal))
            _listas.Remove("lst_Sucursal")
            If value IsNot Nothing Then _listas("lst_Sucursal") = value
        End Set
    End Property

    Public Property lst_SucursalActivas As List(Of sucursal)
        Get
            ' Cached separately from lst_Sucursal. Changing a sucursal's active flag is reflected
            ' only after this list is reset.
            Return Lista(Of sucursal)("lst_SucursalActivas", "activo = 1 ORDER BY id")
        End Get
        Set(value As List(Of sucursal))
            _listas.Remove("lst_SucursalActivas")
            If value IsNot Nothing Then _listas("lst_SucursalActivas") = value
        End Set
    End Property

    Public Property lst_credDebTipo As List(Of cred_deb_tipo)
        Get
            Return Lista(Of cred_deb_tipo)("lst_credDebTipo", "ORDER BY id")
        End Get
        Set(value As List(Of cred_deb_tipo))
            _listas.Remove("lst_credDebTipo")
            If value IsNot Nothing Then _listas("lst_credDebTipo") = value
        End Set
    End Property

    Public Property lst_impuesto As List(Of impuesto)
        Get
            Return Lista(Of impuesto)("lst_impuesto", "ORDER BY id")
        End Get
        Set(value As List(Of impuesto))
            _listas.Remove("lst_impuesto")
            If value IsNot Nothing Then _listas("lst_impuesto") = value
        End Set
    End Property

    Public Property lst_marketing As List(Of marketing)
        Get
            Return Lista(Of marketing)("lst_marketing", "ORDER BY id")
        End Get
        Set(value As List(Of marketing))
            _listas.Remove("lst_marketing")
            If value IsNot Nothing Then _listas("lst_marketing") = value
        End Set
    End Property

    Public Property lst_tarjeta As List(Of tarjeta)
        Get
            Return Lista(Of tarjeta)("lst_tarjeta", "ORDER BY id")
        End Get
        Set(value As List(Of tarjeta))
            _listas.Remove("lst_tarjeta")
            If value IsNot Nothing Then _listas("lst_tarjeta") = value
        End Set
    End Property

    Public ReadOnly Property lst_medios As List(Of String)
        Get
            ' The fixed lists below build a new list on every access, so a caller may modify its
            ' copy freely, but two reads never return the same object.
            Return New List(Of String) From {"EFECTIVO", "TARJETA", "CHEQUE", "TRANSFERENCIA", "CTA CTE", "OTRO"}
        End Get
    End Property

    Public ReadOnly Property lst_tipo_pago As List(Of String)
        Get
            ' A longer set of payment kinds than lst_medios: it adds RETENCION, VALE and GIFT
            ' CARD.
            Return New List(Of String) From {"EFECTIVO", "TARJETA", "CHEQUE", "TRANSFERENCIA", "CTA CTE", "RETENCION", "VALE", "GIFT CARD", "OTRO"}
        End Get
    End Property

    Public ReadOnly Property lstPromocionTipo As List(Of String)
        Get
            Return New List(Of String) From {"NORMAL", "GARANTIA", "ANULACION", "PRONTO CONSUMO"}
        End Get
    End Property

    Public ReadOnly Property lstServicioTipo As List(Of String)
        Get
            ' Fixed service type names. SENIA is the type that identifies deposit (seña) services
            ' when a client's anticipos are loaded.
            Return New List(Of String) From {"PRODUCTO", "SERVICIO", "TRABAJO", "CONTRATO", "GARANTIA", "SENIA", "INTERES", "INTERES PUNITORIO", "INTERES TARJETA", "INTERES MORA", "FACTURA", "COSTO DE ENVIO", "CONCEPTO", "AJUSTE", "NOTA CREDITO", "RECHAZO CHEQUE", "CAMBIO CHEQUE", "GIFT CARD"}
        End Get
    End Property

    Public ReadOnly Property lstServicioAplicable As List(Of String)
        Get
            ' "CLIENTE,PROVEEDOR" is one value of its own, not two entries to split.
            Return New List(Of String) From {"CLIENTE", "PROVEEDOR", "CLIENTE,PROVEEDOR"}
        End Get
    End Property

    Public ReadOnly Property lst_TipoDeComision As List(Of String)
        Get
            Return New List(Of String) From {"PORCENTAJE", "IMPORTE"}
        End Get
    End Property

    Public ReadOnly Property lst_Relacion As List(Of String)
        Get
            Return New List(Of String) From {"GARANTE", "TITULAR", "ADHERENTE", "FAMILIAR", "OTRO"}
        End Get
    End Property

    Public ReadOnly Property lstDiasSemana As List(Of String)
        Get
            Return New List(Of String) From {"LUNES", "MARTES", "MIERCOLES", "JUEVES", "VIERNES", "SABADO", "DOMINGO"}
        End Get
    End Property

    ''' <summary>
    ''' Read from the session on every access. Lists filtered by empresa capture it only on their
    ''' first load.
    ''' </summary>
    Private ReadOnly Property EmpresaId As Integer
        Get
            Return ClsVariablesSesion.Instancia.Empresa.id
        End Get
    End Property

    ''' <summary>Las alícuotas de IVA de un servicio.</summary>
    Public Function lst_iva(Optional incluirTodos As Boolean = False) As List(Of String)
        Dim l As New List(Of String) From {"21", "10.5", "27", "0"}
        If incluirTodos Then l.Insert(0, "TODOS")
        Return l
    End Function

    ''' <summary>
    ''' Alias that forwards its argument unchanged to lst_iva.
    ''' </summary>
    Public Function get_lst_iva(Optional incluirTodos As Boolean = False) As List(Of String)
        Return lst_iva(incluirTodos)
    End Function

    ''' <summary>Los usuarios activos.</summary>
    Public ReadOnly Property lst_UsuariosActivos As List(Of usuario)
        Get
            ' Filters the cached user list on every access. FindAll returns a new list, but it
            ' holds the same usuario objects as the cache.
            Return lst_Usuario.FindAll(Function(u) u.activo)
        End Get
    End Property

    Public ReadOnly Property lst_Usuario As List(Of usuario)
        Get
            ' Read-only and cached under lst_Usuario. Users created after the first read appear
            ' only after Limpiar or after Instancia is replaced.
            Return Lista(Of usuario)("lst_Usuario", "ORDER BY id")
        End Get
    End Property

    ''' <summary>Los usuarios activos con acceso a la sucursal de la sesión.</summary>
    Public ReadOnly Property lst_UsuariosSucursalActivos As List(Of usuario)
        Get
            ' Because SucursalId is read per call, this filter follows the session's current
            ' sucursal even though the user list it starts from is cached.
            Return lst_UsuariosActivos.FindAll(Function(u) u.lst_UsuarioSucursal.Exists(Function(x) x.sucursal_id = SucursalId))
        End Get
    End Property

    ''' <summary>Los vendedores: usuarios activos de la sucursal con el rol de permisos VENDEDOR.</summary>
    Public ReadOnly Property lstVendedor As List(Of usuario)
        Get
            ' Keeps a user when at least one of their roles answers true to
            ' hasAdicional("PERMISOS", "VENDEDOR"). Users outside the session's sucursal or
            ' inactive are already excluded by the list it starts from.
            Return lst_UsuariosSucursalActivos.FindAll(Function(u) u.lst_UsuarioRol.Exists(Function(x) x.Rol.hasAdicional("PERMISOS", "VENDEDOR")))
        End Get
    End Property

    ''' <summary>Las sucursales a las que el usuario de la sesión tiene acceso (todas, si es superusuario).</summary>
    Public Function lst_SucursalConLogin(Optional incluirTodas As Boolean = False, Optional incluirPublico As Boolean = False, Optional soloActivas As Boolean = False) As List(Of sucursal)
        Dim u = ClsVariablesSesion.Instancia.Usuario
        ' A sucursal passes when the session user is a superuser or has a user-sucursal row for
        ' its id. When soloActivas is True, it must also be active. For example, a non-superuser
        ' linked only to sucursal 3 gets just sucursal 3.
        Dim l = lst_Sucursal.FindAll(Function(s) (u.superusuario OrElse u.lst_UsuarioSucursal.Exists(Function(x) x.sucursal_id = s.id)) AndAlso (Not soloActivas OrElse s.activo))
        ' The TODAS row is a new, unsaved sucursal with id 0, placed first. Its id 0 tells it
        ' apart from stored sucursales.
        If incluirTodas Then l.Insert(0, New sucursal With {.id = 0, .nombre = "TODAS"})
        Return l
    End Function

    Public Function get_lst_SucursalConLogin(Optional incluirTodas As Boolean = False, Optional incluirPublico As Boolean = False, Optional soloActivas As Boolean = False) As List(Of sucursal)
        ' Alias that forwards all three options unchanged.
        Return lst_SucursalConLogin(incluirTodas, incluirPublico, soloActivas)
    End Function

    ''' <summary>Las sucursales de la empresa de la sesión, con una fila TODAS primero si se pide.</summary>
    Public Function lst_SucursalesSesionTodas(Optional incluirTodas As Boolean = True, Optional incluirPublico As Boolean = False, Optional soloActivas As Boolean = False) As List(Of sucursal)
        ' No user-access check here: every sucursal of the session's empresa is included, filtered
        ' only by state when soloActivas is True. incluirTodas defaults to True, unlike
        ' lst_SucursalConLogin.
        Dim l = lstSucursalesEnMiGrupo.FindAll(Function(s) Not soloActivas OrElse s.activo)
        ' The same id-0 TODAS row as in lst_SucursalConLogin, inserted into a new list so the
        ' cached group list is left unchanged.
        If incluirTodas Then l.Insert(0, New sucursal With {.id = 0, .nombre = "TODAS"})
        Return l
    End Function

    Public Function get_lst_SucursalesSesionTodas(Optional incluirTodas As Boolean = True) As List(Of sucursal)
        ' Forwards only incluirTodas, so soloActivas stays False and inactive sucursales are
        ' included.
        Return lst_SucursalesSesionTodas(incluirTodas)
    End Function

    ''' <summary>Las tablas de la base de datos.</summary>
    Public ReadOnly Property lstTables As List(Of dbTABLES)
        Get
            ' Uses the loader overload: dbTABLES.FillList runs once and its result is cached under
            ' lstTables like any other list.
            Return Lista(Of dbTABLES)("lstTables", AddressOf dbTABLES.FillList)
        End Get
    End Property

    ''' <summary>Valores de EstadoFila.</summary>
    Public Class estados_fila
        ''' <summary>
        ''' Single-letter row-state codes: N for inserted, U for modified and D for deleted.
        ''' </summary>
        Public Const Insertado As String = "N"
        Public Const Modificado As String = "U"
        Public Const Borrado As String = "D"
    End Class

    Public Enum tipoMonedaEnum
        ''' <summary>
        ''' Explicit values start at 1, so the default value 0 of an unset tipoMonedaEnum matches
        ''' neither member.
        ''' </summary>
        Pesos = 1
        Dolares = 2
    End Enum

    Public Enum Acceso
        ''' <summary>
        ''' With no explicit values, members number from 0 in order: Sistema is 0 and Primitivo is
        ''' 34. Inserting or reordering members renumbers all that follow, which affects any place
        ''' these are kept or compared as integers.
        ''' </summary>
        Sistema
        Usuario
        Administrador
        Publico
        Privado
        Todos
        eUsuario
        SoloLectura
        Instancia
        Ventas
        Sucursal
        Soporte
        Oculto
        eAdministrador
        VTA
        VENTA
        Solo_Lectura_y_Escritura
        Solo_Lectura
        SoloAdministrador
        SUPER_USUARIO_Lectura_Escritura
        SUPER_USUARIO_Lectura
        Programador
        P
        Modulo
        Leer
        Interno
        GlobalEmpresa
        Funcional
        Desarrollador
        Configuraciones
        Configuracion
        CONTABLE_VENTA
        CONSULTA
        AVANZADO
        Primitivo
    End Enum

    Public Enum MotivoRefresh
        ''' <summary>
        ''' Numbered from 0 (Nuevo) to 10 (Modificado). Modificar and Modificado, and Eliminar and
        ''' Eliminado, are distinct members with different values.
        ''' </summary>
        Nuevo
        Modificar
        Eliminar
        ALTA
        CARGA_FACTURA
        NUEVO_COMPROBANTE
        PREFACTURA_NUEVA
        NUEVO_PEDIDO
        Cobrado
        Eliminado
        Modificado
    End Enum

    Public Enum PermisoDeposito
        ''' <summary>
        ''' Ninguno is 0, which is also the value of a PermisoDeposito that was never assigned.
        ''' </summary>
        Ninguno
        sin_permiso
        Ver_Todos
        VENTA
        TOTAL
        POR_PRODUCTO
        Editable
        DepositoAlCliente
        AnularPrefacturaVenta
        AmbosSinPermiso
    End Enum
End Class
