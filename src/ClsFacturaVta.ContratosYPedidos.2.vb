' Prints contract reports for an invoice or a pre-invoice. Before the report loads, the user can
' pick guarantors from the client's relations, and their ids are saved on the document. It also
' prints a voucher without a guarantee. Other routines work on the class's current Factura and
' order lists: invoiced quantity per product, a seller list with an "all" entry, unbilled orders
' filtered by branch and checked zones, and what remains on each invoice line after credit and
' debit notes. FiltrarPedidos fills lstPedido, which CargarPedidoPorIdProducto then searches, so
' FiltrarPedidos has to run first.
Option Compare Text
Imports modEntities
Imports modProduccion
Imports modImagenes
Imports modFiscal
Imports modEcom
Imports modEstilos
Imports modReportes
Imports modEntidad
Imports modFunciones
Partial Public Class ClsFacturaVta
    Inherits ClsMain
#Region "Otros Métodos"
    ''' <summary>
    ''' Only the "CONTRATO TALRIRIO CONFORT" type prints. Because of Option Compare Text the match
    ''' ignores case, and any other type shows a message and returns before the viewer opens.
    ''' </summary>
    Public Sub ImprimirContrato(tipo As String, Factura As factura)
        Dim rptForm As New FrmConsultaReports
        ' Declared with no type, so it is Object, and the CargarDatos call and the viewer
        ' assignment below are resolved at run time.
        Dim rptContrato

        If tipo = "CONTRATO TALRIRIO CONFORT" Then
            rptContrato = New rptContratoTalririoConfort
            'CONTROLAR SI ESTÁN LOS GARANTES, SI NO ASOCIARLO DESDE ACA
            If (Factura.nplstGarantesContratoCtaCte.Count = 0) Then
                ' Button2 makes No the default, so pressing Enter skips adding guarantors and the
                ' contract prints without them.
                Dim rta As DialogResult = MessageBox.Show("¿Desea agregar los garantes al contrato?.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
                If rta = DialogResult.Yes Then
                    Dim lstGarantes As List(Of entidad)
                    lstGarantes = ObtenerGarantesContratoCtaCte(Factura.Cliente)
                    If lstGarantes.Any Then
                        ' Only ids are stored. ConvertJsonToString runs after the list changes and
                        ' before Update, so the saved document carries the new ids. If the user
                        ' selects nobody, nothing is written.
                        Factura.JsonFactura.lstIdGarantesContratoCtaCte = lstGarantes.Select(Function(x) x.id).ToList
                        Factura.ConvertJsonToString()
                        'Actualizo la factura
                        With ClsVariablesSesion.Instancia
                            Factura.Update(.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End With
                        ' The list is reset after saving and before CargarDatos reads the invoice.
                        Factura.nplstGarantesContratoCtaCte = Nothing
                    End If
                End If
            End If

            rptContrato.CargarDatos(Factura)

        Else
            MessageBox.Show("No se encuentra configurado el formato de contrato para su impresión.")
            ' Returning here means the viewer form, already constructed, is never shown without a
            ' report.
            Return

        End If

        rptForm.ReportViewer1.Report = rptContrato
        rptForm.ReportViewer1.RefreshReport()
        rptForm.Show()
    End Sub
    ''' <summary>
    ''' Follows the same flow as the invoice overload, applied to a pre-invoice and its own JSON
    ''' object: check guarantors, optionally pick and save them, then load and show the contract
    ''' report.
    ''' </summary>
    Public Sub ImprimirContrato(tipo As String, Prefactura As prefactura)
        Dim rptForm As New FrmConsultaReports
        Dim rptContrato

        If tipo = "CONTRATO TALRIRIO CONFORT" Then
            rptContrato = New rptContratoTalririoConfort
            'CONTROLAR SI ESTÁN LOS GARANTES, SI NO ASOCIARLO DESDE ACA
            If (Prefactura.nplstGarantesContratoCtaCte.Count = 0) Then
                Dim rta As DialogResult = MessageBox.Show("¿Desea agregar los garantes al contrato?.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
                If rta = DialogResult.Yes Then
                    Dim lstGarantes As List(Of entidad)
                    lstGarantes = ObtenerGarantesContratoCtaCte(Prefactura.Cliente)
                    If lstGarantes.Any Then
                        Prefactura.JsonPreFactura.lstIdGarantesContratoCtaCte = lstGarantes.Select(Function(x) x.id).ToList
                        Prefactura.ConvertJsonToString()
                        'Actualizo la prefactura
                        With ClsVariablesSesion.Instancia
                            Prefactura.Update(.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End With
                        Prefactura.nplstGarantesContratoCtaCte = Nothing
                    End If
                End If
            End If

            rptContrato.CargarDatos(Prefactura)

        Else
            MessageBox.Show("No se encuentra configurado el formato de contrato para su impresión.")
            Return

        End If

        rptForm.ReportViewer1.Report = rptContrato
        rptForm.ReportViewer1.RefreshReport()
        rptForm.Show()
    End Sub
    Public Function ObtenerGarantesContratoCtaCte(Cliente As cliente) As List(Of entidad)
        Dim lstGarantes As New List(Of entidad)
        Dim lstGarantesMuestraGrilla As IList
        ' The match on "GARANTE" ignores case because of Option Compare Text. Each relation's
        ' destination entity is taken as a guarantor.
        Dim lstRelGarantes As List(Of relacion) = Cliente.lst_Relacion.FindAll(Function(x) x.relacion = "GARANTE")
        Dim lstEntidadGarantes As List(Of entidad) = lstRelGarantes.Select(Function(r) r.Entidad_destino).ToList
        If lstEntidadGarantes.Count = 0 Then
            Dim rta As DialogResult = MessageBox.Show("No se encontraron garantes asociados al cliente. ¿Desea registrar los garantes ahora?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
            If rta = DialogResult.Yes Then
                'abro formulario
                Dim FrmV As New FrmAsociado(Cliente)
                ' After the dialog returns OK, the same Cliente relation list is searched again,
                ' so guarantors the form added to it are picked up. Cancel here, or No above,
                ' returns an empty list.
                If FrmV.ShowDialog = Windows.Forms.DialogResult.OK Then
                    'controlo devuelta
                    lstRelGarantes = Cliente.lst_Relacion.FindAll(Function(x) x.relacion = "GARANTE")
                    lstEntidadGarantes = lstRelGarantes.Select(Function(r) r.Entidad_destino).ToList
                Else
                    Return lstGarantes
                End If
            Else
                Return lstGarantes
            End If
        End If

        If lstEntidadGarantes.Any Then
            ' Each grid row shows the document number and name, and it carries the entity itself
            ' so the selection can be mapped back.
            lstGarantesMuestraGrilla = lstEntidadGarantes.Select(Function(g) New With {g.nro_documento, g.ApeyNom, g}).ToList

            Dim frmGrilla As New FrmGrillaConBuscador(lstGarantesMuestraGrilla, $"Seleccione los garantes del cliente {Cliente.ApeyNom}", False, True)
            AplicarEstilo(frmGrilla, ClsVariablesSesion.Instancia)
            If frmGrilla.ShowDialog = Windows.Forms.DialogResult.OK Then
                If frmGrilla.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The grid's Tag is read as the selected items. Only entidad values are kept,
                    ' and any other objects in it are skipped.
                    Dim lstCtrls As List(Of Object) = frmGrilla.Tag
                    For Each element In lstCtrls
                        If TypeOf element Is entidad Then
                            Dim ent As entidad = element
                            lstGarantes.Add(ent)
                        End If
                    Next
                End If
            End If

        End If

        Return lstGarantes
    End Function
    Public Sub ImprimirComprobanteSinGarantia(Factura As factura)
        Dim rptForm As New FrmConsultaReports
        Dim rptComprobante As New rptFacturaPruebaSinGarantia
        rptComprobante.CargarDatos(Factura, "")
        rptForm.ReportViewer1.Report = rptComprobante
        rptForm.ReportViewer1.RefreshReport()
        rptForm.Show()
    End Sub
    Public Function BlackList() As List(Of producto_cantidad)
        Dim lstProdFacturados As New List(Of producto_cantidad)

        ' Groups Factura's lines by product and sums their quantities, taking the product from the
        ' first line of each group. Example: two lines of product 7 with 2 and 3 units give one
        ' entry with 5.
        For Each elem In (From fl In Factura.lst_FacturaLinea
                         Group By producto_id = fl.producto_id
                         Into Group
                         Select cantidad = Group.Sum(Function(x) x.cantidad), Group.First.Producto)

            Dim oProdCant As New producto_cantidad
            oProdCant.producto_id = elem.Producto.id
            oProdCant.Producto = elem.Producto
            oProdCant.v_CantidadSeleccionada = elem.cantidad
            lstProdFacturados.Add(oProdCant)
        Next
        Return lstProdFacturados
    End Function
    Public Function getVendedor() As List(Of usuario)
        Dim lstV As New List(Of usuario)
        Dim vNone As New usuario
        vNone.apellido = "(TODOS)"
        lstV.Add(vNone)
        lstV.AddRange(ClsEnumerados.Instancia.lstVendedor)
        Return lstV
    End Function
    Public Sub CargarListaPedidosNoFacturados()
        lstPedidoNoFact = pedido.FillListNoFacturados(getConn, 0, 0)
    End Sub
    'NUEVO DEVOLVER FACTURAR
    Public Function FiltrarPedidos(listBox As CheckedListBox) As List(Of pedido)
        Dim lstIdSuc As List(Of Integer) = New List(Of Integer)
        lstIdSuc.Add(ClsVariablesSesion.Instancia.Sucursal.id)

        Dim lstZonas As New List(Of zona)

        For Each item In listBox.CheckedItems
            ' Each checked item is cast to zona, so an item of another type raises a cast error.
            lstZonas.Add(item)
        Next
        Dim lstIdZonas As List(Of Integer) = lstZonas.Select(Function(z) z.id).Distinct.ToList 'OBTENGO LOS ID DE LAS ZONAS
        ' Loads unbilled orders for the session branch and the chosen zones, passing Nothing for
        ' the second filter. The result is stored in lstPedido for later searches.
        lstPedido = pedido.FillListNoFacturados(lstIdSuc, Nothing, lstIdZonas, ClsVariablesSesion.Instancia.getConn)  'TRAE LOS PEDIDOS CON LINEA ( Y PRODUCTO )

        ' Orders with no lines are dropped.
        lstPedido = lstPedido.FindAll(Function(x) x.lst_Pedido_linea.Count > 0)

        Return lstPedido
    End Function
    Public Function CargarPedidoPorIdProducto(Producto As producto) As List(Of pedido)
        ' Pairs every order with each of its lines, keeps lines for the product and groups by
        ' order id. An order with two lines of the same product therefore appears once.
        Return (From p In lstPedido
                 From pl In p.lst_Pedido_linea
                 Where pl.producto_id = Producto.id
                 Group p By id = p.id Into Group
                 Select Group.First).ToList
    End Function
    Public Sub RemanenteDeFacturaLinea()
        Dim lstFacturaLineaEliminar As New List(Of factura_linea)
        For Each item As factura_linea In Factura.lst_FacturaLinea
            ' Subtracts the quantities on credit/debit lines whose document has anulado = 0.
            ' Example: a quantity of 10, with active notes of 3 and 2 and a voided note of 4,
            ' leaves 5.
            item.cantidad = item.cantidad - item.lst_CredDeb.Where(Function(c) c.Cred_Deb_Linea.Factura.anulado = 0).ToList.Sum(Function(x) x.Cred_Deb_Linea.cantidad)
            ' Every line is copied to a second list because removing from Factura.lst_FacturaLinea
            ' while iterating over it would throw.
            lstFacturaLineaEliminar.Add(item)
        Next
        For Each item As factura_linea In lstFacturaLineaEliminar
            ' Only lines that reach exactly zero are removed. A negative remainder stays.
            If item.cantidad = 0 Then
                Factura.lst_FacturaLinea.Remove(item)
            End If
        Next
        ClonarFacturaLinea()
    End Sub
    Private Sub ClonarFacturaLinea() 'CLONAR PARA DESPUÉS PODER DESAGRUPAR 
        For Each item As factura_linea In Factura.lst_FacturaLinea
            ' Clones are appended to whatever lstFacturaLinea already holds. The trimmed Factura
            ' lines themselves are left as they are.
            lstFacturaLinea.Add(item.Clone)
        Next
    End Sub
#End Region
End Class
