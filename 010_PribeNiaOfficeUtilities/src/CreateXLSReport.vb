' Builds an earthwork material report in Excel from a cross-section XML file kept in the user's
' temp folder. On load and on refresh, the form lists every cross-section station from that file,
' formatted by FmtStation, in a list box. The First and Last buttons trim that list from either
' end to choose the report range. Creating the report reads the file again and keeps the material
' rows of the stations still listed. It then opens a new workbook from the template beside the
' assembly, fills header cells, formats one row block per station, writes running volume totals
' and hands Excel to the user. The list box is the shared state: GetStationDataXML matches its
' items in order against the file, so the list must keep the file's station order.
Imports System.IO
Imports System.Xml

Public Class CreateXLSReport

    ''' <summary>
    ''' Sheet and cell addresses that btnCreate_Click writes into the template. The template must
    ''' contain sheets with these names, or opening the report fails and Excel is quit.
    ''' </summary>
    Private Const ReportSheetName As String = "Material Report"
    Private Const InfoSheetName As String = "Project Info"
    Private Const DefaultMacroCell As String = "F11"
    Private Const ProgressCell As String = "H11"
    Private Const FolderCell As String = "H7"
    Private Const FileCell As String = "H8"

    ''' <summary>
    ''' Station rows start at row 8, and CopyRowSource is that first row, whose formats seed every
    ''' data row below it.
    ''' </summary>
    Private Const FirstStationRow As Integer = 8
    Private Const CopyRowSource As String = "A8:E8"

    Private Const DateCell As String = "D2"
    Private Const InfoCell As String = "A2"
    Private Const ProjectNameCell As String = "B3"
    Private Const DrawingCell As String = "B4"
    Private Const AlignmentCell As String = "B5"
    Private Const SLGCell As String = "D5"
    Private Const Station1Cell As String = "B6"
    Private Const Station2Cell As String = "D6"

    Private Const SettingsRegName As String = "BC_C3D_EW_Report"

#Region "Declarations"

    Private IAMCLOSING As Boolean = False

    Dim sTextTab As String = ""
    Dim sTextComma As String = ""
    Dim strXMLFilename As String
    Dim strXLTXFolder As String
    Dim strXLTXName As String
    Dim strHelpName As String

    Private formToolTip As ToolTip = New ToolTip()
    ''' <summary>
    ''' One-shot timer: it is started with a 5 second interval after a status message, and its tick
    ''' stops it and clears the label.
    ''' </summary>
    Private WithEvents statusTimer As New Timer

#End Region

#Region "Form, Timer, and All Tabs"

    Private Sub CreateXLSReport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        IAMCLOSING = True
    End Sub

    Private Sub TimerEventProcessor(ByVal myObject As Object,
                            ByVal myEventArgs As EventArgs) Handles statusTimer.Tick
        statusTimer.Stop()
        lblStatus.Text = ""
        lblStatus.Refresh()
    End Sub

    Private Sub CreateXLSReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The data file path is fixed to the temp folder, while the template and help file are
        ' looked for in the folder of the running assembly.
        strXMLFilename = Path.Combine(Environ("Temp"), "EarthWorkTemp.xml")
        strXLTXFolder = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        strXLTXName = "GALDALIA EW Reports Template.xltx"
        strHelpName = "BCCreateXLSReport.mht"
        formToolTip.ShowAlways = True
        formToolTip.SetToolTip(btnFirst, "Set the selected station as the first station in the report")
        formToolTip.SetToolTip(btnLast, "Set the selected station as the last station in the report")
        formToolTip.SetToolTip(btnRefresh, "Rescan file and reset station list")
        formToolTip.InitialDelay = 100
        formToolTip.AutoPopDelay = 5000
        formToolTip.ReshowDelay = 100
        formToolTip.ShowAlways = True
        formToolTip.UseAnimation = False
        formToolTip.UseFading = False

        LoadReportStations()

    End Sub
#End Region

#Region "XML File"

    ''' <summary>
    ''' Returns the trimmed text of a list item, which is the form that GetStationDataXML compares
    ''' against the file and the report header shows.
    ''' </summary>
    Private Function GetStation(ByVal index As Integer) As String
        Dim sStation As String = ""
        If lbStations.Items.Count > 0 Then
            ' This is true only for 0 <= index < Count. An out-of-range index or an empty list returns
            ' "".
            If (Enumerable.Range(1, lbStations.Items.Count)).Contains(index + 1) Then
                sStation = lbStations.Items(index).ToString.Trim
            End If
        End If
        Return sStation
    End Function

    ''' <summary>
    ''' Rebuilds the list box from the data file and shows the file's name and last write time. When
    ''' the file is missing, the list stays empty and the labels say so.
    ''' </summary>
    Private Sub LoadReportStations()

        ' GetStationRangeXML replaces this one-element placeholder with one entry per CrossSect.
        Dim Stations(0) As String

        lblStatus.Text = ""
        lbStations.Items.Clear()
        If File.Exists(strXMLFilename) Then
            lblFile.Text = "EarthWorkTemp.xml"
            lblDate.Text = File.GetLastWriteTime(strXMLFilename).ToString("yyyy-MM-dd  hh:mm tt").ToLower

            If GetStationRangeXML(strXMLFilename, Stations) Then

                For Each strSta As String In Stations
                    ' Left padding to 36 characters right-aligns the stations in the list, and
                    ' every reader of the list trims the padding off again.
                    lbStations.Items.Add(strSta.PadLeft(36, " "))
                Next
            End If
        Else
            lblFile.Text = "EarthWorkTemp.xml (file not found)"
            lblDate.Text = ""
        End If

    End Sub
    ''' <summary>
    ''' Reads the header values from the file and returns through StationData one tab-separated
    ''' entry per material for each listed station, in list order. Load errors and missing nodes or
    ''' attributes raise exceptions that reach the caller. When the method does return, its result
    ''' is True.
    ''' </summary>
    Private Function GetStationDataXML(ByRef sDataFile As String,
                                       ByRef StationData() As String,
                                       ByRef ProjectName As String,
                                       ByRef ProjectFolder As String,
                                       ByRef Drawing As String,
                                       ByRef Alignment As String,
                                       ByRef SLG As String,
                                       ByRef NumMaterials As Integer) As Boolean

        Dim nodes As New XmlDocument()
        GetStationDataXML = False
        nodes.Load(sDataFile)
        '<AeccEarthworkXML>
        Dim ProjectStuff As System.Xml.XmlNodeList
        Dim MaterialStuff As System.Xml.XmlNodeList
        Dim SingleStation As System.Xml.XmlNode
        Dim Volume As String
        Dim CumVolume As String
        Dim NumSta As Integer
        Dim ThisSta As String
        Dim Material As String
        Dim counter As Integer
        Dim counter2 As Integer
        Dim Area As String
        Dim root As System.Xml.XmlNode = nodes.DocumentElement

        ' The Project name attribute holds a drawing path. For
        ' C:\Jobs\Bridge\DesignModel\Road.dwg, ProjectName becomes Bridge, the folder before the
        ' DesignModel segment matched in any case. ProjectFolder becomes
        ' C:\Jobs\Bridge\DesignModel and Drawing becomes Road.
        ProjectStuff = root.SelectNodes("//AeccEarthworkXML/Project")
        ProjectName = ProjectStuff.Item(0).Attributes.GetNamedItem("name").Value
        ProjectFolder = ProjectName
        Drawing = ProjectName
        If ProjectName.ToLower.Contains("\designmodel") Then
            ProjectName = ProjectName.Substring(0, ProjectName.ToLower.IndexOf("\designmodel"))
            If ProjectName.Contains("\") Then ProjectName = ProjectName.Substring(ProjectName.LastIndexOf("\") + 1)
        ElseIf ProjectName.ToLower.Contains(".sv$") Then
            ProjectName = "<autosave folder - please save drawing before generating report>"
        End If
        ' An autosave path yields an empty folder, so the report header gets no folder comment.
        If ProjectFolder.ToLower.Contains(".sv$") Then
            ProjectFolder = ""
        End If
        If ProjectFolder.Contains("\") Then ProjectFolder = ProjectFolder.Substring(0, ProjectFolder.LastIndexOf("\"))
        If Drawing.Contains("\") Then
            Drawing = Drawing.Substring(Drawing.LastIndexOf("\") + 1)
            If Drawing.ToLower.EndsWith(".dwg") Then Drawing = Drawing.Substring(0, Drawing.Length - 4)
            ' An autosave name such as Road_1_2_3456.sv$ becomes "<autosave> Road": the extension
            ' and everything from the first _1_ onward are dropped.
            If Drawing.ToLower.EndsWith(".sv$") Then
                Drawing = "<autosave> " & Drawing.Substring(0, Drawing.Length - 4)
                If Drawing.Contains("_1_") Then Drawing = Drawing.Substring(0, Drawing.IndexOf("_1_"))
            End If
        End If
        ProjectStuff = root.SelectNodes("//AeccEarthworkXML/Alignment")
        Alignment = ProjectStuff.Item(0).Attributes.GetNamedItem("name").Value
        ProjectStuff = root.SelectNodes("//AeccEarthworkXML/Alignment/CrossSects")
        SLG = ProjectStuff.Item(0).Attributes.GetNamedItem("name").Value
        ProjectStuff = root.SelectNodes("//AeccEarthworkXML/Alignment/CrossSects/MaterialList/Material")
        NumMaterials = ProjectStuff.Count
        ProjectStuff = root.SelectNodes("//AeccEarthworkXML/Alignment/CrossSects/CrossSect")
        NumSta = ProjectStuff.Count - 1
        ' Sized for NumMaterials entries per listed station. Slots that stay unfilled remain
        ' Nothing, and the caller treats the first such slot as the end of the data.
        ReDim StationData(NumMaterials * lbStations.Items.Count - 1)
        counter = 0
        counter2 = 0
        ' counter points at the next list item still to be matched and advances only on a match.
        ' Stations must therefore appear in the list in the same order as in the file, and
        ' stations outside the trimmed range are passed over. The loop ends early once every
        ' listed station has been matched.
        For x As Integer = 0 To NumSta
            ThisSta = FmtStation(ProjectStuff.Item(x).Attributes.GetNamedItem("sta").Value)
            If ThisSta.Equals(lbStations.Items(counter).ToString.Trim) Then

                MaterialStuff = ProjectStuff.Item(x).SelectNodes("MaterialCrossSects/MaterialCrossSect")
                For Each SingleStation In MaterialStuff
                    Material = SingleStation.Attributes.GetNamedItem("name").Value
                    Area = SingleStation.Attributes.GetNamedItem("area").Value
                    Volume = SingleStation.Attributes.GetNamedItem("volume").Value
                    CumVolume = SingleStation.Attributes.GetNamedItem("cumVolume").Value
                    ' The entry is tab-separated as station, material, area, volume, cumVolume.
                    StationData(counter2) = ThisSta & vbTab & Material & vbTab & Area & vbTab & Volume & vbTab & CumVolume
                    counter2 += 1
                Next
                counter += 1
                If counter >= lbStations.Items.Count Then Exit For
            End If

        Next
        GetStationDataXML = True


    End Function
    ''' <summary>
    ''' Normalizes a station so that two digits sit between the plus sign and the decimal point, and
    ''' a leading + gets a 0 prefix. With a + and more than two digits before the decimal point, the
    ''' plus moves: 1+234.5 becomes 12+34.5. Without a +, the text is parsed as a number, rounded to
    ''' three decimals and formatted, so 1234.5678 becomes 12+34.568. Other text, such as 12+34.50
    ''' or a value with a + but no decimal point, is returned unchanged.
    ''' </summary>
    Private Function FmtStation(ByVal sSta As String) As String

        Dim n, m As Integer
        Dim x As String

        x = If(sSta.Substring(0, 1).Equals("+"), "0" & sSta, sSta)
        n = x.IndexOf("+")
        m = x.IndexOf(".")
        If n > 0 And m > 0 And m > n + 3 Then
            x = x.Substring(0, n) & x.Substring(n + 1, m - n - 3) & "+" & x.Substring(m - 2)
        ElseIf n < 0 Then
            x = Math.Round(CDbl(x), 3).ToString("0+00.000")
        End If
        Return x
    End Function
    ''' <summary>
    ''' Returns every CrossSect station in document order, formatted by FmtStation. The ByRef array
    ''' is replaced rather than appended to.
    ''' </summary>
    Private Function GetStationRangeXML(ByRef sDataFile As String, ByRef Stations() As String) As Boolean

        Dim nodes As New XmlDocument()
        GetStationRangeXML = False
        nodes.Load(sDataFile)
        '<AeccEarthworkXML>

        Dim ProjectStuff As System.Xml.XmlNodeList
        Dim SingleStation As System.Xml.XmlNode
        Dim counter As Long
        Dim root As System.Xml.XmlNode = nodes.DocumentElement

        ProjectStuff = root.SelectNodes("//AeccEarthworkXML/Alignment/CrossSects/CrossSect")
        ReDim Stations(ProjectStuff.Count - 1)
        counter = 0
        For Each SingleStation In ProjectStuff
            Stations(counter) = FmtStation(SingleStation.Attributes.GetNamedItem("sta").Value)
            counter += 1
        Next
        GetStationRangeXML = True

    End Function


#End Region


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        LoadReportStations()
    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click

        Dim Stations(0) As String
        Dim ProjectName As String = ""
        Dim ProjectFolder As String = ""
        Dim Drawing As String = ""
        Dim Alignment As String = ""
        Dim SLG As String = ""
        Dim NumMaterials As Integer
        Dim NumRows As Integer
        Dim MaterialArea As Object(,)

        Dim counter As Integer
        Dim sStationEntry As String

        Dim TotalPerMaterial As Dictionary(Of String, Double)
        Dim NewValue As String

        Dim objExcel As Microsoft.Office.Interop.Excel.Application
        Dim objSheetInfo As Microsoft.Office.Interop.Excel.Worksheet
        Dim objSheetXr As Microsoft.Office.Interop.Excel._Worksheet
        Dim objWorkBook As Microsoft.Office.Interop.Excel._Workbook
        Dim rng As Microsoft.Office.Interop.Excel.Range
        Dim sItemValues() As String
        Dim sLastStation As String

        Dim errUF As Exception
        Dim err As Exception

        ProjectName = ""
        ProjectFolder = ""
        Drawing = ""
        Alignment = ""
        SLG = ""
        ' When the data file is missing, the status line shows a message for 5 seconds and nothing
        ' else happens.
        If File.Exists(strXMLFilename) Then
            lblStatus.Text = "Reading data and creating Excel report ..."
            lblStatus.Refresh()
            If Not GetStationDataXML(strXMLFilename, Stations, ProjectName, ProjectFolder, Drawing, Alignment, SLG, NumMaterials) Then
                Exit Sub
            End If
        Else
            lblStatus.Text = "No report created"
            statusTimer.Interval = 5000
            statusTimer.Start()
            Exit Sub
        End If

        ' If the template cannot be opened or lacks either sheet, the new, still hidden Excel
        ' instance is quit before the error is rethrown.
        objExcel = New Microsoft.Office.Interop.Excel.Application
        Try
            objWorkBook = objExcel.Workbooks.Add(Path.Combine(strXLTXFolder, strXLTXName))
            objExcel.ScreenUpdating = False

            objSheetXr = objWorkBook.Worksheets(ReportSheetName)
            objSheetInfo = objWorkBook.Worksheets(InfoSheetName)
        Catch
            objExcel.DisplayAlerts = False
            objExcel.Quit()
            objExcel = Nothing
            Throw
        End Try

        objSheetXr.Range(DateCell).Value = Now

        ' The header shows the first and last stations still left in the list.
        objSheetXr.Range(Station1Cell).Value = GetStation(0)
        objSheetXr.Range(Station2Cell).Value = GetStation(lbStations.Items.Count - 1)

        objSheetInfo.Range(InfoCell).Value = ProjectFolder
        objSheetInfo.Range(InfoCell).EntireRow.AutoFit()

        objSheetXr.Range(ProjectNameCell).Value = ProjectName

        ' Reading Comment on a cell without one gives Nothing, so Delete throws. The empty Catch
        ' lets the template cell pass whether or not it carries a comment.
        Try
            objSheetXr.Range(ProjectNameCell).Comment.Delete()
        Catch errUF
        End Try
        ' The full project folder is shown as a wide cell comment on the project name.
        If ProjectFolder <> "" Then
            objSheetXr.Range(ProjectNameCell).ClearComments()
            objSheetXr.Range(ProjectNameCell).AddComment(ProjectFolder)
            objSheetXr.Range(ProjectNameCell).Comment.Shape.Width = 500
            objSheetXr.Range(ProjectNameCell).Comment.Shape.Height = 25

        End If

        objSheetXr.Range(DrawingCell).Value = Drawing
        objSheetXr.Range(AlignmentCell).Value = Alignment
        objSheetXr.Range(SLGCell).Value = SLG

        ' The template's first data row loses its top and bottom borders and is copied as formats
        ' onto the remaining NumMaterials-1 rows of the first station block. Column A of that
        ' block is then bordered at its top and bottom edges.
        objSheetXr.Range($"A{FirstStationRow}").Cells.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
        objSheetXr.Range($"A{FirstStationRow}").Cells.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone
        objSheetXr.Range(CopyRowSource).Copy()
        objSheetXr.Range($"A{FirstStationRow + 1}:E{FirstStationRow + NumMaterials - 1}").PasteSpecial(Microsoft.Office.Interop.Excel.XlPasteType.xlPasteFormats,
                                                                                      Microsoft.Office.Interop.Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
        objSheetXr.Range($"A{FirstStationRow}:A{FirstStationRow + NumMaterials - 1}").Cells.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
        objSheetXr.Range($"A{FirstStationRow}:A{FirstStationRow + NumMaterials - 1}").Cells.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
        ' The finished block is pasted as formats over the rows of the other stations, and Excel
        ' repeats it because that area is a whole number of blocks. With 3 materials and 4
        ' stations, Stations holds 12 entries and data fills rows 8 to 19. The first block is rows
        ' 8 to 10, and rows 11 to 19 receive three copies.
        If lbStations.Items.Count > 1 Then
            objSheetXr.Range($"A{FirstStationRow}:E{FirstStationRow + NumMaterials - 1}").Copy()
            objSheetXr.Range($"A{FirstStationRow + NumMaterials}:E{FirstStationRow + UBound(Stations)}").PasteSpecial(Microsoft.Office.Interop.Excel.XlPasteType.xlPasteFormats,
                                                                                                   Microsoft.Office.Interop.Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone)
        End If
        ' Leaves copy mode so the copied range is no longer marked.
        objExcel.CutCopyMode = 0

        'Prepare the XLS array
        rng = objSheetXr.Range($"A{FirstStationRow}:E{FirstStationRow + UBound(Stations)}")
        ' The data area is read as one 1-based two-dimensional array, filled in memory and written
        ' back in a single assignment, with one row per StationData entry.
        MaterialArea = rng.Value                        'Get this sheet

        sLastStation = ""
        TotalPerMaterial = New Dictionary(Of String, Double)

        ' The loop stops at the first entry without a tab, which includes unfilled Nothing slots
        ' when the file supplied fewer rows than the array holds.
        NumRows = UBound(Stations)
        For counter = 0 To NumRows
            sStationEntry = Stations(counter)
            'Get all data and feed into sheet and array
            If InStr(sStationEntry, vbTab) > 0 Then
                sItemValues = Split(sStationEntry, vbTab)
                ' The station is written only on the first row of its block, so later material
                ' rows of the same station get a blank station cell.
                If sLastStation = sItemValues(0) Then
                    sItemValues(0) = ""
                Else
                    sLastStation = sItemValues(0)
                End If
                ' For each material, column D gets the entry's volume and column E the running
                ' total of those volumes. The material's first station shows 0 in both columns, so
                ' its own volume is never counted. For example, volumes 10, 20 and 30 give D = 0,
                ' 20, 30 and E = 0, 20, 50. The XML area goes to column C, and cumVolume is not
                ' used.
                If TotalPerMaterial.ContainsKey(sItemValues(1)) Then
                    TotalPerMaterial(sItemValues(1)) = Val(TotalPerMaterial(sItemValues(1))) + CDbl(sItemValues(3))
                    NewValue = sItemValues(3)
                Else
                    TotalPerMaterial.Add(sItemValues(1), "0")
                    NewValue = "0"
                End If

                MaterialArea(counter + 1, 1) = sItemValues(0)
                MaterialArea(counter + 1, 2) = sItemValues(1)
                MaterialArea(counter + 1, 3) = sItemValues(2)
                MaterialArea(counter + 1, 4) = NewValue
                MaterialArea(counter + 1, 5) = TotalPerMaterial(sItemValues(1))
            Else
                Exit For

            End If
        Next
        rng.Value = MaterialArea
        lblStatus.Text = "Viewing Excel report ..."
        lblStatus.Refresh()
        statusTimer.Interval = 5000
        statusTimer.Start()
        ' Excel is made visible and UserControl is set so that it stays open under the user's
        ' control after this method releases its references.
        objExcel.Visible = True
        objExcel.UserControl = True
        objExcel.CutCopyMode = 0
        ' Both sheets are activated in turn and moved to A1, so the report sheet ends up active. A
        ' failure here is ignored because the report data is already written.
        Try
            objSheetInfo.Activate()
            objSheetInfo.Range("A1").Select()
            objWorkBook.Activate()
            With objExcel.ActiveWindow
                .WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlNormal
                .DisplayHorizontalScrollBar = True
                .DisplayVerticalScrollBar = True
            End With
            objSheetXr.Activate()
            objSheetXr.Range("A1").Select()
            objExcel.ActiveWindow.ScrollRow = 1
        Catch err
        End Try
        objExcel.ScreenUpdating = True
        objSheetInfo = Nothing
        objSheetXr = Nothing
        objWorkBook = Nothing

    End Sub

    ''' <summary>
    ''' Removes every item above the selection so that it becomes the first station; selecting index
    ''' 3 removes the first three items. Nothing happens when the first item or no item is selected.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst.Click
        Dim pos As Integer = lbStations.SelectedIndex
        lblStatus.Text = ""
        If pos > 0 And pos < lbStations.Items.Count Then
            For x As Integer = 1 To pos
                lbStations.Items.Remove(lbStations.Items(0))
            Next
            lbStations.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Removes every item below the selection. With 10 items and index 6 selected, 10-6-1 = 3 items
    ''' are removed, leaving indexes 0 to 6. Nothing happens when the last item or no item is
    ''' selected.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLast.Click

        Dim pos As Integer = lbStations.SelectedIndex
        lblStatus.Text = ""
        If pos >= 0 And pos < lbStations.Items.Count - 1 Then
            pos = lbStations.Items.Count - pos - 1

            For x As Integer = 1 To pos
                lbStations.Items.Remove(lbStations.Items(lbStations.Items.Count - 1))
            Next
            lbStations.SelectedIndex = lbStations.Items.Count - 1
        End If

    End Sub

#Region "Material Tab"


    ''' <summary>
    ''' The three labels that describe the data file all open the same context menu at the mouse
    ''' position.
    ''' </summary>
    Private Sub lblXML_MouseDown(sender As Object, e As MouseEventArgs) Handles lblXML.MouseDown
        cmsXML.Show(lblXML, e.Location)
    End Sub
    Private Sub lblFile_MouseDown(sender As Object, e As MouseEventArgs) Handles lblFile.MouseDown
        cmsXML.Show(lblFile, e.Location)
    End Sub
    Private Sub lblDate_MouseDown(sender As Object, e As MouseEventArgs) Handles lblDate.MouseDown
        cmsXML.Show(lblDate, e.Location)
    End Sub
    ''' <summary>
    ''' Opens the XML file, or its folder in the next handler, with the shell's default program.
    ''' </summary>
    Private Sub tsmiFile_Click(sender As Object, e As EventArgs) Handles tsmiFile.Click
        System.Diagnostics.Process.Start(strXMLFilename)
    End Sub

    Private Sub tsmiFolder_Click(sender As Object, e As EventArgs) Handles tsmiFolder.Click
        System.Diagnostics.Process.Start(Path.GetDirectoryName(strXMLFilename))
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ' The help file is expected next to the template in the assembly folder.
        System.Diagnostics.Process.Start(Path.Combine(strXLTXFolder, strHelpName))
    End Sub

#End Region

End Class
