' Stand-in for Telerik UI for WinForms (RadButton), written from the callers in modVentas.

Namespace Telerik.WinControls.UI

    ''' <summary>A themed push button: a WinForms Button.</summary>
    Public Class RadButton
        Inherits Button
    End Class

End Namespace
