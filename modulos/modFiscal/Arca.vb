Imports System.Runtime.CompilerServices
Imports modEntities

''' <summary>What the invoice screens show of the last-number query to ARCA.</summary>
Public Enum EstadoArca
    Ninguno
    Invisible
    Consultando
    Buscando
    Conectado
    SinConexion
    Expirado
    TimeOut
End Enum

''' <summary>Answer of the last-number query: the state to show, the last number authorized and the service's message.</summary>
Public Class ResultadoArca
    Public Property Estado As EstadoArca
    Public Property UltimoNro As Integer
    Public Property Mensaje As String = ""

    Public ReadOnly Property Exito As Boolean
        Get
            Return Estado = EstadoArca.Conectado
        End Get
    End Property
End Class

''' <summary>The kind of voucher (factura.tipo_factura: VENTA, NOTA DE CREDITO, NOTA DE DEBITO).</summary>
Public Structure tipo_comprobante_fiscal
    Public ReadOnly tipo_factura As String

    Public Sub New(tipo_factura As String)
        Me.tipo_factura = tipo_factura
    End Sub

    Public Shared Widening Operator CType(tipo_factura As String) As tipo_comprobante_fiscal
        Return New tipo_comprobante_fiscal(tipo_factura)
    End Operator

    Public Overrides Function ToString() As String
        Return tipo_factura
    End Function
End Structure

Public Module ArcaPtoVta
    ''' <summary>Asks ARCA the last number authorized for the point of sale, the letter (A, B, C) and the kind of voucher.</summary>
    <Extension>
    Public Function ObtenerDatosArca(pv As pto_vta, tipo As String, codFiscal As tipo_comprobante_fiscal) As ResultadoArca
        Dim fe As New ClsFiscalElectronica
        Try
            Dim ultimo = fe.UltimoAutorizado(CInt(Val(pv.vNro)), AFIP_Fe_Param.CodigoComprobante(tipo, If(codFiscal.tipo_factura, "VENTA")))
            If ultimo < 0 Then Return New ResultadoArca With {.Estado = EstadoArca.SinConexion, .Mensaje = fe.Errmensaje}
            Return New ResultadoArca With {.Estado = EstadoArca.Conectado, .UltimoNro = ultimo}
        Catch ex As Exception
            Return New ResultadoArca With {.Estado = EstadoArca.SinConexion, .Mensaje = ex.Message}
        End Try
    End Function
End Module
