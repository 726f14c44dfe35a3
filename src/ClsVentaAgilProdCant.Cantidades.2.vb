' Handles changing quantities and removing lines on the invoice held in Factura, and editing the
' payments of a saved sale. QuitarLineas and ModificarCantidad ask for a quantity with FrmIngresar
' and check the QUITAR LINEA FACTURA VENTA permission when the parameter requires it. They then
' pass the new quantity to ModificarCantidadLineaFactura, or ModificarCantidadLineaNC for credit
' notes, and lines left at zero are deleted from Factura.lst_FacturaLinea, the list all these
' methods share. ModificarPagosFactura checks and confirms before ModificarPagosVentaONCDevolucion
' reloads the payments and saves them in one transaction. Option Compare Text makes the string =
' and <> comparisons here, such as operation names and tipo_factura, case-insensitive.
Option Compare Text

Imports modEntities
Imports MySql.Data.MySqlClient
Imports System.Drawing.Printing
Imports modProduccion
Imports modStock
Imports modWebServices
Imports modComunicacion
Imports modTesoreria
Imports modPermisos
Imports modEstilos

Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

#Region "Factura Legal Venta Agil Producto Cantidad"

    ''' <summary>
    ''' Builds the text passed as detail to the authorization check, with pieces joined by " | ".
    ''' Promotion lines are left out of the product and service lists. For example, modifying a
    ''' product from 3 to 1 with a client set gives "Acción: Modificar Cantidad | Producto:
    ''' &lt;descripcion&gt; | Cant.: 3 --&gt; 1 | Cliente: &lt;ApeyNom&gt;". An operation name not
    ''' listed returns an empty string.
    ''' </summary>
    Public Function ArmarMsjLog(ByVal nombreOperacion As String, ByVal lstFacLinea As List(Of factura_linea), Optional cantNueva As Decimal = Decimal.Zero, Optional cantAnterior As Decimal = Decimal.Zero, Optional importeTotal As Decimal = 0D)
        Dim msg As String = ""
        Dim clien As String = ""

        ' The client name is only added when the invoice has a real client id, so an invoice
        ' without a client gets no Cliente part.
        If Factura.Cliente.id > 0 Then clien = Factura.Cliente.ApeyNom

        Dim lstProd = lstFacLinea.FindAll(Function(x) (Not x.vEsLineaPromocion AndAlso x.producto_id > 0))
        Dim lstServ = lstFacLinea.FindAll(Function(x) (Not x.vEsLineaPromocion AndAlso x.servicio_id > 0))

        Select Case nombreOperacion
            Case "MODIFICAR CANTIDAD LINEA FACTURA", "QUITAR LINEA FACTURA VENTA"
                If nombreOperacion = "MODIFICAR CANTIDAD LINEA FACTURA" Then
                    msg = "Acción: Modificar Cantidad | "
                Else
                    msg = "Acción: Quitar Linea | "
                End If

                ' When the lines hold both products and services, only the first product is named.
                If lstProd IsNot Nothing AndAlso lstProd.Any Then
                    msg &= String.Format("Producto: {0}", lstProd.First.descripcion)
                Else
                    If lstServ IsNot Nothing AndAlso lstServ.Any Then
                        msg &= String.Format("Concepto: {0}", lstServ.First.descripcion)
                    End If
                End If

                If nombreOperacion = "MODIFICAR CANTIDAD LINEA FACTURA" Then
                    msg &= String.Format(" | Cant.: {0} --> {1}", cantAnterior, cantNueva)
                Else
                    ' For a removal, cantNueva is the amount being removed, so the quantity is
                    ' only shown for a partial removal: lines totalling 5 with 2 removed add " |
                    ' Cant.: 2", but removing all 5 adds nothing.
                    If nombreOperacion = "QUITAR LINEA FACTURA VENTA" AndAlso lstFacLinea.Sum(Function(x) x.cantidad) <> cantNueva Then
                        msg &= String.Format(" | Cant.: {0}", cantNueva)
                    End If
                End If

                If Not String.IsNullOrWhiteSpace(clien) Then
                    msg &= String.Format(" | Cliente: {0}", clien)
                End If

            Case "DESCARTAR FACTURA"
                msg = "Acción: Descartar Factura | "
                If Not String.IsNullOrWhiteSpace(clien) Then msg &= String.Format("Cliente: {0}", clien)

                If lstProd IsNot Nothing AndAlso lstProd.Any Then
                    msg &= String.Format(" | Cant. Productos: {0}", lstProd.Sum(Function(x) x.cantidad))
                End If
                If lstServ IsNot Nothing AndAlso lstServ.Any Then
                    msg &= String.Format(" | Cant. Conceptos: {0}", lstServ.Sum(Function(x) x.cantidad))
                End If
                ' The total is rounded to two decimals for display only.
                msg &= String.Format(" | Importe Total: {0}", Math.Round(importeTotal, 2))
        End Select

        Return msg
    End Function

    ''' <summary>
    ''' Writes the new quantity into the first non-promotion line. A quantity of zero makes the
    ''' RemoveAll below delete that line, along with any other zero-quantity line in the invoice.
    ''' Always returns True.
    ''' </summary>
    Private Function ModificarCantidadLineaFactura(ByVal lstFl As List(Of factura_linea), ByVal cantNueva As Decimal) As Boolean

        Dim fa = lstFl.Find(Function(x) Not x.vEsLineaPromocion)
        If fa IsNot Nothing Then
            lstFl.Remove(fa)
            fa.cantidad = cantNueva
            cantNueva = Decimal.Zero
            If fa.Promocion_linea.vAutomaticaAdic Then 'Vuelvo a dejar como estaba la linea por si se vuelve a poner cantidad 1.
                fa.bonificacion = 0D
                fa.promocion_linea_id = 0
                fa.vAdicProductoIDPromocion = 0
            End If
        End If

        ' The RemoveAll runs on the whole invoice list, not only on lstFl.
        Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = Decimal.Zero)

        Return True
    End Function

    ''' <summary>
    ''' Credit note version. When the line carries a bonificacion, the amount taken off (current
    ''' minus new) must be zero or at least the promotion's vPLCantDesdeAdic. For example, with 6
    ''' units and a threshold of 3, going to 4 removes 2 and is refused with False, while going to 3
    ''' removes 3 and is allowed.
    ''' </summary>
    Private Function ModificarCantidadLineaNC(ByVal lstFl As List(Of factura_linea), ByVal cantAnt As Decimal, ByVal cantNueva As Decimal) As Boolean

        Dim laFac = lstFl.Find(Function(x) Not x.vEsLineaPromocion)
        If laFac IsNot Nothing Then
            If laFac.bonificacion <> Decimal.Zero Then 'En caso de tener bonificacion no podria descontarla para ajustarla a una promo desde por ej.
                If laFac.cantidad - cantNueva <> Decimal.Zero AndAlso laFac.cantidad - cantNueva < lstFl.First.Promocion_linea.vPLCantDesdeAdic Then
                    MessageBox.Show("No se puede quitar la cantidad especificada ya que la linea corresponde a una promoción.", "Atención", MessageBoxButtons.OK)
                    Return False
                Else
                    laFac.cantidad = cantNueva
                    cantNueva = Decimal.Zero
                    Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = Decimal.Zero)
                End If
            Else
                ' Without a bonificacion only zero-quantity service lines are deleted here, so a
                ' zero product line stays until the caller's own RemoveAll.
                laFac.cantidad = cantNueva
                cantNueva = Decimal.Zero
                Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = Decimal.Zero AndAlso x.servicio_id > 0)
            End If
        End If

        ' Recalculates the additional charges using the quantity before the change.
        ActualizarAdicionales(laFac, cantAnt)

        Return True
    End Function

    ''' <summary>
    ''' Asks for the new total quantity of the selected lines, starting from their current sum. A
    ''' value at or above the current total is always accepted. A lower value needs the QUITAR LINEA
    ''' FACTURA VENTA authorization only when the parameter is "1". Returns False when the dialog is
    ''' cancelled or permission is denied.
    ''' </summary>
    <Obsolete("Pruebo nuevo método")>
    Friend Function ModificarCantidad(ByVal lstFl As List(Of factura_linea)) As Boolean

        If lstFl.Count > 0 AndAlso lstFl.Exists(Function(x) x.vEsLineaPromocion = False) Then
            'Cantidad de prods y ccptos
            Dim laCant = lstFl.Sum(Function(x) x.cantidad)

            ' "I" limits the input dialog to whole numbers and "D" allows decimals, depending on
            ' whether product quantities use decimals.
            Dim DecimalUStockEntero = "I"
            If ClsProductoCantidad.UsaProductoCantidadDecimales = True Then DecimalUStockEntero = "D"

            Dim frmCant As New modFunciones.FrmIngresar(String.Format("Indique la cantidad para: {0}", lstFl.First.descripcion), "Cantidad", laCant, DecimalUStockEntero, 0D, True, False)
            ClsEstilo.AplicarEstilo(frmCant, modEntities.ClsVariablesSesion.Instancia)

            If frmCant.ShowDialog() = DialogResult.OK Then
                Dim cant = frmCant.Tag

                ' The parameter is read on every call and the line check applies only when its
                ' value is "1". The stored default is "0".
                Dim requiereAutorBD As Boolean = "1" = parametro.GetValor("REQUIERE AUTORIZACION QUITAR LINEA FACTURA VENTA", "0", "1=Al querer quitar una linea de una factura de cliente, controla la autorización QUITAR LINEA FACTURA VENTA. 0=No controla.", ClsEnumerados.Acceso.Usuario, "VENTA")

                If cant >= laCant OrElse (cant < laCant AndAlso (Not requiereAutorBD OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "QUITAR LINEA FACTURA VENTA", True, "", "Creado dinamicamente, agregar descripcion"))) Then

                    Dim laFac = lstFl.First

                    ' Credit notes repeat the promotion threshold check of
                    ' ModificarCantidadLineaNC, and any other invoice type takes the value as
                    ' given.
                    If Factura.tipo_factura = "NOTA DE CREDITO" Then
                        If laFac.bonificacion <> Decimal.Zero Then 'En caso de tener bonificacion no podria descontarla para ajustarla a una promo desde por ej.
                            If laFac.cantidad - cant <> 0 AndAlso laFac.cantidad - cant < lstFl.First.Promocion_linea.vPLCantDesdeAdic Then
                                MessageBox.Show("No se puede quitar la cantidad especificada ya que la linea corresponde a una promoción.", "Atención", MessageBoxButtons.OK)
                                Return False
                            Else
                                laFac.cantidad = cant
                                cant = 0
                                Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = Decimal.Zero)
                            End If
                        Else
                            laFac.cantidad = cant
                            cant = 0
                            Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = Decimal.Zero AndAlso x.servicio_id > 0)
                        End If
                    Else
                        laFac.cantidad = cant
                        cant = 0
                        Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = Decimal.Zero AndAlso x.servicio_id > 0)
                    End If

                    Dim sumaCant = Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id > 0 AndAlso lstFl.Contains(x)).Select(Function(x) x.cantidad).Sum

                    ' The edited line is forced to equal the sum of the selected product lines
                    ' still in the invoice, and zero-quantity product lines are removed afterwards.
                    If sumaCant <> laFac.cantidad Then laFac.cantidad = sumaCant
                    Factura.lst_FacturaLinea.RemoveAll(Function(x) x.cantidad = Decimal.Zero AndAlso x.producto_id > 0)

                    ' Only credit notes recalculate additional charges, based on the total before
                    ' the edit (laCant).
                    If Factura.tipo_factura = "NOTA DE CREDITO" Then
                        ActualizarAdicionales(laFac, laCant)
                    End If

                    Return True

                End If

            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Quita todas las lineas de la factura que coincidan con el mismo producto, con su cantidad total, permiso incluido.
    ''' </summary>
    ''' <param name="lstFL">Listado de lineas origen</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function QuitarLineas(ByVal lstFL As List(Of factura_linea)) As Boolean
        Dim lstLineas As List(Of factura_linea) = (From x In lstFL
                                                   Select x).ToList
        Dim lstOrigen As List(Of factura_linea)
        ' Credit notes work on the lines exactly as passed. Other invoices widen the set below.
        Dim esNC As Boolean = If(Factura.tipo_factura = "NOTA DE CREDITO", True, False)

        If Not esNC Then
            Dim laFac = If(lstFL.Exists(Function(x) Not x.vEsLineaPromocion) _
                                        , lstFL.Find(Function(x) Not x.vEsLineaPromocion) _
                                        , lstFL.First)
            ' The key line is the first non-promotion line, or the first line when all are
            ' promotions. All invoice lines with the same product or service, price list,
            ' promotion line and deposit are gathered, so the whole quantity of that item is
            ' handled together.
            lstFL = getLineasMismoProductoServicio(laFac.producto_id, laFac.servicio_id, Convert.ToInt32(laFac.vAdicListaPrecioId), laFac.promocion_linea_id, laFac.deposito_id)
        End If

        lstOrigen = New List(Of factura_linea)
        ' When any line meets esDirecta, only the first non-promotion line sets the base quantity.
        ' Otherwise the base is the sum of all gathered lines.
        If lstFL.Exists(AddressOf esDirecta) Then
            lstOrigen.Add(lstFL.Find(Function(x) Not x.vEsLineaPromocion))
        Else
            lstOrigen = lstFL
        End If
        Dim nCant = lstOrigen.Sum(Function(x) x.cantidad)

        ' With a total of 1 or less nothing is asked and the whole quantity is removed. A larger
        ' total opens a dialog prefilled with it, and cancelling sets the amount to 0.
        If nCant > 1 Then

            Dim DecimalUStockEntero = "I"
            If ClsProductoCantidad.UsaProductoCantidadDecimales = True Then DecimalUStockEntero = "D"

            Dim frmCant As New modFunciones.FrmIngresar(String.Format("Indique la cantidad a quitar de: {0}", (lstFL.First.cod_bar & " " & lstFL.First.descripcion).Trim), "Cantidad", nCant, DecimalUStockEntero, 0D, True, False)
            ClsEstilo.AplicarEstilo(frmCant, modEntities.ClsVariablesSesion.Instancia)

            If frmCant.ShowDialog() = DialogResult.OK Then
                nCant = frmCant.Tag
            Else
                nCant = 0
            End If
        End If

        Dim cant = nCant

        Dim requiereAutorBD As Boolean = "1" = parametro.GetValor("REQUIERE AUTORIZACION QUITAR LINEA FACTURA VENTA", "0", "1=Al querer quitar una linea de una factura de cliente, controla la autorización QUITAR LINEA FACTURA VENTA. 0=No controla.", ClsEnumerados.Acceso.Usuario, "VENTA")

        ' Without authorization required, any positive amount goes ahead. Otherwise, including
        ' when the amount is 0 after a cancel, the result depends on EstaAutorizadoPara, which
        ' receives the log text from ArmarMsjLog.
        If (cant > Decimal.Zero AndAlso Not requiereAutorBD) OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "QUITAR LINEA FACTURA VENTA", True, ArmarMsjLog("QUITAR LINEA FACTURA VENTA", lstFL, cant), "Creado dinamicamente, agregar descripcion") Then

            Dim cantBase = lstOrigen.Sum(Function(x) x.cantidad)

            If esNC Then
                ' The new quantity is the base minus the amount removed: a base of 5 with 2
                ' removed leaves 3, and removing all 5 leaves 0, which deletes the line.
                Dim nCantNueva As Decimal = cantBase - cant
                ModificarCantidadLineaNC(lstFL, cantBase, nCantNueva)
                ' Rounding to two decimals away from zero also deletes lines left at tiny
                ' remainders: 0.004 rounds to 0 and is removed, while 0.005 rounds to 0.01 and
                ' stays.
                Factura.lst_FacturaLinea.RemoveAll(Function(x) Math.Round(x.cantidad, 2, MidpointRounding.AwayFromZero) = Decimal.Zero)
            Else
                Dim nCantNueva As Decimal = cantBase - cant

                ModificarCantidadLineaFactura(lstFL, nCantNueva)

                Factura.lst_FacturaLinea.RemoveAll(Function(x) Math.Round(x.cantidad, 2, MidpointRounding.AwayFromZero) = Decimal.Zero)
            End If

            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns False when SePuedenModificarPagos throws, when cash control finds no usable box, or
    ''' when the user answers No or lacks permission. In the last two cases the function ends
    ''' without an explicit Return, so the Boolean default False is returned.
    ''' </summary>
    Public Shared Function ModificarPagosFactura(ByVal Fac As factura) As Boolean
        Dim msg As String
        Dim msgCaja As String = "."
        Dim cFa As New ClsFacturaVta
        Dim ok As Boolean = False

        Try
            ' The check signals refusal by throwing, and its message is shown to the user.
            cFa.SePuedenModificarPagos(Fac)
            ok = True
        Catch ex As Exception
            MessageBox.Show("No se pueden modificar los pagos de la factura. " & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If Not ok Then Return False

        ' With cash control on, the invoice's cash box must resolve to a record with a non-zero
        ' id, and the confirmation then mentions that the box will be affected.
        If cfg_Configuracion.Param_USA_CONTROL_DE_CAJA = "1" Then
            Dim laCaja = ClsCaja.OperacionQueAfectaACaja(Fac.Proceso.CajaOperacion.Caja)
            If laCaja Is Nothing OrElse laCaja.id = 0 Then
                Return False
            End If

            msgCaja = " y afectará a la caja."
        End If

        msg = "¿Está seguro de que desea modificar los pagos de la factura? Esta acción no puede deshacerse" & msgCaja
        If cFa.TieneConciliacionIva(Fac) Then msg &= vbCrLf & "Existen imputaciones de IVA que serán eliminadas."

        ' Button2 makes No the default answer, since the change cannot be undone.
        If MessageBox.Show(msg, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PAGOS FACTURA VENTA", True, "", "Creado dinamicamente, agregar descripcion") Then
                With Fac
                    ' Sales, returns and tax payments have their payments reloaded here. Other
                    ' types open FrmNotaCD, and True is returned whatever that form does.
                    If .tipo_factura = "VENTA" OrElse .vEsDevolucion OrElse .tipo_factura = "PAGO IMPUESTO" Then
                        Return ModificarPagosVentaONCDevolucion(Fac, Nothing)
                    Else
                        Dim frmNotaCD As New FrmNotaCD(Fac)
                        frmNotaCD.ShowDialog()

                        Return True
                    End If

                End With
            End If
        End If
    End Function

    ''' <summary>
    ''' A fresh ClsVentaAgilProdCant wraps the invoice so the instance payment methods act on it.
    ''' Any exit without saving sets Fac.lst_Pago to Nothing, dropping payments loaded in this
    ''' session from the passed object.
    ''' </summary>
    Private Shared Function ModificarPagosVentaONCDevolucion(ByVal Fac As modEntities.factura, ByVal frmPagos As FrmPagos) As Boolean
        Dim nFacVent As New ClsVentaAgilProdCant
        nFacVent.Factura = Fac

        Dim lstOk As Boolean = True
        ' Repeats the payment dialog until PagosValidos is True, or until the user cancels or
        ' chooses not to keep loading.
        While lstOk
            If Not nFacVent.AbrirCargarPagos(True) Then
                Fac.lst_Pago = Nothing
                Return False
            End If

            If nFacVent.PagosValidos Then
                lstOk = False
            Else
                If MessageBox.Show("No ha cargado todos los pagos. ¿Desea seguir cargando?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    lstOk = True
                Else
                    Fac.lst_Pago = Nothing
                    Return False
                End If
            End If
        End While

        'Actualizo los intereses si hay cta cte
        If Fac.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
            ' Current-account payments recompute the interest charges, and the due date is taken
            ' from vVencimientoCtaCte.
            nFacVent.ActualizarAdicionalesInteresesCtaCte()

            Fac.vencimiento = Fac.vVencimientoCtaCte
        End If

        Dim ok As Boolean = False

        ' IniciarTrn must run before PersistirFacturaVenta so that gettrn returns the transaction
        ' used for the commit or the rollback.
        nFacVent.IniciarTrn()
        Try
            nFacVent.PersistirFacturaVenta(Fac.conciliado, Fac.tipo, Fac.Pto_vta, True, "")
            nFacVent.gettrn.Commit()
            ok = True
        Catch ex As Exception
            nFacVent.gettrn.Rollback()
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Fac.lst_Pago = Nothing
            Return False
        End Try

        If ok Then
            MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
        Return True
    End Function

#End Region
End Class
