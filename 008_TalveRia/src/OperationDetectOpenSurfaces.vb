''' <summary>
''' Scans each sample line of a section surface info and, at each station, reports every surface
''' except the original ground whose cross-section polyline has an end that touches no other
''' surface's polyline. Execute asks the polyline manager for one 2D polyline per surface at the
''' station. It passes them to DetectOpenSurface along with a station tree node held ByRef, and that
''' node is created only when an open end is found. Initialize should set the ground name before
''' Execute runs. Results go into the form's surface-name tree view, which Execute clears first.
''' </summary>
Public Class OperationDetectOpenSurfaces
    Inherits OperationBase

    Private m_originalGroundSurface As String

    ''' <summary>
    ''' The close tolerance decides whether an end point touches another polyline. The overlap
    ''' tolerance rejects a touch where the end segment lies along the other polyline's own end
    ''' segment.
    ''' </summary>
    Private m_closeTolerance As Autodesk.AutoCAD.Geometry.Tolerance
    Private m_overlapTolerance As Autodesk.AutoCAD.Geometry.Tolerance

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Detect Open Surfaces"
        m_closeTolerance = New Autodesk.AutoCAD.Geometry.Tolerance(0.001, 0.001)
        m_overlapTolerance = New Autodesk.AutoCAD.Geometry.Tolerance(0.001, 0.001)
    End Sub

    Public Overrides Function IsBatchOperation() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns False and keeps the previous name when given a null or empty name.
    ''' </summary>
    Public Function Initialize(ByVal originalGroundSurface As String) As Boolean
        If String.IsNullOrEmpty(originalGroundSurface) Then
            Return False
        End If

        m_originalGroundSurface = originalGroundSurface
        Return True
    End Function

    Public Overrides Sub Execute()
        ' If no info is returned, nothing runs and the tree view is left as it was.
        Dim ssInfo As SectionSurfaceInfo = m_editor.SectionManager.CreateSectionSurfaceInfo(0)
        If Not ssInfo Is Nothing Then
            m_editor.EditForm.ControlDetectOpenSurfaces.TreeViewSurfaceNames.Nodes.Clear()

            For Each sampleLine As Autodesk.AECC.Interop.Land.AeccSampleLine In ssInfo.SampleLines
                ssInfo.SetSampleLine(sampleLine)
                ' The node starts as Nothing for each station and is only created inside
                ' DetectOpenSurface on the first open surface, so stations with no open surfaces
                ' add no node.
                Dim stationNode As System.Windows.Forms.TreeNode = Nothing
                Dim polylines2d As Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.Polyline) = m_editor.PolylineManager.Create2DPolylinesAtStation(ssInfo)
                If Not polylines2d Is Nothing Then
                    For Each surfaceName As String In polylines2d.Keys
                        ' The ground surface is never tested itself, but it stays in the
                        ' dictionary and can still close another surface's ends.
                        If surfaceName.CompareTo(m_originalGroundSurface) <> 0 Then
                            Dim stationName As String = m_editor.FormatStationNameWithUnit(ssInfo.GetStationName())
                            DetectOpenSurface(surfaceName, stationName, polylines2d, stationNode)
                        End If
                    Next

                    If Not stationNode Is Nothing Then
                        m_editor.EditForm.ControlDetectOpenSurfaces.TreeViewSurfaceNames.Nodes.Add(stationNode)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub DetectOpenSurface(ByVal surfaceName As String, ByVal stationName As String, ByVal polylines2d As Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.Polyline), ByRef stationNode As System.Windows.Forms.TreeNode)
        Try
            Dim polyline1 As Autodesk.AutoCAD.DatabaseServices.Polyline = polylines2d(surfaceName)
            Dim startLineSegment1 As Autodesk.AutoCAD.Geometry.LineSegment2d = polyline1.GetLineSegment2dAt(0)
            ' For n vertices there are n-1 segments, so index n-2 is the last one; with 5 vertices
            ' the end segment is index 3. A polyline with fewer than two vertices fails here and
            ' is handled by the Catch.
            Dim endLineSegment1 As Autodesk.AutoCAD.Geometry.LineSegment2d = polyline1.GetLineSegment2dAt(polyline1.NumberOfVertices - 2)

            ' These flags persist across every other surface, so a left end touching one surface
            ' and a right end touching another together count as closed.
            Dim onLeftEnd As Boolean = False
            Dim onRightEnd As Boolean = False
            Dim onBothEnds As Boolean = False

            For Each polyline2Name As String In polylines2d.Keys
                If polyline2Name.CompareTo(surfaceName) <> 0 Then
                    Dim polyline2 As Autodesk.AutoCAD.DatabaseServices.Polyline = polylines2d(polyline2Name)
                    For i As Integer = 0 To polyline2.NumberOfVertices - 2
                        Dim lineSegment2d As Autodesk.AutoCAD.Geometry.LineSegment2d = polyline2.GetLineSegment2dAt(i)
                        If Not onLeftEnd Then
                            onLeftEnd = lineSegment2d.IsOn(startLineSegment1.StartPoint, m_closeTolerance)
                            ' On the other polyline's first segment, a touch only counts if this
                            ' polyline's second vertex is not also on it, which rules out
                            ' overlapping first segments. The flag can still turn True on a later
                            ' segment.
                            If onLeftEnd AndAlso i = 0 Then
                                onLeftEnd = Not lineSegment2d.IsOn(startLineSegment1.EndPoint, m_overlapTolerance)
                            End If
                        End If

                        If Not onRightEnd Then
                            onRightEnd = lineSegment2d.IsOn(endLineSegment1.EndPoint, m_closeTolerance)
                            ' This mirrors the left-end rule for the other polyline's last
                            ' segment.
                            If onRightEnd AndAlso i = (polyline2.NumberOfVertices - 2) Then
                                onRightEnd = Not lineSegment2d.IsOn(endLineSegment1.StartPoint, m_overlapTolerance)
                            End If
                        End If

                        If onLeftEnd AndAlso onRightEnd Then
                            onBothEnds = True
                            Exit For
                        End If
                    Next
                End If

                If onBothEnds Then
                    Exit For
                End If
            Next

            If Not onBothEnds Then
                If stationNode Is Nothing Then
                    stationNode = New System.Windows.Forms.TreeNode
                    stationNode.Text = stationName
                End If

                Dim open As String = String.Empty
                ' The label names the end that stayed open. If only the left end touched,
                ' onLeftEnd is True and onRightEnd is False, so the surface is listed as "RIGHT
                ' END OF: name".
                If onRightEnd Then
                    open = "LEFT  END OF: "
                ElseIf onLeftEnd Then
                    open = "RIGHT END OF: "
                Else
                    open = "BOTH ENDS OF: "
                End If

                stationNode.Nodes.Add(open & surfaceName)
            End If
        Catch ex As System.Exception
            ' Failures are logged and the surface is skipped. stationNode keeps its state, so
            ' other surfaces at the same station are still reported.
            m_editor.EventMessageLogger.LogMessage(CType(3, Autodesk.AECC.Interop.Land.AeccEventMessageType), m_name,
                                                   "Unable to detect open surface for '" + surfaceName + "' at station '" + stationName + "' - Reason: " + ex.Message)
        End Try
    End Sub

End Class
