Imports Xunit
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modVentas

''' <summary>Los rangos de CAI que guarda y borra ClsCAI, como lo hace FrmCaiAltaModificar.</summary>
<Collection("BaseDatos")>
Public Class ClsCAITests
    ''' <summary>
    ''' Each test opens the session again, so the shared connection and the main window exist before
    ''' ClsCAI or any command uses them.
    ''' </summary>
    Public Sub New()
        AbrirSesion()
    End Sub

    Private Shared Function Contar(sql As String, id As Integer) As Integer
        Using cmd As New MySqlCommand(sql, ClsVariablesSesion.Instancia.getConn)
            cmd.Parameters.AddWithValue("@id", id)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Gives the CAI held by cls a new range and saves it in its own committed transaction. With
    ''' cantidad_autorizada 1000, a range starting at 1 ends at 1000 and one starting at 1001 ends
    ''' at 2000. Returns the id the line received when saved.
    ''' </summary>
    Private Shared Function GuardarRango(cls As ClsCAI, desde As Integer) As Integer
        cls.cai_linea = New cai_linea With {.Cai = cls.cai, .tipo_comprobante = "FACTURA A", .pto_vta_id = 1, .nro_desde = desde, .cantidad_autorizada = 1000}
        cls.IniciarTrn()
        cls.InsertUpdateCaiLinea()
        cls.gettrn.Commit()
        Return cls.cai_linea.id
    End Function

    <Fact>
    Public Sub GuardaElCaiConSusRangos()
        Dim cls As New ClsCAI
        ' The prefix plus a month-to-millisecond timestamp keeps this number apart from CAIs left
        ' by earlier runs on the same database.
        cls.cai.nro = "7" & Now.ToString("MMddHHmmssfff")
        cls.cai.fecha = Today : cls.cai.vencimiento = Today.AddYears(1)
        GuardarRango(cls, 1)
        GuardarRango(cls, 1001)
        Assert.True(cls.cai.id > 0)
        Dim leido As New cai
        leido.Fill(cls.cai.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(cls.cai.nro, leido.nro)
        ' Ranges are sorted by nro_desde before their ends are compared, so the check does not
        ' depend on the order in which they load.
        Assert.Equal({1000, 2000}, leido.lstCaiLinea.OrderBy(Function(x) x.nro_desde).Select(Function(x) x.vNroHasta).ToArray)
    End Sub

    <Fact>
    Public Sub BorrarElUltimoRangoBorraElCaiYLoRegistra()
        Dim cls As New ClsCAI
        cls.cai.nro = "8" & Now.ToString("MMddHHmmssfff")
        Dim idLinea = GuardarRango(cls, 1)
        Dim idCai = cls.cai.id
        cls.IniciarTrn()
        ' DeleteCaiLinea acts on cls.cai_linea, which here is the CAI's only range, so the asserts
        ' expect the CAI row gone too and a log row naming the line id.
        cls.DeleteCaiLinea()
        cls.gettrn.Commit()
        Assert.Equal(0, Contar("SELECT COUNT(*) FROM cai WHERE id = @id", idCai))
        Assert.Equal(0, Contar("SELECT COUNT(*) FROM cai_linea WHERE id = @id", idLinea))
        Assert.Equal(1, Contar("SELECT COUNT(*) FROM log WHERE tabla = 'cai_linea' AND adicionales LIKE CONCAT('%', @id, '%') AND log LIKE '%eliminó%'", idLinea))
    End Sub
End Class
