' Converts each ordinary TIN surface along an alignment into a companion surface built only from
' breaklines sampled at that alignment's sample lines, then swaps the companions in as sampled
' sources. Initialize must be called first to supply the alignment and name prefix that Execute
' relies on. Execute classifies existing surfaces, creates and configures the new ones, and adds a
' breakline per sample line from each source profile. It then deletes the sources' dynamic
' sections while remembering their section style, replaces the sources with the new surfaces in
' the sample line group, and regenerates sections.
Imports System.Windows.Forms
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Interop.Common

Public Class OperationMakeSectionSurfaces
    Inherits OperationBase
    ''' <summary>
    ''' Stores the operation name, which Execute passes as the source label on every logged message.
    ''' </summary>
    Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Make Section Surfaces"
    End Sub
    Public Overrides Function IsBatchOperation() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returns False and leaves the fields untouched when no alignment is given. The prefix is
    ''' trimmed, so it must not be Nothing or Trim throws.
    ''' </summary>
    Public Function Initialize(ByVal align As AeccAlignment, ByVal surfaceNamePrefix As String) As Boolean
        If align Is Nothing Then
            Return False
        End If

        m_align = align
        m_surfaceNamePrefix = surfaceNamePrefix.Trim()

        Return True
    End Function
    ''' <summary>
    ''' The prefix is joined directly to the surface name before formatting, so prefix "P" with
    ''' surface "EG" formats the string "PEG".
    ''' </summary>
    Private Function FormatSectionBasedSurfaceName(ByVal surfaceName As String) As String
        Return UtilitySectionSurface.FormatSectionBasedSurfaceName(m_surfaceNamePrefix & surfaceName)
    End Function
    ''' <summary>
    ''' Returns the first listed name whose formatted form occurs anywhere inside the given name, or
    ''' an empty string when none does. Because it is a substring test, a name built with a prefix
    ''' still matches, and list order decides ties.
    ''' </summary>
    Private Function FindOriginalSurfaceName(ByVal sectionBasedSurfaceName As String, ByVal orgSurfaceNames As List(Of String)) As String

        Dim originalSurfaceName As String = String.Empty
        For Each aSurfaceName In orgSurfaceNames
            If sectionBasedSurfaceName.Contains(UtilitySectionSurface.FormatSectionBasedSurfaceName(aSurfaceName)) Then
                originalSurfaceName = aSurfaceName
                Exit For
            End If
        Next

        Return originalSurfaceName

    End Function
    ''' <summary>
    ''' Uses m_align, so Initialize must have succeeded first; only the alignment's first sample
    ''' line group is read and changed.
    ''' </summary>
    Public Overrides Sub Execute()

        Dim surfaces As AeccSurfaces = m_editor.Surfaces()
        Dim sz As Integer = surfaces.Count()

        Dim orgSurfaces As New List(Of AeccTinSurface)(sz)               ' A list of existing TIN surfaces that are not section based surfaces
        Dim existingSectionBasedSurfaceNames As New List(Of String)(sz)  ' A list of existing section based surface names in the current drawing

        Dim bundledModificationSucceeded As Boolean = True

        ' Non-TIN surfaces are ignored; TIN surfaces whose names already follow the section-based
        ' pattern are only recorded so they are not created again.
        For Each surface In surfaces
            If TypeOf (surface) IsNot AeccTinSurface Then
                Continue For
            End If
            Dim orgTinSurface As AeccTinSurface = surface
            If UtilitySectionSurface.IsSectionBasedSurfaceName(orgTinSurface.Name) = True Then
                existingSectionBasedSurfaceNames.Add(orgTinSurface.Name)
            Else
                orgSurfaces.Add(orgTinSurface)
            End If
        Next

        Dim noDisplaySurfaceStyle As String = Nothing
        ' Picks the first surface style that the surface manager reports as invisible. Any
        ' exception while scanning leaves the style Nothing, which produces the warning below and
        ' leaves sources visible.
        Try
            Dim surfaceStyles As AeccSurfaceStyles = m_editor.SurfaceStyles
            For Each surfaceStyle As AeccSurfaceStyle In surfaceStyles
                If m_editor.SurfaceManager.IsSurfaceStyleVisible(surfaceStyle) = False Then
                    noDisplaySurfaceStyle = surfaceStyle.Name
                    Exit For
                End If
            Next
        Catch ex As System.Exception
        End Try
        If noDisplaySurfaceStyle Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.AECC_EVENT_MSG_WARNING, m_name, "Could not find a 'No Display' surface style. Existing surfaces will remain visible in the drawing.")
        End If

        ' The following lists contain matching items of the source surfaces and their section based surfaces
        Dim fromSurfaceNames As New List(Of String)(sz)
        Dim toSurfaceNames As New List(Of String)(sz)
        Dim fromSurfaces As New List(Of AeccTinSurface)(sz)
        Dim toSurfaces As New List(Of AeccTinSurface)(sz)
        ' Keyed by new surface name; the value is the section style found on that source's first
        ' matching dynamic section, and Nothing until one is found.
        Dim oldSectionBasedSurfaces As New Dictionary(Of String, AeccSectionStyle)(sz)

        Dim newSectionBasedSurface As AeccTinSurface = Nothing
        Dim tinCreationData As AeccTinCreationData = New AeccTinCreationData()

        Dim staName As String = Nothing
        Dim newSectionBasedSurfaceName As String = Nothing
        Dim aBreaklineName As String = Nothing
        Dim aSampleLineGroup As AeccSampleLineGroup = m_align.SampleLineGroups.Item(0)
        Dim aSampleLines As AeccSampleLines = aSampleLineGroup.SampleLines
        Dim modelSpaceSampleLine As AeccSampleLine = Nothing
        Dim alignPnt As Double() = Nothing
        Dim offPnt As Double() = Nothing
        Dim aBreakline As AeccSurfaceBreakline = Nothing
        Dim coord3dArray As Double() = Nothing
        Dim aPolyline As Acad3DPolyline = Nothing
        Dim aSection As AeccSection = Nothing

        ' A source is skipped when its section-based name already exists in the drawing, so
        ' rerunning creates only surfaces that are missing.
        For Each orgTinSurface In orgSurfaces
            newSectionBasedSurfaceName = FormatSectionBasedSurfaceName(orgTinSurface.Name)
            If existingSectionBasedSurfaceNames.Contains(newSectionBasedSurfaceName) = False Then
                ' The new surface takes the drawing's default TIN layer and the source's display
                ' style, not the source's layer.
                tinCreationData.BaseLayer = m_editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
                tinCreationData.Layer = m_editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
                tinCreationData.Description = String.Empty
                tinCreationData.Name = newSectionBasedSurfaceName
                tinCreationData.Style = orgTinSurface.StyleName

                ' The source is hidden only after its replacement exists, and only when an
                ' invisible style was found.
                newSectionBasedSurface = surfaces.AddTinSurface(tinCreationData)

                If (Not (noDisplaySurfaceStyle Is Nothing)) Then
                    orgTinSurface.Style = noDisplaySurfaceStyle
                End If
                ' Definition properties are copied only from surfaces that are not data
                ' references; reference surfaces are instead checked for staleness and a missing
                ' source, with a message box for each problem.
                If Not orgTinSurface.IsReferenceObject Then
                    newSectionBasedSurface.DefinitionProperties.CopyDeletedDependentObjects = orgTinSurface.DefinitionProperties.CopyDeletedDependentObjects
                    newSectionBasedSurface.DefinitionProperties.ExcludeElevationsLessThan = orgTinSurface.DefinitionProperties.ExcludeElevationsLessThan
                    newSectionBasedSurface.DefinitionProperties.LowerElevation = orgTinSurface.DefinitionProperties.LowerElevation
                    newSectionBasedSurface.DefinitionProperties.ExcludeElevationsGreaterThan = orgTinSurface.DefinitionProperties.ExcludeElevationsGreaterThan
                    newSectionBasedSurface.DefinitionProperties.UpperElevation = orgTinSurface.DefinitionProperties.UpperElevation
                    newSectionBasedSurface.DefinitionProperties.UseMaximumTriangleLength = orgTinSurface.DefinitionProperties.UseMaximumTriangleLength
                    newSectionBasedSurface.DefinitionProperties.MaximumTriangleLength = orgTinSurface.DefinitionProperties.MaximumTriangleLength
                    newSectionBasedSurface.DefinitionProperties.ConvertToStandardBreaklines = orgTinSurface.DefinitionProperties.ConvertToStandardBreaklines
                    newSectionBasedSurface.DefinitionProperties.AllowCrossingBreaklines = orgTinSurface.DefinitionProperties.AllowCrossingBreaklines
                    ' ElevationToUse is copied only when the source allows crossing breaklines.
                    If (orgTinSurface.DefinitionProperties.AllowCrossingBreaklines = True) Then
                        newSectionBasedSurface.DefinitionProperties.ElevationToUse = orgTinSurface.DefinitionProperties.ElevationToUse
                    End If
                ElseIf orgTinSurface.IsReferenceObject() Then
                    If orgTinSurface.IsReferenceStale() Then
                        bundledModificationSucceeded = False
                        MessageBox.Show(orgTinSurface.Name & ": This surface is out of date and needs to be Synchronized with its source.", "Make Section Surfaces", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    If orgTinSurface.IsReferenceValid() = False Then
                        bundledModificationSucceeded = False
                        MessageBox.Show(orgTinSurface.Name & ": The source surface cannot be found.", "Make Section Surfaces", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    bundledModificationSucceeded = True
                End If
                If bundledModificationSucceeded = True Then
                    ' These two settings are forced after the copy above, so whatever the source
                    ' used, every new surface copies deleted dependent objects and disallows
                    ' crossing breaklines.
                    newSectionBasedSurface.DefinitionProperties.CopyDeletedDependentObjects = True
                    newSectionBasedSurface.DefinitionProperties.AllowCrossingBreaklines = False

                    ' The four lists are appended together so one index pairs a source name, new
                    ' name, source surface and new surface; the breakline loop below relies on
                    ' this alignment.
                    fromSurfaceNames.Add(orgTinSurface.Name)
                    toSurfaceNames.Add(newSectionBasedSurfaceName)
                    fromSurfaces.Add(orgTinSurface)
                    toSurfaces.Add(newSectionBasedSurface)
                    oldSectionBasedSurfaces.Add(newSectionBasedSurfaceName, Nothing)
                End If
            End If
        Next

        ' An empty list means nothing new was made, so the sampled sources and sections are left
        ' as they are; the message separates "no TIN surfaces" from "all already converted".
        If toSurfaces.Count = 0 Then
            If existingSectionBasedSurfaceNames.Count = 0 Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.AECC_EVENT_MSG_WARNING, m_name, "No section based surface has been created as the current drawing has no available TIN surface.")
            Else
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.AECC_EVENT_MSG_INFORMATION, m_name, "All section based surfaces have already been created from the available TIN surfaces in the current drawing.")
            End If
            Exit Sub
        End If

        m_editor.PerformanceTracker.CheckTimer("OperationMakeSectionSurfaces.Execute - Creating new surfaces")

        Dim numCoord3d As Integer = 0
        Dim breaklineCounter As Integer = 0
        ' For each sample line, vertex 0 and vertex 1 give the two end points used to sample every
        ' source surface along that line.
        For Each modelSpaceSampleLine In aSampleLines
            alignPnt = modelSpaceSampleLine.Vertices.Item(0).Location
            offPnt = modelSpaceSampleLine.Vertices.Item(1).Location
            staName = UtilitySectionSurface.FormatStationName(modelSpaceSampleLine.Station)

            breaklineCounter = 0
            For idx As Integer = 0 To toSurfaces.Count - 1
                newSectionBasedSurfaceName = toSurfaceNames(idx)

                ' Create and populate breaklines, on the XY part, for each section based surface
                coord3dArray = m_editor.PolylineManager.Generate3dCoordinates(fromSurfaces(idx), alignPnt, offPnt, modelSpaceSampleLine.Name)
                aPolyline = m_editor.PolylineManager.Create3dPolyline(newSectionBasedSurfaceName, coord3dArray)

                ' Create breaklines in plan view
                If Not aPolyline Is Nothing Then
                    ' Add the breakline to the TIN surface
                    aBreaklineName = UtilitySectionSurface.FormatSectionBasedBreaklineName(staName, newSectionBasedSurfaceName)
                    breaklineCounter += 1
                    ' The coordinate array holds x, y, z triples, so 12 values give 4 vertices.
                    numCoord3d = CInt(coord3dArray.Length / 3)
                    aBreakline = m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(toSurfaces(idx), aBreaklineName, aPolyline, False)
                End If
            Next

            ' ** Delete the sections of the source surfaces on the sample line.
            ' This is completed as an additional task on the loop for generating sections
            For Each aSection In modelSpaceSampleLine.Sections
                Try
                    ' Ensure this is not a static section
                    If m_editor.SectionManager.IsSectionDynamic(aSection) Then
                        ' staName is reused here to hold the source surface name that a section
                        ' belongs to; it stays empty for sections of surfaces this run did not
                        ' convert.
                        staName = String.Empty
                        Dim isSectionBasedSurface As Boolean = UtilitySectionSurface.IsSectionBasedSurfaceName(aSection.Surface.Name)
                        ' A section of an existing section-based surface is mapped back to its
                        ' source by name, while a section of a source is used directly.
                        If isSectionBasedSurface Then
                            staName = FindOriginalSurfaceName(aSection.Surface.Name, fromSurfaceNames)
                        Else
                            ' Check if the section's surface is a selected surface that will be used to created a section based sruface
                            If fromSurfaceNames.Contains(aSection.Surface.Name) Then
                                staName = aSection.Surface.Name
                            End If
                        End If
                        If staName.Length > 0 Then
                            newSectionBasedSurfaceName = FormatSectionBasedSurfaceName(staName)
                            ' Only the first style seen for each new surface is kept, so later
                            ' sections of the same surface cannot overwrite it.
                            If (oldSectionBasedSurfaces.ContainsKey(newSectionBasedSurfaceName) AndAlso oldSectionBasedSurfaces(newSectionBasedSurfaceName) Is Nothing) Then
                                oldSectionBasedSurfaces(newSectionBasedSurfaceName) = aSection.Style
                            End If

                            ' Only sections cut from source surfaces are deleted; sections of
                            ' section-based surfaces stay and serve only as a style source.
                            If Not isSectionBasedSurface Then
                                aSection.Delete()
                            End If
                        End If
                    End If
                Catch ex As System.Exception
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.AECC_EVENT_MSG_ERROR, m_name, ex.Message)
                End Try
            Next
        Next

        m_editor.PerformanceTracker.CheckTimer("OperationMakeSectionSurfaces.Execute - Adding new breaklines and deleting old sections")

        ' Remove selected surfaces from sampled sources
        Dim aSurface As AeccSurface = Nothing
        Dim numberRemoved As Integer = 0
        If aSampleLineGroup.SampledSurfaces.Count > 0 Then
            ' Walking from the last index down keeps the lower indices valid after each Remove.
            For i As Integer = aSampleLineGroup.SampledSurfaces.Count - 1 To 0 Step -1
                Try
                    ' An entry whose Surface cannot be read is logged and skipped, not removed.
                    aSurface = aSampleLineGroup.SampledSurfaces.Item(i).Surface
                Catch ex As System.Exception
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.AECC_EVENT_MSG_INFORMATION, m_name, "Item " & i & " from the sampled resources is not a surface.")
                    aSurface = Nothing
                End Try
                If (Not (aSurface Is Nothing)) Then
                    If (fromSurfaceNames.Contains(aSurface.Name)) Then
                        aSampleLineGroup.SampledSurfaces.Remove(i)
                        numberRemoved += 1
                        m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.AECC_EVENT_MSG_INFORMATION, m_name, numberRemoved & " - Remove surface '" & aSurface.Name & "' from the sampled resources")
                    End If
                End If
            Next
        End If

        ' Add newly made surfaces back to sample line surfaces
        Dim aSectionStyle As AeccSectionStyle = m_editor.SectionStyles(0)
        Dim aSurfaceStyle As AeccSectionStyle = Nothing
        Dim aSampledSurface As AeccSampledSurface = Nothing
        Dim aTinSurface As AeccTinSurface = Nothing
        Dim numSampledSource As Integer = 0
        For i As Integer = 0 To toSurfaces.Count - 1
            aTinSurface = toSurfaces(i)
            ' aSurfaceStyle is only assigned when the key exists and is not cleared between
            ' iterations, so a surface without an entry keeps the style chosen for the previous
            ' surface.
            If (oldSectionBasedSurfaces.ContainsKey(aTinSurface.Name)) Then
                aSurfaceStyle = oldSectionBasedSurfaces(aTinSurface.Name)
            End If

            If aSurfaceStyle Is Nothing Then
                aSurfaceStyle = aSectionStyle
            End If

            ' Each new surface is added as a sampled source with sampling switched on, so the
            ' regeneration below produces sections for it.
            aSampledSurface = aSampleLineGroup.SampledSurfaces.Add(aTinSurface, aSurfaceStyle)
            aSampledSurface.Sample = True
            numSampledSource += 1
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.AECC_EVENT_MSG_INFORMATION, m_name, numSampledSource & " - Add surface '" & aTinSurface.Name & "' to the sampled resources")
        Next

        ' Update the boundaries of all section based surfaces
        For Each aItem As AeccSurface In m_editor.Surfaces
            ' The test is a case-insensitive substring match on every surface in the drawing, so
            ' boundaries are updated for section-based surfaces from earlier runs too.
            If aItem.Name.ToLower.Contains("-section based") Then
                m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(aItem, True)
            End If
        Next

        m_editor.PerformanceTracker.CheckTimer("OperationMakeSectionSurfaces.Execute - Setting new surfaces as sampled sources")

        ' Runs last, after the sampled surface list is final, so sections are generated from the
        ' new surfaces rather than from the removed sources.
        aSampleLineGroup.CreateSectionsAtSampleLines()
        m_editor.PerformanceTracker.CheckTimer("OperationMakeSectionSurfaces.Execute - Generating new sections of new surfaces")

    End Sub
    ''' <summary>
    ''' Set by Initialize; Execute reads its sample line groups.
    ''' </summary>
    Private m_align As AeccAlignment = Nothing
    ''' <summary>
    ''' Trimmed prefix placed before each source name when building new surface names; empty until
    ''' Initialize runs.
    ''' </summary>
    Private m_surfaceNamePrefix As String = String.Empty
End Class
