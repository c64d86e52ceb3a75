' Plain data holders for section sample results. StationData pairs a station value with a list of
' StationDataPoint records, each carrying a point number, offset, elevation, surface name and
' surface code. StationOffsetData is a flat record with public fields for one surface point at a
' station.
Imports System
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices

Public Class StationData

	''' <summary>
	''' The station is kept as text and converted with CStr and CType on each access, both using the
	''' current culture. The getter therefore returns the set value after a round trip through its
	''' string form.
	''' </summary>
	Private _station As String
	Public Property Station() As Double
		Get
			Return CType(_station, Double)
		End Get
		Set(value As Double)
			_station = CStr(value)
		End Set
	End Property

	Private _points As IList(Of StationDataPoint)
	Public Property StationDataPoints() As IList(Of StationDataPoint)
		Get
			Return _points
		End Get
		Set(value As IList(Of StationDataPoint))
			_points = value
		End Set
	End Property

	Public Sub New()
		' The list is created here, so StationDataPoints is only Nothing if the setter is given
		' Nothing.
		_points = New List(Of StationDataPoint)()
	End Sub

End Class

Public Class StationDataPoint

	Private _pointNumber As Integer

	Public Property PointNumber() As Integer
		Get
			Return _pointNumber
		End Get
		Set(value As Integer)
			_pointNumber = value
		End Set
	End Property

	Private _offset As Double

	Public Property Offset() As Double
		Get
			Return _offset
		End Get
		Set(value As Double)
			_offset = value
		End Set
	End Property

	Private _elevation As Double
	Public Property Elevation() As Double
		Get
			Return _elevation
		End Get
		Set(value As Double)
			_elevation = value
		End Set
	End Property

	Private _surfaceName As String
	Public Property SurfaceName() As String
		Get
			Return _surfaceName
		End Get
		Set(value As String)
			_surfaceName = value
		End Set
	End Property

	Private _surfaceCode As Integer
	Public Property SurfaceCode() As Integer
		Get
			Return _surfaceCode
		End Get
		Set(value As Integer)
			_surfaceCode = value
		End Set
	End Property

	''' <summary>
	''' No constructor here sets Count, so it stays 0 unless assigned.
	''' </summary>
	Private _count As Integer
	Public Property Count() As Integer
		Get
			Return _count
		End Get
		Set(value As Integer)
			_count = value
		End Set
	End Property


	Public Sub New()
	End Sub

	''' <summary>
	''' The ByRef parameters are only read, so the caller's variables are not changed.
	''' </summary>
	Public Sub New(ByRef pointNumber As Integer, ByRef offset As Double, ByRef elevation As Double, ByRef surfaceName As String, ByRef surfaceCode As Integer)
		_pointNumber = pointNumber
		_offset = offset
		_elevation = elevation
		_surfaceName = surfaceName
		_surfaceCode = surfaceCode
	End Sub

	Public Sub New(textLine As String)
		' Expects exactly five comma-separated fields in the order point number, offset,
		' elevation, surface name, surface code, for example "12,-3.5,101.2,EG,2". Any other field
		' count leaves every field at its default. Parse uses the current culture and throws on
		' non-numeric fields, and the surface name is stored untrimmed.
		Dim fields As String() = textLine.Split(",".ToCharArray())
		If fields.Length = 5 Then
			_pointNumber = Integer.Parse(fields(0))
			_offset = Double.Parse(fields(1))
			_elevation = Double.Parse(fields(2))
			_surfaceName = fields(3)
			_surfaceCode = Integer.Parse(fields(4))
		End If

	End Sub

End Class

Public Class StationOffsetData
	Public SurfaceName As String = ""
	Public Station As Double = 0.0
	Public Offset As Double = 0.0
	Public Elevation As Double = 0.0
	Public PointNumber As Integer = 0

	Public Sub New()
		' Resets the fields to the same defaults as their initializers.
		SurfaceName = ""
		Station = 0.0
		Offset = 0.0
		Elevation = 0.0
		PointNumber = 0
	End Sub

	Public Sub New(sSurfaceName As String, dStation As Double, dOffset As Double, dElevation As Double, iPointNumber As Integer)
		SurfaceName = sSurfaceName
		Station = dStation
		Offset = dOffset
		Elevation = dElevation
		PointNumber = iPointNumber
	End Sub

End Class
