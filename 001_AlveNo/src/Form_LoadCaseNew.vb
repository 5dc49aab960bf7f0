''' <summary>
''' Asks for the name of a new load case, prefilled with loadCaseName. OK refuses an empty name
''' and one already in loadCaseKeys; otherwise loadCaseName holds the accepted name.
''' </summary>
Public Class Form_LoadCaseNew
    Inherits Form

    Private ReadOnly TextBox_Name As New TextBox With {.Name = "TextBox_Name", .Location = New Point(12, 12), .Width = 276}
    Private ReadOnly Label_Message As New Label With {.Name = "Label_Message", .Location = New Point(12, 40), .Width = 276, .ForeColor = Color.DarkRed}
    ''' <summary>
    ''' Unlike the cancel button, OK has no DialogResult, so a click leaves the dialog open until
    ''' Button_OK_Click accepts the name.
    ''' </summary>
    Private WithEvents Button_OK As New Button With {.Name = "Button_OK", .Text = "OK", .Location = New Point(120, 70)}

    ''' <summary>
    ''' An empty array by default, so the duplicate check finds nothing when the caller sets no
    ''' keys.
    ''' </summary>
    Public Property loadCaseKeys As String() = {}

    Public Property loadCaseName As String
        Get
            ' Reads the text box directly; after an accepted OK it holds the trimmed name.
            Return TextBox_Name.Text
        End Get
        Set(value As String)
            TextBox_Name.Text = value
        End Set
    End Property

    Public Sub New()
        Text = "Neuer Lastfall"
        ClientSize = New Size(300, 105)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Dim cancel As New Button With {.Name = "Button_Cancel", .Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Location = New Point(205, 70)}
        Controls.AddRange({TextBox_Name, Label_Message, Button_OK, cancel})
        AcceptButton = Button_OK
        CancelButton = cancel
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        ' Trimming first makes "   " count as empty and lets " Wind " match the key "Wind"; the
        ' match is case-sensitive, so "wind" is accepted beside "Wind".
        Dim name = TextBox_Name.Text.Trim
        If name = "" Then
            Label_Message.Text = "Bitte einen Namen angeben."
        ElseIf loadCaseKeys.Contains(name) Then
            Label_Message.Text = String.Format("Der Lastfall '{0}' existiert bereits.", name)
        Else
            ' Writing the trimmed text back makes loadCaseName return it; setting DialogResult
            ' then closes the modal dialog.
            TextBox_Name.Text = name
            DialogResult = DialogResult.OK
        End If
    End Sub
End Class
