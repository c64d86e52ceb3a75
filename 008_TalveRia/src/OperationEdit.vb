''' <summary>
''' Holds the option structures and the base class for edit operations on section surfaces.
''' EditOption carries the sides and surface names of an edit, and ApplyOption says which stations
''' it covers. OperationEdit stores the EditOption through Initialize and reads the station from the
''' section info captured in its constructor. Its InitializeSurfaces, IsExistingBreakline and
''' breakline Execute hooks all return False until a subclass overrides them.
''' </summary>
Public Structure EditOption
    Public EditOnLeft As Boolean
    Public EditOnRight As Boolean
    Public SourceSurface As String
    Public TargetSurface As String
    Public DestinationSurface As String
    Public SurfaceStyle As String
    Public SectionStyle As String

    ''' <summary>
    ''' Strings are set to Empty rather than left as Nothing, so code that reads an initialized
    ''' option never meets a null name.
    ''' </summary>
    Public Sub Initialize()
        EditOnLeft = False
        EditOnRight = False
        SourceSurface = String.Empty
        TargetSurface = String.Empty
        DestinationSurface = String.Empty
        SurfaceStyle = String.Empty
        SectionStyle = String.Empty
    End Sub
End Structure

Public Structure ApplyOption
    Public Value As Style
    Public EndStationString As String

    Public Enum Style
        CurrentStation
        EndStation
        AllStations
    End Enum

    ''' <summary>
    ''' The default scope is the current station only, with no end station.
    ''' </summary>
    Public Sub Initialize()
        Value = Style.CurrentStation
        EndStationString = ""
    End Sub
End Structure


Public Class OperationEdit
    Inherits OperationBase

    Protected m_editOption As EditOption

    ''' <summary>
    ''' This is captured once in the constructor, so InitializeStation and GetStationNameWithUnit
    ''' read the info that was current at construction.
    ''' </summary>
    Protected m_ssInfo As SectionSurfaceInfo = Nothing
    Protected m_stationName As String = String.Empty
    Protected m_stationNumber As Double = 0
    ''' <summary>
    ''' This is copied from EditOption.DestinationSurface in Initialize.
    ''' </summary>
    Protected m_addpolydestinationsurfaceName As String = ""

    '--------------------- source
    Protected m_sourceSurface As Autodesk.AECC.Interop.Land.AeccTinSurface = Nothing
    ''' <summary>
    ''' The sorted dictionaries iterate breaklines in ascending order of their Double key.
    ''' </summary>
    Protected m_sourceBreaklines As SortedDictionary(Of Double, Autodesk.AECC.Interop.Land.AeccSurfaceBreakline) = Nothing
    Protected m_sourceBreakline As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline = Nothing
    Protected m_sourcePolyline As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing
    '--------------------- destination
    Protected m_destinationSurface As Autodesk.AECC.Interop.Land.AeccTinSurface = Nothing
    Protected m_destinationBreaklines As SortedDictionary(Of Double, Autodesk.AECC.Interop.Land.AeccSurfaceBreakline) = Nothing
    Protected m_destinationBreakline As Autodesk.AutoCAD.Interop.Common.Acad3DPolyline = Nothing
    Protected m_destinationPolyline As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_editOption.Initialize()

        m_ssInfo = m_editor.SectionManager.CurrentSectionSurfaceInfo

    End Sub

    ''' <summary>
    ''' Replaces the whole option set and always succeeds.
    ''' </summary>
    Public Function Initialize(ByVal editOption As EditOption) As Boolean
        m_editOption = editOption
        m_addpolydestinationsurfaceName = editOption.DestinationSurface
        Return True
    End Function

    ''' <summary>
    ''' The formatted station name is parsed back into a number. Double.Parse uses the current
    ''' culture and throws if the formatted name is not a plain number, so the method either throws
    ''' or returns True.
    ''' </summary>
    Protected Function InitializeStation() As Boolean
        m_stationName = UtilitySectionSurface.FormatStationName(m_ssInfo.SampleLine.Station)
        m_stationNumber = Double.Parse(m_stationName)

        Return True
    End Function

    ''' <summary>
    ''' These base hooks report failure; a subclass must override them to do real work.
    ''' </summary>
    Protected Overridable Function InitializeSurfaces() As Boolean
        Return False
    End Function

    Protected Overridable Function IsExistingBreakline() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' This Overloads the parameterless Execute of the base class with a ByRef breakline variant.
    ''' </summary>
    Protected Overridable Overloads Function Execute(ByRef breakline As Autodesk.AECC.Interop.Land.AeccSurfaceBreakline) As Boolean
        Return False
    End Function

    Protected Function GetStationNameWithUnit() As String
        Return m_editor.FormatStationNameWithUnit(m_ssInfo.GetStationName())
    End Function

End Class
