' Lets the user pick a due date, load the members with debt for "NBCH" into a grid, review and
' edit them, and then write the NBCH file. The search runs on a background task and stores its
' result in lstSocios. The grid, the totals labels, the row colouring and the file step all read
' that same list. A search with results enables btnAceptar, and an empty one disables it. Editing
' a member goes back through Cls and then refreshes that row and the totals.
Option Compare Text
Option Explicit On
Imports modFunciones
Imports modEntities
Imports modEntidad

Public Class FrmGenerarArchivoConvenio

#Region "Variables"
    ''' <summary>
    ''' The same ClConvenios instance handles the search, the member update and the file generation.
    ''' </summary>
    Protected Cls As New ClConvenios()
    ''' <summary>
    ''' Holds the current search result, and each search replaces it with a new list.
    ''' </summary>
    Dim lstSocios As New List(Of ClConvenios.ConvenioSocio)()
#End Region

#Region "Load"
    Sub FrmGenerarArchivoConvenio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        btnAceptar.Image = My.Resources.Resources.tilde_negra
        btnCancelar.Image = My.Resources.Resources.cross
        ConfigurarGrilla()
    End Sub
#End Region

#Region "Metodos"
    Private Sub ConfigurarGrilla()
        ' Each name must match a ConvenioSocio property for data binding to fill the column.
        colDocumento.DataPropertyName = "documento"
        colAsociado.DataPropertyName = "asociado"
        colImporte.DataPropertyName = "importe"
        colCbu.DataPropertyName = "cbu"
        colEstado.DataPropertyName = "estado"
        colDetalle.DataPropertyName = "detalle"
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Dim frmCarga As New Form()
        Dim fecha As Date = dtpFechaVencimiento.Value
        lstSocios = New List(Of ClConvenios.ConvenioSocio)()
        Try
            frmCarga = FuncUtiles.CargarBarraDeProgreso() 'mostramos formulario de carga

            'Buscamos los socios
            Dim tarea = New Task(Sub()
                                     lstSocios = Cls.BuscarSociosConDeuda(fecha, "NBCH")
                                 End Sub)
            tarea.Start()

            ' Polls the task and pumps window messages with DoEvents until it completes; a faulted
            ' task is rethrown as an AggregateException, which the Catch below reports.
            While tarea.Status <> TaskStatus.RanToCompletion
                Application.DoEvents() ' Permite que la UI responda
                If tarea.IsFaulted Then
                    Throw tarea.Exception ' Si hay error, lo levantamos
                End If
            End While

            FuncUtiles.CerrarBarraDeProgreso(frmCarga) 'cerramos formulario de carga

            ' A plain List raises no change notifications, so edits later need an explicit
            ' InvalidateRow and a fresh ActualizarTotales call.
            dgvSocios.DataSource = lstSocios
            ActualizarTotales(lstSocios)

            If lstSocios.Count = 0 Then
                MessageBox.Show(My.Resources.Resources.SIN_RESULTADOS, My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                btnAceptar.Enabled = False
            Else
                btnAceptar.Enabled = True
            End If

        Catch ex As Exception
            ' Closes the progress form on failure as well, so it does not stay open over the form.
            FuncUtiles.CerrarBarraDeProgreso(frmCarga)
            MessageBox.Show(ex.Message, My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ActualizarTotales(lst As List(Of ClConvenios.ConvenioSocio))
        lblRegistros.Text = $"Cantidad de Registros: {lst.Count}"
        ' Example: amounts 100 and 50, where only the second has an error, give Total 150, Total
        ' Confirmados 100 and Cant. con errores 1.
        Dim totalOk = lst.Where(Function(x) Not x.hasError).Sum(Function(x) x.importe)
        lblTotal.Text = $"Total: {String.Format("{0:C2}", lst.Sum(Function(x) x.importe))} | Total Confirmados: {String.Format("{0:C2}", totalOk)}"
        lblCantErrores.Text = $"Cant. con errores: {lst.Where(Function(x) x.hasError).Count}"
    End Sub

    Private Sub dgvSocios_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles dgvSocios.RowPrePaint
        Dim row As DataGridViewRow = dgvSocios.Rows(e.RowIndex)

        ' Rows with no bound item keep their default colours.
        If row.DataBoundItem IsNot Nothing Then
            Dim socio As ClConvenios.ConvenioSocio = CType(row.DataBoundItem, ClConvenios.ConvenioSocio)

            If socio.hasError Then
                ' Rojo claro
                row.DefaultCellStyle.BackColor = Color.LightCoral
                row.DefaultCellStyle.SelectionBackColor = Color.DarkRed
            Else
                ' Verde claro con letras negras (por defecto)
                row.DefaultCellStyle.BackColor = Color.LightGreen
                row.DefaultCellStyle.SelectionBackColor = Color.DarkGreen
            End If
        End If
    End Sub

    Private Sub btnModificarSocio_Click(sender As Object, e As EventArgs) Handles btnModificarSocio.Click
        ' Acts only when exactly one row is selected, and it takes the socio from CurrentRow.
        If dgvSocios.SelectedRows.Count = 1 Then
            Dim index As Integer = dgvSocios.CurrentRow.Index
            Dim socio As ClConvenios.ConvenioSocio = CType(dgvSocios.CurrentRow.DataBoundItem, ClConvenios.ConvenioSocio)
            Dim frmA As New FrmAsociado(socio.Entidad.Cliente, ClsVariablesSesion.Instancia)
            If frmA.ShowDialog() = DialogResult.OK Then
                ' The same socio object is passed back, and then its row is redrawn and the totals
                ' recomputed, so changes to hasError or importe show up.
                Cls.ActualizarConvenioSocio(socio, "NBCH")
                dgvSocios.InvalidateRow(index)
                ActualizarTotales(lstSocios)
            End If
        End If
    End Sub


    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Only entries without errors count toward the confirmation message and its total.
        Dim threads As List(Of ClConvenios.ConvenioSocio) = lstSocios.Where(Function(x) x.hasError = False).ToList

        If Not threads.Any Then
            MessageBox.Show("No hay registros válidos para generar el archivo. Verifique que los asociados tengan CBU del NBCH registrado.", My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim total As String = String.Format("{0:C2}", threads.Sum(Function(x) x.importe))
            Dim mensaje As String = $"Se generará el archivo NBCH con {threads.Count} registro/s por un total de {total}."
            ' Button2 (No) is the default button, so pressing Enter does not generate the file.
            Dim f As New FrmConfirmar(mensaje, My.Resources.Resources.CONFIRMACION_GUARDAR, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)
            modEstilos.ClsEstilo.AplicarEstilo(f, ClsVariablesSesion.Instancia)
            Dim opcion As String = "DD NBCH"
            If f.ShowDialog() = DialogResult.Yes Then
                If opcion = "DD NBCH" Then
                    ' Passes the chosen due date together with lstSocios.
                    Cls.ArchNBCHDD(dtpFechaVencimiento.Value, lstSocios)
                Else
                    Dim codigoConvenio As String = modEntities.parametro.GetValor("CODIGO CONVENIO NBCH", "000081", "Codigo de Convenio NBCH")
                    Cls.ArchNBCHDA(dtpFechaVencimiento.Value, ClConvenios.CategoriaNBCH.SC, codigoConvenio, lstSocios)
                End If
            End If
        End If
    End Sub

#End Region


    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Closes the form without generating anything.
        Close()
    End Sub
End Class
