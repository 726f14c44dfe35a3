Imports MySql.Data.MySqlClient

Partial Public Class indicaciones
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cantidad As Decimal
    Public Property codigo As String
    Public Property desc_alias As String
    Public Property descripcion As String
    Public Property idSector As String
    Public Property tipo_unidad As String
End Class
