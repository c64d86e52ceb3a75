' Gives callers one object for reaching the running AutoCAD application, document and database,
' and the survey application, document and database, creating the survey application only when
' first needed.
Imports Autodesk.AECC.Interop.Survey
Imports Autodesk.AECC.Interop.UiSurvey
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common


Public NotInheritable Class AeccSurvAppConnection


    Private AcadAppI As AcadApplication = Nothing
    Private SurvAppI As AeccSurveyApplication = Nothing


    Public Sub New()
        SurvAppI = Nothing
        AcadAppI = Nothing
    End Sub


    Public ReadOnly Property SurvApp As AeccSurveyApplication
        Get
            ' Created and initialised with the host AutoCAD application on the first read; later
            ' reads return the same instance.
            If SurvAppI Is Nothing Then
                SurvAppI = New AeccSurveyApplication
                SurvAppI.Init(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication)
            End If
            Return SurvAppI
        End Get
    End Property

    Public ReadOnly Property SurvDoc As AeccSurveyDocument
        Get
            ' Reading through SurvApp means the survey application gets initialised here if no
            ' earlier call has done so.
            Return SurvApp.ActiveDocument
        End Get
    End Property

    Public ReadOnly Property SurvDb As AeccSurveyDatabase
        Get
            Return SurvApp.ActiveDocument.Database
        End Get
    End Property


    Public ReadOnly Property AcadApp As AcadApplication
        Get
            Return Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        End Get
    End Property

    Public ReadOnly Property AcadDoc As AcadDocument
        Get
            Return AcadApp.ActiveDocument
        End Get
    End Property

    Public ReadOnly Property AcadDb As AcadDatabase
        Get
            Return AcadDoc.Database
        End Get
    End Property

End Class
