Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports acApp = Autodesk.AutoCAD.ApplicationServices
Imports acDb = Autodesk.AutoCAD.DatabaseServices
Imports Ovr = Autodesk.AutoCAD.Runtime
Imports acRb = Autodesk.AutoCAD.Runtime
Imports acGeo = Autodesk.AutoCAD.Geometry
Imports acEd = Autodesk.AutoCAD.EditorInput

Public Class SnapControl


    Private Const regAppName As String = "BC_DISABLE_SNAP"

    'Declare overrule objects as global.
    Private Shared _osOverrule As OSOverrule = Nothing
    Private Shared _geoOverrule As IntOverrule = Nothing

    ' This function behaves two ways:
    'When onTo is true it creates the OSOverrule object and turns Overruling ON
    'if not already.
    'When onTo is false it destroys the OSOverrule object and
    'leaves Overruling as it is.
    '
    Private Shared Sub ToggleOverruling(ByVal onTO As Boolean)
        'Turn Overruling on calling module
        If onTO = True Then

            ' The shared fields ensure each overrule is registered only once, however often the
            ' command runs.
            If _osOverrule Is Nothing Then
                _osOverrule = New OSOverrule()

                ' Registered on the Entity base class so section views are covered; the xdata
                ' filter narrows it to tagged objects.
                Ovr.Overrule.AddOverrule(RXObject.GetClass(GetType(acDb.Entity)), _osOverrule, False)
            End If

            If _geoOverrule Is Nothing Then
                _geoOverrule = New IntOverrule


                Ovr.Overrule.AddOverrule(RXObject.GetClass(GetType(acDb.Entity)), _geoOverrule, False)
            End If

            ' This is a global switch; registered overrules have no effect while it is False.
            Ovr.Overrule.Overruling = True

            'Turn Overruling off
        Else
            'Check to see if any Overrules have already been
            'destroyed in calling module

            If _osOverrule IsNot Nothing Then
                ' Unregister before disposing so AutoCAD never calls a disposed overrule.
                Ovr.Overrule.RemoveOverrule(RXObject.GetClass(GetType(acDb.Entity)), _osOverrule)
                _osOverrule.Dispose()
                _osOverrule = Nothing
            End If

            If _geoOverrule IsNot Nothing Then
                Ovr.Overrule.RemoveOverrule(RXObject.GetClass(GetType(acDb.Entity)), _geoOverrule)
                _geoOverrule.Dispose()
                _geoOverrule = Nothing
            End If

        End If


    End Sub

    Public Class OSOverrule
        Inherits OsnapOverrule
        Sub New()
            ' The overrule only acts on entities carrying xdata under this application name, so
            ' tagging a section view is what turns its snapping off.
            Me.SetXDataFilter(regAppName)
        End Sub

        Overrides Sub GetObjectSnapPoints(ByVal ent As Entity, ByVal mode As Autodesk.AutoCAD.DatabaseServices.ObjectSnapModes, ByVal gsm As IntPtr, ByVal pick As Autodesk.AutoCAD.Geometry.Point3d, ByVal last As Autodesk.AutoCAD.Geometry.Point3d, ByVal view As Autodesk.AutoCAD.Geometry.Matrix3d, ByVal snap As Autodesk.AutoCAD.Geometry.Point3dCollection, ByVal geomIds As Autodesk.AutoCAD.Geometry.IntegerCollection)
            'Do nothing here to disable OSnap
        End Sub

        ''' <summary>
        ''' Both overloads return no points, so object snap finds nothing on a tagged entity
        ''' whichever one is called.
        ''' </summary>
        Overrides Sub GetObjectSnapPoints(ByVal ent As Entity, ByVal mode As Autodesk.AutoCAD.DatabaseServices.ObjectSnapModes, ByVal gsm As IntPtr, ByVal pick As Autodesk.AutoCAD.Geometry.Point3d, ByVal last As Autodesk.AutoCAD.Geometry.Point3d, ByVal view As Autodesk.AutoCAD.Geometry.Matrix3d, ByVal snaps As Autodesk.AutoCAD.Geometry.Point3dCollection, ByVal geomIds As Autodesk.AutoCAD.Geometry.IntegerCollection, ByVal insertion As Autodesk.AutoCAD.Geometry.Matrix3d)
            'Do nothing here to disable OSnap
        End Sub

        ''' <summary>
        ''' Returning False also stops intersection snapping on the entity's contents.
        ''' </summary>
        Overrides Function IsContentSnappable(ByVal Entity As Entity) As Boolean
            'Disable Osnap Intersection snapping
            Return False
        End Function
    End Class

    Public Class IntOverrule
        Inherits Autodesk.AutoCAD.DatabaseServices.GeometryOverrule
        Sub New()
            ' Same xdata filter as the snap overrule, so intersections are suppressed only on
            ' tagged entities.
            Me.SetXDataFilter(regAppName)
        End Sub

        Overrides Sub IntersectWith(ByVal ent1 As Entity, ByVal ent2 As Entity, ByVal intType As Autodesk.AutoCAD.DatabaseServices.Intersect, ByVal proj As Autodesk.AutoCAD.Geometry.Plane, ByVal points As Autodesk.AutoCAD.Geometry.Point3dCollection, ByVal thisGsm As IntPtr, ByVal otherGsm As IntPtr)
            'Do not calculate intersections point
        End Sub

        ''' <summary>
        ''' Any caller of IntersectWith on a tagged entity gets no points while overruling is on,
        ''' not only object snap.
        ''' </summary>
        Overrides Sub IntersectWith(ByVal ent1 As Entity, ByVal ent2 As Entity, ByVal intType As Autodesk.AutoCAD.DatabaseServices.Intersect, ByVal points As Autodesk.AutoCAD.Geometry.Point3dCollection, ByVal thisGsm As IntPtr, ByVal otherGsm As IntPtr)
            'Do not calculate intersections point
        End Sub
    End Class


    <acRb.CommandMethod("DISABLESECTIONVIEWSNAP")>
    Public Shared Sub DisableSnapping()

        ' Get the current document and database
        Dim acDoc As acApp.Document = acApp.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As acDb.Database = acDoc.Database

        Dim acEd As acEd.Editor = acDoc.Editor

        Dim acSelFilterVals(0) As acDb.TypedValue


        'Create a new selection filter to select the object on screen
        acSelFilterVals(0) = New acDb.TypedValue(acDb.DxfCode.Start, "AECC_GRAPH_SECTION_VIEW")


        'This is the actual selection filter that can be passed into a selection method
        Dim acSelFilter As New acEd.SelectionFilter(acSelFilterVals)
        Dim acPSR As acEd.PromptSelectionResult = acEd.SelectAll(acSelFilter)

        ' When no section view matches, the status is not OK; exit before registering overrules or
        ' changing anything.
        If acPSR.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            Exit Sub
        End If

        If acPSR.Value.Count < 1 Then
            Exit Sub
        End If

        ' Snapping comes back through removing the tag, not through removing the overrules, so
        ' they stay registered after this command.
        ToggleOverruling(True)


        Using acTrans As acDb.Transaction = acDoc.TransactionManager.StartTransaction()

            Dim acObjIdCol As New acDb.ObjectIdCollection
            ' Open the RegApp table for read
            Dim OS_RegApp As acDb.RegAppTable = acTrans.GetObject(acCurDb.RegAppTableId, acDb.OpenMode.ForRead)

            ' AutoCAD rejects xdata whose application name is not registered, so the name must
            ' exist before any entity is tagged.
            If OS_RegApp.Has(regAppName) = False Then

                OS_RegApp.UpgradeOpen()
                Dim regAppRecord As New acDb.RegAppTableRecord
                regAppRecord.Name = regAppName
                OS_RegApp.Add(regAppRecord)
                acTrans.AddNewlyCreatedDBObject(regAppRecord, True)

            End If

            ReDim acSelFilterVals(1)
            acSelFilterVals(0) = New acDb.TypedValue(acDb.DxfCode.ExtendedDataRegAppName, regAppName)
            ' The tag is the application name followed by the 16-bit integer 1.
            acSelFilterVals(1) = New acDb.TypedValue(acDb.DxfCode.ExtendedDataInteger16, 1)

            Using xdb As New acDb.ResultBuffer(acSelFilterVals)

                For Each selObj As acEd.SelectedObject In acPSR.Value
                    Dim acEnt As acDb.Entity = TryCast(acTrans.GetObject(selObj.ObjectId, acDb.OpenMode.ForWrite), acDb.Entity)
                    If Not acEnt Is Nothing Then
                        ' Only entities that were actually tagged are sent to the back.
                        acObjIdCol.Add(selObj.ObjectId)
                        ' Setting xdata replaces this application's existing group, so running the
                        ' command again does not stack tags.
                        acEnt.XData = xdb
                    End If
                Next

            End Using

            ' Open the Block table for read
            Dim acBlkTbl As acDb.BlockTable
            acBlkTbl = TryCast(acTrans.GetObject(acCurDb.BlockTableId, acDb.OpenMode.ForRead), acDb.BlockTable)

            ' Open the Block table record Model space for read
            Dim acBlkTblRec As acDb.BlockTableRecord
            acBlkTblRec = TryCast(acTrans.GetObject(acBlkTbl(acDb.BlockTableRecord.ModelSpace), acDb.OpenMode.ForRead), acDb.BlockTableRecord)

            Dim acDrawOrdTbl As acDb.DrawOrderTable
            acDrawOrdTbl = TryCast(acTrans.GetObject(acBlkTblRec.DrawOrderTableId, acDb.OpenMode.ForWrite), acDb.DrawOrderTable)


            ' Sends the section views beneath everything else in model space so other objects draw
            ' on top of them.
            acDrawOrdTbl.MoveToBottom(acObjIdCol)

            ' Without Commit, disposing the transaction discards the tags and draw order changes.
            acTrans.Commit()

            acEd.WriteMessage(vbLf & "SECTIONVIEWSNAP is OFF")
        End Using

    End Sub

    <acRb.CommandMethod("ENABLESECTIONVIEWSNAP")>
    Public Shared Sub EnableSnapping()

        ' Get the current document and database
        Dim acDoc As acApp.Document = acApp.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As acDb.Database = acDoc.Database

        Dim acEd As acEd.Editor = acDoc.Editor

        Dim acSelFilterVals(0) As acDb.TypedValue


        'Create a new selection filter to select the object on screen
        acSelFilterVals(0) = New acDb.TypedValue(acDb.DxfCode.Start, "AECC_GRAPH_SECTION_VIEW")


        'This is the actual selection filter that can be passed into a selection method
        Dim acSelFilter As New acEd.SelectionFilter(acSelFilterVals)
        Dim acPSR As acEd.PromptSelectionResult = acEd.SelectAll(acSelFilter)

        If acPSR.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            Exit Sub
        End If

        If acPSR.Value.Count < 1 Then
            Exit Sub
        End If

        Using acTrans As acDb.Transaction = acDoc.TransactionManager.StartTransaction()

            ReDim acSelFilterVals(0)
            acSelFilterVals(0) = New acDb.TypedValue(acDb.DxfCode.ExtendedDataRegAppName, regAppName)


            Using xdb As New acDb.ResultBuffer(acSelFilterVals)

                For Each selObj As acEd.SelectedObject In acPSR.Value
                    Dim acEnt As acDb.Entity = TryCast(acTrans.GetObject(selObj.ObjectId, acDb.OpenMode.ForWrite), acDb.Entity)
                    If Not acEnt Is Nothing Then

                        ' A buffer holding only the application name, with no values, removes that
                        ' application's xdata, so the overrules no longer match this entity.
                        acEnt.XData = xdb
                    End If
                Next

            End Using


            acTrans.Commit()

            acEd.WriteMessage(vbLf & "SECTIONVIEWSNAP is BACK ON")
        End Using

    End Sub
End Class
