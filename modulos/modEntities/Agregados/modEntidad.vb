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
    Public Property entidad_id As Integer
    Public Property entidad_id_Destino As Integer
    Public Property relacion As String
End Class

Partial Public Class localidad
    Inherits TablaDB.ClsEntidadAbstract
End Class

Partial Public Class entidad
    Public Property apellido As String
    Public Property baja As Boolean
    Public Property cuil As String
    Public Property domicilio As String
    Public Property fecha_alta As Date
    Public Property iva As String
    Public Property lst_Relacion As List(Of relacion)
        Get
            Return RefList(Of relacion)("entidad_id")
        End Get
        Set(value As List(Of relacion))
            SetCache(value)
        End Set
    End Property
    Public Property nombre As String
    Public Property nro_documento As Long
End Class

Partial Public Class cliente
    Public Property lst_Cliente_sucursal As List(Of cliente_sucursal)
        Get
            Return RefList(Of cliente_sucursal)("cliente_id")
        End Get
        Set(value As List(Of cliente_sucursal))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class cliente_sucursal
    Public Property Localidad As localidad
        Get
            Return Ref(Of localidad)("localidad_id")
        End Get
        Set(value As localidad)
            SetRef("localidad_id", value)
        End Set
    End Property
    Public Property cliente_id As Integer
    Public Property descripcion As String
    Public Property direccion As String
    Public Property fecha_alta As Date
    Public Property localidad_id As Integer
    Public Property zona_id As Integer
End Class

Partial Public Class proveedor
    Public Property razon_social As String
End Class

Partial Public Class localidad
    Public Property nombre As String
End Class
