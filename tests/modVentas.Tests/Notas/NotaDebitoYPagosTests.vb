Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Nota de débito con el cheque rechazado, nota desde una prefactura y cambio de los pagos de una nota guardada, como los hacen las pantallas.</summary>
<Collection("BaseDatos")>
Public Class NotaDebitoYPagosTests
    Private Shared ReadOnly privado As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    Private Shared Function ClsDe(frm As FrmNotaCD) As ClsFacturaVta
        Return CType(GetType(FrmNotaCD).GetField("Cls", privado).GetValue(frm), ClsFacturaVta)
    End Function

    ''' <summary>Contesta los diálogos: el botón de aceptar del formulario (el pago en efectivo por la diferencia, el primer elemento de la lista) o Sí; la nota abierta como diálogo, con la acción dada.</summary>
    Private Shared Function Responder(Optional notaAbierta As Action(Of FrmNotaCD) = Nothing, Optional dato As String = Nothing) As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                   Dim aceptar = If(TryCast(f.AcceptButton, Button), f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Aceptar"))
                                   If TypeOf f Is FrmNotaCD Then
                                       If notaAbierta Is Nothing Then Continue For
                                       Dim accion = notaAbierta
                                       notaAbierta = Nothing
                                       accion(CType(f, FrmNotaCD))
                                   ElseIf aceptar Is Nothing Then
                                       f.DialogResult = DialogResult.Yes
                                   Else
                                       For Each c In f.Controls.OfType(Of ComboBox).Where(Function(x) x.Items.Count > 0 AndAlso x.SelectedIndex < 0) : c.SelectedIndex = 0 : Next
                                       If dato IsNot Nothing Then
                                           For Each x In f.Controls.OfType(Of TextBox).Where(Function(c) c.Visible) : x.Text = dato : Next
                                       End If
                                       If TypeOf f Is modTesoreria.FrmPago Then
                                           Dim fp = CType(f.GetType.GetField("cbxFormaPago", privado).GetValue(f), ComboBox)
                                           fp.SelectedItem = fp.Items.Cast(Of forma_pago).First(Function(x) x.id = 1)
                                           If dato IsNot Nothing Then CType(f.GetType.GetField("txtImporte", privado).GetValue(f), TextBox).Text = dato
                                       End If
                                       aceptar.PerformClick()
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Private Shared Sub Invocar(frm As FrmNotaCD, metodo As String, Optional sender As Object = Nothing, Optional dato As String = Nothing)
        Using Responder(dato:=dato)
            GetType(FrmNotaCD).GetMethod(metodo, privado).Invoke(frm, {sender, EventArgs.Empty})
        End Using
    End Sub

    <Fact>
    Public Sub LaNotaDeDebitoDevuelveElChequeRechazado()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim pg = venta.lst_Pago.First
        pg.forma_pago_id = 4
        pg.ChequeMovimiento.Cheque = New cheque With {.nro_cheque = 1234, .banco = "BANCO PRUEBA", .importe = 242D, .vencimiento = ClsMain.FechaHoy, .fecha_emision = ClsMain.FechaHoy}
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        modFiscal.AFIP_Fe_Param.Url = Nothing ' el servicio de esta máquina
        Dim cls As ClsFacturaVta
        Using frm As New FrmNotaCD(fac, CType(True, Boolean?))
            frm.Show()
            cls = ClsDe(frm)
            Invocar(frm, "btnCambiarCheque_Click", frm.Controls.Find("tsCheques", True).Cast(Of ToolStrip).First.Items.OfType(Of ToolStripDropDownButton).First.DropDownItems(0))
            Assert.Equal(242D, cls.Factura.v_TotalFactura)
            ' Pagada de más, el vuelto en efectivo deja la diferencia en cero.
            Invocar(frm, "btnAgregarPago_Click", dato:="300")
            Invocar(frm, "VueltoToolStripMenuItem_Click")
            Assert.Equal(0D, CDec(GetType(FrmNotaCD).GetMethod("CalcularDiferencia", privado).Invoke(frm, Nothing)))
            Invocar(frm, "btnGuardar_Click")
        End Using
        Dim nota As New factura
        nota.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal("NOTA DE DEBITO", nota.tipo_factura)
        Dim mov = nota.lst_FacturaLinea.Single.Cheque_Movimiento
        Assert.Equal("EN CARTERA - A DEVOLVER por RECHAZO", mov.Movimiento_estado.nombre)
        Assert.False(String.IsNullOrEmpty(mov.Cheque.rechazado))
        Assert.Equal({300D, -58D}, nota.lst_Pago.Select(Function(p) p.importe))
    End Sub

    <Fact>
    Public Sub LaNotaDeUnaPrefacturaSeGuardaYLaMarcaFacturada()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim pre As New ClsFacturaVta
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
        pre.IniciarTrn()
        pre.PersistirPrefactura("", False)
        pre.gettrn.Commit()

        Dim prefac As New prefactura
        prefac.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        modFiscal.AFIP_Fe_Param.Url = Nothing
        Dim cls As ClsFacturaVta
        Using frm As New FrmNotaCD(prefac, True)
            frm.Show()
            cls = ClsDe(frm)
            Assert.Equal(-242D, cls.Factura.v_TotalFactura)
            Invocar(frm, "btnGuardar_Click")
        End Using
        Assert.True(cls.Factura.id > 0)
        prefac.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(cls.Factura.id, prefac.factura_id)
    End Sub

    ''' <summary>El listado de facturas abre la nota guardada sólo para sus pagos: los pagos se quitan y se carga otro por la diferencia.</summary>
    <Fact>
    Public Sub LosPagosDeUnaNotaGuardadaSeCambian()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cls As New ClsFacturaVta
        cls.NotaFromFactura("CREDITO", fac, True)
        cls.Factura.lst_FacturaLinea.ForEach(Sub(l) l.deposito_id = 1)
        cls.IniciarTrn()
        cls.PersistirNotaCredito()
        cls.gettrn.Commit()
        Dim nota As New factura
        nota.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
        modFiscal.AFIP_Fe_Param.Url = Nothing
        Dim pagosViejos = nota.lst_Pago.Select(Function(p) p.id).ToList

        Dim abierta As Boolean
        Using Responder(Sub(frm)
                            abierta = True
                            frm.Controls.Find("dgvPago", True).Cast(Of DataGridView).First.SelectAll()
                            Invocar(frm, "btnEliminarPago_Click")
                            Invocar(frm, "btnAgregarPago_Click")
                            Using Responder()
                                CType(GetType(FrmNotaCD).GetField("_btnGuardar", privado).GetValue(frm), ToolStripButton).PerformClick()
                            End Using
                            If frm.Visible Then frm.Close()
                        End Sub)
            Assert.True(ClsVentaAgilProdCant.ModificarPagosFactura(nota))
        End Using
        Assert.True(abierta)
        Dim guardada As New factura
        guardada.FillByfactura(nota.id, ClsVariablesSesion.Instancia.getConn)
        Assert.DoesNotContain(guardada.lst_Pago, Function(p) pagosViejos.Contains(p.id))
        Assert.Equal(-242D, guardada.lst_Pago.Sum(Function(p) p.importe))
    End Sub

    ''' <summary>La nota de crédito por concepto del listado de facturas: agregar un concepto con su importe, cambiar el importe, volver a indicar el concepto y quitar la línea.</summary>
    <Fact>
    Public Sub LaNotaPorConceptoAgregaCambiaYQuitaLineas()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Using frm As New FrmNotaCD("CREDITO", fac.Entidad, False, Nothing, False)
            frm.Show()
            Dim cls = ClsDe(frm)
            Dim grilla = frm.Controls.Find("dgvFacturaLineas", True).Cast(Of DataGridView).First
            Invocar(frm, "btnServicioFactura_Click", dato:="100")
            Assert.Equal(-100D, cls.Factura.v_TotalFactura)
            Assert.True(cls.Factura.lst_FacturaLinea.Single.servicio_id > 0)
            grilla.Rows(0).Selected = True
            Invocar(frm, "btnModificarImporte_Click", dato:="40")
            Assert.Equal(-40D, cls.Factura.v_TotalFactura)
            ' Indicar otra vez el concepto de la línea no pide el importe: lo conserva.
            Invocar(frm, "btnIndicarServicio_Click", frm)
            Assert.Equal(-40D, cls.Factura.v_TotalFactura)
            grilla.Rows(0).Selected = True
            Invocar(frm, "btnEliminarLinea_Click", dato:="1")
            Assert.Empty(cls.Factura.lst_FacturaLinea)
        End Using
    End Sub
End Class
