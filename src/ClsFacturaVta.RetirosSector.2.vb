' Builds and saves a sales invoice for stock withdrawn to a sector, using the session's branch,
' user and date. The first active point of sale of the branch is chosen, and a customer entity
' named after the sector is found or created under the EXPEDICION category. The code then picks
' the invoice type, adds one line per selected stock item and adds a single cash payment for the
' total. It works through the class's shared Factura and FacturaLinea fields before persisting the
' invoice and sending it for fiscal or electronic issuing. Option Compare Text makes every string
' comparison here case-insensitive.
Option Compare Text

Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits ClsMain



    ''' <summary>
    ''' Does nothing beyond resetting Factura when no item in lstPERetiros is selected.
    ''' </summary>
    Public Sub CargarYPersistirFactura(sectorCliente As imSectores, observ As String, lstPERetiros As List(Of npProductoExistencia))

        Factura = New factura
        If lstPERetiros.Exists(Function(x) x.seleccionada) Then
            With Factura
                .EstadoFila = "N"

                ' Uses the first point of sale of the branch that is not marked as deleted, and
                ' aborts the whole invoice when there is none.
                Dim ptovta As pto_vta = ClsVariablesSesion.Instancia.Sucursal.lst_pto_vta.Find(Function(x) x.v_Baja = False)

                If ptovta Is Nothing Then Throw New Exception("No está configurado un Pto. Vta. para la Sucursal.")

                ' This flag later decides both the invoice type and whether IVA is computed for
                ' each line.
                .conciliado = ptovta.conciliado

                .Sucursal = ClsVariablesSesion.Instancia.Sucursal
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .Usuario = ClsVariablesSesion.Instancia.Usuario
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .fecha = ClsVariablesSesion.Instancia.FechaHoy
                ' For example, Valor "S1" and Descripcion "Deposito" give "S1 Deposito".
                .vSectorDestino = sectorCliente.Valor & " " & sectorCliente.Descripcion

                .observacion = observ.Trim

                Dim entExpedicion As entidad
                Dim cliCatExp As cliente_categoria = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                ' Looks up the entity by the sector's Valor and the EXPEDICION category id,
                ' passing 0 when that category is not loaded.
                entExpedicion = entidad.FillByApeyNom(sectorCliente.Valor, If(cliCatExp Is Nothing, 0, cliCatExp.id))

                ' A missing entity or one with id 0 leads to a new client being inserted inside
                ' the session transaction, and the returned id becomes the entity id.
                If entExpedicion Is Nothing OrElse entExpedicion.id = 0 Then
                    entExpedicion = New entidad

                    With New cliente
                        .apellido = sectorCliente.Valor
                        .nombre = sectorCliente.Descripcion
                        .iva = "CONSUMIDOR FINAL"
                        .localidad_id = ClsVariablesSesion.Instancia.Sucursal.localidad_id
                        .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        ' First raises an exception if no profession or occupation is loaded.
                        .profesion_id = ClsEnumerados.Instancia.Profesiones.First.id
                        .ocupacion_id = ClsEnumerados.Instancia.Ocupaciones.First.id
                        entExpedicion.id = .InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                        'Creamos una expedición
                        Dim cliCatGen As cliente_categoria = ClsEnumerados.Instancia.lstClienteCategoria.FirstOrDefault(Function(x) x.categoria = "EXPEDICION")
                        If cliCatGen IsNot Nothing AndAlso cliCatGen.id <> 0 Then
                            Dim cc As New cliente_cliente_cat
                            With cc
                                .cliente_categoria_id = cliCatGen.id
                                .EstadoFila = "N"
                            End With

                            ' Every category already on the client is marked for deletion, so
                            ' after the loop below the client keeps only the new EXPEDICION
                            ' category.
                            For Each cccD In .lst_ClienteClienteCat
                                cccD.EstadoFila = "D"
                            Next
                            .lst_ClienteClienteCat.Add(cc)

                            For Each ccc In .lst_ClienteClienteCat
                                If ccc.EstadoFila = "N" Then
                                    ' The new row takes entidad_id from the client record that
                                    ' InsertUpdate has just saved.
                                    ccc.entidad_id = .entidad_id
                                    ccc.Insert(getConn, getTrn)
                                ElseIf ccc.EstadoFila = "D" Then
                                    ccc.Delete(getConn, getTrn)
                                End If
                            Next
                        End If

                    End With
                End If

                .Entidad = entExpedicion
                .entidad_id = entExpedicion.id


                ' Takes the first invoice type offered for the company and customer IVA
                ' conditions, which may be Nothing.
                Dim sTipoFactura As String = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, entExpedicion.iva, False, ptovta.vEsImpresoraFiscal, True, True).FirstOrDefault
                ' A reconciled point of sale uses the computed type, an unreconciled one always
                ' gets "B", and a reconciled one with no computed type leaves tipo unchanged.
                If .conciliado AndAlso Not sTipoFactura Is Nothing Then
                    .tipo = sTipoFactura
                ElseIf Not .conciliado Then
                    .tipo = "B"
                End If
                .tipo_factura = "VENTA"
                .pto_vta_id = ptovta.id
                .Pto_vta = ptovta

                Dim clsVPR As New ClsVentaAgilProdCant
                clsVPR.Factura = Factura

                Dim p As pto_vta = ptovta
                With p
                    ' The fiscal printer is checked only for a fiscal point of sale that has a
                    ' linked fiscal configuration. An EPSON_TICKET printer is initialised only
                    ' when its check succeeds.
                    If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                        If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            Dim clsFE As New modFiscal.ClsFiscalEPSONTICKET(ptovta)
                            If clsFE.ControlarSiTieneFiscal() Then
                                clsFE.InicializarFinalizar(False)
                            End If
                        Else
                            If clsVPR.iFiscal Is Nothing Then clsVPR.iFiscal = New modFiscal.ClsFiscal
                            If Not clsVPR.iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal) Then

                            End If
                        End If
                    End If
                End With
                ' The number prefix comes from the computed type and the point of sale.
                .nro_factura = clsVPR.GetPrefijoNroFactura(sTipoFactura, ptovta)
                Factura.lst_FacturaLinea.Clear()
                ' Each selected stock item becomes one new line with its product, deposit,
                ' quantity and sale price.
                For Each npe In lstPERetiros.FindAll(Function(x) x.seleccionada)
                    FacturaLinea = New factura_linea
                    With FacturaLinea
                        .Factura = Factura
                        .EstadoFila = "N"
                        .producto_id = npe.producto_id
                        .Producto = npe.Producto
                        .ProductoCantidad = npe.ProductoCantidad
                        .deposito_id = npe.deposito_id
                        .v_deposito_id = .deposito_id
                        .cantidad = npe.cantidad
                        .descripcion = npe.Producto.descripcion
                        .precio = npe.Producto.vPrecioVta
                        .cod_bar = npe.Producto.v_CodigoBarra
                        .moneda_id = 1 'Moneda en pesos

                        ' IVA is set only on reconciled invoices, so lines on unreconciled ones
                        ' keep their default IVA.
                        If Factura.conciliado Then
                            Dim sIVA_POR_DEFECTO As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If npe.Producto.id > 0 Then
                                ' Saved products get their rate from ObtenerIVA using only the
                                ' calculations of the session company. Unsaved products use the
                                ' configured default when it is numeric.
                                .iva = npe.Producto.ObtenerIVA(npe.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                .vTipoIvaAdic = .vProducto.vTipoIvaAdic
                            Else
                                If IsNumeric(sIVA_POR_DEFECTO) Then
                                    .iva = CDec(sIVA_POR_DEFECTO)
                                End If
                            End If

                            Dim bIsIvaG As Boolean = False
                            ' A zero rate with an empty or "G" additional type, or any line with a
                            ' work price, is treated as general IVA.
                            If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then
                                bIsIvaG = True
                            End If
                            If .trabajo_precio_id > 0 Then
                                bIsIvaG = True
                            End If

                            ' With a numeric default such as "21", the line gets iva 21 and type
                            ' "G". With a non-numeric default, the text itself is stored as the
                            ' additional type and the rate is not changed.
                            If bIsIvaG Then
                                If IsNumeric(sIVA_POR_DEFECTO) Then
                                    .iva = CDec(sIVA_POR_DEFECTO)
                                    .vTipoIvaAdic = "G"
                                Else
                                    .vTipoIvaAdic = sIVA_POR_DEFECTO
                                End If
                            End If
                        End If

                    End With
                    Factura.lst_FacturaLinea.Add(FacturaLinea)
                Next

                .lst_Pago.Clear()
                Dim pago As New pago
                With pago
                    ' The total is read only after every line has been added, so this step must
                    ' stay after the line loop.
                    .importe = Factura.vTotalFacturaAFecha

                    Dim lstFPEFe As New List(Of forma_pago)
                    ' Keeps the payment forms enabled for the session branch whose aplicable text
                    ' contains "cliente", sorted by orden.
                    lstFPEFe = ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And f.aplicable.ToLower.Contains("cliente")).OrderBy(Function(f) f.orden).ToList

                    Dim fpe As forma_pago = Nothing
                    If lstFPEFe.Any Then
                        ' The first EFECTIVO form in that order pays the whole amount; without
                        ' one, the invoice is rejected.
                        fpe = lstFPEFe.Find(Function(x) x.tipo = "EFECTIVO")
                    End If

                    If fpe IsNot Nothing Then
                        .forma_pago_id = fpe.id
                    Else
                        Throw New Exception("No está configurada la forma de pago de tipo EFECTIVO")
                    End If
                End With
                .lst_Pago.Add(pago)

            End With


            ' The invoice is saved before it is sent for issuing, using the type, number, lines
            ' and payment assembled above.
            PersistirFacturaVentaCantidad(False, False)

            EnviarFacturaFiscalOElectronica(True, "")

        End If

    End Sub

End Class
