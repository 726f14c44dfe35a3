Imports MySql.Data.MySqlClient

Partial Public Class prefactura_impuesto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property prefactura_id As Integer
    Public Property factura_id As Integer
    ''' <summary>
    ''' importe is added unchanged into prefactura.v_Total for every row not marked "D".
    ''' </summary>
    Public Property importe As Decimal
    Public Property impuesto_id As Integer
End Class
