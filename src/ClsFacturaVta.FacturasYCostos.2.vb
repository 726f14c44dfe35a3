' Records that an invoice's document was mailed, and loads the current client's invoices and
' pre-invoices, keeping only the newest ones and optionally attaching product photos. It also
' loads invoices in a date range for costing and recalculates their line costs. The two costing
' methods share lstFactura: CargarFacturasParaCostos fills it and ActualizarCostosFacturas walks
' it, so the load must run first. Both run their database work on a Task while pumping the Windows
' message loop, so the progress form stays responsive. If the task faults, they close that form
' and rethrow.
Option Compare Text
Imports System.Data
Imports modEntities
Imports modEntitiesRef
Imports MySql.Data.MySqlClient
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports modEstilos
Imports modFunciones
Imports modImagenes
Imports modWebServices
Imports modFacturacionElectronica
Imports modFiscal
Imports modStock
Imports modTesoreria
Imports modTarjeta
Imports modReportes
Imports modServicios
Imports modEcom
Imports System.Windows.Forms
Imports System.Drawing
Imports Telerik.WinControls.UI
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports Telerik.WinControls
Imports modContabilidad
Imports modLogistica
Imports modComunicacion
Imports modCuentas
Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Nothing is inserted if no characteristic with that type code is configured. Start and end
    ''' share one timestamp and user, so the characteristic is stored as already finished.
    ''' </summary>
    Protected Sub ActualizarCaracteristicaEnvioMail(ByVal FacturaId As Integer, Optional ByVal pedirObser As Boolean = True)

        Dim caract As caracteristica = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "FACTURA.COMPROBANTE_ENVIADO")
        If caract IsNot Nothing Then

            Dim NuevaCarac As New factura_caracteristica

            If pedirObser AndAlso caract.vAdicPedirObservaciones Then
                Dim frm As Form = New FrmIngresar("Mail Enviado: ", "Obs.", "", "V"c, 0D, True, True)
                ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
                ' If the dialog is cancelled, the observations stay unset but the row is still
                ' inserted.
                If frm.ShowDialog() = DialogResult.OK Then
                    ' The dialog returns the typed text in Tag, which fills both the start and end
                    ' observation.
                    NuevaCarac.observacion_inicio = frm.Tag
                    NuevaCarac.observacion_fin = frm.Tag
                End If
            End If
            With NuevaCarac
                .inicio = ClsMain.FechaHora
                .caracteristica_id = caract.id
                .usuario_inicio_id = ClsVariablesSesion.Instancia.Usuario.id
                .fin = ClsMain.FechaHora
                .usuario_fin_id = ClsVariablesSesion.Instancia.Usuario.id
                .factura_id = FacturaId
            End With
            ' Written on the connection and transaction returned by getConn and gettrn.
            NuevaCarac.Insert(getConn, gettrn)


        End If

    End Sub


#Region "Presentacion"
    Public Sub CargarFacturasDeEntidad(ByVal desde As DateTime, ByVal hasta As DateTime,
                             ByVal sucursal_id As Integer, ByVal limite As Integer,
                             Optional ByVal caja_operacion_id As Integer = 0,
                             Optional ByVal filtrarPorFechaCreacion As Boolean = False)

        ' Filters by the current Cliente's id within the desde to hasta range. The flag after the
        ' client id is True only when sucursal_id is zero or negative.
        lstFactura = factura.FillListByParameters(getConn(), "",
                        desde,
                        hasta,
                        Cliente.id,
                        IIf(sucursal_id > 0, False, True), "CLIENTE", 0,
                        "AMBOS", True,
                        sucursal_id, 0, Nothing, 0, 0, filtrarPorFechaCreacion,
                        0, caja_operacion_id, Nothing, 0, False, False,
                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Sorting by descending id puts the highest ids first, so the trim below keeps the most
        ' recent records.
        lstFactura = lstFactura.OrderByDescending(Function(x) x.id).ToList
        ' With 50 rows and limite 20, the 20 highest ids remain. A limite of 0 leaves the list
        ' empty, and a negative limite makes GetRange throw ArgumentOutOfRangeException.
        lstFactura = lstFactura.GetRange(0, IIf(lstFactura.Count > limite, limite, lstFactura.Count))

        ' Relations are loaded after trimming, so lines are only loaded for the invoices that are
        ' kept.
        lstFactura = factura.CargarRelaciones(lstFactura, Nothing, True)
        ' Photos are fetched only when this parameter's value is "1".
        If "1" = parametro.GetValor("USA WEBSERVICE FOTOS", "0", "Si las fotos se guardan en un webservice en vez de la BD.", ClsEnumerados.Acceso.Publico, "IMAGENES") Then
            Dim lstProd As New List(Of producto)
            For Each unaFact In lstFactura
                lstProd.AddRange(unaFact.lst_FacturaLinea.FindAll(Function(x) x.producto_id > 0).Select(Function(x) x.Producto))
            Next
            ' Distinct ids let a product that appears on several lines or invoices be requested
            ' once.
            Dim lstPid As List(Of Integer) = lstProd.Select(Function(x) x.id).Distinct.ToList
            Dim lstFoto As List(Of foto) = foto.FillListByProductoIds(lstPid, getConn(), Date.MinValue)
            Call ClsFoto.GetWsFotos(lstFoto, True)

            For Each unaFact In lstFactura
                For Each LnF In unaFact.lst_FacturaLinea
                    ' Each line's product gets just the photos whose producto_id matches. Lines
                    ' with no product (id 0) are skipped.
                    If LnF.producto_id > 0 Then LnF.Producto.lst_Foto = lstFoto.FindAll(Function(x) x.producto_id = LnF.producto_id)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Follows the same load, trim and photo steps as CargarFacturasDeEntidad, but for pre-invoices
    ''' and their lines.
    ''' </summary>
    Public Sub CargarPrefacturasDeEntidad(ByVal desde As Date, ByVal hasta As Date, ByVal sucursal_id As Integer, ByVal limite As Integer, Optional ByVal caja_operacion_id As Integer = 0)

        LstPreFacturas = prefactura.FillListByParameters(desde, hasta, "", Nothing, 0, sucursal_id, Cliente.id, Nothing, Nothing, 0, 0, 0, getConn())
        LstPreFacturas = LstPreFacturas.OrderByDescending(Function(x) x.id).ToList
        LstPreFacturas = LstPreFacturas.GetRange(0, IIf(LstPreFacturas.Count > limite, limite, LstPreFacturas.Count))

        LstPreFacturas = prefactura.CargarRelaciones(LstPreFacturas, Nothing)
        If "1" = parametro.GetValor("USA WEBSERVICE FOTOS", "0", "Si las fotos se guardan en un webservice en vez de la BD.", ClsEnumerados.Acceso.Publico, "IMAGENES") Then
            Dim lstProd As New List(Of producto)
            For Each unaFact In LstPreFacturas
                lstProd.AddRange(unaFact.lst_PrefacturaLinea.FindAll(Function(x) x.producto_id > 0).Select(Function(x) x.Producto))
            Next
            Dim lstPid As List(Of Integer) = lstProd.Select(Function(x) x.id).Distinct.ToList
            Dim lstFoto As List(Of foto) = foto.FillListByProductoIds(lstPid, getConn(), Date.MinValue)
            Call ClsFoto.GetWsFotos(lstFoto, True)

            For Each unaFact In LstPreFacturas
                For Each LnF In unaFact.lst_PrefacturaLinea
                    If LnF.producto_id > 0 Then LnF.Producto.lst_Foto = lstFoto.FindAll(Function(x) x.producto_id = LnF.producto_id)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' sinCosto is passed through to FillListByCosto unchanged.
    ''' </summary>
    Public Sub CargarFacturasParaCostos(ByVal desde As Date, ByVal hasta As Date, ByVal sinCosto As Boolean)

        Dim prog As Form = FuncUtiles.CargarBarraDeProgreso("Buscando facturas...")

        Dim trCOS As New Task(Sub()

                                  Dim tmpLstFact As List(Of factura) = factura.FillListByCosto(desde, hasta, sinCosto, getConn())
                                  tmpLstFact = factura.CargarRelaciones(tmpLstFact)

                                  ' The shared field is replaced only after relations load, so it
                                  ' never holds a half-loaded list.
                                  lstFactura = tmpLstFact


                              End Sub)

        trCOS.Start()
        ' Polling with DoEvents keeps the UI thread painting the progress form while the task
        ' runs.
        While trCOS.Status <> TaskStatus.RanToCompletion
            System.Windows.Forms.Application.DoEvents()
            If trCOS.IsFaulted Then
                FuncUtiles.CerrarBarraDeProgreso(prog)
                ' Task.Exception is an AggregateException, so callers receive the original error
                ' wrapped inside it.
                Throw trCOS.Exception
            End If
        End While


        FuncUtiles.CerrarBarraDeProgreso(prog)
    End Sub


    ''' <summary>
    ''' Totals and error lists from every invoice's ActualizarCostos are combined and returned
    ''' through the ByRef parameters.
    ''' </summary>
    Public Sub ActualizarCostosFacturas(ByVal sinCosto As Boolean, ByRef cantLinAct As Integer, ByRef lstFacError As List(Of factura), ByRef lstFLError As List(Of factura_linea))

        Dim prog As Form = FuncUtiles.CargarBarraDeProgreso("Actualizando costos de facturas...")

        ' VB lambdas cannot capture ByRef parameters, so the task accumulates into these locals
        ' instead.
        Dim totCantLinAct As Integer = 0
        Dim totLstFacError As New List(Of factura)
        Dim totLstFLError As New List(Of factura_linea)

        Dim trGrabDatos As New Task(Sub()
                                        'Grabar Lineas y dependencias 
                                        For Each unaFac In lstFactura
                                            Dim tmpCantLinAct As Integer
                                            Dim tmplstFacError As New List(Of factura)
                                            Dim tmplstFLError As New List(Of factura_linea)

                                            ' Each invoice reports its updated line count and
                                            ' failed invoices and lines through fresh temporary
                                            ' lists, which are then appended to the totals.
                                            unaFac.ActualizarCostos(sinCosto, tmpCantLinAct, tmplstFacError, tmplstFLError)
                                            totCantLinAct += tmpCantLinAct
                                            totLstFacError.AddRange(tmplstFacError)
                                            totLstFLError.AddRange(tmplstFLError)
                                        Next

                                    End Sub)

        trGrabDatos.Start()
        While trGrabDatos.Status <> TaskStatus.RanToCompletion
            System.Windows.Forms.Application.DoEvents()
            If trGrabDatos.IsFaulted Then
                FuncUtiles.CerrarBarraDeProgreso(prog)
                Throw trGrabDatos.Exception
            End If
        End While

        ' The outputs are assigned only after the task completes. If it faults, the exception is
        ' thrown before this point and the caller's variables stay unchanged.
        cantLinAct = totCantLinAct
        lstFacError = totLstFacError
        lstFLError = totLstFLError

        FuncUtiles.CerrarBarraDeProgreso(prog)
    End Sub

#End Region


End Class
