' Builds the sales invoice held in Factura from the work orders in lstOrden. It fills the header
' first, asking the user to pick a client branch when the orders disagree. It then creates one
' line per order in deposit mode, or one line per product and per operation otherwise, all through
' CrearLinea. Payments come next, from the deposit amount or from subtotals grouped by each
' budget's payment method. Vehicle plate and mileage details are appended last to the observation
' text.
Option Compare Text
Imports modRecursos.RecursosLenguaje
Imports modEntities
Imports modFunciones
Imports modEstilos
Imports System.Runtime.CompilerServices
Partial Public Class ClsFacturaVta
    Inherits ClsMain
    ''' <summary>
    ''' concil is copied to the invoice and to each line, otherEntidad replaces the first order's
    ''' client entity, and cargarSenia switches to deposit mode. An early Exit Sub after the header
    ''' has been set leaves Factura partly filled.
    ''' </summary>
    Public Sub CargarFacturaOrdenesVehiculos(concil As Boolean, Optional otraEntidad As entidad = Nothing, Optional cargarSenia As Boolean = False)
        ' With no orders nothing is touched, so Factura keeps whatever it held before.
        If lstOrden.Count = 0 Then Exit Sub

        With Factura
            .EstadoFila = "N"c
            If otraEntidad Is Nothing Then
                .Entidad = lstOrden.First.Cliente.Entidad
            Else
                .Entidad = otraEntidad
            End If
            .entidad_id = .Entidad.Id

            .Cliente = Nothing
            .tipo_factura = "VENTA"
            .conciliado = concil
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

            Dim cliente_sucursal_id As Integer = 0
            ' The first order with a positive client branch becomes the default, so a single
            ' distinct branch needs no prompt, and 0 means no branch.
            If Not lstOrden.Find(Function(x) x.cliente_sucursal_id > 0) Is Nothing Then cliente_sucursal_id = lstOrden.Find(Function(x) x.cliente_sucursal_id > 0).cliente_sucursal_id

            ' When two or more distinct branch ids appear, for example 4 and 7, the user must
            ' choose one. Cancelling exits with the header already set.
            If lstOrden.FindAll(Function(o) (o.cliente_sucursal_id > 0)).Select(Function(x) x.cliente_sucursal_id).Distinct.Distinct.Count > 1 Then
                'pido q elija el cliente sucursal 
                Dim lst = lstOrden.Select(Function(x) x.ClienteSucursal).Where(Function(cs) cs IsNot Nothing).Distinct.ToList
                Dim fcb As New FrmGrillaConBuscador(lst.Select(Function(cs) New With {.Nombre = cs.v_NombreDireccion, .Objeto = cs}).ToList, "Clientes Sucursales Encontrados", False, False)
                ClsEstilo.AplicarEstilo(fcb, ClsVariablesSesion.Instancia)
                If fcb.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                ' The grid dialog returns the chosen ClienteSucursal in Tag, read late-bound for
                ' its id.
                cliente_sucursal_id = fcb.Tag.id
            End If

            .vIdClienteSucAdic = cliente_sucursal_id
            .cliente_sucursal_id = cliente_sucursal_id
            .vCondicionVentaAdic = lstOrden.First.vCondicionVentaAdic
            ' Payments are cleared so that those added below are the only ones on the invoice.
            .lst_Pago.Clear()
            'FIN datos generales factura------------------------
            Dim lstOT As New List(Of orden_trabajo)
            Dim lstOP As New List(Of orden_producto_stk)
            Dim serv_senia As New servicio

            ' A single deposit service is used directly and several are offered for choice. With
            ' none, or no choice made, a message is shown and the method exits before any line is
            ' created.
            If cargarSenia Then
                'pido el servicio a usar como senia
                Dim lstSenia As List(Of servicio) = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.isSenia)
                If lstSenia.Count = 1 Then
                    serv_senia = lstSenia.First
                ElseIf lstSenia.Count > 1 Then
                    Dim frm = New FrmIngresar("Seleccione el concepto de seña a registrar.", "Seña", lstSenia, "id", "vImporteDescripcion", "")
                    If frm.ShowDialog = DialogResult.OK Then serv_senia = frm.Tag Else MessageBox.Show("No indicó el concepto de Seña a registrar.") : Exit Sub
                Else
                    MessageBox.Show("No se encuentra configurado un concepto para SEÑA con un importe predefinido.") : Exit Sub
                End If
            End If
            For Each o In lstOrden
                'OTROS PRODUCTOS
                If cargarSenia Then
                    Dim fl As New factura_linea
                    fl.orden_id = o.id
                    fl.servicio_id = ServicioSenia.id
                    fl.precio = serv_senia.importe
                    fl.iva = serv_senia.iva
                    fl.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    CrearLinea("", serv_senia.descripcion, serv_senia.importe, 0, 0, 0, 0, o.id, concil, 0, 1, 0, 0, serv_senia.id, 0, 0, 0)
                Else
                    ' Voided products and those of type CLIENTE are not invoiced. Each remaining
                    ' product becomes one line with its agreed price, discount and quantity.
                    For Each opsk In o.lst_OrdenProducto_stk.FindAll(Function(x) (Not x.vAnulado And x.tipo <> "CLIENTE"))
                        Dim strDescripcion As String = opsk.descripcion
                        If Not String.IsNullOrWhiteSpace(opsk.descripcion) Then
                            strDescripcion = opsk.descripcion
                        End If
                        Dim serv As New ClsServicios
                        ' Each product line receives both its own deposit id and the id of the
                        ' ClsServicios DepositoOrden.
                        Dim dep = serv.DepositoOrden
                        CrearLinea(opsk.v_ProdCodBar, strDescripcion, opsk.precio_pactado, opsk.bonificacion, opsk.promocion_linea_id, opsk.producto_stk_id, 0, o.id, concil, opsk.producto_id, opsk.cantidad, opsk.deposito_id, dep.id, 0, Convert.ToInt32(opsk.vAdicListaPrecioId), opsk.vOrdenAdic, opsk.vAdicPromocionLineaId)
                        lstOP.Add(opsk)
                    Next
                    'OPERACIONES
                    For Each otsk In o.lst_OrdenTrabajo.FindAll(Function(x) Not x.vAnulado)
                        Dim strDescripcion As String = otsk.observacion
                        CrearLinea(otsk.Trabajo_precio.nro_trabajo, strDescripcion, otsk.vPrecioPactadoPesos, otsk.bonificacion_cliente, otsk.promocion_linea_cliente_id, 0, otsk.trabajo_precio_id, o.id, concil, 0, 1, 0, 0, 0, Convert.ToInt32(otsk.vAdicListaPrecioId), otsk.vOrdenAdic, 0)
                        ' The operation's promotion-percentage extra is copied onto the last line
                        ' of lst_FacturaLinea, taken as the one CrearLinea just created.
                        Dim porcAdi = otsk.getAdicional(factura_linea.vNombreAdicPorcPromocion)
                        If Not String.IsNullOrWhiteSpace(porcAdi) Then
                            Factura.lst_FacturaLinea.Last.setAdicional(factura_linea.vNombreAdicPorcPromocion, factura_linea.PorcPromocionDeAdicional(porcAdi))
                        End If
                        lstOT.Add(otsk)
                    Next
                End If
            Next
            ' Orders 15 and 16 give "O.T. Nro: 15 / O.T. Nro: 16", prefixed with "Seña en concepto
            ' de: " in deposit mode.
            .observacion = IIf(cargarSenia, "Seña en concepto de: ", "") & String.Join(" / ", lstOrden.Select(Function(x) $"O.T. Nro: {x.nro_orden}"))
            If cargarSenia Then
                ' One cash, cash-sale peso payment covers all orders: three orders with a 1000
                ' deposit give 3000. If no such method exists only a message is shown, and the
                ' invoice has no payment.
                Dim fp_contado As forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "EFECTIVO" AndAlso x.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos AndAlso x.vContado)

                If Not fp_contado Is Nothing Then
                    AgregarPagoAFactura(fp_contado, serv_senia.importe * lstOrden.Count)
                Else
                    MessageBox.Show("No se encontró una forma de pago EFECTIVO de CONTADO en PESOS para registrar la seña.")
                End If
                ' Each order that has invoice lines gets a new ORDEN.SEÑA characteristic. Every
                ' line in that group is then pointed at the same order instance that carries it.
                Dim ordCar As caracteristica = ClsEnumerados.Instancia.lstCaracteristicaActivas.Find(Function(x) x.tipo = "ORDEN.SEÑA")
                If Not ordCar Is Nothing Then
                    For Each grpOrden In (From fl In Factura.lst_FacturaLinea
                                          Where fl.orden_id > 0
                                          Group By orden_id = fl.orden_id Into Group).ToList
                        Dim o = grpOrden.Group.First.Orden
                        Dim oc As New orden_caracteristica
                        oc.caracteristica_id = ordCar.id
                        oc.usuario_inicio_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
                        oc.observacion_inicio = serv_senia.descripcion
                        oc.orden_id = o.id
                        oc.EstadoFila = "N"
                        o.lst_OrdenCaracteristica.Add(oc)

                        For Each fle In grpOrden.Group.ToList
                            fle.Orden = o
                        Next
                    Next
                End If
            Else
                ' Subtotals are keyed by the payment method of the linked budget, or 0 when there
                ' is none. For example, operations 500 and 300 under method 2 plus a product 200
                ' with no budget give method 2 = 800 and 0 = 200.
                Dim lstFormaPagoSumatoria = (From ot In lstOT
                                             Where Not ot.vAnulado
                                             Select forma_pago_id = If(ot.presupuesto_linea_id > 0, ot.PresupuestoLinea.Presupuesto.forma_pago_id, 0), subtotal = ot.vSubTotalPrecio).ToList
                lstFormaPagoSumatoria.AddRange((From op In lstOP
                                                Where Not op.vAnulado
                                                Select forma_pago_id = If(op.presupuesto_linea_id > 0, op.PresupuestoLinea.Presupuesto.forma_pago_id, 0), subtotal = op.vSubTotal).ToList)
                For Each fp In (From no In lstFormaPagoSumatoria
                                Group By forma_pago_id = no.forma_pago_id Into Group
                                Select forma_pago_id, subtotal = Group.Sum(Function(y) y.subtotal)).ToList
                    Dim fp_obj = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = fp.forma_pago_id)
                    ' Id 0, or an unknown id, falls back to the first cash peso method.
                    If fp_obj Is Nothing Then
                        fp_obj = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "EFECTIVO" And x.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos)
                    End If
                    ' Each group's total is rounded to two decimals before it becomes a payment.
                    Dim subtot As Decimal = Math.Round(fp.subtotal, 2)
                    AgregarPagoAFactura(fp_obj, subtot)
                Next
            End If

            Dim lstInfo As New List(Of String)
            ' Orders are grouped by vehicle so that each vehicle is described once. Mileage is
            ' listed only when above zero, for example "ABC123 Ford Focus / 85000km".
            For Each o In (From ord In lstOrden Group By ord.vehiculo_id Into Group Select Group.First).ToList
                Dim infoV = o.Vehiculo.vChapaMarcaModelo
                If infoV.Trim <> "" Then lstInfo.Add(infoV)
                Dim km = o.vVehiculoEstado.km_actual
                If km > 0 Then lstInfo.Add(km & "km")
            Next
            ' Vehicle details follow a " || " separator, and nothing is added when none were
            ' found.
            If lstInfo.Any Then .observacion &= " || " & String.Join(" / ", lstInfo)
        End With
    End Sub
End Class
