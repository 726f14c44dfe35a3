' Stand-in for Telerik UI for WinForms (RadDropDownList), written from the callers in modVentas.
Imports System.ComponentModel

Namespace Telerik.WinControls.UI

    ''' <summary>
    ''' A combo box: a text box with a drop button, and a list that opens under it. It binds to
    ''' DataSource through DisplayMember and ValueMember and selects one item. With AutoCompleteMode
    ''' other than None, typing opens the list with the items that the AutoCompleteSuggest helper
    ''' finds for the text; a typed text that names an item exactly selects it.
    ''' </summary>
    Public Class RadDropDownList
        Inherits UserControl
        Implements ISupportInitialize

        Public Event SelectedIndexChanged As EventHandler

        Protected ReadOnly EditBox As New TextBox
        Private ReadOnly _button As New DropButton
        ' The open list lives on the form, so that it is not clipped by the control's container.
        Protected DropList As ListBox

        Private ReadOnly _items As New List(Of RadListDataItem)
        Private ReadOnly _element As New RadDropDownListElement
        Private _rootElement As RootRadElement
        Private _dataSource As Object
        Private _displayMember As String = ""
        Private _valueMember As String = ""
        Private _selectedIndex As Integer = -1
        Private _initializing As Boolean
        Private _settingText As Boolean

        Public Sub New()
            EditBox.Dock = DockStyle.Fill
            _button.Dock = DockStyle.Right
            _button.Width = 18
            Controls.Add(EditBox)
            Controls.Add(_button)
            Size = New Size(125, 20)
            AddHandler EditBox.TextChanged, AddressOf EditBox_TextChanged
            AddHandler EditBox.PreviewKeyDown, AddressOf EditBox_PreviewKeyDown
            AddHandler EditBox.KeyDown, AddressOf EditBox_KeyDown
            AddHandler EditBox.Enter, Sub() EditBox.SelectAll()
            AddHandler EditBox.Leave, AddressOf Part_Leave
            AddHandler _button.Click, AddressOf Button_Click
        End Sub

#Region "Properties"
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                Bind()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _displayMember
            End Get
            Set(value As String)
                _displayMember = If(value, "")
                Bind()
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _valueMember
            End Get
            Set(value As String)
                _valueMember = If(value, "")
                Bind()
            End Set
        End Property

        Public Property FormattingEnabled As Boolean

        Public Property AutoCompleteMode As AutoCompleteMode = AutoCompleteMode.None

        ''' <summary>Edges of the open list that the user may drag; kept.</summary>
        Public Property DropDownSizingMode As SizingMode = SizingMode.None

        ''' <summary>Largest height of the open list.</summary>
        Public Property DropDownHeight As Integer = 106

        ''' <summary>Width of the open list when it is wider than the control.</summary>
        Public Property DropDownWidth As Integer

        Public ReadOnly Property DropDownListElement As RadDropDownListElement
            Get
                Return _element
            End Get
        End Property

        Public ReadOnly Property RootElement As RootRadElement
            Get
                If _rootElement Is Nothing Then _rootElement = New RootRadElement(Me)
                Return _rootElement
            End Get
        End Property

        ''' <summary>The rows, one for each object of DataSource.</summary>
        Public ReadOnly Property Items As IList(Of RadListDataItem)
            Get
                Return _items.AsReadOnly
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= _items.Count Then Throw New ArgumentOutOfRangeException("SelectedIndex")
                ChangeSelection(value, True)
            End Set
        End Property

        Public ReadOnly Property SelectedItem As RadListDataItem
            Get
                Return If(_selectedIndex >= 0, _items(_selectedIndex), Nothing)
            End Get
        End Property

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                If EditBox Is Nothing Then Return MyBase.Text
                Return EditBox.Text
            End Get
            Set(value As String)
                If EditBox Is Nothing Then
                    MyBase.Text = value
                Else
                    ShowText(value)
                End If
            End Set
        End Property
#End Region

#Region "Binding and selection"
        Private Sub Bind()
            If _initializing Then Return
            CloseList()
            _items.Clear()
            ChangeSelection(-1, True)
            Dim list = TryCast(ListBindingHelper.GetList(_dataSource), IEnumerable)
            If list IsNot Nothing Then
                For Each bound As Object In list
                    Dim item As RadListDataItem = CreateItem()
                    item.DataBoundItem = bound
                    item.Value = MemberValue(bound, _valueMember)
                    item.Text = Convert.ToString(MemberValue(bound, _displayMember))
                    _items.Add(item)
                Next
            End If
            OnItemsBound()
        End Sub

        Private Shared Function MemberValue(bound As Object, member As String) As Object
            If bound Is Nothing OrElse member.Length = 0 Then Return bound
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(bound).Find(member, True)
            Return If(prop Is Nothing, bound, prop.GetValue(bound))
        End Function

        Protected Overridable Function CreateItem() As RadListDataItem
            Return New RadListDataItem
        End Function

        ''' <summary>Like a combo box, a bound list starts on its first item.</summary>
        Protected Overridable Sub OnItemsBound()
            If _items.Count > 0 Then ChangeSelection(0, True)
        End Sub

        Private Sub ChangeSelection(index As Integer, showItemText As Boolean)
            Dim changed As Boolean = index <> _selectedIndex
            _selectedIndex = index
            If showItemText Then ShowText(If(index >= 0, _items(index).Text, ""))
            If changed Then OnSelectedIndexChanged(EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnSelectedIndexChanged(e As EventArgs)
            RaiseEvent SelectedIndexChanged(Me, e)
        End Sub

        Protected Sub ShowText(value As String)
            _settingText = True
            EditBox.Text = value
            _settingText = False
        End Sub
#End Region

#Region "Typing and the open list"
        Private Sub EditBox_TextChanged(sender As Object, e As EventArgs)
            OnTextChanged(e)
            If Not _settingText AndAlso EditBox.Focused Then OnTextTyped(EditBox.Text)
        End Sub

        ''' <summary>The user typed: select the item named exactly, and suggest the matching ones.</summary>
        Protected Overridable Sub OnTextTyped(typed As String)
            ChangeSelection(_items.FindIndex(Function(i) String.Equals(i.Text, typed, StringComparison.CurrentCultureIgnoreCase)), False)
            If AutoCompleteMode = AutoCompleteMode.None OrElse typed.Length = 0 Then
                CloseList()
            Else
                OpenList(_element.AutoCompleteSuggest.Suggestions(_items, typed), True)
            End If
        End Sub

        Protected ReadOnly Property ListOpen As Boolean
            Get
                Return DropList IsNot Nothing AndAlso DropList.Visible
            End Get
        End Property

        ''' <summary>Opens the list under the control (above it when the form has no room below).</summary>
        Protected Sub OpenList(rows As IEnumerable(Of RadListDataItem), suggesting As Boolean)
            Dim host As Form = FindForm()
            If host Is Nothing Then Return
            If DropList Is Nothing Then
                DropList = CreateList()
                DropList.TabStop = False
                DropList.IntegralHeight = False
                AddHandler DropList.Leave, AddressOf Part_Leave
                AddHandler DropList.KeyDown, AddressOf List_KeyDown
                host.Controls.Add(DropList)
            End If
            DropList.Font = Font
            DropList.BeginUpdate()
            DropList.Items.Clear()
            FillList(rows.ToList, suggesting)
            DropList.EndUpdate()
            Dim listHeight As Integer = Math.Min(DropDownHeight, DropList.ItemHeight * Math.Max(DropList.Items.Count, 1) + 4)
            Dim pos As Point = host.PointToClient(PointToScreen(New Point(0, Me.Height)))
            If pos.Y + listHeight > host.ClientSize.Height AndAlso pos.Y - Me.Height - listHeight >= 0 Then pos.Y -= Me.Height + listHeight
            DropList.SetBounds(pos.X, pos.Y, Math.Max(Width, DropDownWidth), listHeight)
            DropList.Visible = True
            DropList.BringToFront()
        End Sub

        Protected Overridable Function CreateList() As ListBox
            Dim box As New ListBox
            AddHandler box.MouseClick, Sub(s, e) ActivateRow(box.IndexFromPoint(e.Location))
            Return box
        End Function

        ''' <summary>Puts the rows in the list and marks the current item, or the first suggestion.</summary>
        Protected Overridable Sub FillList(rows As List(Of RadListDataItem), suggesting As Boolean)
            DropList.Items.AddRange(rows.ToArray)
            Dim current As Integer = rows.IndexOf(SelectedItem)
            DropList.SelectedIndex = If(current >= 0, current, If(suggesting AndAlso rows.Count > 0, 0, -1))
        End Sub

        ''' <summary>Enter or a click on a row: the row's item becomes the selection.</summary>
        Protected Overridable Sub ActivateRow(row As Integer)
            If row < 0 OrElse row >= DropList.Items.Count Then Return
            Dim item = TryCast(DropList.Items(row), RadListDataItem)
            CloseList()
            If item Is Nothing Then Return
            ChangeSelection(_items.IndexOf(item), True)
            EditBox.Focus()
            EditBox.SelectAll()
        End Sub

        Protected Sub CloseList()
            If DropList IsNot Nothing Then DropList.Visible = False
            OnListClosed()
        End Sub

        Protected Overridable Sub OnListClosed()
        End Sub

        ' The list closes once the focus is neither in the text box nor in the list.
        Private Sub Part_Leave(sender As Object, e As EventArgs)
            BeginInvoke(New MethodInvoker(Sub()
                                              If IsDisposed Then Return
                                              If Not (EditBox.Focused OrElse (DropList IsNot Nothing AndAlso DropList.Focused)) Then CloseList()
                                          End Sub))
        End Sub

        Private Sub Button_Click(sender As Object, e As EventArgs)
            If ListOpen Then
                CloseList()
            Else
                EditBox.Focus()
                OpenList(_items, False)
            End If
        End Sub

        Private Sub EditBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
            If ListOpen AndAlso (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape) Then e.IsInputKey = True
        End Sub

        Private Sub EditBox_KeyDown(sender As Object, e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.F4
                    Button_Click(Me, EventArgs.Empty)
                Case Keys.Down, Keys.Up
                    Dim delta As Integer = If(e.KeyCode = Keys.Down, 1, -1)
                    If e.Alt Then
                        Button_Click(Me, EventArgs.Empty)
                    ElseIf ListOpen Then
                        DropList.SelectedIndex = Math.Max(0, Math.Min(DropList.Items.Count - 1, DropList.SelectedIndex + delta))
                    Else
                        MoveSelection(delta)
                    End If
                Case Keys.Enter
                    If Not ListOpen Then Return
                    ActivateRow(DropList.SelectedIndex)
                Case Keys.Escape
                    If Not ListOpen Then Return
                    CloseList()
                Case Else
                    Return
            End Select
            e.Handled = True
            e.SuppressKeyPress = True
        End Sub

        ''' <summary>Up and Down with the list closed step through the items.</summary>
        Protected Overridable Sub MoveSelection(delta As Integer)
            Dim index As Integer = _selectedIndex + delta
            If index >= 0 AndAlso index < _items.Count Then ChangeSelection(index, True)
            EditBox.SelectAll()
        End Sub

        Private Sub List_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                ActivateRow(DropList.SelectedIndex)
            ElseIf e.KeyCode = Keys.Escape Then
                CloseList()
                EditBox.Focus()
            End If
        End Sub
#End Region

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        ''' <summary>Binds what the designer set while it was initializing.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            If _dataSource IsNot Nothing Then Bind()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso DropList IsNot Nothing Then
                If DropList.Parent IsNot Nothing Then DropList.Parent.Controls.Remove(DropList)
                DropList.Dispose()
                DropList = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>The drop button: drawn like a combo box's, and it leaves the focus in the text box.</summary>
        Private Class DropButton
            Inherits Control

            Public Sub New()
                SetStyle(ControlStyles.Selectable, False)
            End Sub

            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                ControlPaint.DrawComboButton(e.Graphics, ClientRectangle, If(Enabled, ButtonState.Normal, ButtonState.Inactive))
            End Sub
        End Class
    End Class

End Namespace
