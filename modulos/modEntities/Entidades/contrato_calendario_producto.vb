Imports MySql.Data.MySqlClient

Partial Public Class contrato_calendario_producto
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The contract the row belongs to, stored as a plain id with no reference property.
    ''' </summary>
    Public Property contrato_id As Integer
    Public Property calendario_producto_id As Integer
    Public Property orden_produccion_linea_id As Integer
    Public Property cantidad As Decimal

    ''' <summary>
    ''' Resolved from calendario_producto_id. NameOf keeps the key string tied to the property, so
    ''' renaming the property also renames the key.
    ''' </summary>
    Public Property Calendario_producto As calendario_producto
        Get
            Return Ref(Of calendario_producto)(NameOf(calendario_producto_id))
        End Get
        Set(value As calendario_producto)
            SetRef(NameOf(calendario_producto_id), value)
        End Set
    End Property

End Class
