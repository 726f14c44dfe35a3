Partial Public Class orden

    Public Property lst_OrdenLinea As List(Of orden_linea)
        Get
            Return RefList(Of orden_linea)("orden_id")
        End Get
        Set(value As List(Of orden_linea))
            SetCache(value)
        End Set
    End Property

    ''' <summary>El estado actual: el de la última línea de estado.</summary>
    Public ReadOnly Property v_Estado As String
        Get
            Dim ultima = lst_OrdenLinea.OrderBy(Function(l) l.fechahora).ThenBy(Function(l) l.id).LastOrDefault
            Return If(ultima Is Nothing, "", ultima.estado)
        End Get
    End Property
End Class

''' <summary>Un estado por el que pasó una orden de trabajo.</summary>
Partial Public Class orden_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_id As Integer
    Public Property estado As String
    Public Property fechahora As Date
    Public Property usuario_id As Integer
    Public Property sucursal_id As Integer
End Class

Partial Public Class trabajo_precio
    Public Property descripcion As String
End Class
