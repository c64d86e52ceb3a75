' Holds the edit state of one section: the polylines available for editing, plus two lists of
' strings recording modified and erased polylines. The getters return the live lists, so callers
' add to them in place, while the setters swap in a different list reference. The Clear methods
' empty a list without replacing it.
Option Explicit On

Imports Autodesk.AutoCAD.DatabaseServices

Public Class SectionEditInfo
    ''' <summary>
    ''' Available polylines are held as objects, while modified and erased entries are kept only as
    ''' strings.
    ''' </summary>
    Private m_availableSectionPolylines As New List(Of Polyline)
    Private m_modifiedSectionPolylines As New List(Of String)
    Private m_erasedSectionPolylines As New List(Of String)

    Public Sub New()
        m_availableSectionPolylines = New List(Of Polyline)
        m_modifiedSectionPolylines = New List(Of String)
        m_erasedSectionPolylines = New List(Of String)
    End Sub
    Public Sub ClearAvailablePlines()
        m_availableSectionPolylines.Clear()
    End Sub
    Public Sub ClearModifiedPlines()
        m_modifiedSectionPolylines.Clear()
    End Sub
    Public Sub ClearErasedPlines()
        m_erasedSectionPolylines.Clear()
    End Sub
    Public Property AvailablePlines() As List(Of Polyline)
        Get
            Return m_availableSectionPolylines
        End Get
        Set(value As List(Of Polyline))
            m_availableSectionPolylines = value
        End Set
    End Property

    Public Property ModifiedPlines() As List(Of String)
        Get
            Return m_modifiedSectionPolylines
        End Get
        Set(value As List(Of String))
            m_modifiedSectionPolylines = value
        End Set
    End Property
    Public Property ErasedPlines() As List(Of String)
        Get
            Return m_erasedSectionPolylines
        End Get
        Set(value As List(Of String))
            m_erasedSectionPolylines = value
        End Set
    End Property

End Class
