' Stand-in for Telerik UI for WinForms (RadDropDownListElement, AutoCompleteSuggestHelper), written from the callers in modVentas.

Namespace Telerik.WinControls.UI

    ''' <summary>The editing part of a drop-down list; it holds the helper that suggests items as the user types.</summary>
    Public Class RadDropDownListElement
        Private _autoCompleteSuggest As AutoCompleteSuggestHelper

        Public Property AutoCompleteSuggest As AutoCompleteSuggestHelper
            Get
                If _autoCompleteSuggest Is Nothing Then _autoCompleteSuggest = New AutoCompleteSuggestHelper(Me)
                Return _autoCompleteSuggest
            End Get
            Set(value As AutoCompleteSuggestHelper)
                _autoCompleteSuggest = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Chooses the items that a drop-down list offers for the typed text: those whose text starts
    ''' with it, or contains it (SuggestMode), ignoring case. A derived helper may reorder them by
    ''' overriding Suggestions.
    ''' </summary>
    Public Class AutoCompleteSuggestHelper
        Public ReadOnly Property Owner As RadDropDownListElement
        Public Property SuggestMode As SuggestMode = SuggestMode.StartsWith

        Public Sub New(owner As RadDropDownListElement)
            Me.Owner = owner
        End Sub

        Public Overridable Function IsMatch(item As RadListDataItem, text As String) As Boolean
            Dim pos As Integer = If(item.Text, "").IndexOf(text, StringComparison.CurrentCultureIgnoreCase)
            Return If(SuggestMode = SuggestMode.Contains, pos >= 0, pos = 0)
        End Function

        ''' <summary>The items to offer for text, in the order they are shown.</summary>
        Public Overridable Function Suggestions(items As IEnumerable(Of RadListDataItem), text As String) As IEnumerable(Of RadListDataItem)
            Return items.Where(Function(i) IsMatch(i, text)).ToList
        End Function
    End Class

End Namespace
