Imports modEntities

''' <summary>La caja que afecta una operación: la operación de caja abierta.</summary>
Public Class ClsCaja
    Inherits ClsMain

    ''' <summary>La operación de caja abierta de la sesión, o la última abierta de una caja de la sucursal; Nothing (con aviso) si no hay.</summary>
    Public Shared Function OperacionQueAfectaACaja(suc As sucursal) As caja_operacion
        Dim op = ClsVariablesSesion.Instancia.CajaOperacion
        If op IsNot Nothing AndAlso op.id <> 0 AndAlso op.cierre = Date.MinValue AndAlso op.sucursal_id = suc.id Then Return op
        Dim lst = TablaDB.ClsEntidadAbstract.FillListWhere(Of caja_operacion)(Nothing,
                  "cierre IS NULL AND sucursal_id = @p0 ORDER BY apertura DESC", suc.id)
        If lst.Any Then Return lst.First
        MessageBox.Show("No hay una caja abierta en la sucursal " & suc.nombre & ".", "Caja", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return Nothing
    End Function

    ''' <summary>La caja dada si tiene una operación abierta; Nothing (con aviso) si no.</summary>
    Public Shared Function OperacionQueAfectaACaja(c As caja) As caja
        If c IsNot Nothing AndAlso c.id <> 0 AndAlso
           TablaDB.ClsEntidadAbstract.FillListWhere(Of caja_operacion)(Nothing, "cierre IS NULL AND caja_id = @p0", c.id).Any Then Return c
        MessageBox.Show("La caja del comprobante no está abierta.", "Caja", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return Nothing
    End Function
End Class
