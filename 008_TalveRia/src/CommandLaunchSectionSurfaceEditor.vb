' Opens the section surface editor window while a splash screen shows progress. The drawing is
' prepared first: snapping and selection highlight are turned off and the section view display
' order is set. Then the editor is obtained from Main and its form is shown as a modeless dialog.
' Between steps the Windows Forms message queue is pumped so the splash can repaint its label
' while the work runs on the same thread.
Imports Autodesk.Aec.PropertyData.Interop
Imports Autodesk.Aec.PropertyData.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application
Public Module CommandLaunchSectionSurfaceEditor
    <CommandMethod("BCLaunchSectionSurfaceEditor")> _
    Public Sub LaunchSectionSurfaceEditor()
        ' The command stops with no message when this check returns False.
        If Main.CanContinueWithOneAutoCADRunning.Equals(False) Then Exit Sub
        Dim sp As SplashScreen = New SplashScreen
        sp.MainWindowLocation = Core.Application.MainWindow.DeviceIndependentLocation()
        sp.MainWindowSize = Core.Application.MainWindow.DeviceIndependentSize()
        sp.ProgressLabel = "setting section view display order"
        sp.Show()
        ' Pumps messages until the splash reports itself loaded, so it is on screen before the
        ' blocking preparation below starts.
        While sp.IsLoaded = False
            System.Windows.Forms.Application.DoEvents()
        End While
        Dim select_control As SelectControl = New SelectControl()
 
        SnapControl.DisableSnapping()
        SelectControl.Disable_Highlight()
        Main.SetSectionViewDisplayOrder()
     
        Dim se As Editor
        Try
            sp.ProgressLabel = "initializing editor"
            System.Windows.Forms.Application.DoEvents()
            ' A Nothing result closes the splash and ends the command silently.
            se = Main.GetSectionSurfaceEditor(CommandId.LaunchSectionSurfaceEditor)
            If se Is Nothing Then
                sp.Close()
                Exit Sub
            End If
            sp.ProgressLabel = "displaying editor"
            System.Windows.Forms.Application.DoEvents()
            AcadApp.ShowModelessDialog(se.EditForm)
            sp.Close()
            ' Waits until the close has finished before the command returns, so the splash does
            ' not remain on screen over the editor.
            While sp.IsClosed = False
                System.Windows.Forms.Application.DoEvents()
            End While
        Catch ex As System.Exception
            ' A failure closes the splash and reports the error; an error from closing it is
            ' ignored.
            If Not sp.IsClosed Then
                Try
                    sp.Close()
                Catch
                End Try
            End If
            AcadApp.ShowAlertDialog(ex.Message)
        End Try
    End Sub
End Module
