' Translates polyline geometry between plan and section: 3D polylines in model space hold x, y,
' elevation triples, and 2D polylines hold x, y pairs in a section view's drawing space. A
' SectionSurfaceInfo supplies the alignment and section view for each conversion. Going to the
' section view, each point becomes an alignment station and offset, which the section view turns
' into drawing X and Y at that elevation; going back reverses both steps. Other members sample
' surface elevations, build layered polylines from coordinate arrays, find or delete 3D polylines
' by layer name, read the user's polyline selection and drop consecutive duplicate vertices.
Imports System.Windows.Forms
Imports Autodesk.AECC.Interop.Land
Imports ACAD = Autodesk.AutoCAD.Interop
Imports ACADC = Autodesk.AutoCAD.Interop.Common
Imports AUTO = Autodesk.AutoCAD.DatabaseServices
Imports AUTOG = Autodesk.AutoCAD.Geometry

''' <summary>
''' Every method reports failures through m_editor's event logger and returns Nothing or a status
''' code instead of throwing; most also log timing through m_editor's PerformanceTracker.
''' </summary>
Public Class ManagerPolyline
    Inherits ManagerBase

    Public Sub New(sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub

    ''' <summary>
    ''' Flattens a database polyline's vertices into an x, y, x, y array in vertex order; returns
    ''' Nothing for a null polyline or one with no vertices.
    ''' </summary>
    Private Function ConvertTo2dCoordinates(polyline2d As AUTO.Polyline) As Double()
        Dim coor2dArray As Double() = Nothing

        If polyline2d IsNot Nothing Then
            Dim numberOfVertices As Integer = polyline2d.NumberOfVertices

            If numberOfVertices > 0 Then
                ' Two values per vertex, so 3 vertices give a 6-element array indexed 0 to 5.
                Dim coor2dListCount As Integer = numberOfVertices * 2
                ReDim coor2dArray(coor2dListCount - 1)

                Dim coor2dArrayIndex As Integer = 0
                For i As Integer = 0 To numberOfVertices - 1
                    Dim point2d As AUTOG.Point2d = polyline2d.GetPoint2dAt(i)
                    coor2dArray(coor2dArrayIndex) = point2d.X
                    coor2dArray(coor2dArrayIndex + 1) = point2d.Y

                    coor2dArrayIndex += 2
                Next
            End If
        End If

        Return coor2dArray
    End Function

    ''' <summary>
    ''' Maps model-space triples to section-view pairs: 6 input values (two x, y, z points) give 2
    ''' vertices and a 4-element output. Returns Nothing when the input is null or empty.
    ''' </summary>
    Private Function Generate2dCoordinates(ssInfo As SectionSurfaceInfo, coordinate3ds As Double()) As Double()
        Dim coor2dArray As Double() = Nothing

        Dim numberOfVertices As Integer = 0
        Dim coor2dListCount As Integer = 0
        If coordinate3ds Is Nothing Then
            numberOfVertices = 0
            coor2dListCount = 0
        Else
            ' The array is read as consecutive x, y, z triples, so its length is expected to be a
            ' multiple of three.
            numberOfVertices = coordinate3ds.Length / 3
            coor2dListCount = numberOfVertices * 2
        End If

        If coor2dListCount > 0 Then
            ReDim coor2dArray(coor2dListCount - 1)

            Dim pointX As Double = 0R
            Dim pointY As Double = 0R
            Dim station As Double = 0R
            Dim offset As Double = 0R
            Dim elevation As Double = 0R
            Dim coor2dArrayIndex As Integer = 0
            Dim coor3dArrayIndex As Integer = 0
            For i As Integer = 0 To numberOfVertices - 1
                station = 0R
                offset = 0R
                ' Elevation passes through unchanged; only plan x and y go through the alignment
                ' to get station and offset.
                elevation = coordinate3ds(coor3dArrayIndex + 2)

                ssInfo.Alignment.StationOffset(coordinate3ds(coor3dArrayIndex), coordinate3ds(coor3dArrayIndex + 1), station, offset)
                pointX = 0R
                pointY = 0R
                ' The section view turns station, offset and elevation into drawing coordinates,
                ' which become the vertex of the 2D polyline.
                ssInfo.SectionView.FindXYAtStationOffsetAndElevation(station, offset, elevation, pointX, pointY)

                coor2dArray(coor2dArrayIndex) = pointX
                coor2dArray(coor2dArrayIndex + 1) = pointY

                coor2dArrayIndex += 2
                coor3dArrayIndex += 3
            Next

            m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Generate2dCoordinates")
        End If

        Return coor2dArray
    End Function

    ''' <summary>
    ''' Reads the COM 3D polyline's flat coordinate array and converts it; returns Nothing for a
    ''' null polyline.
    ''' </summary>
    Private Function Generate2dCoordinates(ssInfo As SectionSurfaceInfo, polyline3d As ACAD.Common.Acad3DPolyline) As Double()
        Dim coordinate3ds As Double() = Nothing

        If polyline3d IsNot Nothing Then
            coordinate3ds = polyline3d.Coordinates
            coordinate3ds = Generate2dCoordinates(ssInfo, coordinate3ds)
        End If

        Return coordinate3ds
    End Function

    ''' <summary>
    ''' Samples the surface's elevations along the line from loc1 to loc2, using only the first two
    ''' values of each point. Returns the sampled coordinate array, or Nothing if sampling fails.
    ''' </summary>
    Public Function Generate3dCoordinates(surface As AeccTinSurface, loc1 As Double(), loc2 As Double(), sampleLineName As String) As Double()
        Dim c3dArray As Double() = Nothing

        ' This definition property is set only on surfaces that are not reference objects.
        If Not surface.IsReferenceObject() Then
            CType(surface.DefinitionProperties, IAeccTinSurfaceDefinitionProperties).CopyDeletedDependentObjects = True
        End If

        Try
            c3dArray = surface.SampleElevations(loc1(0), loc1(1), loc2(0), loc2(1))
        Catch ex As Exception
            ' This one error code is logged as information, read as the surface having no
            ' breakline at this sample line; any other failure is logged as an error. Both paths
            ' return Nothing.
            If -2147467259 = Main.GetComExceptionErrorCode(ex) Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageInfo, "ManagerPolyline.Generate3dCoordinates", "At sample line '" & sampleLineName & "', surface '" & surface.Name & "' has no breakline to sample elevations.")
            Else
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.Generate3dCoordinates", "Unable to sample elevations for surface '" & surface.Name & "' at sample line '" & sampleLineName & "' - Reason: " & ex.Message)
            End If
            c3dArray = Nothing
        Finally
            ' Runs in Finally so timing is recorded on success and on failure.
            m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Generate3dCoordinates")
        End Try

        Return c3dArray
    End Function

    ''' <summary>
    ''' Inverse of Generate2dCoordinates: each section-view x, y pair becomes a model-space x, y,
    ''' elevation triple, so 4 input values give 6 outputs.
    ''' </summary>
    Private Function Generate3dCoordinates(ssInfo As SectionSurfaceInfo, coordinate2ds As Double()) As Double()
        Dim coor3dArray As Double() = Nothing

        Dim numberOfVertices As Integer = 0
        Dim coor3dListCount As Integer = 0
        If coordinate2ds Is Nothing Then
            numberOfVertices = 0
            coor3dListCount = 0
        Else
            ' Pairs are read two at a time, so the input length is expected to be even.
            numberOfVertices = coordinate2ds.Length / 2
            coor3dListCount = numberOfVertices * 3
        End If

        If coor3dListCount > 0 Then
            ReDim coor3dArray(coor3dListCount - 1)

            Dim pointX As Double = 0R
            Dim pointY As Double = 0R
            Dim station As Double = 0R
            Dim offset As Double = 0R
            Dim elevation As Double = 0R
            Dim coor2dArrayIndex As Integer = 0
            Dim coor3dArrayIndex As Integer = 0
            For i As Integer = 0 To numberOfVertices - 1
                station = 0R
                offset = 0R
                elevation = 0R

                ' The section view yields station, offset and elevation for the drawing point; the
                ' elevation is stored directly as the third value.
                ssInfo.SectionView.FindStationOffsetAndElevationAtXY(coordinate2ds(coor2dArrayIndex), coordinate2ds(coor2dArrayIndex + 1), station, offset, elevation)
                pointX = 0R
                pointY = 0R
                ' The alignment maps station and offset back to plan x and y.
                ssInfo.Alignment.PointLocation(station, offset, pointX, pointY)

                coor3dArray(coor3dArrayIndex) = pointX
                coor3dArray(coor3dArrayIndex + 1) = pointY
                coor3dArray(coor3dArrayIndex + 2) = elevation

                coor2dArrayIndex += 2
                coor3dArrayIndex += 3
            Next

            m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Generate3dCoordinates")
        End If

        Return coor3dArray
    End Function

    ''' <summary>
    ''' Converts a COM lightweight polyline through its flat coordinate array; returns Nothing for a
    ''' null polyline.
    ''' </summary>
    Public Function Generate3dCoordinates(ssInfo As SectionSurfaceInfo, polyline2d As ACADC.AcadLWPolyline) As Double()
        Dim coordinate3ds As Double() = Nothing

        If polyline2d IsNot Nothing Then
            Dim coordinate2ds As Double() = polyline2d.Coordinates
            coordinate3ds = Generate3dCoordinates(ssInfo, coordinate2ds)
        End If

        Return coordinate3ds
    End Function

    ''' <summary>
    ''' Same conversion for a database polyline; a null or empty polyline yields Nothing through
    ''' ConvertTo2dCoordinates.
    ''' </summary>
    Public Function Generate3dCoordinates(ssInfo As SectionSurfaceInfo, polyline2d As AUTO.Polyline) As Double()
        Dim coordinate2ds As Double() = ConvertTo2dCoordinates(polyline2d)
        Dim coordinate3ds As Double() = Generate3dCoordinates(ssInfo, coordinate2ds)

        Return coordinate3ds
    End Function

    ''' <summary>
    ''' Projects a 3D polyline into the section view as a 2D polyline on a layer whose name is
    ''' derived from the 3D polyline's layer. Returns Nothing if either argument is null or anything
    ''' fails.
    ''' </summary>
    Public Function Create2dPolyline(ssInfo As SectionSurfaceInfo, polyline3d As ACAD.Common.Acad3DPolyline) As AUTO.Polyline
        Dim polyline2d As AUTO.Polyline = Nothing
        ' Captured before the Try body runs so the error message can name the layer even when a
        ' later step throws.
        Dim polyline3dLayer As String = String.Empty

        Try
            If polyline3d IsNot Nothing Then
                polyline3dLayer = polyline3d.Layer
                If ssInfo IsNot Nothing Then
                    Dim polyline2dLayer As String = UtilitySectionSurface.FormatSectionEditLayerName(polyline3dLayer)
                    Dim coordinate2ds = Generate2dCoordinates(ssInfo, polyline3d)
                    polyline2d = Create2dPolyline(ssInfo, polyline2dLayer, coordinate2ds)
                End If
            End If
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.Create2dPolyline", "Unable to create polyline '" & polyline3dLayer & "' - Reason: " & ex.Message)
            polyline2d = Nothing
        End Try

        Return polyline2d
    End Function

    ''' <summary>
    ''' Finds the section-based breakline stored on the named surface for this sample line's station
    ''' and projects its 3D polyline into the section view.
    ''' </summary>
    Private Function Create2dPolyline(ssInfo As SectionSurfaceInfo, surfaceName As String) As AUTO.Polyline
        Dim polyline2d As AUTO.Polyline = Nothing

        Try
            Dim surface As AeccTinSurface = m_editor.Surfaces.Item(surfaceName)

            If surface IsNot Nothing Then
                Dim bl_Name As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(ssInfo.SampleLine.Station, surfaceName)
                Dim polyline3d As ACADC.Acad3DPolyline = Nothing
                ' A negative index means no breakline with that name exists; the 3D polyline is
                ' returned through the ByRef argument and is checked separately.
                Dim surfaceBreaklineIndex As Integer = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(surface, bl_Name, polyline3d)
                If surfaceBreaklineIndex >= 0 Then
                    If polyline3d IsNot Nothing Then
                        polyline2d = Create2dPolyline(ssInfo, polyline3d)
                    End If
                End If
            End If
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.Create2dPolyline", "Unable to create polyline '" & surfaceName & "' - Reason: " & ex.Message)
            polyline2d = Nothing
        End Try

        Return polyline2d
    End Function

    ''' <summary>
    ''' Builds one 2D polyline per surface-based section at the sample line, keyed by surface name;
    ''' sections whose polyline can't be built are left out, so the dictionary may be empty.
    ''' </summary>
    Public Function Create2dPolyline(ssInfo As SectionSurfaceInfo) As Dictionary(Of String, AUTO.Polyline)
        Dim polylines As New Dictionary(Of String, AUTO.Polyline)

        Dim surfaceCount As Integer = 0
        For Each sect As AeccSection In ssInfo.SampleLine.Sections
            If m_editor.SectionManager.IsSectionSurfaceBased(sect) Then
                Dim polyline2d = Create2dPolyline(ssInfo, sect.Surface.Name)
                If polyline2d IsNot Nothing Then
                    ' Dictionary.Add throws if a key repeats, so each surface name can appear only
                    ' once.
                    polylines.Add(sect.Surface.Name, polyline2d)
                    surfaceCount += 1
                End If
            End If
        Next

        Return polylines
    End Function

    ''' <summary>
    ''' Builds an in-memory polyline with straight segments from x, y pairs, puts it on the named
    ''' layer (created through the LayerManager), and colours that layer from the matching section's
    ''' style. Returns Nothing for null or empty coordinates or on any error.
    ''' </summary>
    Private Function Create2dPolyline(ssInfo As SectionSurfaceInfo, name As String, coordinate2ds As Double()) As AUTO.Polyline
        Dim polyline2d As AUTO.Polyline = Nothing

        If coordinate2ds IsNot Nothing Then
            Dim nPts As Integer = coordinate2ds.Length / 2
            If nPts > 0 Then
                Try
                    Dim layerColor As ACADC.AcadAcCmColor = Nothing

                    Dim coordinate2dsIndex = 0

                    Dim iLayer As ACADC.AcadLayer = Nothing

                    polyline2d = New AUTO.Polyline(nPts)

                    For i As Integer = 0 To nPts - 1
                        Dim point2d As New AUTOG.Point2d(coordinate2ds(coordinate2dsIndex), coordinate2ds(coordinate2dsIndex + 1))
                        ' Zero bulge and zero start and end widths give straight, thin segments.
                        polyline2d.AddVertexAt(i, point2d, 0R, 0R, 0R)
                        coordinate2dsIndex += 2
                    Next

                    ' Get layer or true color

                    Dim layerName As String = ""
                    If (ssInfo IsNot Nothing) AndAlso (ssInfo.SampleLine IsNot Nothing) AndAlso (ssInfo.SampleLine.Sections IsNot Nothing) Then
                        For Each sect As AeccSection In ssInfo.SampleLine.Sections

                            'Get section name
                            Dim arSectionName As String() = name.Split("|".ToCharArray())
                            If sect.Name.Contains(arSectionName(0)) Then
                                Dim SectionStyle As AeccSectionStyle = sect.Style

                                layerColor = SectionStyle.SegmentDisplayStyleSection.TrueColor
                                layerName = SectionStyle.SegmentDisplayStyleSection.Layer

                                ' If layer is used  ----------------------------------
                                If layerColor.ColorMethod = ACADC.AcColorMethod.acColorMethodByLayer Then
                                    ' When the style colour is ByLayer, the actual colour is read
                                    ' from the style's layer in the document so the new layer
                                    ' shows the same colour.
                                    layerColor = m_editor.Document.Layers.Item(layerName).TrueColor
                                End If

                                Exit For
                            End If
                        Next
                    End If


                    ' Create a new layer.
                    iLayer = m_editor.LayerManager.CreateLayer(name)

                    ' With no matching section, layerColor stays Nothing and the layer keeps the
                    ' colour it got when created.
                    If layerColor IsNot Nothing Then
                        iLayer.TrueColor = layerColor
                    End If


                    ' Assign the new layer to the polyline.
                    polyline2d.Layer = name

                Catch ex As Exception
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.Create2dPolyline", "Unable to create polyline '" & name & "' - Reason: " & ex.Message)
                    polyline2d = Nothing
                Finally
                    m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Create2dPolyline")
                End Try
            End If
        End If

        Return polyline2d
    End Function

    ''' <summary>
    ''' Same construction as the overload above but without any section-style colour, so the layer
    ''' keeps whatever colour CreateLayer gives it.
    ''' </summary>
    Private Function Create2dPolyline(name As String, coordinate2ds As Double()) As AUTO.Polyline
        Dim polyline2d As AUTO.Polyline = Nothing

        If coordinate2ds IsNot Nothing Then
            Dim nPts As Integer = coordinate2ds.Length / 2
            If nPts > 0 Then
                Try
                    Dim coordinate2dIndex As Integer = 0
                    Dim layer As ACADC.AcadLayer = Nothing

                    polyline2d = New AUTO.Polyline(nPts)

                    For i As Integer = 0 To nPts - 1
                        Dim point2d As New AUTOG.Point2d(coordinate2ds(coordinate2dIndex), coordinate2ds(coordinate2dIndex + 1))
                        polyline2d.AddVertexAt(i, point2d, 0R, 0R, 0R)
                        coordinate2dIndex += 2
                    Next

                    ' Create a new layer.
                    layer = m_editor.LayerManager.CreateLayer(name)

                    ' Assign the new layer to the polyline.
                    polyline2d.Layer = name

                Catch ex As Exception
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.Create2dPolyline", "Unable to create polyline '" & name & "' - Reason: " & ex.Message)
                    polyline2d = Nothing
                Finally
                    m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Create2dPolyline")
                End Try
            End If
        End If

        Return polyline2d
    End Function

    ''' <summary>
    ''' Scans model space in order and returns the first 3D polyline on the named layer, or Nothing
    ''' if none is found.
    ''' </summary>
    Private Function Get3dPolyline(name As String) As ACADC.Acad3DPolyline
        Dim polyline3d As ACADC.Acad3DPolyline = Nothing

        For Each objectData As ACADC.AcadEntity In m_editor.Document.ModelSpace
            If TypeOf objectData Is ACADC.Acad3DPolyline Then
                polyline3d = CType(objectData, ACADC.Acad3DPolyline)
                If polyline3d.Layer = name Then
                    m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Get3dPolyline")
                    Exit For
                End If
                ' Reset for each 3D polyline that doesn't match so a miss after the loop returns
                ' Nothing, not the last polyline seen.
                polyline3d = Nothing
            End If
        Next

        Return polyline3d
    End Function

    ''' <summary>
    ''' Adds a 3D polyline from x, y, z triples to model space on the named layer; 9 values give 3
    ''' vertices. Returns Nothing for null or empty input or on failure.
    ''' </summary>
    Public Function Create3dPolyline(name As String, coordinate3ds As Double()) As ACAD.Common.Acad3DPolyline
        Dim polyline3d As ACAD.Common.Acad3DPolyline = Nothing

        If coordinate3ds IsNot Nothing Then
            Dim nPts As Integer = coordinate3ds.Length / 3
            If nPts > 0 Then
                ' The layer is created before the polyline so assigning it by name afterwards
                ' finds an existing layer.
                Try
                    ' Create a new layer, if needed
                    Dim iLayer As ACAD.Common.AcadLayer = m_editor.LayerManager.CreateLayer(name)

                    ' AddCustomObject doesn't work with a 3dPoly
                    polyline3d = m_editor.Document.ModelSpace.Add3DPoly(coordinate3ds)

                    ' Assign layer
                    polyline3d.Layer = name
                Catch ex As Exception
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.Create3dPolyline", "Unable to create polyline '" & name & "' - Reason: " & ex.Message)
                    polyline3d = Nothing
                Finally
                    m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Create3dPolyline")
                End Try
            End If
        End If

        Return polyline3d
    End Function

    ''' <summary>
    ''' Deletes only the first 3D polyline found on the layer; others on the same layer stay. Errors
    ''' are logged, not thrown.
    ''' </summary>
    Private Sub Delete3dPolyline(name As String)
        Dim polyline3d As ACADC.Acad3DPolyline = Nothing

        Try
            polyline3d = Get3dPolyline(name)
            If polyline3d IsNot Nothing Then
                polyline3d.Delete()
            End If
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.Delete3dPolyline", "Unable to delete polyline '" & name & "' - Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the database polyline behind a COM lightweight polyline by opening it for read in a
    ''' transaction; returns Nothing if the object isn't a Polyline or opening fails.
    ''' </summary>
    Private Function ConvertToPolyline(inputPolyline As ACADC.AcadLWPolyline) As AUTO.Polyline
        Dim outputPolyline As AUTO.Polyline = Nothing

        If inputPolyline IsNot Nothing Then
            Dim tr As AUTO.Transaction = Main.DocumentTransactionManager.StartTransaction()
            Try
                ' FromAcadObject maps the COM object to its ObjectId so the transaction can open
                ' it.
                Dim dbo As AUTO.DBObject = tr.GetObject(AUTO.DBObject.FromAcadObject(inputPolyline), AUTO.OpenMode.ForRead)

                If TypeOf dbo Is AUTO.Polyline Then
                    outputPolyline = CType(dbo, AUTO.Polyline)
                End If

                tr.Commit()
                tr.Dispose()
            Catch ex As Exception
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.ConvertToPolyline", ex.Message)
                tr.Abort()
                outputPolyline = Nothing
            Finally
                tr.Dispose()
            End Try
        End If

        Return outputPolyline
    End Function

    ''' <summary>
    ''' Prompts the user to pick one entity. Returns -1 if the prompt throws, 1 if any entity was
    ''' picked and 0 otherwise; selectedPolyline is set only when the picked entity's type fits, so
    ''' a status of 1 can still come with Nothing.
    ''' </summary>
    Public Function GetSelectedPolyline(selectBreakline As Boolean, ByRef selectedPolyline As ACADC.AcadEntity) As Integer
        selectedPolyline = Nothing
        Dim status As Integer = 0
        Dim obj As Object = Nothing
        Dim pickedPoint As Object = Nothing

        Try
            m_editor.Document.Utility.GetEntity(obj, pickedPoint, "Select a polyline: ")
        Catch ex As Exception
            ' A thrown prompt, such as one the user cancels, leaves obj as Nothing, so -1 is what
            ' the caller sees.
            status = -1
        End Try

        If obj IsNot Nothing Then
            status = 1

            If selectBreakline Then
                ' Check if selected polyline is a breakline
                If TypeOf obj Is AeccSection Then
                    selectedPolyline = CType(obj, ACADC.AcadEntity)
                End If
            Else
                If TypeOf obj Is ACADC.AcadLWPolyline Then
                    selectedPolyline = CType(obj, ACADC.AcadEntity)
                End If
            End If
        End If

        Return status
    End Function

    ''' <summary>
    ''' Reads the document's current pick-first selection without prompting. Returns the number of
    ''' selected objects, or -1 on error, and opens the object only when exactly one is selected.
    ''' </summary>
    Public Function GetSelectedPolyline(ByRef selectedPolyline As AUTO.Polyline) As Integer
        selectedPolyline = Nothing
        Dim status As Integer = 0
        Dim promptResults As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Nothing

        Try
            promptResults = Main.DocumentEditor.SelectImplied()

            If promptResults IsNot Nothing Then
                If promptResults.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                    ' With 3 objects pre-selected the status is 3 and the block below is skipped,
                    ' so selectedPolyline stays Nothing.
                    status = promptResults.Value.Count
                End If
            End If
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.GetSelectedPolyline", ex.Message)
            MessageBox.Show(ex.Message, Editor.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            status = -1
        End Try

        If status = 1 Then
            Dim tr As AUTO.Transaction = Main.DocumentTransactionManager.StartTransaction()
            Try
                Dim ids As AUTO.ObjectId() = promptResults.Value.GetObjectIds()
                ' Opened read-only; if the single object isn't a Polyline the status stays 1 but
                ' selectedPolyline is Nothing.
                Dim dbo As AUTO.DBObject = tr.GetObject(ids(0), AUTO.OpenMode.ForRead)

                If TypeOf dbo Is AUTO.Polyline Then
                    selectedPolyline = CType(dbo, AUTO.Polyline)
                End If

                tr.Commit()
                tr.Dispose()
            Catch ex As Exception
                tr.Abort()
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eAeccEventMessageError, "ManagerPolyline.GetSelectedPolyline", ex.Message)
                MessageBox.Show(ex.Message, Editor.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                selectedPolyline = Nothing
                status = -1
            Finally
                tr.Dispose()
            End Try
        End If

        Return status
    End Function

    ''' <summary>
    ''' Returns a new polyline holding the input's vertices minus any vertex that matches the one
    ''' just before it after rounding to two decimals. Only vertex positions are copied: bulges and
    ''' widths are zero in the result.
    ''' </summary>
    Public Function RemoveDuplicateVertices(pl As AUTO.Polyline) As AUTO.Polyline
        Dim fixedPolyline As New AUTO.Polyline()
        Dim pointList As New List(Of AUTOG.Point2d)
        Dim vertices As New List(Of AUTOG.Point2d)

        Dim x1 As Double = 0
        Dim y1 As Double = 0

        Dim x2 As Double = 0
        Dim y2 As Double = 0

        Dim coordinates As Double() = Nothing

        Try
            If pl IsNot Nothing Then
                ' Get vertices collection directly from polyline
                Dim numberOfVertices As Integer = pl.NumberOfVertices

                If numberOfVertices > 0 Then
                    For i As Integer = 0 To numberOfVertices - 1
                        pointList.Add(pl.GetPoint2dAt(i))
                    Next
                End If
            End If


            ' Each vertex is compared with the previous input vertex, not the last one kept, and
            ' the first vertex is always kept. A null input gives an empty polyline.
            For i As Integer = 0 To pointList.Count - 1
                ' Math.Round with two digits: (1.004, 2.0) and (1.001, 2.0) both round to (1.00,
                ' 2.00), so the second vertex is dropped, while the kept vertex keeps its
                ' unrounded coordinates.
                x1 = Math.Round(pointList(i).X, 2)
                y1 = Math.Round(pointList(i).Y, 2)
                If i = 0 Then
                    vertices.Add(pointList(i))
                Else
                    x2 = Math.Round(pointList(i - 1).X, 2)
                    y2 = Math.Round(pointList(i - 1).Y, 2)

                    ' Only adjacent repeats are removed; a path A, B, A keeps all three vertices.
                    If x1 = x2 And y1 = y2 Then
                    Else
                        vertices.Add(pointList(i))
                    End If

                End If

            Next

            For j As Integer = 0 To vertices.Count - 1
                fixedPolyline.AddVertexAt(fixedPolyline.NumberOfVertices, vertices(j), 0.0, 0.0, 0.0)
            Next
            Return fixedPolyline

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            ' On any error the caller gets back the original polyline unchanged.
            Return pl
        End Try
    End Function

End Class
