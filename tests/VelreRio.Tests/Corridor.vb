Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports CorridorRunner

' The tests share the host's working drawing, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A drawing and the corridor example's engine for the tests: alignment CL along +X from (0,0) to
''' (200,0) (right offsets are -Y), surface EG at 100 + 0.1 * offset up to offset 5 and rising 0.2
''' per unit beyond, surface ROCK level at 99.5, and a station table (handle in TableHandle).
''' </summary>
Public Module Corridor

    Public TableHandle As String

    Public Function MakeDrawing() As Database
        Dim db As New Database(True, True)
        HostApplicationServices.WorkingDatabase = db
        Dim aln As Alignment = Alignment.Create(db, "CL", "", "0", "", "").GetObject(OpenMode.ForWrite)
        aln.Entities.AddFixedLine(New Point3d(0, 0, 0), New Point3d(200, 0, 0))
        aln.SetCrossSlope(0, Autodesk.Civil.SuperelevationCrossSegmentType.RightOutLane, -0.02)
        aln.SetCrossSlope(100, Autodesk.Civil.SuperelevationCrossSegmentType.RightOutLane, 0.04)
        Dim eg As TinSurface = TinSurface.Create(db, "EG").GetObject(OpenMode.ForWrite)
        For Each x As Double In {-10.0, 60, 130, 210}
            For Each off As Double In {-40.0, 5, 40}
                eg.AddVertex(New Point3d(x, -off, If(off <= 5, 100 + 0.1 * off, 100.5 + 0.2 * (off - 5))))
            Next
        Next
        Dim rock As TinSurface = TinSurface.Create(db, "ROCK").GetObject(OpenMode.ForWrite)
        For Each x As Double In {-10.0, 210}
            For Each off As Double In {-40.0, 40}
                rock.AddVertex(New Point3d(x, -off, 99.5))
            Next
        Next
        Dim table As New Table
        table.SetSize(3, 3)
        Dim cells = {"Station", "A", "B", "0+040", "2", "10", "0+080", "4", "20"}
        For i As Integer = 0 To cells.Length - 1
            table.Cells(i \ 3, i Mod 3).TextString = cells(i)
        Next
        Dim modelSpace As BlockTableRecord = db.CurrentSpaceId.GetObject(OpenMode.ForWrite)
        modelSpace.AppendEntity(table)
        TableHandle = table.Handle.Value.ToString("X")
        Return db
    End Function

    ''' <summary>An engine over VelreRio and a fresh test drawing.</summary>
    Public Function NewEngine() As CorridorEngine
        Dim engine As New CorridorEngine(GetType(VelreRio.BCLane).Assembly)
        engine.UseDrawing(MakeDrawing())
        Return engine
    End Function

    ''' <summary>Draws a subassembly in Design mode at a station with the origin at offset 0 and the given elevation.</summary>
    Public Function Design(engine As CorridorEngine, className As String, station As Double, elevation As Double) As CorridorState
        Return engine.DrawDesign(engine.Create(className), station, 0.0, elevation)
    End Function

    Public Sub AssertPoint(cs As CorridorState, index As Integer, offset As Double, elevation As Double)
        Assert.Equal(offset, cs.Points(index).Offset, 3)
        Assert.Equal(elevation, cs.Points(index).Elevation, 3)
    End Sub

    Public Function Output(cs As CorridorState, name As String) As Double
        Return cs.ParamsDouble.Value(name)
    End Function

End Module
