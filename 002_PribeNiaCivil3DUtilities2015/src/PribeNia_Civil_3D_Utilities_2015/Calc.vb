Imports System.Math
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Namespace PribeNia_Civil_3D_Utilities_2015
''' <summary>
''' This class all the definitions used in calculations
''' </summary>
Public NotInheritable Class Calc


    ''' <summary>
    ''' Calculate the length of the cord of circular curve when given radius, delta 
    ''' </summary>
    ''' <param name="dRadius"></param>
    ''' <param name="dDelta"></param>
    ''' <param name="iAngleUnit"></param>
    ''' <returns>return the chord in Double</returns>
    Public Shared Function Arc_Chord(ByVal dRadius As Double, ByVal dDelta As Double, ByVal iAngleUnit As UInteger) As Double

        Dim dDeltaRad As Double = 0
        Dim dChord As Double = 0

        'convert delta angle to radian if it is not in Radian
        dDeltaRad = ConvertAngle.toRadians(dDelta, iAngleUnit)
        ' Chord = 2R·sin(Δ/2). Abs keeps the length positive for a negative radius or delta.
        ' Example: R 100 and Δ 60 degrees give 100.
        dChord = Math.Abs(dRadius * 2 * Math.Sin(dDeltaRad / 2))

        Return dChord
    End Function

    ''' <summary>
    ''' Calculate the delta angle given three points on arc, return the value in the given angle unit
    ''' </summary>
    ''' <param name="ptA"></param>
    ''' <param name="ptB"></param>
    ''' <param name="ptC"></param>
    ''' <param name="iAngleUnit"></param>
    ''' <returns>Return the delta angle in Double</returns>
    Public Shared Function Arc_Delta(ByVal ptA As Point2d, ByVal ptB As Point2d, ByVal ptC As Point2d, ByVal iAngleUnit As UInteger) As Double

        Dim dDelta As Double = 0
        Dim dDistBC As Double = 0
        Dim dDistAC As Double = 0
        Dim dDistAB As Double = 0
        Dim dAngleB As Double = 0

        dDistBC = 0
        dDistAC = 0
        dDistAB = 0
        dAngleB = 0

        'find the triangle angles
        dDistBC = Calc.Distance2D(ptB, ptC)
        dDistAC = Calc.Distance2D(ptA, ptC)
        dDistAB = Calc.Distance2D(ptA, ptB)

        ' The law of cosines with a = |GALDALIA| (dDistBC), b = |AC| (dDistAC) and c = |AB| (dDistAB) gives the
        ' interior angle at ptB, the middle point. Math.Acos yields 0 to 180 degrees. A ratio
        ' pushed past ±1 by rounding, or ptB on top of ptA or ptC, gives NaN.
        dAngleB = ConvertAngle.toDecimalDegrees(Math.Acos(((dDistBC ^ 2) - (dDistAC ^ 2) + (dDistAB ^ 2)) / (2 * dDistBC * dDistAB)), 0)

        ' An inscribed angle at ptB spans the arc that does not hold ptB, so angle B = 180 − Δ/2
        ' and Δ = 360 − 2·B. Example: A (1,0), B (0.7071,0.7071) and C (0,1) on a unit circle give
        ' B = 135 and Δ = 90. A result over 180 means ptB lies on the major arc. Collinear points
        ' give 0.
        dDelta = 360.0 - 2 * dAngleB

        'return the value in arc unit
        Select Case iAngleUnit
            ' Δ is in decimal degrees here, so each conversion is told its input unit is 1. An
            ' unlisted unit returns degrees.
            Case 0  'Radian
                Return ConvertAngle.toRadians(dDelta, 1)
            Case 1  'Decimal degree
                Return ConvertAngle.toDecimalDegrees(dDelta, 1)
            Case 2  'degree/minute/second
                Return ConvertAngle.toDegreesMinutesSeconds(dDelta, 1)
            Case 3  'gradian
                Return ConvertAngle.toGradians(dDelta, 1)
            Case 4  'mil
                Return ConvertAngle.toMils(dDelta, 1)
        End Select
        'default value
        Return dDelta
    End Function
    ''' <summary>
    ''' Calculate the delta angle given radius and two points.
    ''' </summary>
    ''' <param name="ptPC"></param>
    ''' <param name="ptPT"></param>
    ''' <param name="dRadius"></param>
    ''' <param name="iAngleUnit"></param>
    ''' <returns></returns>
    Public Shared Function Arc_Delta(ByVal ptPC As Point2d, ByVal ptPT As Point2d, ByVal dRadius As Double, ByVal iAngleUnit As UInteger) As Double

        Dim dDeltaRadianAbs As Double = 0

        ' Δ = 2·asin(chord / 2R), so the result is always 0 to 180 degrees and these overloads
        ' treat the arc as the minor one. Example: chord 100 and R 100 give asin(0.5) = 30 and Δ =
        ' 60. A chord longer than 2R, or R of 0, gives NaN. Abs makes a negative radius give the
        ' same delta.
        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)

        'return the value in arc unit
        Select Case iAngleUnit
            ' Δ is in radians here, so unit 0 is passed. An unlisted unit returns radians, while
            ' the three-point overloads fall back to degrees.
            Case 0  'Radian
                Return ConvertAngle.toRadians(dDeltaRadianAbs, 0)
            Case 1  'Decimal degree
                Return ConvertAngle.toDecimalDegrees(dDeltaRadianAbs, 0)
            Case 2  'degree/minute/second
                Return ConvertAngle.toDegreesMinutesSeconds(dDeltaRadianAbs, 0)
            Case 3  'gradian
                Return ConvertAngle.toGradians(dDeltaRadianAbs, 0)
            Case 4  'mil
                Return ConvertAngle.toMils(dDeltaRadianAbs, 0)
        End Select
        'default return value in radian
        Return dDeltaRadianAbs
    End Function
    ''' <summary>
    ''' Calculate the delta angle given three points on arc, return the value in the given angle unit
    ''' </summary>
    ''' <param name="ptA"></param>
    ''' <param name="ptB"></param>
    ''' <param name="ptC"></param>
    ''' <param name="iAngleUnit"></param>
    ''' <returns></returns>
    Public Shared Function Arc_Delta(ByVal ptA As Point3d, ByVal ptB As Point3d, ByVal ptC As Point3d, ByVal iAngleUnit As UInteger) As Double

        Dim dDelta As Double = 0
        Dim dDistBC As Double = 0
        Dim dDistAC As Double = 0
        Dim dDistAB As Double = 0
        Dim dAngleB As Double = 0

        dDistBC = 0
        dDistAC = 0
        dDistAB = 0
        dAngleB = 0

        'find the triangle angles
        dDistBC = Calc.Distance2D(ptB, ptC)
        dDistAC = Calc.Distance2D(ptA, ptC)
        dDistAB = Calc.Distance2D(ptA, ptB)

        dAngleB = ConvertAngle.toDecimalDegrees(Math.Acos(((dDistBC ^ 2) - (dDistAC ^ 2) + (dDistAB ^ 2)) / (2 * dDistBC * dDistAB)), 0)

        dDelta = 360.0 - (2 * dAngleB)

        'return the value in arc unit
        Select Case iAngleUnit
            ' Δ is in decimal degrees, so unit 1 is passed. An unlisted unit returns degrees.
            Case 0  'Radian
                Return ConvertAngle.toRadians(dDelta, 1)
            Case 1  'Decimal degree
                Return ConvertAngle.toDecimalDegrees(dDelta, 1)
            Case 2  'degree/minute/second
                Return ConvertAngle.toDegreesMinutesSeconds(dDelta, 1)
            Case 3  'gradian
                Return ConvertAngle.toGradians(dDelta, 1)
            Case 4  'mil
                Return ConvertAngle.toMils(dDelta, 1)
        End Select
        'default value
        Return dDelta
    End Function

    ''' <summary>
    ''' Point3d form of the chord-and-radius delta. Z is ignored because Distance2D uses X and Y
    ''' only.
    ''' </summary>
    Public Shared Function Arc_Delta(ByVal ptPC As Point3d, ByVal ptPT As Point3d, ByVal dRadius As Double, ByVal iAngleUnit As UInteger) As Double

        Dim dDeltaRadianAbs As Double = 0

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)

        'return the value in arc unit
        Select Case iAngleUnit
            Case 0  'Radian
                Return ConvertAngle.toRadians(dDeltaRadianAbs, 0)
            Case 1  'Decimal degree
                Return ConvertAngle.toDecimalDegrees(dDeltaRadianAbs, 0)
            Case 2  'degree/minute/second
                Return ConvertAngle.toDegreesMinutesSeconds(dDeltaRadianAbs, 0)
            Case 3  'gradian
                Return ConvertAngle.toGradians(dDeltaRadianAbs, 0)
            Case 4  'mil
                Return ConvertAngle.toMils(dDeltaRadianAbs, 0)
        End Select
        'default return value in radian
        Return dDeltaRadianAbs
    End Function

    ''' <summary>
    ''' Calculate the external distance when given two ends and radius of an arc 
    ''' </summary>
    ''' <param name="ptPC"></param>
    ''' <param name="ptPT"></param>
    ''' <param name="dRadius"></param>
    ''' <returns>Return</returns>
    Public Shared Function Arc_External(ByVal ptPC As Point2d,
                                     ByVal ptPT As Point2d,
                                     ByVal dRadius As Double
                                     ) As Double

        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        ' External E = T·tan(Δ/4), with T = R·tan(Δ/2); this equals R(sec(Δ/2) − 1). Example: R
        ' 100 and chord 100 give Δ 60, T 57.735 and E 15.47.
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)

        Return dExternalAbs
    End Function


    ''' <summary>
    ''' Point3d form; Z is ignored and the arc is taken as the minor one.
    ''' </summary>
    Public Shared Function Arc_External(ByVal ptPC As Point3d,
                                     ByVal ptPT As Point3d,
                                     ByVal dRadius As Double
                                     ) As Double

        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)

        Return dExternalAbs
    End Function
    ''' <summary>
    ''' Calculate the length of external line when given radius, delta
    ''' </summary>
    ''' <param name="dRadius"></param>
    ''' <param name="dDelta"></param>
    ''' <param name="iAngleUnit"></param>
    ''' <returns></returns>
    Public Shared Function Arc_External(ByVal dRadius As Double,
                                        ByVal dDelta As Double, ByVal iAngleUnit As UInteger) As Double

        Dim dDeltaRad As Double = 0
        Dim dExternal As Double = 0

        'convert delta angle to radian if it is not in Radian
        dDeltaRad = ConvertAngle.toRadians(dDelta, iAngleUnit)
        ' Same external formula with Δ in the caller's unit. Example: R 100 and Δ 60 degrees give
        ' 15.47.
        dExternal = Math.Abs(dRadius * Math.Tan(dDeltaRad / 2)) * Math.Tan(dDeltaRad / 4)

        Return dExternal
    End Function
    ''' <summary>
    ''' Determine whether the arc has clockwise direction
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <returns></returns>
    Public Shared Function Arc_IsCW(ByVal pt1 As Point2d, ByVal pt2 As Point2d, ByVal pt3 As Point2d) As Boolean
        ' The chord midpoint is inserted between pt1 and pt2. Because it lies on that segment it
        ' adds no area, so the sign matches the triangle pt1, pt2, pt3.
        Dim ptMid As Point2d = Calc.Line_MidPoint(pt1, pt2)
        Dim dSum1, dSum2, dSum3, dSum4 As Double
        Dim dSum As Double
        dSum = 0

        ' Shoelace terms (x2 − x1)(y2 + y1) run around pt1, mid, pt2, pt3 and back. A positive sum
        ' means a clockwise turn with Y pointing up. Example: (0,0), (1,1), (2,0) sum to 2, which
        ' is clockwise.
        dSum1 = (ptMid.X - pt1.X) * (ptMid.Y + pt1.Y)
        dSum2 = (pt2.X - ptMid.X) * (pt2.Y + ptMid.Y)
        dSum3 = (pt3.X - pt2.X) * (pt3.Y + pt2.Y)
        dSum4 = (pt1.X - pt3.X) * (pt1.Y + pt3.Y)

        dSum = dSum1 + dSum2 + dSum3 + dSum4

        ' A zero sum, from collinear or repeated points, is reported as clockwise.
        If dSum < 0 Then
            'counter clockwise
            Return False
        Else
            'clockwise
            Return True
        End If

    End Function

    ''' <summary>
    ''' Point3d form of Arc_IsCW; only X and Y take part.
    ''' </summary>
    Public Shared Function Arc_IsCW(ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal pt3 As Point3d) As Boolean
        Dim ptMid As Point3d = Calc.Line_MidPoint(pt1, pt2)
        Dim dSum1, dSum2, dSum3, dSum4 As Double
        Dim dSum As Double
        dSum = 0

        dSum1 = (ptMid.X - pt1.X) * (ptMid.Y + pt1.Y)
        dSum2 = (pt2.X - ptMid.X) * (pt2.Y + ptMid.Y)
        dSum3 = (pt3.X - pt2.X) * (pt3.Y + pt2.Y)
        dSum4 = (pt1.X - pt3.X) * (pt1.Y + pt3.Y)

        dSum = dSum1 + dSum2 + dSum3 + dSum4

        If dSum < 0 Then
            'counter clockwise
            Return False
        Else
            'clockwise
            Return True
        End If

    End Function

    ''' <summary>
    ''' Signed triangle area with pt2 and pt3 swapped, so pt1, pt2, pt3 in clockwise order give a
    ''' positive area. Example: (0,0), (1,1), (2,0) give 1, clockwise. Zero area counts as
    ''' clockwise.
    ''' </summary>
    Public Shared Function Arc_IsCW_From_Area(ByVal pt1 As Point2d, ByVal pt2 As Point2d, ByVal pt3 As Point2d) As Boolean
        Dim dPolygonArea As Double = 0
        Dim nX1, nX2, nX3, nY1, nY2, nY3 As Double

        nX1 = pt1.X
        nX2 = pt3.X
        nX3 = pt2.X
        nY1 = pt1.Y
        nY2 = pt3.Y
        nY3 = pt2.Y

        dPolygonArea = 0.5 * (nX1 * (nY2 - nY3) + nX2 * (nY3 - nY1) + nX3 * (nY1 - nY2))

        If dPolygonArea < 0 Then
            'counter clockwise
            Return False
        Else
            'clockwise
            Return True
        End If


    End Function
    ''' <summary>
    ''' Same signed area as the Point2d form, with the same swap of pt2 and pt3.
    ''' </summary>
    Public Shared Function Arc_IsCW_From_Area(ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal pt3 As Point3d) As Boolean

        Dim dPolygonArea As Double = 0
        Dim nX1, nX2, nX3, nY1, nY2, nY3 As Double

        nX1 = pt1.X
        nX2 = pt3.X
        nX3 = pt2.X
        nY1 = pt1.Y
        nY2 = pt3.Y
        nY3 = pt2.Y

        dPolygonArea = 0.5 * (nX1 * (nY2 - nY3) + nX2 * (nY3 - nY1) + nX3 * (nY1 - nY2))

        Return (dPolygonArea >= 0)

    End Function

    ''' <summary>
    ''' Calculate the arc length using radius, delta
    ''' </summary>
    ''' <param name="dRadius"></param>
    ''' <param name="dDelta"></param>
    ''' <param name="iAngleUnit"></param>
    ''' <returns></returns>
    Public Shared Function Arc_Length(ByVal dRadius As Double, ByVal dDelta As Double, ByVal iAngleUnit As UInteger) As Double
        Dim dD As Double = 0

        ' Length = R·Δ in radians, reached through degrees as R·deg·π/180. Example: R 100 and Δ 60
        ' degrees give 104.72. Abs keeps it positive for negative inputs.
        dD = ConvertAngle.toDecimalDegrees(dDelta, iAngleUnit)
        Return Math.Abs(dRadius * dD * Math.PI / 180)
    End Function
    ''' <summary>
    ''' Middle ordinate M = E·cos(Δ/2), equal to R(1 − cos(Δ/2)), with Δ from chord and radius and
    ''' so always the minor arc. Example: R 100 and chord 100 give E 15.47 and M 13.40.
    ''' </summary>
    Public Shared Function Arc_MidOrdinate(ByVal ptPC As Point2d, ByVal ptPT As Point2d, ByVal dRadius As Double) As Double
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        Return dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

    End Function
    ''' <summary>
    ''' Point3d form; Z is ignored.
    ''' </summary>
    Public Shared Function Arc_MidOrdinate(ByVal ptPC As Point3d, ByVal ptPT As Point3d, ByVal dRadius As Double) As Double
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        Return dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

    End Function

    ''' <summary>
    ''' Same middle ordinate from radius and delta; iAngleUnit is the unit of dDelta.
    ''' </summary>
    Public Shared Function Arc_MidOrdinate(ByVal dRadius As Double,
                                        ByVal dDelta As Double, ByVal iAngleUnit As UInteger) As Double

        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0

        dDeltaRadianAbs = ConvertAngle.toRadians(dDelta, iAngleUnit)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        Return dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

    End Function

    ''' <summary>
    ''' The arc middle point is offset M from the chord midpoint, square to the chord.
    ''' </summary>
    Public Shared Function Arc_MidPoint(ByVal ptPC As Point2d,
                                        ByVal ptPT As Point2d, ByVal dRadius As Double, ByVal dDelta As Double, ByVal iAngleUnit As UInteger) As Point2d
        Dim ptMid As Point2d = New Point2d
        Dim ptLineMid As Point2d = New Point2d
        Dim dMid As Double = 0
        Dim dAngle As Double = 0
        Dim dDist As Double = 0

        ' Delta is brought to radians once, so the call below passes unit 0 and no second
        ' conversion happens. dDelta is ByVal, so the caller's value is untouched.
        dDelta = ConvertAngle.toRadians(dDelta, iAngleUnit)
        dMid = Arc_MidOrdinate(dRadius, dDelta, 0)  'calc in radian

        ' Bearing PC to PT in decimal degrees, clockwise from north, matching the unit 1 passed
        ' below.
        Call Calc.Azimuth_Distance(ptPC, ptPT, dAngle, dDist, 1)

        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        ' Adding 90 to the bearing turns clockwise, so the point lands to the right of the chord
        ' as seen from PC toward PT.
        ptMid = Calc.Point_By_Angle_Distance(dAngle, 90, ptLineMid, dMid, 1)

        Return ptMid

    End Function
    ''' <summary>
    ''' Calculate the point middle of the arc given the point of curve, point of tangent, radius and delta
    ''' </summary>
    ''' <param name="ptPC"></param>
    ''' <param name="ptPT"></param>
    ''' <param name="dRadius"></param>
    ''' <param name="dDelta"></param>
    ''' <param name="iAngleUnit"></param>
    ''' <returns></returns>
    Public Shared Function Arc_MidPoint(ByVal ptPC As Point3d,
                                        ByVal ptPT As Point3d, ByVal dRadius As Double,
                                        ByVal dDelta As Double, ByVal iAngleUnit As UInteger) As Point3d
        Dim ptMid As Point3d = New Point3d
        Dim ptLineMid As Point3d = New Point3d
        Dim dMid As Double = 0
        Dim dAngle As Double = 0
        Dim dDist As Double = 0

        dDelta = ConvertAngle.toRadians(dDelta, iAngleUnit)
        dMid = Arc_MidOrdinate(dRadius, dDelta, 0)  'calc in radian

        Call Calc.Azimuth_Distance(ptPC, ptPT, dAngle, dDist, 1)

        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        ' Bearing plus 90 turns clockwise; the point is right of the chord from PC toward PT, with
        ' Z 0.
        ptMid = Calc.Point_By_Angle_Distance(dAngle, 90, ptLineMid, dMid, 1)

        Return ptMid

    End Function

    ''' <summary>
    ''' The intersection point lies on the chord's perpendicular through its midpoint, at M + E:
    ''' chord to arc middle, then arc middle to PI. Example: R 100 and chord 100 give 13.40 + 15.47
    ''' = 28.87, which equals T·sin(Δ/2).
    ''' </summary>
    Public Shared Function Arc_PI(ByVal ptPC As Point2d, ByVal ptPT As Point2d, ByVal dRadius As Double) As Point2d
        Dim ptPI As Point2d = New Point2d
        Dim ptLineMid As Point2d = New Point2d
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0
        Dim dCalc As Double = 0

        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        dCalc = dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

        ' The direction is the bearing from the chord midpoint toward PC, turned 90 degrees
        ' clockwise, which is square to the chord.
        ptPI = Calc.Point_By_Angle_Distance(ptLineMid, ptPC, 90, dCalc + dExternalAbs, 1)

        Return ptPI
    End Function

    Public Shared Function Arc_PI(ByVal ptPC As Point3d, ByVal ptPT As Point3d, ByVal dRadius As Double) As Point3d
        Dim ptPI As Point3d = New Point3d
        Dim ptLineMid As Point3d = New Point3d
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0
        Dim dCalc As Double = 0

        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        dCalc = dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

        ' Same offset as the Point2d form; Z of the result is 0.
        ptPI = Calc.Point_By_Angle_Distance(ptLineMid, ptPC, 90, dCalc + dExternalAbs, 1)

        Return ptPI
    End Function

    ''' <summary>
    ''' Circumradius R = a·b·c / (4K), with area K from Heron's formula. Example: sides 3, 4, 5 give
    ''' s 6, K 6 and R 2.5. Collinear points give K 0 and an infinite or NaN radius. Rounding can
    ''' make the Heron product slightly negative, and Sqrt then returns NaN.
    ''' </summary>
    Public Shared Function Arc_Radius(ByVal ptA As Point2d, ByVal ptB As Point2d, ByVal ptC As Point2d) As Double


        Dim dX As Double = 0    'GALDALIA
        Dim dY As Double = 0    'CA
        Dim dZ As Double = 0    'AB
        Dim dS As Double = 0
        Dim dA2 As Double = 0

        '//  X = We place X on segment corresponding to
        '//      vertex A
        '//  Y = We place Y on segment corresponding to
        '//      vertex B
        '//  Z = We place Z on segment corresponding to
        '//      vertex C
        dX = Calc.Distance2D(ptB, ptC)
        dY = Calc.Distance2D(ptA, ptC)
        dZ = Calc.Distance2D(ptA, ptB)

        dS = (dX + dY + dZ) / 2
        'The area using Herons Formula is then:

        dA2 = Math.Sqrt(dS * (dS - dX) * (dS - dY) * (dS - dZ))
        Return (dX * dY * dZ) / (4 * dA2)

    End Function
    ''' <summary>
    ''' Point3d form; only X and Y take part.
    ''' </summary>
    Public Shared Function Arc_Radius(ByVal ptA As Point3d, ByVal ptB As Point3d, ByVal ptC As Point3d) As Double


        Dim dX As Double = 0    'GALDALIA
        Dim dY As Double = 0    'CA
        Dim dZ As Double = 0    'AB
        Dim dS As Double = 0
        Dim dA2 As Double = 0

        '//  X = We place X on segment corresponding to
        '//      vertex A
        '//  Y = We place Y on segment corresponding to
        '//      vertex B
        '//  Z = We place Z on segment corresponding to
        '//      vertex C
        dX = Calc.Distance2D(ptB, ptC)
        dY = Calc.Distance2D(ptA, ptC)
        dZ = Calc.Distance2D(ptA, ptB)

        dS = (dX + dY + dZ) / 2
        'The area using Herons Formula is then:

        dA2 = Math.Sqrt(dS * (dS - dX) * (dS - dY) * (dS - dZ))
        Return (dX * dY * dZ) / (4 * dA2)

    End Function

    ''' <summary>
    ''' Calculate the radial point given the point of curve, point of occupation and point of tangent
    ''' </summary>
    ''' <param name="ptPC"></param>
    ''' <param name="ptPOC"></param>
    ''' <param name="ptPT"></param>
    ''' <returns></returns>
    Public Shared Function Arc_RP(ByVal ptPC As Point2d, ByVal ptPOC As Point2d, ByVal ptPT As Point2d) As Point2d
        Dim ptRadialPoint As New Point2d
        Dim dDelta As Double = 0
        Dim dRadius As Double = 0
        Dim dHypo As Double = 0
        Dim dDistAdj As Double = 0
        Dim dDistOpp As Double = 0
        Dim dAngle As Double = 0
        dDelta = 0
        dRadius = 0
        dHypo = 0
        dDistAdj = 0
        dAngle = 0
        ptRadialPoint = New Point2d()

        ' Delta is in degrees and is used only to pick the side of the chord.
        dDelta = Calc.Arc_Delta(ptPC, ptPOC, ptPT, 1)
        dRadius = Calc.Arc_Radius(ptPC, ptPOC, ptPT)
        dHypo = dRadius
        dDistOpp = dRadius
        dDistAdj = Calc.Distance2D(ptPC, ptPT)

        ' Triangle PC, centre, PT has sides R, R and chord c, so the angle at PC between chord and
        ' radius is acos(c / 2R) = 90 − Δ/2. Example: R 100 and c 100 give 60 degrees.
        dAngle = ConvertAngle.toDecimalDegrees(Math.Acos(((-1 * ((dDistOpp) ^ 2)) + (dHypo ^ 2) + (dDistAdj ^ 2)) / (2 * dHypo * dDistAdj)), 0)

        ' Past 180 degrees the centre crosses to the other side of the chord, so the turn from the
        ' chord is reversed.
        If dDelta > 180 Then
            dAngle = -1 * dAngle
        End If

        ' Turn clockwise by dAngle from the bearing PC to PT, then go R to reach the centre.
        ptRadialPoint = Calc.Point_By_Angle_Distance(ptPC, ptPT, dAngle, dRadius, 1)

        Return ptRadialPoint

    End Function
    ''' <summary>
    ''' Centre from the two ends and the radius: builds the arc middle point, then solves through
    ''' three points. Delta comes from asin, so the minor arc is assumed.
    ''' </summary>
    Public Shared Function Arc_RP(ByVal ptPC As Point2d, ByVal ptPT As Point2d, ByVal dRadius As Double) As Point2d
        Dim ptRadialPoint As New Point2d
        Dim ptLineMid As New Point2d
        Dim ptMid As New Point2d
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0
        Dim dCalc As Double = 0

        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        dCalc = dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

        ' The arc middle point is M from the chord midpoint, 90 degrees clockwise from the bearing
        ' toward PC.
        ptMid = Calc.Point_By_Angle_Distance(ptLineMid, ptPC, 90, 1 * dCalc, 1)

        ptRadialPoint = Calc.Arc_RP_By_Arc_MidPoint(ptPC, ptMid, ptPT)

        Return ptRadialPoint

    End Function


    ''' <summary>
    ''' Point3d form of the three-point centre; Z of the result is 0.
    ''' </summary>
    Public Shared Function Arc_RP(ByVal ptPC As Point3d, ByVal ptPOC As Point3d, ByVal ptPT As Point3d) As Point3d
        Dim ptRadialPoint As New Point3d
        Dim dDelta As Double = 0
        Dim dRadius As Double = 0
        Dim dHypo As Double = 0
        Dim dDistAdj As Double = 0
        Dim dDistOpp As Double = 0
        Dim dAngle As Double = 0
        dDelta = 0
        dRadius = 0
        dHypo = 0
        dDistAdj = 0
        dAngle = 0
        ptRadialPoint = New Point3d()

        dDelta = Calc.Arc_Delta(ptPC, ptPOC, ptPT, 1)
        dRadius = Calc.Arc_Radius(ptPC, ptPOC, ptPT)
        dHypo = dRadius
        dDistOpp = dRadius
        dDistAdj = Calc.Distance2D(ptPC, ptPT)

        dAngle = ConvertAngle.toDecimalDegrees(Math.Acos(((-1 * ((dDistOpp) ^ 2)) + (dHypo ^ 2) + (dDistAdj ^ 2)) / (2 * dHypo * dDistAdj)), 0)

        If dDelta > 180 Then
            dAngle = -1 * dAngle
        End If

        ptRadialPoint = Calc.Point_By_Angle_Distance(ptPC, ptPT, dAngle, dRadius, 1)

        Return ptRadialPoint
    End Function
    ''' <summary>
    ''' Point3d form of the same steps; Z is 0 in the result.
    ''' </summary>
    Public Shared Function Arc_RP(ByVal ptPC As Point3d, ByVal ptPT As Point3d, ByVal dRadius As Double) As Point3d
        Dim ptRadialPoint As New Point3d
        Dim ptLineMid As New Point3d
        Dim ptMid As New Point3d
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0
        Dim dCalc As Double = 0


        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        dCalc = dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

        ptMid = Calc.Point_By_Angle_Distance(ptLineMid, ptPC, 90, 1 * dCalc, 1)

        ptRadialPoint = Calc.Arc_RP_By_Arc_MidPoint(ptPC, ptMid, ptPT)

        Return ptRadialPoint
    End Function


    ''' <summary>
    ''' PI only gives direction here: the arc middle lies on the line from the chord midpoint toward
    ''' PI, at distance M set by radius and chord.
    ''' </summary>
    Public Shared Function Arc_RP(ByVal ptPC As Point2d, ByVal ptPI As Point2d, ByVal ptPT As Point2d, ByVal dRadius As Double) As Point2d
        Dim ptRadialPoint As New Point2d
        Dim ptLineMid As New Point2d
        Dim ptMid As New Point2d
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0
        Dim dCalc As Double = 0


        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        dCalc = dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

        ' Angle 0 keeps the bearing straight toward PI. PI must not sit on the chord midpoint, or
        ' the bearing is NaN.
        ptMid = Calc.Point_By_Angle_Distance(ptLineMid, ptPI, 0, 1 * dCalc, 1)

        ptRadialPoint = Calc.Arc_RP_By_Arc_MidPoint(ptPC, ptMid, ptPT)

        Return ptRadialPoint
    End Function
    ''' <summary>
    ''' Point3d form; PI only sets the direction and Z is 0 in the result.
    ''' </summary>
    Public Shared Function Arc_RP(ByVal ptPC As Point3d, ByVal ptPI As Point3d, ByVal ptPT As Point3d, ByVal dRadius As Double) As Point3d
        Dim ptRadialPoint As New Point3d
        Dim ptLineMid As New Point3d
        Dim ptMid As New Point3d
        Dim dDeltaRadianAbs As Double = 0
        Dim dExternalAbs As Double = 0
        Dim dCalc As Double = 0


        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dExternalAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2)) * Math.Tan(dDeltaRadianAbs / 4)
        dCalc = dExternalAbs * Math.Cos(dDeltaRadianAbs / 2)

        ptMid = Calc.Point_By_Angle_Distance(ptLineMid, ptPI, 0, 1 * dCalc, 1)

        ptRadialPoint = Calc.Arc_RP_By_Arc_MidPoint(ptPC, ptMid, ptPT)

        Return ptRadialPoint

    End Function


    ''' <summary>
    ''' Centre, chord midpoint and arc middle all lie on the chord's perpendicular bisector. The
    ''' centre is R from the arc middle along the ray toward the chord midpoint, for minor and major
    ''' arcs alike. Example: with R 100 and Δ 60, the arc middle is 13.40 from the chord midpoint
    ''' and the centre is 86.60 beyond it.
    ''' </summary>
    Public Shared Function Arc_RP_By_Arc_MidPoint(ByVal ptPC As Point2d, ByVal ptMid As Point2d, ByVal ptPT As Point2d) As Point2d
        Dim ptRadialPoint As New Point2d
        Dim ptLineMid As New Point2d

        Dim dRadius As Double = 0
        Dim dDelta As Double = 0
        Dim dMid As Double = 0

        dRadius = 0
        dDelta = 0

        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)
        dDelta = Calc.Arc_Delta(ptPC, ptMid, ptPT, 1)
        dRadius = Calc.Arc_Radius(ptPC, ptMid, ptPT)
        dMid = Calc.Arc_MidOrdinate(dRadius, dDelta, 1)
        'angle is towards the MidPoint of Arc
        Dim dAngle As Double = Calc.Azimuth(ptMid, ptLineMid, 1)

        ' ptMid must differ from the chord midpoint, or the bearing between them is NaN. R is the
        ' circumradius of the three points.
        ptRadialPoint = Calc.Point_By_Angle_Distance(ptMid, ptLineMid, 0, dRadius, 1)

        Return ptRadialPoint

    End Function

    ''' <summary>
    ''' Point3d form; the centre is R from ptMid toward the chord midpoint.
    ''' </summary>
    Public Shared Function Arc_RP_By_Arc_MidPoint(ByVal ptPC As Point3d, ByVal ptMid As Point3d, ByVal ptPT As Point3d) As Point3d
        Dim ptRadialPoint As New Point3d
        Dim ptLineMid As New Point3d

        Dim dRadius As Double = 0
        Dim dDelta As Double = 0
        Dim dMid As Double = 0

        dRadius = 0
        dDelta = 0

        ptLineMid = Calc.Line_MidPoint(ptPC, ptPT)
        dDelta = Calc.Arc_Delta(ptPC, ptMid, ptPT, 1)
        dRadius = Calc.Arc_Radius(ptPC, ptMid, ptPT)
        dMid = Calc.Arc_MidOrdinate(dRadius, dDelta, 1)
        'angle is towards the MidPoint of Arc
        Dim dAngle As Double = Calc.Azimuth(ptMid, ptLineMid, 1)

        ptRadialPoint = Calc.Point_By_Angle_Distance(ptMid, ptLineMid, 0, dRadius, 1)

        Return ptRadialPoint

    End Function
    ''' <summary>
    ''' Calculate the distance from intersection of Curve line extended to Point of Curve to the Point of Tangent,
    ''' given the radius of the arc.
    ''' </summary>
    ''' <param name="ptPC"></param>
    ''' <param name="ptPT"></param>
    ''' <param name="dRadius"></param>
    ''' <returns></returns>
    Public Shared Function Arc_Tangent(ByVal ptPC As Point2d,
                                     ByVal ptPT As Point2d,
                                     ByVal dRadius As Double
                                     ) As Double

        Dim dDeltaRadianAbs As Double = 0
        Dim dTangentAbs As Double = 0

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        ' T = R·tan(Δ/2). Δ from asin stays at or below 180, and near 180 the tangent grows
        ' without bound. Example: R 100 and chord 100 give 57.735.
        dTangentAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2))

        Return dTangentAbs
    End Function
    ''' <summary>
    ''' Point3d form; Z is ignored.
    ''' </summary>
    Public Shared Function Arc_Tangent(ByVal ptPC As Point3d,
                                     ByVal ptPT As Point3d,
                                     ByVal dRadius As Double
                                     ) As Double

        Dim dDeltaRadianAbs As Double = 0
        Dim dTangentAbs As Double = 0

        dDeltaRadianAbs = Math.Abs(Math.Asin(Calc.Distance2D(ptPC, ptPT) / (2 * dRadius)) * 2)
        dTangentAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2))

        Return dTangentAbs
    End Function

    ''' <summary>
    ''' Tangent from radius and delta; iAngleUnit is the unit of dDelta. A Δ of 180 degrees gives a
    ''' huge value because tan is taken near π/2.
    ''' </summary>
    Public Shared Function Arc_Tangent(ByVal dRadius As Double,
                                     ByVal dDelta As Double, ByVal iAngleUnit As UInteger) As Double

        Dim dDeltaRadianAbs As Double = 0
        Dim dTangentAbs As Double = 0

        dDeltaRadianAbs = ConvertAngle.toRadians(dDelta, iAngleUnit)
        dTangentAbs = Math.Abs(dRadius * Math.Tan(dDeltaRadianAbs / 2))

        Return dTangentAbs
    End Function
    ''' <summary>
    ''' Bearing clockwise from north (the Y axis) from point 1 to point 2, from 0 up to but not
    ''' including 360 before unit conversion.
    ''' </summary>
    Public Shared Function Azimuth(ByVal p1Easting As Double, ByVal p1Northing As Double,
                                    ByVal p2Easting As Double, ByVal p2Northing As Double,
                                    ByVal iAngleUnit As UInteger) As Double

        ' This routine takes two easting/northing coordinate pairs
        ' and determines the bearing.

        ' Find the change in easting for both pairs.
        Dim deltaEasting As Double = p2Easting - p1Easting
        Dim deltaNorthing As Double = p2Northing - p1Northing

        Dim eastingGEzero As Boolean = (deltaEasting >= 0)
        Dim northingGEzero As Boolean = (deltaNorthing >= 0)
        Dim angle As Double
        ' Get the angle of thetriangle formed on the units circle
        angle = ConvertAngle.toDecimalDegrees(Math.Abs(Math.Atan(deltaEasting / deltaNorthing)), 0)

        Dim azm = CDbl(0)
        ' Find the azimuth bearing.
        If eastingGEzero Then
            If (northingGEzero = True) Then
                azm = angle ' NE
            End If
        End If

        If (eastingGEzero = True AndAlso northingGEzero = False) Then
            azm = 180 - angle ' SE
        End If

        If (eastingGEzero = False AndAlso northingGEzero = False) Then
            azm = 180 + angle ' SW
        End If

        If (eastingGEzero = False) Then
            If (northingGEzero = True) Then
                azm = 360 - angle ' NW
            End If
        End If

        ' azm is in degrees, so each conversion is told unit 1. An unlisted unit returns degrees.
        Select Case iAngleUnit
            Case 0  'Radian
                Return ConvertAngle.toRadians(azm, 1)
            Case 1  'Decimal degree
                Return ConvertAngle.toDecimalDegrees(azm, 1)
            Case 2  'degree/minute/second
                Return ConvertAngle.toDegreesMinutesSeconds(azm, 1)
            Case 3  'gradian
                Return ConvertAngle.toGradians(azm, 1)
            Case 4  'mil
                Return ConvertAngle.toMils(azm, 1)
        End Select

        'Return the bearing
        Return azm

    End Function
    ''' <summary>
    ''' Calculate the bearing given two points in Double.
    ''' </summary>
    ''' <param name="ptStart">The coordinates of the start point.</param>
    ''' <param name="ptEnd">The coordinates of the end point.</param>
    ''' <param name="iAngleUnit">The unit: radian, gdg, dms, gon, mil</param>
    ''' <returns>
    ''' Returns the bearing in double value, otherwise return "0"
    ''' </returns>
    Public Shared Function Azimuth(ByVal ptStart As Point2d, ByVal ptEnd As Point2d,
                                   ByVal iAngleUnit As UInteger) As Double
        ' This routine takes two easting/northing coordinate pairs
        ' and determines the bearing.

        ' Find the change in easting for both pairs.
        Dim deltaEasting As Double = ptEnd.X - ptStart.X
        Dim deltaNorthing As Double = ptEnd.Y - ptStart.Y

        Dim eastingGEzero As Boolean = (deltaEasting >= 0)
        Dim northingGEzero As Boolean = (deltaNorthing >= 0)
        Dim angle As Double
        ' Get the angle of thetriangle formed on the units circle
        angle = ConvertAngle.toDecimalDegrees(Math.Abs(Math.Atan(deltaEasting / deltaNorthing)), 0)

        Dim azm = CDbl(0)
        ' Find the azimuth bearing.
        If eastingGEzero Then
            If (northingGEzero = True) Then
                azm = angle ' NE
            End If
        End If

        If (eastingGEzero = True AndAlso northingGEzero = False) Then
            azm = 180 - angle ' SE
        End If

        If (eastingGEzero = False AndAlso northingGEzero = False) Then
            azm = 180 + angle ' SW
        End If

        If (eastingGEzero = False) Then
            If (northingGEzero = True) Then
                azm = 360 - angle ' NW
            End If
        End If

        Select Case iAngleUnit
            Case 0  'Radian
                Return ConvertAngle.toRadians(azm, 1)
            Case 1  'Decimal degree
                Return ConvertAngle.toDecimalDegrees(azm, 1)
            Case 2  'degree/minute/second
                Return ConvertAngle.toDegreesMinutesSeconds(azm, 1)
            Case 3  'gradian
                Return ConvertAngle.toGradians(azm, 1)
            Case 4  'mil
                Return ConvertAngle.toMils(azm, 1)
        End Select

        'Return the bearing
        Return azm


    End Function


    ''' <summary>
    ''' Calculate the bearing given two points in Double, 
    ''' </summary>
    ''' <param name="ptStart">The coordinates of the start point.</param>
    ''' <param name="ptEnd">The coordinates of the end point.</param>
    ''' <returns>
    ''' Returns the bearing in the given angle unit
    ''' </returns>
    Public Shared Function Azimuth(ByVal ptStart As Point3d, ByVal ptEnd As Point3d, ByVal iAngleUnit As UInteger) As Double
        Dim Azm As Double

        Dim DeltaEasting As Double = 0
        Dim DeltaNorthing As Double = 0

        DeltaEasting = ptEnd.X - ptStart.X
        DeltaNorthing = ptEnd.Y - ptStart.Y

        Dim isEasting = False
        Dim isNorthing = False

        If (DeltaEasting >= 0) Then
            isEasting = True
        Else
            isEasting = False
        End If

        If (DeltaNorthing >= 0) Then
            isNorthing = True
        Else
            isNorthing = False
        End If

        ' Z is ignored; identical X and Y give NaN.
        Dim Angle As Double = ConvertAngle.toDecimalDegrees(Abs(Atan(DeltaEasting / DeltaNorthing)), 0)

        Azm = 0

        If isEasting Then
            If (isNorthing = True) Then
                Azm = Angle ' NE
            End If
        End If


        If (isEasting = True AndAlso isNorthing = False) Then
            Azm = 180 - Angle ' SE
        End If


        If (isEasting = False AndAlso isNorthing = False) Then
            Azm = 180 + Angle ' SW
        End If


        If (isEasting = False) Then
            If (isNorthing = True) Then
                Azm = 360 - Angle ' NW
            End If
        End If


        Select Case iAngleUnit
            Case 0  'Radian
                Return ConvertAngle.toRadians(Azm, 1)
            Case 1  'Decimal degree
                Return ConvertAngle.toDecimalDegrees(Azm, 1)
            Case 2  'degree/minute/second
                Return ConvertAngle.toDegreesMinutesSeconds(Azm, 1)
            Case 3  'gradian
                Return ConvertAngle.toGradians(Azm, 1)
            Case 4  'mil
                Return ConvertAngle.toMils(Azm, 1)
        End Select

        'Return the bearing
        Return Azm

    End Function

    Public Shared Sub Azimuth_Distance(ByVal ptStart As Point2d,
                                     ByVal ptTo As Point2d,
                                     ByRef dAz As Double, ByRef dDist As Double, ByVal iAngleUnit As UInteger)

        Dim DeltaEasting As Double = 0
        Dim DeltaNorthing As Double

        DeltaNorthing = 0
        DeltaEasting = ptTo.X - ptStart.X
        DeltaNorthing = ptTo.Y - ptStart.Y
        ' The distance is planar. dDist is set before the bearing, so it is valid even when both
        ' changes are zero and the bearing is NaN.
        dDist = Math.Sqrt(DeltaEasting ^ 2 + DeltaNorthing ^ 2)

        Dim isEasting = False
        Dim isNorthing = False

        If (DeltaEasting >= 0) Then
            isEasting = True
        Else
            isEasting = False
        End If

        If (DeltaNorthing >= 0) Then
            isNorthing = True
        Else
            isNorthing = False
        End If

        Dim Angle As Double = ConvertAngle.toDecimalDegrees(Abs(Atan(DeltaEasting / DeltaNorthing)), 0)

        'The Azimuth
        If isEasting Then
            If (isNorthing = True) Then
                dAz = Angle ' NE
            End If
        End If

        If isEasting AndAlso isNorthing = False Then
            dAz = 180 - Angle ' SE
        End If

        If isEasting = False AndAlso isNorthing = False Then
            dAz = 180 + Angle ' SW
        End If

        If (isEasting = False) Then
            If (isNorthing = True) Then
                dAz = 360 - Angle ' NW
            End If
        End If

        ' An unlisted unit leaves dAz in decimal degrees.
        Select Case iAngleUnit
            Case 0  'Radian
                dAz = ConvertAngle.toRadians(dAz, 1)

            Case 1  'Decimal degree
                dAz = ConvertAngle.toDecimalDegrees(dAz, 1)

            Case 2  'degree/minute/second
                dAz = ConvertAngle.toDegreesMinutesSeconds(dAz, 1)

            Case 3  'gradian
                dAz = ConvertAngle.toGradians(dAz, 1)

            Case 4  'mil
                dAz = ConvertAngle.toMils(dAz, 1)

        End Select

    End Sub

    Public Shared Sub Azimuth_Distance(ByVal ptStart As Point3d,
                                     ByVal ptTo As Point3d,
                                     ByRef dAz As Double, ByRef dDist As Double, ByVal iAngleUnit As UInteger)

        Dim DeltaEasting As Double = 0
        Dim DeltaNorthing As Double

        DeltaNorthing = 0
        DeltaEasting = ptTo.X - ptStart.X
        DeltaNorthing = ptTo.Y - ptStart.Y
        dDist = Math.Sqrt(DeltaEasting ^ 2 + DeltaNorthing ^ 2)

        Dim isEasting = False
        Dim isNorthing = False

        If (DeltaEasting >= 0) Then
            isEasting = True
        Else
            isEasting = False
        End If

        If (DeltaNorthing >= 0) Then
            isNorthing = True
        Else
            isNorthing = False
        End If

        Dim Angle As Double = ConvertAngle.toDecimalDegrees(Abs(Atan(DeltaEasting / DeltaNorthing)), 0)

        'The Azimuth
        If isEasting Then
            If (isNorthing = True) Then
                dAz = Angle ' NE
            End If
        End If

        If isEasting AndAlso isNorthing = False Then
            dAz = 180 - Angle ' SE
        End If

        If isEasting = False AndAlso isNorthing = False Then
            dAz = 180 + Angle ' SW
        End If

        If (isEasting = False) Then
            If (isNorthing = True) Then
                dAz = 360 - Angle ' NW
            End If
        End If

        Select Case iAngleUnit
            Case 0  'Radian
                dAz = ConvertAngle.toRadians(dAz, 1)

            Case 1  'Decimal degree
                dAz = ConvertAngle.toDecimalDegrees(dAz, 1)

            Case 2  'degree/minute/second
                dAz = ConvertAngle.toDegreesMinutesSeconds(dAz, 1)

            Case 3  'gradian
                dAz = ConvertAngle.toGradians(dAz, 1)

            Case 4  'mil
                dAz = ConvertAngle.toMils(dAz, 1)

        End Select

    End Sub
    ''' <summary>
    ''' Calculates the amount of "bulge" in a curve
    ''' </summary>
    ''' <param name="Curve">A 2-dimensional curve</param>
    ''' <param name="bCW">Boolean for whether the curve is clockwise</param>
    ''' <returns>The amount of bulge associated with this curve or segment</returns>
    Public Shared Function BulgeFromCurve(ByVal curve As Autodesk.AutoCAD.DatabaseServices.Curve, ByVal bCW As Boolean) As Double
        '// Is this an arc?
        Dim pArc As Autodesk.AutoCAD.DatabaseServices.Arc
        Dim db As Double = 0
        pArc = TryCast(curve, Autodesk.AutoCAD.DatabaseServices.Arc)
        ' Any curve other than an Arc returns 0.
        If pArc IsNot Nothing Then
            Dim sa As Double
            '// It is an arc. Grab the bulge.
            '//
            '// If EndAngle is greater than StartAngle, then we use these values at face value.
            '// If StartAngle > EndAngle, it means that the arc crosses the
            '// point zero degrees. So we must adjust StartAngle to be negative.
            '// Just subtract 360 degrees in radians from StartAngle.
            '//
            If (pArc.StartAngle > pArc.EndAngle) Then
                ' 8·atan(1) is 2π. Example: start 350 degrees and end 10 degrees make the start
                ' −10, the sweep 20 and the bulge tan(5) ≈ 0.0875. A half circle gives 1.
                sa = pArc.StartAngle - 8.0 * Math.Atan(1)
            Else
                sa = pArc.StartAngle
            End If
            '//
            '// Bulge is the tangent of 1/4 the saddle angle.
            '//
            db = Math.Tan((pArc.EndAngle - sa) / 4)
            '//
            '// If the arc's clockwise, we need the negative of this value.
            '//
            If (bCW) Then
                db = -db
            End If

        End If
        '//
        '// If we didn't get an arc, then this point is one end of a
        '// straight-line segment. Bulge for a straight line is zero.
        '//
        Return db
    End Function
    ''' <summary>
    ''' Planar distance only.
    ''' </summary>
    Public Shared Function Distance2D(ByVal ptFrom As Point2d, ByVal ptTo As Point2d) As Double
        Dim dX As Double = 0
        Dim dY As Double

        dY = 0
        dX = ptFrom.X - ptTo.X
        dY = ptFrom.Y - ptTo.Y

        Return Math.Sqrt(dX ^ 2 + dY ^ 2)

    End Function
    ''' <summary>
    ''' Z is ignored, so points that differ only in height are 0 apart.
    ''' </summary>
    Public Shared Function Distance2D(ByVal ptFrom As Point3d, ByVal ptTo As Point3d) As Double
        Dim dX As Double = 0
        Dim dY As Double

        dY = 0
        dX = ptFrom.X - ptTo.X
        dY = ptFrom.Y - ptTo.Y

        Return Math.Sqrt(dX ^ 2 + dY ^ 2)
    End Function
    ''' <summary>
    ''' Find the middle point of the line given two end points by averaging their respective coordinates.
    ''' </summary>
    ''' <param name="ptStart"></param>
    ''' <param name="ptEnd"></param>
    ''' <returns>
    ''' Point representing the middle between ptStart and ptEnd.
    ''' </returns>
    Public Shared Function Line_MidPoint(ptStart As Point2d, ptEnd As Point2d) As Point2d
        Return New Point2d((ptStart.X + ptEnd.X) / 2, (ptStart.Y + ptEnd.Y) / 2)
    End Function
    ''' <summary>
    ''' Find the middle point of the line given two end points by averaging their respective coordinates.
    ''' </summary>
    ''' <param name="ptStart"></param>
    ''' <param name="ptEnd"></param>
    ''' <returns>
    ''' Point representing the middle between ptStart and ptEnd. The Z coordinate of the middle point is 0.
    ''' </returns>
    Public Shared Function Line_MidPoint(ptStart As Point3d, ptEnd As Point3d) As Point3d
        Return New Point3d((ptStart.X + ptEnd.X) / 2, (ptStart.Y + ptEnd.Y) / 2, 0)
    End Function
    ''' <summary>
    ''' Calculate the thrid point of triangle with known two point and angle.
    ''' Known: two points and angle
    ''' From first point use BackSight WorkFlow to calculate the point of third
    ''' </summary>
    ''' <param name="ptAt"></param>
    ''' <param name="ptBS"></param>
    ''' <param name="dAngle"></param>
    ''' <returns></returns>
    Public Shared Function Point_By_Angle_Distance(ByVal ptAt As Point2d, ByVal ptBS As Point2d, ByVal dAngle As Double, ByVal dDist As Double, ByVal iAngleUnit As UInteger) As Point2d
        Dim dBearing As Double = 0
        Dim angleRad As Double
        Dim dx As Double
        Dim dY As Double
        dx = 0
        dY = 0

        'dBearing in radian
        dBearing = ConvertAngle.toRadians(Calc.Azimuth(ptAt, ptBS, iAngleUnit), iAngleUnit)
        dAngle = ConvertAngle.toRadians(dAngle, iAngleUnit)
        angleRad = dBearing + dAngle
        ' Sin feeds X and Cos feeds Y because bearings run clockwise from north.
        dx = dDist * Math.Sin(angleRad)
        dY = dDist * Math.Cos(angleRad)

        Return New Point2d(ptAt.X + dx, ptAt.Y + dY)
    End Function


    ''' <summary>
    ''' Point3d form; Z of the result is always 0.
    ''' </summary>
    Public Shared Function Point_By_Angle_Distance(ByVal ptOcc As Point3d, ByVal ptBS As Point3d, ByVal dAngle As Double, ByVal dDist As Double, ByVal iAngleUnit As UInteger) As Point3d
        Dim dBearing As Double = 0
        Dim angleRad As Double
        Dim dx As Double
        Dim dY As Double
        dx = 0
        dY = 0

        'dBearing in radian
        dBearing = ConvertAngle.toRadians(Calc.Azimuth(ptOcc, ptBS, iAngleUnit), iAngleUnit)
        dAngle = ConvertAngle.toRadians(dAngle, iAngleUnit)
        angleRad = dBearing + dAngle
        dx = dDist * Math.Sin(angleRad)
        dY = dDist * Math.Cos(angleRad)

        Return New Point3d(ptOcc.X + dx, ptOcc.Y + dY, 0)
    End Function
    Public Shared Function Point_By_Angle_Distance(ByVal dAzBS As Double,
                                                   ByVal dAzFS As Double, ByVal ptOcc As Point2d,
                                                   ByVal dDist As Double, ByVal iAngleUnit As UInteger) As Point2d

        'dAzBS in radian
        dAzBS = ConvertAngle.toRadians(dAzBS, iAngleUnit)
        dAzFS = ConvertAngle.toRadians(dAzFS, iAngleUnit)

        ' The two angles are added to form the final bearing. Example: 30 and 90 degrees with
        ' distance 10 give offsets of +8.66 in X and −5 in Y.
        Dim angleRad As Double = dAzBS + dAzFS

        'get this point for onward process
        Return New Point2d(ptOcc.X + dDist * Math.Sin(angleRad), ptOcc.Y + dDist * Math.Cos(angleRad))
    End Function

    ''' <summary>
    ''' Point3d form; Z of the result is always 0.
    ''' </summary>
    Public Shared Function Point_By_Angle_Distance(ByVal dAzBS As Double,
                                                   ByVal dAzFS As Double, ByVal ptOcc As Point3d,
                                                   ByVal dDist As Double, ByVal iAngleUnit As UInteger) As Point3d

        'dAzBS in radian
        dAzBS = ConvertAngle.toRadians(dAzBS, iAngleUnit)
        dAzFS = ConvertAngle.toRadians(dAzFS, iAngleUnit)

        Dim angleRad As Double = dAzBS + dAzFS

        'get this point for onward process
        Return New Point3d(ptOcc.X + dDist * Math.Sin(angleRad), ptOcc.Y + dDist * Math.Cos(angleRad), 0)
    End Function


End Class
End Namespace
