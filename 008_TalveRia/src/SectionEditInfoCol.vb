' Maps a string key to the SectionEditInfo of one section, creates entries on first lookup, and
' totals each kind of polyline list across all entries.
Option Explicit On

Public Class SectionEditInfoCol
    Private m_Dictionary As New Dictionary(Of String, SectionEditInfo)

    Public Sub New()
        m_Dictionary = New Dictionary(Of String, SectionEditInfo)
    End Sub
    ''' <summary>
    ''' Uses Add, so a key that already exists throws ArgumentException instead of replacing the
    ''' entry.
    ''' </summary>
    Public Sub SetSection(sStationAndStationIndex As String, sectionEditInfo As SectionEditInfo)
        m_Dictionary.Add(sStationAndStationIndex, sectionEditInfo)
    End Sub
    ''' <summary>
    ''' Get-or-create: a missing key raises KeyNotFoundException, after which an empty
    ''' SectionEditInfo is stored under the key and returned. Later calls with the same key share
    ''' that instance.
    ''' </summary>
    Public Function [GetSection](sStationAndStationIndex As String) As SectionEditInfo
        Dim editInfo As New SectionEditInfo()
        Try
            editInfo = m_Dictionary(sStationAndStationIndex)

        Catch ex As KeyNotFoundException
            SetSection(sStationAndStationIndex, editInfo)
            editInfo = m_Dictionary(sStationAndStationIndex)
        End Try
        Return editInfo
    End Function
    Public ReadOnly Property ColDictionary() As Dictionary(Of String, SectionEditInfo)
        Get
            Return m_Dictionary
        End Get
    End Property
    ''' <summary>
    ''' Sums the AvailablePlines counts over all entries. An entry whose value or list is Nothing
    ''' throws inside the Try and adds 0, so two entries holding 3 and 2 polylines plus one Nothing
    ''' entry give 5.
    ''' </summary>
    Public ReadOnly Property AvailablePlinesCount As Integer
        Get
            Dim count As Integer = 0
            For i As Integer = 0 To ColDictionary.Count - 1
                Try
                    count += ColDictionary.ElementAt(i).Value.AvailablePlines.Count
                Catch ex As Exception
                End Try
            Next
            Return count
        End Get
    End Property
    ''' <summary>
    ''' Same totalling rule, applied to the modified lists.
    ''' </summary>
    Public ReadOnly Property ModifiedPlinesCount As Integer
        Get
            Dim count As Integer = 0
            For i As Integer = 0 To ColDictionary.Count - 1
                Try
                    count += ColDictionary.ElementAt(i).Value.ModifiedPlines.Count
                Catch ex As Exception
                End Try
            Next
            Return count
        End Get
    End Property

    Public ReadOnly Property ErasedPlinesCount As Integer
        Get
            Dim count As Integer = 0

            For i As Integer = 0 To ColDictionary.Count - 1
                Try
                    count += ColDictionary.ElementAt(i).Value.ErasedPlines.Count
                Catch ex As Exception
                End Try
            Next

            Return count
        End Get
    End Property

End Class
