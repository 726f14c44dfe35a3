Imports MySql.Data.MySqlClient

Partial Public Class entidad_retencion_percepcion
    Inherits TablaDB.ClsEntidadAbstract

End Class
