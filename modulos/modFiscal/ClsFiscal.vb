Imports modEntities
Imports FiscalPrinterLib

''' <summary>
''' Sends the vouchers of a fiscal point of sale: to ARCA when the point of sale is electronic (adicional
''' TIPO_FACTURA = E), else to its fiscal printer (Hasar, or Epson when the brand says so). Every failure leaves
''' its text in oFiscalElectronica.Errmensaje.
''' </summary>
Partial Public Class ClsFiscal
    ''' <summary>
    ''' Both the electronic and the printer paths use it to hold the error: ControlarSiTieneFiscal,
    ''' FacturaFiscal and NotaCreditoFiscal clear its Errmensaje first, and puedeImprimir throws
    ''' whatever text it holds.
    ''' </summary>
    Public Property oFiscalElectronica As New ClsFiscalElectronica
    ''' <summary>The controller of the last ControlarSiTieneFiscal.</summary>
    Public Property Fiscal As fiscal

    Private Shared Function EsElectronico(pv As pto_vta) As Boolean
        ' A point of sale that is Nothing, or that lacks the adicional TIPO_FACTURA with value E,
        ' takes the printer path.
        Return pv IsNot Nothing AndAlso pv.hasAdicional("TIPO_FACTURA", "E")
    End Function

    Private Shared Function EsEpson(f As fiscal) As Boolean
        ' The brand is matched as an uppercase prefix, so EPSON_TICKET also counts as Epson; every
        ' other brand is handled as a Hasar.
        Return f.marca.ToUpper.StartsWith("EPSON")
    End Function

    Private Shared Function ParametroSucursal(nombre As String, defecto As String) As String
        ' This takes the first parametro row of the session's branch whose name contains the text,
        ' so a longer name that includes it also matches; with no such row the default is
        ' returned.
        Dim p = ClsEnumerados.Instancia.lst_Parametros.FirstOrDefault(Function(x) x.nombre.Contains(nombre) AndAlso x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)
        Return If(p Is Nothing, defecto, p.valor)
    End Function

    ''' <summary>The branch's Hasar printer, set from the same parametro rows as ClsFiscalHasarForm.</summary>
    Friend Shared Function ImpresoraHasar() As HASAR
        ' A branch without these rows gets model 2, port type 0, 9600 baud and port 3.
        Return New HASAR With {.Modelo = CInt(ParametroSucursal("ModeloImpresoraFiscal", "2")), .Transporte = CInt(ParametroSucursal("TipoPuerto", "0")),
                               .Baudios = CInt(ParametroSucursal("Baudios", "9600")), .Puerto = CInt(ParametroSucursal("NroPuerto", "3"))}
    End Function

    ''' <summary>The Epson printer of the point of sale.</summary>
    Friend Shared Function ImpresoraEpson(pv As pto_vta) As EPSON
        ' The printer is named by the point of sale number, e.g. vNro "0003" gives "EPSON_0003".
        Return New EPSON("EPSON_" & pv.vNro)
    End Function

    Public Function ControlarSiTieneFiscal(fiscal As fiscal) As Boolean
        oFiscalElectronica.Errmensaje = Nothing
        ' The controller is kept even when the check fails, because getUltimoCierreZ reads it
        ' later.
        Me.Fiscal = fiscal
        If fiscal Is Nothing OrElse fiscal.id = 0 Then
            oFiscalElectronica.Errmensaje = "El punto de venta no tiene controlador fiscal asignado. "
            Return False
        End If
        ' On an electronic point of sale, the service's health check takes the place of probing a
        ' printer.
        If EsElectronico(fiscal.Pto_vta) Then Return oFiscalElectronica.HayConexion
        Try
            If EsEpson(fiscal) Then
                If ImpresoraEpson(fiscal.Pto_vta).Conectada Then Return True
                oFiscalElectronica.Errmensaje = $"No se encontró la impresora fiscal {fiscal.nombre}. "
                Return False
            End If
            Dim h = ImpresoraHasar()
            h.Comenzar()
            Dim nombre = h.NombreDeFantasia(1)
            h.Finalizar()
            Return True
        Catch ex As Exception
            oFiscalElectronica.Errmensaje = $"No se pudo comunicar con la impresora fiscal {fiscal.nombre}: {ex.Message} "
            Return False
        End Try
    End Function

    ''' <summary>Throws when the controller of the invoice's point of sale cannot take it.</summary>
    Public Sub puedeImprimir(factura As factura)
        ' Points of sale that are not fiscal pass without any check.
        If Not factura.Pto_vta.vEsFiscal Then Exit Sub
        If Not ControlarSiTieneFiscal(factura.Pto_vta.PtoVtaFiscal) Then Throw New Exception(oFiscalElectronica.Errmensaje)
    End Sub

    ''' <summary>Electronic: authorizes the voucher and returns its number. Printer: prints it and returns the printed number.</summary>
    Public Function FacturaFiscal(factura As factura) As String
        oFiscalElectronica.Errmensaje = Nothing
        ' On rejection AutorizarFactura returns the number unchanged and leaves the reason in
        ' Errmensaje, so callers must check Errmensaje and not only the returned number.
        If EsElectronico(factura.Pto_vta) Then Return oFiscalElectronica.AutorizarFactura(factura)
        Return Imprimir(factura, "")
    End Function

    Public Function NotaCreditoFiscal(factura As factura, tipoFacturaOrigen As String, nroFacturaOrigen As String) As String
        oFiscalElectronica.Errmensaje = Nothing
        If EsElectronico(factura.Pto_vta) Then Return oFiscalElectronica.AutorizarFactura(factura)
        ' The electronic path ignores the origin; the printer gets it as "type number", e.g. "A"
        ' and "0001-00000045" give "A 0001-00000045".
        Return Imprimir(factura, tipoFacturaOrigen & " " & nroFacturaOrigen)
    End Function

    Public Function NotaDebitoFiscal(factura As factura) As String
        Return FacturaFiscal(factura)
    End Function

    ''' <summary>The credit note as a printer ticket.</summary>
    Public Function TicketNotaCredito(factura As factura, tipoFacturaOrigen As String, nroFacturaOrigen As String) As String
        ' This always goes to the printer, even when the point of sale is electronic.
        Return Imprimir(factura, tipoFacturaOrigen & " " & nroFacturaOrigen)
    End Function

    Public Function TicketNotaDebito(factura As factura) As String
        Return Imprimir(factura, "")
    End Function

    ''' <summary>Prints the voucher on the printer of its point of sale; referencia is the invoice a credit note cites.</summary>
    Friend Shared Function Imprimir(f As factura, referencia As String) As String
        Dim fis = f.Pto_vta.PtoVtaFiscal
        Dim letra = UCase(f.tipo)
        Dim nc = UCase(f.tipo_factura) = "NOTA DE CREDITO"
        Dim nd = UCase(f.tipo_factura) = "NOTA DE DEBITO"
        ' A Responsable Inscripto customer is sent by CUIT with responsibility I; anyone else is
        ' sent by document number as a final consumer.
        Dim inscripto = UCase(f.Cliente.iva) = "RESPONSABLE INSCRIPTO"
        Dim nro As Integer
        If EsEpson(fis) Then
            Dim ep = ImpresoraEpson(f.Pto_vta)
            ep.Abrir()
            Try
                ' The Epson voucher kind is M for a credit note, D for a debit note and T for
                ' anything else.
                ep.AbrirComprobante(If(nc, "M", If(nd, "D", "T")), letra, f.Cliente.AyN, If(inscripto, f.Cliente.cuil, f.Cliente.nro_documento), If(inscripto, "I", "F"))
                For Each l In f.lst_FacturaLinea
                    ' The unit price is derived from the line subtotal, e.g. subtotal 300 over 4
                    ' units sends 75; a zero quantity sends price 0 and avoids dividing by zero.
                    ep.ImprimirItem(l.descripcion, l.cantidad, If(l.cantidad = 0, 0, l.v_Subtotal / l.cantidad), l.iva)
                Next
                For Each p In f.lst_Pago
                    ep.Pago(p.NombreFormaPago, p.importe)
                Next
                nro = ep.CerrarComprobante()
            Finally
                ep.Cerrar()
            End Try
        Else
            Dim h = ImpresoraHasar()
            h.Comenzar()
            Try
                ' Any voucher left open on the printer is cancelled before the customer data is
                ' sent.
                h.TratarDeCancelarTodo()
                ' The CUIT is sent without dashes and the document without dots, e.g.
                ' "20-12345678-9" becomes "20123456789".
                h.DatosCliente(f.Cliente.AyN, If(inscripto, Replace(f.Cliente.cuil, "-", ""), Replace(f.Cliente.nro_documento, ".", "")),
                               If(inscripto, TiposDeDocumento.TIPO_CUIT, TiposDeDocumento.TIPO_DNI),
                               If(inscripto, TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO, TiposDeResponsabilidades.CONSUMIDOR_FINAL), f.Cliente.domicilio)
                If nc Then
                    h(1) = referencia
                    h.AbrirDNFH(If(letra = "A", DocumentosNoFiscales.NOTA_CREDITO_A, If(letra = "C", DocumentosNoFiscales.NOTA_CREDITO_C, DocumentosNoFiscales.NOTA_CREDITO_B)))
                ElseIf nd Then
                    h.AbrirComprobanteFiscal(If(letra = "A", DocumentosFiscales.NOTA_DEBITO_A, If(letra = "C", DocumentosFiscales.NOTA_DEBITO_C, DocumentosFiscales.NOTA_DEBITO_B)))
                Else
                    h.AbrirComprobanteFiscal(If(letra = "A", DocumentosFiscales.FACTURA_A, If(letra = "C", DocumentosFiscales.FACTURA_C, DocumentosFiscales.FACTURA_B)))
                End If
                For Each l In f.lst_FacturaLinea
                    h.ImprimirItem(l.descripcion, l.cantidad, If(l.cantidad = 0, 0, l.v_Subtotal / l.cantidad), l.iva, 0)
                Next
                If nc Then
                    h.CerrarDNFH()
                    ' The credit note number is read after closing from the printer's counters,
                    ' where A has its own counter and B and C share one.
                    nro = If(letra = "A", h.UltimaNotaCreditoA, h.UltimaNotaCreditoBC)
                Else
                    ' Fiscal vouchers print the subtotal and then the payments; the closing call
                    ' returns the printed number through n.
                    h.Subtotal(True)
                    For Each p In f.lst_Pago
                        h.ImprimirPago(p.NombreFormaPago, p.importe)
                    Next
                    Dim n As Object = Nothing
                    h.CerrarComprobanteFiscal(Nothing, n)
                    nro = CInt(n)
                End If
            Finally
                h.Finalizar()
            End Try
        End If
        ' The number is padded to eight digits, e.g. vNro "0002" and 153 give "0002-00000153".
        Return f.Pto_vta.vNro & "-" & nro.ToString("00000000")
    End Function

    ''' <summary>The last number of the invoice's kind of voucher on its controller (ARCA or the printer).</summary>
    Public Function getUltimoNroFactura(factura As factura) As Integer
        If EsElectronico(factura.Pto_vta) Then
            Dim ultimo = oFiscalElectronica.UltimoAutorizado(CInt(Val(factura.Pto_vta.vNro)), AFIP_Fe_Param.CodigoComprobante(factura.tipo, factura.tipo_factura))
            ' A -1 from the service becomes an exception that carries the service's message.
            If ultimo < 0 Then Throw New Exception(oFiscalElectronica.Errmensaje)
            Return ultimo
        End If
        Dim letra = UCase(factura.tipo)
        Dim nc = UCase(factura.tipo_factura) = "NOTA DE CREDITO"
        If EsEpson(factura.Pto_vta.PtoVtaFiscal) Then
            Return ImpresoraEpson(factura.Pto_vta).UltimoNumero(If(nc, "M", If(UCase(factura.tipo_factura) = "NOTA DE DEBITO", "D", "T")), letra)
        End If
        Dim h = ImpresoraHasar()
        ' The Hasar keeps one counter for A and one shared by B and C, both for credit notes and
        ' for other fiscal documents.
        If nc Then Return If(letra = "A", h.UltimaNotaCreditoA, h.UltimaNotaCreditoBC)
        Return If(letra = "A", h.UltimoDocumentoFiscalA, h.UltimoDocumentoFiscalBC)
    End Function

    ''' <summary>The number of the last Z closing of the controller of the last ControlarSiTieneFiscal.</summary>
    Public Function getUltimoCierreZ() As Integer
        ' This depends on an earlier ControlarSiTieneFiscal: with no controller, or an electronic
        ' one, it returns 0.
        If Fiscal Is Nothing OrElse Fiscal.id = 0 OrElse EsElectronico(Fiscal.Pto_vta) Then Return 0
        If EsEpson(Fiscal) Then Return ImpresoraEpson(Fiscal.Pto_vta).UltimoCierreZ
        Return ImpresoraHasar.UltimoReporteZ
    End Function
End Class
