Namespace ShearWalls
''' <summary>
''' The class the spreadsheet host creates by name ("AlveNo.ShearWalls.application"): it holds the
''' storey and opens the DXF-import dialog on it.
''' </summary>
Public Class application
    Public Property storey As New Storey

    ''' <summary>
    ''' Shows the DXF-import dialog on the storey; on OK the dialog's storey replaces it.
    ''' </summary>
    Public Function showDXFImport() As DialogResult
        Using dialog As New Form_DXFImport With {.app = Me, .storey = storey}
            Dim result = dialog.ShowDialog()
            If result = DialogResult.OK Then storey = dialog.storey
            Return result
        End Using
    End Function
End Class
End Namespace
