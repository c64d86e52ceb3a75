' Shared helpers for a Civil 3D add-in: message boxes titled with the product name, shortcuts from
' the active AutoCAD document to its editor, database and transaction manager, XData read and
' write, draw-order changes for section views, and creation of a single cached section surface
' editor. GetSectionSurfaceEditor is the main path. It reuses or builds the editor, calls
' DefineCOMVersions to pick COM ProgIDs from the user registry root key, and then gets the Civil
' 3D land application through AutoCAD's COM GetInterfaceObject. The fields g_editor and the three
' ProgID strings are state shared by these calls, so DefineCOMVersions must succeed before
' m_sAeccLdAppProgId is read.
Imports System.Runtime.InteropServices
Imports Exception = System.Exception
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput


Public Module Main

    Public ReadOnly Property FriendlyAppName As String
        Get
            Return m_name
        End Get
    End Property
    ''' <summary>
    ''' Read once when the module initialises, from the assembly's product name; it becomes the
    ''' caption of every message box shown through ShowMessage.
    ''' </summary>
    Private m_name As String = My.Application.Info.ProductName

    ''' <summary>
    ''' Counts running processes named acad. Zero or one passes, so AutoCAD does not have to be
    ''' running for the check to succeed; two or more show an error and return False.
    ''' </summary>
    Public Function CanContinueWithOneAutoCADRunning() As Boolean
        Dim procs() As Process = Process.GetProcessesByName("acad")
        If procs.Length > 1 Then
            ShowMessageOkError("Multiple copies of AutoCAD or Civil 3D are currently running." &
                vbLf & vbLf & "Please close all AutoCAD and Civil 3D windows, start a single copy of Civil 3D and then restart this macro.")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Despite the Stop in its name, it shows the same OK button and Error icon as
    ''' ShowMessageOkError without an owner.
    ''' </summary>
    Public Sub ShowMessageOkStop(ByRef message As String)
        ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' With an owner, the box is modal to that form; without one, MessageBox uses the active window
    ''' as its parent.
    ''' </summary>
    Public Sub ShowMessageOkError(ByRef message As String, Optional ByRef owner As Form = Nothing)
        If owner Is Nothing Then
            ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ShowMessage(owner, message, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    ''' <summary>
    ''' Returns the button pressed, OK or Cancel; closing the box with Escape also returns Cancel.
    ''' </summary>
    Public Function ShowMessageOkCancelQuestion(ByRef message As String, Optional ByRef owner As Form = Nothing) As DialogResult
        If owner Is Nothing Then
            Return ShowMessage(message, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        Else
            Return ShowMessage(owner, message, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        End If
    End Function
    Private Function ShowMessage(ByRef owner As Form, ByRef message As String, ByRef Buttons As MessageBoxButtons, ByRef Icon As MessageBoxIcon) As Windows.Forms.DialogResult
        Return MessageBox.Show(owner, message, FriendlyAppName, Buttons, Icon)
    End Function
    Private Function ShowMessage(ByRef message As String, ByRef Buttons As MessageBoxButtons, ByRef Icon As MessageBoxIcon) As Windows.Forms.DialogResult
        Return MessageBox.Show(message, FriendlyAppName, Buttons, Icon)
    End Function

    ''' <summary>
    ''' Attaches through COM to an AutoCAD that is already running, not through the managed API;
    ''' GetObject with no path fails when no instance is running.
    ''' </summary>
    Public ReadOnly Property Document() As AcadDocument
        Get
            Return CType(GetObject(, "Autocad.Application"), AcadApplication).ActiveDocument
        End Get
    End Property
    ''' <summary>
    ''' ActiveDocument, DocumentEditor, DocumentDatabase and DocumentTransactionManager each build
    ''' on this property in a chain, so they need a document manager and an active document to
    ''' exist.
    ''' </summary>
    Public ReadOnly Property DocumentManager() As DocumentCollection
        Get
            If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager IsNot Nothing Then
                Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
            End If

            Return Nothing
        End Get
    End Property
    Public ReadOnly Property ActiveDocument() As Autodesk.AutoCAD.ApplicationServices.Document
        Get
            Return DocumentManager.MdiActiveDocument
        End Get
    End Property
    Public ReadOnly Property DocumentEditor() As Autodesk.AutoCAD.EditorInput.Editor
        Get
            Return ActiveDocument.Editor
        End Get
    End Property
    Public ReadOnly Property DocumentDatabase() As Database
        Get
            Return ActiveDocument.Database
        End Get
    End Property
    Public ReadOnly Property DocumentTransactionManager() As Autodesk.AutoCAD.DatabaseServices.TransactionManager
        Get
            Return DocumentDatabase.TransactionManager
        End Get
    End Property
    ''' <summary>
    ''' Returns the HRESULT of a COMException, or 0 for any other exception type, so a result of 0
    ''' also covers exceptions that are not COM errors.
    ''' </summary>
    Public Function GetComExceptionErrorCode(ByVal ex As Exception) As Integer
        Dim errorCode As Integer = 0
        If TypeOf ex Is COMException Then
            Dim comEx As COMException = DirectCast(ex, COMException)
            errorCode = comEx.ErrorCode
        End If

        Return errorCode
    End Function
    ''' <summary>
    ''' ProgIDs chosen by DefineCOMVersions; they stay Nothing until it succeeds for the running
    ''' product.
    ''' </summary>
    Private m_sAcadProdID As String
    Private m_sAeccLdAppProgId As String
    Private m_sAeccSvAppProgId As String
    ''' <summary>
    ''' Matches the user registry product root key against six known release fragments and stores
    ''' the AutoCAD ProgID and the Civil 3D land and survey ProgIDs from the matching row; element 0
    ''' of each row is the fragment itself. An unmatched key is shown in a stop message, and the
    ''' function returns False with the fields left as they were.
    ''' </summary>
    Private Function DefineCOMVersions() As Boolean
        Dim regKey = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey
        Dim arr(3) As String
        Dim defined = False

        ' The checks run top to bottom, and the first fragment the key contains wins.
        If regKey.Contains("R23.0\ACAD-2000") Then
            arr = {"R23.0\ACAD-2000", "AutoCAD.Application.23", "AeccXUiLand.AeccApplication.13.0", "AeccXUiSurvey.AeccSurveyApplication.13.0"}
        ElseIf regKey.Contains("R23.1\ACAD-3000") Then
            arr = {"R23.1\ACAD-3000", "AutoCAD.Application.23.1", "AeccXUiLand.AeccApplication.13.2", "AeccXUiSurvey.AeccSurveyApplication.13.2"}
        ElseIf regKey.Contains("R24.0\ACAD-4100") Then
            arr = {"R24.0\ACAD-4100", "AutoCAD.Application.24", "AeccXUiLand.AeccApplication.13.3", "AeccXUiSurvey.AeccSurveyApplication.13.3"}
        ElseIf regKey.Contains("R24.1\ACAD-5100") Then
            arr = {"R24.1\ACAD-5100", "AutoCAD.Application.24.1", "AeccXUiLand.AeccApplication.13.4", "AeccXUiSurvey.AeccSurveyApplication.13.4"}
        ElseIf regKey.Contains("R24.2\ACAD-6100") Then
            arr = {"R24.2\ACAD-6100", "AutoCAD.Application.24.2", "AeccXUiLand.AeccApplication.13.5", "AeccXUiSurvey.AeccSurveyApplication.13.5"}
        ElseIf regKey.Contains("R24.3\ACAD-7100") Then
            arr = {"R24.3\ACAD-7100", "AutoCAD.Application.24.3", "AeccXUiLand.AeccApplication.13.6", "AeccXUiSurvey.AeccSurveyApplication.13.6"}
        Else
            ShowMessageOkStop("Unsupported version of Civil 3D" & Environment.NewLine & Environment.NewLine & "Registry key:" & Environment.NewLine & regKey)
            Return defined
        End If

        m_sAcadProdID = arr(1)
        m_sAeccLdAppProgId = arr(2)
        m_sAeccSvAppProgId = arr(3)
        Return True
    End Function
    Public Enum SSE_Operation
        Detect
        Edit
        Trim
        Extend
        Copy
        Merge
        Repair
    End Enum
    ''' <summary>
    ''' The one editor instance shared across commands, kept so that a second launch reuses the open
    ''' form instead of building another.
    ''' </summary>
    Private g_editor As Editor = Nothing
    ''' <summary>
    ''' Returns the cached editor when its form is still open on the same drawing; otherwise builds
    ''' a new one. On any failure it shows a message and returns Nothing. For MakeSectionSurfaces an
    ''' open editor counts as an error, and for LaunchSectionSurfaceEditor a new editor is kept only
    ''' if section-based surfaces and sampled sources exist.
    ''' </summary>
    Public Function GetSectionSurfaceEditor(ByVal id As TalveRia.CommandId) As Editor
        GetSectionSurfaceEditor = Nothing
        Try
            Dim adocument As Autodesk.AutoCAD.ApplicationServices.Document = ActiveDocument
            If adocument Is Nothing Then
                Throw New Exception("No drawing is currently opened.")
            End If
            ' The COM document is fetched so it can be compared by reference with the document the
            ' cached editor was built for, and so its Application can serve GetInterfaceObject.
            Dim acaddocument = CType(GetObject(, "Autocad.Application"), AcadApplication).ActiveDocument

            If Not g_editor Is Nothing Then
                ' A cached editor whose document has closed, or whose form is disposed or hidden,
                ' is dropped so that a fresh one is built below.
                If g_editor.DocumentClosedEventHandled OrElse g_editor.EditForm.IsDisposed OrElse Not g_editor.EditForm.Visible Then
                    g_editor = Nothing
                Else
                    ' Reuse is refused when making section surfaces, or when the active drawing is
                    ' not the editor's, by throwing into the Catch so the user sees the message.
                    If id = CommandId.MakeSectionSurfaces OrElse Not Object.ReferenceEquals(acaddocument, g_editor.Document) Then
                        Throw New Exception("Please close the Section Surface Editor.")
                    End If
                    GetSectionSurfaceEditor = g_editor
                End If
            End If
            ' Also reached after a stale editor was dropped above.
            If g_editor Is Nothing Then
                If DefineCOMVersions() Then
                    ' GetInterfaceObject loads the Civil 3D land COM application that matches the
                    ' running release; the TypeOf check rejects an object of any other interface.
                    Dim app As Object = acaddocument.Application.GetInterfaceObject(m_sAeccLdAppProgId)
                    Dim oAeccLdApp As Autodesk.AECC.Interop.UiLand.AeccApplication = Nothing
                    If TypeOf app Is Autodesk.AECC.Interop.UiLand.AeccApplication Then
                        oAeccLdApp = CType(app, Autodesk.AECC.Interop.UiLand.AeccApplication)
                        GetSectionSurfaceEditor = New Editor(oAeccLdApp, adocument)
                        ' The surface checks run only on launch. If either fails, the throw skips
                        ' the assignment to g_editor, so the new editor is not cached.
                        If id = CommandId.LaunchSectionSurfaceEditor Then
                            If Not GetSectionSurfaceEditor.CheckSectionBasedSurfaces() Then
                                Throw New Exception("No section based surface available in the current drawing. Please use the Make Section Surfaces command to create section based surfaces.")
                            End If
                            If Not GetSectionSurfaceEditor.CheckSampledSources() Then
                                Throw New Exception("No section based surface available in the sampled source list. Please add section based surfaces to the sampled source list.")
                            End If
                        End If
                    Else
                        Throw New Exception("Unable to create: " & m_sAeccLdAppProgId)
                    End If
                Else
                    Throw New Exception("Unable to create: " & m_sAeccLdAppProgId)
                End If
                ' The new editor is cached only after every check has passed.
                g_editor = GetSectionSurfaceEditor
            End If

        Catch ex As Exception
            ' The message is lower-cased first, so the three words match in any case and the
            ' connection hint is shown.
            Dim lowerMessage As String = ex.Message.ToLowerInvariant()
            ' Matches messages such as the runtime's Cannot create ActiveX component error, raised
            ' when GetObject finds no running AutoCAD.
            If lowerMessage.Contains("cannot") AndAlso lowerMessage.Contains("create") AndAlso lowerMessage.Contains("activex") Then
                ShowMessageOkError("Cannot connect to Civil 3D, close all copies of Civil 3D and AutoCAD and start a single Civil 3D.")
            Else
                ShowMessageOkError(ex.Message)
            End If

            ' A failure in the reuse path leaves g_editor set, so the form that is still open gets
            ' focus below even though Nothing is returned.
            GetSectionSurfaceEditor = Nothing
        End Try

        ' Brings an open editor form to the front after both success and failure.
        If Not g_editor Is Nothing AndAlso g_editor.EditForm.Visible Then
            g_editor.EditForm.Focus()
        End If
    End Function
    ''' <summary>
    ''' Sends quantity takeoff material section tables and then section views to the bottom of model
    ''' space's draw order. Because the second MoveToBottom runs last, section views end up beneath
    ''' the tables, and both sit behind all other content.
    ''' </summary>
    Public Sub SetSectionViewDisplayOrder()

        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        Dim docData As Database = Nothing
        Dim transaction As Transaction = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim blockTable As BlockTable = Nothing
        Dim modelSpace As BlockTableRecord = Nothing
        Dim entity As Entity = Nothing
        Dim plineObjCollection As New DBObjectCollection
        Dim plineLayerName As String = ""
        Dim drawOrderTable As DrawOrderTable = Nothing
        Dim entityIDCollection As New ObjectIdCollection
        Dim tableIDCollection As New ObjectIdCollection
        Try
            ' Locking the document allows its database to be written even when this is called
            ' outside a command; the Using block releases the lock.
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            docLock = doc.LockDocument()

            Using (docLock)
                docData = doc.Database
                    transaction = docData.TransactionManager.StartTransaction()
                    Using (transaction)
                        blockTable = CType(transaction.GetObject(docData.BlockTableId, OpenMode.ForWrite), BlockTable)
                        modelSpace = CType(transaction.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

                        For Each objId As ObjectId In modelSpace
                            entity = CType(objId.GetObject(OpenMode.ForRead), Entity)

                            Dim pId As ObjectId = entity.ObjectId
                            ' Objects are recognised by the DXF class name read from the ObjectId,
                            ' so no Civil 3D managed types are needed.
                            Dim cname As String = pId.ObjectClass.DxfName
                            Select Case cname
                                Case "AECC_QUANTITY_TAKEOFF_MATERIAL_SECTION"
                                    tableIDCollection.Add(objId)
                                Case "AECC_GRAPH_SECTION_VIEW"
                                    entityIDCollection.Add(objId)
                            End Select

                        Next

                        drawOrderTable = CType(transaction.GetObject(modelSpace.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
                        ' MoveToBottom is skipped for an empty collection, so a drawing with no
                        ' matching objects commits with no changes.
                        If tableIDCollection.Count > 0 Then
                            drawOrderTable.MoveToBottom(tableIDCollection)
                        End If
                        If entityIDCollection.Count > 0 Then
                            drawOrderTable.MoveToBottom(entityIDCollection)
                        End If

                        ' If an exception skips Commit, disposing the transaction rolls it back,
                        ' and the empty Catch ends the routine without a message.
                        transaction.Commit()
                    End Using

            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Convenience overload: writes the string under the application name on the active document's
    ''' database, in its own transaction, and commits it.
    ''' </summary>
    Public Sub AttachXDataToEntity(ByRef xData_AppName As String, ByRef xData_Value As String, ByRef entityObjectId As ObjectId)
        Dim docDatabase As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using transaction As Transaction = docDatabase.TransactionManager.StartTransaction()
            AttachXDataToEntity(docDatabase, transaction, xData_AppName, xData_Value, entityObjectId)
            transaction.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' The caller owns the transaction and must commit it for the XData to persist. XData can only
    ''' be stored under a name present in the RegAppTable, so the name is registered first; the
    ''' table is opened for read and upgraded to write only when a record must be added.
    ''' </summary>
    Public Sub AttachXDataToEntity(ByRef objDatabase As Database, ByRef objTrans As Transaction, ByRef xData_AppName As String, ByRef xData_Value As String, ByRef entityObjectId As ObjectId)
        Dim regAppTable As RegAppTable = CType(objTrans.GetObject(objDatabase.RegAppTableId, OpenMode.ForRead), RegAppTable)
        If Not regAppTable.Has(xData_AppName) Then
            Dim regAppTableRecord As New RegAppTableRecord()
            regAppTableRecord.Name = xData_AppName
            regAppTable.UpgradeOpen()
            regAppTable.Add(regAppTableRecord)
            objTrans.AddNewlyCreatedDBObject(regAppTableRecord, True)
        End If
        Using resBuff As New ResultBuffer()
            ' Add an application name
            resBuff.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, xData_AppName))
            ' Value
            resBuff.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, xData_Value))

            ' Assigning XData replaces whatever the entity held under this application name with
            ' the two values built above.
            Dim selEntity As Entity = CType(objTrans.GetObject(entityObjectId, OpenMode.ForWrite), Entity)
            selEntity.XData = resBuff
        End Using

    End Sub

    ''' <summary>
    ''' Nothing is changed, so the temporary transaction is disposed without a Commit.
    ''' </summary>
    Public Function ReadEntityXData(ByRef xData_AppName As String, ByRef entityObjectId As ObjectId) As String
        Dim docDatabase As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Using transaction As Transaction = docDatabase.TransactionManager.StartTransaction()
            Return ReadEntityXData(docDatabase, transaction, xData_AppName, entityObjectId)
        End Using
    End Function
    ''' <summary>
    ''' Returns the first typed value of the entity's XData for the application, as its numeric type
    ''' code, a colon and the value text. Returns an empty string when the entity has no XData for
    ''' that name or when reading it throws. The entity is opened before the Try, so an invalid
    ''' ObjectId raises to the caller.
    ''' </summary>
    Public Function ReadEntityXData(ByRef objDatabase As Database, ByRef objTrans As Transaction, ByRef xData_AppName As String, ByRef entityObjectId As ObjectId) As String
        Dim selectedEntity As Entity = CType(objTrans.GetObject(entityObjectId, OpenMode.ForRead), Entity)
        Try
            Dim resBuff As ResultBuffer = selectedEntity.GetXDataForApplication(xData_AppName)

            If (Not resBuff Is Nothing) Then
                For Each tv As TypedValue In resBuff
                    Return (tv.TypeCode.ToString() + ":" + tv.Value.ToString())
                Next
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function
End Module
