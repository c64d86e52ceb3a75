' Holds one station value and the section points recorded at that station.
Imports System.Collections.Generic

Public Class StationData
    Private _points As IList(Of StationDataPoint)

    Private _station As String

    Public Sub New()
        _points = New List(Of StationDataPoint)()
    End Sub

    Public Property Station() As Double
        Get
            ' The station is kept as a string, so each read converts it back with the current
            ' culture.
            Return CDbl(_station)
        End Get
        Set(value As Double)
            _station = CStr(value)
        End Set
    End Property

    Public Property StationDataPoints() As IList(Of StationDataPoint)
        Get
            Return _points
        End Get
        Set(value As IList(Of StationDataPoint))
            _points = value
        End Set
    End Property
End Class
