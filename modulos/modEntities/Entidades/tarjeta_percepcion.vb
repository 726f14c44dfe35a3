Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_percepcion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property descripcion As String
    Public Property fecha As Date
    ''' <summary>
    ''' importe and porcentaje are separate columns; nothing here derives one from the other.
    ''' </summary>
    Public Property importe As Decimal
    Public Property porcentaje As Decimal
End Class
