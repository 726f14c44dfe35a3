' Stand-in for Telerik UI for WinForms (RadListDataItem, RadCheckedListDataItem), written from the callers in modVentas.

Namespace Telerik.WinControls.UI

    ''' <summary>One row of a drop-down list: the bound object, its value (ValueMember) and its text (DisplayMember).</summary>
    Public Class RadListDataItem
        Public Property Text As String
        Public Property Value As Object
        Public Property DataBoundItem As Object

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>A row of a checked drop-down list. Checking it tells the list, which raises ItemCheckedChanged.</summary>
    Public Class RadCheckedListDataItem
        Inherits RadListDataItem

        Private _checked As Boolean
        Friend Owner As RadCheckedDropDownList

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                If value = _checked Then Return
                _checked = value
                If Owner IsNot Nothing Then Owner.OnItemChecked(Me)
            End Set
        End Property
    End Class

    Public Class RadCheckedListDataItemEventArgs
        Inherits EventArgs

        Public ReadOnly Property Item As RadCheckedListDataItem

        Public Sub New(item As RadCheckedListDataItem)
            Me.Item = item
        End Sub
    End Class

End Namespace
