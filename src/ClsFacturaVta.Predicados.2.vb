' Holds the captured values and predicate methods that ClsFacturaVta hands to List.Find,
' List.Exists, Count and Sum. Each nested class keeps its inputs in public fields, and its methods
' compare one candidate element against those fields, so callers must set the fields before
' passing a method by AddressOf or as a delegate. Copy constructors accept Nothing and copy only
' data fields, never the cached predicate fields, which start as Nothing in the copy. Some classes
' chain: ig builds an ii per percepcion, jf builds a je per group, and jk reads dates and groups
' through dqk.dqt. Option Compare Text makes the literal string equality tests here
' case-insensitive.
Option Compare Text
Option Strict Off
Imports System.Math
Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    Partial Friend NotInheritable Class hp
        ''' <summary>
        ''' When True, dln also rejects payment forms flagged vExcluirConsumidorFinal; when False
        ''' that flag is ignored.
        ''' </summary>
        Public dlm As Boolean

        Friend Function dln(f As forma_pago) As Boolean
            ' Accepts only an ANTICIPO form whose aplicable text contains CLIENTE, whose moneda_id
            ' is 1, and that has a branch entry for the session's current Sucursal. Trim and
            ' ToUpper let padded or lower-case values pass the Contains test, which Option Compare
            ' does not affect; tipo and aplicable must not be Nothing.
            If f.tipo.Trim.ToUpper = "ANTICIPO" AndAlso f.aplicable.Trim.ToUpper.Contains("CLIENTE") AndAlso f.moneda_id = 1 AndAlso
                        f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) Then
                ' Example: with dlm True, a qualifying form with vExcluirConsumidorFinal True
                ' returns False; with dlm False the same form returns True.
                Return If(dlm, Not f.vExcluirConsumidorFinal, True)
            Else
                Return False
            End If
        End Function
    End Class

    Friend NotInheritable Class hq
        ''' <summary>
        ''' Both hq predicates compare producto_stk_id against this line, so it must be set before
        ''' either runs.
        ''' </summary>
        Public dlo As factura_linea
        Public dlp As Predicate(Of movimiento)
        Public dlq As Predicate(Of movimiento)

        ''' <summary>
        ''' Copies only dlo; dlp and dlq stay Nothing in the new instance.
        ''' </summary>
        Public Sub New(other As hq)
            If other IsNot Nothing Then dlo = other.dlo
        End Sub

        ''' <summary>
        ''' Matches movimientos of the same stock item; dls applies the identical test.
        ''' </summary>
        Friend Function dlr(x As movimiento) As Boolean
            Return x.producto_stk_id = dlo.producto_stk_id
        End Function

        Friend Function dls(x As movimiento) As Boolean
            Return x.producto_stk_id = dlo.producto_stk_id
        End Function
    End Class

    Friend NotInheritable Class hr
        ''' <summary>
        ''' Depot id passed to v_ProductoCantidadSucursalDeposito, so both predicates check stock in
        ''' that depot.
        ''' </summary>
        Public dlt As Integer
        ''' <summary>
        ''' When True, dly skips the stock check, so any non-deleted line passes.
        ''' </summary>
        Public dlu As Boolean
        Public dlv As Predicate(Of pedido_linea)
        Public dlw As Predicate(Of pedido_linea)

        Public Sub New(other As hr)
            If other IsNot Nothing Then
                dlt = other.dlt
                dlu = other.dlu
            End If
        End Sub

        Friend Function dlx(x As pedido_linea) As Boolean
            ' AndAlso keeps lines with producto_id 0 from reaching x.Producto. Example: cantidad 5
            ' with 5 available returns True; cantidad 6 returns False.
            Return x.producto_id > 0 AndAlso x.cantidad <= x.Producto.v_ProductoCantidadSucursalDeposito(dlt).cantidad
        End Function

        Friend Function dly(x As pedido_linea) As Boolean
            ' Rows whose EstadoFila converts to "D" are always rejected; any other row passes if
            ' it has no product, if dlu is set, or if its cantidad fits the depot stock. OrElse
            ' stops at the first true test, so the stock lookup only runs for product lines when
            ' dlu is False.
            Return CStr(x.EstadoFila) <> "D" AndAlso (x.producto_id = 0 OrElse dlu OrElse x.cantidad <= x.Producto.v_ProductoCantidadSucursalDeposito(dlt).cantidad)
        End Function
    End Class

    Friend NotInheritable Class hs
        Public dlz As factura

        Public Sub New(other As hs)
            If other IsNot Nothing Then dlz = other.dlz
        End Sub

        Friend Function dma(x As pago) As Boolean
            ' Both x.Factura and dlz must be non-null; matching is by invoice id only.
            Return x.Factura.id = dlz.id
        End Function
    End Class

    Friend NotInheritable Class ht
        Public dmb As String

        Public Sub New(other As ht)
            If other IsNot Nothing Then dmb = other.dmb
        End Sub

        Friend Function dmc(x As deposito) As Boolean
            ' dmb is numeric text converted with CDbl, so non-numeric text throws
            ' InvalidCastException. And does not short-circuit, so x.Sector is read for every
            ' deposito scanned and must be non-null even when the ids differ.
            Return x.id = CDbl(dmb) And x.Sector.tipo = "RESERVADO"
        End Function
    End Class

    Friend NotInheritable Class hu
        Public dmd As String

        Public Sub New(other As hu)
            If other IsNot Nothing Then dmd = other.dmd
        End Sub

        Friend Function dme(x As servicio) As Boolean
            ' All three tests run because And does not short-circuit: cuenta_id must equal the
            ' number in dmd, tipo must be empty, and aplicable, upper-cased, must equal CLIENTE,
            ' so aplicable must not be Nothing.
            Return x.cuenta_id = CDbl(dmd) And x.tipo = "" And x.aplicable.ToUpper = "CLIENTE"
        End Function
    End Class

    Friend NotInheritable Class hv
        Public dmf As String

        Public Sub New(other As hv)
            If other IsNot Nothing Then dmf = other.dmf
        End Sub

        Friend Function dmg(x As forma_pago) As Boolean
            ' CDbl turns the text in dmf into a number, so text such as "3" matches id 3 through a
            ' numeric comparison.
            Return x.id = CDbl(dmf)
        End Function
    End Class

    Friend NotInheritable Class hw
        Public dmh As factura_linea

        Public Sub New(other As hw)
            If other IsNot Nothing Then dmh = other.dmh
        End Sub

        ''' <summary>
        ''' Both hw predicates walk dmh.Producto.Rubro.Cuenta, so the line needs a product with a
        ''' rubro and a cuenta. dmi matches the acobrar account id and dmj matches the ingreso
        ''' account id.
        ''' </summary>
        Friend Function dmi(x As cuenta) As Boolean
            Return x.id = dmh.Producto.Rubro.Cuenta.acobrar
        End Function

        Friend Function dmj(x As cuenta) As Boolean
            Return x.id = dmh.Producto.Rubro.Cuenta.ingreso
        End Function
    End Class

    Friend NotInheritable Class hx
        Public dmk As cheque_movimiento

        Public Sub New(other As hx)
            If other IsNot Nothing Then dmk = other.dmk
        End Sub

        Friend Function dml(x As pago) As Boolean
            ' Finds the pago whose id is the pago_id held by the captured cheque movement.
            Return x.id = dmk.pago_id
        End Function
    End Class

    Friend NotInheritable Class hy
        Public dmm As pago

        Public Sub New(other As hy)
            If other IsNot Nothing Then dmm = other.dmm
        End Sub

        Friend Function dmn(x As lote) As Boolean
            ' Is compares references, so only the very lote object held in dmm.PagoTarjeta.Lote_
            ' matches, not another instance with equal data.
            Return x Is dmm.PagoTarjeta.Lote_
        End Function
    End Class

    Friend NotInheritable Class hz
        Public dmo As factura_linea

        Friend Function dmp(x As libro_diario) As Boolean
            ' Matches a journal entry on the line's service account whose haber minus debe equals
            ' v_Subtotal. Example: haber 100 and debe 0 match a subtotal of 100, but debe 100
            ' yields -100 and does not. Classes like this without a copy constructor are filled
            ' field by field.
            Return x.cuenta_id = dmo.Servicio.cuenta_id And x.haber - x.debe = dmo.v_Subtotal
        End Function
    End Class

    Friend NotInheritable Class ia
        Public dmq As String
        ''' <summary>
        ''' dmq and dmr hold point-of-sale numbers as text for dmt and dmu; dms supplies the factura
        ''' whose conciliado flag must also match.
        ''' </summary>
        Public dmr As String
        Public dms As ib

        Friend Function dmt(x As pto_vta) As Boolean
            ' CInt throws on non-numeric text and rounds fractional text to an integer; dmu
            ' applies the same test to dmr.
            Return x.nro = CInt(dmq) And x.conciliado = dms.dmv.conciliado
        End Function

        Friend Function dmu(x As pto_vta) As Boolean
            Return x.nro = CInt(dmr) And x.conciliado = dms.dmv.conciliado
        End Function
    End Class

    Friend NotInheritable Class ib
        ''' <summary>
        ''' ia reads dmv through dms each time its predicates run, so reassigning dmv after building
        ''' ia changes their result.
        ''' </summary>
        Public dmv As factura
    End Class

    Friend NotInheritable Class ic
        Public dmw As Integer
        Public dmx As ClsFacturaVta

        Friend Function dmy(x As fiscal_lote) As Boolean
            ' Matches a fiscal batch by number dmw and by the fiscal id of the instance in dmx,
            ' whose Fiscal must be set.
            Return x.nro_lote = dmw And x.fiscal_id = dmx.Fiscal.id
        End Function
    End Class

    Friend NotInheritable Class ie
        ''' <summary>
        ''' Promotion line whose vAdicProductoIDPromocion drives both predicates; dna and dnb are
        ''' not copied by the constructor.
        ''' </summary>
        Public dmz As factura_linea
        Public dna As Func(Of factura_linea, Boolean)
        Public dnb As Predicate(Of factura_linea)

        Public Sub New(other As ie)
            If other IsNot Nothing Then dmz = other.dmz
        End Sub

        Friend Function dnc(x As factura_linea) As Boolean
            ' A promotion id of 0 accepts every line; otherwise only lines whose vProducto id
            ' equals it. Example: id 0 accepts all lines, and id 42 accepts only product 42.
            Return dmz.vAdicProductoIDPromocion = 0 OrElse dmz.vAdicProductoIDPromocion = x.vProducto.id
        End Function

        Friend Function dnd(x As factura_linea) As Boolean
            ' No wildcard here: with a promotion id of 0 only lines whose vProducto.id is 0 match.
            Return x.vProducto.id = dmz.vAdicProductoIDPromocion
        End Function
    End Class

    Friend NotInheritable Class ig
        Public dne As factura

        Public Sub New(other As ig)
            If other IsNot Nothing Then dne = other.dne
        End Sub

        Friend Function dnf(x As percepcion) As Boolean
            ' Matches percepciones whose iibb equals the iibb of the invoice's client.
            Return x.iibb = dne.Cliente.iibb
        End Function

        Friend Function dng(x As percepcion) As Boolean
            ' A fresh ii per candidate makes each Exists call compare the entity's retention links
            ' against this candidate's id only.
            Dim percepcionClosure As New ii(Nothing)
            percepcionClosure.dnl = x
            Return dne.Entidad.lstEntidadRetencionPercepcion.Exists(AddressOf percepcionClosure.dnm)
        End Function
    End Class

    Friend NotInheritable Class ih
        Public dnh As percepcion
        ''' <summary>
        ''' Built on the first qualifying line and reused for later lines; it reads dnh when
        ''' invoked, so a later change to dnh changes its result.
        ''' </summary>
        Public dni As Predicate(Of rubro)

        Public Sub New(other As ih)
            If other IsNot Nothing Then dnh = other.dnh
        End Sub

        Friend Function dnj(x As factura_linea) As Boolean
            ' Lines without a product or rubro return False before Producto.Rubro is read.
            If x.producto_id > 0 AndAlso x.Producto.rubro_id > 0 Then
                If dni Is Nothing Then dni = Function(r As rubro) r.id = dnh.rubro_id
                ' A line matches if any rubro in its product's lstRubroYPadres list has
                ' dnh.rubro_id. Example: if that list holds rubros 12 and 5, a percepcion with
                ' rubro_id 5 matches.
                Return x.Producto.Rubro.lstRubroYPadres.Exists(dni)
            End If
            Return False
        End Function
    End Class

    Friend NotInheritable Class ii
        Public dnl As percepcion

        Public Sub New(other As ii)
            If other IsNot Nothing Then dnl = other.dnl
        End Sub

        Friend Function dnm(rc As entidad_retencion_percepcion) As Boolean
            Return rc.percepcion_id = dnl.id
        End Function
    End Class

    Friend NotInheritable Class ij
        Public dnn As factura_impuesto
        Public dno As Predicate(Of rubro)

        Public Sub New(other As ij)
            If other IsNot Nothing Then dnn = other.dnn
        End Sub

        ''' <summary>
        ''' Same rubro-list test as ih.dnj, keyed on the tax's vAdicRubroId; dno is created on the
        ''' first qualifying line.
        ''' </summary>
        Friend Function dnp(x As factura_linea) As Boolean
            If x.producto_id > 0 AndAlso x.Producto.rubro_id > 0 Then
                If dno Is Nothing Then dno = Function(r As rubro) r.id = dnn.vAdicRubroId
                Return x.Producto.Rubro.lstRubroYPadres.Exists(dno)
            End If
            Return False
        End Function
    End Class

    Friend NotInheritable Class ik
        Public dnr As al(Of Integer, Decimal)

        Public Sub New(other As ik)
            If other IsNot Nothing Then dnr = other.dnr
        End Sub

        Friend Function dns(x As forma_pago) As Boolean
            ' Matches the forma_pago whose id equals the forma_pago_id carried by dnr.
            Return x.id = dnr.forma_pago_id
        End Function
    End Class

    Friend NotInheritable Class il
        Public dnt As forma_pago

        Friend Function dnu(x As pago) As Boolean
            ' Selects pagos made with the captured forma_pago; io.dny applies the same id test.
            Return x.forma_pago_id = dnt.id
        End Function
    End Class

    Friend NotInheritable Class im
        Public dnv As String

        Public Sub New(other As im)
            If other IsNot Nothing Then dnv = other.dnv
        End Sub

        Friend Function dnw(x As servicio) As Boolean
            ' Same numeric conversion as hv.dmg; non-numeric text in dnv throws.
            Return x.id = CDbl(dnv)
        End Function
    End Class

    Friend NotInheritable Class io
        Public dnx As forma_pago

        Public Sub New(other As io)
            If other IsNot Nothing Then dnx = other.dnx
        End Sub

        Friend Function dny(x As pago) As Boolean
            Return x.forma_pago_id = dnx.id
        End Function
    End Class

    Friend NotInheritable Class ip
        Public dnz As movimiento

        Public Sub New(other As ip)
            If other IsNot Nothing Then dnz = other.dnz
        End Sub

        Friend Function doa(x As deposito) As Boolean
            ' Same deposit test as ht.dmc, keyed on the movimiento's deposito_id; Sector must be
            ' non-null.
            Return x.id = dnz.deposito_id And x.Sector.tipo = "RESERVADO"
        End Function
    End Class

    Friend NotInheritable Class iq
        Public dob As factura_linea

        Public Sub New(other As iq)
            If other IsNot Nothing Then dob = other.dob
        End Sub

        ''' <summary>
        ''' doc matches stock orders by product; dod matches quantities whose Deposito is the line's
        ''' deposit, so every producto_cantidad needs a non-null Deposito.
        ''' </summary>
        Friend Function doc(x As orden_producto_stk) As Boolean
            Return x.producto_id = dob.producto_id
        End Function

        Friend Function dod(pc As producto_cantidad) As Boolean
            Return pc.Deposito.id = dob.deposito_id
        End Function
    End Class

    Friend NotInheritable Class ir
        Public doe As String

        Public Sub New(other As ir)
            If other IsNot Nothing Then doe = other.doe
        End Sub

        Friend Function dof(x As deposito) As Boolean
            ' Same test as ht.dmc: CDbl of doe plus a RESERVADO sector.
            Return x.id = CDbl(doe) And x.Sector.tipo = "RESERVADO"
        End Function
    End Class

    Friend NotInheritable Class it
        Public dog As prefactura_linea
        ''' <summary>
        ''' doh supplies the deposit id as text, converted with CInt on every call, so it must be
        ''' numeric by the time a predicate runs.
        ''' </summary>
        Public doh As iu

        Public Sub New(other As it)
            If other IsNot Nothing Then dog = other.dog
        End Sub

        ''' <summary>
        ''' A line matches only if it came from prefactura line dog, sits in deposit doh.doo and has
        ''' the same product; doi, doj and dok apply this identical test.
        ''' </summary>
        Friend Function doi(x As factura_linea) As Boolean
            Return x.producto_id = dog.producto_id AndAlso CInt(doh.doo) = x.v_deposito_id AndAlso x.prefactura_linea_id = dog.id
        End Function

        Friend Function doj(x As factura_linea) As Boolean
            Return x.producto_id = dog.producto_id AndAlso CInt(doh.doo) = x.v_deposito_id AndAlso x.prefactura_linea_id = dog.id
        End Function

        Friend Function dok(x As factura_linea) As Boolean
            Return x.producto_id = dog.producto_id AndAlso CInt(doh.doo) = x.v_deposito_id AndAlso x.prefactura_linea_id = dog.id
        End Function

        ''' <summary>
        ''' dol and don compare producto_stk_id instead of producto_id, so different stock items of
        ''' one product do not match.
        ''' </summary>
        Friend Function dol(x As factura_linea) As Boolean
            Return x.producto_stk_id = dog.producto_stk_id AndAlso CInt(doh.doo) = x.v_deposito_id AndAlso x.prefactura_linea_id = dog.id
        End Function

        Friend Function don(x As factura_linea) As Boolean
            Return x.producto_stk_id = dog.producto_stk_id AndAlso CInt(doh.doo) = x.v_deposito_id AndAlso x.prefactura_linea_id = dog.id
        End Function
    End Class

    Friend NotInheritable Class iu
        Public doo As String

        Public Sub New(other As iu)
            If other IsNot Nothing Then doo = other.doo
        End Sub
    End Class

    Friend NotInheritable Class iv
        Public dop As factura

        Public Sub New(other As iv)
            If other IsNot Nothing Then dop = other.dop
        End Sub

        ''' <summary>
        ''' Both doq and dor match route-sheet documents whose nota_credito_id equals dop.id.
        ''' </summary>
        Friend Function doq(c As hoja_ruta_comprobante) As Boolean
            Return c.nota_credito_id = dop.id
        End Function

        Friend Function dor(c As hoja_ruta_comprobante) As Boolean
            Return c.nota_credito_id = dop.id
        End Function
    End Class

    Friend NotInheritable Class iw
        Public dos As factura_linea
        ''' <summary>
        ''' dot supplies the invoice line that dox compares with; unlike most classes here, both
        ''' fields are copied.
        ''' </summary>
        Public dot As cred_deb

        Public Sub New(other As iw)
            If other IsNot Nothing Then
                dos = other.dos
                dot = other.dot
            End If
        End Sub

        Friend Function dou(mov As movimiento) As Boolean
            ' Each movimiento needs a non-null Orden_linea.
            Return mov.Orden_linea.orden_id = dos.orden_id
        End Function

        Friend Function dov(ld As libro_diario) As Boolean
            Return ld.cuenta_id = dos.Servicio.cuenta_id
        End Function

        Friend Function dow(x As orden_entrega_linea) As Boolean
            Return x.producto_id = dos.producto_id
        End Function

        Friend Function dox(x As prefactura_linea) As Boolean
            ' Rows whose EstadoFila is "D" are rejected before vFacturaLineaOrigen is read; the
            ' rest match when their origin line is dot.Factura_linea.
            Return CStr(x.EstadoFila) <> "D" AndAlso x.vFacturaLineaOrigen.id = dot.Factura_linea.id
        End Function

        Friend Function doy(x As orden_entrega_linea) As Boolean
            ' Same product test as dow.
            Return x.producto_id = dos.producto_id
        End Function
    End Class

    Friend NotInheritable Class ix
        Public doz As Integer

        Public Sub New(other As ix)
            If other IsNot Nothing Then doz = other.doz
        End Sub

        Friend Function dpa(x As deposito) As Boolean
            ' Compares an integer id directly, with no text conversion.
            Return x.id = doz
        End Function
    End Class

    Friend NotInheritable Class iy
        Public dpb As String

        Public Sub New(other As iy)
            If other IsNot Nothing Then dpb = other.dpb
        End Sub

        Friend Function dpc(x As deposito) As Boolean
            ' Same test as ht.dmc, using dpb.
            Return x.id = CDbl(dpb) And x.Sector.tipo = "RESERVADO"
        End Function
    End Class

    Friend NotInheritable Class iz
        Public dpd As cliente

        Public Sub New(other As iz)
            If other IsNot Nothing Then dpd = other.dpd
        End Sub

        Friend Function dpe(x As cliente_vehiculo) As Boolean
            ' Selects the vehicles of the captured client.
            Return x.cliente_id = dpd.id
        End Function
    End Class

    Friend NotInheritable Class ja
        ''' <summary>
        ''' When True, lines with a non-zero vRemitoLineaIdAdic are still accepted by dph.
        ''' </summary>
        Public dpf As Boolean
        Public dpg As Predicate(Of factura_linea)

        Public Sub New(other As ja)
            If other IsNot Nothing Then dpf = other.dpf
        End Sub

        Friend Function dph(x As factura_linea) As Boolean
            ' Example: EstadoFila "D" returns False regardless; vRemitoLineaIdAdic 7 returns False
            ' when dpf is False and True when dpf is True.
            Return CStr(x.EstadoFila) <> "D" AndAlso (x.vRemitoLineaIdAdic = 0 OrElse dpf)
        End Function
    End Class

    Friend NotInheritable Class jb
        Public dpi As orden_entrega_linea

        Public Sub New(other As jb)
            If other IsNot Nothing Then dpi = other.dpi
        End Sub

        Friend Function dpj(x As orden_entrega) As Boolean
            ' Finds the orden_entrega that owns dpi; jc.dpl does the same with dpk.
            Return x.id = dpi.orden_entrega_id
        End Function
    End Class

    Friend NotInheritable Class jc
        Public dpk As orden_entrega_linea

        Public Sub New(other As jc)
            If other IsNot Nothing Then dpk = other.dpk
        End Sub

        Friend Function dpl(x As orden_entrega) As Boolean
            Return x.id = dpk.orden_entrega_id
        End Function
    End Class

    Friend NotInheritable Class jd
        Public dpm As reserva_linea

        Public Sub New(other As jd)
            If other IsNot Nothing Then dpm = other.dpm
        End Sub

        Friend Function dpn(x As factura_linea) As Boolean
            ' Matches lines reserved against dpm through np_id_reserva_linea.
            Return x.np_id_reserva_linea = dpm.id
        End Function

        Friend Function dpo(x As factura_linea) As Boolean
            ' A line matches by product when it has a product id and otherwise by service id. An
            ' id of 0 never matches, so a line with both ids at 0 returns False even when dpm's
            ' ids are also 0.
            Return (x.producto_id > 0 AndAlso x.producto_id = dpm.producto_id) OrElse (x.servicio_id > 0 AndAlso x.servicio_id = dpm.servicio_id)
        End Function
    End Class

    Friend NotInheritable Class je
        Public dpp As ap(Of Integer, Integer, IEnumerable(Of factura))

        Friend Function dpq(x As zona) As Boolean
            ' Both je predicates read the first factura of dpp's group and convert its stored
            ' value with CDbl, so the group must not be empty.
            Return x.id = CDbl(dpp.Group.First.getAdicional("vZonaCSid"))
        End Function

        Friend Function dpr(x As usuario) As Boolean
            Return x.id = CDbl(dpp.Group.First.getAdicional("vUsuId"))
        End Function
    End Class

    Friend NotInheritable Class jf
        ''' <summary>
        ''' Threshold total: dpv counts facturas above it and dpw those below, so a total exactly
        ''' equal to dps is counted by neither.
        ''' </summary>
        Public dps As Decimal
        Public dpt As ClsFacturaVta

        Friend Function dpu(grupo As ap(Of Integer, Integer, IEnumerable(Of factura))) As aq(Of String, String, String, String, Decimal, Integer, Integer, Integer)
            ' Turns one group into a summary row: client name, zone code, user name and address
            ' from the first factura, then the vTotalFactura sum, the distinct factura count, and
            ' the counts above and below dps. Example with dps 1000 and totals 500, 1500, 1000:
            ' sum 3000, count 3, above 1, below 1.
            Dim grupoClosure As New je()
            grupoClosure.dpp = grupo
            Dim apeyNomCliente As String = grupoClosure.dpp.Group.First.getAdicional("vApeyNomC")
            ' Find returns Nothing when no zone or user matches, and reading codigo or ApeyNom
            ' then throws, so the group's stored ids must exist in these lists.
            Dim codigoZona As String = ClsEnumerados.Instancia.lstZona.Find(AddressOf grupoClosure.dpq).codigo
            Dim nombreUsuario As String = dpt.lstUsuario.Find(AddressOf grupoClosure.dpr).ApeyNom
            Dim direccionCliente As String = grupoClosure.dpp.Group.First.getAdicional("direccionC")
            Return New aq(Of String, String, String, String, Decimal, Integer, Integer, Integer)(apeyNomCliente, codigoZona, nombreUsuario, direccionCliente,
                grupoClosure.dpp.Group.Sum(New Func(Of factura, Decimal)(Function(x) CDec(x.getAdicional("vTotalFactura")))),
                grupoClosure.dpp.Group.Distinct.Count,
                grupoClosure.dpp.Group.Sum(New Func(Of factura, Integer)(AddressOf dpv)),
                grupoClosure.dpp.Group.Sum(New Func(Of factura, Integer)(AddressOf dpw)))
        End Function

        Friend Function dpv(x As factura) As Integer
            Return If(CDec(x.getAdicional("vTotalFactura")) > dps, 1, 0)
        End Function

        Friend Function dpw(x As factura) As Integer
            Return If(CDec(x.getAdicional("vTotalFactura")) < dps, 1, 0)
        End Function
    End Class

    Friend NotInheritable Class jg
        Public dpx As factura_linea

        Friend Function dpy(x As marca) As Boolean
            ' Product lines use the product's marca_id; otherwise promotion lines use
            ' vProductoPromocionAdic.marca_id and any other line compares against 0. If evaluates
            ' only the chosen branch, so Producto is not read when producto_id is 0.
            Return If(dpx.producto_id > 0, x.id = dpx.Producto.marca_id, x.id = If(dpx.vEsLineaPromocionProducto, dpx.vProductoPromocionAdic.marca_id, 0))
        End Function
    End Class

    Friend NotInheritable Class jh
        Public dpz As ar(Of factura, factura_linea)

        Friend Function dqa(l As factura_linea) As Decimal
            ' Returns the promotion amount for a line by passing its promocion_linea_id, as
            ' Decimal, to vAdicPromocionFactura.
            Return dpz.fl.vAdicPromocionFactura(CDec(l.promocion_linea_id))
        End Function
    End Class

    Friend NotInheritable Class ji
        Public dqb As ax(Of Integer, Integer, Integer, IEnumerable(Of factura_linea))
        Public dqc As jj

        Public Sub New(other As ji)
            If other IsNot Nothing Then dqb = other.dqb
        End Sub

        Friend Function dqd(x As factura) As Boolean
            ' Matches the factura of the group's first line; dqc is not copied by the constructor.
            Return x.id = dqb.Group.First.factura_id
        End Function
    End Class

    Friend NotInheritable Class jj
        Public dqe As Date
        Public dqf As Date
        Public dqg As Func(Of factura_linea, Boolean)

        Public Sub New(other As jj)
            If other IsNot Nothing Then
                dqe = other.dqe
                dqf = other.dqf
            End If
        End Sub

        Friend Function dqh(l As factura_linea) As Boolean
            ' Inclusive range on the client's fecha_alta, compared by date only, so a client added
            ' late on the dqf day still passes.
            Return l.Factura.Cliente.fecha_alta.Date >= dqe.Date And l.Factura.Cliente.fecha_alta.Date <= dqf.Date
        End Function
    End Class

    Partial Friend NotInheritable Class jk
        ''' <summary>
        ''' dql and dqm reject any candidate for which an Exists over these groups succeeds with the
        ''' helper's method.
        ''' </summary>
        Public dqi As List(Of IGrouping(Of Integer, factura))
        Public dqj As List(Of IGrouping(Of Integer, factura))
        Public dqk As jn

        Public Sub New(other As jk)
            If other IsNot Nothing Then
                dqi = other.dqi
                dqj = other.dqj
            End If
        End Sub

        Friend Function dql(l As factura_linea) As Boolean
            Dim lineaClosure As New jl(Nothing)
            lineaClosure.dqo = l
            ' True only when the client's fecha_alta falls outside the dqe to dqf range reached
            ' through dqk.dqt.dqc and no group in dqi satisfies dqp. A fresh jl per line keeps
            ' each captured line separate between calls.
            Return Not (lineaClosure.dqo.Factura.Cliente.fecha_alta.Date >= dqk.dqt.dqc.dqe.Date And lineaClosure.dqo.Factura.Cliente.fecha_alta.Date <= dqk.dqt.dqc.dqf.Date) AndAlso Not dqi.Exists(AddressOf lineaClosure.dqp)
        End Function

        Friend Function dqm(e As entidad) As Boolean
            Dim entidadClosure As New jm(Nothing)
            entidadClosure.dqq = e
            ' And evaluates both sides every time: an entity is rejected if any dqi group
            ' satisfies dqr or if it owns the first factura of dqk.dqt.dqb's group.
            Return Not dqi.Exists(AddressOf entidadClosure.dqr) And Not (dqk.dqt.dqb.Group.First.Factura.entidad_id = entidadClosure.dqq.id)
        End Function
    End Class
End Class
