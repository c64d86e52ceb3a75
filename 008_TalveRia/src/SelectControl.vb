' Stops selection highlighting for chosen entity classes by registering one highlight overrule for
' all entities when the extension loads and removing it on unload. Disable_Highlight and
' Enable_Highlight add or remove the section view DXF name in the overrule's list. The overrule
' skips highlighting for any entity whose DXF class name is listed.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices


Public Class SelectControl
    Implements IExtensionApplication
    
    ''' <summary>
    ''' Repeated calls add the name only once.
    ''' </summary>
    Public Shared Sub Disable_Highlight()
        If _ho.IsInList("AECC_GRAPH_SECTION_VIEW") Then
            Return
        End If
        _ho.AddToList("AECC_GRAPH_SECTION_VIEW")


    End Sub

    Public Shared Sub Enable_Highlight()
        If Not _ho.IsInList("AECC_GRAPH_SECTION_VIEW") Then
            Return
        End If
        _ho.RemoveFromList("AECC_GRAPH_SECTION_VIEW")


    End Sub

    ''' <summary>
    ''' Shared, so the static switches and the registered overrule act on the same list.
    ''' </summary>
    Private Shared _ho As New UnhighlightOverrule()

    Private Sub Initialize() Implements IExtensionApplication.Initialize
        Overrule.AddOverrule(RXObject.GetClass(GetType(Entity)), _ho, False)
        Overrule.Overruling = True

    End Sub

    Private Sub Terminate() Implements IExtensionApplication.Terminate
        Overrule.RemoveOverrule(RXObject.GetClass(GetType(Entity)), _ho)
        Overrule.Overruling = False

    End Sub

End Class


Class UnhighlightOverrule
    Inherits HighlightOverrule

    ''' <summary>
    ''' Names are stored upper-cased and IsInList upper-cases its argument, so matching ignores
    ''' case.
    ''' </summary>
    Private _unhighlighted As New List(Of String)

    Public Sub AddToList(name As String)

        Dim iname As String = name.ToUpper

        If Not _unhighlighted.Contains(iname) Then

            _unhighlighted.Add(iname)
        End If

    End Sub

    Public Sub RemoveFromList(name As String)

        Dim iname As String = name.ToUpper

        If _unhighlighted.Contains(iname) Then

            _unhighlighted.Remove(iname)
        End If

    End Sub

    Public Function IsInList(name As String) As Boolean

        Return _unhighlighted.Contains(name.ToUpper)

    End Function

    ''' <summary>
    ''' Listed classes return early, so they never reach the base highlight.
    ''' </summary>
    Public Overrides Sub Highlight(entity As Entity, subId As FullSubentityPath, highlightAll As Boolean)

        If IsInList(entity.GetRXClass().DxfName) Then
            Exit Sub
        End If

        MyBase.Highlight(entity, subId, highlightAll)

    End Sub

    Public Overrides Sub Unhighlight(entity As Entity, subId As FullSubentityPath, highlightAll As Boolean)

        MyBase.Unhighlight(entity, subId, highlightAll)
    End Sub

End Class
