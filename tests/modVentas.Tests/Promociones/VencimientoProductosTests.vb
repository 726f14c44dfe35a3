Imports modEntities
Imports Xunit

''' <summary>Los lotes del depósito de vencidos desde su pantalla: la lista, el cambio de vencimiento de una parte y el pase a un depósito de venta.</summary>
Public Class VencimientoProductosTests
    ''' <summary>Contesta los FrmIngresar de la pantalla: la fecha, la cantidad y el depósito destino.</summary>
    Private Shared Sub Ingresar(d As Form, fecha As Date, cantidad As String, deposito_id As Integer)
        Select Case Campo(Of Char)(d, "_tipoDato")
            Case "F"c : Campo(Of DateTimePicker)(d, "dtpDato").Value = fecha
            Case "D"c : Campo(Of TextBox)(d, "txtDato").Text = cantidad
            Case Else : Campo(Of ComboBox)(d, "cbxDato").SelectedValue = deposito_id
        End Select
        Campo(Of Button)(d, "btnAceptar").PerformClick()
    End Sub

    Private Shared Function Lotes(producto_id As Integer) As List(Of producto_lote)
        Return TablaDB.ClsEntidadAbstract.FillListBy(Of producto_lote)(ClsVariablesSesion.Instancia.getConn, "producto_id", producto_id).OrderBy(Function(l) l.id).ToList
    End Function

End Class
