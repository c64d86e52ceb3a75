''' <summary>
''' Collects the breakline vertices of the named surfaces into station data keyed by station along
''' the current alignment. For each surface, Execute walks its sorted breaklines, opens every 3D
''' polyline among the breakline entities in one transaction, and projects each vertex onto the
''' alignment. Each vertex yields a point holding its offset, the surface elevation at its XY, and
''' the surface name. Points from all surfaces that round to the same station share one StationData
''' entry.
''' </summary>
Public Class OperationExportSurfaceData
    Inherits OperationBase

    Private m_surfaces As String()

    Public Sub New(ByVal sectionSurfaceEditor As Editor, ByVal surfaces As String())
        MyBase.New(sectionSurfaceEditor)
        m_name = "Export Surface Data"
        m_surfaces = surfaces
    End Sub

    Public Overrides Sub Execute()
        Dim StationDataDics = New Dictionary(Of Double, StationData)

        ' All database reads happen in this single transaction. Finally disposes it whether or not
        ' Commit was reached.
        Dim tr As Autodesk.AutoCAD.DatabaseServices.Transaction = Main.DocumentTransactionManager.StartTransaction()
        Try
        For Each surface As String In m_surfaces
            Dim tinSurface As Autodesk.AECC.Interop.Land.AeccTinSurface = m_editor.Surfaces.Item(surface)

            Dim breaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(tinSurface)
            Dim breaklines2 As IList(Of StationData) = New List(Of StationData)

            For Each b As Autodesk.AECC.Interop.Land.AeccSurfaceBreakline In breaklines.Values

                For Each breakline As Autodesk.AutoCAD.Interop.Common.AcadEntity In CType(b.BreaklineEntities, Object())
                    ' Only Polyline3d entities are read; other breakline entity types are skipped.
                    Dim vertexID As Integer = 1
                    Dim entity As Autodesk.AutoCAD.DatabaseServices.DBObject = tr.GetObject(Autodesk.AutoCAD.DatabaseServices.DBObject.FromAcadObject(breakline), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    If TypeOf entity Is Autodesk.AutoCAD.DatabaseServices.Polyline3d Then
                        Dim breakline3d As Autodesk.AutoCAD.DatabaseServices.Polyline3d = CType(entity, Autodesk.AutoCAD.DatabaseServices.Polyline3d)
                        Dim startstationN As Double = 0
                        ' This empty StationData is replaced whenever a vertex opens a new
                        ' station. So breaklines2 later receives the last one created for this
                        ' polyline, or this empty one if every vertex fell on a station already
                        ' present.
                        Dim stationData As New StationData
                        For Each objId As Autodesk.AutoCAD.DatabaseServices.ObjectId In breakline3d
                            Dim ent1 As Autodesk.AutoCAD.DatabaseServices.DBObject = tr.GetObject(objId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                            If TypeOf ent1 Is Autodesk.AutoCAD.DatabaseServices.PolylineVertex3d Then
                                Dim vertex As Autodesk.AutoCAD.DatabaseServices.PolylineVertex3d = CType(ent1, Autodesk.AutoCAD.DatabaseServices.PolylineVertex3d)
                                Dim ele As Double = 0
                                Dim offset As Double = 0
                                Try
                                    ' StationOffset writes the vertex's station and offset along
                                    ' the current alignment into the ByRef variables startstationN
                                    ' and offset.
                                    CType(
                                    m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment, Autodesk.AECC.Interop.Land.IAeccAlignment).StationOffset(vertex.Position.X, vertex.Position.Y, startstationN, offset)
                                    ' The elevation is taken from the surface at the vertex's XY,
                                    ' not from the vertex's own Z.
                                    ele = CType(tinSurface, Autodesk.AECC.Interop.Land.IAeccTinSurface).FindElevationAtXY(vertex.Position.X, vertex.Position.Y) '找到所对应的高程
                                    Dim point_Station As New StationDataPoint(0, offset, ele, CType(tinSurface, Autodesk.AECC.Interop.Land.IAeccTinSurface).Name, 0)
                                    ' Stations are rounded to 3 decimals before grouping. Vertices
                                    ' at 125.4566 and 125.4571 both become 125.457 and land in one
                                    ' entry.
                                    Dim corstation = System.Math.Round(startstationN, 3)
                                    If StationDataDics.ContainsKey(corstation) Then
                                        StationDataDics(corstation).StationDataPoints.Add(point_Station)
                                    Else
                                        stationData = New StationData
                                        stationData.Station = corstation
                                        stationData.StationDataPoints.Add(point_Station)
                                        StationDataDics.Add(stationData.Station, stationData)
                                    End If
                                Catch ex As System.Exception
                                End Try
                            End If
                        Next
                        breaklines2.Add(stationData)
                    End If
                Next
            Next

        Next
        ' Committed only after every surface is processed; an exception escaping earlier skips
        ' Commit.
        tr.Commit()
        Finally
            tr.Dispose()
        End Try

    End Sub

End Class
