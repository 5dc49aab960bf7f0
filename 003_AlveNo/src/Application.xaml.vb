''' <summary>
''' The viewer's start: Application.xaml opens MainWindow.
''' </summary>
Class Application
End Class
