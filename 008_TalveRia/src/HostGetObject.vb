' Stand-in for the VB run-time's GetObject(, "AutoCAD.Application"), which fails under Mono (error 429): the running
' host's application object is the host's in-process COM application; other calls go to the VB run-time.
Namespace Global.Autodesk.AutoCAD.Interop
    Public Module HostGetObject
        Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
            If String.IsNullOrEmpty(PathName) AndAlso [Class] IsNot Nothing AndAlso [Class].StartsWith("AutoCAD.Application", StringComparison.OrdinalIgnoreCase) Then
                Return Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            End If
            Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
        End Function
    End Module
End Namespace

Namespace Global.Autodesk.AECC.Interop.Land
    Public Module HostGetObject
        Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
            Return Global.Autodesk.AutoCAD.Interop.HostGetObject.GetObject(PathName, [Class])
        End Function
    End Module
End Namespace
