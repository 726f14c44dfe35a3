Imports MySql.Data.MySqlClient

Partial Public Class gift_card
    Inherits TablaDB.ClsEntidadAbstract

End Class
