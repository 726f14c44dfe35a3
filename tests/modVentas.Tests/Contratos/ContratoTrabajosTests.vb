Imports System.Windows.Forms
Imports modEntities
Imports modVentas
Imports Xunit

''' <summary>Los trabajos sobre un contrato guardado, desde el menú de FrmContrato como los hace el usuario.</summary>
<Collection("BaseDatos")>
Public Class ContratoTrabajosTests

    ''' <summary>FrmContrato del cliente del contrato, con el contrato elegido.</summary>
    Private Shared Function Pantalla(cls As ClsContrato) As FrmContrato
        Dim frm As New FrmContrato(cls.Cliente)
        frm.Show()
        Return frm
    End Function

    ''' <summary>Hace la acción y, en la pantalla del contrato que se abre, toca una vez lo que pide <paramref name="editar"/> y guarda.</summary>
    Private Shared Sub EnLaPantallaDelContrato(accion As Action, editar As Action(Of Form))
        Dim hecho As Boolean = False
        ConDialogos(accion, Sub(d)
                                If hecho OrElse TypeOf d IsNot FrmContratoServicio Then Return
                                hecho = True
                                ' Fuera del Tick, para que el reloj siga contestando los avisos que abre el guardado.
                                d.BeginInvoke(Sub()
                                                  editar(d)
                                                  Control(Of Button)(d, "btnGuardar").PerformClick()
                                              End Sub)
                            End Sub)
    End Sub

    <Fact>
    Public Sub RenovarDaDeBajaElContratoYCreaOtroConSusServicios()
        Dim cls = ContratosTests.ContratoGuardado(800D, 1)
        Using frm = Pantalla(cls)
            EnLaPantallaDelContrato(Sub() Clic(frm, "btnRenovar_Click"), Sub(d) Control(Of TextBox)(d, "txtNroComprobante").Text = "8" & Now.ToString("HHmmss"))
        End Using
        Dim viejo As New contrato
        viejo.Fill(cls.Contrato.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(ClsMain.FechaHoy, viejo.fecha_baja.Date)
        Dim nuevo = Assert.Single(contrato.FillListByActivos(ClsVariablesSesion.Instancia.getConn), Function(x) x.cliente_id = cls.Cliente.id)
        Assert.Equal(cls.Contrato.id.ToString, nuevo.getAdicional("contrato_renovado_id"))
        Assert.Equal(800D, Assert.Single(nuevo.lstContratoServicio).importe)
    End Sub
End Class
