' Manages layers through the COM document and erases drawing objects. GetLayer looks up a layer by
' name and returns Nothing on failure. CreateLayer uses this to add the layer only when it is
' absent, and DeleteLayer uses it to skip missing layers. DeleteObjects erases a list of objects
' in one transaction, removing each erased id from the caller's list, and logs failures through
' the editor's event message logger.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ACADLIB = Autodesk.AutoCAD.Interop.Common
Imports AECLAND = Autodesk.AECC.Interop.Land
Imports AeccDb = Autodesk.Civil.DatabaseServices

Public Class ManagerLayer
	Inherits ManagerBase
#Region "Constructors"
	Public Sub New(ByVal sectionSurfaceEditor As Editor)
           MyBase.New(sectionSurfaceEditor)
       End Sub
#End Region

#Region "Layer Functions"
	Private Function GetLayer(ByVal name As String) As ACADLIB.AcadLayer
		Dim layer As ACADLIB.AcadLayer = Nothing

		Try
			layer = m_editor.Document.Layers.Item(name)

		Catch ex As Exception
			' Failures with this particular COM error code are not logged; every failure still
			' yields Nothing.
			If Main.GetComExceptionErrorCode(ex) = -2145386476 Then
			Else
				m_editor.EventMessageLogger.LogMessage(CType(3, AECLAND.AeccEventMessageType), "ManagerLayer.GetLayer", "Unable to get layer '" & name & "' - Reason: " & ex.Message)
			End If
			layer = Nothing
		End Try

		Return layer
	End Function

       Public Function CreateLayer(ByVal name As String) As ACADLIB.AcadLayer
           Dim layer As ACADLIB.AcadLayer = Nothing

           Try
               layer = GetLayer(name)

               If layer Is Nothing Then
                   ' Reached only when the lookup returned Nothing, so calling this with an
                   ' existing name returns that layer instead of adding another.
                   layer = m_editor.Document.Layers.Add(name)
               End If

           Catch exc As Exception
               m_editor.EventMessageLogger.LogMessage(CType(3, AECLAND.AeccEventMessageType), "ManagerLayer.CreateLayer", "Unable to create layer '" & name & "' - Reason: " & exc.Message)
               layer = Nothing
           End Try

           Return layer
       End Function

	Private Sub DeleteLayer(ByVal name As String)
		Dim layer As ACADLIB.AcadLayer = Nothing

		Try
			layer = GetLayer(name)

			If layer IsNot Nothing Then
				layer.Delete()
			End If

		Catch exc As Exception
			m_editor.EventMessageLogger.LogMessage(CType(3, AECLAND.AeccEventMessageType), "ManagerLayer.DeleteLayer", "Unable to delete layer '" & name & "' - Reason: " & exc.Message)
		End Try
       End Sub
#End Region

#Region "Entitities"
       Public Function DeleteObjects(ByVal objectIds As List(Of ObjectId)) As Integer
		Dim numErased As Integer = 0

           ' A Nothing list erases nothing and returns 0.
           If objectIds IsNot Nothing Then
               ' --- TRANSACTION ---
               '
               Dim t As Transaction = Main.DocumentTransactionManager.StartTransaction()

               Dim entityName As String = String.Empty
               ' This copy lets the caller's list be restored if erasing fails partway.
               Dim originalIds As New List(Of ObjectId)(objectIds)

               Try
                   Dim count As Integer = objectIds.Count - 1

                   ' Walking backwards lets RemoveAt(i) drop the current id without shifting the
                   ' indexes still to visit. On success the caller's list ends up empty and the
                   ' return value equals its original count.
                   For i As Integer = count To 0 Step -1
                       Dim objectId As ObjectId = objectIds(i)

                       ' --- GET THE OBJECT
                       Dim dbObject As DBObject = t.GetObject(objectId, OpenMode.ForWrite)
                       ' The COM entity is fetched only to read its layer name for the failure
                       ' message.
                       Dim ent As ACADLIB.AcadEntity = m_editor.Document.ObjectIdToObject(objectId.OldIdPtr.ToInt64())
                       entityName = ent.Layer

                       dbObject.Erase()

                       objectIds.RemoveAt(i)
                       numErased += 1
                   Next

                   t.Commit()
                   t.Dispose()
               Catch ex As Exception
                   ' On any failure the transaction is aborted, so no erase takes effect, the
                   ' list is put back as it was, and 0 is returned.
                   m_editor.EventMessageLogger.LogMessage(CType(3, AECLAND.AeccEventMessageType), "ManagerLayer.DeleteObjects", "Unable to delete entity '" & entityName & "' - Reason: " & ex.Message)
                   t.Abort()
                   objectIds.Clear()
                   objectIds.AddRange(originalIds)
                   numErased = 0
               Finally
                   t.Dispose()
               End Try
           End If

           Return numErased
       End Function


#End Region
   End Class
