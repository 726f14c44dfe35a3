' Holds the working state of a quick-sale screen: the current invoice, client and deposit, each
' created empty on first read, plus helpers that open client and product dialogs and attach the
' choice to the invoice. NuevaFactura and NuevaNotaDeCredito rebuild the invoice for the session's
' branch and user. NuevaNotaDeCredito needs FacturaDeNC set first, because it copies that
' invoice's remaining line quantities and its returnable payments into a negated credit note.
' Product lookup and scale-barcode settings pass through to ClsPC, and fiscal access goes through
' ClsV. Favourite categories and products are loaded once, with their photos, to fill picture
' panels. Option Compare Text makes string comparisons in this file case-insensitive.
Option Compare Text

Imports Newtonsoft.Json
Imports System.Drawing
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

Imports modEntities
Imports modFunciones
Imports modStock

Imports modTesoreria
Imports modTarjeta
Imports modFiscal
Imports modServicios
Imports modWeb

Partial Public Class ClsVentaAgilProdCant
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Sales helper whose iFiscal backs this class's iFiscal property; the interest methods below
    ''' build their own ClsFacturaVta instead of using this one.
    ''' </summary>
    Public ClsV As ClsFacturaVta = New ClsFacturaVta
    ''' <summary>
    ''' Receives every product-quantity lookup and balanza setting this class exposes.
    ''' </summary>
    Public ClsPC As New ClsProductoCantidad
    Dim PromoFact As New promocion_linea

    ''' <summary>
    ''' Pass-through, so setting the fiscal device here sets it on ClsV and reading gives whatever
    ''' ClsV holds.
    ''' </summary>
    Public Property iFiscal() As ClsFiscal
        Get
            Return ClsV.iFiscal
        End Get
        Set(ByVal value As ClsFiscal)
            ClsV.iFiscal = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the parameter table on every access, with "0" as the default, so it is True only
    ''' once the parameter is set to "1".
    ''' </summary>
    Public Shared ReadOnly Property UsaTipoComanda As Boolean
        Get
            Return ("1" = parametro.GetValor("USA TIPO DE COMANDA", "0", "1=El sistema utiliza distintos tipos de comanda al cargar una Venta, como ENVIO/RETIRA/LOCAL. 0=No lo utiliza.", ClsEnumerados.Acceso.Usuario, "VENTA"))
        End Get
    End Property

    Public ReadOnly Property strProductoPerteneceComercializacion() As String
        Get
            Return ClsPC.strProductoPerteneceComercializacion
        End Get
    End Property

    Public Property tipoFactura() As String = "VENTA"

    ''' <summary>
    ''' Lazily created: reading after it has been set to Nothing yields a fresh empty factura, which
    ''' NuevaFactura and NuevaNotaDeCredito rely on.
    ''' </summary>
    Public Property Factura() As modEntities.factura
        Get
            If _Factura Is Nothing Then
                _Factura = New modEntities.factura
            End If
            Return _Factura
        End Get
        Set(ByVal value As modEntities.factura)
            _Factura = value
        End Set
    End Property
    Private _Factura As modEntities.factura

    ''' <summary>
    ''' Lazily created; an empty cliente has id 0, which GetClienteDefectoId reads as no client
    ''' chosen.
    ''' </summary>
    Public Property Cliente() As modEntities.cliente
        Get
            If _Cliente Is Nothing Then
                _Cliente = New modEntities.cliente()
            End If
            Return _Cliente
        End Get
        Set(ByVal value As modEntities.cliente)
            _Cliente = value
        End Set
    End Property
    Private _Cliente As modEntities.cliente

    Public Property _FacturaDeNC() As modEntities.factura
    ''' <summary>
    ''' Source invoice for a credit note, created empty on first read; NuevaNotaDeCredito expects it
    ''' to hold the invoice chosen by the user.
    ''' </summary>
    Public Property FacturaDeNC() As modEntities.factura
        Get
            If _FacturaDeNC Is Nothing Then
                _FacturaDeNC = New modEntities.factura
            End If
            Return _FacturaDeNC
        End Get
        Set(ByVal value As modEntities.factura)
            _FacturaDeNC = value
        End Set
    End Property

    ''' <summary>
    ''' Lazily created and passed to the product search dialog as the deposit to search in.
    ''' </summary>
    Public Property Deposito() As modEntities.deposito
        Get
            If _Deposito Is Nothing Then
                _Deposito = New modEntities.deposito()
            End If
            Return _Deposito
        End Get
        Set(ByVal value As modEntities.deposito)
            _Deposito = value
        End Set
    End Property
    Private _Deposito As modEntities.deposito

    Private _firmaPromosWeb As String
    Private _avisoWebCaida As Boolean
    Private _avisosPromoWebMostrados As New HashSet(Of String)

#Region "Acceso Rapido"

    Private _lstProductosFavoritos As List(Of modEntities.producto)
    ''' <summary>
    ''' Loaded once: every product in the favourite categories, each given its photos. If there are
    ''' no favourite categories it stays an empty list, and because an empty list is not Nothing, it
    ''' is not reloaded later.
    ''' </summary>
    Public Property lstProductosFavoritos() As List(Of modEntities.producto)
        Get
            If _lstProductosFavoritos Is Nothing Then
                _lstProductosFavoritos = New List(Of modEntities.producto)
                If lstRubrosFavoritos.Count > 0 Then
                    ' Favourite category ids are the only filter; the other arguments are empty or
                    ' zero.
                    Dim lst_fav_rubro_id = lstRubrosFavoritos.Select(Function(x) x.id).ToList()
                    _lstProductosFavoritos = modEntities.producto.FillListByFilter( _
                                             getConn, _
                                             lst_fav_rubro_id, _
                                             New List(Of Integer), _
                                             "",
                                             "",
                                             "",
                                             Nothing,
                                             0,
                                             0,
                                             False,
                                             "",
                                             False,
                                             Nothing,
                                             0
                                             )


                    Dim lstProdID = (From x In _lstProductosFavoritos
                                     Select x.id
                                     Distinct).ToList
                    ' Photos for all loaded products come from one query and are then shared out
                    ' by producto_id, so there is no query per product.
                    Dim lstFotosMemoria As List(Of modEntities.foto) = modEntities.foto.FillListByProductoIds(lstProdID, getConn, Date.MinValue)
                    For Each p In _lstProductosFavoritos
                        Dim itemFoto = lstFotosMemoria.FindAll(Function(f) f.producto_id = p.id)
                        If itemFoto IsNot Nothing Then
                            p.lst_Foto = itemFoto
                        Else
                            p.lst_Foto = New List(Of modEntities.foto)
                        End If
                    Next
                    ' Passes the same photo objects already attached to the products, so anything
                    ' this call fills in reaches p.lst_Foto too.
                    modWebServices.ClsFoto.GetWsFotos(lstFotosMemoria, False)
                End If
            End If
            Return _lstProductosFavoritos
        End Get
        Set(ByVal value As List(Of modEntities.producto))
            _lstProductosFavoritos = value
        End Set
    End Property

    Private _lstRubrosFavoritos As List(Of modEntities.rubro)
    ''' <summary>
    ''' Loaded once: categories whose "acceso_rapido" extra value equals "1", sorted by orden, each
    ''' with its photos. The set accessor can replace the cached list.
    ''' </summary>
    Public Property lstRubrosFavoritos() As List(Of modEntities.rubro)
        Get
            If _lstRubrosFavoritos Is Nothing Then
                Dim lstMostrables = modEntities.ClsEnumerados.Instancia.lst_Rubro.FindAll(Function(x) x.getAdicional("acceso_rapido") = "1")
                _lstRubrosFavoritos = lstMostrables.OrderBy(Function(x) x.orden).ToList()
                Dim lstFiltroIDs As List(Of Integer) = (From x In _lstRubrosFavoritos
                                                        Select x.id).Distinct.ToList
                ' One query fetches the photos of every favourite category, which are then matched
                ' to each category by rubro_id.
                Dim lstFotosMemoria As List(Of modEntities.foto) = modEntities.foto.FillListByRubroIds(lstFiltroIDs, getConn)
                For Each r In _lstRubrosFavoritos
                    Dim itemFoto = lstFotosMemoria.FindAll(Function(f) f.rubro_id = r.id)
                    If itemFoto IsNot Nothing Then
                        r.lstFoto = itemFoto
                    Else
                        r.lstFoto = New List(Of modEntities.foto)
                    End If
                Next
                modWebServices.ClsFoto.GetWsFotos(lstFotosMemoria, False)
            End If
            Return _lstRubrosFavoritos
        End Get
        Set(ByVal value As List(Of modEntities.rubro))
            _lstRubrosFavoritos = value
        End Set
    End Property
#End Region

    Private Property _CaracteristicaComandaLOCAL() As modEntities.caracteristica
    ''' <summary>
    ''' Built once by giving a temporary invoice the LOCAL order type and reading the characteristic
    ''' the invoice resolves for it; RESERVA and ENVIO below follow the same pattern.
    ''' </summary>
    Public Property CaracteristicaComandaLOCAL() As modEntities.caracteristica
        Get
            If _CaracteristicaComandaLOCAL Is Nothing Then
                Dim NewFactura As New factura
                NewFactura.vTipoComandaAdic = "LOCAL"
                _CaracteristicaComandaLOCAL = NewFactura.vCaracteristicaTipoComanda
            End If
            Return _CaracteristicaComandaLOCAL
        End Get
        Set(ByVal value As modEntities.caracteristica)
            _CaracteristicaComandaLOCAL = value
        End Set
    End Property
    Private Property _CaracteristicaComandaRESERVA() As modEntities.caracteristica
    Public Property CaracteristicaComandaRESERVA() As modEntities.caracteristica
        Get
            If _CaracteristicaComandaRESERVA Is Nothing Then
                Dim NewFactura As New factura
                NewFactura.vTipoComandaAdic = "RESERVA"
                _CaracteristicaComandaRESERVA = NewFactura.vCaracteristicaTipoComanda
            End If
            Return _CaracteristicaComandaRESERVA
        End Get
        Set(ByVal value As modEntities.caracteristica)
            _CaracteristicaComandaRESERVA = value
        End Set
    End Property
    Private Property _CaracteristicaComandaENVIO() As modEntities.caracteristica
    Public Property CaracteristicaComandaENVIO() As modEntities.caracteristica
        Get
            If _CaracteristicaComandaENVIO Is Nothing Then
                Dim NewFactura As New factura
                NewFactura.vTipoComandaAdic = "ENVIO"
                _CaracteristicaComandaENVIO = NewFactura.vCaracteristicaTipoComanda
            End If
            Return _CaracteristicaComandaENVIO
        End Get
        Set(ByVal value As modEntities.caracteristica)
            _CaracteristicaComandaENVIO = value
        End Set
    End Property

    ''' <summary>
    ''' The scale and barcode settings below read the same settings of modStock.ClsProductoCantidad,
    ''' so both classes always agree.
    ''' </summary>
    Public Shared ReadOnly Property PrefijoCodigoBalanza As String
        Get
            Return modStock.ClsProductoCantidad.PrefijoCodigoBalanza
        End Get
    End Property
    Public Shared ReadOnly Property UsaCodigoBalanza As Boolean
        Get
            Return modStock.ClsProductoCantidad.UsaCodigoBalanza
        End Get
    End Property

    Public Shared ReadOnly Property LongitudCodigoProducto As Integer
        Get
            Return modStock.ClsProductoCantidad.LongitudCodigoProducto
        End Get
    End Property

    Public Shared ReadOnly Property LongitudCodigoBarra As Integer
        Get
            Return modStock.ClsProductoCantidad.LongitudCodigoBarra
        End Get
    End Property

    Public Shared ReadOnly Property LongitudPrecioPeso As Integer
        Get
            Return modStock.ClsProductoCantidad.LongitudPrecioPeso
        End Get
    End Property

    Public Shared ReadOnly Property CodigoBarraContienePeso As Boolean
        Get
            Return modStock.ClsProductoCantidad.CodigoBarraContienePeso
        End Get
    End Property

    Public Shared Function GenerarValidacionCodigo(ByVal codigoEAN As String) As Integer
        Return modStock.ClsProductoCantidad.GenerarValidacionCodigo(codigoEAN)
    End Function

    ''' <summary>
    ''' Treats the last character of cod as the check digit and compares it with the digit computed
    ''' by GenerarValidacionCodigo for the whole code. An empty code returns False without being
    ''' parsed.
    ''' </summary>
    Public Function CodigoBarraValido(ByVal cod As String) As Boolean
        Dim blnCodigoBarraValido As Boolean
        ' AndAlso ensures Substring and CDbl are reached only when there is at least one
        ' character.
        If cod.Length > 0 AndAlso CDbl(cod.Substring(cod.Length - 1, 1)) = GenerarValidacionCodigo(cod) Then
            blnCodigoBarraValido = True
        Else
            blnCodigoBarraValido = False
        End If
        Return blnCodigoBarraValido
    End Function

    ''' <summary>
    ''' Starts a blank sale: setting Factura to Nothing makes the next read create a new factura,
    ''' which the With block then fills.
    ''' </summary>
    Friend Sub NuevaFactura()
        Factura = Nothing
        With Factura
            ' Uses the chosen client or, failing that, the configured final-consumer client.
            .entidad_id = GetClienteDefectoId()
            .fecha = FechaHoy
            .tipo_factura = tipoFactura
            .conciliado = True 'como lo tomara el webService
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
        End With
    End Sub
    ''' <summary>
    ''' Builds a credit note from FacturaDeNC. Only quantities still pending on each original line
    ''' are carried over. Price, discount and interest are turned negative, and each new line is
    ''' tied back to the line it credits.
    ''' </summary>
    Friend Sub NuevaNotaDeCredito()
        ' Discards the current invoice so the getter creates a new one for the credit note.
        Factura = Nothing
        'en este punto ya se asoció en forma manual
        Factura.nro_factura = FacturaDeNC.nro_factura
        ' A cheque no longer held (rejected by a debit note, or already given back) is not handed back again.
        Factura.lst_Pago = FacturaDeNC.lst_Pago.FindAll(Function(p) p.ChequeMovimiento.cheque_id = 0 OrElse p.ChequeMovimiento.Cheque.vEnCartera)
        With Factura
            .observacion = String.Format("Devolución de {0}.", FacturaDeNC.v_PrefijoTipoNro)
            .entidad_id = FacturaDeNC.entidad_id
            .fecha = FechaHoy
            .tipo_factura = tipoFactura
            .conciliado = FacturaDeNC.conciliado
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            .vTipoComandaAdic = ""
            .ticket_proforma = ""

            .vIdClienteSucAdic = FacturaDeNC.vIdClienteSucAdic

            .lst_FacturaLinea.Clear()

            For Each item In FacturaDeNC.lst_FacturaLinea
                ' Only the part not yet credited is used, so lines whose remaining quantity is
                ' zero or less are skipped.
                Dim qty As Decimal = item.v_CantidadRemanente

                If qty > 0 Then
                    ' Starts from a copy of the original line so that product, list price and
                    ' other data carry over, then overrides quantity and amounts.
                    Dim nuevaLinea As factura_linea = item.Clone()
                    nuevaLinea.Factura = Factura
                    nuevaLinea.cantidad = qty
                    With nuevaLinea
                        ' Only the unit price is negated; the quantity stays positive, so the line
                        ' total turns negative.
                        .precio *= -1
                        ' Discount is prorated to the remaining quantity: an original line of 4
                        ' units with 40 of discount and 3 remaining gives (40 / 4) * 3 = 30,
                        ' stored as -30. item.cantidad must be nonzero here, since Decimal
                        ' division by zero throws.
                        Dim bonifUnit As Decimal = (item.bonificacion / item.cantidad) * qty
                        .bonificacion = bonifUnit * -1
                        ' The financed-amount extra value is prorated the same way and stored
                        ' negated under its named extra.
                        Dim inteAdicCtaCteUnit As Decimal = (item.vAdicImporteFinanciado / item.cantidad) * qty
                        .setAdicional(factura_linea.vNombreAdicImporteFinanciado, inteAdicCtaCteUnit * -1)
                        'NC interes
                        If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.Usuario, "CONTABLE, VENTA") Then 'cta cte
                            Dim inteCtaCteUnit As Decimal = (item.interes / item.cantidad) * qty
                            .interes = inteCtaCteUnit * -1
                        Else
                            .interes = 0
                            .setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
                        End If

                        .Factura = Factura
                        ' Id 0 marks the line as not yet saved, so it is stored with the credit
                        ' note and not matched to the original invoice's row.
                        .factura_id = 0
                        ' Links the new line to the original line, by object and by id, and back
                        ' to itself, so the credit knows which sale line it reverses.
                        .CredDeb.Factura_linea = item
                        .CredDeb.factura_linea_id = item.id
                        .CredDeb.Cred_Deb_Linea = nuevaLinea
                    End With
                    .lst_FacturaLinea.Add(nuevaLinea)
                End If
            Next
            ' Payments copied from the original invoice drop surcharge and account interest, are
            ' negated like the lines (a credit note's payments are negative), and are rebound to
            ' the new credit note with factura_id 0.
            For Each pago_ In .lst_Pago
                pago_.importe *= -1
                pago_.recargo = 0
                pago_.PagoCtaCte.interes = 0
                ' The sale's cheque, read while the payment still has the sale's id, goes back in a movement of its own.
                pago_.ChequeMovimiento = New cheque_movimiento With {.Cheque = pago_.ChequeMovimiento.Cheque}
                pago_.factura_id = 0
                pago_.Factura = Factura
            Next

        End With

    End Sub

    ''' <summary>
    ''' Picks the id of the first point of sale that is neither conciliado nor v_Baja. With cash
    ''' control on, it searches the points linked to the operating cash box and returns 0 if the
    ''' user's cash box is not valid. Otherwise it searches the branch's list. Returns 0 if none
    ''' matches.
    ''' </summary>
    Private Function GetPuntoVentaDefectoId() As Integer

        Dim lst_Pto_Vta As New List(Of modEntities.pto_vta)

        If modEntities.caja.UsaControlDeCaja Then

            If Not ClsVariablesSesion.Instancia.Usuario.CajaValida(True) Then
                Return 0
            End If

            lst_Pto_Vta = ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta.Select(Function(x) x.Pto_vta).ToList
        Else
            lst_Pto_Vta = ClsEnumerados.Instancia.lstPtoVtaSucursal
        End If

        Dim pto_vta_ As modEntities.pto_vta = lst_Pto_Vta.Find(Function(x) Not x.conciliado And Not x.v_Baja)
        If pto_vta_ IsNot Nothing Then
            Return pto_vta_.id
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Works through a new ClsFacturaVta, not the ClsV field, bound to the current Factura, so the
    ''' interest is applied to this invoice object.
    ''' </summary>
    Friend Sub AplicarInteresesCtaCte()
        Dim ClsV As New ClsFacturaVta
        ClsV.Factura = Factura
        ClsV.AplicarInteresesCtaCte()
    End Sub

    Friend Sub AplicarInteresesTarjeta()
        Dim ClsV As New ClsFacturaVta
        ClsV.Factura = Factura
        ClsV.AplicarInteresesTarjeta()
    End Sub

    ''' <summary>
    ''' Returns the chosen client's id when it is positive. Otherwise it loads the client set as
    ''' final consumer in the configuration, and returns 0 if that lookup gives no client with a
    ''' positive id.
    ''' </summary>
    Public Function GetClienteDefectoId() As Integer
        Dim idCliente As Integer
        If Cliente.id > 0 Then
            idCliente = Cliente.id
        Else
            Dim idClienteDefecto As Integer = cfg_Configuracion.Param_ID_CLIENTE_CONSUMIDOR_FINAL
            Dim consumidorFinal = New modEntities.cliente
            consumidorFinal.FillByEntidad(idClienteDefecto, ClsVariablesSesion.Instancia.getConn)
            If consumidorFinal IsNot Nothing AndAlso consumidorFinal.id > 0 Then
                idCliente = consumidorFinal.id
            Else
                idCliente = 0
            End If
        End If
        Return idCliente
    End Function


    ''' <summary>
    ''' Shows the client dialog, optionally pre-filled with candidates. On OK, the dialog's Tag
    ''' holds the chosen client, which is set on the invoice and also returned. Any other result
    ''' returns Nothing and leaves the invoice unchanged.
    ''' </summary>
    Friend Function AbrirBuscarCliente(Optional ByVal lstCli As List(Of cliente) = Nothing) As modEntities.cliente
        Dim Msg As Form = modPermisos.ClsPermisos.loadMForm(New modEntidad.DlgCliente(lstCli))
        Msg.MdiParent = Nothing

        If Msg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Factura.Cliente = Msg.Tag
            ' Clears the invoice's previous entity object, so only the new entidad_id taken from
            ' the client describes who the invoice is for.
            Factura.Entidad = Nothing
            Factura.entidad_id = Factura.Cliente.entidad_id
            Return Msg.Tag

        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Exactly one match is assigned straight to the invoice. Zero or several matches open the
    ''' dialog with that list, so the user picks or searches again.
    ''' </summary>
    Friend Function BuscarCliente(ByVal textoBuscar As String) As cliente
        Dim lstCli As List(Of cliente) = Cliente.FillListByStrBusqueda(textoBuscar, False, getConn, 0, Nothing).ToList()
        If lstCli.Count = 1 Then
            Dim uniCli As modEntities.cliente = lstCli.First()
            Factura.Cliente = uniCli
            Factura.Entidad = Nothing
            Factura.entidad_id = Factura.Cliente.entidad_id
            Return uniCli
        Else
            Return AbrirBuscarCliente(lstCli)
        End If
    End Function

    ''' <summary>
    ''' Opens the client form for editing and returns True only on OK. On any other result, Cli is
    ''' refreshed before False is returned, so the caller's object is reloaded and does not keep
    ''' what the form left in it.
    ''' </summary>
    Friend Function ModificarCliente(ByVal Cli As modEntities.cliente) As Boolean
        Dim Msg As Form = modPermisos.ClsPermisos.loadMForm(New modEntidad.FrmAsociado(Cli))
        Msg.MdiParent = Nothing

        If Msg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Return True
        Else
            Cli.Refresh()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Both overloads pass straight to ClsPC; the one with strMensaje receives the message text
    ''' back by reference.
    ''' </summary>
    Friend Function BuscarProductoCantidad(ByVal codigoIngresado As String, ByVal deposito_id As Integer) As modEntities.producto_cantidad
        Return ClsPC.BuscarProductoCantidad(codigoIngresado, deposito_id)
    End Function

    Friend Function BuscarProductoCantidad(ByVal codigoIngresado As String, ByVal deposito_id As Integer, ByRef strMensaje As String) As modEntities.producto_cantidad
        Return ClsPC.BuscarProductoCantidad(codigoIngresado, deposito_id, strMensaje, False, Nothing)

    End Function

    ''' <summary>
    ''' Fills the panel with one 80x80 picture per favourite category, showing its first photo or
    ''' the default image. The rubro is kept in Tag so a click handler can get it back.
    ''' </summary>
    Friend Sub ArmarAccesoRubros(ByRef flpProductos As FlowLayoutPanel, ByRef ttp As ToolTip)
        ' Cleared first so repeated calls replace the icons rather than adding to them.
        flpProductos.Controls.Clear()
        For Each Rubro As modEntities.rubro In lstRubrosFavoritos
            Dim PictureProveedor As New PictureBox
            PictureProveedor.SizeMode = PictureBoxSizeMode.StretchImage
            PictureProveedor.Size = New Size(80, 80)
            Dim foto As foto = Rubro.vFirstFoto
            If foto.foto IsNot Nothing Then
                PictureProveedor.Image = FuncUtiles.Bytes2Image(foto.foto)
            Else
                PictureProveedor.Image = My.Resources.Resources.ImagenDefecto
            End If
            ttp.SetToolTip(PictureProveedor, Rubro.descripcion)
            PictureProveedor.Tag = Rubro
            flpProductos.Controls.Add(PictureProveedor)
        Next
    End Sub
    ''' <summary>
    ''' Same layout as ArmarAccesoRubros, limited to the favourite products whose rubro_id matches
    ''' the given category, with each product kept in Tag.
    ''' </summary>
    Friend Sub ArmarAccesoProductos(ByVal r As modEntities.rubro, ByRef flpProductos As FlowLayoutPanel, ByRef ttp As ToolTip)
        flpProductos.Controls.Clear()
        Dim ActividadProductosFavoritos As List(Of modEntities.producto) = lstProductosFavoritos.FindAll(Function(x) x.rubro_id = r.id)
        For Each Producto As modEntities.producto In ActividadProductosFavoritos
            Dim PictureProveedor As New PictureBox
            PictureProveedor.SizeMode = PictureBoxSizeMode.StretchImage
            PictureProveedor.Size = New Size(80, 80)
            Dim foto As foto = Producto.vFirstFoto
            If foto.foto IsNot Nothing Then
                PictureProveedor.Image = FuncUtiles.Bytes2Image(foto.foto)
            Else
                PictureProveedor.Image = My.Resources.Resources.ImagenDefecto
            End If
            ttp.SetToolTip(PictureProveedor, Producto.descripcion)
            PictureProveedor.Tag = Producto
            flpProductos.Controls.Add(PictureProveedor)
        Next
    End Sub


    ''' <summary>
    ''' Opens the stock-and-price dialog, searching by cod when it has visible text and by desc
    ''' otherwise. Prices use the client's list for this branch or, when that is 0, the default
    ''' list. Returns the first selected product-quantity, or Nothing if the dialog is cancelled or
    ''' returns no rows.
    ''' </summary>
    Friend Function AbrirBuscarProductoCantidad(ByVal cod As String, ByVal desc As String) As producto_cantidad


        Dim Msg As Form

        ' Read from configuration so the dialog allows or blocks picking items without stock.
        Dim permiteVtaSinStock As Boolean = cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK
        Dim listaPrecioDefaultId As Integer = Factura.Cliente.IdListaPrecioEnSucursal()
        If listaPrecioDefaultId = 0 Then
            listaPrecioDefaultId = cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id
        End If

        If Not String.IsNullOrWhiteSpace(cod) Then
            Msg = New DlgProductoExistencias(Nothing, True, cod, True, Deposito, True, True, False, permiteVtaSinStock, True,
                                                                1, Nothing, False, False,
                                                                Nothing, listaPrecioDefaultId, False, False, "", False)

        Else
            Msg = New DlgProductoExistencias(Nothing, True, desc, True, Deposito, True, True, False, permiteVtaSinStock, True,
                                                                1, Nothing, False, False,
                                                                Nothing, listaPrecioDefaultId, False, False, "", False)
        End If
        If Msg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' On OK the dialog puts its selection in Tag as a list of npProductoExistencia; only
            ' the first entry is used.
            Dim _lstProductoExistencia As List(Of npProductoExistencia) = Msg.Tag
            If _lstProductoExistencia.Count > 0 Then
                Dim pe = _lstProductoExistencia.First.Producto
                Dim fotos = pe.lst_Foto
                ' Photos are fetched for the chosen product before it is returned, and the list is
                ' set back on the product.
                modWebServices.ClsFoto.GetWsFotos(fotos, True)
                pe.lst_Foto = fotos
                ' A quantity typed in the dialog is kept; zero or less becomes 1, so the returned
                ' item always asks for a positive quantity.
                If _lstProductoExistencia.First.cantidad > 0 Then
                    _lstProductoExistencia.First.ProductoCantidad.v_CantidadSeleccionada = _lstProductoExistencia.First.cantidad
                Else
                    _lstProductoExistencia.First.ProductoCantidad.v_CantidadSeleccionada = 1
                End If
                Return _lstProductoExistencia.First.ProductoCantidad
            End If
            Return Nothing
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Finds invoice lines that match on all five keys: product, service, price list, promotion
    ''' line and deposit. The caller can then merge a new entry with an existing line. Returns an
    ''' empty list when nothing matches.
    ''' </summary>
    Function getLineasMismoProductoServicio(ByVal producto_id As Integer, ByVal servicio_id As Integer, ByVal lista_precio_id As Integer,
                                            ByVal promocion_linea_id As Integer, ByVal deposito_id As Integer) As List(Of factura_linea)

        'Linq a la linea
        Dim lst_fact = Factura.lst_FacturaLinea.FindAll(Function(x) _
                                                             x.producto_id = producto_id And
                                                             x.servicio_id = servicio_id And
                                                             x.vAdicListaPrecioId = lista_precio_id And
                                                             x.promocion_linea_id = promocion_linea_id And
                                                             x.deposito_id = deposito_id
                                                             )
        Return lst_fact


    End Function

End Class
