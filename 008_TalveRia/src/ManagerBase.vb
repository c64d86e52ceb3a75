''' <summary>
''' Holds the Editor given at construction in m_editor for derived classes to use.
''' </summary>
Public Class ManagerBase

    Protected m_editor As Editor = Nothing

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        m_editor = sectionSurfaceEditor
    End Sub

End Class
