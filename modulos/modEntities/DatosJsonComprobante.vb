''' <summary>Los datos que una factura o prefactura guarda en su columna json.</summary>
Public Class DatosJsonComprobante
    ''' <summary>Los ids de las entidades garantes del contrato en cuenta corriente.</summary>
    Public Property lstIdGarantesContratoCtaCte As New List(Of Integer)

    Public Shared Function Leer(json As String) As DatosJsonComprobante
        If String.IsNullOrWhiteSpace(json) Then Return New DatosJsonComprobante
        Dim d = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DatosJsonComprobante)(json)
        If d Is Nothing Then d = New DatosJsonComprobante
        If d.lstIdGarantesContratoCtaCte Is Nothing Then d.lstIdGarantesContratoCtaCte = New List(Of Integer)
        Return d
    End Function

    ''' <summary>Las entidades garantes, leídas.</summary>
    Public Function Garantes() As List(Of entidad)
        If lstIdGarantesContratoCtaCte.Count = 0 Then Return New List(Of entidad)
        Return TablaDB.ClsEntidadAbstract.FillListBy(Of entidad)(ClsVariablesSesion.Instancia.getConn, "id", lstIdGarantesContratoCtaCte)
    End Function
End Class
