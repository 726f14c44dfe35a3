Imports MySql.Data.MySqlClient

Partial Public Class rubro
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cuenta_id As Integer
    ''' <summary>
    ''' Resolved and assigned through the cuenta_id key.
    ''' </summary>
    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
    Public Property DescripcionModif As String
    Public Property descripcion As String
    ''' <summary>
    ''' The photos keyed by rubro_id. The setter passes the list to SetCache.
    ''' </summary>
    Public Property lstFoto As List(Of foto)
        Get
            Return RefList(Of foto)("rubro_id")
        End Get
        Set(value As List(Of foto))
            SetCache(value)
        End Set
    End Property
    Public Property rubro_padre_id As Integer
    ''' <summary>
    ''' Kept as an adicional. Val turns missing or non-numeric text into 0.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vModificarDescripcionAdic As Decimal
        Get
            Return CDec(Val(getAdicional("modificar_descripcion")))
        End Get
        Set(value As Decimal)
            setAdicional("modificar_descripcion", value)
        End Set
    End Property
    ''' <summary>
    ''' Kept as an adicional. Val turns missing or non-numeric text into 0.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vModificarPrecioAdic As Decimal
        Get
            Return CDec(Val(getAdicional("modificar_precio")))
        End Get
        Set(value As Decimal)
            setAdicional("modificar_precio", value)
        End Set
    End Property
    ''' <summary>
    ''' Delegates to Fill with the given id and connection, and returns Fill's result.
    ''' </summary>
    Public Function FillByrubro(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>
    ''' Keeps the list's order and any duplicates. lst must not be Nothing, because Select would
    ''' throw.
    ''' </summary>
    Public Shared Function GetListaIdRubros(lst As List(Of rubro)) As List(Of Integer)
        Return lst.Select(Function(r) r.id).ToList
    End Function
End Class
