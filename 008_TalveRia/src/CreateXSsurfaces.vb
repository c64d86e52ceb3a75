' Lists the alignments and sample line groups of the active Civil 3D drawing, shows which TIN
' surfaces the chosen group samples, and passes the ticked surfaces with their chosen styles to a
' make-section-surfaces operation. Form state is held in index-aligned lists filled by
' ReloadSurfaces, and in dictionaries keyed by alignment name or by "alignment.group.surface".
' Loading runs as a cascade: ReloadAlignments sets the alignment combo, whose SelectedIndexChanged
' fills the group combo, whose SelectedIndexChanged calls ReloadSurfaces. After a run,
' ProcessingDone is true while this cascade repeats, so the previous alignment and group are
' restored and eligible surfaces come up unticked.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.Settings

Public Class CreateXSsurfaces

#Region "Variables"
    ''' <summary>
    ''' Set once the form starts closing; btnAlign_Click and btnCreateSurfaces_Click check it after
    ''' work that pumps messages, so they stop before touching a closing form.
    ''' </summary>
    Private IAMCLOSING As Boolean = False
    ''' <summary>
    ''' True only while btnCreateSurfaces_Click reloads the lists after a run. It makes
    ''' ReloadAlignments remember and restore the last alignment and group, and makes ReloadSurfaces
    ''' leave eligible surfaces unticked.
    ''' </summary>
    Private ProcessingDone As Boolean = False
    ''' <summary>
    ''' Alignment and group shown before the post-run reload; ReloadAlignments and
    ''' cbAlign_SelectedIndexChanged reselect them if they still exist.
    ''' </summary>
    Private LastAlignment As String = ""
    Private LastGroup As String = ""

    Private AlignmentSLGroupNames As New Dictionary(Of String, String)
    ''' <summary>
    ''' Maps the key "alignment.group.surface" to the section style name of that TIN surface's
    ''' sampled section source. Whether a key is present is also how ReloadSurfaces decides that a
    ''' surface belongs to the current group.
    ''' </summary>
    Private AlignmentSLGroupSurfaceSourceSectionStyles As New Dictionary(Of String, String)

    Private Surfaces_Tin As New List(Of ObjectId) 'all other TIN surfaces, not ending with -Section Based that are valid and not duplicates of -Section Based
    ''' <summary>
    ''' Index-aligned with Surfaces_Tin; ReloadSurfaces adds a null id for each eligible surface.
    ''' </summary>
    Private Surfaces_TinNew As New List(Of ObjectId)

    ''' <summary>
    ''' These share one index with Surfaces_Tin. Each style starts as the surface's own style name
    ''' and is replaced by a choice from the surface style context menu.
    ''' </summary>
    Private Surfaces_TinNames As New List(Of String)
    Private Surfaces_TinStyles As New List(Of String)
    Private Surfaces_TinNewNames As New List(Of String)

    ''' <summary>
    ''' Section style chosen from the context menu for each eligible surface. An empty string means
    ''' it is resolved later: first from the group's existing source style, then from the drawing
    ''' default.
    ''' </summary>
    Private Surfaces_SectionStyles As New List(Of String)
    Private Surfaces_TinSectionStyleIds As New List(Of ObjectId)

    ''' <summary>
    ''' TIN surfaces of the current group that already have a section based counterpart sampled by
    ''' the same group; they are listed as already processed and cannot be ticked.
    ''' </summary>
    Private Surfaces_Dun As New List(Of ObjectId)
    Private Surfaces_DunNames As New List(Of String)

    ''' <summary>
    ''' Every TIN surface in the drawing that is recognised as section based, with the name of the
    ''' surface it was made from at the same index (empty when that name cannot be worked out).
    ''' </summary>
    Private Surfaces_Sxb As New List(Of ObjectId)
    Private Surfaces_SxbNames As New List(Of String)
    Private Surfaces_SxbOriginalNames As New List(Of String)

    ''' <summary>
    ''' Ids and names of the drawing's alignments, index-aligned; CreateSurfacesCOM finds the
    ''' selected alignment's id through the position of its name.
    ''' </summary>
    Private Alignments_Ids As New List(Of ObjectId)
    Private Alignments_Names As New List(Of String)

    ''' <summary>
    ''' Default surface and section style names, read from the drawing settings each time
    ''' ReloadSurfaces runs. They are shown in bold in the context menus and used when no other
    ''' style applies.
    ''' </summary>
    Private DefaultSurfaceStyle As String
    Private DefaultSectionStyle As String

    ''' <summary>
    ''' Submenu items that ReloadSurfaces builds under context menu entries 2 and 3; they are kept
    ''' here so clbSurfaces_MouseDown can set their bold text and check marks.
    ''' </summary>
    Private SurfaceStyles_DropDownMenuItems As New List(Of ToolStripMenuItem)
    Private SectionStyles_DropDownMenuItems As New List(Of ToolStripMenuItem)

    ''' <summary>
    ''' Row under the last mouse press, or the current selection; -1 when the press hit no row. The
    ''' style menu handlers act on this row.
    ''' </summary>
    Private SelectedIndexOfSurfaces As Integer
    ''' <summary>
    ''' Styles to show as checked in the context menus for that row.
    ''' </summary>
    Private SelectedIndexSelectedSurfaceStyle As String
    Private SelectedIndexSelectedSectionStyle As String

    ''' <summary>
    ''' Serves both as a Like pattern that recognises section based surfaces, where "?*" needs at
    ''' least one character after the last "==", and as a template in which "?*" is replaced by the
    ''' source surface name.
    ''' </summary>
    Private Const SectionBasedDescription As String = "<DoNotModifyThisTextIncludingAngleBrackets==ThisIsASectionBasedSurfaceFrom==?*>" 'both "?" and "*" should not be part of the Station

#End Region

    ''' <summary>
    ''' Shows or hides the wait panel, with the label text wrapped in dots. It is passed by address
    ''' to the creation operation as its progress callback. The Refresh calls repaint at once
    ''' because the UI thread stays busy while the work runs.
    ''' </summary>
    Public Sub SetWaitDisplay(ByRef Show As Boolean, ByRef Label As String)
        If Show = False Then
            PanelWait.Visible = False
            PanelWait.Refresh()
        Else
            LabelWait.Text = "... " & Label & " ..."
            LabelWait.Refresh()
            If Show = True Then
                PanelWait.Visible = True
                PanelWait.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the name of the surface a section based surface was made from, or an empty string.
    ''' The description is tried first: for
    ''' "&lt;DoNotModify...==ThisIsASectionBasedSurfaceFrom==EG&gt;", the text after "&lt;" is cut
    ''' at the first "&gt;", and the part after the last "==" gives "EG". Otherwise, a name ending
    ''' in "-Section Based" loses those 14 characters and the current prefix, so with prefix "XS_"
    ''' the name "XS_EG-Section Based" gives "EG".
    ''' </summary>
    Private Function GetOriginalNameFromDescription(ByVal Description As String, ByVal Name As String) As String
        Dim Lookfor As String
        Dim OriginalName As String

        Lookfor = Description
        If Lookfor.ToLower Like SectionBasedDescription.ToLower Then
            ' The pattern text up to and including its last "==" is found without regard to case;
            ' adding 1 skips the leading "<".
            Lookfor = Lookfor.Substring(Lookfor.ToLower.IndexOf(SectionBasedDescription.Substring(0, SectionBasedDescription.LastIndexOf("==") + 2).ToLower) + 1)
            Lookfor = Lookfor.Substring(0, Lookfor.IndexOf(">"))
            OriginalName = Lookfor.Substring(Lookfor.LastIndexOf("==") + 2)
        ElseIf Name.EndsWith("-Section Based") Then
            Lookfor = Name.Substring(0, Name.Length - 14)
            ' The prefix is read from the text box at call time, so a surface created under a
            ' different prefix keeps that prefix in the result.
            If Lookfor.StartsWith(txtPrefix.Text) Then
                Lookfor = Lookfor.Substring(txtPrefix.Text.Length)
            End If
            OriginalName = Lookfor
        Else
            OriginalName = ""
        End If
        Return OriginalName
    End Function

    ''' <summary>
    ''' Builds the status suffix shown after a surface name. The stale and invalid flags count only
    ''' for reference objects, and a surface that is both gets "stale/invalid". For example, (True,
    ''' True, True, True) gives " (already processed, reference is stale/invalid)", (False, True,
    ''' False, True) gives " (reference is invalid)", and no flags give "". clbSurfaces_ItemCheck
    ''' searches row text for these exact phrases.
    ''' </summary>
    Private Function GetSurfaceStatusLabel(ByVal IsProcessed As Boolean, ByVal IsReference As Boolean, ByVal IsStale As Boolean, ByVal IsInValidReference As Boolean) As String
        Dim StatusKeys As String = ""
        Dim Status As String = ""

        ' flags
        StatusKeys = If(IsProcessed = True, "already processed", "")
        StatusKeys &= If(IsReference And IsStale, If(StatusKeys.Length = 0, "", ", ") + "reference is stale", "")
        StatusKeys &= If(IsReference And IsInValidReference, If(StatusKeys.Contains("stale"), "/invalid", If(StatusKeys.Length = 0, "", ", ") + "reference is invalid"), "")
        ' set label
        Status = If(StatusKeys.Length = 0, "", " (" + StatusKeys + ")")

        Return Status

    End Function

    ''' <summary>
    ''' Marks the first occurrence of HighlightText in the label as a disabled link, so it is drawn
    ''' in link style but cannot be clicked. Empty or absent text leaves the label with no links.
    ''' </summary>
    Private Sub HighlightLabelText(ByVal lblControl As LinkLabel, ByVal HighlightText As String)
        Dim intPos As Integer
        Dim intLen As Integer

        intLen = HighlightText.Length

        'Clear all previous links
        lblControl.Links.Clear()

        'Add new links for the specified text
        'Note: Repeat to add multiple links for the same text
        If intLen > 0 Then
            intPos = lblControl.Text.IndexOf(HighlightText)
            If intPos >= 0 Then
                lblControl.Links.Add(intPos, intLen).Enabled = False  'disabling the link for the highlighted text
            End If
        End If
    End Sub

#Region "Form"

    ''' <summary>
    ''' Lets the user pick one alignment in the drawing through a selection filtered to
    ''' AECC_ALIGNMENT, adds it to cbAlign if it is not listed, and selects it, which reloads groups
    ''' and surfaces. The static Busy flag blocks a second entry while DoEvents and the prompt let
    ''' further clicks through.
    ''' </summary>
    Private Sub btnAlign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlign.Click
        Static Busy As Boolean = False
        If Busy = True Then
            Return
        End If
        Busy = True
        ' Disable the form buttons and allow other processing
        gbAlignment.Enabled = False
        gbName.Enabled = False
        gbSelect.Enabled = False
        Opacity = 0.75
        ' Lets the disabled state and the lower opacity repaint before the editor prompt takes
        ' over.
        System.Windows.Forms.Application.DoEvents()
        ' select Civil3d alignment object
        Dim SelectionTypes(0) As TypedValue
        SelectionTypes.SetValue(New TypedValue(DxfCode.Start, "AECC_ALIGNMENT"), 0)
        Dim SelectionFilterCurves As New SelectionFilter(SelectionTypes)
        Dim SelectionOptions As New PromptSelectionOptions
        With SelectionOptions
            .SingleOnly = True
            .MessageForAdding = vbLf & "Select alignment: "
        End With
        ' Focus moves to the drawing window so the selection prompt receives input.
        Dim doc As Document = Main.DocumentManager.MdiActiveDocument : doc.Window.Focus()
        Dim SelectionResult As PromptSelectionResult = doc.Editor.GetSelection(SelectionOptions, SelectionFilterCurves)
        ' The form may have closed while the prompt was waiting; stop before using its controls.
        If IAMCLOSING = True Then
            Return
        End If
        If SelectionResult.Status = PromptStatus.OK Then
            Using DocLocker As DocumentLock = doc.LockDocument
                Using Trans As Transaction = doc.Database.TransactionManager.StartTransaction
                    Dim Alignment As Alignment = Trans.GetObject(SelectionResult.Value(0).ObjectId, OpenMode.ForRead)
                    If cbAlign.Items.Contains(Alignment.Name) = False Then
                        cbAlign.Items.Add(Alignment.Name)
                        Dim SLG_Names As String = ""
                        ' Group names are joined with "*" in the same form ReloadAlignments uses.
                        For Each SLG_ID As ObjectId In Alignment.GetSampleLineGroupIds
                            Dim SLG As SampleLineGroup = SLG_ID.GetObject(OpenMode.ForRead)
                            SLG_Names &= If(SLG_Names.Equals(""), "", "*") + SLG.Name
                        Next
                        If SLG_Names.Equals("") Then SLG_Names = "<none>"
                        AlignmentSLGroupNames.Add(Alignment.Name, SLG_Names)

                    End If
                    ' Selecting the row refills cbGroups and then the surface list through the
                    ' SelectedIndexChanged handlers.
                    cbAlign.SelectedIndex = cbAlign.FindStringExact(Alignment.Name)
                    Trans.Dispose()
                End Using 'transaction
            End Using 'Document locker
        End If
        ' re-enable the form buttons

        gbAlignment.Enabled = True
        gbName.Enabled = True
        gbSelect.Enabled = True
        Opacity = 1
        System.Windows.Forms.Application.DoEvents()
        Busy = False
    End Sub

    Private Sub CreateXSsurfaces_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Read by handlers that were waiting on the editor when the form began to close.
        IAMCLOSING = True
    End Sub

    ''' <summary>
    ''' Resets the name fields to an empty prefix and the default suffix, then reloads with
    ''' ProcessingDone false, so the first alignment and group are chosen and eligible surfaces
    ''' start ticked.
    ''' </summary>
    Private Sub CreateXSsurfaces_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'initial setting of the prefix and suffix -Section Based is empty
        txtPrefix.Text = ""
        txtSuffix.Text = "-Section Based"
        ProcessingDone = False
        ReloadAlignments()

    End Sub

    ''' <summary>
    ''' Rebuilds the alignment list and both lookup dictionaries from the drawing, under a document
    ''' lock and one transaction.
    ''' </summary>
    Private Sub ReloadAlignments()
        ' Only a post-run reload keeps the current choice so it can be restored below.
        If ProcessingDone = True Then
            LastAlignment = cbAlign.Text
            LastGroup = cbGroups.Text
        End If
        cbAlign.Items.Clear()
        AlignmentSLGroupNames.Clear()
        AlignmentSLGroupSurfaceSourceSectionStyles.Clear()
        Alignments_Ids.Clear()
        Alignments_Names.Clear()

        Using DocLocker As DocumentLock = Main.DocumentManager.MdiActiveDocument.LockDocument
            Dim vDoc As CivilDocument = CivilApplication.ActiveDocument
            Using vTransaction As Transaction = Main.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                For Each vEntity As ObjectId In vDoc.GetAlignmentIds()
                    ' Each alignment is read in its own Try. A failure skips the rest of that
                    ' alignment, but ids, names or style keys added before the failure remain.
                    Try
                        Dim vDBOAlignment As Alignment = vEntity.GetObject(OpenMode.ForRead)
                        Alignments_Ids.Add(vEntity)
                        Alignments_Names.Add(vDBOAlignment.Name)
                        Dim SLG_Names As String = ""
                        For Each SLG_ID As ObjectId In vDBOAlignment.GetSampleLineGroupIds
                            Dim SLG As SampleLineGroup = SLG_ID.GetObject(OpenMode.ForRead)
                            SLG_Names &= If(SLG_Names.Equals(""), "", "*") + SLG.Name
                            ' Only sampled TIN surface sources are recorded. For example, the key
                            ' "CL.Group1.EG" stores the section style used by surface EG in group
                            ' Group1 of alignment CL.
                            For Each SSource As SectionSource In SLG.GetSectionSources
                                If SSource.SourceType = SectionSourceType.TinSurface Then
                                    If SSource.IsSampled = True Then 'only sampled sources for now
                                        Dim SectionStyle As SectionStyle = SSource.StyleId.GetObject(OpenMode.ForRead)
                                        Dim TinSurface As TinSurface = SSource.SourceId.GetObject(OpenMode.ForRead)
                                        ' Dictionary.Add throws on a repeated key, and the Catch
                                        ' below then skips the rest of this alignment.
                                        AlignmentSLGroupSurfaceSourceSectionStyles.Add(vDBOAlignment.Name & "." & SLG.Name & "." & TinSurface.Name, SectionStyle.Name)
                                    End If
                                End If
                            Next
                            SLG.Dispose()
                        Next
                        cbAlign.Items.Add(vDBOAlignment.Name)
                        If SLG_Names.Equals("") Then SLG_Names = "<none>"
                        AlignmentSLGroupNames.Add(vDBOAlignment.Name, SLG_Names)
                        vDBOAlignment.Dispose()
                    Catch
                    End Try
                Next
                vTransaction.Dispose()
            End Using 'transaction
        End Using 'Document locker
        ' Setting SelectedIndex from -1 raises cbAlign_SelectedIndexChanged, which carries the
        ' reload on to groups and surfaces. The first alignment is used when the remembered one is
        ' gone.
        If cbAlign.Items.Count > 0 Then
            If ProcessingDone = True Then
                If cbAlign.Items.Contains(LastAlignment) Then
                    cbAlign.SelectedIndex = cbAlign.Items.IndexOf(LastAlignment)
                End If
            End If
            If cbAlign.SelectedIndex = -1 Then cbAlign.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the surface list for the current alignment and group, together with the style combo
    ''' and the style submenus. EligibleSurfacesCheckState decides whether usable surfaces start
    ''' ticked: Checked on a normal load, Unchecked after a run.
    ''' </summary>
    Private Sub ReloadSurfaces(ByVal EligibleSurfacesCheckState As CheckState)
        Dim Use As Boolean
        ' Collects the names of surface styles that look like hidden styles, joined with "*"; the
        ' first one becomes the preselected style for new surfaces.
        Dim CurrentDefaultSurfaceStyle As String = ""

        ' re-list surfaces in listbox
        Dim SurfaceStyles As New List(Of String)
        Dim SectionStyles As New List(Of String)

        clbSurfaces.Items.Clear()

        Surfaces_Tin.Clear()
        Surfaces_TinNew.Clear()

        Surfaces_TinNames.Clear()
        Surfaces_TinStyles.Clear()
        Surfaces_TinNewNames.Clear()

        Surfaces_SectionStyles.Clear()
        Surfaces_TinSectionStyleIds.Clear()

        Surfaces_Dun.Clear()
        Surfaces_DunNames.Clear()

        Surfaces_Sxb.Clear()
        Surfaces_SxbNames.Clear()
        Surfaces_SxbOriginalNames.Clear()

        Using DocLocker As DocumentLock = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.LockDocument
            Dim vDoc As CivilDocument = CivilApplication.ActiveDocument
            Using Trans As Transaction = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                Dim SurfaceSettings As SettingsSurface = vDoc.Settings.GetSettings(Of SettingsSurface)()
                DefaultSurfaceStyle = SurfaceSettings.Styles.Surface.Value
                Dim SectionSettings As SettingsSection = vDoc.Settings.GetSettings(Of SettingsSection)()
                DefaultSectionStyle = SectionSettings.Styles.Section.Value
                For Each TempObjectId As ObjectId In vDoc.Styles.SurfaceStyles
                    Try
                        Dim TempObject As SurfaceStyle = TempObjectId.GetObject(OpenMode.ForRead)
                        SurfaceStyles.Add(TempObject.Name)
                        ' A name qualifies if it contains "no display", "off", "no_display" or
                        ' "nodisplay" in any case; for example, "Contours Off" counts.
                        If TempObject.Name.ToLower.Contains("no display") Or TempObject.Name.ToLower.Contains("off") Or TempObject.Name.ToLower.Contains("no_display") Or TempObject.Name.ToLower.Contains("nodisplay") Then
                            CurrentDefaultSurfaceStyle &= If(CurrentDefaultSurfaceStyle.Equals(""), "", "*") + TempObject.Name
                        End If
                        TempObject.Dispose()
                    Catch
                    End Try
                Next
                For Each TempObjectId As ObjectId In vDoc.Styles.SectionStyles
                    Try
                        Dim TempObject As SectionStyle = TempObjectId.GetObject(OpenMode.ForRead)
                        SectionStyles.Add(TempObject.Name)
                        TempObject.Dispose()
                    Catch
                    End Try
                Next
                ' First pass: a TIN surface is section based when its description matches the
                ' pattern or its name contains "-section based" in any case. The name of its
                ' source surface is worked out at the same time.
                For Each TempObjectId As ObjectId In vDoc.GetSurfaceIds
                    Try
                        Dim TempObject As Autodesk.Civil.DatabaseServices.Surface = TempObjectId.GetObject(OpenMode.ForRead)
                        If TypeOf TempObject Is TinSurface And (TempObject.Description.ToLower Like SectionBasedDescription.ToLower Or TempObject.Name.ToLower.Contains("-section based")) Then
                            Surfaces_Sxb.Add(TempObjectId)
                            Surfaces_SxbNames.Add(TempObject.Name)
                            Surfaces_SxbOriginalNames.Add(GetOriginalNameFromDescription(TempObject.Description, TempObject.Name))
                        End If
                        TempObject.Dispose()
                    Catch
                    End Try
                Next
                ' Second pass over the other TIN surfaces. The source of a section based surface
                ' is listed unticked as already processed, but only when that section based
                ' surface is sampled by the current group. Any other surface is listed only when
                ' it is itself a sampled source of the current group, and it then gets one entry
                ' in every index-aligned list.
                For Each TempObjectId As ObjectId In vDoc.GetSurfaceIds
                    Try
                        Dim TempObject As Autodesk.Civil.DatabaseServices.Surface = TempObjectId.GetObject(OpenMode.ForRead)
                        If TypeOf TempObject Is TinSurface Then
                            If Surfaces_SxbNames.Contains(TempObject.Name) = False Then ' must not be a dependent "-Section Based" surface
                                If Surfaces_SxbOriginalNames.Contains(TempObject.Name) Then
                                    ' IndexOf takes the first section based surface made from this
                                    ' name when there are several.
                                    Dim Name As String = cbAlign.Text & "." & cbGroups.Text & "." & Surfaces_SxbNames(Surfaces_SxbOriginalNames.IndexOf(TempObject.Name))
                                    If AlignmentSLGroupSurfaceSourceSectionStyles.ContainsKey(Name) Then
                                        clbSurfaces.Items.Add(TempObject.Name & GetSurfaceStatusLabel(True, TempObject.IsReferenceObject, TempObject.IsReferenceStale, Not TempObject.IsReferenceValid), False)
                                        Surfaces_Dun.Add(TempObjectId)
                                        Surfaces_DunNames.Add(TempObject.Name)
                                    End If
                                Else ' check it's in SLG with the other TIN surfaces
                                    Dim Name As String = cbAlign.Text & "." & cbGroups.Text & "." & TempObject.Name
                                    If AlignmentSLGroupSurfaceSourceSectionStyles.ContainsKey(Name) Then
                                        ' A surface starts ticked only when the caller asked for
                                        ' ticks and the surface is either not a reference or a
                                        ' reference that is fresh and valid. A stale data
                                        ' reference therefore starts unticked, and ItemCheck keeps
                                        ' it that way.
                                        Use = CBool(If(EligibleSurfacesCheckState.Equals(CheckState.Checked), 1, 0) And
                                                    If(TempObject.IsReferenceObject.Equals(False) OrElse (TempObject.IsReferenceStale.Equals(False) AndAlso TempObject.IsReferenceValid.Equals(True)), 1, 0))
                                        clbSurfaces.Items.Add(TempObject.Name & GetSurfaceStatusLabel(False, TempObject.IsReferenceObject, TempObject.IsReferenceStale, Not TempObject.IsReferenceValid), Use)
                                        Surfaces_Tin.Add(TempObjectId)
                                        ' Null placeholders keep the lists index-aligned.
                                        Surfaces_TinNew.Add(Nothing)

                                        Surfaces_TinNames.Add(TempObject.Name)
                                        Surfaces_TinStyles.Add(TempObject.StyleName)
                                        Surfaces_SectionStyles.Add("") ' use blank here as the section style of the created surfaces may differ
                                        Surfaces_TinNewNames.Add(TempObject.Name)
                                        Surfaces_TinSectionStyleIds.Add(Nothing)
                                    End If
                                End If
                            End If
                        End If
                        TempObject.Dispose()
                    Catch
                    End Try
                Next
                Trans.Dispose()
            End Using 'transaction
        End Using 'Document locker
        cbStyle.Items.Clear()
        ' Entry 0 means "leave surface styles alone"; the sorted style names follow it.
        cbStyle.Items.Add("!! do not adjust style !!")
        SurfaceStyles.Sort()
        ' Context menu entries 2 and 3 hold the surface style and section style submenus, whose
        ' items are rebuilt with click handlers on every reload.
        Dim mnuSurfaceStyle As ToolStripMenuItem = CType(Me.cmsSurfaces.Items(2), ToolStripMenuItem)
        mnuSurfaceStyle.DropDownItems.Clear()
        SurfaceStyles_DropDownMenuItems.Clear()
        For Each Entry As String In SurfaceStyles
            cbStyle.Items.Add(Entry)
            SurfaceStyles_DropDownMenuItems.Add(CType(mnuSurfaceStyle.DropDownItems.Add(Entry, Nothing, AddressOf tmsChooseSurfaceStyle_Click), ToolStripMenuItem))
        Next
        SectionStyles.Sort()
        Dim mnuSectionStyle As ToolStripMenuItem = CType(Me.cmsSurfaces.Items(3), ToolStripMenuItem)
        mnuSectionStyle.DropDownItems.Clear()
        SectionStyles_DropDownMenuItems.Clear()
        For Each Entry As String In SectionStyles
            SectionStyles_DropDownMenuItems.Add(CType(mnuSectionStyle.DropDownItems.Add(Entry, Nothing, AddressOf tmsChooseSectionStyle_Click), ToolStripMenuItem))
        Next
        ' Selects the first hidden-looking style in drawing order (not sorted order), otherwise
        ' entry 0; FindStringExact ignores case.
        If cbStyle.Items.Count > 0 Then
            If CurrentDefaultSurfaceStyle.Equals("") Then
                cbStyle.SelectedIndex = 0
            Else
                cbStyle.SelectedIndex = cbStyle.FindStringExact(Split(CurrentDefaultSurfaceStyle, "*")(0))
            End If
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks that there is something to process, locks the form, runs CreateSurfacesCOM, unlocks
    ''' the form, and reloads with ProcessingDone true so the same alignment and group return with
    ''' nothing ticked.
    ''' </summary>
    Private Sub btnCreateSurfaces_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateSurfaces.Click
        Dim ErrorMessage As String
        ' Stops with a message if any list is empty or no surface is ticked.
        If cbAlign.Items.Count < 1 Or cbGroups.Items.Count < 1 Or clbSurfaces.Items.Count < 1 Or clbSurfaces.CheckedItems.Count < 1 Then
            ErrorMessage = "Cannot continue, this operation requires at least one selected TIN surface, one alignment and one sample line group."
            Main.ShowMessageOkError(ErrorMessage, Nothing)
            Return
        End If

        ' The static flag stops a queued click from starting a second run while this one is
        ' working.
        Static Busy As Boolean = False
        If Busy = True Then
            Return
        End If
        Busy = True
        ' Disable the form buttons and allow other processing
        gbAlignment.Enabled = False
        gbName.Enabled = False
        gbSelect.Enabled = False
        gbStyle.Enabled = False
        btnRefresh.Enabled = False
        btnClose.Enabled = False
        btnCreateSurfaces.Enabled = False
        Opacity = 0.85
        ' Repaints the disabled form before the long call.
        Me.Refresh()
        If IAMCLOSING = True Then
            Return
        End If

        'Process 
        SetWaitDisplay(True, "initializing operation")

        CreateSurfacesCOM()

        SetWaitDisplay(True, "reloading surfaces")

        ' re-enable the form buttons
        gbAlignment.Enabled = True
        gbName.Enabled = True
        gbSelect.Enabled = True
        gbStyle.Enabled = True
        btnRefresh.Enabled = True
        btnClose.Enabled = True
        btnCreateSurfaces.Enabled = True
        Opacity = 1
        Me.Refresh()

        Busy = False

        ' refresh form lists
        ProcessingDone = True
        ReloadAlignments()

        ProcessingDone = False

        SetWaitDisplay(False, "...")
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ' Behaves like reopening the form: prefix and suffix return to their defaults, and the
        ' lists reload with eligible surfaces ticked.
        CreateXSsurfaces_Load(sender, e)
    End Sub

    ''' <summary>
    ''' Handles both name boxes and swallows any typed character from the list. This includes "*",
    ''' the group separator, and "=", "&lt;" and "&gt;", which the section based description format
    ''' uses. Pasted text does not pass through KeyPress.
    ''' </summary>
    Private Sub txtPrefix_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPrefix.KeyPress, txtSuffix.KeyPress
        Dim InvalidCharacters As String = "<>/\"":;=|,*?`"
        If InvalidCharacters.Contains(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtPrefix_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPrefix.Validating
        ' Removes leading spaces from the prefix and trailing spaces from the suffix; inner spaces
        ' stay.
        txtPrefix.Text = LTrim(txtPrefix.Text)
    End Sub

    Private Sub txtSuffix_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSuffix.Validating
        txtSuffix.Text = RTrim(txtSuffix.Text)
    End Sub

    Private Sub cbAlign_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAlign.SelectedIndexChanged
        ' Fills cbGroups from the "*"-joined names stored for this alignment. Setting
        ' SelectedIndex from -1 raises cbGroups_SelectedIndexChanged, which reloads the surfaces.
        Dim SLG_Names As String = AlignmentSLGroupNames(cbAlign.SelectedItem.ToString)
        cbGroups.Items.Clear()
        cbGroups.Items.AddRange(Split(SLG_Names, "*"))
        If ProcessingDone = True Then
            If cbGroups.Items.Contains(LastGroup) Then
                cbGroups.SelectedIndex = cbGroups.Items.IndexOf(LastGroup)
            End If
        End If
        If cbGroups.SelectedIndex = -1 Then cbGroups.SelectedIndex = 0
    End Sub

    Private Sub cbGroups_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbGroups.SelectedIndexChanged
        ' After a run, eligible surfaces start unticked; otherwise they start ticked.
        If ProcessingDone = True Then
            ReloadSurfaces(CheckState.Unchecked)
        Else
            ReloadSurfaces(CheckState.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Stores the clicked surface style name for the row chosen in clbSurfaces_MouseDown. The row
    ''' text is used as the surface name; only rows without a status suffix can be ticked, and the
    ''' menu is shown only for ticked rows.
    ''' </summary>
    Private Sub tmsChooseSurfaceStyle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim SelectedStyle As String
        If SelectedIndexOfSurfaces >= 0 Then
            If SelectedIndexOfSurfaces < clbSurfaces.Items.Count Then
                Dim SelectedSurface As String = clbSurfaces.Items.Item(SelectedIndexOfSurfaces).ToString
                ' update the change of style
                SelectedStyle = CType(sender, ToolStripMenuItem).Text
                Surfaces_TinStyles.Item(Surfaces_TinNames.IndexOf(SelectedSurface)) = SelectedStyle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same for the section style. A non-empty value overrides the style that CreateSurfacesCOM
    ''' would otherwise take from the group or the drawing default.
    ''' </summary>
    Private Sub tmsChooseSectionStyle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim SelectedStyle As String
        If SelectedIndexOfSurfaces >= 0 Then
            If SelectedIndexOfSurfaces < clbSurfaces.Items.Count Then
                Dim SelectedSurface As String = clbSurfaces.Items.Item(SelectedIndexOfSurfaces).ToString
                ' update the change of style
                SelectedStyle = CType(sender, ToolStripMenuItem).Text
                Surfaces_SectionStyles.Item(Surfaces_TinNames.IndexOf(SelectedSurface)) = SelectedStyle
            End If
        End If
    End Sub

    Private Sub tmsClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmsClear.Click
        ' SetItemChecked raises ItemCheck for each row, so rows with a status suffix keep their
        ' state.
        For I = 0 To clbSurfaces.Items.Count - 1
            clbSurfaces.SetItemChecked(I, False)
        Next
    End Sub

    Private Sub tmsSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmsSelect.Click
        ' Rows with a status suffix stay unticked because ItemCheck reverts them.
        For I = 0 To clbSurfaces.Items.Count - 1
            clbSurfaces.SetItemChecked(I, True)
        Next
    End Sub

    ''' <summary>
    ''' Records the row under the pointer. On a right press it also selects that row, and shows the
    ''' two style submenus only when the row is ticked; otherwise it hides them.
    ''' </summary>
    Private Sub clbSurfaces_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles clbSurfaces.MouseDown
        SelectedIndexOfSurfaces = clbSurfaces.IndexFromPoint(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            clbSurfaces.SelectedIndex = SelectedIndexOfSurfaces
            If SelectedIndexOfSurfaces >= 0 Then
                If SelectedIndexOfSurfaces < clbSurfaces.Items.Count Then
                    If clbSurfaces.GetItemChecked(SelectedIndexOfSurfaces) = True Then
                        cmsSurfaces.Items.Item(2).Visible = True
                        cmsSurfaces.Items.Item(3).Visible = True
                        ' The row's surface style is its stored choice, or the drawing default if
                        ' the name is not in Surfaces_TinNames. The default is shown in bold and
                        ' the current choice gets a check mark.
                        Try
                            ' start of style fix
                            SelectedIndexSelectedSurfaceStyle = Surfaces_TinStyles.Item(Surfaces_TinNames.IndexOf(clbSurfaces.Items.Item(SelectedIndexOfSurfaces).ToString))
                        Catch
                            SelectedIndexSelectedSurfaceStyle = DefaultSurfaceStyle
                        Finally
                            For Each tmsi As ToolStripMenuItem In SurfaceStyles_DropDownMenuItems
                                If tmsi.Text = DefaultSurfaceStyle Then
                                    tmsi.Font = New Font(tmsi.Font.FontFamily.Name, tmsi.Font.Size, FontStyle.Bold)
                                Else
                                    tmsi.Font = New Font(tmsi.Font.FontFamily.Name, tmsi.Font.Size, FontStyle.Regular)
                                End If
                                If tmsi.Text = SelectedIndexSelectedSurfaceStyle Then
                                    tmsi.Checked = True
                                Else
                                    tmsi.Checked = False
                                End If
                            Next
                        End Try ' end of style fix
                        ' The section style is resolved the same way CreateSurfacesCOM does it:
                        ' stored choice, then this surface's existing source style in the group,
                        ' then the drawing default.
                        Try
                            SelectedIndexSelectedSectionStyle = Surfaces_SectionStyles.Item(Surfaces_TinNames.IndexOf(clbSurfaces.Items.Item(SelectedIndexOfSurfaces).ToString))
                            If SelectedIndexSelectedSectionStyle = "" Then
                                Dim TestKey As String = cbAlign.Text & "." & cbGroups.Text & "." & clbSurfaces.Items.Item(SelectedIndexOfSurfaces).ToString
                                If AlignmentSLGroupSurfaceSourceSectionStyles.ContainsKey(TestKey) Then
                                    SelectedIndexSelectedSectionStyle = AlignmentSLGroupSurfaceSourceSectionStyles(TestKey)
                                Else
                                    SelectedIndexSelectedSectionStyle = DefaultSectionStyle
                                End If
                            End If
                        Catch
                            SelectedIndexSelectedSectionStyle = DefaultSectionStyle
                        Finally
                            For Each tmsi As ToolStripMenuItem In SectionStyles_DropDownMenuItems
                                If tmsi.Text = DefaultSectionStyle Then
                                    tmsi.Font = New Font(tmsi.Font.FontFamily.Name, tmsi.Font.Size, FontStyle.Bold)
                                Else
                                    tmsi.Font = New Font(tmsi.Font.FontFamily.Name, tmsi.Font.Size, FontStyle.Regular)
                                End If
                                If tmsi.Text = SelectedIndexSelectedSectionStyle Then
                                    tmsi.Checked = True
                                Else
                                    tmsi.Checked = False
                                End If
                            Next
                        End Try
                        Return
                    End If
                End If
            End If
            cmsSurfaces.Items.Item(2).Visible = False
            cmsSurfaces.Items.Item(3).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Cancels any check change on a row whose text marks it as already processed or as a stale or
    ''' invalid reference, by writing the current value back; other rows change freely.
    ''' </summary>
    Private Sub clbSurfaces_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clbSurfaces.ItemCheck
        If Not clbSurfaces.Items.Item(e.Index).ToString.ToLower.Contains("already processed") Then
            If Not clbSurfaces.Items.Item(e.Index).ToString.ToLower.Contains("reference is stale") Then
                If Not clbSurfaces.Items.Item(e.Index).ToString.ToLower.Contains("reference is invalid") Then
                    Exit Sub
                End If
            End If
        End If
        e.NewValue = e.CurrentValue
    End Sub

    Private Sub clbSurfaces_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clbSurfaces.SelectedIndexChanged
        ' Keeps SelectedIndexOfSurfaces in step with keyboard selection as well as mouse presses.
        SelectedIndexOfSurfaces = clbSurfaces.SelectedIndex
    End Sub

#End Region

#Region "Create surfaces"

    ''' <summary>
    ''' Any exception ends the run and its message is shown to the user.
    ''' </summary>
    Private Sub CreateSurfacesCOM()
        ' Gets an editor object through Main.GetSectionSurfaceEditor and maps the selected
        ' alignment to its COM object. It then gathers the name, surface style and section style
        ' of each ticked row in list order and runs the make-section-surfaces operation.
        Try
            Dim SurfaceEditor As Editor = Main.GetSectionSurfaceEditor(CommandId.MakeSectionSurfaces)
            If SurfaceEditor Is Nothing Then
                Dim ErrorMessage As String = "Unable to create SSE object."
                Main.ShowMessageOkError(ErrorMessage, Nothing)
                Return
            End If

            Dim iDoc As Autodesk.AutoCAD.Interop.AcadDocument = SurfaceEditor.Document
            ' The alignment id comes from the position of the combo text in Alignments_Names.
            Dim AlignmentObjectID As ObjectId = Alignments_Ids(Alignments_Names.IndexOf(cbAlign.GetItemText(cbAlign.SelectedItem)))
            ' OldIdPtr is the numeric pointer form of the ObjectId that ObjectIdToObject takes to
            ' return the COM alignment.
            Dim MainAlignment As Autodesk.AECC.Interop.Land.AeccAlignment = iDoc.ObjectIdToObject(AlignmentObjectID.OldIdPtr.ToInt64())

            Dim SurfaceNames As New List(Of String)
            Dim SurfaceNewStyleNames As New List(Of String)
            Dim SurfaceSectionStyleNames As New List(Of String)

            ' Ticked rows never carry a status suffix, so their text is the surface name and can
            ' index the parallel lists.
            For Each CheckedSurface As String In clbSurfaces.CheckedItems
                Dim TempSectionSurfaceStyle As String = Surfaces_SectionStyles.Item(Surfaces_TinNames.IndexOf(CheckedSurface))
                ' Empty means no choice was made in the context menu: the section style this
                ' surface already has in the group comes first, then the drawing default.
                If TempSectionSurfaceStyle = "" Then
                    Dim TestKey As String = cbAlign.Text & "." & cbGroups.Text & "." & CheckedSurface
                    If AlignmentSLGroupSurfaceSourceSectionStyles.ContainsKey(TestKey) Then
                        TempSectionSurfaceStyle = AlignmentSLGroupSurfaceSourceSectionStyles(TestKey)
                    Else
                        TempSectionSurfaceStyle = DefaultSectionStyle
                    End If
                End If
                SurfaceSectionStyleNames.Add(TempSectionSurfaceStyle)
                SurfaceNewStyleNames.Add(Surfaces_TinStyles.Item(Surfaces_TinNames.IndexOf(CheckedSurface)))
                SurfaceNames.Add(CheckedSurface)
            Next
            Dim CreateSectionSurfacesOperation As OperationMakeSectionSurfaces = SurfaceEditor.OperationManager.CreateOperation(OperationId.MakeSectionSurfaces)
            With CreateSectionSurfacesOperation
                ' Initialize receives SetWaitDisplay as its progress callback, plus cbStyle.Text,
                ' which may be "!! do not adjust style !!". The operation runs only when
                ' Initialize returns True.
                If .Initialize(AddressOf SetWaitDisplay, MainAlignment, txtPrefix.Text, txtSuffix.Text, SurfaceNames, SurfaceNewStyleNames, SurfaceSectionStyleNames, cbStyle.Text, cbGroups.Text) Then
                    SurfaceEditor.OperationManager.PerformOperation(CreateSectionSurfacesOperation)
                End If
            End With
            ' Every surface whose name contains "-section based" in any case is rebuilt, including
            ' surfaces made by earlier runs.
            For Each surf As Autodesk.AECC.Interop.Land.AeccSurface In SurfaceEditor.Surfaces
                If surf.Name.ToLower.Contains("-section based") Then
                    surf.Rebuild()
                End If
            Next

        Catch ex As Exception
            Main.ShowMessageOkError(ex.Message, Nothing)
        End Try

    End Sub

#Region "Incomplete Code"
    Private Sub CreateSurfaces_NET_CODE_NOT_FINISHED()
        Using DocLocker As DocumentLock = Main.DocumentManager.MdiActiveDocument.LockDocument
            Dim vDoc As CivilDocument = CivilApplication.ActiveDocument
            Using Trans As Transaction = Main.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                Dim VItemOID As ObjectId

                For Each VItem As String In clbSurfaces.CheckedItems
                    Dim VItemIndexTinNames As Integer = Surfaces_TinNames.IndexOf(VItem)
                    VItemOID = Surfaces_Tin(VItemIndexTinNames)
                    Dim vDBOTempSurfaceTin As TinSurface = VItemOID.GetObject(OpenMode.ForWrite)
                    Dim ObjectIdOfSxbSurface As ObjectId = TinSurface.Create(txtPrefix.Text & vDBOTempSurfaceTin.Name & txtSuffix.Text, vDBOTempSurfaceTin.StyleId)
                    Dim vDBOTempSurface As Autodesk.Civil.DatabaseServices.Surface = ObjectIdOfSxbSurface.GetObject(OpenMode.ForWrite)
                    vDBOTempSurface.SetPropertiesFrom(vDBOTempSurfaceTin)
                    vDBOTempSurface.Layer = vDoc.Settings.DrawingSettings.ObjectLayerSettings.GetObjectLayerSetting(SettingsObjectLayerType.TinSurface).LayerName
                    vDBOTempSurface.Description = SectionBasedDescription.Replace("?*", vDBOTempSurfaceTin.Name)

                    ' update mapping of surfaces
                    Surfaces_TinNewNames(VItemIndexTinNames) = vDBOTempSurface.Name
                    Surfaces_TinNew(VItemIndexTinNames) = ObjectIdOfSxbSurface

                    If vDBOTempSurfaceTin.IsReferenceObject = False Then
                        vDBOTempSurface.BuildOptions.CopyDeletedDependentObjects = vDBOTempSurfaceTin.BuildOptions.CopyDeletedDependentObjects
                        vDBOTempSurface.BuildOptions.CrossingBreaklinesElevationOption = vDBOTempSurfaceTin.BuildOptions.CrossingBreaklinesElevationOption
                        vDBOTempSurface.BuildOptions.ExecludeMaximumElevation = vDBOTempSurfaceTin.BuildOptions.ExecludeMaximumElevation
                        vDBOTempSurface.BuildOptions.ExecludeMinimumElevation = vDBOTempSurfaceTin.BuildOptions.ExecludeMinimumElevation
                        vDBOTempSurface.BuildOptions.MaximumAngleBetweenAdjacentTinLines = vDBOTempSurfaceTin.BuildOptions.MaximumAngleBetweenAdjacentTinLines
                        vDBOTempSurface.BuildOptions.MaximumElevation = vDBOTempSurfaceTin.BuildOptions.MaximumElevation
                        vDBOTempSurface.BuildOptions.MaximumTriangleLength = vDBOTempSurfaceTin.BuildOptions.MaximumTriangleLength
                        vDBOTempSurface.BuildOptions.MinimumElevation = vDBOTempSurfaceTin.BuildOptions.MinimumElevation
                        vDBOTempSurface.BuildOptions.NeedConvertBreaklines = vDBOTempSurfaceTin.BuildOptions.NeedConvertBreaklines
                        vDBOTempSurface.BuildOptions.UseMaximumAngle = vDBOTempSurfaceTin.BuildOptions.UseMaximumAngle
                        vDBOTempSurface.BuildOptions.UseMaximumTriangleLength = vDBOTempSurfaceTin.BuildOptions.UseMaximumTriangleLength
                    End If
                    vDBOTempSurface.BuildOptions.CrossingBreaklinesElevationOption = CrossingBreaklinesElevationType.UseAverage
                    vDBOTempSurface.BuildOptions.CopyDeletedDependentObjects = True
                Next

                VItemOID = Alignments_Ids(Alignments_Names.IndexOf(cbAlign.GetItemText(cbAlign.SelectedItem)))
                Dim vDBOCivil3DAlignment As Alignment = VItemOID.GetObject(OpenMode.ForWrite)

                For Each SLG_ID As ObjectId In vDBOCivil3DAlignment.GetSampleLineGroupIds
                    Dim SLG As SampleLineGroup = SLG_ID.GetObject(OpenMode.ForWrite)
                    If SLG.Name = cbGroups.GetItemText(cbGroups.SelectedItem) Then
                        ' Load the sections of all surface sources
                        Dim SampleSourceSections As New Dictionary(Of String, ObjectIdCollection)
                        For Each vSectionSource As SectionSource In SLG.GetSectionSources
                            If vSectionSource.SourceType = SectionSourceType.TinSurface Then
                                VItemOID = vSectionSource.SourceId
                                Dim vDBOSectionSourceTinSurface As TinSurface = VItemOID.GetObject(OpenMode.ForRead)
                                If Surfaces_TinNames.Contains(vDBOSectionSourceTinSurface.Name) Then
                                    SampleSourceSections.Add(vDBOSectionSourceTinSurface.Name, vSectionSource.GetSectionIds)
                                End If
                                vDBOSectionSourceTinSurface.Dispose()
                            End If
                        Next

                        For Each vSampleLineId As ObjectId In SLG.GetSampleLineIds
                            Dim vDBOSampleLine As SampleLine = vSampleLineId.GetObject(OpenMode.ForWrite)
                            For Each VItem As String In clbSurfaces.CheckedItems
                                Dim VItemIndexTinNames As Integer = Surfaces_TinNames.IndexOf(VItem)
                                VItemOID = Surfaces_Tin(VItemIndexTinNames)
                                Dim vDBOSourceTinSurface As TinSurface = VItemOID.GetObject(OpenMode.ForWrite)
                                VItemOID = Surfaces_TinNew(VItemIndexTinNames)
                                Dim vDBOTargetTinSurface As TinSurface = VItemOID.GetObject(OpenMode.ForWrite)
                                Make_PolylinesAndBreaklines(Trans, vDBOSourceTinSurface, vDBOTargetTinSurface, Surfaces_TinNewNames(VItemIndexTinNames), vDBOSampleLine)
                            Next
                        Next

                        'erase xsections and update mapping if needed
                        For Each Entry As KeyValuePair(Of String, ObjectIdCollection) In SampleSourceSections
                            Dim VItemIndexTinNames As Integer = Surfaces_TinNames.IndexOf(Entry.Key)
                            For Each vSectionId As ObjectId In Entry.Value
                                Dim vDBOSection As Autodesk.Civil.DatabaseServices.Section = vSectionId.GetObject(OpenMode.ForWrite)
                                If Surfaces_TinSectionStyleIds(VItemIndexTinNames) = Nothing Then Surfaces_TinSectionStyleIds(VItemIndexTinNames) = vDBOSection.StyleId
                                vDBOSection.Erase()
                                vDBOSection.Dispose()
                            Next
                        Next

                        For Each vSectionSource As SectionSource In SLG.GetSectionSources
                            If vSectionSource.SourceType = SectionSourceType.TinSurface Then
                                VItemOID = vSectionSource.SourceId
                                Dim vDBOSectionSourceTinSurface As TinSurface = VItemOID.GetObject(OpenMode.ForRead)
                                Surfaces_TinNames.Contains(vDBOSectionSourceTinSurface.Name)
                            End If
                        Next

                        SLG.GetSampleLineIds()
                        Exit For
                    Else
                        SLG.Dispose()
                    End If
                Next

            End Using 'transaction
        End Using 'Document locker
    End Sub

#End Region

#Region "Make_Polylines"
    ''' <summary>
    ''' For one sample line, samples the source surface along a temporary line and draws the result
    ''' as a 3D polyline on layer LayerName. It then clears the target surface's boundaries and adds
    ''' the polyline to that surface as a standard breakline. Returns True whenever it reaches the
    ''' end; exceptions pass to the caller.
    ''' </summary>
    Private Function Make_PolylinesAndBreaklines(ByVal Trans As Transaction, ByVal TinSurface As TinSurface, ByVal NewSurface As TinSurface, ByVal LayerName As String, ByVal scanLine As SampleLine) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ScanLineXline As Line
        Dim acBlkTbl As BlockTable
        Dim acBlkTblRec As BlockTableRecord
        Dim acPoly As Polyline3d
        Dim PLOBJColl As ObjectIdCollection
        Dim sBase As SurfaceOperationAddBreakline
        ' The breakline description is the layer name plus the station with six integer and three
        ' decimal digits; station 125.5 on layer "EG" gives "EG|000125.500".
        Dim MyDescription As String = LayerName & "|" & scanLine.Station.ToString("000000.000")

        ' Vertices(0) = left handside of the sample line, Vertices(1) = at center line
        ScanLineXline = New Line(New Point3d(scanLine.Vertices(0).Location.X, scanLine.Vertices(0).Location.Y, 0), New Point3d(scanLine.Vertices(2).Location.X, scanLine.Vertices(2).Location.Y, 0))
        acBlkTbl = Trans.GetObject(HostApplicationServices.WorkingDatabase.BlockTableId, OpenMode.ForRead)
        acBlkTblRec = Trans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
        ' SampleElevations takes an entity id, so the line is added to model space and to the
        ' transaction before sampling, and erased straight after.
        acBlkTblRec.AppendEntity(ScanLineXline)
        Trans.AddNewlyCreatedDBObject(ScanLineXline, True)
        Dim QualifyingVertices As Point3dCollection = TinSurface.SampleElevations(ScanLineXline.ObjectId)
        ScanLineXline.Erase()
        ScanLineXline.Dispose()
        ' Open 3D polyline through the sampled points in the order they are returned.
        acPoly = New Polyline3d(Poly3dType.SimplePoly, QualifyingVertices, False) : acBlkTblRec.AppendEntity(acPoly) : Trans.AddNewlyCreatedDBObject(acPoly, True)
        ' The colour index and description take effect only when the layer is created here.
        acPoly.LayerId = Create_Layer(Trans, LayerName, 1, "Section Based Surface Data")
        PLOBJColl = New ObjectIdCollection
        PLOBJColl.Add(acPoly.ObjectId)
        ' Removes boundaries one at a time from the front; a failed removal ends the loop instead
        ' of retrying forever.
        Do While NewSurface.BoundariesDefinition.Count > 0
            Try
                NewSurface.BoundariesDefinition.RemoveAt(0)
            Catch
                Exit Do
            End Try
        Loop
        sBase = NewSurface.BreaklinesDefinition.AddStandardBreaklines(PLOBJColl, 1, 1000, 1000, 0)
        sBase.Description = MyDescription
        ReturnValue = True
        Return ReturnValue
    End Function
#End Region

#Region "Layers"
    ''' <summary>
    ''' Returns the id of layer LayerName and creates the layer if it is absent, as a non-plotting
    ''' layer with the given colour index and description. An empty name returns a null id. An
    ''' exception raised before the layer is added is caught and leaves the result null.
    ''' </summary>
    Function Create_Layer(ByVal Trans As Transaction, ByVal LayerName As String, ByVal LayerColor As Integer, ByVal Description As String) As ObjectId
        ' Layer_Exists fills this function's return value through its ByRef argument, so an
        ' existing layer returns at once.
        If Layer_Exists(Trans, LayerName, Create_Layer) = True Then Exit Function
        Dim currentLayerTable As LayerTable = Nothing
        Dim layerTableRecord As LayerTableRecord = Nothing
        Create_Layer = Nothing
        If LayerName = "" Then Exit Function
        Try
            currentLayerTable = Trans.GetObject(Main.DocumentManager.MdiActiveDocument.Database.LayerTableId, OpenMode.ForWrite)
            layerTableRecord = New LayerTableRecord
            layerTableRecord.Name = LayerName
            layerTableRecord.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, CShort(LayerColor))
            layerTableRecord.IsPlottable = False
            ' Add returns the new id; the record must also be registered with the transaction so
            ' it is committed along with it.
            Create_Layer = currentLayerTable.Add(layerTableRecord)
            layerTableRecord.Description = Description
            Trans.AddNewlyCreatedDBObject(layerTableRecord, True)
        Catch ex As Exception
            If ex.Message = "eDuplicateRecordName" Then
            End If
        Finally
            If layerTableRecord IsNot Nothing Then layerTableRecord.Dispose()
            If currentLayerTable IsNot Nothing Then currentLayerTable.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns True and the layer's id when LayerName is in the drawing's layer table, otherwise
    ''' False and a null id. An empty name returns False without reading the table.
    ''' </summary>
    Function Layer_Exists(ByVal Trans As Transaction, ByVal LayerName As String, ByRef LayerId As ObjectId) As Boolean
        ' tests if a layer name already exists in the Autocad drawing database

        Dim currentLayerTable As LayerTable = Nothing
        LayerId = Nothing
        Layer_Exists = False
        If LayerName = "" Then Exit Function
        Try
            currentLayerTable = Trans.GetObject(Main.DocumentManager.MdiActiveDocument.Database.LayerTableId, OpenMode.ForRead)
            If currentLayerTable.Has(LayerName) = True Then
                Layer_Exists = True
                LayerId = currentLayerTable(LayerName)
            Else
                LayerId = Nothing
            End If
        Finally
            If currentLayerTable IsNot Nothing Then currentLayerTable.Dispose()
        End Try
    End Function
#End Region

#End Region

    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        ' Shows the about dialog modally over this form.
        Dim About As New FormAbout()
        About.ShowDialog(Me)
    End Sub
End Class
