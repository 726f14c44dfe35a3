' Recalculates the invoice's promotion lines through the web promotions service and writes the
' results back onto the invoice's line list. RecalcularPromocionesWeb classifies the current lines
' into groups, sends one base line per group with the customer's first business and payment
' methods, then reuses, adds or removes invoice lines to match the returned rows. A signature of
' the inputs is cached in _firmaPromosWeb so unchanged carts skip the call. On failure it falls
' back to the classic automatic promotions and returns Nothing.
Option Compare Text
Imports modEntities
Imports modFunciones
' _____________________________________________________________________________________________
'//*************************ClsVentaAgilProdCant.vb**********************************************
Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

#Region "Promociones web"
    Private Function RecalcularPromocionesWeb() As HashSet(Of Integer)
        Dim promos As LineasPromoWeb = ClasificarLineasPromoWeb()
        Dim primerComercio As Integer = ClsPromocionesWeb.PrimerComercioDelCliente(Factura.entidad_id)
        ' Deleted payment rows and ids of zero or less are dropped, and ids are made distinct and
        ' sorted, so the same payment methods entered in another order give the same signature.
        Dim formas As List(Of Integer) = Factura.lst_Pago _
            .Where(Function(p) p.EstadoFila <> "D") _
            .Select(Function(p) p.forma_pago_id) _
            .Where(Function(id) id > 0) _
            .Distinct _
            .OrderBy(Function(id) id).ToList

        ' When the classification, first business and payment methods match the last successful
        ' calculation, the web is not called and the cached automatic promotion set is returned.
        If FirmaPromosWeb(promos, primerComercio, formas) = _firmaPromosWeb Then Return promos.Automaticas
        ' Se arma una línea base por cada grupo para enviar a la web.
        Dim grupos As New List(Of ClsPromocionesWeb.LineaBase)
        For j = 0 To promos.Grupos.Count - 1
            Dim linea = promos.Grupos(j).FirstOrDefault(Function(x) x.promocion_linea_id = 0)
            ' The key "g" & j is how returned rows are matched back to group j. Quantity is the
            ' group total, e.g. lines of 2 and 3 send 5. A bonus is sent only for manual groups
            ' and is 0 otherwise.
            grupos.Add(New ClsPromocionesWeb.LineaBase With {.Clave = "g" & j, .ProductoId = promos.Grupos(j)(0).producto_id, .Descripcion = If(linea IsNot Nothing, linea.descripcion, promos.Grupos(j)(0).Producto.descripcion), .Cantidad = promos.Grupos(j).Sum(Function(x) x.cantidad), .Precio = promos.Grupos(j)(0).precio, .Iva = promos.Grupos(j)(0).iva, .Bonificacion = If(promos.EsManual(promos.Grupos(j)(0)), promos.Grupos(j).Sum(Function(x) x.bonificacion), 0D), .DepositoId = promos.Grupos(j)(0).v_deposito_id})
        Next

        ' With no groups the web is not called and an empty successful result is used, so the
        ' existing promotion lines are still removed below.
        Dim r As ClsPromocionesWeb.Resultado = If(grupos.Count <> 0, ClsPromocionesWeb.CalcularFactura(primerComercio, grupos, formas), New ClsPromocionesWeb.Resultado With {.Ok = True})
        If Not r.Ok Then
            ' No se pudieron calcular las promociones nuevas. Para no dejar el carro vacío, se cae a las promos armadas como siempre.
            _firmaPromosWeb = Nothing
            ' The warning is shown only once while _avisoWebCaida stays True.
            If Not _avisoWebCaida Then
                _avisoWebCaida = True
                MessageBox.Show("No se pudieron calcular las promociones nuevas en la web, así que se aplicaron las de siempre." & vbCrLf & vbCrLf & r.Mensaje, "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Lines with product 0 are removed before each group's first line is passed to
            ' AgregarPromocionAutomaticaVB.
            For Each l In promos.Puestas.Where(Function(x) x.producto_id = 0) : QuitarLineaPromoWeb(l) : Next
            For Each grupo In promos.Grupos : AgregarPromocionAutomaticaVB(grupo(0)) : Next
            Return Nothing
        End If

        Dim lineasExistentes As List(Of factura_linea) = Factura.lst_FacturaLinea
        For j = 0 To promos.Grupos.Count - 1
            Dim grupo As List(Of factura_linea) = promos.Grupos(j)
            Dim claveGrupo As String = "g" & j
            Dim muestra As factura_linea = grupo(0)
            Dim promoManual As Integer = If(promos.EsManual(muestra), muestra.promocion_linea_id, 0)
            Dim desc As String = grupos(j).Descripcion
            Dim lineasGrupo As List(Of ClsPromocionesWeb.LineaCalculada) = r.Lineas.FindAll(Function(x) x.Clave = claveGrupo)
            Dim lineasProducto = lineasGrupo.FindAll(Function(f) f.ProductoId > 0 AndAlso Not f.EsRegalo AndAlso f.Cantidad <> 0)
            ' Se reusan los registros existentes para no dejar filas sueltas en la factura.
            For k = 0 To lineasProducto.Count - 1
                Dim l As factura_linea = If(k < grupo.Count, grupo(k), NuevaLineaPromoWeb(muestra))
                If k >= grupo.Count Then lineasExistentes.Add(l)
                AplicarFilaPromoWeb(l, lineasProducto(k), promoManual, desc)
                ' Only lines already saved (id > 0) are marked for update. New clones keep "N".
                If l.id > 0 Then l.EstadoFila = "U"
            Next
            ' Si el motor devolvió menos renglones que líneas en el carro, se borran las que sobran.
            For k = lineasProducto.Count To grupo.Count - 1 : QuitarLineaPromoWeb(grupo(k)) : Next
            ' Rows with product 0 or gift rows always become new lines with no manual promotion
            ' id.
            For Each g In lineasGrupo.Where(Function(x) x.Cantidad <> 0 AndAlso (x.ProductoId = 0 OrElse x.EsRegalo))
                ' Bonificaciones independientes y regalos.
                Dim l As factura_linea = NuevaLineaPromoWeb(muestra)
                AplicarFilaPromoWeb(l, g, 0, desc)
                lineasExistentes.Add(l)
            Next
        Next

        ' Se quitan las líneas de promoción que ya estaban puestas.
        For Each x In promos.Puestas : QuitarLineaPromoWeb(x) : Next

        ' HashSet.Add returns False for a notice already in the set, so each notice text is shown
        ' at most once.
        Dim avisos As List(Of String) = r.Avisos _
            .Where(Function(a) _avisosPromoWebMostrados.Add(a)).ToList
        If avisos.Count > 0 Then MessageBox.Show(String.Join(vbCrLf, avisos), "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Classification runs again after the changes, so the stored signature matches the
        ' resulting cart and the next call with no changes skips the web.
        Dim promosPostNpoco As LineasPromoWeb = ClasificarLineasPromoWeb()
        _firmaPromosWeb = FirmaPromosWeb(promosPostNpoco, primerComercio, formas)
        Return promosPostNpoco.Automaticas
    End Function

    ''' <summary>
    ''' The clone gets id 0 and state "N" so it is treated as a new row, not as a copy of the
    ''' model's saved record.
    ''' </summary>
    Private Shared Function NuevaLineaPromoWeb(modelo As factura_linea) As factura_linea
        Dim l = modelo.Clone
        l.id = 0
        l.EstadoFila = "N"
        l.v_deposito_id = modelo.v_deposito_id
        l.vAdicListaPrecioId = modelo.vAdicListaPrecioId
        l.vTipoIvaAdic = modelo.vTipoIvaAdic
        l.vEsCambio = False
        Return l
    End Function

    Private Sub QuitarLineaPromoWeb(l As factura_linea)
        ' A line never saved is simply taken off the list. A saved line stays but is marked "D"
        ' for deletion.
        If l.id = 0 Then Factura.lst_FacturaLinea.Remove(l) Else l.EstadoFila = "D"
    End Sub

    ''' <summary>
    ''' Pasa a la línea los datos que devolvió la web para ese renglón.
    ''' </summary>
    Private Shared Sub AplicarFilaPromoWeb(l As factura_linea, f As ClsPromocionesWeb.LineaCalculada,
                                           promoManual As Integer, descripcionBase As String)
        If l.producto_id <> f.ProductoId Then
            l.producto_id = f.ProductoId
            ' The loaded product is cleared when the id changes so the old product is not used.
            l.Producto = Nothing
        End If
        l.descripcion = f.Descripcion
        l.vDescripcionResguardo = descripcionBase
        l.cantidad = f.Cantidad
        l.precio = f.Precio
        l.iva = f.Iva
        l.bonificacion = f.Bonificacion
        ' A promotion id from the web takes priority; otherwise the group's manual promotion, or
        ' 0, is kept.
        l.promocion_linea_id = If(f.PromocionLineaId > 0, f.PromocionLineaId, promoManual)
        ' Se invalida la promoción cargada para que se cargue después la correcta.
        l.Promocion_linea = Nothing
        ' El regalo trae el depósito con stock; se guarda en los dos campos.
        If f.EsRegalo AndAlso f.DepositoId > 0 Then l.v_deposito_id = f.DepositoId : l.deposito_id = f.DepositoId

        ' Additional values are written only when the line has no manual promotion or the web
        ' assigned one, so a manual promotion's additional values are not overwritten.
        If promoManual = 0 OrElse f.PromocionLineaId > 0 Then ClsPromocionesWeb.PonerAdicionalesDePromo(AddressOf l.setAdicional, AddressOf l.getAdicional, f.Adicionales)
    End Sub

    ''' <summary>
    ''' Holds the automatic promotion line ids, the promotion lines already on the invoice and the
    ''' grouped lines sent to the web.
    ''' </summary>
    Private Class LineasPromoWeb
        Public Automaticas As HashSet(Of Integer)
        Public Puestas As List(Of factura_linea)
        Public Grupos As New List(Of List(Of factura_linea))

        Public Function EsManual(l As factura_linea) As Boolean
            ' A line counts as manual when it has a promotion id that is not automatic and is not
            ' marked as a gift.
            Return l.promocion_linea_id > 0 AndAlso Not Automaticas.Contains(l.promocion_linea_id) _
                AndAlso l.getAdicional("regalo") <> "1"
        End Function
    End Class
#End Region
End Class
' _____________________________________________________________________________________________
