Imports MySql.Data.MySqlClient

Partial Public Class contrato_excepcion
    Inherits TablaDB.ClsEntidadAbstract

End Class
