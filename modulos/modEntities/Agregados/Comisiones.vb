Imports MySql.Data.MySqlClient

' Miembros que usan ClsComision y las pantallas de comisiones.

Partial Public Class usuario_comision
    ''' <summary>Dada de baja: tiene fecha de baja (la fecha 1900-01-01 la deja activa).</summary>
    Public ReadOnly Property vBaja As Boolean
        Get
            Return fecha_baja > #1/1/1900#
        End Get
    End Property

    ''' <summary>Una fila por usuario que tiene comisiones.</summary>
    Public Shared Function FillListGroupUsuario(conn As MySqlConnection) As List(Of usuario_comision)
        Return FillListWhere(Of usuario_comision)(conn, "id IN (SELECT MIN(id) FROM usuario_comision GROUP BY usuario_id) ORDER BY usuario_id")
    End Function

    ''' <summary>Los vínculos del usuario con la comisión.</summary>
    Public Shared Function FillListByUsuCom(comision_id As Integer, usuario_id As Integer, conn As MySqlConnection) As List(Of usuario_comision)
        Return FillListBy(Of usuario_comision)(conn, "comision_id", comision_id, "usuario_id", usuario_id)
    End Function
End Class

Partial Public Class libro_diario
End Class

Partial Public Class usuario_comision
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property

    ''' <summary>Nombre, tipo y valor de la comisión asignada, como los muestra la grilla de asignadas.</summary>
    Public ReadOnly Property v_NombreComision As String
        Get
            Return Comision?.nombre
        End Get
    End Property
    Public ReadOnly Property v_TipoComision As String
        Get
            Return Comision?.tipo
        End Get
    End Property
    Public ReadOnly Property v_ValorComision As Decimal
        Get
            Return If(Comision Is Nothing, 0D, Comision.v_ValorComision)
        End Get
    End Property
    Public ReadOnly Property v_TipoValorComision As String
        Get
            Return Comision?.v_TipoValorComision
        End Get
    End Property
End Class

Partial Public Class comision
    ''' <summary>Las sucursales de la comisión, separadas por coma.</summary>
    Public ReadOnly Property vStrSucursal As String
        Get
            Return String.Join(", ", lstComisionSucursal.Where(Function(cs) cs.EstadoFila <> "D" AndAlso cs.Sucursal IsNot Nothing).Select(Function(cs) cs.Sucursal.nombre))
        End Get
    End Property

    ''' <summary>Los rubros de la comisión, separados por coma.</summary>
    Public ReadOnly Property vStrRubro As String
        Get
            Return String.Join(", ", lstComisionRubro.Where(Function(cr) cr.EstadoFila <> "D" AndAlso cr.Rubro IsNot Nothing).Select(Function(cr) cr.Rubro.descripcion))
        End Get
    End Property

    ''' <summary>El objetivo de la comisión por objetivo: su importe fijo.</summary>
    Public ReadOnly Property vObjetivo As Decimal
        Get
            Return fijo
        End Get
    End Property

    ''' <summary>El valor de la comisión: su porcentaje, o el importe fijo si no tiene porcentaje.</summary>
    Public ReadOnly Property v_ValorComision As Decimal
        Get
            Return If(porcentaje > 0, porcentaje, fijo)
        End Get
    End Property

    ''' <summary>Qué es el valor de la comisión: PORCENTAJE o FIJO.</summary>
    Public ReadOnly Property v_TipoValorComision As String
        Get
            Return If(porcentaje > 0, "PORCENTAJE", "FIJO")
        End Get
    End Property
End Class

Partial Public Class empresa
    ''' <summary>Las sucursales activas de la empresa.</summary>
    Public ReadOnly Property lstSucursalActivas As List(Of sucursal)
        Get
            Return FillListBy(Of sucursal)(ClsVariablesSesion.Instancia.getConn, "empresa_id", id, "activo", True)
        End Get
    End Property
End Class

Partial Public Class usuario_sucursal
    Public Property Sucursal As sucursal
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
        End Set
    End Property
End Class

Partial Public Class comision_condicion
    ''' <summary>El objetivo de ventas, como lo muestra la grilla de objetivos.</summary>
    Public ReadOnly Property vObjetivoVentas As Decimal
        Get
            Return objetivo
        End Get
    End Property
End Class
