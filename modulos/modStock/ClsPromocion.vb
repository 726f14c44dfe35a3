Imports modEntities

''' <summary>Promociones (descuentos y recargos) y sus líneas: búsqueda, alta, baja y guardado.</summary>
Public Class ClsPromocion
    Inherits ClsMain

    Public Enum TIPO
        PORCENTAJE
        IMPORTE
    End Enum

    Private _Promocion As promocion
    ''' <summary>La promoción en edición; asignarle Nothing la reemplaza por una nueva.</summary>
    Public Property Promocion As promocion
        Get
            If _Promocion Is Nothing Then _Promocion = New promocion With {.empresa_id = ClsVariablesSesion.Instancia.Empresa.id}
            Return _Promocion
        End Get
        Set(value As promocion)
            _Promocion = value
        End Set
    End Property

    Public Property Promocion_linea As promocion_linea
    Public Property Producto As producto
    Public Property Entidad As entidad
    Public Property lstEntidad As New List(Of entidad)

    ''' <summary>
    ''' Promociones cuya descripción contiene el texto, vigentes a la fecha (Date.MinValue = cualquiera; sin fin: 1900-01-01 o vacía), dadas de baja o no
    ''' (Nothing = todas), con cupones si se pide, de la empresa (0 = todas), con líneas del Producto elegido si
    ''' soloProductoSeleccionado, y del tipo (vacío = todos). conProductos carga con cada promoción sus líneas.
    ''' </summary>
    Public Function FindPromocionesActuales(texto As String, fecha As Date, dadaDeBaja As Boolean?, conProductos As Boolean, conCupones As Boolean,
                                            empresa_id As Integer, soloProductoSeleccionado As Boolean, tipo As String) As List(Of promocion)
        Dim lst = promocion.FillListWhere(Of promocion)(getConn, "descripcion LIKE @p0 AND (@p1 = '' OR tipo = @p1) AND (@p2 = 0 OR empresa_id = @p2) ORDER BY descripcion",
                                                       "%" & texto & "%", tipo, empresa_id)
        If conProductos AndAlso lst.Any Then
            Dim lineas = promocion_linea.FillListBy(Of promocion_linea)(getConn, "promocion_id", lst.Select(Function(p) p.id).ToList)
            lst.ForEach(Sub(p) p.lstPromocionLinea = lineas.FindAll(Function(l) l.promocion_id = p.id))
        End If
        Return lst.FindAll(Function(p) _
            (fecha = Date.MinValue OrElse (p.fecha_inicio <= fecha AndAlso (p.fecha_fin <= #1/1/1900# OrElse p.fecha_fin >= fecha.Date))) AndAlso
            (Not dadaDeBaja.HasValue OrElse p.vDadaDeBaja = dadaDeBaja.Value) AndAlso
            (Not conCupones OrElse p.lstPromocionLinea.Exists(Function(l) Not String.IsNullOrWhiteSpace(l.codigo))) AndAlso
            (Not soloProductoSeleccionado OrElse Producto Is Nothing OrElse p.lstPromocionLinea.Exists(Function(l) l.producto_id = Producto.id)))
    End Function

    ''' <summary>Guarda la promoción (o la borra si está marcada "D") y sus líneas, en la transacción en curso.</summary>
    Public Sub PersistirPromocion()
        If Promocion.EstadoFila = "D" Then
            For Each l In Promocion.lstPromocionLinea.FindAll(Function(x) x.id > 0)
                l.Delete(getConn, gettrn)
            Next
            Promocion.Delete(getConn, gettrn)
            Return
        End If
        Promocion.InsertUpdate(getConn, gettrn)
        For Each l In Promocion.lstPromocionLinea.ToList
            If l.EstadoFila = "D" Then
                If l.id > 0 Then l.Delete(getConn, gettrn)
                Promocion.lstPromocionLinea.Remove(l)
            Else
                l.promocion_id = Promocion.id
                l.InsertUpdate(getConn, gettrn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Carga el descuento, el tipo y lo aplicable en la línea. Editando cambia la línea dada; si no, agrega a la promoción
    ''' una copia (para la Entidad elegida, si hay una).
    ''' </summary>
    Public Sub AgregarPromocionLineaSimple(descuento As String, tipo As String, aplicable As String, linea As promocion_linea, editando As Boolean)
        Dim l As promocion_linea = If(editando, linea, CType(linea.Clone, promocion_linea))
        If IsNumeric(descuento) Then l.descuento = CDec(descuento)
        l.tipo = tipo
        l.aplicable = aplicable
        If Not editando Then
            l.id = 0
            l.EstadoFila = "N"
            l.entidad_id = If(Entidad Is Nothing, 0, Entidad.id)
            If String.IsNullOrEmpty(l.descripcion) Then l.descripcion = Promocion.descripcion
            Promocion.lstPromocionLinea.Add(l)
        ElseIf l.id > 0 Then
            l.EstadoFila = "U"
        End If
    End Sub

    ''' <summary>La línea vigente con ese código (del cliente, si se indica) en otra promoción que la dada; Nothing si no hay.</summary>
    Public Function getPromocionLineaActualByCodigo(codigo As String, entidad As entidad, promocionExcluida As promocion) As promocion_linea
        Dim excluida = If(promocionExcluida Is Nothing, 0, promocionExcluida.id)
        Dim hoy = FechaHoy
        Return promocion_linea.FillListWhere(Of promocion_linea)(getConn, "codigo = @p0 AND promocion_id <> @p1", codigo, excluida).
            Find(Function(l) Not l.Promocion.vDadaDeBaja AndAlso l.Promocion.fecha_inicio <= hoy AndAlso
                             (l.Promocion.fecha_fin <= #1/1/1900# OrElse l.Promocion.fecha_fin >= hoy) AndAlso
                             (entidad Is Nothing OrElse l.entidad_id = 0 OrElse l.entidad_id = entidad.id))
    End Function

    ''' <summary>Borra de la base la línea elegida (Promocion_linea).</summary>
    Public Sub EliminarPromocionLinea()
        Promocion_linea.Delete(getConn, gettrn)
    End Sub

    ''' <summary>
    ''' Controla que la promoción no supere el porcentaje máximo permitido (parámetro PORCENTAJE MAXIMO PROMOCION) del total.
    ''' tipo IMPORTE: promo es un importe sobre total; PORCENTAJE: promo ya es el porcentaje.
    ''' </summary>
    Public Function ControlarPorcentaje(total As Decimal, promo As Decimal, tipo As String) As Boolean
        Dim maximo = CDec(parametro.GetValor("PORCENTAJE MAXIMO PROMOCION", "100", "Porcentaje máximo de descuento que puede tener un comprobante."))
        Dim porcentaje = If(tipo = "IMPORTE", If(total = 0, 0D, Math.Abs(promo) * 100D / total), Math.Abs(promo))
        If porcentaje > maximo Then
            MessageBox.Show("La promoción (" & Math.Round(porcentaje, 2) & "%) supera el máximo permitido de " & maximo & "%.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Informa a la tienda web las líneas dadas de baja y las actualizadas (con la venta web activa). Devuelve los errores.
    ''' </summary>
    Public Function ActualizarSimpleCommerce(lstBaja As List(Of promocion_linea), Optional esCupon As Boolean = False, Optional esPedido As Boolean = False,
                                             Optional esFactura As Boolean = False, Optional lstActualizar As List(Of promocion_linea) = Nothing) As String
        Dim strErrores As String = ""
        If Not cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then Return strErrores
        For Each l In If(lstBaja, New List(Of promocion_linea))
            SimpleCommerce.Enviar("/api/promociones/baja", New With {l.id, l.codigo, l.producto_id}, strErrores)
        Next
        For Each l In If(lstActualizar, New List(Of promocion_linea))
            SimpleCommerce.Enviar("/api/promociones", New With {l.id, l.codigo, l.producto_id, l.tipo, l.descuento}, strErrores)
        Next
        Return strErrores
    End Function
End Class
