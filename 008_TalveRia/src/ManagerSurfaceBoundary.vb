' Replaces a TIN surface's data-clip boundary with a closed 3D polyline traced through the ends of
' its breaklines. UpdateSurfaceBoundary drives the sequence: it removes the old boundary,
' generates the polyline in memory, appends it to model space, adds it to the surface, deletes it
' again if that add fails, and then optionally rebuilds the surface. Calls go through the managers
' held by m_editor, including this class through SurfaceBoundaryManager. Each database step opens
' and disposes its own transaction from Main.DocumentTransactionManager, and failures are logged
' and reported as Nothing or False rather than thrown.
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports Document = Autodesk.AutoCAD.ApplicationServices.Document
Imports AcadEntity = Autodesk.AutoCAD.Interop.Common.AcadEntity
Imports AcadLayer = Autodesk.AutoCAD.Interop.Common.AcadLayer
Imports AeccLandApplication = Autodesk.AECC.Interop.Land.AeccApplication
Imports AeccSurface = Autodesk.AECC.Interop.Land.AeccSurface
Imports AeccTinSurface = Autodesk.AECC.Interop.Land.AeccTinSurface
Imports AeccSurfaceBoundary = Autodesk.AECC.Interop.Land.AeccSurfaceBoundary
Imports AeccSurfaceBreakline = Autodesk.AECC.Interop.Land.AeccSurfaceBreakline
Imports AeccSurfaceBreaklines = Autodesk.AECC.Interop.Land.AeccSurfaceBreaklines
Imports OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode
Imports Transaction = Autodesk.AutoCAD.DatabaseServices.Transaction
Imports Polyline3d = Autodesk.AutoCAD.DatabaseServices.Polyline3d
Imports ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId
Imports BlockTable = Autodesk.AutoCAD.DatabaseServices.BlockTable
Imports BlockTableRecord = Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
Imports AeccEventMessageType = Autodesk.AECC.Interop.Land.AeccEventMessageType
Imports Point3dCollection = Autodesk.AutoCAD.Geometry.Point3dCollection
Imports Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports DBObject = Autodesk.AutoCAD.DatabaseServices.DBObject

Public Class ManagerSurfaceBoundary
	Inherits ManagerBase
	Public Sub New(ByVal sectionSurfaceEditor As Editor)
		MyBase.New(sectionSurfaceEditor)
	End Sub

	''' <summary>
	''' Builds a polyline that is not yet in the database, taking breaklines in the dictionary's
	''' ascending key order; with Nothing or fewer than two breaklines it returns Nothing without
	''' opening a transaction.
	''' </summary>
	Private Function GenerateSurfaceBoundary(ByVal surface As AeccTinSurface, ByVal breaklines As SortedDictionary(Of Double, AeccSurfaceBreakline)) As Polyline3d
		Dim surfaceBoundary As Polyline3d = Nothing

		If breaklines IsNot Nothing AndAlso breaklines.Count > 1 Then
			Dim transaction As Transaction = Main.DocumentTransactionManager.StartTransaction()

			Try
				' The array has two slots per breakline, one for a start point and one for an end
				' point.
				Dim p3dCollectionLength As Integer = 2 * breaklines.Count
				Dim p3dArray(p3dCollectionLength - 1) As Point3d
				Dim p3dIndex As Integer = 0

				' Populate the point array
				For Each breakline As AeccSurfaceBreakline In breaklines.Values
					Dim breaklineEntities() As Object = breakline.BreaklineEntities

					For Each breaklineEntity As AcadEntity In breaklineEntities
						Dim breaklineObject As DBObject = transaction.GetObject(DBObject.FromAcadObject(breaklineEntity), OpenMode.ForRead)

						If TypeOf breaklineObject Is Polyline3d Then
							Dim polyline3d As Polyline3d = breaklineObject

							' Start points fill the array from the front and end points fill it
							' from the back, so the outline runs out along the starts and returns
							' along the ends. With three breaklines the length is 6: S1 goes to 0
							' and E1 to 5, S2 to 1 and E2 to 4, and S3 to 2 and E3 to 3, giving
							' S1, S2, S3, E3, E2, E1.
							p3dArray(p3dIndex) = polyline3d.StartPoint
							p3dIndex += 1
							p3dArray(p3dCollectionLength - p3dIndex) = polyline3d.EndPoint
						End If
					Next
				Next

				Dim p3dCollection As New Point3dCollection(p3dArray)
				' Closed is True, so the last point, E1, joins back to S1. The polyline is still
				' only in memory; CreateSurfaceBoundary appends it to the drawing.
				surfaceBoundary = New Polyline3d(Autodesk.AutoCAD.DatabaseServices.Poly3dType.SimplePoly, p3dCollection, True)

				Dim surfaceBoundariesLayer As AcadLayer = m_editor.LayerManager.CreateLayer("SSE Surface Boundaries", "", "SSE Layer - 3D Polyline Boundaries")

				' The COM layer's ObjectID is converted to a managed ObjectId through an IntPtr.
				surfaceBoundary.LayerId = New ObjectId(New IntPtr(surfaceBoundariesLayer.ObjectID))

				transaction.Commit()
			Catch ex As Exception
				m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "ManagerSurfaceBoundary.GenerateSurfaceBoundary", "Unable to generate the boundary of surface '" & surface.Name & "' - Reason: " & ex.Message)

				' Aborting and returning Nothing make UpdateSurfaceBoundary skip creating and
				' adding a boundary.
				transaction.Abort()

				surfaceBoundary = Nothing
			Finally
				transaction.Dispose()

				m_editor.PerformanceTracker.CheckTimer("ManagerSurfaceBoundary.GenerateSurfaceBoundary: " & surface.Name)
			End Try
		End If

		Return surfaceBoundary
	End Function

	''' <summary>
	''' Builds the same outline as GenerateSurfaceBoundary, but only from the surface's own
	''' breaklines whose Description equals the marker string, taken in collection order. The Count
	''' check covers all breaklines, not just the marked ones.
	''' </summary>
	Private Function GenerateSurfaceBoundaryFromTemporaryBreaklines(ByVal surface As AeccTinSurface) As Polyline3d
		Dim surfaceBoundary As Polyline3d = Nothing
		Dim breaklines As AeccSurfaceBreaklines = surface.Breaklines

		If breaklines IsNot Nothing AndAlso breaklines.Count > 1 Then
			Dim transaction As Transaction = Main.DocumentTransactionManager.StartTransaction()

			Try
				' Marked breaklines are counted first so that the array gets exactly two slots for
				' each of them.
				Dim temporaryBreaklineCount As Integer = 0
				For Each breakline As AeccSurfaceBreakline In breaklines
					If breakline.Description = "TEMPORARY_BREAKLINES_FOR_SINGLE_SECTION" Then temporaryBreaklineCount += 1
				Next
				Dim p3dCollectionLength As Integer = 2 * temporaryBreaklineCount
				Dim p3dArray(p3dCollectionLength - 1) As Point3d
				Dim p3dIndex As Integer = 0

				' Populate the point array
				For Each breakline As AeccSurfaceBreakline In breaklines
					If breakline.Description = "TEMPORARY_BREAKLINES_FOR_SINGLE_SECTION" Then
						Dim breaklineEntities() As Object = breakline.BreaklineEntities

						For Each breaklineEntity As AcadEntity In breaklineEntities
							Dim breaklineObject As DBObject = transaction.GetObject(DBObject.FromAcadObject(breaklineEntity), OpenMode.ForRead)

							If TypeOf breaklineObject Is Polyline3d Then
								Dim polyline3d As Polyline3d = breaklineObject

								p3dArray(p3dIndex) = polyline3d.StartPoint
								p3dIndex += 1
								p3dArray(p3dCollectionLength - p3dIndex) = polyline3d.EndPoint
							End If
						Next
					End If
				Next

				Dim p3dCollection As New Point3dCollection(p3dArray)
				surfaceBoundary = New Polyline3d(Autodesk.AutoCAD.DatabaseServices.Poly3dType.SimplePoly, p3dCollection, True)

				Dim surfaceBoundariesLayer As AcadLayer = m_editor.LayerManager.CreateLayer("SSE Surface Boundaries", "", "SSE Layer - 3D Polyline Boundaries")

				surfaceBoundary.LayerId = New ObjectId(New IntPtr(surfaceBoundariesLayer.ObjectID))

				transaction.Commit()
			Catch ex As Exception
				m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "ManagerSurfaceBoundary.GenerateSurfaceBoundary", "Unable to generate the boundary of surface '" & surface.Name & "' - Reason: " & ex.Message)

				transaction.Abort()

				surfaceBoundary = Nothing
			Finally
				transaction.Dispose()

				m_editor.PerformanceTracker.CheckTimer("ManagerSurfaceBoundary.GenerateSurfaceBoundary: " & surface.Name)
			End Try
		End If

		Return surfaceBoundary
	End Function

	''' <summary>
	''' Fetches the sorted breaklines for the surface and hands them to the dictionary overload.
	''' </summary>
	Private Function GenerateSurfaceBoundary(ByVal surface As AeccTinSurface) As Polyline3d
		Dim surfaceBoundary As Polyline3d = Nothing

		If Not (surface Is Nothing) Then
			Dim breaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(surface)

			surfaceBoundary = m_editor.SurfaceBoundaryManager.GenerateSurfaceBoundary(surface, breaklines)
		End If

		Return surfaceBoundary
	End Function

	''' <summary>
	''' Appends the in-memory polyline to model space and returns it as a COM entity, the form the
	''' interop Boundaries.Add takes. It returns Nothing when either argument is Nothing or the
	''' append fails.
	''' </summary>
	Private Function CreateSurfaceBoundary(ByVal surface As AeccTinSurface, ByVal boundary As Polyline3d) As AcadEntity
		Dim aecBoundary As AcadEntity = Nothing

		If Not (surface Is Nothing) AndAlso Not (boundary Is Nothing) Then
			Dim transaction As Transaction = Main.DocumentTransactionManager.StartTransaction()

			Try
				Dim blockTable As BlockTable = transaction.GetObject(Main.DocumentDatabase.BlockTableId, OpenMode.ForWrite, False)
				Dim blockTableRecord As BlockTableRecord = transaction.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)
				Dim oid As ObjectId = blockTableRecord.AppendEntity(boundary)

				' Registering the new object with the transaction makes it part of the commit.
				transaction.AddNewlyCreatedDBObject(boundary, True)
				transaction.Commit()

				' OldIdPtr gives the numeric id that the COM ObjectIdToObject call expects.
				aecBoundary = CType(m_editor.Document.ObjectIdToObject(oid.OldIdPtr.ToInt64()), AcadEntity)
			Catch ex As Exception
				m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "ManagerSurfaceBoundary.CreateSurfaceBoundary", "Unable to create the boundary of surface '" & surface.Name & "' - Reason: " & ex.Message)

				transaction.Abort()

				aecBoundary = Nothing
			Finally
				transaction.Dispose()

				m_editor.PerformanceTracker.CheckTimer("ManagerSurfaceBoundary.CreateSurfaceBoundary: " & surface.Name)
			End Try
		End If

		Return aecBoundary
	End Function

	Private Function AddSurfaceBoundary(ByVal surface As AeccTinSurface, ByVal entity As AcadEntity) As Boolean
		Dim boundaryAdded As Boolean = False

		Try
			' The boundary takes the surface's name, which RemoveSurfaceBoundary uses to find it
			' later when the surface has several boundaries.
			surface.Boundaries.Add(entity, surface.Name, Autodesk.AECC.Interop.Land.AeccBoundaryType.aeccBoundaryDataClip, True, 1.0)
			boundaryAdded = True
		Catch ex As Exception
			m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "ManagerSurfaceBoundary.AddSurfaceBoundary", "Unable to add the boundary of surface '" & surface.Name & "' - Reason: " & ex.Message)
		End Try

		Return boundaryAdded
	End Function

	''' <summary>
	''' Removes the boundary when the surface has exactly one. With more than one, removes those
	''' named after the surface. With zero, nothing is removed and True is still returned.
	''' </summary>
	Public Function RemoveSurfaceBoundary(ByVal surface As AeccTinSurface) As Boolean
		Dim boundaryRemoved As Boolean = False

		Try
			' A single boundary is removed whatever its name.
			If surface.Boundaries.Count = 1 Then
				surface.Boundaries.Remove(0, Autodesk.AECC.Interop.Land.AeccDeleteDefinitionFromType.aeccDeleteDefinitionFromBoth)
			ElseIf surface.Boundaries.Count > 1 Then
				' The loop walks backward so that removing index i does not shift the indexes
				' still to be visited; with three boundaries, removing 2 leaves 0 and 1 where they
				' were.
				For i As Integer = surface.Boundaries.Count - 1 To 0 Step -1
					If surface.Boundaries.Item(i).Name = surface.Name Then
						surface.Boundaries.Remove(i, Autodesk.AECC.Interop.Land.AeccDeleteDefinitionFromType.aeccDeleteDefinitionFromBoth)
					End If
				Next
			End If
			' True is also returned when no boundary matched or none existed.
			boundaryRemoved = True
		Catch ex As Exception
			m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "ManagerSurfaceBoundary.RemoveSurfaceBoundary", "Unable to remove the boundary of surface '" & surface.Name & "' - Reason: " & ex.Message)
		End Try

		Return boundaryRemoved
	End Function

	''' <summary>
	''' Runs the full replace sequence and returns True only when the new boundary was added, or
	''' when fewer than two breaklines leave nothing to add.
	''' </summary>
	Public Function UpdateSurfaceBoundary(ByVal surface As AeccTinSurface, ByVal breaklines As SortedDictionary(Of Double, AeccSurfaceBreakline), Optional ByVal rebuild As Boolean = True) As Boolean
		Dim updated As Boolean = False
		Dim surfaceBoundary As Polyline3d = Nothing
		Dim aecBoundary As AcadEntity = Nothing

		If Not (surface Is Nothing) Then
			Try
				' A False result, which comes from an exception during removal, skips generation
				' but still allows the rebuild below.
				If m_editor.SurfaceBoundaryManager.RemoveSurfaceBoundary(surface) Then
					' The breaklines argument must not be Nothing here. With one or zero
					' breaklines no new boundary is added, and that still counts as updated.
					If breaklines.Count > 1 Then
						surfaceBoundary = m_editor.SurfaceBoundaryManager.GenerateSurfaceBoundary(surface, breaklines)

						If Not (surfaceBoundary Is Nothing) Then
							aecBoundary = m_editor.SurfaceBoundaryManager.CreateSurfaceBoundary(surface, surfaceBoundary)

							If Not (aecBoundary Is Nothing) Then
								updated = m_editor.SurfaceBoundaryManager.AddSurfaceBoundary(surface, aecBoundary)

								' When the add fails, the appended polyline is deleted so that no
								' stray outline stays in model space.
								If Not updated Then
									Dim objectIdCollection As New List(Of ObjectId)

									objectIdCollection.Add(surfaceBoundary.ObjectId)
									m_editor.LayerManager.DeleteObjects(objectIdCollection)
								End If
							End If
						End If
					Else
						updated = True
					End If
				End If

				' The rebuild runs whenever rebuild is True and nothing threw earlier, even if
				' updated is False; passing False leaves the rebuild to the caller.
				If rebuild Then
					m_editor.SurfaceManager.RebuildSurface(surface)
				End If
			Catch ex As Exception
				m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "ManagerSurfaceBoundary.UpdateSurfaceBoundary", "Unable to update surface boundary '" & surface.Name & "' - Reason: " & ex.Message)
			End Try
		End If

		Return updated
	End Function

	''' <summary>
	''' Fetches the sorted breaklines through SurfaceBreaklineManager and runs the dictionary
	''' overload; a surface of Nothing gives False without any work.
	''' </summary>
	Public Function UpdateSurfaceBoundary(ByVal surface As AeccTinSurface, Optional ByVal rebuild As Boolean = True) As Boolean
		Dim updated As Boolean = False

		If Not (surface Is Nothing) Then
			Dim breaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(surface)

			updated = m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(surface, breaklines, rebuild)
		End If

		Return updated
	End Function
End Class
