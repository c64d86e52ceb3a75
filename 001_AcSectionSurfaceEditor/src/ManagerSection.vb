' Manages the editable 2D polylines that stand in for dynamic, surface-based AECC sections at
' sample-line stations. Loading asks the polyline manager to build polylines for a station and
' appends them to model space. It registers them in a dictionary keyed by layer prefix plus
' station key, then hides the section surfaces they replace. Modified and ModifyUndone events from
' those polylines feed HandleSectionModifiedEvent, which records each station's modified and
' erased layer names in m_seiCol. Rebuilding hands each station's polylines and change lists to
' the breakline manager, and cleaning erases every polyline and shows the sections again. Most
' keys come from SSI, so the station combo box must show the intended station when these methods
' run.
Option Explicit On

Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports acDb = Autodesk.AutoCAD.DatabaseServices
Imports acEd = Autodesk.AutoCAD.EditorInput
Imports acRx = Autodesk.AutoCAD.Runtime
Imports acGi = Autodesk.AutoCAD.GraphicsInterface
Imports acGeom = Autodesk.AutoCAD.Geometry
Imports AeccDb = Autodesk.AECC.Interop.Land

''' <summary>
''' m_editor, used throughout, is inherited from ManagerBase and is set by the base constructor from
''' the editor passed to New.
''' </summary>
Public Class ManagerSection
    Inherits ManagerBase

    ''' <summary>
    ''' The station whose sections are currently being edited; CreateSectionSurfaceInfo takes its
    ''' alignment and sample lines, and SSI takes its station index.
    ''' </summary>
    Private m_currSsInfo As SectionSurfaceInfo = New SectionSurfaceInfo
    ''' <summary>
    ''' Cached modified flag; the getter overwrites it from m_seiCol's counts on every read, so a
    ''' stored value only survives when that recount throws.
    ''' </summary>
    Private m_sectionModified As Boolean = False

    ''' <summary>
    ''' Scratch list reused by RebuildCurrentSectionSurfaces to gather one station's polylines; it
    ''' is cleared before and after each station.
    ''' </summary>
    Private m_availableSectionPolylines As New List(Of acDb.Polyline)
    Private m_modifiedSectionPolylines As New List(Of String)
    Private m_erasedSectionPolylines As New List(Of String)
    ''' <summary>
    ''' Live polylines keyed by "layerPrefix|station|index": the layer name's text before the first
    ''' "|" plus the SSI value. For example, layer "EG|x" at station key "100.00|3" gives
    ''' "EG|100.00|3". Only one polyline is registered per key.
    ''' </summary>
    Private m_Polylines As New Dictionary(Of String, acDb.Polyline)
    ''' <summary>
    ''' Per-station edit records keyed in the SSI format "station|index", each holding the available
    ''' polylines and the layer names of modified and erased ones.
    ''' </summary>
    Private m_seiCol As New SectionEditInfoCol

    ''' <summary>
    ''' True only while AddSectionPolylines appends new entities, so Modified events raised by that
    ''' append are not recorded as user edits.
    ''' </summary>
    Private m_bIsNewObject As Boolean = False

    Public Sub New(ByVal sectionSurfaceEditor As AcSectionSurfaceEditor.Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub

    ' Property - Current Surface
    Public ReadOnly Property CurrentSectionSurfaceInfo() As SectionSurfaceInfo
        Get
            Return m_currSsInfo
        End Get
    End Property

    ' Creates a new section surface info
    Public Function CreateSectionSurfaceInfo(ByVal stationIndex As Integer) As SectionSurfaceInfo
        ' Returns Nothing when there are no sample lines or the index is outside 0 to Count-1,
        ' e.g. index 5 with 5 sample lines. The new info shares the current alignment.
        Dim ssInfo As SectionSurfaceInfo = Nothing
        Dim secLines As AeccDb.AeccSampleLines = m_currSsInfo.SampleLines
        If Not (secLines Is Nothing) AndAlso (stationIndex >= 0) AndAlso (stationIndex < secLines.Count) Then
            Dim aecAlignment As AeccDb.AeccAlignment = m_currSsInfo.Alignment
            Dim secLine As AeccDb.AeccSampleLine = secLines.Item(stationIndex)

            ssInfo = New SectionSurfaceInfo(aecAlignment, secLine)
        End If
        Return ssInfo
    End Function

    ' Property - Section Modified Flag
    Public Property SectionModified() As Boolean
        Get
            ' Any positive count of modified or erased layer names makes this True; if the
            ' collection throws, the previously stored value is returned unchanged.
            Try
                If m_seiCol.ModifiedPlinesCount > 0 Or m_seiCol.ErasedPlinesCount > 0 Then
                    m_sectionModified = True
                Else
                    m_sectionModified = False
                End If
            Catch ex As Exception

            End Try
            Return m_sectionModified
        End Get
        Set(ByVal value As Boolean)
            m_sectionModified = value
            ' Every assignment, True or False, refreshes the enabled state of the edit form's
            ' section controls.
            m_editor.EditForm.ControlEditInSection.EnableChildren()
        End Set
    End Property

    ' Event Handler - Section Modified Event
    Friend Sub HandleSectionModifiedEvent(ByVal sender As Object, ByVal e As EventArgs)

        ' A polyline has been modified/added/deleted
        SectionModified = True

        ' Events from other senders only set the flag above; all tracking below needs a polyline
        ' on a section edit layer.
        If TypeOf (sender) Is acDb.Polyline Then
            Dim poly As acDb.Polyline = DirectCast(sender, acDb.Polyline)

            If UtilitySectionSurface.IsSectionEditLayerName(poly.Layer) Then
                Dim sArray() As String = poly.Layer.Split("|".ToCharArray())
                ' Get the Pline from the dictionary
                Dim ObjectPoly As acDb.Polyline = Nothing
                ' The key is built the same way as in AddSectionPolyline, so an edit on layer
                ' "EG|x" at station key "100.00|3" looks up "EG|100.00|3".
                m_Polylines.TryGetValue(sArray(0) & "|" & SSI, ObjectPoly)
                'if the poly in the dictionary is not the poly that is being edited, replace it
                If ObjectPoly IsNot Nothing AndAlso Not poly.UnmanagedObject = ObjectPoly.UnmanagedObject Then

                    ' When the stored polyline is a different object from the sender, the sender
                    ' takes over the key. The loop below then swaps the sender into the station's
                    ' list in place of any listed polyline whose key now maps to an unlisted
                    ' object, and marks that layer modified.
                    m_Polylines.Remove(sArray(0) & "|" & SSI)
                    'add the poly to the dictionary
                    m_Polylines.Add(sArray(0) & "|" & SSI, poly)

                    'update any of the availablelayerObjects with the latest pline
                    For Each layerObject As acDb.Polyline In m_seiCol.GetSection(SSI).AvailablePlines.ToList()
                        'get the dictionary key of the layerobject
                        Dim layerKey As String = layerObject.Layer.Split("|".ToCharArray())(0) & "|" & SSI
                        'get the layerobject's pline
                        Dim layerPline As acDb.Polyline = Nothing
                        m_Polylines.TryGetValue(layerKey, layerPline)
                        'if we did not find the polyline from the dictionary, then update the availableSectionPolylines list
                        'to reprent the freshly edited polyline
                        If layerPline IsNot Nothing AndAlso Not m_seiCol.GetSection(SSI).AvailablePlines.Contains(layerPline) Then
                            ' Removing and adding inside the loop is allowed because the loop
                            ' walks a ToList copy of the available list.
                            m_seiCol.GetSection(SSI).AvailablePlines.Remove(layerObject)
                            m_seiCol.GetSection(SSI).AvailablePlines.Add(poly)
                            If Not m_seiCol.GetSection(SSI).ModifiedPlines.Contains(poly.Layer) Then
                                m_seiCol.GetSection(SSI).ModifiedPlines.Add(poly.Layer)
                                SectionModified = True
                            End If
                        End If
                    Next
                End If
                ' Only polylines already in this station's list are treated as edits; an unlisted
                ' one is handled only when its change comes from an undo.
                If m_seiCol.GetSection(SSI).AvailablePlines.Contains(poly) Then
                    If poly.IsErased Then
                        ' On erase the polyline leaves the dictionary and the list, and its layer
                        ' moves from the modified names to the erased names, so a rebuild treats
                        ' it as removed.
                        RemoveSectionPolyline(poly)
                        ' Its erase can be undone, so the polyline is still heard for that.
                        AddHandler poly.ModifyUndone, AddressOf HandleSectionModifiedEvent
                        If m_seiCol.GetSection(SSI).ModifiedPlines.Contains(poly.Layer) Then
                            m_seiCol.GetSection(SSI).ModifiedPlines.Remove(poly.Layer)
                        End If
                        If Not m_seiCol.GetSection(SSI).ErasedPlines.Contains(poly.Layer) Then
                            m_seiCol.GetSection(SSI).ErasedPlines.Add(poly.Layer)
                        End If
                        SectionModified = True
                    ElseIf poly.IsModified And Not m_bIsNewObject Then
                        ' Modified events during AddSectionPolylines are skipped through
                        ' m_bIsNewObject; after that, a layer's first edit records its name once.
                        If Not m_seiCol.GetSection(SSI).ModifiedPlines.Contains(poly.Layer) Then
                            m_seiCol.GetSection(SSI).ModifiedPlines.Add(poly.Layer)
                            SectionModified = True
                        End If
                    End If
                ElseIf poly.IsUndoing Then
                    ' An undone erase brings the polyline back. The extra ModifyUndone handler
                    ' added at erase time is dropped first, because AddSectionPolyline attaches
                    ' both handlers again when the key is free. Its layer then moves from erased
                    ' back to modified.
                    RemoveHandler poly.ModifyUndone, AddressOf HandleSectionModifiedEvent
                    AddSectionPolyline(poly)
                    If Not m_seiCol.GetSection(SSI).ModifiedPlines.Contains(poly.Layer) Then
                        m_seiCol.GetSection(SSI).ModifiedPlines.Add(poly.Layer)
                    End If
                    If m_seiCol.GetSection(SSI).ErasedPlines.Contains(poly.Layer) Then
                        m_seiCol.GetSection(SSI).ErasedPlines.Remove(poly.Layer)
                    End If
                    SectionModified = True
                End If
            End If
        End If
    End Sub

    ' Utility to check if secs is a dynamic section
    Public Function IsSectionDynamic(ByVal section As AeccDb.AeccSection) As Boolean
        ' False for a missing section or one without a surface.
        Dim result As Boolean = False
        Try
            If Not (section Is Nothing) Then
                Dim ss As AeccDb.AeccSurface = section.Surface
                If Not (ss Is Nothing) Then

                    ' Check if its a Sampline Section Surface
                    Dim sectionType As AeccDb.AeccSectionStateType = section.StaticDynamic
                    result = (AeccDb.AeccSectionStateType.AeccSectionStateDynamic = sectionType)
                End If
            End If
        Catch ex As Exception
            ' One specific COM error code is not logged; any other failure is logged as a warning,
            ' and both cases return False.
            If Not Main.GetComExceptionErrorCode(ex) = -2147024890 Then
                m_editor.EventMessageLogger.LogMessage(AeccDb.AeccEventMessageType.AeccWarningMessage, "ManagerSection.IsSectionDynamic", ex.Message)
            End If
        End Try
        Return result
    End Function

    Public Function IsSectionSurfaceBased(ByVal section As AeccDb.AeccSection) As Boolean
        Dim result As Boolean = False
        ' Only dynamic sections are checked by name; static ones, or a missing section, give
        ' False.
        If IsSectionDynamic(section) Then
            ' Check if its a Sampline Section Surface
            result = UtilitySectionSurface.IsSectionBasedSurfaceName(section.Surface.Name)
        End If
        Return result
    End Function


    ''' <summary>
    ''' Unlike IsSectionSurfaceBased, this checks only the surface name, with no dynamic-section
    ''' test.
    ''' </summary>
    Public Function IsSurfaceSectionBased(ByVal surface As AeccDb.AeccSurface) As Boolean
        Dim result As Boolean = False
        ' Check if its a Sampline Section Surface
        result = UtilitySectionSurface.IsSectionBasedSurfaceName(surface.Name)
        Return result
    End Function


    Private Function IsSectionStyleVisible(ByVal sectionStyle As AeccDb.AeccSectionStyle) As Boolean
        Dim result As Boolean = False
        If Not (sectionStyle Is Nothing) Then
            ' Check is the name of the style includes the work display, that 
            ' shows what the current working style is
            Dim ssName As String = sectionStyle.Name
            ' Upper-casing makes the test case-insensitive: a style named "Work Display" gives
            ' False and "Existing Ground" gives True; a missing style also gives False.
            ssName = ssName.ToUpper
            result = Not ssName.Contains("DISPLAY")
        End If
        Return result
    End Function


    Private Function IsSectionEditable(ByVal section As AeccDb.AeccSection) As Boolean
        Dim bResult As Boolean = False
        If IsSectionDynamic(section) Then
            ' Editable means dynamic, built on a section-based surface, and drawn with a style
            ' whose name lacks "DISPLAY".
            bResult = UtilitySectionSurface.IsSectionBasedSurfaceName(section.Surface.Name) AndAlso
                      IsSectionStyleVisible(section.Style)
        End If
        Return bResult

    End Function

    Friend Sub AddSectionPolyline(ByVal polyline2d As acDb.Polyline)
        If Not polyline2d Is Nothing Then
            ' Adding an already listed polyline does nothing. If another polyline already holds
            ' the key, this one still enters the list but gets no dictionary entry and no
            ' handlers.
            If Not m_seiCol.GetSection(SSI).AvailablePlines.Contains(polyline2d) Then
                m_seiCol.GetSection(SSI).AvailablePlines.Add(polyline2d)
                Dim sArray() As String = polyline2d.Layer.Split("|".ToCharArray())
                If Not m_Polylines.ContainsKey(sArray(0) & "|" & SSI) Then
                    m_Polylines.Add(sArray(0) & "|" & SSI, polyline2d)
                    ' Handlers are attached only when the key is new, so each registered polyline
                    ' gets one Modified and one ModifyUndone subscription here.
                    If polyline2d.IsReadEnabled() Then
                        AddHandler polyline2d.Modified, AddressOf HandleSectionModifiedEvent
                        AddHandler polyline2d.ModifyUndone, AddressOf HandleSectionModifiedEvent
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub RemoveSectionPolyline(ByVal polyline2d As acDb.Polyline)
        If Not polyline2d Is Nothing Then
            ' Only polylines in the current station's list are detached and dropped; the
            ' dictionary key is rebuilt from the layer name and the current SSI.
            If m_seiCol.GetSection(SSI).AvailablePlines.Contains(polyline2d) Then
                If polyline2d.IsReadEnabled() Then
                    RemoveHandler polyline2d.Modified, AddressOf HandleSectionModifiedEvent
                    RemoveHandler polyline2d.ModifyUndone, AddressOf HandleSectionModifiedEvent
                End If
                m_seiCol.GetSection(SSI).AvailablePlines.Remove(polyline2d)
                Dim sArray() As String = polyline2d.Layer.Split("|".ToCharArray())

                m_Polylines.Remove(sArray(0) & "|" & SSI)

            End If
        End If
    End Sub

    Public Sub ClearPolylines()
        ' Walks a ToList copy because entries are removed from m_Polylines inside the loop. Only
        ' polylines listed for the station now in SSI are unregistered; others stay, and nothing
        ' is erased from the drawing.
        For Each Polyline In m_Polylines.Values.ToList()
            If Not Polyline Is Nothing Then
                If m_seiCol.GetSection(SSI).AvailablePlines.Contains(Polyline) Then
                    If Polyline.IsReadEnabled() Then
                        RemoveHandler Polyline.Modified, AddressOf HandleSectionModifiedEvent
                        RemoveHandler Polyline.ModifyUndone, AddressOf HandleSectionModifiedEvent
                    End If
                    m_seiCol.GetSection(SSI).AvailablePlines.Remove(Polyline)
                    Dim sArray() As String = Polyline.Layer.Split("|".ToCharArray())

                    m_Polylines.Remove(sArray(0) & "|" & SSI)

                End If
            End If
        Next
    End Sub

    Private Function AddSectionPolylines(ByVal polyline2ds As List(Of acDb.Polyline)) As Integer
        ' Set before the transaction so Modified events from appending are not counted as edits,
        ' and cleared at the end even when the list is empty.
        m_bIsNewObject = True
        Dim count As Integer = 0
        If Not (polyline2ds Is Nothing) AndAlso (polyline2ds.Count > 0) Then
            Dim tr As acDb.Transaction = Main.DocumentTransactionManager.StartTransaction()

            Dim polylineLayerName As String = String.Empty
            Try
                ' Block table and model space are opened for write so each new polyline can be
                ' appended to model space.
                Dim bt As acDb.BlockTable = tr.GetObject(Main.DocumentDatabase.BlockTableId, acDb.OpenMode.ForWrite, False)
                Dim btr As acDb.BlockTableRecord = tr.GetObject(bt(acDb.BlockTableRecord.ModelSpace), acDb.OpenMode.ForWrite, False)

                For Each polyline2d In polyline2ds
                    polylineLayerName = polyline2d.Layer
                    Dim sArray() As String = polyline2d.Layer.Split("|".ToCharArray())
                    Dim newSectionPlinekey As String = sArray(0) & "|" & SSI
                    ' A polyline whose key is already registered is disposed instead of appended,
                    ' so the existing one stays. count still includes it: 4 input polylines with 1
                    ' duplicate return 4.
                    If Not m_Polylines.ContainsKey(newSectionPlinekey) Then
                        Dim btr_id As acDb.ObjectId = btr.AppendEntity(polyline2d)
                        tr.AddNewlyCreatedDBObject(polyline2d, True)
                        ' Registration happens after the entity is in the database and the
                        ' transaction, so the handlers attach to a database-resident object.
                        AddSectionPolyline(polyline2d)
                    Else
                        polyline2d.Dispose()
                    End If
                    count += 1
                Next
                tr.Commit()
                tr.Dispose()
            Catch ex As Exception
                ' The message names the layer being processed when the failure happened; the abort
                ' rolls back every append made by this call.
                m_editor.EventMessageLogger.LogMessage(AeccDb.AeccEventMessageType.AeccWarningMessage, "ManagerSection.AddSectionPolylines", "Unable to add section polyline '" & polylineLayerName & "' - Reason: " & ex.Message)
                tr.Abort()
            Finally
                tr.Dispose()
                m_editor.PerformanceTracker.CheckTimer("ManagerSection.AddSectionPolylines")
            End Try
        End If
        m_bIsNewObject = False
        Return count
    End Function

    Private Function RemoveAllSectionPolylines() As Integer
        Dim count As Integer = 0
        ' Nothing happens, and 0 is returned, when no polylines are registered.
        If m_Polylines.Count > 0 Then
            Dim tr As acDb.Transaction = Main.DocumentTransactionManager.StartTransaction()
            Dim polylineLayerName As String = String.Empty
            Try
                Dim key As String
                Dim iIndexStation As Integer = 0
                Dim ssInfo As New SectionSurfaceInfo()
                ' Every station recorded in m_seiCol is reset first: its three lists are emptied
                ' and all its section surfaces are shown. The station index is the second part of
                ' a key such as "100.00|3".
                For iIndex As Integer = 0 To (m_seiCol.ColDictionary.Count - 1)
                    key = m_seiCol.ColDictionary.ElementAt(iIndex).Key
                    Dim sArray() As String = key.Split("|".ToCharArray())
                    iIndexStation = Convert.ToInt32(sArray(1))
                    ssInfo = CreateSectionSurfaceInfo(iIndexStation)
                    m_seiCol.GetSection(key).ClearAvailablePlines()
                    m_seiCol.GetSection(key).ClearModifiedPlines()
                    m_seiCol.GetSection(key).ClearErasedPlines()

                    ShowSectionSurfaces(ssInfo, SectionFilter.All, True)
                Next

                ' Walks from the last entry to the first, so removing the current entry does not
                ' shift the entries not yet visited.
                For iIndex As Integer = m_Polylines.Count - 1 To 0 Step -1
                    Dim poly = m_Polylines.ElementAt(iIndex).Value
                    If Not poly = Nothing Then
                        Dim dbid As acDb.ObjectId = poly.ObjectId
                        ' The polyline is reopened for write in this transaction through its
                        ' ObjectId so that it can be erased.
                        Dim obj As acDb.DBObject = tr.GetObject(dbid, acDb.OpenMode.ForWrite)
                        polylineLayerName = poly.Layer
                        If Not poly Is Nothing AndAlso m_Polylines.ContainsValue(poly) Then

                            Dim parray() As String = poly.Layer.Split("|".ToCharArray())

                            If poly.IsReadEnabled() Then
                                RemoveHandler poly.Modified, AddressOf HandleSectionModifiedEvent
                                RemoveHandler poly.ModifyUndone, AddressOf HandleSectionModifiedEvent
                            End If
                            ' Handlers are detached before the erase, so erasing does not come
                            ' back through HandleSectionModifiedEvent.
                            m_Polylines.Remove(m_Polylines.ElementAt(iIndex).Key)

                        End If
                        obj.Erase()
                        count += 1
                    End If
                Next
                ' count is the number of polylines erased; a failure logs the layer being
                ' processed and aborts, so no erase from this call is kept.
                tr.Commit()
                tr.Dispose()
            Catch ex As Exception
                m_editor.EventMessageLogger.LogMessage(AeccDb.AeccEventMessageType.AeccWarningMessage, "ManagerSection.RemoveAllSectionPolylines", "Unable to delete section polyline '" & polylineLayerName & "' - Reason: " & ex.Message)
                tr.Abort()
            Finally
                tr.Dispose()
                m_editor.PerformanceTracker.CheckTimer("ManagerSection.RemoveAllSectionPolylines")
            End Try
        End If
        Return count
    End Function

    Private Sub ShowSectionSurfaces(ByVal ssInfo As SectionSurfaceInfo,
                                    ByVal filter As SectionFilter,
                                    ByVal visible As Boolean)
        ' Does nothing without a sample line or its sections collection.
        If Not ssInfo Is Nothing _
            AndAlso Not ssInfo.SampleLine Is Nothing _
            AndAlso Not ssInfo.SampleLine.Sections Is Nothing Then
            For Each aecSec As AeccDb.AeccSection In ssInfo.SampleLine.Sections
                Try
                    If Not aecSec Is Nothing Then
                        ' With Editable, a section becomes visible only when visible is True and
                        ' it is editable; any other section is hidden. With All, every section
                        ' that has a surface takes the visible value.
                        If filter = SectionFilter.Editable Then
                            aecSec.Visible = (visible AndAlso IsSectionEditable(aecSec))
                        Else
                            If Not aecSec.Surface Is Nothing Then
                                aecSec.Visible = visible
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A failure on one section is logged, except for the same COM code skipped in
                    ' IsSectionDynamic, and the loop moves on to the next section.
                    If Not Main.GetComExceptionErrorCode(ex) = -2147024890 Then
                        m_editor.EventMessageLogger.LogMessage(AeccDb.AeccEventMessageType.AeccWarningMessage, "ManagerSection.ShowSection", ex.Message)
                    End If
                End Try
            Next
        End If
    End Sub


    Private Sub ShowCurrentSectionSurfaces(ByVal filter As SectionFilter, ByVal visible As Boolean)
        ShowSectionSurfaces(m_currSsInfo, filter, visible)
    End Sub

    ''' <summary>
    ''' Restores the original display: sections are shown, polylines are erased, and the modified
    ''' flag is reset. The active viewport is regenerated only when at least one polyline was
    ''' erased.
    ''' </summary>
    Private Sub CleanSectionSurfaces(ByVal ssInfo As SectionSurfaceInfo)
        ' Make all section surfaces visible
        ShowSectionSurfaces(ssInfo, SectionFilter.All, True)

        ' Erase all section polylines
        Dim nPolylines As Integer = RemoveAllSectionPolylines()
        If nPolylines > 0 Then
            m_editor.Document.Regen(Autodesk.AutoCAD.Interop.Common.AcRegenType.acActiveViewport)
            m_editor.PerformanceTracker.CheckTimer("ManagerSection.CleanSectionSurfaces - Refreshing the screen")
        End If

        SectionModified = False
    End Sub

    ''' <summary>
    ''' Erases every registered polyline and then, while section edit mode is on and the editor is
    ''' not closing, rebuilds the polylines for the current station.
    ''' </summary>
    Public Sub CleanCurrentSectionSurfaces()
        ' Erase all section polylines
        Dim nPolylines As Integer = RemoveAllSectionPolylines()
        If m_editor.IsSectionEditMode() And m_editor.Close = False Then
            LoadCurrentSectionSurfaces()
        End If

    End Sub

    ''' <summary>
    ''' Exposes the live dictionary; a replacement must use the same three-part key format, since
    ''' the methods here split keys by "|".
    ''' </summary>
    Public Property GetPolyLineDictionary As Dictionary(Of String, acDb.Polyline)
        Set(value As Dictionary(Of String, acDb.Polyline))
            m_Polylines = value
            Return
        End Set
        Get
            Return m_Polylines
        End Get
    End Property

    ''' <summary>
    ''' Outside section edit mode all existing polylines are erased first; inside it, other
    ''' stations' polylines stay and AddSectionPolylines discards any whose key is already
    ''' registered. The station's sections are then hidden so the polylines stand in for them.
    ''' </summary>
    Private Sub LoadSectionSurfaces(ByVal ssInfo As SectionSurfaceInfo,
                                    ByVal polyline2ds As List(Of acDb.Polyline))

        ' Erase all section polylines
        If Not m_editor.IsSectionEditMode() Then
            RemoveAllSectionPolylines()
        End If

        ' Add new section polylines
        AddSectionPolylines(polyline2ds)

        ' Turn off the visibility of sections surfaces
        ShowSectionSurfaces(ssInfo, SectionFilter.All, False)

        ' Reset the section polyline editing flags
        SectionModified = False
    End Sub

    Private Sub LoadSectionSurfaces(ByVal ssInfo As SectionSurfaceInfo)
        ' The polyline manager builds this station's polylines; only the dictionary's values are
        ' used, and their keys are rebuilt from layer names.
        Dim dictionary As Dictionary(Of String, acDb.Polyline) = m_editor.PolylineManager.Create2dPolyline(ssInfo)
        LoadSectionSurfaces(ssInfo, dictionary.Values.ToList())
    End Sub

    Public Sub LoadCurrentSectionSurfaces()
        LoadSectionSurfaces(m_currSsInfo)
    End Sub

    Private Sub RebuildSectionSurfaces(ByVal ssInfo As SectionSurfaceInfo)
        ' Passes the class-level lists to the breakline manager, whereas
        ' RebuildCurrentSectionSurfaces passes each station's own lists.
        m_editor.SurfaceBreaklineManager.UpdateSurfaceBreaklines(ssInfo, m_availableSectionPolylines, m_modifiedSectionPolylines, m_erasedSectionPolylines)
    End Sub

    Public Sub RebuildCurrentSectionSurfaces()
        Dim iIndexStation As Integer = 0
        Dim ssInfo As New SectionSurfaceInfo()
        ' Walks every station recorded in m_seiCol, not only the current one, but only stations
        ' with modified or erased names are sent for a rebuild.
        For iIndex As Integer = 0 To (m_seiCol.ColDictionary.Count - 1)
            Dim key As String = m_seiCol.ColDictionary.ElementAt(iIndex).Key
            Dim sArray() As String = key.Split("|".ToCharArray())
            ' A failure for one station, such as a key whose index does not parse, is ignored and
            ' the next station is processed.
            Try
                iIndexStation = Convert.ToInt32(sArray(1))
                ssInfo = CreateSectionSurfaceInfo(iIndexStation)
                m_availableSectionPolylines.Clear()

                If m_seiCol.GetSection(key).ModifiedPlines.Count > 0 Or
                    m_seiCol.GetSection(key).ErasedPlines.Count > 0 Then

                    For i As Integer = 0 To m_Polylines.Count - 1
                        Dim poly As acDb.Polyline = m_Polylines.ElementAt(i).Value
                        Dim ssArray() As String = m_Polylines.Keys(i).Split("|".ToCharArray())
                        ' Polyline keys have three parts, so parts 1 and 2 form the station key:
                        ' "EG|100.00|3" matches station "100.00|3".
                        Dim polyKey As String = ssArray(1) & "|" & ssArray(2)
                        If key = polyKey Then
                            m_availableSectionPolylines.Add(poly)
                        End If
                    Next
                    m_editor.SurfaceBreaklineManager.UpdateSurfaceBreaklines(ssInfo, m_availableSectionPolylines, m_seiCol.GetSection(key).ModifiedPlines, m_seiCol.GetSection(key).ErasedPlines)
                    m_availableSectionPolylines.Clear()
                End If
            Catch ex As Exception

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Builds the current station key "station|index" from the combo box text and the current
    ''' station index, used for m_seiCol and as the suffix of m_Polylines keys.
    ''' </summary>
    Public ReadOnly Property SSI() As String
        Get
            ' Get station index from the combobox control
            Dim strStation As String = m_editor.EditForm.ComboBoxStation.Text
            Dim strParsed As String = ""

            strStation = strStation.Replace(" ", "")

            For Each c As Char In strStation
                If c.ToString() = "." Or c.ToString() = "-" Then
                    strParsed += c.ToString()
                Else
                    Try
                        ' Convert.ToInt32 on a one-character string succeeds only for a digit, so
                        ' characters such as "+" are dropped. For example, " 1+00.00" becomes
                        ' "100.00", and with station index 3 the key is "100.00|3".
                        Dim iValue As Integer = Convert.ToInt32(c.ToString())
                        strParsed += c.ToString()
                    Catch ex As Exception

                    End Try

                End If
            Next
            Dim iIndex As String = m_currSsInfo.GetStationIndex().ToString()
            Dim sti As String = strParsed & "|" & iIndex

            Return sti
        End Get
    End Property


End Class
