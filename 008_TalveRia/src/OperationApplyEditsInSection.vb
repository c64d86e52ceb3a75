' Rebuilds the current section surfaces, then goes through every surface the editor holds and
' sorts out its temporary breaklines. A surface with only one section breakline has its temporary
' breaklines removed, created again, and its boundary updated. Any other surface loses its
' temporary breaklines and gets a boundary update, but only if one of its breaklines carries the
' single-section marker description. Once every surface is done, the current section surfaces are
' cleaned and loaded again with empty names.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land


Public Class OperationApplyEditsInSection
    Inherits OperationBase


    ' ======================================
    '             Constuctor
    ' ======================================

    ' Default constructor
    Public Sub New(ByVal sectionSurfaceEditor As TalveRia.Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Apply Edits In Section"
    End Sub


    ' ======================================
    '             Public functions
    ' ======================================

    ' Execute the operation
    Public Overrides Sub Execute()
        UtilityGeometry.SetSSEOperation = SSE_Operation.Edit


        m_editor.SectionManager.RebuildCurrentSectionSurfaces()

        ' Remove all temporary breaklines from the touching surfaces if only one section breakline
        Dim bRemoveTempBreaklines As Boolean = False
        For Each surface As AeccTinSurface In m_editor.Surfaces
            ' The flag is reassigned for each surface, so no result carries over from the previous
            ' one.
            bRemoveTempBreaklines = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(surface)
            If bRemoveTempBreaklines Then
                m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(surface, False)
                m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(surface)
                m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(surface, True)
            Else
                Dim tempBrklns As String = "TEMPORARY_BREAKLINES_FOR_SINGLE_SECTION"
                Dim bRemoveTempSingleSectionBreaklines = False
                ' The loop checks every breakline and only ever sets the flag, so a single
                ' matching description is enough to trigger removal.
                For Each brklne As AeccSurfaceBreakline In surface.Breaklines
                    Dim brklneDescription As String = brklne.Description
                    If brklneDescription = tempBrklns Then
                        bRemoveTempSingleSectionBreaklines = True
                    End If
                Next
                If bRemoveTempSingleSectionBreaklines Then
                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(surface, False)
                    m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(surface, True)
                End If

            End If
        Next
        m_editor.SectionManager.CleanCurrentSectionSurfaces("", False, False)
        m_editor.SectionManager.LoadCurrentSectionSurfaces("")
    End Sub
End Class
