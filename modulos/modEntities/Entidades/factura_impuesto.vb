Imports MySql.Data.MySqlClient

Partial Public Class factura_impuesto
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Resolved from impuesto_id. v_ImpuestoImporte reads its descripcion.
    ''' </summary>
    Public Property Impuesto As impuesto
        Get
            Return Ref(Of impuesto)(NameOf(impuesto_id))
        End Get
        Set(value As impuesto)
            SetRef(NameOf(impuesto_id), value)
        End Set
    End Property
    ''' <summary>El número que sigue al último comprobante de retención "PA-" de las facturas.</summary>
    Public ReadOnly Property ReturnLastNroFacturaImpuesto As Integer
        Get
            ' Only numbers that start with "PA-" count; SUBSTRING from position 4 skips that
            ' prefix before the unsigned cast. Example: PA-000045 gives 45, so the property
            ' returns 46; with no such rows it returns 1. Each read runs the query in the
            ' session's active transaction, so two reads with no insert between them return the
            ' same number.
            Using cmd = Comando("SELECT COALESCE(MAX(CAST(SUBSTRING(nro_comprobante, 4) AS UNSIGNED)), 0) FROM factura_impuesto WHERE nro_comprobante LIKE 'PA-%'",
                                ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, Nothing)
                Return CInt(cmd.ExecuteScalar) + 1
            End Using
        End Get
    End Property
    Public Property factura_id As Integer
    Public Property importe As Decimal
    Public Property impuesto_id As Integer
    ''' <summary>
    ''' The four vAdic properties live in the adicionales text, not in columns. Val reads the
    ''' leading number, so a missing or non-numeric value yields 0.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vAdicImporteFinanciado As Decimal
        Get
            Return CDec(Val(getAdicional("importe_financiado")))
        End Get
        Set(value As Decimal)
            setAdicional("importe_financiado", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicPorcentaje As Decimal
        Get
            Return CDec(Val(getAdicional("porcentaje")))
        End Get
        Set(value As Decimal)
            setAdicional("porcentaje", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicProvinciaId As Integer
        Get
            Return CInt(Val(getAdicional("provincia_id")))
        End Get
        Set(value As Integer)
            setAdicional("provincia_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicRubroId As Integer
        Get
            Return CInt(Val(getAdicional("rubro_id")))
        End Get
        Set(value As Integer)
            setAdicional("rubro_id", value)
        End Set
    End Property
    ''' <summary>
    ''' Holds the same key that vAdicImporteFinanciado uses, for callers that address the adicional
    ''' by name.
    ''' </summary>
    Public Const vNombreAdicImporteFinanciado As String = "importe_financiado"
    Public Const vNombreAdicPorcInteres As String = "porc_interes"
    Public Property nro_comprobante As String

    ''' <summary>El impuesto y su importe (columna Impuesto de la grilla de recargos y bonificaciones generales).</summary>
    Public ReadOnly Property v_ImpuestoImporte As String
        Get
            ' Formats importe as currency using the current culture.
            Return Impuesto.descripcion & ": " & importe.ToString("c")
        End Get
    End Property
End Class
