Imports Telerik.WinControls
Imports modEntities

Public Class FrmFECompRecibidos
    Dim Cls As New ClsFacturaElectronica
    Dim lstFacturasNoEncontradas As List(Of factura)

    Private Sub FrmFECompConsultar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Aplicar Estilo del formulario
        modEstilos.ClsEstilo.AplicarEstilo(CType(Me, Form), ClsVariablesSesion.Instancia)

        'DESHABILITO EL CHECKBOX DE SELECCIONAR TODOS
        ckbSeleccionarTodos.Enabled = False

        'DESHABILITO EL BOTON DE ENVIAR MAIL
        btnEnviarMail.Enabled = False

        'Pongo en Blanco la cantidad de facturas no registradas 
        lblCantNoBD.Text = ""
    End Sub

    ''' <summary>
    ''' TERMINA DE CARGAR LOS DATOS DEL DATA GRID VIEW
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvFacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturas.DataBindingComplete
        'Cantidad de facturas no encontradas en la BD
        Dim cantidad As Integer = 0

        ' Declared outside the Try so the Catch can close the same progress form.
        Dim frmBarProgress As New Form
        'Creo un mensaje de completado para las filas si corresponde
        Dim msj As String = ""

        ' Any exception stops the loop and is shown, so later rows keep no "Factura Cargada" or
        ' "Motivo" value. The rows counted before the error still drive the label and buttons below.
        Try
            'Inicio la barra de Progreso
            frmBarProgress = modFunciones.FuncUtiles.CargarBarraDeProgreso("Procesando...")


            For Each fila As DataGridViewRow In Me.dgvFacturas.Rows
                msj = ""

                Dim fecha As DateTime
                ' The cell text is converted to DateTime implicitly, using the current culture. An
                ' empty or unparseable date throws here and ends the whole loop through the Catch
                ' below.
                fecha = fila.Cells("colFecha").Value.ToString.Trim

                'AGARRO EL NRO DESDE Y LE COMPLETO CON CEROS A IZQUIERDA SI A LA PRIMERA FILTRA NO LA TIENE
                Dim ptoVta As String = modFunciones.FuncUtiles.CerosAIzq(fila.Cells("colPtoVta").Value.ToString.Trim, 4, "0")
                Dim nro As String = modFunciones.FuncUtiles.CerosAIzq(fila.Cells("colNroDesde").Value.ToString.Trim, 8, "0")

                ' The lookup key is point of sale, a dash, then the number. The widths 4 and 8
                ' passed above decide whether it matches the stored invoice number.
                Dim nroComp As String = ptoVta & "-" & nro

                '1) OBTENGO EL IDENTIFICADOR DEL PROVEEDOR
                Dim prov As New entidad
                prov = entidad.FillByCuitDniProv(fila.Cells("colNroDoc").Value.ToString.Trim)

                'POR AHORA QUE SE CARGUEN LOS COMPROBANTES RECIBIDOS DE FACTURAS REGISTRADAS O NO, YA SEA MONOTRIBUTISTAS O NO
                'Para mostrar la alerta del resaltado amarillo, se debe traer TODAS las facturas
                Dim lstFacturas As New List(Of factura)
                ' Without a supplier, lstFacturas stays empty, so the row also falls into the red
                ' "not found" branch.
                If IsNothing(prov) = False AndAlso prov.id > 0 Then
                    lstFacturas = factura.FillListByParameters(ClsVariablesSesion.Instancia.getConn, nroComp, DateTime.MinValue, DateTime.MinValue, prov.id, True, "PROVEEDOR", 0, "AMBOS", True)
                Else
                    msj &= vbCrLf & " No se encontró el Prov."
                End If

                'SI NO ENCONTRO LA FACTURA, RESALTO LA FILA
                If lstFacturas.Count = 0 Then
                    fila.Cells("colCargada").Value = "NO"
                    fila.DefaultCellStyle.BackColor = Color.Red
                    cantidad += 1

                    ' Missing invoices start out checked, so they are sent unless the user
                    ' unchecks them.
                    fila.Cells("colSeleccionar").Value = True
                    msj &= vbCrLf & " No se encontró la factura en la BD."
                ElseIf lstFacturas.Count > 1 Then
                    'SI ENCONTRO MAS DE UNA FACTURA, HAGO UN FILTRADO PARA VER SI ENTRE LAS DISTINTAS FACTURAS ENCONTRADAS HAY ALGUNA QUE POSEE LA MISMA FECHA
                    lstFacturas = lstFacturas.FindAll(Function(x) x.fecha >= fecha.AddDays(-7) And x.fecha <= fecha.AddDays(7))

                    ' Several candidates in the window mark the row yellow and list their numbers.
                    ' Zero or one left after filtering still counts as loaded.
                    If lstFacturas.Count > 1 Then
                        fila.DefaultCellStyle.BackColor = Color.LightYellow
                        msj &= String.Format("{0}", vbCrLf) & String.Join(String.Format("{0}", vbCrLf), lstFacturas.Select(Function(f) f.nro_factura))
                    End If
                    fila.Cells("colCargada").Value = "SI"
                Else
                    fila.Cells("colCargada").Value = "SI"
                End If

                fila.Cells("colMotivo").Value = msj.Trim
            Next

            'Cierro la barra de progreso
            modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBarProgress)
        Catch ex As Exception
            'Cierro la barra de progreso
            modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBarProgress)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        ' The checkbox and the mail button are only enabled here, when at least one row was not
        ' found.
        If cantidad > 0 Then
            lblCantNoBD.Text = "# No Registradas en la BD: " & cantidad

            'Habilito el check de seleccionar todos
            ckbSeleccionarTodos.Enabled = True

            'Habilito el botón de enviar mail
            btnEnviarMail.Enabled = True
        Else
            lblCantNoBD.Text = ""
            ckbSeleccionarTodos.Enabled = False
            btnEnviarMail.Enabled = False
        End If
    End Sub

    Private Sub FrmFECompConsultar_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview on the form lets Escape reach this handler even when the grid has focus.
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Seleccionar Archivo del Usuario
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnSeleccionarArchivo_Click(sender As Object, e As EventArgs) Handles btnSeleccionarArchivo.Click
        Try
            Cls.SeleccionarArchivo()
            ' A table with columns but no rows is still bound, so the binding handler runs and
            ' clears the count.
            If Cls.table.Rows.Count > 0 Or Cls.table.Columns.Count > 0 Then
                Me.dgvFacturas.DataSource = Cls.table
            End If

        Catch ex As Exception
            'No se pudo generar un listado con el archivo del usuario
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' ARMA EL LISTADO DE PROVEEDORES CON SUS MENSAJES A ENVIAR
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnEnviarMail_Click(sender As Object, e As EventArgs) Handles btnEnviarMail.Click
        Dim seEnvio As Boolean = False
        Dim msjError As String = ""

        If Me.dgvFacturas.Rows.Count > 0 Then
            ArmarListadoAEnviar(seEnvio, msjError)

            ' Any() on a String is true when it has at least one character. seEnvio holds the
            ' result of the last send attempt, and earlier failures show only through msjError.
            If Not seEnvio Or msjError.Any = True Then
                MessageBox.Show(msjError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            MessageBox.Show("Se realizó el envío de forma correcta", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' ARMA EL LISTADO DE PROVEEDORES A ENVIAR COMUNICACION
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ArmarListadoAEnviar(ByRef seEnvio As Boolean, ByRef msjError As String)
        'CARGO LOS PROVEEDORES QUE SE NECESITA MANDAR EL MAIL
        Dim lstProv As New List(Of modFunciones.FuncUtiles.datoCadena)

        'POR CADA FILA CHEQUEO SI ESTA SELECCIONADA el check
        For Each fila As DataGridViewRow In Me.dgvFacturas.Rows
            ' CBool of an unset cell gives False, so rows never touched count as unchecked.
            If CBool(fila.Cells("colSeleccionar").Value) Then
                'Como está seleccionada, agrego los datos de la grilla
                'LE AGREGO EL PTO. VTA. PARA DISTINGUILO MEJOR AL COMPROBANTE
                Dim nroComp As String = fila.Cells("colTipo").Value.ToString.Trim & " " & fila.Cells("colPtoVta").Value.ToString.Trim & "-" & fila.Cells("colNroDesde").Value.ToString.Trim & " " & fila.Cells("colFecha").Value.ToString.Trim

                Dim agregar As New modFunciones.FuncUtiles.datoCadena(fila.Cells("colNroDoc").Value.ToString.Trim, nroComp)
                lstProv.Add(agregar)
            End If
        Next

        Dim lstProvsAEnviar As New List(Of proveedor)

        ' Rows are grouped by the issuer document number, so each supplier gets a single mail
        ' listing all of its selected invoices.
        Dim agrupadoEntidad = lstProv.GroupBy(Function(dc As modFunciones.FuncUtiles.datoCadena) dc.id, Function(id As String, a As IEnumerable(Of modFunciones.FuncUtiles.datoCadena)) New With {Key .id = id, Key .Group = a}).ToList()

        For Each agrupado In agrupadoEntidad
            Dim entidadProveedor = entidad.FillByCuitDniProv(agrupado.id)

            ' Suppliers with no entity in the database are skipped without any message.
            If entidadProveedor.id > 0 Then
                Dim lstNoEncontrados = agrupado.Group.ToList

                'BUSCO EL PROVEEDOR POR ENTIDAD
                Dim prov = proveedor.FillListByEntidad(entidadProveedor.id, ClsVariablesSesion.Instancia.getConn)

                If prov.Any Then
                    ' Only the first supplier record of the entity receives the mail.
                    Dim pr = prov.First

                    Dim lstFacturasStr As List(Of String) = lstNoEncontrados.Select(Function(x) x.valor).ToList
                    'ARMO EL MAIL A ENVIAR
                    ArmarMailProveedor(pr, lstFacturasStr, seEnvio, msjError)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' ARMA EL MENSAJE A ENVIAR AL PROVEEDOR
    ''' </summary>
    ''' <param name="prov"></param>
    ''' <remarks></remarks>
    Private Sub ArmarMailProveedor(ByVal prov As proveedor, ByVal lstFacturasStr As List(Of String), ByRef seEnvio As Boolean, ByRef msjError As String)
        Dim lstFacturas As String = String.Join(String.Format("{0}", vbCrLf), lstFacturasStr)

        'ENVIO EL MAIL
        modEntidad.ClsCampaniaComunicacion.EnviarPlantillaFacturasProveedor(prov.entidad_id, "MIS COMPROBANTES AFIP", lstFacturas, False, seEnvio)

        'SI NO PUDO ENVIARLO
        If seEnvio = False Then
            ' One line is appended per failed supplier, so the final message covers all failures.
            msjError &= String.Format("Error: No se pudo enviar la factura por mail - Proveedor: {0} / {1} {2}", prov.ApellidoProv, prov.Entidad.v_FirstMail, vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' SELECCIONA TODAS LAS FILAS DE LA GRILLA
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ckbSeleccionarTodos_CheckedChanged(sender As Object, e As EventArgs) Handles ckbSeleccionarTodos.CheckedChanged
        'SELECCIONO TODAS LAS LINEAS SIN PROBLEMAS
        If Me.dgvFacturas.Rows.Count > 0 Then

            If ckbSeleccionarTodos.Checked = True Then
                'SELECCIONO TODOS LOS GIROS PARA PODER MODIFICAR LOS QUE NO ESTEN CARGADOS
                For Each fila As DataGridViewRow In Me.dgvFacturas.Rows
                    ' Only red rows get checked.
                    If fila.DefaultCellStyle.BackColor = System.Drawing.Color.Red Then
                        fila.Cells("colSeleccionar").Value = True
                    End If
                Next
            Else
                'DESELECCIONO TODOS LOS GIROS
                For Each fila As DataGridViewRow In Me.dgvFacturas.Rows
                    ' Unchecking clears every row, including rows the user checked by hand.
                    fila.Cells("colSeleccionar").Value = False
                Next
            End If
        End If
    End Sub

    Private Sub btnInfoFormato_Click(sender As Object, e As EventArgs) Handles btnInfoFormato.Click
        If pnInfoFormato.Visible Then
            pnInfoFormato.Visible = False
        Else
            pnInfoFormato.Visible = True
        End If
    End Sub

    Private Sub dgvFacturas_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvFacturas.CellContentClick
        If Not dgvFacturas.CurrentRow Is Nothing Then
            If Not dgvFacturas.CurrentRow.DataBoundItem Is Nothing Then
                If e.ColumnIndex = colSeleccionar.Index Then
                    ' The grid is read-only, so the checkbox does not toggle by itself and is
                    ' flipped here.
                    dgvFacturas.CurrentRow.Cells("colSeleccionar").Value = Not dgvFacturas.CurrentRow.Cells("colSeleccionar").Value
                    If Not dgvFacturas.CurrentRow.Cells("colSeleccionar").Value Then
                        ' The box is cleared with its CheckedChanged handler detached, so the other
                        ' rows keep their selection.
                        RemoveHandler ckbSeleccionarTodos.CheckedChanged, AddressOf ckbSeleccionarTodos_CheckedChanged
                        ckbSeleccionarTodos.Checked = False
                        AddHandler ckbSeleccionarTodos.CheckedChanged, AddressOf ckbSeleccionarTodos_CheckedChanged
                    End If
                End If
            End If
        End If
    End Sub
End Class
