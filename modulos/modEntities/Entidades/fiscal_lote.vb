Imports MySql.Data.MySqlClient

Partial Public Class fiscal_lote
    Inherits TablaDB.ClsEntidadAbstract

End Class
