Imports MySql.Data.MySqlClient

' Miembros de las entidades que usan los clientes (modEntidad) y sus cuentas (modCuentas).

Partial Public Class relacion
    Inherits TablaDB.ClsEntidadAbstract
    Public Property Entidad_destino As entidad
        Get
            Return Ref(Of entidad)("entidad_id_Destino")
        End Get
        Set(value As entidad)
            SetRef("entidad_id_Destino", value)
        End Set
    End Property
    Public Property entidad_id_Destino As Integer
End Class

Partial Public Class localidad
    Inherits TablaDB.ClsEntidadAbstract
End Class

Partial Public Class entidad
    Public Property fecha_alta As Date
    Public Property nro_documento As Long
End Class

Partial Public Class cliente
End Class

Partial Public Class cliente_sucursal
    Public Property descripcion As String
    Public Property fecha_alta As Date
End Class

Partial Public Class proveedor
    Public Property razon_social As String
End Class

Partial Public Class localidad
End Class
