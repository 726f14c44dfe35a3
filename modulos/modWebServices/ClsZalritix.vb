Imports modEntities
Imports modWebServices.ent_zalritix

''' <summary>Órdenes de la tienda web: búsqueda, alta de sus clientes y direcciones, y aviso de las facturadas.</summary>
Public Class ClsZalritix

    ''' <summary>Estado que la tienda da a una orden ya facturada.</summary>
    Public Const ESTADO_FACTURADA As String = "40"
    ''' <summary>Los estados de orden de la tienda, por código.</summary>
    Public Shared ReadOnly Estados As New Dictionary(Of String, String) From {
        {"20", "PAGO PENDIENTE"}, {"30", "PAGO RECIBIDO"}, {ESTADO_FACTURADA, "FACTURADA"}}

    ''' <summary>Mensajes de la orden en curso (van en el mail al administrador si falla).</summary>
    Protected Shared strMjeLocal As String = ""
    ''' <summary>Mensajes de todo el proceso (van al archivo de log).</summary>
    Protected Shared strMensajes As String = ""

    Public Property lstOrder As New List(Of order)
    ''' <summary>La orden elegida en la pantalla.</summary>
    Public Property Order As order

    Public Sub BuscarOrders(estado As String, desde As Date, hasta As Date)
        lstOrder = api_zalritix.getOrders(estado, desde, hasta)
    End Sub

    Protected Shared Sub EscribirLinea(texto As String)
        strMensajes &= texto & vbCrLf
        strMjeLocal &= texto & vbCrLf
        Console.WriteLine(texto)
    End Sub

    ''' <summary>Toma la sucursal (y su empresa) para la sesión.</summary>
    Protected Shared Sub SetearVariablesSesion(suc As sucursal)
        ClsVariablesSesion.Instancia.Sucursal = suc
        ClsVariablesSesion.Instancia.Empresa = suc.Empresa
    End Sub

    ''' <summary>Marca la orden como facturada en la tienda, con el número del comprobante.</summary>
    Public Shared Sub CambiarEstadoOrderFacturada(ord As order, fac As factura)
        api_zalritix.setOrderStatus(ord.Id, ESTADO_FACTURADA, fac.v_PrefijoTipoNro)
        ord.orderStatus = ESTADO_FACTURADA
        ord.invoiceNumber = fac.v_PrefijoTipoNro
    End Sub

    ''' <summary>Manda el mensaje al mail del parámetro "MAIL ADMINISTRADOR"; si no se puede, lo deja en el log.</summary>
    Public Shared Sub EnviarMailAdministrador(mensaje As String, asunto As String)
        Dim para = parametro.GetValor("MAIL ADMINISTRADOR", "", "Mail del administrador que recibe los errores de la facturación web.", ClsEnumerados.Acceso.Administrador, "WEB")
        Dim msjError = ""
        If Not modComunicacion.ClsMail.Enviar(para, asunto, mensaje, Nothing, msjError) Then EscribirLinea(msjError)
    End Sub

    ''' <summary>Guarda en la factura el ticket del pago Mobbex de su orden web. Un error sólo se anota.</summary>
    Public Shared Sub ObtenerDatosMobbex(fac As factura)
        Try
            If Val(fac.vIdWebAdic) <= 0 Then Exit Sub
            Dim ticket = api_zalritix.getOrder(CInt(Val(fac.vIdWebAdic))).datosAdicionales.jsonMobbex.data.Find(Function(x) x.key = "ticketNo")
            If ticket Is Nothing Then Exit Sub
            fac.setAdicional("mobbex_ticket", ticket.value)
            fac.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
        Catch ex As Exception
            EscribirLinea($"(x) No se pudieron obtener los datos de Mobbex de la orden {fac.vIdWebAdic}: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' El cliente del usuario web: el que tiene su id web, o uno nuevo con sus datos, guardado en la transacción
    ''' de la sesión. Lo que hace queda en mensajes.
    ''' </summary>
    Public Shared Function ImportarCliente(u As User, ByRef mensajes As String, desde As Date, hasta As Date) As cliente
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli = cliente.FillListByIdWeb(u.Id, conn).FirstOrDefault
        If cli IsNot Nothing Then
            mensajes &= $"Cliente existente: {cli.ApeyNom} (id {cli.id})." & vbCrLf
            Return cli
        End If
        cli = New cliente With {.apellido = u.lastName, .nombre = u.firstName, .ApeyNom = $"{u.lastName} {u.firstName}".Trim, .nro_documento = CLng(Val(u.documentNumber)), .id_web = CInt(u.Id)}
        cli.Insert(conn, ClsVariablesSesion.Instancia.getTrnActiva)
        If Not String.IsNullOrWhiteSpace(u.email) Then
            Dim m As New mail With {.entidad_id = cli.id, .cliente_id = cli.id, .mail = u.email}
            m.Insert(conn, ClsVariablesSesion.Instancia.getTrnActiva)
        End If
        mensajes &= $"Se creó el cliente {cli.ApeyNom} (id {cli.id}) del usuario web {u.Id}." & vbCrLf
        Return cli
    End Function

    ''' <summary>La dirección del cliente con el id web de la dirección de la orden; si no existe, se crea en su localidad.</summary>
    Public Shared Function ObtenerCrearClienteSucursal(cli As cliente, dir As address) As cliente_sucursal
        If dir Is Nothing Then Return Nothing
        Dim loc = localidad.FillListAll(Of localidad)(ClsVariablesSesion.Instancia.getConn).Find(Function(l) l.vIdWebAdic = dir.districtId)
        If loc Is Nothing Then
            EscribirLinea($"No hay una localidad con id web {dir.districtId} ({dir.districtName}).")
            Return Nothing
        End If
        Dim cs As New cliente_sucursal With {.cliente_id = cli.id, .direccion = dir.street, .localidad_id = loc.id, .vIdWebAdic = dir.userAddressId}
        cs.setAdicional("latitud", dir.latitud)
        cs.setAdicional("longitud", dir.longitud)
        cs.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
        cli.lst_Cliente_sucursal.Add(cs)
        Return cs
    End Function
End Class
