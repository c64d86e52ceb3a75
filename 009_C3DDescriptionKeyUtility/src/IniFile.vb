Imports System.IO

''' <summary>
''' Reads an INI settings file: [Section] lines, Key=Value lines and ; or # comments. Section and
''' key names ignore case; a missing file, section or key gives the default.
''' </summary>
Public Class IniFile

    Private ReadOnly Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal FileName As String)
        If Not File.Exists(FileName) Then Return
        Dim Section As String = ""
        For Each RawLine As String In File.ReadAllLines(FileName)
            Dim Line As String = RawLine.Trim()
            If Line = "" Or Line.StartsWith(";") Or Line.StartsWith("#") Then Continue For
            If Line.StartsWith("[") And Line.EndsWith("]") Then
                Section = Line.Substring(1, Line.Length - 2).Trim()
            ElseIf Line.Contains("=") Then
                Dim Key As String = Section & "|" & Line.Substring(0, Line.IndexOf("=")).Trim()
                If Not Values.ContainsKey(Key) Then Values.Add(Key, Line.Substring(Line.IndexOf("=") + 1).Trim().Trim(""""c))
            End If
        Next
    End Sub

    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim Value As String = Nothing
        If Values.TryGetValue(Section & "|" & Key, Value) Then Return Value
        Return DefaultValue
    End Function

End Class
