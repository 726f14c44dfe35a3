Imports MySql.Data.MySqlClient

Partial Public Class fiscal_lote_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
