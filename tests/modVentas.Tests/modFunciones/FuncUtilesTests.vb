Imports Xunit
Imports modFunciones

''' <summary>
''' Each InlineData row is one case, with its expected result as the last argument.
''' </summary>
Public Class FuncUtilesTests
    ''' <summary>
    ''' "54687" padded left to 8 gives "00054687". With izquierda False, "7" becomes "7000". A value
    ''' longer than largo, such as the 9-digit case, comes back unchanged.
    ''' </summary>
    <Theory>
    <InlineData("54687", 8, "0", True, "00054687")>
    <InlineData("7", 4, "0", False, "7000")>
    <InlineData("123456789", 8, "0", True, "123456789")>
    Public Sub CerosAIzqCompletaHastaElLargo(valor As String, largo As Integer, caracter As String, izquierda As Boolean, esperado As String)
        Assert.Equal(esperado, FuncUtiles.CerosAIzq(valor, largo, caracter, izquierda))
    End Sub

    ''' <summary>
    ''' Dashes are optional. With the weights 5,4,3,2,7,6,5,4,3,2 the digits 2012345678 sum to 148,
    ''' 148 mod 11 is 5 and 11 − 5 = 6, so only a final 6 passes. Ten digits and the empty string
    ''' are rejected.
    ''' </summary>
    <Theory>
    <InlineData("20-12345678-6", True)>
    <InlineData("20123456786", True)>
    <InlineData("20-12345678-5", False)>
    <InlineData("2012345678", False)>
    <InlineData("", False)>
    Public Sub CuitValidoControlaElDigitoVerificador(cuit As String, esperado As Boolean)
        Assert.Equal(esperado, FuncUtiles.CuitValido(cuit))
    End Sub

    ''' <summary>
    ''' A four- or five-digit point of sale, a dash and eight digits pass. A short point of sale, a
    ''' seven-digit number or a space instead of the dash fail.
    ''' </summary>
    <Theory>
    <InlineData("0001-00054687", True)>
    <InlineData("00012-00054687", True)>
    <InlineData("1-54687", False)>
    <InlineData("0001-0005468", False)>
    <InlineData("0001 00054687", False)>
    Public Sub FacturaNroValidoExigePuntoDeVentaYNumero(nro As String, esperado As Boolean)
        Assert.Equal(esperado, FuncUtiles.FacturaNroValido(nro))
    End Sub
End Class
