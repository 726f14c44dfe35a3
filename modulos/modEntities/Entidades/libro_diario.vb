Imports MySql.Data.MySqlClient

Partial Public Class libro_diario
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cheque_movimiento_id As Integer
    Public Property ChequeMovimiento As cheque_movimiento
        Get
            Return Ref(Of cheque_movimiento)(NameOf(cheque_movimiento_id))
        End Get
        Set(value As cheque_movimiento)
            SetRef(NameOf(cheque_movimiento_id), value)
        End Set
    End Property
    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property Libro_Iva_Linea As Decimal
    Public Property comprobante As String
    Public Property conciliado As Boolean
    Public Property cuenta_id As Integer
    Public Property cuota As Integer
    Public Property cuotas As Integer
    Public Property debe As Decimal
    Public Property entidad_id As Integer
    Public Property group_concat_id As Integer
    Public Property haber As Decimal
    Public Property moneda_id As Integer
    Public Property proceso_id As Integer
    Public Property sucursal_id As Integer
    Public Property vencimiento As Date
    Public Property Banco_Conciliacion As String
    Public Property Moneda As moneda
        Get
            Return Ref(Of moneda)(NameOf(moneda_id))
        End Get
        Set(value As moneda)
            SetRef(NameOf(moneda_id), value)
        End Set
    End Property
    Public Property movimiento_tipo_id As Integer
    ''' <summary>Los asientos del proceso, en su orden.</summary>
    Public Shared Function FillListByProceso(proceso_id As Integer, conn As MySqlConnection) As List(Of libro_diario)
        Return FillListBy(Of libro_diario)(conn, "proceso_id", proceso_id)
    End Function

    Public Property fecha As Date

    Public Shared Function FillListByProcesoIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of libro_diario)
        Return FillListBy(Of libro_diario)(conn, "proceso_id", ids)
    End Function

End Class
