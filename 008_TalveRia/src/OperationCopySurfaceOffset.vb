' Copies a source TIN surface into a destination TIN surface one section at a time. For each
' sample line in an index range it samples the source across the line, shifts the profile
' vertically, and stores the result as a named 3D-polyline breakline on the destination. Execute
' drives the work and picks a point builder per sample line: SetSectionPoints for distance offsets
' or an end-to-end cut, SetSectionPointsByFeature when a side follows the per-station offset
' dictionaries, or direct sampling between the line's end vertices. Before adding a breakline it
' asks IsExistingBreakline whether that station already has one and, if so, replaces it through
' RemoveBreakline. Settings are fields filled through the properties before Execute runs, and the
' alignment Execute finds is shared state the point builders read. After all lines the destination
' is rebuilt once, sections are regenerated, and temporary breaklines are cleared or recreated.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.Civil.DatabaseServices

Public Class OperationCopySurfaceOffset
    Inherits OperationEdit

    '***********************************************************************
    Private m_dVO As Double
    ''' <summary>
    ''' When set, the point builders frame the shifted profile with two unshifted end points, so the
    ''' breakline steps vertically at each end across the gap between the outer and inner offsets.
    ''' </summary>
    Private m_bVOCloseEnds As Boolean
    ''' <summary>
    ''' Turns on lateral offsets; Execute consults the figure and by-distance flags only when this
    ''' is set.
    ''' </summary>
    Private m_bHO As Boolean
    ''' <summary>
    ''' Inner offsets from the alignment in distance mode: the shifted profile runs from HO_L to
    ''' HO_R.
    ''' </summary>
    Private m_dHO_L As Double
    Private m_dHO_R As Double
    ''' <summary>
    ''' Outer offsets in distance mode: the first and last vertices of the section sit at HO_Left
    ''' and HO_Right with the source elevation.
    ''' </summary>
    Private m_dHO_Left As Double
    Private m_dHO_Right As Double
    ''' <summary>
    ''' Horizontal gap between an end vertex and the start of the shifted profile when the inner
    ''' point is derived. The offset is moved toward the alignment: with the default 0.001, -10
    ''' becomes -9.999 and 10 becomes 9.999, while an offset of exactly 0 goes to -0.001.
    ''' </summary>
    Private m_dV_H As Double = 0.001
    Private m_plBoundary As AcadLWPolyline
    Private m_dStaStart As Double
    Private m_dStaEnd As Double
    ''' <summary>
    ''' Inclusive range of indexes into the sample line group's SampleLines that Execute processes;
    ''' when EndIndex is below StartIndex no breakline is written, but the rebuild and section
    ''' creation still run.
    ''' </summary>
    Private m_iStartIndex As Integer
    Private m_iEndIndex As Integer
    Private m_surfaceStyle As AeccSurfaceStyle
    Private m_sectionStyle As AeccSectionStyle
    Private m_currentSurfaceStyle As AeccSurfaceStyle

    ' Civil3D Variables Support
    Private m_svFig_L As SurveyFigure
    Private m_svFig_R As SurveyFigure
    Public Property LeftFigure() As SurveyFigure
        Get
            Return m_svFig_L
        End Get
        Set(ByVal value As SurveyFigure)
            m_svFig_L = value
        End Set
    End Property
    Public Property RightFigure() As SurveyFigure
        Get
            Return m_svFig_R
        End Get
        Set(ByVal value As SurveyFigure)
            m_svFig_R = value
        End Set
    End Property
    ''' <summary>
    ''' Per-station lateral offsets for each side, keyed by the station text that
    ''' m_align.GetStationStringWithEquations gives for a sample line's station. A station whose
    ''' text is missing makes the lookup throw, which ends Execute through its Catch and skips every
    ''' later sample line.
    ''' </summary>
    Private m_dStaOffsets_Left As New Dictionary(Of String, Double)
    Private m_dStaOffsets_Right As New Dictionary(Of String, Double)
    Public Property LeftFeatureStaOffsets() As Dictionary(Of String, Double)
        Get
            Return m_dStaOffsets_Left
        End Get
        Set(ByVal value As Dictionary(Of String, Double))
            m_dStaOffsets_Left = value
        End Set
    End Property
    Public Property RightFeatureStaOffsets() As Dictionary(Of String, Double)
        Get
            Return m_dStaOffsets_Right
        End Get
        Set(ByVal value As Dictionary(Of String, Double))
            m_dStaOffsets_Right = value
        End Set
    End Property


    Private m_surface As AeccSurface
    Private m_align As AeccAlignment
    Private m_breaklineSource As Acad3DPolyline

    ''' <summary>
    ''' When True (the default) the side uses the distance offsets; when False and that side's
    ''' figure is set, the side follows its station dictionary.
    ''' </summary>
    Private m_bIsLeftOffsetByDist As Boolean = True
    Public Property IsLeftOffsetByDistance() As Boolean
        Get
            Return m_bIsLeftOffsetByDist
        End Get
        Set(ByVal value As Boolean)
            m_bIsLeftOffsetByDist = value
        End Set
    End Property
    Private m_bIsRightOffsetByDist As Boolean = True
    Public Property IsRightOffsetByDistance() As Boolean
        Get
            Return m_bIsRightOffsetByDist
        End Get
        Set(ByVal value As Boolean)
            m_bIsRightOffsetByDist = value
        End Set
    End Property

    Public Property DestinationSurface() As AeccTinSurface
        Get
            Return m_destinationSurface
        End Get
        Set(ByVal value As AeccTinSurface)
            m_destinationSurface = value
        End Set
    End Property

    Public Property SourceSurface() As AeccTinSurface
        Get
            Return m_sourceSurface
        End Get
        Set(ByVal value As AeccTinSurface)
            m_sourceSurface = value
        End Set
    End Property

    Public Property H_Adjust() As Double
        Get
            Return m_dV_H
        End Get
        Set(ByVal dV_H As Double)
            m_dV_H = dV_H
        End Set
    End Property

    Public Property SectionStyle() As AeccSectionStyle
        Get
            Return m_sectionStyle
        End Get
        Set(ByVal sectionStyle As AeccSectionStyle)
            m_sectionStyle = sectionStyle
        End Set
    End Property

    Public Property SurfaceStyle() As AeccSurfaceStyle
        Get
            Return m_surfaceStyle
        End Get
        Set(ByVal surfaceStyle As AeccSurfaceStyle)
            m_surfaceStyle = surfaceStyle
        End Set
    End Property

    Public Property CloseEndsVertically() As Boolean
        Get
            Return m_bVOCloseEnds
        End Get
        Set(ByVal bEndsVerticallyClosed As Boolean)
            m_bVOCloseEnds = bEndsVerticallyClosed
        End Set
    End Property


    Public Property StartIndex() As Integer
        Get
            Return m_iStartIndex
        End Get
        Set(ByVal iStartIndex As Integer)
            m_iStartIndex = iStartIndex
        End Set
    End Property

    Public Property EndIndex() As Integer
        Get
            Return m_iEndIndex
        End Get
        Set(ByVal iEndIndex As Integer)
            m_iEndIndex = iEndIndex
        End Set
    End Property

    Public Property StationStart() As Double
        Get
            Return m_dStaStart
        End Get
        Set(ByVal dStaStart As Double)
            m_dStaStart = dStaStart
        End Set
    End Property

    Public Property StationEnd() As Double
        Get
            Return m_dStaEnd
        End Get
        Set(ByVal dStaEnd As Double)
            m_dStaEnd = dStaEnd
        End Set
    End Property

    Public Property VO() As Double
        Get
            Return m_dVO
        End Get
        Set(ByVal dVO As Double)
            m_dVO = dVO
        End Set
    End Property

    Public Property UseHorizontalOffset() As Boolean
        Get
            Return m_bHO
        End Get
        Set(ByVal bHO As Boolean)
            m_bHO = bHO
        End Set
    End Property

    Public Property HO_Left() As Double
        Get
            Return m_dHO_Left
        End Get
        Set(ByVal dHO_Left As Double)
            m_dHO_Left = dHO_Left
        End Set
    End Property

    Public Property HO_Right() As Double
        Get
            Return m_dHO_Right
        End Get
        Set(ByVal dHO_Right As Double)
            m_dHO_Right = dHO_Right
        End Set
    End Property

    Public Property HO_L() As Double
        Get
            Return m_dHO_L
        End Get
        Set(ByVal dHO_L As Double)
            m_dHO_L = dHO_L
        End Set
    End Property

    Public Property HO_R() As Double
        Get
            Return m_dHO_R
        End Get
        Set(ByVal dHO_R As Double)
            m_dHO_R = dHO_R
        End Set
    End Property

    '***********************************************************************
    Public Sub New(ByVal sectionSurfaceEditor As [Editor])
        ' m_name also labels the log entry written when Execute fails.
        MyBase.New(sectionSurfaceEditor)
        m_name = "Copy Surface"
    End Sub

    '***********************************************************************
    Public Overrides Function IsBatchOperation() As Boolean
        Return True
    End Function

    '***********************************************************************
    Private Function SetSectionPoints(ByVal sl As AeccSampleLine, ByVal bH_Offset As Boolean) As Double()
        ' Builds the flat x,y,z array for one sample line's breakline. With bH_Offset the four
        ' points are placed at the sample line's station using the fixed offsets; otherwise the
        ' outer points are the sample line's end vertices and the inner points are derived by
        ' pulling their offsets in by m_dV_H.
        Dim i As Integer

        Dim iX As Integer

        Dim dZ_HO As Double
        Dim dZ_HO_L As Double
        Dim dZ_HO_R As Double
        Dim dZ_FindElev_R As Double

        Dim dSta As Double

        Dim pt_HO_L As New List(Of Double)
        Dim pt_HO_R As New List(Of Double)
        Dim pt_FindElev_R As New List(Of Double)
        Dim pt_All As Double()
        Dim pt_List As New List(Of Double)
        Dim pt_Initials As New List(Of Double)

        pt_All = Nothing
        ' Each list is a three-slot point [x, y, z]; PointLocation fills slots 0 and 1, and slot 2
        ' is filled from the source surface further down.
        For i = 0 To 2
            pt_Initials.Add(0)
            pt_HO_L.Add(0)
            pt_HO_R.Add(0)
            pt_FindElev_R.Add(0)
        Next

        ' Order along the section: pt_Initials at HO_Left, pt_HO_L, pt_HO_R, then pt_FindElev_R at
        ' HO_Right.
        If bH_Offset Then
            m_align.PointLocation(sl.Station, m_dHO_Left, pt_Initials(0), pt_Initials(1))
            m_align.PointLocation(sl.Station, m_dHO_L, pt_HO_L(0), pt_HO_L(1))
            m_align.PointLocation(sl.Station, m_dHO_R, pt_HO_R(0), pt_HO_R(1))
            m_align.PointLocation(sl.Station, m_dHO_Right, pt_FindElev_R(0), pt_FindElev_R(1))
        Else

            dZ_HO = 0
            dZ_HO_L = 0
            dZ_HO_R = 0
            dZ_FindElev_R = 0

            dSta = sl.Station
            ' Only the first and last vertices are read, so a sample line with more vertices is
            ' treated as the segment between them.
            pt_Initials(0) = sl.Vertices.Item(0).Location(0)
            pt_Initials(1) = sl.Vertices.Item(0).Location(1)
            pt_FindElev_R(0) = sl.Vertices.Item(sl.Vertices.Count - 1).Location(0)
            pt_FindElev_R(1) = sl.Vertices.Item(sl.Vertices.Count - 1).Location(1)
            ' StationOffset writes the station into dSta on both calls. dSta therefore ends as the
            ' station of the last vertex, and the inner points below are placed at that station.
            m_align.StationOffset(pt_Initials(0), pt_Initials(1), dSta, dZ_HO)
            m_align.StationOffset(pt_FindElev_R(0), pt_FindElev_R(1), dSta, dZ_FindElev_R)

            ' Inner points lie m_dV_H closer to the alignment than the end vertices; an end at
            ' offset -8.5 gives an inner offset of -8.499.
            If dZ_HO < 0.0 Then
                dZ_HO_L = dZ_HO + m_dV_H
            Else
                dZ_HO_L = dZ_HO - m_dV_H
            End If

            If dZ_FindElev_R < 0.0 Then
                dZ_HO_R = dZ_FindElev_R + m_dV_H
            Else
                dZ_HO_R = dZ_FindElev_R - m_dV_H
            End If

            m_align.PointLocation(dSta, dZ_HO_L, pt_HO_L(0), pt_HO_L(1))
            m_align.PointLocation(dSta, dZ_HO_R, pt_HO_R(0), pt_HO_R(1))
        End If

        ' All four elevations come from the source surface, so the end vertices of a closed
        ' section keep the original ground level.
        pt_Initials(2) = m_sourceSurface.FindElevationAtXY(pt_Initials(0), pt_Initials(1))
        pt_HO_L(2) = m_sourceSurface.FindElevationAtXY(pt_HO_L(0), pt_HO_L(1))
        pt_HO_R(2) = m_sourceSurface.FindElevationAtXY(pt_HO_R(0), pt_HO_R(1))
        pt_FindElev_R(2) = m_sourceSurface.FindElevationAtXY(pt_FindElev_R(0), pt_FindElev_R(1))

        If Not m_bVOCloseEnds Then
            ' Open section: the whole line between the two end points is sampled and every Z is
            ' shifted.
            pt_All = m_editor.PolylineManager.Generate3dCoordinates(m_sourceSurface, pt_Initials.ToArray(), pt_FindElev_R.ToArray(), sl.Name)

            If m_dVO <> 0.0 Then
                ' Step 2 + 1 is a stride of 3, so iX visits 0, 3, 6 and iX + 2 is each Z; a
                ' 9-value array gets Z updates at 2, 5 and 8. The array length must be a multiple
                ' of 3.
                For iX = 0 To pt_All.Length - 1 Step 2 + 1
                    pt_All(iX + 2) += m_dVO
                Next
            End If
        Else
            Dim pt_Mods() As Double
            Dim iZ As Double

            ' Closed section: only the span between the inner points is sampled and shifted, then
            ' the unshifted end points are placed around it; with VO = -1 the result drops about 1
            ' unit across the short end gap, follows the lowered profile, and rises again at the
            ' far end.
            pt_Mods = m_editor.PolylineManager.Generate3dCoordinates(m_sourceSurface, pt_HO_L.ToArray(), pt_HO_R.ToArray(), sl.Name)

            ' VO is added here without the zero test; a zero VO leaves the values unchanged.
            For iX = 0 To pt_Mods.Length - 1 Step 2 + 1
                pt_Mods(iX + 2) += m_dVO
            Next

            pt_List.Add(pt_Initials(0))
            pt_List.Add(pt_Initials(1))
            pt_List.Add(pt_Initials(2))

            For Each iZ In pt_Mods
                pt_List.Add(iZ)
            Next

            pt_List.Add(pt_FindElev_R(0))
            pt_List.Add(pt_FindElev_R(1))
            pt_List.Add(pt_FindElev_R(2))

            pt_All = pt_List.ToArray()
        End If

        Return pt_All

    End Function

    '***********************************************************************
    Private Function SetSectionPointsByFeature(ByVal sl As AeccSampleLine, ByVal bFig_L As Boolean, ByVal bFig_R As Boolean) As Double()
        ' Same output layout as SetSectionPoints, but a side flagged by bFig_L or bFig_R takes its
        ' outer offset from its station dictionary and derives its inner offset by pulling it in
        ' by m_dV_H; an unflagged side uses the fixed distance offsets. The three If blocks are
        ' exclusive, and with both flags False none runs and every point stays at 0,0.
        Dim i As Integer

        Dim iX As Integer

        Dim dZ_HO_L As Double
        Dim dZ_HO_R As Double

        Dim dStaOffset_L As Double = 0.0
        Dim dStaOffset_R As Double = 0.0

        Dim pt_HO_L As New List(Of Double)
        Dim pt_HO_R As New List(Of Double)
        Dim pt_FindElev_R As New List(Of Double)
        Dim pt_All As Double()
        Dim pt_List As New List(Of Double)
        Dim pt_Initials As New List(Of Double)
        Dim stationStr As String = ""

        pt_All = Nothing
        For i = 0 To 2
            pt_Initials.Add(0)
            pt_HO_L.Add(0)
            pt_HO_R.Add(0)
            pt_FindElev_R.Add(0)
        Next

        If bFig_L And Not bFig_R Then
            stationStr = m_align.GetStationStringWithEquations(sl.Station)
            dStaOffset_L = m_dStaOffsets_Left(stationStr)
            m_align.PointLocation(sl.Station, dStaOffset_L, pt_Initials(0), pt_Initials(1))
            m_align.PointLocation(sl.Station, m_dHO_R, pt_HO_R(0), pt_HO_R(1))
            m_align.PointLocation(sl.Station, m_dHO_Right, pt_FindElev_R(0), pt_FindElev_R(1))

            ' Only the figure side's inner point is derived; the right side uses HO_R and HO_Right
            ' as given.
            If dStaOffset_L < 0.0 Then
                dZ_HO_L = dStaOffset_L + m_dV_H
            Else
                dZ_HO_L = dStaOffset_L - m_dV_H
            End If
            m_align.PointLocation(sl.Station, dZ_HO_L, pt_HO_L(0), pt_HO_L(1))
        End If
        If Not bFig_L And bFig_R Then
            ' Mirror of the left-figure case: the left side uses HO_Left and HO_L, the right side
            ' follows its dictionary.
            stationStr = m_align.GetStationStringWithEquations(sl.Station)
            dStaOffset_R = m_dStaOffsets_Right(stationStr)
            m_align.PointLocation(sl.Station, m_dHO_Left, pt_Initials(0), pt_Initials(1))
            m_align.PointLocation(sl.Station, m_dHO_L, pt_HO_L(0), pt_HO_L(1))
            m_align.PointLocation(sl.Station, dStaOffset_R, pt_FindElev_R(0), pt_FindElev_R(1))

            If dStaOffset_R < 0.0 Then
                dZ_HO_R = dStaOffset_R + m_dV_H
            Else
                dZ_HO_R = dStaOffset_R - m_dV_H
            End If
            m_align.PointLocation(sl.Station, dZ_HO_R, pt_HO_R(0), pt_HO_R(1))
        End If
        ' Both sides follow the dictionaries, so no distance offset is used.
        If bFig_L And bFig_R Then
            stationStr = m_align.GetStationStringWithEquations(sl.Station)
            dStaOffset_L = m_dStaOffsets_Left(stationStr)
            dStaOffset_R = m_dStaOffsets_Right(stationStr)
            m_align.PointLocation(sl.Station, dStaOffset_L, pt_Initials(0), pt_Initials(1))
            m_align.PointLocation(sl.Station, dStaOffset_R, pt_FindElev_R(0), pt_FindElev_R(1))

            If dStaOffset_L < 0.0 Then
                dZ_HO_L = dStaOffset_L + m_dV_H
            Else
                dZ_HO_L = dStaOffset_L - m_dV_H
            End If
            If dStaOffset_R < 0.0 Then
                dZ_HO_R = dStaOffset_R + m_dV_H
            Else
                dZ_HO_R = dStaOffset_R - m_dV_H
            End If
            m_align.PointLocation(sl.Station, dZ_HO_L, pt_HO_L(0), pt_HO_L(1))
            m_align.PointLocation(sl.Station, dZ_HO_R, pt_HO_R(0), pt_HO_R(1))
        End If

        pt_Initials(2) = m_sourceSurface.FindElevationAtXY(pt_Initials(0), pt_Initials(1))
        pt_HO_L(2) = m_sourceSurface.FindElevationAtXY(pt_HO_L(0), pt_HO_L(1))
        pt_HO_R(2) = m_sourceSurface.FindElevationAtXY(pt_HO_R(0), pt_HO_R(1))
        pt_FindElev_R(2) = m_sourceSurface.FindElevationAtXY(pt_FindElev_R(0), pt_FindElev_R(1))

        ' From here the result is assembled exactly as in SetSectionPoints.
        If Not m_bVOCloseEnds Then
            pt_All = m_editor.PolylineManager.Generate3dCoordinates(m_sourceSurface, pt_Initials.ToArray(), pt_FindElev_R.ToArray(), sl.Name)

            If m_dVO <> 0.0 Then
                For iX = 0 To pt_All.Length - 1 Step 2 + 1
                    pt_All(iX + 2) += m_dVO
                Next
            End If
        Else
            Dim pt_Mods() As Double
            Dim iZ As Double

            pt_Mods = m_editor.PolylineManager.Generate3dCoordinates(m_sourceSurface, pt_HO_L.ToArray(), pt_HO_R.ToArray(), sl.Name)

            For iX = 0 To pt_Mods.Length - 1 Step 2 + 1
                pt_Mods(iX + 2) += m_dVO
            Next

            pt_List.Add(pt_Initials(0))
            pt_List.Add(pt_Initials(1))
            pt_List.Add(pt_Initials(2))

            For Each iZ In pt_Mods
                pt_List.Add(iZ)
            Next

            pt_List.Add(pt_FindElev_R(0))
            pt_List.Add(pt_FindElev_R(1))
            pt_List.Add(pt_FindElev_R(2))

            pt_All = pt_List.ToArray()
        End If

        Return pt_All

    End Function

    '***********************************************************************
    Protected Overloads Overrides Function IsExistingBreakline() As Boolean
        ' Checks the sample line of the current section info held in m_ssInfo.
        Return IsExistingBreakline(m_ssInfo.SampleLine)
    End Function

    Private Overloads Function IsExistingBreakline(ByVal sampleLine As AeccSampleLine) As Boolean
        ' True only when the destination has a breakline whose description yields the station of
        ' sampleLine and whose first entity is a 3D polyline. With no breaklines the answer is
        ' False.
        Dim bIsSectionBreakline As Boolean = False

        ' Leaves m_stationName and m_stationNumber set for this sample line. The scan below may
        ' rewrite m_stationName, but m_stationNumber is fixed here, so the final lookup always
        ' compares against this sample line's station.
        m_stationName = UtilitySectionSurface.FormatStationName(sampleLine.Station)
        m_stationNumber = Double.Parse(m_stationName)


        Dim polyline As Acad3DPolyline = Nothing
        Dim aBreakLines As AeccSurfaceBreaklines
        Dim sdBreaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = Nothing
        aBreakLines = m_destinationSurface.Breaklines

        If Not m_destinationSurface Is Nothing Then
            Try
                aBreakLines = m_destinationSurface.Breaklines
                If aBreakLines.Count > 0 Then
                    sdBreaklines = New SortedDictionary(Of Double, AeccSurfaceBreakline)
                    ' True at this point only means breaklines exist and are worth checking; the
                    ' block after the Try decides the answer.
                    bIsSectionBreakline = True

                    ' Each breakline whose description yields a station is indexed by its parsed
                    ' station number; others are ignored.
                    For Each abline As AeccSurfaceBreakline In m_destinationSurface.Breaklines

                        If UtilitySectionSurface.ExtractStationName(abline.Description, m_stationName) Then
                            Dim dStationNumber As Double = Double.Parse(m_stationName)
                            ' Keys are parsed numbers, so two breaklines that format to the same
                            ' station share one key; the later one is kept.
                            sdBreaklines(dStationNumber) = abline
                        End If
                    Next

                Else
                    bIsSectionBreakline = False
                End If

            Catch ex As Exception
                bIsSectionBreakline = False
            End Try
        End If

        If bIsSectionBreakline Then
            If sdBreaklines.ContainsKey(m_stationNumber) Then ' containing key
                Dim aBreakLine As AeccSurfaceBreakline = sdBreaklines(m_stationNumber)
                Dim aBreakLine_3dPolylines() As Object = aBreakLine.BreaklineEntities()
                ' Only the first entity of the matching breakline is examined.
                If TypeOf aBreakLine_3dPolylines(0) Is Acad3DPolyline Then
                    polyline = aBreakLine_3dPolylines(0)
                    bIsSectionBreakline = True
                Else
                    bIsSectionBreakline = False ' key exists but not a polyline
                End If
            Else
                bIsSectionBreakline = False ' key doesnt exist
            End If
        End If
        Return bIsSectionBreakline
    End Function


    '***********************************************************************
    Private Sub CreateDataClipBoundary()
        ' When UseHorizontalOffset is on, draws two 2D polylines in model space, one across the
        ' first sample line of the current section info and one across the last, each joining that
        ' line's first and last vertices. It also offsets the alignment's polyline by HO_L and
        ' HO_R and then deletes that alignment polyline. Any exception is swallowed, leaving
        ' whatever was drawn before it.
        Dim alignment As AeccAlignment
        Dim o_alignment As AcadLWPolyline
        Dim o_alignment_L As AcadLWPolyline
        Dim o_alignment_R As AcadLWPolyline

        Dim pt_Initials() As Double
        Dim pt_FindElev_R() As Double
        Dim pt_A() As Double
        Dim pt_B() As Double

        Dim sampleLine_A As AeccSampleLine
        Dim sampleLine_B As AeccSampleLine

        Dim iZ As Integer

        If UseHorizontalOffset Then
            Try
                alignment = m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment
                o_alignment = alignment.GetLWPolyline()
                Dim poly_L() As Object
                Dim poly_R() As Object
                ' Offset returns an array of entities; only the first of each is kept.
                poly_L = o_alignment.Offset(m_dHO_L)
                poly_R = o_alignment.Offset(m_dHO_R)
                o_alignment_L = CType(poly_L(0), AcadLWPolyline)
                o_alignment_R = CType(poly_R(0), AcadLWPolyline)

                iZ = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines.Count

                ' With no sample lines iZ - 1 is -1, ElementAtOrDefault gives Nothing for both,
                ' and the vertex access below throws into the empty Catch.
                sampleLine_A = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines.Cast(Of Object)().ElementAtOrDefault(0)
                sampleLine_B = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines.Cast(Of Object)().ElementAtOrDefault(iZ - 1)

                pt_A = sampleLine_A.Vertices.Item(0).Location
                pt_Initials = sampleLine_A.Vertices.Item(sampleLine_A.Vertices.Count - 1).Location
                pt_B = sampleLine_B.Vertices.Item(0).Location
                pt_FindElev_R = sampleLine_B.Vertices.Item(sampleLine_B.Vertices.Count - 1).Location

                ' Four doubles form two 2D vertices (x1, y1, x2, y2), the flat layout
                ' AddLightWeightPolyline takes.
                Dim pt_Left(3) As Double
                Dim pt_Right(3) As Double
                Dim o_BoundaryLeft As AcadLWPolyline
                Dim o_BoundaryRight As AcadLWPolyline

                pt_Left(0) = pt_A(0)
                pt_Left(1) = pt_A(1)
                pt_Left(2) = pt_Initials(0)
                pt_Left(3) = pt_Initials(1)

                pt_Right(0) = pt_B(0)
                pt_Right(1) = pt_B(1)
                pt_Right(2) = pt_FindElev_R(0)
                pt_Right(3) = pt_FindElev_R(1)

                o_BoundaryLeft = m_editor.Document.ModelSpace.AddLightWeightPolyline(pt_Left)
                o_BoundaryRight = m_editor.Document.ModelSpace.AddLightWeightPolyline(pt_Right)

                o_alignment.Delete()
            Catch ex As Exception

            End Try
        End If

    End Sub


    ''' <summary>
    ''' Removes the destination breakline found by description together with its 3D polyline entity.
    ''' Returns True whenever no exception occurs, including when nothing matched, and False when
    ''' there is no destination or an error was logged. Execute passes rebuild False and rebuilds
    ''' once after its loop.
    ''' </summary>
    Function RemoveBreakline(ByVal description As String, ByVal Optional rebuild As Boolean = False) As Boolean
        Dim returnVal As Boolean = False
        If Not m_destinationSurface Is Nothing Then
            Try
                Dim index As Integer
                Dim polyline As Acad3DPolyline = Nothing

                index = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_destinationSurface, description, polyline)
                ' A negative index or a missing polyline means no match, and nothing is removed.
                If index >= 0 AndAlso Not polyline Is Nothing Then
                    m_destinationSurface.Breaklines.Remove(index)
                    polyline.Delete()
                    If rebuild Then
                        m_editor.SurfaceManager.RebuildSurface(m_destinationSurface)
                    End If
                End If
                returnVal = True
            Catch ex As Exception
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeError, "ManagerSurfaceBreakline.RemoveSurfaceBreakline",
                                                        "Unable to remove the breakline of surface '" + m_destinationSurface.Name() + "' - Reason: " + ex.Message)
            End Try
        End If
        Return returnVal
    End Function

    '***********************************************************************
    Public Overrides Sub Execute()
        ' The whole copy runs inside one Try: any exception, including a failed dictionary lookup
        ' in a point builder, stops the loop at that sample line and is logged with both surface
        ' names. Breaklines already added stay in place, and the rebuild and section steps are
        ' skipped.
        Try
            Dim bTemporaryBreaklines As Boolean
            Dim breakline As AeccSurfaceBreakline
            Dim dPointArrayAll As Double()
            Dim iCount As Integer
            Dim sectionStyle As AeccSectionStyle
            Dim ptInitialsArray As Double()
            Dim ptFindElev_R_Array As Double()
            Dim polyline As Acad3DPolyline
            Dim sampledSurface As AeccSampledSurface
            Dim sampleLineGroup As AeccSampleLineGroup
            Dim sampleLines As AeccSampleLines
            Dim breaklineName As String
            Dim destinationSurfaceName As String
            Dim surfaceStyle As AeccSectionStyle
            Dim sampleLine As AeccSampleLine
            Dim sNStationName As String
            Dim align As AeccAlignment
            Dim i As Integer
            Dim ii As Integer
            Dim j As Integer

            UtilityGeometry.SetSSEOperation = SSE_Operation.Copy
            ' The surfaces are looked up by the names in m_editOption on every run, replacing any
            ' surfaces set through SourceSurface and DestinationSurface.
            m_sourceSurface = m_editor.Surfaces.Item(m_editOption.SourceSurface)
            m_destinationSurface = m_editor.Surfaces.Item(m_editOption.DestinationSurface)


            sNStationName = Nothing
            destinationSurfaceName = Nothing
            breaklineName = Nothing
            destinationSurfaceName = m_destinationSurface.Name
            m_currentSurfaceStyle = m_sourceSurface.Style

            ' Definition settings are copied from source to destination before any breakline is
            ' added; ElevationToUse is copied only when the source allows crossing breaklines.
            m_destinationSurface.DefinitionProperties.CopyDeletedDependentObjects = m_sourceSurface.DefinitionProperties.CopyDeletedDependentObjects
            m_destinationSurface.DefinitionProperties.ExcludeElevationsLessThan = m_sourceSurface.DefinitionProperties.ExcludeElevationsLessThan
            m_destinationSurface.DefinitionProperties.LowerElevation = m_sourceSurface.DefinitionProperties.LowerElevation
            m_destinationSurface.DefinitionProperties.ExcludeElevationsGreaterThan = m_sourceSurface.DefinitionProperties.ExcludeElevationsGreaterThan
            m_destinationSurface.DefinitionProperties.UpperElevation = m_sourceSurface.DefinitionProperties.UpperElevation
            m_destinationSurface.DefinitionProperties.UseMaximumTriangleLength = m_sourceSurface.DefinitionProperties.UseMaximumTriangleLength
            m_destinationSurface.DefinitionProperties.MaximumTriangleLength = m_sourceSurface.DefinitionProperties.MaximumTriangleLength
            m_destinationSurface.DefinitionProperties.ConvertToStandardBreaklines = m_sourceSurface.DefinitionProperties.ConvertToStandardBreaklines
            m_destinationSurface.DefinitionProperties.AllowCrossingBreaklines = m_sourceSurface.DefinitionProperties.AllowCrossingBreaklines

            If m_sourceSurface.DefinitionProperties.AllowCrossingBreaklines Then
                m_destinationSurface.DefinitionProperties.ElevationToUse = m_sourceSurface.DefinitionProperties.ElevationToUse
            End If

            m_editor.PerformanceTracker.CheckTimer("OperationCopySurface.Execute - Creating new surfaces")

            ' m_align is taken from the alignment whose name matches the form's alignment combo
            ' box. If none matches, m_align keeps its earlier value, and on a first run the point
            ' builders then fail on it; the plain-copy branch below does not read it.
            For Each align In m_editor.Alignments
                If align.Name = m_editor.EditForm.ComboBoxAlignment.Text Then
                    m_align = align
                    Exit For
                End If
            Next

            sampleLineGroup = m_ssInfo.SampleLineGroup
            sampleLines = sampleLineGroup.SampleLines
            sampleLine = Nothing
            ptInitialsArray = Nothing
            ptFindElev_R_Array = Nothing
            breakline = Nothing
            dPointArrayAll = Nothing
            polyline = Nothing
            iCount = 0
            sectionStyle = m_editor.SectionStyles(0)
            surfaceStyle = Nothing
            sampledSurface = Nothing
            bTemporaryBreaklines = False
            j = 0


            ' Each pass builds one point array and writes one breakline named from the station and
            ' the destination surface name.
            For i = m_iStartIndex To m_iEndIndex
                sampleLine = sampleLines.Item(i)
                sNStationName = UtilitySectionSurface.FormatStationName(sampleLine.Station)

                ' Branches are tested in order. Distance offsets are used when both by-distance
                ' flags are set, whichever figures are assigned. A side goes by
                ' feature only when its figure is set and its by-distance flag is cleared.
                If m_bHO AndAlso m_bIsLeftOffsetByDist AndAlso m_bIsRightOffsetByDist Then
                    dPointArrayAll = SetSectionPoints(sampleLine, m_bHO)

                ElseIf m_bHO AndAlso Not m_svFig_L Is Nothing AndAlso m_bIsLeftOffsetByDist AndAlso Not m_svFig_R Is Nothing AndAlso m_bIsRightOffsetByDist Then
                    dPointArrayAll = SetSectionPoints(sampleLine, m_bHO)

                ElseIf m_bHO AndAlso Not m_svFig_L Is Nothing AndAlso Not m_bIsLeftOffsetByDist AndAlso m_bIsRightOffsetByDist Then
                    dPointArrayAll = SetSectionPointsByFeature(sampleLine, True, False)

                ElseIf m_bHO AndAlso Not m_svFig_R Is Nothing AndAlso Not m_bIsRightOffsetByDist AndAlso m_bIsLeftOffsetByDist Then
                    dPointArrayAll = SetSectionPointsByFeature(sampleLine, False, True)

                ElseIf m_bHO AndAlso Not m_svFig_L Is Nothing AndAlso Not m_bIsLeftOffsetByDist AndAlso Not m_svFig_R Is Nothing AndAlso Not m_bIsRightOffsetByDist Then
                    dPointArrayAll = SetSectionPointsByFeature(sampleLine, True, True)

                ElseIf m_bVOCloseEnds Then
                    dPointArrayAll = SetSectionPoints(sampleLine, m_bHO)

                ElseIf Not m_bHO AndAlso Not m_bVOCloseEnds Then
                    ptInitialsArray = sampleLine.Vertices.Item(0).Location
                    ptFindElev_R_Array = sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location
                    dPointArrayAll = m_editor.PolylineManager.Generate3dCoordinates(m_sourceSurface, ptInitialsArray, ptFindElev_R_Array, sampleLine.Name)

                    If m_dVO <> 0.0 Then
                        iCount = dPointArrayAll.Length / 3
                        For ii = 0 To dPointArrayAll.Length - 1 Step 2 + 1
                            dPointArrayAll(ii + 2) += m_dVO
                        Next
                    End If
                End If

                breaklineName = UtilitySectionSurface.FormatSectionBasedBreaklineName(sNStationName, destinationSurfaceName)

                Dim bBreaklineExists As Boolean = False

                ' Existence is judged by the station number parsed from breakline descriptions,
                ' while the removal below looks the breakline up by breaklineName.
                bBreaklineExists = Me.IsExistingBreakline(sampleLine)
                If Not bBreaklineExists Then
                    polyline = m_editor.PolylineManager.Create3dPolyline(destinationSurfaceName, dPointArrayAll, "")
                    If Not polyline Is Nothing Then
                        breakline = m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(m_destinationSurface, breaklineName, polyline, False)
                    End If
                ElseIf Not dPointArrayAll Is Nothing Then
                    Me.RemoveBreakline(breaklineName, False)
                    polyline = m_editor.PolylineManager.Create3dPolyline(destinationSurfaceName, dPointArrayAll, "")
                    If Not polyline Is Nothing Then
                        breakline = m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(m_destinationSurface, breaklineName, polyline, False)
                    End If
                End If

            Next

            ' One rebuild after all breaklines are in, then sections are regenerated so they
            ' sample the rebuilt surface.
            m_destinationSurface.Rebuild()

            sampleLineGroup.CreateSectionsAtSampleLines()

            Dim bIsOneBreakline As Boolean = False
            ' Temporary breaklines are always cleared, and they are recreated only when
            ' IsOnlyOneSectionBreakline reports True.
            bIsOneBreakline = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)
            If bIsOneBreakline Then
                m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)
            Else
                m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
            End If

        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeError, m_name,
                                                    "Unable to copy surface '" +
                                                    m_editOption.SourceSurface +
                                                    "' to surface '" +
                                                    m_editOption.DestinationSurface +
                                                    "' - Reason: " +
                                                    ex.Message)
        End Try
    End Sub

End Class
