' Loads a file of received invoices into a grid and checks each row against the database, using
' the supplier's document number and the voucher number. It then lets the user email the selected
' rows to their suppliers. Binding the table loaded by Cls triggers DataBindingComplete, which
' colours and preselects rows and enables the select-all box and mail button only when some
' invoice is missing. The mail button reads the colSeleccionar cells, groups the rows by document
' number and sends one template message per supplier. The red row background set during binding is
' the marker the select-all box relies on.
Imports Telerik.WinControls.UI
Imports System.Text.RegularExpressions
Imports modEntidad
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports MySql.Data.MySqlClient

Public Class FrmFECompRecibidos
    ''' <summary>
    ''' Holds the table filled by SeleccionarArchivo, which becomes the grid's data source.
    ''' </summary>
    Dim Cls As New ClsFacturaElectronica
    Private lstFacturasNoEncontradas As List(Of factura)

    Private Sub FrmFECompConsultar_Load(sender As Object, e As EventArgs) Handles Me.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' Both stay disabled until a binding finds at least one invoice missing from the database.
        ckbSeleccionarTodos.Enabled = False
        btnEnviarMail.Enabled = False

        lblCantNoBD.Text = ""


    End Sub

    ''' <summary>
    ''' Runs after every rebinding of the grid. For each row it looks up the supplier, then the
    ''' invoice, and writes SI/NO and a reason into the row.
    ''' </summary>
    Private Sub dgvFacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturas.DataBindingComplete
        Dim cnt = 0
        Dim frmBarra As New Form
        Dim msjErr As String = ""
        Try
            frmBarra = FuncUtiles.CargarBarraDeProgreso("Procesando...")

            For Each dgvRw As DataGridViewRow In dgvFacturas.Rows
                msjErr = ""
                ' A value that cannot convert to Date throws here, and the outer Catch then skips
                ' every remaining row.
                Dim fww As Date = dgvRw.Cells("colFecha").Value.ToString.Trim
                ' Point of sale and number are padded to widths 4 and 8 and joined with a dash, so
                ' 3 and 125 become 0003-00000125.
                Dim punto As String = FuncUtiles.CerosAIzq(dgvRw.Cells("colPtoVta").Value.ToString.Trim, 4, "0", True)
                Dim desde As String = FuncUtiles.CerosAIzq(dgvRw.Cells("colNroDesde").Value.ToString.Trim, 8, "0", True)
                Dim nroComp As String = punto & "-" & desde

                Dim entRsp As New Entidad
                entRsp = Entidad.FillByCuitDniProv(dgvRw.Cells("colNroDoc").Value.ToString.Trim)

                Dim lstFactEnc As New List(Of factura)
                ' With no supplier found, lstFactEnc stays empty, so the row also falls into the
                ' not-found branch and carries both messages.
                If entRsp IsNot Nothing AndAlso entRsp.id > 0 Then
                    lstFactEnc = factura.FillListByParameters(
                        ClsVariablesSesion.Instancia.getConn, nroComp, Nothing, Nothing, entRsp.id, True, "PROVEEDOR"
                    )
                Else
                    msjErr &= vbNewLine & " No se encontró el Prov."
                End If

                ' Missing invoices turn red, are counted for the label and are preselected for
                ' mailing.
                If lstFactEnc.Count = 0 Then
                    dgvRw.Cells("colCargada").Value = "NO"
                    dgvRw.DefaultCellStyle.BackColor = Color.Red
                    cnt += 1

                    dgvRw.Cells("colSeleccionar").Value = True
                    msjErr &= vbNewLine & " No se encontró la factura en la BD."

                ElseIf lstFactEnc.Count > 1 Then
                    ' Several matches are narrowed to invoices dated within seven days of the file
                    ' date, inclusive; for the 10th, the 3rd through the 17th remain.
                    lstFactEnc = lstFactEnc.FindAll(Function(x) x.fecha >= fww.AddDays(-7) And x.fecha <= fww.AddDays(7))
                    ' Rows still ambiguous after the date filter turn yellow and list the
                    ' candidate numbers as the reason. A row is marked SI whatever the filter
                    ' leaves.
                    If lstFactEnc.Count > 1 Then
                        dgvRw.DefaultCellStyle.BackColor = Color.LightYellow
                        msjErr &= String.Join($"{vbNewLine}", lstFactEnc.Select(Function(f) f.nro_factura))
                    End If

                    dgvRw.Cells("colCargada").Value = "SI"

                Else
                    dgvRw.Cells("colCargada").Value = "SI"
                End If
                dgvRw.Cells("colMotivo").Value = msjErr.Trim

            Next

            ' The progress form is closed on both the normal and the error path.
            FuncUtiles.CerrarBarraDeProgreso(frmBarra)

        Catch ex As Exception
            FuncUtiles.CerrarBarraDeProgreso(frmBarra)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        ' cnt only counts the rows processed before any failure.
        If cnt > 0 Then
            lblCantNoBD.Text = "# No Registradas en la BD: " & cnt

            ckbSeleccionarTodos.Enabled = True
            btnEnviarMail.Enabled = True
        Else
            lblCantNoBD.Text = ""

            ckbSeleccionarTodos.Enabled = False
            btnEnviarMail.Enabled = False
        End If

    End Sub

    Private Sub FrmFECompConsultar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub btnSeleccionarArchivo_Click(sender As Object, e As EventArgs) Handles btnSeleccionarArchivo.Click
        Try
            Cls.SeleccionarArchivo()
            ' Binds when the table has rows or at least columns, so a header-only file still shows
            ' its structure.
            If Cls.table.Rows.Count > 0 Or Cls.table.Columns.Count > 0 Then
                dgvFacturas.DataSource = Cls.table
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnEnviarMail_Click(sender As Object, e As EventArgs) Handles btnEnviarMail.Click
        Dim seEnvio As Boolean = False
        Dim msjError As String = ""

        If dgvFacturas.Rows.Count > 0 Then
            ArmarListadoAEnviar(seEnvio, msjError)

            ' seEnvio reflects only the last supplier sent, while msjError accumulates every
            ' failure. If nothing was selected, seEnvio stays False and an empty error box
            ' appears.
            If Not seEnvio Or msjError.Any Then
                MessageBox.Show(msjError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Se realizó el envío de forma correcta", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Collects each selected row as a pair of document number and a text line "type point-number
    ''' date", using the unpadded grid values.
    ''' </summary>
    Private Sub ArmarListadoAEnviar(ByRef seEnvio As Boolean, ByRef msjError As String)
        Dim lstFacturasReg As New List(Of FuncUtiles.datoCadena)
        For Each dgvRw As DataGridViewRow In dgvFacturas.Rows
            If CBool(dgvRw.Cells("colSeleccionar").Value) = True Then
                Dim valor As String = dgvRw.Cells("colTipo").Value.ToString.Trim & " " &
                                      dgvRw.Cells("colPtoVta").Value.ToString.Trim & "-" &
                                      dgvRw.Cells("colNroDesde").Value.ToString.Trim & " " &
                                      dgvRw.Cells("colFecha").Value.ToString.Trim
                Dim fact As New FuncUtiles.datoCadena(dgvRw.Cells("colNroDoc").Value.ToString.Trim, valor)
                lstFacturasReg.Add(fact)
            End If
        Next


        Dim lstProv As New List(Of proveedor)
        ' Grouping by document number yields one message per supplier listing all of its selected
        ' invoices. Suppliers without an entity or a provider record are skipped without any
        ' message.
        For Each fact In (From dc In lstFacturasReg Group By dc.id Into Group).ToList()
            Dim entRsp As Entidad = Entidad.FillByCuitDniProv(fact.id)
            If entRsp.id > 0 Then
                Dim lstProvRsp As List(Of proveedor) = proveedor.FillListByEntidad(entRsp.id, ClsVariablesSesion.Instancia.getConn)
                If lstProvRsp.Any Then
                    ' Only the first provider linked to the entity is used for sending.
                    Dim prov0 = lstProvRsp.First
                    Dim lstFactStr = fact.Group.Select(Function(x) x.valor).ToList()

                    ArmarMailProveedor(prov0, lstFactStr, seEnvio, msjError)
                End If
            End If
        Next

    End Sub

    Private Sub ArmarMailProveedor(prov As proveedor, lstFacturasStr As List(Of String), ByRef seEnvio As Boolean, ByRef msjError As String)
        ' Each invoice line becomes one line of the listing inserted into the template.
        Dim listado As String = String.Join($"{vbNewLine}", lstFacturasStr)

        ClsCampaniaComunicacion.EnviarPlantillaFacturasProveedor(
            prov.entidad_id,
            "MIS COMPROBANTES AFIP",
            listado,
            False,
            seEnvio
        )

        If Not (seEnvio) Then
            ' Appends one line per failed supplier, naming the provider and its first email
            ' address.
            msjError &= $"Error: No se pudo enviar la factura por mail - Proveedor: {prov.ApellidoProv} / {prov.Entidad.v_FirstMail} {vbNewLine}"
        End If
    End Sub

    ''' <summary>
    ''' Checking the box selects only red rows and leaves the others unchanged. Unchecking it clears
    ''' the selection on every row.
    ''' </summary>
    Private Sub ckbSeleccionarTodos_CheckedChanged(sender As Object, e As EventArgs) Handles ckbSeleccionarTodos.CheckedChanged
        If dgvFacturas.Rows.Count > 0 Then
            If ckbSeleccionarTodos.Checked Then
                For Each dgvRw As DataGridViewRow In dgvFacturas.Rows
                    If dgvRw.Index >= 0 Then
                        ' Red is the not-found marker set during binding.
                        If dgvRw.DefaultCellStyle.BackColor = Color.Red Then
                            dgvRw.Cells("colSeleccionar").Value = True
                        End If
                    End If
                Next
            Else
                For Each dgvRw As DataGridViewRow In dgvFacturas.Rows
                    If dgvRw.Index >= 0 Then
                        dgvRw.Cells("colSeleccionar").Value = False
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the panel that explains the expected file format.
    ''' </summary>
    Private Sub btnInfoFormato_Click(sender As Object, e As EventArgs) Handles btnInfoFormato.Click
        If pnInfoFormato.Visible = True Then
            pnInfoFormato.Visible = False
        Else
            pnInfoFormato.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The checkbox cell is toggled by code on each content click, ignoring clicks on rows with no
    ''' bound item.
    ''' </summary>
    Private Sub dgvFacturas_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvFacturas.CellContentClick
        If dgvFacturas.CurrentRow IsNot Nothing AndAlso dgvFacturas.CurrentRow.DataBoundItem IsNot Nothing Then
            If e.ColumnIndex = colSeleccionar.Index Then
                dgvFacturas.CurrentRow.Cells("colSeleccionar").Value = (Not dgvFacturas.CurrentRow.Cells("colSeleccionar").Value)

                If Not dgvFacturas.CurrentRow.Cells("colSeleccionar").Value Then
                    ' The box is cleared with its CheckedChanged handler detached, so the other
                    ' rows keep their selection.
                    RemoveHandler ckbSeleccionarTodos.CheckedChanged, AddressOf ckbSeleccionarTodos_CheckedChanged
                    ckbSeleccionarTodos.Checked = False
                    AddHandler ckbSeleccionarTodos.CheckedChanged, AddressOf ckbSeleccionarTodos_CheckedChanged
                End If
            End If
        End If
    End Sub
End Class
