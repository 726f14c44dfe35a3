' Stand-in for Telerik UI for WinForms (RootRadElement), written from the callers in modVentas.

Namespace Telerik.WinControls

    ''' <summary>
    ''' The root element of a Rad control or form. The designer files set these properties: the
    ''' ones that a WinForms control also has go to the control; the others are kept.
    ''' </summary>
    Public Class RootRadElement
        Private ReadOnly _control As Control

        Public Sub New(control As Control)
            _control = control
        End Sub

        Public Property AccessibleName As String
            Get
                Return _control.AccessibleName
            End Get
            Set(value As String)
                _control.AccessibleName = value
            End Set
        End Property

        Public Property AccessibleDescription As String
            Get
                Return _control.AccessibleDescription
            End Get
            Set(value As String)
                _control.AccessibleDescription = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _control.ForeColor
            End Get
            Set(value As Color)
                _control.ForeColor = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _control.Enabled
            End Get
            Set(value As Boolean)
                _control.Enabled = value
            End Set
        End Property

        ''' <summary>Bounds the element was laid out in; kept.</summary>
        Public Property ControlBounds As Rectangle

        ''' <summary>Largest size of the element's own drawing; kept.</summary>
        Public Property MaxSize As Size

        Public Property StretchVertically As Boolean

        Public Property ApplyShapeToControl As Boolean
    End Class

End Namespace
