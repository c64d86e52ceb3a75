Imports System.Reflection

Public Class FormAbout
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim assembly As Assembly = Assembly.GetExecutingAssembly
        ' The executing assembly is this add-in, so the version shown is the add-in's.
        Dim assName As AssemblyName = assembly.GetName
        m_lblVersion.Text = "Version: " + assName.Version.ToString
    End Sub

    Private Sub m_btnOK_Click(sender As Object, e As EventArgs) Handles m_btnOK.Click
        Me.Close()
    End Sub
End Class
