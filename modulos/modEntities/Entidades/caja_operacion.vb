Imports MySql.Data.MySqlClient

Partial Public Class caja_operacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property caja_id As Integer
    Public Property usuario_id As Integer
    Public Property sucursal_id As Integer
    Public Property apertura As Date
    ''' <summary>
    ''' A cierre left unset marks the operation as still open; FillAbierta checks it in the query
    ''' and vCerrada checks it in memory.
    ''' </summary>
    Public Property cierre As Date

    ''' <summary>La caja que abrió el usuario en la sucursal y todavía no cerró (vacía si no hay).</summary>
    Public Shared Function FillAbierta(usuario_id As Integer, sucursal_id As Integer, conn As MySqlConnection) As caja_operacion
        ' Picks the newest open row by apertura when several exist; with none, it returns a new
        ' empty caja_operacion instead of Nothing, so ClsVariablesSesion.Iniciar always gets an
        ' object.
        Return If(FillListWhere(Of caja_operacion)(conn, "usuario_id = @p0 AND sucursal_id = @p1 AND cierre IS NULL ORDER BY apertura DESC", usuario_id, sucursal_id).FirstOrDefault, New caja_operacion)
    End Function

    Public Property Caja As caja
        Get
            Return Ref(Of caja)(NameOf(caja_id))
        End Get
        Set(value As caja)
            SetRef(NameOf(caja_id), value)
        End Set
    End Property
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property
    ''' <summary>Si la operación de caja ya se cerró.</summary>
    Public ReadOnly Property vCerrada As Boolean
        Get
            ' Any cierre after 1/1/1900 counts as closed; the default Date value is below that
            ' limit, so an unfilled row reads as open.
            Return cierre > #1/1/1900#
        End Get
    End Property

End Class
