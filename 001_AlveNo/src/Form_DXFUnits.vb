''' <summary>
''' Shows the size of the drawing read from the DXF file, in drawing units; OK and Cancel.
''' </summary>
Public Class Form_DXFUnits
    Inherits Form

    ''' <summary>
    ''' The only control whose text changes after construction; showSize rewrites it each time
    ''' either dimension is set.
    ''' </summary>
    Private ReadOnly Label_Size As New Label With {.Name = "Label_Size", .AutoSize = True, .Location = New Point(12, 15)}
    Private p_dxfWidth As Double
    Private p_dxfHeight As Double

    Public Sub New()
        Text = "Einheiten"
        ClientSize = New Size(300, 90)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ' Each button closes the dialog through its DialogResult alone, with no Click handler, so
        ' ShowDialog returns OK or Cancel.
        Dim ok As New Button With {.Name = "Button_OK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(120, 55)}
        Dim cancel As New Button With {.Name = "Button_Cancel", .Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Location = New Point(205, 55)}
        Controls.AddRange({Label_Size, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Public Property dxfWidth As Double
        Get
            Return p_dxfWidth
        End Get
        Set(value As Double)
            p_dxfWidth = value
            ' Setting width before height briefly shows the height as 0.00; only the label
            ' changes, since nothing else reads these fields.
            showSize()
        End Set
    End Property

    Public Property dxfHeight As Double
        Get
            Return p_dxfHeight
        End Get
        Set(value As Double)
            p_dxfHeight = value
            showSize()
        End Set
    End Property

    Private Sub showSize()
        ' F2 rounds to two decimals in the current culture, e.g. 1234.567 and 80 show as 1234.57
        ' and 80.00, with that culture's decimal sign.
        Label_Size.Text = String.Format("Breite/Höhe = {0:F2}/{1:F2} Zeichnungseinheiten", p_dxfWidth, p_dxfHeight)
    End Sub
End Class
