Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices

''' <summary>
''' Helpers the subassemblies share: the origin and alignment of the current section, targets,
''' surface sampling along the section, messages, point lists and station tables.
''' </summary>
Public Module Utilities

    ''' <summary>The version a subassembly is drawn with when the engine holds no saved one.</summary>
    Public Const CurrentVersion As String = "1.3"

    ''' <summary>
    ''' The version the subassembly's values were saved with (the engine's "Version" text); the
    ''' current version when there is none. Callers compare it as a number.
    ''' </summary>
    Public Function GetVersion(corridorState As CorridorState) As String
        Try
            Dim sVersion As String = corridorState.ParamsString.Value("Version")
            If Not String.IsNullOrEmpty(sVersion) AndAlso Val(sVersion) > 0 Then Return sVersion
        Catch
        End Try
        Return CurrentVersion
    End Function

    ''' <summary>The baseline alignment and the origin (station, offset, elevation) of the section being drawn.</summary>
    Public Sub GetAlignmentAndOrigin(corridorState As CorridorState, ByRef alignmentId As ObjectId, ByRef origin As PointInMem)
        alignmentId = corridorState.CurrentAlignmentId
        If origin Is Nothing Then origin = New PointInMem
        origin.Station = corridorState.CurrentStation
        origin.Offset = corridorState.CurrentOffset
        origin.Elevation = corridorState.CurrentElevation
    End Sub

    ''' <summary>
    ''' The offset of an offset target from the alignment at the station, on the given side (Both for
    ''' either). targetX and targetY get the target point in the drawing. False when the target gives
    ''' no offset there.
    ''' </summary>
    Public Function CalcAlignmentOffsetToThisAlignment(alignmentId As ObjectId, station As Double, target As WidthOffsetTarget,
                                                       side As AlignmentSide, ByRef offset As Double,
                                                       ByRef targetX As Double, ByRef targetY As Double) As Boolean
        If target Is Nothing Then Return False
        Try
            Dim x, y As Double
            offset = target.GetDistanceToAlignment(alignmentId, station, side, x, y)
            targetX = x
            targetY = y
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Side parameter 1 is the left side; any other value is the right.</summary>
    Public Function GetSide(side As Long) As AlignmentSide
        Return If(side = 1, AlignmentSide.Left, AlignmentSide.Right)
    End Function

    Public Sub RecordError(corridorState As CorridorState, errorCode As CorridorError, description As String, source As String)
        corridorState.RecordError(errorCode, CorridorErrorLevel.Error, description, source, True)
    End Sub

    Public Sub RecordWarning(corridorState As CorridorState, errorCode As CorridorError, description As String, source As String)
        corridorState.RecordError(errorCode, CorridorErrorLevel.Warning, description, source, True)
    End Sub

    Public Sub RecordInfo(corridorState As CorridorState, errorCode As CorridorError, description As String, source As String)
        corridorState.RecordError(errorCode, CorridorErrorLevel.Information, description, source, True)
    End Sub

    ''' <summary>The surface elevation at an absolute offset in the section at the station. False off the surface.</summary>
    Public Function CalcElevationOnSurface(tm As TransactionManager, surfaceId As ObjectId, alignmentId As ObjectId,
                                           station As Double, offset As Double, ByRef elevation As Double) As Boolean
        Try
            Dim surface As TinSurface = tm.GetObject(surfaceId, OpenMode.ForRead, False)
            Dim alignment As Alignment = tm.GetObject(alignmentId, OpenMode.ForRead, False)
            Dim x, y As Double
            alignment.PointLocation(station, offset, x, y)
            elevation = surface.FindElevationAtXY(x, y)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The surface profile of the section at the station from fromOffset to toOffset: both ends and
    ''' every place the section crosses a triangle edge, as absolute (offset, elevation), in order
    ''' from fromOffset. Nothing when the surface or alignment cannot be read.
    ''' </summary>
    Private Function SurfaceProfile(tm As TransactionManager, surfaceId As ObjectId, alignmentId As ObjectId,
                                    station As Double, fromOffset As Double, toOffset As Double) As List(Of Double())
        Try
            Dim surface As TinSurface = tm.GetObject(surfaceId, OpenMode.ForRead, False)
            Dim alignment As Alignment = tm.GetObject(alignmentId, OpenMode.ForRead, False)
            Return surface.SampleSection(alignment, station, fromOffset, toOffset)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks the section from fromOffset towards toOffset and gives the last point that is still on
    ''' the surface (absolute offset x and elevation z). False when fromOffset is off the surface.
    ''' </summary>
    Public Function CalcLastPointOnSurface(tm As TransactionManager, surfaceId As ObjectId, alignmentId As ObjectId,
                                           station As Double, fromOffset As Double, toOffset As Double,
                                           ByRef elevation As Double, ByRef offset As Double) As Boolean
        Dim profile As List(Of Double()) = SurfaceProfile(tm, surfaceId, alignmentId, station, fromOffset, toOffset)
        If profile Is Nothing OrElse profile.Count = 0 OrElse Math.Abs(profile(0)(0) - fromOffset) > 0.000001 Then Return False
        Dim last As Integer = 0
        ' The samples are contiguous while each one follows the previous without a gap off the surface.
        While last + 1 < profile.Count AndAlso profile(last + 1)(2) = 0
            last += 1
        End While
        offset = profile(last)(0)
        elevation = profile(last)(1)
        Return True
    End Function

    ''' <summary>
    ''' Appends the surface points of the section from x1 to x2 (offsets relative to the origin) to
    ''' xs and ys after their last entries: first the point at x1, then each break in between, last
    ''' the point at x2, all relative to the origin. A break closer than tolerance to the point
    ''' before it, or to x2, is left out. False when either end is off the surface.
    ''' </summary>
    Public Function CalcPointsOnSurface(tm As TransactionManager, surfaceId As ObjectId, alignmentId As ObjectId,
                                        station As Double, x1 As Double, x2 As Double, origin As IPoint,
                                        ByRef xs As Double(), ByRef ys As Double(), tolerance As Double) As Boolean
        Dim profile As List(Of Double()) = SurfaceProfile(tm, surfaceId, alignmentId, station, origin.Offset + x1, origin.Offset + x2)
        If profile Is Nothing OrElse profile.Count < 2 Then Return False
        If Math.Abs(profile(0)(0) - (origin.Offset + x1)) > 0.000001 OrElse Math.Abs(profile(profile.Count - 1)(0) - (origin.Offset + x2)) > 0.000001 Then Return False
        For i As Integer = 1 To profile.Count - 1
            If profile(i)(2) <> 0 Then Return False
        Next
        Dim kept As New List(Of Double())
        kept.Add(profile(0))
        For i As Integer = 1 To profile.Count - 2
            If Math.Abs(profile(i)(0) - kept(kept.Count - 1)(0)) > tolerance AndAlso
               Math.Abs(profile(i)(0) - profile(profile.Count - 1)(0)) > tolerance Then kept.Add(profile(i))
        Next
        kept.Add(profile(profile.Count - 1))
        Dim first As Integer = If(xs Is Nothing, 0, xs.Length)
        ReDim Preserve xs(first + kept.Count - 1)
        ReDim Preserve ys(first + kept.Count - 1)
        For i As Integer = 0 To kept.Count - 1
            xs(first + i) = kept(i)(0) - origin.Offset
            ys(first + i) = kept(i)(1) - origin.Elevation
        Next
        Return True
    End Function

    ''' <summary>
    ''' The surface points of the section from fromOffset to toOffset as absolute offsets X and
    ''' elevations Y: index 0 is left for the caller, 1 is the point at fromOffset, the last is the
    ''' point at toOffset, the breaks lie in between (closer than tolerance are left out).
    ''' </summary>
    Public Function CalcPointsOnSurfaceABS(tm As TransactionManager, surfaceId As ObjectId, alignmentId As ObjectId,
                                           station As Double, fromOffset As Double, toOffset As Double,
                                           ByRef X As Double(), ByRef Y As Double(), tolerance As Double) As Boolean
        Dim xs(0) As Double, ys(0) As Double
        Dim origin As New PointInMem(station, 0.0, 0.0)
        If Not CalcPointsOnSurface(tm, surfaceId, alignmentId, station, fromOffset, toOffset, origin, xs, ys, tolerance) Then Return False
        X = xs
        Y = ys
        Return True
    End Function

    ''' <summary>
    ''' Fills in the strip bottom between offset N-1 and offset N so that it follows the ground: each
    ''' ground break between OG(N-1) and OG(N) is inserted before N with its ground elevation CG, a
    ''' depth Slope interpolated along the offsets and the bottom DG = CG + Slope; Sort is 0 for an
    ''' inserted point. N ends on the original point, whose bottom DG is set too. MG is the number of
    ''' the offset being placed. False when the ground cannot be sampled.
    ''' </summary>
    Public Function CalcPointsBelowSurface(tm As TransactionManager, surfaceId As ObjectId, alignmentId As ObjectId,
                                           station As Double, ByRef N As Integer, MG As Integer,
                                           ByRef OG As Double(), ByRef DG As Double(), ByRef Slope As Double(),
                                           ByRef CG As Double(), ByRef Sort As Integer()) As Boolean
        If N < 1 Then Return False
        Dim profile As List(Of Double()) = SurfaceProfile(tm, surfaceId, alignmentId, station, OG(N - 1), OG(N))
        If profile Is Nothing OrElse profile.Count < 2 Then Return False
        Dim inner As New List(Of Double())
        For i As Integer = 1 To profile.Count - 2
            If profile(i)(2) = 0 AndAlso Math.Abs(profile(i)(0) - OG(N - 1)) > 0.001 AndAlso Math.Abs(profile(i)(0) - OG(N)) > 0.001 Then inner.Add(profile(i))
        Next
        Dim k As Integer = inner.Count
        If k > 0 Then
            Dim top As Integer = OG.GetUpperBound(0)
            ReDim Preserve OG(top + k) : ReDim Preserve DG(top + k) : ReDim Preserve Slope(top + k)
            ReDim Preserve CG(top + k) : ReDim Preserve Sort(top + k)
            For i As Integer = top To N Step -1
                OG(i + k) = OG(i) : DG(i + k) = DG(i) : Slope(i + k) = Slope(i) : CG(i + k) = CG(i) : Sort(i + k) = Sort(i)
            Next
            For j As Integer = 0 To k - 1
                Dim idx As Integer = N + j
                OG(idx) = inner(j)(0)
                CG(idx) = inner(j)(1)
                Slope(idx) = Slope(N - 1) + (OG(idx) - OG(N - 1)) / (OG(N + k) - OG(N - 1)) * (Slope(N + k) - Slope(N - 1))
                DG(idx) = CG(idx) + Slope(idx)
                Sort(idx) = 0
            Next
            N += k
        End If
        Sort(N) = MG
        DG(N) = CG(N) + Slope(N)
        Return True
    End Function

    ''' <summary>
    ''' A list of point numbers and ranges reduced to digits, commas and dashes ("P1, 3-5" gives
    ''' "1,3-5"); "None" or text without digits gives "".
    ''' </summary>
    Public Function GetNumbers(text As String) As String
        If text Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In text
            If Char.IsDigit(c) OrElse c = ","c OrElse c = "-"c Then sb.Append(c)
        Next
        Return sb.ToString.Trim(","c)
    End Function

    ''' <summary>True when number is listed in a list like "1,3-5" (single numbers and from-to ranges).</summary>
    Public Function RangeContains(list As String, number As Integer) As Boolean
        If String.IsNullOrEmpty(list) Then Return False
        For Each part As String In list.Split(","c)
            If part.Length = 0 Then Continue For
            Dim dash As Integer = part.IndexOf("-"c, 1)
            If dash > 0 Then
                Dim a As Integer = Val(part.Substring(0, dash)), b As Integer = Val(part.Substring(dash + 1))
                If number >= Math.Min(a, b) AndAlso number <= Math.Max(a, b) Then Return True
            ElseIf Val(part) = number Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>In layout mode a lane shows its superelevation crown at the given point number (0 for none).</summary>
    Public Sub SetSEAORCrownPointForLayout(corridorState As CorridorState, crownPoint As Long)
        If crownPoint > 0 Then corridorState.SetAxisOfRotationCrownPoint(CUInt(crownPoint))
    End Sub

    ''' <summary>The object of the working drawing with the given handle (hexadecimal text); Nothing when there is none.</summary>
    Public Function GetEntityFromHandle(handle As String) As DBObject
        Try
            Dim db As Database = HostApplicationServices.WorkingDatabase
            Dim id As ObjectId
            If Not db.TryGetObjectId(New Handle(Convert.ToInt64(handle.Trim, 16)), id) Then Return Nothing
            Return db.TransactionManager.GetObject(id, OpenMode.ForRead, False)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>The rows of a drawing table as text: first cell, then the other cells of the row. Nothing for another object.</summary>
    Private Function TableRows(tableObject As Object) As List(Of String())
        Dim table As Table = TryCast(tableObject, Table)
        If table Is Nothing Then Return Nothing
        Dim rows As New List(Of String())
        For r As Integer = 0 To table.Rows.Count - 1
            Dim cells(table.Columns.Count - 1) As String
            For c As Integer = 0 To table.Columns.Count - 1
                cells(c) = If(table.Cells(r, c).TextString, "").Trim
            Next
            rows.Add(cells)
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Reads a station table: each row whose first cell is a station ("1+250.5" or "1250.5") gives
    ''' that station and the row's other cells; title and heading rows are skipped. False when the
    ''' object is no table or holds no station row.
    ''' </summary>
    Public Function ReadStationTableData(tableObject As Object, ByRef data As SortedList(Of Double, String())) As Boolean
        Dim rows As List(Of String()) = TableRows(tableObject)
        If rows Is Nothing Then Return False
        data = New SortedList(Of Double, String())
        For Each row As String() In rows
            Dim key As String = row(0).Replace("+", "")
            If row.Length > 1 AndAlso IsNumeric(key) Then data(CDbl(key)) = row.Skip(1).ToArray()
        Next
        Return data.Count > 0
    End Function

    ''' <summary>
    ''' Reads a table keyed by its first cell: "layout" (any case, stored lower case) or a station
    ''' text kept as written, with the row's other cells. False when the object is no table or holds
    ''' no such row.
    ''' </summary>
    Public Function ReadTableData(tableObject As Object, ByRef data As SortedList(Of String, String())) As Boolean
        Dim rows As List(Of String()) = TableRows(tableObject)
        If rows Is Nothing Then Return False
        data = New SortedList(Of String, String())
        For Each row As String() In rows
            Dim key As String = row(0)
            If key.ToLower = "layout" Then key = "layout"
            If row.Length > 1 AndAlso (key = "layout" OrElse IsNumeric(key.Replace("+", ""))) Then data(key) = row.Skip(1).ToArray()
        Next
        Return data.Count > 0
    End Function

    ''' <summary>The letters and digits of a text, everything else dropped ("r1-2r" gives "r12r").</summary>
    Public Function GetAlphaNumeric(text As String) As String
        Return New String(text.Where(Function(c) Char.IsLetterOrDigit(c)).ToArray())
    End Function

    ''' <summary>
    ''' The index of value in the sorted keys, or the bitwise complement of the index where it
    ''' would be inserted (List.BinarySearch convention).
    ''' </summary>
    Public Function BinarySearchIndexOf(keys As IList(Of Double), value As Double) As Integer
        Dim lo As Integer = 0, hi As Integer = keys.Count - 1
        While lo <= hi
            Dim mid As Integer = (lo + hi) \ 2
            If keys(mid) = value Then Return mid
            If keys(mid) < value Then lo = mid + 1 Else hi = mid - 1
        End While
        Return Not lo
    End Function

End Module
