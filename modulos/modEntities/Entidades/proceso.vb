Imports MySql.Data.MySqlClient

Partial Public Class proceso
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' An accounting process for one voucher, stamped with its category, voucher text, operation
    ''' date and session branch. Ledger entries, cash-note movements and child processes are found
    ''' by their proceso_id pointing at it, and Proceso points at its own parent. The parameterised
    ''' constructor fills the session data. InsertConFecha refreshes the timestamp just before
    ''' saving.
    ''' </summary>
    Public Property caja_operacion_id As Integer
    Public Property comprobante As String
    Public Property fecha_operacion As Date
    Public Property fechahora As Date
    Public Property lst_libro_diario As List(Of libro_diario)
        Get
            ' This property and lstLibroDiario run the same lookup: libro_diario rows with this
            ' proceso_id.
            Return RefList(Of libro_diario)("proceso_id")
        End Get
        Set(value As List(Of libro_diario))
            SetCache(value)
        End Set
    End Property
    Public Property observacion As String
    Public Property sucursal_id As Integer
    Public Property CajaOperacion As caja_operacion
        Get
            Return Ref(Of caja_operacion)(NameOf(caja_operacion_id))
        End Get
        Set(value As caja_operacion)
            SetRef(NameOf(caja_operacion_id), value)
        End Set
    End Property
    Public Property Proceso As proceso
        Get
            ' A process can point to a parent process through its own proceso_id column.
            Return Ref(Of proceso)(NameOf(proceso_id))
        End Get
        Set(value As proceso)
            SetRef(NameOf(proceso_id), value)
        End Set
    End Property
    Public Property lstBilleteMovimiento As List(Of billete_movimiento)
        Get
            Return RefList(Of billete_movimiento)("proceso_id")
        End Get
        Set(value As List(Of billete_movimiento))
            SetCache(value)
        End Set
    End Property
    Public Property lstLibroDiario As List(Of libro_diario)
        Get
            Return RefList(Of libro_diario)("proceso_id")
        End Get
        Set(value As List(Of libro_diario))
            SetCache(value)
        End Set
    End Property
    Public Property lstProceso As List(Of proceso)
        Get
            ' The children are the processes whose proceso_id is this process's id, the reverse of
            ' Proceso.
            Return RefList(Of proceso)("proceso_id")
        End Get
        Set(value As List(Of proceso))
            SetCache(value)
        End Set
    End Property
    Public Property proceso_id As Integer
    Public Function FillByproceso(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public Shared Function FillListByProcesoIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of proceso)
        ' Loads every proceso whose id is in the list, in a single FillListBy call on the id
        ' column.
        Return FillListBy(Of proceso)(conn, "id", ids)
    End Function

    ''' <summary>La categoría del proceso (FACTURA VENTA, NOTA DE CREDITO VENTA, ANULACION ...).</summary>
    Public Property categoria As String

    ''' <summary>
    ''' Leaves every field at its default. No session values are read here.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>Un proceso de la categoría para el comprobante, con su fecha de operación, hecho ahora en la sucursal de la sesión.</summary>
    Public Sub New(categoria As String, comprobante As String, Optional fecha_operacion As Date = Nothing, Optional observacion As String = "")
        ' Nothing text arguments are stored as "", so these fields never hold Nothing after
        ' construction.
        Me.categoria = If(categoria, "")
        Me.comprobante = If(comprobante, "")
        ' Any date up to the 1900 cutoff counts as missing and becomes the session's current day.
        ' This includes the default Nothing, which is year 1.
        Me.fecha_operacion = If(fecha_operacion <= #1/1/1900#, ClsVariablesSesion.Instancia.FechaHoy, fecha_operacion)
        Me.observacion = If(observacion, "")
        Me.fechahora = ClsVariablesSesion.Instancia.FechaHora
        ' The branch always comes from the session. The Sucursal object must be set there before
        ' this constructor runs.
        Me.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
    End Sub

    Public ReadOnly Property v_CategoriaNombre As String
        Get
            Return categoria
        End Get
    End Property

    ''' <summary>Guarda el proceso con la fecha y hora actuales (y la fecha de operación de hoy si no tiene); devuelve su id.</summary>
    Public Function InsertConFecha(conn As MySqlConnection, trn As MySqlTransaction) As Integer
        ' fechahora is overwritten on every call. fecha_operacion is only filled in when it is
        ' still empty, so a date set earlier is kept.
        fechahora = ClsVariablesSesion.Instancia.FechaHora
        If fecha_operacion <= #1/1/1900# Then fecha_operacion = ClsVariablesSesion.Instancia.FechaHoy
        ' Returns whatever Insert returns, which the summary says is the new id.
        Return Insert(conn, trn)
    End Function

End Class
