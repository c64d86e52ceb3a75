' Builds a new TIN surface for each chosen source TIN surface from breaklines sampled along an
' alignment's sample lines, then moves a sample line group from the sources onto the new surfaces.
' Initialize stores the alignment, naming and style options and an optional progress callback, and
' Execute relies on those fields, so Initialize must succeed first. Execute collects the sources,
' creates the new surfaces and copies definition settings, and adds one breakline per sample line
' and new surface. It then deletes the sources' sections while remembering their section styles
' and swaps the sampled surfaces. Finally it creates and updates sections.
Imports TalveRia.UtilitySectionSurface
Imports System.Windows.Media
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AECC.Interop.Base
Imports Autodesk.AECC.Interop.BaseArx

Public Class OperationMakeSectionSurfaces
	Inherits OperationBase

    ''' <summary>
    ''' Alignment whose sample line groups are searched; Initialize refuses Nothing, so Execute can
    ''' use it without a check.
    ''' </summary>
    Private m_align As AeccAlignment = Nothing
    Private m_surfaceNamePrefix As String = String.Empty
    Private m_surfaceNameSuffix As String = String.Empty
    ''' <summary>
    ''' Exact source surface names to use. Each entry's position also selects the matching entry in
    ''' m_styleNames and m_sectionstyleNames.
    ''' </summary>
    Private m_surfaceNames As List(Of String)
    Private m_styleNames As List(Of String)
    Private m_sectionstyleNames As List(Of String)
    ''' <summary>
    ''' Style applied to the source surfaces after their new surface is created. An empty value asks
    ''' Execute to pick a style that the surface manager reports as not visible.
    ''' </summary>
    Private m_styleName As String = String.Empty
    Private m_samplelinegroupName As String = String.Empty
    ''' <summary>
    ''' Optional, so progress reporting is skipped entirely when no callback was given.
    ''' </summary>
    Private m_updateMessage As ProgressDelegate = Nothing
    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.new(sectionSurfaceEditor)
        Me.m_name = "Make Section Surfaces"
    End Sub
    Public Overrides Function IsBatchOperation() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returns False without storing anything when align is Nothing. An empty or missing (Nothing) surfaceNames list
    ''' means every TIN surface without a section-based name is used. styleNames and
    ''' sectionstyleNames are matched to surfaceNames by index. An empty styleName picks the first
    ''' surface style the surface manager reports as not visible. The marker "!! do not adjust style
    ''' !!" leaves the originals' style unchanged.
    ''' </summary>
    Public Function Initialize(ByRef progressDelegate As ProgressDelegate, ByVal align As AeccAlignment, ByVal surfaceNamePrefix As String, ByVal surfaceNameSuffix As String, ByVal surfaceNames As List(Of String), ByVal styleNames As List(Of String), ByVal sectionstyleNames As List(Of String), ByVal styleName As String, ByVal samplelinegroupName As String) As Boolean
        If align Is Nothing Then
            Return False
        End If
        Me.m_align = align
        Me.m_surfaceNamePrefix = surfaceNamePrefix
        Me.m_surfaceNameSuffix = surfaceNameSuffix
        ' Replacing Nothing with an empty list lets Execute call Count and IndexOf without null
        ' checks. The two style lists stay as given and are checked before use.
        Me.m_surfaceNames = If(surfaceNames, New List(Of String))
        Me.m_styleNames = styleNames
        Me.m_sectionstyleNames = sectionstyleNames
        Me.m_styleName = styleName
        Me.m_samplelinegroupName = samplelinegroupName

        Me.m_updateMessage = progressDelegate
        Return True
    End Function
    ''' <summary>
    ''' Lets Execute report progress unconditionally, because it silently does nothing when
    ''' Initialize received no delegate.
    ''' </summary>
    Private Sub ProgressMessage(ByRef bShow As Boolean, ByRef sMsg As String)
        If Me.m_updateMessage Is Nothing Then
            Return
        End If

        Me.m_updateMessage.Invoke(bShow, sMsg)
    End Sub
    ''' <summary>
    ''' The prefix is joined to the surface name before the shared formatting, so the name produced
    ''' depends on m_surfaceNamePrefix.
    ''' </summary>
    Private Function FormatSectionBasedSurfaceName(ByVal surfaceName As String) As String
        Return UtilitySectionSurface.FormatSectionBasedSurfaceName(m_surfaceNamePrefix + surfaceName)
    End Function

    ''' <summary>
    ''' Returns the first source name, in list order, whose formatted name occurs anywhere inside
    ''' the given name, or an empty string when none does. Being a substring test, extra text around
    ''' the formatted part does not prevent a match.
    ''' </summary>
    Private Function FindOriginalSurfaceName(ByVal sectionBasedSurfaceName As String, ByVal orgSurfaceNames As List(Of String)) As String
        Dim originalSurfaceName As String = String.Empty
        For Each surfaceName As String In orgSurfaceNames
            If sectionBasedSurfaceName.Contains(UtilitySectionSurface.FormatSectionBasedSurfaceName(surfaceName)) Then
                originalSurfaceName = surfaceName
                Exit For
            End If
        Next
        Return originalSurfaceName
    End Function
    Public Overrides Sub Execute()
        Dim surfaces As AeccSurfaces = Me.m_editor.Surfaces
        Dim surfacesCount As Integer = surfaces.Count
        Dim sourceTinSurfaces As List(Of Autodesk.AECC.Interop.Land.AeccTinSurface) = New List(Of AeccTinSurface)(surfacesCount)
        Dim sectionBasedSurfaceNames As List(Of String) = New List(Of String)(surfacesCount)
        Dim surface As AeccSurface = Nothing
        Dim tinSurface As AeccTinSurface = Nothing
        ProgressMessage(True, "collecting surface information")
        ' Non-TIN surfaces are ignored. A name that already looks section-based is remembered to
        ' avoid duplicates and is never a source. Any other surface becomes a source when
        ' m_surfaceNames is empty, or only when the list holds its exact name.
        For Each surface In surfaces
            If TypeOf surface Is AeccTinSurface Then
                tinSurface = CType(surface, AeccTinSurface)
                If UtilitySectionSurface.IsSectionBasedSurfaceName(tinSurface.Name) = True Then
                    sectionBasedSurfaceNames.Add(tinSurface.Name)
                ElseIf Me.m_surfaceNames.Count = 0 Then
                    sourceTinSurfaces.Add(tinSurface)
                Else
                    If Me.m_surfaceNames.Contains(tinSurface.Name) Then
                        sourceTinSurfaces.Add(tinSurface)
                    End If
                End If
            End If
        Next
        Dim surfaceStyleName As String = Nothing

        ' In VB a Nothing string equals "", so a missing style name also takes this branch. The
        ' first style reported as not visible is chosen, and any error leaves surfaceStyleName as
        ' Nothing. The marker value also leaves it Nothing, and Nothing means the sources keep
        ' their style.
        If m_styleName = "" Or m_styleName = String.Empty Then
            Try
                Dim availableSurfaceStyles As AeccSurfaceStyles = Me.m_editor.SurfaceStyles
                Dim surfaceStyle As AeccSurfaceStyle
                For Each surfaceStyle In availableSurfaceStyles
                    If Not Me.m_editor.SurfaceManager.IsSurfaceStyleVisible(surfaceStyle) Then
                        surfaceStyleName = surfaceStyle.Name
                        Exit For
                    End If
                Next surfaceStyle
            Catch ex As Exception
            End Try
        ElseIf m_styleName <> "!! do not adjust style !!" Then
            surfaceStyleName = m_styleName
        End If
        Dim fromSurfaceNames As List(Of String) = New List(Of String)(surfacesCount)
        Dim newSurfaceNames As List(Of String) = New List(Of String)(surfacesCount)
        Dim fromSurfaces As List(Of Autodesk.AECC.Interop.Land.AeccTinSurface) = New List(Of AeccTinSurface)(surfacesCount)
        Dim toSurfaces As List(Of Autodesk.AECC.Interop.Land.AeccTinSurface) = New List(Of AeccTinSurface)(surfacesCount)
        Dim sectionStyles As Dictionary(Of String, AeccSectionStyle) = New Dictionary(Of String, AeccSectionStyle)(surfacesCount)
        Dim tinSurface2 As AeccTinSurface = Nothing
        ' One creation-data object serves every new surface, so each field used is reassigned on
        ' every pass.
        Dim newTinSurfaceCreationData As AeccTinCreationData = New AeccTinCreationData()

        ' Starts from the first group, so an empty or unmatched group name falls back to it. The
        ' alignment needs at least one sample line group.
        Dim sampleLineGroup As AeccSampleLineGroup = m_align.SampleLineGroups.Item(0)
        If Not (m_samplelinegroupName = "" Or m_samplelinegroupName = String.Empty) Then
            For groupId As Integer = 0 To m_align.SampleLineGroups.Count - 1
                If m_align.SampleLineGroups.Item(groupId).Name = m_samplelinegroupName Then
                    sampleLineGroup = m_align.SampleLineGroups.Item(groupId)
                    Exit For
                End If
            Next
        End If
        Dim sampleLines As AeccSampleLines = sampleLineGroup.SampleLines
        Dim sampleLine As AeccSampleLine = Nothing
        Dim position1 As Double() = Nothing
        Dim position2 As Double() = Nothing
        Dim newTinSurface As AeccTinSurface = Nothing
        Dim surfaceBreakline As AeccSurfaceBreakline = Nothing
        Dim elevationPoints As Double() = Nothing
        Dim breaklinePolyline As Acad3DPolyline = Nothing
        Dim newSectionBasedSurfaceName As String = Nothing
        Dim breaklineName As String = Nothing
        Dim stationName As String = Nothing

        ProgressMessage(True, "creating surfaces")

        For index As Integer = 0 To sourceTinSurfaces.Count - 1
            tinSurface2 = sourceTinSurfaces(index)
            newSectionBasedSurfaceName = FormatSectionBasedSurfaceName(tinSurface2.Name)
            ' A source whose section-based name already exists is skipped, so a rerun does not
            ' create a second copy of a surface made earlier.
            If sectionBasedSurfaceNames.Contains(newSectionBasedSurfaceName) = False Then
                newTinSurfaceCreationData.BaseLayer = Me.m_editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
                newTinSurfaceCreationData.Layer = Me.m_editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
                newTinSurfaceCreationData.Description = String.Empty
                newTinSurfaceCreationData.Name = newSectionBasedSurfaceName

                ' The style is looked up by the source's position in m_surfaceNames. With an empty
                ' list, IndexOf gives -1, and an empty list entry also falls back to the source's
                ' own style.
                Dim styleIndex = m_surfaceNames.IndexOf(tinSurface2.Name)
                If Not m_styleNames Is Nothing AndAlso styleIndex >= 0 AndAlso styleIndex < m_styleNames.Count AndAlso Not m_styleNames(styleIndex) = "" Then
                    newTinSurfaceCreationData.Style = m_styleNames(styleIndex)
                Else
                    newTinSurfaceCreationData.Style = tinSurface2.StyleName
                End If
                newTinSurface = surfaces.AddTinSurface(newTinSurfaceCreationData)
                ' This runs only after the new surface took the source's style name above, so the
                ' new surface keeps the source's look while the source is restyled.
                If surfaceStyleName IsNot Nothing Then
                    tinSurface2.Style = surfaceStyleName
                End If

                ' Definition settings are copied only from sources that are not reference objects.
                ' ElevationToUse is copied only when crossing breaklines are allowed.
                If tinSurface2.IsReferenceObject() = False Then
                    newTinSurface.DefinitionProperties.CopyDeletedDependentObjects = tinSurface2.DefinitionProperties.CopyDeletedDependentObjects
                    newTinSurface.DefinitionProperties.ExcludeElevationsLessThan = tinSurface2.DefinitionProperties.ExcludeElevationsLessThan
                    newTinSurface.DefinitionProperties.LowerElevation = tinSurface2.DefinitionProperties.LowerElevation
                    newTinSurface.DefinitionProperties.ExcludeElevationsGreaterThan = tinSurface2.DefinitionProperties.ExcludeElevationsGreaterThan
                    newTinSurface.DefinitionProperties.UpperElevation = tinSurface2.DefinitionProperties.UpperElevation
                    newTinSurface.DefinitionProperties.UseMaximumTriangleLength = tinSurface2.DefinitionProperties.UseMaximumTriangleLength
                    newTinSurface.DefinitionProperties.MaximumTriangleLength = tinSurface2.DefinitionProperties.MaximumTriangleLength
                    newTinSurface.DefinitionProperties.ConvertToStandardBreaklines = tinSurface2.DefinitionProperties.ConvertToStandardBreaklines
                    newTinSurface.DefinitionProperties.AllowCrossingBreaklines = tinSurface2.DefinitionProperties.AllowCrossingBreaklines
                    If tinSurface2.DefinitionProperties.AllowCrossingBreaklines() = True Then
                        newTinSurface.DefinitionProperties.ElevationToUse = tinSurface2.DefinitionProperties.ElevationToUse
                    End If
                Else
                    tinSurface2.IsReferenceObject()

                End If
                newTinSurface.DefinitionProperties.CopyDeletedDependentObjects = True ' to allow overwriting breaklines when changing elevations in the future
                newTinSurface.DefinitionProperties.AllowCrossingBreaklines = False ' to make sure breaklines are always created when changing elevations in the future
                ' These four collections stay parallel, with position i in each describing the
                ' same source and new-surface pair. Later loops index them together. The style
                ' entry starts as Nothing and is filled from the first matching section found.
                fromSurfaceNames.Add(tinSurface2.Name)
                newSurfaceNames.Add(newSectionBasedSurfaceName)
                fromSurfaces.Add(tinSurface2)
                toSurfaces.Add(newTinSurface)
                sectionStyles.Add(newSectionBasedSurfaceName, Nothing)
            End If
        Next index


        ' Nothing was created, so the code stops before touching any sample line. The message
        ' depends on whether any section-based surface names were found.
        If toSurfaces.Count = 0 Then
            If sectionBasedSurfaceNames.Count = 0 Then
                Me.m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeWarning, Me.m_name, "No section based surface has been created as the current drawing has no available TIN surface.")
            Else
                Me.m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeInformation, Me.m_name, "All section based surfaces have already been created from the available TIN surfaces in the current drawing.")
            End If
            Return
        End If

        Dim vertexCount As Integer = 0
        For Each sampleLine In sampleLines
            ' Only the first and last vertices of each sample line are used, so every sample line
            ' needs at least two.
            position1 = sampleLine.Vertices.Item(0).Location
            position2 = sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location
            stationName = FormatStationName(sampleLine.Station)
            ProgressMessage(True, "creating breaklines for " & m_align.GetStationStringWithEquations(sampleLine.Station))
            For index As Integer = 0 To toSurfaces.Count - 1
                newSectionBasedSurfaceName = newSurfaceNames(index)

                ' For every sample line and new surface, the matching source is sampled between
                ' the line's first and last vertex. The result holds three doubles per vertex (12
                ' values give 4 vertices) and becomes a 3D polyline, which is added as a breakline
                ' named from the station and surface. A polyline of Nothing skips that breakline.
                elevationPoints = m_editor.PolylineManager.Generate3dCoordinates(fromSurfaces(index), position1, position2, sampleLine.Name)

                breaklinePolyline = m_editor.PolylineManager.Create3dPolyline(newSectionBasedSurfaceName, elevationPoints, "")
                If Not breaklinePolyline Is Nothing Then
                    breaklineName = FormatSectionBasedBreaklineName(stationName, newSectionBasedSurfaceName)
                    vertexCount = CInt(elevationPoints.Length / 3)
                    surfaceBreakline = m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(toSurfaces(index), breaklineName, breaklinePolyline, False)
                End If
            Next
            ' A section on a section-based surface is traced back to its source by substring
            ' match, and one on a source by exact name. The first such section per new surface
            ' supplies its section style. Sections of sources are deleted, while those of
            ' section-based surfaces stay. Each failure is logged and the loop continues.
            For Each section As AeccSection In sampleLine.Sections
                Try
                    ' section may have been deleted for some reason, so we always check first
                    If Me.m_editor.SectionManager.IsSectionDynamic(section) = True Then
                        Dim originalSurfaceName As String = String.Empty
                        Dim isSectionBasedSurface As Boolean = UtilitySectionSurface.IsSectionBasedSurfaceName(section.Surface.Name)
                        If isSectionBasedSurface = True Then
                            originalSurfaceName = FindOriginalSurfaceName(section.Surface.Name, fromSurfaceNames)
                        ElseIf fromSurfaceNames.Contains(section.Surface.Name) = True Then
                            originalSurfaceName = section.Surface.Name
                        Else
                            ' no section based surface created for this section, skip it
                        End If
                        If originalSurfaceName.Length > 0 Then
                            newSectionBasedSurfaceName = FormatSectionBasedSurfaceName(originalSurfaceName)
                            ' Only surfaces created in this run are keys, so a section on an older
                            ' section-based surface contributes no style.
                            If sectionStyles.ContainsKey(newSectionBasedSurfaceName) = True Then
                                If sectionStyles(newSectionBasedSurfaceName) Is Nothing Then
                                    sectionStyles(newSectionBasedSurfaceName) = section.Style
                                End If
                            End If
                            If isSectionBasedSurface = False Then
                                section.Delete()
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Me.m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeError, Me.m_name, ex.Message)
                End Try
            Next section
        Next sampleLine
        ProgressMessage(True, "switch sample line group surfaces")
        'sections will be deleted automatically when the linked surface is deleted
        For index As Integer = sampleLineGroup.SampledSurfaces.Count - 1 To 0 Step -1
            Try
                surface = sampleLineGroup.SampledSurfaces.Item(index).Surface
            Catch ex As Exception
                surface = Nothing
            End Try
            If (surface IsNot Nothing) AndAlso fromSurfaceNames.Contains(surface.Name) = True Then
                sampleLineGroup.SampledSurfaces.Remove(index)
            End If
        Next index
        ' Last-resort style, taken from the drawing's first section style, for a new surface that
        ' has neither a configured nor a captured style.
        Dim defaultSectionStyle As AeccSectionStyle = Me.m_editor.SectionStyles.Item(0)
        Dim sectionStyle As AeccSectionStyle = Nothing
        Dim samplesurface As AeccSampledSurface = Nothing
        For index As Integer = 0 To toSurfaces.Count - 1
            tinSurface2 = toSurfaces(index)
            Try

                ' Section styles are looked up by the source's name, since
                ' fromSurfaceNames holds source names.
                Dim styleIndex = m_surfaceNames.IndexOf(fromSurfaceNames(index))
                ' A configured section style name wins, and the style captured from deleted
                ' sections comes next. If the name lookup throws, the Catch falls back to the
                ' captured style.
                If Not m_sectionstyleNames Is Nothing AndAlso styleIndex >= 0 AndAlso styleIndex < m_sectionstyleNames.Count AndAlso Not m_sectionstyleNames(styleIndex) = "" Then
                    sectionStyle = Me.m_editor.SectionStyles.Item(m_sectionstyleNames(styleIndex))
                Else
                    If sectionStyles.ContainsKey(tinSurface2.Name) = True Then
                        sectionStyle = sectionStyles(tinSurface2.Name)
                    End If
                End If

            Catch ex As Exception
                sectionStyle = sectionStyles(tinSurface2.Name)
            End Try

            If sectionStyle Is Nothing Then
                sectionStyle = defaultSectionStyle
            End If
            ' Sample is set so CreateSectionsAtSampleLines below produces sections for this new
            ' surface.
            samplesurface = sampleLineGroup.SampledSurfaces.Add(tinSurface2, sectionStyle)
            samplesurface.Sample = True
        Next index
        ProgressMessage(True, "updating boundaries")
        ' Boundaries are refreshed once all breaklines exist. Sections are then created and
        ' updated only after the new sampled surfaces are registered.
        For Each toSurface As AeccTinSurface In toSurfaces
            Me.m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(toSurface, True)
        Next
        ProgressMessage(True, "creating sections")
        sampleLineGroup.CreateSectionsAtSampleLines()
        ProgressMessage(True, "updating sections")
        sampleLineGroup.Update()

    End Sub

    Public Delegate Sub ProgressDelegate(ByRef Show As Boolean, ByRef stringMessage As String)
End Class
