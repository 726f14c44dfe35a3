Imports Xunit
Imports modEntities

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit creates a new instance for each test, so the constructor opens a fresh session before
''' every test. The assembly attribute above makes all tests run one at a time over that shared
''' session.
''' </summary>
Public Class PersistenciaTests
    Public Sub New()
        BaseDatos.AbrirSesion()
    End Sub

    ''' <summary>
    ''' The connection is read from the session singleton on each access instead of being kept in a
    ''' field.
    ''' </summary>
    Private ReadOnly Property Conn As MySql.Data.MySqlClient.MySqlConnection
        Get
            Return ClsVariablesSesion.Instancia.getConn
        End Get
    End Property

    <Fact>
    Public Sub UnClienteSeGuardaSeLeeSeModificaYSeBorra()
        Dim c As New cliente With {.nombre = "ANA", .apellido = "PEREZ", .ApeyNom = "PEREZ, ANA", .cupo = 1000D}
        ' Insert returns the new id, which is also used afterwards as the entidad id.
        Dim id = c.Insert(Conn, Nothing)
        Assert.True(id > 0)

        Dim leido As New cliente
        Assert.True(leido.FillBycliente(id, Conn))
        Assert.Equal("PEREZ, ANA", leido.ApeyNom)
        Assert.Equal(1000D, leido.cupo)
        ' A row read from the database is marked "U", so the InsertUpdate below updates it instead
        ' of inserting.
        Assert.Equal("U", leido.EstadoFila)

        leido.ApeyNom = "PEREZ, ANA MARIA"
        leido.cupo = 2000D
        ' The changes are checked on a second, freshly read object, so they must have reached the
        ' database.
        leido.InsertUpdate(Conn, Nothing)
        Dim otra As New cliente
        otra.FillBycliente(id, Conn)
        Assert.Equal("PEREZ, ANA MARIA", otra.ApeyNom)
        Assert.Equal(2000D, otra.cupo)

        ' Marking the row "D" turns InsertUpdate into a delete. The entidad with the same id must
        ' also be gone afterwards.
        otra.EstadoFila = "D"
        otra.InsertUpdate(Conn, Nothing)
        Assert.False(New cliente().FillBycliente(id, Conn))
        Assert.False(New entidad().Fill(id, Conn))
    End Sub

    <Fact>
    Public Sub UnaListaRelacionadaSeVuelveALeerAlPonerlaEnNothing()
        Dim f As New factura With {.fecha = Date.Today, .nro_factura = "0001-00000001"}
        f.Insert(Conn, Nothing)
        Try
            Dim l1 As New factura_linea With {.factura_id = f.id, .descripcion = "UNO", .cantidad = 1}
            l1.Insert(Conn, Nothing)
            ' The first access loads the related list. Line l2 is inserted after that and is not
            ' seen, because the loaded list is kept.
            Assert.Single(f.lst_FacturaLinea)

            Dim l2 As New factura_linea With {.factura_id = f.id, .descripcion = "DOS", .cantidad = 2}
            l2.Insert(Conn, Nothing)
            Assert.Single(f.lst_FacturaLinea)

            ' Setting the list to Nothing makes the next access read it again, now with both lines
            ' in insertion order.
            f.lst_FacturaLinea = Nothing
            Assert.Equal({"UNO", "DOS"}, f.lst_FacturaLinea.Select(Function(x) x.descripcion).ToArray)
        Finally
            ' The cleanup goes through the reloaded list, so both lines are deleted before the
            ' invoice.
            For Each l In f.lst_FacturaLinea
                l.Delete(Conn, Nothing)
            Next
            f.Delete(Conn, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub GetValorGuardaElValorPorDefectoCuandoFalta()
        ' A Guid suffix gives a parameter name that does not exist yet, so the first call has to
        ' create it.
        Dim nombre = "PRUEBA " & Guid.NewGuid.ToString("N")
        Try
            Assert.Equal("7", parametro.GetValor(nombre, "7", "Parámetro de prueba"))
            ' The stored "7" wins over the new default "9", and the Single below shows no second
            ' row was added for sucursal_id 0.
            Assert.Equal("7", parametro.GetValor(nombre, "9", "Parámetro de prueba"))
            Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(Conn, "nombre", nombre, "sucursal_id", 0))
        Finally
            ' The cleanup filters only by name, so rows for any sucursal are removed.
            For Each p In TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(Conn, "nombre", nombre)
                p.Delete(Conn, Nothing)
            Next
        End Try
    End Sub
End Class
