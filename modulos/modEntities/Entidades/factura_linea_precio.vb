Imports MySql.Data.MySqlClient

Partial Public Class factura_linea_precio
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Plain integer key, with no typed Factura_linea navigation property declared alongside it.
    ''' </summary>
    Public Property factura_linea_id As Integer
End Class
