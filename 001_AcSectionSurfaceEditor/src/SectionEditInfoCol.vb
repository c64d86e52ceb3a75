' Maps a key built from a station and its index to the SectionEditInfo for that section, and
' GetSection creates entries on demand. The three count properties add up the matching list sizes
' over every entry, giving totals for the whole collection.
Imports System.Collections.Generic
Imports System.Linq
Public Class SectionEditInfoCol
    Private m_Dictionary As Dictionary(Of String, SectionEditInfo) = New Dictionary(Of String, SectionEditInfo)()

    Public Sub New()
        m_Dictionary = New Dictionary(Of String, SectionEditInfo)()
    End Sub

    Public Sub SetSection(ByVal sStationAndStationIndex As String, sectionEditInfo As SectionEditInfo)
        ' Dictionary.Add throws ArgumentException when the key is already present, so this only
        ' inserts new sections and never replaces one.
        m_Dictionary.Add(sStationAndStationIndex, sectionEditInfo)
    End Sub

    Public Function GetSection(sStationAndStationIndex As String) As SectionEditInfo
        ' On a missing key, this fresh empty SectionEditInfo is stored and returned. Lookups
        ' therefore never return Nothing and always leave the key present afterwards.
        Dim editInfo As SectionEditInfo = New SectionEditInfo()
        Try
            editInfo = m_Dictionary.Item(sStationAndStationIndex)
        Catch ex As KeyNotFoundException
            SetSection(sStationAndStationIndex, editInfo)
            editInfo = m_Dictionary.Item(sStationAndStationIndex)
        End Try
        Return editInfo
    End Function

    Public ReadOnly Property ColDictionary() As Dictionary(Of String, SectionEditInfo)
        Get
            Return m_Dictionary
        End Get
    End Property

    Public ReadOnly Property AvailablePlinesCount As Integer
        Get
            Dim iMcount As Integer = 0
            For i As Integer = 0 To ColDictionary.Count - 1
                Try
                    ' ElementAt walks the dictionary from the start on each pass. An entry whose
                    ' list is Nothing throws here, is skipped and contributes 0 to the total.
                    iMcount += ColDictionary.ElementAt(i).Value.AvailablePlines.Count
                Catch ex As Exception

                End Try

            Next
            Return iMcount
        End Get
    End Property

    Public ReadOnly Property ModifiedPlinesCount As Integer
        Get
            Dim iMcount As Integer = 0
            For i As Integer = 0 To ColDictionary.Count - 1
                Try
                    iMcount += ColDictionary.ElementAt(i).Value.ModifiedPlines.Count
                Catch ex As Exception

                End Try

            Next
            Return iMcount
        End Get
    End Property

    Public ReadOnly Property ErasedPlinesCount As Integer
        Get
            Dim iMcount As Integer = 0
            For i As Integer = 0 To ColDictionary.Count - 1
                Try
                    iMcount += ColDictionary.ElementAt(i).Value.ErasedPlines.Count
                Catch ex As Exception

                End Try

            Next
            Return iMcount
        End Get
    End Property
End Class
