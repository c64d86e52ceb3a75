' Runs a window for listing, copying, creating and replacing point description key sets and survey
' figure prefix databases, and hands the actual work to a CodeClass instance. On load it connects
' through CodeClass, resolves help and spreadsheet-template files from an INI file beside the
' assembly with several fallbacks, and then fills both lists. Once the window is shown it may
' offer a batch of new description keys and point group updates. Each long action follows the same
' order: set ResetWindow, call EnableWindow(False), call CodeClass, rebuild the affected list,
' re-enable the window, then clear ResetWindow. KeyLayers holds layer names read from the
' clipboard and is reused by every key set copy until it is cleared.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Environment

Imports System.IO
Imports System.Diagnostics
Imports System.Reflection
Imports C3D_Description_Key_Utility.IniFile

Public Class InputForm

    ''' <summary>
    ''' The single CodeClass instance behind every list, read, write and unload call. LoadCOMObjects
    ''' is called on it during Load, and UnLoadCOMObjects when the form closes.
    ''' </summary>
    Dim cc As New CodeClass
    Dim strDLLPath 'assembly location on disk
    Dim strDLLName 'assembly file name
    Dim strININame 'ini file name
    ''' <summary>
    ''' Help and template locations start as the assembly folder and default names in InputForm_Load
    ''' and may be overridden by the INI file. They end up as a folder plus a bare file name. An
    ''' empty name means no file was found, which disables the matching help or template buttons.
    ''' </summary>
    Dim strHLPFolder As String
    Dim strHLPName As String
    Dim strXLTXFolder As String
    Dim strXLTXName1 As String
    Dim strXLTXName2 As String

    ''' <summary>
    ''' Filled by btnPanorama, emptied by btnPanoramaClear, and passed to ReadDescriptionKey on
    ''' every copy, so loaded layer names stay in effect across copies until cleared.
    ''' </summary>
    Dim KeyLayers As New Dictionary(Of String, String)
    ''' <summary>
    ''' True while a batch operation rebuilds lists or clears text boxes. While it is set, the
    ''' SelectedIndexChanged and TextChanged handlers return at once, so the name boxes and
    ''' Update/Replace buttons are set only at the end by UpdateList and EnableWindow.
    ''' </summary>
    Dim ResetWindow As Boolean = False

    ''' <summary>
    ''' UpdateClipboardText holds the tab-separated key rows built by GetUpdateData.
    ''' SavedClipboardText keeps the user's clipboard text while those rows occupy the clipboard in
    ''' InputForm_Shown.
    ''' </summary>
    Dim UpdateClipboardText As String = ""
    Dim SavedClipboardText As String = ""
    ''' <summary>
    ''' Passed to WriteFigurePrefixes on each prefix database write, and finally to UnLoadCOMObjects
    ''' in FormClosing.
    ''' </summary>
    Public SaveFlag As Boolean = False

    ''' <summary>
    ''' Clamps to 0..100 before assigning both bars, so 150 shows as 100 and -5 as 0. Refresh
    ''' repaints at once because the UI thread is busy running the operation that reports progress.
    ''' </summary>
    Public WriteOnly Property ProgressVal As Integer
        Set(value As Integer)
            pbProgress.Value = Math.Min(Math.Max(value, 0), 100)
            pbProgressS.Value = pbProgress.Value
            pbProgress.Refresh()
            pbProgressS.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Enables or disables every interactive control as a unit around long operations. Disabling
    ''' sets the wait cursor and shows both progress bars reset to 0; enabling hides the bars and
    ''' restores the default cursor. The repeated DoEvents calls let the form repaint between groups
    ''' of controls.
    ''' </summary>
    Private Sub EnableWindow(Enable As Boolean)

        If Enable Then
            pbProgress.Visible = False
            pbProgressS.Visible = False
        Else
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
        End If

        tabMain.Enabled = Enable
        Application.DoEvents()

        ' Controls that depend on a list stay disabled while that list is empty, even when Enable
        ' is True.
        cbList1.Enabled = Enable And (cbList1.Items.Count > 0)
        cbList2.Enabled = Enable And (cbList2.Items.Count > 0)
        Application.DoEvents()

        txtDescription1.Enabled = Enable
        txtName1.Enabled = Enable
        txtName2.Enabled = Enable
        Application.DoEvents()

        btnRefresh1.Enabled = Enable
        btnRefresh2.Enabled = Enable

        btnCopy1.Enabled = Enable And (cbList1.Items.Count > 0)
        btnCopy2.Enabled = Enable And (cbList2.Items.Count > 0)
        Application.DoEvents()

        ' Template and help buttons need a resolved file name; an empty name from InputForm_Load
        ' keeps them disabled.
        btnTemplate1.Enabled = Enable And (Not strXLTXName1 = "")
        btnTemplate2.Enabled = Enable And (Not strXLTXName2 = "")
        btnUpdate1.Enabled = Enable
        btnUpdate2.Enabled = Enable
        btnUpdateGroups.Enabled = Enable
        btnReplace1.Enabled = Enable
        btnReplace2.Enabled = Enable
        ' Runs after btnUpdate2 and btnReplace2 were set to Enable, and overrides them from the
        ' current txtName2 text. Moving it earlier would leave both enabled whatever the name is.
        If Enable Then SetMainWindow2()
        Application.DoEvents()

        lblList1.Enabled = Enable
        lblList2.Enabled = Enable
        lblName1.Enabled = Enable
        lblName2.Enabled = Enable
        lblDescription1.Enabled = Enable
        Application.DoEvents()

        btnHelp1.Enabled = Enable And (Not strHLPName = "")
        btnHelp2.Enabled = Enable And (Not strHLPName = "")
        Application.DoEvents()

        btnClose1.Enabled = Enable
        btnClose2.Enabled = Enable
        Application.DoEvents()

        If Enable Then
            Cursor = Cursors.Default
        Else
            ' The bars are reset before being shown, so a new operation does not start from the
            ' previous operation's value.
            pbProgress.Value = 0
            pbProgressS.Value = 0
            pbProgress.Visible = True
            pbProgressS.Visible = True
        End If
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Runs on every close path, including the close buttons, and hands SaveFlag to
    ''' UnLoadCOMObjects.
    ''' </summary>
    Private Sub InputForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        cc.UnLoadCOMObjects(SaveFlag)
    End Sub

    Private Sub InputForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' DefineMainObjects is called before LoadCOMObjects; if LoadCOMObjects returns False,
        ' Close is requested.
        cc.DefineMainObjects()

        If Not cc.LoadCOMObjects() Then
            Me.Close()
        End If

        ' The assembly location is split at the last directory separator. For example, "...\Bin\Util.dll"
        ' gives the name "Util.dll" and the folder "...\Bin".
        With Assembly.GetExecutingAssembly()
            strDLLPath = .Location
            strDLLName = strDLLPath.Substring(strDLLPath.LastIndexOf(Path.DirectorySeparatorChar) + 1)
            strDLLPath = strDLLPath.Substring(0, strDLLPath.LastIndexOf(Path.DirectorySeparatorChar))
        End With

        ' Defaults before the INI file is read: help is the assembly name with .mht (for example
        ' "Util.dll" gives "Util.mht"), and both templates are looked for in the assembly folder.
        strHLPName = Path.ChangeExtension(strDLLName, "mht")
        strXLTXName1 = "Point Description Keys.xltx"
        strXLTXName2 = "Survey Figure Database.xltx"
        strXLTXFolder = strDLLPath
        strHLPFolder = strDLLPath

        ' The INI file is the assembly name with .ini in the assembly folder. Each current value
        ' is passed as GetString's third argument.
        strININame = Path.ChangeExtension(strDLLName, "ini")
        With New IniFile(Path.Combine(strDLLPath, strININame))
            Dim strTest As String

            ' Folder entries have environment variables expanded and are kept only if non-blank
            ' and existing; otherwise the assembly folder remains.
            strTest = .GetString("Excel", "Folder", strXLTXFolder)
            strTest = ExpandEnvironmentVariables(strTest)
            If strTest.Trim().Equals("") Then strTest = strXLTXFolder
            If Directory.Exists(strTest).Equals(False) Then strTest = strXLTXFolder
            strXLTXFolder = strTest

            ' Name entries keep only the text after the last backslash, so
            ' "%USERPROFILE%\Forms\Keys.xltx" becomes "Keys.xltx" after expansion. A blank result
            ' falls back to the default name.
            strTest = .GetString("Excel", "Name", strXLTXName1)
            strTest = ExpandEnvironmentVariables(strTest)
            If strTest.IndexOf("\") >= 0 Then strTest = strTest.Substring(strTest.LastIndexOf("\") + 1)
            If strTest.Trim().Equals("") Then strTest = strXLTXName1
            strXLTXName1 = strTest

            ' The second template name follows the same rules as the first.
            strTest = .GetString("Excel", "Name2", strXLTXName2)
            strTest = ExpandEnvironmentVariables(strTest)
            If strTest.IndexOf("\") >= 0 Then strTest = strTest.Substring(strTest.LastIndexOf("\") + 1)
            If strTest.Trim().Equals("") Then strTest = strXLTXName2
            strXLTXName2 = strTest

            strTest = .GetString("Help", "Folder", strHLPFolder)
            strTest = ExpandEnvironmentVariables(strTest)
            If strTest.Trim().Equals("") Then strTest = strHLPFolder
            If Directory.Exists(strTest).Equals(False) Then strTest = strHLPFolder
            strHLPFolder = strTest

            strTest = .GetString("Help", "Name", strHLPName)
            strTest = ExpandEnvironmentVariables(strTest)
            If strTest.IndexOf("\") >= 0 Then strTest = strTest.Substring(strTest.LastIndexOf("\") + 1)
            If strTest.Trim().Equals("") Then strTest = strHLPName
            strHLPName = strTest

        End With
        ' If the help file is not in the chosen folder, ACFindFile is tried from the assembly
        ' folder with the configured name, then the assembly name with .mht, .pdf, .htm and .html
        ' in turn. A "" result counts as not found, and an empty strHLPName after the last attempt
        ' disables the help buttons.
        If File.Exists(Path.Combine(strHLPFolder, strHLPName)) = False Then
            If cc.ACFindFile(strHLPName, strDLLPath, "").Equals("") Then
                strHLPName = Path.ChangeExtension(strDLLName, "mht")
                If cc.ACFindFile(strHLPName, strDLLPath, "").Equals("") Then
                    strHLPName = Path.ChangeExtension(strDLLName, "pdf")
                    If cc.ACFindFile(strHLPName, strDLLPath, "").Equals("") Then
                        strHLPName = Path.ChangeExtension(strDLLName, "htm")
                        If cc.ACFindFile(strHLPName, strDLLPath, "").Equals("") Then
                            strHLPName = Path.ChangeExtension(strDLLName, "html")
                            If cc.ACFindFile(strHLPName, strDLLPath, "").Equals("") Then
                                strHLPName = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' A non-empty name that is still missing from strHLPFolder was found by ACFindFile. Its
        ' returned path is split into folder and name in the same way as the assembly path.
        If Not strHLPName = "" And File.Exists(Path.Combine(strHLPFolder, strHLPName)).Equals(False) Then
            strHLPFolder = cc.ACFindFile(strHLPName, strDLLPath, "")
            strHLPName = strHLPFolder.Substring(strHLPFolder.LastIndexOf(Path.DirectorySeparatorChar) + 1)
            strHLPFolder = strHLPFolder.Substring(0, strHLPFolder.LastIndexOf(Path.DirectorySeparatorChar))
        End If

        ' The first template name goes through a similar search: the configured name, "Point
        ' Description Keys.xltx", then ".xlt", then the assembly name with .xltx and .xlt. The
        ' second template name is not searched here; OpenTemplate reports it if it is missing.
        If File.Exists(Path.Combine(strXLTXFolder, strXLTXName1)) = False Then
            If cc.ACFindFile(strXLTXName1, strDLLPath, "").Equals("") Then
                strXLTXName1 = "Point Description Keys.xltx"
                If cc.ACFindFile(strXLTXName1, strDLLPath, "").Equals("") Then
                    strXLTXName1 = "Point Description Keys.xlt"
                    If cc.ACFindFile(strXLTXName1, strDLLPath, "").Equals("") Then
                        strXLTXName1 = Path.ChangeExtension(strDLLName, "xltx")
                        If cc.ACFindFile(strXLTXName1, strDLLPath, "").Equals("") Then
                            strXLTXName1 = Path.ChangeExtension(strDLLName, "xlt")
                            If cc.ACFindFile(strXLTXName1, strDLLPath, "").Equals("") Then
                                strXLTXName1 = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' strXLTXFolder is shared by both templates, so relocating the first template here also
        ' changes the folder the second is opened from.
        If Not strXLTXName1 = "" And File.Exists(Path.Combine(strXLTXFolder, strXLTXName1)).Equals(False) Then
            strXLTXFolder = cc.ACFindFile(strXLTXName1, strDLLPath, "")
            strXLTXName1 = strXLTXFolder.Substring(strXLTXFolder.LastIndexOf(Path.DirectorySeparatorChar) + 1)
            strXLTXFolder = strXLTXFolder.Substring(0, strXLTXFolder.LastIndexOf(Path.DirectorySeparatorChar))
        End If

        ' These stay off until the name boxes are evaluated. EnableWindow(True) below turns them
        ' on, and SetMainWindow2 then sets the prefix database pair from txtName2.
        btnUpdate1.Enabled = False
        btnReplace1.Enabled = False
        btnUpdate2.Enabled = False
        btnReplace2.Enabled = False
        ttMain.SetToolTip(btnRefresh1, " refresh list of point description key sets ")
        ttMain.SetToolTip(btnCopy1, " copy selected point description key set to the clipboard ")
        ttMain.SetToolTip(btnRefresh2, " refresh list of survey figure prefix databases ")
        ttMain.SetToolTip(btnCopy2, " copy selected survey figure prefix database to the clipboard ")
        ttMain.SetToolTip(btnPanorama, " read layer names copied to the clipboard from the Edit Keys panorama ")
        ttMain.SetToolTip(btnPanoramaClear, " clear layer names read using the Load Panorma button ")

        ttMain.SetToolTip(btnUpdateGroups, " update point groups raw description list ")

        Application.DoEvents()

        ' Both lists are filled with no preferred name, so the first entry of each is selected.
        UpdateList1("")
        UpdateList2("")
        EnableWindow(True)

        Return
    End Sub
    ''' <summary>
    ''' An empty hook called at the end of UpdateList1, on txtName1 changes and nowhere else with
    ''' effect. The key set Update/Replace buttons therefore keep whatever EnableWindow last gave
    ''' them.
    ''' </summary>
    Public Sub SetMainWindow1()
        Return
    End Sub
    ''' <summary>
    ''' With "Roads" in cbList2, typing "roads" enables both buttons and labels Replace "Replace
    ''' Prefix Database", because FindStringExact ignores case. A new name enables only Replace,
    ''' labelled "Create Prefix Database". A blank name disables both.
    ''' </summary>
    Public Sub SetMainWindow2()
        Dim index As Integer = cbList2.FindStringExact(txtName2.Text.Trim)
        If txtName2.Text.Trim = "" Then
            btnUpdate2.Enabled = False
            btnReplace2.Enabled = False
        Else
            If index > -1 Then
                btnUpdate2.Enabled = True
                btnReplace2.Enabled = True
                btnReplace2.Text = "Replace Prefix Database"
            Else
                btnUpdate2.Enabled = False
                btnReplace2.Enabled = True
                btnReplace2.Text = "Create Prefix Database"
            End If
        End If
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rebuilds the key set list from the comma-separated names returned by ListDescriptionKeySets.
    ''' It reselects sSelected if an item equals it, otherwise the first item. It then sets txtName1
    ''' from GetDKSName using the selected name (or "" when none) and the description text. An empty
    ''' list disables cbList1 and leaves btnCopy1 off.
    ''' </summary>
    Private Sub UpdateList1(ByVal sSelected As String)
        Dim list As String, names() As String, row As Integer

        cbList1.Items.Clear()
        btnCopy1.Enabled = False
        Application.DoEvents()

        list = cc.ListDescriptionKeySets()
        Application.DoEvents()
        If Not list = "" Then

            ' For example, "A,B,C" gives three items in that order. An empty string skips the
            ' loop, so the list stays empty.
            names = Split(list, ",")
            For row = LBound(names) To UBound(names)
                cbList1.Items.Add(names(row))
                Application.DoEvents()
            Next
        End If
        Application.DoEvents()

        If sSelected = "" Then

            ' set first item as default
            If cbList1.Items.Count > 0 Then cbList1.SelectedIndex = 0

        Else

            ' set to specified item
            For row = 0 To cbList1.Items.Count - 1
                ' Equals here is a case-sensitive string comparison, unlike FindStringExact in
                ' SetMainWindow2, so "Roads" does not reselect "ROADS".
                If cbList1.Items.Item(row).Equals(sSelected) Then
                    cbList1.SelectedIndex = row
                    Exit For
                End If
            Next
            ' Falls back to the first item when the remembered name is no longer listed.
            If cbList1.Items.Count > 0 And cbList1.SelectedIndex = -1 Then cbList1.SelectedIndex = 0
        End If
        Application.DoEvents()

        If cbList1.SelectedIndex > -1 Then
            ' Any exception from Focus is ignored, so list rebuilding continues.
            Try
                btnCopy1.Focus()
            Catch

            End Try
        Else
            ' no items on the list
            cbList1.Enabled = False
        End If
        Application.DoEvents()

        If cbList1.SelectedIndex >= 0 Then
            btnCopy1.Enabled = True
            ' Setting SelectedIndex above also raises cbList1_SelectedIndexChanged. When
            ' ResetWindow is False, that handler sets txtName1 first, and this line sets it again
            ' from the same inputs.
            txtName1.Text = cc.GetDKSName(cbList1.GetItemText(cbList1.SelectedItem), txtDescription1.Text)
        Else
            txtName1.Text = cc.GetDKSName("", txtDescription1.Text)
        End If
        Application.DoEvents()

        SetMainWindow1()
        Return
    End Sub
    ''' <summary>
    ''' Works like UpdateList1 for prefix databases, except that txtName2 is the selected name
    ''' itself and SetMainWindow2 then derives the Update/Replace state.
    ''' </summary>
    Private Sub UpdateList2(ByVal sSelected As String)
        Dim list As String, names() As String, row As Integer

        cbList2.Items.Clear()
        btnCopy2.Enabled = False
        Application.DoEvents()

        list = cc.ListFigurePrefixDatabases()
        Application.DoEvents()
        If Not list = "" Then

            names = Split(list, ",")
            For row = LBound(names) To UBound(names)
                cbList2.Items.Add(names(row))
                Application.DoEvents()
            Next
        End If
        Application.DoEvents()

        If sSelected = "" Then

            ' set first item as default
            If cbList2.Items.Count > 0 Then cbList2.SelectedIndex = 0

        Else

            ' set to specified item
            For row = 0 To cbList2.Items.Count - 1
                If cbList2.Items.Item(row).Equals(sSelected) Then
                    cbList2.SelectedIndex = row
                    Exit For
                End If
            Next
            If cbList2.Items.Count > 0 And cbList2.SelectedIndex = -1 Then cbList2.SelectedIndex = 0
        End If
        Application.DoEvents()

        If cbList2.SelectedIndex > -1 Then
            Try
                btnCopy2.Focus()
            Catch

            End Try
        Else
            ' no items on the list
            cbList2.Enabled = False
        End If
        Application.DoEvents()

        If cbList2.SelectedIndex >= 0 Then
            btnCopy2.Enabled = True
            txtName2.Text = cbList2.GetItemText(cbList2.SelectedItem)
        Else
            txtName2.Text = ""
        End If
        Application.DoEvents()

        SetMainWindow2()
        Return
    End Sub
    ''' <summary>
    ''' Keeps txtName1 in step with the user's key set selection; skipped during batch rebuilds.
    ''' </summary>
    Private Sub cbList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbList1.SelectedIndexChanged
        If ResetWindow Then Return
        If cbList1.SelectedIndex >= 0 Then
            txtName1.Text = cc.GetDKSName(cbList1.GetItemText(cbList1.SelectedItem), txtDescription1.Text)
        Else
            txtName1.Text = cc.GetDKSName("", txtDescription1.Text)
        End If
        Return
    End Sub
    ''' <summary>
    ''' The copied name then triggers txtName2_TextChanged, which updates the buttons through
    ''' SetMainWindow2.
    ''' </summary>
    Private Sub cbList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbList2.SelectedIndexChanged
        If ResetWindow Then Return
        txtName2.Text = cbList2.GetItemText(cbList2.SelectedItem)
        Return
    End Sub
    ''' <summary>
    ''' Update and Replace differ only in the last argument to CreateDescriptionKeys: False here,
    ''' True in btnReplace1_Click. The form itself is the first argument. Afterwards the list is
    ''' rebuilt, selecting the typed name if it is now listed.
    ''' </summary>
    Private Sub btnUpdate1_Click(sender As Object, e As EventArgs) Handles btnUpdate1.Click
        Dim listname As String

        listname = txtName1.Text.Trim
        ResetWindow = True
        EnableWindow(False)
        cc.CreateDescriptionKeys(Me, listname, txtDescription1.Text.Trim, False)
        UpdateList1(listname)
        EnableWindow(True)
        ResetWindow = False
        Return
    End Sub
    ''' <summary>
    ''' Update and Replace for prefix databases differ only in WriteFigurePrefixes' third argument.
    ''' A blank name is rejected before the window is disabled, so that path needs no re-enabling.
    ''' </summary>
    Private Sub btnUpdate2_Click(sender As Object, e As EventArgs) Handles btnUpdate2.Click
        Dim listname As String

        listname = txtName2.Text.Trim
        If txtName2.Text.Trim.Equals("") Then
            MsgBox("Please enter a name for the Figure Prefix Database.", MsgBoxStyle.Information, "Cannot Continue")
            Return
        End If
        ResetWindow = True
        EnableWindow(False)
        cc.WriteFigurePrefixes(Me, listname, False, SaveFlag)
        UpdateList2(listname)
        EnableWindow(True)
        ResetWindow = False
        Return
    End Sub
    Private Sub btnReplace1_Click(sender As Object, e As EventArgs) Handles btnReplace1.Click
        Dim listname As String

        listname = txtName1.Text.Trim
        ResetWindow = True
        EnableWindow(False)
        cc.CreateDescriptionKeys(Me, listname, txtDescription1.Text.Trim, True)
        UpdateList1(listname)
        EnableWindow(True)
        ResetWindow = False
        Return
    End Sub
    Private Sub btnReplace2_Click(sender As Object, e As EventArgs) Handles btnReplace2.Click
        Dim listname As String

        listname = txtName2.Text.Trim
        If txtName2.Text.Trim.Equals("") Then
            MsgBox("Please enter a name for the Figure Prefix Database.", MsgBoxStyle.Information, "Cannot Continue")
            Return
        End If
        ResetWindow = True
        EnableWindow(False)
        cc.WriteFigurePrefixes(Me, listname, True, SaveFlag)
        UpdateList2(listname)
        EnableWindow(True)
        ResetWindow = False
        Return
    End Sub

    ''' <summary>
    ''' Reads into KeyLayers for the selected key set only after the user clicks OK; Cancel leaves
    ''' KeyLayers unchanged.
    ''' </summary>
    Private Sub btnPanorama_Click(sender As Object, e As EventArgs) Handles btnPanorama.Click
        ' read from clipboard

        If MsgBoxResult.Ok = MsgBox("Confirm the contents of the 'Edit Keys' panorama for the " _
                                    & cbList1.GetItemText(cbList1.SelectedItem) _
                                    & " description key set have been copied to the clipboard?", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Confirm") Then
            cc.ReadPanorama(KeyLayers, cbList1.GetItemText(cbList1.SelectedItem))
        End If

        Return
    End Sub

    ''' <summary>
    ''' After clearing, later copies run with no loaded layer names.
    ''' </summary>
    Private Sub btnPanoramaClear_Click(sender As Object, e As EventArgs) Handles btnPanoramaClear.Click
        KeyLayers.Clear()
        Return
    End Sub

    ''' <summary>
    ''' Copies one key set, or every key set when cbAll is checked, through ReadDescriptionKey with
    ''' the shared KeyLayers. In the single case, sText starts with the default text and is shown
    ''' after the call. In the all case, each set's result is gathered into one summary.
    ''' </summary>
    Private Sub btnCopy1_Click(sender As Object, e As EventArgs) Handles btnCopy1.Click
        Dim sText As String
        Dim ix As Integer

        sText = "Copy is complete, the contents of the clipboard may be pasted to the Excel template. Details related to the key set are listed below."

        If cbList1.SelectedIndex < 0 Then
            MsgBox("No description key is selected.", MsgBoxStyle.Information, "Notice")
            Return
        End If

        If cbAll.Checked Then
            sText = "Copy is complete, the contents of the clipboard may be pasted to the Excel template. Details for each key set are listed below." & Chr(10)

            EnableWindow(False)
            For ix = 0 To cbList1.Items.Count - 1
                Dim result As String = ""
                ' ix is the set's position in cbList1; the single-set branch passes -1 instead.
                cc.ReadDescriptionKey(cbList1.GetItemText(cbList1.Items(ix)), KeyLayers, result, ix)
                ' A multi-line result carries warnings. The full text is shown in its own message,
                ' then the summary keeps only the part before the first line feed, less its final
                ' character, plus ", with warnings.".
                If result.Contains(Chr(10)) Then
                    MsgBox("There were issues with the following key set:" & Chr(10) & Chr(10) & result, MsgBoxStyle.Information, "Warning")
                    result = result.Substring(0, result.IndexOf(Chr(10)) - 1) & ", with warnings."
                End If
                ' sText already ends with a line feed, so the first result follows a blank line
                ' and each later non-empty result starts a new line. Empty results add nothing.
                If Not sText = "" And Not result = "" Then sText = sText & Chr(10)
                sText = sText & result
            Next
            EnableWindow(True)

            MsgBox(sText, MsgBoxStyle.Information, "Finished")
        Else
            EnableWindow(False)
            cc.ReadDescriptionKey(cbList1.GetItemText(cbList1.SelectedItem), KeyLayers, sText, -1)
            EnableWindow(True)
            MsgBox(sText, MsgBoxStyle.Information, "Finished")
        End If
        Return
    End Sub

    Private Sub btnCopy2_Click(sender As Object, e As EventArgs) Handles btnCopy2.Click
        If cbList2.SelectedIndex < 0 Then
            MsgBox("No database is selected.", MsgBoxStyle.Information, "Notice")
            Return
        End If
        EnableWindow(False)
        ' ReadDatabase's Boolean decides whether the success message appears. The window is
        ' re-enabled on both outcomes before any message.
        If cc.ReadDatabase(cbList2.GetItemText(cbList2.SelectedItem)) Then
            EnableWindow(True)
            MsgBox("The selected figure database has been copied to the clipboard and may be pasted into Excel.", MsgBoxStyle.Information, "Finished")
        Else
            EnableWindow(True)
        End If
        Return
    End Sub

    ''' <summary>
    ''' Skipped during batch rebuilds; SetMainWindow1 itself makes no changes.
    ''' </summary>
    Private Sub txtName1_TextChanged(sender As Object, e As EventArgs) Handles txtName1.TextChanged
        If ResetWindow Then Return
        SetMainWindow1()
        Return
    End Sub
    Private Sub txtName2_TextChanged(sender As Object, e As EventArgs) Handles txtName2.TextChanged
        If ResetWindow Then Return
        SetMainWindow2()
        Return
    End Sub
    ''' <summary>
    ''' Remembers the current key set name, clears the list, name and description, and rebuilds.
    ''' UpdateList1 reselects the remembered name or falls back to the first item. Because
    ''' txtDescription1 is cleared first, GetDKSName receives an empty description.
    ''' </summary>
    Private Sub btnRefresh1_Click(sender As Object, e As EventArgs) Handles btnRefresh1.Click
        'refresh the combo list
        Dim listname As String = ""
        ResetWindow = True
        EnableWindow(False)
        If cbList1.SelectedIndex >= 0 Then
            listname = cbList1.GetItemText(cbList1.SelectedItem)
        End If
        cbList1.Items.Clear()
        txtName1.Text = ""
        txtDescription1.Text = ""
        UpdateList1(listname)
        EnableWindow(True)
        ResetWindow = False
        Return
    End Sub
    ''' <summary>
    ''' Same sequence for prefix databases, which have no description box.
    ''' </summary>
    Private Sub btnRefresh2_Click(sender As Object, e As EventArgs) Handles btnRefresh2.Click
        'refresh the combo list
        Dim listname As String = ""
        ResetWindow = True
        EnableWindow(False)
        If cbList2.SelectedIndex >= 0 Then
            listname = cbList2.GetItemText(cbList2.SelectedItem)
        End If
        cbList2.Items.Clear()
        txtName2.Text = ""
        UpdateList2(listname)
        EnableWindow(True)
        ResetWindow = False
        Return
    End Sub
    ''' <summary>
    ''' Opens a template through the shell's file association from strXLTXFolder, which both
    ''' templates share. An empty name is reported as an INI settings problem, a missing file shows
    ''' its name and folder, and any failure starting the process is caught and reported. The
    ''' started process is not tracked.
    ''' </summary>
    Private Sub OpenTemplate(ByVal strTemplateName As String)
        Dim Proc As Process
        Dim SInfo As ProcessStartInfo

        If strTemplateName.Trim().Length = 0 Then
            MessageBox.Show("A valid filename was not specified in the INI settings file:" _
                            & ControlChars.Lf & ControlChars.Lf _
                            & Path.Combine(strDLLPath, strININame), "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If File.Exists(Path.Combine(strXLTXFolder, strTemplateName)).Equals(False) Then
            MessageBox.Show("Could not locate Excel template file:" _
                            & ControlChars.Lf & ControlChars.Lf _
                            & "Name: " & strTemplateName _
                            & ControlChars.Lf _
                            & "Location: " & strXLTXFolder _
                            , "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            Proc = New Process()
            SInfo = New ProcessStartInfo(Path.Combine(strXLTXFolder, strTemplateName))

            SInfo.UseShellExecute = True
            SInfo.WindowStyle = ProcessWindowStyle.Normal
            Proc.StartInfo = SInfo
            Proc.Start()
        Catch
            MessageBox.Show("Could not open Excel template file:" _
                            & ControlChars.Lf & ControlChars.Lf _
                            & "Name: " & strTemplateName _
                            & ControlChars.Lf _
                            & "Location: " & strXLTXFolder _
                            , "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return
    End Sub
    Private Sub btnTemplate1_Click(sender As Object, e As EventArgs) Handles btnTemplate1.Click
        OpenTemplate(strXLTXName1)
        Return
    End Sub
    Private Sub btnTemplate2_Click(sender As Object, e As EventArgs) Handles btnTemplate2.Click
        OpenTemplate(strXLTXName2)
        Return
    End Sub
    ''' <summary>
    ''' Runs the same three checks and shell launch as OpenTemplate, using strHLPFolder and
    ''' strHLPName.
    ''' </summary>
    Private Sub OpenHelp()
        Dim Proc As Process
        Dim SInfo As ProcessStartInfo

        If strHLPName.Trim().Length = 0 Then
            MessageBox.Show("A valid filename was not specified in the INI settings file:" _
                            & ControlChars.Lf & ControlChars.Lf _
                            & Path.Combine(strDLLPath, strININame), "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If File.Exists(Path.Combine(strHLPFolder, strHLPName)).Equals(False) Then
            MessageBox.Show("Could not locate help file:" _
                            & ControlChars.Lf & ControlChars.Lf _
                            & "Name: " & strHLPName _
                            & ControlChars.Lf _
                            & "Location: " & strHLPFolder _
                            , "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            Proc = New Process()
            SInfo = New ProcessStartInfo(Path.Combine(strHLPFolder, strHLPName))

            SInfo.UseShellExecute = True
            SInfo.WindowStyle = ProcessWindowStyle.Normal
            Proc.StartInfo = SInfo
            Proc.Start()
        Catch
            MessageBox.Show("Could not open help file:" _
                            & ControlChars.Lf & ControlChars.Lf _
                            & "Name: " & strHLPName _
                            & ControlChars.Lf _
                            & "Location: " & strHLPFolder _
                            , "Notice", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return

    End Sub
    Private Sub btnHelp1_Click(sender As Object, e As EventArgs) Handles btnHelp1.Click
        OpenHelp()
        Return
    End Sub
    Private Sub btnHelp2_Click(sender As Object, e As EventArgs) Handles btnHelp2.Click
        OpenHelp()
        Return
    End Sub
    Private Sub btnClose1_Click(sender As Object, e As EventArgs) Handles btnClose1.Click
        ' Both close buttons set Cancel and close; FormClosing then runs UnLoadCOMObjects.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        Return
    End Sub
    Private Sub btnClose2_Click(sender As Object, e As EventArgs) Handles btnClose2.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        Return
    End Sub

    ''' <summary>
    ''' Returns False unless cbList1 has "01 - EX Geotech" and FindCode for "RC*" in that set
    ''' returns 0. Otherwise it sets UpdateMessage, adds each affected key set name to the caller's
    ''' PointGroupsToUpdate, stores the clipboard text in UpdateClipboardText, and returns True.
    ''' </summary>
    Public Function GetUpdateData(ByRef UpdateMessage As String, ByVal PointGroupsToUpdate As List(Of String)) As Boolean

        ' only check for a specific point description key set that is always present in a major update
        If Not cbList1.Items.Contains("01 - EX Geotech") Then Return False
        If cc.FindCode("01 - EX Geotech", "RC*") <> 0 Then Return False

        ' An upper bound of 34 gives 35 elements: the header row at index 0 plus 34 key rows,
        ' matching the count in UpdateMessage.
        Dim keysData(34) As String
        Dim ClipboardLines As String = ""

        UpdateMessage = "2020-01-30 - 34 New Survey Codes AM,AT,...ZL" & Chr(10) & Chr(10)

        ' This header names the 26 columns that the rows below fill in the same order. Pipes
        ' separate fields here and are turned into tabs below.
        keysData(0) = "PDKS Name|PDKS Description|Code|STYLE|OVERRIDE YES/NO|POINT LABEL STYLE|OVERRIDE YES/NO|FORMAT|LAYER|OVERRIDE YES/NO|SCALE PARAMETER|OVERRIDE YES/NO|FIXED SCALE FACTOR|OVERRIDE YES/NO|USE DWG SCALE|APPLY TO X-Y|APPLY TO Z|MARKER ROTATE PARAMETER|OVERRIDE YES/NO|MARKER FIXED ROTATION|OVERRIDE YES/NO|LABEL ROTATE PARAMETER|OVERRIDE YES/NO|LABEL FIXED ROTATION|OVERRIDE YES/NO|ROTATE CLOCKWISE"
        ' This first row holds RC*, the code FindCode checks above.
        keysData(1) = "01 - EX Geotech|01 - Existing Geotech|RC*|_<off>|Yes|_<off>|Yes|Scarp|V-TOPO|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(2) = "01 - EX Geotech|01 - Existing Geotech|RO*|_<off>|Yes|_<off>|Yes|Scour|V-TOPO|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(3) = "01 - EX Geotech|01 - Existing Geotech|TN*|_<off>|Yes|_<off>|Yes|Tension Crack|V-TOPO|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(4) = "04 - EX Signs and Site|04 - Existing Signs and Site|AY*|_<off>|Yes|_<off>|Yes|Arch Site|V-SITE-ARCH|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(5) = "04 - EX Signs and Site|04 - Existing Signs and Site|ZL*|Site - Miscellaneous|Yes|_<off>|Yes|Misc Line|V-SITE-MISC|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(6) = "05 - EX Structure|05 - Existing Structure|FW*|_<off>|Yes|_<off>|Yes|Wall Face|V-STRC-WALL|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(7) = "05 - EX Structure|05 - Existing Structure|LK*|_<off>|Yes|_<off>|Yes|Lock Block|V-STRC-WALL|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(8) = "05 - EX Structure|05 - Existing Structure|WA*|_<off>|Yes|_<off>|Yes|Wall Back|V-STRC-WALL|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(9) = "06 - EX Topography|06 - Existing Topography|EB*|_<off>|Yes|_<off>|Yes|Cobbles|V-TOPO|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(10) = "10 - EX Utility Power and Tel|10 - Existing  Utility Power and Tel|EC*|_<off>|Yes|_<off>|Yes|Elec Conduit|V-POWR-CNDT|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(11) = "10 - EX Utility Power and Tel|10 - Existing  Utility Power and Tel|ED*|_<off>|Yes|_<off>|Yes|Elec Ped|V-POWR|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(12) = "10 - EX Utility Power and Tel|10 - Existing  Utility Power and Tel|EL*|_<off>|Yes|_<off>|Yes|Elec Vault|V-POWR|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(13) = "12 - EX Utility Water|12 - Existing Utility Water|DD*|_<off>|Yes|_<off>|Yes|Ditch Block|V-DRAN-DTCH|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(14) = "12 - EX Utility Water|12 - Existing Utility Water|DZ*|_<off>|Yes|_<off>|Yes|Subdrain|V-WATR-PIPE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(15) = "20 - Construction|20 - Construction|AM*|_<off>|Yes|_<off>|Yes|Asph Mill|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(16) = "20 - Construction|20 - Construction|AT*|_<off>|Yes|_<off>|Yes|Asph Pave Cut|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(17) = "20 - Construction|20 - Construction|BV*|_<off>|Yes|_<off>|Yes|Borrow|C-TOPO|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(18) = "20 - Construction|20 - Construction|EF*|_<off>|Yes|_<off>|Yes|Gravel BEF|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(19) = "20 - Construction|20 - Construction|EM*|_<off>|Yes|_<off>|Yes|Erosion Mat|C-SITE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(20) = "20 - Construction|20 - Construction|EX*|_<off>|Yes|_<off>|Yes|Subex|C-TOPO|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(21) = "20 - Construction|20 - Construction|FF*|_<off>|Yes|_<off>|Yes|Geo Cloth|C-SITE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(22) = "20 - Construction|20 - Construction|GO*|_<off>|Yes|_<off>|Yes|Geogrid|C-SITE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(23) = "20 - Construction|20 - Construction|GZ*|_<off>|Yes|_<off>|Yes|Gravel SGSB|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(24) = "20 - Construction|20 - Construction|HY*|_<off>|Yes|_<off>|Yes|Hydro Seed|C-SITE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(25) = "20 - Construction|20 - Construction|HZ*|_<off>|Yes|_<off>|Yes|Compost Blnkt|C-SITE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(26) = "20 - Construction|20 - Construction|IG*|_<off>|Yes|_<off>|Yes|Gravel IGB|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(27) = "20 - Construction|20 - Construction|IU*|_<off>|Yes|_<off>|Yes|Gravel IGSB|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(28) = "20 - Construction|20 - Construction|OO*|_<off>|Yes|_<off>|Yes|Gravel OGB|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(29) = "20 - Construction|20 - Construction|OU*|_<off>|Yes|_<off>|Yes|Gravel OGSB|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(30) = "20 - Construction|20 - Construction|SK*|_<off>|Yes|_<off>|Yes|Stockpile Base|C-TOPO|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(31) = "20 - Construction|20 - Construction|TF*|_<off>|Yes|_<off>|Yes|Turf Reinf Mat|C-SITE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(32) = "20 - Construction|20 - Construction|TK*|_<off>|Yes|_<off>|Yes|Tack Coat|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(33) = "20 - Construction|20 - Construction|TM*|_<off>|Yes|_<off>|Yes|Mat Dense Test Loc|C-SITE|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"
        keysData(34) = "20 - Construction|20 - Construction|WG*|_<off>|Yes|_<off>|Yes|Gravel WGB|C-ROAD|Yes|1|No|1.000|No|Yes|No|No|2|No|0.0000|No|2|No|0.0000|No|Yes"

        Dim count As Integer, KeyName As String
        ' The header becomes the first line and adds no group name. Each later row is appended
        ' after CRLF, and its key set name (the text before the first pipe) is added once. The 34
        ' rows therefore yield seven names; for example, the 20 rows of "20 - Construction" add
        ' just one.
        For count = keysData.GetLowerBound(0) To keysData.GetUpperBound(0)
            If ClipboardLines = "" Then
                ClipboardLines = keysData(count).Replace("|", vbTab)
            Else
                ClipboardLines = ClipboardLines & vbCrLf & keysData(count).Replace("|", vbTab)
                KeyName = keysData(count).Substring(0, keysData(count).IndexOf("|"))
                If Not PointGroupsToUpdate.Contains(KeyName) Then PointGroupsToUpdate.Add(KeyName)
            End If
        Next

        ' The text stays on the form for InputForm_Shown rather than being placed on the clipboard
        ' here.
        UpdateClipboardText = ClipboardLines
        Return True

    End Function

    ''' <summary>
    ''' Offers the update once the form is visible; Cancel leaves everything unchanged. On OK it
    ''' swaps the update rows onto the clipboard around the CreateDescriptionKeys call, updates the
    ''' collected point groups, refreshes the key set list, and then restores the saved text.
    ''' </summary>
    Private Sub InputForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        Dim UpdateMessage As String = ""
        Dim PointGroupsToUpdate As New List(Of String)

        If GetUpdateData(UpdateMessage, PointGroupsToUpdate) Then

            If MsgBoxResult.Cancel = MsgBox(UpdateMessage & "This drawing can be updated with new point" & Chr(10) & "description keys. Please review release notes." & Chr(10) & Chr(10) & "Click OK to update.", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Confirm") Then
                Return
            End If

            ResetWindow = True
            EnableWindow(False)

            ' GetText returns only text data. If the clipboard held no text, the saved value is ""
            ' and the restore below is skipped, so the update rows stay on the clipboard.
            SavedClipboardText = Clipboard.GetText(TextDataFormat.Text)
            Clipboard.SetText(UpdateClipboardText, TextDataFormat.Text)
            ' Called with an empty name, an empty description and False, unlike the Update and
            ' Replace buttons, which pass the typed values.
            cc.CreateDescriptionKeys(Me, "", "", False)

            cc.UpdatePointGroups(PointGroupsToUpdate)

            UpdateList1("")
            If Not SavedClipboardText = "" Then Clipboard.SetText(SavedClipboardText, TextDataFormat.Text)

            EnableWindow(True)
            ResetWindow = False

        End If

        Return
    End Sub

    ''' <summary>
    ''' After confirmation, sends every key set name currently in cbList1 to UpdatePointGroups.
    ''' ResetWindow is not set here because no list is rebuilt.
    ''' </summary>
    Private Sub btnUpdateGroups_Click(sender As Object, e As EventArgs) Handles btnUpdateGroups.Click
        If MsgBoxResult.Cancel = MsgBox("This will update point groups with a new 'Include' list for raw descriptions. Point group names must match key set names." & Chr(10) & Chr(10) & "Click OK to update.", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Confirm") Then Return
        EnableWindow(False)
        Dim PointGroupsToUpdate As New List(Of String)
        Dim name As String
        For Each name In cbList1.Items()
            PointGroupsToUpdate.Add(name)
        Next
        cc.UpdatePointGroups(PointGroupsToUpdate)
        EnableWindow(True)
    End Sub

End Class
