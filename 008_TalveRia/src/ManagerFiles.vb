Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AECC.Interop.Land
Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms

''' <summary>
''' Reads section points from a five-field comma file into station groups, and writes a surface's
''' breakline points back out in the same layout.
''' </summary>
Public Class ManagerFiles 'parse and create input and output files
Inherits ManagerBase

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub

    ''' <summary>
    ''' Extract data from verifyStationData.dat that has been created with Check Sections
    ''' </summary>
    ''' <param name="fileName">Full path to file name</param>
    ''' <returns></returns>
    ''' <remarks>Build a dictionary of station data with key=station with the value dictionary of offset/elevation</remarks>
    Public Function GetImportData(ByVal fileName As String) As IDictionary(Of Double, StationData)
        'aszStationData  aszStation (string), adblStation,  adblMaxOffset,  adblElevation, ilat 
        Dim stationData As IDictionary(Of Double, StationData) = New Dictionary(Of Double, StationData)
        Dim value As String
        Dim station As Double
        Dim offset As Double
        Dim elevation As Double
        Dim pointNumber As Integer
        Dim surfaceName As String
        If File.Exists(fileName) Then
            Dim rows() As String = File.ReadAllLines(fileName)
            Dim offsetList As New List(Of Integer)
            Dim offsetListValues As New List(Of StationOffsetData)
            'aszStationData,  adblStation,  adblMaxOffset ,  adblElevation, ilat
            For i As Integer = 0 To rows.Length - 1
                value = rows(i)
                ' Lines starting with ";" are comments. Blank lines are skipped too.
                If value.StartsWith(";") Or String.IsNullOrEmpty(value) Then Continue For

                ' Empty fields are dropped, so doubled commas collapse. Any row that does not end
                ' up with exactly five fields is skipped without a message.
                Dim strArray() As String = value.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                If strArray.Length = 5 Then
                    surfaceName = strArray(0)
                    ' Double.Parse uses the invariant culture, Integer.Parse the current one. Neither is caught.
                    ' One bad number aborts the whole import.
                    station = Double.Parse(strArray(1), CultureInfo.InvariantCulture)
                    offset = Double.Parse(strArray(2), CultureInfo.InvariantCulture)
                    elevation = Double.Parse(strArray(3), CultureInfo.InvariantCulture)
                    pointNumber = Integer.Parse(strArray(4))

                    Dim objOffsetData As New StationOffsetData(surfaceName, station, offset, elevation, pointNumber)
                    offsetListValues.Add(objOffsetData)
                End If
            Next
            'now sort list
            Dim sortedOffsetListValues As New List(Of StationOffsetData)
            ' Sorting by surface, then station, then offset makes each station's points go into
            ' the dictionary in offset order. OrderBy is stable, so rows with equal keys keep
            ' their file order.
            sortedOffsetListValues = offsetListValues.OrderBy(Function(sod) sod.SurfaceName).ThenBy(Function(sod) sod.Station).ThenBy(Function(sod) sod.Offset).ToList()
            Dim resortedRows As New List(Of String)
            For Each sortedOffsetListValue As StationOffsetData In sortedOffsetListValues
                Dim newRow As String = ""
                ' Rows are rebuilt in the same five-field layout so the second pass can parse them
                ' exactly like the file rows.
                newRow = sortedOffsetListValue.SurfaceName & "," & sortedOffsetListValue.Station.ToString(CultureInfo.InvariantCulture) & "," & sortedOffsetListValue.Offset.ToString(CultureInfo.InvariantCulture) & "," & sortedOffsetListValue.Elevation.ToString(CultureInfo.InvariantCulture) & "," & sortedOffsetListValue.PointNumber.ToString
                resortedRows.Add(newRow)
            Next
            rows = resortedRows.ToArray
            'now parse the data
            For i As Integer = 0 To rows.Length - 1
                value = rows(i)
                If value.StartsWith(";") Or String.IsNullOrEmpty(value) Then Continue For

                Dim strArray() As String = value.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                If strArray.Length = 5 Then
                    Dim stationDataValue As New StationData
                    surfaceName = strArray(0)
                    station = Double.Parse(strArray(1), CultureInfo.InvariantCulture)
                    offset = Double.Parse(strArray(2), CultureInfo.InvariantCulture)
                    elevation = Double.Parse(strArray(3), CultureInfo.InvariantCulture)
                    pointNumber = Integer.Parse(strArray(4))

                    ' Imported points get surface code 0. The file's fifth field is kept as the point
                    ' number.
                    Dim surfaceCode As Integer = 0
                    Dim stationDataPoint As New StationDataPoint(pointNumber, offset, elevation, surfaceName, surfaceCode)
                    'now add to the station data dictionary
                    If stationData.ContainsKey(station) Then
                        stationData(station).StationDataPoints.Add(stationDataPoint)
                    Else
                        Dim newStationDataValue As New StationData
                        newStationDataValue.Station = station
                        newStationDataValue.StationDataPoints.Add(stationDataPoint)
                        stationData.Add(station, newStationDataValue)
                    End If
                End If
            Next
        Else
            ' A missing file is reported to the user and an empty dictionary is returned.
            Main.ShowMessageOkError("The file does not exist: " & fileName, Nothing)
        End If
        Return stationData
    End Function

    ''' <summary>
    ''' Export data to a csv file
    ''' </summary>
    ''' <param name="surfaceName"></param>
    ''' <param name="fileName"></param>
    ''' <remarks></remarks>
    Public Sub ExportSurfaceData(ByVal surfaceName As String, ByVal fileName As String)
        ' The file is overwritten, not appended to.
        Dim fileWriter As New StreamWriter(fileName)
        Try
        Dim exportData As Dictionary(Of Double, StationData) = Me.GetExportDataEx(surfaceName)
        For Each stationValue As Double In exportData.Keys
            Dim stationData As StationData = exportData(stationValue)
            ' The fifth column is renumbered from 1 within each station, so it gives the position
            ' in the list, not the stored point number. GetImportData re-sorts on read, so row order here
            ' does not affect a round trip.
            Dim pointNumber As Integer = 1
            For Each stationDataPoint As StationDataPoint In stationData.StationDataPoints
                Dim row As New System.Text.StringBuilder
                row.Append(surfaceName) : row.Append(",")
                row.Append(stationValue.ToString(CultureInfo.InvariantCulture)) : row.Append(",")
                row.Append(stationDataPoint.Offset.ToString(CultureInfo.InvariantCulture)) : row.Append(",")
                row.Append(stationDataPoint.Elevation.ToString(CultureInfo.InvariantCulture)) : row.Append(",")
                row.Append(pointNumber.ToString)
                fileWriter.WriteLine(row.ToString)
                pointNumber += 1
            Next
        Next
        Finally
            fileWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Build a list of StationData objects for a TIN surface based on its breaklines
    ''' </summary>
    ''' <param name="surfaceName"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' StationData.Station - Station
    ''' StationData.SurfacePoints - List of SurfaceDataPoint objects with:
    '''   Lap as integer
    '''   Offset as double
    '''   Elevation as double
    '''   SurfaceName as string
    '''   SurfaceIndex as integer
    ''' </remarks>
    Public Function GetExportData(ByVal surfaceName As String) As IList(Of StationData)
        ' Returns one StationData per 3D polyline breakline entity. Other entity types are
        ' ignored.
        Dim surface As AeccTinSurface = m_editor.Surfaces(surfaceName)
        Dim sortedBreaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(surface)

        Dim surfaceIndex As Integer = 0
        Dim ts As Transaction = Main.DocumentTransactionManager.StartTransaction()
        Dim result As IList(Of StationData) = New List(Of StationData)
        Try
        For Each breakline As AeccSurfaceBreakline In sortedBreaklines.Values
            For Each ent As AcadEntity In breakline.BreaklineEntities
                ' Point numbering restarts for every breakline entity.
                Dim pointNumber As Integer = 1
                Dim dbObj As DBObject = ts.GetObject(DBObject.FromAcadObject(ent), OpenMode.ForRead)
                If TypeOf dbObj Is Polyline3d Then
                    Dim pl3d As Polyline3d = dbObj
                    Dim offset As Double = 0.0
                    Dim stationDataValue As New StationData
                    For Each objId As ObjectId In pl3d
                        Dim dbObj2 As DBObject = ts.GetObject(objId, OpenMode.ForRead)
                        If TypeOf dbObj2 Is PolylineVertex3d Then
                            Dim pt As PolylineVertex3d = dbObj2
                            Dim elevation As Double = 0.0
                            Dim pointOffset As Double = 0.0
                            Try
                                ' StationOffset writes the station into offset and the
                                ' perpendicular distance into pointOffset.
                                m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment.StationOffset(pt.Position.X, pt.Position.Y, offset, pointOffset)
                                elevation = surface.FindElevationAtXY(pt.Position.X, pt.Position.Y)
                                Dim data As New StationDataPoint(pointNumber, pointOffset, elevation, surface.Name, surfaceIndex)
                                ' Rounding to 3 decimals makes near-equal stations match. For
                                ' example, 1250.0004 and 1249.9996 both become 1250.0. Each vertex
                                ' overwrites Station, so the last successful vertex sets it.
                                stationDataValue.Station = Math.Round(offset, 3)
                                stationDataValue.StationDataPoints.Add(data)
                                ' A vertex whose station or elevation lookup throws is skipped,
                                ' and pointNumber is not advanced, so numbering stays contiguous.
                                pointNumber += 1
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    result.Add(stationDataValue)
                End If
            Next
        Next
        ' The transaction is only read from. Committing it just ends it.
        ts.Commit()
        Finally
            ts.Dispose()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same breakline walk as GetExportData, but merges points into one StationData per rounded
    ''' station. Points from several polylines at one station end up together, each polyline's point numbers
    ''' starting at 1.
    ''' </summary>
    Public Function GetExportDataEx(ByVal surfaceName As String) As Dictionary(Of Double, StationData)
        Dim result As New Dictionary(Of Double, StationData)
        Dim ts As Transaction = Main.DocumentTransactionManager.StartTransaction()
        Try
        Dim surface As AeccTinSurface = m_editor.Surfaces(surfaceName)
        Dim sortedBreaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(surface)

        Dim stationData As IList(Of StationData) = New List(Of StationData)
        For Each breakline As AeccSurfaceBreakline In sortedBreaklines.Values
            For Each ent As AcadEntity In breakline.BreaklineEntities
                Dim pointNumber As Integer = 1
                Dim dbObj As DBObject = ts.GetObject(DBObject.FromAcadObject(ent), OpenMode.ForRead)
                If TypeOf dbObj Is Polyline3d Then
                    Dim pl3d As Polyline3d = dbObj
                    Dim offset As Double = 0.0
                    Dim stationDataValue As New StationData
                    For Each objId As ObjectId In pl3d
                        Dim dbObj2 As DBObject = ts.GetObject(objId, OpenMode.ForRead)
                        If TypeOf dbObj2 Is PolylineVertex3d Then
                            Dim pt As PolylineVertex3d = dbObj2
                            Dim elevation As Double = 0.0
                            Dim pointOffset As Double = 0.0
                            Try
                                m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment.StationOffset(pt.Position.X, pt.Position.Y, offset, pointOffset)
                                elevation = surface.FindElevationAtXY(pt.Position.X, pt.Position.Y)
                                Dim surfIndex As Integer = 0
                                Dim data As New StationDataPoint(pointNumber, pointOffset, elevation, surface.Name, surfIndex)
                                Dim stationDataValueStation As Double = Math.Round(offset, 3)
                                stationDataValue.Station = stationDataValueStation
                                ' The key is the rounded station, so float noise between polylines
                                ' of the same section does not create separate entries.
                                If result.ContainsKey(stationDataValue.Station) Then
                                    'add the data to the existing station data value
                                    Dim existingStationDataValue As StationData = result.Item(stationDataValue.Station)
                                    existingStationDataValue.StationDataPoints.Add(data)
                                Else
                                    Dim newStationDataValue As New StationData
                                    newStationDataValue.Station = stationDataValueStation
                                    newStationDataValue.StationDataPoints.Add(data)
                                    result.Add(stationDataValueStation, newStationDataValue)
                                End If

                                pointNumber += 1
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                    stationData.Add(stationDataValue)
                End If
            Next
        Next
        ts.Commit()
        Finally
            ts.Dispose()
        End Try
        Return result
    End Function
End Class
