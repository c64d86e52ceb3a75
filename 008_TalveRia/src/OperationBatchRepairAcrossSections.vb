' Repairs one station's section breakline in a batch by making its destination polyline run left
' to right. When the first vertex lies at a larger X than the last, the vertices are swapped and
' the breakline is rewritten from the polyline. If the destination surface then holds a single
' section breakline, its temporary breaklines are rebuilt. Execute reports success only through
' the returned breakline, so a station that needs no reversal counts as not edited.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


Public Class OperationBatchRepairAcrossSections
    Inherits OperationBatchEdit


    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Batch Repair Across Sections"

    End Sub


    Public Overloads Function Initialize(ByVal editOption As EditOption, ByVal applyOption As ApplyOption) As Boolean
        If MyBase.Initialize(editOption, applyOption) = False Then
            Return False
        End If
        Return True

    End Function


    Protected Overloads Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean
        Dim reversed As Boolean = False
        Dim repaired As Boolean

        breakline = Nothing
        UtilityGeometry.SetSSEOperation = SSE_Operation.Repair
        m_editor.EditForm.SetWaitDisplay(True, "repair " & GetStationNameWithUnit(), False)

        Try
            ' Only the end vertices' X values are compared. For example, a first X of 12.0 and a
            ' last X of 3.5 triggers the swap, while equal X values leave the polyline as it is.
            If m_destinationPolyline.GetPoint2dAt(0).X > m_destinationPolyline.GetPoint2dAt(m_destinationPolyline.NumberOfVertices - 1).X Then
                UtilityGeometry.SwapPoints(m_destinationPolyline)
                reversed = True
            End If

            If reversed = True Then
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_ssInfo, m_destinationPolyline, False)
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfoMessage, m_name, "At station '" & GetStationNameWithUnit() & "', vertices reversed for proper left to right orientation '" & m_editOption.DestinationSurface & "'")
                repaired = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)
                If repaired Then
                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                    m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)

                End If
            End If

        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage, m_name, "Unable to repair surface '" & m_editOption.DestinationSurface & "' at station '" & GetStationNameWithUnit() & "' - Reason: " & ex.Message)
            breakline = Nothing

        End Try
        ' True only when UpdateSurfaceBreakline returned a breakline; an exception or a polyline
        ' already running left to right yields False.
        Return (breakline Is Nothing) = False

    End Function

End Class
