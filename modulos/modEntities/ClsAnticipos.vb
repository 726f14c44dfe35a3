Imports MySql.Data.MySqlClient

''' <summary>Los anticipos (señas) de un cliente: las líneas de sus facturas no anuladas con un servicio de seña.</summary>
Public Class ClsAnticipos
    Private ReadOnly _sesion As ClsVariablesSesion

    Public Property Cliente As cliente
    ''' <summary>Las líneas de anticipo cargadas.</summary>
    Public Property lst_FacturaLinea As New List(Of factura_linea)
    ''' <summary>Líneas que no se cargan (ya elegidas).</summary>
    Public Property lst_FacturaLineaBlack As List(Of factura_linea)

    Public Sub New(sesion As ClsVariablesSesion)
        _sesion = sesion
    End Sub

    ''' <summary>
    ''' Carga en lst_FacturaLinea las líneas de seña de las facturas no anuladas del cliente, de facturas conciliadas o no (Nothing: ambas),
    ''' en las sucursales dadas (Nothing o vacía: todas), menos las de lst_FacturaLineaBlack.
    ''' </summary>
    Public Sub CargarAnticipos(conciliado As Boolean?, sucursales As List(Of sucursal))
        lst_FacturaLinea = New List(Of factura_linea)
        If Cliente Is Nothing OrElse Cliente.id = 0 Then Return
        Dim servicios = ClsEnumerados.Instancia.lstServicio.Where(Function(s) s.vEsTipo("SENIA") OrElse String.Equals(s.descripcion, "SENIA", StringComparison.OrdinalIgnoreCase)).Select(Function(s) s.id).ToList
        If servicios.Count = 0 Then Return
        Dim sucs = If(sucursales, New List(Of sucursal)).Select(Function(s) s.id).ToList
        Dim conn = If(_sesion, ClsVariablesSesion.Instancia).getConn
        Dim negro = If(lst_FacturaLineaBlack, New List(Of factura_linea)).Select(Function(l) l.id).ToList
        negro.Add(0)
        lst_FacturaLinea = TablaDB.ClsEntidadAbstract.FillListWhere(Of factura_linea)(conn,
            "servicio_id IN (@p0) AND id NOT IN (@p1) AND factura_id IN (SELECT f.id FROM factura f WHERE f.entidad_id = @p2 AND f.anulado = 0 AND (@p3 < 0 OR f.conciliado = @p3)" &
            If(sucs.Count = 0, "", " AND f.sucursal_id IN (@p4)") & ") ORDER BY id",
            servicios, negro, Cliente.id, If(conciliado.HasValue, If(conciliado.Value, 1, 0), -1), If(sucs.Count = 0, New List(Of Integer) From {0}, sucs))
        ' Cada anticipo lleva el asiento de su seña: el haber en la cuenta del servicio, lo que se puede utilizar.
        For Each fl In lst_FacturaLinea.Where(Function(x) x.Factura.proceso_id > 0)
            Dim ld = fl.Factura.Proceso.lst_libro_diario.Find(Function(x) x.cuenta_id = fl.Servicio.cuenta_id AndAlso x.haber > 0)
            If ld IsNot Nothing Then fl.v_LibroDiario = ld
        Next
    End Sub
End Class
