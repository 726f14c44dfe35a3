Imports MySql.Data.MySqlClient

Partial Public Class hoja_ruta_comprobante
    Inherits TablaDB.ClsEntidadAbstract

End Class
