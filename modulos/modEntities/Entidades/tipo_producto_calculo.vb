Imports MySql.Data.MySqlClient

Partial Public Class tipo_producto_calculo
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A NULL tipo reads back as an empty string, never Nothing.
    ''' </summary>
    Public Property tipo As String

End Class
