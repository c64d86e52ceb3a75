Imports System.Globalization
Imports System.Linq
Imports System.Windows.Forms

Imports acDb = Autodesk.AutoCAD.DatabaseServices
Imports acGe = Autodesk.AutoCAD.Geometry

Imports aeccDb = Autodesk.Civil.DatabaseServices

Public Module UtilitySectionSurface

#Region "Variables"
	Public Const SSE_SURFACE_BOUNDARIES_LAYER_NAME As String = "SSE Surface Boundaries"
	Public Const SSE_SURFACE_NAME_SUFFIX As String = "-Section Based"
	Public Const TextFilesFilter As String = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
	' Be careful that this string cannot be found in a section view style of a sample line.
	Public Const SSE_DIV As String = "|"
	''' <summary>
	''' Six integer digits and three decimals keep names in station order when sorted as text.
	''' For example, 1234.5 becomes "001234.500".
	''' </summary>
	Const SSE_STATION_NUMBER_FORMAT As String = "000000.000"
	''' <summary>
	''' Matches a surface name ending in "-Section Based", then the divider, then anything. This
	''' is the form built by FormatSectionBasedBreaklineName.
	''' </summary>
	Const SSE_BREAKLINE_NAMES_SUFFIX As String = "*" + SSE_SURFACE_NAME_SUFFIX + SSE_DIV + "*"
	Const SSE_LAYER_NAME_SUFFIX As String = SSE_DIV + "Section Edit"
	Const SSE_LAYER_NAMES_SUFFIX As String = "*" + SSE_SURFACE_NAME_SUFFIX + SSE_LAYER_NAME_SUFFIX
	Public Const SSE_LAYER_NAMES_PREFIX_EDIT As String = "SSE_EDIT_"
#End Region


#Region "Methods"
	' SSE_STATION_NUMBER_FORMAT must be used. Otherwise, the order will be wrong.
	Public Function FormatStationName(stationNumber As Double) As String
		' InvariantCulture keeps "." as the decimal separator on every locale.
		Return stationNumber.ToString(SSE_STATION_NUMBER_FORMAT, CultureInfo.InvariantCulture)
	End Function

	Public Function FormatSectionBasedSurfaceName(surfaceName As String) As String
		Return surfaceName + SSE_SURFACE_NAME_SUFFIX
	End Function


	Public Function FormatSectionBasedBreaklineName(stationName As String, sectionBasedSurfaceName As String) As String
		Return sectionBasedSurfaceName + SSE_DIV + stationName
	End Function


	Public Function FormatSectionBasedBreaklineName(stationNumber As Double, sectionBasedSurfaceName As String) As String
		Dim stationName As String
		Dim breaklineName As String

		stationName = FormatStationName(stationNumber)
		breaklineName = FormatSectionBasedBreaklineName(stationName, sectionBasedSurfaceName)

		Return breaklineName
	End Function

	Public Function Format2DPolylineLayerName(sectionBasedSurfaceName As String) As String
		' GetSectionBasedSurfaceName reverses this.
		Return SSE_LAYER_NAMES_PREFIX_EDIT & sectionBasedSurfaceName
	End Function


	Public Function IsSectionBasedSurfaceName(name As String) As Boolean
		Return name Like "*" + SSE_SURFACE_NAME_SUFFIX
	End Function


	Public Function IsSectionBasedBreaklineName(name As String) As Boolean
		' Exclude the names of section edit layers.
		Return name Like SSE_BREAKLINE_NAMES_SUFFIX AndAlso Not IsSectionEditLayerName(name)
	End Function


	Public Function IsSectionEditLayerName(name As String) As Boolean
		' This literal duplicates SSE_LAYER_NAMES_PREFIX_EDIT, so change both together.
		Return name Like "SSE_EDIT_*"
	End Function
	Public Function ExtractStationName(sectionBasedBreaklineName As String, ByRef stationName As String) As Boolean
		Dim items As String()
		If IsSectionBasedBreaklineName(sectionBasedBreaklineName) Then
			items = Split(sectionBasedBreaklineName, SSE_DIV)
			' Exactly one divider is required. "Ground-Section Based|001234.500" yields
			' "001234.500", while a surface name containing "|" yields no station.
			If 2 = items.Length Then
				stationName = items(1)
			Else
				stationName = String.Empty
			End If
		Else
			stationName = String.Empty
		End If
		Return stationName.Length > 0
	End Function
	''' <summary>
	''' Get the section based surface name from the title of a section edit polyline layer.
	''' </summary>
	''' <param name="sectionEditLayerName">The title of the layer.</param>
	''' <param name="sectionBasedSurfaceName">The name of the section based surface.</param>
	''' <returns>True, if GetSectionBasedSurfaceName is valid. False, otherwise.</returns>
	Public Function GetSectionBasedSurfaceName(sectionEditLayerName As String, ByRef sectionBasedSurfaceName As String) As Boolean
		If IsSectionEditLayerName(sectionEditLayerName) Then
			' Replace strips every occurrence of the prefix, not only the leading one. A name
			' equal to the prefix alone yields an empty string and False.
			sectionBasedSurfaceName = sectionEditLayerName.Replace(SSE_LAYER_NAMES_PREFIX_EDIT, "")
		Else
			sectionBasedSurfaceName = String.Empty
		End If
		Return sectionBasedSurfaceName.Length > 0
	End Function
#End Region
End Module
