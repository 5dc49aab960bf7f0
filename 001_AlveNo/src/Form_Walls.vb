''' <summary>
''' Shows the storey's walls in a grid (index, caption, x1, y1, x2, y2, type) and, on OK, writes
''' the rows back through storey.inputData_Walls.
''' </summary>
Public Class Form_Walls
    Inherits Form

    ''' <summary>
    ''' With AllowUserToAddRows off there is no placeholder row, so Rows.Count in Button_OK_Click
    ''' counts only real walls.
    ''' </summary>
    Private ReadOnly Grid_Walls As New DataGridView With {.Name = "Grid_Walls", .Dock = DockStyle.Fill, .AllowUserToAddRows = False}
    ''' <summary>
    ''' Clicking it sets the form's DialogResult to OK, and the Click handler still runs and writes
    ''' the grid back before the modal dialog closes.
    ''' </summary>
    Private WithEvents Button_OK As New Button With {.Name = "Button_OK", .Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}

    ''' <summary>
    ''' Must be set before the form is shown, because OnLoad reads it.
    ''' </summary>
    Public Property storey As ShearWalls.Storey

    Public Sub New()
        Text = "Wandscheiben"
        ClientSize = New Size(640, 360)
        For Each caption In {"index", "caption", "x1", "y1", "x2", "y2", "type"}
            Grid_Walls.Columns.Add(caption, caption)
        Next
        Dim cancel As New Button With {.Name = "Button_Cancel", .Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
        Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        buttons.Controls.AddRange({cancel, Button_OK})
        ' Docking goes in reverse order of the collection, so the bottom panel is placed first and
        ' the Fill grid takes the space left above it.
        Controls.AddRange({Grid_Walls, buttons})
        AcceptButton = Button_OK
        CancelButton = cancel
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Column j of each row goes to grid column j, in the order index, caption, x1, y1, x2, y2,
        ' type; a storey without walls has upper bound -1 and adds no rows.
        Dim data As Object(,) = storey.inputData_Walls
        For i = 0 To data.GetUpperBound(0)
            Dim row(6) As Object
            For j = 0 To 6
                row(j) = data(i, j)
            Next
            Grid_Walls.Rows.Add(row)
        Next
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        ' With zero rows this declares bounds (-1, 6), an array with no rows, so the storey gets
        ' an empty wall list.
        Dim data(Grid_Walls.Rows.Count - 1, 6) As Object
        For i = 0 To Grid_Walls.Rows.Count - 1
            For j = 0 To 6
                ' Cell values go back exactly as the grid holds them, with no conversion or
                ' validation.
                data(i, j) = Grid_Walls.Rows(i).Cells(j).Value
            Next
        Next
        storey.inputData_Walls = data
        storey.invalidate()
    End Sub
End Class
