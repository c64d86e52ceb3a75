' Wraps the Civil 3D Land and Survey COM interfaces in one class that lists, opens and closes
' survey projects and reads survey figures and points for the active drawing. LoadCOMObjects has
' to succeed first. It picks COM ProgIDs from the host's registry product key and stores the
' application objects in shared fields, which the survey methods then call late-bound. Each survey
' method takes the active drawing, locks it, opens a transaction that only brackets reads, and
' walks the COM collections. It then releases the lock in a Finally block and pumps Windows
' messages. UnLoadCOMObjects can close the current survey project and then drops the application
' references.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Collections.Generic
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application

Namespace PribeNia_Civil_3D_Utilities_2015
    Public Class COM_Code
        ''' <summary>
        ''' Reset to the active document at the start of every locking method, so it refers to the
        ''' drawing that was active for the latest call.
        ''' </summary>
        Dim ThisNetDoc As Autodesk.AutoCAD.ApplicationServices.Document
        ''' <summary>
        ''' Holds the lock taken by the latest method; each method disposes it in its own Finally
        ''' block, so the lock does not outlive that call.
        ''' </summary>
        Dim LockObject As DocumentLock

        ''' <summary>
        ''' Late-bound COM objects filled by LoadCOMObjects; until then they are Nothing, and a
        ''' survey method that dereferences oAeccSurveyApp throws NullReferenceException.
        ''' </summary>
        Dim oAcadApp, oAcadDoc, oAeccLandApp, oAeccSurveyApp, oAeccSurveyDoc, oAeccLandDoc As Object

        ' Start with no Civil 3D COM interfaces loaded.
        Public Sub New()
            oAcadApp = Nothing
            oAcadDoc = Nothing

            oAeccLandApp = Nothing
            oAeccSurveyApp = Nothing
            oAeccSurveyDoc = Nothing
            oAeccLandDoc = Nothing
        End Sub

        ''' <summary>
        ''' Reads the current project name without locking the document and returns an empty string
        ''' when no project is current.
        ''' </summary>
        Public Function ActiveSurveyDatabase() As String

            ActiveSurveyDatabase = ""

            oAeccSurveyDoc = oAeccSurveyApp.ActiveDocument

            If Not oAeccSurveyDoc.CurrentProject Is Nothing Then
                ActiveSurveyDatabase = oAeccSurveyDoc.CurrentProject.Name
            End If
        End Function

        ''' <summary>
        ''' Returns all project names joined by commas and, through the ByRef argument, the current
        ''' project name; that argument keeps its incoming value when no project is current.
        ''' </summary>
        Public Function ListSurveyDatabases(ByRef sCurrentSurveyDatabase As String) As String
            ThisNetDoc = Core.Application.DocumentManager.MdiActiveDocument
            LockObject = ThisNetDoc.LockDocument

            ' Seeded with a comma so that each name can be appended with a trailing comma, and
            ' Trim at the end strips the outer ones. Example: projects A and B build ",A,B,",
            ' which returns "A,B"; no projects gives ",", which returns an empty string.
            Dim SurveyDB As String = ","

            Try
            Using trx As Transaction = ThisNetDoc.Database.TransactionManager.StartTransaction
                oAeccSurveyDoc = oAeccSurveyApp.ActiveDocument

                If Not oAeccSurveyDoc.CurrentProject Is Nothing Then
                    sCurrentSurveyDatabase = oAeccSurveyDoc.CurrentProject.Name
                End If

                ' Enumerate the open survey drawings.
                If Not oAeccSurveyDoc.Projects Is Nothing Then
                    For Each survey In oAeccSurveyDoc.Projects
                        SurveyDB = SurveyDB & survey.Name & ","
                        ' Lets the UI process pending messages between COM calls during the
                        ' enumeration.
                        System.Windows.Forms.Application.DoEvents()
                    Next
                End If
                ' Disposed without Commit, so the transaction is aborted; it only brackets reads.
                trx.Dispose()
            End Using
            Finally
                ' Runs even when a COM call throws, so the document is not left locked.
                LockObject.Dispose()
            End Try

            ListSurveyDatabases = SurveyDB.Trim(CChar(","))
            System.Windows.Forms.Application.DoEvents()
        End Function

        ''' <summary>
        ''' Returns the survey IDs of figures in the current project and replaces the ByRef list
        ''' with drawing ObjectIds of those figures. With OnlyInDWG False every non-null figure is
        ''' taken; with True, only figures reported as in the drawing are taken.
        ''' </summary>
        Public Function ListSurveyDBFigures(ByVal OnlyInDWG As Boolean, ByRef DwgFigures As List(Of ObjectId)) As List(Of Integer)
            'Collection of IDs for figures in the database
            Dim FigureIDs As New List(Of Integer)
            Dim DwgFigureIDs As New List(Of ObjectId)
            Dim _entity As Entity
            Dim _objectid As ObjectId

            Dim oAeccSurveyDatabase As Autodesk.AECC.Interop.Survey.AeccSurveyDatabase = Nothing

            ThisNetDoc = Core.Application.DocumentManager.MdiActiveDocument
            LockObject = ThisNetDoc.LockDocument
            Try

            ' This is the Civil 3D survey project object
            Using trx As Transaction = ThisNetDoc.Database.TransactionManager.StartTransaction
                ' This is the Civil 3D survey project object
                oAeccSurveyDoc = oAeccSurveyApp.ActiveDocument
                oAeccSurveyDatabase = oAeccSurveyApp.ActiveDocument.Database

                If Not oAeccSurveyDatabase.CurrentProject Is Nothing Then
                    Dim oAeccSurveyProject As Autodesk.AECC.Interop.Survey.AeccSurveyProject = oAeccSurveyDatabase.CurrentProject
                    For Each survey In oAeccSurveyProject.Figures
                        If Not survey Is Nothing Then
                            ' VB Or does not short-circuit, so IsInDrawing is called even when
                            ' OnlyInDWG is False.
                            If survey.IsInDrawing(ThisNetDoc.Database.AcadDatabase) Or OnlyInDWG.Equals(False) Then

                                ' GetObjectId yields a raw object id number, which is wrapped in
                                ' an IntPtr so that a managed ObjectId can be built from it and
                                ' opened in the transaction.
                                Dim el As New IntPtr(survey.GetObjectId(ThisNetDoc.Database.AcadDatabase))
                                _objectid = New ObjectId(el)

                                ' Only figures that also pass this second check reach the ObjectId
                                ' list, so that list can be shorter than the returned ID list.
                                If survey.IsInDrawing(oAeccSurveyDatabase) Then
                                    ' Convert AcadObject to Entity
                                    _entity = TryCast(trx.GetObject(_objectid, OpenMode.ForRead), Entity)

                                    DwgFigureIDs.Add(_entity.ObjectId)
                                End If

                                ' The survey ID is added for every figure that passed the outer
                                ' test, whether or not an ObjectId was added.
                                FigureIDs.Add(survey.ID)
                            End If
                        End If
                    Next
                End If
                trx.Dispose()
            End Using
            Finally
                LockObject.Dispose()
            End Try
            System.Windows.Forms.Application.DoEvents()

            ' Return the value
            ListSurveyDBFigures = FigureIDs
            ' The ByRef assignment replaces the caller's list object instead of adding to it.
            DwgFigures = DwgFigureIDs
        End Function

        ''' <summary>
        ''' Returns the survey point IDs of the current project and replaces the ByRef list with the
        ''' ObjectIDs of all Land points in the drawing, writing a rotation property on those points
        ''' along the way.
        ''' </summary>
        Public Function ListSurveyDBPoints(ByVal OnlyInDWG As Boolean, ByRef DwgPoints As List(Of Long)) As List(Of Integer)
            'Collection of IDs for points in the database
            Dim PointNums As New List(Of Integer)
            Dim DwgPointIDs As New List(Of Long)

            Dim oAeccSurveyDatabase As Autodesk.AECC.Interop.Survey.AeccSurveyDatabase = Nothing

            ThisNetDoc = Core.Application.DocumentManager.MdiActiveDocument
            LockObject = ThisNetDoc.LockDocument
            Try

            ' This is the Civil 3D survey project object
            Using trx As Transaction = ThisNetDoc.Database.TransactionManager.StartTransaction
                ' Any failure while reading survey points is passed on to the caller, and the
                ' drawing-point pass below does not run.
                ' This is the Civil 3D survey project object
                oAeccSurveyDoc = oAeccSurveyApp.ActiveDocument
                oAeccSurveyDatabase = oAeccSurveyApp.ActiveDocument.Database

                If Not oAeccSurveyDatabase.CurrentProject Is Nothing Then
                    Dim oAeccSurveyProject As Autodesk.AECC.Interop.Survey.AeccSurveyProject = oAeccSurveyDatabase.CurrentProject

                    ' When the project has no points the array's upper bound is -1, so the loop
                    ' below runs zero times.
                    Dim oPointNumbers() As Integer = oAeccSurveyProject.GetPointNumbers 'Returns the survey point numbers.

                    ' Walk the point array... In this case we're adding the ID of the Survey Point Object, but points have many other properties
                    ' such as Name, Location, Number, Description, and much more.
                    For i As Integer = 0 To oPointNumbers.GetUpperBound(0)
                        ' Each number is looked up to reach the point object, and its ID, not its
                        ' number, is what gets stored.
                        Dim oAeccSurveyPoint As Autodesk.AECC.Interop.Survey.AeccSurveyPoint = oAeccSurveyProject.GetPointByNumber(oPointNumbers(i))
                        PointNums.Add(oAeccSurveyPoint.ID)
                    Next
                End If


                ' This second pass uses the Land document and runs even when no survey project is
                ' current.
                oAeccLandDoc = oAeccLandApp.ActiveDocument

                Dim oAeccPoints As Autodesk.AECC.Interop.Land.AeccPoints = oAeccLandDoc.Points
                Dim oAeccPoint As Autodesk.AECC.Interop.Land.AeccPoint

                Dim oAeccPointClass As Autodesk.AECC.Interop.Land.AeccUserDefinedPropertyClassification
                ' This Add runs once per call, before the point loop.
                oAeccPointClass = oAeccSurveyDatabase.PointUserDefinedPropertyClassifications.Add("BC_SavedAttributes")

                ' Defines a string-typed property on the new classification; the loop below finds
                ' the property to write by this same name.
                oAeccPointClass.UserDefinedProperties.Add("GALDALIA Rotation", "GALDALIA Saved Rotation",
                                                       Autodesk.AECC.Interop.Land.AeccUDPPropertyFieldType.aeccUDPPropertyFieldTypeString,
                                                       False, False, Nothing, False, False, Nothing, False, Nothing, Nothing)

                ' Counts from 1 but indexes with idx - 1, so items 0 to Count - 1 are visited;
                ' with three points that is items 0, 1 and 2.
                For idx As Integer = 1 To oAeccPoints.Count
                    oAeccPoint = oAeccPoints.Item(idx - 1)

                    DwgPointIDs.Add(oAeccPoint.ObjectID)

                    ' This algorithm works because of the location where the new class was added to the collection.
                    For idy = 0 To CInt(oAeccLandApp.ActiveDocument.Database.PointUserDefinedPropertyClassifications.Count - 1)

                        oAeccPointClass = oAeccSurveyDatabase.PointUserDefinedPropertyClassifications.Item(idy)
                        ' Enumerate the user-defined properties and set the value.
                        For Each oAeccPointProperty As Autodesk.AECC.Interop.Land.AeccUserDefinedProperty In oAeccPointClass.UserDefinedProperties

                            Select Case oAeccPointProperty.Name
                                Case "GALDALIA Rotation"

                                    ' Update is called both before and after the write, so the
                                    ' point is refreshed around the property change.
                                    oAeccPoint.Update()
                                    oAeccPoint.SetUserDefinedPropertyValue(oAeccPointProperty, "52.3") 'Can also use a Double or System.Object

                                    oAeccPoint.Update()
                            End Select
                        Next
                    Next
                Next idx
                trx.Dispose()

            End Using
            Finally
                LockObject.Dispose()
            End Try
            System.Windows.Forms.Application.DoEvents()

            ' Return the value

            ListSurveyDBPoints = PointNums
            ' Point IDs come only from the survey project, while the ObjectIDs come from every
            ' Land point, so the two lists need not match in length or order.
            DwgPoints = DwgPointIDs
        End Function

        ' Get the active AutoCAD document
        Public ReadOnly Property Document() As Autodesk.AutoCAD.Interop.AcadDocument
            Get
                ' The running AutoCAD instance, taken in process from the host.
                Dim oAcadApplication As Autodesk.AutoCAD.Interop.AcadApplication = acApp.AcadApplication
                ' Reads the host's COM application on each access, so it follows document switches
                ' and does not depend on LoadCOMObjects.
                Document = oAcadApplication.ActiveDocument
            End Get
        End Property

        ''' <summary>
        ''' Walks the drawn figures of the current project and opens each as an entity; it returns 0
        ''' on every path, and the ByRef list is only queried, not changed.
        ''' </summary>
        Public Function UpdateSurveyDBFigures(ByRef DwgFigures As List(Of ObjectId)) As Integer
            'Collection of IDs for figures in the database
            Dim FigureIDs As New List(Of Integer)
            Dim notUsed As New List(Of Object)
            UpdateSurveyDBFigures = 0

            Dim _entity As Entity
            Dim _objectid As ObjectId

            Dim oAeccSurveyDatabase As Autodesk.AECC.Interop.Survey.AeccSurveyDatabase = Nothing

            ThisNetDoc = Core.Application.DocumentManager.MdiActiveDocument
            LockObject = ThisNetDoc.LockDocument
            Try

            ' This is the Civil 3D survey project object
            Using trx As Transaction = ThisNetDoc.Database.TransactionManager.StartTransaction
                oAeccSurveyDoc = oAeccSurveyApp.ActiveDocument
                oAeccSurveyDatabase = oAeccSurveyApp.ActiveDocument.Database

                If Not oAeccSurveyDatabase.CurrentProject Is Nothing Then
                    Dim oAeccSurveyProject As Autodesk.AECC.Interop.Survey.AeccSurveyProject = oAeccSurveyDatabase.CurrentProject
                    For Each survey In oAeccSurveyProject.Figures
                        If Not survey Is Nothing Then
                            ' There is no OnlyInDWG switch here; only figures that pass this check
                            ' are opened.
                            If survey.IsInDrawing(oAeccSurveyDatabase) Then

                                Dim el As New IntPtr(survey.GetObjectId(ThisNetDoc.Database.AcadDatabase))
                                _objectid = New ObjectId(el)

                                ' Convert AcadObject to Entity
                                _entity = TryCast(trx.GetObject(_objectid, OpenMode.ForRead), Entity)

                                DwgFigures.Contains(_entity.ObjectId)
                            End If
                        End If
                    Next
                End If
                trx.Dispose()
            End Using
            Finally
                LockObject.Dispose()
            End Try
            System.Windows.Forms.Application.DoEvents()
        End Function

        ''' <summary>
        ''' Closes whatever project is current, then opens the first project whose name equals the
        ''' argument; if no name matches, no project is left open.
        ''' </summary>
        Public Sub OpenSurveyDatabase(ByRef sSurveyDatabase As String)
            ThisNetDoc = Core.Application.DocumentManager.MdiActiveDocument
            LockObject = ThisNetDoc.LockDocument
            Try

            Using trx As Transaction = ThisNetDoc.Database.TransactionManager.StartTransaction

                ' This is the Civil 3D survey project object
                oAeccSurveyDoc = oAeccSurveyApp.ActiveDocument

                If Not oAeccSurveyDoc.CurrentProject Is Nothing Then
                    oAeccSurveyDoc.CurrentProject.Close
                    System.Windows.Forms.Application.DoEvents()
                End If

                ' Enumerate the open survey drawings.
                If Not oAeccSurveyDoc.Projects Is Nothing Then
                    For Each survey In oAeccSurveyDoc.Projects
                        ' Plain string equality; the loop stops at the first match, so a later
                        ' project with the same name is not opened.
                        If survey.Name = sSurveyDatabase Then
                            survey.Open()
                            System.Windows.Forms.Application.DoEvents()
                            Exit For
                        End If
                    Next
                End If
                trx.Dispose()

            End Using
            Finally
                LockObject.Dispose()
            End Try
            System.Windows.Forms.Application.DoEvents()
        End Sub

        ' Close survey database
        Public Sub CloseSurveyDatabase(ByVal Save As Boolean)
            ThisNetDoc = Core.Application.DocumentManager.MdiActiveDocument
            LockObject = ThisNetDoc.LockDocument
            Try

            Using trx As Transaction = ThisNetDoc.Database.TransactionManager.StartTransaction

                ' This is the Civil 3D survey project object
                oAeccSurveyDoc = oAeccSurveyApp.ActiveDocument

                ' With no current project nothing is saved or closed, even when Save is True.
                If Not oAeccSurveyDoc.CurrentProject Is Nothing Then
                    If Save = True Then
                        ' The save runs only when Save is True and always before the close.
                        oAeccSurveyDoc.Save()
                    End If

                    oAeccSurveyDoc.CurrentProject.Close
                    System.Windows.Forms.Application.DoEvents()
                End If
                trx.Dispose()

            End Using
            Finally
                LockObject.Dispose()
            End Try
            System.Windows.Forms.Application.DoEvents()
        End Sub

        ''' <summary>
        ''' Returns True only when the ProgIDs for the running release are known and both Civil 3D
        ''' application objects load; on False a message has already been shown to the user.
        ''' </summary>
        Public Function LoadCOMObjects() As Boolean

            LoadCOMObjects = False
            ' Get AutoCAD version information from registry

            Dim sAutoCAD_Key, sAutoCAD_App_Code, sCivil3D_AeccApplication, sCivil3D_AeccSurveyApplication As String

            ' The per-user registry product root key identifies the running release; the chain
            ' below matches it by substring, and the first match wins.
            sAutoCAD_Key = HostApplicationServices.Current.UserRegistryProductRootKey
            ' Each table row holds the key fragment to match, an AutoCAD application ProgID, the
            ' Land application ProgID and the Survey application ProgID; the array literal
            ' replaces this four-slot array.
            Dim CivilVersions(3) As String
            Dim Caption As String

            If sAutoCAD_Key.Contains("R23.0\ACAD-2000") = True Then 'Oct 2017 R23
                CivilVersions = {"R23.0\ACAD-2000", "AutoCAD.Application.23", "AeccXUiLand.AeccApplication.13.0", "AeccXUiSurvey.AeccSurveyApplication.13.0"}
            ElseIf sAutoCAD_Key.Contains("R23.1\ACAD-3000") = True Then 'May 2018 R23.1 
                CivilVersions = {"R23.1\ACAD-3000", "AutoCAD.Application.23.1", "AeccXUiLand.AeccApplication.13.2", "AeccXUiSurvey.AeccSurveyApplication.13.2"}
            ElseIf sAutoCAD_Key.Contains("R24.0\ACAD-4100") = True Then 'Oct 2018 R24
                CivilVersions = {"R24.0\ACAD-4100", "AutoCAD.Application.24", "AeccXUiLand.AeccApplication.13.3", "AeccXUiSurvey.AeccSurveyApplication.13.3"}
            ElseIf sAutoCAD_Key.Contains("R24.1\ACAD-5100") = True Then 'May 2019 R24.1
                CivilVersions = {"R24.1\ACAD-5100", "AutoCAD.Application.24.1", "AeccXUiLand.AeccApplication.13.4", "AeccXUiSurvey.AeccSurveyApplication.13.4"}
            ElseIf sAutoCAD_Key.Contains("R24.2\ACAD-6100") = True Then 'Oct 2019 R24.2
                CivilVersions = {"R24.2\ACAD-6100", "AutoCAD.Application.24.2", "AeccXUiLand.AeccApplication.13.5", "AeccXUiSurvey.AeccSurveyApplication.13.5"}
            ElseIf sAutoCAD_Key.Contains("R24.3\ACAD-7100") = True Then 'Apr 2020 R24.3
                CivilVersions = {"R24.3\ACAD-7100", "AutoCAD.Application.24.3", "AeccXUiLand.AeccApplication.13.6", "AeccXUiSurvey.AeccSurveyApplication.13.6"}
            Else
                ' An unknown key stops here with False, before any COM object is requested.
                Caption = "Unsupported version of Civil 3D" & Environment.NewLine & Environment.NewLine &
          "Registry key:" & Environment.NewLine & sAutoCAD_Key

                MessageBox.Show(Caption)
                Exit Function
            End If
            ' The AutoCAD ProgID is kept, but the application object is taken from the host below
            ' instead.
            sAutoCAD_App_Code = CivilVersions(1)
            sCivil3D_AeccApplication = CivilVersions(2)
            sCivil3D_AeccSurveyApplication = CivilVersions(3)
            Try
                ' Initialize the Civil 3D object model.
                oAcadApp = acApp.AcadApplication
                ' GetInterfaceObject loads the Civil 3D automation server by ProgID inside the
                ' running AutoCAD; a ProgID that does not load raises an exception that is caught
                ' below.
                oAeccLandApp = oAcadApp.GetInterfaceObject(sCivil3D_AeccApplication)
                oAeccSurveyApp = oAcadApp.GetInterfaceObject(sCivil3D_AeccSurveyApplication)
                oAcadDoc = oAcadApp.ActiveDocument
            Catch
                MsgBox("Unable to load AutoCAD or Civil 3D Application Interface Objects", MsgBoxStyle.Critical,
                       "Connecting to Civil 3D")
                Exit Function
            End Try
            LoadCOMObjects = True

        End Function

        ''' <summary>
        ''' Only the survey and AutoCAD application references are cleared; the Land application and
        ''' document fields keep their objects, and the survey methods need LoadCOMObjects again
        ''' afterward.
        ''' </summary>
        Public Sub UnLoadCOMObjects(ByVal CloseDatabase As Boolean)
            ' Close survey database
            If CloseDatabase = True Then
                ' Closes the current project without saving it.
                CloseSurveyDatabase(False)
            End If

            oAeccSurveyApp = Nothing
            oAcadApp = Nothing
        End Sub
    End Class
End Namespace
