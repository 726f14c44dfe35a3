Imports MySql.Data.MySqlClient

Partial Public Class sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property empresa_id As Integer

    ''' <summary>
    ''' Reading follows the current empresa_id. Setting stores the entity and copies its id, but
    ''' assigning Nothing leaves empresa_id unchanged.
    ''' </summary>
    Public Property Empresa As empresa
        Get
            Return Ref(Of empresa)(NameOf(empresa_id))
        End Get
        Set(value As empresa)
            SetRef(NameOf(empresa_id), value)
        End Set
    End Property

    Public Property Localidad As localidad
        Get
            Return Ref(Of localidad)(NameOf(localidad_id))
        End Get
        Set(value As localidad)
            SetRef(NameOf(localidad_id), value)
        End Set
    End Property
    Public Property entidad_id As Integer
    Public Property localidad_id As Integer
    Public Property lst_Sector As List(Of sector)
        Get
            ' Cached once per property, and an unsaved sucursal (id 0) yields an empty list.
            ' Setting Nothing forces a fresh query on the next read.
            Return RefList(Of sector)("sucursal_id")
        End Get
        Set(value As List(Of sector))
            SetCache(value)
        End Set
    End Property
    Public Property lst_pto_vta As List(Of pto_vta)
        Get
            Return RefList(Of pto_vta)("sucursal_id")
        End Get
        Set(value As List(Of pto_vta))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' Byte arrays count as simple types, so the icon is a column saved and read with the row.
    ''' </summary>
    Public Property pic_icon As Byte()
    Public Property lst_UsuarioSucursal As List(Of usuario_sucursal)
        Get
            Return RefList(Of usuario_sucursal)("sucursal_id")
        End Get
        Set(value As List(Of usuario_sucursal))
            SetCache(value)
        End Set
    End Property
    Public Property nombre As String
    Public Property activo As Boolean = True

    Public Property nro As Integer

    Public ReadOnly Property v_EmpresaSucursal As String
        Get
            ' Empresa comes from Ref and is never Nothing. With empresa_id at 0 it is an unread
            ' empresa, so the first part is whatever a new empresa holds.
            Return Empresa.nombre & " - " & nombre
        End Get
    End Property
End Class
