' Moves station-offset-elevation rows between comma-separated text files and the drawing.
' GetImportData reads a file, sorts its rows by surface, station and offset, and groups the points
' into StationData keyed by station. ExportSurfaceData calls GetExportDataEx, which walks the
' surface's breaklines in station order, projects each 3D polyline vertex onto the current section
' alignment and samples the surface elevation there. It then writes one row per point in the same
' five-field layout that the import reads. GetExportData does the same walk but returns one
' StationData per polyline in a list.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ACADLIB = Autodesk.AutoCAD.Interop.Common
Imports AECLAND = Autodesk.AECC.Interop.Land
Imports AeccDb = Autodesk.Civil.DatabaseServices
Imports System.Linq
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Public Class ManagerFiles
    Inherits ManagerBase

#Region "Constructors"
    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub
#End Region

#Region "Data Import"
    ''' Read station-offset-elevation data from CSV file and store in list of points 
    Public Function GetImportData(fileName As String) As IDictionary(Of Double, StationData)
        ' The result is keyed by station alone, so points from different surfaces at the same
        ' station share one entry. An empty dictionary comes back when the file is missing or has
        ' no valid rows.
        Dim data = New Dictionary(Of Double, StationData)()

        If System.IO.File.Exists(fileName) Then
            Dim line As String
            Dim station As Double
            Dim offset As Double
            Dim elevation As Double
            Dim pointNumber As Integer
            Dim surfaceName As String
            'Open the file to read from.

            Dim arrRawLines As String() = System.IO.File.ReadAllLines(fileName)
            Dim arrParts As String()

            ' --- FIRST PASS - READ-IN DATA
            Dim collection As New List(Of StationOffsetData)

            For count As Integer = 0 To arrRawLines.Length - 1
                line = arrRawLines(count)
                ' Lines starting with a semicolon are treated as comments, and blank lines are
                ' ignored.
                If line.StartsWith(";") Or String.IsNullOrEmpty(line) Then
                    ' --- nothing to do here
                Else
                    ' Empty fields are dropped before the count check, so a row is judged only by
                    ' its non-empty fields. Rows that do not yield exactly five are skipped, and a
                    ' field that fails to parse throws out of the method.
                    arrParts = line.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

                    If arrParts.Length = 5 Then
                        surfaceName = arrParts(0)
                        station = Double.Parse(arrParts(1))
                        offset = Double.Parse(arrParts(2))
                        elevation = Double.Parse(arrParts(3))
                        pointNumber = Integer.Parse(arrParts(4))
                        Dim sod = New StationOffsetData(surfaceName, station, offset, elevation, pointNumber)
                        collection.Add(sod)
                    End If
                End If
            Next

            ' --- SEOND PASS - SORT THEN LOAD DATA FROM FILE
            Dim lstSortedFromFile As New List(Of StationOffsetData)
            ' Sorting by surface, then station, then offset fixes the order in which points are
            ' added below. Example: rows (B,10,5), (A,10,-2), (A,20,0) sort to A/10/-2, A/20/0,
            ' B/10/5. Station 10 then gets A at -2 followed by B at 5, and station 20 gets A at 0.
            lstSortedFromFile = collection.OrderBy(Function(sod) sod.SurfaceName).ThenBy(Function(sod) sod.Station).ThenBy(Function(sod) sod.Offset).ToList()

            ' --- RE-WRITE THE IN-MEMORY FILE IN SORTED ORDER
            Dim sortedListOfStrings As New List(Of String)
            Dim str As String

            For Each sod In lstSortedFromFile
                str = ""

                ' Each sorted row is written back in the input's five-field layout, so the second
                ' loop can reuse the same parsing.
                str = sod.SurfaceName + "," + sod.Station.ToString() + "," + sod.Offset.ToString() + "," + sod.Elevation.ToString() + "," + sod.PointNumber.ToString()
                sortedListOfStrings.Add(str)
            Next

            ' --- PERFORM IMPORT FROM SORTED LIST
            arrRawLines = sortedListOfStrings.ToArray()

            For count As Integer = 0 To arrRawLines.Length - 1
                line = arrRawLines(count)
                If line.StartsWith(";") Or String.IsNullOrEmpty(line) Then
                    ' --- nothing to do here
                Else
                    arrParts = line.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

                    If arrParts.Length = 5 Then
                        surfaceName = arrParts(0)
                        station = Double.Parse(arrParts(1))
                        offset = Double.Parse(arrParts(2))
                        elevation = Double.Parse(arrParts(3))
                        pointNumber = Integer.Parse(arrParts(4))

                        ' The row's surface name travels with each point, since the station key
                        ' alone does not record it.
                        Dim sdpt = New StationDataPoint(pointNumber, offset, elevation, surfaceName, 0)

                        ' The first point at a station creates its StationData; later points with
                        ' the same parsed station value are appended in sorted order.
                        If data.ContainsKey(station) Then
                            data(station).StationDataPoints.Add(sdpt)
                        Else
                            Dim stationData = New StationData With {
                                .Station = station
                            }
                            stationData.StationDataPoints.Add(sdpt)
                            data.Add(station, stationData)
                        End If
                    End If
                End If
            Next
        Else
            ' A missing file is reported to the user rather than thrown, and the empty dictionary
            ' is still returned.
            MessageBox.Show("The file ' " + fileName + "' does not exist")
        End If

        Return data
    End Function
#End Region

#Region "Data Export"
    ''' Exports the specified surface vertex data to file
    Public Sub ExportSurfaceData(ByVal surfaceName As String, ByVal fileName As String)
        ' The writer is opened before the Try so that Finally can close it even when gathering the
        ' data throws. An existing file at that path is overwritten.
        Dim fileWriter As New StreamWriter(fileName)
        Try
        Dim ssdvData = GetExportDataEx(surfaceName)

        For Each key In ssdvData.Keys
            Dim sd = ssdvData(key)
            ' Point numbers restart at 1 for each station and follow the order in which points
            ' were added to it, not the numbers stored on them (GetExportDataEx stores 0).
            Dim pointNum As Integer = 1

            For Each sdp In sd.StationDataPoints
                Dim sb As New System.Text.StringBuilder()

                ' The row layout is surface,station,offset,elevation,number, matching what
                ' GetImportData parses, so an exported file can be imported back.
                sb.Append(surfaceName)
                sb.Append(",")
                sb.Append(key.ToString())
                sb.Append(",")
                sb.Append(sdp.Offset.ToString())
                sb.Append(",")
                sb.Append(sdp.Elevation.ToString())
                sb.Append(",")
                sb.Append(pointNum.ToString())

                fileWriter.WriteLine(sb.ToString())
                pointNum += 1
            Next
        Next

        Finally
        fileWriter.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Returns one StationData per 3D polyline found in the surface's breaklines, visited in the
    ''' ascending station order of the sorted dictionary. Entities of other types are skipped.
    ''' </summary>
    Public Function GetExportData(ByVal surfaceName As String) As IList(Of StationData)
        Dim surface As AECLAND.AeccTinSurface = m_editor.Surfaces(surfaceName)
        Dim sortedBreaklinesByStation As SortedDictionary(Of Double, AECLAND.AeccSurfaceBreakline) = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(surface)

        Dim pointCount As Integer = 0
        '
        ' --- TRANSACTION ---
        '
        Dim t As Transaction = Main.DocumentTransactionManager.StartTransaction()

        ' --- LOOP THROUGH ALL SECTIONS --- 
        '
        Dim data As New List(Of StationData)
        Dim stationData As StationData
        Try

        For Each breakline As AECLAND.AeccSurfaceBreakline In sortedBreaklinesByStation.Values
            Dim lstEntities As Object() = breakline.BreaklineEntities

            ' --- LOOP THROUGH SECTION ENTITIES --- 
            For Each entity As ACADLIB.AcadEntity In lstEntities
                ' Numbering restarts at 1 for each polyline entity.
                Dim pointNumber As Integer = 1

                ' --- GET THE ENTITY
                Dim dbObject As DBObject = t.GetObject(DBObject.FromAcadObject(entity), OpenMode.ForRead)

                If TypeOf dbObject Is Polyline3d Then
                    Dim p3dSection As Polyline3d = dbObject

                    Dim dDistFromOrigin As Double = 0


                    stationData = New StationData()

                    ' --- ENTITY TYPE: Polylines --- 
                    For Each id As ObjectId In p3dSection
                        Dim pvtxAs3d As DBObject = t.GetObject(id, OpenMode.ForRead)

                        If TypeOf pvtxAs3d Is PolylineVertex3d Then
                            Dim vtx As PolylineVertex3d = pvtxAs3d

                            Dim elevation As Double = 0
                            Dim offset As Double = 0

                            ' Projects the vertex XY onto the current section's alignment, filling
                            ' in the station and offset. A current section surface info must be
                            ' set before this runs.
                            m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment.StationOffset(vtx.Position.X, vtx.Position.Y, dDistFromOrigin, offset)

                            '
                            ' --- GET THE ELEVATION USING THE ORIGINAL APPROACH
                            '
                            elevation = surface.FindElevationAtXY(vtx.Position.X, vtx.Position.Y)

                            Dim sdp As New StationDataPoint(pointNumber, offset, elevation, surface.Name, 0)
                            ' Stations are rounded to three decimals; for example, 125.43267
                            ' becomes 125.433.
                            Dim station = Math.Round(dDistFromOrigin, 3)

                            ' This is overwritten for each vertex, so the entry ends up carrying
                            ' the rounded station of the polyline's last vertex.
                            stationData.Station = station

                            stationData.StationDataPoints.Add(sdp)
                            pointNumber = pointNumber + 1
                        End If
                    Next

                    data.Add(stationData)
                End If
            Next
        Next

        ' Only reads happen here. If the loop throws, Commit is skipped and the Dispose in Finally
        ' ends the transaction.
        t.Commit()
        Finally
        t.Dispose()
        End Try

        Return data
    End Function
    ''' <summary>
    ''' Unlike GetExportData, points are grouped into a dictionary by rounded station. Vertices from
    ''' any breakline whose stations round to the same value merge into one entry, and a polyline
    ''' spanning several stations is split across several entries, with points kept in vertex order.
    ''' </summary>
    Public Function GetExportDataEx(ByVal surfaceName As String) As Dictionary(Of Double, StationData)
        Dim data As New Dictionary(Of Double, StationData)
        '
        ' --- TRANSACTION ---
        '
        Dim t As Transaction = Main.DocumentTransactionManager.StartTransaction()
        Try


        Dim surface As AECLAND.AeccTinSurface = m_editor.Surfaces(surfaceName)
        Dim sortedBreaklinesByStation As SortedDictionary(Of Double, AECLAND.AeccSurfaceBreakline) = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(surface)

        '
        ' --- LOOP THROUGH ALL SECTIONS --- 
        '
        Dim list As New List(Of StationData)

        For Each breakline As AECLAND.AeccSurfaceBreakline In sortedBreaklinesByStation.Values
            Dim lstEntities As Object() = breakline.BreaklineEntities
            '
            ' --- LOOP THROUGH SECTION ENTITIES --- 
            '
            For Each entity As ACADLIB.AcadEntity In lstEntities
                Dim pointNumber As Integer = 1

                ' --- GET THE ENTITY
                Dim dbObject As DBObject = t.GetObject(DBObject.FromAcadObject(entity), OpenMode.ForRead)

                If TypeOf dbObject Is Polyline3d Then
                    Dim pline As Polyline3d = dbObject

                    Dim stationFromOrigin As Double = 0

                    Dim stationData As New StationData()

                    ' --- ENTITY TYPE: Polylines --- 
                    For Each id As ObjectId In pline
                        Dim pvtxAs3d As DBObject = t.GetObject(id, OpenMode.ForRead)

                        If TypeOf pvtxAs3d Is PolylineVertex3d Then
                            Dim vtx As PolylineVertex3d = pvtxAs3d

                            Dim elevation As Double = 0
                            Dim offset As Double = 0

                            ' Same projection as in GetExportData, relying on the current
                            ' section's alignment.
                            m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment.StationOffset(vtx.Position.X, vtx.Position.Y, stationFromOrigin, offset)

                            '
                            ' --- GET THE ELEVATION USING THE ORIGINAL APPROACH
                            '
                            elevation = surface.FindElevationAtXY(vtx.Position.X, vtx.Position.Y)

                            ' The point number is left at 0 here; ExportSurfaceData numbers the
                            ' points when writing.
                            Dim sdp As New StationDataPoint(0, offset, elevation, surface.Name, 0)
                            ' Example: vertices projecting to 100.0004, 100.0001 and 100.2 round
                            ' to 100, 100 and 100.2. The first registers key 100, the second is
                            ' appended to it, and the third gets a new key 100.2.
                            Dim station = Math.Round(stationFromOrigin, 3)

                            ' The first vertex at a new station registers this StationData
                            ' under that key. Later vertices with the same rounded station are
                            ' appended to the registered entry. A vertex at a further new
                            ' station gets its own entry.
                            If data.ContainsKey(station) Then
                                Dim sdtAdd As StationData = data.Item(station)
                                sdtAdd.StationDataPoints.Add(sdp)
                            ElseIf stationData.StationDataPoints.Count = 0 Then
                                stationData.Station = station
                                stationData.StationDataPoints.Add(sdp)
                                data.Add(stationData.Station, stationData)
                            Else
                                Dim sdtNew As New StationData With {
                                    .Station = station
                                }
                                sdtNew.StationDataPoints.Add(sdp)
                                data.Add(station, sdtNew)
                            End If
                        End If
                    Next

                    list.Add(stationData)
                End If
            Next
        Next

        t.Commit()
        Finally
        t.Dispose()
        End Try

        Return data
    End Function
#End Region
End Class
