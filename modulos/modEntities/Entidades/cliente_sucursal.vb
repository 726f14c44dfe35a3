Imports MySql.Data.MySqlClient

Partial Public Class cliente_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property zona_id As Integer
    Public Property Zona As zona
        Get
            ' The zone is resolved from zona_id. vZonaNombre skips this lookup when the id is 0.
            Return Ref(Of zona)(NameOf(zona_id))
        End Get
        Set(value As zona)
            SetRef(NameOf(zona_id), value)
        End Set
    End Property
    Public Property cliente_id As Integer
    Public Property direccion As String
    Public Property Cliente As cliente
        Get
            ' Resolves the owning client through cliente_id. The v* client properties and
            ' FillListByStrAyNLegajo read it.
            Return Ref(Of cliente)(NameOf(cliente_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(cliente_id), value)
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
    Public Property localidad_id As Integer
    Public Property orden_reparto As String
    <TablaDB.NoColumna>
    Public Property vIdWebAdic As String
        Get
            Return getAdicional("id_web")
        End Get
        Set(value As String)
            setAdicional("id_web", value)
        End Set
    End Property
    ''' <summary>
    ''' This is a Date, not a flag. vBaja treats it as a deactivation date that takes effect once it
    ''' is reached.
    ''' </summary>
    Public Property baja As Date

    Public Property descripcion As String
    Public Property fecha_alta As Date

    ''' <summary>El nombre de la sucursal del cliente.</summary>
    <TablaDB.NoColumna>
    Public Property nombre As String
        Get
            ' Read from and written to the extra values under "nombre", not a table column.
            Return getAdicional("nombre")
        End Get
        Set(value As String)
            setAdicional("nombre", value)
        End Set
    End Property

    Public ReadOnly Property vBaja As Boolean
        Get
            ' An unset date, at or before the 1900 floor, means never deactivated. A baja later
            ' today still counts as active until that moment passes.
            Return baja > #1/1/1900# AndAlso baja <= Date.Now
        End Get
    End Property

    Public ReadOnly Property vClienteAyN As String
        Get
            ' Reads Cliente on every call, so cliente_id must point at an existing client.
            Return Cliente.AyN
        End Get
    End Property

    Public ReadOnly Property vClienteApeyNom As String
        Get
            Return Cliente.ApeyNom
        End Get
    End Property

    ''' <summary>El código del cliente: su legajo, o su número.</summary>
    Public ReadOnly Property vClienteCodigo As String
        Get
            ' A legajo that is Nothing, empty or only spaces falls back to the client id. For
            ' example, a blank legajo with cliente_id 57 gives "57".
            Return If(String.IsNullOrWhiteSpace(Cliente.legajo), CStr(cliente_id), Cliente.legajo)
        End Get
    End Property

    Public ReadOnly Property vZonaNombre As String
        Get
            ' With no zone id this returns an empty string instead of resolving Zona.
            Return If(zona_id > 0, Zona.nombre, "")
        End Get
    End Property

    ''' <summary>Las sucursales de clientes cuyo nombre contiene cada palabra de ayn y cuyo código (legajo o número) es cod; vacíos no filtran.</summary>
    Public Shared Function FillListByStrAyNLegajo(ayn As String, cod As String, incluirBajas As Boolean) As List(Of cliente_sucursal)
        ' Starts with 1 = 1 so the join below still produces valid SQL when neither ayn nor cod
        ' adds a condition.
        Dim where As New List(Of String) From {"1 = 1"}
        Dim vals As New List(Of Object)
        ' Each space-separated word must appear somewhere in the joined name fields. For example,
        ' "perez juan" adds two LIKE conditions, @p0 with %perez% and @p1 with %juan%, so the
        ' words match in either order.
        For Each palabra In If(ayn, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            where.Add("CONCAT_WS(' ', e.ApeyNom, e.apellido, e.nombre, e.razon_social) LIKE @p" & vals.Count)
            vals.Add("%" & palabra & "%")
        Next
        If Not String.IsNullOrWhiteSpace(cod) Then
            ' The parameter index is taken from vals.Count before the add, which keeps each @pN in
            ' line with its value's position. The same trimmed code is compared with both legajo
            ' and id.
            where.Add("(c.legajo = @p" & vals.Count & " OR c.id = @p" & vals.Count & ")")
            vals.Add(cod.Trim)
        End If
        ' Nothing is passed as the connection. Results are ordered by client, then by sucursal id.
        Dim lst = FillListWhere(Of cliente_sucursal)(Nothing, "cliente_id IN (SELECT c.id FROM cliente c INNER JOIN entidad e ON e.id = c.id WHERE " &
                                                     String.Join(" AND ", where) & ") ORDER BY cliente_id, id", vals.ToArray)
        ' Unless incluirBajas is set, drops rows where either the sucursal or its client is
        ' deactivated. This loads Cliente for each row.
        Return If(incluirBajas, lst, lst.FindAll(Function(cs) Not cs.vBaja AndAlso Not cs.Cliente.baja))
    End Function
End Class
