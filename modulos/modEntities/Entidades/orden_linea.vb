Imports MySql.Data.MySqlClient

''' <summary>Un estado por el que pasó una orden de trabajo.</summary>
Partial Public Class orden_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_id As Integer
    Public Property estado As String
    Public Property fechahora As Date
    Public Property usuario_id As Integer
    Public Property sucursal_id As Integer
End Class
