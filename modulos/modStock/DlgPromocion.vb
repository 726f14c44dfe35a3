Imports modEntities

''' <summary>
''' Elige un descuento o recargo: las líneas de las promociones vigentes aplicables al comprobante, generales o del cliente.
''' Tag: la promocion_linea elegida.
''' </summary>
Public Class DlgPromocion
    Inherits DlgBuscar

    ''' <summary>
    ''' Which kind of voucher the lines must apply to; empty accepts any line.
    ''' </summary>
    Private ReadOnly _aplicable As String
    Private ReadOnly _entidad As entidad

    Public Sub New(aplicable As String, descuentoActual As Decimal, importe As Decimal, promocionLinea As promocion_linea, descuento As Boolean,
                   recargo As Boolean, producto As producto, servicio As servicio, entidad As entidad, marca As marca, soloVigentes As Boolean,
                   rubro As rubro, lista_precio As lista_precio, soloCupones As Boolean)
        ' Only descuento gives "Descuentos", only recargo gives "Recargos", and both or neither
        ' give "Promociones".
        Text = If(descuento AndAlso Not recargo, "Descuentos", If(recargo AndAlso Not descuento, "Recargos", "Promociones"))
        _aplicable = aplicable
        _entidad = entidad
    End Sub

    Public Sub New(entidad As entidad, importe As Decimal, sesion As ClsVariablesSesion, aplicable As String)
        Text = "Promociones"
        _aplicable = aplicable
        _entidad = entidad
    End Sub

    Protected Overrides Function Buscar(texto As String) As List(Of KeyValuePair(Of Object, Object))
        Dim cls As New ClsPromocion
        Dim lineas As New List(Of promocion_linea)
        ' Promotions current as of today whose text matches, with every other search option fixed.
        For Each p In cls.FindPromocionesActuales(texto, ClsMain.FechaHoy, False, False, False, 0, False, "")
            ' A line is kept when its aplicable matches the dialog's, where an empty value on
            ' either side counts as a match, and when it is general (entidad_id 0) or belongs to
            ' this client. A line for another client is left out, and so is every client-specific
            ' line when no client was given.
            lineas.AddRange(p.lstPromocionLinea.FindAll(Function(l) (String.IsNullOrEmpty(_aplicable) OrElse String.IsNullOrEmpty(l.aplicable) OrElse l.aplicable = _aplicable) AndAlso
                                                               (l.entidad_id = 0 OrElse (_entidad IsNot Nothing AndAlso l.entidad_id = _entidad.id))))
        Next
        ' The promocion_linea is returned, and the grid shows its promotion's description with the
        ' line's own fields.
        Return lineas.Select(Function(l) New KeyValuePair(Of Object, Object)(l, New With {.Promocion = l.Promocion.descripcion, l.descripcion, l.tipo, l.descuento})).ToList
    End Function
End Class
