Imports MySql.Data.MySqlClient

Partial Public Class salutacion_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cliente_id As Integer
    Public Property factura_id As Integer

    Public Property salutacion_id As Integer
    ''' <summary>
    ''' Date.MinValue is written as NULL, and a NULL or invalid stored date reads back as
    ''' Date.MinValue.
    ''' </summary>
    Public Property fecha_salutacion As Date
    Public Property vEnviado As Boolean
End Class
