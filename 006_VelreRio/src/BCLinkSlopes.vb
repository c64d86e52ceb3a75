Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime


Public Class BCLinkSlopes
    Inherits SATemplate

    Const SASName As String = "BCLinkSlopes"

    Const MarkedPointDefault As String = "None"
    ''' <summary>
    ''' Slopes are rise over run, so -1/4 falls 1 for every 4 across.
    ''' </summary>
    Const Slope1Default As Double = -1 / 4 'slope
    Const Slope2Default As Double = -1 / 4 'slope
    Const Slope3Default As Double = -1 / 20 'slope
    Const DitchWidthDefault As Double = 2.0#
    Const DitchTypeDefault As Integer = 0 ' 0 = v ditch, 1 = U ditch, 2 = flat ditch
    Const SlopeLinkCodesDefault As String = "Ditch,Top,Datum"
    Const PointCodesDefault As String = "PSH,PD1,PDC,PD3,PSH"
    Const LayoutWidthDefault As Double = 5.0#
    Const LayoutHeightDefault As Double = 1.0# / 2.0#

    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        Dim logicalName As ParamLong

        ' Logical name for the width and elevation target
        With corridorState.ParamsLong
            ' These names must match the target lookups in DrawImplement.
            logicalName = .Add("Outside Width", 4)
            logicalName.DisplayName = "Outside Width"
            logicalName = .Add("Outside Elevation", 5)
            logicalName.DisplayName = "Outside Elevation"

            logicalName = .Add("Ditch Elevation", 5)
            logicalName.DisplayName = "Ditch Elevation"
        End With
    End Sub

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        ' Get collections of parameters passed in from Tool Palette
        Dim doubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim longParams As ParamLongCollection = corridorState.ParamsLong

        Dim stringParams As ParamStringCollection = corridorState.ParamsString

        ' These names must match DrawImplement, which builds SlopeA to SlopeC and Slope1LinkCodes
        ' to Slope3LinkCodes from a counter.
        stringParams.Add("MPName", MarkedPointDefault)

        doubleParams.Add("SlopeA", Slope1Default)
        doubleParams.Add("SlopeB", Slope2Default)
        doubleParams.Add("SlopeC", Slope3Default)
        doubleParams.Add("DitchWidth", DitchWidthDefault)
        longParams.Add("DitchType", DitchTypeDefault)
        stringParams.Add("Slope1LinkCodes", SlopeLinkCodesDefault) ' default for slope 1
        stringParams.Add("Slope2LinkCodes", SlopeLinkCodesDefault) ' default for slope 2
        stringParams.Add("Slope3LinkCodes", SlopeLinkCodesDefault) ' default for slope 3
        stringParams.Add("PointCodes", PointCodesDefault)

        doubleParams.Add("LayoutWidth", LayoutWidthDefault)
        doubleParams.Add("LayoutHeight", LayoutHeightDefault)

    End Sub

    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        Dim paramNameString As String

        ' Get collections of parameters and the points they will generate
        Dim doubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim longParams As ParamLongCollection = corridorState.ParamsLong
        Dim corridorPoints As PointCollection
        Dim pointParams As ParamPointCollection
        Dim stringParams As ParamStringCollection = corridorState.ParamsString
        Dim pointPA() As Point

        Dim strPointCodesArray() As String
        Dim alignmentId As ObjectId
        Dim origin As PointInMem
        Dim CurrentBuild As String
        Dim ditchType As Long
        Dim searchDirection As Double
        Dim offset As Double
        Dim slopeDitchDefault As Double
        Dim linkCodesArray() As String
        Dim LinkCodeString As String
        Dim ditchWidth As Double

        Try
            paramNameString = stringParams.Value("MPName")
        Catch
            paramNameString = MarkedPointDefault

        End Try

        ' The name is upper-cased, so None in any case matches the default.
        paramNameString = paramNameString.Trim.ToUpper

        Dim slope(3) As Double
        For i As Integer = 1 To 3
            Try
                ' Chr(65 + i - 1) gives A, B, C for i = 1 to 3; index 0 is unused. A missing
                ' parameter falls back to its own default.
                slope(i) = doubleParams.Value("Slope" & Chr(65 + i - 1))
            Catch
                Select Case i
                    Case 1
                        slope(i) = Slope1Default
                    Case 2
                        slope(i) = Slope2Default
                    Case 3
                        slope(i) = Slope3Default
                End Select
            End Try
        Next

        slopeDitchDefault = slope(3)

        Try
            ditchWidth = doubleParams.Value("DitchWidth")
        Catch
            ditchWidth = DitchWidthDefault
        End Try
        ' A negative width records an error and falls back to 2.0. Zero is accepted and leaves the
        ' ditch points hidden.
        If ditchWidth < 0 Then
            Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "DitchWidth", "LinkSlopesBetweenPoints")
            ditchWidth = DitchWidthDefault
        End If

        Try
            ditchType = longParams.Value("DitchType")
        Catch
            ditchType = DitchTypeDefault
        End Try

        ReDim linkCodesArray(3)

        For i As Integer = 1 To 3
            Try
                linkCodesArray(i) = stringParams.Value("Slope" & i.ToString("0") & "LinkCodes")
                ' NONE, in any case, gives that slope no link codes.
                If linkCodesArray(i).Trim.ToUpper.Equals("NONE") Then linkCodesArray(i) = ""
            Catch
                linkCodesArray(i) = ""
            End Try
        Next

        Try
            CurrentBuild = stringParams.Value("PointCodes")
            ' PointCodes of NONE, or of only commas and spaces, gives no point codes.
            If CurrentBuild.Trim.ToUpper.Equals("NONE") Or CurrentBuild.Replace(",", "").Trim.Equals("") Then

                CurrentBuild = ""
            End If
        Catch
            CurrentBuild = ""
        End Try

        Dim width As Double
        Try
            width = doubleParams.Value("LayoutWidth")
        Catch
            width = LayoutWidthDefault
        End Try

        Dim height As Double
        Try
            height = doubleParams.Value("LayoutHeight")
        Catch
            height = LayoutHeightDefault
        End Try

        ' Find if there is no datum slope
        Dim datumSlopeZero As Boolean
        datumSlopeZero = Math.Abs(slope(3)) <= 0.00000001

        ' Flip all the slopes and convert to grade
        Try
            ' Slopes arrive as rise over run and are turned into run per unit rise, so -1/4
            ' becomes -4 and a drop of 1 moves the offset 4 toward P4. datumSlopeZero is tested
            ' before this because a zero SlopeC has no finite inverse.
            slope(1) = 1 / slope(1)
            slope(2) = 1 / slope(2)
            slope(3) = 1 / slope(3)
            slopeDitchDefault = slope(3)
        Catch
        End Try

        ' Handle flat ditch type
        If Not (ditchType = 2) Then
            ' Every ditch type except 2 gets a datum run of 1e8 per unit rise, so the datum is
            ' practically level: a 2-unit ditch bottom rises only 2e-8. Only a flat ditch keeps
            ' SlopeC. slopeDitchDefault was set just above, so a U ditch still uses the flipped
            ' SlopeC for its depth.
            slope(3) = 10 ^ 8
            datumSlopeZero = True
        End If

        ' Get alignment and current point station
        origin = New PointInMem()
        Utilities.GetAlignmentAndOrigin(corridorState, alignmentId, origin)

        ReDim strPointCodesArray(4)

        Dim pointData As ParamPoint
        Dim alignmentObj As Alignment
        Dim transMgr As TransactionManager
        Dim ew As Double
        Dim eTarget As SlopeElevationTarget
        Dim offsetTarget As WidthOffsetTarget
        Dim elevationTarget As ParamElevationTargetCollection
        Dim offsetTargetFound As Boolean
        Dim outsideOffset As ParamOffsetTargetCollection


        Try
            strPointCodesArray = CurrentBuild.Split(","c)
            ' This pads to five codes, for P1 through P4 with the ditch center in the middle.
            ' Padded entries are Nothing, and codes past the fifth are ignored.
            If strPointCodesArray.GetUpperBound(0) < 4 Then
                ReDim Preserve strPointCodesArray(4)
            End If
        Catch
            ReDim strPointCodesArray(4)
        End Try

        corridorPoints = corridorState.Points
        pointParams = corridorState.ParamsPoint

        Dim pnt1 As Point
        Dim pnt2 As Point
        Dim pnt3 As Point
        Dim pnt4 As Point
        Dim pnt5 As Point
        Dim slopeLinks() As Link
        Dim elevation1Ditch As Double
        Dim offsets(4) As Double
        Dim elevations(4) As Double
        Dim ditchElevationFound As Boolean
        Dim links As LinkCollection
        Dim linkCode As String
        Dim swOffset As Double
        Dim swOffsetTarget As Double
        Dim ewOffsetTarget As Double
        Dim ew1 As Double
        Dim centerDitchElevation As Double
        Dim subdivide As Double

        ditchElevationFound = False
        ' subdivide is the horizontal ditch width between P2 and P3.
        subdivide = ditchWidth

        ' Point P1 is Outside Width/Elevation Subdivison Point
        offsets(1) = origin.Offset
        elevations(1) = origin.Elevation

        ' Point P4 is Outside Width/Elevation Target
        offsets(4) = 0
        elevations(4) = 0

        ' The layout preview places P4 a width across and a height up from P1. The ditch is capped
        ' at 20% of the width, so width 5 allows at most 1.
        If corridorState.Mode = CType(1, CorridorMode) Then

            ' initialize layout
            offsets(4) = offsets(1) + width
            elevations(4) = elevations(1) + height

            subdivide = Math.Min(0.2 * width, subdivide)

        Else

            ' find the Outside Width
            offsetTarget = Nothing
            offsetTargetFound = False
            Try
                outsideOffset = corridorState.ParamsOffsetTarget
                offsetTarget = outsideOffset.Value("Outside Width")
                ' P4 is only taken from the targets when both the Outside Width and the Outside
                ' Elevation resolve. Otherwise the marked point below is required.
                If Utilities.CalcAlignmentOffsetToThisAlignment(alignmentId, origin.Station, offsetTarget, CType(0, AlignmentSide), swOffset, swOffsetTarget, ewOffsetTarget) Then
                    ' find the Outside Elevation
                    Try
                        elevationTarget = corridorState.ParamsElevationTarget
                        eTarget = elevationTarget.Value("Outside Elevation")
                        Try
                            ew = eTarget.GetElevation(alignmentId, origin.Station, CType(0, AlignmentSide))
                            offsetTargetFound = True

                            offsets(4) = swOffset
                            elevations(4) = ew
                        Catch
                            Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Outside Elevation", SASName)
                        End Try
                    Catch
                    End Try

                Else
                    Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Outside Width", SASName)
                End If
            Catch
            End Try

            ' Without width and elevation targets, a marked point is the only source for P4. A
            ' missing collection, a blank name or None stops the part with no geometry.
            If Not offsetTargetFound Then

                If pointParams Is Nothing Then
                    Utilities.RecordWarning(corridorState, CType(-2147221503, CorridorError), "Unable to retrieve collection of marked points", SASName)
                    Exit Sub
                ElseIf paramNameString.Trim.ToUpper.Equals(MarkedPointDefault.Trim.ToUpper) Or paramNameString.Trim.Equals("") Then
                    Utilities.RecordWarning(corridorState, CType(-2147221503, CorridorError), "Improper marked point name, cannot be blank or 'None'", SASName)
                    Exit Sub
                End If

                pointData = Nothing
                Try
                    pointData = pointParams(paramNameString)
                Catch
                    pointData = Nothing
                End Try
                If pointData Is Nothing Then
                    Utilities.RecordError(corridorState, CType(-2147221478, CorridorError), paramNameString, SASName)
                    Exit Sub
                End If

                Try
                    transMgr = HostApplicationServices.WorkingDatabase.TransactionManager

                    alignmentObj = CType(transMgr.GetObject(alignmentId, OpenMode.ForRead, False), Alignment)
                    ' Only the offset result is used for P4; ew1 is not read again.
                    alignmentObj.StationOffset(pointData.Station, pointData.Offset, ew1, offset)

                    ' assign Marked Point new Outside Width 
                    '   assign marked point new Outside Elevation
                    offsets(4) = offset
                    elevations(4) = pointData.Elevation
                Catch
                    Utilities.RecordWarning(corridorState, CType(-2147221503, CorridorError), "Unable to calculate offset of marked point " & paramNameString, SASName)
                    Exit Sub
                End Try

            End If


            ' Ditch Elevation 
            'note: don't use a subassembly when creating the width control or elevation control point you get before
            'entering subassembly calculation code. An exit from the subassembly will screw it up in Trench mode
            Try
                elevationTarget = corridorState.ParamsElevationTarget
                eTarget = elevationTarget.Value("Ditch Elevation")
                Try
                    elevation1Ditch = eTarget.GetElevation(alignmentId, origin.Station, CType(0, AlignmentSide))
                    ditchElevationFound = True
                    ' The ditch elevation seeds both P2 and P3. The U ditch loop treats it as the
                    ' center target.
                    elevations(2) = elevation1Ditch
                    elevations(3) = elevation1Ditch
                Catch
                    Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Ditch Elevation", SASName)
                End Try

            Catch
                ' cannot set corridorState.mode to Layout mode because operation fails in trench mode 
            End Try

        End If 'corridorState.mode=layout check

        ' get direction from P4 to P1 (left is negative)
        searchDirection = If(offsets(4) > offsets(1), 1, -1)

        ' calculate elevation of P2 given Outside Width and Outside Elevation
        Try

            If ditchElevationFound Then
                ' datumSlopeZero is always True for ditch types 0 and 1. So this branch takes
                ' every ditch elevation target except a flat ditch with a falling SlopeC.
                If datumSlopeZero Or (slope(3) > 0) Then
                    ' datum slope (or ditch grade) is positive or type 1 ditch so ditch is pegged at SW
                    centerDitchElevation = elevations(2)
                    Do
                        ' iterate computing centerDitchElevation until desired elevation
                        offsets(2) = offsets(1) + (elevations(2) - elevations(1)) * slope(1) * searchDirection
                        ' Only a flat ditch with a rising SlopeC gets here. P3 is solved where
                        ' slope 2 from P4 meets the datum from P2.
                        If Not datumSlopeZero Then elevations(3) = (elevations(4) * slope(2) + elevations(2) * slope(3) + Math.Abs(offsets(4) - offsets(2))) / (slope(2) + slope(3))
                        offsets(3) = offsets(4) + (elevations(4) - elevations(3)) * slope(2) * searchDirection
                        ' The ditch elevation target is for the U ditch center, not for P2. Each
                        ' pass raises P2 and P3 by the shortfall and recomputes. The loop stops
                        ' once the center is within 0.0001, or as soon as the center is not below
                        ' the target.
                        If ditchType = 1 Then
                            ' if type U, ditch is centered between offsets(2) and offsets(3)
                            offsets(0) = (offsets(2) + offsets(3)) * 0.5
                            Try
                                'determine ditch elevation purely as a function of distance from outside width to centerline of 
                                ' vee ditch (offset 0) along the left slope.  ditchslope is grade
                                elevations(0) = elevations(2) + searchDirection * (offsets(0) - offsets(2)) / slopeDitchDefault
                            Catch
                                elevations(0) = elevations(2)
                            End Try
                            ' the vertex of the vee center is reference ditch elevation datum side
                            If Math.Abs(elevations(0) - centerDitchElevation) < 0.0001 Then
                                Exit Do
                            Else
                                ' if it is outside of the ditch, iterate over elevations(2)
                                If elevations(0) < centerDitchElevation Then
                                    elevations(2) += (centerDitchElevation - elevations(0))
                                    elevations(3) = elevations(2)
                                    Continue Do
                                End If
                            End If
                        End If
                        Exit Do
                    Loop
                Else
                    ' datum slope and datum elevation will be known (ditch is pegged at EW)
                    ' calculate ditch width
                    offsets(3) = offsets(4) + (elevations(4) - elevations(3)) * slope(2) * searchDirection

                    ' calculate outside elevation
                    elevations(2) = (elevations(1) * slope(1) - elevations(3) * slope(3) + Math.Abs(offsets(1) - offsets(3))) / (slope(1) - slope(3))
                    ' This is a flat ditch with a falling datum. P3 is pinned at the ditch
                    ' elevation and P2 is solved where slope 1 meets the datum. DitchWidth plays
                    ' no part here; the ditch width comes from the targets.
                    offsets(2) = offsets(1) + (elevations(2) - elevations(1)) * slope(1) * searchDirection

                End If

            Else
                ' initially no ditch elevation specified
                If datumSlopeZero Then
                    ' P2 is solved so that the slope 1 run, the ditch width and the slope 2 run
                    ' together span |offsets(4) - offsets(1)|. Layout defaults: P1 at (0,0), P4 at
                    ' (5,0.5), slopes -4, subdivide 1. Then e2 = (5 + 0 - 2 - 1)/(-8) = -0.25, P2
                    ' is at offset 1, P3 at offset 2, and slope 2 climbs 0.75 over 3 to reach
                    ' offset 5.
                    elevations(2) = (Math.Abs(offsets(4) - offsets(1)) + elevations(1) * slope(1) + elevations(4) * slope(2) - subdivide) / (slope(1) + slope(2))
                Else
                    ' The extra term carries the rise subdivide/slope(3) along the ditch bottom up
                    ' slope 2.
                    elevations(2) = (Math.Abs(offsets(4) - offsets(1)) + elevations(1) * slope(1) + elevations(4) * slope(2) - subdivide - subdivide * slope(2) / slope(3)) / (slope(1) + slope(2))

                End If

                offsets(2) = offsets(1) + (elevations(2) - elevations(1)) * slope(1) * searchDirection

                ' For types 0 and 1, slope(3) is 1e8, so P3 sits level with P2.
                elevations(3) = elevations(2) + subdivide / slope(3)

                offsets(3) = offsets(2) + subdivide * searchDirection

            End If

        Catch
            Utilities.RecordWarning(corridorState, CType(-2147221503, CorridorError), "Unable to resolve geometry", SASName)
            Exit Sub
        End Try

        ' create points
        '  the PnCodeString is PSH,PD1,PDC,PD3,PSH
        '  in the pointCollection add exisiting P1 and new offset P2 
        pnt1 = corridorPoints.Add(offsets(1) - origin.Offset, elevations(1) - origin.Elevation, strPointCodesArray(0))
        pnt2 = corridorPoints.Add(offsets(2) - origin.Offset, elevations(2) - origin.Elevation, strPointCodesArray(1))

        ' calculate elevations if trying to pin to ditch
        offsets(0) = (offsets(2) + offsets(3)) * 0.5
        ' Type 0 puts the center at P2's elevation. Type 1 drops it by the half width over the
        ' flipped SlopeC: a half width of 0.5 with -20 gives -0.025. Type 2 uses the mean of P2
        ' and P3.
        elevations(0) = elevations(2)
        If ditchType = 1 Then
            Try
                If offsets(0) > offsets(2) Then
                    elevations(0) += (offsets(0) - offsets(2)) / slopeDitchDefault
                Else
                    elevations(0) += (offsets(2) - offsets(0)) / slopeDitchDefault
                End If
            Catch
                Utilities.RecordWarning(corridorState, CType(-2147221482, CorridorError), "Unable to calculate V point", SASName)
                elevations(0) = (elevations(2) + elevations(3)) * 0.5
            End Try
        ElseIf ditchType = 2 Then
            elevations(0) = (elevations(2) + elevations(3)) * 0.5
        End If


        ' Array index and point number differ here. pnt3 is the ditch center at offsets(0), pnt4
        ' is at offsets(3) and pnt5 is the target at offsets(4).
        pnt3 = corridorPoints.Add(offsets(0) - origin.Offset, elevations(0) - origin.Elevation, strPointCodesArray(2))
        ' With zero subdivide the ditch points are still added, so each point code keeps its
        ' position. They are hidden, and the last link starts from pnt2 instead.
        If subdivide = 0 Then pnt3.IsHidden = True

        ' in the pointCollection add  new offset P4, existing P5
        ' the point collection is pnt3 (center ditch point, pnt4, pnt5)
        pnt4 = corridorPoints.Add(offsets(3) - origin.Offset, elevations(3) - origin.Elevation, strPointCodesArray(3))
        If subdivide = 0 Then pnt4.IsHidden = True

        pnt5 = corridorPoints.Add(offsets(4) - origin.Offset, elevations(4) - origin.Elevation, strPointCodesArray(4))

        ' Create links between points
        links = corridorState.Links

        ReDim pointPA(1)
        ReDim slopeLinks(4)

        '   Define the points so that the link connects them, pointPA(0)=pnt1, pointPA(1)=pnt2, define the top slope link
        pointPA(0) = pnt1
        pointPA(1) = pnt2
        ' Slope1LinkCodes go on link 1, Slope3LinkCodes on both ditch links, and Slope2LinkCodes
        ' on link 4.
        slopeLinks(1) = links.Add(pointPA, "")
        ' take off one code from the string and remove it for as long as it has no commas replace 1 code from the string
        While linkCodesArray(1) <> ""
            ' GetCode shortens the ByRef string on every call, so the loop ends once the list is
            ' used up.
            slopeLinks(1).Codes.TryAdd(GetCode(linkCodesArray(1)))
        End While

        'Links are defined as 1 = pt1 to pt2, 2 = pt2 to pt3, 3 = pt3 to pt4, 4 = pt4 to pt5
        If Not subdivide = 0 Then

            'define and add the points so that the link connects them, pointPA(0)=pnt2, pointPA(1)=pnt3, define the ditch link v-ditch of u-ditch
            pointPA(0) = pnt2
            pointPA(1) = pnt3
            slopeLinks(2) = links.Add(pointPA, "")

            'define and add The Points so that the link connects them, pointPA(0)=pnt3, pointPA(1)=pnt4, define the datum junction link
            pointPA(0) = pnt3
            pointPA(1) = pnt4
            slopeLinks(3) = links.Add(pointPA, "")
            ' take off one code from the string and remove it for as long as it has no commas replace 1 code from the string
            Do While linkCodesArray(3) <> ""
                ' Slope3LinkCodes are only used when the ditch links exist.
                linkCode = GetCode(linkCodesArray(3))
                slopeLinks(2).Codes.TryAdd(linkCode)
                slopeLinks(3).Codes.TryAdd(linkCode)
            Loop
        End If

        'define and add the points so that the link connects them, pointPA(0)=pnt4, pointPA(1)=pnt5, define the datum slope link
        If subdivide = 0 Then
            pointPA(0) = pnt2
        Else
            pointPA(0) = pnt4
        End If
        pointPA(1) = pnt5
        slopeLinks(4) = links.Add(pointPA, "")

        ' take off one code from the string and remove it for as long as it has no commas replace 1 code from the string
        While linkCodesArray(2) <> ""
            slopeLinks(4).Codes.TryAdd(GetCode(linkCodesArray(2)))
        End While

        'Handle tops and datums
        LinkCodeString = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("USERS1"))

        ' The AutoCAD USERS1 system variable acts as a drawing-wide switch. Any value containing
        ' TOP, in any case, runs MakeTopDatumLinksUnique.
        If LinkCodeString.ToUpper.Contains("TOP") Then BCCommon.MakeTopDatumLinksUnique(links)
    End Sub

    ' this function removes one code from the string and returns it
    Private Function GetCode(ByRef strCodeList As String) As String
        Dim linkCodes As String = ""
        Try
            ' This removes the first comma-separated code from strCodeList in place and returns it
            ' trimmed. The last code empties the list. An empty entry, as in "A,,B", returns an
            ' empty code.
            If strCodeList.Contains(",") Then
                linkCodes = strCodeList.Substring(0, strCodeList.IndexOf(",")).Trim
                strCodeList = strCodeList.Substring(strCodeList.IndexOf(",") + 1)
            Else
                linkCodes = strCodeList.Trim
                strCodeList = ""
            End If
        Catch
            strCodeList = ""
        End Try

        Return linkCodes
    End Function
End Class
