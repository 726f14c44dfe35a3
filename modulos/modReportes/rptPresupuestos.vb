Imports modEntities

' The quote layouts: each shows the quote it is given (see ReporteBase.CargarPresupuesto).

Public Class rptPresupuesto
    Inherits ReporteBase
    ''' <summary>
    ''' Left as Nothing by the parameterless constructor, in which case CargarDatos adds no
    ''' Sucursal.
    ''' </summary>
    Private ReadOnly Sesion As ClsVariablesSesion

    Public Sub New()
    End Sub

    Public Sub New(sesion As ClsVariablesSesion)
        Me.Sesion = sesion
    End Sub

    ''' <summary>
    ''' A duplicate changes only the title. The branch name is added only when a session was
    ''' supplied.
    ''' </summary>
    Public Sub CargarDatos(p As presupuesto, Optional duplicado As Boolean = False)
        CargarPresupuesto(p, If(duplicado, "PRESUPUESTO (DUPLICADO)", "PRESUPUESTO"))
        If Sesion IsNot Nothing Then Parametro("Sucursal", Sesion.Sucursal.nombre)
    End Sub
End Class

Public Class rptPresupuestoEME
    Inherits ReporteBase
    Public Sub CargarDatos(p As presupuesto, Optional tipoIVA As String = "")
        CargarPresupuesto(p, "PRESUPUESTO")
        ' The IVA type is added only when it is not blank.
        If Not String.IsNullOrWhiteSpace(tipoIVA) Then Parametro("IVA", tipoIVA)
    End Sub
End Class

Public Class rptPresupuestoNORTARIO
    Inherits ReporteBase
    Private ReadOnly Sesion As ClsVariablesSesion

    Public Sub New(sesion As ClsVariablesSesion)
        Me.Sesion = sesion
    End Sub

    ''' <summary>
    ''' vueltaAlAuto selects the title. This constructor always receives a session, so the Sucursal
    ''' parameter is always added.
    ''' </summary>
    Public Sub CargarDatos(p As presupuesto, vueltaAlAuto As Boolean, tipoIVA As String)
        CargarPresupuesto(p, If(vueltaAlAuto, "VUELTA AL AUTO - PRESUPUESTO", "PRESUPUESTO"))
        If Not String.IsNullOrWhiteSpace(tipoIVA) Then Parametro("IVA", tipoIVA)
        Parametro("Sucursal", Sesion.Sucursal.nombre)
    End Sub
End Class

Public Class rptPresupuestoSimpleClimaNuevo
    Inherits ReporteBase
    Public Sub CargarDatos(p As presupuesto, tipoIVA As String, otraInfo As String)
        CargarPresupuesto(p, "PRESUPUESTO")
        If Not String.IsNullOrWhiteSpace(tipoIVA) Then Parametro("IVA", tipoIVA)
        ' Both optional texts are added only when they are not blank.
        If Not String.IsNullOrWhiteSpace(otraInfo) Then Parametro("Información", otraInfo)
    End Sub
End Class

Public Class subReportePresupuestoBrivilix
    Inherits ReporteBase
    Public Sub CargarDatos(p As presupuesto)
        CargarPresupuesto(p, "PRESUPUESTO")
    End Sub
End Class
