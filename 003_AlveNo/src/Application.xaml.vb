''' <summary>
''' The viewer's start. "/topdf FILE", the shell verb that WMReport.toPdf runs, writes FILE's PDF
''' beside it and exits with SaveAsPdf's return code, showing no window; a report path opens in
''' MainWindow, and no argument opens it empty.
''' </summary>
Class Application
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        If e.Args.Length = 2 AndAlso e.Args(0).ToLowerInvariant = "/topdf" Then
            Dim report As FlowDocument
            Using stream As New IO.FileStream(e.Args(1), IO.FileMode.Open, IO.FileAccess.Read)
                ' ReportXamlReader, as in MainWindow: a report may come from someone else.
                report = CType(ReportXamlReader.Load(stream), FlowDocument)
            End Using
            Shutdown(XPSFileProcessor.SaveAsPdf(report, IO.Path.ChangeExtension(e.Args(1), ".pdf")))
            Return
        End If
        Dim window As New MainWindow
        If e.Args.Length > 0 Then window.LoadFlowDocumentReaderWithXAMLFile(e.Args(0))
        window.Show()
    End Sub

    ''' <summary>
    ''' Nothing saves the settings by itself under this start, so LastFile is written here.
    ''' </summary>
    Private Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit
        My.Settings.Save()
    End Sub
End Class
