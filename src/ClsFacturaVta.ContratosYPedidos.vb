' Option Compare Text makes the string tests below case-insensitive, so a contract type or a
' relation spelled with different casing still matches. The code prints contract reports for an
' invoice or pre-invoice, offering to pick and save the client's guarantors first. It totals
' invoice lines per product and builds a seller list headed by an all-sellers entry. It loads
' pending orders filtered by branch and checked zones into lstPedido, which the per-product order
' lookup then reads. It subtracts credited and debited quantities from the current invoice lines
' and copies the survivors into lstFacturaLinea.
Option Compare Text

Imports modEntities
Imports modEntities.ClsEnumerados
Imports modReportes
Imports modFunciones
Imports modEstilos
Imports modFiscal
Imports modEntidad

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    Friend Sub ImprimirComanda(Fac As factura)
        Dim comanda As New ClsVentaAgilProdCant
        comanda.ImprimirComanda(Fac)
    End Sub

    ''' <summary>
    ''' Comprobante is declared As Object, so CargarDatos is bound at run time. An unrecognised tipo
    ''' only shows a message and returns before the viewer is touched.
    ''' </summary>
    Sub ImprimirContrato(tipo As String, Factura As factura)
        Dim FrmRepFactura As New FrmConsultaReports
        Dim Comprobante As Object
        If tipo = "CONTRATO TALRIRIO CONFORT" Then
            Comprobante = New rptContratoTalririoConfort

            ' AndAlso means the question is asked only when the invoice has no guarantors yet;
            ' answering No prints the contract as it stands.
            If Factura.nplstGarantesContratoCtaCte.Count = 0 AndAlso MessageBox.Show("¿Desea agregar los garantes al contrato?.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim lstGarantes = ObtenerGarantesContratoCtaCte(Factura.Cliente)
                If lstGarantes.Any Then
                    ' The ids go into the JSON object, and ConvertJsonToString runs before Update
                    ' so the stored text carries them. The save uses the session's connection and
                    ' transaction. The list is cleared only after the save and before CargarDatos
                    ' reads the invoice.
                    Factura.JsonFactura.lstIdGarantesContratoCtaCte = lstGarantes.Select(Function(x) x.id).ToList
                    Factura.ConvertJsonToString()
                    Factura.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Factura.nplstGarantesContratoCtaCte = Nothing
                End If
            End If

            Comprobante.CargarDatos(Factura)
        Else
            MessageBox.Show("No se encuentra configurado el formato de contrato para su impresión.")
            Return
        End If

        FrmRepFactura.ReportViewer1.Report = Comprobante
        FrmRepFactura.ReportViewer1.RefreshReport()
        FrmRepFactura.Show()

    End Sub
    ''' <summary>
    ''' Mirrors the invoice overload step for step, but stores the guarantor ids in the
    ''' pre-invoice's own JSON object.
    ''' </summary>
    Sub ImprimirContrato(tipo As String, Prefactura As prefactura)
        Dim FrmRepFactura As New FrmConsultaReports
        Dim Comprobante As Object
        If tipo = "CONTRATO TALRIRIO CONFORT" Then
            Comprobante = New rptContratoTalririoConfort

            If Prefactura.nplstGarantesContratoCtaCte.Count = 0 AndAlso MessageBox.Show("¿Desea agregar los garantes al contrato?.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim lstGarantes = ObtenerGarantesContratoCtaCte(Prefactura.Cliente)
                If lstGarantes.Any Then
                    Prefactura.JsonPreFactura.lstIdGarantesContratoCtaCte = lstGarantes.Select(Function(x) x.id).ToList
                    Prefactura.ConvertJsonToString()
                    Prefactura.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                    Prefactura.nplstGarantesContratoCtaCte = Nothing
                End If
            End If

            Comprobante.CargarDatos(Prefactura)
        Else
            MessageBox.Show("No se encuentra configurado el formato de contrato para su impresión.")
            Return
        End If

        FrmRepFactura.ReportViewer1.Report = Comprobante
        FrmRepFactura.ReportViewer1.RefreshReport()
        FrmRepFactura.Show()

    End Sub
    ''' <summary>
    ''' Returns an empty list whenever the user declines to register guarantors, cancels the
    ''' registration form or closes the selection grid without OK.
    ''' </summary>
    Function ObtenerGarantesContratoCtaCte(Cliente As cliente) As List(Of entidad)
        Dim lstReturn As New List(Of entidad)
        Dim lstGarante = Cliente.lst_Relacion.FindAll(Function(x) x.relacion = "GARANTE")
        Dim lstGarantesEntidad = lstGarante.Select(Function(r) r.Entidad_destino).ToList
        If lstGarantesEntidad.Count = 0 Then
            If MessageBox.Show("No se encontraron garantes asociados al cliente. ¿Desea registrar los garantes ahora?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim frmAso As New FrmAsociado(Cliente)
                ' FrmAsociado receives the same cliente, so after OK the relations are read again
                ' from Cliente.lst_Relacion to pick up newly added guarantors.
                If frmAso.ShowDialog = DialogResult.OK Then
                    lstGarante = Cliente.lst_Relacion.FindAll(Function(x) x.relacion = "GARANTE")
                    lstGarantesEntidad = lstGarante.Select(Function(r) r.Entidad_destino).ToList
                Else
                    Return lstReturn
                End If
            Else
                Return lstReturn
            End If
        End If

        If lstGarantesEntidad.Any Then
            ' Each grid row shows document and name and carries the whole entidad in Objeto.
            Dim lstGrilla = lstGarantesEntidad.Select(Function(g) New With {.Documento = g.nro_documento, .Entidad = g.ApeyNom, .Objeto = g}).ToList
            Dim frmG As New FrmGrillaConBuscador(lstGrilla, $"Seleccione los garantes del cliente {Cliente.ApeyNom}", False, True)
            ClsEstilo.AplicarEstilo(frmG, ClsVariablesSesion.Instancia)
            If frmG.ShowDialog = DialogResult.OK AndAlso frmG.DialogResult = DialogResult.OK Then
                ' The chosen rows come back in the form's Tag as a List(Of Object); any item that
                ' is not an entidad is skipped.
                Dim lstselected As List(Of Object) = frmG.Tag
                For Each itm In lstselected
                    If TypeOf itm Is entidad Then
                        Dim g As entidad = itm
                        lstReturn.Add(g)
                    End If
                Next
            End If
        End If
        Return lstReturn
    End Function

    Sub ImprimirComprobanteSinGarantia(Factura As factura)
        Dim FrmRepFactura As New FrmConsultaReports
        Dim Comprobante As New rptFacturaPruebaSinGarantia
        Comprobante.CargarDatos(Factura, "")
        FrmRepFactura.ReportViewer1.Report = Comprobante
        FrmRepFactura.ReportViewer1.RefreshReport()
        FrmRepFactura.Show()
    End Sub

    ''' <summary>
    ''' Groups the current invoice's lines by product and sums their quantities, taking the producto
    ''' from the first line of each group. For example, two lines of product 7 with quantities 2 and
    ''' 3 give one entry with v_CantidadSeleccionada 5.
    ''' </summary>
    Function BlackList() As List(Of producto_cantidad)
        Dim lstProd_cant As New List(Of producto_cantidad)

        For Each itm In (From fl In Factura.lst_FacturaLinea
                         Group fl By fl.producto_id
                         Into Group
                         Select cantidad = Group.Sum(Function(x) x.cantidad),
                         Producto = Group.First.Producto)

            Dim prod_cant As New producto_cantidad
            prod_cant.producto_id = itm.Producto.id
            prod_cant.Producto = itm.Producto
            prod_cant.v_CantidadSeleccionada = itm.cantidad
            lstProd_cant.Add(prod_cant)
        Next

        Return lstProd_cant
    End Function

    Function getVendedor() As List(Of usuario)
        Dim lstReturn As New List(Of usuario)
        Dim vendedor As New usuario
        vendedor.apellido = "(TODOS)"
        lstReturn.Add(vendedor)
        lstReturn.AddRange(ClsEnumerados.Instancia.lstVendedor)
        Return lstReturn
    End Function

    Sub CargarListaPedidosNoFacturados()
        lstPedidoNoFact = pedido.FillListNoFacturados(getConn, 0, 0)
    End Sub

    ''' <summary>
    ''' Keeps only the session's branch and the zones checked in the list. Distinct drops repeated
    ''' zone ids. Orders with no lines are discarded, and the result is stored in lstPedido for
    ''' CargarPedidoPorIdProducto.
    ''' </summary>
    Function FiltrarPedidos(listBox As CheckedListBox) As List(Of pedido)
        Dim lstSuc As New List(Of Integer)
        lstSuc.Add(ClsVariablesSesion.Instancia.Sucursal.id)
        Dim lstZona As New List(Of zona)
        For Each z In listBox.CheckedItems
            lstZona.Add(z)
        Next
        Dim lstIdsZona = (From z In lstZona Select z.id).Distinct.ToList
        lstPedido = pedido.FillListNoFacturados(lstSuc, Nothing, lstIdsZona, ClsVariablesSesion.Instancia.getConn)
        lstPedido = lstPedido.FindAll(Function(x) x.lst_Pedido_linea.Count > 0)
        Return lstPedido
    End Function

    ''' <summary>
    ''' Searches only lstPedido, so FiltrarPedidos must run first. Grouping by order id returns an
    ''' order once even if several of its lines hold the product.
    ''' </summary>
    Function CargarPedidoPorIdProducto(Producto As producto) As List(Of pedido)
        Dim lstPed = (From p In lstPedido
                      From pl In p.lst_Pedido_linea
                      Where pl.producto_id = Producto.id
                      Group p By id = p.id
                      Into Group
                      Select Group.First).ToList
        Return lstPed
    End Function

    Sub RemanenteDeFacturaLinea()
        Dim lstFacturaLineaAEliminar As New List(Of factura_linea)
        For Each flinea In Factura.lst_FacturaLinea
            ' Subtracts quantities from credit or debit lines whose invoice has anulado = 0. For
            ' example, a quantity of 5 with live notes for 2 and 3 drops to 0, while an annulled
            ' note of 1 is ignored.
            flinea.cantidad -= flinea.lst_CredDeb.Where(Function(c) c.Cred_Deb_Linea.Factura.anulado = 0).ToList.Sum(Function(x) x.Cred_Deb_Linea.cantidad)
            lstFacturaLineaAEliminar.Add(flinea)
        Next

        ' Removal happens in this second loop because Factura.lst_FacturaLinea cannot be changed
        ' while the first loop enumerates it.
        For Each fl In lstFacturaLineaAEliminar
            If fl.cantidad = 0 Then
                Factura.lst_FacturaLinea.Remove(fl)
            End If
        Next
        ClonarFacturaLinea()
    End Sub
    ''' <summary>
    ''' Appends Clone copies without clearing lstFacturaLinea first, so each call adds another full
    ''' set of lines.
    ''' </summary>
    Private Sub ClonarFacturaLinea()
        For Each fl In Factura.lst_FacturaLinea
            lstFacturaLinea.Add(fl.Clone)
        Next
    End Sub

End Class
