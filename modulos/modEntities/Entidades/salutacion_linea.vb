Imports MySql.Data.MySqlClient

Partial Public Class salutacion_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cliente_id As Integer
    Public Property factura_id As Integer
End Class
