Imports MySql.Data.MySqlClient

Partial Public Class prepago_retencion
    Inherits TablaDB.ClsEntidadAbstract

End Class
