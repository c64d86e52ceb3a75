' Wraps AutoCAD editor prompts and database lookups for commands: picking one entity or a set of
' lightweight polylines, picking a point, turning hexadecimal handle strings into handles or
' ObjectIds, measuring angles in the current UCS, offsetting points, and hiding or showing
' entities. Each method reaches the active document through the DocumentManager on its own, so the
' methods can be called in any order while a document is active. The shared fields are written
' only by the private event handlers, which store prompt options, prompt results and a count of
' added selections; those handlers are not attached within this class. Failures are mostly
' reported by returning Nothing, False or a sentinel point rather than by throwing.
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
#If Not CIVIL2008 Then
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
#End If
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Windows

#If CIVIL2009 Then
Imports Autodesk.Civil.DatabaseServices
#End If

Namespace TorvoVex
Public Class UtilitiesFree
    ''' <summary>
    ''' Being Shared, these fields are common to every instance and are overwritten each time the
    ''' matching handler below runs.
    ''' </summary>
    Private Shared useThisEntityOption As PromptEntityOptions
    Private Shared useThisEntityResult As PromptEntityResult
    Private Shared UseThisSelectionResult As PromptSelectionResult
    ''' <summary>
    ''' Nothing in this class resets the count, so the removal in handle_SelectionAdded happens only
    ''' on the second event counted.
    ''' </summary>
    Private Shared SelentityCount As Integer = 0
    Private Shared UseThisSelectionOption As PromptSelectionOptions = Nothing

    ''' <summary>
    ''' Returns the picked entity's ObjectId when the status is OK; for any other status the
    ''' function falls through and returns the default ObjectId (ObjectId.Null).
    ''' </summary>
    Public Shared Function UserGetsObject(ByVal sPrompt As String) As ObjectId
        Dim acDoc As Document
        acDoc = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor
        acCurEd = acDoc.Editor

        Dim acEntOptions As PromptEntityOptions
        acEntOptions = New PromptEntityOptions(sPrompt)
        acEntOptions.Message = sPrompt
        Dim acEntRes As PromptEntityResult
        acEntRes = Nothing

        Try
            acEntRes = acCurEd.GetEntity(acEntOptions)
        Catch
            acCurEd.WriteMessage("You did not select a valid entity")
        End Try

        If acEntRes.Status = PromptStatus.OK Then
            Return acEntRes.ObjectId
        End If

    End Function
    Public Shared Function GetPolylines(ByVal sPrompt As String) As ObjectId()
        Dim acDoc As Document
        acDoc = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor
        acCurEd = acDoc.Editor

        Try
            ' Set selection filter
            Dim filterlist(0) As TypedValue
            ' The DXF start type "LWPOLYLINE" limits the selection to lightweight polylines, so
            ' older 2D and 3D polylines are filtered out.
            filterlist(0) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            Dim acFilter As New SelectionFilter(filterlist)

            Dim acESelOptions As New PromptSelectionOptions
            acESelOptions.MessageForAdding = sPrompt
            ' With duplicates allowed, the same polyline can be picked twice and appear twice in
            ' the returned array.
            acESelOptions.AllowDuplicates = True

            Dim acSources As PromptSelectionResult = acCurEd.GetSelection(acESelOptions, acFilter)
            ' Cancel, ESC or any other non-OK status returns Nothing, so callers must check for
            ' Nothing before iterating.
            If acSources.Status <> PromptStatus.OK Then
                ' Exit If the user presses ESC or cancels the command
                Return Nothing
            Else
                Return acSources.Value.GetObjectIds()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught here; other exception types reach the
            ' caller.
            Return Nothing
        End Try

    End Function
    Public Shared Function GetCoordinate(ByVal sPrompt As String) As Point3d
        Dim acDoc As Document
        acDoc = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor
        acCurEd = acDoc.Editor

        Dim acPtOptions As PromptPointOptions
        acPtOptions = New PromptPointOptions(sPrompt)

        acPtOptions.BasePoint = New Point3d(1, 1, 1)
        acPtOptions.UseDashedLine = True
        Dim acPtRes As PromptPointResult
        acPtRes = acCurEd.GetPoint(acPtOptions)
        Dim acPoint As Point3d = acPtRes.Value

        ' Only Cancel yields the sentinel Z of -9999999, which callers can test for; other non-OK
        ' statuses still return acPtRes.Value.
        If acPtRes.Status = PromptStatus.Cancel Then
            Return New Point3d(0, 0, -9999999.0#)
        End If
        Return acPoint

    End Function
    ''' <summary>
    ''' Parses the string as hexadecimal, e.g. "2A3" becomes 675, wraps it in a Handle and looks it
    ''' up in the active database without creating an object. A parse or lookup failure writes a
    ''' message and returns ObjectId.Null.
    ''' </summary>
    Public Shared Function HandletoObjectID(ByVal Hndl As String) As ObjectId
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim acCurDb As Database = acDoc.Database
        Try
            Dim conv As Long = Convert.ToInt64(Hndl, 16)
            Dim AcHdl As Handle = New Handle(conv)
            Return acCurDb.GetObjectId(False, AcHdl, 0)
        Catch ex As System.Exception
            acCurEd.WriteMessage("Error Converting Handle:" + Hndl + vbLf + "Lateral or Mainline was deleted. Removed from update list")
        End Try
    End Function
    ''' <summary>
    ''' Same hexadecimal parse as HandletoObjectID, with no database lookup; on failure a message is
    ''' written and the default Handle is returned.
    ''' </summary>
    Public Shared Function StringToHandle(ByVal Hndl As String) As Handle
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim acCurDb As Database = acDoc.Database
        Try
            Dim conv As Long = Convert.ToInt64(Hndl, 16)
            Return New Handle(conv)
        Catch ex As System.Exception
            acCurEd.WriteMessage("Error Converting Handle:" + Hndl + vbLf)
        End Try
    End Function

#Region "StationOffset"
    ''' <summary>
    ''' Projects the vector from pt1 to pt2 onto the plane of the current UCS and returns its angle
    ''' in radians from the UCS X axis. With the world UCS, pt1 (0,0,0) and pt2 (0,5,0) give π/2.
    ''' </summary>
    Public Shared Function AngleFromX(ByVal pt1 As Point3d, ByVal pt2 As Point3d, ByVal ed As Editor) As Double
        Dim curUCS As Matrix3d
        curUCS = ed.CurrentUserCoordinateSystem

        Dim ucs As CoordinateSystem3d = curUCS.CoordinateSystem3d

        Dim pl As New Plane(ucs.Origin, ucs.Xaxis, ucs.Yaxis)

        Return (pt2 - pt1).AngleOnPlane(pl)

    End Function

    ''' <summary>
    ''' Pt needs at least three elements and dAng is in radians; only X and Y are offset and Z is
    ''' copied. Pt {10,20,3}, dAng 0 and dDist 5 give (15,20,3).
    ''' </summary>
    Public Shared Function PolarPoint(ByVal Pt() As Double, ByVal dAng As Double, ByVal dDist As Double) As Point3d
        ' Point 2
        Dim dx2 As Double = dDist * Math.Cos(dAng)
        Dim dy2 As Double = dDist * Math.Sin(dAng)
        Return New Point3d(Pt(0) + dx2, Pt(1) + dy2, Pt(2))

    End Function
#End Region

#Region "Hide_Show Objects and Get User Selection"


    ''' <summary>
    ''' Stores the options of the last entity prompt so they can be read after the prompt ends.
    ''' </summary>
    Private Shared Sub handle_promptEntityOptions(ByVal sender As Object, ByVal e As PromptEntityOptionsEventArgs)
        '// this is the options object that was used
        useThisEntityOption = e.Options

    End Sub
    Private Shared Sub handle_promptEntityResult(ByVal sender As Object, ByVal e As PromptEntityResultEventArgs)
        '// the PromptEntityResult object that was returned for
        '// the GetEntity() call made
        useThisEntityResult = e.Result
    End Sub

    Private Shared Sub handle_SelectionAdded(sender As Object,
        e As SelectionAddedEventArgs)
        ' On the second counted SelectionAdded event, Remove(0) drops the first object of that
        ' added batch from the selection.
        SelentityCount = SelentityCount + 1
        If SelentityCount = 2 Then
            e.Remove(0)
        End If
    End Sub
    Private Shared Sub handle_promptSelectionResult(
        sender As Object,
        e As PromptSelectionResultEventArgs)
        ' Retrieve the PromptSelectionResult object
        ' that is returned
        UseThisSelectionResult = e.Result

    End Sub

    Private Shared Sub handle_promptSelectionOptions(
            sender As Object,
            e As PromptSelectionOptionsEventArgs)
        ' This is the options object that was used

        UseThisSelectionOption = e.Options
    End Sub
    ''' <summary>
    ''' Opens the entity for write in its own transaction and commits before returning True. An
    ''' erased id, a non-Entity object or any other failure returns False. These are instance
    ''' methods, so callers need a UtilitiesFree instance.
    ''' </summary>
    Public Function HideEntity(ByVal entityObjectId As ObjectId) As Boolean
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor = acDoc.Editor
        Dim acCurDb As Database = acDoc.Database
        Try
            Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Using acTrans
                Dim entity As Entity = DirectCast(acTrans.GetObject(entityObjectId, OpenMode.ForWrite), Entity)
                ' Visible = False hides the entity without erasing it; ShowEntity sets it back to
                ' True.
                entity.Visible = False

                acTrans.Commit()
                Return True

            End Using
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Mirrors HideEntity: it sets Visible to True and returns False on any failure.
    ''' </summary>
    Public Function ShowEntity(ByVal entityObjectId As ObjectId) As Boolean
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor = acDoc.Editor
        Dim acCurDb As Database = acDoc.Database
        Try
            Dim acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
            Using acTrans
                Dim entity As Entity = DirectCast(acTrans.GetObject(entityObjectId, OpenMode.ForWrite), Entity)
                entity.Visible = True

                acTrans.Commit()
                Return True

            End Using
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Each type in oTypes is passed to AddAllowedClass with exact matching off, so subclasses are
    ''' accepted as well. Picks of other types show sRejectMsg and prompt again.
    ''' </summary>
    Public Function GetEntityWithOptions(ByVal sPrompt As String, ByVal sRejectMsg As String,
    ByVal oTypes() As Type) As ObjectId
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument

        Dim acCurDb As Database = acDoc.Database
        Dim acCurEd As Editor = acDoc.Editor

        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            Dim entOpt As New PromptEntityOptions(vbLf & sPrompt)
            entOpt.AllowNone = False
            entOpt.SetRejectMessage(vbLf & sRejectMsg)
            For Each oType As Type In oTypes
                entOpt.AddAllowedClass(oType, False)
            Next
            'get the PromptEntityResult object that gets returned 
            'from the GetEntity() call
            Dim entResult As PromptEntityResult = acCurEd.GetEntity(entOpt)

            ' A non-OK status writes "Object not selected" and returns ObjectId.Null through
            ' Return Nothing.
            If entResult.Status <> PromptStatus.OK Then
                acCurEd.WriteMessage(vbCrLf & "Object not selected")
                Return Nothing
            Else
                Return entResult.ObjectId
            End If
        End Using
    End Function
    ''' <summary>
    ''' The leading vbCrLf starts each message on a new command-line line.
    ''' </summary>
    Public Sub MessageWriter(ByVal sMessage As String)
        Dim acDoc As Document = acadApp.DocumentManager.MdiActiveDocument
        Dim acCurEd As Editor = acDoc.Editor
        acCurEd.WriteMessage(vbCrLf & sMessage)

    End Sub

#End Region
End Class
End Namespace
