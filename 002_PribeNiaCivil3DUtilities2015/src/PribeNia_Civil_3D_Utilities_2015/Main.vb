' Adds a set of AutoCAD and Civil 3D commands and LISP functions to the host, loaded as one
' extension application. Several commands only open dialogs, and two of those sit behind shared
' counters that stop a second copy from opening. The other commands edit the active drawing's
' label styles, point styles, blocks and settings inside transactions, or rewrite XML files picked
' through file dialogs and write their results beside them. The point-style command scans the
' styles first, then passes the collected block names to MakeNewBlocksForPointStyles within the
' same transaction, and commits only when that helper returns True. Last-used file names and the
' leader scale are kept between sessions with GetSetting and SaveSetting.
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports System.Data.OleDb
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.DatabaseServices.Shared

Imports Autodesk.Aec.ApplicationServices
Imports Autodesk.Aec.DatabaseServices

Namespace PribeNia_Civil_3D_Utilities_2015
''' <summary>
''' Implementing IExtensionApplication makes AutoCAD call Initialize when the assembly loads and
''' Terminate when it unloads. The CommandMethod and LispFunction attributes on the methods below
''' register the commands and LISP functions.
''' </summary>
Public Class Main
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Writes the assembly name to the command line of the active drawing. When no drawing is open
    ''' at load time, nothing is written.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If doc Is Nothing Then Exit Sub
        Dim ed As Editor = doc.Editor
        ed.WriteMessage("Initializing - " & My.Application.Info.AssemblyName)
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub

    ''' <summary>
    ''' Shared across every drawing in the session. Once it is above zero, BCROTATEPOINTS returns at
    ''' once, so at most one RotatePoints dialog is opened by this command until something sets the
    ''' counter back to zero.
    ''' </summary>
    Public Shared PR_Dlg_Count As Integer = 0
    <CommandMethod("BCROTATEPOINTS")> Public Sub Civil3D_RotatePoints()
        If PR_Dlg_Count > 0 Then Exit Sub
        Dim Dlg As New RotatePoints
        ' The counter is raised before the modeless dialog is shown. Because ShowModelessDialog
        ' returns right away, the counter is what stops a repeated command from opening a second
        ' dialog.
        PR_Dlg_Count += 1
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(Dlg)
    End Sub

    ''' <summary>
    ''' Works like PR_Dlg_Count, but guards the CorridorEdit dialog opened by BCCORRIDOREDIT.
    ''' </summary>
    Public Shared CE_Dlg_Count As Integer = 0
    <CommandMethod("BCCORRIDOREDIT")> Public Sub Civil3D_CorridorEdit()
        If CE_Dlg_Count > 0 Then Exit Sub
        Dim Dlg As New CorridorEdit
        CE_Dlg_Count += 1
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(Dlg)
    End Sub

    ''' <summary>
    ''' Has no counter, so each run of the command opens another SetFigureDesc dialog.
    ''' </summary>
    <CommandMethod("BCSETFIGUREDESC")> Public Sub Civil3D_SetFigureDesc()
        Dim Dlg As New SetFigureDesc
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(Dlg)
    End Sub

    ''' <summary>
    ''' Has no counter, so each run opens another ListSLGroups dialog.
    ''' </summary>
    <CommandMethod("BCLISTSLGROUPS")> Public Sub Civil3D_ListSLGroups()
        Dim Dlg As New ListSLGroups
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(Dlg)
    End Sub

    '******************************************************************************
    '* Following are obsolete macros only
    '*                                                                            *
    '******************************************************************************

    <CommandMethod("BCSAVEPOINTROTATION")> Public Sub Civil3D_PointRotation()
        ' Only shows a message; it makes no change to the drawing or to any file.
        MsgBox("This macro is replaced by the LBLIMPEXP command")
    End Sub

    ''' <summary>
    ''' Sorts the Record elements of the survey figure prefix XML file by kName and renumbers their
    ''' kId values from 1. Records are sorted by swapping the text of their fields between
    ''' neighbouring records, so the Record nodes never move. The result goes to a new file beside
    ''' the source, and the source is left unchanged.
    ''' </summary>
    <CommandMethod("BCRENUMBERFIGUREPREFIXDATABASE")> Public Sub Civil3D_RenumberFPDB()
        Dim FPDB As New XmlDocument
        Dim FLst As XmlNodeList
        Dim FNode As XmlNode
        Dim NextFNode As XmlNode
        Dim FileInfo As IO.FileInfo
        Dim I As Integer
        Dim J As Integer
        Dim Flag As Boolean
        Dim FieldNames() As String
        Dim Holder As String

        ' These are the eight child elements whose text moves together during the sort. Each
        ' Record must have all eight, because Item returns Nothing for a missing child and reading
        ' InnerText from it then throws.
        ReDim FieldNames(7)
        FieldNames(0) = "kId"
        FieldNames(1) = "kRevision"
        FieldNames(2) = "kName"
        FieldNames(3) = "kBreakline"
        FieldNames(4) = "kLotLine"
        FieldNames(5) = "kLayer"
        FieldNames(6) = "kStyle"
        FieldNames(7) = "kSite"

        ' The source path below is built from CommonCode.EngToolsPath, so the command stops here
        ' when InitDLL reports False.
        If CommonCode.InitDLL() = False Then
            MsgBox("Unable to find GALDALIA FenteVex Civil 3D files", MsgBoxStyle.Information, "Operation Cancelled")
            Exit Sub
        End If

        FileInfo = New IO.FileInfo(IO.Path.Combine(CommonCode.EngToolsPath.FullName, "Source\Survey\GALDALIA FenteVex Survey.fdb_xdef"))
        If FileInfo.Exists = False Then
            MsgBox("Unable to find Source\Survey\GALDALIA FenteVex Survey.fdb_xdef", MsgBoxStyle.Information, "Operation Cancelled")
            Exit Sub
        End If


        FPDB.Load(FileInfo.FullName)
        ' The XPath "//Record" matches Record elements at any depth. Since the sort only swaps
        ' text, the list keeps document order throughout.
        FLst = FPDB.SelectNodes("//Record")

        'do a bubble sort ... to sort records by kName
        Flag = False
        ' Bubble sort: passes repeat until one pass makes no swap. For example, kName values B, A,
        ' C are swapped to A, B, C on the first pass, and the second pass swaps nothing, which
        ' ends the loop.
        While Flag = False
            I = 0
            Flag = True
            While I < FLst.Count - 1
                FNode = FLst.Item(I)
                NextFNode = FLst.Item(I + 1)
                ' The names are compared with the VB string < operator, so the ordering follows
                ' the project's Option Compare setting.
                If NextFNode.Item("kName").InnerText < FNode.Item("kName").InnerText Then
                    ' All eight fields are swapped together so that each record's data stays
                    ' together while only its position changes.
                    For J = 0 To 7
                        Holder = FNode.Item(FieldNames(J)).InnerText
                        FNode.Item(FieldNames(J)).InnerText = NextFNode.Item(FieldNames(J)).InnerText
                        NextFNode.Item(FieldNames(J)).InnerText = Holder
                    Next
                    Flag = False
                End If
                I += 1
            End While
        End While

        'Renumber the records
        FLst = FPDB.SelectNodes("//kId")
        ' kId values are set to 1, 2, 3 and so on in document order, which after the sort is kName
        ' order. This relies on each Record holding exactly one kId.
        For I = 1 To FLst.Count
            FLst.Item(I - 1).InnerText = I.ToString("0")
        Next

        ' Replacing ".fdb" inserts ".new" into the name. For example, "Survey.fdb_xdef" is saved
        ' as "Survey.new.fdb_xdef".
        FPDB.Save(FileInfo.FullName.Replace(".fdb", ".new.fdb"))
        MsgBox("File has been updated: Source\Survey\GALDALIA FenteVex Survey.new.fdb_xdef", MsgBoxStyle.Information, "Operation Complete")
    End Sub

    ''' <summary>
    ''' UsePickSet lets the command see objects selected before it started. Those objects are used
    ''' after a confirmation. Otherwise the user is asked to pick survey figures, or to use the All
    ''' keyword. Each chosen object is then passed to UPDATESVFIGUREFROMDWG.
    ''' </summary>
    <CommandMethod("BCUPDATEFIGURESINSDB", CommandFlags.UsePickSet)> Public Sub Civil3D_BCUpdateFiguresInSDB()
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim filterlist(0) As TypedValue
        Dim SSet As SelectionSet = Nothing
        Dim SSPrompt As PromptSelectionResult
        Dim SSOpts As PromptSelectionOptions
        Dim SFilter As SelectionFilter
        Dim SS As SelectedObject
        Dim keywordslist As String

        ' SelectImplied returns the pickfirst set. Its status is OK only when something was
        ' already selected.
        SSPrompt = ed.SelectImplied()
        If SSPrompt.Status = PromptStatus.OK Then
            SSet = SSPrompt.Value
            ' A count of 1 gives an empty suffix ("1 figure"); any other count adds "s".
            Dim pluralSuffix = If(SSet.Count = 1, "", "s")

            If (MsgBox(SSet.Count.ToString("0") & " figure" & pluralSuffix & " are currently selected. Figure properties will be updated from the drawing back to the survey database." & vbLf & vbLf & "Please note that the correct survey database must be open for writing or a warning dialog will be displayed for each survey figure." & vbLf & vbLf & "Click OK to continue and another dialog will display when the operation is complete.", MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "Confirm") = MsgBoxResult.Cancel) Then
                Exit Sub
            End If
        Else
            If (MsgBox("Select one or more survey figures or use the 'All' option. Figure properties will be updated from the drawing back to the survey database." & vbLf & vbLf & "Please note that the correct survey database must be open for writing or a warning dialog will be displayed for each survey figure." & vbLf & vbLf & "Click OK to continue and another dialog will display when the operation is complete.", MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "Confirm") = MsgBoxResult.Cancel) Then
                Exit Sub
            End If
            ReDim filterlist(0)
            ' DXF group code 0 filters on entity type, so only AECC_SVFIGURE entities can be
            ' picked.
            filterlist.SetValue(New TypedValue(0, "AECC_SVFIGURE"), 0)

            SFilter = New SelectionFilter(filterlist)
            SSOpts = New PromptSelectionOptions()
            SSOpts.Keywords.Add("AF - All Figures")
            ' Setting the keyword as the default lets the user accept it by pressing Enter.
            ' GetDisplayString(True) builds the keyword text shown in the prompt.
            SSOpts.Keywords.Default = "AF - All Figures"
            keywordslist = SSOpts.Keywords.GetDisplayString(True)
            SSOpts.MessageForAdding = vbLf & "Select survey figures " & keywordslist & ": "
            SSOpts.MessageForRemoval = vbLf & "Remove figures from selection: "
            ' When the keyword is typed, onKeywordInput fills the selection in progress with every
            ' survey figure in the drawing.
            AddHandler SSOpts.KeywordInput, AddressOf onKeywordInput
            SSOpts.AllowDuplicates = False
            SSPrompt = ed.GetSelection(SSOpts, SFilter)

            ' A cancelled or empty selection ends the command without showing a message.
            If SSPrompt.Status <> PromptStatus.OK Then Return    'cancel subroutine

            SSet = SSPrompt.Value
        End If

        Try

            ' Editor.Command runs UPDATESVFIGUREFROMDWG for one object at a time. An exception
            ' stops the loop at that figure, and the figures already processed stay updated.
            For Each SS In SSet
                ed.Command("UPDATESVFIGUREFROMDWG", SS.ObjectId)
            Next

        Catch
            MsgBox("Error updating survey figures", MsgBoxStyle.Information, "Operation Cancelled")
            Exit Sub
        End Try

        MsgBox("Survey database has been updated", MsgBoxStyle.Information, "Operation Complete")
    End Sub

    ''' <summary>
    ''' Handles keyword input during the figure selection. Any input containing "AF" selects all
    ''' AECC_SVFIGURE entities in the drawing and adds their ids to the selection being built. When
    ''' none exist, nothing is added.
    ''' </summary>
    Public Shared Sub onKeywordInput(sender As Object, e As SelectionTextInputEventArgs)
        If (e.Input.Contains("AF")) Then
            Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim filterlist(0) As TypedValue
            filterlist.SetValue(New TypedValue(0, "AECC_SVFIGURE"), 0)

            Dim sfilter As SelectionFilter = New SelectionFilter(filterlist)
            Dim ssp As PromptSelectionResult = ed.SelectAll(sfilter)

            ' A SelectAll result that is Nothing or not OK leaves the selection unchanged.
            If ssp IsNot Nothing AndAlso ssp.Status = PromptStatus.OK Then
                Dim sset As SelectionSet = ssp.Value
                Dim ids() As ObjectId = sset.GetObjectIds()
                e.AddObjects(ids)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the Transform form as a modal dialog. When no drawing is active, the command does
    ''' nothing.
    ''' </summary>
    <CommandMethod("BCDWGSETTINGS")> Public Sub BC_SaveTransform()
        Dim ACADDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If ACADDoc Is Nothing Then Exit Sub

        Dim Form As New Transform
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Form)
    End Sub

    <LispFunction("GetAssemblies")> Public Function GetLoadedAssemblies(ByVal rb As ResultBuffer) As ResultBuffer
        Dim myAsm() As System.Reflection.Assembly = AppDomain.CurrentDomain.GetAssemblies()
        Dim rbReturn As ResultBuffer = New ResultBuffer
        Dim filename As String
        Dim assemblyname As String

        For Each Asm As System.Reflection.Assembly In myAsm
            filename = Asm.ManifestModule.Name
            assemblyname = Asm.FullName

            ' When the manifest module name reads "<Unknown>", the module scope name is used
            ' instead.
            If filename.ToUpper.Contains("<UNKNOWN>") Then filename = Asm.ManifestModule.ScopeName
            If assemblyname.Contains("Version=") Then
                assemblyname = assemblyname.Substring(assemblyname.IndexOf("Version=") + "Version=".Length)
                assemblyname = assemblyname.Remove(assemblyname.IndexOf(","c))
            Else
                assemblyname = ""
            End If

            ' Each assembly is written as ListBegin, two text values and DottedPair. The closing
            ' DottedPair makes each entry a dotted pair of filename and version in LISP.
            rbReturn.Add(New TypedValue(LispDataType.ListBegin))
            rbReturn.Add(New TypedValue(LispDataType.Text, filename))
            rbReturn.Add(New TypedValue(LispDataType.Text, assemblyname))
            rbReturn.Add(New TypedValue(LispDataType.DottedPair))


        Next

        Return rbReturn
    End Function

    ''' <summary>
    ''' LISP version of BCSETPIVCLEADERSCALE. It takes the first numeric argument as the scale,
    ''' writes it into the two grade angle expressions and regenerates the drawing. It returns True
    ''' on success. It returns False when an expression assignment fails or when no argument is a
    ''' number.
    ''' </summary>
    <LispFunction("VL_BCSETPIVCLEADERSCALE")>
    Public Function VL_SetVerticalScaleForPIVC(ByVal rbArgs As ResultBuffer) As Object

        Dim rb As ResultBuffer.Enumerator = rbArgs.GetEnumerator()
        Dim tv As TypedValue

        While rb.MoveNext()
            tv = rb.Current
            ' Double and Int32 arguments are both accepted, and CDbl converts either to the scale.
            ' Arguments of any other type are skipped.
            If tv.TypeCode = CInt(LispDataType.Double) OrElse
                tv.TypeCode = CInt(LispDataType.Int32) Then

                Dim doc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

                Dim exp1 As String = ""
                Dim exp2 As String = ""
                Dim exp3 As String = ""

                ' Trimming zeros first and then the dot removes trailing decimals. For example, 5
                ' formats as "5.000", becomes "5." and then "5"; 2.5 gives "2.5"; 10 gives
                ' "10.000", then "10.", then "10".
                Dim TrimChars1() As Char = {"0"c}
                Dim TrimChars2() As Char = {"."c}

                exp1 = doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade In to Angle (10:1)").ExpressionString
                ' expected grade in example: {Grade In}*0.100*(180/PI)
                exp2 = exp1.Substring(0, exp1.IndexOf("*") + 1)
                ' Worked example: "{Grade In}*0.100*(180/PI)" with scale 5 gives exp2 "{Grade
                ' In}*". exp3 is "0.100*(180/PI)", which IndexOfAny cuts at its '*' to
                ' "*(180/PI)". The result is "{Grade In}*5*(180/PI)".
                exp3 = exp1.Substring(exp1.IndexOf("*") + 1)
                exp3 = exp3.Substring(exp3.IndexOfAny({")"c, "*"c}))
                ' Rebuilds the expression from the text up to and including the first '*', then
                ' the scale, then the text from the first ')' or '*' after that '*'. Whatever lay
                ' between is dropped. A ')' or '*' must follow the first '*', or IndexOfAny
                ' returns -1 and Substring throws.
                exp1 = exp2 & CDbl(tv.Value).ToString("0.000").TrimEnd(TrimChars1).TrimEnd(TrimChars2) & exp3

                ' Only the assignment is inside Try. Reading the expression by name and splicing
                ' it happen outside the Try.
                Try
                    doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade In to Angle (10:1)").ExpressionString = exp1
                Catch
                    ' Returning here leaves the Grade Out expression unchanged. A failure at the
                    ' second assignment returns False after Grade In has already been rewritten.
                    Return False
                End Try

                exp1 = doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade Out to Angle (10:1)").ExpressionString
                ' expected grade in example: {Grade Out}*0.100*(180/PI)
                exp2 = exp1.Substring(0, exp1.IndexOf("*") + 1)
                exp3 = exp1.Substring(exp1.IndexOf("*") + 1)
                exp3 = exp3.Substring(exp3.IndexOfAny({")"c, "*"c}))
                exp1 = exp2 & CDbl(tv.Value).ToString("0.000").TrimEnd(TrimChars1).TrimEnd(TrimChars2) & exp3

                Try
                    doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade Out to Angle (10:1)").ExpressionString = exp1
                Catch
                    Return False
                End Try

                ' Regen redraws the profile labels so they show the new expressions.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen()

                ' Only the first numeric argument is used; the function returns before reading any
                ' later argument.
                Return True
            End If
        End While

        ' Reached when no argument was a Double or Int32, or when no arguments were passed.
        Return False
    End Function

    ''' <summary>
    ''' Command form of the PIVC leader scale change. It asks for the vertical exaggeration, then
    ''' splices the trimmed value into the Grade In and Grade Out expressions in the same way as the
    ''' LISP function. The value is stored as the next default only when both updates succeed.
    ''' </summary>
    <CommandMethod("BCSETPIVCLEADERSCALE")>
    Public Sub SetVerticalScaleForPIVC()
        Dim exp1 As String
        Dim exp2 As String
        Dim exp3 As String
        Dim exp4 As String
        Dim answer As String

        Dim TrimChars1() As Char = {"0"c}
        Dim TrimChars2() As Char = {"."c}

        ' The prompt is pre-filled with the last saved scale, or "10" when none has been saved.
        answer = InputBox("Enter the Profile View vertical exaggeration" & vbLf & "(e.g. enter 5 for 5:1)" & vbLf & vbLf &
                          "This will adjust the PIVC tangent leader angles", "Profile View Vertical Exaggeration", GetSetting("ENGTools", "BCPIVCLeaderScale", "DefaultScale", "10"))

        ' InputBox returns an empty string on Cancel, so cancelling changes nothing.
        If answer.Length > 0 Then

            If Not IsNumeric(answer) Then Exit Sub
            Dim newScale As Double = CDbl(answer)
            ' The check uses the value rounded to three decimals, so an input such as 0.0004
            ' rounds to 0 and is rejected. The text written to the expressions can therefore never
            ' be zero.
            If CDbl(newScale.ToString("0.000")) <= 0 Then Exit Sub

            Dim doc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

            newScale = CDbl(answer)
            ' exp4 is the trimmed text written into both expressions and saved as the default. For
            ' example, an input of "2.50" gives "2.5".
            exp4 = newScale.ToString("0.000").TrimEnd(TrimChars1).TrimEnd(TrimChars2)

            ' expected grade in example: {Grade In}*0.100*(180/PI)
            exp1 = doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade In to Angle (10:1)").ExpressionString
            ' Same splice as in VL_SetVerticalScaleForPIVC: text up to the first '*', then exp4,
            ' then the rest from the next ')' or '*'.
            exp2 = exp1.Substring(0, exp1.IndexOf("*") + 1)
            exp3 = exp1.Substring(exp1.IndexOf("*") + 1)
            exp3 = exp3.Substring(exp3.IndexOfAny({")"c, "*"c}))
            exp1 = exp2 & exp4 & exp3

            Try
                doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade In to Angle (10:1)").ExpressionString = exp1
            Catch
                ' Exiting here skips the Grade Out update, the SaveSetting call and the Regen.
                MsgBox("Error updating grade in expression", MsgBoxStyle.Information, "Operation Cancelled")
                Exit Sub
            End Try

            ' expected grade in example: {Grade Out}*0.100*(180/PI)
            exp1 = doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade Out to Angle (10:1)").ExpressionString
            exp2 = exp1.Substring(0, exp1.IndexOf("*") + 1)
            exp3 = exp1.Substring(exp1.IndexOf("*") + 1)
            exp3 = exp3.Substring(exp3.IndexOfAny({")"c, "*"c}))
            exp1 = exp2 & exp4 & exp3

            Try
                doc.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions.Item("Grade Out to Angle (10:1)").ExpressionString = exp1
                ' SaveSetting runs only after both expressions were assigned, so a failed Grade
                ' Out update leaves the old default in place.
                Call SaveSetting("ENGTools", "BCPIVCLeaderScale", "DefaultScale", exp4)
            Catch
                MsgBox("Error updating grade out expression", MsgBoxStyle.Information, "Operation Cancelled")
                Exit Sub
            End Try

            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen()
        End If
    End Sub

    ''' <summary>
    ''' Prepares cogo points for export. Point label styles oriented to the object are switched to
    ''' WCS. Block-marker names from point styles are sorted into two lists and given to
    ''' MakeNewBlocksForPointStyles. When that helper succeeds, point styles are pointed at the
    ''' "-c3d" blocks and the work is committed. Finally every cogo point is made the pickfirst
    ''' selection so EXPLODE can run next.
    ''' </summary>
    <CommandMethod("BCFIXPOINTSFOR2DEXPORT")> Public Sub AdjustPointStylesBlockNames()
        If MsgBox("This macro is not required for the R4.0 template or newer." & vbLf & vbLf &
                  "The following changes will be made:" & vbLf & vbLf &
                  "  1 - alter cogo point styles to use non-annotative blocks" & vbLf &
                  "  2 - create non-annotative blocks as needed" & vbLf &
                  "  3 - alter cogo point label styles to orient relative to WCS" & vbLf &
                  "  4 - select all cogo points for EXPLODE command" & vbLf & vbLf &
                  "All operations should be safe for any drawing but this is intended for a drawing to be exported. You may want to create a FOR EXPORT DWG prior to using this command." & vbLf & vbLf &
                  "Note that no points will be exploded, just selected so they can be exploded as the next step." & vbLf & vbLf &
                  "Click OK to proceed?", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Fix Cogo Points - Confirm") = MsgBoxResult.Cancel Then

            Exit Sub

        End If


        Dim pointblocksC3D As String
        Dim pointblocksFIX As String
        Dim changedlabelstyle As String
        Dim changedpointstyle As String

        Dim NumChanges As Integer

        Dim doc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        ' Each list starts with ";" and every name added is followed by ";", so a match is tested
        ' with ";name;". For example, ";tree;" does not match the name "tre".
        pointblocksC3D = ";"
        pointblocksFIX = ";"
        changedlabelstyle = ";"
        changedpointstyle = ";"

        ' NumChanges counts changed label styles, blocks changed or created by the helper (passed
        ' ByRef), and renamed point styles.
        NumChanges = 0

        Dim ACADDoc As Autodesk.AutoCAD.ApplicationServices.Document

        ACADDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument()
        If ACADDoc Is Nothing Then Exit Sub
        Try
            ' The lock is held around the whole transaction. A failure to lock is reported by the
            ' outer Catch.
            Using DocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = ACADDoc.LockDocument()
                Try
                    Using t As Autodesk.AutoCAD.DatabaseServices.Transaction = ACADDoc.Database.TransactionManager.StartTransaction

                        For Each id As ObjectId In doc.Styles.LabelStyles.PointLabelStyles.LabelStyles

                            Dim styleObject As LabelStyle
                            styleObject = t.GetObject(id, OpenMode.ForWrite)

                            ' Only styles using the object orientation reference are changed.
                            ' Their names are collected for the command-line report.
                            If styleObject.Properties.Behavior.OrientationReference.Value = OrientationReferenceType.Object Then
                                styleObject.Properties.Behavior.OrientationReference.Value = OrientationReferenceType.WorldCoordinateSystem
                                changedlabelstyle = changedlabelstyle & styleObject.Name & ";"
                                NumChanges = NumChanges + 1
                            End If

                        Next

                        ' First pass over point styles: it only classifies marker block names,
                        ' lowercased. Names ending in "-c3d" go to the C3D list. Every other name,
                        ' whether or not it matches the three-character "x" test, goes to the FIX
                        ' list.
                        For Each id As ObjectId In doc.Styles.PointStyles

                            Dim pointstyleObject As PointStyle
                            pointstyleObject = t.GetObject(id, OpenMode.ForWrite)
                            If pointstyleObject.MarkerType = PointMarkerDisplayType.UseBlockSymbolForMarker Then
                                If pointstyleObject.MarkerSymbolName.ToLower.EndsWith("-c3d") Then
                                    pointblocksC3D = pointblocksC3D & pointstyleObject.MarkerSymbolName.ToLower & ";"
                                Else
                                    If pointstyleObject.MarkerSymbolName.ToLower.StartsWith("x") And pointstyleObject.MarkerSymbolName.Length = 3 Then
                                        pointblocksFIX = pointblocksFIX & pointstyleObject.MarkerSymbolName.ToLower & ";"
                                    Else
                                        pointblocksFIX = pointblocksFIX & pointstyleObject.MarkerSymbolName.ToLower & ";"
                                    End If
                                End If
                            End If

                        Next

                        ' The helper works in the same transaction. When it returns False, the
                        ' Abort below also discards the label style changes made above.
                        If MakeNewBlocksForPointStyles(t, ACADDoc, pointblocksC3D, pointblocksFIX, NumChanges) Then

                            ' Second pass: each block marker that does not end in "-c3d" and is
                            ' not a three-character name starting with "x" gets "-c3d" appended.
                            ' For example, "Tree" becomes "Tree-c3d", which is the name of the
                            ' copy the helper created.
                            For Each id As ObjectId In doc.Styles.PointStyles
                                Dim pointstyleObject As PointStyle
                                pointstyleObject = t.GetObject(id, OpenMode.ForWrite)
                                If pointstyleObject.MarkerType = PointMarkerDisplayType.UseBlockSymbolForMarker Then
                                    If pointstyleObject.MarkerSymbolName.ToLower.EndsWith("-c3d") Then
                                        Continue For
                                    Else
                                        If pointstyleObject.MarkerSymbolName.ToLower.StartsWith("x") And pointstyleObject.MarkerSymbolName.Length = 3 Then
                                            Continue For
                                        Else
                                            pointstyleObject.MarkerSymbolName = pointstyleObject.MarkerSymbolName & "-c3d"
                                            changedpointstyle = changedpointstyle & pointstyleObject.Name & ";"
                                            NumChanges = NumChanges + 1
                                        End If
                                    End If
                                End If
                            Next

                            ' Changes are committed before any report is shown, so they are kept
                            ' even if the reporting or selection steps fail.
                            t.Commit()

                            ' A length above 1 means at least one name follows the leading ";".
                            ' Trim then strips the outer separators, leaving text such as "A;B".
                            If changedlabelstyle.Length > 1 Then ACADDoc.Editor.WriteMessage(vbLf & "List of altered point label styles (change to WCS orientation reference): " & vbLf & changedlabelstyle.Trim(New Char() {";"c}) & vbLf)
                            ACADDoc.Editor.UpdateScreen()

                            If changedpointstyle.Length > 1 Then ACADDoc.Editor.WriteMessage(vbLf & "List of altered point styles (changed block name): " & vbLf & changedpointstyle.Trim(New Char() {";"c}) & vbLf)
                            ACADDoc.Editor.UpdateScreen()

                            Dim filterlist(0) As TypedValue
                            Dim ssp As PromptSelectionResult
                            Dim sfilter As SelectionFilter
                            Dim msg As String

                            ReDim filterlist(0)
                            ' DXF code 0 filters the drawing-wide selection to AECC_COGO_POINT
                            ' entities.
                            filterlist.SetValue(New TypedValue(0, "AECC_COGO_POINT"), 0)

                            sfilter = New SelectionFilter(filterlist)
                            ssp = ACADDoc.Editor.SelectAll(sfilter)

                            msg = "No cogo points were found."
                            If ssp.Status = PromptStatus.OK Then
                                If ssp.Value IsNot Nothing Then
                                    msg = ssp.Value.Count.ToString("0") & " cogo point(s) found and selected."
                                End If
                            End If

                            If NumChanges = 0 Then
                                MsgBox("Results: " & vbLf & vbLf & "No changes were required prior to export." & vbLf & vbLf & msg, MsgBoxStyle.Information, "Fix Cogo Points - Results")
                            Else
                                MsgBox("Results: " & vbLf & vbLf & NumChanges.ToString("0") & " objects updated. See command line for details." & vbLf & vbLf & msg, MsgBoxStyle.Information, "Fix Cogo Points - Results")
                            End If

                            ' Making the points the implied selection lets a following EXPLODE act
                            ' on them without picking them again.
                            ACADDoc.Editor.SetImpliedSelection(ssp.Value)
                        Else

                            ' Aborting rolls back everything done in this transaction, including
                            ' the label style changes.
                            t.Abort()

                        End If

                    End Using

                Catch exp As Autodesk.AutoCAD.Runtime.Exception
                    ' Reports AutoCAD runtime errors raised in the transaction. The Using block
                    ' then disposes the transaction without a commit.
                    ACADDoc.Editor.WriteMessage(vbLf & "Error updating block definitions in this drawing: " & exp.Message & vbLf)
                    ACADDoc.Editor.UpdateScreen()
                End Try

            End Using

        Catch exp2 As Autodesk.AutoCAD.Runtime.Exception
            ' Reached when locking the drawing throws an AutoCAD runtime exception.
            ACADDoc.Editor.WriteMessage(vbLf & "Error locking current drawing for update: " & exp2.Message & vbLf)
            ACADDoc.Editor.UpdateScreen()
        End Try

        ' The drawing is regenerated after every outcome that gets past the confirmation and the
        ' document check.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen()

    End Sub

    ''' <summary>
    ''' Walks every block table record. FIX-list blocks whose "-c3d" copy exists, or whose names are
    ''' three characters starting with "x", are made annotative in place. Other FIX-list blocks get
    ''' an annotative "-c3d" copy. C3D-list blocks and any block ending in "-c3d" are made
    ''' annotative. Changes are added to NumChanges and listed on the command line. Returns True
    ''' after the full loop, or False on an AutoCAD runtime exception.
    ''' </summary>
    Private Function MakeNewBlocksForPointStyles(ByVal Trans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal c3dblocknames As String, ByVal fixblocknames As String, ByRef NumChanges As Integer) As Boolean
        Dim changedblocks As String = ";"
        Dim newblocks As String = ";"

        Try
            Dim bTable As Autodesk.AutoCAD.DatabaseServices.BlockTable
            Dim bTblRecord As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
            Dim id As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim newid As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim btr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
            Dim idCollection As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            Dim idmap As Autodesk.AutoCAD.DatabaseServices.IdMapping

            ' The block table is opened for write because new "-c3d" records may be added to it.
            bTable = Trans.GetObject(AcadDoc.Database.BlockTableId, OpenMode.ForWrite)
            For Each id In bTable

                bTblRecord = Trans.GetObject(id, OpenMode.ForWrite)
                ' Both lists hold lowercase names wrapped in ";", so the record name is lowercased
                ' and wrapped the same way before the test.
                If (fixblocknames.Contains(";" & bTblRecord.Name.ToLower & ";")) Then

                    If bTable.Has(bTblRecord.Name.ToLower & "-c3d") Or (bTblRecord.Name.ToLower.StartsWith("x") And bTblRecord.Name.Length = 3) Then

                        If bTblRecord.Annotative = AnnotativeStates.False Then
                            bTblRecord.UpgradeOpen()
                            ' When the paper orientation state reads False, it is set explicitly
                            ' with SetPaperOrientation(False) before the block is made annotative.
                            If bTblRecord.PaperOrientation = PaperOrientationStates.False Then
                                bTblRecord.SetPaperOrientation(False)
                            End If
                            bTblRecord.Annotative = AnnotativeStates.True
                            changedblocks = changedblocks & bTblRecord.Name & ";"
                            NumChanges = NumChanges + 1
                        End If

                    Else
                        ' CopyFrom copies the record's own properties. The entities are cloned
                        ' only after the record is added to the table and the transaction, because
                        ' DeepCloneObjects needs the new record's ObjectId as the owner.
                        btr = New Autodesk.AutoCAD.DatabaseServices.BlockTableRecord

                        btr.CopyFrom(bTblRecord)
                        ' The suffix is appended to the original casing. For example, "Tree" gives
                        ' "Tree-c3d", which is the same name the caller writes into the point
                        ' style.
                        btr.Name = btr.Name & "-c3d"
                        If btr.Annotative = AnnotativeStates.False Then
                            If btr.PaperOrientation = PaperOrientationStates.False Then
                                btr.SetPaperOrientation(False)
                            End If
                            btr.Annotative = AnnotativeStates.True
                        End If

                        newid = bTable.Add(btr)
                        Trans.AddNewlyCreatedDBObject(btr, True)

                        idmap = New Autodesk.AutoCAD.DatabaseServices.IdMapping
                        idCollection = New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                        ' Iterating a block table record yields the ids of its entities; all of
                        ' them are queued for cloning.
                        For Each idNew As ObjectId In bTblRecord
                            idCollection.Add(idNew)
                        Next

                        ' DeepCloneObjects copies the queued entities into the new record. The
                        ' IdMapping records how the source ids map to the new ones.
                        AcadDoc.Database.DeepCloneObjects(idCollection, newid, idmap, False)
                        newblocks = newblocks & btr.Name & ";"
                        NumChanges = NumChanges + 1
                    End If
                Else
                    If (c3dblocknames.Contains(";" & bTblRecord.Name.ToLower & ";")) Then
                        If bTblRecord.Annotative = AnnotativeStates.False Then
                            bTblRecord.UpgradeOpen()
                            If bTblRecord.PaperOrientation = PaperOrientationStates.False Then
                                bTblRecord.SetPaperOrientation(False)
                            End If
                            bTblRecord.Annotative = AnnotativeStates.True
                            changedblocks = changedblocks & bTblRecord.Name & ";"
                            NumChanges = NumChanges + 1
                        End If
                    Else

                        ' Removing the last four characters strips "-c3d" to get the base name.
                        ' For example, "tree-c3d" becomes "tree", which is then looked up in the
                        ' FIX list.
                        If bTblRecord.Name.ToLower.EndsWith("-c3d") AndAlso fixblocknames.Contains(";" & bTblRecord.Name.ToLower.Substring(0, bTblRecord.Name.Length - 4) & ";") Then
                            If bTblRecord.Annotative = AnnotativeStates.False Then
                                bTblRecord.UpgradeOpen()
                                If bTblRecord.PaperOrientation = PaperOrientationStates.False Then
                                    bTblRecord.SetPaperOrientation(False)
                                End If
                                bTblRecord.Annotative = AnnotativeStates.True
                                changedblocks = changedblocks & bTblRecord.Name & ";"
                                NumChanges = NumChanges + 1
                            End If
                            AcadDoc.Editor.UpdateScreen()
                        Else
                            ' Any other "-c3d" block is made annotative as well, even when no
                            ' point style refers to it.
                            If bTblRecord.Name.ToLower.EndsWith("-c3d") Then
                                If bTblRecord.Annotative = AnnotativeStates.False Then
                                    bTblRecord.UpgradeOpen()
                                    If bTblRecord.PaperOrientation = PaperOrientationStates.False Then
                                        bTblRecord.SetPaperOrientation(False)
                                    End If
                                    bTblRecord.Annotative = AnnotativeStates.True
                                    changedblocks = changedblocks & bTblRecord.Name & ";"
                                    NumChanges = NumChanges + 1
                                End If
                                AcadDoc.Editor.UpdateScreen()
                            End If
                        End If
                    End If
                End If
            Next

            ' Lists changed and new blocks only when at least one name was added after the leading
            ' ";".
            If changedblocks.Length > 1 Then AcadDoc.Editor.WriteMessage(vbLf & "List of altered blocks: " & vbLf & changedblocks.Trim(New Char() {";"c}) & vbLf)
            If newblocks.Length > 1 Then AcadDoc.Editor.WriteMessage(vbLf & "List of new blocks: " & vbLf & newblocks.Trim(New Char() {";"c}) & vbLf)
            AcadDoc.Editor.UpdateScreen()
            Return True
        Catch exp As Autodesk.AutoCAD.Runtime.Exception
            AcadDoc.Editor.WriteMessage(vbLf & "Error updating block definitions in this drawing: " & exp.Message & vbLf)
            AcadDoc.Editor.UpdateScreen()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cleans an RXL or XML corridor export. ApplyTemplates stations are counted by which template
    ''' types their text contains, and the counts are shown in CheckBoxList. The chosen clean
    ''' options then drop empty or one-sided stations and keep or append a closing station set to
    ''' None on both sides. TemplateRecords named by removed one-sided stations are deleted. The
    ''' result is saved under a chosen name, and a log is written next to it and opened.
    ''' </summary>
    <CommandMethod("BCFIXRXL")> Public Sub AdjustRXLExportFile()
        Dim LastStation As String
        Dim DeletedStations As List(Of String)
        Dim DelRXStations As List(Of String)

        Dim GoodPlusInterpolatedStationCount As Integer
        Dim InterpolatedStationCount As Integer
        Dim NoneStationCount As Integer

        Dim TotalStationCount As Integer
        Dim GoodStationCount As Integer
        Dim GoodPlusNoneStationCount As Integer
        Dim NonePlusInterpolatedStationCount As Integer

        Dim StationStartPTFound As Boolean
        Dim sourceFile As New OpenFileDialog
        Dim targetfilename As String = GetSetting("ENGTools", "BCFixRXL", "XMLFilename", "c:\test.xml")
        Dim OutputFileName As String
        Dim LogFileName As String

        ' When the saved file's folder no longer exists, the path falls back to the built-in
        ' default.
        If Not IO.Directory.Exists(Path.GetDirectoryName(targetfilename)) Then targetfilename = "c:\test.xml"
        ' The dialog's file name is pre-filled only when the saved file still exists.
        If File.Exists(targetfilename) Then sourceFile.FileName = Path.GetFileName(targetfilename)

        sourceFile.ShowHelp = False
        sourceFile.Filter = "RXL Documents (*.rxl)|*.rxl|XML Documents (*.xml)|*.xml"
        sourceFile.FilterIndex = 1
        sourceFile.InitialDirectory = Path.GetDirectoryName(targetfilename)
        sourceFile.RestoreDirectory = True

        If sourceFile.ShowDialog() = DialogResult.OK Then
            targetfilename = sourceFile.FileName
            SaveSetting("ENGTools", "BCFixRXL", "XMLFilename", sourceFile.FileName)

            DelRXStations = New List(Of String)
            DeletedStations = New List(Of String)
            LastStation = ""
            StationStartPTFound = False

            Dim xDoc As XDocument = XDocument.Load(targetfilename)

            TotalStationCount = xDoc.Descendants("ApplyTemplates").Count

            ' Value is the text of all descendants joined together, so counting on it tests which
            ' words appear anywhere in a station. LastIndexOf being greater than IndexOf means the
            ' word occurs at least twice, as it does when both sides are UserDefined.
            GoodStationCount = xDoc.Descendants("ApplyTemplates").
                                    Where(Function(e) e.Value.Contains("UserDefined") AndAlso e.Value.LastIndexOf("UserDefined") > e.Value.IndexOf("UserDefined")).
                                    Count

            NoneStationCount = xDoc.Descendants("ApplyTemplates").
        Where(Function(e) e.Value.Contains("None") AndAlso e.Value.LastIndexOf("None") > e.Value.IndexOf("None")).
        Count

            InterpolatedStationCount = xDoc.Descendants("ApplyTemplates").
        Where(Function(e) e.Value.Contains("Interpolate") AndAlso e.Value.LastIndexOf("Interpolate") > e.Value.IndexOf("Interpolate")).
        Count

            ' The mixed counts only need each of the two words to appear at least once.
            NonePlusInterpolatedStationCount = xDoc.Descendants("ApplyTemplates").
        Where(Function(e) e.Value.Contains("None") AndAlso e.Value.Contains("Interpolate")).
        Count

            GoodPlusNoneStationCount = xDoc.Descendants("ApplyTemplates").
            Where(Function(e) e.Value.Contains("None") AndAlso e.Value.Contains("UserDefined")).
            Count

            GoodPlusInterpolatedStationCount = xDoc.Descendants("ApplyTemplates").
            Where(Function(e) e.Value.Contains("Interpolate") AndAlso e.Value.Contains("UserDefined")).
            Count

            ' The empty total adds the None-twice, Interpolate-twice and None-plus-Interpolate
            ' counts, and the same sum is written to the log.
            Dim checklist = New CheckBoxList With {
                .NumStations = TotalStationCount,
                .NumStationsEmpty = NoneStationCount + InterpolatedStationCount + NonePlusInterpolatedStationCount,
                .NumStationsGood = GoodStationCount,
                .NumStationsGoodPlusInterpolated = GoodPlusInterpolatedStationCount,
                .NumStationsGoodPlusNone = GoodPlusNoneStationCount
            }

            checklist.ShowDialog()
            ' Unless the dialog sets Clean, the command ends without changing or writing anything.
            If checklist.Clean = False Then Exit Sub

            Dim NewElement As New XElement("ApplyTemplates")
            Dim NewElementSub As XElement
            Dim NewElementSub2 As XElement
            Dim NewElementSub3 As XElement

            ' Regular file -- these will be removed
            Try
                ' The order of the ElseIf tests sets each station's category: UserDefined with
                ' Interpolate first, then UserDefined with None, and then any remaining station
                ' containing Interpolate or None.
                For Each StProcList As XElement In xDoc.Descendants("ApplyTemplates")
                    If StProcList.Value.Contains("UserDefined") AndAlso StProcList.Value.Contains("Interpolate") Then
                        If checklist.CleanItem2 Then
                            ' The Name recorded is the one from the side that holds UserDefined.
                            ' Those Names are later used to delete the matching TemplateRecord
                            ' elements.
                            If StProcList.Descendants("LeftSide").Value.Contains("UserDefined") Then
                                DelRXStations.Add(StProcList.Descendants("LeftSide").Descendants("Name").Value)
                                DeletedStations.Add(StProcList.Descendants("Station").Value & " (LeftSide=UserDefined, RightSide=Interpolate)")
                            Else
                                DelRXStations.Add(StProcList.Descendants("RightSide").Descendants("Name").Value)
                                DeletedStations.Add(StProcList.Descendants("Station").Value & " (LeftSide=Interpolate, RightSide=UserDefined)")
                            End If
                        End If
                    ElseIf StProcList.Value.Contains("UserDefined") AndAlso StProcList.Value.Contains("None") Then
                        If checklist.CleanItem3 Then
                            If StProcList.Descendants("LeftSide").Value.Contains("UserDefined") Then
                                DelRXStations.Add(StProcList.Descendants("LeftSide").Descendants("Name").Value)
                                DeletedStations.Add(StProcList.Descendants("Station").Value & " (LeftSide=UserDefined, RightSide=None)")
                            Else
                                DelRXStations.Add(StProcList.Descendants("RightSide").Descendants("Name").Value)
                                DeletedStations.Add(StProcList.Descendants("Station").Value & " (LeftSide=None, RightSide=UserDefined)")
                            End If
                        End If
                    ElseIf StProcList.Value.Contains("Interpolate") OrElse StProcList.Value.Contains("None") Then
                        If checklist.CleanItem1 Then
                            ' The last ApplyTemplates element is kept as the closing station: each
                            ' Interpolate side is changed to None, and StationStartPTFound stops a
                            ' new closing station from being appended. Every earlier empty station
                            ' is only logged here and is removed by the CleanItem1 query further
                            ' down.
                            If StProcList Is xDoc.Descendants("ApplyTemplates").Last() Then
                                If StProcList.Descendants("LeftSide").Descendants("Type").Value = "Interpolate" Then
                                    StProcList.Descendants("LeftSide").Descendants("Type").Value = "None"
                                End If
                                If StProcList.Descendants("RightSide").Descendants("Type").Value = "Interpolate" Then
                                    StProcList.Descendants("RightSide").Descendants("Type").Value = "None"
                                End If
                                StationStartPTFound = True
                            Else
                                DeletedStations.Add(StProcList.Descendants("Station").Value & " (LeftSide=" & StProcList.Descendants("LeftSide").Descendants("Type").Value & ", RightSide=" & StProcList.Descendants("RightSide").Descendants("Type").Value & ")")
                            End If
                        Else
                            ' When empty stations are not being cleaned, the last station counts
                            ' as the closing one only if it has no Interpolate side.
                            If StProcList Is xDoc.Descendants("ApplyTemplates").Last() Then
                                If StProcList.Value.Contains("Interpolate").Equals(False) Then
                                    StationStartPTFound = True
                                End If
                            End If
                        End If
                    End If
                    ' The last station's value is recorded whatever its category. It is used both
                    ' to build any appended station and to pick the station the CleanItem1 removal
                    ' keeps.
                    If StProcList Is xDoc.Descendants("ApplyTemplates").Last() Then
                        LastStation = StProcList.Descendants("Station").Value
                    End If
                Next
            Catch err As System.Exception
                MsgBox(err.Message)
            End Try

            If StationStartPTFound = False Then
                ' The new ApplyTemplates element gets its children in order: Station, then
                ' LeftSide and RightSide, each holding a Type of None.
                NewElementSub2 = New XElement("Station")
                ' Moves the closing station 0.02 past the last one, working in hundredths. For
                ' example, "123.456" becomes 12346 hundredths, plus 2 gives 12348, formatted as
                ' "123.48000". LastStation must hold a numeric station here.
                LastStation = ((CInt(CDbl(LastStation) * 100) + 2) * 0.01).ToString("0.00000")

                NewElementSub2.Value = LastStation
                NewElement.Add(NewElementSub2)
                NewElementSub = New XElement("LeftSide")
                NewElementSub2 = New XElement("RightSide")
                NewElementSub3 = New XElement("Type")
                NewElementSub3.Value = "None"
                NewElementSub.Add(NewElementSub3)
                ' NewElementSub3 already has a parent at this point, so LINQ to XML adds a copy of
                ' it, and each side ends up with its own Type element.
                NewElementSub2.Add(NewElementSub3)
                NewElement.Add(NewElementSub)
                NewElement.Add(NewElementSub2)

                ' The station is appended to the first TemplatePositioning element, so the file
                ' must contain at least one.
                Dim TemplatePosition = xDoc.Descendants("TemplatePositioning").ElementAt(0)
                TemplatePosition.Add(NewElement)
            End If

            If checklist.CleanItem1 Then
                ' LastStation names the station that has to stay. When a closing station was
                ' appended above, LastStation holds that same formatted string, so the new
                ' station survives and the old last one is removed.
                xDoc.Descendants("ApplyTemplates").
                    Where(Function(e) e.Value.Contains("UserDefined").Equals(False) AndAlso e.Descendants("Station").Value.Equals(LastStation).Equals(False)).
                    Remove()
            End If

            ' Removes stations that have UserDefined on one side and Interpolate on the other.
            ' Their Names were already collected in the loop above.
            If checklist.CleanItem2 Then
                xDoc.Descendants("ApplyTemplates").
                    Where(Function(e) e.Value.Contains("Interpolate") AndAlso e.Value.Contains("UserDefined")).
                    Remove()
            End If

            ' Removes stations that have UserDefined on one side and None on the other.
            If checklist.CleanItem3 Then
                xDoc.Descendants("ApplyTemplates").
                    Where(Function(e) e.Value.Contains("None") AndAlso e.Value.Contains("UserDefined")).
                    Remove()
            End If

            ' List.Contains compares whole strings, so only TemplateRecords whose Name equals a
            ' collected Name are removed.
            If DelRXStations.Count > 0 Then
                xDoc.Descendants("TemplateRecord").
                    Where(Function(e) DelRXStations.Contains(e.Descendants("Name").Value)).Remove()
            End If

            Dim targetSaveAsFile = New SaveFileDialog
            OutputFileName = targetfilename
            targetSaveAsFile.ShowHelp = False
            targetSaveAsFile.Filter = "RXL Documents (*.rxl)|*.rxl|XML Documents (*.xml)|*.xml"
            targetSaveAsFile.FilterIndex = 1
            targetSaveAsFile.InitialDirectory = Path.GetDirectoryName(targetfilename)
            targetSaveAsFile.RestoreDirectory = True
            targetSaveAsFile.FileName = Path.GetFileName(targetfilename)
            ' The save dialog suggests the input file name, so accepting it overwrites the input.
            ' Cancelling saves nothing and writes no log.
            If targetSaveAsFile.ShowDialog() = DialogResult.OK Then
                OutputFileName = targetSaveAsFile.FileName

                xDoc.Save(OutputFileName)

                ' The log replaces the text after the last dot. For example, "C:\jobs\road.rxl"
                ' gives "C:\jobs\road.log".
                LogFileName = OutputFileName.Substring(0, OutputFileName.LastIndexOf(".") + 1) & "log"
                Dim logFile As New IO.StreamWriter(LogFileName)
                ' pad with spaces
                Dim padding As Integer = TotalStationCount.ToString("0").Length
                logFile.WriteLine("RXL Report")
                logFile.WriteLine("==========")
                logFile.WriteLine("")
                logFile.WriteLine("Input filename:  " & targetfilename)
                logFile.WriteLine("Output filename: " & OutputFileName)
                logFile.WriteLine("")
                logFile.WriteLine("Starting # stations:  " & CommonCode.PadLeftSpaces(padding, TotalStationCount))
                logFile.WriteLine(" Deleted # stations:  " & CommonCode.PadLeftSpaces(padding, DeletedStations.Count))
                ' The final count subtracts the DeletedStations entries from the starting total.
                logFile.WriteLine("   Final # stations:  " & CommonCode.PadLeftSpaces(padding, TotalStationCount - DeletedStations.Count))
                logFile.WriteLine("")
                logFile.WriteLine(CommonCode.PadLeftSpaces(padding, GoodStationCount) & " station(s) with data on both sides (UserDefined/UserDefined)")
                logFile.WriteLine("")
                logFile.WriteLine(CommonCode.PadLeftSpaces(padding, NoneStationCount + InterpolatedStationCount + NonePlusInterpolatedStationCount) & " station(s) with no data (mix of None/Interpolate)")
                logFile.WriteLine(CommonCode.PadLeftSpaces(padding, GoodPlusInterpolatedStationCount) & " station(s) with data on only one side (UserDefined plus Interpolate)")
                logFile.WriteLine(CommonCode.PadLeftSpaces(padding, GoodPlusNoneStationCount) & " station(s) with data on only one side (UserDefined plus None)")
                If DeletedStations.Count > 0 Then
                    logFile.WriteLine("")
                    logFile.WriteLine("Stations removed:")
                    logFile.WriteLine("")
                    For Each Itm In DeletedStations
                        ' "Interpolate" has 11 letters, so "None" followed by seven spaces takes
                        ' the same width and the side labels line up.
                        logFile.WriteLine(Itm.Replace("None", "None       "))
                    Next
                End If
                If DelRXStations.Count > 0 Then
                    logFile.WriteLine("")
                    logFile.WriteLine("Station data removed:")
                    logFile.WriteLine("")
                    For Each Itm In DelRXStations
                        logFile.WriteLine(Itm)
                    Next
                End If
                logFile.Close()
                ' Opens the log with the program associated with its extension.
                Process.Start(LogFileName)
            End If


        End If

    End Sub

    ''' <summary>
    ''' Reads the first Surface in a LandXML file and takes its DataPoints as north, east, elevation
    ''' triples. Any point whose exact text also appears as a triple in a breakline or boundary
    ''' PntList3D is dropped. The remaining points are written as N,E,Z lines to a CSV beside the
    ''' source, and the CSV is then opened.
    ''' </summary>
    <CommandMethod("BCXMLTOCSV")> Public Sub ExtractPointsfromLandXML()
        Dim sourceFile As New OpenFileDialog
        Dim targetfilename As String = GetSetting("ENGTools", "BCXMLTOCSV", "XMLFilename", "c:\test.xml")

        If Not IO.Directory.Exists(Path.GetDirectoryName(targetfilename)) Then targetfilename = "c:\test.xml"
        If File.Exists(targetfilename) Then sourceFile.FileName = Path.GetFileName(targetfilename)

        sourceFile.ShowHelp = True
        sourceFile.Filter = "LandXML Documents (*.xml)|*.xml"
        sourceFile.FilterIndex = 1
        sourceFile.InitialDirectory = Path.GetDirectoryName(targetfilename)
        sourceFile.RestoreDirectory = True


        If sourceFile.ShowDialog() = DialogResult.OK Then
            targetfilename = sourceFile.FileName
            SaveSetting("ENGTools", "BCXMLTOCSV", "XMLFilename", sourceFile.FileName)

            Dim xe As XElement
            Dim xDoc As XDocument = XDocument.Load(targetfilename)
            ' LandXML elements are in the root's default namespace, so every name below is
            ' qualified with NS or it would not match.
            Dim NS As XNamespace = xDoc.Root.GetDefaultNamespace()
            ' ElementAtOrDefault(0) returns Nothing when the file has no Surface element.
            Dim xSurface As XElement = xDoc.Descendants(NS + "Surface").ElementAtOrDefault(0)
            If xSurface Is Nothing Then
                MsgBox("NEZ list of DataPoints not found, expecting TBC surface LandXML export.", MsgBoxStyle.Exclamation, "BCXMLTOCSV")
                Exit Sub
            End If

            Dim xBreaklineList = xSurface.Descendants(NS + "Breakline")
            Dim xPList = xSurface.Descendants(NS + "DataPoints")
            Dim xBoundary = xSurface.Descendants(NS + "Boundary")
            Dim PLst(2) As String
            Dim BLLst As New List(Of String)
            Dim PointCount As Integer = 0
            Dim I As Integer
            Dim J As Integer
            Dim CsvFileName As String

            ' Only the last PntList3D under DataPoints survives this loop, because each pass
            ' overwrites PLst and PointCount.
            For Each xe In xPList.Descendants(NS + "PntList3D")
                If xe.Value.Contains(" ") Then
                    ' Tokens are read as north, east, elevation triples split on single spaces.
                    ' For example, "100 200 5 101 201 6" gives 6 tokens and PointCount = 2 points.
                    PLst = xe.Value.Split(New Char() {" "c})
                    ' A token count that is not a multiple of three is flagged with -1. For
                    ' example, seven tokens, or extra tokens from double spaces that break the
                    ' count, give -1.
                    If PLst.Length >= 3 AndAlso PLst.Length Mod 3 = 0 Then
                        PointCount = PLst.Length \ 3
                    Else
                        PointCount = -1 'bad file format
                    End If
                Else
                    PointCount = 0 ' no points in list
                End If
            Next


            ' PointCount is also 0 when no PntList3D exists under DataPoints.
            If PointCount = 0 Then
                MsgBox("NEZ list of DataPoints not found, expecting TBC surface LandXML export.", MsgBoxStyle.Exclamation, "BCXMLTOCSV")
                Exit Sub
            ElseIf PointCount = -1 Then
                MsgBox("NEZ list of DataPoints not found, improperly formated line.", MsgBoxStyle.Exclamation, "BCXMLTOCSV")
                Exit Sub
            End If

            ' For each point still kept, IndexOf finds the first breakline token equal to its
            ' north text. The point is dropped only if that token starts a triple and the next two
            ' tokens match its east and elevation text exactly. For example, "100.0" does not
            ' match "100".
            For Each xe In xBreaklineList.Descendants(NS + "PntList3D")
                BLLst = New List(Of String)(xe.Value.Split(New Char() {" "c}))

                For I = PLst.GetLowerBound(0) To PLst.GetUpperBound(0) Step 3
                    If PLst(I).Length > 0 Then
                        J = BLLst.IndexOf(PLst(I))
                        ' When IndexOf returns -1, -1 Mod 3 is -1 in VB, so AndAlso stops before
                        ' reading BLLst(J + 1) with a bad index.
                        If J Mod 3 = 0 AndAlso BLLst(J + 1) = PLst(I + 1) AndAlso BLLst(J + 2) = PLst(I + 2) Then
                            ' An emptied north value marks the point as excluded. PointCount keeps
                            ' the number of points still to be written.
                            PLst(I) = ""
                            PointCount -= 1
                        End If
                    End If
                Next
            Next

            ' Boundary points are removed with the same exact triple match as breakline points.
            For Each xe In xBoundary.Descendants(NS + "PntList3D")
                BLLst = New List(Of String)(xe.Value.Split(New Char() {" "c}))

                For I = PLst.GetLowerBound(0) To PLst.GetUpperBound(0) Step 3
                    If PLst(I).Length > 0 Then
                        J = BLLst.IndexOf(PLst(I))
                        If J Mod 3 = 0 AndAlso BLLst(J + 1) = PLst(I + 1) AndAlso BLLst(J + 2) = PLst(I + 2) Then
                            PLst(I) = ""
                            PointCount -= 1
                        End If
                    End If
                Next
            Next

            ' Stops when every DataPoint matched a breakline or boundary point.
            If PointCount <= 0 Then
                MsgBox("No points found that are not part of the breaklines or boundary.", MsgBoxStyle.Exclamation, "BCXMLTOCSV")
                Exit Sub
            End If

            ' ChangeExtension replaces only the last extension. For example, "site.xml" becomes
            ' "site.data_points.nez.csv".
            CsvFileName = IO.Path.ChangeExtension(targetfilename, ".data_points.nez.csv")

            ' The save dialog is shown only when the CSV already exists. Otherwise the file is
            ' written without asking.
            If File.Exists(CsvFileName) Then
                Dim targetSaveAsFile = New SaveFileDialog
                targetSaveAsFile.Filter = "CSV Files (*.csv)|*.csv"
                targetSaveAsFile.FilterIndex = 1
                targetSaveAsFile.InitialDirectory = Path.GetDirectoryName(targetfilename)
                targetSaveAsFile.RestoreDirectory = True
                targetSaveAsFile.FileName = Path.GetFileName(CsvFileName)
                If targetSaveAsFile.ShowDialog() = DialogResult.OK Then
                    CsvFileName = targetSaveAsFile.FileName
                Else
                    Exit Sub
                End If
            End If

            Dim csvFile As New IO.StreamWriter(CsvFileName)

            ' Points whose north value was emptied are skipped, so only unmatched points are
            ' written.
            For I = PLst.GetLowerBound(0) To PLst.GetUpperBound(0) Step 3
                If PLst(I).Length > 0 Then csvFile.WriteLine(PLst(I) & "," & PLst(I + 1) & "," & PLst(I + 2))
            Next

            csvFile.Close()
            MsgBox(PointCount.ToString("0") & " data point(s) written to CSV file.", MsgBoxStyle.Exclamation, "BCXMLTOCSV")

            Process.Start(CsvFileName)
        End If
    End Sub

    ''' <summary>
    ''' Clears the pickfirst selection by passing Nothing and moves focus to the drawing view.
    ''' NoUndoMarker keeps the command from adding an undo mark.
    ''' </summary>
    <CommandMethod("BCCancel", CommandFlags.NoUndoMarker)> Public Sub CancelDeselectActivate()
        Using trans As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartOpenCloseTransaction()
            Dim ids() As ObjectId = Nothing
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.SetImpliedSelection(ids)
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            trans.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Asks for a feature line and a ratio, creates a general segment label on it with the "PR Cut
    ''' and Fill" line style and the "EX Radius Length Delta" curve style, then renames the label's
    ''' style to "PR Cut". All of this happens in one transaction.
    ''' </summary>
    <CommandMethod("BCAddCutFillLabels")> Public Sub BCAddCutFillLabels()
        Dim doc As CivilDocument = CivilApplication.ActiveDocument
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor

        ' Start a transaction with the AutoCAD database
        Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()

            ' Label styles are looked up by name inside the transaction, before the user is
            ' prompted.
            Dim FeatureLineLabelStyleId As ObjectId = doc.Styles.LabelStyles.GeneralLineLabelStyles("PR Cut and Fill")
            Dim FeatureLineStartLabelStyleId As ObjectId = doc.Styles.LabelStyles.GeneralLineLabelStyles("EX Azimuth")
            Dim FeatureLineEndLabelStyleId As ObjectId = doc.Styles.LabelStyles.GeneralCurveLabelStyles("EX Radius Length Delta")

            ' Ask the user to select a feature line
            Dim options As PromptEntityOptions = New PromptEntityOptions(vbCrLf & "Select feature line: ")
            options.SetRejectMessage(vbCrLf & "Not a feature line")
            options.AddAllowedClass(GetType(FeatureLine), False)

            Dim pr As PromptEntityResult = acDoc.Editor.GetEntity(options)
            ' The ratio is asked for after the feature line prompt, whatever that prompt's result
            ' was.
            Dim ratioText As String = InputBox("Type in a ratio", "Ratio for GeneralSegmentLabel.Create", "0.5")
            ' A non-numeric ratio ends the command. Leaving the Using block disposes the
            ' transaction without a commit.
            If Not IsNumeric(ratioText) Then Exit Sub
            Dim myRatio As Double = CDbl(ratioText)
            If pr.Status = PromptStatus.OK Then

                Dim idLabel As ObjectId
                ' Any failure creating or restyling the label is reported, and the transaction is
                ' still committed.
                Try
                    idLabel = GeneralSegmentLabel.Create(pr.ObjectId, myRatio, FeatureLineLabelStyleId, FeatureLineEndLabelStyleId)
                    Dim oLabel As Autodesk.Civil.DatabaseServices.Label = CType(tr.GetObject(idLabel, OpenMode.ForWrite, False), Autodesk.Civil.DatabaseServices.Label)
                    oLabel.StyleName = "PR Cut"

                Catch ex As System.Exception
                    ed.WriteMessage(vbLf & "Error creating label: " & ex.Message & vbLf)
                End Try
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Shows the current LandXML alignment export setting for cross sections. Yes turns it on and
    ''' No turns it off. Cancel writes nothing and the command line then reports the unchanged
    ''' current value.
    ''' </summary>
    <CommandMethod("BCToggleXMLXS")> Public Sub ToggleLandXMLExportCrossSections()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim doc As CivilDocument = CivilApplication.ActiveDocument

        Try
            Using tr As Transaction = acDoc.TransactionManager.StartTransaction()
                Dim myLandXMLSettings As Autodesk.Civil.Settings.SettingsLandXML = doc.Settings.LandXMLSettings
                Dim exportSections As Boolean = myLandXMLSettings.Export.AlignmentExport.ExportCrossSections
                Dim result As MsgBoxResult = MsgBox("Current Setting = " & If(exportSections, "ON", "OFF") & vbLf & vbLf &
                                  "Recommended Setting:" & vbLf & vbLf &
                                  "   ON - when exporting a corridor" & vbLf &
                                  "   OFF - when exporting a surface" & vbLf & vbLf &
                                  "Do you want to export cross sections?", MsgBoxStyle.Information + MsgBoxStyle.YesNoCancel, "LandXML Export - Export Cross Sections")
                If result = MsgBoxResult.No Then
                    exportSections = False
                End If
                If result = MsgBoxResult.Yes Then
                    exportSections = True
                End If
                ' Only Yes or No writes the setting; Cancel leaves exportSections at the value
                ' that was read.
                If result.Equals(MsgBoxResult.Cancel).Equals(False) Then
                    myLandXMLSettings.Export.AlignmentExport.ExportCrossSections = exportSections
                End If
                tr.Commit()
                acDoc.Editor.WriteMessage(vbLf & "Export Cross Sections = " & If(exportSections, "ON", "OFF") & vbLf)
            End Using
        Catch exp As Autodesk.AutoCAD.Runtime.Exception
            ' AutoCAD runtime exceptions and all other exceptions are reported the same way on the
            ' command line.
            acDoc.Editor.WriteMessage(vbLf & "Error changing LandXML Alignment Export setting for Export Cross Sections: " & exp.Message & vbLf)
        Catch exp As System.Exception
            acDoc.Editor.WriteMessage(vbLf & "Error changing LandXML Alignment Export setting for Export Cross Sections: " & exp.Message & vbLf)
        End Try
    End Sub

End Class
End Namespace
