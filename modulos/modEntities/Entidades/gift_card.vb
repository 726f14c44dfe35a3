Imports MySql.Data.MySqlClient

Partial Public Class gift_card
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Twelve digits when issued by Emitir, from two random numbers between 100000 and 999998
    ''' joined together; 123456 and 654321 give 123456654321.
    ''' </summary>
    Public Property codigo As String
    ''' <summary>
    ''' The values set here are ACTIVA, CONSUMIDA and ANULADA, and Consumir only acts on an ACTIVA
    ''' card.
    ''' </summary>
    Public Property estado As String
    Public Property fechahora As Date
    Public Property importe_inicial As Decimal
    Public Property saldo As Decimal
    Public Function FillBygift_card(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public Property factura_linea_id As Integer

    ''' <summary>Las gift cards emitidas por la línea de factura.</summary>
    Public Shared Function FillListByFacturaLinea(factura_linea_id As Integer, conn As MySqlConnection) As List(Of gift_card)
        Return FillListBy(Of gift_card)(conn, "factura_linea_id", factura_linea_id)
    End Function

    ''' <summary>Cuántas gift cards emitió la línea de factura.</summary>
    Public Shared Function CantidadEmitidasPorLinea(factura_linea_id As Integer, conn As MySqlConnection, trn As MySqlTransaction) As Integer
        ' MySQL returns COUNT as a 64-bit number, which CInt narrows; the result is 0 when the
        ' line issued none.
        Using cmd = Comando("SELECT COUNT(*) FROM gift_card WHERE factura_linea_id = @p0", conn, trn, {factura_linea_id})
            Return CInt(cmd.ExecuteScalar)
        End Using
    End Function

    ''' <summary>Emite una gift card ACTIVA por el importe, con un código nuevo, para la línea de factura.</summary>
    Public Shared Function Emitir(importe As Decimal, factura_linea_id As Integer, proceso_id As Integer, fecha As Date, conn As MySqlConnection, trn As MySqlTransaction) As gift_card
        ' saldo starts equal to importe_inicial; they drift apart only through Consumir, Revertir
        ' or Anular.
        Dim gc As New gift_card With {.importe_inicial = importe, .saldo = importe, .estado = "ACTIVA", .fechahora = fecha, .factura_linea_id = factura_linea_id}
        Dim rnd As New Random
        ' Draws codes until none matches a row visible in this transaction, and only then inserts
        ' the card.
        Do
            gc.codigo = rnd.Next(100000, 999999).ToString & rnd.Next(100000, 999999).ToString
            Using cmd = Comando("SELECT COUNT(*) FROM gift_card WHERE codigo = @p0", conn, trn, {gc.codigo})
                If CInt(cmd.ExecuteScalar) = 0 Then Exit Do
            End Using
        Loop
        gc.Insert(conn, trn)
        gc.Registrar("EMISION", importe, proceso_id, "Línea de factura " & factura_linea_id, conn, trn)
        Return gc
    End Function

    ''' <summary>Descuenta el importe del saldo si la tarjeta está activa y le alcanza; False si no.</summary>
    Public Function Consumir(importe As Decimal, proceso_id As Integer, pago_id As Integer, fecha As Date, conn As MySqlConnection, trn As MySqlTransaction) As Boolean
        ' The WHERE makes the check and the debit a single statement, so no row changes unless the
        ' card is ACTIVA with saldo >= importe. MySQL applies the SET list left to right, so IF
        ' sees the reduced saldo: saldo 50 and importe 50 leave 0 and CONSUMIDA, while importe 30
        ' leaves 20 and ACTIVA.
        Using cmd = Comando("UPDATE gift_card SET saldo = saldo - @p0, estado = IF(saldo = 0, 'CONSUMIDA', estado) WHERE id = @p1 AND estado = 'ACTIVA' AND saldo >= @p0", conn, trn, {importe, id})
            ' On refusal nothing is logged and the object is left as it was.
            If cmd.ExecuteNonQuery = 0 Then Return False
        End Using
        ' Mirrors the row change on this object, so callers see the new saldo and estado without
        ' reloading.
        saldo -= importe
        If saldo = 0 Then estado = "CONSUMIDA"
        Registrar("CONSUMO", importe, proceso_id, "Pago " & pago_id, conn, trn)
        Return True
    End Function

    ''' <summary>Devuelve el importe al saldo (la tarjeta consumida vuelve a quedar activa).</summary>
    Public Sub Revertir(importe As Decimal, proceso_id As Integer, motivo As String, fecha As Date, conn As MySqlConnection, trn As MySqlTransaction)
        ' There is no state condition: only CONSUMIDA turns back to ACTIVA, and an ANULADA card
        ' gets the amount added but stays ANULADA.
        Using cmd = Comando("UPDATE gift_card SET saldo = saldo + @p0, estado = IF(estado = 'CONSUMIDA', 'ACTIVA', estado) WHERE id = @p1", conn, trn, {importe, id})
            cmd.ExecuteNonQuery()
        End Using
        saldo += importe
        If estado = "CONSUMIDA" Then estado = "ACTIVA"
        Registrar("REVERSION", importe, proceso_id, motivo, conn, trn)
    End Sub

    ''' <summary>Anula la tarjeta: su saldo se pierde.</summary>
    Public Sub Anular(motivo As String, fecha As Date, conn As MySqlConnection, trn As MySqlTransaction)
        ' Read before zeroing so the log records the amount lost; proceso 0 leaves the proceso
        ' part out of the text.
        Dim perdido = saldo
        Using cmd = Comando("UPDATE gift_card SET saldo = 0, estado = 'ANULADA' WHERE id = @p0", conn, trn, {id})
            cmd.ExecuteNonQuery()
        End Using
        saldo = 0
        estado = "ANULADA"
        Registrar("ANULACION", perdido, 0, motivo, conn, trn)
    End Sub

    Private Sub Registrar(operacion As String, importe As Decimal, proceso_id As Integer, detalle As String, conn As MySqlConnection, trn As MySqlTransaction)
        ' The text reads like "Gift card 123456654321: CONSUMO de 25.00 (proceso 7). Pago 3", and
        ' its decimal separator follows the current culture.
        Call New log("GIFT CARD " & operacion, "gift_card", id, "Gift card " & codigo & ": " & operacion & " de " & importe.ToString("0.00") &
                     If(proceso_id > 0, " (proceso " & proceso_id & ")", "") & ". " & detalle).Insert(conn, trn)
    End Sub

End Class
