Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Nota de débito con el cheque rechazado, nota desde una prefactura y cambio de los pagos de una nota guardada, hechos con los botones de las pantallas.</summary>
<Collection("BaseDatos")>
Public Class NotaDebitoYPagosTests

    ''' <summary>
    ''' ToolStripMenuItem is not a Control, so it never appears in Controls.Find; menu buttons are
    ''' fetched through Campo instead.
    ''' </summary>
    Private Shared Function Menu(frm As Form, nombre As String) As ToolStripMenuItem
        Return Campo(Of ToolStripMenuItem)(frm, nombre)
    End Function

    ''' <summary>Contesta lo que se pide (FrmIngresar): la lista con su primer elemento, el dato con el texto dado; los avisos con Sí.</summary>
    Private Shared Function Ingresando(Optional dato As String = Nothing) As Func(Of Form, DialogResult?)
        ' The returned answerer treats every form except FrmIngresar as a notice and answers Yes;
        ' an FrmIngresar is filled and closed through its own Aceptar button, so the answerer
        ' returns Nothing and leaves the result to the form.
        Return Function(f)
                   If TypeOf f IsNot modFunciones.FrmIngresar Then Return DialogResult.Yes
                   Dim cbx As ComboBox = Campo(f, "cbxDato")
                   ' A combo with items means the prompt asks for a choice, and the first item is
                   ' taken only when nothing is selected yet; with an empty combo the text is
                   ' typed only if a value was given, otherwise the prompt is accepted as it
                   ' stands.
                   If cbx.Items.Count > 0 Then
                       If cbx.SelectedIndex < 0 Then cbx.SelectedIndex = 0
                   ElseIf dato IsNot Nothing Then
                       Campo(Of TextBox)(f, "txtDato").Text = dato
                   End If
                   Campo(Of Button)(f, "btnAceptar").PerformClick()
                   Return Nothing
               End Function
    End Function

    <Fact>
    Public Sub LaNotaDeDebitoDevuelveElChequeRechazado()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim pg = venta.lst_Pago.First
        ' The sale's first payment becomes payment form 4 carrying a 242 cheque, the same 242 the
        ' sale totals, so rejecting it yields a debit note of exactly that amount.
        pg.forma_pago_id = 4
        pg.ChequeMovimiento.Cheque = New cheque With {.nro_cheque = 1234, .banco = "BANCO PRUEBA", .importe = 242D, .vencimiento = ClsMain.FechaHoy, .fecha_emision = ClsMain.FechaHoy}
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Dim frm = NotasPantallaTests.Abrir(New FrmNotaCD(fac, CType(True, Boolean?)))
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' Ingresando() picks the first cheque the prompt offers and answers Yes to any notice.
        FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnRechazarCheque").PerformClick(), Ingresando())
        Assert.Equal(242D, cls.Factura.v_TotalFactura)
        ' Pagada de más, el vuelto en efectivo deja la diferencia en cero.
        FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnAgregarPago").PerformClick(), NotasPantallaTests.Pagando("EFECTIVO", "300"))
        FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnVuelto").PerformClick(), NotasPantallaTests.Pagando("EFECTIVO"))
        Dim avisos As List(Of String) = Nothing
        Dim nota = NotasPantallaTests.Guardar(frm, avisos)

        Assert.True(nota.tipo_factura = "NOTA DE DEBITO", String.Join(" | ", avisos))
        Dim mov = nota.lst_FacturaLinea.Single.Cheque_Movimiento
        ' Rejecting moves the cheque back to the portfolio as one to return, and the cheque itself
        ' gets its rejection mark.
        Assert.Equal("EN CARTERA - A DEVOLVER por RECHAZO", mov.Movimiento_estado.nombre)
        Assert.False(String.IsNullOrEmpty(mov.Cheque.rechazado))
        ' Worked numbers: 300 paid against a 242 total leaves 58 of change, saved as a -58 cash
        ' payment, so the payments still sum to 242.
        Assert.Equal({300D, -58D}, nota.lst_Pago.Select(Function(p) p.importe))
        ' Ya rechazado, otra nota de débito no lo ofrece.
        Dim otra = NotasPantallaTests.Abrir(New FrmNotaCD(fac, CType(True, Boolean?)))
        avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(otra, "btnRechazarCheque"), Ingresando())
        Assert.Contains("El cliente no tiene cheques para devolver.", avisos)
        otra.Close()
        ' Ni la devolución de la factura, desde la lista, lo entrega otra vez: lo devuelto se paga en efectivo.
        Dim efectivo = NotasPantallaTests.Pagando("EFECTIVO"), vueltas = 0
        Using lista = FrmAdmFacturasVtaMenuPrincipalTests.ListaDesdeElMenu(fac)
            avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(lista, "btnFacNotaCredDevol"),
                Function(f)
                    ' Los pagos que trae se aceptan; si no cubren lo devuelto, se agrega uno.
                    Dim pagos = TryCast(f, modTesoreria.FrmPagos)
                    If pagos IsNot Nothing Then
                        ' When no FrmPago is already open and Aceptar reports the payments do not
                        ' cover the refund, the Agregar click is posted with BeginInvoke so the
                        ' answerer returns first; the open-FrmPago check keeps a second payment
                        ' dialog from being stacked.
                        If Not Application.OpenForms.OfType(Of modTesoreria.FrmPago).Any AndAlso Not pagos.Aceptar() Then pagos.BeginInvoke(New Action(Sub() Campo(Of Button)(pagos, "btnAgregar").PerformClick()))
                        Return Nothing
                    End If
                    ' Every other dialog is answered as a cash payment.
                    If TypeOf f IsNot FrmVentaAgilProdCant Then Return efectivo(f)
                    vueltas += 1
                    ' Only the first visit sets point of sale 1, so later visits do not reset it.
                    If vueltas = 1 Then Campo(Of ComboBox)(f, "cbxPtoVta").SelectedValue = 1
                    ' From the second visit on, the save waits until txtNro shows something other
                    ' than the ellipsis; jumping to 100 makes the save fire only once.
                    If vueltas > 1 AndAlso vueltas < 100 AndAlso Campo(Of TextBox)(f, "txtNro").Text <> "…" Then
                        vueltas = 100
                        f.BeginInvoke(New Action(Sub() Campo(Of Button)(f, "btnGuardarVenta").PerformClick()))
                    End If
                    ' After 150 visits the form is cancelled, bounding the loop; if txtNro never
                    ' fills, vueltas still climbs past 100 without a save and the cancel ends it.
                    Return If(vueltas > 150, DialogResult.Cancel, CType(Nothing, DialogResult?))
                End Function)
        End Using
        ' Single fails unless the customer has exactly one credit note, so the refund must have
        ' produced one and only one.
        Dim nc = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", fac.entidad_id).Single(Function(f) f.tipo_factura = "NOTA DE CREDITO")
        Assert.Equal({"EFECTIVO"}, nc.lst_Pago.Select(Function(p) p.Forma_pago.nombre))
    End Sub

    <Fact>
    Public Sub LaNotaDeUnaPrefacturaSeGuardaYLaMarcaFacturada()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim pre As New ClsFacturaVta
        ' The credit note is built from the invoice into a prefactura, whose header fields are
        ' then filled before it is persisted.
        pre.NotaFromFactura("CREDITO", fac, True)
        pre.ActualizarPagosCredito(True, False)
        With pre.Prefactura
            .fecha = ClsMain.FechaHoy
            .tipo_factura = "NOTA DE CREDITO"
            .entidad_id = fac.entidad_id
            .usuario_id = 1
            .sucursal_id = 1
            .conciliado = True
        End With
        ' The prefactura is saved inside the class's own transaction, which must be committed
        ' before the screen reloads it through the session connection.
        pre.IniciarTrn()
        pre.PersistirPrefactura("", False)
        pre.gettrn.Commit()

        Dim prefac As New prefactura
        prefac.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        Dim frm = NotasPantallaTests.Abrir(New FrmNotaCD(prefac, True))
        ' The screen opened from the prefactura proposes the full -242 refund of the invoice.
        Assert.Equal(-242D, CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.v_TotalFactura)
        Dim avisos As List(Of String) = Nothing
        Dim nota = NotasPantallaTests.Guardar(frm, avisos)
        Assert.True(nota.id > 0, String.Join(" | ", avisos))
        ' Reloading the prefactura after the save shows it now points to the saved note, which is
        ' what marks it as invoiced.
        prefac.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(nota.id, prefac.factura_id)
    End Sub

    ''' <summary>La nota guardada se abre sólo para sus pagos: los pagos se quitan y se carga otro por la diferencia.</summary>
    <Fact>
    Public Sub LosPagosDeUnaNotaGuardadaSeCambian()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cls = ClsFacturaVtaTests.NotaDeCredito(fac)
        Dim nota As New factura
        nota.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
        modFiscal.AFIP_Fe_Param.Url = Nothing
        ' The old payment ids are kept so the test can check that none of them survive the change.
        Dim pagosViejos = nota.lst_Pago.Select(Function(p) p.id).ToList

        Dim abierta As FrmNotaCD = Nothing
        Dim pagar = NotasPantallaTests.Pagando("EFECTIVO")
        Dim avisos = FacturaExistenciaTests.Respondiendo(
            Sub() Assert.True(ClsVentaAgilProdCant.ModificarPagosFactura(nota)),
            Function(f)
                ' Any dialog other than the note screen is answered with a cash payment.
                If TypeOf f IsNot FrmNotaCD Then Return pagar(f)
                ' Only the first FrmNotaCD is driven; its steps are posted with BeginInvoke so
                ' they run after the screen is up and the answerer has returned.
                If abierta Is Nothing Then
                    abierta = f
                    f.BeginInvoke(New Action(Sub()
                                                 Campo(Of DataGridView)(f, "dgvPago").SelectAll()
                                                 Menu(f, "btnEliminarPago").PerformClick()
                                                 FacturaExistenciaTests.Respondiendo(Sub() Menu(f, "btnAgregarPago").PerformClick(), pagar)
                                                 FacturaExistenciaTests.Respondiendo(Sub() Clic(f, "btnGuardar"))
                                                 ' The screen may already close itself after saving,
                                                 ' so it is closed only if still visible.
                                                 If f.Visible Then f.Close()
                                             End Sub))
                End If
                Return Nothing
            End Function)
        ' Without this check the assertions below could pass even if the note screen had never
        ' opened.
        Assert.NotNull(abierta)
        Dim guardada As New factura
        guardada.FillByfactura(nota.id, ClsVariablesSesion.Instancia.getConn)
        Assert.DoesNotContain(guardada.lst_Pago, Function(p) pagosViejos.Contains(p.id))
        ' Removing all payments and adding one cash payment for the difference must bring the
        ' payments back to the note's -242.
        Assert.True(-242D = guardada.lst_Pago.Sum(Function(p) p.importe), String.Join(" | ", avisos))
    End Sub

    ''' <summary>La nota de crédito por concepto: agregar un concepto con su importe, cambiar el importe, volver a indicar el concepto y quitar la línea.</summary>
    <Fact>
    Public Sub LaNotaPorConceptoAgregaCambiaYQuitaLineas()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim frm = NotasPantallaTests.Abrir(New FrmNotaCD("CREDITO", fac.Entidad, False, Nothing, False))
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim grilla As DataGridView = Campo(frm, "dgvFacturaLineas")
        ' CurrentCell only accepts a visible cell, so the first visible cell of row 0 is chosen
        ' rather than column 0.
        Dim elegir = Sub() grilla.CurrentCell = grilla.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        FacturaExistenciaTests.Respondiendo(Sub() Campo(Of Button)(frm, "btnServicioFactura").PerformClick(), Ingresando("100"))
        ' A credit note carries negative totals, so a 100 concept shows as -100.
        Assert.Equal(-100D, cls.Factura.v_TotalFactura)
        Assert.True(cls.Factura.lst_FacturaLinea.Single.servicio_id > 0)
        elegir()
        FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnModificarImporte").PerformClick(), Ingresando("40"))
        Assert.Equal(-40D, cls.Factura.v_TotalFactura)
        ' Indicar otra vez el concepto de la línea no pide el importe: lo conserva.
        elegir()
        FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnModificarConcepto").PerformClick(), Ingresando())
        Assert.Equal(-40D, cls.Factura.v_TotalFactura)
        elegir()
        ' Removing the only line leaves the note with no lines at all.
        FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnEliminarLinea").PerformClick(), Ingresando("1"))
        Assert.Empty(cls.Factura.lst_FacturaLinea)
        frm.Close()
    End Sub

    ''' <summary>Cancelar el importe del concepto que se agrega no agrega la línea.</summary>
    <Fact>
    Public Sub CancelarElImporteDelConceptoNuevoNoAgregaLaLinea()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim frm = NotasPantallaTests.Abrir(New FrmNotaCD("CREDITO", fac.Entidad, False, Nothing, False))
        FacturaExistenciaTests.Respondiendo(Sub() Campo(Of Button)(frm, "btnServicioFactura").PerformClick(),
            Function(f)
                ' The concept choice comes with items in the combo while the amount prompt has
                ' none, so only the amount prompt is cancelled and the concept is still chosen
                ' through Ingresando.
                If TypeOf f Is modFunciones.FrmIngresar AndAlso CType(Campo(f, "cbxDato"), ComboBox).Items.Count = 0 Then Return DialogResult.Cancel
                Return Ingresando()(f)
            End Function)
        Assert.Empty(CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.lst_FacturaLinea)
        frm.Close()
    End Sub
End Class
