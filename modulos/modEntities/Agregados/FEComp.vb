Imports MySql.Data.MySqlClient

' Miembros de las entidades que usan las consultas de comprobantes electrónicos (modVentas).

Partial Public Class afip_tablas
    Public Property tabla As String
    Public Property descripcion As String

    ''' <summary>Los tipos de comprobante de venta de ARCA (tabla "COMPROBANTE").</summary>
    Public Shared Function GetListaTiposComprobanteVenta() As List(Of afip_tablas)
        Return FillListBy(Of afip_tablas)(ClsVariablesSesion.Instancia.getConn, "tabla", "COMPROBANTE")
    End Function
End Class

Partial Public Class entidad
    ''' <summary>La entidad de un proveedor por su CUIT o documento; sin proveedor, una entidad nueva (id 0).</summary>
    Public Shared Function FillByCuitDniProv(cuitODni As String) As entidad
        Dim lst = FillListWhere(Of entidad)(ClsVariablesSesion.Instancia.getConn, "(cuil = @p0 OR cuitOdni = @p0 OR nro_documento = @p0) AND id IN (SELECT entidad_id FROM proveedor) ORDER BY id", cuitODni)
        Return If(lst.FirstOrDefault, New entidad)
    End Function
End Class

Partial Public Class proveedor
    Public Shared Function FillListByEntidad(entidad_id As Integer, conn As MySqlConnection) As List(Of proveedor)
        Return FillListBy(Of proveedor)(conn, "entidad_id", entidad_id)
    End Function
End Class

Partial Public Class factura
    ''' <summary>Los comprobantes por número, fechas (sin fecha: todas), entidad, sucursal de la sesión o todas, clientes (sin proveedor) o proveedores, punto de venta, fiscal ("SI", "NO", "AMBOS", según el punto de venta) y anulados.</summary>
    Public Shared Function FillListByParameters(conn As MySqlConnection, nro_factura As String, desde As Date, hasta As Date, entidad_id As Integer, todasLasSucursales As Boolean, tipoEntidad As String,
                                                Optional pto_vta_id As Integer = 0, Optional fiscal As String = "AMBOS", Optional incluirAnulados As Boolean = True) As List(Of factura)
        Dim w As New List(Of String) From {"1 = 1"}
        If nro_factura <> "" Then w.Add("nro_factura = @p0")
        If desde > #1/1/1900# Then w.Add("fecha >= @p1")
        If hasta > #1/1/1900# Then w.Add("fecha < @p2")
        If entidad_id > 0 Then w.Add("entidad_id = @p3")
        If Not todasLasSucursales Then w.Add("sucursal_id = @p4")
        If tipoEntidad = "PROVEEDOR" Then w.Add("proveedor_id <> 0")
        If tipoEntidad = "CLIENTE" Then w.Add("proveedor_id = 0")
        If pto_vta_id > 0 Then w.Add("pto_vta_id = @p5")
        If fiscal = "SI" Then w.Add("pto_vta_id IN (SELECT id FROM pto_vta WHERE fiscal <> 0)")
        If fiscal = "NO" Then w.Add("pto_vta_id NOT IN (SELECT id FROM pto_vta WHERE fiscal <> 0)")
        If Not incluirAnulados Then w.Add("anulado = 0")
        Return FillListWhere(Of factura)(conn, String.Join(" AND ", w) & " ORDER BY fecha, id", nro_factura, desde, If(hasta > #1/1/1900# AndAlso hasta < Date.MaxValue.Date, hasta.Date.AddDays(1), hasta), entidad_id, ClsVariablesSesion.Instancia.Sucursal.id, pto_vta_id)
    End Function
End Class
