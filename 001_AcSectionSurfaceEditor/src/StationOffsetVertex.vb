''' <summary>
''' Plain holder for a vertex's number, offset and elevation. Each property reads and writes its
''' backing field directly with no checks, so any value, including zero or negative, is kept exactly
''' as given.
''' </summary>
Public Class StationOffsetVertex
    Private _number As Integer
    Private _offset As Double
    Private _elevation As Double

    Public Property Number() As Integer
        Get
            Return _number
        End Get
        Set(ByVal value As Integer)
            _number = value
        End Set
    End Property

    Public Property Offset() As Double
        Get
            Return _offset
        End Get
        Set(ByVal value As Double)
            _offset = value
        End Set
    End Property

    Public Property Elevation() As Double
        Get
            Return _elevation
        End Get
        Set(ByVal value As Double)
            _elevation = value
        End Set
    End Property
End Class
