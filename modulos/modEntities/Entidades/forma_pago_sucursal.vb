Imports MySql.Data.MySqlClient

Partial Public Class forma_pago_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' This is the key that forma_pago.lst_forma_pago_sucursal matches through
    ''' RefList("forma_pago_id").
    ''' </summary>
    Public Property forma_pago_id As Integer
    Public Property sucursal_id As Integer

End Class
