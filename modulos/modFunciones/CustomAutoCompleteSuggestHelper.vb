Imports Telerik.WinControls.UI

''' <summary>
''' Sugerencias de las listas desplegables con búsqueda: ofrece los elementos que contienen cada
''' palabra escrita, en cualquier orden, primero los que empiezan con el texto.
''' </summary>
Public Class CustomAutoCompleteSuggestHelper
    Inherits AutoCompleteSuggestHelper

    Public Sub New(owner As RadDropDownListElement)
        MyBase.New(owner)
    End Sub

    Public Overrides Function IsMatch(item As RadListDataItem, text As String) As Boolean
        Return FuncUtiles.ContienePalabras(item.Text, text)
    End Function

    Public Overrides Function Suggestions(items As IEnumerable(Of RadListDataItem), text As String) As IEnumerable(Of RadListDataItem)
        Return MyBase.Suggestions(items, text).OrderBy(Function(i) If(If(i.Text, "").StartsWith(text, StringComparison.CurrentCultureIgnoreCase), 0, 1)).ToList
    End Function
End Class
