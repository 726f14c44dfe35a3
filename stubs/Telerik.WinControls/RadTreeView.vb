' Stand-in for Telerik UI for WinForms (RadTreeView), written from the callers in modVentas.

Namespace Telerik.WinControls.UI

    ''' <summary>A tree of nodes, checkable through CheckBoxes: a WinForms TreeView.</summary>
    Public Class RadTreeView
        Inherits TreeView
    End Class

End Namespace
