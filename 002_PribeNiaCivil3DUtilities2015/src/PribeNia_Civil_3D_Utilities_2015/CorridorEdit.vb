' Lists every corridor baseline, applied assembly and subassembly in the active Civil 3D drawing,
' and lets the user narrow them down through three linked combo boxes. RefreshDialog reads the
' drawing once, on load, and fills three dictionaries whose values are names joined by vbNullChar.
' The corridor box shows the baseline paths with " | " in place of the nulls. Each selection
' change turns the shown text back into a null-delimited prefix and filters the next dictionary by
' it, so the assembly box fills from the corridor choice and the subassembly box from both
' choices.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports System.Linq


Namespace PribeNia_Civil_3D_Utilities_2015
Public Class CorridorEdit
    Private CivilDoc As CivilDocument

    ''' <summary>
    ''' Keys are the Baseline object or the ObjectIds of assemblies and subassemblies, and values
    ''' are null-joined name paths; only the values are read back, by the combo handlers.
    ''' </summary>
    Private colCorridor As New Dictionary(Of Object, String)
    Private colAssembly As New Dictionary(Of Object, String)
    Private colSA As New Dictionary(Of Object, String)

    Private Sub RefreshDialog()
        Dim Corridor As Corridor
        Dim Baseline As Baseline
        Dim BR As BaselineRegion
        Dim AA As AppliedAssembly
        Dim Assem As Assembly
        Dim AppliedSub As AppliedSubassembly
        Dim Sub_Assy As Subassembly
        Dim strSide As String
        Dim idCorridor As ObjectId
        Dim strItem As String

        ' Each refresh picks up whichever document is active now and empties all three
        ' dictionaries, so older entries never mix with the new ones.
        CivilDoc = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

        colCorridor.Clear()
        colAssembly.Clear()
        colSA.Clear()

        Using tr As Transaction = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction()
            For Each idCorridor In CivilDoc.CorridorCollection
                Corridor = tr.GetObject(idCorridor, OpenMode.ForRead)
                For Each Baseline In Corridor.Baselines
                    colCorridor.Add(Baseline, Corridor.Name & vbNullChar & Baseline.Name)
                    For Each BR In Baseline.BaselineRegions
                        For Each AA In BR.AppliedAssemblies
                            ' An assembly applied in several regions or baselines is recorded only
                            ' under the first path met, and its subassemblies are added only then,
                            ' so colSA never sees the same subassembly id twice from it.
                            If colAssembly.ContainsKey(AA.AssemblyId).Equals(False) Then
                                Assem = tr.GetObject(AA.AssemblyId, OpenMode.ForRead)
                                colAssembly.Add(AA.AssemblyId, _
                                    Corridor.Name & vbNullChar & Baseline.Name & vbNullChar & _
                                    BR.Name & vbNullChar & Assem.Name)
                                For Each AppliedSub In AA.GetAppliedSubassemblies
                                    Sub_Assy = tr.GetObject(AppliedSub.SubassemblyId, OpenMode.ForRead)

                                    'determine side of SA so as to reconnitute the full menu path. Might be unnecessary, but this is how the default civil3D path is constitued.
                                    If Sub_Assy.HasSide Then
                                        strSide = If(Sub_Assy.Side = SubassemblySideType.Left, "Left - ", "Right - ")
                                    Else
                                        strSide = "NoSide - "
                                    End If

                                    ' The subassembly path extends the assembly path by one field,
                                    ' so it can be matched by prefix against the two combo
                                    ' selections.
                                    colSA.Add(AppliedSub.SubassemblyId, _
                                        Corridor.Name & vbNullChar & Baseline.Name & vbNullChar & _
                                        BR.Name & vbNullChar & Assem.Name & vbNullChar & _
                                        strSide & Sub_Assy.Name)

                                Next
                            End If
                        Next
                    Next
                Next
            Next
        End Using


        'COPY corridor values to combo box
        cbCorridor.Items.Clear()
        For Each strItem In colCorridor.Values
            cbCorridor.Items.Add(strItem.Replace(vbNullChar, " | "))
        Next

        ' Selecting index 0 raises cbCorridor_SelectedIndexChanged, which cascades into the
        ' assembly and subassembly boxes.
        If cbCorridor.Items.Count > 0 Then
            cbCorridor.SelectedIndex = 0
        End If

    End Sub

    Private Sub CorridorEdit_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Lowers a shared count of open dialogs kept in Main.
        Main.CE_Dlg_Count -= 1
    End Sub

    Private Sub CorridorEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshDialog()
    End Sub

    Private Sub cbCorridor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCorridor.SelectedIndexChanged
        Dim strKey As String
        Dim strItem As String

        ' For a shown item "C1 | BL1" the key is "C1" & null & "BL1" & null. An assembly value
        ' "C1" & null & "BL1" & null & "R1" & null & "A1" then matches and is shown as "R1 | A1".
        strKey = cbCorridor.SelectedItem.ToString.Replace(" | ", vbNullChar) & vbNullChar

        cbAssembly.Items.Clear()
        cbSubassembly.Items.Clear()
        If colAssembly.Count > 0 Then
            For Each strItem In colAssembly.Values
                If strItem.StartsWith(strKey, StringComparison.Ordinal) Then
                    cbAssembly.Items.Add(strItem.Substring(strKey.Length).Replace(vbNullChar, " | "))
                End If
            Next

            If cbAssembly.Items.Count > 0 Then
                cbAssembly.SelectedIndex = 0
            End If
        End If

    End Sub

    Private Sub cbAssembly_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbAssembly.SelectedIndexChanged
        Dim strKey As String
        Dim strItem As String

        ' The key joins both selections. The assembly box text holds the region and assembly
        ' fields, so the key rebuilds the full assembly path plus a trailing null, and only the
        ' side and name of each subassembly are left to show.
        strKey = cbCorridor.SelectedItem.ToString.Replace(" | ", vbNullChar) & vbNullChar & _
            cbAssembly.SelectedItem.ToString.Replace(" | ", vbNullChar) & vbNullChar

        cbSubassembly.Items.Clear()
        If colSA.Count > 0 Then
            For Each strItem In colSA.Values
                If strItem.StartsWith(strKey, StringComparison.Ordinal) Then
                    cbSubassembly.Items.Add(strItem.Substring(strKey.Length).Replace(vbNullChar, " | "))
                End If
            Next

            If cbSubassembly.Items.Count > 0 Then
                cbSubassembly.SelectedIndex = 0
            End If
        End If

    End Sub

End Class
End Namespace
