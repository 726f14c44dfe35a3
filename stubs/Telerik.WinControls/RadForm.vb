' Stand-in for Telerik UI for WinForms (RadForm), written from the callers in modVentas.
Imports System.ComponentModel

Namespace Telerik.WinControls.UI

    ''' <summary>A themed form: a WinForms Form with the root element that the designer files set.</summary>
    Public Class RadForm
        Inherits Form
        Implements ISupportInitialize

        Private _rootElement As RootRadElement

        Public ReadOnly Property RootElement As RootRadElement
            Get
                If _rootElement Is Nothing Then _rootElement = New RootRadElement(Me)
                Return _rootElement
            End Get
        End Property

        ' The form has nothing to defer while the designer sets it up.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
