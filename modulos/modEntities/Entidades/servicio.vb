Imports MySql.Data.MySqlClient

Partial Public Class servicio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
    Public Property aplicable As String
    Public Property cuenta_id As Integer
    Public Property descripcion As String
    Public Property detalle As String
    Public Property importe As Decimal
    Public Property iva As Decimal
    Public Property observacion As String
    Public Property tipo As String
    <TablaDB.NoColumna>
    Public Property vCategoriaProvAdic As proveedor_categoria
        Get
            Dim c As New proveedor_categoria
            c.Fill(vCategoriaProvIdAdic, ClsVariablesSesion.Instancia.getConn)
            Return c
        End Get
        Set(value As proveedor_categoria)
            vCategoriaProvIdAdic = If(value Is Nothing, 0, value.id)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vCategoriaProvIdAdic As Integer
        Get
            Return CInt(Val(getAdicional("categoria_prov_id")))
        End Get
        Set(value As Integer)
            setAdicional("categoria_prov_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vDiasCarenciaAdic As Integer
        Get
            Return CInt(Val(getAdicional("dias_carencia")))
        End Get
        Set(value As Integer)
            setAdicional("dias_carencia", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vListaPrecioAdic As Decimal
        Get
            Return CDec(Val(getAdicional("lista_precio")))
        End Get
        Set(value As Decimal)
            setAdicional("lista_precio", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vPorcentajeAdic As Decimal
        Get
            Return CDec(Val(getAdicional("porcentaje")))
        End Get
        Set(value As Decimal)
            setAdicional("porcentaje", value)
        End Set
    End Property
    Public Property tipo_credeb As String
    <TablaDB.NoColumna>
    Public Property vTipoIvaAdic As String
        Get
            Return getAdicional("tipo_iva")
        End Get
        Set(value As String)
            setAdicional("tipo_iva", value)
        End Set
    End Property
    Public Function FillByservicio(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>Si el servicio es del tipo dado (el tipo puede listar varios separados por |).</summary>
    Public Function vEsTipo(t As String) As Boolean
        Return If(tipo, "").Split("|"c).Any(Function(x) String.Equals(x.Trim, t, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function get_vEsTipo(t As String) As Boolean
        Return vEsTipo(t)
    End Function

End Class
