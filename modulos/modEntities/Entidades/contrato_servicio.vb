Imports MySql.Data.MySqlClient

Partial Public Class contrato_servicio
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The promotion line and service references resolve from promocion_linea_id and servicio_id.
    ''' </summary>
    Public Property Promocion_linea As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_id), value)
        End Set
    End Property
    Public Property Servicio As servicio
        Get
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
    Public Property bonificacion As Decimal
    Public Property cantidad As Decimal
    ''' <summary>
    ''' contrato.lstContratoServicio and contrato.CargarRelaciones both group services by this
    ''' column.
    ''' </summary>
    Public Property contrato_id As Integer
    Public Property descripcion As String
    Public Property dias_carencia As Integer
    Public Property fecha_alta As Date
    Public Property importe As Decimal
    Public Property iva As Decimal
    Public Property moneda_id As Integer
    Public Property promocion_linea_id As Integer
    Public Property servicio_id As Integer

    ''' <summary>El precio unitario del servicio en el contrato.</summary>
    Public ReadOnly Property vImporte As Decimal
        Get
            ' Returns importe unchanged.
            Return importe
        End Get
    End Property

    ''' <summary>Importe menos bonificación, por cantidad (como suma vTotalImporteContrato).</summary>
    Public ReadOnly Property vSubtotal As Decimal
        Get
            ' The bonus is taken off each unit before the result is multiplied by the quantity.
            ' Example: importe 100, bonificacion 10 and cantidad 3 give (100 - 10) * 3 = 270.
            Return (importe - bonificacion) * cantidad
        End Get
    End Property
End Class
