Imports MySql.Data.MySqlClient

Partial Public Class cliente
    Inherits entidad

    ''' <summary>El apellido y nombre del cliente: el de su entidad.</summary>
    Public ReadOnly Property AyNCliente As String
        Get
            Return ApeyNom
        End Get
    End Property
    Public Property baja_cliente As String
    ''' <summary>El cupo (límite) de la cuenta corriente del cliente; 0: sin cuenta corriente.</summary>
    Public Property cupo As Decimal
    Public Property lstMail As List(Of mail)
        Get
            Return RefList(Of mail)("cliente_id")
        End Get
        Set(value As List(Of mail))
            SetCache(value)
        End Set
    End Property
    Public Property lstPresupuesto As List(Of presupuesto)
        Get
            Return RefList(Of presupuesto)("entidad_id")
        End Get
        Set(value As List(Of presupuesto))
            SetCache(value)
        End Set
    End Property
    Public Property lst_ClienteClienteCat As List(Of cliente_cliente_cat)
        Get
            Return RefList(Of cliente_cliente_cat)("cliente_id")
        End Get
        Set(value As List(Of cliente_cliente_cat))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Cliente_sucursal As List(Of cliente_sucursal)
        Get
            Return RefList(Of cliente_sucursal)("cliente_id")
        End Get
        Set(value As List(Of cliente_sucursal))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Contrato As List(Of contrato)
        Get
            Return RefList(Of contrato)("cliente_id")
        End Get
        Set(value As List(Of contrato))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Relacion As List(Of relacion)
        Get
            Return RefList(Of relacion)("cliente_id")
        End Get
        Set(value As List(Of relacion))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Telefono As List(Of telefono)
        Get
            Return RefList(Of telefono)("cliente_id")
        End Get
        Set(value As List(Of telefono))
            SetCache(value)
        End Set
    End Property
    Public Property ocupacion_id As Integer
    Public Property profesion_id As Integer
    Public Property sucursal_id As Integer
    Public Property CanalVentaEntidadSucursalId As Integer
    ''' <summary>Las categorías del cliente, como las tiene en caché ClsEnumerados.</summary>
    Public ReadOnly Property ClienteCatB As List(Of cliente_categoria)
        Get
            Return ClsEnumerados.Instancia.lstClienteCategoria.FindAll(Function(cc) lst_ClienteClienteCat.Exists(Function(x) x.cliente_categoria_id = cc.id))
        End Get
    End Property
    Public Property EstadoFila_cliente As String
    Public Property cobrador As Boolean
    Public Property identificador_fiscal_codigo As String
    Public Property legajo As String
    Public Property lista_precio_id As Integer
    Public Property lstEntidadCaracteristica As List(Of entidad_caracteristica)
        Get
            Return RefList(Of entidad_caracteristica)("cliente_id")
        End Get
        Set(value As List(Of entidad_caracteristica))
            SetCache(value)
        End Set
    End Property
    Public Property lst_ClienteUsuarioSucursal As List(Of cliente_usuario_sucursal)
        Get
            Return RefList(Of cliente_usuario_sucursal)("cliente_id")
        End Get
        Set(value As List(Of cliente_usuario_sucursal))
            SetCache(value)
        End Set
    End Property
    ''' <summary>El id de la entidad del cliente (es el mismo id).</summary>
    <TablaDB.NoColumna>
    Public Property entidad_id As Integer
        Get
            Return id
        End Get
        Set(value As Integer)
            id = value
        End Set
    End Property

    ''' <summary>La entidad del cliente: el mismo objeto.</summary>
    <TablaDB.NoColumna>
    Public Property Entidad As entidad
        Get
            Return Me
        End Get
        Set(value As entidad)
            If value IsNot Nothing Then id = value.id
        End Set
    End Property

    Public Function FillBycliente(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public Function FillByEntidad(entidad_id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(entidad_id, conn)
    End Function


    ''' <summary>Si el cliente está bloqueado para facturar (adicional "bloqueado").</summary>
    Public Function EstaBloqueado() As Boolean
        Return getAdicional("bloqueado") = "1"
    End Function

    ''' <summary>
    ''' Los asientos de la cuenta corriente del cliente: los del registro real de la entidad en las cuentas de las formas de pago CTA CTE
    ''' (no los de una factura ficticia, como la de productos de una facturación con garantía separada).
    ''' </summary>
    Private Const AsientosCtaCte = "entidad_id = @p0 AND reg_real = 1 AND cuenta_id IN (SELECT cuenta_id FROM forma_pago WHERE tipo = @p5 AND cuenta_id <> 0)"

    ''' <summary>
    ''' El saldo del cliente en su cuenta corriente (debe menos haber de sus asientos en las cuentas de las formas de pago CTA CTE):
    ''' positivo es deuda, negativo crédito a favor.
    ''' conciliado filtra los asientos conciliados o no (Nothing: todos); lstSucursalId, las sucursales (Nothing: todas).
    ''' </summary>
    Public Function Saldo(Optional hasta As Date = Nothing, Optional conciliado As Boolean? = Nothing, Optional lstSucursalId As List(Of Integer) = Nothing,
                          Optional desde As Date = Nothing) As Decimal
        Dim where = "SELECT COALESCE(SUM(debe - haber), 0) FROM libro_diario WHERE " & AsientosCtaCte
        If hasta > #1/1/1900# AndAlso hasta <> Date.MaxValue Then where &= " AND fecha <= @p1"
        If desde > #1/1/1900# Then where &= " AND fecha >= @p2"
        If conciliado.HasValue Then where &= " AND conciliado = @p3"
        If lstSucursalId IsNot Nothing Then where &= " AND sucursal_id IN (@p4)"
        Using cmd = Comando(where, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva,
                            {id, hasta, desde, conciliado.GetValueOrDefault, If(lstSucursalId, New List(Of Integer)), "CTA CTE"})
            Return CDec(cmd.ExecuteScalar)
        End Using
    End Function

    ''' <summary>Los asientos que suma Saldo() sin filtros, por fecha: los movimientos de la cuenta corriente del cliente.</summary>
    Public Function MovimientosCtaCte() As List(Of libro_diario)
        Return FillListWhere(Of libro_diario)(ClsVariablesSesion.Instancia.getConn, AsientosCtaCte & " AND (debe <> 0 OR haber <> 0) ORDER BY fecha, id",
                                              id, Nothing, Nothing, Nothing, Nothing, "CTA CTE")
    End Function

    ''' <summary>El saldo en cuenta corriente del cliente.</summary>
    Public Function SaldoCtaCte() As Decimal
        Return Saldo()
    End Function

    ''' <summary>Si el cliente opera con la forma de pago del tipo (adicional opera_con; sin él, con todas).</summary>
    Public Function get_OperaCon(tipo As String) As Boolean
        Return String.IsNullOrWhiteSpace(getAdicional("opera_con")) OrElse hasAdicional("opera_con", tipo)
    End Function

    ''' <summary>La lista de precios del cliente.</summary>
    Public Function IdListaPrecioEnSucursal() As Integer
        Return lista_precio_id
    End Function

    ''' <summary>Vuelve a leer el cliente y olvida sus listas.</summary>
    Public Sub Refresh()
        If id > 0 Then Fill(id, ClsVariablesSesion.Instancia.getConn)
    End Sub

    Public Shared Function FillListByClienteIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of cliente)
        Return FillListWhere(Of cliente)(conn, "id IN (@p0) ORDER BY id", ids)
    End Function

    Public ReadOnly Property vBaja As Boolean
        Get
            Return baja
        End Get
    End Property

    ''' <summary>Condición del cliente ante Ingresos Brutos, a la que se aplican las percepciones.</summary>
    <TablaDB.NoColumna>
    Public Property iibb As String
        Get
            Return getAdicional("iibb")
        End Get
        Set(value As String)
            setAdicional("iibb", value)
        End Set
    End Property

    Public Shared Function FillListByEntidadIdsCliente(ids As List(Of Integer), conn As MySqlConnection, incluirBajas As Boolean) As List(Of cliente)
        Dim lst = FillListBy(Of cliente)(conn, "id", ids)
        Return If(incluirBajas, lst, lst.FindAll(Function(c) Not c.baja))
    End Function

    ''' <summary>Los clientes del usuario de la tienda web.</summary>
    Public Shared Function FillListByIdWeb(idWeb As Integer, conn As MySqlConnection) As List(Of cliente)
        Return FillListBy(Of cliente)(conn, "id_web", idWeb)
    End Function
End Class
