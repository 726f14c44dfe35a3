' Stand-in for Telerik UI for WinForms (RadCheckedDropDownList), written from the callers in modVentas.

Namespace Telerik.WinControls.UI

    ''' <summary>
    ''' A drop-down list whose rows have check boxes. The open list checks and unchecks rows (with a
    ''' first row that checks them all when ShowCheckAllItems is set); the text box shows the checked
    ''' rows, and typing in it narrows the open list to the rows that the AutoCompleteSuggest helper
    ''' finds for the text.
    ''' </summary>
    Public Class RadCheckedDropDownList
        Inherits RadDropDownList

        Private Const CheckAllText As String = "Todos"

        Public Event ItemCheckedChanged As EventHandler(Of RadCheckedListDataItemEventArgs)

        Private _filtering As Boolean
        Private _syncing As Boolean

        Public Property ShowCheckAllItems As Boolean

        Public ReadOnly Property CheckedItems As IList(Of RadCheckedListDataItem)
            Get
                Return Items.OfType(Of RadCheckedListDataItem).Where(Function(i) i.Checked).ToList
            End Get
        End Property

        Protected Overrides Function CreateItem() As RadListDataItem
            Return New RadCheckedListDataItem With {.Owner = Me}
        End Function

        ''' <summary>Nothing is checked or selected after binding.</summary>
        Protected Overrides Sub OnItemsBound()
            ShowCheckedText()
        End Sub

        Protected Overrides Sub OnTextTyped(typed As String)
            If AutoCompleteMode = AutoCompleteMode.None Then Return
            _filtering = True
            OpenList(If(typed.Length = 0, Items, DropDownListElement.AutoCompleteSuggest.Suggestions(Items, typed)), True)
        End Sub

        Protected Overrides Sub OnListClosed()
            _filtering = False
            ShowCheckedText()
        End Sub

        Protected Overrides Sub MoveSelection(delta As Integer)
            OpenList(Items, False)
        End Sub

        Protected Overrides Function CreateList() As ListBox
            Dim box As New CheckedListBox With {.CheckOnClick = True}
            AddHandler box.ItemCheck, AddressOf List_ItemCheck
            Return box
        End Function

        Protected Overrides Sub FillList(rows As List(Of RadListDataItem), suggesting As Boolean)
            If ShowCheckAllItems AndAlso rows.Count > 0 Then DropList.Items.Add(CheckAllText)
            DropList.Items.AddRange(rows.ToArray)
            SyncChecks(-1)
            If rows.Count > 0 Then DropList.SelectedIndex = DropList.Items.Count - rows.Count
        End Sub

        ''' <summary>Enter on a row toggles its check.</summary>
        Protected Overrides Sub ActivateRow(row As Integer)
            If row < 0 OrElse row >= DropList.Items.Count Then Return
            Dim box = CType(DropList, CheckedListBox)
            box.SetItemChecked(row, Not box.GetItemChecked(row))
        End Sub

        Private Sub List_ItemCheck(sender As Object, e As ItemCheckEventArgs)
            If _syncing Then Return
            Dim isChecked As Boolean = e.NewValue = CheckState.Checked
            Dim item = TryCast(DropList.Items(e.Index), RadCheckedListDataItem)
            If item IsNot Nothing Then
                item.Checked = isChecked
            Else
                For Each row As RadCheckedListDataItem In DropList.Items.OfType(Of RadCheckedListDataItem).ToList
                    row.Checked = isChecked
                Next
            End If
            SyncChecks(e.Index)
        End Sub

        ''' <summary>Called by an item whose Checked changed.</summary>
        Friend Sub OnItemChecked(item As RadCheckedListDataItem)
            If Not _filtering Then ShowCheckedText()
            RaiseEvent ItemCheckedChanged(Me, New RadCheckedListDataItemEventArgs(item))
        End Sub

        ''' <summary>Sets the open list's check boxes from the items (the first row is checked when all are), but for row skip.</summary>
        Private Sub SyncChecks(skip As Integer)
            If DropList Is Nothing Then Return
            Dim box = CType(DropList, CheckedListBox)
            Dim rows = box.Items.OfType(Of RadCheckedListDataItem).ToList
            _syncing = True
            For i As Integer = 0 To box.Items.Count - 1
                If i = skip Then Continue For
                Dim item = TryCast(box.Items(i), RadCheckedListDataItem)
                box.SetItemChecked(i, If(item Is Nothing, rows.All(Function(r) r.Checked), item.Checked))
            Next
            _syncing = False
        End Sub

        Private Sub ShowCheckedText()
            ShowText(String.Join("; ", CheckedItems.Select(Function(i) i.Text)))
        End Sub
    End Class

End Namespace
