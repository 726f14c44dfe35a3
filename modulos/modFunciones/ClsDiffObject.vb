Imports System.ComponentModel

''' <summary>
''' Las diferencias entre dos estados de un mismo objeto: cada propiedad de tipo simple cuyo valor
''' cambió, con el valor anterior y el nuevo.
''' </summary>
Public Class ClsDiffObject

    Public Class Diferencia
        Public Property Propiedad As String
        Public Property Anterior As String
        Public Property Nuevo As String

        Public Overrides Function ToString() As String
            Return $"{Propiedad}: {Anterior} -> {Nuevo}"
        End Function
    End Class

    Public ReadOnly Property lstDiferencias As New List(Of Diferencia)

    Public Sub New(anterior As Object, nuevo As Object)
        For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(nuevo)
            If p.IsReadOnly OrElse Not EsSimple(p.PropertyType) OrElse p.Name = "EstadoFila" Then Continue For
            Dim a = Convert.ToString(If(anterior Is Nothing, Nothing, p.GetValue(anterior)))
            Dim n = Convert.ToString(p.GetValue(nuevo))
            If a <> n Then lstDiferencias.Add(New Diferencia With {.Propiedad = p.Name, .Anterior = a, .Nuevo = n})
        Next
    End Sub

    ''' <summary>Las diferencias en una línea: "campo: anterior -> nuevo; ...".</summary>
    Public ReadOnly Property vDiferenciasEnLinea As String
        Get
            Return String.Join("; ", lstDiferencias)
        End Get
    End Property

    Private Shared Function EsSimple(t As Type) As Boolean
        Dim u = If(Nullable.GetUnderlyingType(t), t)
        Return u.IsPrimitive OrElse u.IsEnum OrElse u Is GetType(String) OrElse u Is GetType(Decimal) OrElse u Is GetType(Date)
    End Function
End Class
