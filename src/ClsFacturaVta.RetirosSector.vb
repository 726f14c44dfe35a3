' Builds and saves one sales invoice for the products a sector has withdrawn, but only when at
' least one entry is selected. It takes the session branch, user and first active point of sale,
' and makes sure an EXPEDICION customer exists for the sector, creating it and its category link
' if needed. It then picks the invoice type, gets the number prefix, adds one line per selected
' product and a single cash payment for the total. Finally it calls PersistirFacturaVentaCantidad
' and EnviarFacturaFiscalOElectronica, which work on the shared Factura field filled here.
Option Compare Text

Imports modEntities
Imports modFiscal

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Inicializacion"

#End Region

#Region "Metodos Generador"
    Public Sub CargarYPersistirFactura(ByVal sectorCliente As imSectores, ByVal observ As String, ByVal lstPERetiros As List(Of npProductoExistencia))
        'Detalle: Se genera una factura de venta de tipo (B o X) por cada sector que realice retiros.
        Factura = New factura
        ' With no selected entry the method does nothing more, but the shared Factura field has
        ' already been replaced by an empty invoice.
        If lstPERetiros.Exists(Function(x) x.seleccionada) Then
            With Factura
                .EstadoFila = ClsMain.enumEstadoFilaDB.Nuevo
                ' Takes the first point of sale of the session branch with v_Baja = 0, and throws
                ' before any database write if none exists.
                Dim oPto_vta As pto_vta = ClsVariablesSesion.Instancia.Sucursal.lst_pto_vta.Find(Function(x) x.v_Baja = 0)
                If oPto_vta Is Nothing Then
                    Throw New Exception("No está configurado un Pto. Vta. para la Sucursal.")
                End If
                ' The point of sale's conciliado flag drives two later choices: the invoice type
                ' and whether each line gets a VAT rate.
                .conciliado = oPto_vta.conciliado
                .Sucursal = ClsVariablesSesion.Instancia.Sucursal
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .Usuario = ClsVariablesSesion.Instancia.Usuario
                .usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
                .fecha = ClsVariablesSesion.Instancia.FechaHoy
                ' Joins the sector value and description with a space, so Valor "12" and
                ' Descripcion "Taller" give "12 Taller".
                .vSectorDestino = sectorCliente.Valor & " " & sectorCliente.Descripcion
                .observacion = observ.Trim

                ' Formalizo con el cliente expedicion ficticio
                Dim entCte_Expedicion As entidad = entidad.FillByApeyNom(sectorCliente.Valor, ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")?.id)
                ' The lookup uses the sector value and the EXPEDICION category id, which is
                ' Nothing if that category is absent. A result with id 0 counts as not found, so a
                ' new customer is created.
                If entCte_Expedicion Is Nothing OrElse entCte_Expedicion.id = 0 Then
                    entCte_Expedicion = New entidad
                    Dim oCte_Expedicion As New cliente
                    With oCte_Expedicion
                        .apellido = sectorCliente.Valor
                        .nombre = sectorCliente.Descripcion
                        .iva = "CONSUMIDOR FINAL"
                        .localidad_id = ClsVariablesSesion.Instancia.Sucursal.localidad_id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        .profesion_id = ClsEnumerados.Instancia.Profesiones.First.id
                        .ocupacion_id = ClsEnumerados.Instancia.Ocupaciones.First.id
                        ' The insert runs on the session connection and transaction, and the
                        ' returned id becomes the entity id. The iva is copied so the type lookup
                        ' below sees "CONSUMIDOR FINAL".
                        entCte_Expedicion.id = oCte_Expedicion.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        entCte_Expedicion.iva = .iva

                        Dim oCliCliCatEXP As cliente_categoria = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                        ' The category link is written only when the EXPEDICION category exists
                        ' with a nonzero id.
                        If Not oCliCliCatEXP Is Nothing AndAlso oCliCliCatEXP.id <> 0 Then
                            Dim oCuentaClienteClienteCat As New cliente_cliente_cat
                            oCuentaClienteClienteCat.cliente_categoria_id = oCliCliCatEXP.id
                            oCuentaClienteClienteCat.EstadoFila = ClsMain.enumEstadoFilaDB.Nuevo

                            ' Every existing link is marked "D" before the new "N" link is added,
                            ' so the loop below leaves the customer with only the EXPEDICION
                            ' category.
                            For Each cClienteClienteCat In .lst_ClienteClienteCat
                                cClienteClienteCat.EstadoFila = "D"c
                            Next
                            .lst_ClienteClienteCat.Add(oCuentaClienteClienteCat)

                            For Each ClienteClienteCat In .lst_ClienteClienteCat
                                If ClienteClienteCat.EstadoFila = "N" Then
                                    ' New links take entidad_id from the customer object being
                                    ' filled, not from entCte_Expedicion.
                                    ClienteClienteCat.entidad_id = .entidad_id
                                    ClienteClienteCat.Insert(getConn, gettrn)
                                ElseIf ClienteClienteCat.EstadoFila = "D" Then
                                    ClienteClienteCat.Delete(getConn, gettrn)
                                End If
                            Next
                        End If
                    End With
                End If
                .Entidad = entCte_Expedicion
                .entidad_id = entCte_Expedicion.id

                ' Keeps only the first type that getTipoDeFactura returns for the company's and
                ' the customer's VAT conditions and this point of sale.
                Dim strTipo As String = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, entCte_Expedicion.iva, False, oPto_vta.vEsImpresoraFiscal, True, True, False).FirstOrDefault
                ' Conciliated invoices use the found type. Non-conciliated ones are always "B". A
                ' conciliated invoice with no type found keeps whatever tipo it already had.
                If .conciliado _
                        AndAlso Not strTipo Is Nothing Then
                    .tipo = strTipo
                Else
                    If Not .conciliado Then
                        .tipo = "B"
                    End If
                End If
                .tipo_factura = "VENTA"
                .pto_vta_id = oPto_vta.id
                .Pto_vta = oPto_vta
                Dim oClsVentaAgilProdCant As New ClsVentaAgilProdCant
                oClsVentaAgilProdCant.Factura = Factura
                With oPto_vta
                    ' The fiscal printer is checked only for fiscal points of sale with a linked
                    ' fiscal pto_vta_id. EPSON_TICKET uses its own class, and any other brand goes
                    ' through a ClsFiscal on the helper.
                    If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                        If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            Dim oFiscal As New ClsFiscalEPSONTICKET(oPto_vta)
                            If oFiscal.ControlarSiTieneFiscal Then
                                oFiscal.InicializarFinalizar(False)
                            End If
                        Else
                            If oClsVentaAgilProdCant.iFiscal Is Nothing Then
                                oClsVentaAgilProdCant.iFiscal = New ClsFiscal
                            End If
                            oClsVentaAgilProdCant.iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal)
                        End If
                    End If
                End With
                ' The number prefix depends on tipo, so the type has to be settled before this
                ' call.
                .nro_factura = oClsVentaAgilProdCant.GetPrefijoNroFactura(.tipo, oPto_vta)

                'Ingreso las lineas de FV
                Factura.lst_FacturaLinea.Clear()
                ' Adds one invoice line per selected entry, in list order, priced at the product's
                ' sale price in pesos.
                For Each pe As npProductoExistencia In lstPERetiros.FindAll(Function(x) x.seleccionada)
                    FacturaLinea = New factura_linea
                    With FacturaLinea
                        .Factura = Factura
                        .EstadoFila = ClsMain.enumEstadoFilaDB.Nuevo
                        .producto_id = pe.producto_id
                        .Producto = pe.Producto
                        .ProductoCantidad = pe.ProductoCantidad
                        .deposito_id = pe.deposito_id
                        .v_deposito_id = .deposito_id
                        .cantidad = pe.cantidad
                        .descripcion = pe.Producto.descripcion
                        .precio = pe.Producto.vPrecioVta
                        .cod_bar = pe.Producto.v_CodigoBarra
                        .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos

                        ' VAT is resolved only for conciliated invoices. Otherwise iva and
                        ' vTipoIvaAdic keep the line's defaults.
                        If Factura.conciliado Then
                            Dim strIva As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If pe.Producto.id > 0 Then
                                ' Saved products get their VAT from ObtenerIVA, using only
                                ' calculation rows for the session company. Unsaved ones use the
                                ' default parameter when it is numeric.
                                .iva = pe.Producto.ObtenerIVA(pe.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                .vTipoIvaAdic = .vProducto.vTipoIvaAdic
                            Else
                                If IsNumeric(strIva) Then
                                    .iva = CType(strIva, Decimal)
                                End If
                            End If

                            Dim lbCambio As Boolean = False
                            ' Zero VAT with a blank or "G" type, or any trabajo_precio_id, falls
                            ' back to the default. A parameter of "21" gives iva 21 and type "G".
                            ' A non-numeric parameter is stored as vTipoIvaAdic and leaves iva
                            ' unchanged.
                            If .iva = 0 Then
                                If String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G" Then
                                    lbCambio = True
                                End If
                            End If

                            If .trabajo_precio_id > 0 Then
                                lbCambio = True
                            End If

                            If lbCambio Then
                                If IsNumeric(strIva) Then
                                    .iva = CType(strIva, Decimal)
                                    .vTipoIvaAdic = "G"
                                Else
                                    .vTipoIvaAdic = strIva
                                End If
                            End If
                        End If
                    End With
                    Factura.lst_FacturaLinea.Add(FacturaLinea)
                Next

                'Ingreso los Pagos
                .lst_Pago.Clear()
                Dim nPago As New pago
                With nPago
                    ' The payment equals vTotalFacturaAFecha, which is read only after all lines
                    ' are added, so the lines must come first.
                    .importe = Factura.vTotalFacturaAFecha

                    Dim lstFormasOrdenadas As New List(Of forma_pago)
                    ' Payment forms are kept if they are linked to the session branch and
                    ' applicable to "cliente", then ordered and filtered of uncollectible ones.
                    ' The first EFECTIVO form is used. If none exists the method throws, after any
                    ' customer insert above has already run.
                    lstFormasOrdenadas = ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And f.aplicable.ToLower.Contains("cliente")).OrderBy(Function(f) f.orden).ToList
                    lstFormasOrdenadas = forma_pago.ExcluirIncobrable(lstFormasOrdenadas)
                    Dim oFPago_Efectivo As forma_pago = Nothing
                    If lstFormasOrdenadas.Any Then oFPago_Efectivo = lstFormasOrdenadas.Find(Function(x) x.tipo = "EFECTIVO")
                    If Not oFPago_Efectivo Is Nothing Then
                        .forma_pago_id = oFPago_Efectivo.id
                    Else
                        Throw New Exception("No está configurada la forma de pago de tipo EFECTIVO")
                    End If
                End With
                .lst_Pago.Add(nPago)

                'Bajo Stock
                Call PersistirFacturaVentaCantidad(False, False)
                ' Once the invoice is saved and stock is lowered by the previous call, it is sent
                ' for fiscal or electronic issuing.
                Call EnviarFacturaFiscalOElectronica(True, "")

            End With
        End If
    End Sub

#End Region

End Class
