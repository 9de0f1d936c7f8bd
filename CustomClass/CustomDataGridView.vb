''' <summary>
''' The ERP's grid. att_Button sits on the current cell when its column is in ShowButtonIndex, with
''' ShowButtonImage and the column's name in Tag; the form handles its Click. With
''' IsAllowUserToDeleteCells, Delete clears the editable selected cells.
''' </summary>
Public Class CustomDataGridView
    Inherits DataGridView

    Public Property IsAllowUserToDeleteCells As Boolean
    Public Property IsNumberDoubleFormatIndex As String()
    Public Property IsNumberDoubleIndex As Integer()
    Public Property IsNumberIntegerFormatIndex As String()
    Public Property IsNumberIntegerIndex As Integer()
    Public Property ShowButtonImage As Image
    Public Property ShowButtonIndex As Integer()
    Public ReadOnly att_Button As New Button With {.Visible = False, .FlatStyle = FlatStyle.Flat, .Cursor = Cursors.Hand}

    Public Sub New()
        Controls.Add(att_Button)
    End Sub

    Private Sub MyButton()
        att_Button.Visible = Not IsNothing(CurrentCell) AndAlso ShowButtonIndex.Contains(CurrentCell.ColumnIndex)
        If att_Button.Visible Then
            Dim R As Rectangle = GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, False)
            att_Button.SetBounds(R.Right - R.Height, R.Top, R.Height, R.Height)
            att_Button.Image = ShowButtonImage : att_Button.Tag = Columns(CurrentCell.ColumnIndex).Name
        End If
    End Sub

    Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
        MyBase.OnCurrentCellChanged(e)
        MyButton()
    End Sub

    Protected Overrides Sub OnScroll(e As ScrollEventArgs)
        MyBase.OnScroll(e)
        MyButton()
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If IsAllowUserToDeleteCells And e.KeyCode = Keys.Delete Then
            For Each C As DataGridViewCell In SelectedCells
                If Not C.ReadOnly Then C.Value = Nothing
            Next
        End If
    End Sub
End Class
