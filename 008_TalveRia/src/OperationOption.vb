' Settings structures for merge edits and the per-segment link record they use. Each structure has
' an Initialize method that must be called to give defaults or allocate its collections.
Imports Autodesk.AutoCAD.Geometry

Public Structure MergeOption
    Public Enum Style
        DominantTwo
        High
        Low
        DominantOne
    End Enum
    Public Value As Style
    Public UseLeftLimitSource As Integer 'value valid only for two dominant source
    Public UseRightLimitSource As Integer  'value valid only for two dominant source
    Public LeftOffset As Double
    Public RightOffset As Double
    Public FillGapWithTolerance As Boolean
    Public GapTolerance As Double
    ''' <summary>
    ''' Fills defaults: two-dominant merge style, offsets of -10 and 10, and gap filling off with a
    ''' tolerance of 1.0.
    ''' </summary>
    Public Sub Initialize()
        Value = Style.DominantTwo
        UseLeftLimitSource = 0
        UseRightLimitSource = 0
        LeftOffset = -10
        RightOffset = 10
        FillGapWithTolerance = False
        GapTolerance = 1.0
    End Sub
End Structure

Public Structure MergeLinkType
    Public Enum IntersectType
        Common
        Projected
    End Enum
    Public Enum OwnerID
        Source1 = 1
        Source2 = 2
    End Enum

    Public Owner As OwnerID  '1 for source breakline 1, and 2 for source breakline 2
    Public PointStart As Point2d
    Public PointEnd As Point2d
    Public IntersectPoints As Point2dCollection
    Public IntersectTypes As List(Of IntersectType)
    ''' <summary>
    ''' Allocates the two collections, which otherwise stay Nothing in a new structure value.
    ''' </summary>
    Public Sub Initialize()
        IntersectPoints = New Point2dCollection
        IntersectTypes = New List(Of IntersectType)
    End Sub
End Structure
