''' <summary>
''' Anticipos (señas) de un cliente: las líneas del servicio de seña que cobró en sus facturas de venta, menos lo que ya
''' usó (líneas negativas del mismo servicio), en orden de fecha.
''' </summary>
Partial Public Class ClsAnticipos
    Inherits ClsMain

    Public Property Cliente As cliente
    Public Property lst_FacturaLineaBlack As List(Of factura_linea)
    Public Property lst_FacturaLinea As New List(Of factura_linea)

    Public Sub New(sesion As ClsVariablesSesion)
        If sesion IsNot Nothing Then ClsVariablesSesion.Instancia = sesion
    End Sub

    ''' <summary>El servicio de seña: el de descripción SENIA, o el del parámetro SERVICIO SENA.</summary>
    Public Shared Function ServicioSenia() As servicio
        Dim s As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(r) r.descripcion = "SENIA")
        If s Is Nothing Then
            Dim id As String = parametro.GetValor("SERVICIO SENA", "1", "Servicio para tomar Señas", ClsEnumerados.Acceso.Oculto)
            s = ClsEnumerados.Instancia.lstServicio.Find(Function(r) IsNumeric(id) AndAlso r.id = CInt(id))
        End If
        Return If(s, New servicio)
    End Function

    ''' <summary>
    ''' Carga en lst_FacturaLinea los anticipos disponibles del cliente: conciliados o no según <paramref name="conciliado"/>
    ''' (Nothing = ambos), de las sucursales dadas (Nothing = todas), sin los de lst_FacturaLineaBlack.
    ''' </summary>
    Public Sub CargarAnticipos(conciliado As Boolean?, sucursales As List(Of sucursal))
        lst_FacturaLinea = New List(Of factura_linea)
        Dim senia As servicio = ServicioSenia()
        If Cliente Is Nothing OrElse Cliente.id = 0 OrElse senia.id = 0 Then Exit Sub

        Dim where As String = "servicio_id = @p0 AND factura_id IN (SELECT id FROM factura WHERE entidad_id = @p1 AND anulado = 0 AND tipo_factura = 'VENTA'"
        If conciliado.HasValue Then where &= " AND conciliado = " & If(conciliado.Value, "1", "0")
        where &= ") ORDER BY id"
        Dim lineas As List(Of factura_linea) = TablaDB.ClsEntidadAbstract.FillListWhere(Of factura_linea)(getConn, where, senia.id, Cliente.id)
        If sucursales IsNot Nothing Then lineas = lineas.FindAll(Function(fl) sucursales.Exists(Function(s) s.id = fl.Factura.sucursal_id))

        ' Lo usado se descuenta de los anticipos más viejos primero.
        Dim usado As Decimal = -lineas.Where(Function(fl) fl.precio < 0).Sum(Function(fl) fl.precio * fl.cantidad)
        For Each fl In lineas.Where(Function(x) x.precio > 0)
            Dim importe As Decimal = fl.precio * If(fl.cantidad = 0, 1, fl.cantidad)
            If usado >= importe Then
                usado -= importe
                Continue For
            End If
            If usado > 0 Then
                fl.precio = (importe - usado) / If(fl.cantidad = 0, 1, fl.cantidad)
                usado = 0
            End If
            If lst_FacturaLineaBlack Is Nothing OrElse Not lst_FacturaLineaBlack.Exists(Function(b) b.id = fl.id) Then lst_FacturaLinea.Add(fl)
        Next
    End Sub
End Class

Partial Public Class empresa
    ''' <summary>Las sucursales de la empresa.</summary>
    Public ReadOnly Property Sucursales As List(Of sucursal)
        Get
            Return TablaDB.ClsEntidadAbstract.FillListWhere(Of sucursal)(Nothing, "empresa_id = @p0 ORDER BY id", id)
        End Get
    End Property
End Class
