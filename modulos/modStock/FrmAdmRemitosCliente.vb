Imports modEntities

''' <summary>Remitos directos de un cliente: listado, ubicar uno y anular sus líneas vigentes (la mercadería vuelve al stock).</summary>
Public Class FrmAdmRemitosCliente
    Inherits FrmAdmPestania

    Private ReadOnly _cliente As cliente

    Public Sub New(sesion As ClsVariablesSesion, cliente As cliente)
        MyBase.New("Remitos")
        _cliente = cliente
        ' The base class runs this on the current row, shows any exception as a message and then
        ' reloads the list.
        AgregarAccion("Anular remito", Sub(o) AnularRemito(CType(o, remito)))
    End Sub

    Protected Overrides Function Cargar() As List(Of KeyValuePair(Of Object, Object))
        If _cliente Is Nothing OrElse _cliente.id = 0 Then Return MyBase.Cargar()
        Dim cls As New ClsRemitoStkCliente
        ' Nothing dates become Date.MinValue, which means no date limit; sucursal 0 means every
        ' branch; annulled remitos are kept and remitos with a proveedor are left out.
        cls.CargarRemitosCliente(Nothing, Nothing, _cliente.entidad_id, 0, False, False, False)
        Return cls.lstRemito.Select(Function(r) New KeyValuePair(Of Object, Object)(r, New With {r.id, r.fecha, .Anulado = r.anulado <> 0,
            .Lineas = r.lst_RemitoLinea.Count, .SinFacturar = r.vTieneLineasSinFacturar})).ToList
    End Function

    Public Sub tbcRemitos_SelectedIndexChanged(sender As Object, e As EventArgs)
        Refrescar()
    End Sub

    Public Sub UbicarRemito(remito As remito)
        Ubicar(remito.id)
    End Sub

    Private Sub AnularRemito(r As remito)
        ' An annulled remito, or a No from the user, leaves everything unchanged.
        If r.anulado <> 0 OrElse MessageBox.Show("¿Anular el remito " & r.id & "?", "Atención", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return
        Dim cls As New ClsRemitoStkCliente With {.Remito = r}
        cls.IniciarTrn()
        Try
            ' The defaults return the goods to their deposits and annul the remito once none of
            ' its lines is left in force.
            cls.AnularLineasRemitoCliente(r.lst_RemitoLinea)
            cls.gettrn.Commit()
        Catch
            cls.gettrn.Rollback()
            ' The rethrown error reaches the catch in AgregarAccion, which shows it to the user.
            Throw
        End Try
    End Sub
End Class
