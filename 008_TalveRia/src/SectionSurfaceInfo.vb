' Tracks one position along a Civil 3D alignment for section work: the alignment, the sample lines
' of one of its sample line groups, a current sample line and that line's first section view, plus
' the two group names passed in. Initialize, which the four-argument constructor also runs, must
' come first, because it fills the sample line collection that SampleIncrement and the index
' lookups read. SetSampleLine can then move the current line, and it refreshes the section view
' along with it. The station helpers turn stations into the alignment's station text with
' equations, and map that text or the current line back to an index in the collection.
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land

Public Class SectionSurfaceInfo

    Private m_alignment As AeccAlignment = Nothing

    Private m_sampleLines As AeccSampleLines = Nothing
    Private m_sampleLine As AeccSampleLine = Nothing
    Private m_sectionView As AeccSectionView = Nothing

    Private m_sampleLineGroupName As String = ""
    Private m_sectionViewGroupName As String = ""

    Public Sub New()
    End Sub

    Public Sub New(alignment As AeccAlignment, sampleLine As AeccSampleLine, slgName As String, svgName As String)
        Initialize(alignment, sampleLine, slgName, svgName)
    End Sub

    Public ReadOnly Property SampleLineGroupName() As String
        Get
            Return m_sampleLineGroupName
        End Get
    End Property

    Public ReadOnly Property SectionViewGroupName() As String
        Get
            Return m_sectionViewGroupName
        End Get
    End Property

    Public ReadOnly Property Alignment() As AeccAlignment
        Get
            Return m_alignment
        End Get
    End Property

    Public ReadOnly Property SampleLineGroup As AeccSampleLineGroup
        Get
            ' Always reads the group at index 0 of the alignment, whichever group Initialize
            ' picked by name.
            Return m_alignment.SampleLineGroups.Item(0)
        End Get
    End Property

    Public ReadOnly Property SampleLines() As AeccSampleLines
        Get
            Return m_sampleLines
        End Get
    End Property

    Public ReadOnly Property SampleIncrement() As Double
        Get
            Dim sampleDist As Double = 0.0
            Dim dist As Double = 0.0
            Dim lastDist As Double = 0.0
            Dim stationNumber As Double = 0.0
            Dim nextStationNumber As Double = 0.0
            Dim currentSampleLine As AeccSampleLine = Nothing
            Dim nextSampleLine As AeccSampleLine = Nothing

            ' Returns the first station spacing that repeats between neighbouring pairs, or 0 when
            ' none does or the collection is empty. For stations 0, 20, 40 the first pass gives
            ' dist 20 against lastDist 0, and the second gives 20 against 20, so the result is 20.
            ' With two or more lines, the last pass still holds that line's own station in
            ' nextStationNumber, so its dist is 0.
            For s = 0 To SampleLines.Count - 1
                currentSampleLine = SampleLines.Cast(Of Object)().ElementAtOrDefault(s)
                If s <> 0 Then lastDist = dist
                If s <> SampleLines.Count - 1 Then
                    nextSampleLine = SampleLines.Cast(Of Object)().ElementAtOrDefault(s + 1)
                    nextStationNumber = nextSampleLine.Station
                End If

                stationNumber = currentSampleLine.Station
                dist = nextStationNumber - stationNumber
                If lastDist = dist Then
                    sampleDist = dist
                    Exit For
                End If
            Next

            Return sampleDist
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
    ''' Returns True only when the line has at least one section view, and that first view becomes
    ''' the current view. A line with no views is still kept as current even though False is
    ''' returned. Passing Nothing clears both the line and the view.
    ''' </summary>
    Public Function SetSampleLine(sampleLine As AeccSampleLine) As Boolean
        If sampleLine Is Nothing Then
            m_sampleLine = Nothing
            m_sectionView = Nothing
            Return False
        Else
            m_sampleLine = sampleLine
            If (m_sampleLine.SectionViews.Count > 0) Then
                m_sectionView = m_sampleLine.SectionViews.Item(0)
                Return True
            Else
                m_sectionView = Nothing
                Return False
            End If
        End If
    End Function

    Public Sub Initialize(alignment As AeccAlignment, sampleLine As AeccSampleLine, slgName As String, svgName As String)

        ' A Nothing alignment resets every field, so the object is left as it was after the empty
        ' constructor.
        If alignment Is Nothing Then
            m_alignment = Nothing
            m_sampleLines = Nothing
            m_sampleLine = Nothing
            m_sectionView = Nothing
            m_sampleLineGroupName = ""
            m_sectionViewGroupName = ""
        Else

            m_alignment = alignment
            m_sampleLineGroupName = slgName
            m_sectionViewGroupName = svgName

            Dim sglGroups As AeccSampleLineGroups = m_alignment.SampleLineGroups
            If sglGroups.Count > 0 Then
                ' The groups are scanned from last to first so that a name match wins, with g = 0
                ' as the fallback reached last. When names repeat, the highest index wins. The
                ' name is compared case-sensitively.
                For g = sglGroups.Count - 1 To 0 Step -1
                    If sglGroups.Item(g).Name.Equals(slgName) OrElse g.Equals(0) Then
                        Dim sglGroup As AeccSampleLineGroup = sglGroups.Item(g)
                        m_sampleLines = sglGroup.SampleLines
                        SetSampleLine(sampleLine)
                        Exit For
                    End If
                Next
            Else
                ' With no groups, the sampleLine argument is dropped and the current line stays
                ' unset.
                m_sampleLines = Nothing
                m_sampleLine = Nothing
                m_sectionView = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no current line or no alignment.
    ''' </summary>
    Public Function GetStationName() As String
        Dim sStationName As String = String.Empty

        If Not (m_sampleLine Is Nothing) Then
            sStationName = GetStationTextName(m_sampleLine.Station)
        End If
        Return sStationName
    End Function

    Public Function GetStationTextName(stationNumber As Double) As String
        Dim stationName As String = String.Empty

        If Not (m_alignment Is Nothing) Then
            stationName = m_alignment.GetStationStringWithEquations(stationNumber)
        End If
        Return stationName
    End Function

    Public Function GetCurrentStationIndex() As Integer
        Dim stationIndex As Integer = -1

        ' Sample lines are matched by Name rather than object identity. The result is -1 when
        ' either the collection or the current line is unset, or when no name matches.
        If (Not m_sampleLines Is Nothing) AndAlso Not (m_sampleLine Is Nothing) Then
            For sindex As Integer = 0 To m_sampleLines.Count - 1
                Dim currentSampleLine As AeccSampleLine = m_sampleLines.Item(sindex)
                If currentSampleLine.Name = m_sampleLine.Name Then
                    stationIndex = sindex
                    Exit For
                End If
            Next
        End If
        Return stationIndex
    End Function


    Public Function GetAnyStationIndex(stationName As String) As Integer
        Dim stationIndex As Integer = -1

        If (Not m_sampleLines Is Nothing) Then
            For sindex As Integer = 0 To m_sampleLines.Count - 1
                Dim currentSampleLine As AeccSampleLine = m_sampleLines.Item(sindex)
                Dim thisStationName As String = m_alignment.GetStationStringWithEquations(currentSampleLine.Station)

                ' This is a substring test, so the first line in collection order whose station
                ' text appears anywhere inside stationName wins. The result is -1 when none
                ' matches or no sample lines are loaded.
                If stationName.Contains(thisStationName) Then
                    stationIndex = sindex
                    Exit For

                End If

            Next
        End If
        Return stationIndex
    End Function

End Class
