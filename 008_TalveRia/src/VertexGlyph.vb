' Draws an object-snap glyph as a red X centred on the point last passed to SetLocation.
' SubViewportDraw reads that stored point, so SetLocation must run first. The cross keeps a
' constant on-screen size at any zoom.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Public Class VertexGlyph
    Inherits Glyph
    Private _point As Point3d = Nothing

    Public Overrides Sub SetLocation(ByVal point As Point3d)
        _point = point
    End Sub

    Protected Overrides Sub SubViewportDraw(ByVal vd As ViewportDraw)

        Dim size As Integer = CustomObjectSnapMode.GlyphSize


        Dim pixels As Point2d = vd.Viewport.GetNumPixelsInUnitSquare(_point)
        ' Converts pixels to world units, using the Y scale for both axes: a GlyphSize of 5 at 10
        ' pixels per unit gives 0.5. Each arm then spans 2×size pixels.
        Dim screenHeight As Double = size / pixels.Y

        Dim pt1 As New Point3d(_point.X - screenHeight, _point.Y - screenHeight, _point.Z)
        Dim pt2 As New Point3d(_point.X + screenHeight, _point.Y - screenHeight, _point.Z)
        Dim pt3 As New Point3d(_point.X - screenHeight, _point.Y + screenHeight, _point.Z)
        Dim pt4 As New Point3d(_point.X + screenHeight, _point.Y + screenHeight, _point.Z)
        ' Color index 1 is red.
        vd.SubEntityTraits.Color = 1

        ' The two diagonals of the square form the X.
        vd.Geometry.WorldLine(pt1, pt4)
        vd.Geometry.WorldLine(pt2, pt3)
    End Sub
End Class
