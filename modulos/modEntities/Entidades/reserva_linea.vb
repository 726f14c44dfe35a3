Imports MySql.Data.MySqlClient

Partial Public Class reserva_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property reserva_id As Integer
    Public Property factura_linea_id As Integer
End Class
