Imports modEntities

''' <summary>Existencias de productos (por cantidad o de stock individual) a elegir en las ventas y contratos.</summary>
Public Class ClsProductoExistencia
    Inherits ClsMain

    ''' <summary>
    ''' Pide al usuario la cantidad a tomar de la existencia: entera salvo tipoNumero "D", entre 0 y cantMax (si no es 0).
    ''' Un producto de stock individual vale 1 sin preguntar, salvo siemprePedirCantidadComun. Cancelar devuelve 0.
    ''' </summary>
    Public Shared Function SolicitarCantidades(pe As npProductoExistencia, tipoNumero As String, siemprePedirCantidadComun As Boolean,
                                               Optional cantMax As Decimal = 0, Optional Mensaje As String = "") As Decimal
        If pe.Producto IsNot Nothing AndAlso pe.Producto.es_producto_stk AndAlso Not siemprePedirCantidadComun Then Return 1D
        Dim texto = If(String.IsNullOrEmpty(Mensaje), "Indique la cantidad de " & If(pe.Producto Is Nothing, "", pe.Producto.descripcion), Mensaje)
        If cantMax > 0 Then texto &= " (máximo " & cantMax & ")"
        Do
            Dim ingresado = InputBox(texto, "Cantidad", If(pe.cantidad > 0, pe.cantidad, 1D).ToString)
            If ingresado = "" Then Return 0D
            Dim cantidad As Decimal
            If Decimal.TryParse(ingresado, cantidad) AndAlso cantidad > 0 AndAlso (cantMax = 0 OrElse cantidad <= cantMax) _
               AndAlso (tipoNumero = "D" OrElse cantidad = Math.Truncate(cantidad)) Then Return cantidad
            MessageBox.Show("La cantidad ingresada no es válida.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Loop
    End Function
End Class
