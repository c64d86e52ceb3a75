Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class ManagerSection
    ''' <summary>
    ''' Reads the "SSE_EditPolyline" record of the polyline's extension dictionary: the section view,
    ''' alignment and sample line ids written when the polyline was added. Returns False when the
    ''' polyline has no such record.
    ''' </summary>
    Public Function GetEditXRecord(ByVal trans As Transaction, ByRef polyline2d As Polyline, ByRef sectionView As ObjectId, ByRef alignment As ObjectId, ByRef sampleLine As ObjectId) As Boolean
        GetEditXRecord = False
        If polyline2d Is Nothing OrElse polyline2d.ExtensionDictionary.IsNull Then
            Return False
        End If
        Dim objectDict As DBDictionary = trans.GetObject(polyline2d.ExtensionDictionary, OpenMode.ForRead)
        If Not objectDict.Contains("SSE_EditPolyline") Then
            Return False
        End If
        Dim objectXRecord As Xrecord = trans.GetObject(objectDict.GetAt("SSE_EditPolyline"), OpenMode.ForRead)
        Dim typedValues As TypedValue() = objectXRecord.Data.AsArray()
        sectionView = New ObjectId(New IntPtr(CLng(typedValues(0).Value)))
        alignment = New ObjectId(New IntPtr(CLng(typedValues(1).Value)))
        sampleLine = New ObjectId(New IntPtr(CLng(typedValues(2).Value)))
        Return True
    End Function
End Class
