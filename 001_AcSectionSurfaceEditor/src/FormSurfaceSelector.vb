' Lets the user pick which surfaces of the given editor to process and where to export them. The
' constructor lists each surface whose name passes UtilitySectionSurface.IsSectionBasedSurfaceName
' as a checkable child under a single root node. All other code reads the choices from
' surfaceTreeView.Nodes(0).Nodes. Changes to the check boxes and to the folder text both recompute
' whether OK is enabled, which requires at least one checked surface and an existing folder. After
' OK, callers read SelectedSurfaces and ExportFolder.
Imports Autodesk.AECC.Interop.Land
Imports System.Windows.Forms
Imports System.IO

Public Class FormSurfaceSelector


    Public Sub New(ByVal editor As Editor)

        ' This cal is required by the Windows Form Designer.
        InitializeComponent()

        'fill the Treeview with the Section Based surfaces
        Dim rootNode As New TreeNode("Section Based Surfaces")

        For Each surface As AeccSurface In editor.Surfaces
            If UtilitySectionSurface.IsSectionBasedSurfaceName(surface.Name) Then
                Dim newNode As New TreeNode(surface.Name)
                rootNode.Nodes.Add(newNode)
            End If
        Next
        surfaceTreeView.CheckBoxes = True
        surfaceTreeView.Nodes.Add(rootNode)
        rootNode.Expand()

        'Set the default export folder:
        exportFolderTextBox.Text = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
    End Sub

    'Property to get the array of selected surfaces
    Public ReadOnly Property SelectedSurfaces() As String()
        Get
            ' VB array bounds are upper indices, so this holds Count + 1 slots, enough for every
            ' child; the unused tail is cut off below.
            Dim result(surfaceTreeView.Nodes(0).Nodes.Count) As String
            Dim selCount As Integer = 0

            For Each node As TreeNode In surfaceTreeView.Nodes(0).Nodes
                If node.Checked = True Then
                    result(selCount) = node.Text
                    selCount = selCount + 1
                End If
            Next
            ' Trims the array to the checked entries: 3 surfaces with 2 checked allocate indices
            ' 0..3 and end as 0..1, and with none checked this becomes ReDim (-1), an empty array.
            ReDim Preserve result(selCount - 1)
            Return result
        End Get
    End Property

    Public ReadOnly Property ExportFolder() As String
        Get
            Return exportFolderTextBox.Text
        End Get
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Me.DialogResult = DialogResult.OK

        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = DialogResult.Cancel

        Me.Close()

    End Sub

    Private Sub folderBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles folderBrowseButton.Click

        'This event will let the user to specify the Export Folder

        Dim oldFolder As String = exportFolderTextBox.Text

        ' A typed path that does not exist cannot start the browser, so it opens at My Documents
        ' instead.
        If Not Directory.Exists(oldFolder) Then
            oldFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If

        Dim folderDlg As FolderBrowserDialog = New FolderBrowserDialog()
        folderDlg.Description = "Specify the Export Folder location"
        folderDlg.ShowNewFolderButton = True
        folderDlg.SelectedPath = oldFolder

        'finally, set the returned result:
        If folderDlg.ShowDialog() = DialogResult.OK Then
            exportFolderTextBox.Text = folderDlg.SelectedPath
        End If
    End Sub

    'Check to enable the OK button or not
    Private Sub exportFolderTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles exportFolderTextBox.TextChanged
        ' And evaluates both sides; a typed or browsed folder enables OK only if it exists and a
        ' surface is checked.
        If Directory.Exists(exportFolderTextBox.Text) And HaveSelection() Then
            OK_Button.Enabled = True
        Else
            OK_Button.Enabled = False
        End If
    End Sub

    'Check to enable the OK button or not
    Private Sub surfaceTreeView_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles surfaceTreeView.AfterCheck
        Dim rootNode As TreeNode = surfaceTreeView.Nodes(0)
        ' Checking the root copies its state to every child, and each child change raises
        ' AfterCheck again and lands in the Else branch, which is what updates OK after a root
        ' toggle.
        If e.Node.Equals(rootNode) Then
            For Each chldNode As TreeNode In rootNode.Nodes
                chldNode.Checked = rootNode.Checked
            Next
        Else
            If HaveSelection() And Directory.Exists(exportFolderTextBox.Text) Then
                OK_Button.Enabled = True
            Else
                OK_Button.Enabled = False
            End If
        End If

  
    End Sub
    Function HaveSelection() As Boolean
        Dim rootNode As TreeNode = surfaceTreeView.Nodes(0)

        For Each chldNode As TreeNode In rootNode.Nodes
            If chldNode.Checked Then Return True
        Next

        Return False
    End Function
End Class
