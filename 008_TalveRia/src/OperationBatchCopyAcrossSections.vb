' Copies breaklines from a source surface to a destination surface station by station, as a batch
' edit built on OperationBatchEdit. InitializeSurfaces resolves both surfaces from the edit option
' and loads their breakline tables sorted by station. IsExistingBreakline picks the source
' breakline at the current station and refuses when the destination already has one there. Execute
' writes the source coordinates into a destination breakline. It reads m_sourceBreakline as set by
' IsExistingBreakline, so it depends on that check having passed for the current station.
Imports Autodesk.AECC.Interop.Land

Public Class OperationBatchCopyAcrossSections
    Inherits OperationBatchEdit


    'constructor
    Sub New(sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Batch Copy Across Sections"
    End Sub

    'Get the source surface, destination surface, and their breaklines
    Protected Overrides Function InitializeSurfaces() As Boolean

        'get source surface
        m_sourceSurface = m_editor.Surfaces(m_editOption.SourceSurface)
        ' A missing surface, or a source without breaklines, is logged as an error and ends
        ' initialization with False.
        If m_sourceSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, m_name, "The source surface '" & m_editOption.SourceSurface & "' does not exist.")
            Return False
        End If

        'get destination surface
        m_destinationSurface = m_editor.Surfaces(m_editOption.DestinationSurface)
        If m_destinationSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, m_name, "The destination surface '" & m_editOption.DestinationSurface & "' does not exist.")
            Return False
        End If

        'get source breaklines
        m_sourceBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_sourceSurface)
        If m_sourceBreaklines Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, m_name, "The source surface '" & m_editOption.SourceSurface & "' has no breakline.")
            Return False
        End If

        'get destination breaklines
        m_destinationBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_destinationSurface)
        ' A destination without breaklines is still a valid target, so it gets an empty table
        ' instead of failing.
        If m_destinationBreaklines Is Nothing Then
            m_destinationBreaklines = New SortedDictionary(Of Double, AeccSurfaceBreakline)
        End If

        Return True

    End Function

    'Determine the existence of the breaklines we need to insert
    Protected Overrides Function IsExistingBreakline() As Boolean

        'The source breakline should always exist
        'However, bypass any error for robustness
        InitializeStation()
        ' InitializeStation runs first because this lookup uses m_stationNumber; a missing source
        ' breakline is only a warning that skips this station.
        m_sourceBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_sourceBreaklines)
        If m_sourceBreakline Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccWarning, m_name, "No copying has been done as the source surface '" &
                                                   m_sourceSurface.Name & "' has no breakline at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If

        'The destination breakline should always NOT exist
        'However, bypass any error for robustness
        m_destinationBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_destinationBreaklines)
        ' An existing destination breakline is never overwritten; the station is skipped with a
        ' warning instead.
        If m_destinationBreakline IsNot Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccWarning, m_name, "No copying has been done as the destination surface '" &
                                                   m_destinationSurface.Name & "' already has an existing breakline at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If

        Return True

    End Function

    'Copy the source to destination
    Protected Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean

        ' Cleared first so that any failure, including a thrown exception, returns False with
        ' breakline set to Nothing.
        breakline = Nothing

        Try

            Dim sourceCoordinates() As Double = m_sourceBreakline.Coordinates
            ' When the source breakline has no coordinates, nothing is written and the function
            ' returns False.
            If sourceCoordinates IsNot Nothing Then
                ' The name is built from the station name and the destination surface, following
                ' the same section-based naming used elsewhere.
                Dim destinationBreaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(m_stationName, m_destinationSurface.Name)
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_destinationSurface, destinationBreaklineName, sourceCoordinates, True, "")
            End If

        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, m_name, "Unable to copy surface '" & m_editOption.SourceSurface &
                                                   "' to surface '" & m_editOption.DestinationSurface & "' at station '" & GetStationNameWithUnit() &
                                                   "' - Reason: " & ex.Message)
            breakline = Nothing
        End Try

        Return (breakline IsNot Nothing)

    End Function

End Class
