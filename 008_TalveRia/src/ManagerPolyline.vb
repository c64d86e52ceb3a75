' Converts surface profiles between world coordinates and section-view drawing coordinates, and
' builds, finds, selects and deletes the polylines that carry them. Coordinates move as flat
' Double arrays: (x,y,z) triples for breaklines and (x,y) pairs for section-view polylines. A 3D
' breakline becomes a 2D polyline through Generate2dCoordinates and Create2DPolylineAndLayer,
' which map points through the alignment and the section view of the SectionSurfaceInfo. The
' reverse path runs through the Generate3dCoordinates overloads. Failures are logged through
' m_editor and reported as Nothing or a negative code, and several steps record timing with
' m_editor.PerformanceTracker.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AECC.Interop.Land
Imports AeccSurface = Autodesk.AECC.Interop.Land.AeccSurface
Imports AeccTinSurface = Autodesk.AECC.Interop.Land.AeccTinSurface
Imports AeccSection = Autodesk.AECC.Interop.Land.AeccSection

Public Class ManagerPolyline
    Inherits ManagerBase

    Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub
    ''' <summary>
    ''' Flattens the vertices into an (x,y) array, so three vertices give six doubles; a null
    ''' polyline or one with no vertices gives Nothing.
    ''' </summary>
    Private Function ConvertTo2dCoordinates(ByVal polyline2d As Polyline) As Double()
        Dim coord As Double() = Nothing
        If (polyline2d Is Nothing) Then
            Return Nothing
        End If
        Dim vertices As Integer = polyline2d.NumberOfVertices
        If (vertices <= 0) Then
            Return Nothing
        End If
        Dim size As Integer = 2 * vertices
        ReDim coord(0 To size - 1)
        Dim indx As Integer = 0
        For ii As Integer = 0 To vertices - 1
            Dim point As Point2d = polyline2d.GetPoint2dAt(ii)
            coord(indx) = point.X
            coord(indx + 1) = point.Y
            indx += 2
        Next
        Return coord
    End Function
    ''' <summary>
    ''' Maps each world point (x,y,z) to section-view drawing coordinates: the alignment turns x,y
    ''' into station and offset, and the section view places that station, offset and the original
    ''' z. Example: {x0,y0,z0,x1,y1,z1} gives two points and a four-element result {X0,Y0,X1,Y1}.
    ''' The input length should be a multiple of three.
    ''' </summary>
    Private Function Generate2dCoordinates(ByVal ssInfo As SectionSurfaceInfo, ByVal coordinate3ds As Double()) As Double()
        Dim coordinate2ds As Double() = Nothing
        Dim num3ds As Integer
        Dim num2ds As Integer
        If (coordinate3ds Is Nothing) Then
            num3ds = 0
            num2ds = 0
        Else
            ' VB's "/" divides as floating point and CInt rounds the quotient, so a length of 9
            ' gives 3 points.
            num3ds = CInt(coordinate3ds.Length / 3)
            num2ds = 2 * num3ds
        End If
        ' Null or too-short input yields Nothing rather than an empty array, and callers test for
        ' Nothing.
        If (num2ds <= 0) Then
            Return Nothing
        End If
        ReDim coordinate2ds(0 To num2ds - 1)
        Dim sta As Double = 0.0
        Dim off As Double = 0.0
        Dim ele As Double = 0.0
        Dim result_x As Double = 0.0
        Dim result_y As Double = 0.0
        Dim idx2d As Integer = 0
        Dim idx3d As Integer = 0
        For ii As Integer = 0 To num3ds - 1
            sta = 0.0
            off = 0.0
            ' Elevation passes straight through; only x and y need the alignment to become station
            ' and offset.
            ele = coordinate3ds(idx3d + 2)
            ssInfo.Alignment.StationOffset(coordinate3ds(idx3d), coordinate3ds(idx3d + 1), sta, off)
            result_x = 0.0
            result_y = 0.0
            ssInfo.SectionView.FindXYAtStationOffsetAndElevation(sta, off, ele, result_x, result_y)
            coordinate2ds(idx2d) = result_x
            coordinate2ds(idx2d + 1) = result_y
            idx2d += 2
            idx3d += 3
        Next
        Return coordinate2ds
    End Function
    Private Function Generate2dCoordinates(ByVal ssInfo As SectionSurfaceInfo, ByVal polyline3d As Acad3DPolyline) As Double()
        Dim coordinate2ds As Double() = Nothing
        If (polyline3d Is Nothing) Then
            Return Nothing
        End If
        ' Coordinates of a 3D polyline is already the flat triple array that the array overload
        ' expects.
        Dim coordinate3ds As Double() = polyline3d.Coordinates
        coordinate2ds = Generate2dCoordinates(ssInfo, coordinate3ds)
        Return coordinate2ds
    End Function
    ''' <summary>
    ''' Samples the TIN surface along the straight segment from loc1 to loc2 and returns the
    ''' resulting (x,y,z) triples, or Nothing on failure. Only the first two elements of loc1 and
    ''' loc2 are read. sampleLineName is used only in log messages.
    ''' </summary>
    Public Function Generate3dCoordinates(surface As AeccTinSurface, loc1 As Double(), loc2 As Double(), sampleLineName As String) As Double()
        Dim coordinate3ds As Double() = Nothing

        ' CopyDeletedDependentObjects is set only on surfaces the drawing owns, because reference
        ' surfaces are not edited here.
        If Not surface.IsReferenceObject Then
            surface.DefinitionProperties.CopyDeletedDependentObjects = True
        End If
        Try
            coordinate3ds = surface.SampleElevations(loc1(0), loc1(1), loc2(0), loc2(1))
        Catch ex As Exception
            ' This one COM error code is logged as a warning that the surface does not exist at
            ' the sample line; every other failure is logged as an error with the exception text.
            If (-2147467259 = Main.GetComExceptionErrorCode(ex)) Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventWarning,
                                                       "ManagerPolyline.Generate3dCoordinates",
                                                       "At sample line '" & sampleLineName & "', surface '" & surface.Name &
                                                       "' does not exist.")
            Else
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                       "ManagerPolyline.Generate3dCoordinates",
                                                       "Unable to sample elevations for surface '" & surface.Name &
                                                       "' at sample line '" & sampleLineName &
                                                       "' - Reason: " & ex.Message)
            End If
            coordinate3ds = Nothing
        Finally
            ' Runs whether sampling succeeded or failed, so each call is timed.
            m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Generate3dCoordinates")
        End Try

        Return coordinate3ds
    End Function
    ''' <summary>
    ''' Reverse of Generate2dCoordinates: each section-view (x,y) pair is read back as station,
    ''' offset and elevation, and the alignment turns station and offset into world x,y. Example:
    ''' {X0,Y0,X1,Y1} gives {x0,y0,e0,x1,y1,e1}. The input should hold an even number of values.
    ''' </summary>
    Private Function Generate3dCoordinates(ByVal ssInfo As SectionSurfaceInfo, ByVal coordinate2ds As Double()) As Double()
        Dim coordinate3ds As Double() = Nothing
        Dim num2ds As Integer
        Dim num3ds As Integer
        If (coordinate2ds Is Nothing) Then
            num2ds = 0
            num3ds = 0
        Else
            num2ds = CInt(coordinate2ds.Length / 2)
            num3ds = 3 * num2ds
        End If
        If (num3ds <= 0) Then
            Return Nothing
        End If
        ReDim coordinate3ds(0 To num3ds - 1)
        Dim sta As Double = 0.0
        Dim off As Double = 0.0
        Dim ele As Double = 0.0
        Dim result_x As Double = 0.0
        Dim result_y As Double = 0.0
        Dim idx2d As Integer = 0
        Dim idx3d As Integer = 0
        For ii As Integer = 0 To num2ds - 1
            sta = 0.0
            off = 0.0
            ele = 0.0
            ssInfo.SectionView.FindStationOffsetAndElevationAtXY(coordinate2ds(idx2d), coordinate2ds(idx2d + 1),
                                                                 sta, off, ele)
            result_x = 0.0
            result_y = 0.0
            ' Elevation comes from the section view, not the alignment, so it is stored separately
            ' into the third slot below.
            ssInfo.Alignment.PointLocation(sta, off, result_x, result_y)
            coordinate3ds(idx3d) = result_x
            coordinate3ds(idx3d + 1) = result_y
            coordinate3ds(idx3d + 2) = ele
            idx2d += 2
            idx3d += 3
        Next
        m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Generate3dCoordinates")
        Return coordinate3ds
    End Function
    ''' <summary>
    ''' AcadLWPolyline.Coordinates is a flat (x,y) array, so it can go straight to the array
    ''' overload.
    ''' </summary>
    Public Function Generate3dCoordinates(ByVal ssInfo As SectionSurfaceInfo, ByVal polyline2d As AcadLWPolyline) _
        As Double()
        Dim coordinate3ds As Double() = Nothing
        If (polyline2d Is Nothing) Then
            Return Nothing
        End If
        Dim coordinate2ds As Double() = polyline2d.Coordinates
        coordinate3ds = Generate3dCoordinates(ssInfo, coordinate2ds)
        Return coordinate3ds
    End Function
    ''' <summary>
    ''' A null polyline makes ConvertTo2dCoordinates return Nothing, which the array overload turns
    ''' into Nothing, so no separate null check is needed here.
    ''' </summary>
    Public Function Generate3dCoordinates(ByVal ssInfo As SectionSurfaceInfo, ByVal polyline2d As Polyline) As Double()
        Dim coordinate2ds As Double() = ConvertTo2dCoordinates(polyline2d)
        Dim coordinate3ds As Double() = Generate3dCoordinates(ssInfo, coordinate2ds)
        Return coordinate3ds
    End Function
    ''' <summary>
    ''' Builds an in-memory lightweight polyline from (x,y) pairs and creates a temporary layer
    ''' named name for it, styled like the matching surface section. The polyline is not added to
    ''' any block here, so the caller must do that. It returns Nothing on null, empty or failed
    ''' input.
    ''' </summary>
    Private Function Create2DPolylineAndLayer(ByVal ssInfo As SectionSurfaceInfo, ByVal name As String, ByVal coordinate2ds As Double()) As Polyline
        Dim polyline2d As Polyline = Nothing
        If (coordinate2ds Is Nothing) Then
            Return Nothing
        End If
        Dim num2ds As Integer = CInt(coordinate2ds.Length / 2)
        If (num2ds <= 0) Then
            Return Nothing
        End If
        Try
            Dim indx As Integer = 0
            Dim layer As AcadLayer = Nothing
            ' Vertices get zero bulge and zero widths, so every segment is a straight line.
            polyline2d = New Polyline(num2ds)
            For ii As Integer = 0 To num2ds - 1
                Dim pt = New Point2d(coordinate2ds(indx), coordinate2ds(indx + 1))
                polyline2d.AddVertexAt(ii, pt, 0, 0, 0)
                indx += 2
            Next
            polyline2d.Linetype = "ByLayer"
            ' Linetype scale is the inverse of the annotation scale; for example, a
            ' Cannoscale.Scale of 0.5 gives a linetype scale of 2.
            polyline2d.LinetypeScale = 1 / Main.DocumentDatabase.Cannoscale.Scale
            ' Plinegen makes the linetype pattern run continuously across vertices instead of
            ' restarting at each one.
            polyline2d.Plinegen = True
            Dim color As AcadAcCmColor = Nothing
            Dim linety As String = ""
            Dim styleLayer As String = ""
            Dim surfacename = ""
            ' Recovers the surface name from the layer name so the matching section can be found
            ' by name.
            UtilitySectionSurface.GetSectionBasedSurfaceName(name, surfacename)
            If (ssInfo IsNot Nothing) AndAlso (ssInfo.SampleLine IsNot Nothing) AndAlso
               (ssInfo.SampleLine.Sections IsNot Nothing) Then
                For Each section As AeccSection In ssInfo.SampleLine.Sections
                    ' A substring match is used and the loop stops at the first match, so if
                    ' several sections contain the name, the earliest in the collection supplies
                    ' the style.
                    If (section.Name.Contains(surfacename)) Then
                        Dim style As AeccSectionStyle = section.Style
                        color = style.SegmentDisplayStyleSection.TrueColor
                        styleLayer = style.SegmentDisplayStyleSection.Layer
                        ' A ByLayer style colour is resolved to the style layer's actual colour,
                        ' because the new polyline lives on its own layer and would not inherit
                        ' the style layer.
                        If (color.ColorMethod = AcColorMethod.acColorMethodByLayer) Then
                            color = m_editor.Document.Layers.Item(styleLayer).TrueColor
                        End If
                        linety = m_editor.Document.Layers.Item(styleLayer).Linetype
                        Exit For
                    End If
                Next
            End If
            ' If no section matched, color stays Nothing and the linetype stays empty, and both
            ' are passed on as they are. Assigning polyline2d.Layer below needs this layer to
            ' exist first.
            layer = m_editor.LayerManager.CreateLayerFor2DPolyline(name, color, linety,
                                                                   "SSE Temporary Layer - Section View 2D Polylines")
            polyline2d.Layer = name
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.Create2dPolyline",
                                                   "Unable to create polyline '" & name & "' - Reason: " & ex.Message)
            polyline2d = Nothing
        Finally
            m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Create2dPolyline")
        End Try
        Return polyline2d
    End Function
    ''' <summary>
    ''' The 3D breakline's layer name stands for the surface name. It is reformatted into the 2D
    ''' layer name, so the 2D polyline's layer ties back to its surface. A null breakline or null
    ''' ssInfo returns Nothing before any work is done.
    ''' </summary>
    Public Function Create2DPolylineFrom3DPolyline(ByVal ssInfo As SectionSurfaceInfo,
                                                   ByVal polyline3d As Acad3DPolyline) As Polyline
        Dim poly As Polyline = Nothing
        Dim surfName As String = String.Empty
        Try
            If (polyline3d Is Nothing) Then
                Return Nothing
            End If
            surfName = polyline3d.Layer
            If (ssInfo Is Nothing) Then
                Return Nothing
            End If
            Dim coord2ds As Double() = Generate2dCoordinates(ssInfo, polyline3d)
            poly = Create2DPolylineAndLayer(ssInfo, UtilitySectionSurface.Format2DPolylineLayerName(surfName), coord2ds)
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.Create2dPolyline",
                                                   "Unable to create polyline '" & surfName & "' - Reason: " &
                                                   ex.Message)
            poly = Nothing
        End Try
        Return poly
    End Function
    ''' <summary>
    ''' Finds the breakline that belongs to this sample line's station on the named surface and
    ''' converts it to a section-view polyline. A missing surface, a negative breakline index or a
    ''' null breakline all give Nothing.
    ''' </summary>
    Private Function Create2DPolylineFromSurface(ByVal ssInfo As SectionSurfaceInfo, ByVal surfaceName As String) _
        As Polyline
        Dim poly As Polyline = Nothing
        Try
            Dim surface As AeccTinSurface = m_editor.Surfaces.Item(surfaceName)
            If (surface Is Nothing) Then
                Return Nothing
            End If
            ' Breakline names combine the station and the surface name, so each station has its
            ' own breakline per surface.
            Dim breaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(ssInfo.SampleLine.Station, surfaceName)
            Dim index As Integer
            Dim polyline3d As Acad3DPolyline = Nothing
            index = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(surface, breaklineName, polyline3d)
            If (index < 0) Then
                Return Nothing
            End If
            If (polyline3d Is Nothing) Then
                Return Nothing
            End If
            poly = Create2DPolylineFrom3DPolyline(ssInfo, polyline3d)
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.Create2dPolyline",
                                                   "Unable to create polyline '" & surfaceName & "' - Reason: " &
                                                   ex.Message)
            poly = Nothing
        End Try
        Return poly
    End Function
    ''' <summary>
    ''' Returns one 2D polyline per surface-based section of the sample line, keyed by surface name.
    ''' Sections of other kinds, and surfaces without a matching breakline, are skipped. Failures
    ''' inside Create2DPolylineFromSurface are logged there and simply leave that surface out.
    ''' </summary>
    Public Function Create2DPolylinesAtStation(ByVal ssInfo As SectionSurfaceInfo) _
        As Dictionary(Of String, Polyline)
        Dim poly As Polyline = Nothing
        Dim polyline2ds As New Dictionary(Of String, Polyline)()
        Dim cnt As Integer = 0
        For Each section As AeccSection In ssInfo.SampleLine.Sections
            If Not m_editor.SectionManager.IsSectionSurfaceBased(section) Then
                Continue For
            End If
            poly = Create2DPolylineFromSurface(ssInfo, section.Surface.Name)
            If (poly IsNot Nothing) Then
                polyline2ds.Add(section.Surface.Name, poly)
                cnt += 1
            End If
        Next
        Return polyline2ds
    End Function
    ''' <summary>
    ''' Linear scan of model space that returns the first 3D polyline whose layer equals name, or
    ''' Nothing.
    ''' </summary>
    Private Function Get3dPolyline(name As String) As Acad3DPolyline
        Dim polyline3d As Acad3DPolyline = Nothing
        For Each obj As AcadEntity In m_editor.Document.ModelSpace
            If TypeOf (obj) Is Acad3DPolyline Then
                polyline3d = CType(obj, Acad3DPolyline)
                If (polyline3d.Layer = name) Then
                    Exit For
                End If
                ' Resetting after a non-matching 3D polyline keeps a non-matching candidate from
                ' surviving to the end of the loop.
                polyline3d = Nothing
            End If
        Next
        Return polyline3d
    End Function
    ''' <summary>
    ''' Adds a 3D polyline to model space from flat (x,y,z) triples and puts it on layer name, which
    ''' is created first with the optional section style name. It returns Nothing when there are no
    ''' coordinates or when creation fails.
    ''' </summary>
    Public Function Create3dPolyline(name As String, coordinate3ds As Double(), Optional SectionStyleName As String = "") As Acad3DPolyline
        Dim polyline3d As Acad3DPolyline = Nothing

        If (coordinate3ds Is Nothing) Then
            Return Nothing
        End If
        Dim num3ds As Integer = CInt(coordinate3ds.Length / 3)
        If (num3ds <= 0) Then
            Return Nothing
        End If
        Try
            Dim layer As AcadLayer = m_editor.LayerManager.CreateLayer(name, SectionStyleName,
                                                                       "SSE Layer - 3D Polyline Breaklines")
            ' Add3DPoly takes the flat triple array directly.
            polyline3d = m_editor.Document.ModelSpace.Add3DPoly(coordinate3ds)
            polyline3d.Layer = name
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.Create3dPolyline",
                                                   "Unable to create polyline '" & name & "' - Reason: " & ex.Message)
            polyline3d = Nothing
        Finally
        End Try
        Return polyline3d
    End Function
    ''' <summary>
    ''' Removes only the first matching 3D polyline on layer name; if none exists, it does nothing.
    ''' Errors are logged, not thrown.
    ''' </summary>
    Private Sub Delete3dPolyline(name As String)
        Dim polyline3d As Acad3DPolyline = Nothing
        Try
            polyline3d = Get3dPolyline(name)
            If (polyline3d Is Nothing) Then
                Return
            End If
            polyline3d.Delete()
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.Delete3dPolyline",
                                                   "Unable to delete polyline '" & name & "' - Reason: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the COM lightweight polyline's database object for reading inside a short transaction.
    ''' It returns the managed Polyline, or Nothing if the object is of another type or opening
    ''' fails.
    ''' </summary>
    Private Function ConvertToPolyline(ByVal inputPolyline As AcadLWPolyline) As Polyline
        If (inputPolyline Is Nothing) Then
            Return Nothing
        End If
        Dim trans = Main.DocumentTransactionManager.StartTransaction()
        Try
            Dim obj As DBObject = trans.GetObject(DBObject.FromAcadObject(inputPolyline), OpenMode.ForRead)
            Dim retPoly As Polyline = Nothing
            If (TypeOf obj Is Polyline) Then
                retPoly = CType(obj, Polyline)
            End If
            trans.Commit()
            Return retPoly
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.ConvertToPolyline", ex.Message)
            trans.Abort()
            Return Nothing
        Finally
            trans.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as ConvertToPolyline for any COM entity; the CType throws for a non-entity
    ''' object, and the catch turns that into Nothing.
    ''' </summary>
    Private Function ConvertToEntity(ByVal inputObject As Object) As Entity
        If (inputObject Is Nothing) Then
            Return Nothing
        End If
        Dim trans As Transaction = Main.DocumentTransactionManager.StartTransaction()
        Try
            Dim obj As DBObject = trans.GetObject(DBObject.FromAcadObject(inputObject), OpenMode.ForRead)
            Dim retEntity As Entity = CType(obj, Entity)
            trans.Commit()
            Return retEntity
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.ConvertToEntity", ex.Message)
            trans.Abort()
            Return Nothing
        Finally
            trans.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Prompts the user to pick one object. It returns 1 when a section was picked in breakline
    ''' mode, or a lightweight polyline in the other mode, and then fills both ByRef outputs. It
    ''' returns 0 when the object is of the wrong type, and -1 when nothing was picked or the prompt
    ''' threw.
    ''' </summary>
    Public Function SelectSectionPolylineOrBreaklineByPick(selectBreakline As Boolean,
                                                           ByRef selectedAcadEntity As AcadEntity,
                                                           ByRef selectedEntity As Entity) As Integer
        selectedAcadEntity = Nothing
        Dim retVal As Integer = 0
        Dim selObj As Object = Nothing
        Dim selPt As Object = Nothing
        Try
            If selectBreakline Then
                ' GetEntity throws when the user cancels or picks nothing, leaving selObj Nothing,
                ' which the check below also maps to -1.
                m_editor.Document.Utility.GetEntity(selObj, selPt, "Select a section surface: ")
            Else
                m_editor.Document.Utility.GetEntity(selObj, selPt, "Select a section polyline: ")
            End If
        Catch ex As Exception
            retVal = -1
        End Try
        If selObj Is Nothing Then
            retVal = -1
        ElseIf selectBreakline AndAlso TypeOf selObj Is AeccSection OrElse
               selectBreakline.Equals(False) AndAlso TypeOf selObj Is AcadLWPolyline Then
            selectedAcadEntity = CType(selObj, AcadEntity)
            selectedEntity = ConvertToEntity(selObj)
            retVal = 1
        Else
            retVal = 0
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Reads the pickfirst selection and returns how many objects it held, or -1 on error. Only a
    ''' single selected object is examined. If it is not a Polyline, the result is still 1 and
    ''' selectedPolyline stays Nothing, so callers must check both.
    ''' </summary>
    Public Function GetSelectedPolyline(ByRef selectedPolyline As Polyline,
                                        ByRef selectedPolylineID As ObjectId, Unselect As Boolean) As Integer
        selectedPolyline = Nothing
        Dim numOfObject As Integer = 0
        Dim result As PromptSelectionResult = Nothing
        Try
            result = Main.DocumentEditor.SelectImplied()
            ' A non-OK status, such as an empty pickfirst set, leaves the count at 0.
            If (result IsNot Nothing) AndAlso result.Status.Equals(PromptStatus.OK) Then
                numOfObject = result.Value.Count
            End If
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                   "ManagerPolyline.GetSelectedPolyline", ex.Message)
            Main.ShowMessageOkError(ex.Message, Nothing)
            numOfObject = -1
        End Try
        If (numOfObject = 1) Then
            Dim trans As Transaction = Main.DocumentTransactionManager.StartTransaction()
            Try
                Dim objectIDs As ObjectId() = result.Value.GetObjectIds()
                Dim obj As DBObject = trans.GetObject(objectIDs(0), OpenMode.ForRead)
                If (TypeOf obj Is Polyline) Then
                    selectedPolyline = CType(obj, Polyline)
                    selectedPolylineID = obj.ObjectId
                End If
                trans.Commit()
                ' The selection is cleared only after a successful commit, so a failed read leaves
                ' the user's selection in place.
                If Unselect Then
                    Main.DocumentEditor.SetImpliedSelection(New ObjectId() {})
                End If
            Catch ex As Exception
                trans.Abort()
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventError,
                                                       "ManagerPolyline.GetSelectedPolyline", ex.Message)
                Main.ShowMessageOkError(ex.Message, Nothing)
                selectedPolyline = Nothing
                selectedPolylineID = Nothing
                numOfObject = -1
            Finally
                trans.Dispose()
            End Try
        End If
        Return numOfObject
    End Function
    ''' <summary>
    ''' Returns a new polyline without consecutive vertices that coincide once rounded to two
    ''' decimals. Each vertex is compared with its raw predecessor, not with the last vertex kept.
    ''' Example: (0,0), (0.001,0), (1,0) round to (0,0), (0,0), (1,0), so the middle point is
    ''' dropped and the result is (0,0), (1,0). Bulges, widths and other properties are not carried
    ''' over, and a null input gives an empty polyline.
    ''' </summary>
    Public Function RemoveDuplicateVertices(pl As Polyline) As Polyline
        Dim finalPoly As New Polyline
        Dim vertices As New List(Of Point2d)()
        Dim pointsToDraw As New List(Of Point2d)()
        Dim current_x As Double = 0.0
        Dim current_y As Double = 0.0
        Dim next_x As Double = 0.0
        Dim next_y As Double = 0.0
        Dim coordinate2ds As Double() = Nothing
        Try
            If (pl IsNot Nothing) Then
                Dim vertNum As Integer = pl.NumberOfVertices
                If (vertNum > 0) Then
                    For indx As Integer = 0 To vertNum - 1
                        vertices.Add(pl.GetPoint2dAt(indx))
                    Next
                End If
            End If
            For z = 0 To vertices.Count - 1
                current_x = Math.Round(vertices(z).X, 2)
                current_y = Math.Round(vertices(z).Y, 2)
                ' The first vertex is always kept, and later vertices are added only when they
                ' differ from the vertex just before them.
                If z = 0 Then pointsToDraw.Add(vertices(z))
                If z < vertices.Count - 1 Then
                    next_x = Math.Round(vertices(z + 1).X, 2)
                    next_y = Math.Round(vertices(z + 1).Y, 2)
                    If current_x <> next_x OrElse current_y <> next_y Then
                        pointsToDraw.Add(vertices(z + 1))
                    End If
                End If
            Next
            For idx As Integer = 0 To pointsToDraw.Count - 1
                finalPoly.AddVertexAt(finalPoly.NumberOfVertices, pointsToDraw(idx), 0, 0, 0)
            Next
        Catch ex As Exception
            Main.ShowMessageOkError(ex.Message, Nothing)
            ' On any error the original polyline is returned unchanged instead of a partial copy.
            finalPoly = pl
        End Try
        Return finalPoly
    End Function
End Class
