' Builds one side of a fill cross-section for a corridor. It first registers target names and
' input parameters with defaults. On each draw it reads those inputs, works out the lane and
' subgrade cross slopes, and has the shared BCCommon routines compute and draw the layered side
' slope. It then adds a clear-zone segment, a foreslope to a surface and a closing slope as points
' 8 to 10 and links 10 to 12. The keys added in GetInputParametersImplement are the same keys
' DrawImplement reads through GetParameter, with the same constants as fallbacks. Design mode
' resolves surfaces and offset targets, Layout mode uses fixed nominal geometry, and errors are
' logged through Utilities under SASName, several of them ending the draw early.
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD

''' <summary>
''' Each registration override calls its base version before adding entries of its own, so the base
''' entries are added first.
''' </summary>
Public Class BCFill
	Inherits SATemplate

	''' <summary>
	''' Passed as the source name with every error and warning that DrawImplement records.
	''' </summary>
	Private Const SASName As String = "BCFill"
	Private Const SideDefault As Integer = 0
	''' <summary>
	''' Gran12S and Gran3S are the grades used, negated, to project from the origin and from the
	''' bottom of the first two layers to the existing surface when the vertical cut offset is
	''' searched for.
	''' </summary>
	Private Const Gran12SlopeDefault As Double = 0.25
	Private Const Gran3SlopeDefault As Double = 0.25
	Private Const DaylightDefault As Integer = 0
	''' <summary>
	''' CZStart and CZWidth only meet in the Design-mode clear zone offset formula; Layout mode uses
	''' the width alone.
	''' </summary>
	Private Const CZoneStartDefault As Double = 3.6
	Private Const CZoneWidthDefault As Double = 9
	Private Const CZoneSlopeDefault As Double = 0.25
	Private Const CZoneFillSDefault As Double = 0.25
	''' <summary>
	''' CZExtend is read only for versions above 1.11; a nonzero value lets a negative clear zone
	''' width collapse to zero instead of stopping with an error.
	''' </summary>
	Private Const CZoneExtendDefault As Integer = 0
	''' <summary>
	''' CloseSlope is read only for versions above 1.01 and is also echoed into the oCloseSlope
	''' output.
	''' </summary>
	Private Const CloseSlopeDefault As Double = 1
	''' <summary>
	''' A negative VCutWidth asks DrawImplement to find the vertical cut offset from the existing
	''' surface; zero or more means a fixed offset or the Vertical Cut Offset target. It is read
	''' only for versions above 1.21.
	''' </summary>
	Private Const VCutWidthDefault As Double = 0
	Private Const DefaultSlopeDefault As Double = -0.02
	Private Const Gran1DepthDefault As Double = 0.15
	Private Const Gran2DepthDefault As Double = 0.15
	Private Const Gran3DepthDefault As Double = 0.3
	Private Const UseSuperelevationDefault As Integer = 0
	Private Const SlopeDirectionDefault As Integer = 0
	''' <summary>
	''' Twelve Y/N flags; DrawImplement pads shorter strings with N, reads positions 7 to 10 itself
	''' and passes the whole string to SideSlopeDraw.
	''' </summary>
	Private Const PointLabelTogglesDefault As String = "NNYNYNYYYYYY"
	Private Const SubgradeDefaultSlopeDefault As Double = -0.03
	''' <summary>
	''' When SubgradeSuperelevation is 0, Layout mode reuses the lane slope for the subgrade.
	''' </summary>
	Private Const SubgradeSuperelevationDefault As Integer = 3
	Private Const SubgradeUseSuperelevationDefault As Integer = 0

	''' <summary>
	''' Registers the target names DrawImplement looks up: the two surfaces through ParamsSurface
	''' and the two offsets through ParamsOffsetTarget. The surfaces are added with the value 1, the
	''' alignment and offsets with 4.
	''' </summary>
	Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
		MyBase.GetLogicalNamesImplement(corridorState)

		Dim cpsLongs As ParamLongCollection = corridorState.ParamsLong
		Dim cpLong As ParamLong

		Dim vers As String = Utilities.GetVersion(corridorState)

		cpLong = cpsLongs.Add("Existing Surface", 1)
		cpLong.DisplayName = "Existing Surface"
		cpLong = cpsLongs.Add("Close Surface", 1)
		cpLong.DisplayName = "Close Surface"
		cpLong = cpsLongs.Add("Subgrade Alignment", 4)
		cpLong.DisplayName = "Subgrade Alignment"
		cpLong = cpsLongs.Add("Clear Zone Offset", 4)
		cpLong.DisplayName = "Clear Zone Offset"
		cpLong = cpsLongs.Add("Vertical Cut Offset", 4)
		cpLong.DisplayName = "Vertical Cut Offset"
	End Sub

	''' <summary>
	''' Adds each user input with its default. The key strings must match the ones in
	''' DrawImplement's GetParameter calls, or the draw silently falls back to the constants.
	''' </summary>
	Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
		MyBase.GetInputParametersImplement(corridorState)

		Dim cpsDoubles As ParamDoubleCollection = corridorState.ParamsDouble
		Dim cpsLongs As ParamLongCollection = corridorState.ParamsLong
		Dim cpsStrings As ParamStringCollection = corridorState.ParamsString

		cpsLongs.Add("Side", SideDefault)
		cpsDoubles.Add("Gran12S", Gran12SlopeDefault)
		cpsDoubles.Add("Gran3S", Gran3SlopeDefault)
		cpsLongs.Add("DMode", DaylightDefault)
		cpsDoubles.Add("CZStart", CZoneStartDefault)
		cpsDoubles.Add("CZWidth", CZoneWidthDefault)
		cpsDoubles.Add("CZSlope", CZoneSlopeDefault)
		cpsDoubles.Add("CZFillS", CZoneFillSDefault)
		cpsLongs.Add("CZExtend", CZoneExtendDefault)
		cpsDoubles.Add("CloseSlope", CloseSlopeDefault)
		cpsDoubles.Add("VCutWidth", VCutWidthDefault)
		cpsDoubles.Add("DefaultSlope", DefaultSlopeDefault)
		cpsDoubles.Add("Gran1Depth", Gran1DepthDefault)
		cpsDoubles.Add("Gran2Depth", Gran2DepthDefault)
		cpsDoubles.Add("Gran3Depth", Gran3DepthDefault)
		cpsLongs.Add("UseSuperelevation", UseSuperelevationDefault)
		cpsLongs.Add("SlopeDirection", SlopeDirectionDefault)
		cpsStrings.Add("PointLabelToggles", PointLabelTogglesDefault)
		cpsDoubles.Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
		cpsLongs.Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)
		cpsLongs.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)
	End Sub

	''' <summary>
	''' Declares the oCloseSlope output before any draw; DrawImplement rewrites it with the value
	''' actually used.
	''' </summary>
	Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
		MyBase.GetOutputParametersImplement(corridorState)

		Dim cpDoubles As ParamDoubleCollection = corridorState.ParamsDouble

		ParamUpdate_Double(cpDoubles, "Close Slope", CloseSlopeDefault, 100)
	End Sub

	''' <summary>
	''' Adds an output parameter whose key is o plus Name with spaces removed, so Close Slope
	''' becomes oCloseSlope, then sets its display name, access, type info and order. The Crossfall
	''' test comes before the Slope test, so a name containing both gets type 9.
	''' </summary>
	Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)

		Dim ObjCorP As ParamDouble = Nothing
		ObjCorP = oParamsDouble.Add("o" & Name.Replace(" ", ""), Value)

		' The settings are skipped when Add returns Nothing.
		If Not ObjCorP Is Nothing Then
			ObjCorP.DisplayName = Name
			ObjCorP.Access = CType(2, ParamAccessType)
			If Name.Contains("Crossfall") Then
				ObjCorP.TypeInfo = CType(9, TypeInfoDouble)
			ElseIf Name.Contains("Slope") Then
				ObjCorP.TypeInfo = CType(10, TypeInfoDouble)
			Else
				ObjCorP.TypeInfo = CType(0, TypeInfoDouble)
			End If
			ObjCorP.DisplayOrder = DisplayOrder
		End If
	End Sub

	''' <summary>
	''' Returns vDefault unless the version exceeds dVersionTest; with the optional defaults, 1.0
	''' exceeds 0.99, so the value is looked up. Any exception from the lookup, such as a missing
	''' key, also yields vDefault. Example: a version of 1.1 tested against 1.11 keeps the default
	''' without touching oParams.
	''' </summary>
	Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object,
								  Optional sVersion As Double = 1.0, Optional dVersionTest As Double = 0.99) As Object
		GetParameter = vDefault
		If Val(sVersion) > dVersionTest Then
			Try
				GetParameter = oParams.Value(sParamID)
			Catch
				GetParameter = vDefault
			End Try
		End If
	End Function

	''' <summary>
	''' Reads inputs, resolves slopes and targets, draws the layered side slope through BCCommon,
	''' then extends it with clear zone, foreslope and closing slope points. Points and links are
	''' held in local arrays by index, so later steps can link back to earlier ones.
	''' </summary>
	Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
		Dim cpsDoubles As ParamDoubleCollection = corridorState.ParamsDouble
		Dim cpsLongs As ParamLongCollection = corridorState.ParamsLong
		Dim cpsStrings As ParamStringCollection = corridorState.ParamsString
		Dim cpsSurfaces As ParamSurfaceCollection = corridorState.ParamsSurface

		Dim cpPoints As PointCollection = corridorState.Points
		Dim cpLinks As LinkCollection = corridorState.Links
		Dim cpShapes As ShapeCollection = corridorState.Shapes

		Dim db As Database = HostApplicationServices.WorkingDatabase

		Dim transMan As TransactionManager = db.TransactionManager

		Dim vers As String = Utilities.GetVersion(corridorState)

		Dim Side As Long = GetParameter(cpsLongs, "Side", SideDefault)
		Dim Gran12S As Double = GetParameter(cpsDoubles, "Gran12S", Gran12SlopeDefault)
		Dim Gran3S As Double = GetParameter(cpsDoubles, "Gran3S", Gran3SlopeDefault)
		Dim Daylight As Long = GetParameter(cpsLongs, "DMode", DaylightDefault)
		Dim CZoneStart As Double = GetParameter(cpsDoubles, "CZStart", CZoneStartDefault)
		Dim CZoneWidth As Double = GetParameter(cpsDoubles, "CZWidth", CZoneWidthDefault)
		Dim CZoneSlope As Double = GetParameter(cpsDoubles, "CZSlope", CZoneSlopeDefault)
		Dim CZoneFillS As Double = GetParameter(cpsDoubles, "CZFillS", CZoneFillSDefault)
		' These three inputs are version-gated: a corridor whose version is not above the test
		' value draws with the constant instead of the stored value.
		Dim CZoneExtend As Long = GetParameter(cpsLongs, "CZExtend", CZoneExtendDefault, CDbl(vers), 1.11)
		Dim CloseSlope As Double = GetParameter(cpsDoubles, "CloseSlope", CloseSlopeDefault, CDbl(vers), 1.01)
		Dim VCutWidth As Double = GetParameter(cpsDoubles, "VCutWidth", VCutWidthDefault, CDbl(vers), 1.21)
		Dim DefaultSlope As Double = GetParameter(cpsDoubles, "DefaultSlope", DefaultSlopeDefault)
		Dim Gran1Depth As Double = GetParameter(cpsDoubles, "Gran1Depth", Gran1DepthDefault)
		Dim Gran2Depth As Double = GetParameter(cpsDoubles, "Gran2Depth", Gran2DepthDefault)
		Dim Gran3Depth As Double = GetParameter(cpsDoubles, "Gran3Depth", Gran3DepthDefault)
		Dim UseSuperelevation As Long = GetParameter(cpsLongs, "UseSuperelevation", UseSuperelevationDefault)
		Dim SlopeDirection As Long = GetParameter(cpsLongs, "SlopeDirection", SlopeDirectionDefault)
		Dim PointLabelToggles As String = GetParameter(cpsStrings, "PointLabelToggles", PointLabelTogglesDefault)
		Dim SubgradeDefaultSlope As Double = GetParameter(cpsDoubles, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
		Dim SubgradeSuperelevation As Long = GetParameter(cpsLongs, "SubgradeSuperelevation", SubgradeSuperelevationDefault)
		Dim SubgradeUseSuperelevation As Long = GetParameter(cpsLongs, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

		' Called before any GetBCLaneCodes lookup below.
		BCCommon.SetBCLaneCodes()

		'Initialize input parameters
		If CZoneWidth < 0 Then
			' A negative width is logged and replaced by the default, and drawing continues.
			Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Clear Zone Width", SASName)
			CZoneWidth = CZoneWidthDefault
		End If

		' Passed to SideSlopeDraw; true only above version 1.21.
		Dim boolLandXmlWarn As Boolean = Val(vers) > 1.21

		' dXS mirrors horizontal distances: Side 1 draws to the left with -1, and any other Side
		' value draws to the right with +1.
		Dim dXS As Double = 1.0
		If Side = 1 Then dXS = -1.0

		' dSlopeDirS flips the sign of the lane and subgrade slopes when SlopeDirection is 1;
		' SideSlopeCalc is also told about that case.
		Dim dSlopeDirS As Double = 1.0
		If SlopeDirection.Equals(1) Then dSlopeDirS = -1.0

		Dim objAlignSubgrade As Alignment = Nothing
		Dim pOrigin As New PointInMem
		Dim objIdAlignSubgrade As ObjectId
		' Supplies the subgrade alignment id and the origin point whose station, offset and
		' elevation are the reference for the absolute surface queries below.
		Utilities.GetAlignmentAndOrigin(corridorState, objIdAlignSubgrade, pOrigin)

		' This starting value is overwritten on both mode branches below.
		Dim dSubSlope As Double = SubgradeDefaultSlopeDefault
		Dim dLaneSlope As Double

		' A surface stays Null outside Design mode or when the lookup throws; later steps treat
		' Null as no target.
		Dim objIdExSurface As ObjectId = ObjectId.Null
		Dim objIdCloseSurface As ObjectId = ObjectId.Null
		Try
			If corridorState.Mode = CorridorMode.Design Then
				objIdExSurface = cpsSurfaces.Value("Existing Surface")
			Else
				objIdExSurface = ObjectId.Null
			End If
		Catch
			objIdExSurface = ObjectId.Null
		End Try
		' The close surface is read only for versions above 1.01.
		If Val(vers) > 1.01 Then
			Try
				If corridorState.Mode = CorridorMode.Design Then
					objIdCloseSurface = cpsSurfaces.Value("Close Surface")
				Else
					objIdCloseSurface = ObjectId.Null
				End If
			Catch
				objIdCloseSurface = ObjectId.Null
			End Try
		End If
		' In Layout mode, all-zero depths end the draw before anything is drawn, with only a
		' warning. Example: DefaultSlope -0.02 with SlopeDirection 1 gives a lane slope of +0.02.
		If corridorState.Mode = CorridorMode.Layout Then
			If Gran1Depth + Gran2Depth + Gran3Depth = 0 Then
				Utilities.RecordWarning(corridorState, CType(0, CorridorError), "Side slope materials have no depth", SASName)
				Exit Sub
			End If
			dLaneSlope = DefaultSlope * dSlopeDirS
			If SubgradeSuperelevation = 0 Then
				dSubSlope = dLaneSlope
			Else
				dSubSlope = SubgradeDefaultSlope * dSlopeDirS
			End If
		Else
			' In Design mode, UseSuperelevation 1 to 8 picks the segment type passed to
			' GetCrossSlopeAtStation at the origin station. A value of 0, any other value, or a
			' failure to open the alignment or read the slope leaves DefaultSlope in place.
			If UseSuperelevation = 0 Then
				dLaneSlope = DefaultSlope
			Else
				dLaneSlope = DefaultSlope
				Try
					' objAlignSubgrade stays Nothing when UseSuperelevation is 0 and is handed to
					' GetSubgradeSuper in that state.
					objAlignSubgrade = transMan.GetObject(objIdAlignSubgrade, OpenMode.ForRead, False)
					Select Case UseSuperelevation
						Case 1
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(1, SuperelevationCrossSegmentType), True)
						Case 2
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(3, SuperelevationCrossSegmentType), True)
						Case 3
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(259, SuperelevationCrossSegmentType), True)
						Case 4
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(257, SuperelevationCrossSegmentType), True)
						Case 5
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(0, SuperelevationCrossSegmentType), True)
						Case 6
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(2, SuperelevationCrossSegmentType), True)
						Case 7
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(258, SuperelevationCrossSegmentType), True)
						Case 8
							dLaneSlope = objAlignSubgrade.GetCrossSlopeAtStation(pOrigin.Station, CType(256, SuperelevationCrossSegmentType), True)
					End Select
				Catch
				End Try
			End If
			' GetSubgradeSuper receives the unflipped lane slope. The slope direction sign is
			' applied to both results only afterwards, so moving the two sign lines above this
			' call would flip its input too.
			dSubSlope = BCCommon.GetSubgradeSuper(SubgradeSuperelevation, SubgradeUseSuperelevation, dLaneSlope, SubgradeDefaultSlope, DefaultSlope,
										 objAlignSubgrade, pOrigin.Station, corridorState, transMan, SASName)
			dLaneSlope = dLaneSlope * dSlopeDirS
			dSubSlope = dSubSlope * dSlopeDirS
		End If
		' In Layout mode the fixed VCutWidth is used as is.
		Dim dVertCutOS As Double = VCutWidth
		If corridorState.Mode = CorridorMode.Design Then
			' A negative width asks for the offset where the fill lines reach the existing
			' surface.
			If VCutWidth < 0 Then
				If objIdExSurface = ObjectId.Null Then
					Utilities.RecordWarning(corridorState, CType(-2147221499, CorridorError), "Existing surface target not specified for vertical cutoff", SASName)
				Else
					Dim ipc As New PointInMem
					Dim ipSurface As IPoint
					Dim bFlag As Boolean = False
					ipc.Offset = pOrigin.Offset
					ipc.Elevation = pOrigin.Elevation
					ipc.Station = pOrigin.Station
					Try
						' First try: project from the origin at the downward grade -Gran12S; the
						' signed horizontal distance to the hit becomes the candidate offset.
						ipSurface = corridorState.IntersectSurface(objIdExSurface, objIdAlignSubgrade, ipc, Not Side = 1,
																   -Gran12S)
						If Not ipSurface Is Nothing Then
							dVertCutOS = dXS * (ipSurface.Offset - pOrigin.Offset)
							bFlag = True
						End If
					Catch
					End Try
					Dim dX1, dY1 As Double
					' Finds where the Gran12S line from the origin meets the bottom of layers 1
					' and 2, which runs at the lane slope, or at the subgrade slope when layer 3
					' has no depth. With the defaults on the right side, the lines y = -0.25x and
					' y = -0.3 - 0.02x meet near x = 1.304, y = -0.326.
					If BCCommon.Intersect(0, 0,
								 dXS * 100.0, -100 * Gran12S,
								 0, -Gran1Depth - Gran2Depth,
								 dXS * 100.0, -Gran1Depth - Gran2Depth + 100 * If(Gran3Depth = 0, dSubSlope, dLaneSlope),
								 dX1, dY1, BCCommon.ExtensionType.kBoth) Then
						ipc.Offset = pOrigin.Offset + dX1
						ipc.Elevation = pOrigin.Elevation + dY1
						ipc.Station = pOrigin.Station
						Try
							ipSurface = corridorState.IntersectSurface(objIdExSurface, objIdAlignSubgrade, ipc, Not Side = 1,
																	   -Gran3S)
							If Not ipSurface Is Nothing Then
								' The second hit, projected at -Gran3S from that corner, wins when
								' there was no first hit or when the first candidate lies beyond
								' the corner's offset.
								If Not bFlag OrElse dVertCutOS > dXS * dX1 Then
									dVertCutOS = dXS * (ipSurface.Offset - pOrigin.Offset)
								End If
								bFlag = True
							End If
						Catch
						End Try
					End If
					' Without any hit only a warning is logged, and dVertCutOS keeps the negative
					' VCutWidth.
					If Not bFlag Then
						Utilities.RecordWarning(corridorState, CType(-2147221499, CorridorError), "Existing surface not intersected for vertical cutoff",
									  SASName)
					End If
				End If
			Else
				' The message is switched once the target resolves, so the error names whichever
				' source produced the offset; without a target, VCutWidth is used.
				Dim sError As String = "Vertical cut offset is inside the shoulder (PSH)"
				Try
					Dim VCutOTarget As WidthOffsetTarget = corridorState.ParamsOffsetTarget.Value("Vertical Cut Offset")
					dVertCutOS = dXS * (VCutOTarget.GetDistanceToAlignment(objIdAlignSubgrade, pOrigin.Station,
																		   If(Side = 1, CType(1, AlignmentSide), CType(2, AlignmentSide)), 0, 0) - pOrigin.Offset)
					sError = "Vertical cut target offset is inside the shoulder (PSH)"
				Catch
					dVertCutOS = VCutWidth
				End Try
				' A negative offset is logged with that message and the draw stops.
				If dVertCutOS < 0 Then
					Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), sError, SASName)
					Exit Sub
				End If
			End If
		End If

		cpsDoubles = corridorState.ParamsDouble

		' Publishes the close slope actually read, replacing the default registered for output.
		ParamUpdate_Double(cpsDoubles, "Close Slope", CloseSlope, 100)

		' Index ranges are 0 to 10, 0 to 12 and 0 to 3. The arrays go to SideSlopeDraw before
		' points 3, 5 and 7 are read back, and the code below writes point slots 8 to 10 and link
		' slots 10 to 12.
		Dim cpPnts(10) As Point, cpLnks(12) As Link, cpShps(3) As Autodesk.Civil.DatabaseServices.Shape
		Dim pOffs(10) As Double, pElevs(10) As Double
		Dim boolCZDaylight As Boolean = False

		'Initialize PointLabelToggles
		If PointLabelToggles.Length < 12 Then
			' Padding makes characters 7 to 10 exist for the Substring reads below; YY becomes YY
			' followed by ten N. Longer strings are left untouched.
			PointLabelToggles = PointLabelToggles +
								StrDup(12 - PointLabelToggles.Length, "N"c)
		End If

		' SideSlopeCalc fills the offset and elevation arrays relative to the origin.
		' SideSlopeDraw turns them into points, links and shapes and returns whether the clear
		' zone and daylight steps may run.
		BCCommon.SideSlopeCalc(pOffs, pElevs, Gran1Depth, Gran2Depth, Gran3Depth, dVertCutOS, dXS, dLaneSlope, Gran12S, Gran3S, dSubSlope, SlopeDirection.Equals(1))
		boolCZDaylight = BCCommon.SideSlopeDraw(cpPoints, cpLinks, cpShapes, cpPnts, cpLnks, cpShps, pOffs, pElevs, Gran1Depth, Gran2Depth, Gran3Depth,
									   boolLandXmlWarn, dVertCutOS, PointLabelToggles)

		' Copies the last layer point into slot 7 so later steps can use pOffs(7) whatever the
		' depths: index 3 when layers 2 and 3 are empty, 5 when only layer 3 is empty, otherwise
		' 7. iDet keeps that index for linking to the real point; depths 0.15, 0.15, 0 give 5.
		pOffs(7) = pOffs(If(Gran3Depth + Gran2Depth = 0, 3, If(Gran3Depth = 0, 5, 7)))
		pElevs(7) = pElevs(If(Gran3Depth + Gran2Depth = 0, 3, If(Gran3Depth = 0, 5, 7)))
		Dim iDet As Integer = If(Gran3Depth + Gran2Depth = 0, 3, If(Gran3Depth = 0, 5, 7))

		Dim boolCz_SkipSPS As Boolean = False

		' Daylight 0 or a false return from SideSlopeDraw goes to the final branch, which adds
		' hidden placeholder points.
		If boolCZDaylight And Daylight > 0 Then ' Clear zone and Daylight

			'Compute the Clear Zone Offset
			Dim dCZOS As Double

			If corridorState.Mode = CorridorMode.Layout Then
				' Since dXS is ±1, this reduces to CZoneWidth - 1 - dXS*pOffs(7): with width 9 and
				' pOffs(7) = 2.5 on the right, dCZOS = 5.5. The result is then kept at 1 or more.
				dCZOS = dXS * (dXS * CZoneWidth - dXS * 2 + dXS * 1 - pOffs(7))
				dCZOS = Math.Max(dCZOS, 1.0)
			Else
				' Design measures from CZoneStart: with CZStart 3.6, width 9, origin offset 3.6
				' and pOffs(7) 2.5 on the right, dCZOS = 3.6 + 9 + 1 - 3.6 - 2.5 = 7.5.
				dCZOS = dXS * (CZoneStart + dXS * CZoneWidth + dXS * 1 - pOrigin.Offset - pOffs(7))
			End If

			Dim ipSurface As IPoint
			Dim nAddSPS As Integer = 0
			Dim nLinkSPS As Integer
			Dim dSlopeSPS As Double
			Dim DSPoint(1) As Point
			' Characters 7 to 10 of the toggles, counted from zero, switch individual labels;
			' anything but Y or y is off.
			Dim bPCZ_LCD As Boolean = PointLabelToggles.Substring(7, 1).ToUpper.Equals("Y") '     Top clear zone label
			Dim bPTF_LCD As Boolean = PointLabelToggles.Substring(8, 1).ToUpper.Equals("Y") '     Top foreslope label
			Dim bPTO_LCD As Boolean = PointLabelToggles.Substring(9, 1).ToUpper.Equals("Y") '     Top offset label
			Dim bPTS_LCD As Boolean = PointLabelToggles.Substring(10, 1).ToUpper.Equals("Y") '     Top shoulder label
			' Daylight 2 and 3 draw a clear zone segment; in Design mode the Clear Zone Offset
			' target replaces the computed width when it resolves.
			If Daylight = 2 Or Daylight = 3 Then
				Dim CZ_Width As Double = dCZOS
				Dim sError As String
				If corridorState.Mode = CorridorMode.Design Then
					sError = "Clear zone offset is inside the subgrade shoulder (PSS)"
					Try
						Dim CZoneOTarget As WidthOffsetTarget = corridorState.ParamsOffsetTarget.Value(
							"Clear Zone Offset")
						CZ_Width = dXS * (CZoneOTarget.GetDistanceToAlignment(objIdAlignSubgrade, pOrigin.Station,
																			  CType(0, AlignmentSide), 0, 0) - pOrigin.Offset -
										  pOffs(7) + dXS * 1)
						sError = "Clear zone target offset is inside the subgrade shoulder (PSS)"
					Catch
						CZ_Width = dCZOS
					End Try
					' A negative width stops the draw unless CZExtend is nonzero, in which case
					' the width becomes 0 and the no-fit branch runs.
					If CZ_Width < 0 Then
						If CZoneExtend = 0 Then
							Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), sError, SASName)
							Exit Sub
						Else
							CZ_Width = 0
						End If
					End If
				End If

				If CZ_Width > 0 Then
					' Layout mode caps the vertical change at 10: slope 0.25 over width 50 would
					' drop 12.5, so point 8 goes 40 out and 10 down instead. Design mode always
					' uses the full width.
					If corridorState.Mode.Equals(CorridorMode.Layout) AndAlso CZ_Width * CZoneSlope > 10 Then
						pOffs(8) = pOffs(7) + dXS * 10.0 / CZoneSlope
						pElevs(8) = pElevs(7) - 10.0
					ElseIf corridorState.Mode.Equals(CorridorMode.Layout) AndAlso CZ_Width * CZoneSlope < -10 Then
						pOffs(8) = pOffs(7) - dXS * 10.0 / CZoneSlope
						pElevs(8) = pElevs(7) + 10.0
					Else
						pOffs(8) = pOffs(7) + dXS * CZ_Width
						pElevs(8) = pElevs(7) - CZ_Width * CZoneSlope
					End If

					'Adjust Clear Zone Width for surface intersect
					If Not objIdExSurface = ObjectId.Null Then
						' If the existing surface is hit before the clear zone end, point 8 is
						' pulled back to the hit and nAddSPS marks that the segment already
						' reached ground. Surface offsets are absolute, so the origin offset is
						' subtracted.
						Dim ipooc As New PointInMem
						ipooc.Station = pOrigin.Station
						ipooc.Offset = pOrigin.Offset + pOffs(7)
						ipooc.Elevation = pOrigin.Elevation + pElevs(7)
						Try
							ipSurface = corridorState.IntersectSurface(objIdExSurface, objIdAlignSubgrade, ipooc,
																	   Not Side = 1, -CZoneSlope)
							If Not ipSurface Is Nothing Then
								' Side 0 grows offsets positively, so nearer means smaller; every
								' other Side value compares the opposite way.
								If Side = 0 Then
									If ipSurface.Offset < pOrigin.Offset + pOffs(8) Then
										pOffs(8) = ipSurface.Offset - pOrigin.Offset
										pElevs(8) = ipSurface.Elevation - pOrigin.Elevation
										nAddSPS = 1
									End If
								Else
									If ipSurface.Offset > pOrigin.Offset + pOffs(8) Then
										pOffs(8) = ipSurface.Offset - pOrigin.Offset
										pElevs(8) = ipSurface.Elevation - pOrigin.Elevation
										nAddSPS = 1
									End If
								End If
							End If
						Catch
						End Try
					End If

					DSPoint(0) = cpPnts(iDet)
					' Unmarked, point 8 ends the clear zone with its label. Marked, point 8 is
					' hidden and point 9 at the same spot carries the labels; nAddSPS, nLinkSPS
					' and dSlopeSPS then give the start slot, link slot and fallback grade for the
					' closing step.
					If nAddSPS = 0 Then
						'Draw Top point for foreslope clear zone
						cpPnts(8) = cpPoints.Add(pOffs(8), pElevs(8), If(bPCZ_LCD, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop,
						 BCCommon.bcCodesType.kPCZ), ""))
						DSPoint(1) = cpPnts(8)
					Else
						'Draw Clear Zone down slope portion to surface
						cpPnts(8) = cpPoints.Add(pOffs(8), pElevs(8), "")

						cpPnts(8).IsHidden = True

						cpPnts(9) = cpPoints.Add(pOffs(8), pElevs(8), If(bPTF_LCD, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop,
										BCCommon.bcCodesType.kPTF), ""))
						' PTS is offered only when a close surface exists on a version above 1.01;
						' otherwise PTO is offered.
						If Val(vers) > 1.01 AndAlso Not objIdCloseSurface = ObjectId.Null Then
							If bPTS_LCD Then
								cpPnts(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
							End If
						Else
							If bPTO_LCD Then
								cpPnts(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
							End If
						End If
						DSPoint(1) = cpPnts(9)

						nAddSPS = 8
						nLinkSPS = 10
						dSlopeSPS = -CZoneSlope
					End If

					' FillCZ is added only when the clear zone ended short of the surface.
					cpLnks(10) = cpLinks.Add(DSPoint, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
					cpLnks(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
					cpLnks(10).Codes.Add("Fill")
					If nAddSPS = 0 Then
						cpLnks(10).Codes.Add("FillCZ")
					End If
				Else 'Clear zone won't fit
					' The PCZ code goes on the first of points 7, 5 and 3 that already carries
					' PSS; boolCz_SkipSPS makes the foreslope start from the layer point instead
					' of point 8.
					pOffs(8) = pOffs(7)
					pElevs(8) = pElevs(7)
					If cpPnts(7).Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPSS)) Then
						cpPnts(7).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPCZ))
					ElseIf cpPnts(5).Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPSS)) Then
						cpPnts(5).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPCZ))
					ElseIf cpPnts(3).Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPSS)) Then
						cpPnts(3).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPCZ))
					End If

					boolCz_SkipSPS = True
				End If
			End If

			' The foreslope runs only when the clear zone has not already reached ground.
			If nAddSPS = 0 And (Daylight = 1 Or Daylight = 3) Then '              Foreslope to surface
				' Layout mode has no surfaces, so a nominal foreslope and closing segment are
				' drawn. When a clear zone point 8 exists, the slots shift by one: start at point
				' 8, write pOffs slot 9 and link slot 11 instead of 8 and 10.
				If corridorState.Mode = CorridorMode.Layout Then
					'Compute daylight slope
					Dim iWetCode As Integer = 7
					Dim iPointDT As Integer = iDet
					Dim iStrLink1 As Integer = 9
					If Daylight = 1 Or boolCz_SkipSPS Then
					Else
						iWetCode = 8
						iPointDT = 8
						iStrLink1 = 10
					End If
					' Grades steeper than 2.5 either way change elevation by 2.5: slope 4 gives
					' 0.625 out and 2.5 down. Otherwise the segment is one unit out and the slope
					' times one down.
					If CZoneFillS > 2.5 Then
						'Draw 1 to 2 pt
						pOffs(iWetCode + 1) = pOffs(iWetCode) + dXS * 2.5 / CZoneFillS
						pElevs(iWetCode + 1) = pElevs(iWetCode) - 2.5
					ElseIf CZoneFillS < -2.5 Then
						'Draw 1 to 2 pt
						pOffs(iWetCode + 1) = pOffs(iWetCode) - dXS * 2.5 / CZoneFillS
						pElevs(iWetCode + 1) = pElevs(iWetCode) + 2.5
					Else
						pOffs(iWetCode + 1) = pOffs(iWetCode) + dXS * 1.0
						pElevs(iWetCode + 1) = pElevs(iWetCode) - 1.0 * CZoneFillS
					End If

					' Without a clear zone point, point 8 is added hidden at the foreslope end to
					' keep the slot filled.
					If Daylight = 1 Or boolCz_SkipSPS Then
						'Add first hidden point
						cpPnts(8) = cpPoints.Add(pOffs(iWetCode + 1), pElevs(iWetCode + 1), "")
						cpPnts(8).IsHidden = True
					End If
					cpPnts(9) = cpPoints.Add(pOffs(iWetCode + 1), pElevs(iWetCode + 1), If(bPTF_LCD, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop,
									 BCCommon.bcCodesType.kPTF), ""))
					' In Layout mode, PTS is offered on versions above 1.01 without any close
					' surface check.
					If Val(vers) > 1.01 Then
						If bPTS_LCD Then
							cpPnts(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
						End If
					Else
						If bPTO_LCD Then
							cpPnts(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
						End If
					End If
					'Draw link
					DSPoint(0) = cpPnts(iPointDT)
					DSPoint(1) = cpPnts(9)
					cpLnks(iStrLink1 + 1) = cpLinks.Add(DSPoint, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
					cpLnks(iStrLink1 + 1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
					cpLnks(iStrLink1 + 1).Codes.Add("Fill")

					If Val(vers) > 1.01 Then
						' Closing segment: grades steeper than 5 either way change elevation by 1;
						' otherwise it is 0.2 out and 0.2 times the slope up, so the default 1
						' gives 0.2 and 0.2.
						If CloseSlope > 5 Then
							'Draw 1 to 2 pt
							pOffs(iWetCode + 2) = pOffs(iWetCode + 1) + dXS / CloseSlope
							pElevs(iWetCode + 2) = pElevs(iWetCode + 1) + 1
						ElseIf CloseSlope < -5 Then
							'Draw 1 to 2 pt
							pOffs(iWetCode + 2) = pOffs(iWetCode + 1) - dXS / CloseSlope
							pElevs(iWetCode + 2) = pElevs(iWetCode + 1) - 1
						Else
							pOffs(iWetCode + 2) = pOffs(iWetCode + 1) + dXS * 0.2
							pElevs(iWetCode + 2) = pElevs(iWetCode + 1) + 0.2 * CloseSlope
						End If
						cpPnts(10) = cpPoints.Add(pOffs(iWetCode + 2), pElevs(iWetCode + 2), If(bPTO_LCD, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop,
											BCCommon.bcCodesType.kPTO), ""))
						DSPoint(0) = cpPnts(9)
						DSPoint(1) = cpPnts(10)
						'Draw link
						cpLnks(iStrLink1 + 2) = cpLinks.Add(DSPoint, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
						cpLnks(iStrLink1 + 2).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
						cpLnks(iStrLink1 + 2).Codes.Add(If(Side = 1, "StripCloseLeft", "StripCloseRight"))
					End If
				ElseIf Not objIdExSurface = ObjectId.Null Then
					'Daylight to the existing surface
					Dim ipDaylight As IPoint
					' Projects from point 7 or point 8 at -CZoneFillS. No hit or an exception
					' leaves hidden points at the layer end, logs an error and ends the draw.
					Dim ipcDaylight As New PointInMem
					Dim iWetCode As Integer = 7
					Dim iPointDT As Integer = iDet
					Dim iStrLink1 As Integer = 9
					ipcDaylight.Station = pOrigin.Station
					If Daylight = 1 Or boolCz_SkipSPS Then
						ipcDaylight.Offset = pOrigin.Offset + pOffs(7)
						ipcDaylight.Elevation = pOrigin.Elevation + pElevs(7)
					Else
						ipcDaylight.Offset = pOrigin.Offset + pOffs(8)
						ipcDaylight.Elevation = pOrigin.Elevation + pElevs(8)
						iWetCode = 8
						iPointDT = 8
						iStrLink1 = 10
					End If
					Try
						ipDaylight = corridorState.IntersectSurface(objIdExSurface, objIdAlignSubgrade, ipcDaylight,
																	Not Side = 1, -CZoneFillS)
						If ipDaylight Is Nothing Then
							cpPnts(8) = cpPoints.Add(pOffs(7), pElevs(7), "")
							cpPnts(8).IsHidden = True
							cpPnts(9) = cpPoints.Add(pOffs(7), pElevs(7), "")
							cpPnts(9).IsHidden = True
							If Val(vers) > 1.01 Then
								cpPnts(10) = cpPoints.Add(pOffs(7), pElevs(7), "")
								cpPnts(10).IsHidden = True
							End If
							Utilities.RecordError(corridorState, CType(-2147221479, CorridorError), "Unable to daylight to target surface", SASName)
							Exit Sub
						End If
						pOffs(iWetCode + 1) = ipDaylight.Offset - pOrigin.Offset
						pElevs(iWetCode + 1) = ipDaylight.Elevation - pOrigin.Elevation
						If Daylight = 1 Or boolCz_SkipSPS Then
							cpPnts(8) = cpPoints.Add(pOffs(iWetCode + 1), pElevs(iWetCode + 1), "")
							cpPnts(8).IsHidden = True
						End If
						cpPnts(9) = cpPoints.Add(pOffs(iWetCode + 1), pElevs(iWetCode + 1), If(bPTF_LCD, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop,
										 BCCommon.bcCodesType.kPTF), ""))
						If Val(vers) > 1.01 AndAlso Not objIdCloseSurface = ObjectId.Null Then
							If bPTS_LCD Then
								cpPnts(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
							End If
						Else
							If bPTO_LCD Then
								cpPnts(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
							End If
						End If
						'Draw link
						DSPoint(0) = cpPnts(iPointDT)
						DSPoint(1) = cpPnts(9)
						cpLnks(iStrLink1 + 1) = cpLinks.Add(DSPoint, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
						cpLnks(iStrLink1 + 1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
						cpLnks(iStrLink1 + 1).Codes.Add("Fill")
						' Records the daylight point, its link slot and the foreslope grade for
						' the closing step.
						nAddSPS = iWetCode + 1
						nLinkSPS = iStrLink1 + 1
						dSlopeSPS = -CZoneFillS
					Catch
						cpPnts(8) = cpPoints.Add(pOffs(7), pElevs(7), "")
						cpPnts(8).IsHidden = True
						cpPnts(9) = cpPoints.Add(pOffs(7), pElevs(7), "")
						cpPnts(9).IsHidden = True
						If Val(vers) > 1.01 Then
							cpPnts(10) = cpPoints.Add(pOffs(7), pElevs(7), "")
							cpPnts(10).IsHidden = True
						End If
						Utilities.RecordError(corridorState, CType(-2147221479, CorridorError), "Unable to daylight to target surface", SASName)
						Exit Sub
					End Try
				Else
					' Design mode without an existing surface cannot daylight, so placeholders are
					' added and the draw stops with an error.
					cpPnts(8) = cpPoints.Add(pOffs(7), pElevs(7), "")
					cpPnts(8).IsHidden = True
					cpPnts(9) = cpPoints.Add(pOffs(7), pElevs(7), "")
					cpPnts(9).IsHidden = True
					If Val(vers) > 1.01 Then
						cpPnts(10) = cpPoints.Add(pOffs(7), pElevs(7), "")
						cpPnts(10).IsHidden = True
					End If
					Utilities.RecordError(corridorState, CType(-2147221479, CorridorError), "Daylight requires a target surface", SASName)
					Exit Sub
				End If
			ElseIf nAddSPS = 0 And Daylight = 2 Then
				' Clear zone only: hidden points fill the slots after point 8, and point 8 itself
				' is added here only when the no-fit branch skipped it.
				If boolCz_SkipSPS Then
					cpPnts(8) = cpPoints.Add(pOffs(8), pElevs(8), "")
					cpPnts(8).IsHidden = True
				End If
				cpPnts(9) = cpPoints.Add(pOffs(8), pElevs(8), "")

				cpPnts(9).IsHidden = True

				If Val(vers) > 1.01 Then
					cpPnts(10) = cpPoints.Add(pOffs(8), pElevs(8), "")

					cpPnts(10).IsHidden = True
				End If
			End If

			' Reached only in Design mode, since nAddSPS becomes positive only after an
			' existing-surface hit. CloseSlope is tried first; if it misses, the foreslope grade
			' is continued to the close surface.
			If nAddSPS > 0 And Val(vers) > 1.01 And Not objIdCloseSurface = ObjectId.Null Then ' Closing slope to surface
				'Compute close slope to close surface intersect
				Dim ipClose As IPoint
				Dim ipoffElev As New PointInMem

				ipoffElev.Station = pOrigin.Station
				ipoffElev.Offset = pOrigin.Offset + pOffs(nAddSPS)
				ipoffElev.Elevation = pOrigin.Elevation + pElevs(nAddSPS)
				Try
					Try
						ipClose = corridorState.IntersectSurface(objIdCloseSurface, objIdAlignSubgrade, ipoffElev,
																 Not Side = 1, CloseSlope)
					Catch
						ipClose = Nothing
					End Try
					' When continuing the foreslope hits, point 9 moves onto the close surface,
					' its PTS code gives way to PTO, and point 10 is hidden there, so no closing
					' link is drawn.
					If ipClose Is Nothing Then
						Try
							Try
								ipClose = corridorState.IntersectSurface(objIdCloseSurface, objIdAlignSubgrade, ipoffElev,
																		 Not Side = 1, dSlopeSPS)
							Catch
								ipClose = Nothing
							End Try
							If ipClose Is Nothing Then
								'Does not close don't draw links
								cpPnts(10) = cpPoints.Add(pOffs(nAddSPS), pElevs(nAddSPS), "")
								cpPnts(10).IsHidden = True
							Else
								pOffs(nAddSPS + 1) = ipClose.Offset - pOrigin.Offset
								pElevs(nAddSPS + 1) = ipClose.Elevation - pOrigin.Elevation

								'remove break slope. Move Top of foreslope to surface and add close point
								cpPnts(9).Offset = pOffs(nAddSPS + 1)
								cpPnts(9).Elevation = pElevs(nAddSPS + 1)
								If cpPnts(9).Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS)) Then
									cpPnts(9).Codes.Remove(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
								End If
								If bPTO_LCD Then
									cpPnts(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
								End If
								cpPnts(10) = cpPoints.Add(pOffs(nAddSPS + 1), pElevs(nAddSPS + 1), "")
								cpPnts(10).IsHidden = True
							End If
						Catch
							cpPnts(10) = cpPoints.Add(pOffs(nAddSPS), pElevs(nAddSPS), "")
							cpPnts(10).IsHidden = True
						End Try
					Else
						' On a CloseSlope hit, point 10 sits on the close surface and the link
						' after nLinkSPS joins it to point 9.
						pOffs(nAddSPS + 1) = ipClose.Offset - pOrigin.Offset
						pElevs(nAddSPS + 1) = ipClose.Elevation - pOrigin.Elevation
						cpPnts(10) = cpPoints.Add(pOffs(nAddSPS + 1), pElevs(nAddSPS + 1), If(bPTO_LCD, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop,
											  BCCommon.bcCodesType.kPTO), ""))
						'Draw link
						DSPoint(0) = cpPnts(9)
						DSPoint(1) = cpPnts(10)
						cpLnks(nLinkSPS + 1) = cpLinks.Add(DSPoint, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
						cpLnks(nLinkSPS + 1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
						cpLnks(nLinkSPS + 1).Codes.Add(If(Side = 1, "StripCloseLeft", "StripCloseRight"))
					End If
				Catch
					' Any other failure also leaves a hidden point 10 at the last foreslope point.
					cpPnts(10) = cpPoints.Add(pOffs(nAddSPS), pElevs(nAddSPS), "")

					cpPnts(10).IsHidden = True
				End Try
			ElseIf nAddSPS > 0 And Val(vers) > 1.01 And objIdCloseSurface = ObjectId.Null Then
				' With no close surface, point 10 is only a hidden placeholder.
				cpPnts(10) = cpPoints.Add(pOffs(nAddSPS), pElevs(nAddSPS), "")

				cpPnts(10).IsHidden = True
			End If
		Else 'No Clear zone or daylight
			' Hidden points 8, 9 and, above version 1.01, 10 sit on the layer end, so the point
			' slots are filled as in the drawn cases.
			cpPnts(8) = cpPoints.Add(pOffs(7), pElevs(7), "")

			cpPnts(8).IsHidden = True

			cpPnts(9) = cpPoints.Add(pOffs(7), pElevs(7), "")

			cpPnts(9).IsHidden = True

			If Val(vers) > 1.01 Then
				cpPnts(10) = cpPoints.Add(pOffs(7), pElevs(7), "")

				cpPnts(10).IsHidden = True
			End If
		End If

		' Reads the AutoCAD USERS1 system variable; a value containing TOP in any letter case
		' passes the link collection to MakeTopDatumLinksUnique.
		Dim sbVers As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(
			"USERS1"))
		If sbVers.ToUpper.Contains("TOP") Then
			BCCommon.MakeTopDatumLinksUnique(cpLinks)
		End If
		'Update hidden variables
		cpsLongs.Add("Side", Side)
		' Reached only when no earlier Exit Sub fired, and writes back the values as read, none of
		' which the code above changes.
		cpsDoubles.Add("Gran12S", Gran12S)
		cpsDoubles.Add("Gran3S", Gran3S)
		cpsDoubles.Add("DefaultSlope", DefaultSlope)
		cpsDoubles.Add("Gran1Depth", Gran1Depth)
		cpsDoubles.Add("Gran2Depth", Gran2Depth)
		cpsDoubles.Add("Gran3Depth", Gran3Depth)
		cpsLongs.Add("UseSuperelevation", UseSuperelevation)
		cpsLongs.Add("SlopeDirection", SlopeDirection)
		cpsDoubles.Add("SubgradeDefaultSlope", SubgradeDefaultSlope)
		cpsLongs.Add("SubgradeSuperelevation", SubgradeSuperelevation)
		cpsLongs.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevation)
	End Sub
End Class
