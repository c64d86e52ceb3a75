Option Strict On

Imports System.Windows.Forms

''' <summary>
''' Entering the cell sends Tab, so focus moves on to the next cell.
''' </summary>
Public Class NonSelectableDataGridViewTextBoxCell
    Inherits DataGridViewTextBoxCell

    'This class will allow to avoid the issue with the MidentoriginColumn
    'So, basically, the Tab Order will automatically move to the next enterable cell.

    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, _
        ByVal throughMouseClick As Boolean)
        ' Any SendKeys failure is ignored so entering the cell never throws.
        Try
            ' Probably not the optimal solution, but does the trick.
            SendKeys.Send("{tab}")

        Catch ex As Exception
        End Try
    End Sub
End Class

Public Class NonSelectableDataGridViewTextColumn
    Inherits DataGridViewTextBoxColumn

    Sub New()

        DefaultCellStyle.BackColor = Drawing.SystemColors.ControlLight
        DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Width = 32
        HeaderText = String.Empty
        ' Every cell in this column uses the tab-skipping cell.
        CellTemplate = New NonSelectableDataGridViewTextBoxCell
        [ReadOnly] = True
    End Sub
End Class
