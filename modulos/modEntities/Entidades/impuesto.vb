Imports MySql.Data.MySqlClient

Partial Public Class impuesto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property tipo As String
    Public Property cuenta_id As Integer

    ''' <summary>La cuenta contable del impuesto de nombre (IVA, SUNTUARIO...), tipo (DEBITO, CREDITO) y alícuota dados (0: cualquiera); 0 si no hay.</summary>
    Public Shared Function getCuentaId(nombre As String, tipo As String, valor As Decimal) As Integer
        Dim i = FillListWhere(Of impuesto)(ClsVariablesSesion.Instancia.getConn, "nombre = @p0 AND tipo = @p1 AND (@p2 = 0 OR valor = @p2) ORDER BY id", nombre, tipo, valor).FirstOrDefault
        Return If(i Is Nothing, 0, i.cuenta_id)
    End Function

    Public Property valor As Decimal
End Class
