' Draws temporary labels on survey figures, 3D polylines and lightweight polylines each time a
' viewport redraws, without adding anything to the drawing. A drawable overrule runs the entity's
' normal drawing first, then builds MText (and sometimes arrow polylines) from the entity's
' geometry, draws them into that viewport only and disposes them. ViewportDraw turns an entity
' into a list of Point3DInfo records (or a projected polyline plus grip points) and passes it to
' one of two labelling routines, which assemble the text from FormatUtilities output. All settings
' are Shared fields: the overrule's constructor loads them with GetSetting, the options command
' stores them with SaveSetting, and the toggle command records the viewport and TILEMODE that
' later gate every draw. The toggle command must run first, because it creates and registers the
' one overrule instance.
Imports System
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.Civil.DatabaseServices
Imports System.Collections.Generic
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Namespace PribeNia_Civil_3D_Utilities_2015
''' <summary>
''' Holds only nested types; the point record, the overrule, the formatters and the commands all
''' live inside it.
''' </summary>
Public Class FigureLabel
    ''' <summary>
    ''' Records the role a point plays in its segment. The labellers treat only LineStart and
    ''' ArcStart entries as the start of a segment and read the entry that follows as its other end.
    ''' </summary>
    Public Enum PointType
        ArcEnd = 4
        ArcMid = 3
        ArcStart = 2
        LineEnd = 1
        LineStart = 0
    End Enum

    ''' <summary>
    ''' One extracted point together with the segment it begins. Get_PolylinePoints sets Line only
    ''' on LineStart entries and Arc only on ArcStart entries, so mid and end entries keep the
    ''' default segment objects.
    ''' </summary>
    Public Class Point3DInfo
        ''' <summary>
        ''' The fields start as new default objects, so a parameterless instance returns a
        ''' non-Nothing Arc and Line even when no segment was assigned.
        ''' </summary>
        Private m_arc As New CircularArc2d
        Private m_iPointType As PointType
        Private m_line As New LineSegment2d
        Private m_p3d As New Point3d

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets the arc and leaves Line at its default, which suits an ArcStart entry.
        ''' </summary>
        Public Sub New(ByVal p3d As Point3d, ByVal type As PointType, ByVal arc As CircularArc2d)
            m_p3d = p3d
            m_iPointType = type
            m_arc = arc
        End Sub

        ''' <summary>
        ''' Sets the line and leaves Arc at its default, which suits a LineStart entry.
        ''' </summary>
        Public Sub New(ByVal p3d As Point3d, ByVal type As PointType, ByVal line As LineSegment2d)
            m_p3d = p3d
            m_iPointType = type
            m_line = line
        End Sub

        Public Property Arc() As CircularArc2d
            Get
                Return m_arc
            End Get
            Set(ByVal value As CircularArc2d)
                m_arc = value
            End Set
        End Property

        Public Property Line() As LineSegment2d
            Get
                Return m_line
            End Get
            Set(ByVal value As LineSegment2d)
                m_line = value
            End Set
        End Property

        Public Property Point() As Point3d
            Get
                Return m_p3d
            End Get
            Set(ByVal value As Point3d)
                m_p3d = value
            End Set
        End Property

        Public Property Type() As PointType
            Get
                Return m_iPointType
            End Get
            Set(ByVal value As PointType)
                m_iPointType = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds labels on top of normal drawing for each class it is registered on. Every setting is
    ''' Shared, so the commands, the options dialog and each draw call read and write the same
    ''' values.
    ''' </summary>
    Public Class MyDrawOverrule
        Inherits DrawableOverrule
        ''' <summary>
        ''' Master switch, flipped by the BCFigureLabel command. It is never saved, and the
        ''' constructor always sets it to False.
        ''' </summary>
        Public Shared FigureLabelON As Boolean
        ''' <summary>
        ''' Together with the next two flags, chooses which kinds of entity ViewportDraw will label.
        ''' </summary>
        Public Shared FigureLabelON_Figure As Boolean
        Public Shared FigureLabelON_3DPoly As Boolean
        Public Shared FigureLabelON_2DPoly As Boolean
        ''' <summary>
        ''' The Part flags pick the pieces of each segment label; the pieces always appear in the
        ''' fixed order used by the labellers, whatever order they are switched on in.
        ''' </summary>
        Public Shared FigureLabelPart_Name As Boolean
        Public Shared FigureLabelPart_Description As Boolean
        Public Shared FigureLabelPart_Distance As Boolean
        Public Shared FigureLabelPart_Distance3D As Boolean
        Public Shared FigureLabelPart_Bearing As Boolean
        Public Shared FigureLabelPart_Layer As Boolean
        Public Shared FigureLabelPart_Slope As Boolean
        Public Shared FigureLabelPart_Radius As Boolean
        Public Shared FigureLabelPart_Delta As Boolean
        Public Shared FigureLabelPart_Flow As Boolean
        Public Shared FigureLabelPart_Elevations As Boolean
        ''' <summary>
        ''' When True, segment labels rotate with the segment and get padded to an even line count;
        ''' when False they stay level with the view.
        ''' </summary>
        Public Shared FigureLabelAlign As Boolean
        ''' <summary>
        ''' When True, a label wider than its segment's horizontal chord has its height scaled down
        ''' until it fits.
        ''' </summary>
        Public Shared FigureLabelAuto As Boolean
        ''' <summary>
        ''' When True, aligned labels are turned 180 degrees as needed so they never read upside
        ''' down.
        ''' </summary>
        Public Shared FigureLabelFlip As Boolean
        Public Shared FigureLabelRomanS As Boolean
        ''' <summary>
        ''' Text height in paper units. Dividing it by the annotation scale gives drawing units; for
        ''' example, 2.5 at a scale whose Scale value is 0.02 gives 125.
        ''' </summary>
        Public Shared FigureLabelSIZE As Double
        ''' <summary>
        ''' "E" uses the entity's layer and colour, "L" leaves the MText defaults alone, and any
        ''' other value is an ACI colour number from 1 to 255 stored as text.
        ''' </summary>
        Public Shared FigureLabelColor As String = "E"
        ''' <summary>
        ''' Viewport id captured when labels are switched on; ViewportDraw draws labels only in this
        ''' viewport.
        ''' </summary>
        Public Shared FigureLabelCVPORT As Integer
        ''' <summary>
        ''' TILEMODE captured when labels are switched on; no labels are drawn after it changes,
        ''' until labels are toggled again.
        ''' </summary>
        Public Shared FigureLabelTILEMODE As Integer
        ''' <summary>
        ''' Angle between the current viewport's view X axis and its horizontal reference, refreshed
        ''' each time the current viewport draws. The labellers use it to rotate labels when the
        ''' labelled viewport is no longer the current one.
        ''' </summary>
        Public Shared FigureLabelCVPORTucsRotation As Double
        ' This is an overrule to make Figures and polylines display with a label when displayed.

        Public Sub New()
            ' Each stored value is parsed; a missing key parses the default string passed to
            ' GetSetting, and only an unreadable stored string reaches the fallback after Then.
            FigureLabelON = False
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelON_Figure", Boolean.TrueString), FigureLabelON_Figure) = False Then FigureLabelON_Figure = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelON_3DPoly", Boolean.FalseString), FigureLabelON_3DPoly) = False Then FigureLabelON_3DPoly = False
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelON_2DPoly", Boolean.FalseString), FigureLabelON_2DPoly) = False Then FigureLabelON_2DPoly = False
            ' This overwrites whatever the previous line loaded, so every load starts with 2D
            ' polyline labels off, whatever was saved.
            FigureLabelON_2DPoly = False
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Name", Boolean.TrueString), FigureLabelPart_Name) = False Then FigureLabelPart_Name = True
            ' For this and the other Part flags below that pass FalseString, a missing key gives
            ' False while an unreadable stored value gives True.
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Description", Boolean.FalseString), FigureLabelPart_Description) = False Then FigureLabelPart_Description = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Distance", Boolean.FalseString), FigureLabelPart_Distance) = False Then FigureLabelPart_Distance = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Distance3D", Boolean.FalseString), FigureLabelPart_Distance3D) = False Then FigureLabelPart_Distance3D = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Bearing", Boolean.TrueString), FigureLabelPart_Bearing) = False Then FigureLabelPart_Bearing = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Layer", Boolean.FalseString), FigureLabelPart_Layer) = False Then FigureLabelPart_Layer = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Slope", Boolean.FalseString), FigureLabelPart_Slope) = False Then FigureLabelPart_Slope = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Radius", Boolean.FalseString), FigureLabelPart_Radius) = False Then FigureLabelPart_Radius = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Delta", Boolean.FalseString), FigureLabelPart_Delta) = False Then FigureLabelPart_Delta = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Flow", Boolean.FalseString), FigureLabelPart_Flow) = False Then FigureLabelPart_Flow = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Elevations", Boolean.FalseString), FigureLabelPart_Elevations) = False Then FigureLabelPart_Elevations = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelAlign", Boolean.TrueString), FigureLabelAlign) = False Then FigureLabelAlign = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelAuto", Boolean.TrueString), FigureLabelAuto) = False Then FigureLabelAuto = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelFlip", Boolean.TrueString), FigureLabelFlip) = False Then FigureLabelFlip = True
            If Boolean.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelRomanS", Boolean.TrueString), FigureLabelRomanS) = False Then FigureLabelRomanS = True
            ' Or evaluates both sides, and a failed parse leaves 0, so both an unreadable size and
            ' a non-positive one become 2.5.
            If Double.TryParse(GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelSIZE", "2.5"), FigureLabelSIZE) = False Or FigureLabelSIZE <= 0 Then FigureLabelSIZE = 2.5
            ' Normalises the colour setting. For example, "12.7" becomes "12" through Val and Int,
            ' "300" and "abc" (which Val reads as 0) become "E", and "E" and "L" pass through
            ' unchanged.
            FigureLabelColor = GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelColor", "E")
            If FigureLabelColor = "E" Or FigureLabelColor = "L" Then

            ElseIf Int(Val(FigureLabelColor)) > 0 AndAlso Int(Val(FigureLabelColor)) < 256 Then
                FigureLabelColor = Int(Val(FigureLabelColor)).ToString("0")
            Else
                FigureLabelColor = "E"
            End If
        End Sub


        ''' <summary>
        ''' Writes every option except the master switch and the captured viewport state, so a new
        ''' session always starts with labels off. The size is written with three decimals, so 2.5
        ''' is stored as "2.500" and reloads through Double.TryParse.
        ''' </summary>
        Public Shared Sub Save()
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelON_Figure", FigureLabelON_Figure.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelON_3DPoly", FigureLabelON_3DPoly.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelON_2DPoly", FigureLabelON_2DPoly.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Name", FigureLabelPart_Name.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Description", FigureLabelPart_Description.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Distance", FigureLabelPart_Distance.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Distance3D", FigureLabelPart_Distance3D.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Bearing", FigureLabelPart_Bearing.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Layer", FigureLabelPart_Layer.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Slope", FigureLabelPart_Slope.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Radius", FigureLabelPart_Radius.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Delta", FigureLabelPart_Delta.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Flow", FigureLabelPart_Flow.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Elevations", FigureLabelPart_Elevations.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelAlign", FigureLabelAlign.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelAuto", FigureLabelAuto.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelFlip", FigureLabelFlip.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelRomanS", FigureLabelRomanS.ToString)
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelSIZE", FigureLabelSIZE.ToString("0.000"))
            SaveSetting("ENGTools", "BCFigureLabel2", "FigureLabelColor", FigureLabelColor)
        End Sub

        ''' <summary>
        ''' Restores the defaults in memory only. Nothing reaches the settings store until Save
        ''' runs, and FigureLabelON and the captured viewport values stay as they are.
        ''' </summary>
        Public Shared Sub Reset()
            FigureLabelON_Figure = True
            FigureLabelON_3DPoly = False
            FigureLabelON_2DPoly = False
            FigureLabelPart_Name = True
            FigureLabelPart_Description = False
            FigureLabelPart_Distance = False
            FigureLabelPart_Distance3D = False
            FigureLabelPart_Bearing = True
            FigureLabelPart_Layer = False
            FigureLabelPart_Slope = False
            FigureLabelPart_Radius = False
            FigureLabelPart_Delta = False
            FigureLabelPart_Flow = False
            FigureLabelPart_Elevations = False
            FigureLabelAlign = True
            FigureLabelAuto = True
            FigureLabelFlip = True
            FigureLabelRomanS = True
            FigureLabelSIZE = 2.5
            FigureLabelColor = "E"
        End Sub

        ''' <summary>
        ''' Counts non-overlapping matches by how much the string shrinks when they are removed. For
        ''' example, "a" &amp; vbLf &amp; "b" &amp; vbLf &amp; "c" with vbLf gives (5 - 3) \ 1 = 2.
        ''' strTest must not be empty, because its length is the divisor.
        ''' </summary>
        Private Shared Function CountOccurrence(ByVal strInput As String, ByVal strTest As String) As Integer
            'This is used to find the number of strings
            Return (Len(strInput) - Len(strInput.Replace(strTest, ""))) \ Len(strTest)
        End Function

        ''' <summary>
        ''' Appends s2 on a new line only when AddS2 is True and s2 has text, and avoids a leading
        ''' line feed while s1 is still empty. For example, ("", "F1", True) gives "F1", then ("F1",
        ''' "EP", True) gives "F1" &amp; vbLf &amp; "EP", and ("F1", "EP", False) leaves "F1".
        ''' </summary>
        Private Shared Function CombineString(ByVal s1 As String, ByVal s2 As String, ByVal AddS2 As Boolean) As String
            'This is used to combined two strings separated by a new line
            If AddS2 = False OrElse s2.Equals("") = True Then Return s1
            If s1.Equals("") = True Then Return s2
            Return s1 & vbLf & s2
        End Function

        ''' <summary>
        ''' The base call draws the entity's own geometry. Returning False tells AutoCAD the drawing
        ''' is not finished, so it goes on to call ViewportDraw for each viewport, which is where
        ''' the labels are drawn.
        ''' </summary>
        Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal Wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
            MyBase.WorldDraw(drawable, Wd)
            'Return False when all the geometry is drawn.  Otherwise, return True so it will 
            'go to the viewportdraw function.

            Return False
        End Function


        ''' <summary>
        ''' Entry point for all label drawing. It checks several gates in order, then finds the
        ''' entity's kind by trying casts one after another and hands the geometry to a labeller.
        ''' </summary>
        Public Overrides Sub ViewportDraw(ByVal drawable As Drawable, ByVal Vd As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw)
            MyBase.ViewportDraw(drawable, Vd)
            ' The base geometry has already been drawn above, so leaving early here only leaves
            ' out the labels.
            If FigureLabelON = False Then Exit Sub
            If Not FigureLabelTILEMODE = acApp.GetSystemVariable("TILEMODE") Then Exit Sub

            ' While the current viewport is drawing, record its view rotation so that other
            ' viewports can compare against it.
            If acApp.GetSystemVariable("CVPORT") = Vd.Viewport.AcadWindowId Then
                Dim eyeToWorld As Matrix3d = Vd.Viewport.EyeToWorldTransform
                ''This is the coordinates of the viewport, if there is no UCS active
                ''it is the same as world coordinates
                Dim cd As CoordinateSystem3d = eyeToWorld.CoordinateSystem3d
                Dim pcv_x_axis_on_xy As Vector3d
                ' If the view direction is nearly along world Z (both X and Y components under
                ' 1/64), Y cross view-Z is the reference; otherwise the reference is Z cross
                ' view-Z, a horizontal vector in the view plane. In a plain plan view, view-Z is
                ' (0,0,1) and Y cross Z gives (1,0,0), the world X axis.
                If Math.Abs(cd.Zaxis.X) < 1 / 2 ^ 6 And Math.Abs(cd.Zaxis.Y) < 1 / 2 ^ 6 Then  ' these should = 0
                    pcv_x_axis_on_xy = Vector3d.YAxis.CrossProduct(cd.Zaxis)
                Else
                    pcv_x_axis_on_xy = Vector3d.ZAxis.CrossProduct(cd.Zaxis)
                End If
                ' GetAngleTo with a reference vector returns 0 to 2π, measured counterclockwise
                ' about the view's Z axis; a plan view with no twist gives 0.
                FigureLabelCVPORTucsRotation = pcv_x_axis_on_xy.GetAngleTo(cd.Xaxis, cd.Zaxis)
            End If

            ' Labels stay in the viewport that was current at toggle-on, even after the user makes
            ' another viewport current.
            If Not FigureLabelCVPORT = Vd.Viewport.AcadWindowId Then Exit Sub


            ' These tests only filter out kinds that are switched off; any other class reaches the
            ' cast chain below unchanged.
            Dim sThis As String = drawable.GetRXClass.Name
            If sThis = "AeccDbSvFigure" AndAlso FigureLabelON_Figure = False Then Exit Sub
            If sThis = "AcDbPolyline" AndAlso FigureLabelON_2DPoly = False Then Exit Sub
            If sThis = "AcDb3dPolyline" AndAlso FigureLabelON_3DPoly = False Then Exit Sub

            ' Each CType throws when the drawable is not of that type, and control moves to the
            ' next Try. Any exception raised while labelling also falls through to the next cast,
            ' and the innermost Catch swallows everything, so a label failure never interrupts the
            ' entity's own drawing.
            Try
                Dim sf As SurveyFigure = CType(drawable, SurveyFigure)
                If sf IsNot Nothing Then
                    Dim surveyFigureSegment As Autodesk.AutoCAD.DatabaseServices.Curve = sf.BaseCurve
                    Dim sName As String = sf.Name
                    Dim sDesc As String = sf.Description
                    ' A planar figure whose base curve is a lightweight polyline goes through the
                    ' 2D point list, where every Z is 0, so its elevation and slope values come
                    ' out as zero.
                    If surveyFigureSegment.IsPlanar Then
                        Dim plinevertices As Polyline = TryCast(surveyFigureSegment, Polyline)
                        If plinevertices IsNot Nothing Then
                            Dim pointList As List(Of Point3DInfo) = Get_PolylinePoints(plinevertices)
                            If pointList.Count > 0 Then
                                LabelPolyline2D(Vd, pointList, sName, sDesc, sf.Layer, sf.Color)
                            End If
                        End If
                    Else
                        Dim poly As New Polyline
                        ' A non-planar figure is flattened onto world XY and converted into a
                        ' temporary lightweight polyline, so its arc shapes can be read; the 3D
                        ' positions come from its grip points.
                        Dim curve As Autodesk.AutoCAD.DatabaseServices.Curve = surveyFigureSegment.GetOrthoProjectedCurve(New Plane(New Point3d(0, 0, 0), (New Vector3d(0, 0, 1))))
                        poly.ConvertFrom(curve, False)
                        Dim pts As New Point3dCollection
                        Dim gripindex As IntegerCollection = New IntegerCollection
                        Dim gripindex2 As IntegerCollection = New IntegerCollection
                        ' Only the grip positions are used; the two index collections are required
                        ' by the call and are ignored afterwards.
                        sf.GetGripPoints(pts, gripindex, gripindex2)
                        LabelPolyline3D(Vd, poly, pts, sName, sDesc, sf.Layer, sf.Color)
                        poly.Dispose()
                        curve.Dispose()
                    End If
                End If
            Catch ex As System.Exception
                Try
                    ' 3D polylines have no name or description, so those label parts stay empty.
                    Dim p3d As Polyline3d = CType(drawable, Polyline3d)
                    If p3d IsNot Nothing Then
                        Dim pointList As List(Of Point3DInfo) = Get_PolylinePoints3d(p3d)
                        If pointList.Count > 0 Then
                            ' Points from Get_PolylinePoints3d keep their real Z values, so slope,
                            ' 3D distance and elevations are meaningful here, but no segment is
                            ' ever an arc.
                            LabelPolyline2D(Vd, pointList, "", "", p3d.Layer, p3d.Color)
                        End If
                    End If
                Catch ex2 As System.Exception
                    Try
                        Dim pl As Polyline = CType(drawable, Polyline)
                        If pl IsNot Nothing Then
                            Dim pointList As List(Of Point3DInfo) = Get_PolylinePoints(pl)
                            If pointList.Count > 0 Then
                                LabelPolyline2D(Vd, pointList, "", "", pl.Layer, pl.Color)
                            End If
                        End If
                    Catch

                    End Try
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Walks vertex indices and emits two entries per line segment and three per arc segment;
        ''' segment types other than Line and Arc add nothing. Neighbouring segments each emit their
        ''' shared point, so three vertices joined by two lines give four entries: start0, end0,
        ''' start1, end1.
        ''' </summary>
        Private Function Get_PolylinePoints(ByRef pl As Polyline) As List(Of Point3DInfo)
            'This creates information for each point in a polyline
            Dim point3dList As New List(Of Point3DInfo)
            Dim Arc As New CircularArc2d
            Dim Line As New LineSegment2d
            Dim ArcMidPt2D As New Point2d
            Dim Delta As Double

            For i As Integer = 0 To pl.NumberOfVertices - 1
                Select Case pl.GetSegmentType(i)
                    Case SegmentType.Line
                        Line = pl.GetLineSegment2dAt(i)
                        Dim Data1 As New Point3DInfo
                        Data1.Point = New Point3d(Line.StartPoint.X, Line.StartPoint.Y, 0)
                        Data1.Type = PointType.LineStart
                        Data1.Line = Line
                        Dim Data2 As New Point3DInfo
                        Data2.Point = New Point3d(Line.EndPoint.X, Line.EndPoint.Y, 0)
                        Data2.Type = PointType.LineEnd
                        point3dList.Add(Data1)
                        point3dList.Add(Data2)
                    Case SegmentType.Arc
                        Arc = pl.GetArcSegment2dAt(i)
                        Dim Data1 As New Point3DInfo
                        Data1.Point = New Point3d(Arc.StartPoint.X, Arc.StartPoint.Y, 0)
                        Data1.Type = PointType.ArcStart
                        Data1.Arc = Arc
                        ' The mid entry comes from the Calc helpers and is the entry that directly
                        ' follows ArcStart. As a result, LabelPolyline2D measures an arc's
                        ' bearing, rotation and fit width from its start to this point, not to the
                        ' arc's end.
                        Delta = Calc.Arc_Delta(Arc.StartPoint, Arc.EndPoint, Arc.Radius, 1)
                        ArcMidPt2D = Calc.Arc_MidPoint(Arc.StartPoint, Arc.EndPoint, Arc.Radius, Delta, 1)
                        Dim Data2 As New Point3DInfo
                        Data2.Point = New Point3d(ArcMidPt2D.X, ArcMidPt2D.Y, 0)
                        Data2.Type = PointType.ArcMid
                        Dim Data3 As New Point3DInfo
                        Data3.Point = New Point3d(Arc.EndPoint.X, Arc.EndPoint.Y, 0)
                        Data3.Type = PointType.ArcEnd
                        point3dList.Add(Data1)
                        point3dList.Add(Data2)
                        point3dList.Add(Data3)
                End Select
            Next
            Return point3dList
        End Function

        ''' <summary>
        ''' Samples the polyline at whole parameter steps from 0 to EndParam and pairs each point
        ''' with the previous one. For example, an open polyline with EndParam 2 gives entries for
        ''' 0→1 and 1→2, four entries in total, with no arcs and no mid points.
        ''' </summary>
        Private Function Get_PolylinePoints3d(ByRef pl As Polyline3d) As List(Of Point3DInfo)
            'This creates information for each point in a polyline
            Dim point3dList As New List(Of Point3DInfo)
            Dim p1 As Point3d = pl.GetPointAtParameter(0)
            For i As Integer = 1 To pl.EndParam
                Dim p2 As Point3d = pl.GetPointAtParameter(i)
                Dim Data1 As New Point3DInfo
                Data1.Point = New Point3d(p1.X, p1.Y, p1.Z)
                Data1.Type = PointType.LineStart
                Dim Data2 As New Point3DInfo
                Data2.Point = New Point3d(p2.X, p2.Y, p2.Z)
                Data2.Type = PointType.LineEnd
                point3dList.Add(Data1)
                point3dList.Add(Data2)
                p1 = p2
            Next
            Return point3dList
        End Function

        ''' <summary>
        ''' Labels a point list from Get_PolylinePoints or Get_PolylinePoints3d. Elevation labels go
        ''' at segment starts and at the final entry, and each segment label starts from a LineStart
        ''' or ArcStart entry and uses the entry after it.
        ''' </summary>
        Private Shared Sub LabelPolyline2D(ByVal vd As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal pointList As List(Of Point3DInfo), ByVal sName As String, ByVal sDesc As String, ByVal sLayer As String, ByVal iColor As Autodesk.AutoCAD.Colors.Color)
            ' The scale is read from the active document's current annotation scale, so text
            ' height follows that setting rather than the viewport's own scale.
            Dim Scale As AnnotationScale = acApp.DocumentManager.MdiActiveDocument.Database.Cannoscale
            Dim rot As Double = 0
            Dim slope As Double
            Dim pc As New Point3d
            Dim sDistance As String, sDistance3D As String, sBearing As String, sDelta As String, sRadius As String, sSlope As String, sMTextMessage As String

            Dim vx As New Vector2d
            Dim eyeToWorld As Matrix3d = vd.Viewport.EyeToWorldTransform
            Dim cd As CoordinateSystem3d = eyeToWorld.CoordinateSystem3d

            Dim pcv_x_axis_on_xy As Vector3d
            If Math.Abs(cd.Zaxis.X) < 1 / 2 ^ 6 And Math.Abs(cd.Zaxis.Y) < 1 / 2 ^ 6 Then  ' these should = 0
                pcv_x_axis_on_xy = Vector3d.YAxis.CrossProduct(cd.Zaxis)
            Else
                pcv_x_axis_on_xy = Vector3d.ZAxis.CrossProduct(cd.Zaxis)
            End If
            Dim cvportucsangle As Double = pcv_x_axis_on_xy.GetAngleTo(cd.Xaxis, cd.Zaxis)
            Dim cvportangle As Double = 0
            ' In the current viewport, no correction is applied. In a non-current tiled viewport,
            ' the correction is this viewport's twist minus the recorded one; in paper space it is
            ' the twist minus 2π. When these values are substituted into rot below, this
            ' viewport's twist cancels, leaving segment angle minus the recorded twist in the
            ' first case and segment angle minus 2π in the second.
            If acApp.GetSystemVariable("CVPORT") = vd.Viewport.AcadWindowId Then
                cvportangle = 0
            ElseIf acApp.GetSystemVariable("TILEMODE") = 1 Then
                cvportangle = cvportucsangle - FigureLabelCVPORTucsRotation
            Else
                cvportangle = cvportucsangle - Math.PI * 2
            End If
            Dim iVertex As Integer = 0
            For i As Integer = 0 To pointList.Count - 1
                Dim Data1 As Point3DInfo = pointList.Item(i)
                If FigureLabelPart_Elevations = True Then
                    'Only create elevation label at points of change
                    If Data1.Type = PointType.LineStart OrElse Data1.Type = PointType.ArcStart OrElse i = pointList.Count - 1 Then
                        Dim mtext As New MText
                        ' Any exception while setting the layer or colour is ignored, and the text
                        ' keeps whatever properties were already applied.
                        Try
                            If FigureLabelColor = "E" Then
                                If Not sLayer = "" Then mtext.Layer = sLayer
                                mtext.Color = iColor
                            ElseIf FigureLabelColor = "L" Then
                                'Do not change color or layer
                            Else
                                If Not sLayer = "" Then mtext.Layer = sLayer
                                mtext.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(Val(FigureLabelColor)))
                            End If
                        Catch

                        End Try
                        mtext.Location = Data1.Point
                        mtext.TextHeight = (FigureLabelSIZE / Scale.Scale)
                        iVertex = iVertex + 1
                        If FigureLabelRomanS = True Then
                            ' \H0.5x draws the vertex number and "E=" at half height, and \H2.0x
                            ' restores full height. For example, vertex 3 at Z 12.3456 reads
                            ' 3E=12.346. The trailing, nearly zero-height line under a
                            ' BottomCenter attachment puts the visible line just above the point.
                            mtext.Contents = "{" & "\Fromans;" & "\H0.5x;" & iVertex.ToString("0") & "E=" & "\H2.0x;" & FormatUtilities.FormatElevation(Data1.Point.Z) & vbLf & "\H0.01x; }"
                        Else
                            mtext.Contents = "{" & "\Farial;" & "\H0.5x;" & iVertex.ToString("0") & "E=" & "\H2.0x;" & FormatUtilities.FormatElevation(Data1.Point.Z) & vbLf & "\H0.01x; }"
                        End If
                        mtext.Attachment = AttachmentPoint.BottomCenter
                        ' Elevation labels never follow the segment direction; they are rotated
                        ' only by the viewport correction.
                        mtext.Rotation = 0 + cvportangle
                        CType(mtext, Drawable).ViewportDraw(vd)
                        mtext.Dispose()
                    End If
                End If

                ' The final entry has no successor, so it can take only the elevation label above.
                If i = pointList.Count - 1 Then Exit For
                Dim Data2 As Point3DInfo = pointList.Item(i + 1)
                ' End and mid entries never start a segment label.
                If Data1.Type = PointType.LineStart OrElse Data1.Type = PointType.ArcStart Then
                    Dim plane As New Plane(New Point3d(0, 0, 0), (New Vector3d(0, 0, 1)))
                    ' Only the horizontal part of the step is kept, so bearing, rotation and the
                    ' fit width ignore any change in elevation.
                    vx = (Data1.Point.GetVectorTo(Data2.Point)).Convert2d(plane)
                    If Data1.Type = PointType.LineStart Then
                        'This code creates the label for line segments
                        ' Slope here is rise over 3D segment length. Entries from
                        ' Get_PolylinePoints all have Z = 0 and give 0. A zero-length segment
                        ' gives 0/0, which is NaN, not an exception.
                        slope = (Data2.Point.Z - Data1.Point.Z) / Data1.Point.GetVectorTo(Data2.Point).Length
                        pc = Data1.Point + Data1.Point.GetVectorTo(Data2.Point) * 0.5
                        sDistance = "\H0.5x;" & "L=" & "\H2.0x" & FormatUtilities.FormatDistance(vx.Length)
                        sDistance3D = "\H0.5x;" & "D=" & "\H2.0x" & FormatUtilities.FormatDistance(Data1.Point.GetVectorTo(Data2.Point).Length)
                        sDelta = ""
                        sRadius = ""
                        ' The sign is dropped: a rise of 1 over a length of 50 and a fall of 1
                        ' over 50 both print as 2.00%.
                        sSlope = "\H0.5x;" & "S=" & "\H2.0x" & FormatUtilities.FormatGradeSlope(Math.Abs(slope))
                    Else
                        'This code creates the label for arc segments
                        Dim carc As CircularArc2d = Data1.Arc
                        ' Halfway between the arc's start and end parameters is the arc's true
                        ' midpoint, and the label is centred there at Z 0.
                        Dim spt As Double = carc.GetParameterOf(carc.StartPoint)
                        Dim ept As Double = carc.GetParameterOf(carc.EndPoint)
                        Dim midpt As Point2d = carc.EvaluatePoint(((spt + ept) * 0.5))
                        slope = 0
                        ' The central angle in radians is turned into degrees, minutes and seconds
                        ' by FormatAngle.
                        sDelta = "\H0.5x;" & "Δ=" & "\H2.0x;" & FormatUtilities.FormatAngle(carc.EndAngle - carc.StartAngle)
                        sRadius = "\H0.5x;" & "R=" & "\H2.0x" & FormatUtilities.FormatDistance(carc.Radius)
                        sDistance = "\H0.5x;" & "L=" & "\H2.0x" & FormatUtilities.FormatDistance(carc.GetLength(spt, ept))
                        sDistance3D = ""
                        sSlope = ""
                        pc = New Point3d(midpt.X, midpt.Y, 0)
                    End If

                    ' The bearing text is taken from the world direction before any viewport
                    ' correction, so it reports the segment's direction, not how the text is
                    ' turned on screen.
                    rot = vx.Angle
                    sBearing = FormatUtilities.FormatDirection(rot)

                    'rotation adjust
                    rot = rot - cvportucsangle + cvportangle

                    ' Wraps the angle into 0 to 2π, then turns text pointing roughly leftward by
                    ' half a turn. A westward segment in plan view gives π, which becomes 2π and
                    ' reads left to right. The 0.4999 and 1.4999 bounds send an exact π/2 to 3π/2
                    ' and leave 3π/2 alone, so both directions along a vertical segment end up at
                    ' the same rotation.
                    If FigureLabelFlip = True Then
                        Do While rot < 0
                            rot = rot + (Math.PI * 2)
                        Loop
                        Do While rot > (Math.PI * 2)
                            rot = rot - (Math.PI * 2)
                        Loop
                        If rot > Math.PI * 0.4999 AndAlso rot < Math.PI * 1.4999 Then rot = rot + Math.PI
                    End If

                    ' Builds the label from the top down in a fixed order; a part appears only
                    ' when its flag is on and its text is not empty.
                    sMTextMessage = CombineString("", sName, FigureLabelPart_Name)
                    sMTextMessage = CombineString(sMTextMessage, sDesc, FigureLabelPart_Description)
                    sMTextMessage = CombineString(sMTextMessage, sBearing, FigureLabelPart_Bearing)
                    sMTextMessage = CombineString(sMTextMessage, sDistance, FigureLabelPart_Distance)
                    sMTextMessage = CombineString(sMTextMessage, sDistance3D, FigureLabelPart_Distance3D)
                    sMTextMessage = CombineString(sMTextMessage, sRadius, FigureLabelPart_Radius)

                    sMTextMessage = CombineString(sMTextMessage, sDelta, FigureLabelPart_Delta)
                    sMTextMessage = CombineString(sMTextMessage, sSlope, FigureLabelPart_Slope)

                    sMTextMessage = CombineString(sMTextMessage, sLayer, FigureLabelPart_Layer)

                    If sMTextMessage.Length > 0 Then
                        'Add extra new line for spacing from other labels
                        If FigureLabelAlign AndAlso (CountOccurrence(sMTextMessage, vbLf) And 1) = 0 Then sMTextMessage = sMTextMessage & vbLf & " "

                        If FigureLabelRomanS = True Then
                            sMTextMessage = "{\Fromans;" & sMTextMessage & "}"
                        Else
                            sMTextMessage = "{\Farial;" & sMTextMessage & "}"
                        End If

                        Dim mtext As New MText
                        'Adds layer and color to text as approprate
                        Try
                            If FigureLabelColor = "E" Then
                                If Not sLayer = "" Then mtext.Layer = sLayer
                                mtext.Color = iColor
                            ElseIf FigureLabelColor = "L" Then
                                'Do not change color or layer
                            Else
                                If Not sLayer = "" Then mtext.Layer = sLayer
                                mtext.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(Val(FigureLabelColor)))
                            End If
                        Catch

                        End Try

                        mtext.Location = pc
                        ' Height in drawing units is FigureLabelSIZE divided by the annotation
                        ' scale, the same as for elevation labels.
                        mtext.TextHeight = FigureLabelSIZE / Scale.Scale 'Text size
                        mtext.Contents = sMTextMessage
                        mtext.Attachment = AttachmentPoint.MiddleCenter
                        ' Aligned labels use the flipped segment rotation; unaligned labels use
                        ' only the viewport correction.
                        If FigureLabelAlign = True Then
                            mtext.Rotation = rot
                        Else
                            mtext.Rotation = 0 + cvportangle
                        End If
                        ' ActualWidth is measured at the current height, and the height is scaled
                        ' by chord over width. For example, a label 20 units wide on a chord of 10
                        ' is drawn at half height. For an arc, the chord is the start-to-mid
                        ' distance.
                        If FigureLabelAuto = True Then
                            'This part of the code shrinks the text size to fit within the curved segment.
                            If mtext.ActualWidth > vx.Length Then mtext.TextHeight = mtext.TextHeight / (mtext.ActualWidth / vx.Length)
                        End If
                        ' The MText is never added to a database; it is drawn straight into this
                        ' viewport and then disposed.
                        CType(mtext, Drawable).ViewportDraw(vd)
                        mtext.Dispose()
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Labels a non-planar survey figure from two inputs: poly, its projection onto world XY
        ''' (which carries the arc shapes), and pts, its grip points (which carry the elevations).
        ''' pts must contain at least one point, because the first grip seeds p0. Each step between
        ''' two different consecutive grips gets one label, plus an optional flow arrow.
        ''' </summary>
        Private Shared Sub LabelPolyline3D(ByVal vd As Autodesk.AutoCAD.GraphicsInterface.ViewportDraw, ByVal poly As Polyline, ByVal pts As Point3dCollection, ByVal sName As String, ByVal sDesc As String, ByVal sLayer As String, ByVal iColor As Autodesk.AutoCAD.Colors.Color)
            Dim Scale As AnnotationScale = acApp.DocumentManager.MdiActiveDocument.Database.Cannoscale
            Dim slope As Double, rot As Double, arrowUnit As Double = 0
            ' index points at the projected polyline vertex expected to follow p0, and it is kept
            ' in step with the grips as the loop advances.
            Dim index As Integer = 0
            Dim iVertex As Integer = 0
            Dim p0, p1, pc As Point3d
            p0 = pts.Item(0)
            Dim sDistance As String, sDistance3D As String, sDelta As String, sRadius As String, sSlope As String, sBearing As String

            Dim eyeToWorld As Matrix3d = vd.Viewport.EyeToWorldTransform
            Dim cd As CoordinateSystem3d = eyeToWorld.CoordinateSystem3d
            Dim pcv_x_axis_on_xy As Vector3d
            If Math.Abs(cd.Zaxis.X) < 1 / 2 ^ 6 And Math.Abs(cd.Zaxis.Y) < 1 / 2 ^ 6 Then  ' these should = 0
                pcv_x_axis_on_xy = Vector3d.YAxis.CrossProduct(cd.Zaxis)
            Else
                pcv_x_axis_on_xy = Vector3d.ZAxis.CrossProduct(cd.Zaxis)
            End If
            Dim cvportucsangle As Double = pcv_x_axis_on_xy.GetAngleTo(cd.Xaxis, cd.Zaxis)
            Dim cvportangle As Double = 0
            If acApp.GetSystemVariable("CVPORT") = vd.Viewport.AcadWindowId Then
                cvportangle = 0
            ElseIf acApp.GetSystemVariable("TILEMODE") = 1 Then
                cvportangle = cvportucsangle - FigureLabelCVPORTucsRotation
            Else
                cvportangle = cvportucsangle - Math.PI * 2
            End If
            ' The first grip equals p0, so it gets only an elevation label; after that, each grip
            ' closes the step from the grip before it.
            For Each item As Point3d In pts
                p1 = item
                Dim vx As Vector2d
                If FigureLabelPart_Elevations = True Then
                    Dim mtext As New MText
                    Try
                        If FigureLabelColor = "E" Then
                            If Not sLayer = "" Then mtext.Layer = sLayer
                            mtext.Color = iColor
                        ElseIf FigureLabelColor = "L" Then
                            'Do not change color or layer
                        Else
                            If Not sLayer = "" Then mtext.Layer = sLayer
                            mtext.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(Val(FigureLabelColor)))
                        End If
                    Catch

                    End Try
                    mtext.Location = p1
                    mtext.TextHeight = FigureLabelSIZE / Scale.Scale
                    ' iVertex numbers every grip point from 1, duplicates included.
                    iVertex = iVertex + 1
                    If FigureLabelRomanS = True Then
                        mtext.Contents = "{" & "\Fromans;" & "\H0.5x;" & iVertex.ToString("0") & "E=" & "\H2.0x;" & FormatUtilities.FormatElevation(p1.Z) & vbLf & "\H0.01x; }"
                    Else
                        mtext.Contents = "{" & "\Farial;" & "\H0.5x;" & iVertex.ToString("0") & "E=" & "\H2.0x;" & FormatUtilities.FormatElevation(p1.Z) & vbLf & "\H0.01x; }"
                    End If
                    mtext.Attachment = AttachmentPoint.BottomCenter
                    mtext.Rotation = 0 + cvportangle
                    CType(mtext, Drawable).ViewportDraw(vd)
                    mtext.Dispose()
                End If
                ' Consecutive grips at the same position make no segment label, though index still
                ' advances at the bottom of the loop.
                If Not p0 = p1 Then
                    pc = p0 + p0.GetVectorTo(p1) * 0.5
                    ' arrowUnit is the text height in drawing units and is the arrow's unit length.
                    arrowUnit = FigureLabelSIZE / Scale.Scale
                    Dim plane As New Plane(New Point3d(0, 0, 0), (New Vector3d(0, 0, 1)))
                    vx = (p0.GetVectorTo(p1)).Convert2d(plane)
                    Dim p02d, p12d As Point2d
                    p02d = poly.GetPoint2dAt(index)
                    p12d = New Point2d(p1.X, p1.Y)
                    ' When the projected vertex at index is not at p1's plan position, the step is
                    ' treated as an arc through p0, that vertex and p1. index is then moved
                    ' forward until a vertex matches p1 under Point2d equality.
                    If Not p02d = p12d Then
                        Dim carc As New CircularArc2d(New Point2d(p0.X, p0.Y), p02d, p12d)
                        Dim spt As Double = carc.GetParameterOf(carc.StartPoint)
                        Dim ept As Double = carc.GetParameterOf(carc.EndPoint)
                        Dim midpt As Point2d = carc.EvaluatePoint(((spt + ept) * 0.5))
                        ' Arc slope is the change in elevation over the plan arc length.
                        slope = (p1.Z - p0.Z) / carc.GetLength(spt, ept)
                        sRadius = "\H0.5x;" & "R=" & "\H2.0x" & FormatUtilities.FormatDistance(carc.Radius)
                        sDistance = "\H0.5x;" & "L=" & "\H2.0x" & FormatUtilities.FormatDistance(carc.GetLength(spt, ept))
                        sDistance3D = ""
                        sDelta = "\H0.5x;" & "Δ=" & "\H2.0x" & FormatUtilities.FormatAngle(carc.EndAngle - carc.StartAngle)

                        pc = New Point3d(midpt.X, midpt.Y, 0)
                        Do
                            index = index + 1
                            p02d = poly.GetPoint2dAt(index)
                        Loop Until p02d = p12d
                    Else
                        sRadius = ""
                        sDistance = "\H0.5x;" & "L=" & "\H2.0x" & FormatUtilities.FormatDistance(vx.Length)
                        sDistance3D = "\H0.5x;" & "D=" & "\H2.0x" & FormatUtilities.FormatDistance(p0.GetVectorTo(p1).Length)
                        sDelta = ""
                        ' Line slope here is the change in elevation over plan distance, while
                        ' LabelPolyline2D divides by 3D length. For example, a rise of 3 over a
                        ' plan distance of 4 prints 75.00% here and 60.00% there.
                        slope = (p1.Z - p0.Z) / p0.Convert2d(plane).GetDistanceTo(p1.Convert2d(plane))
                    End If
                    ' A segment whose two ends differ by less than 0.0005 in Z counts as level,
                    ' and level segments get arrows in both directions.
                    Dim V2D As Boolean = (Math.Abs(p0.Z - p1.Z) < 0.0005)
                    ' Falling is true when the segment falls from p0 to p1.
                    Dim Falling As Boolean = p0.Z > p1.Z

                    ' For arcs too, the bearing and rotation come from the straight chord from p0
                    ' to p1.
                    rot = vx.Angle
                    sBearing = FormatUtilities.FormatDirection(rot)
                    sSlope = "\H0.5x;" & "S=" & "\H2.0x" & FormatUtilities.FormatGradeSlope(Math.Abs(slope))

                    rot = rot - cvportucsangle + cvportangle

                    ' Text Part Strings 
                    Dim sMTextMessage As String
                    sMTextMessage = CombineString("", sName, FigureLabelPart_Name)
                    sMTextMessage = CombineString(sMTextMessage, sDesc, FigureLabelPart_Description)
                    sMTextMessage = CombineString(sMTextMessage, sBearing, FigureLabelPart_Bearing)
                    sMTextMessage = CombineString(sMTextMessage, sDistance, FigureLabelPart_Distance)
                    sMTextMessage = CombineString(sMTextMessage, sDistance3D, FigureLabelPart_Distance3D)
                    sMTextMessage = CombineString(sMTextMessage, sRadius, FigureLabelPart_Radius)
                    sMTextMessage = CombineString(sMTextMessage, sDelta, FigureLabelPart_Delta)
                    sMTextMessage = CombineString(sMTextMessage, sSlope, FigureLabelPart_Slope)
                    sMTextMessage = CombineString(sMTextMessage, sLayer, FigureLabelPart_Layer)

                    If sMTextMessage.Length > 0 Then
                        ' Rotation and flipping apply only when aligned. bFlipped records the half
                        ' turn, because the arrow placement below depends on which way the text
                        ' reads.
                        If FigureLabelAlign = True Then
                            'Increases the spacing between the labels when the label is aligned with the line.
                            If (CountOccurrence(sMTextMessage, vbLf) And 1) = 0 Then sMTextMessage = sMTextMessage & vbLf & " "
                            Dim bFlipped As Boolean = False
                            If FigureLabelFlip = True Then
                                Do While rot < 0
                                    rot = rot + (Math.PI * 2)
                                Loop
                                Do While rot > (Math.PI * 2)
                                    rot = rot - (Math.PI * 2)
                                Loop
                                If rot > Math.PI * 0.4999 AndAlso rot < Math.PI * 1.4999 Then rot = rot + Math.PI : bFlipped = True
                            End If
                            ' Arrows go inside the text: a left arrow at the start of the first
                            ' line when not (bFlipped Xor Falling), and a right arrow before the
                            ' first line feed when (bFlipped Xor Falling). Checking each case
                            ' shows the arrow always points to the lower end. Unflipped and
                            ' falling gives → toward p1; unflipped and rising gives ← toward p0;
                            ' flipped and falling gives ←, which now faces p1. A level segment
                            ' gets both arrows.
                            If FigureLabelPart_Flow = True Then
                                'Adds arrow to show the direction of flow.
                                If Not (bFlipped Xor Falling) OrElse V2D Then
                                    If FigureLabelRomanS Then
                                        ' The arrow glyph is set in Arial, and the font then
                                        ' switches back to RomanS for the rest of the text.
                                        sMTextMessage = "{" & "\Farial;←" & "\Fromans;" & sMTextMessage
                                    Else
                                        sMTextMessage = "{" & "\Farial;←" & sMTextMessage
                                    End If
                                ElseIf FigureLabelRomanS Then
                                    sMTextMessage = "{" & "\Fromans;" & sMTextMessage
                                Else
                                    sMTextMessage = "{" & "\Farial;" & sMTextMessage
                                End If
                                ' The opening brace was added above, and every branch from here on
                                ' appends the single closing brace.
                                If (bFlipped Xor Falling) OrElse V2D Then
                                    If sMTextMessage.Contains(vbLf) Then
                                        If FigureLabelRomanS Then
                                            ' Placing the arrow just before the first line feed
                                            ' puts it at the end of the first line.
                                            sMTextMessage = sMTextMessage.Substring(0, sMTextMessage.IndexOf(ChrW(10))) & "\Farial;→" & "\Fromans;" & sMTextMessage.Substring(sMTextMessage.IndexOf(ChrW(10))) & "}"
                                        Else
                                            sMTextMessage = sMTextMessage.Substring(0, sMTextMessage.IndexOf(ChrW(10))) & "→" & sMTextMessage.Substring(sMTextMessage.IndexOf(ChrW(10))) & "}"
                                        End If
                                    ElseIf FigureLabelRomanS Then
                                        sMTextMessage = sMTextMessage & "\Farial;→}"
                                    Else
                                        sMTextMessage = sMTextMessage & "→}"
                                    End If
                                Else
                                    sMTextMessage = sMTextMessage & "}"
                                End If
                            Else
                                If FigureLabelRomanS Then
                                    sMTextMessage = "{" & "\Fromans;" & sMTextMessage & "}"
                                Else
                                    sMTextMessage = "{" & "\Farial;" & sMTextMessage & "}"
                                End If

                            End If
                        Else
                            If FigureLabelRomanS Then
                                sMTextMessage = "{" & "\Fromans;" & sMTextMessage & "}"
                            Else
                                sMTextMessage = "{" & "\Farial;" & sMTextMessage & "}"
                            End If

                        End If

                        Dim mtext As New MText
                        'Adds layer and color to text as approprate
                        Try
                            If FigureLabelColor = "E" Then
                                If Not sLayer = "" Then mtext.Layer = sLayer
                                mtext.Color = iColor
                            ElseIf FigureLabelColor = "L" Then
                                'Do not change color or layer
                            Else
                                If Not sLayer = "" Then mtext.Layer = sLayer
                                mtext.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(Val(FigureLabelColor)))
                            End If
                        Catch

                        End Try

                        mtext.Location = pc
                        mtext.TextHeight = FigureLabelSIZE / Scale.Scale
                        mtext.Contents = sMTextMessage
                        mtext.Attachment = AttachmentPoint.MiddleCenter
                        If FigureLabelAlign = True Then
                            mtext.Rotation = rot
                        Else
                            mtext.Rotation = 0 + cvportangle
                        End If
                        If FigureLabelAuto = True Then
                            'This part of the code shrinks the text size to fit within the curved segment.
                            If mtext.ActualWidth > vx.Length Then mtext.TextHeight = mtext.TextHeight / (mtext.ActualWidth / vx.Length)
                        End If
                        CType(mtext, Drawable).ViewportDraw(vd)
                        mtext.Dispose()
                    End If
                    If FigureLabelPart_Flow = True Then
                        ' A drawn arrow replaces the text arrows whenever there is no label text
                        ' or the text is not aligned, since text arrows are added only on the
                        ' aligned path.
                        If sMTextMessage.Length.Equals(0) OrElse FigureLabelAlign.Equals(False) Then
                            'Creates the location of the representation
                            Dim Arrow1 As New Polyline
                            ' AW scales the sideways offset of the arrow from the segment.
                            Dim AW As Double = 1
                            Try
                                If FigureLabelColor = "E" Then
                                    If Not sLayer = "" Then Arrow1.Layer = sLayer
                                    Arrow1.Color = iColor
                                ElseIf FigureLabelColor = "L" Then
                                    'Do not change color or layer
                                Else
                                    If Not sLayer = "" Then Arrow1.Layer = sLayer
                                    Arrow1.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(Val(FigureLabelColor)))
                                End If
                            Catch

                            End Try
                            ' vx becomes a unit vector, so every length below is a multiple of
                            ' arrowUnit.
                            vx = vx.DivideBy(vx.Length)
                            Dim Centerline As New Point2d(pc.X, pc.Y)
                            Dim Line1 As Point2d
                            ' Moves the arrow off the segment midpoint by 0.25h plus 0.5h, where h
                            ' is the text height. For example, with h = 2.5 the offset is 1.875,
                            ' to one side of the segment.
                            Line1 = Centerline - (vx.GetPerpendicularVector * 0.25 * arrowUnit * AW)
                            Line1 = Line1 - (vx.GetPerpendicularVector * AW * FigureLabelSIZE / Scale.Scale * (0.5))
                            ' Negated only after Line1 is built, so the arrow stays on the same
                            ' side of the segment and only its direction changes. A falling
                            ' segment makes arrowUnit negative and the head points toward p1.
                            If slope < 0 Then arrowUnit = -arrowUnit
                            ' A level segment gets a double-headed arrow 4h long, centred on
                            ' Line1. Vertex 0 widens from a point to 0.4h at Pt2, Pt2 to Pt1 is a
                            ' zero-width shaft, and Pt1 narrows back to a point at Pt0. With h =
                            ' 2.5 the arrow is 10 units long with 1-unit-wide heads.
                            If V2D = True Then
                                Dim Pt3 As Point2d = Line1 + (vx * 2 * arrowUnit)
                                Dim Pt2 As Point2d = Pt3 - (vx * 1 * arrowUnit)
                                Dim Pt1 As Point2d = Pt2 - (vx * 2 * arrowUnit)
                                Dim Pt0 As Point2d = Pt1 - (vx * 1 * arrowUnit)
                                Arrow1.AddVertexAt(0, Pt3, 0, 0, 2 / 5 * Math.Abs(arrowUnit))
                                Arrow1.AddVertexAt(1, Pt2, 0, 0, 0)
                                Arrow1.AddVertexAt(2, Pt1, 0, 2 / 5 * Math.Abs(arrowUnit), 0)
                                Arrow1.AddVertexAt(3, Pt0, 0, 0, 0)
                            Else
                                ' With arrowUnit equal to the text height h, the shaft runs 2h from
                                ' Pt2 back to Pt1. The head is h long, 0.4h wide at Pt1 and
                                ' narrows to a point at Pt0, facing back toward p0 while arrowUnit is
                                ' positive.
                                Dim Pt2 As Point2d = Line1 + (vx * 1.5 * arrowUnit)
                                ' The shaft and head together run from Line1 + 1.5h to Line1 −
                                ' 1.5h, which keeps the 3h arrow centred on Line1.
                                Dim Pt1 As Point2d = Pt2 - (vx * 2 * arrowUnit)
                                Dim Pt0 As Point2d = Pt1 - (vx * 1 * arrowUnit)
                                Arrow1.AddVertexAt(0, Pt2, 0, 0, 0)
                                Arrow1.AddVertexAt(1, Pt1, 0, 2 / 5 * Math.Abs(arrowUnit), 0)
                                Arrow1.AddVertexAt(2, Pt0, 0, 0, 0)
                            End If
                            ' The arrow polyline is drawn into this viewport only and then
                            ' disposed.
                            CType(Arrow1, Drawable).ViewportDraw(vd)
                            Arrow1.Dispose()
                        End If
                    End If
                End If
                ' index always advances here; after an arc it ends one past the vertex that
                ' matched p1, ready for the next step.
                p0 = p1
                index = index + 1
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Turns numbers into label text using the current culture's number format.
    ''' </summary>
    Public Class FormatUtilities
        ''' <summary>
        ''' Three decimal places, rounded; for example, 12.3456 gives "12.346".
        ''' </summary>
        Public Shared Function FormatDistance(ByVal distance As Double) As String
            FormatDistance = distance.ToString("0.000")
        End Function

        ''' <summary>
        ''' Subtracting from π/2 cancels the 90-degree shift inside FormatDirection, so the angle
        ''' comes out directly in degrees. For example, π/2 becomes FormatDirection(0), which
        ''' returns 90°00'00".
        ''' </summary>
        Public Shared Function FormatAngle(ByVal angle_rad As Double) As String
            Return FormatDirection(Math.PI / 2 - angle_rad)
        End Function

        ''' <summary>
        ''' Turns an east-zero, counterclockwise radian angle into a north-zero, clockwise azimuth,
        ''' wrapped into the range 0 to 360. East (0) gives 90°, north (π/2) gives 0°, and west (π)
        ''' gives −90, which wraps to 270°. Minutes and seconds are truncated, not rounded.
        ''' </summary>
        Public Shared Function FormatDirection(ByVal direction_in_radians_east_is_zero_positive_angles_measured_ccw As Double) As String
            Dim n90_d As Double = 90 - direction_in_radians_east_is_zero_positive_angles_measured_ccw / Math.PI * 180
            Do While n90_d < 0
                n90_d = n90_d + 360
            Loop
            Do While n90_d > 360
                n90_d = n90_d - 360
            Loop
            Dim dms As Double = (n90_d - Math.Floor(n90_d)) * 60
            Dim s As Double = (dms - Math.Floor(dms)) * 60
            ' Chr(34) is the double-quote mark used for seconds.
            Return Math.Floor(n90_d).ToString("0") & "°" & Math.Floor(dms).ToString("00") & "'" & Math.Floor(s).ToString("00") & Chr(34)

        End Function

        Public Shared Function FormatGradeSlope(ByVal gradeslope As Double) As String
            ' The percent format multiplies by 100, so 0.0234 becomes "2.34%".
            Return gradeslope.ToString("0.00%")
        End Function

        Public Shared Function FormatElevation(ByVal elevation As Double) As String
            Return elevation.ToString("0.000")
        End Function
    End Class


    ''' <summary>
    ''' Commands that switch the labels on and off and open the options dialog; both share one
    ''' overrule instance.
    ''' </summary>
    Public Class Commands

        ''' <summary>
        ''' Stays Nothing until the first BCFigureLabel call. After that it keeps the single
        ''' instance registered for all three classes, so the class is never registered twice.
        ''' </summary>
        Shared _drawOverrule As MyDrawOverrule = Nothing

        ''' <summary>
        ''' The first call creates the overrule, which loads the settings and sets FigureLabelON to
        ''' False, and registers it. Any registration failure is ignored. The toggle below then
        ''' turns labels on, so the first use always ends with labels on.
        ''' </summary>
        <CommandMethod("BCFigureLabel")>
        Public Sub ToggleOverrule()
            ' On the first use, establish the overrule, but disabled at first
            If _drawOverrule Is Nothing Then
                _drawOverrule = New MyDrawOverrule()
                Try
                    Overrule.AddOverrule(RXObject.GetClass(GetType(FeatureLine)), _drawOverrule, False)
                    Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline3d)), _drawOverrule, False)
                    Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), _drawOverrule, False)
                    Overrule.Overruling = True
                Catch
                End Try
            End If
            ' Flip the flag and enable/disable overruling as appropriate
            MyDrawOverrule.FigureLabelON = Not MyDrawOverrule.FigureLabelON
            ' Overrule.Overruling is one global switch for every overrule in the session, not only
            ' this one, and here it follows the label state.
            Overrule.Overruling = MyDrawOverrule.FigureLabelON
            If MyDrawOverrule.FigureLabelON = True Then
                acApp.DocumentManager.MdiActiveDocument.Editor.WriteMessage("FigureLabel is ON, use BCFIGURELABELOPTIONS to adjust, ")
                ' Records the viewport and space that are current now; ViewportDraw labels only
                ' this viewport and stops when TILEMODE changes.
                MyDrawOverrule.FigureLabelCVPORT = acApp.GetSystemVariable("CVPORT")
                MyDrawOverrule.FigureLabelTILEMODE = acApp.GetSystemVariable("TILEMODE")
            Else
                acApp.DocumentManager.MdiActiveDocument.Editor.WriteMessage("FigureLabel is OFF, ")
            End If
            ' Guards against a size of zero or less, which would give labels no height.
            If MyDrawOverrule.FigureLabelSIZE <= 0 Then MyDrawOverrule.FigureLabelSIZE = 2.5
            ' Forces a redraw, so labels appear or disappear straight away.
            acApp.DocumentManager.MdiActiveDocument.Editor.Regen()
        End Sub

        ''' <summary>
        ''' If the overrule does not exist yet, ToggleOverrule creates it and switches labels on as
        ''' a side effect. The settings are saved after the dialog closes, whatever way it was
        ''' closed, and the drawing is then regenerated to show the new options.
        ''' </summary>
        <CommandMethod("BCFigureLabelOptions")>
        Public Sub SetLabelSize()
            If _drawOverrule Is Nothing Then
                ToggleOverrule()
            End If

            Dim FormLabels As New FigureLabelOptions()
            FormLabels.ShowDialog()
            FormLabels.Dispose()
            FormLabels = Nothing
            MyDrawOverrule.Save()
            acApp.DocumentManager.MdiActiveDocument.Editor.Regen()
        End Sub

    End Class

End Class
End Namespace
