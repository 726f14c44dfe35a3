Imports modEntities
Imports modReportes

''' <summary>Órdenes de trabajo generadas desde un presupuesto: alta, aviso por SMS al cliente e impresión.</summary>
Public Class ClsServicios
    Inherits ClsMain

    ''' <summary>La última orden generada.</summary>
    Public Property Orden As orden

    Private _lst_Orden As List(Of orden)
    ''' <summary>Las órdenes a avisar; asignarle Nothing la deja vacía.</summary>
    Public Property lst_Orden As List(Of orden)
        Get
            If _lst_Orden Is Nothing Then _lst_Orden = New List(Of orden)
            Return _lst_Orden
        End Get
        Set(value As List(Of orden))
            _lst_Orden = value
        End Set
    End Property

    Private Presupuesto As presupuesto

    ''' <summary>Genera, en la transacción en curso, la orden de trabajo del presupuesto en estado PENDIENTE.</summary>
    Public Sub GenerarOrdenTrabajoDirecta(presupuesto As presupuesto)
        GenerarOrden(presupuesto, "PENDIENTE", ClsVariablesSesion.Instancia.Usuario)
    End Sub

    ''' <summary>Genera, en la transacción en curso, la orden del presupuesto ya SUPERVISADA por el usuario dado.</summary>
    Public Sub GenerarOrdenTrabajoDirectaYSupervisar(presupuesto As presupuesto, supervisor As usuario)
        GenerarOrden(presupuesto, "SUPERVISADA", supervisor)
    End Sub

    Private Sub GenerarOrden(p As presupuesto, estado As String, usuario As usuario)
        Presupuesto = p
        Dim ses = ClsVariablesSesion.Instancia
        Orden = New orden With {.cliente_id = p.entidad_id, .cliente_sucursal_id = p.cliente_sucursal_id, .vehiculo_id = p.vehiculo_id,
                                .sucursal_id = ses.Sucursal.id}
        Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT COALESCE(MAX(nro_orden), 0) + 1 FROM orden WHERE sucursal_id = @suc", getConn, gettrn)
            cmd.Parameters.AddWithValue("@suc", Orden.sucursal_id)
            Orden.nro_orden = CInt(cmd.ExecuteScalar)
        End Using
        Orden.id = Orden.Insert(getConn, gettrn)
        For Each pl In p.lstPresupuestoLinea.Where(Function(l) l.EstadoFila <> "D")
            If pl.trabajo_precio_id > 0 Then
                Call New orden_trabajo With {.orden_id = Orden.id, .presupuesto_linea_id = pl.id, .trabajo_precio_id = pl.trabajo_precio_id}.Insert(getConn, gettrn)
            ElseIf pl.producto_id > 0 Then
                Call New orden_producto_stk With {.orden_id = Orden.id, .presupuesto_linea_id = pl.id, .cantidad = pl.cantidad, .tipo = "PRODUCTO"}.Insert(getConn, gettrn)
            End If
            pl.vOrdenAdic = Orden.id
            pl.Update(getConn, gettrn)
        Next
        Call New orden_linea With {.orden_id = Orden.id, .estado = estado, .fechahora = FechaHora, .usuario_id = usuario.id, .sucursal_id = Orden.sucursal_id}.Insert(getConn, gettrn)
        Orden.lst_OrdenLinea = Nothing
        lst_Orden.Add(Orden)
    End Sub

    ''' <summary>Avisa por SMS a cada cliente que su orden quedó supervisada; informa los que no se pudieron enviar.</summary>
    Public Sub EnviarSMSOrdenSupervisada(ordenes As List(Of orden))
        Dim errores As New List(Of String)
        For Each o In ordenes
            Dim tel = o.Cliente.lst_Telefono.Select(Function(t) t.numero).FirstOrDefault(Function(n) Not String.IsNullOrWhiteSpace(n))
            Dim msjError As String = ""
            If tel Is Nothing Then
                errores.Add($"O.T. {o.nro_orden}: el cliente no tiene teléfono")
            ElseIf Not modComunicacion.ClsMensajeTexto.EnviarSMS(tel, $"Su orden de trabajo Nro {o.nro_orden} fue supervisada.", msjError) Then
                errores.Add($"O.T. {o.nro_orden}: {msjError}")
            End If
        Next
        If errores.Count > 0 Then MessageBox.Show("No se enviaron los SMS:" & vbCrLf & String.Join(vbCrLf, errores), "SMS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>Muestra la orden de trabajo del equipo en el visor, en el MDI del formulario.</summary>
    Public Sub ImprimirOrdenEquipo(frmSender As Form)
        Dim frm As New FrmConsultaReports
        frm.MdiParent = frmSender.MdiParent
        frm.ReportViewer1.Report = Reporte("ORDEN DE TRABAJO - EQUIPO", True)
        frm.ReportViewer1.RefreshReport()
        frm.Show()
    End Sub

    ''' <summary>
    ''' Imprime la última orden: la de trabajo (<paramref name="ordenTrabajo"/>) o la ágil, directo a la impresora o en el
    ''' visor.
    ''' </summary>
    Public Sub ImprimirOrdenNortario(reimprimiendo As Boolean, ordenTrabajo As Boolean, Optional imprimirDirecto As Boolean = False)
        Dim rpt = Reporte(If(reimprimiendo, "REIMPRESIÓN ", "") & If(ordenTrabajo, "ORDEN DE TRABAJO", "ORDEN ÁGIL"), ordenTrabajo)
        If imprimirDirecto Then
            ClsReportes.ImprimirDirecto(rpt, "")
        Else
            Dim frm As New FrmConsultaReports
            frm.ReportViewer1.Report = rpt
            frm.ReportViewer1.RefreshReport()
            frm.Show()
        End If
    End Sub

    Private Function Reporte(titulo As String, conTrabajos As Boolean) As rptOrdenTrabajo
        Dim rpt As New rptOrdenTrabajo
        rpt.CargarDatos(Orden, Presupuesto, titulo, conTrabajos)
        Return rpt
    End Function
End Class

''' <summary>La orden de trabajo: número, cliente, estado y las líneas del presupuesto que la originó.</summary>
Public Class rptOrdenTrabajo
    Inherits ReporteBase

    Public Sub CargarDatos(o As orden, p As presupuesto, titulo As String, conTrabajos As Boolean)
        DocumentName = $"{titulo} {o.nro_orden}"
        Parametro("Fecha", ClsMain.FechaHora)
        Parametro("Cliente", o.Cliente.ApeyNom)
        Parametro("Estado", o.v_Estado)
        If p IsNot Nothing Then Parametro("Presupuesto", p.nro_presupuesto)
        Dim lineas = If(p Is Nothing, New List(Of presupuesto_linea), p.lstPresupuestoLinea.Where(Function(l) conTrabajos OrElse l.producto_id > 0).ToList)
        Filas({"Descripción", "Cantidad"}, lineas.Select(Function(l) New Object() {l.descripcion, l.cantidad}))
    End Sub
End Class
