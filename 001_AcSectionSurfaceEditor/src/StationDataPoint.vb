''' <summary>
''' Holds one section point: its number, offset, elevation, surface name and surface code, plus a
''' separate count that no constructor sets. A point can be built empty, from individual values, or
''' from a comma-separated line with five fields in that same order. A line with any other field
''' count leaves every field at its default of 0 or Nothing, while a badly formed number makes Parse
''' throw. Numbers are parsed with the current culture, and a surface name containing a comma
''' changes the field count, so the line is ignored.
''' </summary>
Public Class StationDataPoint
    Public Sub New()
    End Sub

    Public Sub New(ByRef pointNumber As Integer, ByRef offset As Double, ByRef elevation As Double,
                   ByRef surfaceName As String, ByRef surfaceCode As Integer)
        _pointNumber = pointNumber
        _offset = offset
        _elevation = elevation
        _surfaceName = surfaceName
        _surfaceCode = surfaceCode
    End Sub

    Public Sub New(textLine As String)
        Dim dataArray As String() = textLine.Split(",".ToCharArray())
        If dataArray.Length = 5 Then
            _pointNumber = Integer.Parse(dataArray(0))
            _offset = Double.Parse(dataArray(1))
            _elevation = Double.Parse(dataArray(2))
            _surfaceName = dataArray(3)
            _surfaceCode = Integer.Parse(dataArray(4))
        End If
    End Sub

    Private _pointNumber As Integer

    Public Property PointNumber() As Integer
        Get
            Return _pointNumber
        End Get
        Set(value As Integer)
            _pointNumber = value
        End Set
    End Property

    Private _offset As Double

    Public Property Offset() As Double
        Get
            Return _offset
        End Get
        Set(value As Double)
            _offset = value
        End Set
    End Property

    Private _elevation As Double

    Public Property Elevation() As Double
        Get
            Return _elevation
        End Get
        Set(value As Double)
            _elevation = value
        End Set
    End Property

    Private _surfaceName As String

    Public Property SurfaceName() As String
        Get
            Return _surfaceName
        End Get
        Set(value As String)
            _surfaceName = value
        End Set
    End Property

    Private _surfaceCode As Integer

    Public Property SurfaceCode() As Integer
        Get
            Return _surfaceCode
        End Get
        Set(value As Integer)
            _surfaceCode = value
        End Set
    End Property

    Private _count As Integer

    Public Property Count() As Integer
        Get
            Return _count
        End Get
        Set(value As Integer)
            _count = value
        End Set
    End Property
End Class
