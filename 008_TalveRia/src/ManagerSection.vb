' Tracks the 2D polylines drawn to edit section-based surfaces at sample-line stations, and
' records for each station which polylines are live and which surface layers were modified or
' erased. Polylines are created for the current station, appended to model space with an
' extension-dictionary record, and registered in a map keyed by surface name, station text and
' station index. Their Modified and ModifyUndone events feed HandleSectionModifiedEvent, which
' updates the per-station modified and erased layer lists, including erase and undo.
' RebuildCurrentSectionSurfaces later passes those lists and the matching polylines to the
' breakline manager, while the remove and clean routines erase the polylines, clear the lists and
' show the section surfaces again. Most methods read the current station through CurrentSSI, so
' they act on whatever station the edit form's station box shows when they run.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AECC.Interop.Land

Partial Public Class ManagerSection
    Inherits ManagerBase
    ''' <summary>
    ''' Section-surface context for the station being edited; CurrentSSI, CreateSectionSurfaceInfo
    ''' and the load and show routines all read from it.
    ''' </summary>
    Dim m_currSsInfo As New SectionSurfaceInfo
    ''' <summary>
    ''' Backing flag for SectionModified. The getter recomputes it from the edit counts, so a value
    ''' stored by the setter is only returned when reading those counts throws.
    ''' </summary>
    Dim m_sectionModified As Boolean = False
    ''' <summary>
    ''' Scratch list that RebuildCurrentSectionSurfaces fills and clears for each station, to hand
    ''' the matching polylines to the breakline manager.
    ''' </summary>
    Dim m_availableSectionPolylines As New List(Of Autodesk.AutoCAD.DatabaseServices.Polyline)
    ''' <summary>
    ''' Tracked edit polylines, keyed as the section-based surface name taken from the layer, the
    ''' station text and the station index, joined by "|", for example "EG|123.45|3". Only one entry
    ''' is kept per surface per station, and RebuildCurrentSectionSurfaces splits the key back on
    ''' "|".
    ''' </summary>
    Dim m_Polylines As New Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.Polyline)
    ''' <summary>
    ''' Per-station edit state, keyed like CurrentSSI as "station|index": the polyline objects
    ''' available at that station, and the layer names that were modified or erased there.
    ''' </summary>
    Dim m_seiCol As New SectionEditInfoCol
    ''' <summary>
    ''' Set only while AddSectionPolylines runs, so that Modified events raised by appending new
    ''' polylines are not recorded as user edits.
    ''' </summary>
    Dim m_bIsNewObject As Boolean = False
    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub

    Public ReadOnly Property CurrentSectionSurfaceInfo() As SectionSurfaceInfo
        Get
            Return m_currSsInfo
        End Get
    End Property

    ''' <summary>
    ''' Reuses the current alignment and group names to build a context for another station; returns
    ''' Nothing when there are no sample lines or the index is outside 0 to Count-1, e.g. index 5
    ''' with 5 sample lines.
    ''' </summary>
    Public Function CreateSectionSurfaceInfo(ByVal stationIndex As Integer) As SectionSurfaceInfo
        Dim ssInfo As SectionSurfaceInfo = Nothing
        Dim sampleLines = m_currSsInfo.SampleLines
        If (Not sampleLines Is Nothing) Then
            If (stationIndex >= 0 AndAlso stationIndex < sampleLines.Count) Then
                ssInfo = New SectionSurfaceInfo(m_currSsInfo.Alignment,
                                                sampleLines.Item(stationIndex),
                                                m_currSsInfo.SampleLineGroupName,
                                                m_currSsInfo.SectionViewGroupName)
            End If
        End If
        Return ssInfo
    End Function

    ''' <summary>
    ''' Reports the modified-layer count of the edit collection, falling back to -1 when the count
    ''' is negative or reading it throws.
    ''' </summary>
    Public ReadOnly Property SectionModifiedModifiedCount As Integer
        Get
            Try
                If (m_seiCol.ModifiedPlinesCount >= 0) Then
                    Return m_seiCol.ModifiedPlinesCount
                End If
            Catch ex As Exception

            End Try
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Same pattern for erased layers: -1 when the count is negative or on an exception.
    ''' </summary>
    Public ReadOnly Property SectionModifiedErasedCount As Integer
        Get
            Try
                If (m_seiCol.ErasedPlinesCount >= 0) Then
                    Return m_seiCol.ErasedPlinesCount
                End If
            Catch ex As Exception

            End Try
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Reading derives the flag: True when any modified or erased layer is recorded. Writing stores
    ''' the value and also enables the edit form's child controls, so every assignment in this class
    ''' has that side effect.
    ''' </summary>
    Public Property SectionModified As Boolean
        Get
            Try
                If (m_seiCol.ModifiedPlinesCount > 0 Or m_seiCol.ErasedPlinesCount > 0) Then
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

            m_editor.EditForm.ControlEditInSection.EnableEditChildren()
        End Set
    End Property
    ''' <summary>
    ''' Handler for Modified and ModifyUndone of tracked polylines. Only polylines on section-edit
    ''' layers count. It first swaps in a replacement object for the same surface key, then files
    ''' the layer under modified or erased depending on whether the polyline is tracked, erased or
    ''' being undone.
    ''' </summary>
    Friend Sub HandleSectionModifiedEvent(ByVal sender As Object, ByVal e As EventArgs)
        ' Events that arrive while nothing is tracked are ignored, which also keeps the setter
        ' below from running.
        If (m_Polylines.Count = 0) Then Return
        SectionModified = True
        If (TypeOf sender Is Polyline) Then
            Dim polyline2d = CType(sender, Polyline)
            If (UtilitySectionSurface.IsSectionEditLayerName(polyline2d.Layer)) Then
                Dim SSN As String = ""
                Dim polyline2d_tmp As Polyline = Nothing

                UtilitySectionSurface.GetSectionBasedSurfaceName(polyline2d.Layer, SSN)

                ' A different database object may now stand for the same surface at this station;
                ' comparing UnmanagedObject tells whether the sender is the one already tracked.
                m_Polylines.TryGetValue(SSN & "|" & CurrentSSI, polyline2d_tmp)
                ' When they differ, the sender replaces the old entry in both the map and
                ' AvailablePlines, and its layer is marked modified. The loop iterates a ToList
                ' copy, so the list can be edited inside it.
                If polyline2d_tmp IsNot Nothing AndAlso Not polyline2d.UnmanagedObject = polyline2d_tmp.UnmanagedObject Then
                    m_Polylines.Remove(SSN & "|" & CurrentSSI)
                    m_Polylines.Add(SSN & "|" & CurrentSSI, polyline2d)

                    For Each lp As Polyline In m_seiCol.GetSection(CurrentSSI()).AvailablePlines().ToList()
                        If lp Is polyline2d_tmp Then
                            m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Remove(lp)
                            m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Add(polyline2d)
                            If Not m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Contains(polyline2d.Layer) Then
                                m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Add(polyline2d.Layer)
                                SectionModified = True
                            End If
                        End If
                    Next
                End If

                ' Only polylines still in this station's available list are checked for erase or
                ' change; the others are handled only when an undo brings them back.
                If (m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Contains(polyline2d)) Then
                    ' On erase, the polyline is untracked and its layer moves from the modified
                    ' list to the erased list, so a layer is never in both.
                    If (polyline2d.IsErased) Then
                        RemoveSectionPolyline(polyline2d)
                        ' Its erase can be undone, so the polyline is still heard for that.
                        AddHandler polyline2d.ModifyUndone, AddressOf HandleSectionModifiedEvent
                        If (m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Contains(polyline2d.Layer)) Then
                            m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Remove(polyline2d.Layer)
                        End If
                        If Not (m_seiCol.GetSection(CurrentSSI()).ErasedPlines().Contains(polyline2d.Layer)) Then
                            m_seiCol.GetSection(CurrentSSI()).ErasedPlines().Add(polyline2d.Layer)
                        End If
                        SectionModified = True
                    Else
                        ' m_bIsNewObject suppresses this while AddSectionPolylines appends
                        ' polylines; otherwise the Modified events from appending would mark every
                        ' new layer as edited.
                        If (polyline2d.IsModified And Not (m_bIsNewObject)) Then
                            If Not (m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Contains(polyline2d.Layer)) Then
                                m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Add(polyline2d.Layer)
                                SectionModified = True
                            End If
                        End If
                    End If
                Else
                    ' An undone erase re-enters here through the ModifyUndone handler kept in the
                    ' erase branch. That handler is removed first because AddSectionPolyline
                    ' attaches both handlers again, which would otherwise subscribe twice. The
                    ' layer then moves from the erased list back to the modified list.
                    If (polyline2d.IsUndoing()) Then
                        RemoveHandler polyline2d.ModifyUndone, AddressOf HandleSectionModifiedEvent
                        AddSectionPolyline(polyline2d)
                        If Not (m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Contains(polyline2d.Layer)) Then
                            m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Add(polyline2d.Layer)
                        End If
                        If (m_seiCol.GetSection(CurrentSSI()).ErasedPlines().Contains(polyline2d.Layer)) Then
                            m_seiCol.GetSection(CurrentSSI()).ErasedPlines().Remove(polyline2d.Layer)
                        End If
                        SectionModified = True
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' True only for a section whose state is dynamic, that is not a pipe-network section and that
    ''' has a surface. COM failures are caught and logged, except one specific error code, which
    ''' gives False without a log entry.
    ''' </summary>
    Public Function IsSectionDynamic(ByVal section As AeccSection) As Boolean
        Dim isDynamic As Boolean = False
        Try
            If (Not section Is Nothing) Then
                If (Not section.StaticDynamic.Equals(AeccSectionStateType.aeccSectionStateStatic) _
                    AndAlso Not section.ObjectName.Equals("AeccDbSectionPipeNetwork") _
                    AndAlso (Not section.Surface Is Nothing)) Then

                    isDynamic = section.StaticDynamic.Equals(AeccSectionStateType.aeccSectionStateDynamic)
                End If
            End If
        Catch ex As System.Exception
            Dim errorCode As Integer = Main.GetComExceptionErrorCode(ex)
            If (Not errorCode.Equals(-2147024890)) Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageError, "ManagerSection.IsSectionDynamic", ex.Message)
            End If
        End Try
        Return isDynamic
    End Function

    ''' <summary>
    ''' IsSectionDynamic runs first and has already checked that section.Surface is set, so reading
    ''' its Name here does not meet Nothing.
    ''' </summary>
    Public Function IsSectionSurfaceBased(ByVal section As AeccSection) As Boolean
        Dim isSurfaceBased As Boolean = False
        If (IsSectionDynamic(section)) Then
            isSurfaceBased = UtilitySectionSurface.IsSectionBasedSurfaceName(section.Surface.Name)
        End If
        Return isSurfaceBased
    End Function

    ''' <summary>
    ''' Unlike IsSectionSurfaceBased, this has no null check, so a surface must be passed.
    ''' </summary>
    Public Function IsSurfaceSectionBased(ByVal surface As AeccSurface) As Boolean
        Dim isSectionBased As Boolean = False

        isSectionBased = UtilitySectionSurface.IsSectionBasedSurfaceName(surface.Name)

        Return isSectionBased
    End Function

    ''' <summary>
    ''' The test is upper-cased, so styles named "Display Only" and "no display" both count as not
    ''' visible; Nothing also gives False.
    ''' </summary>
    Private Function IsSectionStyleVisible(ByVal sectionStyle As AeccSectionStyle) As Boolean
        Dim isVisible As Boolean = False
        If (Not sectionStyle Is Nothing) Then
            Dim name As String = sectionStyle.Name.ToUpper()
            ' True if NOT contains "DISPLAY"...
            isVisible = Not name.Contains("DISPLAY")
        End If
        Return isVisible
    End Function

    ''' <summary>
    ''' Editable means dynamic, backed by a section-based surface, and drawn with a style that
    ''' IsSectionStyleVisible accepts; ShowSectionSurfaces uses this for the Editable filter.
    ''' </summary>
    Private Function IsSectionEditable(ByVal section As AeccSection) As Boolean
        Dim isEditable As Boolean = False
        If (IsSectionDynamic(section)) Then
            isEditable = (UtilitySectionSurface.IsSectionBasedSurfaceName(section.Surface.Name) AndAlso
                          IsSectionStyleVisible(section.Style))
        End If
        Return isEditable
    End Function

    ''' <summary>
    ''' Registers a polyline for the current station and ignores one already in the available list.
    ''' With NewPolyline set, its layer is recorded as modified at once. The map entry and event
    ''' handlers are added only when no polyline is yet registered for this surface at this station,
    ''' so a second polyline for the same surface stays in the list without handlers.
    ''' </summary>
    Friend Sub AddSectionPolyline(ByVal polyline2d As Autodesk.AutoCAD.DatabaseServices.Polyline, Optional ByVal NewPolyline As Boolean = False)
        If Not (polyline2d Is Nothing) Then
            If Not (m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Contains(polyline2d)) Then
                m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Add(polyline2d)
                If NewPolyline Then
                    If Not (m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Contains(polyline2d.Layer)) Then
                        m_seiCol.GetSection(CurrentSSI()).ModifiedPlines().Add(polyline2d.Layer)
                        SectionModified = True
                    End If
                End If
                Dim SSN As String = ""
                UtilitySectionSurface.GetSectionBasedSurfaceName(polyline2d.Layer, SSN)
                If Not m_Polylines.ContainsKey(SSN & "|" & CurrentSSI) Then
                    m_Polylines.Add(SSN & "|" & CurrentSSI, polyline2d)
                    ' If we created the desired object then Lets Monitor it for changes.
                    If (polyline2d.IsReadEnabled()) Then
                        ' One handler serves both events; RemoveSectionPolyline, ClearPolylines
                        ' and RemoveAllSectionPolylines detach both.
                        AddHandler polyline2d.Modified, AddressOf HandleSectionModifiedEvent
                        AddHandler polyline2d.ModifyUndone, AddressOf HandleSectionModifiedEvent
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverse of AddSectionPolyline for the current station; it does nothing when the polyline is
    ''' not in the available list. The map key is rebuilt from the layer, so the layer must still
    ''' map to the surface name used when the polyline was added.
    ''' </summary>
    Private Sub RemoveSectionPolyline(ByVal polyline2d As Autodesk.AutoCAD.DatabaseServices.Polyline)
        If Not (polyline2d Is Nothing) Then
            If (m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Contains(polyline2d)) Then
                If (polyline2d.IsReadEnabled()) Then
                    RemoveHandler polyline2d.Modified, AddressOf HandleSectionModifiedEvent
                    RemoveHandler polyline2d.ModifyUndone, AddressOf HandleSectionModifiedEvent
                End If
                m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Remove(polyline2d)
                Dim SSN As String = ""
                UtilitySectionSurface.GetSectionBasedSurfaceName(polyline2d.Layer, SSN)
                m_Polylines.Remove(SSN & "|" & CurrentSSI)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Untracks only polylines listed as available at the current station; entries for other
    ''' stations stay in the map. Values are copied with ToList because entries are removed during
    ''' the loop. The polylines themselves are not erased.
    ''' </summary>
    Public Sub ClearPolylines()
        Dim polyline2d As Autodesk.AutoCAD.DatabaseServices.Polyline
        For Each polyline2d In m_Polylines.Values.ToList()
            If Not (polyline2d Is Nothing) Then
                If (m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Contains(polyline2d)) Then
                    If (polyline2d.IsReadEnabled()) Then
                        RemoveHandler polyline2d.Modified, AddressOf HandleSectionModifiedEvent
                        RemoveHandler polyline2d.ModifyUndone, AddressOf HandleSectionModifiedEvent
                    End If
                    m_seiCol.GetSection(CurrentSSI()).AvailablePlines().Remove(polyline2d)
                    Dim SSN As String = ""
                    UtilitySectionSurface.GetSectionBasedSurfaceName(polyline2d.Layer, SSN)
                    m_Polylines.Remove(SSN & "|" & CurrentSSI)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends the polylines to model space in one transaction and tags each with an
    ''' "SSE_EditPolyline" Xrecord holding the ids of the current section view, alignment and sample
    ''' line and the polyline's handle. Polylines whose surface key is already tracked are skipped
    ''' but still counted, so without an error the result equals the number passed in.
    ''' </summary>
    Private Function AddSectionPolylines(ByVal polyline2ds As List(Of Autodesk.AutoCAD.DatabaseServices.Polyline), Optional ByVal NewPolyLayer As String = "") As Integer
        ' Raised for the whole call so HandleSectionModifiedEvent ignores the Modified events
        ' caused by appending; it is reset before returning, also after a failure.
        m_bIsNewObject = True
        Dim countAdded As Integer = 0
        Dim polyLayer As String
        If (Not polyline2ds Is Nothing AndAlso polyline2ds.Count > 0) Then
            Using trans = Main.DocumentTransactionManager.StartTransaction()
                polyLayer = String.Empty
                ' Polylines registered in this call, kept so that a failure can untrack exactly
                ' these before the transaction is aborted.
                Dim trackedNow As New List(Of Autodesk.AutoCAD.DatabaseServices.Polyline)
                Try
                    Dim blockTable As BlockTable = trans.GetObject(Main.DocumentDatabase.BlockTableId, OpenMode.ForWrite, False)
                    Dim blockTableRecord As BlockTableRecord = trans.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False)

                    For Each polyline2d In polyline2ds
                        polyLayer = polyline2d.Layer
                        Dim SSN As String = ""
                        Dim SI As String

                        UtilitySectionSurface.GetSectionBasedSurfaceName(polyline2d.Layer, SSN)
                        SI = SSN & "|" & CurrentSSI()
                        If Not m_Polylines.ContainsKey(SI) Then

                            'Add Polyline to Extension Dictionary
                            Dim objectExtensionId = blockTableRecord.AppendEntity(polyline2d)
                            ' The entity needs an ObjectId from AppendEntity before it can own an
                            ' extension dictionary.
                            trans.AddNewlyCreatedDBObject(polyline2d, True)

                            Dim ssw_Obj As DBObject = trans.GetObject(objectExtensionId, OpenMode.ForWrite)
                            ssw_Obj.CreateExtensionDictionary()

                            Dim objectDict As DBDictionary = trans.GetObject(ssw_Obj.ExtensionDictionary, OpenMode.ForWrite)
                            Dim objectXRecord As Xrecord

                            Dim typedValues As TypedValue() = New TypedValue(3) {}
                            typedValues(0) = New TypedValue(DxfCode.ArbitraryHandle, m_currSsInfo.SectionView.ObjectID.ToString)
                            typedValues(1) = New TypedValue(DxfCode.ArbitraryHandle, m_currSsInfo.Alignment.ObjectID.ToString)
                            typedValues(2) = New TypedValue(DxfCode.ArbitraryHandle, m_currSsInfo.SampleLine.ObjectID.ToString)
                            typedValues(3) = New TypedValue(DxfCode.Handle, polyline2d.Handle.ToString)
                            Dim resultBuffer As ResultBuffer = New ResultBuffer(typedValues)
                            objectXRecord = New Xrecord
                            objectXRecord.Data = resultBuffer

                            objectDict.SetAt("SSE_EditPolyline", objectXRecord)
                            trans.AddNewlyCreatedDBObject(objectXRecord, True)

                            ' A polyline whose surface name equals NewPolyLayer is recorded as
                            ' modified straight away, e.g. NewPolyLayer "EG" with a layer that
                            ' maps to "EG".
                            AddSectionPolyline(polyline2d, (SSN = NewPolyLayer))
                            trackedNow.Add(polyline2d)
                        End If
                        countAdded = countAdded + 1
                    Next
                    trans.Commit()
                Catch ex As System.Exception
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageError, "ManagerSection.AddSectionPolylines", "Unable to add section polyline '" & polyLayer & "' - Reason: " & ex.Message)
                    ' Aborting rolls back the appended entities and Xrecords, so the tracking
                    ' added for them in this call is removed first to match.
                    For Each trackedPolyline In trackedNow
                        RemoveSectionPolyline(trackedPolyline)
                    Next
                    trans.Abort()
                End Try
            End Using
        End If
        m_bIsNewObject = False
        Return countAdded
    End Function

    ''' <summary>
    ''' Opens its own transaction, delegates to the overload that takes a transaction, and commits;
    ''' the ByRef ids come from that overload.
    ''' </summary>
    Public Function GetEditXRecord(ByRef polyline2d As Polyline, ByRef sectionView As ObjectId, ByRef alignment As ObjectId, ByRef sampleLine As ObjectId) As Boolean
        GetEditXRecord = False
        Using trans = Main.DocumentTransactionManager.StartTransaction()
            GetEditXRecord = GetEditXRecord(trans, polyline2d, sectionView, alignment, sampleLine)
            trans.Commit()
        End Using
    End Function

    ''' <summary>
    ''' In one transaction, erases every tracked polyline, clears the available, modified and erased
    ''' lists of each recorded station, shows each station's sections again and untracks the
    ''' polylines. Any failure there aborts the transaction, which rolls back the erases and skips
    ''' the layer purge. The return value counts the non-Nothing polylines processed.
    ''' </summary>
    Private Function RemoveAllSectionPolylines(ByVal RemoveLayers As Boolean) As Integer
        Dim countRemoved As Integer = 0
        Dim isError As Boolean = False
        Using trans = Main.DocumentTransactionManager.StartTransaction()

            ' When nothing is tracked, the station lists are left as they are and only the
            ' optional layer purge runs.
            If m_Polylines.Count > 0 Then
                Dim polyLayer As String = String.Empty
                Try
                    'Removing OriginalPolylines from Property Dictionary
                    Dim SSIndex As Integer = 0
                    Dim polyline2d_tmp As Polyline
                    Dim SSExtensionInfo As New SectionSurfaceInfo
                    ' Erases every tracked polyline first, so the edit lists and the tracking are
                    ' only changed once all erases have succeeded.
                    For j As Integer = m_Polylines.Count - 1 To 0 Step -1
                        polyline2d_tmp = m_Polylines.ElementAt(j).Value
                        If Not (polyline2d_tmp = Nothing) Then
                            polyLayer = polyline2d_tmp.Layer
                            trans.GetObject(polyline2d_tmp.ObjectId(), OpenMode.ForWrite).Erase()
                        End If
                    Next j
                    ' Edit-section keys are "station|index", and the second part is the index,
                    ' e.g. "123.45|3" gives 3. An index with no sample line gives Nothing, which
                    ' ShowSectionSurfaces ignores.
                    For SECI As Integer = 0 To m_seiCol.ColDictionary.Count - 1
                        Dim SSEName As String = m_seiCol.ColDictionary.ElementAt(SECI).Key
                        Dim NameSSI() As String = SSEName.Split("|")
                        SSIndex = Convert.ToInt32(NameSSI(1))
                        SSExtensionInfo = CreateSectionSurfaceInfo(SSIndex)
                        m_seiCol.GetSection(SSEName).ClearAvailablePlines()
                        m_seiCol.GetSection(SSEName).ClearModifiedPlines()
                        m_seiCol.GetSection(SSEName).ClearErasedPlines()

                        'Showing Section Surfaces back in Current Tab
                        ShowSectionSurfaces(SSExtensionInfo, SectionFilter.All, True)
                    Next SECI
                    ' Going from the last index down means each Remove leaves the lower indices
                    ' still within range of the shrinking map.
                    For j As Integer = m_Polylines.Count - 1 To 0 Step -1
                        polyline2d_tmp = m_Polylines.ElementAt(j).Value
                        If Not (polyline2d_tmp = Nothing) Then
                            polyLayer = polyline2d_tmp.Layer
                            If (Not polyline2d_tmp Is Nothing) Then
                                If (m_Polylines.ContainsValue(polyline2d_tmp)) Then
                                    m_Polylines.Remove(m_Polylines.ElementAt(j).Key)
                                    If (polyline2d_tmp.IsReadEnabled()) Then
                                        ' Detaching has its own Try so that a failure here does
                                        ' not mark the removal as failed and abort it.
                                        Try
                                            RemoveHandler polyline2d_tmp.Modified, AddressOf HandleSectionModifiedEvent
                                            RemoveHandler polyline2d_tmp.ModifyUndone, AddressOf HandleSectionModifiedEvent
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                            End If
                            countRemoved = countRemoved + 1
                        End If
                    Next j

                Catch ex As System.Exception
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageError, "ManagerSection.RemoveAllSectionPolylines", "Unable to delete section polyline '" & polyLayer & "' - Reason: " & ex.Message)
                    isError = True
                End Try
            End If

            ' Layer cleanup runs only when asked for and after a removal without errors.
            ' Database.Purge drops every id still referenced from the collection, so only unused
            ' layers whose names start with "SSE_EDIT_" are erased. Failures here are ignored and
            ' do not block the commit.
            If RemoveLayers And isError.Equals(False) Then
                Try
                    Dim layerTable As LayerTable = trans.GetObject(Main.DocumentDatabase.LayerTableId, OpenMode.ForRead)

                    Dim PurgeIDs As New ObjectIDCollection
                    For Each layerTableRecordId As ObjectId In layerTable
                        Dim layerTableRecord As LayerTableRecord = trans.GetObject(layerTableRecordId, OpenMode.ForRead)
                        If Not (layerTableRecord.Name.StartsWith("SSE_EDIT_")) Then
                        Else
                            PurgeIDs.Add(layerTableRecord.ObjectId)
                        End If
                    Next
                    Main.DocumentDatabase.Purge(PurgeIDs)
                    For Each PurgeID As ObjectId In PurgeIDs
                        Dim layerTableRecord As LayerTableRecord = trans.GetObject(PurgeID, OpenMode.ForWrite)
                        layerTableRecord.Erase()
                    Next
                Catch ex As Exception
                End Try
            End If
            If isError Then
                trans.Abort()
            Else
                trans.Commit()
            End If
        End Using
        Return countRemoved
    End Function

    ''' <summary>
    ''' With the Editable filter, editable sections get the requested visibility and all others are
    ''' hidden. With any other filter, every section that has a surface gets it. Each section has
    ''' its own Try so one failure does not stop the rest, and the error code that IsSectionDynamic
    ''' skips is not logged here either.
    ''' </summary>
    Private Sub ShowSectionSurfaces(ByVal ssInfo As SectionSurfaceInfo, ByVal filter As SectionFilter, ByVal visible As Boolean)
        If (Not ssInfo Is Nothing) Then
            If (Not ssInfo.SampleLine Is Nothing) Then
                If (Not ssInfo.SampleLine.Sections Is Nothing) Then
                    For Each section As AeccSection In ssInfo.SampleLine.Sections()
                        Try
                            If (Not section Is Nothing) Then
                                If (filter = SectionFilter.Editable) Then
                                    section.Visible = (visible AndAlso IsSectionEditable(section))
                                Else
                                    If (Not section.Surface Is Nothing) Then
                                        section.Visible = visible
                                    End If
                                End If
                            End If
                        Catch ex As System.Exception
                            Dim errorCode As Integer = Main.GetComExceptionErrorCode(ex)
                            If Not (-2147024890 = errorCode) Then
                                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageError,
                                                                       "ManagerSection.ShowSection", ex.Message)
                            End If
                        End Try
                    Next section
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shorthand for the current station's sample line.
    ''' </summary>
    Private Sub ShowCurrentSectionSurfaces(ByVal filter As SectionFilter, ByVal visible As Boolean)
        ShowSectionSurfaces(m_currSsInfo, filter, visible)
    End Sub

    ''' <summary>
    ''' Always removes the tracked polylines first. Reloading follows only when forced, or when the
    ''' editor is in section-edit mode and not closing; CleanLayers is passed on to allow purging
    ''' unused edit layers.
    ''' </summary>
    Public Sub CleanCurrentSectionSurfaces(Optional ByVal NewPolyLayer As String = "", Optional ByVal ForceLoad As Boolean = False, Optional ByVal CleanLayers As Boolean = False)
        RemoveAllSectionPolylines(CleanLayers) ' Remove all section polylines for the current station.
        If (ForceLoad) OrElse (m_editor.IsSectionEditMode() And (m_editor.EditorClose().Equals(False))) Then
            LoadCurrentSectionSurfaces(NewPolyLayer)
        End If
    End Sub
    ''' <summary>
    ''' Creates the station's polylines through the polyline manager, appends and tracks them, then
    ''' hides every section with a surface at the current sample line. The last assignment goes
    ''' through the setter, which enables the edit form's children and stores True only when
    ''' NewPolyLayer is given.
    ''' </summary>
    Public Sub LoadCurrentSectionSurfaces(Optional ByVal NewPolyLayer As String = "")

        Dim plines As Dictionary(Of String, Polyline) = m_editor.PolylineManager().Create2DPolylinesAtStation(m_currSsInfo)
        'When creating objects with a clean Edit Session (REBUILD) it's creating duplicate
        If (Not (m_editor.IsSectionEditMode())) Then RemoveAllSectionPolylines(False)
        AddSectionPolylines(plines.Values.ToList, NewPolyLayer)

        ShowSectionSurfaces(m_currSsInfo, SectionFilter.All, False)

        SectionModified = Not (NewPolyLayer = "")

    End Sub
    ''' <summary>
    ''' Switches every section view in the named alignment's sample-line groups to fixed elevation
    ''' and offset ranges. ObjectId.GetObject works in the top transaction, which is the one started
    ''' here. An error on one alignment is swallowed and the loop goes on; an error outside that
    ''' loop aborts.
    ''' </summary>
    Public Sub ModifySectionViews(ByVal AlignmentName As String)
        Dim civDoc As CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

        Dim align As Alignment
        Dim slGroup As SampleLineGroup
        Dim secView As SectionView

        Using alignTrans As Transaction = Main.DocumentTransactionManager.StartTransaction()

            Try
                For Each alignId As ObjectId In civDoc.GetAlignmentIds()
                    Try
                        align = CType(alignId.GetObject(OpenMode.ForRead), Alignment)
                        If align.Name = AlignmentName Then
                            Dim sampleLineGroupIds As ObjectIdCollection = align.GetSampleLineGroupIds()

                            For Each sampleLineGroupId As ObjectId In sampleLineGroupIds
                                slGroup = CType(sampleLineGroupId.GetObject(OpenMode.ForRead), SampleLineGroup)
                                Dim sectionViewGroups As SectionViewGroupCollection = slGroup.SectionViewGroups()

                                For Each viewGroup As SectionViewGroup In sectionViewGroups
                                    Dim sectionViewIds As ObjectIdCollection = viewGroup.GetSectionViewIds()

                                    For Each sectionViewId As ObjectId In sectionViewIds
                                        secView = sectionViewId.GetObject(OpenMode.ForWrite)

                                        secView.IsElevationRangeAutomatic = False
                                        secView.IsOffsetRangeAutomatic = False
                                    Next
                                Next
                            Next
                            ' Stops after the first alignment whose name matches.
                            Exit For
                        End If

                    Catch ex As System.Exception
                    End Try
                Next
                alignTrans.Commit()
            Catch ex As System.Exception
                alignTrans.Abort()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Returns one entry per sample-line group of the named alignment that has at least one
    ''' section-view group with views. With only one such view group, the entry is the group name
    ''' alone; with more, each view-group name follows a line feed, e.g. "SL1" &amp; vbLf &amp; "A"
    ''' &amp; vbLf &amp; "B". defaultSLG is the first group listed, and defaultSVG is always left
    ''' empty.
    ''' </summary>
    Public Function GetSampleLineGroups(ByVal AlignmentName As String, ByRef defaultSLG As String, ByRef defaultSVG As String) As List(Of String)
        Dim civDoc As CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

        Dim align As Alignment
        Dim slGroup As SampleLineGroup
        Dim GroupList As New List(Of String)

        ' Only reads are made here; the transaction is aborted on error and is otherwise ended by
        ' disposal.
        Using alignTrans As Transaction = Main.DocumentTransactionManager.StartTransaction()
            defaultSLG = ""
            defaultSVG = ""

            Try
                For Each alignId As ObjectId In civDoc.GetAlignmentIds()

                    Try
                        align = CType(alignId.GetObject(OpenMode.ForRead), Alignment)
                        If align.Name = AlignmentName Then
                            Dim sampleLineGroupIds As ObjectIdCollection = align.GetSampleLineGroupIds()

                            For Each sampleLineGroupId As ObjectId In sampleLineGroupIds
                                slGroup = CType(sampleLineGroupId.GetObject(OpenMode.ForRead), SampleLineGroup)

                                Dim SLGName As String = slGroup.Name
                                Dim tempSVG As String = ""

                                Dim sectionViewGroups As SectionViewGroupCollection = slGroup.SectionViewGroups()

                                For Each viewGroup As SectionViewGroup In sectionViewGroups
                                    Dim sectionViewIds As ObjectIdCollection = viewGroup.GetSectionViewIds()

                                    If sectionViewIds.Count > 0 Then
                                        tempSVG = tempSVG & vbLf & viewGroup.Name
                                    End If
                                Next

                                If Not (tempSVG = "") Then
                                    ' tempSVG starts with a line feed, so another line feed after
                                    ' the first character means at least two view groups.
                                    If Not tempSVG.Substring(1).Contains(vbLf) Then
                                        tempSVG = ""
                                    End If
                                    If defaultSLG = "" Then
                                        defaultSLG = SLGName
                                        defaultSVG = ""
                                    End If

                                    GroupList.Add(SLGName & tempSVG)
                                End If
                            Next
                            Exit For
                        End If
                    Catch ex As System.Exception
                    End Try
                Next
            Catch ex As System.Exception
                alignTrans.Abort()
            End Try
        End Using

        Return GroupList
    End Function

    ''' <summary>
    ''' For each station with edit state, collects the tracked polylines of that station. If any
    ''' layer there was modified or erased, it passes them with both layer lists to the breakline
    ''' manager. Errors for one station are swallowed so the other stations still update.
    ''' </summary>
    Public Sub RebuildCurrentSectionSurfaces()
        Dim ssi As Integer = 0
        Dim EditSSInfo As New SectionSurfaceInfo

        For SECI As Integer = 0 To m_seiCol.ColDictionary.Count - 1
            Dim SSEName As String = m_seiCol.ColDictionary.ElementAt(SECI).Key
            Dim NameSSI() As String = SSEName.Split("|")
            Try
                ssi = Convert.ToInt32(NameSSI(1))
                EditSSInfo = CreateSectionSurfaceInfo(ssi)
                m_availableSectionPolylines.Clear()
                If (m_seiCol.GetSection(SSEName).ModifiedPlines.Count > 0 Or m_seiCol.GetSection(SSEName).ErasedPlines.Count > 0) Then
                    Dim polyline2d_tmp As Polyline
                    For j As Integer = 0 To m_Polylines.Count - 1
                        polyline2d_tmp = m_Polylines.ElementAt(j).Value
                        ' A map key such as "EG|123.45|3" splits into three parts, and the last
                        ' two rebuild "123.45|3" to compare with the edit-section key.
                        Dim SID() As String = m_Polylines.Keys.ElementAtOrDefault(j).Split("|")
                        Dim NameSI As String = SID(1) & "|" & SID(2)
                        If SSEName = NameSI Then
                            m_availableSectionPolylines.Add(polyline2d_tmp)
                        End If
                    Next
                    m_editor.SurfaceBreaklineManager().UpdateSurfaceBreaklines(EditSSInfo, m_availableSectionPolylines, m_seiCol.GetSection(SSEName).ModifiedPlines, m_seiCol.GetSection(SSEName).ErasedPlines)
                    m_availableSectionPolylines.Clear()
                End If
            Catch ex As Exception

            End Try
        Next SECI

    End Sub
    ''' <summary>
    ''' Exposes the live tracking map, so changes made by callers affect every method here. Setting
    ''' it replaces the map without detaching the handlers on the old polylines.
    ''' </summary>
    Public Property GetPolyLineDictionary() As Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.Polyline)
        Get
            Return m_Polylines
        End Get
        Set(ByVal Value As Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.Polyline))
            m_Polylines = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds the edit-section key for the station shown in the edit form. It removes spaces, keeps
    ''' only digits, '.' and '-', and then appends the current station index, so text "1+23.45" with
    ''' index 3 gives "123.45|3".
    ''' </summary>
    Public ReadOnly Property CurrentSSI As String
        Get
            Dim CSSI As String = m_editor.EditForm.ComboBoxStation.Text
            Dim MyCSSI As String = ""
            CSSI = CSSI.Replace(" ", "")
            For Each c As Char In CSSI
                If Char.IsNumber(c) OrElse c.Equals("."c) OrElse c.Equals("-"c) Then
                    MyCSSI = MyCSSI & c.ToString
                End If
            Next

            Return MyCSSI & "|" & m_currSsInfo.GetCurrentStationIndex().ToString()

        End Get
    End Property

    ''' <summary>
    ''' Builds the same key format as CurrentSSI for any station text, looking up its index through
    ''' GetAnyStationIndex.
    ''' </summary>
    Public Function GetAnySSI(ByVal stationText As String) As String
        Dim CSSI As String = stationText
        Dim MyCSSI As String = ""
        CSSI = CSSI.Replace(" ", "")
        For Each c As Char In CSSI
            If Char.IsNumber(c) OrElse c.Equals("."c) OrElse c.Equals("-"c) Then
                MyCSSI = MyCSSI & c.ToString
            End If
        Next

        Return MyCSSI & "|" & m_currSsInfo.GetAnyStationIndex(stationText).ToString()

    End Function

End Class
