' Plain record of one surface point by station, offset, elevation and point number, with public
' fields that callers set directly or through the five-value constructor.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class StationOffsetData
    Public SurfaceName As String = ""
    Public Station As Double = 0
    Public Offset As Double = 0
    Public Elevation As Double = 0
    Public PointNumber As Integer = 0

    ''' <summary>
    ''' Repeats the field defaults, so both constructors leave every field defined.
    ''' </summary>
    Public Sub New()
        SurfaceName = ""
        Station = 0.0
        Offset = 0.0
        Elevation = 0.0
        PointNumber = 0
    End Sub

    Public Sub New(ByVal sSurfaceName As String, ByVal dStation As Double, ByVal dOffset As Double, ByVal dElevation As Double, ByVal iPointNumber As Integer)
        SurfaceName = sSurfaceName
        Station = dStation
        Offset = dOffset
        Elevation = dElevation
        PointNumber = iPointNumber
    End Sub
End Class
