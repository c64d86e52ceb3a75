' Gives shared access to the active AutoCAD document and its editor, database and transaction
' manager, and turns COM exceptions into their error codes. It also reorders the model space draw
' order so that section views and material sections sit beneath other objects. The document
' properties chain from DocumentManager, so each one needs an open active document.
' SetSectionViewDisplayOrder locks the document, reads model space inside one transaction, sorts
' object ids by DXF class name and updates the draw order table before committing.
Imports System.Runtime.InteropServices
Imports AcSectionSurfaceEditor.Utility

Imports Acad = Autodesk.AutoCAD.ApplicationServices
Imports AcCom = Autodesk.AutoCAD.Interop.Common
Imports DB = Autodesk.AutoCAD.DatabaseServices
Imports [Event] = Autodesk.AutoCAD.ApplicationServices.Application

Public Module Main

    ' == Constants ===========================================================================
    Private Const SSE_CIVIL_3D_2019 As String = "AeccXUiLand.AeccApplication.13.0"
    Private Const SSE_CIVIL_3D_2020 As String = "AeccXUiLand.AeccApplication.13.2"
    Private Const SSE_CIVIL_3D_2021 As String = "AeccXUiLand.AeccApplication.13.3"
    Private Const SSE_CIVIL_3D_2022 As String = "AeccXUiLand.AeccApplication.13.4"
    Private Const SSE_CIVIL_3D_2023 As String = "AeccXUiLand.AeccApplication.13.5"
    Private Const SSE_CIVIL_3D_2024 As String = "AeccXUiLand.AeccApplication.13.6"
    Private Const ACAD_PROG_ID_2019 As String = "AutoCAD.Application.23"
    Private Const ACAD_PROG_ID_2020 As String = "AutoCAD.Application.23.1"
    Private Const ACAD_PROG_ID_2021 As String = "AutoCAD.Application.24"
    Private Const ACAD_PROG_ID_2022 As String = "AutoCAD.Application.24.1"
    Private Const ACAD_PROG_ID_2023 As String = "AutoCAD.Application.24.2"
    Private Const ACAD_PROG_ID_2024 As String = "AutoCAD.Application.24.3"
    Private Const SSE_APP_ID = SSE_CIVIL_3D_2022
    Private Const ACAD_PROG_ID = ACAD_PROG_ID_2022

    ' == Variables ===========================================================================
    Private g_editor As Editor = Nothing

    ' == Enums ===========================================================================
    Public Enum SSE_Operation
        Detect = 0
        Edit = 1
        Trim = 2
        Extend = 3
        Copy = 4
        Merge = 5
    End Enum

    Public ReadOnly Property DocumentManager() As Acad.DocumentCollection
        Get
            ' Returns Nothing when no document manager exists; the properties below dereference
            ' the result without a check.
            If Acad.Core.Application.DocumentManager IsNot Nothing Then
                Return Acad.Core.Application.DocumentManager
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ActiveDocument() As Acad.Document
        Get
            ' Like the properties after it, this assumes a document manager and an active document
            ' exist; none of them checks for Nothing.
            Return DocumentManager.MdiActiveDocument
        End Get
    End Property

    Public ReadOnly Property DocumentEditor() As Autodesk.AutoCAD.EditorInput.Editor
        Get
            Return ActiveDocument.Editor
        End Get
    End Property

    Public ReadOnly Property DocumentDatabase() As DB.Database
        Get
            Return ActiveDocument.Database
        End Get
    End Property

    Public ReadOnly Property DocumentTransactionManager() As DB.TransactionManager
        Get
            Return DocumentDatabase.TransactionManager
        End Get
    End Property

    ''' <summary>
    ''' Non-COM exceptions yield 0, so 0 means the exception carried no COM error code.
    ''' </summary>
    Public Function GetComExceptionErrorCode(ByVal ex As Exception) As Integer
        Dim errorCode As Integer = 0
        If TypeOf (ex) Is COMException Then
            Dim comEx As COMException = CType(ex, COMException)
            errorCode = comEx.ErrorCode
        End If
        Return errorCode
    End Function

    ''' <summary>
    ''' Pushes section views, then material sections, to the bottom of the model space draw order.
    ''' Material sections end up under the section views, and both end up under everything else.
    ''' </summary>
    Public Sub SetSectionViewDisplayOrder()
        Dim acadDoc As Acad.Document = Nothing
        Dim acadDB As DB.Database = Nothing
        Dim acadDocLock As Acad.DocumentLock = Nothing
        Dim acadTransaction As DB.Transaction = Nothing
        Dim objReg As DB.Entity = Nothing

        Dim acadBlockTable As DB.BlockTable = Nothing
        Dim ModelSpace As DB.BlockTableRecord = Nothing

        Dim objs As DB.DBObjectCollection = New DB.DBObjectCollection()
        Dim sBlockName As String = ""
        Dim pDrawOrderTable As DB.DrawOrderTable = Nothing

        Dim ObjectIDs As DB.ObjectIdCollection = New DB.ObjectIdCollection()
        Dim materialSectionIds As DB.ObjectIdCollection = New DB.ObjectIdCollection()

        Try
            acadDoc = Acad.Core.Application.DocumentManager.MdiActiveDocument
            ' The lock is needed to change the database from outside a document command context;
            ' the Using block releases it even if a later step throws.
            acadDocLock = acadDoc.LockDocument()
            Using acadDocLock
                acadDB = acadDoc.Database
                    acadTransaction = acadDB.TransactionManager.StartTransaction()
                    Using acadTransaction
                        acadBlockTable = acadTransaction.GetObject(acadDB.BlockTableId, DB.OpenMode.ForWrite)
                        ModelSpace = acadTransaction.GetObject(acadBlockTable(DB.BlockTableRecord.ModelSpace), DB.OpenMode.ForRead)

                        ' Each model space entity is opened read-only only to reach its id; the
                        ' DXF class name decides which list it joins, and every other class is
                        ' left alone.
                        For Each acDbObject As DB.ObjectId In ModelSpace
                            '-----------------------------------------------------------------------------
                            objReg = acDbObject.GetObject(DB.OpenMode.ForRead)
                            ' Get ID of the object
                            Dim blkDefId As DB.ObjectId = objReg.ObjectId
                            ' Get the object class name
                            Dim sObjName = blkDefId.ObjectClass.DxfName
                            Select Case sObjName
                                Case "AECC_QUANTITY_TAKEOFF_MATERIAL_SECTION"
                                    materialSectionIds.Add(acDbObject)
                                Case "AECC_GRAPH_SECTION_VIEW"
                                    ObjectIDs.Add(acDbObject)
                            End Select
                            '-----------------------------------------------------------------------------
                        Next


                        ' The draw order table must be opened for write before MoveToBottom can
                        ' change it.
                        pDrawOrderTable = acadTransaction.GetObject(ModelSpace.DrawOrderTableId, DB.OpenMode.ForWrite)
                        If ObjectIDs.Count > 0 Then
                            ' MoveToBottom places the given objects beneath all others in model
                            ' space.
                            pDrawOrderTable.MoveToBottom(ObjectIDs)
                        End If
                        If materialSectionIds.Count > 0 Then
                            ' Running second puts material sections beneath the section views just
                            ' moved; swapping the two calls would reverse their stacking.
                            pDrawOrderTable.MoveToBottom(materialSectionIds)
                        End If
                        ' Without Commit, disposing the transaction aborts it and the draw order
                        ' change is lost.
                        acadTransaction.Commit()
                    End Using
            End Using
        Catch ex As Exception

        End Try

    End Sub

End Module
