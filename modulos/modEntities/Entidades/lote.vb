Imports MySql.Data.MySqlClient

Partial Public Class lote
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Batch data tied by integer id to a posnet and a usuario, with its opening and closing dates.
    ''' </summary>
    Public Property e_c As String
    Public Property fecha_apertura As Date
    Public Property fecha_cierre As Date
    Public Property nro_lote As Integer
    Public Property posnet_id As Integer
    Public Property usuario_id As Integer
    ''' <summary>
    ''' Forwards to the base Fill and returns its Boolean unchanged.
    ''' </summary>
    Public Function FillBylote(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

End Class
