' Lets the user import a bank debit response file in either the DD or DA format, review its
' records in a color-coded grid with totals, and then impute them at a chosen date. All data and
' database work goes through the single Cls instance. An import fills its record list and the
' grid. Acceptance then runs ProcesarRptaBco inside a transaction opened by IniciarTrn and
' committed or rolled back through gettrn. Option Compare Text makes the string comparisons below
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEntities.ClsArchivoProcesado
Imports modEstilos

Public Class FrmProcesarArchivoConvenio
    ''' <summary>
    ''' Shared by import and acceptance: it holds the imported records (lstArchivoRespBco), the
    ''' imported file info and the transaction used when processing.
    ''' </summary>
    Dim Cls As New ClConvenios
    ''' <summary>
    ''' Remembers the format of the last successful import, so the confirmation text matches the
    ''' loaded data even if the combo changes afterwards; it is DD until an import succeeds.
    ''' </summary>
    Dim esDDImportado As Boolean = True
    Public Sub FrmProcesarArchivoConvenio_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' Columns come from the designer and are bound through DataPropertyName below, so
        ' automatic generation is off to avoid duplicated columns.
        dgvDescEcom.AutoGenerateColumns = False
        btnAceptar.Image = My.Resources.Resources.tilde_negra
        btnCancelar.Image = My.Resources.Resources.cross

        'Mapeo de las columnas del DataGrid (previamente agragadas por designer) con la clase ArchivoRespBco
        DocumentoDataGridViewCol.DataPropertyName = "vNDoc"
        vAsociadoDataGridViewCol.DataPropertyName = "vAyN"
        colImporte.DataPropertyName = "Importe"
        colEstado.DataPropertyName = "Confirmado"
        colDetalle.DataPropertyName = "DescripcionConfirmacion"

        ConfigurarFormatos()

        If HistorialDisponible() Then
            Dim page As New TabPage("Procesados")
            page.Controls.Add(New ucHistorialArchivos("NBCH"))
            Me.tcProcesarArchivo.TabPages.Add(page)
        End If
    End Sub

    Private Sub ConfigurarFormatos()
        cmbFormato.Items.Clear()
        cmbFormato.Items.Add("Débito Directo (DD)")
        cmbFormato.Items.Add("Débito Automático (DA)")
        cmbFormato.SelectedIndex = 0
    End Sub

    Private Sub btnSeleArchivo_Click(sender As Object, e As EventArgs) Handles btnSeleArchivo.Click

        Try
            VaciarRegistros()
            ' Index 0 is DD because of the item order in ConfigurarFormatos.
            Dim isDD As Boolean = (cmbFormato.SelectedIndex = 0)
            Cls.ImportarArchivo(isDD)
            ' Set only after ImportarArchivo returns without throwing, so a failed import keeps
            ' the previous format.
            esDDImportado = isDD

            ' The SortList wrapper gives the grid a sortable binding source over the same records
            ' that ActualizarTotales reads.
            dgvDescEcom.DataSource = New SortList(Of ClConvenios.ArchivoRespBco)(Cls.lstArchivoRespBco)
            btnAceptar.Enabled = True


            ActualizarTotales()
            If Cls.Archivo IsNot Nothing Then
                ' Any non-empty text here describes an earlier run of this file, and acceptance is
                ' disabled so it cannot be imputed twice.
                Dim noProcesado = Cls.Archivo.YaProcesado
                If noProcesado <> "" Then
                    MessageBox.Show("Este archivo ya fue procesado:" & vbCrLf &
                                    noProcesado & vbCrLf &
                                    "No se va a poder procesar de nuevo salvo que se revierta la corrida anterior.",
                                    "Archivo ya procesado",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
                    btnAceptar.Enabled = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error en la importación" & vbCrLf & ex.Message, "Error Importar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Example: importes 100 "SI", 50 "NO" and 25.25 "si" give 3 records, 2 confirmed, 1 not
    ''' confirmed, Total 175.25 and Total Confirmados 125.25. Records with any other Confirmado
    ''' value count only in the overall total.
    ''' </summary>
    Private Sub ActualizarTotales()
        Dim lista = Cls.lstArchivoRespBco

        lblRegistros.Text = "Cantidad de Registros: " & lista.Count

        Dim procesables = lista.Where(Function(x) x.Confirmado = "SI").Count
        lblCantProcesar.Text = "Cant. confirmados: " & procesables

        Dim noProcesables = lista.Where(Function(x) x.Confirmado = "NO").Count
        lblCantNoProcesados.Text = "No confirmados: " & noProcesables

        Dim importeTotal = lista.Sum(Function(x) x.Importe)
        Dim importeConfirmado = lista.Where(Function(x) x.Confirmado = "SI").Sum(Function(x) x.Importe)
        ' Both sums are rounded to two decimals and shown as currency in the current culture.
        lblTotal.Text = String.Format("Total: {0} | Total Confirmados: {1}", String.Format("{0:C}", Math.Round(importeTotal, 2)), String.Format("{0:C}", Math.Round(importeConfirmado, 2)))
    End Sub

    Private Sub VaciarRegistros()
        dgvDescEcom.DataSource = Nothing
        dgvDescEcom.Refresh()
        lblRegistros.Text = "Cantidad de Registros: 0"
        lblCantProcesar.Text = "Cant. confirmados: 0"
        lblCantNoProcesados.Text = "No confirmados: 0"
        lblTotal.Text = "Total: 0"
    End Sub

#Region "Pintar filas segun estado"
    ''' <summary>
    ''' ErrorEntidad is checked first, so a row with an entity error shows red even when confirmed.
    ''' Rows without a bound item keep the default style.
    ''' </summary>
    Private Sub dgvDescEcom_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles dgvDescEcom.RowPrePaint
        Dim row As DataGridViewRow = dgvDescEcom.Rows(e.RowIndex)

        If row.DataBoundItem Is Nothing Then
            Exit Sub
        End If

        Dim data As ClConvenios.ArchivoRespBco = DirectCast(row.DataBoundItem, ClConvenios.ArchivoRespBco)

        If data.ErrorEntidad = "SI" Then
            'Error de Entidad obtenida
            row.DefaultCellStyle.BackColor = Color.LightCoral
            row.DefaultCellStyle.SelectionBackColor = Color.DarkRed
        ElseIf data.Confirmado = "SI" Then
            'Procesado
            row.DefaultCellStyle.BackColor = Color.LightGreen
            row.DefaultCellStyle.SelectionBackColor = Color.DarkGreen
        Else
            'El resto de anulados y/o pendientes
            row.DefaultCellStyle.BackColor = Color.LightYellow
            row.DefaultCellStyle.SelectionBackColor = Color.Goldenrod
        End If
    End Sub
#End Region

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim tipoDebito As String
        If esDDImportado Then
            tipoDebito = "Débito Directo (DD)"
        Else
            tipoDebito = "Débito Automático (DA)"
        End If

        ' Any answer other than Yes aborts before validation and before the account check, with
        ' nothing written.
        If MessageBox.Show("¿Desea procesar el archivo de " & tipoDebito & " e imputar el proceso al " & dtpFechaImputacion.Value.ToShortDateString & "?", "Atención", MessageBoxButtons.YesNo) <> DialogResult.Yes Then
            Exit Sub
        End If

        If ValidateChildren = False Then Exit Sub

        Dim ok As Boolean = False

        ' A zero credit account parameter is treated as not configured, and processing stops
        ' before any transaction is opened.
        If cfg_Configuracion.Param_CTA_CREDITO_NBCH = 0 Then
            MessageBox.Show("No se ha configurado la cuenta de crédito NBCH. Verifique la configuración e intente nuevamente.",
                            "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' ProcesarRptaBco runs inside this transaction, so the commit or rollback covers all of
        ' its writes together.
        Cls.IniciarTrn()
        Try
            ' Disabling the form blocks further clicks while processing runs.
            Me.Enabled = False
            Cls.ProcesarRptaBco(dtpFechaImputacion.Value)
            Cls.gettrn.Commit()
            ok = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(ex.Message)
            Me.Enabled = True
        End Try
        Me.Enabled = True


        ' On success the form closes. On failure it stays open with the imported data, so the user
        ' can retry.
        If ok Then
            MessageBox.Show("La operación se registró con éxito.", "Proceso Completado", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnAceptar.Enabled = False
            Me.Close()
        End If
    End Sub
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub
End Class
