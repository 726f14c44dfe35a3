Imports MySql.Data.MySqlClient

' Miembros de las entidades que usan las promociones (nueva y pronto consumo), los productos y sus lotes por vencer.

Partial Public Class promocion
    ''' <summary>La fecha de fin, o vacío si la promoción no tiene fin.</summary>
    Public ReadOnly Property finPromo As String
        Get
            Return If(fecha_fin <= #1/1/1900#, "", fecha_fin.ToShortDateString)
        End Get
    End Property

    Public ReadOnly Property vStrFechaBaja As String
        Get
            Return If(vDadaDeBaja, fecha_baja.ToShortDateString, "")
        End Get
    End Property

    Public Property cliente_categoria_id As Integer

    ''' <summary>La cuenta del descuento.</summary>
    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property

    ''' <summary>La cuenta del recargo.</summary>
    Public Property CuentaRecargo As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_recargo_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_recargo_id), value)
        End Set
    End Property

    Public Property Marketing As marketing
        Get
            Return Ref(Of marketing)(NameOf(marketing_id))
        End Get
        Set(value As marketing)
            SetRef(NameOf(marketing_id), value)
        End Set
    End Property

    Public Property Cliente_categoria As cliente_categoria
        Get
            Return Ref(Of cliente_categoria)(NameOf(cliente_categoria_id))
        End Get
        Set(value As cliente_categoria)
            SetRef(NameOf(cliente_categoria_id), value)
        End Set
    End Property

    Public Property Empresa As empresa
        Get
            Return Ref(Of empresa)(NameOf(empresa_id))
        End Get
        Set(value As empresa)
            SetRef(NameOf(empresa_id), value)
        End Set
    End Property
End Class

Partial Public Class promocion_linea
    Public Property orden As Integer
    Public Property finPromo As String
    Public Property lista_precio_id As Integer
    Public Property sucursal_id As Integer
    Public Property fecha_baja As Date

    ''' <summary>Las combinaciones de otras líneas que nombran a esta como combinable.</summary>
    Public Property lstPromocionLineaCombina As List(Of promocion_linea_combinable)
        Get
            Return RefList(Of promocion_linea_combinable)("promocion_linea_combinable_id")
        End Get
        Set(value As List(Of promocion_linea_combinable))
            SetCache(value)
        End Set
    End Property

    Public Property ListaPrecio As lista_precio
        Get
            Return Ref(Of lista_precio)(NameOf(lista_precio_id))
        End Get
        Set(value As lista_precio)
            SetRef(NameOf(lista_precio_id), value)
        End Set
    End Property

    Public ReadOnly Property v_ListaPrecioNombre As String
        Get
            Return If(lista_precio_id > 0, ListaPrecio.nombre, "TODAS")
        End Get
    End Property

    Public ReadOnly Property vNombreSucursal As String
        Get
            If sucursal_id = 0 Then Return "TODAS"
            Dim s As New sucursal
            Return If(s.Fill(sucursal_id, ClsVariablesSesion.Instancia.getConn), s.nombre, "")
        End Get
    End Property

    Public ReadOnly Property vDadaDeBaja As Boolean
        Get
            Return fecha_baja > #1/1/1900#
        End Get
    End Property

    Public ReadOnly Property vStrFechaBaja As String
        Get
            Return If(vDadaDeBaja, fecha_baja.ToShortDateString, "")
        End Get
    End Property

    Public ReadOnly Property vDetalleAutomatica As String
        Get
            Return If(vAutomaticaAdic, "SI", "NO")
        End Get
    End Property

    ''' <summary>El fin de la línea, o el de su promoción cuando la línea no tiene uno propio.</summary>
    Public ReadOnly Property v_finPromo As String
        Get
            If Not String.IsNullOrEmpty(finPromo) Then Return finPromo
            Return If(Promocion.fecha_fin <= #1/1/1900#, "", Promocion.fecha_fin.ToShortDateString)
        End Get
    End Property

    Public ReadOnly Property vTope As String
        Get
            Return If(tope, "")
        End Get
    End Property

    ''' <summary>El tope que se puede superar con autorización (adicional "tope_autorizado").</summary>
    Public ReadOnly Property vTopeAut As String
        Get
            Return getAdicional("tope_autorizado")
        End Get
    End Property

    Public ReadOnly Property vEditarCombinacionesStr As String
        Get
            Return "Editar"
        End Get
    End Property

    ''' <summary>Las líneas con las que se combina esta, en los dos sentidos.</summary>
    Public ReadOnly Property vCombinaciones As String
        Get
            Dim otras = lstPromocionLineaCombinable.Where(Function(c) c.EstadoFila <> "D").Select(Function(c) c.PromocionLineaCombinable.descripcion).
                Concat(lstPromocionLineaCombina.Where(Function(c) c.EstadoFila <> "D").Select(Function(c) c.PromocionLinea.descripcion))
            Return String.Join(", ", otras.Distinct)
        End Get
    End Property
End Class

Partial Public Class promocion_linea_combinable
    ''' <summary>La línea que se puede combinar con promocion_linea_id.</summary>
    Public Property promocion_linea_combinable_id As Integer

    ''' <summary>La línea de la grilla a la que pertenece esta combinación.</summary>
    Public Property vPromoLinReferencia As promocion_linea

    Public Property PromocionLinea As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_id), value)
        End Set
    End Property

    Public Property PromocionLineaCombinable As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_combinable_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_combinable_id), value)
        End Set
    End Property
End Class

Partial Public Class marketing
    Public Property fecha As Date
End Class

Partial Public Class lista_precio
    Public Property nombre As String
End Class

Partial Public Class cuenta
    Public ReadOnly Property v_IdDescripcion As String
        Get
            Return id & " - " & descripcion
        End Get
    End Property
End Class

Partial Public Class cliente_categoria
    ''' <summary>Carga el combo con todas las categorías de cliente (muestra la categoría, el valor es el id).</summary>
    Public Shared Sub SetComboBox(cbx As ComboBox)
        cbx.DisplayMember = "categoria"
        cbx.ValueMember = "id"
        cbx.DataSource = FillListAll(Of cliente_categoria)(ClsVariablesSesion.Instancia.getConn).OrderBy(Function(c) c.categoria).ToList
    End Sub
End Class

Partial Public Class sector
    Public ReadOnly Property vEsTipoVenta As Boolean
        Get
            Return String.Equals(tipo, "VENTA", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property
End Class

Partial Public Class deposito
    Public ReadOnly Property v_NroNombre As String
        Get
            Return nro_deposito & " - " & nombre
        End Get
    End Property
End Class

Partial Public Class gasto_tipo
    ''' <summary>El grupo de gastos al que pertenece el tipo (p. ej. GASTOS BAJA).</summary>
    Public Property pertenece As String
End Class

Partial Public Class producto_lote
    ''' <summary>Los lotes del depósito (0: todos) y del producto (0: todos) que vencen entre desde y hasta (sin fecha: sin límite).</summary>
    Public Shared Function FillListByParameters(conn As MySqlConnection, desde As Date, hasta As Date, producto_id As Integer, deposito_id As Integer) As List(Of producto_lote)
        Return FillListWhere(Of producto_lote)(conn, "cantidad > 0 AND (@p0 = 0 OR producto_id = @p0) AND (@p1 = 0 OR deposito_id = @p1) AND " &
                                               "(@p2 = 0 OR vencimiento >= @p3) AND (@p4 = 0 OR vencimiento <= @p5) ORDER BY vencimiento, id",
                                               producto_id, deposito_id, If(desde <= #1/1/1900#, 0, 1), desde.Date, If(hasta <= #1/1/1900#, 0, 1), hasta.Date.AddDays(1).AddSeconds(-1))
    End Function

    ''' <summary>Lee el producto y el depósito de cada lote.</summary>
    Public Shared Sub CargarRelaciones(lst As List(Of producto_lote))
        For Each l In lst
            l.Producto.ToString()
            l.Deposito.ToString()
        Next
    End Sub

    Public ReadOnly Property vProductoLote As producto_lote
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property vStrEstadoVencimiento As String
        Get
            If vencimiento <= #1/1/1900# Then Return ""
            Return If(vencimiento.Date < ClsVariablesSesion.Instancia.FechaHoy.Date, "VENCIDO", "POR VENCER")
        End Get
    End Property

    Public ReadOnly Property vStrCodBarra As String
        Get
            Return Producto.cod_bar
        End Get
    End Property

    Public ReadOnly Property vStrDescripcion As String
        Get
            Return Producto.descripcion
        End Get
    End Property

    Public ReadOnly Property vStrNombDeposito As String
        Get
            Return Deposito.nombre
        End Get
    End Property
End Class

Partial Public Class rubro
    ''' <summary>Los ids del rubro y de todos sus rubros hijos, separados por coma.</summary>
    Public ReadOnly Property v_lstIdRubroHijos As String
        Get
            Dim todos = ClsEnumerados.Instancia.lst_Rubro
            Dim ids As New List(Of Integer) From {id}
            Dim i = 0
            While i < ids.Count
                Dim padre = ids(i)
                ids.AddRange(todos.Where(Function(r) r.rubro_padre_id = padre AndAlso Not ids.Contains(r.id)).Select(Function(r) r.id))
                i += 1
            End While
            Return String.Join(",", ids)
        End Get
    End Property
End Class

Partial Public Class tipo_producto_calculo
    ''' <summary>IMPORTE o PORCENTAJE.</summary>
    Public Property formacalculo As String

    Public ReadOnly Property vDescripcionCompleta As String
        Get
            Return tipo & If(String.IsNullOrEmpty(formacalculo), "", " (" & formacalculo & ")")
        End Get
    End Property

    ''' <summary>La descripción completa apta para nombre de columna.</summary>
    Public ReadOnly Property vDescripcionCompletaColumna As String
        Get
            Return New String(vDescripcionCompleta.Select(Function(c) If(Char.IsLetterOrDigit(c), c, "_"c)).ToArray)
        End Get
    End Property
End Class

Partial Public Class producto_calculo
    Public Shared Function FillListByProductoEmpresaSesion(producto_id As Integer, conn As MySqlConnection) As List(Of producto_calculo)
        Return FillListBy(Of producto_calculo)(conn, "producto_id", producto_id, "empresa_id", ClsVariablesSesion.Instancia.Empresa.id)
    End Function
End Class

Partial Public Class producto_stk
    Public Property utilidad As Decimal

    ''' <summary>Las unidades no vendidas del producto (0: todos), del rubro y de la marca (0: todos), cuyo precio sigue al del producto.</summary>
    Public Shared Function FillListToActualizarPrecio(Optional rubro_id As Integer = 0, Optional marca_id As Integer = 0, Optional conn As MySqlConnection = Nothing,
                                                      Optional producto_id As Integer = 0) As List(Of producto_stk)
        Return FillListWhere(Of producto_stk)(If(conn, ClsVariablesSesion.Instancia.getConn), "vendido = 0 AND (@p0 = 0 OR producto_id = @p0) AND " &
                                              "(@p1 = 0 OR rubro_id = @p1) AND (@p2 = 0 OR marca_id = @p2)", producto_id, rubro_id, marca_id)
    End Function

    Public Shared Sub UpdatePrecioUtilidad(lst As List(Of producto_stk), precio As Decimal, utilidad As Decimal, conn As MySqlConnection, trn As MySqlTransaction)
        For Each ps In lst
            ps.precio = precio
            ps.utilidad = utilidad
            ps.Update(conn, trn)
        Next
    End Sub
End Class

Partial Public Class producto
    ''' <summary>El cálculo de ese tipo propio de la empresa de la sesión, o el precio de venta del producto.</summary>
    Public Function ObtenerPrecioVta(lst As List(Of producto_calculo), Optional tipo As String = "PRECIO VENTA") As Decimal
        Dim p = producto_calculo.Obtener(If(lst, New List(Of producto_calculo)).FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), tipo, 0)
        Return If(p <> 0, p, precio_vta)
    End Function

    ''' <summary>La utilidad (cálculo UTILIDAD), de la empresa de la sesión o de cualquiera.</summary>
    Public Function ObtenerUtilidad(lst As List(Of producto_calculo), soloEmpresaSesion As Boolean) As Decimal
        Dim l = If(lst, New List(Of producto_calculo))
        If soloEmpresaSesion Then l = l.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id)
        Return producto_calculo.Obtener(l, "UTILIDAD", 0)
    End Function

    ''' <summary>El precio de venta guardado del producto: con los cálculos de la base, no los que se están editando.</summary>
    Public Function ObtenerPrecioActual(prod As producto) As Decimal
        Return prod.ObtenerPrecioVta(producto_calculo.FillListByProductoEmpresaSesion(prod.id, ClsVariablesSesion.Instancia.getConn))
    End Function
End Class
