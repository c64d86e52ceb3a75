' Trims, in a batch, one station's destination section polyline back to where it meets the target
' section polyline, at the left end, the right end or both, as the edit options ask. Each side
' calls FindIntersectPoints and reads the crossing from the shared UtilityGeometry.IntersectPoint.
' A side is trimmed only when the cut length is positive and no more than MaxTrimPercent of the
' destination polyline's length. When either side was trimmed the breakline is rewritten, and
' temporary breaklines are rebuilt whenever the surface holds a single section breakline. The
' three-argument Initialize must run before Execute so that the percentage is set.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


Public Class OperationBatchTrimAcrossSections
    Inherits OperationBatchEdit

    ''' <summary>
    ''' Supplies MaxTrimPercent, which caps how long a trimmed-off piece may be.
    ''' </summary>
    Private m_allTrimOption As TrimOption

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Batch Trim Across Sections"

    End Sub


    Public Overloads Function Initialize(ByVal editOption As EditOption, ByVal applyOption As ApplyOption, ByVal allTrimOption As TrimOption) As Boolean
        ' Calls the two-argument Initialize of the base OperationBatchEdit, so base setup must
        ' succeed before the trim option is stored.
        If Initialize(editOption, applyOption) = False Then
            Return False
        End If
        m_allTrimOption = allTrimOption
        Return True

    End Function


    Protected Overloads Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean
        breakline = Nothing

        Dim leftTrimmed As Boolean = False
        Dim leftSkipped As Boolean
        Dim rightTrimmed As Boolean = False
        leftSkipped = False
        Dim rightSkipped As Boolean = False
        Dim onlyOneSectionBreakline As Boolean

        UtilityGeometry.SetSSEOperation = SSE_Operation.Trim
        m_editor.EditForm.SetWaitDisplay(True, "trim " & GetStationNameWithUnit(), False)

        Try
            ' Sized for both polylines' vertex counts. The same list and point collection are
            ' passed to both the left and the right search.
            Dim vertexInfo As New ArrayList(m_targetPolyline.NumberOfVertices + m_destinationPolyline.NumberOfVertices)
            Dim intersectPoints As New Point2dCollection

            ' The limit is a share of the destination's current length. For example, a polyline
            ' 250.0 long with MaxTrimPercent 8 allows cuts of up to 20.0.
            Dim maxLength As Double = m_destinationPolyline.Length * m_allTrimOption.MaxTrimPercent / 100
            If m_editOption.EditOnLeft = True Then
                Dim distance As Double = UtilityGeometry.FindIntersectPoints(m_destinationPolyline, m_targetPolyline, True, True, vertexInfo, intersectPoints)
                If intersectPoints.Count > 0 Then
                    Dim p As Point2d = m_destinationPolyline.GetPoint2dAt(0)
                    Dim vertexOneCount As Integer = CInt(vertexInfo.Item(0))
                    Dim ip As Point2d = UtilityGeometry.IntersectPoint
                    ' vertexInfo(0) is compared as the index of the segment holding the crossing.
                    ' Index 0 with the crossing exactly on the first vertex means the left end
                    ' already meets the target.
                    If vertexOneCount = 0 AndAlso ip = p Then
                        m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfoMessage, m_name, "At station '" & GetStationNameWithUnit() & "', no left trimming needed as surface '" & m_editOption.DestinationSurface & "' already intersects surface '" & m_editOption.TargetSurface & "' at the left end point.")
                        leftSkipped = True

                    ElseIf distance > maxLength Then
                        m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfoMessage, m_name, "At station '" & GetStationNameWithUnit() & "', no left trim, length exceeds allowed percentage " & m_allTrimOption.MaxTrimPercent.ToString("0.00") & "%.")
                        leftSkipped = True

                    ElseIf distance > 0.0 Then
                        UtilityGeometry.TrimLeft(m_destinationPolyline, vertexOneCount, ip)
                        ' leftSkipped is also set after a trim, so the "does not intersect"
                        ' message below is logged only when no branch handled the left side, as
                        ' with no crossing or a non-positive distance.
                        leftSkipped = True
                        leftTrimmed = True

                    End If
                End If
                If leftSkipped = False Then
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfoMessage, m_name, "At station '" & GetStationNameWithUnit() & "', no left trimming done as surface '" & m_editOption.DestinationSurface & "' does not intersect surface '" & m_editOption.TargetSurface & "' at the left end point.")

                End If
            End If
            If m_editOption.EditOnRight = True Then
                Dim distance As Double = UtilityGeometry.FindIntersectPoints(m_destinationPolyline, m_targetPolyline, False, True, vertexInfo, intersectPoints)
                If intersectPoints.Count > 0 Then
                    Dim p As Point2d = m_destinationPolyline.GetPoint2dAt(m_destinationPolyline.NumberOfVertices - 1)
                    Dim vertexOneCount As Integer = CInt(vertexInfo.Item(0))
                    Dim ip As Point2d = UtilityGeometry.IntersectPoint
                    ' NumberOfVertices - 2 is the index of the last segment (5 vertices give
                    ' segment 3), so this mirrors the left-end test at the final vertex.
                    If vertexOneCount = m_destinationPolyline.NumberOfVertices - 2 AndAlso ip = p Then
                        m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfoMessage, m_name, "At station '" & GetStationNameWithUnit() & "', no right trimming needed as surface '" & m_editOption.DestinationSurface & "' already intersects surface '" & m_editOption.TargetSurface & "' at the right end point.")
                        rightSkipped = True

                    ElseIf distance > maxLength Then
                        m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfoMessage, m_name, "At station '" & GetStationNameWithUnit() & "', no right trim, length exceeds allowed percentage " & m_allTrimOption.MaxTrimPercent.ToString("0.00") & "%.")
                        rightSkipped = True

                    ElseIf distance > 0.0 Then
                        ' Runs after any left trim, so the end point and vertex count read above
                        ' already reflect the left edit.
                        UtilityGeometry.TrimRight(m_destinationPolyline, vertexOneCount, ip)
                        rightSkipped = True
                        rightTrimmed = True

                    End If
                End If
                If rightSkipped = False Then
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInfoMessage, m_name, "At station '" & GetStationNameWithUnit() & "', no right trimming done as surface '" & m_editOption.DestinationSurface & "' does not intersect surface '" & m_editOption.TargetSurface & "' at the right end point.")

                End If
            End If
            ' Only a trim rewrites the breakline; otherwise breakline stays Nothing and Execute
            ' returns False.
            If leftTrimmed = True OrElse rightTrimmed = True Then
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_ssInfo, m_destinationPolyline, False)

            End If

            ' Runs whether or not anything was trimmed, so a single-breakline surface has its
            ' temporary breaklines refreshed even at a skipped station.
            onlyOneSectionBreakline = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)
            If onlyOneSectionBreakline = True Then
                m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)

            End If

        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage, m_name, "Unable to trim surface '" & m_editOption.DestinationSurface & "' against surface '" & m_editOption.TargetSurface & "' at station '" & GetStationNameWithUnit() & "' - Reason: " & ex.Message)
            breakline = Nothing

        End Try
        Return (breakline Is Nothing) = False

    End Function

End Class
