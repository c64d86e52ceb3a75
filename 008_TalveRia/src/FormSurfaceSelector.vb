''' <summary>
''' A dialog that lists the editor's section-based surfaces as checkable children under a single
''' root node. It also takes an export folder, which starts as the user's personal documents folder.
''' OK is enabled only while at least one child is checked and the folder text names an existing
''' directory, and both the folder-text and check handlers re-evaluate this. Callers read
''' SelectedSurfaces and ExportFolder, while the OK and Cancel buttons set DialogResult.
''' </summary>
Public Class FormSurfaceSelector

    Sub New(ByVal editor As Editor)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim myTree As New TreeNode("Section Based Surfaces")

        For Each surf As Autodesk.AECC.Interop.Land.AeccSurface In editor.Surfaces

            If UtilitySectionSurface.IsSectionBasedSurfaceName(surf.Name) Then

                Dim newNode As New TreeNode(surf.Name)

                myTree.Nodes.Add(newNode)

            End If

        Next

        surfaceTreeView.CheckBoxes = True
        surfaceTreeView.Nodes.Add(myTree)
        myTree.Expand()

        exportFolderTextBox.Text = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

    End Sub

    Public ReadOnly Property SelectedSurfaces As String()

        Get

            ' VB array bounds are upper indexes, so this allocates Count + 1 slots and always has
            ' room. With three surfaces and two checked, four slots are trimmed below to two.
            Dim sArr(surfaceTreeView.Nodes(0).Nodes.Count) As String

            Dim count As Integer = 0

            For Each tn As TreeNode In surfaceTreeView.Nodes(0).Nodes

                If tn.Checked Then

                    sArr(count) = tn.Text

                    count += 1

                End If

            Next

            ' With nothing checked, count is 0 and ReDim to -1 returns an empty array.
            ReDim Preserve sArr(count - 1)

            Return sArr

        End Get

    End Property

    Public ReadOnly Property ExportFolder As String

        Get

            Return exportFolderTextBox.Text

        End Get

    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

        DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub folderBrowseButton_Click(sender As Object, e As EventArgs) Handles folderBrowseButton.Click

        Dim path As String = exportFolderTextBox.Text

        ' A missing or invalid path falls back to the documents folder so that the browser opens
        ' somewhere valid.
        If Not IO.Directory.Exists(path) Then path = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        Dim fd As New Windows.Forms.FolderBrowserDialog

        fd.Description = "Specify the Export Folder location"
        fd.ShowNewFolderButton = True
        fd.SelectedPath = path

        If fd.ShowDialog() = DialogResult.OK Then exportFolderTextBox.Text = fd.SelectedPath

    End Sub

    Private Sub exportFolderTextBox_TextChanged(sender As Object, e As EventArgs) Handles exportFolderTextBox.TextChanged

        If IO.Directory.Exists(exportFolderTextBox.Text) And HaveSelection() Then

            OK_Button.Enabled = True

        Else

            OK_Button.Enabled = False

        End If

    End Sub

    Private Sub surfaceTreeView_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles surfaceTreeView.AfterCheck

        Dim tn As TreeNode = surfaceTreeView.Nodes(0)

        ' Checking the root copies its state to every child. Each child whose state changes raises
        ' AfterCheck again and goes through the else branch, which updates the OK button.
        If e.Node.Equals(tn) Then

            For Each child As TreeNode In tn.Nodes

                child.Checked = tn.Checked

            Next

        Else

            If HaveSelection() And IO.Directory.Exists(exportFolderTextBox.Text) Then

                OK_Button.Enabled = True

            Else

                OK_Button.Enabled = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only the children are examined, so a checked root with no checked children counts as no
    ''' selection.
    ''' </summary>
    Public Function HaveSelection() As Boolean

        Dim tn As TreeNode = surfaceTreeView.Nodes(0)

        For Each child As TreeNode In tn.Nodes

            If child.Checked Then

                Return True

            End If

        Next

        Return False

    End Function

End Class
