' Option Compare Text makes string comparisons in this file case-insensitive. Invoices dated in a
' range are loaded into the shared lstFactura, and then their costs are recalculated one invoice
' at a time. CargarFacturasParaCostos must run before ActualizarCostosFacturas, because the update
' walks whatever lstFactura holds. Both methods run their work on a Task and block the UI thread
' in a DoEvents loop while a progress form is shown. If the task faults, they close the form and
' rethrow the task's exception.
Option Compare Text

Imports modEntities
Imports modEntidad.modEntidad
Imports modFunciones.FuncDeclara
Imports modReportes
Imports modReportes.ModReportes
Imports modStock
Imports modStock.ClsStock
Imports modVentas.ClsFacturaVta
Imports MySql.Data.MySqlClient
Imports Telerik.ReportViewer.WinForms
Imports Telerik.Reporting
Imports Telerik.WinControls.UI

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Invoices are fetched with the sinCosto filter and their related data is loaded before the
    ''' list is handed over, so the caller gets a fully populated list or an exception.
    ''' </summary>
    Public Sub CargarFacturasParaCostos(ByVal desde As Date, ByVal hasta As Date, ByVal sinCosto As Boolean)

        Dim prog As Form = modFunciones.FuncUtiles.CargarBarraDeProgreso("Buscando facturas...")

        Dim trCOS As New Task(Sub()

                                  Dim tmpLstFact As List(Of factura) = factura.FillListByCosto(desde, hasta, sinCosto, getConn())
                                  tmpLstFact = factura.CargarRelaciones(tmpLstFact)

                                  ' Assigned only after both steps succeed, so a failed load
                                  ' leaves the previous lstFactura in place.
                                  lstFactura = tmpLstFact


                              End Sub)

        trCOS.Start()
        ' The loop exits only on RanToCompletion, and DoEvents keeps the progress form repainting
        ' meanwhile.
        While trCOS.Status <> TaskStatus.RanToCompletion
            System.Windows.Forms.Application.DoEvents()
            If trCOS.IsFaulted Then
                modFunciones.FuncUtiles.CerrarBarraDeProgreso(prog)
                ' This rethrows the task's AggregateException, which wraps the original error.
                Throw trCOS.Exception
            End If
        End While


        modFunciones.FuncUtiles.CerrarBarraDeProgreso(prog)
    End Sub


    ''' <summary>
    ''' Results come back through the ByRef parameters: the count of updated lines plus the invoices
    ''' and lines that failed.
    ''' </summary>
    Public Sub ActualizarCostosFacturas(ByVal sinCosto As Boolean, ByRef cantLinAct As Integer, ByRef lstFacError As List(Of factura), ByRef lstFLError As List(Of factura_linea))

        Dim prog As Form = modFunciones.FuncUtiles.CargarBarraDeProgreso("Actualizando costos de facturas...")

        Dim totCantLinAct As Integer = 0
        Dim totLstFacError As New List(Of factura)
        Dim totLstFLError As New List(Of factura_linea)

        Dim trGrabDatos As New Task(Sub()
                                        'Grabar Lineas y dependencias 
                                        For Each unaFac In lstFactura
                                            Dim tmpCantLinAct As Integer
                                            Dim tmplstFacError As New List(Of factura)
                                            Dim tmplstFLError As New List(Of factura_linea)

                                            unaFac.ActualizarCostos(sinCosto, tmpCantLinAct, tmplstFacError, tmplstFLError)
                                            ' Per-invoice results are summed, so invoices
                                            ' reporting 3 and 2 updated lines give 5.
                                            totCantLinAct += tmpCantLinAct
                                            totLstFacError.AddRange(tmplstFacError)
                                            totLstFLError.AddRange(tmplstFLError)
                                        Next

                                    End Sub)

        trGrabDatos.Start()
        While trGrabDatos.Status <> TaskStatus.RanToCompletion
            System.Windows.Forms.Application.DoEvents()
            If trGrabDatos.IsFaulted Then
                modFunciones.FuncUtiles.CerrarBarraDeProgreso(prog)
                Throw trGrabDatos.Exception
            End If
        End While

        ' The ByRef outputs are written only after the task completes, and a fault leaves them
        ' unchanged.
        cantLinAct = totCantLinAct
        lstFacError = totLstFacError
        lstFLError = totLstFLError

        modFunciones.FuncUtiles.CerrarBarraDeProgreso(prog)
    End Sub

    Public Sub CargarContratosParaCostos(desde As Date, hasta As Date, lstServ As List(Of servicio))

    End Sub

    Public Sub ActualizarCostosServiciosContratos(ByVal sinCosto As Boolean, ByRef cantLinAct As Integer, ByRef lstFacError As List(Of factura), ByRef lstFLError As List(Of factura_linea))

    End Sub

    Private Function getCostosServicioContratoHistoricos(prod As producto, f As factura, listaPrecioId As Integer) As List(Of producto_calculo)

    End Function

    ''' <summary>Actualiza el Pago correspondiente a la Factura cargada en Venta</summary>
    Public Sub ActualizarPagoPorDefecto()
        ' The total is copied only when there is exactly one payment; with zero or several
        ' payments, nothing changes.
        If Factura.lst_Pago.Count = 1 Then
            Factura.lst_Pago.First.importe = Factura.v_TotalFactura
        End If
    End Sub

End Class
