Imports MySql.Data.MySqlClient

Partial Public Class promocion_linea_combinable
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' promocion_linea.lstPromocionLineaCombinable gathers these rows by this column.
    ''' </summary>
    Public Property promocion_linea_id As Integer
End Class
