Imports MySql.Data.MySqlClient

Partial Public Class entidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property ApeyNom As String
    Public Property cuil As String
    Public Property cuitOdni As String
    Public Property domicilio As String
    Public Property fecha_nacimiento As Date
    Public Property id_web As Integer
    ''' <summary>
    ''' The accounts, relations, mails and phones of this class are child rows selected by their
    ''' entidad_id column. Each setter stores the given list with SetCache.
    ''' </summary>
    Public Property lstEntidadCuenta As List(Of entidad_cuenta)
        Get
            Return RefList(Of entidad_cuenta)("entidad_id")
        End Get
        Set(value As List(Of entidad_cuenta))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Relacion As List(Of relacion)
        Get
            Return RefList(Of relacion)("entidad_id")
        End Get
        Set(value As List(Of relacion))
            SetCache(value)
        End Set
    End Property
    Public Property nombre As String
    Public Property localidad_id As Integer
    ''' <summary>
    ''' Resolved from localidad_id.
    ''' </summary>
    Public Property Localidad As localidad
        Get
            Return Ref(Of localidad)(NameOf(localidad_id))
        End Get
        Set(value As localidad)
            SetRef(NameOf(localidad_id), value)
        End Set
    End Property
    Public Property apellido As String
    Public Property condicion_iva_id As Integer
    Public Property razon_social As String
    Public Property baja As Boolean
    Public Property iva As String

    ''' <summary>Apellido y nombre.</summary>
    <TablaDB.NoColumna>
    Public ReadOnly Property AyN As String
        Get
            ' Returns ApeyNom. It is marked NoColumna, so it is not mapped as a column of its own.
            Return ApeyNom
        End Get
    End Property

    ''' <summary>El cliente de la entidad (la misma fila).</summary>
    Public Property Cliente As cliente
        Get
            ' Keyed by this entity's own id, so the cliente row shares the entity's id. The setter
            ' uses SetCache rather than SetRef, so assigning a cliente does not change id.
            Return Ref(Of cliente)(NameOf(id))
        End Get
        Set(value As cliente)
            SetCache(value)
        End Set
    End Property

    Public Property fecha_alta As Date
    Public Property nro_documento As Long
    Public Property lstMailEntidad As List(Of mail)
        Get
            Return RefList(Of mail)("entidad_id")
        End Get
        Set(value As List(Of mail))
            SetCache(value)
        End Set
    End Property
    Public Property lstTelefonoEntidad As List(Of telefono)
        Get
            Return RefList(Of telefono)("entidad_id")
        End Get
        Set(value As List(Of telefono))
            SetCache(value)
        End Set
    End Property

    ''' <summary>El primer correo de la entidad, o "".</summary>
    Public ReadOnly Property v_FirstMail As String
        Get
            ' Skips empty or blank addresses and returns the first real one. With none, or with no
            ' rows at all, it yields "".
            Return If(lstMailEntidad.Select(Function(m) m.mail).FirstOrDefault(Function(m) Not String.IsNullOrWhiteSpace(m)), "")
        End Get
    End Property

    ''' <summary>Los teléfonos de la entidad, uno por renglón.</summary>
    Public ReadOnly Property v_telefonos As String
        Get
            ' Gives the same numbers as v_telefonosLinea, but one per line separated by vbCrLf,
            ' for multi-line cells.
            Return String.Join(vbCrLf, lstTelefonoEntidad.Select(Function(t) t.numero))
        End Get
    End Property

    ''' <summary>Los teléfonos de la entidad en una línea.</summary>
    Public ReadOnly Property v_telefonosLinea As String
        Get
            Return String.Join(" / ", lstTelefonoEntidad.Select(Function(t) t.numero))
        End Get
    End Property

    ''' <summary>El CUIT o DNI sin guiones, puntos ni espacios.</summary>
    Public Function LimpiarCuitODni(valor As String) As String
        ' Keeps only digit characters and treats Nothing as "". Example: "20-12.345.678-3" becomes
        ' "20123456783". It uses only its argument, not this entity's fields.
        Return New String(If(valor, "").Where(Function(c) Char.IsDigit(c)).ToArray)
    End Function

    Public Shared Function FillListByEntidadIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of entidad)
        ' Matches on the id column, with one query for the whole list.
        Return FillListBy(Of entidad)(conn, "id", ids)
    End Function

    ''' <summary>La entidad de apellido dado que es cliente de la categoría dada (0 o Nothing: cualquiera); Nothing si no hay.</summary>
    Public Shared Function FillByApeyNom(apellido As String, cliente_categoria_id As Integer?) As entidad
        ' Compares against the apellido column. A Nothing category becomes 0 through
        ' GetValueOrDefault, which turns off the category subquery; otherwise the id must be a
        ' cliente_id in cliente_cliente_cat for that category. Rows are ordered by id, so the
        ' lowest id wins, and FirstOrDefault yields Nothing when nothing matches. It uses the
        ' session connection.
        Return FillListWhere(Of entidad)(ClsVariablesSesion.Instancia.getConn, "apellido = @p0 AND (@p1 = 0 OR id IN (SELECT cc.cliente_id FROM cliente_cliente_cat cc WHERE cc.cliente_categoria_id = @p1)) ORDER BY id",
                                         apellido, cliente_categoria_id.GetValueOrDefault).FirstOrDefault
    End Function

End Class
