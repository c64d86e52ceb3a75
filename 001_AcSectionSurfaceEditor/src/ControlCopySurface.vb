' Hosts the Copy page of the section surface editor. The user picks a source and a destination TIN
' surface, a vertical offset, optional left and right horizontal limits (each given as a distance
' or as a survey figure) and a station range. ButtonCopy_Click then hands all of these to a
' CopySurfaceOffset operation run by the parent editor's operation manager. Every change of an
' input ends in ValidateOffsets, which first calls UpdateData to pull the control values into the
' m_ fields and then checks figure offsets against each sample line in the range. Load must run
' first, because it binds m_parent, m_ssi and the sample lines that every other method reads.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AECC.Interop.Land
Imports System.Math
Imports Autodesk.Civil.DatabaseServices
Imports Utils = Autodesk.AutoCAD.Internal.Utils

''' <summary>
''' A user control placed on a FormEditSectionSurfaces; its ParentForm supplies the editor, the
''' surface lists and the combo box helpers used throughout.
''' </summary>
Public Class ControlCopySurface

    ''' <summary>
    ''' Set in Load from ParentForm. Only LoadComboBoxEndStation and EnableChildren check it for
    ''' Nothing; the other members dereference it directly, so they must not run before Load.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    Dim m_formNewSurface As FormNewSurface = Nothing
    ''' <summary>
    ''' Both are handed, together with the station option and the end-station box, to the parent's
    ''' LoadComboBoxEndStation each time that list is reloaded.
    ''' </summary>
    Dim m_currStationIsLastOne As Boolean = False
    Dim m_currEndStationIndex As Integer = -1

    ''' <summary>
    ''' Current section surface info from the parent's section manager, captured once in Load; it
    ''' supplies the alignment, the sample line group, the current sample line and the station
    ''' indices.
    ''' </summary>
    Dim m_ssi As SectionSurfaceInfo = Nothing
    Dim m_allSurfaces As AeccSurfaces

    ' Vertical Offsets
    Dim m_dVO As Double = 0
    Dim m_bVOCloseEnds As Boolean = False
    Dim m_bHO As Boolean = False
    Dim m_dHO_Left As Double = 0
    Dim m_dHO_Right As Double = 0
    ''' <summary>
    ''' Copies of the left and right offsets pulled 0.001 (m_dV_H) toward zero by UpdateData: -5
    ''' becomes -4.999 and 10 becomes 9.999, while 0 becomes -0.001 because only negative values are
    ''' raised.
    ''' </summary>
    Dim m_dHO_L As Double = 0
    Dim m_dHO_R As Double = 0
    Dim m_iDistPrec As Integer = 0
    Dim m_svFig_L As SurveyFigure
    Dim m_sFig_L_Name As String = ""
    Dim m_svFig_R As SurveyFigure
    Dim m_sFig_R_Name As String = ""
    ''' <summary>
    ''' Size of the nudge applied to m_dHO_L and m_dHO_R; it is also passed to the operation as
    ''' H_Adjust.
    ''' </summary>
    Dim m_dV_H As Double = 0.001


    ''' <summary>
    ''' Station range and matching sample line indices, filled by UpdateData from m_optSta; the
    ''' indices bound every loop over m_sampleLines in ValidateOffsets and GetFigureStaOffsets.
    ''' </summary>
    Dim m_dStaStart As Double = 0
    Dim m_dStaEnd As Double = 0
    Dim m_iStartIndex As Integer = 0
    Dim m_iEndIndex As Integer = 0
    Dim m_surfaceStyle As AeccSurfaceStyle = Nothing
    Dim m_sectionStyle As AeccSectionStyle = Nothing
    Dim m_destinationSurface As AeccTinSurface = Nothing
    Dim m_sourceSurface As AeccTinSurface = Nothing
    ''' <summary>
    ''' Which stations the copy covers; set by EnableStationRange from the option box text and read
    ''' by UpdateData.
    ''' </summary>
    Dim m_optSta As ApplyOption.Style = ApplyOption.Style.AllStations

    ''' <summary>
    ''' True when that side's limit is a typed distance, False when it comes from a picked survey
    ''' figure; refreshed from the option boxes by EnableHorizOffsetOptions and UpdateData.
    ''' </summary>
    Dim m_bIsLeftOffsetByDist As Boolean = True
    Dim m_bIsRightOffsetByDist As Boolean = True
    Dim m_align As AeccAlignment = Nothing
    Dim m_sampleLineGroup As AeccSampleLineGroup = Nothing
    Dim m_sampleLines As AeccSampleLines = Nothing

    ''' <summary>
    ''' Result of the last ValidateOffsets run. GetFigureStaOffsets can also clear it, and
    ''' ButtonCopy_Click checks it both before and after building the figure offset tables.
    ''' </summary>
    Dim m_bValidOffsets As Boolean = False
    ''' <summary>
    ''' Never assigned, so every IntersectWith call in this class receives the enum's default zero
    ''' value.
    ''' </summary>
    Dim m_intersectType As Intersect = Nothing
    ''' <summary>
    ''' Per-station figure offsets keyed by the alignment's station string. GetFigureStaOffsets
    ''' rebuilds them just before a copy, and they are empty when the matching figure is Nothing.
    ''' </summary>
    Dim m_dStaOffsets_Left As New Dictionary(Of String, Double)
    Dim m_dStaOffsets_Right As New Dictionary(Of String, Double)

    Private Sub ControlCopySurface_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Skipped in the designer, where ParentForm and the editor do not exist.
        If Me.DesignMode Then
            Return
        End If

        ' Must come first, since every later step reaches the editor through m_parent.
        m_parent = Me.ParentForm
        m_formNewSurface = New FormNewSurface(m_parent)

        ' Captured once here; its sample line group and sample lines are read again at the top of
        ' each ValidateOffsets call.
        m_ssi = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo()
        m_allSurfaces = m_parent.Editor.Surfaces

        m_align = m_ssi.Alignment
        m_sampleLineGroup = m_ssi.SampleLineGroup
        m_sampleLines = m_sampleLineGroup.SampleLines

        ' Fills both surface boxes, passing their present selections. LoadComboBoxEndStation then
        ' runs with m_optSta still at its AllStations default.
        m_parent.LoadSurfaceComboBoxes(New ComboBox() {ComboBoxSourceSurface, ComboBoxDestinationSurface}, _
            New Integer() {ComboBoxSourceSurface.SelectedIndex, ComboBoxDestinationSurface.SelectedIndex})
        LoadComboBoxEndStation()

        ' Setting the index raises m_cbStaOptions_SelectedIndexChanged when the index actually
        ' changes, and that handler also calls ValidateOffsets. The direct EnableStationRange call
        ' keeps m_optSta in step with the selected text either way.
        m_cbStaOptions.SelectedIndex = 2
        EnableStationRange()

        ' Precision of the drawing's distance settings; every value written back into an offset
        ' text box is rounded to it.
        m_iDistPrec = m_parent.Editor.CivilDocument.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Precision.Value

        ' Writing the text raises m_txtVO_TextChanged; with the value 0, that handler disables the
        ' close-ends box and enables ButtonCopy.
        m_txtVO.Text = Math.Round(m_dVO, m_iDistPrec).ToString
        m_chkVOCloseEnds.Checked = False
        m_chkHO.Checked = False
        m_txtHO_Left.Text = Math.Round(m_dHO_Left, m_iDistPrec).ToString
        m_txtHO_Right.Text = Math.Round(m_dHO_Right, m_iDistPrec).ToString

        m_txtLeftFeature.Text = ""
        m_txtRightFeature.Text = ""

        ' Choosing the first entry raises each box's SelectedIndexChanged handler when the index
        ' changes, which runs EnableHorizOffsetOptions and ValidateOffsets.
        m_cbHO_Options_Left.SelectedIndex = 0
        m_cbHO_Options_Right.SelectedIndex = 0
        ' Runs with the box unchecked, so all horizontal offset controls start out disabled.
        EnableHorizOffsetControls(m_chkHO.Checked)

        ' Reloads the surface boxes with the default selections, replacing the ones kept above.
        InitializeChildren()

    End Sub

    ''' <summary>
    ''' Maps the option box text to m_optSta and enables the end-station box only for the
    ''' end-station option. Text that matches none of the three strings leaves m_optSta and the
    ''' controls unchanged.
    ''' </summary>
    Private Sub EnableStationRange()
        If m_cbStaOptions.SelectedItem.ToString = "To current station only" Then
            m_cbStations.Enabled = False
            m_lblEndStation.Enabled = False
            m_optSta = ApplyOption.Style.CurrentStation
        ElseIf m_cbStaOptions.SelectedItem.ToString = "From current station to specified end station" Then
            m_cbStations.Enabled = True
            m_lblEndStation.Enabled = True
            m_optSta = ApplyOption.Style.EndStation
        ElseIf m_cbStaOptions.SelectedItem.ToString = "To all stations" Then
            m_cbStations.Enabled = False
            m_lblEndStation.Enabled = False
            m_optSta = ApplyOption.Style.AllStations
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the parent, which fills m_cbStations for the current m_optSta; the Nothing
    ''' check makes a call before Load do nothing.
    ''' </summary>
    Friend Sub LoadComboBoxEndStation()
        If m_parent IsNot Nothing Then
            m_parent.LoadComboBoxEndStation(m_optSta, m_cbStations, m_currStationIsLastOne, _
                                  m_currEndStationIndex)
        End If
    End Sub

    ''' <summary>
    ''' Enables either the distance controls or the figure controls on each side according to its
    ''' option box, then settles ButtonCopy. The button checks run in sequence, and a later one
    ''' overwrites an earlier one. For example, both sides by distance with -5 and 10 enables the
    ''' button, but the final check disables it again if m_bValidOffsets is False. A side with no
    ''' selected option keeps its previous flag.
    ''' </summary>
    Private Sub EnableHorizOffsetOptions()


        If m_cbHO_Options_Left.SelectedIndex >= 0 Then
            If m_cbHO_Options_Left.SelectedItem.ToString = "By distance" Then
                m_bIsLeftOffsetByDist = True
                m_lblHO_Left.Enabled = True
                m_txtHO_Left.Enabled = True
                m_btnHO_Left.Enabled = True
                m_lblLeftFeature.Enabled = False
                m_txtLeftFeature.Enabled = False
                m_btnLeftFeature.Enabled = False
            Else
                m_bIsLeftOffsetByDist = False
                m_lblHO_Left.Enabled = False
                m_txtHO_Left.Enabled = False
                m_btnHO_Left.Enabled = False
                m_lblLeftFeature.Enabled = True
                m_txtLeftFeature.Enabled = True
                m_btnLeftFeature.Enabled = True
            End If
        End If

        If m_cbHO_Options_Right.SelectedIndex >= 0 Then
            If m_cbHO_Options_Right.SelectedItem.ToString = "By distance" Then
                m_bIsRightOffsetByDist = True
                m_lblHO_Right.Enabled = True
                m_txtHO_Right.Enabled = True
                m_btnHO_Right.Enabled = True
                m_lblRightFeature.Enabled = False
                m_txtRightFeature.Enabled = False
                m_btnRightFeature.Enabled = False
            Else
                m_bIsRightOffsetByDist = False
                m_lblHO_Right.Enabled = False
                m_txtHO_Right.Enabled = False
                m_btnHO_Right.Enabled = False
                m_lblRightFeature.Enabled = True
                m_txtRightFeature.Enabled = True
                m_btnRightFeature.Enabled = True
            End If
        End If

        ' Equal left and right distances disable the button, the same rule ValidateOffsets reports
        ' with a message.
        If (m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist And m_dHO_Left = m_dHO_Right) Then
            ButtonCopy.Enabled = False
        ElseIf (m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist And m_dHO_Left <> m_dHO_Right) Then
            ButtonCopy.Enabled = True
        End If
        ' A side set to use a figure with none picked disables the button; a picked figure paired
        ' with a distance on the other side enables it again.
        If m_svFig_L Is Nothing And Not m_bIsLeftOffsetByDist Then
            ButtonCopy.Enabled = False
        ElseIf (m_svFig_L IsNot Nothing And Not m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist) Then
            ButtonCopy.Enabled = True
        End If
        If m_svFig_R Is Nothing And Not m_bIsRightOffsetByDist Then
            ButtonCopy.Enabled = False
        ElseIf (m_svFig_R IsNot Nothing And Not m_bIsRightOffsetByDist And m_bIsLeftOffsetByDist) Then
            ButtonCopy.Enabled = True
        End If

        ' Placed last, so a failed validation overrides every check above.
        If Not m_bValidOffsets Then
            ButtonCopy.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Turns the whole horizontal offset group on or off. When enabling, everything is switched on
    ''' first; EnableHorizOffsetOptions then disables the unchosen half of each side and recomputes
    ''' ButtonCopy. When disabling, ButtonCopy is left as it was.
    ''' </summary>
    Private Sub EnableHorizOffsetControls(ByVal bEnable As Boolean)

        If bEnable Then
            m_lblHO_Options_Left.Enabled = True
            m_cbHO_Options_Left.Enabled = True
            m_lblHO_Options_Right.Enabled = True
            m_cbHO_Options_Right.Enabled = True
            m_txtHO_Left.Enabled = True
            m_lblHO_Left.Enabled = True
            m_btnHO_Left.Enabled = True
            m_lblHO_Right.Enabled = True
            m_txtHO_Right.Enabled = True
            m_btnHO_Right.Enabled = True

            m_lblLeftFeature.Enabled = True
            m_txtLeftFeature.Enabled = True
            m_btnLeftFeature.Enabled = True
            m_lblRightFeature.Enabled = True
            m_txtRightFeature.Enabled = True
            m_btnRightFeature.Enabled = True

            EnableHorizOffsetOptions()
        Else
            m_lblHO_Options_Left.Enabled = False
            m_cbHO_Options_Left.Enabled = False
            m_lblHO_Options_Right.Enabled = False
            m_cbHO_Options_Right.Enabled = False
            m_lblHO_Left.Enabled = False
            m_txtHO_Left.Enabled = False
            m_btnHO_Left.Enabled = False
            m_lblHO_Right.Enabled = False
            m_txtHO_Right.Enabled = False
            m_btnHO_Right.Enabled = False

            m_lblLeftFeature.Enabled = False
            m_txtLeftFeature.Enabled = False
            m_btnLeftFeature.Enabled = False
            m_lblRightFeature.Enabled = False
            m_txtRightFeature.Enabled = False
            m_btnRightFeature.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Copies every control value into the m_ fields read by ValidateOffsets, GetFigureStaOffsets
    ''' and ButtonCopy_Click, and derives the station range and styles. A text that fails to
    ''' convert, or any other exception, silently aborts the rest. Fields after that point then keep
    ''' the values from the previous call.
    ''' </summary>
    Private Sub UpdateData()
        Try
            m_sFig_L_Name = m_txtLeftFeature.Text
            m_sFig_R_Name = m_txtRightFeature.Text

            m_dVO = Convert.ToDouble(m_txtVO.Text)
            m_bVOCloseEnds = m_chkVOCloseEnds.Checked
            m_bHO = m_chkHO.Checked
            m_dHO_Left = Convert.ToDouble(m_txtHO_Left.Text)
            m_dHO_Right = Convert.ToDouble(m_txtHO_Right.Text)
            ' Pulls each offset 0.001 toward zero: -5 gives -4.999, 10 gives 9.999, and 0 gives
            ' -0.001.
            If m_dHO_Left < 0 Then
                m_dHO_L = m_dHO_Left + m_dV_H
            Else
                m_dHO_L = m_dHO_Left - m_dV_H
            End If
            If m_dHO_Right < 0 Then
                m_dHO_R = m_dHO_Right + m_dV_H
            Else
                m_dHO_R = m_dHO_Right - m_dV_H
            End If
            ' Refreshes the side flags from the option text, so validation does not depend on
            ' EnableHorizOffsetOptions having run first.
            If m_cbHO_Options_Left.SelectedItem.ToString = "By distance" Then
                m_bIsLeftOffsetByDist = True
            Else
                m_bIsLeftOffsetByDist = False
            End If
            If m_cbHO_Options_Right.SelectedItem.ToString = "By distance" Then
                m_bIsRightOffsetByDist = True
            Else
                m_bIsRightOffsetByDist = False
            End If

            ' Resolves the station range into sample line indices. All stations spans 0 to
            ' Count-1, so five sample lines give 0 to 4. Current station uses the current index
            ' for both ends. End station runs from the current index to the station chosen in
            ' m_cbStations, found by its text.
            If m_optSta = ApplyOption.Style.AllStations Then
                m_dStaStart = m_ssi.SampleLines.Item(0).Station
                m_iStartIndex = 0
                m_dStaEnd = m_ssi.SampleLines.Item(m_ssi.SampleLines.Count - 1).Station
                m_iEndIndex = m_ssi.SampleLines.Count - 1
            ElseIf m_optSta = ApplyOption.Style.CurrentStation Then
                m_iStartIndex = m_ssi.GetStationIndex
                m_iEndIndex = m_ssi.GetStationIndex

                m_dStaStart = m_ssi.SampleLine.Station
                m_dStaEnd = m_ssi.SampleLine.Station
            ElseIf m_optSta = ApplyOption.Style.EndStation Then
                m_dStaStart = m_ssi.SampleLine.Station
                m_iStartIndex = m_ssi.GetStationIndex
                m_iEndIndex = m_ssi.GetStationIndex(m_cbStations.SelectedItem.ToString)
                m_dStaEnd = m_ssi.SampleLines.Item(m_iEndIndex).Station
            End If


            ' Surfaces are looked up by the names shown in the combo boxes and cast to TIN
            ' surfaces; a failed lookup or cast ends the update in the outer catch.
            m_sourceSurface = CType(m_allSurfaces(ComboBoxSourceSurface.Text), AeccTinSurface)
            m_destinationSurface = CType(m_allSurfaces(ComboBoxDestinationSurface.Text), AeccTinSurface)
            m_surfaceStyle = CType(m_allSurfaces(ComboBoxDestinationSurface.Text), AeccSurface).Style
            ' The section style comes from the group's sampled surface whose name matches the
            ' destination. If none matches, m_sectionStyle keeps its earlier value, such as one
            ' set by m_btnNewSurface_Click.
            Try
                For index As Integer = 0 To CType(m_sampleLineGroup.SampledSurfaces, AeccSampledSurfaces).Count - 1
                    Dim sampledSurface As AeccSampledSurface = CType(m_sampleLineGroup.SampledSurfaces, AeccSampledSurfaces).Item(index)
                    If CType(sampledSurface.Surface, AeccSurface).Name = ComboBoxDestinationSurface.Text Then
                        m_sectionStyle = sampledSurface.SectionStyle
                        Exit For
                    End If
                Next
            Catch ex As System.Exception
            End Try
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enables ButtonCopy only when both surface boxes have a selection; the flag is held as 1 or 0
    ''' and compared back to a Boolean.
    ''' </summary>
    Private Sub EnableEditOptionControls()
        'There must be a valid selected control before enabling the control
        Dim bEnable As Integer = If(ComboBoxSourceSurface.SelectedIndex >= 0 AndAlso _
                                     ComboBoxDestinationSurface.SelectedIndex >= 0, 1, 0)
        ButtonCopy.Enabled = (bEnable <> 0)
    End Sub

    ''' <summary>
    ''' Reloads the surface boxes with the source at index 0 and the destination at the index of the
    ''' current sample line's last section; for example, three sections give index 2.
    ''' </summary>
    Friend Sub InitializeChildren()

        m_parent.LoadSurfaceComboBoxes( _
                New ComboBox() {ComboBoxSourceSurface, ComboBoxDestinationSurface}, _
                New Integer() {0, m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Sections.Count - 1})
        EnableChildren()
    End Sub

    ''' <summary>
    ''' Reloads the surface lists while keeping each box's present index; used after a new surface
    ''' has been created.
    ''' </summary>
    Public Sub UpdateSurfaceComboBoxes()
        m_parent.LoadSurfaceComboBoxes( _
                New ComboBox() {ComboBoxSourceSurface, ComboBoxDestinationSurface}, _
                New Integer() {ComboBoxSourceSurface.SelectedIndex, ComboBoxDestinationSurface.SelectedIndex})

    End Sub

    Private Sub EnableDetectOptionControls()
        Dim bEnable As Boolean = (ComboBoxSourceSurface.SelectedIndex >= 0)
    End Sub

    ''' <summary>
    ''' Does nothing until m_parent is set.
    ''' </summary>
    Friend Sub EnableChildren()

        If m_parent IsNot Nothing Then
            EnableDetectOptionControls()

        End If
    End Sub

    ''' <summary>
    ''' Returns False when the parent's ValidateComboBox rejects the given box, passing it the title
    ''' and prompt it shows; both surface boxes are checked with these same messages.
    ''' </summary>
    Private Function ValidateDetectOptionControls(ByVal comboBoxSourceSurface As System.Windows.Forms.ComboBox) As Boolean

        If Not m_parent.ValidateComboBox(comboBoxSourceSurface, _
         "No original ground surface selected", _
         "Please select an original ground surface.") Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Override to validate the child controls
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        'Validate the parent before validating the children
        If Not m_parent.ValidateChildren Then Return False

        ' Runs the form's own child validation after the parent's; any False stops before the
        ' surface boxes are checked.
        If Not MyBase.ValidateChildren Then Return False

        ' Checks both surface boxes the same way, source first, then destination.
        If Not ValidateDetectOptionControls(ComboBoxSourceSurface) Then Return False

        If Not ValidateDetectOptionControls(ComboBoxDestinationSurface) Then Return False

        Return True
    End Function

    Private Sub ComboBoxSourceSurface_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSourceSurface.SelectedIndexChanged
        ' Blocks copying a surface onto itself: matching names disable ButtonCopy, and any other
        ' pair enables it regardless of m_bValidOffsets, because ButtonCopy_Click revalidates
        ' before copying.
        If ComboBoxSourceSurface.Text = ComboBoxDestinationSurface.Text Then ButtonCopy.Enabled = False Else ButtonCopy.Enabled = True
    End Sub

    Private Sub ButtonSourceSurface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSourceSurface.Click
        ' Lets the user pick the source surface in the drawing through the parent, then reapplies
        ' the same-name rule.
        m_parent.SelectSurfaceName(True, ComboBoxSourceSurface)
        If ComboBoxSourceSurface.Text = ComboBoxDestinationSurface.Text Then ButtonCopy.Enabled = False Else ButtonCopy.Enabled = True
    End Sub

    ''' <summary>
    ''' Revalidates everything, builds the per-station figure offset tables and, if still valid,
    ''' passes every setting to a new CopySurfaceOffset operation. ValidateOffsets must run first,
    ''' because its UpdateData call sets the station indices and surfaces that GetFigureStaOffsets
    ''' and the operation use.
    ''' </summary>
    Private Sub ButtonCopy_Click(sender As Object, e As EventArgs) Handles ButtonCopy.Click
        Dim bVal As Boolean = False

        ValidateOffsets()

        If m_bValidOffsets Then
            m_dStaOffsets_Left = GetFigureStaOffsets(m_svFig_L)
            m_dStaOffsets_Right = GetFigureStaOffsets(m_svFig_R)

            ' Checked again because GetFigureStaOffsets clears the flag when a sample line in the
            ' range does not cross its figure.
            If m_bValidOffsets AndAlso ValidateChildren() Then
                Dim sourceSurfaceName As String = ComboBoxSourceSurface.Text
                Dim invalidChars As String = "<>/\"":;=|,*?`"
                Dim editOptions As New EditOption
                Dim op As OperationCopySurfaceOffset
                editOptions.Initialize()

                ' Only names go into the edit options; the surface objects themselves are assigned
                ' to the operation once Initialize succeeds.
                editOptions.SourceSurface = m_sourceSurface.Name
                editOptions.TargetSurface = String.Empty
                editOptions.DestinationSurface = m_destinationSurface.Name
                editOptions.SurfaceStyle = m_destinationSurface.Style.Name

                ' The operation manager creates the operation from its id, and the result is used
                ' as an OperationCopySurfaceOffset.
                op = m_parent.Editor.OperationManager.CreateOperation(OperationId.CopySurfaceOffset)

                ' A failed Initialize jumps past PerformOperation and the regen, so nothing in the
                ' drawing changes.
                If Not op.Initialize(editOptions) Then GoTo jump
                op.SourceSurface = m_sourceSurface
                op.DestinationSurface = m_destinationSurface
                op.VO = m_dVO
                op.CloseEndsVertically = m_bVOCloseEnds
                op.UseHorizontalOffset = m_bHO
                op.IsLeftOffsetByDistance = m_bIsLeftOffsetByDist
                op.IsRightOffsetByDistance = m_bIsRightOffsetByDist
                op.HO_Left = m_dHO_Left
                op.HO_Right = m_dHO_Right
                ' Both the raw offsets and their 0.001-adjusted copies are passed, along with the
                ' adjustment itself as H_Adjust.
                op.HO_L = m_dHO_L
                op.HO_R = m_dHO_R
                op.StationStart = m_dStaStart
                op.StartIndex = m_iStartIndex
                op.EndIndex = m_iEndIndex
                op.SectionStyle = m_sectionStyle
                op.SurfaceStyle = m_surfaceStyle
                op.H_Adjust = m_dV_H
                op.LeftFigure = m_svFig_L
                op.RightFigure = m_svFig_R
                op.LeftFeatureStaOffsets = m_dStaOffsets_Left
                op.RightFeatureStaOffsets = m_dStaOffsets_Right


                m_parent.Editor.OperationManager.PerformOperation(op)
                ' The trailing space ends the REGEN command, so the drawing redraws after the
                ' edit.
                m_parent.Editor.Document.SendCommand("_regen ")

jump:
            End If
        End If
    End Sub


    ''' <summary>
    ''' Focuses the drawing window and asks the surface manager for a picked TIN surface. A
    ''' successful pick returns at once. The second EnableChildren therefore runs only after an
    ''' exception, which is logged and answered with Nothing.
    ''' </summary>
    Friend Function SelectSurface() As AeccTinSurface
        Dim selectedSurface As AeccTinSurface = Nothing

        EnableChildren()

        Try
            Utils.SetFocusToDwgView()

            selectedSurface = m_parent.Editor.SurfaceManager.SelectSurface
            Return selectedSurface
        Catch ex As System.Exception
            m_parent.Editor.EventMessageLogger.LogMessage(AeccEventMessageType.AeccErrorMessage, _
                "FormEditSectionSurfaces.SelectSurfaceName", ex.Message)
        End Try

        EnableChildren()
        Return selectedSurface
    End Function

    ''' <summary>
    ''' Lets the user pick a vertical offset as a distance in the drawing. On OK the value is stored
    ''' and shown rounded to m_iDistPrec, which also runs m_txtVO_TextChanged; a cancel leaves the
    ''' old value.
    ''' </summary>
    Private Sub m_btnVO_Click(sender As Object, e As EventArgs) Handles m_btnVO.Click
        Utils.SetFocusToDwgView()
        Dim pr As PromptDoubleResult = Nothing
        Dim pdo As New PromptDistanceOptions("Pick vertical offset:")
        pr = Main.DocumentEditor.GetDistance(pdo)

        If pr.Status = PromptStatus.OK Then
            m_dVO = pr.Value
            m_txtVO.Text = Math.Round(m_dVO, m_iDistPrec).ToString
        End If
    End Sub

    Private Sub m_chkVOCloseEnds_CheckedChanged(sender As Object, e As EventArgs) Handles m_chkVOCloseEnds.CheckedChanged
        m_bVOCloseEnds = m_chkVOCloseEnds.Checked
    End Sub

    ''' <summary>
    ''' Enables or disables the offset controls before reading the state. When turned on, identical
    ''' left and right texts disable ButtonCopy, overriding what EnableHorizOffsetOptions set.
    ''' Turning it off leaves ButtonCopy as it was.
    ''' </summary>
    Private Sub m_chkHO_CheckedChanged(sender As Object, e As EventArgs) Handles m_chkHO.CheckedChanged
        EnableHorizOffsetControls(m_chkHO.Checked)
        m_bHO = m_chkHO.Checked
        If m_chkHO.Checked Then
            If m_txtHO_Left.Text = m_txtHO_Right.Text Then
                ButtonCopy.Enabled = False
            Else
                ButtonCopy.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Tolerates partial entries: "-", "." or an empty box disable ButtonCopy and keep the last
    ''' good m_dVO. A value that fails to parse, such as "3a" typed after 3, is replaced by the last
    ''' good value rounded to m_iDistPrec, which raises this handler again with valid text. The
    ''' close-ends box is usable only for a non-zero offset.
    ''' </summary>
    Private Sub m_txtVO_TextChanged(sender As Object, e As EventArgs) Handles m_txtVO.TextChanged
        Dim s As String = m_txtVO.Text
        If s = "-" Or s = "." Or s = "" Then
            ButtonCopy.Enabled = False
            Exit Sub
        End If
        Try
            m_dVO = Convert.ToDouble(s)
            If m_dVO = 0 Then
                m_chkVOCloseEnds.Enabled = False
            Else
                m_chkVOCloseEnds.Enabled = True
            End If
            ButtonCopy.Enabled = True
        Catch ex As System.Exception
            m_txtVO.Text = Math.Round(m_dVO, m_iDistPrec).ToString
        End Try
    End Sub
    ''' <summary>
    ''' Same partial-entry handling as the vertical offset. After parsing, identical left and right
    ''' texts disable ButtonCopy; the numeric equality rule is applied again in ValidateOffsets.
    ''' </summary>
    Private Sub m_txtHO_Left_TextChanged(sender As Object, e As EventArgs) Handles m_txtHO_Left.TextChanged
        Dim s As String = m_txtHO_Left.Text
        If s = "-" Or s = "." Or s = "" Then
            ButtonCopy.Enabled = False
            Exit Sub
        End If
        Try
            m_dHO_Left = Convert.ToDouble(s)
        Catch ex As System.Exception
            m_txtHO_Left.Text = Math.Round(m_dHO_Left, m_iDistPrec).ToString
        End Try
        If m_txtHO_Left.Text = m_txtHO_Right.Text Then
            ButtonCopy.Enabled = False
        Else
            ButtonCopy.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the left handler, for the right offset box.
    ''' </summary>
    Private Sub m_txtHO_Right_TextChanged(sender As Object, e As EventArgs) Handles m_txtHO_Right.TextChanged
        Dim s As String = m_txtHO_Right.Text
        If s = "-" Or s = "." Or s = "" Then
            ButtonCopy.Enabled = False
            Exit Sub
        End If
        Try
            m_dHO_Right = Convert.ToDouble(s)
        Catch ex As System.Exception
            m_txtHO_Right.Text = Math.Round(m_dHO_Right, m_iDistPrec).ToString
        End Try
        If m_txtHO_Left.Text = m_txtHO_Right.Text Then
            ButtonCopy.Enabled = False
        Else
            ButtonCopy.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Picks the left offset as a distance in the drawing. On OK it stores and shows the value,
    ''' then revalidates and refreshes the option controls so that ButtonCopy reflects the new
    ''' value.
    ''' </summary>
    Private Sub m_btnHO_Left_Click(sender As Object, e As EventArgs) Handles m_btnHO_Left.Click
        Utils.SetFocusToDwgView()
        Dim pr As PromptDoubleResult = Nothing
        Dim pdo As New PromptDistanceOptions("Pick left horizontal offset:")
        pr = Main.DocumentEditor.GetDistance(pdo)

        If pr.Status = PromptStatus.OK Then
            m_dHO_Left = pr.Value
            m_txtHO_Left.Text = Math.Round(m_dHO_Left, m_iDistPrec).ToString
            ValidateOffsets()
            EnableHorizOffsetOptions()
        End If


    End Sub
    ''' <summary>
    ''' Same as the left pick, for the right offset.
    ''' </summary>
    Private Sub m_btnHO_Right_Click(sender As Object, e As EventArgs) Handles m_btnHO_Right.Click
        Utils.SetFocusToDwgView()
        Dim pr As PromptDoubleResult = Nothing
        Dim pdo As New PromptDistanceOptions("Pick right horizontal offset:")
        pr = Main.DocumentEditor.GetDistance(pdo)

        If pr.Status = PromptStatus.OK Then
            m_dHO_Right = pr.Value
            m_txtHO_Right.Text = Math.Round(m_dHO_Right, m_iDistPrec).ToString
            ValidateOffsets()
            EnableHorizOffsetOptions()
        End If
    End Sub

    ''' <summary>
    ''' Applies the new station option, reloads the end-station list for it and revalidates over the
    ''' new range.
    ''' </summary>
    Private Sub m_cbStaOptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbStaOptions.SelectedIndexChanged
        EnableStationRange()
        LoadComboBoxEndStation()
        ValidateOffsets()
    End Sub

    ''' <summary>
    ''' EnableHorizOffsetOptions runs before ValidateOffsets so the side flags match the new choice,
    ''' and again afterwards so ButtonCopy reflects the fresh m_bValidOffsets.
    ''' </summary>
    Private Sub m_cbHO_Options_Left_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbHO_Options_Left.SelectedIndexChanged
        EnableHorizOffsetOptions()
        ValidateOffsets()
        EnableHorizOffsetOptions()
    End Sub
    Private Sub m_cbHO_Options_Right_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbHO_Options_Right.SelectedIndexChanged
        EnableHorizOffsetOptions()
        ValidateOffsets()
        EnableHorizOffsetOptions()
    End Sub
    ''' <summary>
    ''' Prompts for an object whose type is exactly SurveyFigure; other picks are rejected with the
    ''' message set here and the prompt repeats. On OK the figure is opened, kept in m_svFig_L and
    ''' its name shown, and validation then runs with the new figure. Any exception is shown in a
    ''' message box.
    ''' </summary>
    Private Sub m_btnLeftFeature_Click(sender As Object, e As EventArgs) Handles m_btnLeftFeature.Click
        Dim pr As PromptEntityResult = Nothing
        Dim pso As New PromptEntityOptions(vbCrLf & "Pick left Survey Figure in plan or section view:")
        Dim doc As Document = Nothing
        Dim dbMain As Database = Nothing
        Dim tr As Transaction = Nothing
        Dim dl As DocumentLock = Nothing
        Dim bt As BlockTable = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim dbObj As DBObject = Nothing
        Dim t As Type = Nothing

        Try
            Utils.SetFocusToDwgView()
            pso.SetRejectMessage("Selected object is not a Survey Figure" & vbCrLf)
            pso.AddAllowedClass(GetType(SurveyFigure), True)
            pr = Main.DocumentEditor.GetEntity(pso)

            If pr.Status = PromptStatus.OK Then
                doc = Application.DocumentManager.MdiActiveDocument
                ' The document lock and the transaction bracket the object access, and both are
                ' released by their Using blocks.
                dl = doc.LockDocument()

                Using dl
                    dbMain = doc.Database

                        tr = dbMain.TransactionManager.StartTransaction

                        Using tr
                            bt = tr.GetObject(dbMain.BlockTableId, OpenMode.ForRead)
                            btr = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                            ' Opens the picked object through the transaction started above.
                            dbObj = pr.ObjectId.GetObject(OpenMode.ForRead)
                            m_svFig_L = dbObj
                            m_txtLeftFeature.Text = m_svFig_L.Name


                        End Using
                End Using

                ValidateOffsets()
                EnableHorizOffsetOptions()
            End If

        Catch ex As System.Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Right-side counterpart of m_btnLeftFeature_Click, storing the pick in m_svFig_R.
    ''' </summary>
    Private Sub m_btnRightFeature_Click(sender As Object, e As EventArgs) Handles m_btnRightFeature.Click
        Dim pr As PromptEntityResult = Nothing
        Dim pso As New PromptEntityOptions(vbCrLf & "Pick right Survey Figure in plan or section view:")
        Dim doc As Document = Nothing
        Dim dbMain As Database = Nothing
        Dim tr As Transaction = Nothing
        Dim dl As DocumentLock = Nothing
        Dim bt As BlockTable = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim dbObj As DBObject = Nothing

        Try
            Utils.SetFocusToDwgView()
            pso.SetRejectMessage("Selected object is not a Survey Figure" & vbCrLf)
            pso.AddAllowedClass(GetType(SurveyFigure), True)
            pr = Main.DocumentEditor.GetEntity(pso)

            If pr.Status = PromptStatus.OK Then
                doc = Application.DocumentManager.MdiActiveDocument
                dl = doc.LockDocument()

                Using dl
                    dbMain = doc.Database

                        tr = dbMain.TransactionManager.StartTransaction

                        Using tr
                            bt = tr.GetObject(dbMain.BlockTableId, OpenMode.ForRead)
                            btr = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                            dbObj = pr.ObjectId.GetObject(OpenMode.ForRead)
                            m_svFig_R = dbObj
                            m_txtRightFeature.Text = m_svFig_R.Name

                        End Using
                End Using

                ValidateOffsets()
                EnableHorizOffsetOptions()
            End If

        Catch ex As System.Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    Private Sub m_cbStations_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbStations.SelectedIndexChanged
        ' Reloads the end-station list and revalidates, so the range now ends at the newly chosen
        ' station.
        LoadComboBoxEndStation()
        ValidateOffsets()
    End Sub
    Private Sub ButtonDestinationSurface_Click(sender As Object, e As EventArgs) Handles ButtonDestinationSurface.Click
        ' Picks the destination surface in the drawing through the parent and reapplies the
        ' same-name rule.
        m_parent.SelectSurfaceName(True, ComboBoxDestinationSurface)
        If ComboBoxSourceSurface.Text = ComboBoxDestinationSurface.Text Then ButtonCopy.Enabled = False Else ButtonCopy.Enabled = True
    End Sub

    Private Sub ComboBoxDestinationSurface_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxDestinationSurface.SelectedIndexChanged
        If ComboBoxSourceSurface.Text = ComboBoxDestinationSurface.Text Then ButtonCopy.Enabled = False Else ButtonCopy.Enabled = True
        EnableChildren()

    End Sub

    ''' <summary>
    ''' On OK from the new-surface dialog, takes the created surface and both styles and reloads the
    ''' surface lists so the new name is present. It then selects that name, which raises
    ''' ComboBoxDestinationSurface_SelectedIndexChanged. UpdateData later replaces m_surfaceStyle
    ''' from the destination surface and keeps this section style unless the group already samples
    ''' that surface.
    ''' </summary>
    Private Sub m_btnNewSurface_Click(sender As Object, e As EventArgs) Handles m_btnNewSurface.Click
        If m_formNewSurface.ShowDialog = Windows.Forms.DialogResult.OK Then
            m_formNewSurface.LoadStyles()
            m_destinationSurface = m_formNewSurface.NewSurface
            m_surfaceStyle = m_formNewSurface.SurfaceStyle
            m_sectionStyle = m_formNewSurface.SectionStyle

            UpdateSurfaceComboBoxes()


            ComboBoxDestinationSurface.SelectedItem = m_destinationSurface.Name

        End If
    End Sub

    ''' <summary>
    ''' Refreshes all fields through UpdateData, then checks that survey figures used as horizontal
    ''' limits cross every sample line in the station range and lie on the correct side of the other
    ''' limit. It starts from valid and exits early, still valid, when no figure is picked or
    ''' horizontal offsets are off. The first failure shows a message, disables ButtonCopy, clears
    ''' m_bValidOffsets and stops its loop.
    ''' </summary>
    Public Sub ValidateOffsets()

        Dim bLeftIsBeforeRight As Boolean = False
        Dim bRightIsAfterLeft As Boolean = False
        Dim bLeftFigIsAfterRightFig As Boolean = False
        Dim bRightFigIsBeforeLeftFig As Boolean = False
        Dim bLeftFigIsLess As Boolean = False
        Dim bRightFigIsGreater As Boolean = False
        Dim bLeftIsValid As Boolean = False

        Dim bRightIsValid As Boolean = False
        Dim pc_L As New Point3dCollection
        Dim pc_R As New Point3dCollection
        Dim line_L As New Line
        Dim dOff_L As Double = 0
        Dim dOff_R As Double = 0
        Dim dStaOffset As Double = 0

        Dim sl As AeccSampleLine = Nothing

        Dim sReturnMsg As String = ""
        Dim sMsgTitle As String = "Copy"

        ' Re-reads the group and its sample lines from m_ssi on each call, before UpdateData
        ' computes indices into them.
        m_sampleLineGroup = m_ssi.SampleLineGroup
        m_sampleLines = m_ssi.SampleLineGroup.SampleLines
        UpdateData()
        m_bValidOffsets = True

        If m_svFig_L Is Nothing And m_svFig_R Is Nothing Then Exit Sub
        If Not m_chkHO.Checked Then
            Exit Sub
        End If
        ' Equal distances are rejected only when both sides are by distance; figures are not
        ' examined in that case.
        If (m_dHO_Left = m_dHO_Right) And (m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist) Then
            sReturnMsg = "Left and right offset distances cannot be the same value!"
            System.Windows.Forms.MessageBox.Show(m_parent, _
                                                    sReturnMsg, _
                                                    sMsgTitle, _
                                                    MessageBoxButtons.OK, _
                                                    MessageBoxIcon.Error)


            ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit Sub
        End If
        Dim pPoly_L As Polyline
        Dim pPoly_R As Polyline

        Dim doc As Document = Nothing
        Dim dbMain As Database = Nothing
        Dim tr As Transaction = Nothing
        Dim dl As DocumentLock = Nothing
        Dim bt As BlockTable = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim sMsg As String = ""

        ' The document stays locked and a transaction stays open while figures and sample lines
        ' are read.
        Try
            doc = Application.DocumentManager.MdiActiveDocument
            dl = doc.LockDocument()

            Using dl

                dbMain = doc.Database
                    tr = dbMain.TransactionManager.StartTransaction
                    Using tr
                        bt = tr.GetObject(dbMain.BlockTableId, OpenMode.ForRead)
                        btr = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                        ' Left figure against a right distance. Each sample line in the range is
                        ' reduced to its end-to-end chord and intersected with the flattened
                        ' figure, and the first intersection's alignment offset must be below the
                        ' right distance. With a right distance of 10, an offset of -4 passes and
                        ' 12 fails. A sample line the figure does not cross fails as outside the
                        ' station range.
                        If Not m_svFig_L Is Nothing And Not m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist Then
                            pPoly_L = convertFigureToPolyline(m_svFig_L)
                            ' Every sample line in the range is checked here, ends included.
                            For iSl As Integer = m_iStartIndex To m_iEndIndex
                                sl = m_sampleLines(iSl)
                                pc_L = New Point3dCollection
                                dOff_L = 0
                                dStaOffset = 0
                                line_L = convertSampleLineToLine(sl)

                                pPoly_L.IntersectWith(line_L, m_intersectType, pc_L, IntPtr.Zero, IntPtr.Zero)

                                If pc_L.Count > 0 Then
                                    bLeftFigIsAfterRightFig = True
                                    ' StationOffset converts the plan point to a station and a
                                    ' signed offset from the alignment; only the offset is tested.
                                    m_align.StationOffset(pc_L(0).X, pc_L(0).Y, dStaOffset, dOff_L)
                                    If dOff_L < m_dHO_Right Then
                                        bLeftFigIsLess = True
                                    Else
                                        bLeftFigIsLess = False
                                        If Not bLeftFigIsLess Then
                                            sReturnMsg = "Offsets of the left feature are not less than the specified right offset value."
                                            System.Windows.Forms.MessageBox.Show(m_parent, _
                                                                                    sReturnMsg, _
                                                                                    sMsgTitle, _
                                                                                    MessageBoxButtons.OK, _
                                                                                    MessageBoxIcon.Error)


                                            ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit For
                                        End If
                                    End If
                                Else
                                    bLeftFigIsAfterRightFig = False
                                    If Not bLeftFigIsAfterRightFig Then
                                        sReturnMsg = "Left feature is not greater than or equal to the specified station range"
                                        System.Windows.Forms.MessageBox.Show(m_parent, _
                                                                                sReturnMsg, _
                                                                                sMsgTitle, _
                                                                                MessageBoxButtons.OK, _
                                                                                MessageBoxIcon.Error)

                                        ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit For
                                    End If
                                End If
                            Next

                        End If
                        ' Right figure against a left distance. The first intersection's offset
                        ' must exceed the left distance, so with a left distance of -5, an offset
                        ' of 6 passes and -8 fails. A sample line the figure misses fails the same
                        ' way.
                        If Not m_svFig_R Is Nothing And Not m_bIsRightOffsetByDist And m_bIsLeftOffsetByDist Then
                            pPoly_R = convertFigureToPolyline(m_svFig_R)
                            For iSl As Integer = m_iStartIndex To m_iEndIndex
                                sl = m_sampleLines(iSl)
                                line_L = convertSampleLineToLine(sl)
                                pc_R = New Point3dCollection
                                dOff_R = 0
                                dStaOffset = 0
                                pPoly_R.IntersectWith(line_L, m_intersectType, pc_R, IntPtr.Zero, IntPtr.Zero)
                                If pc_R.Count > 0 Then
                                    bRightFigIsBeforeLeftFig = True
                                    m_align.StationOffset(pc_R(0).X, pc_R(0).Y, dStaOffset, dOff_R)
                                    If dOff_R > m_dHO_Left Then
                                        bRightFigIsGreater = True
                                    Else
                                        bRightFigIsGreater = False
                                        If Not bRightFigIsGreater Then
                                            sReturnMsg = "Offsets of the right feature are not greater than the specified left offset value."
                                            System.Windows.Forms.MessageBox.Show(m_parent, _
                                                                                       sReturnMsg, _
                                                                                       sMsgTitle, _
                                                                                       MessageBoxButtons.OK, _
                                                                                       MessageBoxIcon.Error)


                                            ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit For
                                        End If
                                    End If

                                Else
                                    bRightFigIsBeforeLeftFig = False
                                    If Not bRightFigIsBeforeLeftFig Then
                                        sReturnMsg = "Right feature is not greater than or equal to the specified station range."
                                        System.Windows.Forms.MessageBox.Show(m_parent, _
                                                                               sReturnMsg, _
                                                                               sMsgTitle, _
                                                                               MessageBoxButtons.OK, _
                                                                               MessageBoxIcon.Error)

                                        ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit For

                                    End If
                                End If
                            Next
                        End If
                        ' Both sides by figure. The two must be different objects, and at every
                        ' sample line in the range both must cross it, with the left offset
                        ' smaller than the right, for instance -6 against 7.
                        If Not m_svFig_L Is Nothing And Not m_svFig_R Is Nothing And Not m_bIsLeftOffsetByDist And Not m_bIsRightOffsetByDist Then

                            If m_svFig_L.ObjectId = m_svFig_R.ObjectId Then
                                sReturnMsg = "Left and right offset features cannot be the same!"
                                System.Windows.Forms.MessageBox.Show(m_parent, _
                                                           sReturnMsg, _
                                                           sMsgTitle, _
                                                           MessageBoxButtons.OK, _
                                                           MessageBoxIcon.Error)
                                m_bValidOffsets = False
                                ButtonCopy.Enabled = False : m_bValidOffsets = False

                            End If
                            If m_bValidOffsets Then
                                pPoly_L = convertFigureToPolyline(m_svFig_L)
                                pPoly_R = convertFigureToPolyline(m_svFig_R)

                                For iSl As Integer = m_iStartIndex To m_iEndIndex
                                    sl = m_sampleLines(iSl)
                                    pc_L = New Point3dCollection
                                    dOff_L = 0
                                    pc_R = New Point3dCollection
                                    dOff_R = 0
                                    dStaOffset = 0
                                    line_L = convertSampleLineToLine(sl)
                                    pPoly_L.IntersectWith(line_L, m_intersectType, pc_L, IntPtr.Zero, IntPtr.Zero)
                                    pPoly_R.IntersectWith(line_L, m_intersectType, pc_R, IntPtr.Zero, IntPtr.Zero)

                                    ' When one or both figures miss a sample line, the left figure
                                    ' is reported first if both are missing.
                                    If pc_L.Count > 0 And pc_R.Count > 0 Then
                                        bLeftIsBeforeRight = True : bRightIsAfterLeft = True
                                        m_align.StationOffset(pc_L(0).X, pc_L(0).Y, dStaOffset, dOff_L)
                                        m_align.StationOffset(pc_R(0).X, pc_R(0).Y, dStaOffset, dOff_R)
                                        If dOff_L < dOff_R Then
                                            bLeftFigIsLess = True

                                        Else
                                            bLeftFigIsLess = False
                                            If Not bLeftFigIsLess Then
                                                sReturnMsg = "Offsets of the left feature are not less than the offsets of the right feature"
                                                System.Windows.Forms.MessageBox.Show(m_parent, _
                                                                                       sReturnMsg, _
                                                                                       sMsgTitle, _
                                                                                       MessageBoxButtons.OK, _
                                                                                       MessageBoxIcon.Error)


                                                ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit For
                                            End If
                                        End If

                                    ElseIf pc_L.Count = 0 Or pc_R.Count = 0 Then
                                        If pc_L.Count = 0 Then
                                            bLeftIsBeforeRight = False
                                            If Not bLeftIsBeforeRight Then
                                                sReturnMsg = "Left feature is not greater than or equal to the specified station range"
                                                System.Windows.Forms.MessageBox.Show(m_parent, _
                                                                                        sReturnMsg, _
                                                                                        sMsgTitle, _
                                                                                        MessageBoxButtons.OK, _
                                                                                        MessageBoxIcon.Error)

                                                ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit For
                                            End If
                                        Else
                                            If pc_R.Count = 0 Then
                                                bRightIsAfterLeft = False
                                                If Not bRightIsAfterLeft Then
                                                    sReturnMsg = "Right feature is not greater than or equal to the specified station range."
                                                    System.Windows.Forms.MessageBox.Show(m_parent, _
                                                                                           sReturnMsg, _
                                                                                           sMsgTitle, _
                                                                                           MessageBoxButtons.OK, _
                                                                                           MessageBoxIcon.Error)

                                                    ButtonCopy.Enabled = False : m_bValidOffsets = False : Exit For

                                                End If


                                            End If

                                        End If

                                    End If
                                Next
                            End If
                        End If
                    End Using
            End Using
            ' Only a run with no failure turns the button back on.
            If m_bValidOffsets Then
                ButtonCopy.Enabled = True
            End If

        Catch ex As System.Exception
            ' Any exception marks the offsets invalid. The transaction and lock are disposed again
            ' inside their own Try, since the Using blocks may already have released them.
            m_bValidOffsets = False : ButtonCopy.Enabled = False
            Try
                tr.Dispose() : dl.Dispose()
            Catch
            End Try
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reduces a sample line to a straight Line from its first vertex to its last, dropping any
    ''' vertices in between and setting Z to 0 so it meets the flattened figure in plan. Each vertex
    ''' Location is read as a Double array whose items 0 and 1 are X and Y.
    ''' </summary>
    Private Function convertSampleLineToLine(ByVal sl As AeccSampleLine) As Line
        Dim lineSl As Line
        Dim pt0 As Point3d
        Dim pt1 As Point3d
        Dim ptCoord0 As New List(Of Double)
        Dim ptCoord1 As New List(Of Double)
        pt0 = New Point3d
        pt1 = New Point3d
        lineSl = New Line

        ptCoord0.Add(CType(CType(CType(CType(sl, AeccSampleLine).Vertices, AeccSampleLineVertices).Item(0), AeccSampleLineVertex).Location, Double())(0))
        ptCoord0.Add(CType(CType(CType(CType(sl, AeccSampleLine).Vertices, AeccSampleLineVertices).Item(0), AeccSampleLineVertex).Location, Double())(1))
        ptCoord0.Add(0)
        ptCoord1.Add(CType(CType(CType(CType(sl, AeccSampleLine).Vertices, AeccSampleLineVertices).Item(CType(CType(sl, AeccSampleLine).Vertices, AeccSampleLineVertices).Count - 1), AeccSampleLineVertex).Location, Double())(0))
        ptCoord1.Add(CType(CType(CType(CType(sl, AeccSampleLine).Vertices, AeccSampleLineVertices).Item(CType(CType(sl, AeccSampleLine).Vertices, AeccSampleLineVertices).Count - 1), AeccSampleLineVertex).Location, Double())(1))
        ptCoord1.Add(0)

        pt0 = New Point3d(ptCoord0.ToArray())
        pt1 = New Point3d(ptCoord1.ToArray())

        lineSl.StartPoint = pt0
        lineSl.EndPoint = pt1

        Return lineSl
    End Function


    ''' <summary>
    ''' Rebuilds a survey figure's base curve as one flat lightweight polyline, so it can be
    ''' intersected in plan with sample line chords. Only a base curve whose exact type is Polyline
    ''' or Polyline3d is exploded; any other type leaves the collection empty, and Nothing is
    ''' returned. Each exploded piece becomes a two-vertex polyline and is joined onto the first.
    ''' </summary>
    Private Function convertFigureToPolyline(ByVal svFig As Autodesk.Civil.DatabaseServices.SurveyFigure) As Polyline
        Dim pline As Polyline
        Dim dblBulge As Double

        Dim plineSl As Polyline3d
        Dim dbCol As DBObjectCollection
        Dim dbColLwPoly As DBObjectCollection
        Dim lwPolyTemp As Polyline
        Dim tempDbo As DBObject
        Dim tempEnt As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim lwPoly As Polyline
        Dim lineSl As Line
        Dim arcSl As Arc
        Dim ptF As Point2d
        Dim pt2 As Point2d


        pline = Nothing
        plineSl = Nothing
        dbCol = New DBObjectCollection
        dbColLwPoly = New DBObjectCollection
        lwPoly = Nothing
        tempDbo = Nothing

        If CType(svFig.BaseCurve, DBObject).GetType() Is GetType(Polyline) Then
            pline = CType(svFig.BaseCurve, Polyline)
            pline.Explode(dbCol)
        ElseIf CType(svFig.BaseCurve, DBObject).GetType() Is GetType(Polyline3d) Then
            plineSl = CType(svFig.BaseCurve, Polyline3d)
            plineSl.Explode(dbCol)
        End If

        For index As Integer = 0 To dbCol.Count - 1
            tempDbo = dbCol(index)
            lineSl = Nothing
            arcSl = Nothing
            ptF = New Point2d
            pt2 = New Point2d
            tempEnt = CType(tempDbo, Autodesk.AutoCAD.DatabaseServices.Entity)
            lwPolyTemp = New Polyline
            ' Only exact Line and Arc types are converted; any other exploded piece stays an empty
            ' polyline.
            If tempEnt.[GetType]() Is GetType(Line) Then
                lineSl = CType(tempDbo, Line)
                ptF = New Point2d(lineSl.StartPoint.X, lineSl.StartPoint.Y)
                pt2 = New Point2d(lineSl.EndPoint.X, lineSl.EndPoint.Y)
                lwPolyTemp.AddVertexAt(lwPolyTemp.NumberOfVertices, ptF, 0, 0, 0)
                lwPolyTemp.AddVertexAt(lwPolyTemp.NumberOfVertices, pt2, 0, 0, 0)
            ElseIf tempEnt.[GetType]() Is GetType(Arc) Then
                arcSl = CType(tempDbo, Arc)
                Dim pa0 As New Point3d
                Dim pa1 As New Point3d
                Dim cent As New Point3d
                dblBulge = 0
                Dim bIsCW As Boolean = False
                pa0 = arcSl.StartPoint
                pa1 = arcSl.EndPoint
                cent = arcSl.Center
                ' The arc's direction, found from its end points and centre, sets the sign of the
                ' bulge that UtilityGeometry computes; the bulge is stored on the first vertex.
                bIsCW = UtilityGeometry.IsArcCW(pa0, pa1, cent)
                dblBulge = UtilityGeometry.BulgeFromArc(arcSl, bIsCW)
                ptF = New Point2d(arcSl.StartPoint.X, arcSl.StartPoint.Y)
                pt2 = New Point2d(arcSl.EndPoint.X, arcSl.EndPoint.Y)
                lwPolyTemp.AddVertexAt(lwPolyTemp.NumberOfVertices, ptF, dblBulge, 0, 0)
                lwPolyTemp.AddVertexAt(lwPolyTemp.NumberOfVertices, pt2, 0, 0, 0)
            End If
            ' The first piece becomes the result; later pieces are joined onto it and then
            ' disposed.
            If index = 0 Then
                lwPoly = lwPolyTemp
            Else
                Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = lwPolyTemp
                lwPoly.JoinEntity(ent)
                lwPolyTemp.Dispose()
            End If
        Next

        ' Exploded pieces are not in the database, so they are disposed here once their geometry
        ' has been copied.
        For Each explodedObj As DBObject In dbCol
            explodedObj.Dispose()
        Next

        If lwPoly Is Nothing Then Return Nothing
        pline = CType(lwPoly, Polyline)
        ' Elevation 0 keeps the result in the same plane as the Z=0 sample line chords.
        pline.Elevation = 0
        Return pline
    End Function

    ''' <summary>
    ''' Builds a table of the figure's offset at each sample line in the current station range,
    ''' keyed by the alignment's station string for that line; it relies on the indices set by the
    ''' last UpdateData. A line the figure does not cross makes pc_L(0) throw, and a repeated
    ''' station string makes Add throw. Either way, the catch clears m_bValidOffsets, shows the
    ''' error and returns the entries gathered so far.
    ''' </summary>
    Private Function GetFigureStaOffsets(ByVal figure As Autodesk.Civil.DatabaseServices.SurveyFigure) As Dictionary(Of String, Double)

        Dim dOffset As Double = 0
        Dim dSta As Double = 0
        Dim dStaOffsets As New Dictionary(Of String, Double)
        Dim pLineSl As New Polyline
        Dim line_L As New Line
        Dim sl As AeccSampleLine = Nothing

        Dim pc_L As New Point3dCollection
        ' A side with no figure gets an empty table.
        If figure Is Nothing Then Return dStaOffsets

        Try

            pLineSl = convertFigureToPolyline(figure)
            For iSl As Integer = m_iStartIndex To m_iEndIndex
                sl = m_sampleLines(iSl)
                pc_L = New Point3dCollection
                dOffset = 0
                dSta = 0
                line_L = convertSampleLineToLine(sl)
                pLineSl.IntersectWith(line_L, m_intersectType, pc_L, IntPtr.Zero, IntPtr.Zero)
                ' Only the first intersection point is used; dSta is discarded, and the key uses
                ' the sample line's own station instead.
                m_align.StationOffset(pc_L(0).X, pc_L(0).Y, dSta, dOffset)

                dStaOffsets.Add(m_align.GetStationStringWithEquations(sl.Station), dOffset)
            Next
        Catch ex As System.Exception
            m_bValidOffsets = False
            MessageBox.Show(ex.ToString)
        End Try

        Return dStaOffsets


    End Function

End Class
