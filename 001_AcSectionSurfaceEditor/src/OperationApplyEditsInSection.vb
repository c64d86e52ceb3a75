' Rebuilds the current section surfaces, then reconciles temporary breaklines and boundaries on
' every surface the editor holds, and finishes by cleaning and reloading the current section
' surfaces.
Imports Autodesk.AECC.Interop.Land

Public Class OperationApplyEditsInSection
    Inherits OperationBase

    Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Apply Edits In Section"
    End Sub

    Public Overrides Sub Execute()

        UtilityGeometry.SetSSEOperation = SSE_Operation.Edit
        m_editor.SectionManager.RebuildCurrentSectionSurfaces()

        Dim updateSSorSoundingOnly As Boolean = False
        Dim surface As AeccTinSurface
        For Each surface In m_editor.Surfaces
            ' Where this returns True, the temporary breaklines are recreated. Other surfaces only
            ' lose them, and only when a breakline carrying the marker description exists, so
            ' untouched surfaces skip the boundary update.
            updateSSorSoundingOnly = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(surface)
            If updateSSorSoundingOnly Then
                m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(surface, False)
                m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(surface)
                m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(surface, True)
            Else
                Dim temBreaklineName As String = "TEMPORARY_BREAKLINES_FOR_SINGLE_SECTION"
                Dim existed As Boolean = False
                Dim breakline As AeccSurfaceBreakline
                Dim description As String
                ' Every breakline description is compared with the marker; a match sets existed,
                ' but the loop still runs to the end.
                For Each breakline In surface.Breaklines
                    description = breakline.Description
                    If description = temBreaklineName Then
                        existed = True
                    End If
                Next
                If existed Then
                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(surface, False)
                    m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(surface, True)
                End If
            End If
        Next
        m_editor.SectionManager.CleanCurrentSectionSurfaces()
        m_editor.SectionManager.LoadCurrentSectionSurfaces()

    End Sub
End Class
