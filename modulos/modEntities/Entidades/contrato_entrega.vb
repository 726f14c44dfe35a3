Imports MySql.Data.MySqlClient

Partial Public Class contrato_entrega
    Inherits TablaDB.ClsEntidadAbstract

End Class
