Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>El control del número de un CAI nuevo en FrmCaiAltaModificar.</summary>
<Collection("BaseDatos")>
Public Class FrmCaiAltaModificarTests
    <Fact>
    Public Sub UnNumeroDeCaiYaUsadoSeRechaza()
        AbrirSesion()
        Dim existente As New cai With {.nro = "9" & Now.ToString("MMddHHmmssfff"), .fecha = Today, .vencimiento = Today}
        existente.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ClsEnumerados.Instancia.lstCai = Nothing
        Using frm As New FrmCaiAltaModificar
            frm.Show()
            Dim numero = frm.Controls.Find("tbxNumero", True).First
            Dim controlar = GetType(FrmCaiAltaModificar).GetMethod("ControlarDatosCai", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            numero.Text = existente.nro
            Assert.False(CBool(controlar.Invoke(frm, Nothing)))
            numero.Text = existente.nro & "1"
            Assert.True(CBool(controlar.Invoke(frm, Nothing)))
        End Using
    End Sub
End Class
