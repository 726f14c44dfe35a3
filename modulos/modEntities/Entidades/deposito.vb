Imports MySql.Data.MySqlClient

Partial Public Class deposito
    Inherits TablaDB.ClsEntidadAbstract

    Public Property sector_id As Integer
    Public Property Sector As sector
        Get
            Return Ref(Of sector)(NameOf(sector_id))
        End Get
        Set(value As sector)
            SetRef(NameOf(sector_id), value)
        End Set
    End Property
    Public Property nombre As String
    Public Property sucursal_id As Integer

    ''' <summary>El tipo del sector del depósito (VENTA, ...).</summary>
    Public ReadOnly Property vSectorTipo As String
        Get
            Return If(Sector.tipo, "")
        End Get
    End Property

    ''' <summary>El código de sistema del depósito: su id como texto.</summary>
    Public ReadOnly Property v_CodigoSist As String
        Get
            Return CStr(id)
        End Get
    End Property

    ''' <summary>El nombre con que se muestra el depósito en las listas para elegirlo.</summary>
    Public ReadOnly Property v_NombreDesc As String
        Get
            Return nombre
        End Get
    End Property

    Public ReadOnly Property nro_deposito As Integer
        Get
            Return id
        End Get
    End Property
End Class
