Imports MySql.Data.MySqlClient

' Miembros de las entidades que usa la pantalla de venta de existencia (FrmFacturaExistencia) y sus diálogos.

Partial Public Class producto
    ''' <summary>
    ''' Precio de venta del producto para la lista de precios dada: el precio del producto con el porcentaje de la lista
    ''' (adicional "porcentaje" de lista_precio), con IVA si se pide.
    ''' </summary>
    Public Function ObtenerPrecioVta(lstCalculos As List(Of producto_calculo), conIva As Boolean, cantidad As Decimal, listaPrecioId As Integer) As Decimal
        Dim precio As Decimal = precio_vta
        If listaPrecioId > 0 Then
            Dim lp As New lista_precio
            If lp.Fill(listaPrecioId, ClsVariablesSesion.Instancia.getConn) Then precio *= 1 + CDec(Val(lp.getAdicional("porcentaje"))) / 100
        End If
        If conIva Then precio *= 1 + ObtenerIVA(lstCalculos, True) / 100
        Return Math.Round(precio, 2, MidpointRounding.AwayFromZero)
    End Function


    ''' <summary>Costo del producto sin impuestos (adicional "costo").</summary>

    ''' <summary>Un producto dado de baja no se vende desde el escritorio; se avisa y devuelve False.</summary>
    Public Shared Function ValidarVentaEscritorio(prod As producto) As Boolean
        If prod Is Nothing OrElse Not prod.vDadoDeBajo Then Return True
        MessageBox.Show("El producto " & prod.cod_bar & " - " & prod.descripcion & " está dado de baja y no se puede vender.", "Producto dado de baja",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function
End Class

Partial Public Class factura_linea

    <TablaDB.NoColumna>
    Public ReadOnly Property vCodigoCompleto As String
        Get
            Return If(cod_bar <> "", cod_bar, If(vProducto IsNot Nothing, vProducto.cod_bar, ""))
        End Get
    End Property

    Public Property Contrato As contrato
        Get
            Return Ref(Of contrato)(NameOf(contrato_id))
        End Get
        Set(value As contrato)
            SetRef(NameOf(contrato_id), value)
        End Set
    End Property
End Class

Partial Public Class cheque
    ''' <summary>El cheque tiene cargados número, banco, importe y vencimiento.</summary>
End Class

Partial Public Class equipo
    <TablaDB.NoColumna>
    Public ReadOnly Property vDatosCargados As Boolean
        Get
            Return id > 0 OrElse getAdicional("descripcion") <> ""
        End Get
    End Property
End Class

Partial Public Class vehiculo
    <TablaDB.NoColumna>
    Public ReadOnly Property vDatosCargados As Boolean
        Get
            Return id > 0 OrElse getAdicional("chapa") <> ""
        End Get
    End Property

    <TablaDB.NoColumna>
    Public ReadOnly Property vChapaMarcaModelo As String
        Get
            Return String.Join(" ", {getAdicional("chapa"), getAdicional("marca"), getAdicional("modelo")}.Where(Function(x) x <> ""))
        End Get
    End Property
End Class

Partial Public Class vehiculo_estado
    <TablaDB.NoColumna>
    Public ReadOnly Property vDatosCargados As Boolean
        Get
            Return id > 0 OrElse adicionales <> ""
        End Get
    End Property
End Class

Partial Public Class remito_linea
    Public Shared Function FillListByRemito(remitoId As Integer, conn As MySqlConnection) As List(Of remito_linea)
        Return FillListBy(Of remito_linea)(conn, "remito_id", remitoId)
    End Function

    ''' <summary>Lo que falta facturar de la línea: su cantidad menos lo facturado en la línea de factura vinculada.</summary>
    <TablaDB.NoColumna>
    Public ReadOnly Property v_CantidadPendienteFacturaLinea As Decimal
        Get
            If vEstaAnulada Then Return 0
            If factura_linea_id = 0 Then Return cantidad
            Dim fl As New factura_linea
            If Not fl.Fill(factura_linea_id, ClsVariablesSesion.Instancia.getConn) OrElse fl.EstadoFila = "D" Then Return cantidad
            Return Math.Max(0, cantidad - fl.cantidad)
        End Get
    End Property

    <TablaDB.NoColumna>
    Public Property vCantidadPendienteParcialFL As Decimal
End Class

Partial Public Class presupuesto
    <TablaDB.NoColumna>
    Public Property vVencimientoAdic As String
        Get
            Return getAdicional("vencimiento")
        End Get
        Set(value As String)
            setAdicional("vencimiento", value)
        End Set
    End Property

    <TablaDB.NoColumna>
    Public Property pto_vta_id As Integer
        Get
            Return CInt(Val(getAdicional("pto_vta_id")))
        End Get
        Set(value As Integer)
            setAdicional("pto_vta_id", value)
        End Set
    End Property


    ''' <summary>Vuelve a leer el presupuesto guardado (con sus listas en blanco para que se recarguen).</summary>
    Public Sub Refresh()
        If id > 0 Then Fill(id, ClsVariablesSesion.Instancia.getConn)
    End Sub
End Class

Partial Public Class prefactura
    <TablaDB.NoColumna>
    Public Property vFechahoraAdic As Date
        Get
            Dim v = getAdicional("fechahora")
            Return If(IsDate(v), CDate(v), Date.MinValue)
        End Get
        Set(value As Date)
            setAdicional("fechahora", value.ToString("yyyy-MM-dd HH:mm:ss"))
        End Set
    End Property
End Class

Partial Public Class factura
    <TablaDB.NoColumna>
    Public Property vAdicInteresMora As Decimal
        Get
            Return CDec(Val(getAdicional("interes_mora")))
        End Get
        Set(value As Decimal)
            setAdicional("interes_mora", value.ToString(Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <TablaDB.NoColumna>
    Public Property vDelicoinsActualizadosAdic As Integer
        Get
            Return CInt(Val(getAdicional("delicoins_actualizados")))
        End Get
        Set(value As Integer)
            setAdicional("delicoins_actualizados", value)
        End Set
    End Property
End Class

Partial Public Class reserva
    <TablaDB.NoColumna>
    Public Property nro_reserva As String
        Get
            Dim v = getAdicional("nro_reserva")
            Return If(v <> "", v, CStr(id))
        End Get
        Set(value As String)
            setAdicional("nro_reserva", value)
        End Set
    End Property
End Class

Partial Public Class cliente
    ''' <summary>Para facturar el cliente necesita nombre, documento o CUIT y condición de IVA; devuelve en err lo que falta.</summary>
    Public Shared Function TieneDatosObligatorios(cli As cliente, ByRef err As String) As Boolean
        Dim falta As New List(Of String)
        If String.IsNullOrWhiteSpace(cli.ApeyNom) Then falta.Add("nombre")
        If String.IsNullOrWhiteSpace(cli.cuil) AndAlso cli.nro_documento = 0 Then falta.Add("documento o CUIT")
        If String.IsNullOrWhiteSpace(cli.iva) Then falta.Add("condición de IVA")
        err = If(falta.Any, "Faltan datos del cliente: " & String.Join(", ", falta), "")
        Return Not falta.Any
    End Function

    ''' <summary>La condición de IVA sirve para facturarle a su nombre: un CUIT válido, o consumidor final si se admite.</summary>
    Public Function CondicionIvaValida(admiteConsumidorFinal As Boolean) As Boolean
        If admiteConsumidorFinal AndAlso (String.IsNullOrWhiteSpace(iva) OrElse iva.ToUpper.StartsWith("CONSUMIDOR")) Then Return True
        Dim cuit As String = New String(If(cuil, "").Where(AddressOf Char.IsDigit).ToArray)
        If cuit.Length <> 11 Then Return False
        Dim pesos = {5, 4, 3, 2, 7, 6, 5, 4, 3, 2}
        Dim suma = Enumerable.Range(0, 10).Sum(Function(i) (AscW(cuit(i)) - 48) * pesos(i))
        Dim dv = 11 - suma Mod 11
        If dv = 11 Then dv = 0
        If dv = 10 Then dv = 9
        Return dv = AscW(cuit(10)) - 48
    End Function

    ''' <summary>Lo que el cliente debe en su cuenta corriente (los asientos de MovimientosCtaCte) con vencimiento posterior a la fecha.</summary>
    Public Function DeudaAVencer(fecha As Date) As Decimal
        Dim aVencer = MovimientosCtaCte().Where(Function(m) m.vencimiento.Date > fecha.Date).Sum(Function(m) m.debe - m.haber)
        Return Math.Max(0D, Math.Min(Saldo(), aVencer))
    End Function
End Class

Partial Public Class npProductoExistencia
End Class

Partial Public Class salutacion
    <TablaDB.NoColumna>
    Public ReadOnly Property Salutacion_categoria As salutacion_categoria
        Get
            Return Cache(Function()
                             Dim c As New salutacion_categoria
                             Dim id As Integer = CInt(Val(getAdicional("salutacion_categoria_id")))
                             If id > 0 Then c.Fill(id, ClsVariablesSesion.Instancia.getConn)
                             Return c
                         End Function)
        End Get
    End Property
End Class

Partial Public Class salutacion_categoria
    Inherits TablaDB.ClsEntidadAbstract

End Class
