Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports UiEntityType = Autodesk.AECC.Interop.UiLand.UiEntityType
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AECC.Interop.Land

''' <summary>
''' Creates, looks up, styles and removes drawing layers, and erases drawing objects.
''' </summary>
Public Class ManagerLayer
Inherits ManagerBase

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub

    ''' <summary>
    ''' Returns Nothing if the layer cannot be read. CreateLayer then leaves the new layer's color
    ''' unchanged.
    ''' </summary>
    Public Function GetLayerColor(ByVal name As String) As AcadAcCmColor
        Try
            Return m_editor.Document.Layers.Item(name).TrueColor
        Catch ex As Exception
            'ignore
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty string on failure. CreateLayer then leaves the linetype unchanged.
    ''' </summary>
    Public Function GetLayerLinetype(ByVal name As String) As String
        Try
            Return m_editor.Document.Layers.Item(name).Linetype
        Catch ex As Exception
            'ignore
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Get a layer with the specified name, returns nothing if the layer does not exist
    ''' </summary>
    ''' <param name="name">Layer name</param>
    ''' <returns>
    ''' Returns nothing if the layer does not exist, otherwise the layer object
    ''' </returns>
    ''' <remarks></remarks>
    Private Function GetLayer(ByVal name As String) As AcadLayer
        Dim layer As AcadLayer = Nothing
        Try
            layer = m_editor.Document.Layers.Item(name)
        Catch ex As Exception
            'error is thrown when layer not present in layer collection
            If -2145386476 <> Main.GetComExceptionErrorCode(ex) Then
                m_editor.EventMessageLogger.LogMessage(Autodesk.AECC.Interop.Land.AeccEventMessageType.AeccEventMessageAlert, "ManagerLayer.GetLayer", "Unable to get layer '" & name & "' - Reason: " & ex.Message)
            End If
            layer = Nothing
        End Try
        Return layer
    End Function

    ''' <summary>
    ''' Check if a layer with the specified name exists (gracefully)
    ''' </summary>
    ''' <param name="name">Layer name</param>
    ''' <returns>Boolean True if layer was found, False otherwise</returns>
    ''' <remarks>Used by CreateLayer</remarks>
    Private Function CheckLayerExists(ByVal name As String) As Boolean
        ' Any exception counts as "does not exist", not only a missing layer.
        Dim layer As AcadLayer = Nothing
        Try
            m_editor.Document.Layers.Item(name)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Create a new layer with the specified name
    ''' </summary>
    ''' <param name="name">Layer name</param>
    ''' <returns>
    ''' Returns newly created layer if it does not exist
    ''' or returns the existing layer with the specified name
    ''' </returns>
    ''' <remarks>
    ''' The color and linetype of the new layer are set from the specified section style
    ''' The description is set from the specified layer description
    ''' </remarks>
    Public Function CreateLayer(ByVal name As String, Optional ByVal SectionStyleName As String = "", Optional ByVal LayerDescription As String = "") As AcadLayer
        Dim layer As AcadLayer = Nothing
        Try
            ' An existing layer is returned unchanged. The style and description arguments apply
            ' only to a newly added layer.
            If CheckLayerExists(name).Equals(False) Then
                layer = m_editor.Document.Layers.Add(name)

                'now set its properties
                'set the layer color and linetype from the section style
                Dim layerColor As AcadAcCmColor = Nothing
                Dim layerLineType As String = ""
                If SectionStyleName <> "" Then
                    ' An unknown style name throws into the catch below. Nothing is returned, but
                    ' the layer added above stays in the drawing.
                    Dim sectionStyle As AeccSectionStyle = m_editor.SectionStyles.Item(SectionStyleName)
                    layerColor = sectionStyle.SegmentDisplayStyleSection.TrueColor
                    layerLineType = sectionStyle.SegmentDisplayStyleSection.Linetype
                    ' Color index 256 means ByLayer, so the real color is taken from the layer
                    ' that the style's section segments use.
                    If layerColor.ColorIndex = 256 Then
                        'get color from the layer
                        layerColor = m_editor.LayerManager.GetLayerColor(sectionStyle.SegmentDisplayStyleSection.Layer)
                    End If
                    ' Case-insensitive match, so "ByLayer" in any casing is resolved from that
                    ' layer as well.
                    If layerLineType.ToUpper.Equals("BYLAYER") Then
                        'get linetype from the layer
                        layerLineType = m_editor.LayerManager.GetLayerLinetype(sectionStyle.SegmentDisplayStyleSection.Layer)
                    End If
                End If
                If layerColor IsNot Nothing Then
                    layer.TrueColor = layerColor
                End If
                If layerLineType <> "" Then
                    layer.Linetype = layerLineType
                End If
                If LayerDescription <> "" Then layer.Description = LayerDescription
            Else
                layer = GetLayer(name)
            End If
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(Autodesk.AECC.Interop.Land.AeccEventMessageType.AeccEventMessageAlert, "ManagerLayer.CreateLayer", "Unable to create layer '" & name & "' - Reason: " & ex.Message)
            layer = Nothing
        End Try
        Return layer
    End Function

    ''' <summary>
    ''' An existing layer is returned as is. For a new layer, the description is set even when
    ''' empty, and color and linetype only when given.
    ''' </summary>
    Public Function CreateLayerFor2DPolyline(ByVal name As String, ByVal color As AcadAcCmColor, ByVal linetype As String, ByVal description As String) As AcadLayer
        Dim layer As AcadLayer = Nothing
        Try
            layer = Me.GetLayer(name)
            If layer Is Nothing Then
                layer = m_editor.Document.Layers.Add(name)
                If color IsNot Nothing Then layer.TrueColor = color
                If linetype <> "" Then layer.Linetype = linetype
                layer.Description = description
            End If
            Return layer
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(Autodesk.AECC.Interop.Land.AeccEventMessageType.AeccEventMessageAlert, "ManagerLayer.CreateLayer", "Unable to create layer '" & name & "' - Reason: " & ex.Message)
            layer = Nothing
        End Try
        ' Reached only after an exception. The error is logged under the CreateLayer source name.
        Return Nothing
    End Function

    ''' <summary>
    ''' Delete a layer with the specified name if it exists
    ''' </summary>
    ''' <param name="name">Layer name</param>
    ''' <remarks></remarks>
    Private Sub DeleteLayer(ByVal name As String)
        Dim layer As AcadLayer = Nothing
        Try
            layer = Me.GetLayer(name)
            If layer IsNot Nothing Then
                layer.Delete()
            End If
        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(Autodesk.AECC.Interop.Land.AeccEventMessageType.AeccEventMessageAlert, "ManagerLayer.DeleteLayer", "Unable to delete layer '" & name & "' - Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a layer through the managed API, but only if Purge reports it as unreferenced.
    ''' </summary>
    Public Sub DeleteLayerNet(ByVal name As String)
        Using tr As Transaction = Main.DocumentTransactionManager.StartTransaction()
            Dim layerTable As LayerTable = tr.GetObject(Main.DocumentDatabase.LayerTableId, OpenMode.ForRead)

            If layerTable.Has(name) Then
                Dim selectedLayerId As New ObjectIdCollection
                selectedLayerId.Add(layerTable(name))
                ' Purge removes from the collection any id that is still referenced. An empty
                ' collection therefore means the layer is in use, and nothing is erased.
                Main.DocumentDatabase.Purge(selectedLayerId)

                If selectedLayerId.Count > 0 Then
                    Dim layer As LayerTableRecord = tr.GetObject(selectedLayerId(0), OpenMode.ForWrite)
                    Try
                        layer.Erase(True)
                        ' Commit happens only after a successful erase. Otherwise disposing the
                        ' transaction discards it.
                        tr.Commit()
                    Catch ex As Exception
                        'ignore
                    End Try
                End If
            End If
        End Using
    End Sub

    Private Function CountEntitiesOnLayer(ByVal name As String) As Integer
        Try
            Dim tvs(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
            tvs(0) = New TypedValue(DxfCode.LayerName, name)
            Dim selectionFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(tvs)
            Dim promptSelectionResult As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = Main.DocumentEditor.SelectAll(selectionFilter)
            'Check the status of the PromptSelectionResult object
            If promptSelectionResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                'If things were OK, get the selection set
                Dim selectionSet As Autodesk.AutoCAD.EditorInput.SelectionSet = promptSelectionResult.Value
                Return selectionSet.GetObjectIds.Count
            Else
                ' A selection that is not OK, including no match, counts as zero.
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Erases every id in one transaction and removes each erased id from the caller's list. A
    ''' Nothing list returns 0.
    ''' </summary>
    Public Function DeleteObjects(ByVal objectIds As List(Of ObjectId)) As Integer
        Dim result As Integer = 0
        If objectIds Is Nothing = False Then
            Dim objId As ObjectId
            Dim dbObj As DBObject
            Dim acadEnt As AcadEntity
            Dim ts As Transaction = Main.DocumentTransactionManager.StartTransaction()
            Dim layerName As String = String.Empty
            Dim originalIds As New List(Of ObjectId)(objectIds)
            Try
                ' Walking backward keeps RemoveAt(i) from shifting entries not yet visited.
                For i As Integer = objectIds.Count - 1 To 0 Step -1
                    objId = objectIds(i)
                    dbObj = ts.GetObject(objId, OpenMode.ForWrite)
                    ' The COM entity is fetched only to read its layer name for the log message.
                    acadEnt = m_editor.Document.ObjectIdToObject(objId.OldIdPtr.ToInt64)
                    layerName = acadEnt.Layer
                    dbObj.Erase()
                    objectIds.RemoveAt(i)
                    result += 1
                Next
                ts.Commit()
            Catch ex As Exception
                m_editor.EventMessageLogger.LogMessage(Autodesk.AECC.Interop.Land.AeccEventMessageType.AeccEventMessageAlert, "ManagerLayer.DeleteObjects", "Unable to delete entity '" & layerName & "' - Reason: " & ex.Message)
                ' On any failure the whole transaction is aborted, so no object stays erased, and
                ' 0 is returned.
                ts.Abort()
                objectIds.Clear()
                objectIds.AddRange(originalIds)
                result = 0
            Finally
                ts.Dispose()
            End Try
        End If
        Return result
    End Function

End Class
