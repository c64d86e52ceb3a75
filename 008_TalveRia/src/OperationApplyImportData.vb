' Applies imported station data to Civil 3D TIN surfaces. Each imported point carries a station,
' offset, elevation and surface name. The points of one station that belong to one surface become
' a 3D polyline that replaces that station's breakline on the surface. Execute handles every
' surface the points name: it creates the missing ones with styles the user picks, and adds only
' those new surfaces to the alignment's first sample line group before sections are created.
' ExecuteEx puts all points into the one surface named by the editor's ImportSurfaceName. Both
' read the alignment chosen in the edit form's combo box and the editor's ImportData dictionary,
' which is keyed by a Double.
Imports System.Windows.Forms
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Runs as an operation through OperationBase, whose m_editor supplies the surfaces, styles,
''' alignment and managers used here; m_name labels log entries and error boxes.
''' </summary>
Public Class OperationApplyImportData
    Inherits OperationBase

    Sub New(sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Apply Import Data" 'operation name
    End Sub

    ''' <summary>
    ''' Works in three passes: normalize and collect surface names, create the surfaces the drawing
    ''' lacks, then build breaklines per surface and station. The first pass must run before the
    ''' third, because the breakline pass matches points by comparing their rewritten SurfaceName to
    ''' the collected name.
    ''' </summary>
    Public Overrides Sub Execute()
        Dim oProgress As New ProgressMeter
        Dim surfaceStyle As String = String.Empty
        Dim sectionStyle As String = String.Empty
        Dim acadAlignment As AeccAlignment = m_editor.GetAlignment(m_editor.EditForm.ComboBoxAlignment.Text)
        Dim foundSurface As Boolean = False
        Dim importDictionary As IDictionary(Of Double, StationData) = m_editor.ImportData
        Dim importedSurfaceNames As IList(Of String) = New List(Of String)

        Dim newSurfacesNotFound As IList(Of String) = New List(Of String)

        oProgress.Start("Importing data...")

        'First, format the surface names. This could have not been done in the loop below. Added it here for a quick fix.
        For Each dataAtStation As StationData In importDictionary.Values
            For Each dPoint As StationDataPoint In dataAtStation.StationDataPoints
                If Not importedSurfaceNames.Contains(dPoint.SurfaceName) Then
                    If Not dPoint.SurfaceName.Contains("-Section Based") Then
                        ' Rewrites SurfaceName on the point object held in ImportData, so the
                        ' breakline pass later compares against the formatted name; names already
                        ' containing '-Section Based' are left unchanged.
                        dPoint.SurfaceName = UtilitySectionSurface.FormatSectionBasedSurfaceName(dPoint.SurfaceName)
                    End If
                    ' Checked again after formatting: two points with the raw name Ground both
                    ' miss the raw-name check above, both get formatted, and only the first
                    ' formatted name is added.
                    If Not importedSurfaceNames.Contains(dPoint.SurfaceName) Then
                        importedSurfaceNames.Add(dPoint.SurfaceName)
                    End If
                End If
            Next
        Next

        'Now, find the surfaces need to be created.
        For Each strSurfaceName As String In importedSurfaceNames
            Dim foundSurfce As Boolean = False

            If Not strSurfaceName.Contains("-Section Based") Then
                strSurfaceName = UtilitySectionSurface.FormatSectionBasedSurfaceName(strSurfaceName)
            End If

            ' Exact name match against every TIN surface in the drawing; only names with no match
            ' are queued for creation.
            For Each acadSurface As AeccTinSurface In m_editor.Surfaces
                If acadSurface.Name = strSurfaceName Then
                    foundSurfce = True
                    Exit For
                End If
            Next

            If Not foundSurfce Then
                newSurfacesNotFound.Add(strSurfaceName)
            End If
        Next

        'If there are surfaces that do not exist, ask user which surface style/section style to use for all new surfaces to be created.
        If newSurfacesNotFound.Count > 0 Then
            ' The dialog is shown once, and the chosen styles apply to every missing surface.
            Dim formImportNewSurface As New FormImportNewSurface
            formImportNewSurface.SurfaceStyles = m_editor.SurfaceStyles
            formImportNewSurface.SectionStyles = m_editor.SectionStyles
            formImportNewSurface.StartPosition = FormStartPosition.CenterParent

            ' On cancel nothing is created and sectionStyle stays empty; the missing names then
            ' find no surface in the breakline pass and are skipped there.
            If formImportNewSurface.ShowDialog() = DialogResult.OK Then
                surfaceStyle = formImportNewSurface.SurfaceStyle
                sectionStyle = formImportNewSurface.SectionStyle

                For Each strAbsentSurfaces In newSurfacesNotFound
                    Dim abResultSurface As AeccTinSurface = Nothing
                    Dim acadSurfaces As AeccSurfaces
                    Dim createData As AeccTinCreationData = New AeccTinCreationDataClass
                    Dim strLayerName As String = Nothing
                    Dim surfaceName As String = strAbsentSurfaces
                    Dim strDescription As String = Nothing

                    ' New surfaces go on the drawing's configured TIN surface layer, whereas
                    ' ExecuteEx uses layer 0.
                    createData.BaseLayer = m_editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
                    createData.Layer = m_editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
                    createData.Description = String.Empty
                    createData.Name = surfaceName
                    createData.Style = surfaceStyle

                    acadSurfaces = m_editor.Surfaces
                    acadSurfaces.AddTinSurface(createData)
                Next
            End If
        End If

        Try
            Dim dPosX As Double = 0
            Dim dPosY As Double = 0
            Dim dCoords() As Double = Nothing
            Dim iCoordIndex As Integer = 0
            Dim prevSurfaceName As String = String.Empty
            Dim polylineList As New List(Of Autodesk.AutoCAD.Interop.Common.Acad3DPolyline)
            oProgress.SetLimit(importedSurfaceNames.Count)

            For Each surfaceName As String In importedSurfaceNames
                prevSurfaceName = surfaceName
                'Match the surface name to get all tin objects
                Dim abResultSurface As AeccTinSurface = Nothing
                For Each surface As AeccTinSurface In m_editor.Surfaces
                    If surface.Name = surfaceName Then
                        abResultSurface = surface
                        Exit For
                    End If
                Next
                ' A name with no surface in the drawing, such as one whose creation was cancelled,
                ' is skipped entirely, including boundary and sampling.
                If abResultSurface Is Nothing Then Continue For


                ' The limit is set again to the station count for each surface, since every
                ' station is visited once per surface.
                oProgress.SetLimit(importDictionary.Count)
                For Each station As StationData In importDictionary.Values
                    oProgress.MeterProgress()
                    iCoordIndex = 0
                    ' Sized for all points at the station, then trimmed by the ReDim Preserve
                    ' below to the points that matched; e.g. 5 points with 2 on this surface give
                    ' 15 slots, trimmed to 6.
                    ReDim dCoords(0 To station.StationDataPoints.Count * 3 - 1)
                    Dim poly As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline
                    Dim strStationName As String
                    Dim counter As Integer = 0

                    For Each dataPoint As StationDataPoint In station.StationDataPoints
                        ' Only points whose formatted name equals the current surface contribute,
                        ' which relies on the rewrite in the first pass.
                        If prevSurfaceName = dataPoint.SurfaceName Then
                            prevSurfaceName = dataPoint.SurfaceName
                            dPosX = 0
                            dPosY = 0
                            ' PointLocation converts station and offset along the alignment into
                            ' plan X and Y, returned through the ByRef arguments; the elevation
                            ' comes straight from the point, and each point fills one X, Y, Z
                            ' triplet.
                            acadAlignment.PointLocation(station.Station, dataPoint.Offset, dPosX, dPosY)
                            dCoords(iCoordIndex) = dPosX
                            dCoords(iCoordIndex + 1) = dPosY
                            dCoords(iCoordIndex + 2) = dataPoint.Elevation
                            iCoordIndex += 3
                            counter += 1
                        End If
                    Next

                    ReDim Preserve dCoords(0 To counter * 3 - 1)
                    strStationName = UtilitySectionSurface.FormatStationName(station.Station)
                    ' The breakline name combines station and surface name, giving one breakline
                    ' per station on each surface.
                    Dim strBreaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(strStationName, abResultSurface.Name)
                    poly = m_editor.PolylineManager.Create3dPolyline(abResultSurface.Name, dCoords, "")
                    If abResultSurface IsNot Nothing AndAlso poly IsNot Nothing Then
                        ' Removing the breakline of the same name before adding it makes a
                        ' re-imported station replace its breakline instead of gaining a second
                        ' one.
                        m_editor.SurfaceBreaklineManager.RemoveSurfaceBreakline(abResultSurface, strBreaklineName, False)
                        m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(abResultSurface, strBreaklineName, poly, False)
                    End If
                Next

                ' The boundary is updated once per surface, after all of its station breaklines
                ' are in place.
                m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(abResultSurface, True)

                ' Falls back to the first section style when no style matches the chosen name, for
                ' instance when the dialog was not shown and sectionStyle is empty.
                Dim abSectionStyle As AeccSectionStyle = m_editor.SectionStyles.Item(0)

                For Each sectionStyleIn As AeccSectionStyle In m_editor.SectionStyles
                    If sectionStyleIn.Name = sectionStyle Then
                        abSectionStyle = sectionStyleIn

                        Exit For
                    End If
                Next

                Dim abSampleSurface As AeccSampledSurface = Nothing
                Dim iSampleSurfaceIndex As Integer = 0
                ' Only the alignment's first sample line group receives the new sampled surfaces.
                Dim abSampleLinesGroup As AeccSampleLineGroup = acadAlignment.SampleLineGroups.Item(0)
                Dim abSampleLines As AeccSampleLines = abSampleLinesGroup.SampleLines

                'find surfaces that have no surfaces in the sampled objects and add them
                If newSurfacesNotFound.Contains(abResultSurface.Name) Then
                    abSampleSurface = abSampleLinesGroup.SampledSurfaces.Add(abResultSurface, abSectionStyle)
                    abSampleSurface.Sample = True
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfo, m_name, 1 & " - Add surface '" & abResultSurface.Name & "' to the sampled resources")

                    m_editor.PerformanceTracker.CheckTimer("OperationMakeSectionSurfaces.Execute - Setting new surfaces as sampled sources")

                    ' Sections are regenerated after each new sampled surface is added.
                    abSampleLinesGroup.CreateSectionsAtSampleLines()
                End If
            Next


        Catch ex As System.Exception
            ' Any exception stops the remaining surfaces and is reported in a message box; because
            ' it is caught, the progress meter below is still stopped.
            MessageBox.Show(ex.Message, m_name, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try

        oProgress.Stop()
        oProgress.Dispose()

    End Sub

    ''' <summary>
    ''' Imports all points into a single surface named by ImportSurfaceName, ignoring each point's
    ''' own surface name when building breaklines, and rebuilds the surface after every station.
    ''' </summary>
    Public Sub ExecuteEx()
        Dim oProgress As New ProgressMeter
        Dim surfaceStyle As String = String.Empty  'This is the surface style name that will be used
        Dim sectionStyle As String = String.Empty
        Dim abSurface As AeccTinSurface = Nothing
        Dim acadAlignment As AeccAlignment = m_editor.GetAlignment(m_editor.EditForm.ComboBoxAlignment.Text)
        Dim foundSurface As Boolean = False
        Dim importDictionary As IDictionary(Of Double, StationData) = m_editor.ImportData
        Dim importedSurfaceNames As IList(Of String) = New List(Of String)
        Dim assignedStrs As New Dictionary(Of String, IList(Of StationData))

        oProgress.Start("Importing surface data...")

        'Collect the surface names.
        For Each dataAtStation As StationData In importDictionary.Values
            For Each dPoint As StationDataPoint In dataAtStation.StationDataPoints
                If Not importedSurfaceNames.Contains(dPoint.SurfaceName) Then
                    importedSurfaceNames.Add(dPoint.SurfaceName)
                End If
            Next
        Next

        'find the surface in the dictionary. Create it if it is not there
        For Each acadSurface As AeccSurface In m_editor.Surfaces
            ' Compares both the unformatted and the formatted ImportSurfaceName, since a surface
            ' created below gets the formatted name.
            If acadSurface.Name = m_editor.ImportSurfaceName OrElse acadSurface.Name = UtilitySectionSurface.FormatSectionBasedSurfaceName(m_editor.ImportSurfaceName) Then
                foundSurface = True
                Exit For
            End If
        Next

        'Nothing was found so's ask about the surface style to apply to the new surface
        If Not foundSurface Then
            Dim formImportNewSurface As New FormImportNewSurface
            formImportNewSurface.SurfaceStyles = m_editor.SurfaceStyles
            formImportNewSurface.SectionStyles = m_editor.SectionStyles
            formImportNewSurface.StartPosition = FormStartPosition.CenterParent
            ' On cancel no surface is created and abSurface stays Nothing; the lookup in the
            ' station loop then finds nothing and Exit Try skips breaklines and sampling.
            If formImportNewSurface.ShowDialog() = DialogResult.OK Then
                surfaceStyle = formImportNewSurface.SurfaceStyle
                sectionStyle = formImportNewSurface.SectionStyle
                Dim acadSurfaces As AeccSurfaces
                Dim abResultSurface As AeccTinSurface = Nothing
                Dim createData As AeccTinCreationData = New AeccTinCreationDataClass
                Dim strLayerName As String = Nothing
                Dim surfaceName As String = Nothing
                Dim strDescription As String = Nothing

                surfaceName = m_editor.ImportSurfaceName

                ' The name is formatted unless it already carries the suffix, so it matches one of
                ' the two names the search above accepts.
                If Not m_editor.ImportSurfaceName.Contains("-Section Based") Then
                    surfaceName = UtilitySectionSurface.FormatSectionBasedSurfaceName(m_editor.ImportSurfaceName)
                End If

                createData.BaseLayer = "0"
                createData.Layer = "0"
                createData.Description = String.Empty
                createData.Name = surfaceName
                createData.Style = surfaceStyle

                acadSurfaces = m_editor.Surfaces
                ' Keeping the returned surface lets the station loop skip its drawing search.
                abSurface = acadSurfaces.AddTinSurface(createData)
            End If
        End If

        Try
            Dim dPosX As Double = 0
            Dim dPosY As Double = 0
            Dim dCoords() As Double = Nothing
            Dim iCoordIndex As Integer = 0
            Dim strImportSurfaceName As String = String.Empty
            Dim polylineList As New List(Of Autodesk.AutoCAD.Interop.Common.Acad3DPolyline)

            oProgress.SetLimit(importDictionary.Count)
            For Each station As StationData In importDictionary.Values
                oProgress.MeterProgress()
                iCoordIndex = 0
                ' Sized exactly, since every point at the station is used: n points give 3n values
                ' as X, Y, Z triplets.
                ReDim dCoords(0 To station.StationDataPoints.Count * 3 - 1)
                Dim poly As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline
                Dim strStationName As String

                For Each dataPoint As StationDataPoint In station.StationDataPoints
                    strImportSurfaceName = dataPoint.SurfaceName
                    dPosX = 0
                    dPosY = 0
                    acadAlignment.PointLocation(station.Station, dataPoint.Offset, dPosX, dPosY)
                    dCoords(iCoordIndex) = dPosX
                    dCoords(iCoordIndex + 1) = dPosY
                    dCoords(iCoordIndex + 2) = dataPoint.Elevation
                    iCoordIndex += 3

                Next

                Dim acadSurface As AeccTinSurface = Nothing
                ' When the surface already existed, it is looked up at the first station and
                ' reused for the rest.
                If abSurface Is Nothing Then

                    'look up the surface in the drawing
                    For Each tinSurface As AeccTinSurface In m_editor.Surfaces
                        If tinSurface.Name = m_editor.ImportSurfaceName OrElse tinSurface.Name = UtilitySectionSurface.FormatSectionBasedSurfaceName(m_editor.ImportSurfaceName) Then
                            abSurface = tinSurface
                            Exit For
                        End If
                    Next

                End If
                ' Exit Try leaves the whole Try, so when the surface can't be found no station is
                ' processed and sampling is skipped.
                If abSurface Is Nothing Then Exit Try
                strStationName = UtilitySectionSurface.FormatStationName(station.Station)
                'Create the breakline
                Dim strBreaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(strStationName, abSurface.Name)
                poly = m_editor.PolylineManager.Create3dPolyline(abSurface.Name, dCoords, "")
                If abSurface IsNot Nothing AndAlso poly IsNot Nothing Then
                    m_editor.SurfaceBreaklineManager.RemoveSurfaceBreakline(abSurface, strBreaklineName, False)
                    m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(abSurface, strBreaklineName, poly, False)
                    ' The surface is rebuilt after each station's breakline replacement, not once
                    ' at the end.
                    abSurface.Rebuild()
                End If
            Next

            Dim abSectionStyle As AeccSectionStyle = m_editor.SectionStyles.Item(0)

            For Each sectionStyleIn As AeccSectionStyle In m_editor.SectionStyles
                If sectionStyleIn.Name = sectionStyle Then
                    abSectionStyle = sectionStyleIn

                    Exit For
                End If
            Next

            Dim abSampleSurface As AeccSampledSurface = Nothing
            Dim iSampleSurfaceIndex As Integer = 0
            Dim abSampleLinesGroup As AeccSampleLineGroup = acadAlignment.SampleLineGroups.Item(0)
            Dim abSampleLines As AeccSampleLines = abSampleLinesGroup.SampleLines

            ' Here the surface is added as a sampled source whether it was just created or already
            ' existed.
            abSampleSurface = abSampleLinesGroup.SampledSurfaces.Add(abSurface, abSectionStyle)
            abSampleSurface.Sample = True
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfo, m_name, 1 & " - Add surface '" & abSurface.Name & "' to the sampled resources")

            m_editor.PerformanceTracker.CheckTimer("OperationMakeSectionSurfaces.Execute - Setting new surfaces as sampled sources")

            abSampleLinesGroup.CreateSectionsAtSampleLines()
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, m_name, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

        End Try
        oProgress.Stop()
        oProgress.Dispose()
    End Sub
End Class
