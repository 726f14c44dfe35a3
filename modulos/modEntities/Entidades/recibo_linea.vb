Imports MySql.Data.MySqlClient

Partial Public Class recibo_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property recibo_id As Integer
    Public Property Recibo As recibo
        Get
            Return Ref(Of recibo)(NameOf(recibo_id))
        End Get
        Set(value As recibo)
            SetRef(NameOf(recibo_id), value)
        End Set
    End Property
    Public Property descripcion As String
    Public Property moneda_id As Integer
End Class
