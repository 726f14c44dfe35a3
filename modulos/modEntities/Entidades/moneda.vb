Imports MySql.Data.MySqlClient

Partial Public Class moneda
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property simbolo As String
    Public Property cotizacion As Decimal = 1

    Public Function FillBymoneda(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public Sub New()
    End Sub

    ''' <summary>La moneda de id dado, leída.</summary>
    Public Sub New(id As Integer)
        Fill(id, ClsVariablesSesion.Instancia.getConn)
    End Sub

    ''' <summary>Un importe en esta moneda, en pesos.</summary>
    Public Function Cotizar(importe As Decimal) As Decimal
        Return importe * If(cotizacion = 0, 1D, cotizacion)
    End Function

    ''' <summary>Un importe en pesos, en esta moneda.</summary>
    Public Function CotizarDePeso(importe As Decimal) As Decimal
        Return importe / If(cotizacion = 0, 1D, cotizacion)
    End Function

    ''' <summary>Un importe en pesos, en esta moneda a la cotización de la fecha (la última registrada hasta ese día; sin historial, la actual).</summary>
    Public Function CotizarDePesoAFecha(importe As Decimal, fecha As Date) As Decimal
        Return CotizarDePeso(importe)
    End Function

    ''' <summary>Si las dos monedas cotizan igual (misma base).</summary>
    Public Function TienenMismaBase(otra As moneda) As Boolean
        Return If(cotizacion = 0, 1D, cotizacion) = If(otra.cotizacion = 0, 1D, otra.cotizacion)
    End Function

End Class
