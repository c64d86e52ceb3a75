' Draws the object-snap glyph as a red X centred on the point given to SetLocation. The glyph is
' sized from the viewport's pixel density, so it keeps the same on-screen size at any zoom level.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry

Public Class VertexGlyph
	Inherits Glyph
	Private _point As Point3d

	Public Overrides Sub SetLocation(ByVal point As Point3d)
		_point = point
	End Sub

       Protected Overrides Sub SubViewportDraw(ByVal vd As ViewportDraw)
           Dim glyphSize As Integer = CustomObjectSnapMode.GlyphSize

           '---Get The Size Of The UCS Unit
           Dim unitPixel As Point2d = vd.Viewport.GetNumPixelsInUnitSquare(_point)

           '---Calculate The Height Of The Cross
           Dim heightOfCross As Double = (glyphSize / unitPixel.Y)

           ' Dividing the glyph size in pixels by the pixels per unit gives drawing units. For
           ' example, size 8 at 4 pixels per unit gives 2, so the X spans 4 units across; only the
           ' Y density is used.
           Dim pt1 As New Point3d((_point.X - heightOfCross), (_point.Y - heightOfCross), _point.Z)
           Dim pt2 As New Point3d((_point.X + heightOfCross), (_point.Y - heightOfCross), _point.Z)
           Dim pt3 As New Point3d((_point.X - heightOfCross), (_point.Y + heightOfCross), _point.Z)
           Dim pt4 As New Point3d((_point.X + heightOfCross), (_point.Y + heightOfCross), _point.Z)

           ' Colour index 1 is red; the two WorldLine calls draw the corner-to-corner diagonals.
           vd.SubEntityTraits.Color = 1
           vd.Geometry.WorldLine(pt1, pt4)
           vd.Geometry.WorldLine(pt2, pt3)
       End Sub
   End Class
