' Handles changing and removing quantities on the lines of the current Factura in a quick-sale
' screen, builds the audit text for those actions, and starts payment editing for a saved invoice.
' QuitarLineas gathers the affected lines and asks how much to remove through FrmIngresar. It then
' checks the QUITAR LINEA FACTURA VENTA permission, passing a log message from ArmarMsjLog, and
' hands the new quantity to ModificarCantidadLineaFactura for sales or ModificarCantidadLineaNC
' for credit notes. Both paths change Factura.lst_FacturaLinea directly and end by purging lines
' left at zero, while ModificarPagosFactura is shared and works only on the invoice it receives.
' Option Compare Text makes the string comparisons here, including the operation names and
' tipo_factura checks, case-insensitive.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modStock
Imports modPermisos
Imports modTesoreria
Imports modEstilos
Imports System.Windows.Forms

Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

    ''' <summary>
    ''' Builds a one-line audit message for the operation named, and any other name returns an empty
    ''' string. Promotion lines are ignored when describing products or concepts, and a product is
    ''' described instead of a concept when both are present. Example for product X changed from 3
    ''' to 1: "Acción: Modificar Cantidad | Producto: X | Cant.: 3 --&gt; 1", plus the client when
    ''' one is set.
    ''' </summary>
    Public Function ArmarMsjLog(ByVal nombreOperacion As String, ByVal lstFacLinea As List(Of factura_linea), Optional ByVal cantNueva As Decimal = 0, Optional ByVal cantAnterior As Decimal = 0, Optional ByVal importeTotal As Decimal = 0)
        Dim msjLog As String = ""
        Dim clienteFac As String = ""

        'Si tiene un cliente seleccionado (ya sea en la factura o en el carrito)
        If Factura.Cliente.id > 0 Then
            ' Only a client with a positive id is named, otherwise clienteFac stays empty and the
            ' client part is left out.
            clienteFac = Factura.Cliente.ApeyNom
        End If

        Dim FL_Prod = lstFacLinea.FindAll(Function(x) x.vEsLineaPromocion = False AndAlso x.producto_id > 0)
        Dim FL_Serv = lstFacLinea.FindAll(Function(x) x.vEsLineaPromocion = False AndAlso x.servicio_id > 0)

        Select Case nombreOperacion
            Case "MODIFICAR CANTIDAD LINEA FACTURA", "QUITAR LINEA FACTURA VENTA"
                If nombreOperacion = "MODIFICAR CANTIDAD LINEA FACTURA" Then
                    msjLog = "Acción: Modificar Cantidad | "
                Else
                    msjLog = "Acción: Quitar Linea | "
                End If
                'Si el campo producto_id de la linea de factura tiene valor (es mayor que 0) es un producto.
                If FL_Prod IsNot Nothing AndAlso FL_Prod.Any Then
                    'Producto
                    msjLog &= String.Format("Producto: {0}", FL_Prod.First.descripcion)
                ElseIf FL_Serv IsNot Nothing AndAlso FL_Serv.Any Then
                    'Concepto
                    msjLog &= String.Format("Concepto: {0}", FL_Serv.First.descripcion)
                End If
                If nombreOperacion = "MODIFICAR CANTIDAD LINEA FACTURA" Then
                    msjLog &= String.Format(" | Cant.: {0} --> {1}", cantAnterior, cantNueva)
                ElseIf nombreOperacion = "QUITAR LINEA FACTURA VENTA" Then 'Cuando se decide quitar cantidad desde la ventana de "Procesar Facturas" (Ctrl+P)
                    ' Here cantNueva is the amount being removed, as QuitarLineas passes it. It is
                    ' written only for a partial removal: lines totalling 5 with 2 removed give "
                    ' | Cant.: 2", while removing all 5 adds nothing.
                    If lstFacLinea.Sum(Function(x) x.cantidad) <> cantNueva Then
                        msjLog &= String.Format(" | Cant.: {0}", cantNueva)
                    End If
                End If
                If Not String.IsNullOrWhiteSpace(clienteFac) Then
                    msjLog &= String.Format(" | Cliente: {0}", clienteFac)
                End If
            Case "DESCARTAR FACTURA"
                msjLog = "Acción: Descartar Factura | "
                If Not String.IsNullOrWhiteSpace(clienteFac) Then
                    msjLog &= String.Format("Cliente: {0}", clienteFac)
                End If
                If FL_Prod IsNot Nothing AndAlso FL_Prod.Any Then
                    'Producto
                    msjLog &= String.Format(" | Cant. Productos: {0}", FL_Prod.Sum(Function(x) x.cantidad))
                End If
                If FL_Serv IsNot Nothing AndAlso FL_Serv.Any() Then
                    msjLog &= String.Format(" | Cant. Conceptos: {0}", FL_Serv.Sum(Function(x) x.cantidad))
                End If
                ' Math.Round on a Decimal with no mode rounds half to even, so 10.125 is logged as
                ' 10.12.
                msjLog &= String.Format(" | Importe Total: {0}", Math.Round(importeTotal, 2))
        End Select
        Return msjLog
    End Function

    'Validar eliminación
    Private Function ModificarCantidadLineaFactura(lstFl As List(Of factura_linea), ByVal cantNueva As Decimal) As Boolean
        ' Only the first non-promotion line gets the new quantity, and promotion lines in the list
        ' keep theirs.
        Dim fl As factura_linea = lstFl.Find(Function(x) x.vEsLineaPromocion = False)
        If fl IsNot Nothing Then
            lstFl.Remove(fl)
            fl.cantidad = cantNueva
            cantNueva = 0
            'NUEVO PROMO
            If fl.Promocion_linea.vAutomaticaAdic = True Then
                ' When the line came from an automatic additional promotion, its bonus and
                ' promotion links are cleared, so it stays as a plain line at the new quantity.
                fl.bonificacion = 0
                fl.promocion_linea_id = 0
                fl.vAdicProductoIDPromocion = 0
            End If
        End If
        ' Drops every invoice line left at zero, so a new quantity of 0 takes the line off the
        ' invoice.
        Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = 0)
        Return True
    End Function

    Private Function ModificarCantidadLineaNC(lstFl As List(Of factura_linea), ByVal cantAnt As Decimal, ByVal cantNueva As Decimal) As Boolean

        Dim fl As factura_linea = lstFl.Find(Function(x) x.vEsLineaPromocion = False)
        If fl IsNot Nothing Then
            If fl.bonificacion <> 0 Then
                ' fl.cantidad - cantNueva is the amount being taken away, and a partial removal
                ' smaller than the promotion's minimum is refused. Example: reducing a line of 6
                ' to 4 removes 2, which is refused when vPLCantDesdeAdic is 3, while removing 3 or
                ' more passes.
                If fl.cantidad - cantNueva <> 0 AndAlso (fl.cantidad - cantNueva) < lstFl.First.Promocion_linea.vPLCantDesdeAdic Then
                    MessageBox.Show("No se puede quitar la cantidad especificada ya que la linea corresponde a una promoción.", "Atención", MessageBoxButtons.OK)
                    Return False
                End If
                fl.cantidad = cantNueva
                cantNueva = 0
                ' For a bonified line, every invoice line whose quantity differs from its bonus is
                ' dropped. For a non-bonified line, the branch below drops the lines whose
                ' quantity equals their bonus.
                Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad <> x.bonificacion)
            Else
                fl.cantidad = cantNueva
                cantNueva = 0
                Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = x.bonificacion)
            End If
        End If
        ' Receives the quantity from before the change; the method returns False only on the
        ' promotion refusal above.
        ActualizarAdicionales(fl, cantAnt)
        Return True
    End Function

    ''' <summary>
    ''' Asks for the new total quantity, prefilled with the lines' current sum, rather than the
    ''' amount to remove. An increase is always accepted, and a decrease needs the QUITAR LINEA
    ''' FACTURA VENTA permission only when the parameter is "1". Returns False for an empty list, a
    ''' list of only promotion lines, a cancelled dialog or a denied permission.
    ''' </summary>
    <Obsolete("Pruebo nuevo método")>
    Friend Function ModificarCantidad(ByVal lstFl As List(Of factura_linea)) As Boolean
        If lstFl.Count > 0 Then
            If lstFl.Exists(Function(x) x.vEsLineaPromocion = False) Then
                Dim cantidadATratar As Decimal = lstFl.Sum(Function(x) x.cantidad)
                Dim tipo As String = "I"
                ' The dialog accepts decimal quantities only when the product-quantity setting
                ' enables them, otherwise integers.
                If ClsProductoCantidad.UsaProductoCantidadDecimales = True Then
                    tipo = "D"
                End If

                Dim formNuevaCantidad As New FrmIngresar(String.Format("Indique la cantidad para: {0}", lstFl.First.descripcion), "Cantidad", cantidadATratar, tipo, 0, True)
                ClsEstilo.AplicarEstilo(formNuevaCantidad, ClsVariablesSesion.Instancia)
                If formNuevaCantidad.ShowDialog = DialogResult.OK Then
                    Dim IngresoNuevo As Object = formNuevaCantidad.Tag
                    ' The parameter defaults to "0", so authorization is not required unless it
                    ' has been set to "1".
                    Dim reqAutorizQuitarLinea As Boolean = ("1" = parametro.GetValor("REQUIERE AUTORIZACION QUITAR LINEA FACTURA VENTA", "0", "1=Al querer quitar una linea de una factura de cliente, controla la autorización QUITAR LINEA FACTURA VENTA. 0=No controla.",, "VENTA"))
                    If IngresoNuevo >= cantidadATratar _
                        OrElse (IngresoNuevo < cantidadATratar AndAlso (reqAutorizQuitarLinea = False _
                                OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "QUITAR LINEA FACTURA VENTA"))) Then
                        Dim fl_quitar As factura_linea = lstFl.First

                        'NOTA DE CREDITO
                        If Factura.tipo_factura = "NOTA DE CREDITO" Then
                            If fl_quitar.bonificacion <> 0 Then
                                If fl_quitar.cantidad - IngresoNuevo <> 0 AndAlso (fl_quitar.cantidad - IngresoNuevo) < lstFl.First.Promocion_linea.vPLCantDesdeAdic Then
                                    MessageBox.Show("No se puede quitar la cantidad especificada ya que la linea corresponde a una promoción.", "Atención", MessageBoxButtons.OK)
                                    Return False
                                End If
                                fl_quitar.cantidad = IngresoNuevo
                                IngresoNuevo = 0
                                Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad <> x.bonificacion)
                            Else
                                fl_quitar.cantidad = IngresoNuevo
                                IngresoNuevo = 0
                                Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = x.bonificacion)
                            End If
                        Else
                            fl_quitar.cantidad = IngresoNuevo
                            IngresoNuevo = 0
                            Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = 0)
                        End If

                        'Se realizan estos cambios para poder quitar adecuadamente el producto que se está cambiando en la Grilla
                        Dim nuevoTotal = (From x As factura_linea In Factura.lst_FacturaLinea
                                          Where x.producto_id = fl_quitar.producto_id AndAlso x.promocion_linea_id = fl_quitar.promocion_linea_id AndAlso
                                                x.servicio_id = fl_quitar.servicio_id AndAlso x.deposito_id = fl_quitar.deposito_id
                                          Select x.cantidad).Sum

                        ' In the end fl_quitar holds the sum of all invoice lines sharing its
                        ' product, promotion line, service and deposit.
                        If nuevoTotal <> fl_quitar.cantidad Then
                            fl_quitar.cantidad = nuevoTotal
                        End If

                        'Nuevo REMOVER LA ROW QUE QUEDÓ CON CANTIDAD 0
                        Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = 0)
                        ' Additional lines are adjusted only for credit notes, using the total
                        ' from before the edit.
                        If Factura.tipo_factura = "NOTA DE CREDITO" Then
                            ActualizarAdicionales(fl_quitar, cantidadATratar)
                        End If


                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Asks for the amount to remove rather than the new total, and returns False when nothing is
    ''' removed or permission is denied.
    ''' </summary>
    Friend Function QuitarLineas(ByVal lstFL As List(Of factura_linea)) As Boolean
        Dim lstProd = (From x In lstFL Select x).ToList

        Dim esNCredito As Boolean = (Factura.tipo_factura = "NOTA DE CREDITO")
        If esNCredito = False Then
            ' For a sale, starts from the first non-promotion line, or the first line when all are
            ' promotion lines. The list is then replaced by every invoice line with the same
            ' product, service, list price, promotion line and deposit, so the removal covers that
            ' whole group, while credit notes use the lines as given.
            Dim fl As factura_linea = If(lstFL.Exists(Function(x) x.vEsLineaPromocion = False) = False, lstFL.First, lstFL.Find(Function(x) x.vEsLineaPromocion = False))
            lstFL = getLineasMismoProductoServicio(fl.producto_id, fl.servicio_id, fl.vAdicListaPrecioId, fl.promocion_linea_id, fl.deposito_id)
        End If

        Dim lstAControl As New List(Of factura_linea)
        If lstFL.Exists(Function(x) x.vEsLineaPromocion) Then
            ' When promotion lines are present, only the first regular line is counted, so
            ' promoted units are not offered for removal.
            lstAControl.Add(lstFL.Find(Function(x) x.vEsLineaPromocion = False))
        Else
            lstAControl = lstFL
        End If

        Dim cantidad As Decimal = lstAControl.Sum(Function(x) x.cantidad)
        ' A total of 1 or less is removed in full without asking, so a single unit or 0.5 goes
        ' straight to the permission check. Cancelling the dialog sets 0, which makes the method
        ' return False.
        If cantidad > 1 Then
            Dim tipo As String = "I"
            If ClsProductoCantidad.UsaProductoCantidadDecimales = True Then
                tipo = "D"
            End If
            Dim formNuevaCantidad As New FrmIngresar(String.Format("Indique la cantidad a quitar de: {0}", (lstFL.First.cod_bar & " " & lstFL.First.descripcion).Trim), "Cantidad", cantidad, tipo, 0, True)
            ClsEstilo.AplicarEstilo(formNuevaCantidad, ClsVariablesSesion.Instancia)
            If formNuevaCantidad.ShowDialog = DialogResult.OK Then
                cantidad = formNuevaCantidad.Tag
            Else
                cantidad = 0
            End If
        End If
        Dim reqAutorizQuitarLinea As Boolean = ("1" = parametro.GetValor("REQUIERE AUTORIZACION QUITAR LINEA FACTURA VENTA", "0", "1=Al querer quitar una linea de una factura de cliente, controla la autorización QUITAR LINEA FACTURA VENTA. 0=No controla.",, "VENTA"))
        ' The permission check receives audit text from ArmarMsjLog with the amount to remove, and
        ' it runs only when the parameter requires it.
        If cantidad > 0 AndAlso (reqAutorizQuitarLinea = False OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "QUITAR LINEA FACTURA VENTA", True, ArmarMsjLog("QUITAR LINEA FACTURA VENTA", lstFL, cantidad))) Then

            Dim cantAModificar = (From x In lstAControl Select cant = x.cantidad).Sum
            If esNCredito Then
                ' The new quantity is the counted total minus the removal, for example 5 - 2 = 3,
                ' and removing everything gives 0.
                Dim cantNuevaNC As Decimal = cantAModificar - cantidad
                ModificarCantidadLineaNC(lstFL, cantAModificar, cantNuevaNC)
                ' Lines whose quantity rounds to 0 at two decimals are purged: 0.004 goes, while
                ' 0.005 rounds away from zero to 0.01 and stays.
                Factura.lst_FacturaLinea.RemoveAll(Function(x) Math.Round(x.cantidad, 2, MidpointRounding.AwayFromZero) = 0)
            Else
                Dim cantNuevaVenta As Decimal = cantAModificar - cantidad
                ModificarCantidadLineaFactura(lstFL, cantNuevaVenta)
                Factura.lst_FacturaLinea.RemoveAll(Function(x) Math.Round(x.cantidad, 2, MidpointRounding.AwayFromZero) = 0)
            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Validates, asks for confirmation and checks permission before dispatching payment editing
    ''' for a saved invoice, and returns False whenever any step stops it.
    ''' </summary>
    Public Shared Function ModificarPagosFactura(ByVal Fac As factura) As Boolean
        Dim res As Boolean
        Dim modificacionOK As Boolean = False
        Dim facC As New ClsFacturaVta
        Dim adicionalCaja As String = "."
        'Verificamos si se pueden modificar los pagos
        Try
            ' SePuedenModificarPagos refuses by throwing, and its message is shown before
            ' returning False.
            facC.SePuedenModificarPagos(Fac)
            modificacionOK = True
        Catch ex As Exception
            MessageBox.Show("No se pueden modificar los pagos de la factura. " & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        If modificacionOK = False Then
            Return False
        End If

        'Control de parametria si se utiliza CONTROL_DE_CAJA. Si se usa y no hay una caja abierta, no se podrá utilizar la ventana de modificación de pagos.
        If cfg_Configuracion.Param_USA_CONTROL_DE_CAJA = "1" Then
            ' With cash control set to "1", a caja with a nonzero id must be found for the
            ' invoice's operation, otherwise the method returns False without a message here.
            Dim CajaAfectada As caja = ClsCaja.OperacionQueAfectaACaja(Fac.Proceso.CajaOperacion.Caja)
            If CajaAfectada Is Nothing OrElse CajaAfectada.id = 0 Then
                Return False
            End If
            adicionalCaja = " y afectará a la caja."
        End If
        Dim Mensaje As String = "¿Está seguro de que desea modificar los pagos de la factura? Esta acción no puede deshacerse" & adicionalCaja
        If facC.TieneConciliacionIva(Fac) Then
            Mensaje &= vbCrLf & "Existen imputaciones de IVA que serán eliminadas."

        End If
        ' The default button is No, and because of AndAlso the permission is checked only after
        ' the user confirms.
        If MessageBox.Show(Mensaje, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes AndAlso
            ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PAGOS FACTURA VENTA") Then

            With Fac
                ' Sales, returns and tax payments go to ModificarPagosVentaONCDevolucion. Any
                ' other type opens FrmNotaCD modally and reports True whatever happens in that
                ' form. If the user declines, res keeps its default of False.
                If .tipo_factura = "VENTA" OrElse .vEsDevolucion OrElse .tipo_factura = "PAGO IMPUESTO" Then
                    res = ModificarPagosVentaONCDevolucion(Fac, Nothing)
                Else
                    Dim f As New FrmNotaCD(Fac)
                    f.ShowDialog()
                    res = True
                End If
            End With
        End If
        Return res
    End Function


End Class
