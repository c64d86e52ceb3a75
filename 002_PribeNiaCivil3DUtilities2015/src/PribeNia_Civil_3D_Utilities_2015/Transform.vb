' Shows, stores, restores, imports and exports a Civil 3D drawing's coordinate zone and
' transformation settings, and keeps three copies of every setting in parallel arrays indexed by
' slot. Slot 0 holds the drawing's live settings, slot 1 the copy kept in an Xrecord inside the
' drawing, and slot 2 a copy imported from a .grid.info.txt text file. On load the saved and
' current settings are read and shown in two labels. Saving copies slot 0 into the Xrecord and
' then re-reads slot 1, and restoring writes slot 1 or 2 into the drawing and then re-reads slot
' 0. Saving and restoring both refuse a slot that has not been read or that failed to read.
Namespace PribeNia_Civil_3D_Utilities_2015
Public Class Transform
    ''' <summary>
    ''' Each array has indices 0 to 2, one per slot. A slot is usable only when its tsRead is True
    ''' and its tsError is False, and every consumer tests both flags, because the two readers of
    ''' the drawing set tsRead to True even when the read failed.
    ''' </summary>
    Dim tsRead(2), tsError(2) As Boolean
    ''' <summary>
    ''' Besides a real zone code, an entry can hold the marker text "No saved settings" or "Unknown
    ''' state, unable to read". TransformSettingsString turns the first marker into a one-line
    ''' summary.
    ''' </summary>
    Dim tsCode(2) As String
    Dim tsApplyTransform(2), tsApplySeaLevel(2) As Boolean
    Dim tsSeaLevelElevation(2) As Double
    ''' <summary>
    ''' The enum is stored in the Xrecord as a 32-bit integer and in the text file as its member
    ''' name, so each reader has its own conversion.
    ''' </summary>
    Dim tsGridScaleFactorType(2) As Autodesk.Civil.Settings.GridScaleFactorType
    Dim tsGridScaleFactor(2) As Double
    ''' <summary>
    ''' Y is the northing and X the easting. File keys ending in _N fill the Y arrays and keys
    ''' ending in _E fill the X arrays, while Point2d values are built as (X, Y).
    ''' </summary>
    Dim tsLocalY(2), tsLocalX(2) As Double
    Dim tsReferenceY(2), tsReferenceX(2) As Double
    Dim tsRotationType(2) As Autodesk.Civil.Settings.SpecifyRotationType
    Dim tsRotationLocalY(2), tsRotationLocalX(2) As Double
    Dim tsRotationReferenceY(2), tsRotationReferenceX(2) As Double
    ''' <summary>
    ''' Both angles and both rotation points are kept whatever the rotation type is, so that a
    ''' restore can write the values for the mode that is not active as well.
    ''' </summary>
    Dim tsRotationNorth(2), tsRotationAzimuth(2) As Double
    ''' <summary>
    ''' This format gives six decimal places in the summaries, so a scale of 1.5 shows as 1.500000.
    ''' </summary>
    Private Const DisplayAccuracy As String = "0.000000"
    ''' <summary>
    ''' Folder of the add-in assembly, without a trailing separator; an assembly at X\Tools\add.dll
    ''' gives X\Tools. OpenHelp looks for a Help subfolder here.
    ''' </summary>
    Dim ProgramLocation As String = System.Reflection.Assembly.GetExecutingAssembly.Location.Substring(0, System.Reflection.Assembly.GetExecutingAssembly.Location.LastIndexOf(System.IO.Path.DirectorySeparatorChar))
    ''' <summary>
    ''' Captured once in Transform_Load. Every transaction and file-name check in the class works
    ''' against the document that was active when the form loaded.
    ''' </summary>
    Dim AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document

    ''' <summary>
    ''' Opens a file from the Help subfolder of ProgramLocation with its associated program. A blank
    ''' or whitespace-only name, a missing file, or a failed launch each ends with a notice rather
    ''' than an exception.
    ''' </summary>
    Private Sub OpenHelp(ByVal strHLPName As String)
        If strHLPName.Trim.Length = 0 Then
            MessageBox.Show("A valid filename was not specified.", "Notice", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        ' The full path is ProgramLocation\Help\strHLPName, and the same path is rebuilt for the
        ' launch and for both messages.
        If Not (System.IO.File.Exists(System.IO.Path.Combine(ProgramLocation, "Help", strHLPName))) Then
            MessageBox.Show("Could not locate help file:" & vbLf & vbLf & "Name: " & strHLPName & vbLf & "Location: " & System.IO.Path.Combine(ProgramLocation, "Help"), "Notice", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Else
            Try
                Dim myProcess As New Process
                Dim myProcessInfo As New ProcessStartInfo(System.IO.Path.Combine(ProgramLocation, "Help", strHLPName))
                ' Shell execution lets Windows pick the program registered for the file's
                ' extension, such as a browser for .mht.
                myProcessInfo.UseShellExecute = True
                myProcessInfo.WindowStyle = ProcessWindowStyle.Normal
                myProcess.StartInfo = myProcessInfo
                myProcess.Start()
            Catch
                MessageBox.Show("Could not open help file:" & vbLf & vbLf & "Name: " & strHLPName & vbLf & "Location: " & System.IO.Path.Combine(ProgramLocation, "Help"), "Notice", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Builds the multi-line summary used by both labels and the restore prompts, with each group
    ''' of values separated by a blank line. For example, zone "." with the transform off gives
    ''' "Zone: No Datum, No Projection", a blank line, then "Transform: OFF", and nothing more.
    ''' </summary>
    Private Function TransformSettingsString(ByVal tsCode As String, ByVal tsApplyTransform As Boolean, ByVal tsApplySeaLevel As Boolean, ByVal tsSeaLevelElevation As Double, ByVal tsGridScaleFactorType As Autodesk.Civil.Settings.GridScaleFactorType, ByVal tsGridScaleFactor As Double, ByVal tsLocalY As Double, ByVal tsLocalX As Double, ByVal tsReferenceY As Double, ByVal tsReferenceX As Double, ByVal tsRotationType As Autodesk.Civil.Settings.SpecifyRotationType, ByVal tsRotationLocalY As Double, ByVal tsRotationLocalX As Double, ByVal tsRotationReferenceY As Double, ByVal tsRotationReferenceX As Double, ByVal tsRotationNorth As Double, ByVal tsRotationAzimuth As Double) As String
        Dim returnvalue As String
        ' This marker comes from ReadSavedSettings when the drawing has no Xrecord, and it
        ' replaces the whole summary.
        If tsCode = "No saved settings" Then
            returnvalue = "No saved settings"
        Else
            returnvalue = "Zone: "
            ' A zone code of a single dot is shown as having no datum and no projection.
            returnvalue = returnvalue & If(tsCode = ".", "No Datum, No Projection", tsCode)
            returnvalue = returnvalue & vbLf
            returnvalue = returnvalue & vbLf & "Transform: " & If(tsApplyTransform, "ON", "OFF")
            ' When the transform is off, the sea-level, grid-scale, reference and rotation lines
            ' are all left out.
            If tsApplyTransform Then
                returnvalue = returnvalue & vbLf
                returnvalue = returnvalue & vbLf & "Sea level scale factor: " & If(tsApplySeaLevel, "ON (elev: " & CStr(tsSeaLevelElevation) & ")", "OFF")
                returnvalue = returnvalue & vbLf
                ' Three enum values are tested by name, and any other value falls through to
                ' "Prismoidal Formula".
                returnvalue = returnvalue & vbLf & "Grid scale factor: " & If(tsGridScaleFactorType = Autodesk.Civil.Settings.GridScaleFactorType.UserDefined, "User-Defined", If(tsGridScaleFactorType = Autodesk.Civil.Settings.GridScaleFactorType.ReferencePoint, "Reference Point", If(tsGridScaleFactorType = Autodesk.Civil.Settings.GridScaleFactorType.Unity, "Unity", "Prismoidal Formula"))) & " (scale: " & tsGridScaleFactor.ToString(DisplayAccuracy) & ")"
                returnvalue = returnvalue & vbLf
                ' Values are printed northing first. A local reference with Y 5000 and X 1000
                ' shows as "5000.000000, 1000.000000".
                returnvalue = returnvalue & vbLf & "Reference NE local: " & tsLocalY.ToString(DisplayAccuracy) & ", " & tsLocalX.ToString(DisplayAccuracy)
                returnvalue = returnvalue & vbLf & "Reference NE grid:   " & tsReferenceY.ToString(DisplayAccuracy) & ", " & tsReferenceX.ToString(DisplayAccuracy)
                returnvalue = returnvalue & vbLf
                ' Only the values for the active rotation mode are shown: the two rotation points
                ' for Point mode, otherwise the two angles.
                If tsRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Point Then
                    returnvalue = returnvalue & vbLf & "Rotation Pnt NE local: " & tsRotationLocalY.ToString(DisplayAccuracy) & ", " & tsRotationLocalX.ToString(DisplayAccuracy)
                    returnvalue = returnvalue & vbLf & "Rotation Pnt NE grid:   " & tsRotationReferenceY.ToString(DisplayAccuracy) & ", " & tsRotationReferenceX.ToString(DisplayAccuracy)
                Else
                    returnvalue = returnvalue & vbLf & "Rotation angle to north: " & tsRotationNorth.ToString(DisplayAccuracy)
                    returnvalue = returnvalue & vbLf & "Rotation angle azimuth:  " & tsRotationAzimuth.ToString(DisplayAccuracy)
                End If

            End If

        End If
        Return returnvalue
    End Function
    ''' <summary>
    ''' Writes the settings held in slot Which (1 or 2) into the drawing's Civil settings and then
    ''' refreshes slot 0 and its label. It returns True only when the slot was usable and every
    ''' write ran to the end without an exception reaching the outer Try blocks.
    ''' </summary>
    Private Function RestoreSettings(ByVal Which As Integer) As Boolean
        Dim returnvalue As Boolean
        returnvalue = False

        Try
            ' The transaction is committed even after the inner Catch has shown an error, so
            ' settings written before a failure stay in the drawing.
            Using ThisTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = AcadDoc.TransactionManager.StartTransaction
                Dim CivilDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
                Dim SettingsDrawing As Autodesk.Civil.Settings.SettingsDrawing = CivilDoc.Settings.DrawingSettings
                Try
                    ' A slot that is unread or in error is skipped silently, leaving the return
                    ' value False.
                    If Not tsError(Which) Then
                        If tsRead(Which) Then
                            SettingsDrawing.UnitZoneSettings.CoordinateSystemCode = tsCode(Which)

                            SettingsDrawing.ApplyTransformSettings = tsApplyTransform(Which)
                            ' Transform on: the settings are written directly, and
                            ' ApplyTransformSettings stays on afterwards.
                            If tsApplyTransform(Which) Then
                                SettingsDrawing.TransformationSettings.ApplySeaLevelScaleFactor = tsApplySeaLevel(Which)
                                If tsApplySeaLevel(Which) Then
                                    SettingsDrawing.TransformationSettings.SeaLevelScaleElevation = tsSeaLevelElevation(Which)
                                Else
                                    ' Sea-level scaling is off in the slot, but its elevation is
                                    ' still carried over. The flag is switched on just long enough
                                    ' to write the elevation, and Finally switches it back off
                                    ' even if the write throws.
                                    Try
                                        SettingsDrawing.TransformationSettings.ApplySeaLevelScaleFactor = True
                                        SettingsDrawing.TransformationSettings.SeaLevelScaleElevation = tsSeaLevelElevation(Which)
                                    Catch
                                    Finally
                                        SettingsDrawing.TransformationSettings.ApplySeaLevelScaleFactor = False
                                    End Try
                                End If
                                SettingsDrawing.TransformationSettings.GridScaleFactorComputation = tsGridScaleFactorType(Which)
                                SettingsDrawing.TransformationSettings.GridScaleFactor = tsGridScaleFactor(Which)
                                ' The arrays hold northing as Y and easting as X, so Y 5000 and X
                                ' 1000 become Point2d(1000, 5000).
                                SettingsDrawing.TransformationSettings.LocalReferencePoint = New Autodesk.AutoCAD.Geometry.Point2d(tsLocalX(Which), tsLocalY(Which))
                                SettingsDrawing.TransformationSettings.GridReferencePoint = New Autodesk.AutoCAD.Geometry.Point2d(tsReferenceX(Which), tsReferenceY(Which))
                                SettingsDrawing.TransformationSettings.SpecifyRotationType = tsRotationType(Which)
                                ' Point mode: the two angles are written under Azimuth mode first,
                                ' and Finally puts the mode back to Point before the rotation
                                ' points are written. The drawing therefore ends in Point mode
                                ' with both sets of values stored.
                                If tsRotationType(Which) = Autodesk.Civil.Settings.SpecifyRotationType.Point Then
                                    Try
                                        SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Azimuth
                                        SettingsDrawing.TransformationSettings.RotationToGridAzimuth = tsRotationAzimuth(Which)
                                        SettingsDrawing.TransformationSettings.RotationToGridNorth = tsRotationNorth(Which)
                                    Catch
                                    Finally
                                        SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Point
                                    End Try
                                    SettingsDrawing.TransformationSettings.LocalRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationLocalX(Which), tsRotationLocalY(Which))
                                    SettingsDrawing.TransformationSettings.GridRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationReferenceX(Which), tsRotationReferenceY(Which))
                                Else
                                    ' Angle mode is the mirror case: the rotation points are
                                    ' written under Point mode first, and Finally switches back to
                                    ' Azimuth before the angles are written.
                                    Try
                                        SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Point
                                        SettingsDrawing.TransformationSettings.LocalRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationLocalX(Which), tsRotationLocalY(Which))
                                        SettingsDrawing.TransformationSettings.GridRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationReferenceX(Which), tsRotationReferenceY(Which))
                                    Catch
                                    Finally
                                        SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Azimuth
                                    End Try

                                    SettingsDrawing.TransformationSettings.RotationToGridAzimuth = tsRotationAzimuth(Which)
                                    SettingsDrawing.TransformationSettings.RotationToGridNorth = tsRotationNorth(Which)
                                End If
                            Else
                                ' Transform off in the slot: the transform is switched on
                                ' temporarily so that every transformation value can still be
                                ' written, using the same sea-level and rotation sequences as the
                                ' branch above.
                                Try
                                    SettingsDrawing.ApplyTransformSettings = True
                                    SettingsDrawing.TransformationSettings.ApplySeaLevelScaleFactor = tsApplySeaLevel(Which)
                                    If tsApplySeaLevel(Which) Then
                                        SettingsDrawing.TransformationSettings.SeaLevelScaleElevation = tsSeaLevelElevation(Which)
                                    Else
                                        Try
                                            SettingsDrawing.TransformationSettings.ApplySeaLevelScaleFactor = True
                                            SettingsDrawing.TransformationSettings.SeaLevelScaleElevation = tsSeaLevelElevation(Which)
                                        Catch
                                        Finally
                                            SettingsDrawing.TransformationSettings.ApplySeaLevelScaleFactor = False
                                        End Try
                                    End If
                                    SettingsDrawing.TransformationSettings.GridScaleFactorComputation = tsGridScaleFactorType(Which)
                                    SettingsDrawing.TransformationSettings.GridScaleFactor = tsGridScaleFactor(Which)
                                    SettingsDrawing.TransformationSettings.LocalReferencePoint = New Autodesk.AutoCAD.Geometry.Point2d(tsLocalX(Which), tsLocalY(Which))
                                    SettingsDrawing.TransformationSettings.GridReferencePoint = New Autodesk.AutoCAD.Geometry.Point2d(tsReferenceX(Which), tsReferenceY(Which))
                                    SettingsDrawing.TransformationSettings.SpecifyRotationType = tsRotationType(Which)
                                    If tsRotationType(Which) = Autodesk.Civil.Settings.SpecifyRotationType.Point Then
                                        Try
                                            SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Azimuth
                                            SettingsDrawing.TransformationSettings.RotationToGridAzimuth = tsRotationAzimuth(Which)
                                            SettingsDrawing.TransformationSettings.RotationToGridNorth = tsRotationNorth(Which)
                                        Catch
                                        Finally
                                            SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Point
                                        End Try
                                        SettingsDrawing.TransformationSettings.LocalRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationLocalX(Which), tsRotationLocalY(Which))
                                        SettingsDrawing.TransformationSettings.GridRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationReferenceX(Which), tsRotationReferenceY(Which))
                                    Else
                                        Try
                                            SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Point
                                            SettingsDrawing.TransformationSettings.LocalRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationLocalX(Which), tsRotationLocalY(Which))
                                            SettingsDrawing.TransformationSettings.GridRotationPoint = New Autodesk.AutoCAD.Geometry.Point2d(tsRotationReferenceX(Which), tsRotationReferenceY(Which))
                                        Catch
                                        Finally
                                            SettingsDrawing.TransformationSettings.SpecifyRotationType = Autodesk.Civil.Settings.SpecifyRotationType.Azimuth
                                        End Try

                                        SettingsDrawing.TransformationSettings.RotationToGridAzimuth = tsRotationAzimuth(Which)
                                        SettingsDrawing.TransformationSettings.RotationToGridNorth = tsRotationNorth(Which)
                                    End If
                                Catch
                                Finally
                                    ' Turning the transform back off has its own Try, so a failure
                                    ' here cannot skip setting the return value to True.
                                    Try
                                        SettingsDrawing.ApplyTransformSettings = False
                                    Catch
                                    End Try
                                End Try
                            End If
                            ' Reached only when no exception escaped the writes. Exceptions
                            ' swallowed by the nested Try blocks above do not stop it.
                            returnvalue = True
                        End If
                    End If


                Catch
                    ' This message shows when a write outside the nested Try blocks throws, and
                    ' the method then returns False.
                    MsgBox("Error updating transformation settings", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
                End Try

                ThisTransaction.Commit()
            End Using
        Catch
            MsgBox("Error updating transformation settings", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")

        End Try
        ' Runs whether or not the restore worked, so slot 0 and lblInfo always show what the
        ' drawing now holds.
        ReadCurrentSettings()
        Return returnvalue
    End Function
    ''' <summary>
    ''' Loads slot 1 from the Xrecord stored under the key "BCTransformationSettings" in the
    ''' drawing's named objects dictionary, then shows it in lblSaved. There are three outcomes: the
    ''' values read in, "No saved settings" when the key is absent, or "Unknown state, unable to
    ''' read" when a value cannot be converted or the transaction fails.
    ''' </summary>
    Private Sub ReadSavedSettings()
        Try
            Using ThisTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = AcadDoc.TransactionManager.StartTransaction
                Dim thisxrecord As Autodesk.AutoCAD.DatabaseServices.Xrecord
                Dim acNOD As Autodesk.AutoCAD.DatabaseServices.DBDictionary
                acNOD = ThisTransaction.GetObject(AcadDoc.Database.NamedObjectsDictionaryId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Try
                    ' DBDictionary.GetAt throws when the key is absent, and the Catch below turns
                    ' that into the "No saved settings" marker.
                    Dim xrecordId As Autodesk.AutoCAD.DatabaseServices.ObjectId = acNOD.GetAt("BCTransformationSettings")
                    thisxrecord = ThisTransaction.GetObject(xrecordId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    Try
                        Dim thistv As Autodesk.AutoCAD.DatabaseServices.TypedValue
                        ' Values are matched by position, in the same 17-entry order that
                        ' SaveSettings writes. Entries past 17 are ignored, and if fewer are
                        ' present the later slot-1 fields keep their earlier values.
                        For i As Integer = 1 To thisxrecord.Data.AsArray.Count
                            thistv = thisxrecord.Data.AsArray()(i - 1)
                            If i = 1 Then tsCode(1) = thistv.Value
                            If i = 2 Then tsApplyTransform(1) = Convert.ToBoolean(thistv.Value)
                            If i = 3 Then tsApplySeaLevel(1) = Convert.ToBoolean(thistv.Value)
                            If i = 4 Then tsSeaLevelElevation(1) = Convert.ToDouble(thistv.Value)
                            ' The grid-scale type was stored as a 32-bit integer, so CType maps
                            ' that number straight back onto the enum.
                            If i = 5 Then tsGridScaleFactorType(1) = CType(thistv.Value, Autodesk.Civil.Settings.GridScaleFactorType)
                            If i = 6 Then tsGridScaleFactor(1) = Convert.ToDouble(thistv.Value)
                            If i = 7 Then tsLocalY(1) = Convert.ToDouble(thistv.Value)
                            If i = 8 Then tsLocalX(1) = Convert.ToDouble(thistv.Value)
                            If i = 9 Then tsReferenceY(1) = Convert.ToDouble(thistv.Value)
                            If i = 10 Then tsReferenceX(1) = Convert.ToDouble(thistv.Value)
                            If i = 11 Then tsRotationType(1) = CType(thistv.Value, Autodesk.Civil.Settings.SpecifyRotationType)
                            If i = 12 Then tsRotationLocalY(1) = Convert.ToDouble(thistv.Value)
                            If i = 13 Then tsRotationLocalX(1) = Convert.ToDouble(thistv.Value)
                            If i = 14 Then tsRotationReferenceY(1) = Convert.ToDouble(thistv.Value)
                            If i = 15 Then tsRotationReferenceX(1) = Convert.ToDouble(thistv.Value)
                            If i = 16 Then tsRotationNorth(1) = Convert.ToDouble(thistv.Value)
                            If i = 17 Then tsRotationAzimuth(1) = Convert.ToDouble(thistv.Value)
                        Next
                        tsError(1) = False
                    Catch
                        ' A conversion failure leaves any fields already assigned in place, but
                        ' the marker code and error flag keep the slot out of use.
                        tsCode(1) = "Unknown state, unable to read"
                        tsApplyTransform(1) = False
                        tsError(1) = True
                    End Try
                Catch
                    ' No Xrecord under the key: the slot is marked in error, so a restore will not
                    ' use it.
                    tsCode(1) = "No saved settings"
                    tsApplyTransform(1) = False
                    tsError(1) = True
                End Try
                ThisTransaction.Commit()
            End Using
        Catch
            tsCode(1) = "Unknown state, unable to read"
            tsApplyTransform(1) = False
            tsError(1) = True
        End Try
        ' Set even after a failure, so tsError(1) is the flag that decides whether slot 1 can be
        ' used.
        tsRead(1) = True

        lblSaved.Text = "Saved settings:" & vbLf & vbLf & TransformSettingsString(tsCode(1), tsApplyTransform(1), tsApplySeaLevel(1), tsSeaLevelElevation(1), tsGridScaleFactorType(1), tsGridScaleFactor(1), tsLocalY(1), tsLocalX(1), tsReferenceY(1), tsReferenceX(1), tsRotationType(1), tsRotationLocalY(1), tsRotationLocalX(1), tsRotationReferenceY(1), tsRotationReferenceX(1), tsRotationNorth(1), tsRotationAzimuth(1))

    End Sub
    ''' <summary>
    ''' Loads slot 0 from the active Civil document's drawing settings and shows it in lblInfo.
    ''' </summary>
    Private Sub ReadCurrentSettings()
        Try
            Using ThisTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = AcadDoc.TransactionManager.StartTransaction
                Dim CivilDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
                Dim SettingsDrawing As Autodesk.Civil.Settings.SettingsDrawing = CivilDoc.Settings.DrawingSettings
                tsCode(0) = SettingsDrawing.UnitZoneSettings.CoordinateSystemCode
                tsApplyTransform(0) = SettingsDrawing.ApplyTransformSettings
                ' With the transform on, the transformation values are read directly.
                If tsApplyTransform(0) Then
                    With SettingsDrawing.TransformationSettings
                        tsApplySeaLevel(0) = .ApplySeaLevelScaleFactor
                        tsSeaLevelElevation(0) = .SeaLevelScaleElevation
                        tsGridScaleFactorType(0) = .GridScaleFactorComputation
                        tsGridScaleFactor(0) = .GridScaleFactor
                        tsLocalY(0) = .LocalReferencePoint.Y
                        tsLocalX(0) = .LocalReferencePoint.X
                        tsReferenceY(0) = .GridReferencePoint.Y
                        tsReferenceX(0) = .GridReferencePoint.X
                        tsRotationLocalY(0) = .LocalRotationPoint.Y
                        tsRotationLocalX(0) = .LocalRotationPoint.X
                        tsRotationReferenceY(0) = .GridRotationPoint.Y
                        tsRotationReferenceX(0) = .GridRotationPoint.X
                        tsRotationType(0) = .SpecifyRotationType
                        tsRotationNorth(0) = .RotationToGridNorth
                        tsRotationAzimuth(0) = .RotationToGridAzimuth
                    End With
                Else
                    ' With the transform off, it is switched on just long enough to read the
                    ' stored transformation values, and Finally switches it back off. Any failure
                    ' in between is swallowed and leaves those slot-0 fields as they were.
                    Try
                        SettingsDrawing.ApplyTransformSettings = True
                        If SettingsDrawing.ApplyTransformSettings Then
                            With SettingsDrawing.TransformationSettings
                                tsApplySeaLevel(0) = .ApplySeaLevelScaleFactor
                                tsSeaLevelElevation(0) = .SeaLevelScaleElevation
                                tsGridScaleFactorType(0) = .GridScaleFactorComputation
                                tsGridScaleFactor(0) = .GridScaleFactor
                                tsLocalY(0) = .LocalReferencePoint.Y
                                tsLocalX(0) = .LocalReferencePoint.X
                                tsReferenceY(0) = .GridReferencePoint.Y
                                tsReferenceX(0) = .GridReferencePoint.X
                                tsRotationLocalY(0) = .LocalRotationPoint.Y
                                tsRotationLocalX(0) = .LocalRotationPoint.X
                                tsRotationReferenceY(0) = .GridRotationPoint.Y
                                tsRotationReferenceX(0) = .GridRotationPoint.X
                                tsRotationType(0) = .SpecifyRotationType
                                tsRotationNorth(0) = .RotationToGridNorth
                                tsRotationAzimuth(0) = .RotationToGridAzimuth
                            End With
                        End If
                    Catch
                    Finally
                        Try
                            ' The change is undone only if the switch actually took effect, and an
                            ' error while undoing it is swallowed.
                            If SettingsDrawing.ApplyTransformSettings Then SettingsDrawing.ApplyTransformSettings = False
                        Catch
                        End Try
                    End Try
                End If
                ' The transaction commits the temporary on-and-off switch, which leaves the
                ' transform in the state it was read in.
                tsError(0) = False
                ThisTransaction.Commit()
            End Using
        Catch
            ' Any failure to open the transaction or read the zone marks slot 0 unknown, and
            ' SaveSettings then refuses to store it.
            tsCode(0) = "Unknown state, unable to read"
            tsApplyTransform(0) = False
            tsError(0) = True
        End Try
        tsRead(0) = True

        lblInfo.Text = "Current settings:" & vbLf & vbLf & TransformSettingsString(tsCode(0), tsApplyTransform(0), tsApplySeaLevel(0), tsSeaLevelElevation(0), tsGridScaleFactorType(0), tsGridScaleFactor(0), tsLocalY(0), tsLocalX(0), tsReferenceY(0), tsReferenceX(0), tsRotationType(0), tsRotationLocalY(0), tsRotationLocalX(0), tsRotationReferenceY(0), tsRotationReferenceX(0), tsRotationNorth(0), tsRotationAzimuth(0))
    End Sub
    ''' <summary>
    ''' Copies slot 0 into the drawing's Xrecord and then re-reads it into slot 1. It refuses to run
    ''' unless slot 0 has been read without error, and each failure stage shows its own message.
    ''' </summary>
    Private Sub SaveSettings()
        If Not (tsRead(0)) Or tsError(0) Then
            MsgBox("Unknown settings state, unable to store settings", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
            Exit Sub
        End If
        Try
            Using ThisTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = AcadDoc.TransactionManager.StartTransaction
                ' The order of Add calls is the record layout, so it must match the index checks
                ' in ReadSavedSettings entry for entry.
                Dim SavedData As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                Try
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Description, tsCode(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Bool, tsApplyTransform(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Bool, tsApplySeaLevel(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsSeaLevelElevation(0)))
                    ' Enums go in as 32-bit integers so that the reader can CType them back.
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataInteger32, tsGridScaleFactorType(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsGridScaleFactor(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsLocalY(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsLocalX(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsReferenceY(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsReferenceX(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataInteger32, tsRotationType(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsRotationLocalY(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsRotationLocalX(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsRotationReferenceY(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsRotationReferenceX(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsRotationNorth(0)))
                    SavedData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.Real, tsRotationAzimuth(0)))
                    Dim acNOD As Autodesk.AutoCAD.DatabaseServices.DBDictionary
                    ' The dictionary is opened for write so that the new Xrecord can be attached
                    ' under the key.
                    acNOD = ThisTransaction.GetObject(AcadDoc.Database.NamedObjectsDictionaryId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                    Dim thisXrecord As Autodesk.AutoCAD.DatabaseServices.Xrecord
                    Try
                        thisXrecord = New Autodesk.AutoCAD.DatabaseServices.Xrecord
                        thisXrecord.Data = SavedData
                        ' Stored under the same key that ReadSavedSettings looks up.
                        acNOD.SetAt("BCTransformationSettings", thisXrecord)
                        ' The new Xrecord has to be registered with the transaction so that the
                        ' commit adds it to the database.
                        ThisTransaction.AddNewlyCreatedDBObject(thisXrecord, True)
                        MsgBox("Transformation settings are recorded as a hidden Xrecord in this drawing." & vbLf & vbLf & "After this drawing is saved, you may use the 'Restore Settings' button at any time to recover these values.", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
                    Catch
                        MsgBox("Unable to create Xrecord, unable to store settings", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
                    End Try
                Catch
                    MsgBox("Unable to create dataset, unable to store settings", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
                End Try
                ' Commits even when building the record failed, in which case nothing new was
                ' attached.
                ThisTransaction.Commit()
            End Using
        Catch
            MsgBox("Unknown error, unable to store settings", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
        End Try
        ' Refreshes slot 1 and lblSaved so that the label shows what was actually stored.
        ReadSavedSettings()
    End Sub

    Private Sub Transform_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        OpenHelp("BCDWGSettings.mht")
    End Sub

    ''' <summary>
    ''' Binds the form to the active document, clears every slot's flags, then fills slot 1 and slot
    ''' 0. Slot 2 stays empty until a file is imported.
    ''' </summary>
    Private Sub Transform_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        tsRead(0) = False
        tsError(0) = False
        tsRead(1) = False
        tsError(1) = False
        tsRead(2) = False
        tsError(2) = False
        ' Each reader sets its own label: saved settings go to lblSaved and current settings to
        ' lblInfo.
        ReadSavedSettings()
        ReadCurrentSettings()

    End Sub
    ''' <summary>
    ''' Resize fires repeatedly while dragging and ResizeEnd once at the end, and both re-place
    ''' lblSaved.
    ''' </summary>
    Private Sub Transform_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        LabelSizeChanged()
    End Sub

    Private Sub Transform_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        LabelSizeChanged()

    End Sub
    ''' <summary>
    ''' Moving focus to the dummy picture box leaves no button focused; the click handlers do the
    ''' same.
    ''' </summary>
    Private Sub Transform_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.ActiveControl = Me.PictureBoxDummy
    End Sub
    ''' <summary>
    ''' Asks which stored copy to write into the drawing, depending on which of slots 1 and 2 are
    ''' usable, and reports the outcome. Every path that does not restore, including Cancel, ends
    ''' with the "no settings to restore" notice.
    ''' </summary>
    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles btnRestore.Click
        Me.ActiveControl = Me.PictureBoxDummy
        Dim result As Boolean = False
        If tsRead(1) And Not tsError(1) Then
            If tsRead(2) And Not tsError(2) Then
                ' Both copies are usable: Yes restores the copy saved in the drawing (slot 1), No
                ' restores the file copy (slot 2), and Cancel restores nothing.
                Dim thisButton = MsgBox("Settings are saved in two locations." & vbLf & vbLf & "Last saved:" & vbLf & vbLf & TransformSettingsString(tsCode(1), tsApplyTransform(1), tsApplySeaLevel(1), tsSeaLevelElevation(1), tsGridScaleFactorType(1), tsGridScaleFactor(1), tsLocalY(1), tsLocalX(1), tsReferenceY(1), tsReferenceX(1), tsRotationType(1), tsRotationLocalY(1), tsRotationLocalX(1), tsRotationReferenceY(1), tsRotationReferenceX(1), tsRotationNorth(1), tsRotationAzimuth(1)) & vbLf & vbLf & vbLf & vbLf & "Settings read from file:" & vbLf & vbLf & TransformSettingsString(tsCode(2), tsApplyTransform(2), tsApplySeaLevel(2), tsSeaLevelElevation(2), tsGridScaleFactorType(2), tsGridScaleFactor(2), tsLocalY(2), tsLocalX(2), tsReferenceY(2), tsReferenceX(2), tsRotationType(2), tsRotationLocalY(2), tsRotationLocalX(2), tsRotationReferenceY(2), tsRotationReferenceX(2), tsRotationNorth(2), tsRotationAzimuth(2)), MsgBoxStyle.YesNoCancel, "GALDALIA Save Transformation Settings")
                If thisButton = MsgBoxResult.Yes Then
                    result = RestoreSettings(1)
                ElseIf thisButton = MsgBoxResult.No Then
                    result = RestoreSettings(2)
                End If
            Else
                ' Only the drawing copy is usable: its summary is taken from lblSaved, which still
                ' has its "Saved settings:" heading, and Yes restores slot 1.
                Dim thisButton = MsgBox("Settings are saved in two locations." & vbLf & vbLf & "Last saved:" & vbLf & vbLf & lblSaved.Text & vbLf & vbLf & vbLf & vbLf & "The settings file could not be read.", MsgBoxStyle.YesNoCancel, "GALDALIA Save Transformation Settings")
                If thisButton = MsgBoxResult.Yes Then
                    result = RestoreSettings(1)
                End If

            End If
        Else
            If tsRead(2) And Not tsError(2) Then
                ' Only the file copy is usable: Yes restores slot 2.
                Dim thisButton = MsgBox("Settings are saved in two locations." & vbLf & vbLf & "There is no Last saved data:" & vbLf & vbLf & vbLf & vbLf & "Settings read from file:" & vbLf & vbLf & TransformSettingsString(tsCode(2), tsApplyTransform(2), tsApplySeaLevel(2), tsSeaLevelElevation(2), tsGridScaleFactorType(2), tsGridScaleFactor(2), tsLocalY(2), tsLocalX(2), tsReferenceY(2), tsReferenceX(2), tsRotationType(2), tsRotationLocalY(2), tsRotationLocalX(2), tsRotationReferenceY(2), tsRotationReferenceX(2), tsRotationNorth(2), tsRotationAzimuth(2)), MsgBoxStyle.YesNoCancel, "GALDALIA Save Transformation Settings")
                If thisButton = MsgBoxResult.Yes Then
                    result = RestoreSettings(2)

                End If

            Else
                ' Neither copy is usable, so the answer is not used and nothing is restored.
                Dim thisButton = MsgBox("Settings are saved in two locations." & vbLf & vbLf & "There is no Last Saved data:" & vbLf & vbLf & vbLf & vbLf & "The settings file could not be read.", MsgBoxStyle.OkCancel, "GALDALIA Save Transformation Settings")

            End If

        End If
        If result Then
            MsgBox("Transformation settings have been restored." & vbLf & vbLf & "Please save this drawing.", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
        Else
            MsgBox("There are no settings to restore", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Me.ActiveControl = Me.PictureBoxDummy
        SaveSettings()
    End Sub
    ''' <summary>
    ''' Imports a .grid.info.txt file into slot 2, shows it in lblSaved, and offers to apply it. If
    ''' the user applies it and the restore succeeds, the new live settings are also saved into the
    ''' drawing's Xrecord.
    ''' </summary>
    Private Sub btnFile_Click(sender As Object, e As EventArgs) Handles btnFile.Click
        Me.ActiveControl = Me.PictureBoxDummy
        Dim fd As OpenFileDialog = New OpenFileDialog()

        ' The dialog opens in the drawing's folder only when the drawing file ends in .DWG,
        ' compared without regard to case.
        If AcadDoc.Database.Filename.ToUpper.EndsWith(".DWG") Then fd.InitialDirectory = System.IO.Path.GetDirectoryName(AcadDoc.Database.Filename)
        fd.Filter = "Grid Info Files (*.grid.info.txt)|*.grid.info.txt"
        fd.FilterIndex = 1
        fd.Title = "Select a .GRID.INFO.TXT file"
        fd.Multiselect = False

        Dim result As System.Windows.Forms.DialogResult = fd.ShowDialog()
        ' Slot 2 is cleared after the dialog closes, so cancelling also drops any previously
        ' imported file settings.
        tsRead(2) = False
        tsError(2) = False
        If result = DialogResult.OK Then
            If System.IO.File.Exists(fd.FileName) Then
                Try
                    Dim FileContent As String = System.IO.File.ReadAllText(fd.FileName)
                    tsCode(2) = GetINIValue("ZONE", "Units and Zone", FileContent)
                    ' Convert.ToBoolean accepts the "True" and "False" text that btnSaveFile
                    ' writes.
                    tsApplyTransform(2) = Convert.ToBoolean(GetINIValue("APPLY_TRANSFORM", "Transformation", ""))
                    tsApplySeaLevel(2) = Convert.ToBoolean(GetINIValue("APPLY_SEALEVEL_SCALE", "", ""))
                    tsSeaLevelElevation(2) = Convert.ToDouble(GetINIValue("SEALEVEL_ELEVATION", "", ""))
                    ' Enum.TryParse does not throw on an unknown name. It sets the output to the
                    ' enum's default value instead, so a bad type name still counts as a
                    ' successful import.
                    [Enum].TryParse(Of Autodesk.Civil.Settings.GridScaleFactorType)(GetINIValue("GRID_SCALEFACTOR_TYPE", "", ""), tsGridScaleFactorType(2))
                    tsGridScaleFactor(2) = Convert.ToDouble(GetINIValue("GRID_SCALEFACTOR", "", ""))
                    tsLocalY(2) = Convert.ToDouble(GetINIValue("REF_LOCAL_N", "", ""))
                    tsLocalX(2) = Convert.ToDouble(GetINIValue("REF_LOCAL_E", "", ""))
                    tsReferenceY(2) = Convert.ToDouble(GetINIValue("REF_GRID_N", "", ""))
                    tsReferenceX(2) = Convert.ToDouble(GetINIValue("REF_GRID_E", "", ""))
                    [Enum].TryParse(Of Autodesk.Civil.Settings.SpecifyRotationType)(GetINIValue("ROTATION_TYPE", "", ""), tsRotationType(2))
                    tsRotationLocalY(2) = Convert.ToDouble(GetINIValue("ROT_LOCAL_N", "", ""))
                    tsRotationLocalX(2) = Convert.ToDouble(GetINIValue("ROT_LOCAL_E", "", ""))
                    tsRotationReferenceY(2) = Convert.ToDouble(GetINIValue("ROT_GRID_N", "", ""))
                    tsRotationReferenceX(2) = Convert.ToDouble(GetINIValue("ROT_GRID_E", "", ""))
                    tsRotationNorth(2) = Convert.ToDouble(GetINIValue("ROT_GRID_TONORTH", "", ""))
                    tsRotationAzimuth(2) = Convert.ToDouble(GetINIValue("ROT_GRID_AZIMUTH", "", ""))
                    GetINIValue("", "", "")
                    ' Reached only when every conversion succeeded. Any exception leaves slot 2
                    ' flagged in error.
                    tsRead(2) = True
                    tsError(2) = False

                Catch
                    tsRead(2) = False
                    tsError(2) = True
                End Try

            End If
            If tsRead(2) And Not tsError(2) Then
                lblSaved.Text = "Settings from File:" & vbLf & vbLf & TransformSettingsString(tsCode(2), tsApplyTransform(2), tsApplySeaLevel(2), tsSeaLevelElevation(2), tsGridScaleFactorType(2), tsGridScaleFactor(2), tsLocalY(2), tsLocalX(2), tsReferenceY(2), tsReferenceX(2), tsRotationType(2), tsRotationLocalY(2), tsRotationLocalX(2), tsRotationReferenceY(2), tsRotationReferenceX(2), tsRotationNorth(2), tsRotationAzimuth(2))
                Dim thisButton = MsgBox("Settings have been read, apply to current drawing?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Apply Settings")

                If (thisButton = MsgBoxResult.Yes) Then
                    ' Saving runs only after a successful restore, so the Xrecord then holds the
                    ' settings now live in the drawing (slot 0), not the raw file values.
                    If RestoreSettings(2) Then
                        SaveSettings()
                    End If
                End If
                ' Leaving here skips the failure message below, whether or not the user chose to
                ' apply the settings.
                Exit Sub
            End If
            ' Shown when the chosen file has vanished or a value failed to convert.
            MsgBox("Transformation settings could not be imported.", MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")

        End If
    End Sub

    ''' <summary>
    ''' Positions lblSaved horizontally to the right of lblInfo. The target x is lblInfo's right
    ''' edge plus three times lblInfo's left margin, raised to at least half the form width and then
    ''' capped so that lblSaved's right edge does not pass btnSave's right edge.
    ''' </summary>
    Private Sub LabelSizeChanged()
        Dim newX As Integer = Me.lblInfo.Location.X + Me.lblInfo.Size.Width
        Dim tmpX As Integer = Me.lblInfo.Location.X * 3
        Dim maxX As Integer = 0
        newX = newX + tmpX
        tmpX = Me.Size.Width \ 2
        maxX = (Me.btnSave.Location.X + Me.btnSave.Size.Width) - Me.lblSaved.Size.Width
        ' The cap is applied last, so it wins on a narrow form. For example, lblInfo at x 12 and
        ' width 300 gives 312 + 36 = 348; a form 800 wide raises this to 400; btnSave's right edge
        ' at 780 with lblSaved 320 wide caps it at 460; so lblSaved ends up at x 400.
        newX = Math.Min(Math.Max(tmpX, newX), maxX)
        Me.lblSaved.Location = New System.Drawing.Point(newX, Me.lblSaved.Location.Y)
    End Sub
    ''' <summary>
    ''' Either label can change size when its text is replaced, so both handlers re-place lblSaved.
    ''' </summary>
    Private Sub lblInfo_SizeChanged(sender As Object, e As EventArgs) Handles lblInfo.SizeChanged
        LabelSizeChanged()
    End Sub

    Private Sub lblSaved_SizeChanged(sender As Object, e As EventArgs) Handles lblSaved.SizeChanged
        LabelSizeChanged()
    End Sub
    ''' <summary>
    ''' Writes slot 0 to a text file beside the drawing, in the section-and-key format that
    ''' btnFile_Click reads back. It needs a named drawing whose file ends in .DWG or .DXF.
    ''' </summary>
    Private Sub btnSaveFile_Click(sender As Object, e As EventArgs) Handles btnSaveFile.Click
        If AcadDoc.IsNamedDrawing Then
            If AcadDoc.Database.Filename.ToUpper.EndsWith(".DWG") Or AcadDoc.Database.Filename.ToUpper.EndsWith(".DXF") Then
                Dim FileName As String = AcadDoc.Database.Filename
                ' ChangeExtension replaces only the last extension, so Site.dwg becomes
                ' Site.grid.info.txt in the same folder.
                FileName = System.IO.Path.ChangeExtension(FileName, ".grid.info.txt")
                If MsgBoxResult.Yes = MsgBox("Would you like to save the settings to a text file for use with other drawings?" & vbLf & vbLf & FileName, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Save to File") Then
                    Try
                        ' Passing False for append overwrites any existing file of that name.
                        Using s As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FileName, False)
                        s.WriteLine("[Units and Zone]")
                        ' The file takes slot 0 as it was last read, and the drawing is not read
                        ' again before writing.
                        s.WriteLine("ZONE=" & tsCode(0))
                        s.WriteLine("")
                        s.WriteLine("[Transformation]")
                        s.WriteLine("APPLY_TRANSFORM=" & tsApplyTransform(0).ToString)
                        s.WriteLine("APPLY_SEALEVEL_SCALE=" & tsApplySeaLevel(0).ToString)
                        ' Doubles are written with the default ToString, so the decimal separator
                        ' follows the current culture.
                        s.WriteLine("SEALEVEL_ELEVATION=" & tsSeaLevelElevation(0).ToString)
                        ' Enums are written by member name, which the Enum.TryParse calls in
                        ' btnFile_Click read back.
                        s.WriteLine("GRID_SCALEFACTOR_TYPE=" & tsGridScaleFactorType(0).ToString)
                        s.WriteLine("GRID_SCALEFACTOR=" & tsGridScaleFactor(0).ToString)
                        s.WriteLine("REF_LOCAL_N=" & tsLocalY(0).ToString)
                        s.WriteLine("REF_LOCAL_E=" & tsLocalX(0).ToString)
                        s.WriteLine("REF_GRID_N=" & tsReferenceY(0).ToString)
                        s.WriteLine("REF_GRID_E=" & tsReferenceX(0).ToString)
                        s.WriteLine("ROTATION_TYPE=" & tsRotationType(0).ToString)
                        s.WriteLine("ROT_LOCAL_N=" & tsRotationLocalY(0).ToString)
                        s.WriteLine("ROT_LOCAL_E=" & tsRotationLocalX(0).ToString)
                        s.WriteLine("ROT_GRID_N=" & tsRotationReferenceY(0).ToString)
                        s.WriteLine("ROT_GRID_E=" & tsRotationReferenceX(0).ToString)
                        s.WriteLine("ROT_GRID_TONORTH=" & tsRotationNorth(0).ToString)
                        s.WriteLine("ROT_GRID_AZIMUTH=" & tsRotationAzimuth(0).ToString)
                        s.Close()
                        End Using
                        MsgBox("Transformation settings are saved as:" & vbLf & vbLf & FileName, MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
                        ShellExecute(FileName)

                    Catch ex As Exception
                        MsgBox("Error saving transformation settings:" & vbLf & vbLf & ex.Message, MsgBoxStyle.Information, "GALDALIA Save Transformation Settings")
                    End Try

                End If
            Else
                MsgBox("Unsaved drawing detected, please save the drawing first", MsgBoxStyle.Information, "Cannot Continue")
            End If
        Else
            MsgBox("Unsaved drawing detected, please save the drawing first", MsgBoxStyle.Information, "Cannot Continue")
        End If
    End Sub


End Class
End Namespace
