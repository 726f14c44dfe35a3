Option Compare Text

Imports System.Windows.Forms
Imports modEntities
Imports modFunciones
Imports MySql.Data.MySqlClient
Imports modStock
Imports System.Drawing
Imports modWebServices
Imports System.Linq
Imports Newtonsoft.Json
Imports Telerik.WinControls.UI
Imports modReportes
Imports modPermisos

Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

    Public ClsV As New ClsFacturaVta

    Public Property iFiscal As modFiscal.ClsFiscal
        Get
            Return ClsV.iFiscal
        End Get
        Set(value As modFiscal.ClsFiscal)
            ClsV.iFiscal = value
        End Set
    End Property

    Public Shared ReadOnly Property UsaTipoComanda As Boolean
        Get
            Return parametro.GetValor("USA TIPO DE COMANDA", "0", "1=El sistema utiliza distintos tipos de comanda al cargar una Venta, como ENVIO/RETIRA/LOCAL. 0=No lo utiliza.", ClsEnumerados.Acceso.Publico, "VENTA") = "1"
        End Get
    End Property

    Public ReadOnly Property strProductoPerteneceComercializacion As String
        Get
            Return ClsPC.strProductoPerteneceComercializacion
        End Get
    End Property

    Public Shared ReadOnly Property PrefijoCodigoBalanza() As String
        Get
            Return ClsProductoCantidad.PrefijoCodigoBalanza
        End Get
    End Property
    ''' <summary>
    ''' No se usa, se usa la mascara.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property UsaCodigoBalanza() As Boolean
        Get
            Return ClsProductoCantidad.UsaCodigoBalanza
        End Get
    End Property

    ''' <summary>
    ''' No se usa, se usa la mascara.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property LongitudCodigoProducto() As Integer
        Get
            Return ClsProductoCantidad.LongitudCodigoProducto
        End Get
    End Property

    Public Shared ReadOnly Property LongitudCodigoBarra() As Integer
        Get
            Return ClsProductoCantidad.LongitudCodigoBarra
        End Get
    End Property

    Public Shared ReadOnly Property LongitudPrecioPeso() As Integer
        Get
            Return ClsProductoCantidad.LongitudPrecioPeso
        End Get
    End Property

    Public Shared ReadOnly Property CodigoBarraContienePeso() As Boolean
        Get
            Return ClsProductoCantidad.CodigoBarraContienePeso
        End Get
    End Property

    Public Shared Function GenerarValidacionCodigo(codigoEAN As String) As Integer
        Return ClsProductoCantidad.GenerarValidacionCodigo(codigoEAN)
    End Function

    ''' <summary>
    ''' A code is valid only when its last character equals the check digit that
    ''' GenerarValidacionCodigo computes for the whole code. An empty string always returns False.
    ''' </summary>
    Public Function CodigoBarraValido(cod As String) As Boolean
        If cod.Length > 0 Then
            Dim codValidacion As String = cod.Substring(cod.Length - 1, 1)

            If codValidacion = GenerarValidacionCodigo(cod) Then
                Return True
            End If
        End If
        Return False
    End Function


#Region "propiedades"

    Private _tipoFactura As String = "VENTA"
    Public Property tipoFactura() As String
        Get
            Return _tipoFactura
        End Get
        Set(ByVal value As String)
            _tipoFactura = value
        End Set
    End Property

    Public Property Factura() As factura
        Get
            ' This getter, like the other lazy getters in this class, never returns Nothing.
            ' Assigning Nothing makes the next read create a fresh, empty instance.
            If IsNothing(_Factura) Then
                _Factura = New factura
            End If
            Return _Factura
        End Get
        Set(ByVal value As factura)
            _Factura = value
        End Set
    End Property

    Public Property Cliente() As cliente
        Get
            If IsNothing(_Cliente) Then
                _Cliente = New cliente
            End If
            Return _Cliente
        End Get
        Set(ByVal value As cliente)
            _Cliente = value
        End Set
    End Property

    Public Property _FacturaDeNC As factura

    ''' <summary>
    ''' Si esta factura es nota de Credito (NC), esta variable contiene la Factura original
    ''' de donde salen los ITEMS.
    ''' Si es una venta normal, no se usa.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property FacturaDeNC() As factura
        Get
            If IsNothing(_FacturaDeNC) Then
                _FacturaDeNC = New factura
            End If
            Return _FacturaDeNC
        End Get
        Set(ByVal value As factura)
            _FacturaDeNC = value
        End Set
    End Property

    ''' <summary>
    ''' Deposito del usuario logueado, toma el primero de la sucursal del usuario.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Deposito() As deposito
        Get
            If IsNothing(_Deposito) Then
                _Deposito = New deposito
            End If
            Return _Deposito
        End Get
        Set(ByVal value As deposito)
            _Deposito = value
        End Set
    End Property

    ''' <summary>
    ''' Lizta de productos asociados a los RUBROS que tienen tildado Acceso Rapido.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property lstProductosFavoritos As List(Of producto)
        Get
            If IsNothing(_lstProductosFavoritos) Then
                _lstProductosFavoritos = New List(Of producto)
                ' The product list is only queried when at least one favourite category exists.
                ' Otherwise an empty list is kept and reused until the property is set again.
                If lstRubrosFavoritos.Count > 0 Then
                    Dim lstRubFavoritoIds As List(Of Integer) = lstRubrosFavoritos.Select(Function(x) x.id).ToList

                    _lstProductosFavoritos = producto.FillListByFilter(getConn, lstRubFavoritoIds, New List(Of Integer), "", "", "", Nothing, 0, 0, False, "", False, Nothing, 0)

                    ' Photos for all favourite products are loaded in a single query and then
                    ' handed out per product. This avoids one query per product.
                    Dim lstPfId As List(Of Integer) = _lstProductosFavoritos.Select(Function(x) x.id).Distinct.ToList
                    Dim lstFoto As List(Of foto) = foto.FillListByProductoIds(lstPfId, getConn, Date.MinValue)

                    For Each pf As producto In _lstProductosFavoritos
                        Dim pfFotos As List(Of foto) = lstFoto.FindAll(Function(x) x.producto_id = pf.id)
                        If Not IsNothing(pfFotos) Then
                            pf.lst_Foto = pfFotos
                        Else
                            pf.lst_Foto = New List(Of foto)
                        End If
                    Next

                    ' GetWsFotos runs once over the whole photo list, after every product has
                    ' received its share.
                    ClsFoto.GetWsFotos(lstFoto, False)
                End If
            End If

            Return _lstProductosFavoritos
        End Get
        Set(value As List(Of producto))
            _lstProductosFavoritos = value
        End Set
    End Property

    ''' <summary>
    ''' Lista de rubros de acceso rapido.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property lstRubrosFavoritos As List(Of rubro)
        Get
            If IsNothing(_lstRubrosFavoritos) Then
                ' Only categories whose "acceso_rapido" extra field is "1" are included. Option
                ' Compare Text makes this comparison case-insensitive. Sorting by orden sets the
                ' order of the category buttons.
                _lstRubrosFavoritos = ClsEnumerados.Instancia.lst_Rubro.FindAll(Function(x) x.getAdicional("acceso_rapido") = "1").OrderBy(Function(x) x.orden).ToList

                Dim lstRubroIds As List(Of Integer) = _lstRubrosFavoritos.Select(Function(x) x.id).Distinct.ToList
                ' Category photos are loaded in one query and split by rubro_id, in the same way
                ' as the products.
                Dim lstFoto As List(Of foto) = foto.FillListByRubroIds(lstRubroIds, getConn)
                For Each rubro As rubro In _lstRubrosFavoritos
                    Dim rubFotos As List(Of foto) = lstFoto.FindAll(Function(x) x.rubro_id = rubro.id)
                    If Not IsNothing(rubFotos) Then
                        rubro.lstFoto = rubFotos
                    Else
                        rubro.lstFoto = New List(Of foto)
                    End If
                Next

                ClsFoto.GetWsFotos(lstFoto, False)
            End If
            Return _lstRubrosFavoritos
        End Get
        Set(value As List(Of rubro))
            _lstRubrosFavoritos = value
        End Set
    End Property

#Region "Properties"
    Private Property _CaracteristicaComandaLOCAL As caracteristica
    Public Property CaracteristicaComandaLOCAL As caracteristica
        Get
            ' Each order-type characteristic is resolved once by setting vTipoComandaAdic on a
            ' throwaway factura. It is then cached until the property is set.
            If IsNothing(_CaracteristicaComandaLOCAL) Then
                Dim fcabe As New factura
                fcabe.vTipoComandaAdic = "LOCAL"

                _CaracteristicaComandaLOCAL = fcabe.vCaracteristicaTipoComanda
            End If
            Return _CaracteristicaComandaLOCAL
        End Get
        Set(ByVal value As caracteristica)
            _CaracteristicaComandaLOCAL = value
        End Set
    End Property

    Private Property _CaracteristicaComandaRESERVA As caracteristica
    Public Property CaracteristicaComandaRESERVA As caracteristica
        Get
            If IsNothing(_CaracteristicaComandaRESERVA) Then
                Dim fcabe As New factura
                fcabe.vTipoComandaAdic = "RESERVA"

                _CaracteristicaComandaRESERVA = fcabe.vCaracteristicaTipoComanda
            End If
            Return _CaracteristicaComandaRESERVA
        End Get
        Set(ByVal value As caracteristica)
            _CaracteristicaComandaRESERVA = value
        End Set
    End Property

    Private Property _CaracteristicaComandaENVIO As caracteristica
    Public Property CaracteristicaComandaENVIO As caracteristica
        Get
            If IsNothing(_CaracteristicaComandaENVIO) Then
                Dim fcabe As New factura
                fcabe.vTipoComandaAdic = "ENVIO"

                _CaracteristicaComandaENVIO = fcabe.vCaracteristicaTipoComanda
            End If
            Return _CaracteristicaComandaENVIO
        End Get
        Set(ByVal value As caracteristica)
            _CaracteristicaComandaENVIO = value
        End Set
    End Property


#End Region

#End Region

#Region "metodos"


    Friend Sub NuevaFactura()
        ' Clearing the field makes the Factura getter create a new factura. Every assignment below
        ' therefore lands on a blank invoice.
        Me.Factura = Nothing

        With Me.Factura
            .entidad_id = GetClienteDefectoId()
            .fecha = Me.FechaHoy()
            .tipo_factura = Me.tipoFactura
            ' A new sale starts with conciliado set to True. A credit note copies the flag from
            ' the original invoice instead.
            .conciliado = True
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
        End With

    End Sub

    ''' <summary>
    ''' Crea un Diccinario con los datos necesarios para crear una nueva Nota Credito.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub NuevaNotaDeCredito()
        ' The note starts from a fresh factura. Its number and payment list come from the original
        ' invoice.
        Me.Factura = Nothing
        Me.Factura.nro_factura = Me.FacturaDeNC.nro_factura
        Me.Factura.lst_Pago = Me.FacturaDeNC.lst_Pago 'Se copia la lista de pagos porque esta grilla se muestra siempre.

        With Me.Factura
            .observacion = String.Format("Devolución de {0}.", Me.FacturaDeNC.v_PrefijoTipoNro)
            .entidad_id = Me.FacturaDeNC.entidad_id
            .fecha = Me.FechaHoy()
            .tipo_factura = Me.tipoFactura
            .conciliado = Me.FacturaDeNC.conciliado
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            .vTipoComandaAdic = ""
            .ticket_proforma = ""
            ' The customer branch of the original invoice is carried over as an extra field.
            .setAdicional("cliente_sucursal_id", Me.FacturaDeNC.vClienteSucursalAdicc.id)
            ' The note's lines are rebuilt only from the original lines that still have a
            ' remaining quantity.
            .lst_FacturaLinea.Clear()
        End With

        For Each FacturaLineaOriginal As factura_linea In Me.FacturaDeNC.lst_FacturaLinea
            Dim cantRemanente As Decimal = FacturaLineaOriginal.v_CantidadRemanente
            ''si no hay remanente no continua y pasa al siuguiente item.
            If cantRemanente <= 0 Then Continue For

            Dim facLinea As factura_linea

            ' The clone keeps the product, price list and other data of the original line. Only
            ' quantity, amounts and links are rewritten below.
            facLinea = FacturaLineaOriginal.Clone
            facLinea.Factura = Me.Factura
            facLinea.cantidad = cantRemanente

            ' The quantity stays positive and the price turns negative, so each line of the note
            ' reverses the original.
            facLinea.precio *= -1

            '14-03-2016: POR EL PORCENTAJE CRUCE BONIFICACION
            'Que ya no se del todo bonificado ahora el descuento puede ser un porcentaje
            Dim PorcBonifcOrig As Decimal = FacturaLineaOriginal.bonificacion / FacturaLineaOriginal.cantidad
            Dim BonifcOrig As Decimal = PorcBonifcOrig * cantRemanente
            facLinea.bonificacion = BonifcOrig * -1

            '14-03-2016: LA NC DEVUELVE EL PORCENTAJE DE FINANCIACION
            Dim PorcImporteFinanciadoOrig As Decimal = FacturaLineaOriginal.vAdicImporteFinanciado / FacturaLineaOriginal.cantidad
            Dim ImporteFinanciadoOrig As Decimal = PorcImporteFinanciadoOrig * cantRemanente
            facLinea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, ImporteFinanciadoOrig * -1)

            'SOLO SI LA NC DEVUELVE LOS INTERESES DE CTA CTE
            If parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.Publico, "CONTABLE, VENTA") = "1" Then
                '02-03-2015: NC DEVUELVE EL INTERES DE CTA CTE
                Dim PorcInteresCtaCte As Decimal = FacturaLineaOriginal.interes / FacturaLineaOriginal.cantidad
                Dim InteresCtaCte As Decimal = PorcInteresCtaCte * cantRemanente
                facLinea.interes = InteresCtaCte * -1
            Else
                facLinea.interes = 0
                facLinea.setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
            End If

            facLinea.Factura = Factura
            ' The clone carries the original invoice id. Resetting it to 0 ties the line to the
            ' unsaved note.
            facLinea.factura_id = 0

            ' Each credit line is linked back to the original line it reverses, both by object and
            ' by id. The link also points at the new line itself.
            facLinea.CredDeb.Factura_linea = FacturaLineaOriginal
            facLinea.CredDeb.factura_linea_id = FacturaLineaOriginal.id
            facLinea.CredDeb.Cred_Deb_Linea = facLinea

            Me.Factura.lst_FacturaLinea.Add(facLinea)
        Next

        ' The payments taken from the original lose their surcharge and current-account interest.
        ' They are then attached to the new note with factura_id 0.
        For Each pag As pago In Me.Factura.lst_Pago
            pag.recargo = 0
            pag.PagoCtaCte.interes = 0

            pag.factura_id = 0
            pag.Factura = Me.Factura
        Next
    End Sub

    Private Function GetPuntoVentaDefectoId() As Integer
        Dim lstPuntosVta As New List(Of pto_vta)
        ' When cash control is on, only the points of sale of the current cash register are
        ' considered. If the user has no valid register, the function returns 0.
        If caja.UsaControlDeCaja Then
            If Not ClsVariablesSesion.Instancia.Usuario.CajaValida(True) Then
                Return 0
            End If

            Dim CajasPtoVta As List(Of caja_pto_vta) = ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta
            lstPuntosVta = CajasPtoVta.Select(Function(x) x.Pto_vta).ToList
        Else
            lstPuntosVta = ClsEnumerados.Instancia.lstPtoVtaSucursal
        End If

        ' The first point of sale that is neither conciliado nor marked as removed is chosen. If
        ' there is none, the function returns 0.
        Dim ptoVta As pto_vta = lstPuntosVta.Find(Function(x) Not x.conciliado And Not x.v_Baja)

        If Not IsNothing(ptoVta) Then
            Return ptoVta.id
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Recalcula los intereses del ctacte
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub AplicarInteresesCtaCte()
        ' Interest is recalculated by a temporary ClsFacturaVta that works on this same Factura
        ' object.
        Dim clsFacVta As New ClsFacturaVta
        clsFacVta.Factura = Me.Factura
        clsFacVta.AplicarInteresesCtaCte()
    End Sub

    ''' <summary>
    ''' Recalcula los intereses de Tarjetas, los coloca como bonificacion
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub AplicarInteresesTarjeta()
        Dim clsFacVta As New ClsFacturaVta
        clsFacVta.Factura = Me.Factura
        clsFacVta.AplicarInteresesTarjeta()
    End Sub

    Public Function GetClienteDefectoId() As Integer
        ' A customer already loaded in this instance takes priority over the configured walk-in
        ' customer.
        If Cliente.id > 0 Then
            Return Cliente.id
        End If

        Dim idCliCF As Integer = cfg_Configuracion.Param_ID_CLIENTE_CONSUMIDOR_FINAL
        Dim cliCF As New cliente
        cliCF.FillByEntidad(idCliCF, ClsVariablesSesion.Instancia.getConn)
        ' The function returns 0 when the configured walk-in customer cannot be loaded.
        If Not IsNothing(cliCF) AndAlso cliCF.id > 0 Then
            Return cliCF.id
        Else
            Return 0
        End If
    End Function

    Friend Function AbrirBuscarCliente(Optional lstCli As List(Of cliente) = Nothing) As cliente
        'Se debe enviar la lstCli por parametro
        Dim frm As Form = ClsPermisos.loadMForm(New modEntidad.DlgCliente(lstCli))
        ' MdiParent is cleared so the form can be shown as a modal dialog.
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            ' The dialog returns the chosen customer in Tag. Entidad is cleared and entidad_id is
            ' taken from that customer, so the invoice does not keep the previous customer's
            ' entity.
            Me.Factura.Cliente = frm.Tag
            Me.Factura.Entidad = Nothing
            Me.Factura.entidad_id = Me.Factura.Cliente.entidad_id

            Return frm.Tag
        Else
            Return Nothing
        End If
    End Function

    Friend Function BuscarCliente(ByVal textoBuscar As String) As cliente
        Dim lstCli As List(Of cliente) = Me.Cliente.FillListByStrBusqueda(textoBuscar, False, Me.getConn, 0, Nothing).ToList

        ' Only an exact single match is applied directly. Zero or several matches open the search
        ' dialog preloaded with that list.
        If lstCli.Count = 1 Then
            Dim Cli As cliente = lstCli.First
            Me.Factura.Cliente = Cli
            Me.Factura.Entidad = Nothing
            Me.Factura.entidad_id = Me.Factura.Cliente.entidad_id

            Return Cli
        Else
            Return AbrirBuscarCliente(lstCli)
        End If
    End Function

    Friend Function ModificarCliente(ByVal Cli As cliente) As Boolean
        Dim frm As Form = ClsPermisos.loadMForm(New modEntidad.FrmAsociado(Cli))
        frm.MdiParent = Nothing
        ' Refresh is called only on cancel. After OK, Cli stays as the form left it.
        If frm.ShowDialog = DialogResult.OK Then
            Return True
        Else
            Cli.Refresh()
            Return False
        End If
    End Function


    ''' <summary>
    ''' Busca un producto_cantidad en el deposito elegido, tiene en cuenta si el parametro 028 SOLO PUEDE VENDER LO QUE HAY EN DEPOSITO es verdadero.
    ''' </summary>
    ''' <param name="codigoIngresado"></param>
    ''' <param name="deposito_id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function BuscarProductoCantidad(codigoIngresado As String, deposito_id As Integer) As producto_cantidad
        'Busco el producto bajo los siguientes criterios
        '1) Si el dato recibido tiene menos de 8 digitos, busco por codigo de producto en el deposito seleccionado
        '2) Si el dato recibido tiene 8 o mas digitos, busco por codigo de barra en toda la base
        '3) Imprimir la etiqueta 
        Return ClsPC.BuscarProductoCantidad(codigoIngresado, deposito_id)
    End Function

    ''' <summary>
    ''' Busca un producto_cantidad en el deposito elegido, tiene en cuenta si el parametro 028 SOLO PUEDE VENDER LO QUE HAY EN DEPOSITO es verdadero.
    ''' </summary>
    ''' <param name="codigoIngresado"></param>
    ''' <param name="deposito_id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function BuscarProductoCantidad(codigoIngresado As String, deposito_id As Integer, ByRef strMensaje As String) As producto_cantidad
        'Busco el producto bajo los siguientes criterios
        '1) Si el dato recibido tiene menos de 8 digitos, busco por codigo de producto en el deposito seleccionado
        '2) Si el dato recibido tiene 8 o mas digitos, busco por codigo de barra en toda la base
        '3) Imprimir la etiqueta 
        Return ClsPC.BuscarProductoCantidad(codigoIngresado.Trim, deposito_id, strMensaje)
    End Function

    Friend Sub ArmarAccesoRubros(ByRef flpProductos As FlowLayoutPanel, ByRef ttp As ToolTip)
        Dim dTam As Int32 = 80
        flpProductos.Controls.Clear()
        For Each r As rubro In Me.lstRubrosFavoritos
            Dim pic As New Windows.Forms.PictureBox
            pic.SizeMode = PictureBoxSizeMode.StretchImage
            pic.Size = New Size(80, 80)

            Dim foto As foto = r.vFirstFoto
            ' A category or product whose first photo has no bytes gets the default image.
            If Not IsNothing(foto.foto) Then
                pic.Image = FuncUtiles.Bytes2Image(foto.foto)
            Else
                pic.Image = My.Resources.Resources.ImagenDefecto
            End If

            ttp.SetToolTip(pic, r.descripcion)
            ' Tag holds the category or product, so a click handler can read back which item was
            ' picked.
            pic.Tag = r
            flpProductos.Controls.Add(pic)
        Next
    End Sub

    Friend Sub ArmarAccesoProductos(ByVal r As rubro, ByRef flpProductos As FlowLayoutPanel, ByRef ttp As ToolTip)
        Dim dTam As Int32 = 80
        flpProductos.Controls.Clear()
        ' Only favourite products of the clicked category are shown, taken from the cached list
        ' without a new query.
        Dim lstProd As List(Of producto) = Me.lstProductosFavoritos.FindAll(Function(x) x.rubro_id = r.id)
        For Each p As producto In lstProd
            Dim pic As New Windows.Forms.PictureBox
            pic.SizeMode = PictureBoxSizeMode.StretchImage
            pic.Size = New Size(80, 80)

            Dim foto As foto = p.vFirstFoto
            If Not IsNothing(foto.foto) Then
                pic.Image = FuncUtiles.Bytes2Image(foto.foto)
            Else
                pic.Image = My.Resources.Resources.ImagenDefecto
            End If

            ttp.SetToolTip(pic, p.descripcion)
            pic.Tag = p
            flpProductos.Controls.Add(pic)
        Next
    End Sub

    ''' <summary>
    ''' Abre el buscador de existencias por codigo o descripcion y devuelve el producto_cantidad elegido.
    ''' </summary>
    Friend Function AbrirBuscarProductoCantidad(cod As String, desc As String) As producto_cantidad
        Dim frm As Form
        Dim permiteVentaSinStock As Boolean = cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK
        Dim listaPrecioId As Integer = Me.Factura.Cliente.lista_precio_id
        ' When the invoice customer has no price list, the configured default price list is used.
        If listaPrecioId = 0 Then listaPrecioId = cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id

        ' A non-blank code takes priority over the description as the dialog's search text.
        If Not String.IsNullOrWhiteSpace(cod) Then
            frm = New DlgProductoExistencias(Nothing, True, cod, True, Me.Deposito, True, True, False, permiteVentaSinStock, True, 1D, Nothing, False, False, Nothing, listaPrecioId, False, False, "", False)
        Else
            frm = New DlgProductoExistencias(Nothing, True, desc, True, Me.Deposito, True, True, False, permiteVentaSinStock, True, 1D, Nothing, False, False, Nothing, listaPrecioId, False, False, "", False)
        End If

        If frm.ShowDialog = DialogResult.OK Then
            ' The dialog returns the chosen stock rows in Tag. Only the first row is used.
            Dim lstExistencias As List(Of npProductoExistencia) = frm.Tag
            If lstExistencias.Count > 0 Then
                Dim prod As producto = lstExistencias.First.Producto
                ClsFoto.GetWsFotos(prod.lst_Foto, True)

                ' A selected quantity of zero or less falls back to 1.
                If lstExistencias.First.cantidad > 0 Then
                    lstExistencias.First.ProductoCantidad.v_CantidadSeleccionada = lstExistencias.First.cantidad
                Else
                    lstExistencias.First.ProductoCantidad.v_CantidadSeleccionada = 1D
                End If
                Return lstExistencias.First.ProductoCantidad
            End If
        End If
        ' Nothing is returned when the dialog is cancelled or no row was chosen.
        Return Nothing
    End Function


    ''' <summary>
    ''' Busca las lineas de este mismo producto y lista de precios (la cantidad se solicita al abrir el form).
    ''' </summary>
    ''' <param name="producto_id"></param>
    ''' <param name="servicio_id"></param>
    ''' <param name="lista_precio_id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getLineasMismoProductoServicio(producto_id As Integer, servicio_id As Integer, lista_precio_id As Integer, promocion_linea_id As Integer, deposito_id As Integer) As List(Of factura_linea)
        ' A line matches only when all five values are equal, with the line's producto_id compared
        ' to the producto_id argument. If nothing matches, an empty list is returned.
        Return Me.Factura.lst_FacturaLinea.FindAll(Function(y) y.producto_id = producto_id _
                                                        AndAlso y.servicio_id = servicio_id _
                                                        AndAlso y.lista_precio_id = lista_precio_id _
                                                        AndAlso y.promocion_linea_id = promocion_linea_id _
                                                        AndAlso y.deposito_id = deposito_id)
    End Function


#End Region
End Class
