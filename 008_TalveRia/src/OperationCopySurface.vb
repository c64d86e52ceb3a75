' Builds a new section-based TIN surface from a source surface by sampling the source along every
' sample line of the alignment chosen in the edit form. The new surface takes its name and style
' from the edit options and its definition settings from the source. It then receives one 3D
' polyline breakline per sample line, running between the line's end points, with elevations
' generated from the source surface. Finally the new surface is added as a sampled surface of the
' alignment's first sample line group, and sections are generated at its sample lines. Any
' exception stops the run and is logged with the source and destination surface names.
Imports System.Runtime.InteropServices

Imports aeccdb = Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


Public Class OperationCopySurface
    Inherits OperationEdit

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Copy Surface"

    End Sub


    ''' <summary>
    ''' Always returns True, marking this edit as a batch operation.
    ''' </summary>
    Public Overrides Function IsBatchOperation() As Boolean
        Return True

    End Function


    Public Overrides Sub Execute()
        Dim surfaceCreateData As aeccdb.AeccTinCreationData
        Dim sourceSurface As aeccdb.AeccTinSurface
        Dim destinationSurface As aeccdb.AeccTinSurface

        Try
            Dim sourceAlignment As aeccdb.AeccAlignment
            Dim sampleLineGroup As aeccdb.AeccSampleLineGroup
            Dim sampleLines As aeccdb.AeccSampleLines
            Dim sampleLine As aeccdb.AeccSampleLine
            Dim minimumXY() As Double
            Dim maximumXY() As Double
            Dim lastSectionStyle As aeccdb.AeccSectionStyle
            Dim surfaceToUse As aeccdb.AeccSurface = Nothing
            Dim stationName As String
            Dim newBreakline As aeccdb.AeccSurfaceBreakline
            Dim default3dPolyline As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline
            Dim sampledSurface As aeccdb.AeccSampledSurface
            Dim default3dPoints() As Double
            Dim default3dPointsLength As Integer
            Dim counter As Integer

            sourceSurface = Nothing
            ' The source is looked up by the name in the edit options. Its definition properties
            ' and elevations feed every later step.
            sourceSurface = m_editor.Surfaces.Item(m_editOption.SourceSurface)
            destinationSurface = Nothing

            surfaceCreateData = New aeccdb.AeccTinCreationData
            stationName = Nothing
            Dim sectionSurface As String = Nothing
            Dim breaklineName As String = Nothing

            'Determine the name the section based TINsurface
            sectionSurface = UtilitySectionSurface.FormatSectionBasedSurfaceName(m_editOption.DestinationSurface)

            'Setup Tin creation data for the section based TIN surface
            surfaceCreateData.BaseLayer = "0"
            surfaceCreateData.Layer = "0"
            surfaceCreateData.Description = String.Empty
            surfaceCreateData.Name = sectionSurface
            surfaceCreateData.Style = m_editOption.SurfaceStyle

            'Create the section based TIN surface
            destinationSurface = m_editor.Surfaces.AddTinSurface(surfaceCreateData)

            ' The style is set again after creation when one is given; with a Nothing style this
            ' is skipped, leaving whatever AddTinSurface applied.
            If Not m_editOption.SurfaceStyle Is Nothing Then
                destinationSurface.Style = m_editOption.SurfaceStyle
            End If
            ' Copies the source's build settings so the new surface is triangulated under the same
            ' elevation limits, maximum triangle length and breakline rules.
            destinationSurface.DefinitionProperties.CopyDeletedDependentObjects = sourceSurface.DefinitionProperties.CopyDeletedDependentObjects
            destinationSurface.DefinitionProperties.ExcludeElevationsLessThan = sourceSurface.DefinitionProperties.ExcludeElevationsLessThan
            destinationSurface.DefinitionProperties.LowerElevation = sourceSurface.DefinitionProperties.LowerElevation
            destinationSurface.DefinitionProperties.ExcludeElevationsGreaterThan = sourceSurface.DefinitionProperties.ExcludeElevationsGreaterThan
            destinationSurface.DefinitionProperties.UpperElevation = sourceSurface.DefinitionProperties.UpperElevation
            destinationSurface.DefinitionProperties.UseMaximumTriangleLength = sourceSurface.DefinitionProperties.UseMaximumTriangleLength
            destinationSurface.DefinitionProperties.MaximumTriangleLength = sourceSurface.DefinitionProperties.MaximumTriangleLength
            destinationSurface.DefinitionProperties.ConvertToStandardBreaklines = sourceSurface.DefinitionProperties.ConvertToStandardBreaklines
            destinationSurface.DefinitionProperties.AllowCrossingBreaklines = sourceSurface.DefinitionProperties.AllowCrossingBreaklines
            ' ElevationToUse is copied only when crossing breaklines are allowed, the setting
            ' under which it applies.
            If sourceSurface.DefinitionProperties.AllowCrossingBreaklines Then
                destinationSurface.DefinitionProperties.ElevationToUse = sourceSurface.DefinitionProperties.ElevationToUse
            End If

            m_editor.PerformanceTracker.CheckTimer("OperationCopySurface.Execute - Creating new surfaces")
            sourceAlignment = Nothing
            ' Matches the alignment by the name shown in the form's combo box. With no match,
            ' sourceAlignment stays Nothing, the next line throws, and the Catch logs the failure.
            For Each objAlign As aeccdb.AeccAlignment In m_editor.Alignments
                If objAlign.Name = m_editor.EditForm.ComboBoxAlignment.Text Then
                    sourceAlignment = objAlign
                    Exit For
                End If
            Next
            ' Only the alignment's first sample line group is used, both for the breaklines and
            ' later for sampling.
            sampleLineGroup = sourceAlignment.SampleLineGroups.Item(0)
            sampleLines = sampleLineGroup.SampleLines
            sampleLine = Nothing
            minimumXY = Nothing
            maximumXY = Nothing
            newBreakline = Nothing
            default3dPoints = Nothing
            default3dPolyline = Nothing
            default3dPointsLength = 0
            counter = 0

            For Each objSampleLine As aeccdb.AeccSampleLine In sampleLines
                sampleLine = objSampleLine
                ' Only the first and last vertices of each sample line are used as the ends of its
                ' section line.
                minimumXY = sampleLine.Vertices.Item(0).Location
                maximumXY = sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location
                stationName = UtilitySectionSurface.FormatStationName(sampleLine.Station)
                counter = 0

                'Add 2-point 3d polyline to surface
                default3dPoints = m_editor.PolylineManager.Generate3dCoordinates(sourceSurface, minimumXY, maximumXY, sampleLine.Name)
                ' The polyline is created under the section-based surface name. If
                ' Create3dPolyline returns Nothing, that sample line gets no breakline and the
                ' loop moves on.
                default3dPolyline = m_editor.PolylineManager.Create3dPolyline(sectionSurface, default3dPoints, "")
                If Not default3dPolyline Is Nothing Then
                    ' Each breakline name is built from the formatted station and the surface
                    ' name, so every sample line's breakline carries its station.
                    breaklineName = UtilitySectionSurface.FormatSectionBasedBreaklineName(stationName, sectionSurface)
                    counter = counter + 1
                    default3dPointsLength = CInt(default3dPoints.Length / 3)
                    newBreakline = m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(destinationSurface, breaklineName, default3dPolyline, False)
                End If
            Next
            m_editor.PerformanceTracker.CheckTimer("OperationCopySurface.Execute - Adding new breaklines and deleting old sections")

            'Set the new surfaces as a sampled source and generate sections
            lastSectionStyle = m_editor.SectionStyles.Item(0)
            Dim sectionStyle As aeccdb.AeccSectionStyle = Nothing
            sampledSurface = Nothing
            counter = 0
            ' Finds the section style named in the edit options. If none matches, Nothing is
            ' passed as the style to SampledSurfaces.Add.
            For Each ss As aeccdb.AeccSectionStyle In m_editor.SectionStyles
                If ss.Name = m_editOption.SectionStyle Then
                    sectionStyle = ss
                    Exit For
                End If
            Next
            ' The surface must be added and its Sample flag set before CreateSectionsAtSampleLines
            ' runs, so that sections of the new surface are built.
            sampledSurface = sampleLineGroup.SampledSurfaces.Add(destinationSurface, sectionStyle)
            sampledSurface.Sample = True
            counter = counter + 1
            ' counter was reset to 0 above, so this message always reports 1.
            m_editor.EventMessageLogger.LogMessage(aeccdb.AeccEventMessageType.aeccInfoMessage, m_name, counter & " - Add surface '" & destinationSurface.Name & "' to the sampled resources")
            m_editor.PerformanceTracker.CheckTimer("OperationCopySurface.Execute - Setting new surfaces as sampled sources")
            ' Generates sections at the group's sample lines, now including the new surface and
            ' its breaklines.
            sampleLineGroup.CreateSectionsAtSampleLines()
            m_editor.PerformanceTracker.CheckTimer("OperationCopySurface.Execute - Generating new sections of new surfaces")

        Catch ex As Exception
            ' The failure is only logged; the exception does not reach the caller.
            m_editor.EventMessageLogger.LogMessage(aeccdb.AeccEventMessageType.aeccErrorMessage, m_name, "Unable to copy surface '" & m_editOption.SourceSurface & "' to surface '" & m_editOption.DestinationSurface & "' - Reason: " & ex.Message)

        End Try
    End Sub


End Class
