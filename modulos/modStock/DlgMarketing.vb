Imports modEntities

''' <summary>Elige una campaña de marketing. Tag: el marketing elegido.</summary>
Public Class DlgMarketing
    Inherits DlgBuscar

    Public Sub New()
        Text = "Marketing"
    End Sub

    Protected Overrides Function Buscar(texto As String) As List(Of KeyValuePair(Of Object, Object))
        ' An empty text lists every campaign; otherwise the description must contain the text,
        ' ignoring case, with a missing description treated as empty. The campaign itself is
        ' returned, and only its description and date are shown.
        Return ClsEnumerados.Instancia.lst_marketing.FindAll(Function(m) texto = "" OrElse If(m.descripcion, "").IndexOf(texto, StringComparison.OrdinalIgnoreCase) >= 0).
            Select(Function(m) New KeyValuePair(Of Object, Object)(m, New With {m.descripcion, m.fecha})).ToList
    End Function
End Class
