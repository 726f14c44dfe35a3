' Stand-in for Telerik UI for WinForms (enumerations of Telerik.WinControls.UI), written from the callers in modVentas.

Namespace Telerik.WinControls.UI

    ''' <summary>How the suggestions of a drop-down list match the typed text.</summary>
    Public Enum SuggestMode
        StartsWith
        Contains
    End Enum

    ''' <summary>Which edges of the open list of a drop-down list the user may drag.</summary>
    Public Enum SizingMode
        None
        RightBottom
        UpDown
        UpDownAndRightBottom
    End Enum

End Namespace
