Imports MySql.Data.MySqlClient

Partial Public Class forma_pago
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
    Public Property cuenta_id As Integer
    Public Property nombre As String
    Public Property tipo As String
    Public Property Moneda As moneda
        Get
            Return Ref(Of moneda)(NameOf(moneda_id))
        End Get
        Set(value As moneda)
            SetRef(NameOf(moneda_id), value)
        End Set
    End Property
    Public Property aplicable As String
    Public Property moneda_id As Integer
    Public Property operacion_conciliada As String
    ''' <summary>
    ''' NoColumna keeps this off the table's columns; the value is read and written as the "id_web"
    ''' entry through getAdicional/setAdicional.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vIdWebAdic As String
        Get
            Return getAdicional("id_web")
        End Get
        Set(value As String)
            setAdicional("id_web", value)
        End Set
    End Property
    Public Property orden As Integer

    ''' <summary>
    ''' Loads by primary key, exactly as Fill does.
    ''' </summary>
    Public Function FillByforma_pago(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>Las sucursales en que se ofrece la forma de pago (ninguna: todas).</summary>
    Public Property lst_forma_pago_sucursal As List(Of forma_pago_sucursal)
        Get
            ' The key is a string literal because forma_pago_id is a column of
            ' forma_pago_sucursal, so NameOf can't name it from here.
            Return RefList(Of forma_pago_sucursal)("forma_pago_id")
        End Get
        Set(value As List(Of forma_pago_sucursal))
            ' The getter reads through RefList, while the setter stores the given list with
            ' SetCache.
            SetCache(value)
        End Set
    End Property

    ''' <summary>La lista sin las formas de pago de tipo INCOBRABLE.</summary>
    Public Shared Function ExcluirIncobrable(lst As List(Of forma_pago)) As List(Of forma_pago)
        ' Returns a new list and leaves the input untouched; for example, a tipo of " incobrable "
        ' is trimmed and then compared ignoring case, so it is dropped, while a Nothing tipo
        ' becomes "" and is kept.
        Return lst.Where(Function(f) Not String.Equals(If(f.tipo, "").Trim, "INCOBRABLE", StringComparison.OrdinalIgnoreCase)).ToList
    End Function

End Class
