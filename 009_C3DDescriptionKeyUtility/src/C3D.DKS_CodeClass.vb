' Moves Civil 3D point description key sets, survey figure prefix databases and point group
' queries between the drawing and tab-separated text on the Windows clipboard, so the data can be
' edited as a table and pasted back. DefineMainObjects must run first: it captures the active
' document and caches the drawing's angle unit code in AngleType, which the key import and export
' use to convert rotations. LoadCOMObjects must run before any survey method, because those go
' through late-bound COM objects kept in fields, and UnLoadCOMObjects saves and releases them.
' Import paths such as CreateDescriptionKeys and WriteFigurePrefixes check every clipboard row's
' column count and the optional heading row before they write anything. Export paths such as
' ReadDescriptionKey and ReadDatabase emit columns in the order the import paths read them. Public
' methods that start their own transaction first take a document lock into the shared LockObject
' field.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Survey

''' <summary>
''' Holds the active drawing, the Civil document, the COM handles and the cached angle unit that the
''' methods share. An instance is ready for key work only after DefineMainObjects, and for survey
''' work only after LoadCOMObjects as well.
''' </summary>
Public Class CodeClass
    ''' <summary>
    ''' Set by DefineMainObjects. Every lock, transaction, layer table lookup and FindFile call in
    ''' this class goes through this document's database.
    ''' </summary>
    Private AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' Source of the ambient angle settings and of the point and label style collections that
    ''' AddUpdateDescriptionKey looks up or adds to.
    ''' </summary>
    Private CivilDoc As Autodesk.Civil.ApplicationServices.CivilDocument
    ''' <summary>
    ''' Assigned by LoadCOMObjects and cleared by UnLoadCOMObjects. ListSurveyDBFigures and
    ''' GetSurveyDBFiguresObjectId use it to reach the active document's database through COM.
    ''' </summary>
    Private AcadCOMApp As Object
    ''' <summary>
    ''' Survey application object returned by GetInterfaceObject in LoadCOMObjects. It is
    ''' late-bound, so a wrong member name fails only at run time.
    ''' </summary>
    Private AeccSurveyCOMApp As Object
    ''' <summary>
    ''' Active survey document that all survey methods use to reach projects and figure prefix
    ''' databases. It stays Nothing until LoadCOMObjects succeeds.
    ''' </summary>
    Private AeccSurveyCOMDoc As Object
    Private oAeccSurvAppConnection As AeccSurvAppConnection = New AeccSurvAppConnection

    ''' <summary>
    ''' Application COM object captured by DefineMainObjects, separate from AcadCOMApp, which
    ''' LoadCOMObjects sets.
    ''' </summary>
    Private AcadApp As Object
    ''' <summary>
    ''' Shared by every method that locks the document. Each call overwrites it with a new lock and
    ''' disposes that lock before it returns, so nested calls that both lock would replace each
    ''' other's handle.
    ''' </summary>
    Private LockObject As Autodesk.AutoCAD.ApplicationServices.DocumentLock 'AutoCAD document lock

    ''' <summary>
    ''' One of "D", "G" or "R" from GetAngleType. Values are stored in radians, and this code
    ''' decides how the rotation columns are converted on import and export.
    ''' </summary>
    Private AngleType As String

    ''' <summary>
    ''' One row of a figure prefix database as ReadDatabase collects it before sorting. Its six
    ''' fields match, in order, the six clipboard columns that WriteFigurePrefixes accepts.
    ''' </summary>
    Private Structure SurveyPrefixType
        Public Name As String
        Public IsBreakline As Boolean
        Public IsLotline As Boolean
        Public Style As String
        Public Layer As String
        Public Site As String
    End Structure

    ''' <summary>
    ''' Must be called before any method that uses AcadDoc, CivilDoc or AngleType.
    ''' </summary>
    Public Sub DefineMainObjects()
        'Set AutoCAD object
        AcadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication

        AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' CivilDoc has to be assigned before GetAngleType runs, because GetAngleType reads its
        ' ambient settings.
        CivilDoc = CivilApplication.ActiveDocument

        ' Cached once. If the drawing's angle unit changes later, imports and exports keep using
        ' the old code until DefineMainObjects is called again.
        AngleType = GetAngleType()

    End Sub

    ''' <summary>
    ''' Fills the caller's variables with the drawing's ambient angle format, angle unit code and
    ''' precisions. The AngleType parameter hides the field of the same name, so the cached field is
    ''' not changed here.
    ''' </summary>
    Public Sub GetSettings(ByRef AngleType As String, _
    ByRef AngleFormat As String, _
    ByRef AnglePrecision As Integer, _
    ByRef ScalePrecision As Integer)


        ' Maps each angle format to a short text code. Any format not listed, for example one
        ' added by a later API, falls back to "DD".
        Select Case CivilDoc.Settings.DrawingSettings.AmbientSettings.Angle.Format.Value
            Case Autodesk.Civil.AngleFormatType.DecimalDegrees
                AngleFormat = "DD"
            Case Autodesk.Civil.AngleFormatType.DegreesMinutesSeconds
                AngleFormat = "DDMMSS"
            Case Autodesk.Civil.AngleFormatType.DegreesMinutesSecondsSpaced
                AngleFormat = "DD MM SS"
            Case Autodesk.Civil.AngleFormatType.DegreesMinutesSecondsDecimal
                AngleFormat = "DD.MMSS"
            Case Else
                AngleFormat = "DD"
        End Select

        ' Uses the same unit codes as GetAngleType: degrees "D", grads "G", radians "R", and "D"
        ' for anything else.
        Select Case CivilDoc.Settings.DrawingSettings.AmbientSettings.Angle.Unit.Value
            Case Autodesk.Civil.AngleUnitType.Degree
                AngleType = "D"
            Case Autodesk.Civil.AngleUnitType.Grad
                AngleType = "G"
            Case Autodesk.Civil.AngleUnitType.Radian
                AngleType = "R"
            Case Else
                AngleType = "D"
        End Select

        ' Precision values are passed through unchanged as integers, as the ambient settings give
        ' them.
        AnglePrecision = CivilDoc.Settings.DrawingSettings.AmbientSettings.Angle.Precision.Value
        ScalePrecision = CivilDoc.Settings.DrawingSettings.AmbientSettings.Unitless.Precision.Value

    End Sub

    ''' <summary>
    ''' Returns the unit code that decides how rotation values are converted. A degree setting and
    ''' an unrecognised setting both give "D", so both are treated as degrees.
    ''' </summary>
    Public Function GetAngleType() As String

        Select Case CivilDoc.Settings.DrawingSettings.AmbientSettings.Angle.Unit.Value
            Case Autodesk.Civil.AngleUnitType.Grad
                Return "G"
            Case Autodesk.Civil.AngleUnitType.Radian
                Return "R"
            Case Autodesk.Civil.AngleUnitType.Degree
                Return "D"
            Case Else
                Return "D"
        End Select

    End Function

    '****************** Start of Section 2: File Search ******************
    Public Function ACFindFile(ByVal FileSpec As String, _
    ByVal DefaultFolder As String, _
    Optional ByVal FailReturn As String = "") As String

        ' Search order: the given folder first, then the host's support-file search. FailReturn is
        ' returned only when the host search throws.
        Dim sReturn, FilePath As String
        Dim FindAutoCADException As Autodesk.AutoCAD.Runtime.Exception

        sReturn = ""

        'Check the package folder
        If DefaultFolder <> "" Then
            ' If FileSpec is already a rooted path, Path.Combine returns FileSpec unchanged, so an
            ' absolute spec is checked as is.
            FilePath = System.IO.Path.Combine(DefaultFolder, FileSpec)
            If System.IO.File.Exists(FilePath) Then
                sReturn = FilePath
            End If
        End If

        ' An empty DefaultFolder, or a file that is not in that folder, leads to the host search.
        If sReturn = "" Then
            Try
                ' The host search resolves FileSpec against the application's search paths for
                ' this database. A runtime exception, such as a not-found error, is caught and
                ' turned into FailReturn.
                sReturn = HostApplicationServices.Current.FindFile(FileSpec, AcadDoc.Database, FindFileHint.Default)
            Catch FindAutoCADException
                sReturn = FailReturn
            End Try
        End If

        ' The default FailReturn is "", so a caller that gives no fallback gets an empty string
        ' when the file is not found.
        ACFindFile = sReturn

    End Function
    '****************** End of Section 2: File Search ******************

    Public Sub ReadPanorama(ByRef KeyLayers As Dictionary(Of String, String), _
    ByVal DKSName As String)

        ' Reads 15-column rows from the clipboard and records, for each code in column 1, the
        ' layer in column 5 under the key "DKSName.code". ReadDescriptionKey later uses these
        ' pairs to fill in layer names it cannot resolve. Errors are shown in a message box and
        ' end the method before anything is added.
        Dim i, i_start As Integer
        Dim strRows() As String
        Dim strCurRow() As String
        Dim ListBoxText As String
        Dim TableHeadings As Boolean = False
        Dim strEOL As String
        Dim NoMsgs As Boolean

        ' Stays False for the whole method, so the summary message at the end is always shown.
        NoMsgs = False

        'Check clipboard has text
        If Not Clipboard.ContainsText = True Then
            ' Returning early leaves KeyLayers exactly as the caller passed it in.
            MsgBox("Clipboard does not contain any text, please copy the required data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
            Exit Sub
        End If

        'Read data from clipboard
        Try
            ' Clipboard access can fail when another process holds the clipboard, so a failed read
            ' is reported and the method returns.
            ListBoxText = Clipboard.GetText(TextDataFormat.Text)
        Catch ex1 As System.Exception
            MsgBox("Unable to access text from clipboard, please copy the required data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
            Exit Sub
        End Try

        'Determine end of line character
        If ListBoxText.Contains(vbCrLf) Then
            ' CRLF is tested first because text that contains CRLF also contains CR and LF on
            ' their own. Text with no line break splits into a single row.
            strEOL = vbCrLf
        ElseIf ListBoxText.Contains(vbCr) Then
            strEOL = vbCr
        ElseIf ListBoxText.Contains(vbLf) Then
            strEOL = vbLf
        Else
            strEOL = vbCrLf
        End If

        ' Copied table text usually ends with a line break, which leaves an empty last element.
        ' The loops below allow that element.
        strRows = Split(ListBoxText, strEOL)

        'Check if first row is a table heading
        i_start = LBound(strRows)
        ' A heading row is recognised only when it has exactly 15 columns. A first row with any
        ' other count is treated as data and rejected by the column check below.
        If strRows(i_start).Contains(vbTab) Then
            strCurRow = Split(strRows(LBound(strRows)), vbTab)
            If UBound(strCurRow) - LBound(strCurRow) + 1 = 15 Then
                ' The first two headings must match exactly, and the next three only need to
                ' contain the text, all compared in upper case. For example, "Point Label Style
                ' Name" passes the third test.
                If strCurRow(LBound(strCurRow)).ToUpper.Equals("CODE") And _
                strCurRow(LBound(strCurRow) + 1).ToUpper.Equals("STYLE") And _
                strCurRow(LBound(strCurRow) + 2).ToUpper.Contains("POINT LABEL STYLE") And _
                strCurRow(LBound(strCurRow) + 3).ToUpper.Contains("FORMAT") And _
                strCurRow(LBound(strCurRow) + 4).ToUpper.Contains("LAYER") Then
                    ' Skips the heading, so both loops start at the first data row.
                    i_start = i_start + 1
                Else
                    MsgBox("Unexpected column headings in first row, expecting first five headings matching: CODE, STYLE, POINT LABEL STYLE, FORMAT, LAYER", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                    Exit Sub
                End If
            End If
        End If

        'Identify number of columns in data
        For i = i_start To UBound(strRows)
            ' A row without tabs is accepted only as the last row, which covers the empty element
            ' after a trailing line break.
            If Not strRows(i).Contains(vbTab) Then
                If i = UBound(strRows) Then
                    'Last row does not need to contain vbTab
                    Exit For
                End If
                MsgBox("For row " & (i - (LBound(strRows) + 1)).ToString & ", unable to detect multiple columns, separated by tabs, in clipboard row data, please copy at least one row of data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                Exit Sub
            End If
            strCurRow = Split(strRows(i), vbTab)
            ' Every data row must split into exactly 15 fields. For example, a row copied with one
            ' extra column gives 16 and stops the load.
            If UBound(strCurRow) - LBound(strCurRow) + 1 <> 15 Then
                MsgBox("Unexpected number of columns, expecting 15 columns in clipboard data (row " & (i - LBound(strRows)).ToString & ").", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                Exit Sub
            End If
        Next i

        ' Counts only the pairs added by this call. KeyLayers.Count in the final message also
        ' includes pairs from earlier calls.
        Dim KeyCount As Integer = 0

        'Examine all rows
        For i = i_start To UBound(strRows)
            ' Reaching the first row without tabs ends the load. Validation has already ensured
            ' that this can only be the trailing row.
            If Not strRows(i).Contains(vbTab) Then
                'Do nothing - we are finished
                Exit For
            End If

            'Read the current row
            strCurRow = Split(strRows(i), vbTab)

            'Store the layer for this code
            If Not KeyLayers.ContainsKey(DKSName & "." & strCurRow(LBound(strCurRow))) Then
                ' For example, DKSName "Topo", code "TREE" and layer column "V-TREE" give the key
                ' "Topo.TREE" with the value "V-TREE". An existing key is never replaced, so the
                ' first occurrence of a duplicate code is kept.
                KeyLayers.Add(DKSName & "." & strCurRow(LBound(strCurRow)), strCurRow(LBound(strCurRow) + 4))
                KeyCount += 1
            End If

        Next i

        ' Chooses between singular and plural wording from KeyCount. For example, 1 gives "1
        ' code/layer pair has been loaded".
        If NoMsgs = False Then
            'Give user feedback
            MsgBox(String.Format("{0} code/layer pair" & _
                   If(KeyCount = 1, " has", "s have") & _
                   " been loaded from the Panorama clipboard data. A total of {1} pair(s) are now loaded.", KeyCount, KeyLayers.Count), _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Information, _
                   "Loaded")
        End If

    End Sub


    ''' <summary>
    ''' Creates or updates point description keys from 24- or 26-column clipboard rows. With 24
    ''' columns every row goes into sKeySetName. With 26 columns each row names its own set and
    ''' description in its first two columns, so one paste can fill several sets. All writes happen
    ''' in one transaction, which is committed even when a row stops processing, so rows handled
    ''' before the failure are kept.
    ''' </summary>
    Public Sub CreateDescriptionKeys(ByRef MainForm As InputForm,
    ByVal sKeySetName As String,
    ByVal sKeySetDesc As String,
    ByVal Overwrite As Boolean)

        Dim Trans As Transaction
        Dim oPntDesKeySet As PointDescriptionKeySet = Nothing
        Dim oPntDesKeySetColl As PointDescriptionKeySetCollection
        Dim strRows() As String
        Dim strCurRow() As String
        Dim strFullRow() As String
        Dim ListBoxText As String
        Dim i, i_start As Integer
        Dim strEOL As String
        Dim ErrorFlag As Boolean = False

        ' Indexes 0 to 11 count failures by kind as AddUpdateDescriptionKey fills them in. ReDim's
        ' bound is inclusive, so index 12 also exists and receives their total.
        Dim makeErrors() As Integer
        ReDim makeErrors(12)
        Dim NewLayers As String
        Dim LayerError As Boolean = False
        ' The scale parameter read from the first row while deciding whether that row is a heading
        ' or data. Val gives 0 for heading text, which fails the 1 to 9 range test.
        Dim AssignFilter As Integer
        Dim sKeySetName_Last As String
        Dim strCurRow_Len As Integer
        Dim err_msg As String

        ' Zero means the column count is not yet known. It is fixed either by a recognised first
        ' row or by the first data row in the check loop.
        Dim NumColsInClipboard As Integer = 0
        ' Names of sets already prepared in this run. They keep Overwrite from emptying the same
        ' set again when its rows are not next to each other.
        Dim InitialisedSets As New List(Of String)

        'Check clipboard has text
        If Not Clipboard.ContainsText = True Then
            MsgBox("Clipboard does not contain any text, please copy the required data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
            Exit Sub
        End If

        'Read data from clipboard
        Try
            ListBoxText = Clipboard.GetText(TextDataFormat.Text)
        Catch ex1 As System.Exception
            MsgBox("Unable to access text from clipboard, please copy the required data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
            Exit Sub
        End Try

        'Determine end of line character
        If ListBoxText.Contains(vbCrLf) Then
            strEOL = vbCrLf
        ElseIf ListBoxText.Contains(vbCr) Then
            strEOL = vbCr
        ElseIf ListBoxText.Contains(vbLf) Then
            strEOL = vbLf
        Else
            strEOL = vbCrLf
        End If

        strRows = Split(ListBoxText, strEOL)

        'Check if first row is a table heading
        i_start = LBound(strRows)
        If strRows(i_start).Contains(vbTab) Then
            strCurRow = Split(strRows(LBound(strRows)), vbTab)
            ' A 24-column first row is either a heading (CODE, STYLE, ...OVERRIDE...) or data
            ' whose column 9 is a whole number from 1 to 9 and whose column 11 is numeric. For
            ' example, "3" in column 9 passes, while "0" or "12" fails.
            If UBound(strCurRow) - LBound(strCurRow) + 1 = 24 Then
                NumColsInClipboard = 24
                ' Column 9, zero-based index 8, is the scale parameter in the 24-column layout.
                AssignFilter = Val(strCurRow(LBound(strCurRow) + 8))
                ' The heading test runs first. The data test then uses AndAlso before Int, so a
                ' non-numeric column 9 never reaches the conversion.
                If strCurRow(LBound(strCurRow)).ToUpper.Equals("CODE") And
                strCurRow(LBound(strCurRow) + 1).ToUpper.Equals("STYLE") And
                strCurRow(LBound(strCurRow) + 2).ToUpper.Contains("OVERRIDE") Then
                    ' Skips the heading, so row processing starts at the first data row.
                    i_start = i_start + 1
                ElseIf IsNumeric(strCurRow(LBound(strCurRow) + 8)) AndAlso AssignFilter = Int(strCurRow(LBound(strCurRow) + 8)) And AssignFilter > 0 And AssignFilter < 10 And IsNumeric(strCurRow(LBound(strCurRow) + 10)) Then
                    'Do nothing, has correct data on first row and no headers
                Else
                    MsgBox("Unexpected data or unexpected column headings in first row, expecting parameter 1-9 in column 9 and scale factor in column 11 or the first three headings matching: CODE, STYLE, OVERRIDE...", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                    Exit Sub
                End If
            ElseIf UBound(strCurRow) - LBound(strCurRow) + 1 = 26 Then
                ' The 26-column layout has two set columns in front, so every check is shifted two
                ' places: the scale parameter is in column 11 and the scale factor in column 13.
                NumColsInClipboard = 26
                ' Column 11, zero-based index 10, is the scale parameter in the 26-column layout.
                AssignFilter = Val(strCurRow(LBound(strCurRow) + 10))
                ' The heading text must start with PDKS NAME, PDKS DESCRIPTION, CODE and STYLE
                ' exactly, and the fifth heading must contain OVERRIDE.
                If strCurRow(LBound(strCurRow)).ToUpper.Equals("PDKS NAME") And
                strCurRow(LBound(strCurRow) + 1).ToUpper.Equals("PDKS DESCRIPTION") And
                strCurRow(LBound(strCurRow) + 2).ToUpper.Equals("CODE") And
                strCurRow(LBound(strCurRow) + 3).ToUpper.Equals("STYLE") And
                strCurRow(LBound(strCurRow) + 4).ToUpper.Contains("OVERRIDE") Then
                    ' Skips the heading row of the 26-column layout.
                    i_start = i_start + 1
                ElseIf IsNumeric(strCurRow(LBound(strCurRow) + 10)) AndAlso AssignFilter = Int(strCurRow(LBound(strCurRow) + 10)) And AssignFilter > 0 And AssignFilter < 10 And IsNumeric(strCurRow(LBound(strCurRow) + 12)) Then
                    'Do nothing, has correct data on first row and no headers
                Else
                    MsgBox("Unexpected data or unexpected column headings in first row, expecting parameter 1-9 in column 11 and scale factor in column 13 or the first five headings matching: PDKS Name, PDKS Description, CODE, STYLE, OVERRIDE...", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                    Exit Sub
                End If

            End If
        End If

        'Identify number of columns in data
        For i = i_start To UBound(strRows)
            ' Checks every row before anything is written, so a bad row stops the import with the
            ' drawing unchanged.
            If Not strRows(i).Contains(vbTab) Then
                ' Unlike ReadPanorama, the first data row must contain tabs even when it is also
                ' the last row. A paste with no tabs at all is therefore rejected.
                If (Not i = i_start) And i = UBound(strRows) Then
                    'Last row does not need to contain vbTab
                    Exit For
                End If
                MsgBox("For row " & (i - (LBound(strRows) + 1)).ToString & ", unable to detect multiple columns, separated by tabs, in clipboard row data, please copy at least one row of data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                Exit Sub
            End If
            strCurRow = Split(strRows(i), vbTab)
            ' When no recognised first row fixed the count, the first data row sets it. Every
            ' later row must then have the same count.
            If NumColsInClipboard = 0 Then
                NumColsInClipboard = UBound(strCurRow) - LBound(strCurRow) + 1
            Else
                ' A mix of 24- and 26-column rows is rejected, because each row is handled by the
                ' count fixed once.
                If Not NumColsInClipboard = UBound(strCurRow) - LBound(strCurRow) + 1 Then
                    MsgBox("Unexpected number of columns, expecting all clipboard data rows to have either 24 or 26 columns.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                    Exit Sub
                End If
            End If
            ' Rejects any count other than 24 or 26, so a 25-column paste fails on its first row.
            If (NumColsInClipboard <> 24) And (NumColsInClipboard <> 26) Then
                MsgBox("Unexpected number of columns, expecting all clipboard data rows to have either 24 or 26 columns.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                Exit Sub
            End If
        Next i

        ' Only the 24-column layout needs the form values. The 26-column layout takes the set name
        ' and description from each row.
        If NumColsInClipboard = 24 And (sKeySetName.Equals("") Or sKeySetDesc.Equals("")) Then
            'Key set name and description are required
            MsgBox("The clipboard data does not contain a key set name or description, please fill in the required information.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
            Exit Sub
        End If

        ' Starts empty so that the first row's set is looked up. InitKeySet then stores each set
        ' name here, and later rows of the same set skip the lookup.
        sKeySetName_Last = ""

        ' The lock is taken before the transaction starts and is released only after the Using
        ' block has committed.
        LockObject = AcadDoc.LockDocument
        Trans = AcadDoc.Database.TransactionManager.StartTransaction()
        'Start transaction
        Using Trans

            ' Gets the drawing's key set collection once. InitKeySet looks up, adds and removes
            ' sets in it.
            oPntDesKeySetColl = Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection.GetPointDescriptionKeySets(AcadDoc.Database)

            ' Clears every counter, including the total slot, before any row is processed.
            For i = LBound(makeErrors) To UBound(makeErrors) : makeErrors(i) = 0 : Next i

            'Process each row
            NewLayers = ""
            For i = i_start To UBound(strRows)
                ' Percentage through the rows. For example, row 25 of a last index of 50 gives 50.
                MainForm.ProgressVal = 100 * i / UBound(strRows)
                ' The empty element after a trailing line break ends the loop without being
                ' processed.
                If strRows(i).Contains(vbTab).Equals(False) And i.Equals(UBound(strRows)) Then
                    'Do nothing - we are finished
                    Exit For
                End If

                'Read the current row
                strFullRow = Split(strRows(i), vbTab)
                ' For 26 columns, the first two fields become the current set name and
                ' description, and the remaining fields become a 24-field row.
                If NumColsInClipboard = 26 Then
                    'Strip off two left hand fields
                    sKeySetName = strFullRow(LBound(strFullRow))
                    sKeySetDesc = strFullRow(LBound(strFullRow) + 1)
                    ' For example, 26 fields give a length of 24. The copy fills indexes 0 to 23,
                    ' which is the layout AddUpdateDescriptionKey reads. The inclusive ReDim bound
                    ' adds one more element after them.
                    strCurRow_Len = UBound(strFullRow) - LBound(strFullRow) + 1 - 2
                    ReDim strCurRow(strCurRow_Len)
                    ' Copies from the third field onward, so a 26-column row takes the same shape
                    ' as a 24-column row before it is written.
                    System.Array.Copy(strFullRow, LBound(strFullRow) + 2, strCurRow, LBound(strCurRow), strCurRow_Len)
                Else
                    strCurRow = strFullRow
                End If

                'If this is a new key set, then define and empty it to start with...
                If InitKeySet(oPntDesKeySetColl, oPntDesKeySet, sKeySetName, sKeySetDesc, sKeySetName_Last, Overwrite And Not InitialisedSets.Contains(sKeySetName)) = True Then
                    ' Overwrite was passed as true only the first time a set is seen in this run.
                    ' After the set is recorded here, later rows of it update keys without
                    ' emptying the set again.
                    If Not InitialisedSets.Contains(sKeySetName) Then InitialisedSets.Add(sKeySetName)

                    'Populate the PDKS with point description keys
                    If AddUpdateDescriptionKey(Trans, strCurRow, oPntDesKeySet, Overwrite, makeErrors, NewLayers) = True Then
                        ' Goes on to the next row once the key has been written.
                        Continue For
                    Else
                        ' A failure that escapes AddUpdateDescriptionKey stops the remaining rows.
                        ' The transaction is still committed below, so keys from earlier rows
                        ' stay.
                        ErrorFlag = True
                        Exit For
                    End If
                Else
                    ' The set could not be prepared, so no further rows are processed and the
                    ' final success message is not shown.
                    ErrorFlag = True
                    Exit For
                End If
            Next i
            'Now check for errors and list
            For i = LBound(makeErrors) To UBound(makeErrors) - 1
                ' Totals slots 0 to 11 into slot 12, which decides below whether any warning is
                ' shown.
                makeErrors(UBound(makeErrors)) += makeErrors(i)
            Next i
            ' Lists only the kinds with a non-zero count. Each count is shown in brackets, for
            ' example "(3)".
            If makeErrors(UBound(makeErrors)) > 0 Then
                err_msg = "The following errors occurred (number of occurrences):" & vbLf
                If makeErrors(0) > 0 Then err_msg = err_msg & vbLf & "Unable to add description key (" & CStr(makeErrors(0)) & ")"
                If makeErrors(1) > 0 Then err_msg = err_msg & vbLf & "Unable to retrieve existing description key (" & CStr(makeErrors(1)) & ")"
                If makeErrors(2) > 0 Then err_msg = err_msg & vbLf & "Unable to assign point style [<default> assigned] (" & CStr(makeErrors(2)) & ")"
                If makeErrors(3) > 0 Then err_msg = err_msg & vbLf & "Unable to assign point label style [<default> assigned] (" & CStr(makeErrors(3)) & ")"
                If makeErrors(4) > 0 Then err_msg = err_msg & vbLf & "Unable to assign layer [layer ""0"" assigned] (" & CStr(makeErrors(4)) & ")"
                If makeErrors(5) > 0 Then err_msg = err_msg & vbLf & "Unable to assign scale parameter (" & CStr(makeErrors(5)) & ")"
                If makeErrors(6) > 0 Then err_msg = err_msg & vbLf & "Unable to assign fixed scale (" & CStr(makeErrors(6)) & ")"
                If makeErrors(7) > 0 Then err_msg = err_msg & vbLf & "Unable to assign marker rotate parameter (" & CStr(makeErrors(7)) & ")"
                If makeErrors(8) > 0 Then err_msg = err_msg & vbLf & "Unable to assign marker fixed rotation (" & CStr(makeErrors(8)) & ")"
                If makeErrors(9) > 0 Then err_msg = err_msg & vbLf & "Unable to assign label rotate parameter (" & CStr(makeErrors(9)) & ")"
                If makeErrors(10) > 0 Then err_msg = err_msg & vbLf & "Unable to assign label fixed rotation (" & CStr(makeErrors(10)) & ")"
                If makeErrors(11) > 0 Then err_msg = err_msg & vbLf & "Unable to assign other property (" & CStr(makeErrors(11)) & ")"
                ' Style and layer failures can come from names the drawing does not contain, so
                ' the note is added when any of those three counts is non-zero.
                If makeErrors(2) + makeErrors(3) + makeErrors(4) > 0 Then
                    err_msg = err_msg & vbLf & vbLf &
                        "Note that specified layers and styles must exist in the current drawing."
                End If
                ' A warning only. The transaction still commits after it, with the fallback values
                ' that were written.
                MsgBox(err_msg, vbOKOnly + vbInformation, "Warning")
            End If

            'Delete unwanted layers if any have been created
            Do Until NewLayers = ""
                ' NewLayers is a comma-separated list. For example, "A,B" gives "A" on the first
                ' pass and "B" on the second, after which the list is empty and the loop ends.
                If NewLayers.Contains(",") Then
                    ListBoxText = NewLayers.Substring(0, NewLayers.IndexOf(","))
                    NewLayers = NewLayers.Substring(NewLayers.IndexOf(",") + 1)
                Else
                    ListBoxText = NewLayers
                    NewLayers = ""
                End If

                ' Delete_Layer erases a created layer only if Purge reports it as not referenced.
                ' A layer that a key now uses therefore stays.
                Delete_Layer(Trans, ListBoxText)
            Loop

            'Commit the changes
            Trans.Commit()
        End Using
        ' Released after the Using block, so the commit happens while the document is still
        ' locked.
        LockObject.Dispose()

        ' The success message appears only when no row stopped the loop. Per-property warnings do
        ' not prevent it.
        If ErrorFlag = False Then
            MsgBox("Description Key Set(s) have been written/updated", MsgBoxStyle.Information, "Finished")
        End If

    End Sub

    ''' <summary>
    ''' Points itmPDKS at an open, writable key set named sKeySetName and sets its description. A
    ''' missing set is created. When Overwrite is true, an existing set is removed and added again
    ''' so that it starts empty. Each failure shows a message and returns False. When the name
    ''' equals sKeySetName_Last, it returns True at once and leaves itmPDKS on the set opened
    ''' earlier.
    ''' </summary>
    Private Function InitKeySet(ByRef colPDKS As PointDescriptionKeySetCollection,
    ByRef itmPDKS As PointDescriptionKeySet,
    ByRef sKeySetName As String,
    ByRef sKeySetDesc As String,
    ByRef sKeySetName_Last As String,
    ByRef Overwrite As Boolean) As Boolean

        Dim PDKSId As ObjectId
        Dim ExistingPDKS As Boolean = False
        Dim ErrorFlag As Boolean = False

        'Check if we're still processing the same key set
        If sKeySetName = sKeySetName_Last Then
            Return True
        End If

        Try
            ' A failed name lookup and a null or invalid id are both treated as "set does not
            ' exist", which leads to creation below.
            PDKSId = colPDKS(sKeySetName)
            Try
                ExistingPDKS = PDKSId.IsNull.Equals(False) And PDKSId.IsValid
            Catch ex As System.Exception
                ExistingPDKS = False
            End Try
        Catch ex As System.Exception
            ExistingPDKS = False
        End Try

        If ExistingPDKS = True Then
            'DKS Exists
            Try
                ' Removing and adding the set again drops all of its keys. The caller makes sure
                ' this happens at most once per set in a run.
                If Overwrite = True Then
                    'Need to remove existing key set
                    colPDKS.Remove(PDKSId)
                    'And re-create it
                    PDKSId = colPDKS.Add(sKeySetName)
                    ' Recording the name lets the following rows of this set skip the lookup.
                    sKeySetName_Last = sKeySetName
                Else
                    ' Without Overwrite, the existing set and its keys are kept, and
                    ' AddUpdateDescriptionKey updates them one by one.
                    sKeySetName_Last = sKeySetName
                End If
            Catch ex3 As System.Exception
                MsgBox("Unable to overwrite description key set (" & sKeySetName & ").", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                ErrorFlag = True
            End Try
        Else
            'Need to create the new key set
            Try
                ' Creates an empty set under the requested name. A failure, for example from an
                ' invalid name, is reported and returns False.
                PDKSId = colPDKS.Add(sKeySetName)
                sKeySetName_Last = sKeySetName
            Catch ex3 As System.Exception
                MsgBox("Unable to create empty description key set (" & sKeySetName & ").", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                ErrorFlag = True
            End Try
        End If

        If ErrorFlag.Equals(False) Then
            Try
                ' ObjectId.GetObject opens the set through the database's top transaction, which
                ' is the one the caller started.
                itmPDKS = PDKSId.GetObject(OpenMode.ForWrite)
            Catch ex As System.Exception
                MsgBox("Unable to retrieve DKS object and set description (" & sKeySetName & ").", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                ErrorFlag = True
            End Try

            Try
                ' The description is set again each time a set is prepared, so an existing set's
                ' description is replaced by the clipboard or form value.
                itmPDKS.Description = sKeySetDesc
            Catch ex4 As System.Exception
                MsgBox("Unable to set description entry (" & sKeySetName & ").", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                ErrorFlag = True
            End Try
        End If

        ' True only when the set was found or made, opened, and given its description.
        Return ErrorFlag.Equals(False)

    End Function

    ''' <summary>
    ''' Erases the named layer, but only when the database's purge check says nothing references it.
    ''' Missing layers and failed erasures are ignored.
    ''' </summary>
    Public Sub Delete_Layer(ByRef Trans As Autodesk.AutoCAD.DatabaseServices.Transaction,
    ByVal LayerName As String)

        Dim LayerId As ObjectId
        Dim LayerObject As LayerTableRecord = Nothing
        Dim layerTable As LayerTable

        'Open the layer table
        layerTable = CType(Trans.GetObject(AcadDoc.Database.LayerTableId,
        OpenMode.ForWrite), LayerTable)

        'Check if the Layer exists
        If layerTable.Has(LayerName) Then
            'Only erase the layer if it can be purged
            Dim oLayerObjId As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            ' Purge removes from the collection every id that is still referenced. An id that
            ' remains means the layer can be safely erased.
            oLayerObjId = New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            oLayerObjId.Add(layerTable(LayerName))
            AcadDoc.Database.Purge(oLayerObjId)
            ' An empty collection after Purge means the layer is in use, so it is left alone.
            If oLayerObjId.Count > 0 Then
                Dim oLayerTblRec As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
                ' Opened for write through the caller's transaction, so the erasure commits or
                ' rolls back with it.
                oLayerTblRec = Trans.GetObject(oLayerObjId(0), OpenMode.ForWrite)
                Try
                    'Erase the layer, ignoring any failure
                    oLayerTblRec.Erase(True)
                Catch

                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds a layer with the given colour, linetype, lineweight, plot flag and optional plot style
    ''' to lTable inside the caller's transaction. It returns LayerName when the layer was added or
    ''' when a layer of that name already exists, and "" when the name is blank, when there is no
    ''' document, or on any other failure.
    ''' </summary>
    Public Function Create_Layer(ByRef Trans As Autodesk.AutoCAD.DatabaseServices.Transaction,
    ByRef lTable As LayerTable,
    ByVal LayerName As String,
    ByVal LayerColor As Integer,
    ByVal LayerLinetype As String,
    Optional ByVal Description As String = "",
    Optional ByVal LineweightIn As Autodesk.AutoCAD.DatabaseServices.LineWeight = LineWeight.LineWeight035,
    Optional ByVal PlotOn As Boolean = True,
    Optional ByVal PlotStyle As String = "") As String

        Dim LayerId As ObjectId
        Dim LayerObject As LayerTableRecord = Nothing
        Dim plTable As DictionaryWithDefaultDictionary
        Dim ltTable As LinetypeTable = Nothing
        Dim ltId As ObjectId

        ' Returns "" unless a later step succeeds or finds a duplicate name.
        Create_Layer = ""

        'Return if layer name is blank
        If LayerName = "" Then Exit Function

        'Start try block in case create fails
        If AcadDoc Is Nothing Then GoTo EndSubSilent
        ' Runtime exceptions raised anywhere in creation are caught below, so a failure returns ""
        ' instead of throwing.
        Try
            'Create empty Layer Table Record object
            ltTable = CType(Trans.GetObject(AcadDoc.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
            ' A new record that stays outside the database until it is added to lTable.
            LayerObject = New LayerTableRecord

            'Has it got a name?
            LayerObject.Name = LayerName

            'Assign a color to it...
            LayerObject.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.None, LayerColor)

            'Set the linetype
            If LayerLinetype.Length > 0 Then
                ' A linetype that the drawing does not define is skipped, and the layer keeps its
                ' default linetype.
                If ltTable.Has(LayerLinetype) Then
                    ltId = ltTable.Item(LayerLinetype)
                    LayerObject.LinetypeObjectId = ltId
                End If
            End If

            'Set the lineweight
            LayerObject.LineWeight = LineweightIn

            'Set isPlottable status to turn off or on
            LayerObject.IsPlottable = PlotOn

            ' Set the plotstyle name

            Try
                ' Switches CPLOTSTYLE to the requested name, reads that name's id from the plot
                ' style name dictionary, then restores the previous value. Any failure leaves the
                ' layer's default plot style in place.
                If Not PlotStyle = "" Then
                    Dim activePlotStyle As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CPLOTSTYLE")

                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CPLOTSTYLE", PlotStyle)

                    plTable = Trans.GetObject(AcadDoc.Database.PlotStyleNameDictionaryId, OpenMode.ForRead)
                    LayerObject.PlotStyleNameId = plTable.GetAt(PlotStyle)

                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CPLOTSTYLE", activePlotStyle)

                End If
            Catch

            End Try

            'Try to add the new layer.  If it already exists, fall through to end
            '	and return existing name.  Otherwise, return the new name.
            lTable.Add(LayerObject)
            ' The description is written after Add, when the record already belongs to the layer
            ' table.
            LayerObject.Description = Description
            ' Registering the new record with the transaction makes it commit or abort with the
            ' caller's other changes.
            Trans.AddNewlyCreatedDBObject(LayerObject, True)
            ' Reached only after Add succeeded, so the returned name tells the caller the layer
            ' now exists.
            Create_Layer = LayerName
        Catch acadEx As Autodesk.AutoCAD.Runtime.Exception
            'Return the name if the layer already exists
            If acadEx.Message = "eDuplicateRecordName" Then
                ' A duplicate name is found by its exception message text. The existing layer's
                ' name is then returned, and the caller uses that layer.
                Create_Layer = LayerName
            End If
        Finally
            ' The Finally block runs on both success and failure, disposing the managed wrappers
            ' created here.
            If Not (LayerObject Is Nothing) Then LayerObject.Dispose()
            If Not ltTable Is Nothing Then ltTable.Dispose()
        End Try

' Jump target used when no document is set. The function then returns "".
EndSubSilent:

    End Function

    ''' <summary>
    ''' Writes one key from a 24-field row. The fields, counted from 0, are: code; point style and
    ''' apply; label style and apply; format; layer and apply; scale parameter and apply; fixed
    ''' scale and apply; drawing scale; XY; Z; marker rotation parameter and apply; fixed marker
    ''' rotation and apply; label rotation parameter and apply; fixed label rotation and apply;
    ''' clockwise. A Yes/No field is true when its text contains "YES" in any case. A failing
    ''' property adds to its makeErrors slot and gets a default, and the row goes on.
    ''' </summary>
    Public Function AddUpdateDescriptionKey(ByRef Trans As Autodesk.AutoCAD.DatabaseServices.Transaction,
    ByVal sRow() As String,
    ByVal oPntDesKeySet As Autodesk.Civil.DatabaseServices.PointDescriptionKeySet,
    ByVal Overwrite As Boolean,
    ByRef makeErrors() As Integer,
    ByRef CreatedLayers As String) As Boolean

        Dim DKSId As ObjectId
        Dim i As Integer
        Dim oPntDesKey As PointDescriptionKey = Nothing
        Dim DKSExists As Boolean = False
        Dim DKSError As Boolean = False
        Dim lTable As LayerTable

        AddUpdateDescriptionKey = False
        ' With zero-based Split arrays this makes i equal to -1, so i + 1 is the first field and i
        ' + 24 is the last.
        i = LBound(sRow) - 1

        Try
            'Check if point description key exists in key set
            Try
                ' Looks up an existing key by its code. A failed lookup or an invalid id counts as
                ' no key.
                DKSId = oPntDesKeySet(sRow(i + 1))

                Try
                    DKSExists = DKSId.IsNull.Equals(False) And DKSId.IsValid
                Catch
                    DKSExists = False
                End Try
            Catch
                DKSExists = False
            End Try

            ' Without Overwrite, an existing key is updated in place. With Overwrite, InitKeySet
            ' has already emptied the set earlier in the run, so Add normally creates a new key.
            If Overwrite = True Or DKSExists.Equals(False) Then
                'Create/recreate the key
                Try
                    ' A failed add counts in slot 0. DKSId then keeps the value from the lookup
                    ' above.
                    DKSId = oPntDesKeySet.Add(sRow(i + 1))
                Catch ex As System.Exception
                    DKSError = True
                    makeErrors(0) += 1
                End Try
            End If

            If DKSError.Equals(False) Then
                Try
                    ' Opens the key for write in the caller's transaction. All property
                    ' assignments below are made on this object.
                    oPntDesKey = Trans.GetObject(DKSId, OpenMode.ForWrite)
                Catch
                    DKSError = True
                    makeErrors(1) += 1
                End Try
            End If

            'Label and marker style
            If sRow(i + 2).ToUpper.Replace(" ", "").Contains("<DEFAULT>") Then
                ' After upper-casing and removing spaces, text such as "< Default >" becomes
                ' "<DEFAULT>". It clears the point style so that the key uses the default.
                If Not oPntDesKey.StyleId.Equals(ObjectId.Null) Then oPntDesKey.StyleId = ObjectId.Null
                oPntDesKey.ApplyStyleId = sRow(i + 3).ToUpper.Contains("YES")
            Else
                ' Enabled before the style is assigned. The Apply column then sets the final value
                ' below.
                oPntDesKey.ApplyStyleId = True
                Try
                    ' An existing point style is used by name. A missing name is added as a new
                    ' point style, so the key always points at a style of the requested name when
                    ' the add succeeds.
                    If CivilDoc.Styles.PointStyles.Contains(sRow(i + 2)) Then
                        DKSId = CivilDoc.Styles.PointStyles(sRow(i + 2))
                        oPntDesKey.StyleId = DKSId
                    Else
                        oPntDesKey.StyleId = CivilDoc.Styles.PointStyles.Add(sRow(i + 2))
                    End If
                Catch
                    ' A failed lookup or add counts in slot 2 and leaves the key with the default
                    ' style.
                    makeErrors(2) += 1
                    If Not oPntDesKey.StyleId.Equals(ObjectId.Null) Then oPntDesKey.StyleId = ObjectId.Null
                End Try
                ' The final apply flag comes from column 3, whatever happened to the style
                ' assignment.
                oPntDesKey.ApplyStyleId = sRow(i + 3).ToUpper.Contains("YES")
            End If

            ' Label style follows the same rules as point style, using columns 5 and 6. Failures
            ' count in slot 3.
            If sRow(i + 4).ToUpper.Replace(" ", "").Contains("<DEFAULT>") Then
                If Not oPntDesKey.LabelStyleId.Equals(ObjectId.Null) Then oPntDesKey.LabelStyleId = ObjectId.Null
                oPntDesKey.ApplyLabelStyleId = sRow(i + 5).ToUpper.Contains("YES")
            Else
                ' Enabled before the label style is assigned. Column 6 later decides the final
                ' value.
                oPntDesKey.ApplyLabelStyleId = True
                Try
                    ' An existing label style is used by name. A missing name is added as a new
                    ' point label style.
                    If CivilDoc.Styles.LabelStyles.PointLabelStyles.LabelStyles.Contains(sRow(i + 4)) Then
                        DKSId = CivilDoc.Styles.LabelStyles.PointLabelStyles.LabelStyles(sRow(i + 4))
                        oPntDesKey.LabelStyleId = DKSId
                    Else
                        oPntDesKey.LabelStyleId = CivilDoc.Styles.LabelStyles.PointLabelStyles.LabelStyles.Add(sRow(i + 4))
                    End If
                Catch
                    ' A failed label style lookup or add counts in slot 3 and leaves the default
                    ' label style.
                    makeErrors(3) += 1
                    If Not oPntDesKey.LabelStyleId.Equals(ObjectId.Null) Then oPntDesKey.LabelStyleId = ObjectId.Null
                End Try
                oPntDesKey.ApplyLabelStyleId = sRow(i + 5).ToUpper.Contains("YES")
            End If

            'Format
            oPntDesKey.Format = sRow(i + 6)

            'Layer
            lTable = Trans.GetObject(AcadDoc.Database.LayerTableId, OpenMode.ForWrite)
            ' The apply flag is set to true while LayerId is assigned, and is then replaced by the
            ' Apply column. The scale and rotation blocks below follow the same pattern.
            oPntDesKey.ApplyLayerId = True
            Try
                ' A blank layer name, or one containing "<" or ">" such as an exported
                ' "<unknown>", gives layer "0".
                If sRow(i + 7).Trim.Equals("") Or sRow(i + 7).ToUpper.Contains("<") Or _
                sRow(i + 7).ToUpper.Contains(">") Then
                    oPntDesKey.LayerId = lTable.Item("0")
                ElseIf lTable.Has(sRow(i + 7)) Then
                    ' An existing layer is used as it is. A missing one is created with colour 1
                    ' and the Continuous linetype.
                    oPntDesKey.LayerId = lTable.Item(sRow(i + 7))
                ElseIf Create_Layer(Trans, lTable, sRow(i + 7), 1, "Continuous") = sRow(i + 7) Then
                    'Created the layer
                    oPntDesKey.LayerId = lTable.Item(sRow(i + 7))
                    ' Adds the new layer's name to the comma-separated list that
                    ' CreateDescriptionKeys passes to Delete_Layer after all rows are processed.
                    CreatedLayers &= If(CreatedLayers.Length = 0, "", ",") & sRow(i + 7)
                Else
                    'Failed to created the layer
                    makeErrors(4) += 1
                    ' Creation returned another name or "", so the failure is counted in slot 4
                    ' and layer "0" is used.
                    oPntDesKey.LayerId = lTable.Item("0")
                End If
            Catch
                makeErrors(4) += 1
                ' Any exception while resolving the layer also falls back to layer "0" and counts
                ' in slot 4.
                oPntDesKey.LayerId = lTable.Item("0")
            End Try

            'Apply Layer
            oPntDesKey.ApplyLayerId = sRow(i + 8).ToUpper.Contains("YES")

            'Scale Parameter
            oPntDesKey.ApplyScaleXY = True
            ' XY and Z scaling are turned on here. Columns 15 and 16 then set them to their final
            ' values.
            oPntDesKey.ApplyScaleZ = True
            ' Enabled while the parameter is assigned. Column 11 then sets the final flag.
            oPntDesKey.ApplyScaleParameter = True
            Try
                ' The text is converted implicitly. A non-numeric value throws, counts in slot 5
                ' and writes 1 instead.
                oPntDesKey.ScaleParameter = sRow(i + 9)
            Catch
                makeErrors(5) += 1
                oPntDesKey.ScaleParameter = 1
            End Try

            'Apply scale parameter
            oPntDesKey.ApplyScaleParameter = sRow(i + 10).ToUpper.Contains("YES")

            'Fixed scale factor
            oPntDesKey.ApplyFixedScaleFactor = True
            Try
                ' Same conversion rule as the scale parameter. A failure counts in slot 6 and
                ' writes a factor of 1.
                oPntDesKey.FixedScaleFactor = sRow(i + 11)
            Catch
                makeErrors(6) += 1
                oPntDesKey.FixedScaleFactor = 1
            End Try

            'Apply fixed scale factor
            oPntDesKey.ApplyFixedScaleFactor = sRow(i + 12).ToUpper.Contains("YES")

            'Apply drawing scale and XY/Z scaling
            oPntDesKey.ApplyDrawingScale = sRow(i + 13).ToUpper.Contains("YES")
            ' Replaces the true value set before the scale parameter with the row's own XY and Z
            ' flags.
            oPntDesKey.ApplyScaleXY = sRow(i + 14).ToUpper.Contains("YES")
            oPntDesKey.ApplyScaleZ = sRow(i + 15).ToUpper.Contains("YES")

            'Marker rotation parameter
            oPntDesKey.ApplyMarkerRotationParameter = True
            ' Enabled while the parameter is written. Column 18 sets the final flag.
            Try
                ' A non-numeric parameter throws, counts in slot 7 and writes 2 instead.
                oPntDesKey.MarkerRotationParameter = sRow(i + 16)
            Catch
                makeErrors(7) += 1
                oPntDesKey.MarkerRotationParameter = 2
            End Try

            'Apply marker rotation parameter
            oPntDesKey.ApplyMarkerRotationParameter = sRow(i + 17).ToUpper.Contains("YES")

            'Fixed marker rotation
            oPntDesKey.ApplyFixedMarkerRotation = True
            ' Rotations are stored in radians, so the row value is converted from the unit cached
            ' in AngleType.
            Try
                If AngleType = "G" Then
                    ' Grads to radians: 100 grads gives π/2, about 1.5708.
                    oPntDesKey.FixedMarkerRotation = sRow(i + 18) * Math.PI / 200
                ElseIf AngleType = "R" Then
                    ' With a radian drawing unit, the value is stored exactly as typed.
                    oPntDesKey.FixedMarkerRotation = sRow(i + 18)
                Else
                    ' Degrees, the default: 90 gives π/2, about 1.5708. This is the inverse of the
                    ' conversion that ReadDescriptionKey applies on export.
                    oPntDesKey.FixedMarkerRotation = sRow(i + 18) * Math.PI / 180
                End If
            Catch
                makeErrors(8) += 1
                ' A non-numeric rotation counts in slot 8 and gives a rotation of zero.
                oPntDesKey.FixedMarkerRotation = 0#
            End Try

            'Apply fixed marker rotation
            oPntDesKey.ApplyFixedMarkerRotation = sRow(i + 19).ToUpper.Contains("YES")

            'Label rotation parameter
            oPntDesKey.ApplyLabelRotationParameter = True
            ' Label rotation follows the same rules as marker rotation, using columns 21 to 23.
            Try
                ' A non-numeric parameter counts in slot 9 and writes 2 instead.
                oPntDesKey.LabelRotationParameter = sRow(i + 20)
            Catch
                makeErrors(9) += 1
                oPntDesKey.LabelRotationParameter = 2
            End Try

            'Apply label rotation parameter
            oPntDesKey.ApplyLabelRotationParameter = sRow(i + 21).ToUpper.Contains("YES")

            'Fixed label rotation
            oPntDesKey.ApplyFixedLabelRotation = True
            Try
                If AngleType = "G" Then
                    ' Same unit conversion as the marker rotation. For example, 200 grads gives π.
                    oPntDesKey.FixedLabelRotation = sRow(i + 22) * Math.PI / 200
                ElseIf AngleType = "R" Then
                    oPntDesKey.FixedLabelRotation = sRow(i + 22)
                Else
                    oPntDesKey.FixedLabelRotation = sRow(i + 22) * Math.PI / 180
                End If
            Catch
                ' A non-numeric label rotation counts in slot 10 and gives zero.
                makeErrors(10) += 1
                oPntDesKey.FixedLabelRotation = 0#
            End Try

            'Apply fixed label rotation
            oPntDesKey.ApplyFixedLabelRotation = sRow(i + 23).ToUpper.Contains("YES")

            'Other props
            oPntDesKey.RotationDirection =
                If(sRow(i + 24).ToUpper.Contains("YES"), Autodesk.Civil.RotationDirectionType.Clockwise, Autodesk.Civil.RotationDirectionType.CounterClockwise)

            ' Reached only when no exception escaped the per-property handlers. Individual
            ' properties may still have received fallback values.
            AddUpdateDescriptionKey = True
        Catch
            ' Any other failure, such as working on a key that could not be opened, counts in slot
            ' 11. The caller then stops processing rows.
            makeErrors(11) += 1
            AddUpdateDescriptionKey = False
        End Try

        oPntDesKey = Nothing

    End Function

    ''' <summary>
    ''' Exports every key in sKeySet as tab-separated rows in AddUpdateDescriptionKey's column
    ''' order. ReadingAllSetsIndex selects the layout: zero or more puts the set name and
    ''' description in front (26 columns), and a negative value leaves them out (24 columns). Above
    ''' zero, the new rows are added after the existing clipboard text, so repeated calls build up
    ''' several sets. Returns True when at least one key was written. sMsg receives a summary.
    ''' </summary>
    Public Function ReadDescriptionKey(
    ByVal sKeySet As String,
    ByRef KeyLayers As Dictionary(Of String, String), ' To check and correct layer names
    ByRef sMsg As String, ByVal ReadingAllSetsIndex As Integer) As Boolean

        ' Local variables for the export. Counters track missing styles and layers for the summary
        ' in sMsg.
        Dim LayerId As ObjectId
        Dim oPntDesKeySetColl As Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection
        Dim strTemp As String
        Dim ErrorCount As Integer = 0
        Dim dbCount As Integer = 0

        Dim MissingStyleCount As Integer = 0
        Dim MissingPointStyleCount As Integer = 0
        Dim MissingLayerCount As Integer = 0
        Dim CorrectedLayerCount As Integer = 0

        Dim KeySetOutput As String
        Dim KeySetPrefix As String
        Dim ClipboardInput As String
        Dim oLTable As Autodesk.AutoCAD.DatabaseServices.LayerTable

        Dim oLRec As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord
        Dim oPntDesKey As PointDescriptionKey
        Dim oLblStyle As Autodesk.Civil.DatabaseServices.Styles.LabelStyle
        Dim oPntStyle As Autodesk.Civil.DatabaseServices.Styles.PointStyle
        Dim oPntDesKeySet As PointDescriptionKeySet
        Dim objId As ObjectId
        Dim objIds As ObjectIdCollection

        ' Stays False unless the set exists and at least one row was written.
        ReadDescriptionKey = False

        'Read the clipboard first if we are reading all sets
        If ReadingAllSetsIndex > 0 Then
            ' Only the calls with an index above zero keep earlier clipboard text. The first call,
            ' or a single-set export, replaces the clipboard.
            If System.Windows.Forms.Clipboard.ContainsText Then
                ClipboardInput = System.Windows.Forms.Clipboard.GetText(TextDataFormat.Text)
            Else
                ClipboardInput = ""
            End If
        Else
            ClipboardInput = ""
        End If

        'Define readouts
        Try
            ' The lock is taken inside the outer Try, so a failure to lock or to start the
            ' transaction is reported by the last Catch.
            LockObject = AcadDoc.LockDocument

            'Start transaction
            Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

                'Access layers table
                Try
                    ' Opened for read only. The export never writes to the drawing and never
                    ' commits.
                    oLTable = Trans.GetObject(AcadDoc.Database.LayerTableId, OpenMode.ForRead)
                Catch
                    MsgBox("Error retrieving layer table", MsgBoxStyle.Information, "Cannot Continue")
                    ' ENDEX is inside the Using block, so the jump still disposes the transaction
                    ' and releases the lock.
                    GoTo ENDEX
                End Try

                'Access the key set collection
                Try
                    oPntDesKeySetColl = Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection.GetPointDescriptionKeySets(AcadDoc.Database)
                Catch
                    MsgBox("Error retrieving description key sets", MsgBoxStyle.Information, "Cannot Continue")
                    GoTo ENDEX
                End Try

                'Check the key set exists
                Try
                    ' A missing set is reported and nothing is written to the clipboard.
                    If oPntDesKeySetColl.Contains(sKeySet) Then


                        Try
                            oPntDesKeySet = Trans.GetObject(oPntDesKeySetColl(sKeySet), OpenMode.ForRead)
                        Catch ex As System.Exception
                            MsgBox("Error retrieving key set object", MsgBoxStyle.Information, "Cannot Continue")
                            GoTo ENDEX
                        End Try

                        'Access the key sets and descriptions
                        Try
                            KeySetOutput = ""
                            ' For example, set "Topo" with description "Survey codes" gives the
                            ' prefix "Topo", tab, "Survey codes", tab, in front of every row.
                            If ReadingAllSetsIndex >= 0 Then
                                KeySetPrefix = sKeySet & vbTab & oPntDesKeySet.Description.Trim & vbTab
                            Else
                                KeySetPrefix = ""
                            End If

                            ' Keys are exported in the order the set returns their ids.
                            objIds = oPntDesKeySet.GetPointDescriptionKeyIds
                            For Each objId In objIds
                                'Access the point description key
                                Try
                                    oPntDesKey = Trans.GetObject(objId, OpenMode.ForRead)
                                    ' Column order: optional prefix, code, then the same fields
                                    ' AddUpdateDescriptionKey reads, in the same sequence.
                                    strTemp = KeySetPrefix & oPntDesKey.Code

                                    'Point style name
                                    If oPntDesKey.StyleId = ObjectId.Null Then
                                        ' A null style is written as "<default>".
                                        ' AddUpdateDescriptionKey reads that text back by clearing
                                        ' the style.
                                        strTemp &= vbTab & "<default>"
                                    Else
                                        Try
                                            ' An id that cannot be opened is written as
                                            ' "<unknown>" and counted for the summary.
                                            oPntStyle = Trans.GetObject(oPntDesKey.StyleId, OpenMode.ForRead)
                                            strTemp &= vbTab & oPntStyle.Name
                                        Catch
                                            MissingPointStyleCount += 1
                                            strTemp &= vbTab & "<unknown>"
                                        End Try
                                    End If

                                    'Apply point style name
                                    strTemp &= vbTab & IIf(oPntDesKey.ApplyStyleId, "Yes", "No")

                                    'Label style name
                                    If oPntDesKey.LabelStyleId = ObjectId.Null Then
                                        strTemp &= vbTab & "<default>"
                                    Else
                                        Try
                                            ' Label style ids that cannot be opened are also
                                            ' written as "<unknown>" and counted separately from
                                            ' point styles.
                                            oLblStyle = Trans.GetObject(oPntDesKey.LabelStyleId, OpenMode.ForRead)
                                            strTemp &= vbTab & oLblStyle.Name
                                        Catch
                                            MissingStyleCount += 1
                                            strTemp &= vbTab & "<unknown>"
                                        End Try
                                    End If

                                    'Apply label style name
                                    strTemp &= vbTab & IIf(oPntDesKey.ApplyLabelStyleId, "Yes", "No")

                                    'Add format, then the layer name
                                    strTemp &= vbTab & oPntDesKey.Format
                                    Try
                                        ' An unreadable layer id falls to the Catch below, where
                                        ' the KeyLayers map can supply a name.
                                        LayerId = oPntDesKey.LayerId
                                        oLRec = Trans.GetObject(oPntDesKey.LayerId, OpenMode.ForRead)
                                        strTemp &= vbTab & oLRec.Name
                                    Catch ex As System.Exception
                                        ' Uses the layer that ReadPanorama stored under
                                        ' "set.code". For example, "Topo.TREE" gives "V-TREE".
                                        ' Without an entry, "<unknown>" is written, which
                                        ' AddUpdateDescriptionKey later maps to layer "0".
                                        MissingLayerCount += 1
                                        If KeyLayers.ContainsKey(sKeySet & "." & oPntDesKey.Code) Then
                                            strTemp &= vbTab & KeyLayers.Item(sKeySet & "." & oPntDesKey.Code)
                                            CorrectedLayerCount += 1
                                        Else
                                            strTemp &= vbTab & "<unknown>"
                                        End If
                                    End Try

                                    'Apply layer name
                                    strTemp &= vbTab & IIf(oPntDesKey.ApplyLayerId, "Yes", "No")

                                    'Add scale factor
                                    strTemp &= vbTab & oPntDesKey.ScaleParameter.ToString("0")

                                    'Add apply scale factor
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyScaleParameter, "Yes", "No")

                                    'Add fixed scale factor
                                    strTemp &= vbTab & oPntDesKey.FixedScaleFactor.ToString("R")

                                    'Add apply fixed scale factor
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyFixedScaleFactor, "Yes", "No")

                                    'Add apply drawing scale
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyDrawingScale, "Yes", "No")

                                    'Add apply XY scale
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyScaleXY, "Yes", "No")

                                    'Add apply Z scale
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyScaleZ, "Yes", "No")

                                    'Add marker rotation parameter
                                    strTemp &= vbTab & oPntDesKey.MarkerRotationParameter.ToString("0")

                                    'Add apply marker parameter
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyMarkerRotationParameter, "Yes", "No")

                                    'Add Fixed marker rotation
                                    If AngleType = "R" Then
                                        ' The "R" round-trip format means that importing the value
                                        ' again gives back the same stored double.
                                        strTemp &= vbTab & oPntDesKey.FixedMarkerRotation.ToString("R")
                                    ElseIf AngleType = "G" Then
                                        ' Radians to grads, the inverse of the import conversion.
                                        ' For example, π/2 gives 100.
                                        strTemp &= vbTab & (oPntDesKey.FixedMarkerRotation * 200 / Math.PI).ToString("R")
                                    Else
                                        ' Radians to degrees. For example, π/2 gives 90, which
                                        ' import turns back into π/2.
                                        strTemp &= vbTab & (oPntDesKey.FixedMarkerRotation * 180 / Math.PI).ToString("R")
                                    End If

                                    'Add apply fixed marker rotation
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyFixedMarkerRotation, "Yes", "No")

                                    'Add label rotation parameter
                                    strTemp &= vbTab & oPntDesKey.LabelRotationParameter.ToString("0")

                                    'Add apply label rotation parameter
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyLabelRotationParameter, "Yes", "No")

                                    'Add fixed label rotation
                                    If AngleType = "R" Then
                                        ' Label rotation uses the same unit handling as marker
                                        ' rotation.
                                        strTemp &= vbTab & oPntDesKey.FixedLabelRotation.ToString("R")
                                    ElseIf AngleType = "G" Then
                                        ' Radians to grads for the label rotation. For example, π
                                        ' gives 200.
                                        strTemp &= vbTab & (oPntDesKey.FixedLabelRotation * 200 / Math.PI).ToString("R")
                                    Else
                                        ' Radians to degrees for the label rotation. For example,
                                        ' π gives 180.
                                        strTemp &= vbTab & (oPntDesKey.FixedLabelRotation * 180 / Math.PI).ToString("R")
                                    End If

                                    'Add apply fixed label rotation
                                    strTemp &=
                                        vbTab & IIf(
                                            oPntDesKey.ApplyFixedLabelRotation, "Yes", "No")

                                    ' Add rotation direction
                                    strTemp &=
                                        vbTab &
                                        IIf(
                                            oPntDesKey.RotationDirection = Autodesk.Civil.RotationDirectionType.Clockwise,
                                            "Yes", "No")

                                    ' Column order must stay in step with what
                                    ' AddUpdateDescriptionKey reads, so an exported row can be
                                    ' pasted back unchanged. RotationDirection Clockwise is written as
                                    ' "Yes", which reads back as Clockwise. Each row starts with a CRLF
                                    ' that is removed once after the loop.
                                    KeySetOutput &= vbCrLf & strTemp
                                    ' Counts only rows that were fully built. A key that fails
                                    ' partway is left out completely, because the append is the
                                    ' last step in the Try.
                                    dbCount += 1
                                Catch ex As System.Exception
                                    ' Failed keys are counted and reported once after the loop,
                                    ' not one message per key.
                                    ErrorCount += 1
                                End Try
                            Next
                            'Output error count
                            If ErrorCount > 0 Then
                                MsgBox("Error retrieving/parsing key set object or object properties (" & ErrorCount & ")", MsgBoxStyle.Information, "Warning")
                            End If

                            'Write results to clipboard
                            Try
                                'Remove leading blank line
                                If KeySetOutput.StartsWith(vbCrLf) Then
                                    ' Removes the line break in front of the first row, so the
                                    ' output starts directly with data.
                                    KeySetOutput = KeySetOutput.Substring(vbCrLf.Length)
                                End If
                                ' An empty set gives False. The clipboard may still be updated
                                ' below with earlier text.
                                ReadDescriptionKey = KeySetOutput.Length > 0
                                If KeySetOutput.Length > 0 Then
                                    sMsg = "DKS '" & sKeySet & "' copied, " & dbCount & " key(s) read."
                                    ' Point style and label style failures are reported together
                                    ' as one count.
                                    If MissingStyleCount + MissingPointStyleCount <> 0 Then sMsg &=
                                        vbLf & "with " & (MissingStyleCount + MissingPointStyleCount) & " unknown styles"
                                    ' Three cases: every missing layer was filled from KeyLayers,
                                    ' none was, or some were. For example, 3 missing and 2 filled
                                    ' gives "with 3 unknown layer names, 2 of which were
                                    ' corrected...".
                                    If MissingLayerCount > 0 And CorrectedLayerCount = MissingLayerCount Then
                                        sMsg &= vbLf _
                                            & "with " & (MissingLayerCount & " layer name" &
                                                    If(MissingLayerCount = 1, "", "s") _
                                                    & " corrected using Panorama value(s)")
                                    ElseIf MissingLayerCount > 0 And CorrectedLayerCount = 0 Then
                                        sMsg &= vbLf _
                                            & "with " & (MissingLayerCount & " unknown layer name" &
                                                         If(MissingLayerCount = 1, "", "s") _
                                                         & " (see help for solution)")
                                    ElseIf MissingLayerCount > 0 And CorrectedLayerCount > 0 And
                                    CorrectedLayerCount < MissingLayerCount Then
                                        sMsg &= vbLf _
                                            & "with " & (MissingLayerCount & " unknown layer name" &
                                                         If(MissingLayerCount = 1, "", "s")) _
                                                  & ", " & CorrectedLayerCount _
                                                  & " of which were corrected using Panorama value(s)"
                                    End If
                                Else
                                    ' An empty set still returns normally, with this message in
                                    ' sMsg.
                                    sMsg = "Description key set " & sKeySet & " appears to be empty, no keys exported."
                                End If

                                'Append previous clipboard output (empty if we are not reading all sets)
                                If ClipboardInput.Length > 0 Then
                                    ' A line break is added only between earlier text that lacks
                                    ' one and new rows, so appended sets never run into the
                                    ' previous last line.
                                    If ClipboardInput.EndsWith(vbCrLf).Equals(False) Then
                                        If KeySetOutput.Length > 0 Then
                                            ClipboardInput &= vbCrLf
                                        End If
                                    End If
                                    ' Earlier sets come first, so the clipboard keeps the order in
                                    ' which sets were exported.
                                    KeySetOutput = ClipboardInput & KeySetOutput
                                End If

                                If KeySetOutput.Length > 0 Then
                                    ' Written as plain text, which ReadPanorama and
                                    ' CreateDescriptionKeys read back with GetText.
                                    System.Windows.Forms.Clipboard.SetText(KeySetOutput, TextDataFormat.Text)
                                Else
                                    ' With no earlier text and no new rows, the clipboard is
                                    ' emptied instead of being left with unrelated content.
                                    System.Windows.Forms.Clipboard.Clear()
                                End If
                            Catch
                                ' Clipboard write failures are only reported. The return value
                                ' still reflects whether rows were built.
                                MsgBox("Error setting clipboard output", MsgBoxStyle.Information, "Warning")
                            End Try
                        Catch
                            ' Covers failures reading the key ids or building the prefix. Such a
                            ' failure skips the clipboard update.
                            MsgBox("Error retrieving/parsing key set object IDs", MsgBoxStyle.Information, "Cannot Continue")
                            GoTo ENDEX
                        End Try
                    Else
                        ' A missing set is reported as critical and ends the export with False.
                        MsgBox(sKeySet & " does not exist", MsgBoxStyle.Critical, "Cannot Continue")
                        GoTo ENDEX
                    End If
                Catch
                    ' Covers failures in the existence check itself, such as an exception thrown
                    ' by Contains.
                    MsgBox("Error checking existence of specified description key set", MsgBoxStyle.Information, "Cannot Continue")
                    GoTo ENDEX
                End Try

' Every failure path jumps here, so disposal happens whichever step failed.
ENDEX:
                ' The transaction is disposed without a commit, which discards nothing because
                ' nothing was changed. The Using block then disposes it again.
                Trans.Dispose()
            End Using
            ' Reached after the Using block on both success and failure paths inside it.
            LockObject.Dispose()
        Catch
            ' Reports only failures that escaped the inner handlers, such as a lock or transaction
            ' that could not start.
            MsgBox("Error locking document and initiating transaction", MsgBoxStyle.Information, "Cannot Continue")
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 when sKeySet contains a key whose code matches sCode exactly, with case counting.
    ''' It returns -2 when the set does not exist, and 0 in every other case, including exceptions.
    ''' </summary>
    Public Function FindCode(ByVal sKeySet As String, ByVal sCode As String) As Integer

        Dim CodeKeyId As ObjectId
        Dim oPntDesKey As PointDescriptionKey
        Dim oPntDesKeySet As PointDescriptionKeySet
        Dim objId As ObjectId
        Dim objIds As ObjectIdCollection
        Dim oPntDesKeySetColl As Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection

        ' -1 marks "not yet decided". It becomes 0 at the end unless a lookup set 1 or -2.
        FindCode = -1
        'Access the key sets and descriptions
        Try
            LockObject = AcadDoc.LockDocument
            Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()
                Try
                    oPntDesKeySetColl = Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection.GetPointDescriptionKeySets(AcadDoc.Database)
                    ' A missing set gives -2, which lets the caller tell "no such set" apart from
                    ' "no such code".
                    If oPntDesKeySetColl.Contains(sKeySet) Then
                        oPntDesKeySet =
                        Trans.GetObject(
                        oPntDesKeySetColl(sKeySet), OpenMode.ForRead)
                        objIds = oPntDesKeySet.GetPointDescriptionKeyIds
                        For Each objId In objIds
                            'Access the point description key
                            oPntDesKey =
                                Trans.GetObject(objId, OpenMode.ForRead)
                            ' String.Equals is ordinal and case-sensitive, so "tree" does not
                            ' match "TREE". Wildcards in codes are compared as literal text.
                            If oPntDesKey.Code.Equals(sCode) Then
                                ' A match ends the search at once. The jumps below then lead to
                                ' the shared disposal code.
                                FindCode = 1
                                GoTo FoundCode
                            End If
                        Next
                        ' Reached when the loop ends without a match, so the result stays -1 and
                        ' becomes 0 at the end.
                        GoTo ENDX
FoundCode:
                        ' Target of the match jump. It skips straight to the shared disposal code
                        ' with the result 1.
                        GoTo ENDX
                    Else
                        ' The set name was not found in the drawing's key set collection.
                        FindCode = -2
                    End If
                Catch

                End Try
' Exceptions inside the transaction are swallowed, so both normal and failing paths arrive here.
ENDX:
                ' Read-only, so the transaction is disposed without a commit.
                Trans.Dispose()
            End Using
            ' The lock is released here on every path that got as far as the Using block.
            LockObject.Dispose()
        Catch

        End Try

        ' Turns the undecided value into 0, so the caller sees only 1, -2 or 0.
        If FindCode = -1 Then FindCode = 0

    End Function

    ''' <summary>
    ''' For each name in the list that is also a key set, sets the same-named point group's query to
    ''' include the raw descriptions of all the set's codes, each followed by "*". For example,
    ''' codes "TREE*" and "BM" give "BM*,TREE*". Names without a matching key set are skipped
    ''' silently. Returns False after showing a message when an AutoCAD runtime exception occurs.
    ''' </summary>
    Public Function UpdatePointGroups(ByVal listPointGroups As List(Of String)) As Boolean

        Dim DKSId As ObjectId
        Dim oPntDesKey As PointDescriptionKey
        Dim pointDesKeySet As PointDescriptionKeySet
        Dim oPntGroupColl As Autodesk.Civil.DatabaseServices.PointGroupCollection
        Dim oPntDesKeySetColl As Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection
        Dim oPntGroup As Autodesk.Civil.DatabaseServices.PointGroup
        Dim objIds As ObjectIdCollection
        Dim oPntDesKeySetCodeList As List(Of String)
        Dim strCodeList As String

        ' Stays True unless a runtime exception is caught, and decides whether the final message
        ' is shown.
        UpdatePointGroups = True

        Try
            LockObject = AcadDoc.LockDocument
            Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

                Try
                    oPntGroupColl = Autodesk.Civil.DatabaseServices.PointGroupCollection.GetPointGroups(AcadDoc.Database)
                    oPntDesKeySetColl = Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection.GetPointDescriptionKeySets(AcadDoc.Database)

                    ' Each name is used both as a key set name and as a point group name.
                    For Each psName As String In listPointGroups

                        ' A name that is not a key set is skipped without any message.
                        If oPntDesKeySetColl.Contains(psName) Then

                            pointDesKeySet =
                                Trans.GetObject(
                                oPntDesKeySetColl(psName), OpenMode.ForRead)
                            objIds = pointDesKeySet.GetPointDescriptionKeyIds

                            oPntDesKeySetCodeList = New List(Of String)

                            For Each objId As ObjectId In objIds
                                'Access the point description key
                                oPntDesKey =
                                    Trans.GetObject(objId, OpenMode.ForRead)
                                ' Removes every "*" so that "TREE*" and "TREE" both become "TREE"
                                ' before one "*" is added back below.
                                oPntDesKeySetCodeList.Add(oPntDesKey.Code.Replace("*", ""))

                            Next
                            'Sort the DKS code list
                            oPntDesKeySetCodeList.Sort()

                            strCodeList = ""
                            For Each pntDesKeyCode As String In oPntDesKeySetCodeList
                                ' Each code gets one trailing "*" and a comma. The final comma is
                                ' trimmed when the query is built.
                                strCodeList &= pntDesKeyCode & "*" & ","
                            Next

                            'Add this to the point group raw description list
                            If oPntGroupColl.Contains(psName) Then
                                oPntGroup =
                                    Trans.GetObject(
                                    oPntGroupColl(psName), OpenMode.ForWrite)
                                ' Replaces the group's whole query with an
                                ' include-raw-descriptions query, so any other query criteria the
                                ' group had are dropped.
                                oPntGroup.SetQuery(
                                    New StandardPointGroupQuery() With {.IncludeRawDescriptions =
                                    strCodeList.Trim(","c)})
                            ElseIf psName.Equals("07 - EX Utility Drainage") Then
                                'For backwards compatibility with the original DKS
                                psName = psName.Replace("07 - EX Utility Drainage", "07 - EX Utility and Drainage")
                                ' A set named "07 - EX Utility Drainage" that has no group of its
                                ' own updates the group "07 - EX Utility and Drainage" instead.
                                If oPntGroupColl.Contains(psName) Then
                                    oPntGroup =
                                        Trans.GetObject(
                                        oPntGroupColl(psName), OpenMode.ForWrite)
                                    oPntGroup.SetQuery(
                                        New StandardPointGroupQuery() With {.IncludeRawDescriptions =
                                        strCodeList.Trim(","c)})
                                Else
                                    ' Reports a missing group under the second name and goes on
                                    ' with the next name.
                                    MsgBox("Point group not found:" & vbLf & vbLf & psName, vbOKOnly + vbInformation, "Message")
                                End If
                            Else
                                ' A set with no group of the same name is reported, and processing
                                ' continues.
                                MsgBox("Point group not found:" & vbLf & vbLf & psName, vbOKOnly + vbInformation, "Message")
                            End If

                        End If
                    Next

                Catch Ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Only AutoCAD runtime exceptions are caught here. The commit below still
                    ' keeps the groups updated before the failure.
                    MsgBox("Error updating point Group raw description lists:" & vbLf & vbLf & Ex.Message, vbOKOnly + vbInformation, "Terminated")
                    UpdatePointGroups = False
                End Try

                ' Commits after the loop, even when the inner Catch ran.
                Trans.Commit()
            End Using
            LockObject.Dispose()
        Catch Ex As Autodesk.AutoCAD.Runtime.Exception
            ' Catches runtime exceptions from locking, starting the transaction or committing.
            MsgBox("Error updating point Group raw description lists:" & vbLf & vbLf & Ex.Message, vbOKOnly + vbInformation, "Terminated")
            UpdatePointGroups = False
        End Try

        ' Shown only when no runtime exception was caught.
        If UpdatePointGroups = True Then MsgBox("Point Group raw description lists have been updated.", vbOKOnly + vbInformation, "Finished")

    End Function

    ''' <summary>
    ''' Wraps every tab-separated field in double quotes. For example, "1", tab, "02" becomes
    ''' "\"1\"", tab, "\"02\"". Empty input gives a single pair of quotes.
    ''' </summary>
    Public Function NumbersAsText(ByVal sInput As String) As String

        Dim strCurRow() As String
        Dim i As Integer
        Dim strRow As String

        strRow = ""
        ' Split always returns at least one element, so the loop runs even for empty input.
        strCurRow = Split(sInput, vbTab)
        For i = LBound(strCurRow) To UBound(strCurRow)
            ' The tab goes before every field except the first, because the running text is still
            ' empty only at the first field.
            strRow = If(strRow = "", "", strRow & vbTab) & """" & strCurRow(i) & """"
        Next i

        NumbersAsText = strRow

    End Function


    ''' <summary>
    ''' Returns the names of all key sets in the drawing joined by commas, in collection order, or
    ''' "" when there are none.
    ''' </summary>
    Public Function ListDescriptionKeySets() As String

        Dim oPntDesKeySetColl As Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection
        Dim oPntDesKeySet As PointDescriptionKeySet
        Dim strPdkName As String
        Dim strDKSList As String
        Dim i As Integer

        ' Starts with a comma so every name can be followed by one. The Trim on both ends removes
        ' the extras.
        strPdkName = ","
        LockObject = AcadDoc.LockDocument
        Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

            oPntDesKeySetColl =
            Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection.GetPointDescriptionKeySets(
            AcadDoc.Database)
            ' The collection is indexed from zero, so the counter from 1 is shifted down by one.
            For i = 1 To oPntDesKeySetColl.Count
                oPntDesKeySet =
                    oPntDesKeySetColl(i - 1).GetObject(OpenMode.ForRead)
                strPdkName &= oPntDesKeySet.Name & ","
                ' Lets the form repaint while names are gathered.
                System.Windows.Forms.Application.DoEvents()
            Next i
            ' Read-only work, so the transaction is disposed without a commit.
            Trans.Dispose()
        End Using
        LockObject.Dispose()
        ' For example, ",A,B," becomes "A,B". With no sets, "," becomes "".
        strDKSList = strPdkName.Trim(","c)
        System.Windows.Forms.Application.DoEvents()
        ListDescriptionKeySets = strDKSList

    End Function

    'Survey Connection

    Public Function ListSurveyDatabases(ByRef sCurrentSurveyDatabase As String) As String

        ' Returns the survey project names joined by commas, and writes the current project's name
        ' into the ByRef argument. That argument is left unchanged when no project is open.
        ' LoadCOMObjects must have set AeccSurveyCOMDoc first.
        Dim objSurveyDatabase As Object
        Dim strPSDName As String
        Dim strName As String

        ' Same leading-comma pattern as ListDescriptionKeySets. The final Trim turns ",P1,P2,"
        ' into "P1,P2".
        strName = ","
        LockObject = AcadDoc.LockDocument
        Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

            ' Late-bound: the member names are resolved at run time on the COM survey document.
            If AeccSurveyCOMDoc.CurrentProject IsNot Nothing Then
                sCurrentSurveyDatabase = AeccSurveyCOMDoc.CurrentProject.Name
            End If

            If Not AeccSurveyCOMDoc.Projects Is Nothing Then
                ' Each project contributes its Name. Order follows the COM collection.
                For Each objSurveyDatabase In AeccSurveyCOMDoc.Projects
                    strName &= objSurveyDatabase.Name & ","
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            Trans.Dispose()
        End Using
        LockObject.Dispose()
        ' With no projects the result is "".
        strPSDName = strName.Trim(","c)
        System.Windows.Forms.Application.DoEvents()
        ListSurveyDatabases = strPSDName

    End Function

    ''' <summary>
    ''' Returns the IDs of the figures in the current survey project. With OnlyInDWG True it keeps
    ''' only figures drawn in the drawing; with False it keeps all of them. An empty list means no
    ''' project is open.
    ''' </summary>
    Public Function ListSurveyDBFigures(ByVal OnlyInDWG As Boolean) As List(Of Integer)

        Dim db As Object
        Dim figure As Autodesk.AECC.Interop.Survey.AeccSurveyFigure
        Dim getObjId As Long
        Dim acDoc As Object
        Dim listFigureID As New List(Of Integer)
        Dim DbId As Object
        Dim listDbId As New List(Of Object)

        ' The survey document's database object. It is passed to the figure calls below.
        db =
            AeccSurveyCOMDoc.Database

        LockObject = AcadDoc.LockDocument
        Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

            If db.CurrentProject IsNot Nothing Then
                acDoc = AcadCOMApp.ActiveDocument.Database
                Dim prj As Object = db.CurrentProject
                ' Figures come from the open project through late binding. Without an open project
                ' the list stays empty.
                For Each figure In prj.Figures
                    ' OnlyInDWG False makes the condition true for every figure.
                    If _
                    (figure.IsInDrawing(db)) _
                    Or _
                    (OnlyInDWG.Equals(False)) Then
                        ' The figure's object id is looked up through COM and turned into a
                        ' drawing object.
                        getObjId =
                            figure.GetObjectId(
                            db)
                        DbId =
                            acDoc.ObjectIdToObject(getObjId)
                        listDbId.Add(DbId)

                        ' The figure ID is the only value returned to the caller.
                        listFigureID.Add(figure.ID)
                    End If
                Next

            End If
            Trans.Dispose()
        End Using
        LockObject.Dispose()

        System.Windows.Forms.Application.DoEvents()

        Return listFigureID

    End Function

    ''' <summary>
    ''' Adds to the caller's list the IDs of the current project's figures that are drawn in the
    ''' active drawing. Existing entries are kept, so repeated calls can add duplicates.
    ''' </summary>
    Public Sub GetSurveyDBFiguresObjectId(ByRef idFigures As List(Of Integer))

        Dim acDoc As Object
        Dim figure As Object

        LockObject = AcadDoc.LockDocument
        Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

            If AeccSurveyCOMDoc.CurrentProject IsNot Nothing Then
                acDoc = AcadCOMApp.ActiveDocument.Database
                For Each figure In AeccSurveyCOMDoc.CurrentProject.Figures
                    ' The test uses the active drawing's COM database, so figures drawn only in
                    ' other drawings are left out.
                    If figure.IsInDrawing(acDoc) Then
                        idFigures.Add(figure.ID)
                    End If
                Next

            End If
            Trans.Dispose()
        End Using
        LockObject.Dispose()

        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Closes any open survey project, then opens the first project whose name equals
    ''' sSurveyDatabase exactly. If there is no match, no project is left open.
    ''' </summary>
    Public Sub OpenSurveyDatabase(ByRef sSurveyDatabase As String)

        Dim objSurveyDatabase As Object
        Dim strPSDName As String

        strPSDName = ","
        LockObject = AcadDoc.LockDocument
        Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

            If AeccSurveyCOMDoc.CurrentProject IsNot Nothing Then
                ' Closing first ensures that only the requested project is open afterwards.
                AeccSurveyCOMDoc.CurrentProject.Close()
                System.Windows.Forms.Application.DoEvents()
            End If

            If AeccSurveyCOMDoc.Projects IsNot Nothing Then
                For Each objSurveyDatabase In AeccSurveyCOMDoc.Projects
                    ' An exact, case-sensitive comparison by default. The loop stops at the first
                    ' match.
                    If objSurveyDatabase.Name = sSurveyDatabase Then
                        objSurveyDatabase.Open()
                        System.Windows.Forms.Application.DoEvents()
                        Exit For
                    End If
                Next
            End If
            Trans.Dispose()
        End Using
        LockObject.Dispose()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Closes the current survey project if one is open. Otherwise it does nothing.
    ''' </summary>
    Public Sub CloseSurveyDatabase()

        Dim strPSDName As String

        strPSDName = ","
        LockObject = AcadDoc.LockDocument
        Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

            If AeccSurveyCOMDoc.CurrentProject IsNot Nothing Then
                AeccSurveyCOMDoc.CurrentProject.Close()
                System.Windows.Forms.Application.DoEvents()
            End If
            Trans.Dispose()
        End Using
        LockObject.Dispose()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    'DKS
    Public Function GetDKSName(ByVal sSelected As String,
    ByRef sDescription As String) As String

        ' Returns the stored name of the selected key set and writes its description to
        ' sDescription. Both are "" when nothing is selected or no set has that name.
        Dim oPntDesKeySet As PointDescriptionKeySet
        Dim oPntDesKeySetColl As Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection
        LockObject = AcadDoc.LockDocument

        Using Trans As Transaction = AcadDoc.Database.TransactionManager.StartTransaction()

            oPntDesKeySetColl =
            Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection.GetPointDescriptionKeySets(AcadDoc.Database)

            ' An empty selection returns "" without a lookup.
            If sSelected = "" Then
                'No key set selected
                GetDKSName = ""
                sDescription = ""
            ElseIf oPntDesKeySetColl.Contains(sSelected) Then
                'Key set selected
                oPntDesKeySet =
                    oPntDesKeySetColl(
                    sSelected).GetObject(
                    OpenMode.ForRead)
                ' Returns the name as the set stores it, which the collection lookup matched.
                GetDKSName = oPntDesKeySet.Name
                sDescription = oPntDesKeySet.Description
            Else
                ' An unknown name clears the description too, so the caller never keeps stale
                ' text.
                GetDKSName = ""
                sDescription = ""
            End If
            Trans.Dispose()
        End Using
        LockObject.Dispose()

    End Function

    ''Figure Prefix
    Public Function ListFigurePrefixDatabases() As String

        ' Returns the names of the survey document's figure prefix databases joined by commas, or
        ' "" when there are none. LoadCOMObjects must have run first.
        Dim strListFPD As String
        ListFigurePrefixDatabases = ""
        System.Windows.Forms.Application.DoEvents()
        Dim fpds As Object
        fpds =
            AeccSurveyCOMDoc.FigurePrefixDatabases
        Dim fpd As Object = Nothing
        strListFPD = ""
        For Each fpd In fpds
            ' The comma goes before every name except the first, so no trimming is needed. For
            ' example, "A" then "B" gives "A,B".
            strListFPD = If(strListFPD = "", "", strListFPD & ",") & fpd.Name
            System.Windows.Forms.Application.DoEvents()
        Next
        ListFigurePrefixDatabases = strListFPD
        ' Drops the COM references once the list is built.
        fpd = Nothing
        fpds = Nothing
        System.Windows.Forms.Application.DoEvents()

    End Function

    'Read Figure Prefixs
    Public Function ReadDatabase(ByVal strName As String) As Boolean

        ' Copies every prefix in the figure prefix database named strName to the clipboard as six
        ' tab-separated columns, sorted by name, in the column order that WriteFigurePrefixes
        ' reads. Returns True when something was copied. A name that matches no database returns
        ' False without a message.
        Dim SurveyFigurePrefixList() As SurveyPrefixType
        ' Starts with one element. It is regrown to exactly the number of prefixes read.
        ReDim SurveyFigurePrefixList(0)

        ' Index of the last filled element. -1 means nothing has been read, so an empty database
        ' makes the output loop run zero times.
        Dim Ref_surveyFigurePrefix As Integer = -1
        Dim err As Boolean = False
        Dim ContFlag As Boolean

        Dim clpTxt As String = ""
        Dim OneRec As String = ","

        ReadDatabase = False

        Dim figurePrefixDatabases As Object =
            AeccSurveyCOMDoc.FigurePrefixDatabases

        Dim figurePrefixDatabase As Object = Nothing

        For Each figurePrefixDatabase In figurePrefixDatabases
            If figurePrefixDatabase.Name = strName Then

                Ref_surveyFigurePrefix = -1

                Dim surveyFigurePrefix As Object = Nothing

                Dim i As Integer
                ' Each prefix is read through late binding from the matching database.
                For Each surveyFigurePrefix In figurePrefixDatabase
                    Ref_surveyFigurePrefix += 1
                    ' Grows the array by one while keeping earlier entries, so the index stays in
                    ' step with the element count.
                    ReDim Preserve SurveyFigurePrefixList(Ref_surveyFigurePrefix)
                    With SurveyFigurePrefixList(Ref_surveyFigurePrefix)
                        Try
                            .Name = surveyFigurePrefix.Name
                            .IsBreakline = surveyFigurePrefix.IsBreakline
                            .IsLotline = surveyFigurePrefix.IsLotLine
                            .Layer = surveyFigurePrefix.Layer
                            .Style = surveyFigurePrefix.Style
                            .Site = surveyFigurePrefix.Site
                        Catch
                            ' Any property that cannot be read stops the whole read, and nothing
                            ' is copied.
                            err = True
                            GoTo CheckErr
                        End Try
                    End With
                Next

' Also reached after every prefix has been read, with err still False.
CheckErr:
                If err = False Then
                    'Sort by name
                    ContFlag = False
                    ' Bubble sort: passes repeat until one makes no swap. For example, B, A, C
                    ' becomes A, B, C in the first pass, and the second pass ends the loop.
                    Do Until ContFlag = True
                        ContFlag = True
                        For i = 0 To Ref_surveyFigurePrefix - 1
                            ' Compares names with the VB string "<" operator and swaps neighbours
                            ' that are out of order.
                            If SurveyFigurePrefixList(i + 1).Name < SurveyFigurePrefixList(i).Name Then
                                ContFlag = False
                                Dim t As SurveyPrefixType
                                t = SurveyFigurePrefixList(i + 1)
                                SurveyFigurePrefixList(i + 1) = SurveyFigurePrefixList(i)
                                SurveyFigurePrefixList(i) = t
                            End If
                        Next
                    Loop

                    clpTxt = ""
                    ' Builds each row as name, breakline, lot line, layer, style and site, with
                    ' the flags written as Yes or No.
                    For i = 0 To Ref_surveyFigurePrefix
                        OneRec = SurveyFigurePrefixList(i).Name
                        OneRec &= vbTab & If(SurveyFigurePrefixList(i).IsBreakline, "Yes", "No")
                        OneRec &= vbTab & If(SurveyFigurePrefixList(i).IsLotline, "Yes", "No")
                        OneRec &= vbTab & SurveyFigurePrefixList(i).Layer
                        OneRec &= vbTab & SurveyFigurePrefixList(i).Style
                        OneRec &= vbTab & SurveyFigurePrefixList(i).Site

                        ' Each row is preceded by a line break. The first one is removed after the
                        ' loop.
                        clpTxt &= vbCrLf & OneRec
                    Next

                    If clpTxt.StartsWith(vbCrLf) Then
                        ' Leaves the text starting directly with the first row.
                        clpTxt = clpTxt.Substring(vbCrLf.Length)
                    End If
                    If clpTxt.Length > 0 Then
                        ' An empty result leaves the clipboard unchanged and shows the message
                        ' below instead.
                        System.Windows.Forms.Clipboard.SetText(clpTxt, System.Windows.Forms.TextDataFormat.Text)
                    End If

                    ' True only when at least one row was copied.
                    ReadDatabase = clpTxt.Length > 0

                    If clpTxt.Length = 0 Then
                        MsgBox("No database entries were read, database may be empty.",
                            MsgBoxStyle.Information + MsgBoxStyle.OkOnly,
                            "Message")
                    End If
                Else
                    MsgBox("Error reading figure database entries, please try again.",
                        MsgBoxStyle.Information + MsgBoxStyle.OkOnly,
                        "Message")
                End If

                ' Only the first database with a matching name is read.
                Exit For
            End If
        Next

        figurePrefixDatabase = Nothing
        figurePrefixDatabases = Nothing
    End Function

    ''' <summary>
    ''' Checks that every clipboard row has six tab-separated columns, then writes the rows into the
    ''' figure prefix database named sKeySetName. SaveFlag is set when something was created or
    ''' saved, so the caller knows to save the survey document.
    ''' </summary>
    Public Sub WriteFigurePrefixes(ByRef MainForm As InputForm,
    ByVal sKeySetName As String,
    ByVal Overwrite As Boolean,
    ByRef SaveFlag As Boolean)

        Dim i_start As Integer
        Dim strRows() As String
        Dim strCurRow() As String
        Dim strEOL As String
        Dim ListBoxText As String

        'Check clipboard has text
        If Not Clipboard.ContainsText = True Then
            ' Returns early with a message when there is no text to read.
            MsgBox("Clipboard does not contain any text, please copy the required data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
            Exit Sub
        End If

        'Read data from clipboard
        Try
            ' A failed clipboard read is reported, and the database is not touched.
            ListBoxText = Clipboard.GetText(TextDataFormat.Text)
        Catch ex1 As System.Exception
            MsgBox("Unable to access text from clipboard, please copy the required data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
            Exit Sub
        End Try

        'Determine end of line character
        If ListBoxText.Contains(vbCrLf) Then
            ' CRLF is tested before CR and LF because it contains both.
            strEOL = vbCrLf
        ElseIf ListBoxText.Contains(vbCr) Then
            strEOL = vbCr
        ElseIf ListBoxText.Contains(vbLf) Then
            strEOL = vbLf
        Else
            ' With no line break, Split returns the whole text as one row, whichever separator is
            ' chosen.
            strEOL = vbLf
        End If

        ' Rows are checked and then passed, as strings, to WriteFigurePrefixDatabase.
        strRows = Split(ListBoxText, strEOL)

        'Check if first row is a table heading
        i_start = LBound(strRows)
        If strRows(i_start).Contains(vbTab) Then
            strCurRow = Split(strRows(LBound(strRows)), vbTab)
            ' A heading is recognised only on a six-column first row.
            If UBound(strCurRow) - LBound(strCurRow) + 1 = 6 Then
                ' A heading needs NAME in column 1 and BREAKLINE in column 2. Otherwise column 2
                ' must contain exactly one of YES and NO. For example, "Yes" passes, while ""
                ' fails.
                If strCurRow(LBound(strCurRow)).ToUpper.Contains("NAME") And _
                strCurRow(LBound(strCurRow) + 1).ToUpper.Contains("BREAKLINE") Then
                    ' Skips the heading, so writing starts at the first data row.
                    i_start = i_start + 1
                ElseIf strCurRow(LBound(strCurRow) + 1).ToUpper.Contains("YES") Xor _
                strCurRow(LBound(strCurRow) + 1).ToUpper.Contains("NO") Then
                    'Do nothing, has correct data on first row and no headers
                Else
                    MsgBox("Unexpected data or unexpected column headings in first row, expecting parameter Yes or No in column 2 or the first two headings matching: NAME, BREAKLINE...", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                    Exit Sub
                End If
            End If
        End If

        'Identify number of columns in data
        For i As Integer = i_start To UBound(strRows)
            If Not strRows(i).Contains(vbTab) Then
                ' The first data row must contain tabs. Only a later last row, such as the empty
                ' element after a trailing line break, may lack them.
                If (Not i = i_start) And i = UBound(strRows) Then
                    'Last row does not need to contain vbTab
                    Exit For
                End If
                MsgBox("For row " & (i - (LBound(strRows) + 1)).ToString & ", unable to detect multiple columns, separated by tabs, in clipboard row data, please copy at least one row of data from Excel.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                Exit Sub
            End If
            strCurRow = Split(strRows(i), vbTab)
            ' Each data row must split into exactly six fields.
            If UBound(strCurRow) - LBound(strCurRow) + 1 <> 6 Then
                MsgBox("Unexpected number of columns, expecting 6 columns in clipboard data (row " & (i - LBound(strRows)).ToString & ").", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "Cannot Continue")
                Exit Sub
            End If
        Next i


        'Write data for each row
        WriteFigurePrefixDatabase(MainForm, sKeySetName, strRows, i_start, Overwrite, SaveFlag)
        ' Shown after writing returns, including when individual entries reported errors.
        MsgBox("Figure Prefix Database has been written/updated", MsgBoxStyle.Information, "Finished")
    End Sub

    ''' <summary>
    ''' Gets the named figure prefix database, or creates it when it is missing. With Overwrite, all
    ''' existing entries are removed first. Each row then creates or updates one prefix and saves
    ''' it. Errors are shown for the first ten failures, followed by a single "too many errors"
    ''' message.
    ''' </summary>
    Private Sub WriteFigurePrefixDatabase(ByRef MainForm As InputForm,
    ByVal sKeySetName As String,
    ByRef strList() As String,
    ByVal iStart As Integer,
    ByVal Overwrite As Boolean,
    ByRef SaveFlag As Boolean)

        Dim i As Integer
        Dim ErrFlg As Boolean = False
        Dim Listfields() As String
        Dim ContFlag As Boolean
        Dim err_no As Integer
        Dim ErrCount As Integer
        ' Field labels indexed by the step counter, used to name the failing field in messages.
        Dim Listfields_Comment() As String = {"Name", "IsBreakline", _
                                              "IsLotLine", "Layer", _
                                              "Style", "Site"}
        ' Copies of the raw row values, indexed like the labels above, for use in error messages.
        Dim SetVal() As String = {"", "", "", "", "", ""}
        Dim ExistingSurveyFigurePrefix As Object

        Dim figurePrefixDatabases As Object = AeccSurveyCOMDoc.FigurePrefixDatabases
        Dim figurePrefixDatabase As Object = Nothing

        ' If overwrite checked remove existing entries
        Try
            ' A lookup failure leaves the variable as Nothing, which leads to creation below.
            figurePrefixDatabase = figurePrefixDatabases.FindItem(sKeySetName)
            If Overwrite = True Then
                ' IDs are collected first and removed afterwards, so the collection is not changed
                ' while it is being enumerated.
                Dim idExist(0) As Integer
                Dim cntExist As Integer = -1
                'Copy existing figure prefix IDs to a list

                For Each figurePrefix As Object In figurePrefixDatabase
                    cntExist += 1
                    ReDim Preserve idExist(cntExist)
                    idExist(cntExist) = figurePrefix.ID
                Next

                ' Progress counts down as entries are removed.
                MainForm.ProgressVal = 100
                For iCounter As Integer = 0 To cntExist
                    ' For example, five entries (cntExist 4) give 100, 75, 50, 25 and 0. A single
                    ' entry leaves the bar at 100.
                    If cntExist > 0 Then MainForm.ProgressVal = 100.0# * (1.0# - iCounter / cntExist)
                    ' Removal is by ID, one entry at a time. Errors in this block are ignored.
                    figurePrefixDatabase.Remove(idExist(iCounter))
                Next
            End If

        Catch
            'Ignore errors while clearing the database
        End Try

        ' No database was found under this name, so one is created.
        If figurePrefixDatabase Is Nothing Then
            Try
                figurePrefixDatabase = figurePrefixDatabases.Create(sKeySetName)
                ' A new database means the survey document must be saved at unload.
                SaveFlag = True
            Catch
                MsgBox("Unable to Create Survey Figure Prefix Database" & vbLf & vbLf & _
                       "Name=" & sKeySetName, vbCritical, "SurveyFigurePrefixDatabase")

                ErrFlg = True
            End Try
        End If

        ' Counts failed rows across both handlers below, which decides when messages stop.
        ErrCount = 0

        If ErrFlg.Equals(False) Then
            ' Rows start after any heading that WriteFigurePrefixes skipped.
            For i = iStart To UBound(strList)

                ' Percentage through the rows, the same way as in CreateDescriptionKeys.
                MainForm.ProgressVal = 100 * i / UBound(strList)
                ContFlag = strList(i).Contains(vbTab)
                ' The trailing empty element ends the loop.
                If ContFlag.Equals(False) And i.Equals(UBound(strList)) Then
                    'Do nothing - we are finished
                    Exit For
                End If

                'Read the current row
                Listfields = Split(strList(i), vbTab)
                ExistingSurveyFigurePrefix = Nothing

                Try
                    ' A failed match is treated as no match, so a new prefix is created.
                    ExistingSurveyFigurePrefix = figurePrefixDatabase.GetMatchedFigurePrefix(Listfields(LBound(Listfields)))
                Catch
                End Try

                Try
                    ' A new prefix is created when there is no match, and also when the match's
                    ' Name differs from the row's name, so only an exact name is updated in place.
                    If ExistingSurveyFigurePrefix Is Nothing Then
                        'Create new point figure prefix
                        ExistingSurveyFigurePrefix = figurePrefixDatabase.Create(Listfields(LBound(Listfields)))
                    ElseIf ExistingSurveyFigurePrefix.Name <> Listfields(LBound(Listfields)) Then
                        'Create new point figure prefix
                        ExistingSurveyFigurePrefix = figurePrefixDatabase.Create(Listfields(LBound(Listfields)))
                    End If
                    'Write values to table one by one
                    Try
                        ' Validation guarantees six fields, so indexes 0 to 5 exist. err_no is
                        ' then used as the step marker for the messages.
                        For err_no = 0 To 5
                            SetVal(err_no) = Listfields(err_no)
                        Next
                        err_no = 1
                        ' Each step sets err_no first, so a failure names the field being written.
                        ExistingSurveyFigurePrefix.IsBreakline = Listfields(LBound(Listfields) + 1).ToUpper.Contains("YES")
                        err_no = 2
                        ExistingSurveyFigurePrefix.IsLotLine = Listfields(LBound(Listfields) + 2).ToUpper.Contains("YES")
                        err_no = 3
                        ExistingSurveyFigurePrefix.Layer = Listfields(LBound(Listfields) + 3)
                        err_no = 4
                        ExistingSurveyFigurePrefix.Style = Listfields(LBound(Listfields) + 4)
                        err_no = 5
                        ExistingSurveyFigurePrefix.Site = Listfields(LBound(Listfields) + 5)
                        err_no = 6
                        ' Step 6 is the save. A failure there gives the "unable to save" message
                        ' instead of a field message.
                        ExistingSurveyFigurePrefix.Save()
                        ' Set after every successful save, so the survey document is saved at
                        ' unload.
                        SaveFlag = True
                    Catch
                        ' Only the first ten failures get detailed messages. The eleventh gets the
                        ' "too many errors" message, and later failures are silent.
                        If ErrCount < 10 Then
                            If err_no < 6 Then
                                MsgBox("Unable to set " & Listfields_Comment(err_no) & "=" & SetVal(err_no) & _
                                    " for survey figure prefix database entry" & vbLf & vbLf & _
                                    "Name=" & Listfields(LBound(Listfields)) & _
                                    ",Layer=" & Listfields(LBound(Listfields) + 3) & _
                                    ",Style=" & Listfields(LBound(Listfields) + 4), vbCritical, "SurveyFigurePrefixDatabase")
                            Else
                                MsgBox("Unable to save survey figure prefix database entry" & vbLf & vbLf & _
                                    "Name=" & Listfields(LBound(Listfields)) & _
                                    ",Layer=" & Listfields(LBound(Listfields) + 3) & _
                                    ",Style=" & Listfields(LBound(Listfields) + 4), vbCritical, "SurveyFigurePrefixDatabase")
                            End If
                        ElseIf ErrCount = 10 Then
                            MsgBox("Too many errors, survey figure prefix database may not be writeable. " & _
                                   "Reboot, start a single copy of Civil 3D with one drawing and try again. " & _
                                   "Also, try creating a new database and then renaming afterwards.", vbCritical, "SurveyFigurePrefixDatabase")
                        End If
                        ' Shared with the outer handler, so field failures and creation failures
                        ' count together toward the limit of ten.
                        ErrCount += 1
                    End Try

                Catch
                    ' A failure to create the entry uses the same counting as field failures.
                    If ErrCount < 10 Then
                        MsgBox("Unable to Create Survey Figure Prefix Database Entry" & vbLf & vbLf & _
                               "Name=" & Listfields(LBound(Listfields)), vbCritical, "Survey Figure Prefix Database")
                    ElseIf ErrCount = 10 Then
                        MsgBox("Too many errors, survey figure prefix database may not be writeable. " & _
                               "Reboot, start a single copy of Civil 3D with one drawing and try again. " & _
                               "Also, try creating a new database and then renaming afterwards.", vbCritical, "SurveyFigurePrefixDatabase")
                    End If
                    ErrCount += 1
                End Try
            Next
        End If

        ' Drops the COM references held by this method.
        ExistingSurveyFigurePrefix = Nothing
        figurePrefixDatabase = Nothing
        figurePrefixDatabases = Nothing

    End Sub

    'Connection to documents
    Public Function LoadCOMObjects() As Boolean

        ' ProgIDs for the COM objects. They are chosen from the product's registry root key.
        Dim PROGIDACAD As String
        Dim PROGIDLAND As String
        Dim PROGIDSURVEY As String
        Dim ProductRootKey As String

        ' The host's registry root for the running product. The branches below match substrings of
        ' it.
        ProductRootKey = HostApplicationServices.Current.UserRegistryProductRootKey

        ' Stays False unless both the COM objects and the active survey document are obtained.
        LoadCOMObjects = False
        ' Each recognised key substring selects one set of ProgIDs. Any other key shows the key
        ' text and returns False.
        If ProductRootKey.Contains("R23.0\ACAD-2000") Then
            PROGIDACAD = "AutoCAD.Application.23"
            PROGIDLAND = "AeccXUiLand.AeccApplication.13.0"
            PROGIDSURVEY = "AeccXUiSurvey.AeccSurveyApplication.13.0"
        ElseIf ProductRootKey.Contains("R23.1\ACAD-3000") Then
            PROGIDACAD = "AutoCAD.Application.23.1"
            PROGIDLAND = "AeccXUiLand.AeccApplication.13.2"
            PROGIDSURVEY = "AeccXUiSurvey.AeccSurveyApplication.13.2"
        ElseIf ProductRootKey.Contains("R24.0\ACAD-4100") Then
            PROGIDACAD = "AutoCAD.Application.24"
            PROGIDLAND = "AeccXUiLand.AeccApplication.13.3"
            PROGIDSURVEY = "AeccXUiSurvey.AeccSurveyApplication.13.3"
        ElseIf ProductRootKey.Contains("R24.1\ACAD-5100") Then
            PROGIDACAD = "AutoCAD.Application.24.1"
            PROGIDLAND = "AeccXUiLand.AeccApplication.13.4"
            PROGIDSURVEY = "AeccXUiSurvey.AeccSurveyApplication.13.4"
        ElseIf ProductRootKey.Contains("R24.2\ACAD-6100") Then
            PROGIDACAD = "AutoCAD.Application.24.2"
            PROGIDLAND = "AeccXUiLand.AeccApplication.13.5"
            PROGIDSURVEY = "AeccXUiSurvey.AeccSurveyApplication.13.5"
        ElseIf ProductRootKey.Contains("R24.3\ACAD-7100") Then
            PROGIDACAD = "AutoCAD.Application.24.3"
            PROGIDLAND = "AeccXUiLand.AeccApplication.13.6"
            PROGIDSURVEY = "AeccXUiSurvey.AeccSurveyApplication.13.6"
        Else
            MessageBox.Show(
                "Unsupported version of Civil 3D" & Environment.NewLine & Environment.NewLine & "Registry key:" & Environment.NewLine & ProductRootKey)
            Exit Function
        End If

        ' Attempt to connect to AutoCAD
        Try
            ' The running application's COM object. The survey application is obtained from it
            ' using the selected ProgID.
            AcadCOMApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            AeccSurveyCOMApp = AcadCOMApp.GetInterfaceObject(PROGIDSURVEY)

        Catch
            MsgBox("Unable to load AutoCAD or Civil 3D Application Interface Objects", vbCritical, "Connecting to Civil 3D")
            Exit Function
        End Try

        ' Attempt to load documents
        Try
            ' Failing to get the active survey document is reported separately from failing to
            ' load the application objects.
            AeccSurveyCOMDoc = AeccSurveyCOMApp.ActiveDocument
        Catch
            MsgBox("Unable to load Civil 3D Document Objects", vbCritical, "Connecting to Civil 3D")
            Exit Function
        End Try

        ' Reached only when all objects were loaded.
        LoadCOMObjects = True

    End Function


    ''' <summary>
    ''' Saves the survey document when SaveFlag is True, then drops all three COM references. After
    ''' this call, the survey methods need LoadCOMObjects again.
    ''' </summary>
    Public Sub UnLoadCOMObjects(ByVal SaveFlag As Boolean)

        ' SaveFlag is True when WriteFigurePrefixDatabase created a database or saved an entry.
        If SaveFlag = True Then
            Try
                AeccSurveyCOMDoc.Save()
            Catch
                ' A failed save is reported, but the references are still released.
                MsgBox("Unable to save Civil 3D Survey Document", vbCritical, "Unloading")
            End Try
        End If

        ' Clearing these makes later survey calls fail until LoadCOMObjects runs again.
        AeccSurveyCOMDoc = Nothing
        AeccSurveyCOMApp = Nothing
        AcadCOMApp = Nothing

    End Sub

End Class
