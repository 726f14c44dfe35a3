Imports MySql.Data.MySqlClient

Partial Public Class movimiento
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Reads through Ref and writes through SetRef on producto_stk_id, the same key that
    ''' IncrementarSegundos groups movements by.
    ''' </summary>
    Public Property Producto_stk As producto_stk
        Get
            Return Ref(Of producto_stk)(NameOf(producto_stk_id))
        End Get
        Set(value As producto_stk)
            SetRef(NameOf(producto_stk_id), value)
        End Set
    End Property
    Public Property deposito_id As Integer
    Public Property factura_id As Integer
    Public Property fechahora As Date
    Public Property movimiento_estado_id As Integer
    Public Property prefactura_id As Integer
    Public Property producto_stk_id As Integer
    Public Property propio As Boolean
    Public Property usuario_id As Integer
    ''' <summary>Guardado el movimiento, le suma segundos a su fecha y hora hasta que quede después de los demás de la misma unidad, para que sea el último.</summary>
    Public Sub IncrementarSegundos(conn As MySqlConnection, trn As MySqlTransaction)
        ' Call only after the row is saved, because the query excludes this id and the method ends
        ' in Update.
        Using cmd = Comando("SELECT MAX(fechahora) FROM movimiento WHERE producto_stk_id = @p0 AND id <> @p1", conn, trn, {producto_stk_id, id})
            Dim o = cmd.ExecuteScalar
            ' When no other movement of the unit exists, MAX gives NULL, nothing changes and
            ' Update is skipped.
            If o Is Nothing OrElse TypeOf o Is DBNull Then Return
            Dim maxFecha = CDate(o)
            ' A time already later than every other is kept as it is. An equal time does not count
            ' as later, so 10:00:00 against a max of 10:00:00 becomes 10:00:01.
            If fechahora > maxFecha Then Return
            fechahora = maxFecha.AddSeconds(1)
        End Using
        Update(conn, trn)
    End Sub

    Public Property Deposito As deposito
        Get
            Return Ref(Of deposito)(NameOf(deposito_id))
        End Get
        Set(value As deposito)
            SetRef(NameOf(deposito_id), value)
        End Set
    End Property

End Class
