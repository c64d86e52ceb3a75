''' <summary>
''' A text cell that sends a Tab keystroke whenever it is entered, so focus moves on past it. Any
''' exception from SendKeys is swallowed.
''' </summary>
Public Class NonSelectableDataGridViewTextBoxCell

    Inherits DataGridViewTextBoxCell

#Region " Methods "

    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)

        Try

            SendKeys.Send("{tab}")

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class

Public Class NonSelectableDataGridViewTextColumn

    Inherits DataGridViewTextBoxColumn

#Region " Constructors "

    ''' <summary>
    ''' The column is a narrow, read-only, right-aligned grey column with no header, and its new
    ''' cells use the Tab-skipping cell as their template.
    ''' </summary>
    Sub New()

        Me.DefaultCellStyle.BackColor = SystemColors.ControlLight
        Me.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Me.Width = 32

        Me.HeaderText = String.Empty

        MyBase.CellTemplate = New NonSelectableDataGridViewTextBoxCell
        MyBase.ReadOnly = True

    End Sub

#End Region

End Class
