' Builds the form for "X" pre-invoices on top of the credit/debit note form. Its constructors
' prepare Cls from a note type plus an entity or invoice, or copy an existing prefactura into
' Cls.Factura. Load then locks the type, point of sale and number. Saving checks the lines and a
' zero balance, may ask for a communication in a dialog, and then writes the communication and the
' prefactura in one transaction. A failure rolls that transaction back and clears the ids. Option
' Compare Text makes comparisons such as EstadoFila = "U" ignore case.
Option Compare Text

Public Class FrmPreNotaCD
	Inherits modVentas.FrmNotaCD

	<Obsolete("Las NC/ND deberían ser siempre a partir de una factura.")>
	Sub New(tipoNota As String, entidad As modEntities.entidad, Optional comunicacion As modEntities.comunicacion = Nothing)
		MyBase.New(tipoNota, entidad, False, comunicacion)
		InitializeComponent()

		Me.Name = "FrmPreNotaCD"
	End Sub

	Sub New(tipoNota As String, factura As modEntities.factura)
		MyBase.New(tipoNota, factura, Nothing, modEntities.ClsVariablesSesion.Instancia, False)

		InitializeComponent()

		Me.Name = "FrmPreNotaCD"
	End Sub

	''' <summary>
	''' A debit note started from an invoice always allows cheques.
	''' </summary>
	Sub New(factura As modEntities.factura)
		MyBase.New("DEBITO", factura, Nothing, modEntities.ClsVariablesSesion.Instancia, False)

		InitializeComponent()
		Me.Name = "FrmPreNotaCD"
		Me.PermiteCheques = True
	End Sub
	''' <summary>
	''' No base constructor is called here, so the base's parameterless one runs. The loaded invoice
	''' is unlinked from its prefactura, and both are marked "U" so that Load keeps the stored
	''' number. Cheques are allowed only if some line carries a cheque movement with a positive id.
	''' </summary>
	Sub New(prefactura As modEntities.prefactura)
		InitializeComponent()
		Me.Name = "FrmPreNotaCD"

		Cls.Prefactura = prefactura
		Cls.CargarFacturaFromPrefactura(Nothing, Nothing, False, "")

		Cls.Factura.prefactura_id = 0
		Cls.Factura.Prefactura = Nothing

		Cls.Prefactura.EstadoFila = "U"c
		Cls.Factura.EstadoFila = "U"c
		Me.PermiteCheques = Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.Cheque_Movimiento.id > 0)
	End Sub

	Private Sub FrmNotaCreditoDebito_Load(sender As Object, e As EventArgs) Handles Me.Load
		Me.Text = "Prefactura de Cliente: " & Cls.Factura.Entidad.AyN

		Me.lblTitulo.Text = "Prefactura de " & Cls.Factura.v_Prefijo
		Me.cbxTipo.Items.Clear()
		Me.cbxTipo.Items.Add("X")
		Me.cbxTipo.Text = "X"
		Me.cbxTipo.Enabled = False

		Dim x As New List(Of modEntities.pto_vta)
		' The branch's point of sale with the branch's number, the one the pre-note's number starts with.
		Dim a As modEntities.pto_vta = If(modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(p) p.nro = modEntities.ClsVariablesSesion.Instancia.Sucursal.nro), New modEntities.pto_vta)
		a.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
		a.nro = a.Sucursal.nro

		x.Add(a)

		' Only one choice is offered and the box is disabled, so the save always uses this point
		' of sale.
		Me.cbxPtoVta.DataSource = x
		Me.cbxPtoVta.Enabled = False
		Me.cbxPtoVta.Text = a.vNro

		' For an existing prefactura, only the part after the dash is shown, so "0003-00000125"
		' shows "00000125". With no dash, IndexOf gives -1 and the whole string is kept.
		If Me.cls.Prefactura.EstadoFila = "U" Then
			Dim idx = Me.cls.Prefactura.nro_prefactura.IndexOf("-")
			Me.txtNroFact.Text = modFunciones.FuncUtiles.CerosAIzq(Me.cls.Prefactura.nro_prefactura.Substring(idx + 1), 8, "0", True)
		Else
			Me.txtNroFact.Text = modFunciones.FuncUtiles.CerosAIzq(Me.cls.Prefactura.ReturnLastNro(), 8, "0", True)
		End If

		Me.cls.Factura.tipo = "X"
		Me.txtNroFact.Enabled = False

		Me.chkConsumidorFinal.Visible = False
	End Sub

	Private Sub tsbGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
		Dim OK As Boolean
		' Because And does not short-circuit, all three checks run even when there are no lines.
		If (ValidateChildren() And Me.cls.Factura.lst_FacturaLinea.Count > 0 And ValidarLineas()) Then

			If CalcularDiferencia() = 0 Then
				With Me.cls.Prefactura
					.fecha = Me.dtpFecha.Value
					' Joins the point-of-sale number and the shown number, passed through
					' CerosAIzq with widths 4 and 8, around the dash that Load splits on.
					.nro_prefactura = modFunciones.FuncUtiles.CerosAIzq(CType(Me.cbxPtoVta.SelectedItem, modEntities.pto_vta).nro, 4, "0", True) & "-" & modFunciones.FuncUtiles.CerosAIzq(Me.txtNroFact.Text, 8, "0", True)
					.tipo_factura = Me.cls.Factura.tipo_factura
					.entidad_id = Me.cls.Factura.entidad_id
					.usuario_id = CInt(Me.cbxVendedor.SelectedValue)
					.pto_vta_id = CInt(Me.cbxPtoVta.SelectedValue)
					.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id

					.Comunicacion_linea.Comunicacion = Me.Cls.Factura.Comunicacion_linea.Comunicacion
					.Comunicacion_linea.comunicacion_id = Me.Cls.Factura.Comunicacion_linea.comunicacion_id

					' Keeps the registering user of an edited prefactura and sets it only on first
					' save.
					If .usuario_registra_id = 0 Then .usuario_registra_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
					.observaciones = Me.txtObservacion.Text
				End With

				With Me.Cls.Prefactura
					' The communication step runs only when communication categories exist.
					If modEntities.ClsEnumerados.Instancia.lst_ComunicacionCat.Count > 0 Then
						If .id = 0 Then
							.Comunicacion_linea.observaciones = "Nueva Prefactura Nro.: " & .nro_prefactura
						Else
							.Comunicacion_linea.observaciones = "Modificación de la Prefactura Nro.: " & .nro_prefactura
						End If
						.Comunicacion_linea.motivo_id = modEntities.motivo.getMotivoId("PREFACTURA", modEntities.motivo.getMotivoId(.tipo_factura, 0, "CLIENTE"), "CLIENTE")
						.Comunicacion_linea.entidad_id = .entidad_id
						If .Comunicacion_linea.Comunicacion.id = 0 Then
							.Comunicacion_linea.Comunicacion.Entidad = .Entidad
							.Comunicacion_linea.Comunicacion.entidad_id = .entidad_id
							.Comunicacion_linea.Comunicacion.comunicacion_cat_id = modEntities.comunicacion_cat.getComunicacionCatId("FACTURACION", "CLIENTE")
						End If

						Dim comF As New modComunicacion.FrmComunicacion(.Comunicacion_linea, "CLIENTE", False, False)
						' Cancelling the dialog ends the save before any transaction is opened.
						If comF.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
						.Comunicacion_linea = comF.Tag

						Me.ClsCom.Comunicacion_linea = .Comunicacion_linea
					End If

					' The transaction starts after the dialog, so it is never held open while the
					' user is editing.
					Me.cls.IniciarTrn()
					Try

						If modEntities.ClsEnumerados.Instancia.lst_ComunicacionCat.Count > 0 Then
							' The communication is saved first so that its line id can be stored
							' on the prefactura before it is persisted.
							Me.ClsCom.PersistirComunicacion(0)
							.comunicacion_linea_id = Me.ClsCom.comunicacion_linea.id
						End If

						Me.cls.PersistirPrefactura("", Me.cls.Prefactura.tipo_factura = "NOTA DE CREDITO")

						Me.cls.gettrn.Commit()
						OK = True

					Catch ex As Exception
						' After the rollback, LimpiarObjetos clears the ids assigned by the failed
						' attempt, so that a retry inserts the rows again.
						Me.cls.gettrn.Rollback()
						MessageBox.Show("Ha ocurrido un error." & vbNewLine & ex.Message)
						Call LimpiarObjetos()
					End Try
				End With

				If OK Then
					Me.DialogResult = System.Windows.Forms.DialogResult.OK
					Call MessageBox.Show("¡Alta exitosa!" & vbNewLine & "Los  fueron dados de alta con exito", My.Resources.Resources.ATENCION)
					Me.Close()
				End If

			Else
				Call MessageBox.Show("Verifique que la diferencia a cobrar y a pagar sea CERO", "Diferencia", MessageBoxButtons.OK)
			End If
		End If
	End Sub

	''' <summary>
	''' New prefacturas and communications (EstadoFila "N") lose their ids. Every line and payment
	''' always loses its id and its link to the prefactura.
	''' </summary>
	Private Sub LimpiarObjetos()
		With Me.cls.Prefactura
			If .EstadoFila = "N" Then
				.id = 0
			End If
			If .Comunicacion_linea.Comunicacion.EstadoFila = "N" Then
				.Comunicacion_linea.Comunicacion.id = 0
				.Comunicacion_linea.comunicacion_id = 0
			End If
			For Each pl As modEntities.prefactura_linea In .lst_PrefacturaLinea
				pl.id = 0
				pl.prefactura_id = 0
			Next
			For Each pp As modEntities.prefactura_pago In .lst_PrefacturaPago
				pp.id = 0
				pp.prefactura_id = 0
			Next
		End With
	End Sub
End Class
