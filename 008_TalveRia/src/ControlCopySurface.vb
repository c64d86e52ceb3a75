' A Windows Forms user control, hosted in FormEditSectionSurfaces, that collects the settings for
' copying one TIN surface into another with a vertical offset and optional left and right
' horizontal limits, then runs the copy through the editor's operation manager. Each horizontal
' limit is either a fixed offset distance or a survey figure picked in the drawing. A picked
' figure is flattened into a 2D polyline and intersected with each sample line in the chosen
' station range, which gives a signed offset from the alignment at each station. UpdateData reads
' the controls into fields, and ValidateOffsets calls it before checking the figures against those
' fields. The Copy handler runs ValidateOffsets before building the per-station offset tables, so
' every copy starts from freshly read fields. Many handlers set the enabled state of the Copy
' button, and each one overwrites the previous decision.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
''' <summary>
''' State lives in private fields shared by all handlers. The parent form supplies the editor, the
''' surface combos, the station option combos and the current section surface info.
''' </summary>
Public Class ControlCopySurface

    ''' <summary>
    ''' Set in Load from ParentForm. Every handler that reaches the editor, the surface combos or
    ''' the station combos goes through it, so those handlers work only after Load.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing ' A reference to the main form
    ''' <summary>
    ''' Section surface info that was current when the control loaded. It supplies the alignment,
    ''' the sample line group and the current station used to build the station range.
    ''' </summary>
    Dim m_ssi As SectionSurfaceInfo = Nothing
    Dim m_allSurfaces As AeccSurfaces
    Dim m_dVO As Double = 0, m_bVOCloseEnds As Boolean = False
    Dim m_bHO As Boolean = False, m_dHO_Left As Double = 0, m_dHO_Right As Double = 0
    ''' <summary>
    ''' m_dHO_L and m_dHO_R are derived in UpdateData from m_dHO_Left and m_dHO_Right by moving each
    ''' one m_dV_H toward zero. m_iDistPrec is the drawing's distance precision, used whenever a
    ''' value is written back to a text box.
    ''' </summary>
    Dim m_dHO_L As Double = 0, m_dHO_R As Double = 0, m_iDistPrec As Integer = 0
    Dim m_svFig_L As Autodesk.Civil.DatabaseServices.SurveyFigure
    ''' <summary>
    ''' The names shown in the feature boxes are read into these string fields in UpdateData; only
    ''' the pick buttons set the figure objects themselves.
    ''' </summary>
    Dim m_sFig_L_Name As String = ""
    Dim m_svFig_R As Autodesk.Civil.DatabaseServices.SurveyFigure
    Dim m_sFig_R_Name As String = ""
    ''' <summary>
    ''' Amount by which UpdateData pulls each horizontal offset toward zero; it is also passed to
    ''' the operation as H_Adjust.
    ''' </summary>
    Dim m_dV_H As Double = 0.001
    ''' <summary>
    ''' Station range, kept both as stations and as indices into the sample line collection, and set
    ''' together in UpdateData. The loops in ValidateOffsets and GetFigureStaOffsets walk the
    ''' indices inclusively.
    ''' </summary>
    Dim m_dStaStart As Double = 0, m_dStaEnd As Double = 0
    Dim m_iStartIndex As Integer = 0
    Dim m_iEndIndex As Integer = 0
    Dim m_surfaceStyle As AeccSurfaceStyle = Nothing
    Dim m_sectionStyle As AeccSectionStyle = Nothing
    Dim m_destinationSurface As AeccTinSurface = Nothing
    Dim m_sourceSurface As AeccTinSurface = Nothing
    Dim m_optSta As ApplyOption.Style = ApplyOption.Style.AllStations
    ''' <summary>
    ''' True means that side's limit comes from its distance box; False means it comes from a picked
    ''' survey figure. Both are set from the left and right option combos.
    ''' </summary>
    Dim m_bIsLeftOffsetByDist As Boolean = True, m_bIsRightOffsetByDist As Boolean = True ' horizontal offsets by distance true by default
    ''' <summary>
    ''' Cached from m_ssi in Load and refreshed in ValidateOffsets. m_sampleLines is indexed by the
    ''' station range indices.
    ''' </summary>
    Dim m_align As AeccAlignment = Nothing
    Dim m_sampleLineGroup As AeccSampleLineGroup = Nothing
    Dim m_sampleLines As AeccSampleLines = Nothing
    ''' <summary>
    ''' Result of the last ValidateOffsets run. It gates the Copy button in EnableHorizOffsetOptions
    ''' and gates the copy itself.
    ''' </summary>
    Dim m_bValidOffsets As Boolean = False
    ''' <summary>
    ''' Set by UpdateData. It is False when a control could not be converted, and m_sDataError then
    ''' holds that exception's message.
    ''' </summary>
    Dim m_bDataOK As Boolean = True
    Dim m_sDataError As String = ""
    ''' <summary>
    ''' OnBothOperands counts only points lying on both the figure polyline and the sample line
    ''' segment. A figure that stops short of a sample line therefore gives no intersection, rather
    ''' than one on an extended line.
    ''' </summary>
    Dim m_intersectType As Intersect = Intersect.OnBothOperands
    ''' <summary>
    ''' Filled by GetFigureStaOffsets just before the copy; the table stays empty when no figure is
    ''' picked for that side.
    ''' </summary>
    Dim m_dStaOffsets_Left As New Dictionary(Of String, Double) ' key=station string (if equation, then station shows equation) Value=offset
    Dim m_dStaOffsets_Right As New Dictionary(Of String, Double) ' key=station string (if equation, then station shows equation) Value=offset

    Public Property DestinationSurface As AeccTinSurface
        Get
            Return m_destinationSurface
        End Get
        Set(ByVal value As AeccTinSurface)
            m_destinationSurface = value
        End Set
    End Property

    ''' <summary>
    ''' UpdateData also overwrites the surface style and section style from the destination surface
    ''' combo, so values set through these properties last only until the next read.
    ''' </summary>
    Public Property DestinationSurfaceStyle As AeccSurfaceStyle
        Get
            Return m_surfaceStyle
        End Get
        Set(ByVal value As AeccSurfaceStyle)
            m_surfaceStyle = value
        End Set
    End Property

    Public Property DestinationSurfaceSectionStyle As AeccSectionStyle
        Get
            Return m_sectionStyle
        End Get
        Set(ByVal value As AeccSectionStyle)
            m_sectionStyle = value
        End Set
    End Property

    Private Sub ControlCopySurface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' At design time there is no running editor to reach through the parent form, so
        ' initialization stops here.
        If Me.DesignMode Then Return
        m_parent = DirectCast(Me.ParentForm, FormEditSectionSurfaces)
        ' m_ssi and the sample lines must be set before the controls below get values. Assigning
        ' text or a selected index raises the change handlers, and the combo handlers call
        ' ValidateOffsets, which reads m_ssi.
        m_ssi = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo
        m_allSurfaces = m_parent.Editor.Surfaces

        m_align = m_ssi.Alignment
        m_sampleLineGroup = m_ssi.SampleLineGroup
        m_sampleLines = m_sampleLineGroup.SampleLines
        ' The precision is a count of decimal places used by Math.Round below; for example,
        ' precision 3 shows 1.23456 as 1.235.
        m_iDistPrec = m_parent.Editor.CivilDocument.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Precision.Value

        ' m_dVO is still 0 here. If this changes the text, m_txtVO_TextChanged parses 0 and
        ' disables the close-ends check box.
        m_txtVO.Text = Math.Round(m_dVO, m_iDistPrec).ToString
        m_chkVOCloseEnds.Checked = False

        m_chkHO.Checked = False
        ' Both offset boxes receive the same rounded zero. If the text changes, the offset text
        ' handlers see equal left and right text and disable Copy.
        m_txtHO_Left.Text = Math.Round(m_dHO_Left, m_iDistPrec).ToString
        m_txtHO_Right.Text = Math.Round(m_dHO_Right, m_iDistPrec).ToString
        m_txtLeftFeature.Text = ""
        m_txtLeftFeature.Text = ""
        ' If selecting the first option changes the index, the combo handlers fire, so
        ' EnableHorizOffsetOptions and ValidateOffsets already run during load.
        m_cbHO_Options_Left.SelectedIndex = 0
        m_cbHO_Options_Right.SelectedIndex = 0

        ' HO is unchecked at this point, so every horizontal offset control starts disabled.
        EnableHorizOffsetControls(m_chkHO.Checked)
        InitializeChildren()
    End Sub

    ''' <summary>
    ''' For each side whose combo has a selection, enables either the distance controls or the
    ''' figure controls and records the choice in that side's ByDist flag. Only the item text "By
    ''' distance" counts as distance; any other item means a figure. The Copy button is then set by
    ''' a series of rules, where each later rule can overturn an earlier one.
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

        ' When both sides use distances, equal values disable Copy and different values enable it.
        ' For example, -5 and 5 enable it, while 3 and 3 disable it.
        If m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist And m_dHO_Left = m_dHO_Right Then
            ButtonCopy.Enabled = False
        ElseIf m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist And m_dHO_Left <> m_dHO_Right Then
            ButtonCopy.Enabled = True
        End If

        ' A side set to use a figure that has no figure picked disables Copy. A picked left figure
        ' enables Copy only when the right side uses a distance. When both sides use figures and
        ' both are picked, none of these rules enables Copy, so it keeps its previous state.
        If m_svFig_L Is Nothing AndAlso m_bIsLeftOffsetByDist = False Then
            ButtonCopy.Enabled = False
        ElseIf m_svFig_L IsNot Nothing AndAlso m_bIsLeftOffsetByDist = False AndAlso m_bIsRightOffsetByDist = True Then
            ButtonCopy.Enabled = True
        End If

        If m_svFig_R Is Nothing AndAlso m_bIsRightOffsetByDist = False Then
            ButtonCopy.Enabled = False
        ElseIf m_svFig_R IsNot Nothing AndAlso m_bIsRightOffsetByDist = False AndAlso m_bIsLeftOffsetByDist = True Then
            ButtonCopy.Enabled = True
        End If

        ' Final gate that overrides every rule above whenever the last validation failed.
        If Not m_bValidOffsets Then
            ButtonCopy.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Enabling turns on every horizontal control and then calls EnableHorizOffsetOptions, which
    ''' turns off the inactive group on each side; the reverse order would leave both groups
    ''' enabled. Disabling turns everything off without touching Copy.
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
    ''' Reads every input control into the fields used by validation and by the operation. A
    ''' conversion failure ends the outer Try at that point: later fields keep their previous values,
    ''' the data is marked as not usable and the error is kept for Copy to show.
    ''' </summary>
    Private Sub UpdateData()

        ' Reset first, so that a failure in an earlier call does not persist once the controls
        ' hold valid values. m_sDataError is not cleared and keeps the last message.
        m_bDataOK = True
        Try
            m_sFig_L_Name = m_txtLeftFeature.Text
            m_sFig_R_Name = m_txtRightFeature.Text

            m_dVO = Convert.ToDouble(m_txtVO.Text)
            m_bVOCloseEnds = m_chkVOCloseEnds.Checked

            m_bHO = m_chkHO.Checked
            m_dHO_Left = Convert.ToDouble(m_txtHO_Left.Text)
            m_dHO_Right = Convert.ToDouble(m_txtHO_Right.Text)

            ' Each offset moves m_dV_H toward zero: -10 becomes -9.999 and 5 becomes 4.999. Zero
            ' takes the non-negative branch and becomes -0.001.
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

            ' SelectedItem is Nothing when the combo has no selection, and calling ToString on it
            ' then throws, so an unselected combo marks the data as not usable.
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

            ' Index 2 covers the whole sample line collection, and index 0 the current sample line
            ' alone. Any other index runs from the current sample line to the one chosen in
            ' cbStationEnd. For example, with 10 sample lines, All gives indices 0 to 9.
            If m_parent.cbStationOptions.SelectedIndex = 2 Then 'All
                m_dStaStart = m_ssi.SampleLines.Item(0).Station
                m_iStartIndex = 0
                m_dStaEnd = m_ssi.SampleLines.Item(m_ssi.SampleLines.Count - 1).Station
                m_iEndIndex = m_ssi.SampleLines.Count - 1
            ElseIf m_parent.cbStationOptions.SelectedIndex = 0 Then 'Single
                m_iStartIndex = m_ssi.GetCurrentStationIndex
                m_iEndIndex = m_iStartIndex
                m_dStaStart = m_ssi.SampleLine.Station
                m_dStaEnd = m_ssi.SampleLine.Station
            Else 'From Current To
                m_dStaStart = m_ssi.SampleLine.Station
                m_iStartIndex = m_ssi.GetCurrentStationIndex

                ' The end is looked up by its displayed station text. If that station comes before
                ' the current one, m_iEndIndex is below m_iStartIndex, and the inclusive For loops
                ' that use the range run zero times.
                m_iEndIndex = m_ssi.GetAnyStationIndex(m_parent.cbStationEnd.SelectedItem.ToString)
                m_dStaEnd = m_ssi.SampleLines.Item(m_iEndIndex).Station
            End If


            ' Surfaces are looked up by the text shown in the parent's combos. CType throws if the
            ' named surface is not a TIN surface, which ends in the outer Catch.
            m_sourceSurface = CType(m_allSurfaces.Item(m_parent.cbSourceSurface.Text), AeccTinSurface)
            m_destinationSurface = CType(m_allSurfaces.Item(m_parent.cbDestinationSurface.Text), AeccTinSurface)
            m_surfaceStyle = m_allSurfaces.Item(m_parent.cbDestinationSurface.Text).Style

            ' The section style comes from the sampled surface of the sample line group whose name
            ' matches the destination surface. Errors here are ignored so they cannot mark the
            ' data as not usable; with no match, m_sectionStyle keeps its earlier value.
            Try
                Dim sampledSurface As AeccSampledSurface
                Dim i As Integer
                For i = 0 To m_sampleLineGroup.SampledSurfaces.Count - 1

                    sampledSurface = m_sampleLineGroup.SampledSurfaces.Item(i)

                    If sampledSurface.Surface.Name = m_parent.cbDestinationSurface.Text Then
                        m_sectionStyle = sampledSurface.SectionStyle
                        Exit For
                    End If

                Next
            Catch ex As Exception

            End Try

        Catch ex As Exception
            m_bDataOK = False
            m_sDataError = ex.Message
        End Try
    End Sub

    Private Sub EnableEditOptionControls()
        ' Copy is enabled exactly when both the source combo and the destination combo on the
        ' parent form have a selection.
        ButtonCopy.Enabled = If(m_parent.cbSourceSurface.SelectedIndex >= 0 AndAlso m_parent.cbDestinationSurface.SelectedIndex >= 0, True, False)
    End Sub

    Friend Sub InitializeChildren()
        EnableChildren()
    End Sub

    Private Sub EnableDetectOptionControls()
        If m_parent.cbSourceSurface.SelectedIndex >= 0 Then
            ' ready to enable select region method options
        Else
            ' disable select region method options
        End If
    End Sub


    ''' <summary>
    ''' Does nothing when called before Load has set m_parent.
    ''' </summary>
    Friend Sub EnableChildren()
        If m_parent IsNot Nothing Then
            EnableDetectOptionControls()
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the parent form's ValidateComboBox, passing the message it shows when the combo
    ''' fails, and returns that result unchanged.
    ''' </summary>
    Private Function ValidateDetectOptionControls(ByVal comboBoxSourceSurface As ComboBox) As Boolean
        'Check the Combo Boxes against the main form one.

        ' First check the source surface
        If Not m_parent.ValidateComboBox(comboBoxSourceSurface, _
         "No original ground surface selected, please select an original ground surface.") Then
            Return False

        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs its checks in this order: the parent form, this control's own children, the source
    ''' combo, then the destination combo. The first failure returns False and skips the remaining
    ''' checks.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean

        If Not m_parent.ValidateChildren() Then
            Return False
        End If

        If Not MyBase.ValidateChildren() Then
            Return False
        End If

        If Not ValidateDetectOptionControls(m_parent.cbSourceSurface) Then
            Return False
        End If

        If Not ValidateDetectOptionControls(m_parent.cbDestinationSurface) Then
            Return False
        End If

        Return True
    End Function

    Private Sub ButtonCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
        ' Start the operation
        Me.ActiveControl = PictureBoxDummy
        ' The wait display is turned off at the end of this handler on every path that returns
        ' normally, including when validation stops the copy.
        m_parent.SetWaitDisplay(True, "applying changes", False)
        Dim bVO = False
        ' ValidateOffsets re-reads all controls through UpdateData, so the fields used below
        ' reflect the current text. It also sets m_bValidOffsets to False when the data cannot be
        ' read.
        ValidateOffsets()
        ' The read error is shown here. m_bValidOffsets is then also False, so the copy does not
        ' run.
        If Not m_bDataOK Then
            Main.ShowMessageOkError(m_sDataError, m_parent)
        End If
        If m_bValidOffsets Then
            ' this subroutine first needs to set the horizontal offsets as stationing distance offsets; it will then perform the copy operation based on the entire surface sides (left/right unless using offset features)
            m_dStaOffsets_Left = GetFigureStaOffsets(m_svFig_L)
            ' A side with no figure gets an empty table. If any sample line in the range misses a
            ' figure, GetFigureStaOffsets sets m_bValidOffsets to False, which the next check
            ' picks up.
            m_dStaOffsets_Right = GetFigureStaOffsets(m_svFig_R)
            ' ValidateChildren runs the parent and combo checks only after the offsets pass,
            ' because AndAlso short-circuits.
            If m_bValidOffsets AndAlso ValidateChildren() Then
                Dim selectedSourceSurface As String = m_parent.cbSourceSurface.Text
                Dim optionEdit As EditOption = New EditOption
                optionEdit.Initialize()
                ' The options carry names only. Initialize below decides from them whether the
                ' operation can run, and the live objects and values are assigned only after it
                ' returns True.
                optionEdit.SourceSurface = m_sourceSurface.Name
                optionEdit.TargetSurface = String.Empty
                optionEdit.DestinationSurface = m_destinationSurface.Name
                optionEdit.SurfaceStyle = m_destinationSurface.Style.Name

                ' Create the copy surface offset operation
                Dim offsetOperationCopySurfaceOffset As OperationCopySurfaceOffset = CType(m_parent.Editor.OperationManager.CreateOperation(OperationId.CopySurfaceOffset), OperationCopySurfaceOffset)
                ' Check if the operation is valid to perform now.
                If offsetOperationCopySurfaceOffset.Initialize(optionEdit) Then
                    offsetOperationCopySurfaceOffset.SourceSurface = m_sourceSurface
                    offsetOperationCopySurfaceOffset.DestinationSurface = m_destinationSurface
                    offsetOperationCopySurfaceOffset.VO = m_dVO
                    offsetOperationCopySurfaceOffset.CloseEndsVertically = m_bVOCloseEnds
                    offsetOperationCopySurfaceOffset.UseHorizontalOffset = m_bHO
                    offsetOperationCopySurfaceOffset.IsLeftOffsetByDistance = m_bIsLeftOffsetByDist
                    offsetOperationCopySurfaceOffset.IsRightOffsetByDistance = m_bIsRightOffsetByDist
                    ' Both the raw offsets and the adjusted ones are passed on; the adjusted ones
                    ' are moved toward zero by the value given as H_Adjust.
                    offsetOperationCopySurfaceOffset.HO_Left = m_dHO_Left
                    offsetOperationCopySurfaceOffset.HO_Right = m_dHO_Right
                    offsetOperationCopySurfaceOffset.HO_L = m_dHO_L
                    offsetOperationCopySurfaceOffset.HO_R = m_dHO_R
                    offsetOperationCopySurfaceOffset.StationStart = m_dStaStart
                    offsetOperationCopySurfaceOffset.StartIndex = m_iStartIndex
                    offsetOperationCopySurfaceOffset.EndIndex = m_iEndIndex
                    offsetOperationCopySurfaceOffset.SectionStyle = m_sectionStyle
                    offsetOperationCopySurfaceOffset.SurfaceStyle = m_surfaceStyle
                    offsetOperationCopySurfaceOffset.H_Adjust = m_dV_H
                    offsetOperationCopySurfaceOffset.LeftFigure = m_svFig_L
                    offsetOperationCopySurfaceOffset.RightFigure = m_svFig_R
                    offsetOperationCopySurfaceOffset.LeftFeatureStaOffsets = m_dStaOffsets_Left
                    offsetOperationCopySurfaceOffset.RightFeatureStaOffsets = m_dStaOffsets_Right

                    ' Invoke the operation.
                    m_parent.Editor.OperationManager.PerformOperation(offsetOperationCopySurfaceOffset)

                    ' The trailing space ends the command as Enter would, queuing a REGEN so that
                    ' the drawing is redrawn after the operation.
                    m_parent.Editor.Document.SendCommand("_regen ")
                End If
            End If
        End If

        ' End the operation
        m_parent.SetWaitDisplay(False, "...", False)
    End Sub

    ''' <summary>
    ''' Moves focus to the drawing and asks the surface manager for a pick, returning the surface
    ''' straight away on success. On an exception it logs the message, runs EnableChildren again and
    ''' returns Nothing.
    ''' </summary>
    Friend Function SelectSurface() As AeccTinSurface
        Dim surface As AeccTinSurface = Nothing
        EnableChildren()
        Try
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            surface = m_parent.Editor.SurfaceManager.SelectSurface()
            Return surface
        Catch ex As Exception
            m_parent.Editor.EventMessageLogger.LogMessage(
                AeccEventMessageType.aeccEventMessageError,
                "FormEditSectionSurfaces.SelectSurfaceName",
                ex.Message)
        End Try
        EnableChildren()
        Return surface
    End Function


    ''' <summary>
    ''' Prompts for a distance in the drawing. Any status other than OK, such as a cancel, leaves
    ''' the value and the text unchanged.
    ''' </summary>
    Private Sub m_btnVO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_btnVO.Click
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        Dim pdrVO As PromptDoubleResult = Nothing
        Dim pdoVO As PromptDistanceOptions = New PromptDistanceOptions("Pick vertical offset:")

        pdrVO = Main.DocumentEditor.GetDistance(pdoVO)

        If pdrVO.Status = PromptStatus.OK Then
            m_dVO = pdrVO.Value
            ' When the rounded text differs from the old text, m_txtVO_TextChanged parses it back,
            ' so m_dVO ends up holding the rounded value. For example, with precision 2 a pick of
            ' 3.14159 leaves 3.14.
            m_txtVO.Text = Math.Round(m_dVO, m_iDistPrec).ToString
        End If
    End Sub

    Private Sub m_chkVOCloseEnds_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_chkVOCloseEnds.CheckedChanged
        m_bVOCloseEnds = m_chkVOCloseEnds.Checked
    End Sub

    ''' <summary>
    ''' Refreshes the enabled controls first. When HO is turned on, the two offset boxes are then
    ''' compared as text, so "5" and "5.0" count as different and enable Copy. Unchecking leaves
    ''' Copy as it was.
    ''' </summary>
    Private Sub m_chkHO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_chkHO.CheckedChanged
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

    Private Sub m_txtVO_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_txtVO.TextChanged
        Dim sVal As String = m_txtVO.Text
        ' Text that can begin a number but is not one yet ("-", "." or empty) disables Copy
        ' without parsing, so the user can keep typing. Any other text that fails to parse is
        ' replaced by the last good value, rounded, and that assignment raises this handler again
        ' with parseable text.
        If sVal = "-" Or sVal = "." Or sVal = "" Then
            ButtonCopy.Enabled = False
            Return
        End If
        Try
            m_dVO = Convert.ToDouble(sVal)
            ' Closing the ends vertically is offered only for a nonzero vertical offset.
            If m_dVO = 0 Then
                m_chkVOCloseEnds.Enabled = False
            Else
                m_chkVOCloseEnds.Enabled = True
            End If
            ButtonCopy.Enabled = True
        Catch ex As Exception
            m_txtVO.Text = Math.Round(m_dVO, m_iDistPrec).ToString
        End Try
    End Sub

    ''' <summary>
    ''' Same partial-input and revert rules as the vertical offset box. After parsing, Copy is
    ''' disabled when the two boxes hold identical text; numerically equal values written
    ''' differently, such as "2" and "2.00", are left to ValidateOffsets.
    ''' </summary>
    Private Sub m_txtHO_Left_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_txtHO_Left.TextChanged
        Dim sVal As String = m_txtHO_Left.Text
        If sVal = "-" Or sVal = "." Or sVal = "" Then
            ButtonCopy.Enabled = False
            Return
        End If
        Try
            m_dHO_Left = Convert.ToDouble(sVal)
        Catch ex As Exception
            m_txtHO_Left.Text = Math.Round(m_dHO_Left, m_iDistPrec).ToString
        End Try

        If m_txtHO_Left.Text = m_txtHO_Right.Text Then
            ButtonCopy.Enabled = False
        Else
            ButtonCopy.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the left handler for the right offset box, applying the same parse, revert and
    ''' equal-text rules.
    ''' </summary>
    Private Sub m_txtHO_Right_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_txtHO_Right.TextChanged
        Dim sVal As String = m_txtHO_Right.Text
        If sVal = "-" Or sVal = "." Or sVal = "" Then
            ButtonCopy.Enabled = False
            Return
        End If
        Try
            m_dHO_Right = Convert.ToDouble(sVal)
        Catch ex As Exception
            m_txtHO_Right.Text = Math.Round(m_dHO_Right, m_iDistPrec).ToString
        End Try

        If m_txtHO_Left.Text = m_txtHO_Right.Text Then
            ButtonCopy.Enabled = False
        Else
            ButtonCopy.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Prompts for the left distance. On OK it stores the value, writes it rounded to the box,
    ''' re-validates the figures against it and refreshes the control states.
    ''' </summary>
    Private Sub m_btnHO_Left_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_btnHO_Left.Click
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        Dim pdrHO As PromptDoubleResult = Nothing
        Dim pdoHO As PromptDistanceOptions = New PromptDistanceOptions("Pick left horizontal offset:")

        pdrHO = Main.DocumentEditor.GetDistance(pdoHO)

        If pdrHO.Status = PromptStatus.OK Then
            m_dHO_Left = pdrHO.Value
            m_txtHO_Left.Text = Math.Round(m_dHO_Left, m_iDistPrec).ToString
            ValidateOffsets()
            EnableHorizOffsetOptions()
        End If
    End Sub

    ''' <summary>
    ''' Prompts for the right distance. On OK it stores the value, writes it rounded to the box and
    ''' refreshes the control states from it.
    ''' </summary>
    Private Sub m_btnHO_Right_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_btnHO_Right.Click
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        Dim pdrHO As PromptDoubleResult = Nothing
        Dim pdoHO As PromptDistanceOptions = New PromptDistanceOptions("Pick right horizontal offset:")

        pdrHO = Main.DocumentEditor.GetDistance(pdoHO)

        If pdrHO.Status = PromptStatus.OK Then
            m_dHO_Right = pdrHO.Value
            m_txtHO_Right.Text = Math.Round(m_dHO_Right, m_iDistPrec).ToString
            EnableHorizOffsetOptions()
        End If
    End Sub
    ''' <summary>
    ''' Control states are refreshed before ValidateOffsets so the ByDist flags match the new
    ''' choice, and again after it so the final gate uses the new m_bValidOffsets.
    ''' </summary>
    Private Sub m_cbHO_Options_Left_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_cbHO_Options_Left.SelectedIndexChanged
        EnableHorizOffsetOptions()
        ValidateOffsets()
        EnableHorizOffsetOptions()
    End Sub
    Private Sub m_cbHO_Options_Right_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_cbHO_Options_Right.SelectedIndexChanged
        EnableHorizOffsetOptions()
        ValidateOffsets()
        EnableHorizOffsetOptions()
    End Sub

    Private Sub m_btnLeftFeature_Click(sender As Object, e As EventArgs) Handles m_btnLeftFeature.Click

        Dim perLeftFeature As PromptEntityResult = Nothing
        Dim peoLeftFeature As PromptEntityOptions = New PromptEntityOptions(vbCrLf & "Pick left Survey Figure in plan or section view:")
        Dim acTran As Transaction = Nothing
        Dim acDocLock As DocumentLock = Nothing
        Dim acBlkTbl As BlockTable = Nothing
        Dim acBlkTblRec As BlockTableRecord = Nothing
        Dim acEnt As Entity = Nothing
        Dim eType As Type = Nothing
        Dim acDoc As Document = Nothing
        Dim acCurDb As Database = Nothing
        Try

            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            peoLeftFeature.SetRejectMessage("Selected object is not a Survey Figure" & vbCrLf)
            ' With True, only the exact SurveyFigure class is accepted; any other pick shows the
            ' reject message and the prompt repeats.
            peoLeftFeature.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.SurveyFigure), True)

            perLeftFeature = Main.DocumentEditor.GetEntity(peoLeftFeature)

            If perLeftFeature.Status = PromptStatus.OK Then
                acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                ' The document is locked and a transaction opened so the picked object can be
                ' opened through its ObjectId. Nothing is written, so ending the Using blocks
                ' without a commit is enough.
                acDocLock = acDoc.LockDocument
                Using (acDocLock)
                    acCurDb = acDoc.Database
                        acTran = acCurDb.TransactionManager.StartTransaction()
                        Using (acTran)
                            acBlkTbl = CType(acTran.GetObject(acCurDb.BlockTableId, OpenMode.ForRead), BlockTable)

                            ' Open the Block table record Model space
                            acBlkTblRec = CType(acTran.GetObject(acBlkTbl.Item(BlockTableRecord.ModelSpace),
                                             OpenMode.ForRead), BlockTableRecord)

                            ' Get the object ID for the selected point entity from the block table entitiy
                            acEnt = CType(perLeftFeature.ObjectId.GetObject(OpenMode.ForRead), Entity)
                            m_svFig_L = CType(acEnt, Autodesk.Civil.DatabaseServices.SurveyFigure)
                            m_txtLeftFeature.Text = m_svFig_L.Name
                        End Using
                End Using
                ' Re-validates with the new figure, then refreshes which controls and whether Copy
                ' are enabled.
                ValidateOffsets()
                EnableHorizOffsetOptions()
            End If
        Catch ex As Exception
            ' Any failure while picking or opening the object, including the cast, is shown as a
            ' message, and the stored figure stays as it was.
            Main.ShowMessageOkError(ex.Message, m_parent)
        End Try

    End Sub
    ''' <summary>
    ''' Same flow as the left figure handler, storing the picked figure and its name for the right
    ''' side.
    ''' </summary>
    Private Sub m_btnRightFeature_Click(sender As Object, e As EventArgs) Handles m_btnRightFeature.Click
        Dim perRightFeature As PromptEntityResult = Nothing
        Dim peoRightFeature As PromptEntityOptions = New PromptEntityOptions(vbCrLf & "Pick right Survey Figure in plan or section view:")
        Dim acTran As Transaction = Nothing
        Dim acDocLock As DocumentLock = Nothing
        Dim acBlkTbl As BlockTable = Nothing
        Dim acBlkTblRec As BlockTableRecord = Nothing
        Dim acEnt As Entity = Nothing
        Dim acDoc As Document = Nothing
        Dim acCurDb As Database = Nothing
        Try

            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            peoRightFeature.SetRejectMessage("Selected object is not a Survey Figure" & vbCrLf)
            peoRightFeature.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.SurveyFigure), True)

            perRightFeature = Main.DocumentEditor.GetEntity(peoRightFeature)

            If perRightFeature.Status = PromptStatus.OK Then
                acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                acDocLock = acDoc.LockDocument
                Using (acDocLock)
                    acCurDb = acDoc.Database
                        acTran = acCurDb.TransactionManager.StartTransaction()
                        Using (acTran)
                            acBlkTbl = CType(acTran.GetObject(acCurDb.BlockTableId, OpenMode.ForRead), BlockTable)

                            ' Open the Block table record Model space
                            acBlkTblRec = CType(acTran.GetObject(acBlkTbl.Item(BlockTableRecord.ModelSpace),
                                             OpenMode.ForRead), BlockTableRecord)

                            ' Get the object ID for the selected point entity from the block table entitiy
                            acEnt = CType(perRightFeature.ObjectId.GetObject(OpenMode.ForRead), Entity)
                            m_svFig_R = CType(acEnt, Autodesk.Civil.DatabaseServices.SurveyFigure)
                            m_txtRightFeature.Text = m_svFig_R.Name
                        End Using
                End Using
                ValidateOffsets()
                EnableHorizOffsetOptions()
            End If
        Catch ex As Exception
            Main.ShowMessageOkError(ex.Message, m_parent)
        End Try
    End Sub

    ''' <summary>
    ''' Checks that every picked figure crosses each sample line in the station range and lies on
    ''' the correct side of the opposite limit. It sets m_bValidOffsets and the Copy button state.
    ''' m_bValidOffsets starts True when UpdateData succeeded, so with no figures picked, or with the
    ''' horizontal option unchecked, the offsets count as valid.
    ''' </summary>
    Sub ValidateOffsets()
        ' Re-reads the group from m_ssi so the checks use its current sample lines, then refreshes
        ' every field from the controls.
        m_sampleLineGroup = m_ssi.SampleLineGroup
        m_sampleLines = m_ssi.SampleLineGroup.SampleLines
        UpdateData()

        Dim bPointLCopyOK As Boolean = False, bPointLSplitOK As Boolean = False, bPointLLeftOK As Boolean = False,
           bPointRightOK As Boolean = False, bPointDiffLROK As Boolean = False, bPointLEndOK As Boolean = False,
           bPointREndOK As Boolean = False
        Dim svPolyL As Polyline = Nothing, svPolyR As Polyline = Nothing, sMsg As String = ""

        Dim dPointLX As Double = 0
        Dim dPointRX As Double = 0
        Dim PointRightOff As Double = 0
        Dim svLine As New Autodesk.AutoCAD.DatabaseServices.Line
        Dim ptColLeft As New Point3dCollection, ptColRight As New Point3dCollection
        Dim sl As AeccSampleLine = Nothing
        m_bValidOffsets = m_bDataOK
        If Not m_bValidOffsets Then
            ButtonCopy.Enabled = False
            Return
        End If

        ' With no figure picked there is nothing to test against the sample lines, and the Copy
        ' button keeps its current state.
        If m_svFig_L Is Nothing AndAlso m_svFig_R Is Nothing Then
            Return
        End If

        ' If user selects the Horizontal Offset option, then we need to validate the offsets, to be certain the figures intersect each sample line
        If m_chkHO.Checked Then
            ' Both sides by distance with equal values is rejected with a message. The figure
            ' checks below need at least one side that uses a figure.
            If m_dHO_Left = m_dHO_Right And m_bIsLeftOffsetByDist And m_bIsRightOffsetByDist Then
                sMsg = "Copy operation, left and right offset distances cannot be the same value."
                Main.ShowMessageOkError(sMsg, m_parent)
                ButtonCopy.Enabled = False
                m_bValidOffsets = False
                Return
            End If

            ' The lock and transaction stay open for the duration of the checks; nothing is
            ' modified.
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
            Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database = Nothing
            Dim acTran As Transaction = Nothing
            Dim acDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
            Dim acBlkTbl As BlockTable = Nothing
            Dim acBlkTblRec As BlockTableRecord = Nothing
            Try
                doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                acDocLock = doc.LockDocument()

                Using acDocLock
                    acCurDb = doc.Database
                        acTran = acCurDb.TransactionManager.StartTransaction()
                        Using acTran
                            acBlkTbl = CType(acTran.GetObject(acCurDb.BlockTableId, OpenMode.ForRead), BlockTable)
                            acBlkTblRec = CType(acTran.GetObject(acBlkTbl.Item(BlockTableRecord.ModelSpace),
                                                        OpenMode.ForRead), BlockTableRecord)

                            ' Left Figure - if user selects horizontal offset figures by feature, then we need to check these against each sample line. (this check avoids sample lines that don't intersect the features)
                            If m_svFig_L IsNot Nothing AndAlso Not m_bIsLeftOffsetByDist AndAlso m_bIsRightOffsetByDist Then
                                ' Runs only for a left figure combined with a right distance. Each
                                ' sample line in the range becomes a segment, and the first
                                ' intersection with the figure is turned into a signed offset,
                                ' which must be less than the right distance. For example, a right
                                ' distance of 10 and a crossing at offset 12 fails at that station
                                ' and stops the loop.
                                svPolyL = convertFigureToPolyline(m_svFig_L)
                                For x As Integer = m_iStartIndex To m_iEndIndex ' every sample line in the range, including the first and last, must cross the feature
                                    sl = m_sampleLines(x)
                                    ptColLeft = New Point3dCollection
                                    dPointLX = 0 : PointRightOff = 0
                                    svLine = convertSampleLineToLine(sl)
                                    svPolyL.IntersectWith(svLine, m_intersectType, ptColLeft, IntPtr.Zero, IntPtr.Zero)
                                    If ptColLeft.Count > 0 Then
                                        bPointLLeftOK = True
                                        ' StationOffset returns the station in its third argument,
                                        ' which is discarded here, and the offset in the fourth.
                                        m_align.StationOffset(ptColLeft.Item(0).X, ptColLeft.Item(0).Y, PointRightOff, dPointLX)
                                        If dPointLX < m_dHO_Right Then
                                            bPointLCopyOK = True
                                        Else
                                            bPointLCopyOK = False
                                        End If
                                        If Not bPointLCopyOK Then
                                            sMsg = "Copy operation, offsets of the left feature are not less than the specified right offset value."
                                            Main.ShowMessageOkError(sMsg, m_parent)
                                            ButtonCopy.Enabled = False
                                            m_bValidOffsets = False
                                            Exit For
                                        Else
                                            ' good to go so do nothing
                                        End If
                                    Else
                                        ' A sample line that the figure does not reach fails the
                                        ' range check, and the loop stops after the message.
                                        bPointLLeftOK = False
                                    End If
                                    If Not bPointLLeftOK Then
                                        sMsg = "Copy operation, left feature is not greater than or equal to the specified station range."
                                        Main.ShowMessageOkError(sMsg, m_parent)
                                        ButtonCopy.Enabled = False
                                        m_bValidOffsets = False
                                        Exit For
                                    End If
                                Next
                            End If

                            ' Right Figure - if user selects horizontal offset figures by feature, then we need to check these against each sample line.(this check avoids sample lines that don't intersect the features)
                            If m_svFig_R IsNot Nothing AndAlso Not m_bIsRightOffsetByDist AndAlso m_bIsLeftOffsetByDist Then
                                ' Mirror of the left check: the right figure's offset at each
                                ' sample line must exceed the left distance. For example, a left
                                ' distance of -8 with a crossing at -10 fails.
                                svPolyR = convertFigureToPolyline(m_svFig_R)
                                For x As Integer = m_iStartIndex To m_iEndIndex
                                    sl = m_sampleLines(x)
                                    svLine = convertSampleLineToLine(sl)
                                    ptColRight = New Point3dCollection
                                    dPointRX = 0 : PointRightOff = 0
                                    svPolyR.IntersectWith(svLine, m_intersectType, ptColRight, IntPtr.Zero, IntPtr.Zero)
                                    If ptColRight.Count > 0 Then
                                        bPointREndOK = True ' Need to do a check to make sure the start figure end is within the sample line size
                                        m_align.StationOffset(ptColRight.Item(0).X, ptColRight.Item(0).Y, PointRightOff, dPointRX)
                                        If dPointRX > m_dHO_Left Then
                                            bPointRightOK = True
                                        Else
                                            bPointRightOK = False
                                        End If
                                        If Not bPointRightOK Then
                                            sMsg = "Copy operation, offsets of the right feature are not greater than the specified left offset value."
                                            Main.ShowMessageOkError(sMsg, m_parent)
                                            ButtonCopy.Enabled = False
                                            m_bValidOffsets = False
                                            Exit For
                                        Else
                                            ' good to go so do nothing

                                        End If
                                    Else
                                        bPointREndOK = False
                                    End If
                                    If Not bPointREndOK Then ' offset features don't intersect the sample line
                                        sMsg = "Copy operation, right feature is not greater than or equal to the specified station range."
                                        Main.ShowMessageOkError(sMsg, m_parent)
                                        ButtonCopy.Enabled = False
                                        m_bValidOffsets = False
                                        Exit For
                                    End If
                                    If Not bPointRightOK Then
                                        Exit For
                                    End If
                                Next
                            End If

                            ' check to see if left and right are same thing
                            If m_svFig_L IsNot Nothing AndAlso m_svFig_R IsNot Nothing AndAlso Not m_bIsLeftOffsetByDist AndAlso Not m_bIsRightOffsetByDist Then
                                ' Picking the same figure for both sides is rejected before any
                                ' geometry is built.
                                If m_svFig_L.ObjectId = m_svFig_R.ObjectId Then
                                    sMsg = "Copy operation, left and right offset features cannot be the same."
                                    Main.ShowMessageOkError(sMsg, m_parent)
                                    m_bValidOffsets = False
                                    ButtonCopy.Enabled = False
                                    m_bValidOffsets = False
                                End If

                                If m_bValidOffsets Then
                                    svPolyL = convertFigureToPolyline(m_svFig_L)
                                    svPolyR = convertFigureToPolyline(m_svFig_R)
                                    ' Both figures must cross every sample line, and the left
                                    ' crossing must have the smaller offset. When both miss a
                                    ' line, only the left message appears because of the ElseIf.
                                    ' Any failure at a line stops the loop after its message.
                                    For x As Integer = m_iStartIndex To m_iEndIndex
                                        sl = m_sampleLines(x)
                                        ptColLeft = New Point3dCollection
                                        dPointLX = 0 : ptColRight = New Point3dCollection
                                        dPointRX = 0 : PointRightOff = 0
                                        svLine = convertSampleLineToLine(sl)
                                        svPolyL.IntersectWith(svLine, m_intersectType, ptColLeft, IntPtr.Zero, IntPtr.Zero)
                                        svPolyR.IntersectWith(svLine, m_intersectType, ptColRight, IntPtr.Zero, IntPtr.Zero)
                                        If ptColLeft.Count > 0 And ptColRight.Count > 0 Then
                                            bPointLEndOK = True
                                            bPointREndOK = True
                                            m_align.StationOffset(ptColLeft.Item(0).X, ptColLeft.Item(0).Y, PointRightOff, dPointLX)
                                            m_align.StationOffset(ptColRight.Item(0).X, ptColRight.Item(0).Y, PointRightOff, dPointRX)
                                            If dPointLX < dPointRX Then
                                                bPointDiffLROK = True
                                            Else
                                                bPointDiffLROK = False
                                            End If
                                            If Not bPointDiffLROK Then
                                                sMsg = "Copy operation, offsets of the left feature are not less than the offsets of the right feature."
                                                Main.ShowMessageOkError(sMsg, m_parent)
                                                ButtonCopy.Enabled = False
                                                m_bValidOffsets = False
                                            Else
                                                ' good to go so do nothing
                                            End If
                                        End If
                                        If ptColLeft.Count = 0 Or ptColRight.Count = 0 Then
                                            If ptColLeft.Count = 0 Then
                                                bPointLEndOK = False
                                                If Not bPointLEndOK Then
                                                    sMsg = "Copy operation, left feature is not greater than or equal to the specified station range"
                                                    Main.ShowMessageOkError(sMsg, m_parent)
                                                    ButtonCopy.Enabled = False
                                                    m_bValidOffsets = False
                                                End If
                                            ElseIf ptColRight.Count = 0 Then
                                                bPointREndOK = False
                                                If Not bPointREndOK Then
                                                    sMsg = "Copy operation, right feature is not greater than or equal to the specified station range."
                                                    Main.ShowMessageOkError(sMsg, m_parent)
                                                    ButtonCopy.Enabled = False
                                                    m_bValidOffsets = False
                                                End If
                                            End If
                                        End If
                                        If Not m_bValidOffsets Then
                                            Exit For
                                        End If
                                    Next
                                End If

                            End If
                        End Using

                End Using

                ' Copy is enabled only when every check passed; each failure above has already
                ' disabled it.
                If m_bValidOffsets Then
                    ButtonCopy.Enabled = True
                End If

            Catch ex As Exception
                ' Exceptions from the lock, the geometry conversion or the intersections land here
                ' and are shown as a message.
                If acTran IsNot Nothing Then acTran.Dispose()
                If acDocLock IsNot Nothing Then acDocLock.Dispose()
                Main.ShowMessageOkError(ex.Message, m_parent)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Builds an in-memory line from the sample line's first vertex to its last, ignoring any
    ''' vertices in between. Only X and Y of each Location array are used, and Z is set to 0 so the
    ''' line lies in the same plane as the flattened figure polylines.
    ''' </summary>
    Private Function convertSampleLineToLine(sl As AeccSampleLine) As Autodesk.AutoCAD.DatabaseServices.Line
        Dim ptCol As New List(Of Double), ptCol3D As New List(Of Double)
        Dim svLine As New Autodesk.AutoCAD.DatabaseServices.Line
        Dim slStartPt As New Point3d, slEndPt As New Point3d

        ptCol.Add(CType(sl.Vertices.Item(0).Location, Double())(0))
        ptCol.Add(CType(sl.Vertices.Item(0).Location, Double())(1))
        ptCol.Add(0)

        ptCol3D.Add(CType(sl.Vertices.Item(sl.Vertices.Count - 1).Location, Double())(0))
        ptCol3D.Add(CType(sl.Vertices.Item(sl.Vertices.Count - 1).Location, Double())(1))
        ptCol3D.Add(0)

        slStartPt = New Point3d(ptCol.ToArray)
        slEndPt = New Point3d(ptCol3D.ToArray)

        svLine.StartPoint = slStartPt
        svLine.EndPoint = slEndPt

        Return svLine
    End Function
    'Applies to copy and splits when the user has selected offset figures (and precisely intersect between sample lines), the start (== end or beginning and/or end of the offset boundary)
    Private Function convertFigureToPolyline(svFig As Autodesk.Civil.DatabaseServices.SurveyFigure) As Autodesk.AutoCAD.DatabaseServices.Polyline

        ' Rebuilds the figure's base curve as one lightweight polyline at elevation 0. The curve
        ' is exploded; each Line piece becomes a two-vertex polyline, and each Arc piece a
        ' two-vertex polyline whose first vertex carries the arc's bulge. Every piece after the
        ' first is joined onto the first, and pieces of any other type add no vertices.
        Dim poly3D As Polyline3d = Nothing
        Dim polyBase As Polyline = Nothing
        Dim acColObjs As New DBObjectCollection, acColDBObjs As New DBObjectCollection
        Dim acEnt As Entity = Nothing, entity1 As Entity = Nothing
        Dim acObj As DBObject = Nothing
        Dim svPolyBase As Polyline = Nothing

        ' The type is matched exactly, so only a Polyline or Polyline3d base curve is exploded.
        ' For any other type the collection stays empty, entity1 stays Nothing and setting
        ' Elevation throws, which both callers catch.
        If svFig.BaseCurve.GetType Is GetType(Polyline) Then
            'Cast the Database Base curve object to the Polyline object
            polyBase = CType(svFig.BaseCurve, Polyline)
            ' Explode the polyline into its 2 Children (lines, polyline segments, arc, polyline arcs) and append them to the object collection for later use.
            polyBase.Explode(acColObjs)
        ElseIf svFig.BaseCurve.GetType Is GetType(Polyline3d) Then
            'Cast the Database Base curve object to the Polyline object
            poly3D = CType(svFig.BaseCurve, Polyline3d)
            ' Explode the polyline into its 2 Children (lines, polyline segments, arc, polyline arcs) and append them to the object collection for later use.
            poly3D.Explode(acColObjs)
        End If


        Dim i As Integer = 0

        For i = 0 To acColObjs.Count - 1

            ' Get the database object and place it in a temporary variable
            acObj = acColObjs.Item(i)

            Dim resultPoly As Autodesk.AutoCAD.DatabaseServices.Line = Nothing
            Dim resultArc As Autodesk.AutoCAD.DatabaseServices.Arc = Nothing
            Dim linePt1 As New Autodesk.AutoCAD.Geometry.Point2d, linePt2 As New Autodesk.AutoCAD.Geometry.Point2d
            acEnt = CType(acObj, Autodesk.AutoCAD.DatabaseServices.Entity)
            Dim svArcAdded As Autodesk.AutoCAD.DatabaseServices.Polyline = New Autodesk.AutoCAD.DatabaseServices.Polyline
            ' Because the object is an AutoCAD Entity, check if the object is of type Line.  If it is, convert to a polyline
            If acEnt.GetType Is GetType(Autodesk.AutoCAD.DatabaseServices.Line) Then
                resultPoly = CType(acObj, Autodesk.AutoCAD.DatabaseServices.Line)
                linePt1 = New Autodesk.AutoCAD.Geometry.Point2d(resultPoly.StartPoint.X, resultPoly.StartPoint.Y)
                linePt2 = New Autodesk.AutoCAD.Geometry.Point2d(resultPoly.EndPoint.X, resultPoly.EndPoint.Y)
                svArcAdded.AddVertexAt(svArcAdded.NumberOfVertices, linePt1, 0, 0, 0)
                svArcAdded.AddVertexAt(svArcAdded.NumberOfVertices, linePt2, 0, 0, 0)
                ' Because the object is an AutoCAD Entity, check if the object is of type Arc.  If it is, convert to a polyline
            ElseIf acEnt.GetType Is GetType(Autodesk.AutoCAD.DatabaseServices.Arc) Then
                resultArc = CType(acObj, Autodesk.AutoCAD.DatabaseServices.Arc)
                Dim pt1 As New Point3d, pt2 As New Point3d, ptCent As New Point3d, bulge As Double = 0, bIsCW As Boolean = False
                pt1 = resultArc.StartPoint
                pt2 = resultArc.EndPoint
                ptCent = resultArc.Center
                ' The sign of the bulge depends on the arc's direction, so the clockwise test from
                ' the start, end and center points is passed to BulgeFromArc.
                bIsCW = UtilityGeometry.IsArcCW(pt1, pt2, ptCent)
                bulge = UtilityGeometry.BulgeFromArc(resultArc, bIsCW)
                linePt1 = New Autodesk.AutoCAD.Geometry.Point2d(resultArc.StartPoint.X, resultArc.StartPoint.Y)
                linePt2 = New Autodesk.AutoCAD.Geometry.Point2d(resultArc.EndPoint.X, resultArc.EndPoint.Y)
                svArcAdded.AddVertexAt(svArcAdded.NumberOfVertices, linePt1, bulge, 0, 0)
                svArcAdded.AddVertexAt(svArcAdded.NumberOfVertices, linePt2, 0, 0, 0)
            End If
            ' The first piece becomes the result and is kept alive; later pieces are merged into
            ' it by JoinEntity and then disposed.
            If i = 0 Then
                ' Join Entities is a Function that combines a collection of entities to the left most side.
                entity1 = svArcAdded
            Else
                entity1.JoinEntity(svArcAdded)
                svArcAdded.Dispose()
            End If

        Next

        ' The exploded pieces are not in the database, so they are disposed here once their
        ' geometry has been copied.
        For Each explodedObj As DBObject In acColObjs
            explodedObj.Dispose()
        Next

        svPolyBase = CType(entity1, Polyline)
        ' Z values are dropped: the points were copied as 2D, and elevation 0 puts the polyline in
        ' the same plane as the lines from convertSampleLineToLine, so a 3D figure at any height
        ' still meets them.
        svPolyBase.Elevation = 0

        Return svPolyBase
    End Function

    ''' <summary>
    ''' Builds a table of the figure's signed offset at every sample line in the current range,
    ''' keyed by the station text with equations. For example, a range of indices 4 to 6 gives three
    ''' entries. A figure of Nothing gives an empty table.
    ''' </summary>
    Private Function GetFigureStaOffsets(ByVal figure As Autodesk.Civil.DatabaseServices.SurveyFigure) As Dictionary(Of String, Double)

        Dim offset As Double = 0, PointLeftOff As Double = 0
        Dim result As New Dictionary(Of String, Double)
        Dim svLineProj As Autodesk.AutoCAD.DatabaseServices.Line, svPolyProj As Autodesk.AutoCAD.DatabaseServices.Polyline
        Dim ptColLeft As New Point3dCollection

        If figure IsNot Nothing Then
            Try
                svPolyProj = convertFigureToPolyline(figure)
                Dim sl As AeccSampleLine
                ' Relies on m_iStartIndex, m_iEndIndex and m_sampleLines from the last UpdateData,
                ' so ValidateOffsets must run before this.
                For x As Integer = m_iStartIndex To m_iEndIndex
                    sl = m_sampleLines(x)
                    ptColLeft = New Point3dCollection
                    offset = 0 : PointLeftOff = 0
                    svLineProj = convertSampleLineToLine(sl)
                    svPolyProj.IntersectWith(svLineProj, m_intersectType, ptColLeft, IntPtr.Zero, IntPtr.Zero)
                    ' If the sample line misses the figure, Item(0) throws; a repeated station key
                    ' makes Add throw. Either exception lands in the Catch, which shows the
                    ' message, marks the offsets invalid and returns the entries gathered so far.
                    m_align.StationOffset(ptColLeft.Item(0).X, ptColLeft.Item(0).Y, PointLeftOff, offset)
                    result.Add(m_align.GetStationStringWithEquations(sl.Station), offset)
                Next
            Catch ex As Exception
                Main.ShowMessageOkError(ex.Message, m_parent)
                m_bValidOffsets = False
            End Try
        End If
        Return result

    End Function


End Class
