Imports modEntities

''' <summary>Cálculos de los cupones de tarjeta.</summary>
Public Class ClsCalculos
    Inherits ClsMain

    Private ReadOnly ses As ClsVariablesSesion

    Public Sub New(ses As ClsVariablesSesion)
        Me.ses = ses
    End Sub

    ''' <summary>
    ''' Arma los gastos del cupón (lst_TarjetaCuponGastos): el arancel del comercio y el costo financiero que
    ''' asume el comercio según la promoción del cupón, cada uno con su percepción por guardar. Devuelve los
    ''' problemas encontrados ("" si ninguno).
    ''' </summary>
    Public Function CalcularGastosCupon(pt As pago_tarjeta) As String
        pt.lst_TarjetaCuponGastos.Clear()
        If pt.tarjeta_cobro_id = 0 Then Return "El cupón " & pt.cupon & " no tiene plan de tarjeta."
        Dim importe = If(pt.importe <> 0, pt.importe, pt.Pago.importe)
        Dim errores = ""
        If importe = 0 Then errores = "El cupón " & pt.cupon & " no tiene importe."
        Agregar(pt, "ARANCEL COMERCIO", pt.porcentaje_comercio, importe)
        Agregar(pt, "COSTO FINANCIERO BANCO", pt.porcentaje_banco, importe)
        Return errores
    End Function

    Private Shared Sub Agregar(pt As pago_tarjeta, concepto As String, porcentaje As Decimal, importe As Decimal)
        If porcentaje = 0 Then Exit Sub
        Dim monto = Math.Round(importe * porcentaje / 100, 2, MidpointRounding.AwayFromZero)
        Dim g As New tarjeta_cupon_gastos With {.pago_tarjeta_id = pt.id, .descripcion = concepto, .porcentaje = porcentaje, .importe = monto}
        g.Tarjeta_Percepcion = New tarjeta_percepcion With {.descripcion = concepto, .porcentaje = porcentaje, .importe = monto, .fecha = pt.fecha}
        pt.lst_TarjetaCuponGastos.Add(g)
    End Sub
End Class
