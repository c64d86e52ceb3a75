' Tracks the alignment being edited, the sample lines of its first sample line group, the current
' sample line and that line's first section view. Initialize, or the two-argument constructor,
' fills everything from an alignment; SetSampleLine then moves between sample lines while keeping
' the section view in step. The station helpers translate between station values, the alignment's
' station strings and 0-based positions in the sample line collection. SampleIncrement estimates
' the regular spacing of the sample lines.
Imports Autodesk.AECC.Interop.Land

Public Class SectionSurfaceInfo

        Private m_alignment As AeccAlignment = Nothing
        Private m_sampleLines As AeccSampleLines = Nothing
        Private m_sampleLine As AeccSampleLine = Nothing
        Private m_sectionView As AeccSectionView = Nothing

        Public Sub New()
            ' default constructor
        End Sub

        Public Sub New(alignment As AeccAlignment, sampleLine As AeccSampleLine)
            Initialize(alignment, sampleLine)
        End Sub

        Public ReadOnly Property Alignment() As AeccAlignment
            Get
                Return m_alignment
            End Get
        End Property

        Public ReadOnly Property SampleLineGroup() As AeccSampleLineGroup
            Get
                ' Reads group 0 from the alignment on each call rather than from stored state;
                ' this is the same group whose lines Initialize stored.
                Return DirectCast(m_alignment, IAeccAlignment).SampleLineGroups.Item(0)
            End Get
        End Property

        Public ReadOnly Property SampleLines() As AeccSampleLines
            Get
                Return m_sampleLines
            End Get
        End Property

        ''' <summary>
        ''' Returns the first gap between consecutive sample line stations that exactly equals the
        ''' gap before it, or 0 when none does. For stations 0, 10, 25 and 40 the gaps are 10, 15
        ''' and 15, so the result is 15.
        ''' </summary>
        Public ReadOnly Property SampleIncrement() As Double
            Get
                Dim increment As Double = 0.0
                Dim stationDifference As Double = 0.0
                Dim previousStationDifference As Double = 0.0
                Dim sampleLineStation As Double = 0.0
                Dim nextSampleLineStation As Double = 0.0
                Dim currentSampleLine As AeccSampleLine = Nothing
                Dim nextSampleLine As AeccSampleLine = Nothing
                For i As Integer = 0 To (DirectCast(SampleLines, IAeccSampleLines).Count) - 1
                    ' Cast and ElementAtOrDefault enumerate from the start for each index, so the
                    ' loop's cost grows with the square of the sample line count.
                    currentSampleLine = SampleLines.Cast(Of Object)().ElementAtOrDefault(i)
                    If i <> 0 Then
                        ' At i = 0 the previous gap is still 0, so a first gap of 0, from two
                        ' lines at the same station, returns 0 straight away.
                        previousStationDifference = stationDifference
                    End If
                    ' On the last line no next station is read; the one kept from the previous
                    ' pass equals this line's own station, so the gap becomes 0.
                    If i <> (DirectCast(SampleLines, IAeccSampleLines).Count) - 1 Then
                        nextSampleLine = SampleLines.Cast(Of Object)().ElementAtOrDefault(i + 1)
                        nextSampleLineStation = DirectCast(nextSampleLine, IAeccSampleLine).Station
                    End If
                    sampleLineStation = DirectCast(currentSampleLine, IAeccSampleLine).Station
                    stationDifference = nextSampleLineStation - sampleLineStation
                    ' Exact floating-point equality is required, so gaps that differ only by
                    ' rounding never match.
                    If previousStationDifference = stationDifference Then
                        increment = stationDifference
                        Exit For
                    End If
                Next
                Return increment
            End Get
        End Property

        Public ReadOnly Property SampleLine() As AeccSampleLine
            Get
                Return m_sampleLine
            End Get
        End Property

        Public ReadOnly Property SectionView() As AeccSectionView
            Get
                Return m_sectionView
            End Get
        End Property

        ''' <summary>
        ''' Nothing clears both the line and its section view; otherwise the line's first section
        ''' view becomes current.
        ''' </summary>
        Public Sub SetSampleLine(sampleLine As AeccSampleLine)
            If sampleLine Is Nothing Then
                m_sampleLine = Nothing
                m_sectionView = Nothing
            Else
                m_sampleLine = sampleLine
                m_sectionView = DirectCast(m_sampleLine, IAeccSampleLine).SectionViews.Item(0)
            End If
        End Sub

        Public Sub Initialize(alignment As AeccAlignment, sampleLine As AeccSampleLine)
            ' A missing alignment clears all four fields and ignores the sampleLine argument.
            If alignment Is Nothing Then
                m_alignment = Nothing
                m_sampleLines = Nothing
                m_sampleLine = Nothing
                m_sectionView = Nothing
            Else
                m_alignment = alignment
                Dim sampleLineGroups As AeccSampleLineGroups = (DirectCast(m_alignment, IAeccAlignment)).SampleLineGroups
                ' Only the first sample line group is used, so lines in other groups are never
                ' found by the station lookups.
                Dim lineGroup As AeccSampleLineGroup = (DirectCast(sampleLineGroups, IAeccSampleLineGroups)).Item(0)
                m_sampleLines = (DirectCast(lineGroup, IAeccSampleLineGroup)).SampleLines
                SetSampleLine(sampleLine)
            End If
        End Sub

        ' Returns station name of the current sample line, e.g. "7+40.00 (1 @ 820.55 FT RT)"
        Public Function GetStationName() As String
            Dim sStationRaw As String = String.Empty
            If m_sampleLine IsNot Nothing Then
                ' Returns an empty string when no sample line is set, and likewise in the overload
                ' when no alignment is set.
                sStationRaw = GetStationName(DirectCast(m_sampleLine, IAeccSampleLine).Station)
            End If
            Return sStationRaw
        End Function

        ' Returns station name of the stationNumber, e.g. "7+40.00 (1 @ 820.55 FT RT)"
        Public Function GetStationName(stationNumber As Double) As String
            Dim sStationName As String = String.Empty
            If m_alignment IsNot Nothing Then
                sStationName = DirectCast(m_alignment, IAeccAlignment).GetStationStringWithEquations(stationNumber)
            End If
            Return sStationName
        End Function

        ' Returns 0-based index of the current sample line in the list of sample lines
        ' returns -1 if sample lines are empty
        Public Function GetStationIndex() As Integer
            Dim stationIndex As Integer = -1
            ' Matching is by sample line name, and the first line with that name wins.
            If m_sampleLines IsNot Nothing AndAlso m_sampleLine IsNot Nothing Then
                For i As Integer = 0 To (DirectCast(m_sampleLines, IAeccSampleLines)).Count - 1
                    Dim lineI As AeccSampleLine = (DirectCast(m_sampleLines, IAeccSampleLines)).Item(i)
                    If (DirectCast(lineI, IAeccSampleLine)).Name = (DirectCast(m_sampleLine, IAeccSampleLine)).Name Then
                        stationIndex = i
                        Exit For
                    End If
                Next
            End If
            Return stationIndex
        End Function

        ' Returns 0-based index of the station from SampleLines collection that
        ' corresponds to the stationName
        ' returns -1 if it couldn’t find a matching station name in SampleLines collection
        Public Function GetStationIndex(stationName As String) As Integer
            Dim stationIndex As Integer = -1
            ' Both the line collection and a current sample line must be set, although only the
            ' collection's stations are compared here.
            If m_sampleLines IsNot Nothing AndAlso m_sampleLine IsNot Nothing Then
                For i As Integer = 0 To (DirectCast(m_sampleLines, IAeccSampleLines)).Count - 1
                    Dim lineI As AeccSampleLine = (DirectCast(m_sampleLines, IAeccSampleLines)).Item(i)
                    Dim stationNameI As String = (DirectCast(m_alignment, IAeccAlignment)).GetStationStringWithEquations(DirectCast(lineI, IAeccSampleLine).Station)
                    ' stationName must start with the sample line's station string, so a name with
                    ' the drawing unit appended matches and a longer station containing it does not.
                    If stationName.StartsWith(stationNameI) Then
                        stationIndex = i
                        Exit For
                    End If
                Next
            End If
            Return stationIndex
        End Function

        ' Returns next 0-based station index after currentStationIndex + endStationIndex
        ' If that is beyond the last station index, then last station index is returned.
        Public Function GetStationIndex(currentStationIndex As Integer, endStationIndex As Integer) As Integer
            Dim nextStationIndex As Integer = -1
            If m_sampleLines IsNot Nothing AndAlso (DirectCast(m_sampleLines, IAeccSampleLines)).Count > 0 Then
                ' The target is current + end + 1, clamped to the collection. With 10 lines, (3,
                ' 2) gives 6 and (8, 5) gives 9. The result is -1 only when there are no lines.
                nextStationIndex = Math.Max(0, Math.Min((DirectCast(m_sampleLines, IAeccSampleLines)).Count - 1, currentStationIndex + endStationIndex + 1))
            End If
            Return nextStationIndex
        End Function
    End Class
