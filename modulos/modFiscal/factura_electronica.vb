Imports modEntities
Imports modFiscal.wsfev1
Imports Newtonsoft.Json

''' <summary>The electronic request stored with an invoice (factura.fe_request), to read and change its payment due date.</summary>
Public Class factura_electronica
    Public Property Factura As factura
    Public Property FECAERequest As FECAERequest

    Public Sub New(factura As factura)
        Me.Factura = factura
        ' A blank or empty fe_request leaves FECAERequest as Nothing, and the members below then
        ' see no detail rows.
        If Not String.IsNullOrWhiteSpace(factura.fe_request) Then FECAERequest = JsonConvert.DeserializeObject(Of FECAERequest)(factura.fe_request)
    End Sub

    Private ReadOnly Property Detalles As IEnumerable(Of FECAEDetRequest)
        Get
            ' This covers both a missing request and a request without details. In those cases
            ' fe_TieneFchVtoPago is False, fe_FchVtoPago is Date.MinValue and SetFechaVtoPago
            ' changes nothing.
            If FECAERequest Is Nothing OrElse FECAERequest.FeDetReq Is Nothing Then Return Enumerable.Empty(Of FECAEDetRequest)
            Return FECAERequest.FeDetReq
        End Get
    End Property

    Public ReadOnly Property fe_TieneFchVtoPago As Boolean
        Get
            Return Detalles.Any(Function(d) Not String.IsNullOrEmpty(d.FchVtoPago))
        End Get
    End Property

    Public ReadOnly Property fe_FchVtoPago As Date
        Get
            Dim d = Detalles.FirstOrDefault(Function(x) Not String.IsNullOrEmpty(x.FchVtoPago))
            ' Date.MinValue means that no detail carries a due date. The stored text must be
            ' exactly yyyyMMdd, or ParseExact throws.
            Return If(d Is Nothing, Date.MinValue, Date.ParseExact(d.FchVtoPago, "yyyyMMdd", Nothing))
        End Get
    End Property

    Public Sub SetFechaVtoPago(fecha As Date)
        For Each d In Detalles
            ' Every detail gets the same date. Only the deserialized object changes;
            ' factura.fe_request keeps its old JSON unless the caller serializes FECAERequest
            ' back.
            d.FchVtoPago = fecha.ToString("yyyyMMdd")
        Next
    End Sub
End Class
