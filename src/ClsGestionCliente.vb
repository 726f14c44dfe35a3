Imports modEntities

Public Class ClsGestionCliente
    Inherits ClsMain

    Private _Cliente As cliente
    Property Cliente() As cliente
        Set(value As cliente)
            _Cliente = value
        End Set
        Get
            ' Lazily creates the cliente on first read, so Get never returns Nothing, even after
            ' the setter assigns Nothing.
            If _Cliente Is Nothing Then
                _Cliente = New cliente
            End If
            Return _Cliente
        End Get
    End Property

End Class
