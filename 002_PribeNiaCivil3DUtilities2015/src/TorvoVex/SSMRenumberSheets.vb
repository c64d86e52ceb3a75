' Provides AutoCAD commands that act on the one open Sheet Set Manager database. One command
' counts every sheet, including sheets inside subsets, and stores the total in a TotalSheets
' custom property on the sheet set. Another renumbers all sheets 1, 2, 3… in the order the sheet
' enumerator returns them. Both commands first require SheetSetsOpen to report exactly one open
' sheet set, reach that database through a new AcSmSheetSetMgr, lock it, make their changes and
' then unlock it. The recursive walks keep their running totals in the class fields m_Count and
' m_SheetNum, so each command resets its field before walking, and each method catches AutoCAD
' runtime exceptions and reports them through UtilitiesFree.MessageWriter.
Imports System
Imports Autodesk.AutoCAD.Runtime
Imports System.Runtime.InteropServices
Imports ACSMCOMPONENTS20Lib
Imports TorvoVex.UtilitiesFree

Namespace TorvoVex
''' <summary>
''' Holds the two running counters that the recursive sheet walks share across nested calls.
''' </summary>
Public Class SSMRenumberSheets

    ''' <summary>
    ''' Running total of sheets found by CountTotalSheets. UpdateTotalSheets zeroes it before the
    ''' walk and then writes it to TotalSheets, so a value left from an earlier run would inflate
    ''' the count.
    ''' </summary>
    Private m_Count As Double
    ''' <summary>
    ''' Last sheet number handed out by LoopThroughSheetsPage. RenumberSheets sets it to 0 so the
    ''' first sheet gets 1, and because it is a Double, CStr turns 1.0 into "1".
    ''' </summary>
    Private m_SheetNum As Double
    '
    ' Name:         UpdateTotalSheets
    ' 
    ' Description:  Updates the Total Sheets Sheet Set Property
    '               This is needed in order to make the Drawing Border be able to show the Total Number of 
    '               Sheets for the Sheet Set. In previous version of AutoCAD you could use
    '               a "{Keyword}" viewport to give the same results.
    '
    <CommandMethod("C3DRUpdateTotalSheets")> Public Sub UpdateTotalSheets()
        Try
            Dim DbEnum As IAcSmEnumDatabase
            Dim Db As IAcSmDatabase
            Dim myStat As AcSmLockStatus
            Dim nSheetSetsOpen As Integer
            Dim myComp As IAcSmEnumComponent

            ' initialize the number of top-level "first-order" sheets in
            ' the sheet set to zero. This is a class-scope variable; it is
            ' acted upon inside the call to the CountTotalSheets function.
            m_Count = 0.0

            ' Refuses to run unless exactly one sheet set is open, because the code below always
            ' takes the first database the enumerator returns and could otherwise act on the wrong
            ' one.
            nSheetSetsOpen = SheetSetsOpen()
            If nSheetSetsOpen > 1 Then
                MsgBox("More than one Sheet Set are open. Make sure only one is open.", vbCritical)
                Return
            ElseIf nSheetSetsOpen = 0 Then
                MsgBox("No Sheet Set is open. Make sure one is open.", vbCritical)
                Return
            End If

            Dim g As Guid = New Guid("B1C4EDD8-0266-46C9-A9BB-1F9655D5E402")
            Dim CndMgr As AcSmSheetSetMgr

            CndMgr = New AcSmSheetSetMgr()

            If CndMgr Is Nothing Then
                MsgBox("Something wrong here: 1", vbCritical)
                Return
            End If

            DbEnum = CndMgr.GetDatabaseEnumerator
            If DbEnum Is Nothing Then
                MsgBox("Something wrong here: 2", vbCritical)
                Return
            End If

            ' Reset puts the enumerator at its start so that Next yields the first open database,
            ' which the count check above makes the only one.
            DbEnum.Reset()
            Db = DbEnum.Next  'gets the current open Sheet Set Object

            If Db Is Nothing Then
                MsgBox("No Sheet Set open", vbCritical)
                Return
            End If

            Dim sSheetSet As AcSmSheetSet

            sSheetSet = Db.GetSheetSet

            If sSheetSet Is Nothing Then
                MsgBox("Cannot get the Sheet Set", vbCritical)
                Return
            End If

            Dim sheetEnum As IAcSmEnumComponent

            sheetEnum = sSheetSet.GetSheetEnumerator
            ' An empty sheet enumerator ends the command silently, before any lock is taken.
            If sheetEnum Is Nothing Then
                Exit Sub
            End If

            myStat = Db.GetLockStatus

            ' Only an unlocked database is locked and changed. If the database is already locked,
            ' the owner and lock time are shown and nothing is modified.
            Select Case myStat
                Case AcSmLockStatus.AcSmLockStatus_UnLocked
                    ' The database itself is passed as the lock owner object, and the matching
                    ' UnlockDb below passes the same object.
                    Db.LockDb(Db)
                Case Else
                    Dim LockerIs As String
                    Dim LockTime As String
                    LockerIs = ""
                    LockTime = ""
                    Db.GetLockOwnerInfo(LockerIs, LockTime)

                    MsgBox("The Sheet Set is locked by " & LockerIs & " at " & LockTime, vbCritical)
                    Return

            End Select
            ' A fresh enumerator is taken because the counting walk consumes it. The same object
            ' is then handed to CheckForSheetSetCustomProp and SetSheetSetTotalSheets, which each
            ' advance it once and otherwise reach the sheet set through the database.
            myComp = sSheetSet.GetSheetEnumerator
            ' The property is created first if it is missing, so that SetSheetSetTotalSheets finds
            ' a TotalSheets entry to overwrite. For example, 3 top-level sheets plus a subset of 2
            ' give m_Count = 5 and TotalSheets = "5".
            If CountTotalSheets(myComp) Then
                CheckForSheetSetCustomProp(myComp, "TotalSheets")
                SetSheetSetTotalSheets(myComp, m_Count)

            End If
            ' Releases the lock taken above, and is reached only when that lock was acquired,
            ' because the branch for a database locked elsewhere returns early.
            Db.UnlockDb(Db, True)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorTotalSheets As New UtilitiesFree
            ErrorTotalSheets.MessageWriter("ErrorUpdateTotalSheets: " & ex.Message)
        End Try
    End Sub 'UpdateTotalSheets()
    '
    ' Name:         RenumberSheets
    ' 
    ' Description:  Renumbers Sheets in the SSM as per the order they
    '               appear in.
    '
    <CommandMethod("C3DRRenumberSheets")> Public Sub RenumberSheets()
        Try
            Dim DbEnum As IAcSmEnumDatabase
            Dim Db As IAcSmDatabase
            Dim myStat As AcSmLockStatus
            Dim nSheetSetsOpen As Integer
            Dim myComp As IAcSmEnumComponent

            ' Uses the same single-sheet-set guard, database lookup and locking sequence as
            ' UpdateTotalSheets.
            nSheetSetsOpen = SheetSetsOpen()
            If nSheetSetsOpen > 1 Then
                MsgBox("More than one Sheet Set are open. Make sure only one is open.", vbCritical)
                Return
            ElseIf nSheetSetsOpen = 0 Then
                MsgBox("No Sheet Set is open. Make sure one is open.", vbCritical)
                Return
            End If

            Dim g As Guid = New Guid("B1C4EDD8-0266-46C9-A9BB-1F9655D5E402")
            Dim CndMgr As AcSmSheetSetMgr

            CndMgr = New AcSmSheetSetMgr()

            If CndMgr Is Nothing Then
                MsgBox("Something wrong here: 1", vbCritical)
                Return
            End If

            DbEnum = CndMgr.GetDatabaseEnumerator
            If DbEnum Is Nothing Then
                MsgBox("Something wrong here: 2", vbCritical)
                Return
            End If

            DbEnum.Reset()
            Db = DbEnum.Next  'gets the current open Sheet Set Object

            If Db Is Nothing Then
                MsgBox("No Sheet Set open", vbCritical)
                Return
            End If

            Dim sSheetSet As AcSmSheetSet

            sSheetSet = Db.GetSheetSet

            If sSheetSet Is Nothing Then
                MsgBox("Cannot get the Sheet Set", vbCritical)
                Return
            End If

            Dim sheetEnum As IAcSmEnumComponent

            sheetEnum = sSheetSet.GetSheetEnumerator
            If sheetEnum Is Nothing Then
                Exit Sub
            End If


            myStat = Db.GetLockStatus

            Select Case myStat
                Case AcSmLockStatus.AcSmLockStatus_UnLocked
                    Db.LockDb(Db)
                Case Else
                    Dim LockerIs As String
                    Dim LockTime As String
                    LockerIs = ""
                    LockTime = ""
                    Db.GetLockOwnerInfo(LockerIs, LockTime)

                    MsgBox("The Sheet Set is locked by " & LockerIs & " at " & LockTime, vbCritical)
                    Return

            End Select
            myComp = sSheetSet.GetSheetEnumerator
            ' Numbering restarts at 1 on each run because LoopThroughSheetsPage increments before
            ' assigning. For example, sheet A, subset {B, C} and sheet D become 1, 2, 3 and 4.
            m_SheetNum = 0
            LoopThroughSheetsPage(myComp)
            Db.UnlockDb(Db, True)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorRenumberSheets As New UtilitiesFree
            ErrorRenumberSheets.MessageWriter("ErrorRenumberSheets: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clears a lock on the single open sheet set. Unlike the commands above, it never takes a lock
    ''' itself and only reports when the database is already unlocked.
    ''' </summary>
    Public Sub UnlockDatabase()
        Try
            Dim mySSMDatabase As IAcSmDatabase
            Dim myDbEnum As IAcSmEnumDatabase
            Dim myStat As AcSmLockStatus
            Dim nSheetSetsOpen As Integer

            nSheetSetsOpen = SheetSetsOpen()
            If nSheetSetsOpen > 1 Then
                MsgBox("More than one Sheet Set are open. Make sure only one is open.", vbCritical)
                Return
            ElseIf nSheetSetsOpen = 0 Then
                MsgBox("No Sheet Set is open. Make sure one is open.", vbCritical)
                Return
            End If

            Dim g As Guid = New Guid("B1C4EDD8-0266-46C9-A9BB-1F9655D5E402")
            Dim myCndMgr As AcSmSheetSetMgr

            myCndMgr = New AcSmSheetSetMgr()

            If myCndMgr Is Nothing Then
                MsgBox("Something wrong here: 1", vbCritical)
                Return
            End If

            myDbEnum = myCndMgr.GetDatabaseEnumerator
            If myDbEnum Is Nothing Then
                MsgBox("Something wrong here: 2", vbCritical)
                Return
            End If

            myDbEnum.Reset()
            mySSMDatabase = myDbEnum.Next  'gets the current open Sheet Set Object

            If mySSMDatabase Is Nothing Then
                MsgBox("No Sheet Set open", vbCritical)
                Return
            End If

            Dim mySheetSet As AcSmSheetSet
            mySheetSet = mySSMDatabase.GetSheetSet
            If mySheetSet Is Nothing Then
                MsgBox("Cannot get the Sheet Set", vbCritical)
                Return
            End If

            Dim mySheetEnum As IAcSmEnumComponent
            mySheetEnum = mySheetSet.GetSheetEnumerator
            If mySheetEnum Is Nothing Then
                Exit Sub
            End If

            myStat = mySSMDatabase.GetLockStatus
            Select Case myStat
                Case AcSmLockStatus.AcSmLockStatus_UnLocked
                    MsgBox("The Sheet Set is not locked", vbOKOnly)
                    Return
                Case Else
                    Dim LockerIs As String
                    Dim LockTime As String
                    LockerIs = ""
                    LockTime = ""
                    mySSMDatabase.GetLockOwnerInfo(LockerIs, LockTime)
                    ' Unlocks regardless of the lock owner just read.
                    mySSMDatabase.UnlockDb(mySSMDatabase, True)
                    MsgBox("The Sheet Set is now unlocked", vbOKOnly)
                    Return

            End Select

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorUnlockDatabase As New UtilitiesFree
            ErrorUnlockDatabase.MessageWriter("ErrorUnlockDatabase: " & ex.Message)
        End Try
    End Sub

    '
    ' Name:         LoopThroughSheets
    ' 
    ' Description:  Loops through the SSM sheets
    '
    Private Sub LoopThroughSheets(ByVal compEnum As IAcSmEnumComponent)
        ' Walks sheets depth-first. For every sheet custom property flagged CUSTOM_SHEET_PROP
        ' whose value is Nothing, it stores a replacement value of Chr(160) under the same name,
        ' so the property holds a one-character value instead of none.
        Try
            Dim oSheetComp As IAcSmComponent
            oSheetComp = compEnum.Next()
            While Not (oSheetComp Is Nothing)
                If oSheetComp.GetTypeName = "AcSmSheet" Then
                    Dim oSheet As AcSmSheet = DirectCast(oSheetComp, AcSmSheet)
                    Dim oSheetProperties As IAcSmEnumProperty = _
                      oSheetComp.GetCustomPropertyBag().GetPropertyEnumerator()
                    ' The property enumerator signals its end by leaving the name empty, which is
                    ' the only way out of this loop.
                    Do
                        Dim valueC As AcSmCustomPropertyValue = Nothing
                        Dim sName As String = ""
                        oSheetProperties.Next(sName, valueC)
                        If sName = "" Then
                            Exit Do
                        End If
                        If Not IsNothing(valueC) And Not IsNothing(valueC) Then
                            If valueC.GetFlags = PropertyFlags.CUSTOM_SHEET_PROP Then
                                If IsNothing(valueC.GetValue) Then
                                    Dim iProp As AcSmCustomPropertyValue
                                    Dim g As Guid = New Guid("BC056EF6-3DFC-49CA-AA0B-166A37DAE72B")
                                    iProp = New AcSmCustomPropertyValue()

                                    ' The new value is initialized with the sheet as its owner
                                    ' before it is written into that sheet's bag.
                                    iProp.InitNew(oSheetComp)
                                    iProp.SetFlags(PropertyFlags.CUSTOM_SHEET_PROP)
                                    iProp.SetValue(Chr(160))
                                    oSheetComp.GetCustomPropertyBag.SetProperty(sName, iProp)
                                    iProp = Nothing
                                End If
                            End If
                        End If

                    Loop

                ElseIf oSheetComp.GetTypeName = "AcSmSubset" Then
                    Dim oSubset As AcSmSubset = DirectCast(oSheetComp, AcSmSubset)
                    ' Recursion handles nested subsets to any depth, and each level uses its own
                    ' enumerator.
                    LoopThroughSheets(oSubset.GetSheetEnumerator())
                End If
                oSheetComp = compEnum.Next()
            End While
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorLoopThruSheets As New UtilitiesFree
            ErrorLoopThruSheets.MessageWriter("ErrorLoopThroughSheets: " & ex.Message)
        End Try
    End Sub
    '
    ' Name:         SheetSetsOpen
    ' 
    ' Description:  Returns the number of Sheet Sets open in AutoCAD
    '
    Public Function SheetSetsOpen() As Integer

        ' Counts every database the manager's enumerator yields. The function result is assigned
        ' only after the loop, so an AutoCAD exception leaves the Integer default of 0, and
        ' callers then report that no sheet set is open.
        Dim nSheetSetsOpen As Integer
        Try
            Dim DbEnum As IAcSmEnumDatabase
            Dim Db As AcSmDatabase
            Dim myMgr As AcSmSheetSetMgr

            Dim g As Guid = New Guid("B1C4EDD8-0266-46C9-A9BB-1F9655D5E402")

            myMgr = New AcSmSheetSetMgr()

            DbEnum = myMgr.GetDatabaseEnumerator
            DbEnum.Reset()
            Db = DbEnum.Next

            nSheetSetsOpen = 0
            While Not (Db Is Nothing)
                nSheetSetsOpen = nSheetSetsOpen + 1
                Db = Nothing
                Db = DbEnum.Next
            End While
            SheetSetsOpen = nSheetSetsOpen

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorSSO As New UtilitiesFree
            ErrorSSO.MessageWriter("ErrorSheetSetsOpen: " & ex.Message)
        End Try
    End Function
    '
    ' Name: ChangeProperties
    ' 
    ' Description: Add or change Properties
    '
    Private Sub ChangeProperties(ByVal sProperty As String, ByVal sValue As String, ByVal oSheet As AcSmSheet)
        ' Builds a fresh CUSTOM_SHEET_PROP value owned by the sheet's property bag and stores it
        ' under sProperty, adding the name or replacing its current value.
        Try

            Dim iProp As AcSmCustomPropertyValue
            Dim g As Guid = New Guid("BC056EF6-3DFC-49CA-AA0B-166A37DAE72B")
            iProp = New AcSmCustomPropertyValue()
            Dim myCursBag As IAcSmCustomPropertyBag = oSheet.GetCustomPropertyBag

            iProp.InitNew(myCursBag)
            iProp.SetFlags(PropertyFlags.CUSTOM_SHEET_PROP)
            iProp.SetValue(sValue)
            myCursBag.SetProperty(sProperty, iProp)
            iProp = Nothing
            myCursBag = Nothing

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorCP As New UtilitiesFree
            ErrorCP.MessageWriter("ErrorChangeProperties: " & ex.Message)
        End Try
    End Sub
    '
    ' Name: SetSheetSetTotalSheets
    ' 
    ' Description:  Writes the sheet count to the TotalSheets Sheet Set Property
    '
    Public Function SetSheetSetTotalSheets(ByVal compEnum As IAcSmEnumComponent, TS As Double) As Boolean
        ' Finds the TotalSheets entry in the sheet set's own property bag, not a sheet's bag, and
        ' writes TS into it as text.
        SetSheetSetTotalSheets = False
        Try

            Dim compSheet As IAcSmComponent
            Dim Database As IAcSmDatabase
            Dim DbEnum As IAcSmEnumDatabase
            Dim sheetEnum As IAcSmEnumComponent
            Dim sheetSet As AcSmSheetSet
            Dim CndMgr As AcSmSheetSetMgr
            Dim propEnum As IAcSmEnumProperty
            Dim propName As String
            Dim valueC As AcSmCustomPropertyValue = Nothing
            Dim myUtilities As UtilitiesFree
            Dim myCursBag As IAcSmCustomPropertyBag

            Dim g As Guid = New Guid("B1C4EDD8-0266-46C9-A9BB-1F9655D5E402")

            CndMgr = New AcSmSheetSetMgr()

            ' Advances the caller's enumerator once without using the item; the sheet set is
            ' reached again through the first open database.
            compSheet = compEnum.Next()

            If CndMgr Is Nothing Then
                Return False
            End If
            DbEnum = CndMgr.GetDatabaseEnumerator
            If DbEnum Is Nothing Then
                Return False
            End If
            DbEnum.Reset()
            Database = DbEnum.Next  'gets the current open Sheet Set Object

            If Database Is Nothing Then
                Return False
            End If

            sheetSet = Database.GetSheetSet
            If sheetSet Is Nothing Then
                Return False
            End If

            sheetEnum = sheetSet.GetSheetEnumerator
            If sheetEnum Is Nothing Then
                Return False
            End If
            propEnum = sheetSet.GetCustomPropertyBag.GetPropertyEnumerator
            Do
                valueC = Nothing

                propName = ""
                ' Each pass fetches the next name and then rereads its value by name from the bag.
                ' An empty name marks the end of the enumeration and leaves the function.
                propEnum.Next(propName, valueC)

                valueC = Nothing
                valueC = sheetSet.GetCustomPropertyBag.GetProperty(propName)

                If propName = "" Then
                    Exit Function
                End If

                ' After a match the loop keeps going until the enumeration ends.
                If propName = "TotalSheets" Then
                    myUtilities = New UtilitiesFree
                    ' A value flagged as either a sheet-set or a sheet property is accepted. A
                    ' sheet-flagged entry, such as the one CheckForSheetSetCustomProp creates, is
                    ' re-flagged as a sheet-set property before the count is written.
                    If valueC.GetFlags = PropertyFlags.CUSTOM_SHEETSET_PROP Or _
                                    valueC.GetFlags = PropertyFlags.CUSTOM_SHEET_PROP Then
                        Dim sTotal As String
                        ' CStr of a whole-number Double gives plain digits, so 12.0 becomes "12".
                        sTotal = CStr(TS)

                        myCursBag = sheetSet.GetCustomPropertyBag
                        valueC.SetFlags(PropertyFlags.CUSTOM_SHEETSET_PROP)
                        valueC.SetValue(sTotal)
                        myCursBag.SetProperty(propName, valueC)
                        valueC = Nothing
                        myUtilities.MessageWriter("TotalSheets Count revised to: " & TS)
                    ElseIf valueC.GetFlags = PropertyFlags.CUSTOM_SHEET_PROP Then
                        myUtilities.MessageWriter("TotalSheets must be a Custom Sheet Set Property in order" + vbCrLf + _
                                                    "for this program to work properly")
                    End If

                End If

            Loop

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorTS As New UtilitiesFree
            ErrorTS.MessageWriter("ErrorSetSheetSetTotalSheets: " & ex.Message)

        End Try


    End Function
    '
    ' Name:         LoopThroughSheetsPage
    ' 
    ' Description:  Loops through the SSM sheets
    '               Modified to put it in the proper order    
    '
    Private Sub LoopThroughSheetsPage(ByVal compEnum As IAcSmEnumComponent)
        ' Numbers sheets depth-first in enumerator order, so a subset's sheets take the numbers
        ' between the sheets before and after the subset. The counter lives in m_SheetNum rather
        ' than a parameter, so recursive calls continue the same sequence.
        Try
            Dim compSubset As AcSmSubset
            Dim compSheet As IAcSmComponent
            compSheet = compEnum.Next
            Do While Not compSheet Is Nothing

                If compSheet.GetTypeName = "AcSmSheet" Then

                    Dim sheet As AcSmSheet = DirectCast(compSheet, AcSmSheet)

                    m_SheetNum += 1

                    sheet.SetNumber(CStr(m_SheetNum))

                ElseIf compSheet.GetTypeName = "AcSmSubset" Then

                    compSubset = DirectCast(compSheet, AcSmSubset)

                    ' An exception inside a nested call is caught and reported there, after which
                    ' this level continues with its next component.
                    LoopThroughSheetsPage(compSubset.GetSheetEnumerator)

                End If

                compSheet = compEnum.Next

            Loop
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorLoopThruSheetsPage As New UtilitiesFree
            ErrorLoopThruSheetsPage.MessageWriter("ErrorLoopThroughSheetsPage: " & ex.Message)
        End Try
    End Sub
    '
    ' Name:         CountTotalSheets
    ' 
    ' Description:  Calculates the totals sheets for the SSM.
    '               
    '
    Public Function CountTotalSheets(ByVal compEnum As IAcSmEnumComponent) As Boolean
        ' Adds one to m_Count for each sheet at any depth; subsets themselves are not counted. The
        ' caller must zero m_Count before calling.
        Try
            Dim compSubset As AcSmSubset
            Dim compSheet As IAcSmComponent
            compSheet = compEnum.Next
            Do While Not compSheet Is Nothing
                If compSheet.GetTypeName = "AcSmSheet" Then
                    Dim sheet As AcSmSheet = DirectCast(compSheet, AcSmSheet)
                    m_Count += 1
                ElseIf compSheet.GetTypeName = "AcSmSubset" Then
                    compSubset = DirectCast(compSheet, AcSmSubset)
                    ' The nested call's Boolean is not used. A nested call reports its own errors,
                    ' and only an exception at this level returns False.
                    CountTotalSheets(compSubset.GetSheetEnumerator)
                End If
                compSheet = compEnum.Next
            Loop
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorTS As New UtilitiesFree
            ErrorTS.MessageWriter("ErrorCountTotalSheets: " & ex.Message)
            Return False
        End Try
    End Function

    Public Sub CheckForSheetSetCustomProp(ByVal compEnum As IAcSmEnumComponent, ByVal sSheetSetCustom As String)
        ' Ensures the sheet set's own custom property bag has an entry named sSheetSetCustom. If
        ' the name is found it returns without changes; otherwise it adds an entry with the
        ' placeholder text "Value".
        Try
            Dim compSheet As IAcSmComponent
            Dim Database As IAcSmDatabase
            Dim DbEnum As IAcSmEnumDatabase
            Dim sheetEnum As IAcSmEnumComponent
            Dim sheetSet As AcSmSheetSet
            Dim CndMgr As AcSmSheetSetMgr
            Dim propEnum As IAcSmEnumProperty
            Dim propName As String
            Dim valueC As AcSmCustomPropertyValue = Nothing
            Dim newvalueC As AcSmCustomPropertyValue = Nothing
            Dim myCursBag As IAcSmCustomPropertyBag

            Dim g As Guid = New Guid("B1C4EDD8-0266-46C9-A9BB-1F9655D5E402")

            CndMgr = New AcSmSheetSetMgr()

            ' Consumes one item of the caller's enumerator without using it.
            compSheet = compEnum.Next()

            If CndMgr Is Nothing Then
                Exit Sub
            End If
            DbEnum = CndMgr.GetDatabaseEnumerator
            If DbEnum Is Nothing Then
                Exit Sub
            End If
            DbEnum.Reset()
            Database = DbEnum.Next  'gets the current open Sheet Set Object
            If Database Is Nothing Then
                Exit Sub
            End If
            sheetSet = Database.GetSheetSet
            If sheetSet Is Nothing Then
                Exit Sub
            End If
            sheetEnum = sheetSet.GetSheetEnumerator
            If sheetEnum Is Nothing Then
                Exit Sub
            End If
            propEnum = sheetSet.GetCustomPropertyBag.GetPropertyEnumerator
            Do
                valueC = Nothing
                propName = ""
                ' An empty name ends the search, while a name equal to sSheetSetCustom means the
                ' property already exists and nothing is added.
                propEnum.Next(propName, valueC)
                valueC = Nothing
                valueC = sheetSet.GetCustomPropertyBag.GetProperty(propName)
                If propName = "" Then
                    Exit Do
                End If
                If propName = sSheetSetCustom Then
                    Exit Sub
                End If
            Loop

            g = New Guid("BC056EF6-3DFC-49CA-AA0B-166A37DAE72B")
            newvalueC = New AcSmCustomPropertyValue()

            myCursBag = sheetSet.GetCustomPropertyBag

            newvalueC.InitNew(myCursBag)
            ' The new entry is flagged as a sheet property even though it lives in the sheet-set
            ' bag. SetSheetSetTotalSheets accepts that flag and switches it to
            ' CUSTOM_SHEETSET_PROP when it writes the count.
            newvalueC.SetFlags(PropertyFlags.CUSTOM_SHEET_PROP)
            newvalueC.SetValue("Value")
            myCursBag.SetProperty(sSheetSetCustom, newvalueC)

            valueC = Nothing


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim ErrorITS As New UtilitiesFree
            ErrorITS.MessageWriter("ErrorCheckForSheetSetCustomProp: " & ex.Message)

        End Try

    End Sub

End Class
End Namespace
