Imports MySql.Data.MySqlClient

Partial Public Class orden_entrega
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Stored as a plain integer column; unlike entidad_id, sucursal_id and usuario_id, it has no
    ''' matching reference property.
    ''' </summary>
    Public Property presupuesto_id As Integer
    ''' <summary>
    ''' Entidad, Sucursal and Usuario read and write through Ref and SetRef, keyed by NameOf of
    ''' their id property. Renaming an id property therefore carries the key along with it.
    ''' </summary>
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property Sucursal As sucursal
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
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
    Public Property anulada As Date
    Public Property cerrada As Boolean
    Public Property cliente_sucursal_id As Integer
    Public Property entidad_id As Integer
    Public Property estado As String
    Public Property fecha_entrega As Date
    Public Property fechahora As Date
    Public Property horario As Date
    Public Property log_cambios As String
    ''' <summary>
    ''' The child lines are looked up by the literal column name "orden_entrega_id", which the
    ''' compiler does not check against orden_entrega_linea.Orden_entrega_id. The setter hands the
    ''' list to SetCache rather than setting any key.
    ''' </summary>
    Public Property lstOrdenEntregaLinea As List(Of orden_entrega_linea)
        Get
            Return RefList(Of orden_entrega_linea)("orden_entrega_id")
        End Get
        Set(value As List(Of orden_entrega_linea))
            SetCache(value)
        End Set
    End Property
    Public Property nro_factura As String
    Public Property nro_orden As String
    Public Property observacion As String
    Public Property retira_orden As String
    Public Property sucursal_id As Integer
    Public Property tipo As String
    Public Property usuario_id As Integer
    <TablaDB.NoColumna>
    Public Property vHoraHastaAdic As Date
        Get
            ' An empty stored value maps to Date.MinValue. Any other text goes through CDate,
            ' which throws InvalidCastException on text that is not a date.
            Return If(getAdicional("hora_hasta") = "", Date.MinValue, CDate(getAdicional("hora_hasta")))
        End Get
        Set(value As Date)
            setAdicional("hora_hasta", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vPieAdic As String
        Get
            Return getAdicional("pie")
        End Get
        Set(value As String)
            setAdicional("pie", value)
        End Set
    End Property
    Public Function FillByorden_entrega(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public ReadOnly Property vEstaAnulada As Boolean
        Get
            ' Annulment is a date rather than a flag. Only an anulada later than the literal
            ' cutoff counts, so the default Date.MinValue and the cutoff itself read as not
            ' annulled.
            Return anulada > #1/1/1900#
        End Get
    End Property
End Class
