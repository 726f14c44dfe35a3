Imports MySql.Data.MySqlClient

Partial Public Class comision_devengada
    Inherits TablaDB.ClsEntidadAbstract

    Public Property comision_id As Integer
    Public Property Comision As comision
        Get
            ' Resolves the commission by comision_id. fecha, importe, proceso_id and usuario_id
            ' are plain values stored alongside it, with no reference resolved.
            Return Ref(Of comision)(NameOf(comision_id))
        End Get
        Set(value As comision)
            SetRef(NameOf(comision_id), value)
        End Set
    End Property
    Public Property fecha As Date
    Public Property importe As Decimal
    Public Property proceso_id As Integer
    Public Property usuario_id As Integer
End Class
