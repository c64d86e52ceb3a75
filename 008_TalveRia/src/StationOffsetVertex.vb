''' <summary>
''' Holds a numbered point's offset and elevation as three plain settable properties.
''' </summary>
Public Class StationOffsetVertex

    Public Property Number() As Integer
    Public Property Offset() As Double
    Public Property Elevation() As Double
End Class
