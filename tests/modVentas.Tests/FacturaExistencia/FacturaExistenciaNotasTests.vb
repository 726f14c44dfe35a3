Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>La pantalla de venta con notas de crédito, promociones y cheques.</summary>
<Collection("BaseDatos")>
Public Class FacturaExistenciaNotasTests
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>Una factura guardada de dos unidades de un producto con cuenta contable.</summary>
    Private Shared Function FacturaGuardada(ByRef prod As producto) As factura
        Dim fac = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS NOTA", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO NOTA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        prod.rubro_id = r.id
        prod.Update(conn, Nothing)
        Return ClsFacturaVtaTests.Facturar(fac).Factura
    End Function

    <Fact>
    Public Sub LaPreNotaDeCreditoSeFacturaDesdeLaPantallaDeVenta()
        Dim prod As producto = Nothing
        Dim fac = FacturaGuardada(prod)
        ' La prenota de toda la factura, como la guarda FrmPreNotaCD.
        Using frm As New FrmPreNotaCD("CREDITO", fac)
            frm.Show()
            Dim nota = CType(GetType(FrmNotaCD).GetField("Cls", Flags).GetValue(frm), ClsFacturaVta)
            With nota.Prefactura
                .fecha = ClsMain.FechaHoy
                .nro_prefactura = frm.Controls.Find("cbxPtoVta", True).First.Text & "-" & frm.Controls.Find("txtNroFact", True).First.Text
                .tipo_factura = nota.Factura.tipo_factura
                .entidad_id = nota.Factura.entidad_id
                .usuario_id = 1
                .sucursal_id = 1
            End With
            nota.IniciarTrn()
            nota.PersistirPrefactura("", False)
            nota.gettrn.Commit()
        End Using
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Dim avisos As List(Of String)
        Using frm As New FrmAdmPrefacturas(cli)
            frm.Show()
            avisos = FrmAdmPrefacturasTests.GuardandoLaVenta(Sub() GetType(FrmAdmPrefacturas).GetMethod("btnCargarFactura_Click", Flags).Invoke(frm, {Nothing, EventArgs.Empty}))
        End Using
        Dim nc = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", cli.id).Where(Function(f) f.tipo_factura = "NOTA DE CREDITO").ToList
        Assert.True(nc.Count = 1, String.Join(" | ", avisos))
        Assert.Equal(-242D, nc(0).v_TotalFactura)
        Assert.Equal(fac.lst_FacturaLinea.First.id, nc(0).lst_FacturaLinea.Single.CredDeb.factura_linea_id)
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(Nothing, "proceso_id", nc(0).proceso_id)
        Assert.NotEmpty(asiento)
        Assert.Equal(asiento.Sum(Function(l) l.debe), asiento.Sum(Function(l) l.haber))
    End Sub
End Class
