' Holds the edit state of one section: polylines still available, plus names of surfaces whose
' polylines were modified or erased. Each list is reachable through Set/Get methods,
' Add/Remove/Clear methods or a property, and all of them read and write the same three fields. A
' list obtained one way therefore reflects changes made another way. Setters store the caller's
' list object itself, so later changes on either side are shared.
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Collections.Generic

Public Class SectionEditInfo
    Private m_availableSectionPolylines As List(Of Polyline) = New List(Of Polyline)()
    Private m_modifiedSectionPolylines As List(Of String) = New List(Of String)()
    Private m_erasedSectionPolylines As List(Of String) = New List(Of String)()

    ''' <summary>
    ''' Repeats the field initializers, so each new instance starts with three empty lists.
    ''' </summary>
    Public Sub New()
        ' to avoid accidental null references
        m_availableSectionPolylines = New List(Of Polyline)()
        m_modifiedSectionPolylines = New List(Of String)()
        m_erasedSectionPolylines = New List(Of String)()
    End Sub

    ''' <summary>
    ''' Passing Nothing here, to the other setters or to the properties makes later Add, Remove and
    ''' Clear calls on that list throw NullReferenceException.
    ''' </summary>
    Public Sub SetAvailablePlines(availablePlines As List(Of Polyline))
        m_availableSectionPolylines = availablePlines
    End Sub

    Public Sub SetModifiedPlines(modifiedPlines As List(Of String))
        m_modifiedSectionPolylines = modifiedPlines
    End Sub

    Public Sub SetErasedPlines(erasedPlines As List(Of String))
        m_erasedSectionPolylines = erasedPlines
    End Sub

    Public Function GetAvailablePlines() As List(Of Polyline)
        Return m_availableSectionPolylines
    End Function

    Public Function GetModifiedPlines() As List(Of String)
        Return m_modifiedSectionPolylines
    End Function

    Public Function GetErasedPlines() As List(Of String)
        Return m_erasedSectionPolylines
    End Function

    Public Sub AddAvailablePlines(pl As Polyline)
        m_availableSectionPolylines.Add(pl)
    End Sub

    ''' <summary>
    ''' Duplicate names are allowed; the matching Remove drops only the first occurrence.
    ''' </summary>
    Public Sub AddModifiedPlines(sSurfaceName As String)
        m_modifiedSectionPolylines.Add(sSurfaceName)
    End Sub

    Public Sub AddErasedPlines(sSurfaceName As String)
        m_erasedSectionPolylines.Add(sSurfaceName)
    End Sub

    Public Sub RemoveAvailablePline(pl As Polyline)
        ' List.Remove does nothing when the polyline is not in the list.
        m_availableSectionPolylines.Remove(pl)
    End Sub

    Public Sub RemoveModifiedPline(sSurfaceName As String)
        m_modifiedSectionPolylines.Remove(sSurfaceName)
    End Sub

    Public Sub RemoveErasedPline(sSurfaceName As String)
        m_erasedSectionPolylines.Remove(sSurfaceName)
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

    ' removes all items in SectionEditInfo
    Public Sub RemoveAll()
        ' Clears the lists in place, so any list handed out earlier is seen empty as well.
        m_availableSectionPolylines.Clear()
        m_modifiedSectionPolylines.Clear()
        m_erasedSectionPolylines.Clear()
    End Sub

    Public Property AvailablePlines() As List(Of Polyline)
        Get
            Return m_availableSectionPolylines
        End Get
        Set(ByVal value As List(Of Polyline))
            m_availableSectionPolylines = value
        End Set
    End Property

    Public Property ModifiedPlines() As List(Of String)
        Get
            Return m_modifiedSectionPolylines
        End Get
        Set(ByVal value As List(Of String))
            m_modifiedSectionPolylines = value
        End Set
    End Property

    Public Property ErasedPlines() As List(Of String)
        Get
            Return m_erasedSectionPolylines
        End Get
        Set(ByVal value As List(Of String))
            m_erasedSectionPolylines = value
        End Set
    End Property
End Class
