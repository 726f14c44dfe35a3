' Stand-in for Telerik Reporting's Telerik.Reporting.Drawing (a report renderer that can't be had): the units and sizes the code sets on a report's page.
Namespace Telerik.Reporting.Drawing

    Public Enum UnitType
        Pixel
        Point
        Inch
        Mm
        Cm
    End Enum

    Public Structure Unit
        Public ReadOnly Value As Double
        Public ReadOnly Type As UnitType

        Public Sub New(value As Double, type As UnitType)
            Me.Value = value
            Me.Type = type
        End Sub

        ''' <summary>The length in PDF points (1/72 inch); a pixel counts as 1/96 inch.</summary>
        Public Function EnPuntos() As Double
            Select Case Type
                Case UnitType.Pixel : Return Value * 72 / 96
                Case UnitType.Inch : Return Value * 72
                Case UnitType.Mm : Return Value * 72 / 25.4
                Case UnitType.Cm : Return Value * 72 / 2.54
                Case Else : Return Value
            End Select
        End Function
    End Structure

    Public Structure SizeU
        Public ReadOnly Width As Unit
        Public ReadOnly Height As Unit

        Public Sub New(width As Unit, height As Unit)
            Me.Width = width
            Me.Height = height
        End Sub
    End Structure

End Namespace
