' Builds a corridor subassembly that draws a stripping profile below the 'Target Surface OG'
' surface across two to eight offsets on one side of the alignment. The three Get...Implement
' overrides register the target names, inputs and outputs, and DrawImplement reads them back by
' the same string keys, so a name changed in one place must change in the other. In Draw mode
' DrawImplement resolves each offset, using an offset target when one resolves, and samples ground
' elevations. It then either follows the 'Follow Surface ST' profile or derives point elevations
' from depths, elevation targets and custom codes. Layout mode instead draws a fixed three-point
' sketch, and the strip's end point is written back as the End Offset and End Elevation outputs.
Imports System
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

Public Class BCStripping
    Inherits SATemplate

    ''' <summary>
    ''' Set from corridorState at the start of each DrawImplement call, before any point or link is
    ''' added; all strip geometry goes through these two collections.
    ''' </summary>
    Dim oCorridorPoints As Autodesk.Civil.DatabaseServices.PointCollection
    Dim oCorridorLinks As Autodesk.Civil.DatabaseServices.LinkCollection
    Dim oCorridorShapes As Autodesk.Civil.DatabaseServices.ShapeCollection
    Dim oCorridorAddedPoints() As Autodesk.Civil.DatabaseServices.Point
    Dim oCorridorAddedLinks() As Autodesk.Civil.DatabaseServices.Link

    Const SASName As String = "BCStripping"
    ''' <summary>
    ''' Caps how many offset, depth and elevation slots are registered and read; the working arrays
    ''' run 0..MaxNumber, with slot 0 used for the centreline offset or the datum.
    ''' </summary>
    Const MaxNumber As Integer = 8
    ''' <summary>
    ''' Side 1 puts the strip on the left (mirrored Layout sketch, left-side target results,
    ''' StripCloseLeft code); other values take the right-side branches.
    ''' </summary>
    Const SideDefault As Integer = 0
    Const NumberDefault As Integer = 2
    Const OffsetDefault As Double = 0.0
    Const DepthDefault As Double = 0.0
    Const CloseSlopeDefault As Double = 1
    ''' <summary>
    ''' CustomCodes or PointCodes text containing NONE in any case is treated as empty; LinkCodes
    ''' gets no such test, so its text is always split into link codes.
    ''' </summary>
    Const CustomCodesDefault As String = "None"
    Const LinkCodesDefault As String = "Stripping"
    Const PointCodesDefault As String = "None"

    ''' <summary>
    ''' Registers both surfaces and all eight offset and elevation targets whatever NumberOffsets
    ''' is; DrawImplement looks them up by these exact names, e.g. 'Offset 3' with a space, unlike
    ''' the 'Offset3P' input key.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        Dim oParams As Autodesk.Civil.Runtime.ParamLongCollection
        Dim oParamLong As Autodesk.Civil.Runtime.ParamLong
        Dim nNumberOffsets As Long

        oParams = corridorState.ParamsLong
        nNumberOffsets = GetParameter(oParams, "NumberOffsets", NumberDefault, 1.0, 0.99)

        oParamLong = oParams.Add("Target Surface OG", ParamLogicalNameType.Surface)
        oParamLong.DisplayName = "Target Surface OG"

        oParamLong = oParams.Add("Follow Surface ST", ParamLogicalNameType.Surface)
        oParamLong.DisplayName = "Follow Surface ST"

        'offsets based on slope from the SE point
        For nValue As Integer = 1 To MaxNumber
            oParamLong = oParams.Add("Offset " + nValue.ToString("0"), ParamLogicalNameType.OffsetTarget)
            oParamLong.DisplayName = "Offset " + nValue.ToString("0")
        Next
        For nValue As Integer = 1 To MaxNumber
            oParamLong = oParams.Add("Elevation " + nValue.ToString("0"), ParamLogicalNameType.ElevationTarget)
            oParamLong.DisplayName = "Elevation " + nValue.ToString("0")
        Next
    End Sub

    ''' <summary>
    ''' Registers the inputs with their defaults; the 'Offset&lt;n&gt;P' and 'Depth&lt;n&gt;P' keys
    ''' are built the same way in DrawImplement, which reads only the first NumberOffsets pairs of
    ''' the eight registered.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        Dim oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection
        Dim oParamsLong As Autodesk.Civil.Runtime.ParamLongCollection
        Dim oParamsString As Autodesk.Civil.Runtime.ParamStringCollection

        oParamsDouble = corridorState.ParamsDouble
        oParamsLong = corridorState.ParamsLong
        oParamsString = corridorState.ParamsString

        oParamsLong.Add("Side", SideDefault)
        oParamsLong.Add("NumberOffsets", NumberDefault)

        For nValue As Integer = 1 To MaxNumber
            oParamsDouble.Add("Offset" + nValue.ToString("0") + "P", OffsetDefault)
        Next
        For nValue As Integer = 1 To MaxNumber
            oParamsDouble.Add("Depth" + nValue.ToString("0") + "P", DepthDefault)
        Next
        oParamsDouble.Add("CloseSlope", CloseSlopeDefault)

        oParamsString.Add("CustomCodes", CustomCodesDefault)
        oParamsString.Add("LinkCodes", LinkCodesDefault)
        oParamsString.Add("PointCodes", PointCodesDefault)

    End Sub

    ''' <summary>
    ''' Declares both outputs with value 0 and display orders 100 and 101; DrawImplement later
    ''' writes the strip's end point into the same keys.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)

        Dim oParams As Autodesk.Civil.Runtime.ParamDoubleCollection
        oParams = corridorState.ParamsDouble
        ParamUpdate_Double(oParams, "End Offset", 0.0, 100)
        ParamUpdate_Double(oParams, "End Elevation", 0.0, 101)
    End Sub

    ''' <summary>
    ''' Adds an output double under 'o' plus the name without spaces, so 'End Offset' becomes
    ''' 'oEndOffset'; the other properties are set only when Add returns a parameter.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        ''# Add parameter if it does not exist; else we assume the default value
        Dim oParam As Autodesk.Civil.Runtime.ParamDouble = Nothing
        oParam = oParamsDouble.Add("o" + Name.Replace(" ", ""), Value)
        If Not oParam Is Nothing Then
            ''# Initialize other parameter properties
            oParam.DisplayName = Name
            oParam.Access = ParamAccessType.Output
            ' Crossfall is tested before Slope, so a name containing both is typed as a crossfall;
            ' the two names used in this class match neither and become lengths.
            If Name.Contains("Crossfall") Then
                oParam.TypeInfo = TypeInfoDouble.Crossfall
            ElseIf Name.Contains("Slope") Then
                oParam.TypeInfo = TypeInfoDouble.Slope
            Else
                oParam.TypeInfo = TypeInfoDouble.Length
            End If
            oParam.DisplayOrder = DisplayOrder
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored value for sParamID, or vDefault when the version test fails or the lookup
    ''' throws, for example on a missing key.
    ''' </summary>
    Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object, Optional sVersion As Double = 1.0, Optional dVersionTest As Double = 0.99) As Object
        GetParameter = vDefault

        ' Reads only when Val(sVersion) exceeds dVersionTest: the default 1.0 against 0.99 always
        ' reads, while CloseSlope passes the corridor version against 1.01, so it keeps its
        ' default of 1 unless that version is above 1.01.
        If Val(sVersion) > dVersionTest Then
            Try
                ' oParams is typed Object, so Value is resolved late-bound and the result is
                ' converted by the caller's assignment.
                GetParameter = oParams.Value(sParamID)
            Catch
                GetParameter = vDefault
            End Try
        End If
    End Function

    ''' <summary>
    ''' Reads the inputs, resolves offsets and elevations in Draw mode, then builds either the
    ''' Layout sketch or the strip; every warning path leaves with Exit Sub before any point is
    ''' added.
    ''' </summary>
    Protected Overrides Sub DrawImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)

        Dim AcTransMgr As Autodesk.AutoCAD.DatabaseServices.TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        Dim oParamsElevationTarget As Autodesk.Civil.Runtime.ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim oParamsOffsetTarget As Autodesk.Civil.Runtime.ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim ParamsSurface As Autodesk.Civil.Runtime.ParamSurfaceCollection = corridorState.ParamsSurface
        Dim ParamsLong As Autodesk.Civil.Runtime.ParamLongCollection = corridorState.ParamsLong
        Dim ParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        Dim ParamsString As Autodesk.Civil.Runtime.ParamStringCollection = corridorState.ParamsString

        Dim Side As Long
        Dim NumberOffsets As Long
        Dim CloseSlope As Double
        Dim ThisOffset(MaxNumber) As Double
        Dim ThisDepth(MaxNumber) As Double
        Dim TargetElev(MaxNumber) As Double
        Dim CustomCodes As String
        Dim LinkCodes As String
        Dim PointCodes As String
        Dim VersionCorridor As String = Utilities.GetVersion(corridorState)
        Dim VersionStrings As String

        ''# Get  parameters when not INIT/GUIDE/TCE
        Side = GetParameter(ParamsLong, "Side", SideDefault, 1.0, 0.99)
        NumberOffsets = GetParameter(ParamsLong, "NumberOffsets", NumberDefault, 1.0, 0.99)
        ' Clamped to 2..MaxNumber: a stored 0 or 1 becomes 2 and 12 becomes 8, as the strip needs
        ' two offsets and the arrays hold eight.
        NumberOffsets = Math.Max(Math.Min(NumberOffsets, MaxNumber), 2)

        For nValue As Integer = 1 To NumberOffsets
            ThisOffset(nValue) = GetParameter(ParamsDouble, "Offset" + nValue.ToString("0") + "P", OffsetDefault, 1.0, 0.99)
            ThisDepth(nValue) = GetParameter(ParamsDouble, "Depth" + nValue.ToString("0") + "P", DepthDefault, 1.0, 0.99)
        Next
        CloseSlope = GetParameter(ParamsDouble, "CloseSlope", CloseSlopeDefault, Val(VersionCorridor), 1.01)      'currently still running in version 1.0
        CustomCodes = GetParameter(ParamsString, "CustomCodes", CustomCodesDefault, 1.0, 0.99)
        LinkCodes = GetParameter(ParamsString, "LinkCodes", LinkCodesDefault, 1.0, 0.99)
        PointCodes = GetParameter(ParamsString, "PointCodes", PointCodesDefault, 1.0, 0.99)
        If CustomCodes.ToUpper.Contains("NONE") Then CustomCodes = ""
        If PointCodes.ToUpper.Contains("NONE") Then PointCodes = ""

        ' Uppercased and stripped of spaces before splitting, e.g. 'e2 = 101.5, c1=calc' becomes
        ' 'E2=101.5' and 'C1=CALC', matching the uppercase prefixes searched below; link and point
        ' codes keep their case.
        CustomCodes = CustomCodes.ToUpper.Replace(" ", "")
        Dim ICustomCodes As String() = Split(CustomCodes, ",")
        Dim ILinkCodes As String() = Split(LinkCodes.Replace(" ", "").Trim, ",")
        Dim IPointCodes As String() = Split(PointCodes.Replace(" ", "").Trim, ",")

        Dim VertFact As Double = 1.0
        ' Mirrors the X coordinates of the Layout sketch for the left side; elevations are not
        ' scaled by it.
        If Side = 1 Then VertFact = -1.0

        Dim AlignmentId As New ObjectId
        Dim ID2 As ObjectId
        Dim ID3 As ObjectId = ObjectId.Null
        Dim XStart() As Double = New Double(0) {}
        Dim YStart() As Double = New Double(0) {}
        Dim oCL As New PointInMem
        ' Fills AlignmentId and oCL; oCL.Station is the station for every surface and target query
        ' below, and oCL.Offset is the offset used for slot 0.
        Call Utilities.GetAlignmentAndOrigin(corridorState, AlignmentId, oCL)
        oCorridorPoints = corridorState.Points
        oCorridorLinks = corridorState.Links

        ' Only Draw mode resolves targets and surface elevations; in other modes ThisOffset and
        ' ThisDepth keep the entered values and ID3 stays Null.
        If corridorState.Mode = CorridorMode.Draw Then

            Try
                ' The OG surface is mandatory: without it the warning is recorded and nothing is
                ' drawn.
                ID2 = ParamsSurface.Value("Target Surface OG")       'returns surface's ObjectId
            Catch
                ''Terminate corridor build - Surface not found
                Utilities.RecordWarning(corridorState, CorridorError.LogicalNameNotFound, "Target Surface OG", SASName)      'Cannot open Object 'Target Surface OG'
                Exit Sub
            End Try

            ' Slot 0 samples ground at oCL.Offset and slots 1..NumberOffsets at each resolved
            ' offset, filling TargetElev for the depth step below.
            For nValue As Integer = 0 To NumberOffsets
                'Use SE point offset and elevation, but adjust them so that they are on the outer edge of the assembly
                Try
                    Dim offsetT(2) As Double, targetSet(2) As Boolean
                    Dim sta As Double, offset As Double, elev As Double

                    If nValue > 0 Then
                        ' The target is evaluated for left, right and both sides; a Both result
                        ' wins, then the side matching Side, then whichever side resolved.
                        targetSet(1) = Utilities.CalcAlignmentOffsetToThisAlignment(AlignmentId, oCL.Station, oParamsOffsetTarget.Value("Offset " + nValue.ToString("0")), AlignmentSide.Left, offsetT(1), sta, offset)
                        targetSet(2) = Utilities.CalcAlignmentOffsetToThisAlignment(AlignmentId, oCL.Station, oParamsOffsetTarget.Value("Offset " + nValue.ToString("0")), AlignmentSide.Right, offsetT(2), sta, offset)
                        targetSet(0) = Utilities.CalcAlignmentOffsetToThisAlignment(AlignmentId, oCL.Station, oParamsOffsetTarget.Value("Offset " + nValue.ToString("0")), AlignmentSide.Both, offsetT(0), sta, offset)

                        If targetSet(0) Then
                            ThisOffset(nValue) = offsetT(0)
                        ElseIf Side.Equals(1L) AndAlso targetSet(1) Then
                            ThisOffset(nValue) = offsetT(1)
                            targetSet(0) = True
                        ElseIf Side.Equals(0L) AndAlso targetSet(2) Then
                            ThisOffset(nValue) = offsetT(2)
                            targetSet(0) = True
                        ElseIf targetSet(1) Then
                            ThisOffset(nValue) = offsetT(1)
                            targetSet(0) = True
                        ElseIf targetSet(2) Then
                            ThisOffset(nValue) = offsetT(2)
                            targetSet(0) = True
                        End If
                        ' When left and right both resolve to offsets 0.0001 or more apart, Side
                        ' overrides even a Both result, e.g. left 4.2 and right 4.8 with Side 0
                        ' gives 4.8.
                        If targetSet(1) AndAlso targetSet(2) Then
                            If Math.Abs(offsetT(1) - offsetT(2)) < 0.0001 Then  'not in a bridge slab area
                                'Do nothing
                            Else
                                ThisOffset(nValue) = If(Side = 1, offsetT(1), offsetT(2))
                            End If
                        End If
                    Else  'nvalue = 0 so you're just doing the outside bit of the strip
                        ThisOffset(nValue) = oCL.Offset
                    End If

                    ' Any slot other than 0 needs a resolved target here; otherwise the build
                    ' stops with a warning naming that offset.
                    If nValue = 0 OrElse targetSet(0) Then
                        If Not Utilities.CalcElevationOnSurface(AcTransMgr, ID2, AlignmentId, oCL.Station, ThisOffset(nValue), TargetElev(nValue)) Then
                            Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Unable to calculate elevation of target surface at Offset " + nValue.ToString("0"), SASName)
                            Exit Sub
                        End If
                    Else
                        Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Unable to calculate Offset " + nValue.ToString("0"), SASName)
                        Exit Sub
                    End If
                Catch  'nVal 0 is fine here, setting outside as we'll set nOffset(0) later
                    ' Reached when anything in the Try throws, such as the offset target lookup;
                    ' the offset already in ThisOffset (the entered parameter, or oCL.Offset for
                    ' slot 0) is sampled instead.
                    Dim elevation As Double
                    If Utilities.CalcElevationOnSurface(AcTransMgr, ID2, AlignmentId, oCL.Station, ThisOffset(nValue), elevation) Then
                        TargetElev(nValue) = elevation
                    Else
                        Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Unable to calculate elevation of target surface at Offset " + nValue.ToString("0"), SASName)
                        Exit Sub
                    End If
                End Try
            Next

            ' DrawFromTheTop becomes True only when the follow surface resolves and
            ' CalcPointsOnSurfaceABS, given the first and the current offset, fills XStart/YStart;
            ' a resolved surface it cannot sample stops the build, while any exception clears ID3
            ' and falls back to the depth-based strip.
            Dim DrawFromTheTop As Boolean = False
            Try
                ID3 = ParamsSurface.Value("Follow Surface ST")      'returns the Follow surface top ObjectId
                If Utilities.CalcPointsOnSurfaceABS(AcTransMgr, ID3, AlignmentId, oCL.Station, ThisOffset(1), corridorState.CurrentOffset, XStart, YStart, 0.0) Then
                    DrawFromTheTop = True
                Else
                    Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Unable to calculate points along follow surface", SASName)      'Cannot open Object 'Follow Surface ST'
                    Exit Sub
                End If
            Catch
                ID3 = ObjectId.Null
            End Try

            ' The ordering check and elevation-target depths apply only to the depth-based strip.
            If DrawFromTheTop = False Then ''changed! 5/8/14 if succeeded in drawing from follow surface, skip to the rest of the code

                ' Check Offsets for duplicates and sequential Order
                Dim dupCnt As Integer = 0
                Dim decCnt As Integer = 0
                Dim incCnt As Integer = 0
                Dim InLast As Integer = 0
                Dim DecLast As Integer = 0
                Dim sErr As String = ThisOffset(1).ToString("0.000")
                ' A step between neighbours counts as increasing or decreasing when it moves 0.001
                ' or more, else as a duplicate; InLast and DecLast keep the last slot of each kind
                ' for the message, and sErr lists all offsets.
                For nValue As Integer = 2 To NumberOffsets
                    sErr &= ", " & ThisOffset(nValue).ToString("0.000")
                    If ThisOffset(nValue) - ThisOffset(nValue - 1) >= 0.001 Then            'increasing Offset
                        incCnt += 1
                        InLast = nValue
                    ElseIf ThisOffset(nValue - 1) - ThisOffset(nValue) >= 0.001 Then        'decreasing Offset
                        decCnt += 1
                        DecLast = nValue
                    Else
                        dupCnt += 1
                    End If
                Next

                ' Mixed directions, or all duplicates, are rejected; the slot reported is the last
                ' one against the majority, e.g. offsets 1, 3, 2, 4 give two increases and one
                ' decrease and report Offset 3.
                If (incCnt > 0 And decCnt > 0) Or incCnt + decCnt = 0 Then
                    Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Offsets are not sequential, problem at Offset " + If(incCnt > decCnt, DecLast, If(decCnt > incCnt, InLast, Math.Max(DecLast, InLast))).ToString("0") + ", offsets are: " + sErr, SASName)
                    Exit Sub
                ElseIf dupCnt > 0 Then
                    ' Duplicates move 0.001 along the strip's direction from the already adjusted
                    ' neighbour, e.g. 2, 5, 5, 5, 9 becomes 2, 5, 5.001, 5.002, 9.
                    For nValue As Integer = 2 To NumberOffsets
                        If incCnt > 0 And ThisOffset(nValue) - ThisOffset(nValue - 1) >= 0.001 Then  'increasing Offset
                            'do nothing
                        ElseIf decCnt > 0 And ThisOffset(nValue - 1) - ThisOffset(nValue) >= 0.001 Then  'decreasing Offset
                            'do nothing
                        Else
                            ThisOffset(nValue) = ThisOffset(nValue - 1) + 0.001 * If(incCnt > 0, 1.0, -1.0)                         'increasing Offset
                        End If
                    Next
                End If

                ' An Elevation n target turns the depth into target elevation minus ground at that
                ' offset, e.g. 98.5 against 100.2 gives -1.7; depths are added to ground, so
                ' negative is below. If the lookup throws the entered depth stays, but a failing
                ' GetElevation stops the build.
                For nValue As Integer = 1 To NumberOffsets
                    Try
                        Dim oET As Autodesk.Civil.DatabaseServices.SlopeElevationTarget
                        oET = oParamsElevationTarget.Value("Elevation " + nValue.ToString("0"))
                        Try
                            ThisDepth(nValue) = oET.GetElevation(AlignmentId, oCL.Station, AlignmentSide.Both) - TargetElev(nValue)
                        Catch
                            Utilities.RecordWarning(corridorState, CorridorError.LogicalNameNotFound, "Elevation " + nValue.ToString("0"), SASName)  'Cannot open Object 'Elevation ?'
                            Exit Sub
                        End Try
                    Catch
                        'do nothing
                    End Try
                Next

            End If
        End If

        Dim Link() As Autodesk.Civil.DatabaseServices.Link
        Dim Positions() As Autodesk.Civil.DatabaseServices.Point      'array of points
        Dim TempPoint1 As Autodesk.Civil.DatabaseServices.Point
        Dim TempPoint2 As Autodesk.Civil.DatabaseServices.Point
        Dim TempPoint3 As Autodesk.Civil.DatabaseServices.Point

        ' Layout mode draws a fixed sketch without surfaces: points at X -2, 0 and 0.5 (times
        ' VertFact), the last raised by 0.5 × CloseSlope, joined by two links.
        If corridorState.Mode = CorridorMode.Layout Then

            ReDim Positions(1)
            ReDim Link(1)

            ' The first point code is used only when PointCodes is non-empty, the second and third
            ' only when the split list has that many entries.
            TempPoint1 = oCorridorPoints.Add(VertFact * -2.0, 0.0, If(PointCodes <> "", IPointCodes(0), ""))
            TempPoint2 = oCorridorPoints.Add(0.0, 0.0, If(IPointCodes.Count > 1, IPointCodes(1), ""))
            TempPoint3 = oCorridorPoints.Add(VertFact * 0.5, 0.5 * CloseSlope, If(IPointCodes.Count > 2, IPointCodes(2), ""))

            Positions(0) = TempPoint1
            Positions(1) = TempPoint2
            Link(0) = oCorridorLinks.Add(Positions)                                                             'Draw Link between the two preceding PointIndex's
            Positions(0) = TempPoint2
            Positions(1) = TempPoint3
            Link(1) = oCorridorLinks.Add(Positions)                                                             'Draw Link between the two preceding PointIndex's

            ' Every link code goes on both links; TryAddLinkCode drops empty entries and repeats.
            If LinkCodes.Trim <> "" Then
                For i As Integer = ILinkCodes.GetLowerBound(0) To ILinkCodes.GetUpperBound(0)
                    TryAddLinkCode(Link(0), ILinkCodes(i))
                    TryAddLinkCode(Link(1), ILinkCodes(i))
                Next i
            End If

        Else

            ' Indexed by output slot N from 1 (slot 0 later takes the datum): OG offsets, CG
            ' ground, Slope depth relative to ground, DG strip elevations, Sort the input offset
            ' index placed in each slot.
            Dim OG() As Double = New Double(NumberOffsets) {}
            Dim DG() As Double = New Double(NumberOffsets) {}
            Dim CG() As Double = New Double(NumberOffsets) {}
            Dim Slope() As Double = New Double(NumberOffsets) {}
            Dim Sort() As Integer = New Integer(NumberOffsets) {}

            ' MG walks the input offsets while N is the next output slot; N advances once per
            ' handled offset.
            Dim MG As Integer = 1
            If ID3 = ObjectId.Null Then
                ''# No follow surface.  Therefore, vary strip depth.
                Dim N As Integer = 1
                Do While MG <= NumberOffsets
                    Sort(N) = MG
                    OG(N) = ThisOffset(MG)
                    Slope(N) = ThisDepth(MG)
                    ' Ground is sampled again at the final offset, which includes any 0.001 nudge
                    ' made after TargetElev was taken.
                    If Not Utilities.CalcElevationOnSurface(AcTransMgr, ID2, AlignmentId, oCL.Station, OG(N), CG(N)) Then
                        Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Unable to calculate points along surface", SASName)
                        Exit Sub
                    End If
                    Dim s As String

                    ' E<n>=value sets an absolute elevation for offset n: with CG 102.0,
                    ' 'E2=101.5' makes the depth -0.5.
                    s = Array.Find(ICustomCodes, Function(code) code.StartsWith("E" & MG.ToString("0") & "="))
                    If s <> "" Then
                        Slope(N) = s.Substring(s.IndexOf("=") + 1) - CG(N)
                    End If

                    If MG = 1 Then               '' Reset all others to the first point elevation
                        ' The first offset is always placed at ground plus its depth.
                        DG(N) = CG(N) + Slope(N)
                        N += 1
                    Else

                        ' C codes are keyed by the previous offset index, so 'C1=' governs how
                        ' offset 2 is placed relative to offset 1.
                        s = Array.Find(ICustomCodes, Function(code) code.StartsWith("C" & (MG - 1).ToString("0") & "="))
                        If s <> "" Then
                            s = s.Substring(s.IndexOf("=") + 1)

                            If s.StartsWith("CALC") Then           '' Reset all to the TPS Slope Arm
                                ' CALC places this offset directly at ground plus its own depth,
                                ' as for the first offset.
                                DG(N) = CG(N) + Slope(N)
                                N += 1

                            ElseIf IsNumeric(s) Then        '' User defined d/H ratio
                                ' A numeric value is the rise per unit of horizontal distance from
                                ' the previous slot's ground plus depth, e.g. 99.0 at offset 5,
                                ' offset 9 and 'C1=-0.02' give 99.0 - 0.02 × 4 = 98.92, stored
                                ' back as a depth from this ground.
                                Slope(N) = CG(N - 1) + Slope(N - 1) + CDbl(s) * Math.Abs(OG(N) - OG(N - 1)) - CG(N)
                                DG(N) = CG(N) + Slope(N)
                                N += 1

                            Else
                                ' Any other text falls through to the surface routine below.
                                s = ""
                            End If
                        End If

                        ' Array.Find returns Nothing when no C code matches, and VB compares
                        ' Nothing equal to "", so CalcPointsBelowSurface handles every later
                        ' offset by default; it gets all working arrays with N and MG, and on
                        ' success N advances by one.
                        If s = "" Then
                            If Utilities.CalcPointsBelowSurface(AcTransMgr, ID2, AlignmentId, oCL.Station, N, MG, OG, DG, Slope, CG, Sort) Then
                                N += 1
                            Else
                                Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Unable to calculate points along surface", SASName)
                                Exit Sub
                            End If
                        End If
                    End If

                    MG += 1
                Loop

            Else
                ' With a follow surface the sampled XStart/YStart profile is used as is; Sort
                ' stays all zero and the E and C codes are not consulted.
                OG = XStart
                DG = YStart
            End If

            ' Indexes 0..2 at least are needed: slot 0 for the datum plus two profile points.
            If DG.GetUpperBound(0) < 2 Then
                Utilities.RecordWarning(corridorState, CorridorError.ParameterNotFound, "Unable to calculate points along surface", SASName)
                Exit Sub
            Else

                ReDim Positions(DG.GetUpperBound(0))
                ReDim Link(DG.GetUpperBound(0))

                ' ***** Get Datum point of the strip *****
                Dim Datum As Boolean = False

                Dim N As Integer = 1
                ' DG(0) becomes the strip elevation at corridorState.CurrentOffset; it starts at
                ' the first point's elevation and Datum records whether that offset lies on the
                ' profile.
                DG(0) = DG(1)

                ' ***** Assume a continuous strip *****
                For N = 2 To DG.GetUpperBound(0)
                    ' An offset within 0.0001 of the current offset is snapped to it exactly, so
                    ' the same test in the link loop matches it.
                    If Math.Abs(OG(N) - corridorState.CurrentOffset) < 0.0001 Then
                        DG(0) = DG(N)
                        OG(N) = corridorState.CurrentOffset
                        Datum = True

                        Exit For
                    End If

                    If (OG(N - 1) < corridorState.CurrentOffset And corridorState.CurrentOffset < OG(N)) Or (OG(N - 1) > corridorState.CurrentOffset And corridorState.CurrentOffset > OG(N)) Then
                        ' Linear interpolation inside the straddling segment, e.g. offsets 2 and 6
                        ' at 100 and 98 with current offset 3 give 100 + 1/4 × (-2) = 99.5.
                        DG(0) = DG(N - 1) + (corridorState.CurrentOffset - OG(N - 1)) / (OG(N) - OG(N - 1)) * (DG(N) - DG(N - 1))
                        Datum = True

                        Exit For
                    End If
                Next

                ' Corridor points are placed relative to the current offset and elevation, hence
                ' the subtractions.
                TempPoint1 = oCorridorPoints.Add(OG(1) - corridorState.CurrentOffset, DG(1) - corridorState.CurrentElevation, If(PointCodes <> "", IPointCodes(0), ""))

                If Datum Then   ' ***** Strip depth is at CurrentOffset *****
                    ' The middle point sits at the current offset at the interpolated elevation;
                    ' without a datum it takes the second profile point.
                    TempPoint2 = oCorridorPoints.Add(0.0, DG(0) - corridorState.CurrentElevation, If(IPointCodes.Count > 1, IPointCodes(1), ""))
                Else                                                    ' ***** The strip has a datum *****
                    TempPoint2 = oCorridorPoints.Add(OG(2) - corridorState.CurrentOffset, DG(2) - corridorState.CurrentElevation, If(IPointCodes.Count > 1, IPointCodes(1), ""))
                End If

                ' TempPoint3 ends the strip at the last profile point; its final position feeds
                ' the End Offset and End Elevation outputs.
                TempPoint3 = oCorridorPoints.Add(OG(OG.GetUpperBound(0)) - corridorState.CurrentOffset, DG(DG.GetUpperBound(0)) - corridorState.CurrentElevation, If(IPointCodes.Count > 2, IPointCodes(2), ""))  ' ***** Points and links inside target area *****

                ' Positions(N) is the point each link ends on; each pass links slot N-1 to N,
                ' starting from the first point.
                Positions(1) = TempPoint1
                For N = 2 To DG.GetUpperBound(0)
                    ' On the segment that reaches the current offset the link goes to the datum
                    ' point TempPoint2 instead.
                    If (Math.Abs(OG(N) - corridorState.CurrentOffset) < 0.0001 Or (OG(N - 1) < corridorState.CurrentOffset And corridorState.CurrentOffset < OG(N)) Or (OG(N - 1) > corridorState.CurrentOffset And corridorState.CurrentOffset > OG(N))) Then
                        Link(N) = oCorridorLinks.Add(CType(Positions(N - 1), Autodesk.Civil.DatabaseServices.IPoint), CType(TempPoint2, Autodesk.Civil.DatabaseServices.IPoint))
                        If LinkCodes.Trim <> "" Then
                            For i As Integer = ILinkCodes.GetLowerBound(0) To ILinkCodes.GetUpperBound(0)
                                TryAddLinkCode(Link(N), ILinkCodes(i))
                            Next i
                        End If
                        If ID3 = ObjectId.Null Then           '' Reset all others to the first point elevation
                            ' Without a follow surface the strip continues from the datum point,
                            ' so the next link starts there.
                            Positions(N - 1) = TempPoint2
                        Else ' last offset on strip
                            ' With a follow surface the strip ends at the datum: a closing link to
                            ' the OG surface is sought at CloseSlope, then at -CloseSlope if that
                            ' fails or throws, and the loop stops either way.
                            Dim oLastPoint As New PointInMem
                            oLastPoint.Offset = TempPoint2.Offset + corridorState.CurrentOffset
                            oLastPoint.Elevation = TempPoint2.Elevation + corridorState.CurrentElevation
                            oLastPoint.Station = corridorState.CurrentStation

                            Dim oIntPointg As Autodesk.Civil.DatabaseServices.IPoint = Nothing
                            Try
                                ' The in-memory point carries absolute station, offset and
                                ' elevation; Not (Side = 1) selects the search direction by side.
                                oIntPointg = corridorState.IntersectSurface(ID2, AlignmentId, oLastPoint, Not (Side = 1), CloseSlope)
                            Catch
                                oIntPointg = Nothing
                            Finally
                                If oIntPointg Is Nothing Then
                                    Try
                                        oIntPointg = corridorState.IntersectSurface(ID2, AlignmentId, oLastPoint, Not (Side = 1), -CloseSlope)
                                    Catch
                                    End Try
                                End If
                                If oIntPointg Is Nothing Then
                                    ' Failure to close is recorded as information only, and
                                    ' TempPoint3 keeps the last follow-surface point.
                                    Utilities.RecordInfo(corridorState, CorridorError.NoError, "Unable to close stripping surface to Target Surface OG", SASName)
                                Else
                                    ' TempPoint3 moves to the intersection, so the outputs report
                                    ' the closing point.
                                    TempPoint3.Offset = oIntPointg.Offset - corridorState.CurrentOffset
                                    TempPoint3.Elevation = oIntPointg.Elevation - corridorState.CurrentElevation

                                    Link(N) = oCorridorLinks.Add(CType(TempPoint2, Autodesk.Civil.DatabaseServices.IPoint), CType(TempPoint3, Autodesk.Civil.DatabaseServices.IPoint), If(Side = 1, "StripCloseLeft", "StripCloseRight"))
                                    If LinkCodes.Trim <> "" Then
                                        For i As Integer = ILinkCodes.GetLowerBound(0) To ILinkCodes.GetUpperBound(0)
                                            TryAddLinkCode(Link(N), ILinkCodes(i))
                                        Next i
                                    End If
                                End If
                            End Try
                            Exit For
                        End If
                    End If
                    ' Inner slots get new uncoded points, except slot 2 without a datum, which
                    ' reuses TempPoint2 placed there; the last slot is TempPoint3.
                    If N < DG.GetUpperBound(0) Then
                        If Datum OrElse N > 2 Then
                            Positions(N) = oCorridorPoints.Add(OG(N) - corridorState.CurrentOffset, DG(N) - corridorState.CurrentElevation, "")
                        Else
                            Positions(N) = TempPoint2
                        End If
                    Else
                        Positions(N) = TempPoint3
                    End If
                    ' No link is added between points with exactly equal offset and elevation,
                    ' such as a datum coinciding with a profile point.
                    If Positions(N - 1).Offset.Equals(Positions(N).Offset) Then
                        If Positions(N - 1).Elevation.Equals(Positions(N).Elevation) Then
                            Continue For
                        End If
                    End If
                    Link(N) = oCorridorLinks.Add(CType(Positions(N - 1), Autodesk.Civil.DatabaseServices.IPoint), CType(Positions(N), Autodesk.Civil.DatabaseServices.IPoint))

                    If LinkCodes.Trim <> "" Then
                        For i As Integer = ILinkCodes.GetLowerBound(0) To ILinkCodes.GetUpperBound(0)
                            TryAddLinkCode(Link(N), ILinkCodes(i))
                        Next i
                    End If
                Next N

                If ID3 = ObjectId.Null Then

                    Dim N1 As Integer = 1
                    ' The custom format puts the quoted letters before the number, so point 3 is
                    ' coded STL3 on the left or STR3 on the right.
                    Dim SPC As String = If(Side = 1, "'STL'0", "'STR'0")

                    ' Numbering runs over slots whose Sort entry equals the running count; a slot
                    ' with another entry is skipped without advancing it, and a point that already
                    ' has codes keeps them.
                    For N = 1 To DG.GetUpperBound(0)
                        If Sort(N) = N1 Then
                            If Positions(N).Codes.Count = 0 Then Positions(N).Codes.Add(N1.ToString(SPC))
                            N1 += 1
                        Else
                            Continue For
                        End If
                    Next

                End If

                ' update param list
                ParamsDouble = corridorState.ParamsDouble
                ' Reports the absolute end point: TempPoint3's relative offset and elevation plus
                ' the current ones.
                ParamUpdate_Double(ParamsDouble, "End Offset", TempPoint3.Offset + corridorState.CurrentOffset, 100)
                ParamUpdate_Double(ParamsDouble, "End Elevation", TempPoint3.Elevation + corridorState.CurrentElevation, 101)

                VersionStrings = AcApp.GetSystemVariable("USERS1")          'register version & build numbers
                ' When USERS1 contains TOP in any case, BCCommon.MakeTopDatumLinksUnique runs over
                ' all links in the corridor state.
                If VersionStrings.ToUpper.Contains("TOP") Then BCCommon.MakeTopDatumLinksUnique(oCorridorLinks)

            End If

        End If

    End Sub

    ' Check for Add duplicate Link Code
    Public Sub TryAddLinkCode(ByRef oLink As Autodesk.Civil.DatabaseServices.Link, ByRef sCode As String)
        ' Empty entries, such as those from a doubled or trailing comma in LinkCodes, are skipped;
        ' a code the link already has is not added again, and an exception from Add is ignored so
        ' one code cannot stop the build.
        If Not String.IsNullOrEmpty(sCode) Then
            If oLink.Codes.Contains(sCode).Equals(False) Then
                Try
                    oLink.Codes.Add(sCode)
                Catch
                End Try
            End If
        End If
    End Sub

End Class
