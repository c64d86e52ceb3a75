''' <summary>
''' Opens the earthwork report dialog the way a calling program does: the earthwork data is placed in the temp
''' folder as EarthWorkTemp.xml, then CreateXLSReport is shown as a modeless dialog (its First, Last, Create and Help
''' buttons carry DialogResult Cancel, which would close a modal one) and the message loop runs until it closes.
''' Usage: ReportExample.exe [earthwork.xml]  (the given file is first copied to %Temp%\EarthWorkTemp.xml)
''' </summary>
Module ReportExample

    <STAThread>
    Sub Main(args As String())
        ' The dialog reads Environ("Temp"); where that variable is not set (Linux), it is set to the temp folder.
        If Environ("Temp") = "" Then Environment.SetEnvironmentVariable("Temp", Path.GetTempPath())
        If args.Length > 0 Then File.Copy(args(0), Path.Combine(Environ("Temp"), "EarthWorkTemp.xml"), True)
        Application.EnableVisualStyles()
        Using dlg As New PribeNia_Office_Utilities.CreateXLSReport()
            Application.Run(dlg)
        End Using
    End Sub

End Module
