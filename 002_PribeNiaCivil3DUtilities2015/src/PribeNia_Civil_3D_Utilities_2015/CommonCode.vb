Imports System.Runtime.InteropServices.Marshal

Namespace PribeNia_Civil_3D_Utilities_2015
Module CommonCode
    Public EngToolsPath As IO.DirectoryInfo

    ''' <summary>
    ''' Walks up from this assembly's folder to the nearest folder holding PribeNia.lin. On failure
    ''' EngToolsPath is set to Nothing and False is returned, so callers must check the result
    ''' before using the path.
    ''' </summary>
    Public Function InitDLL() As Boolean
        Dim strText As String

        strText = Reflection.Assembly.GetExecutingAssembly.Location
        ' InStrRev gives the position of the last path separator, so Left keeps only the folder part
        ' of the path.
        strText = Left(strText, InStrRev(strText, IO.Path.DirectorySeparatorChar) - 1)     'Strip the filename off of the location

        EngToolsPath = New IO.DirectoryInfo(strText)            'Get the current directory and verify its existence
        Dim fiLIN As New IO.FileInfo(IO.Path.Combine(EngToolsPath.FullName, "PribeNia.lin"))
        ' The loop ends at the drive root, where Parent is Nothing.
        While Not fiLIN.Exists And EngToolsPath.Parent IsNot Nothing
            EngToolsPath = EngToolsPath.Parent
            fiLIN = New IO.FileInfo(IO.Path.Combine(EngToolsPath.FullName, "PribeNia.lin"))
        End While
        If Not fiLIN.Exists Then EngToolsPath = Nothing

        Return fiLIN.Exists
    End Function

    ''' <summary>
    ''' Returns "file\method\line", for example "CommonCode.vb\InitDLL\17". The line is 0 and the
    ''' file is empty when the stack trace has no source information.
    ''' </summary>
    Public Function GetErrorDetails(ByVal ex As Exception, ByVal iFrame As Integer) As String
        Dim st As New Diagnostics.StackTrace(ex, True)
        ' A negative iFrame counts back from the outermost frame. With 5 frames, -1 gives frame 4.
        If iFrame < 0 Then iFrame = st.FrameCount + iFrame '<0 offset from end of stack
        ' Any index still out of range falls back to frame 0, where the exception was thrown.
        If iFrame < 0 Or iFrame >= st.FrameCount Then iFrame = 0 '<0 offset returned to default value
        Dim sf As Diagnostics.StackFrame = st.GetFrame(iFrame)
        Dim ln As Integer = sf.GetFileLineNumber
        Dim mb As String = sf.GetMethod.Name
        Dim pt As String = sf.GetFileName
        If pt Is Nothing Then pt = ""
        If mb Is Nothing Then mb = ""
        If pt.Contains("\") Then pt = pt.Substring(pt.LastIndexOf("\") + 1)
        Return pt & "\" & mb & "\" & ln.ToString("0")
    End Function

    ''' <summary>
    ''' Num is the total width, so PadLeftZeros(4, 7) gives "0007". A number already Num digits or
    ''' longer comes back unchanged.
    ''' </summary>
    Public Function PadLeftZeros(ByVal Num As Integer, ByVal Input As Integer) As String
        Dim strText = Input.ToString("0")
        If strText.Length < Num Then
            Return String.Join("", Enumerable.Repeat("0", Num - strText.Length)) & strText
        Else
            Return strText
        End If
    End Function

    Public Function PadLeftSpaces(ByVal Num As Integer, ByVal Input As Integer) As String
        Dim strText = Input.ToString("0")
        If strText.Length < Num Then
            Return String.Join("", Enumerable.Repeat(" ", Num - strText.Length)) & strText
        Else
            Return strText
        End If
    End Function

    ''' <summary>
    ''' strInputFile holds the INI text itself, not a path. Calling with all three arguments empty
    ''' clears both caches. Any exception, a missing section or a missing key gives "". Section and
    ''' key names match regardless of case.
    ''' </summary>
    Public Function GetINIValue(ByVal strName As String, Optional ByVal strSection As String = "", Optional ByVal strInputFile As String = "") As String
        Static strLastInputFile As String = ""
        Static strLastInputSection As String = ""
        Dim strLine As String
        Dim strText As String
        Dim arrLines() As String
        Dim strKey As String
        GetINIValue = ""

        If strSection = "" And strName = "" And strInputFile = "" Then                              'Initialize
            strLastInputFile = ""
            strLastInputSection = ""
            Return ""
        End If

        Try
            'Load the file into strText
            If strInputFile.Length > 0 Then                                                         'If a file was specified,
                ' Nulls at both ends let the first and last lines be matched as null-bounded lines
                ' like all the others.
                strText = vbNullChar & strInputFile & vbNullChar                                    'add nulls as delimiters so we can split the string around
                strText = strText.Replace(vbCrLf, vbNullChar).Replace(vbCr, vbNullChar).Replace(vbLf, vbNullChar) 'standardize the line breaks
                ' Only one space or tab is removed at each end of a line per Replace pass.
                strText = strText.Replace(vbNullChar & vbTab, vbNullChar).Replace(vbNullChar & " ", vbNullChar) 'Trim Whitespace
                strText = strText.Replace(vbTab & vbNullChar, vbNullChar).Replace(" " & vbNullChar, vbNullChar)
                strText = strText.Replace(vbNullChar & vbNullChar, vbNullChar)                          'Remove empty lines

                arrLines = strText.Split(vbNullChar)                                                'Split lines into an array, breaking at nulls
                ' The leading null lets the first entry match the null-prefixed key search below.
                strText = vbNullChar                                                                'Clear the output variable and put vbNullChar delimeters in.
                ' Lines that neither start with "[" nor contain "=" are dropped.
                For Each strLine In arrLines                                                        'Check each line
                    If strLine.StartsWith("[") Then                                                 'If we've found a section header
                        strLine = "[" & strLine.Replace("[", "").Replace("]", "").Trim & "]"            'Trim whitespace and brackets and then add them back in

                        strText = strText & strLine & vbNullChar                                        'Add the header to strText
                    ElseIf strLine.Contains("=") Then                                               'Otherwise, if the line contains an "=" (might be a variable)
                        strKey = strLine.Substring(0, strLine.IndexOf("="))                         'Trim the variable name and add it back to the variable value
                        ' Everything from the "=" onward is kept, so whitespace inside the value
                        ' stays.
                        strLine = strKey.Trim & strLine.Substring(strLine.IndexOf("=")) 'to effectively trim whitespace before the "=".

                        strText = strText & strLine & vbNullChar                                        'Add the variable to strText
                    End If
                Next
                ' Later calls with an empty strInputFile reuse this normalized text.
                strLastInputFile = strText                                                          'Every time we process a file, store the results for future reference.
            ElseIf strLastInputFile.Length > 0 Then                                                  'If a file wasn't specified, but we have processed data in memory,
                strText = strLastInputFile                                                      'Retrieve the data (this saves from having to load and process the file more than once)
            Else
                Exit Try
            End If

            'Extract a section from the strText data (if specified)
            If strLastInputSection.Length > 0 AndAlso strSection = "" Then                          'if strSection wasn't specified but we have processed data in memory
                strText = strLastInputSection                                                       'check for a previously processed section data
            ElseIf strText.ToUpper.Contains(vbNullChar & "[" & strSection.ToUpper & "]" & vbNullChar) Then
                strText = strText.Substring(strText.ToUpper.IndexOf("[" & strSection.ToUpper & "]"))
                strText = strText.Substring(strText.IndexOf("]") + 1)                                'Trim the secion header
                If strText.Contains(vbNullChar & "[") Then                                          'Find the next section header and trim everything starting with it
                    ' The +1 keeps the closing null, so the last key still ends in a null for the
                    ' value extraction.
                    strText = strText.Substring(0, strText.IndexOf(vbNullChar & "[") + 1)
                End If
                strLastInputSection = strText                                                       'Store the section for future reference of the same section
            Else
                Exit Try
            End If

            'Locate the name in the text and extract the value
            If strText.ToUpper.Contains(vbNullChar & strName.ToUpper & "=") Then
                strText = strText.Substring(strText.ToUpper.IndexOf(vbNullChar & strName.ToUpper & "=") + 1)
                strText = strText.Substring(strText.IndexOf("=") + 1)                                        'Trim the variable name
                GetINIValue = strText.Substring(0, strText.IndexOf(vbNullChar))
            End If

        Catch
        End Try
    End Function

    ''' <summary>
    ''' The file opens with the program Windows associates with it. Dispose frees only the Process
    ''' object, and the started program keeps running.
    ''' </summary>
    Public Sub ShellExecute(ByVal File As String)
        Dim strapp As New Diagnostics.Process

        strapp.StartInfo.FileName = File                'set the file name
        strapp.StartInfo.UseShellExecute = True         'use the windows file association settings
        strapp.StartInfo.RedirectStandardOutput = False 'try not to direct output since we're just launching the text pad and not capturing the output from execution
        strapp.Start()                                  'start the text pad.
        strapp.Dispose()                                'release resources to start the custom tool
    End Sub

End Module
End Namespace
