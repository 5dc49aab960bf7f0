Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Microsoft.Win32

''' <summary>
''' Interaktionslogik für MainWindow.xaml
''' </summary>
Partial Public Class MainWindow

    Private Const DEFAULT_DOCUMENT_NAME As String = "AlveNo Report"
    Private Const DEFAULT_DOCUMENT_EXTENSION As String = ".wmReport"

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub generateContents()
        Dim flow As New FlowDocument
        Dim lineOfText As String = ""
        Dim numOfLines As Long
        Dim numOfParagraphs As Long

        Dim st As New Style(GetType(Paragraph))
        st.Setters.Add(New Setter(TextElement.FontFamilyProperty,
            New FontFamily("Arial")))
        flow.Resources.Add(GetType(Paragraph), st)

        Dim st2 As New Style(GetType(Paragraph))
        st2.Setters.Add(New Setter(TextElement.FontFamilyProperty,
                                   New FontFamily("Times New Roman")))
        st2.Setters.Add(New Setter(TextElement.FontSizeProperty, 14.0))
        flow.Resources.Add("H1", st2)

        Dim para As New Paragraph(New Run("Hello world"))
        para.Style = st2
        flow.Blocks.Add(para)

        For numOfParagraphs = 1 To CLng(Rnd() * 10)
            lineOfText = ""
            For numOfLines = 1 To 50
                lineOfText &= Chr(CInt(97 + Rnd() * 25))
            Next

            para = New Paragraph(New Run(lineOfText))
            para.FontSize = 11
            para.FontWeight = FontWeights.Bold
            flow.Blocks.Add(para)
        Next

        para = New Paragraph(New Run("Hello wOrld"))
        para.FontSize = 13
        para.FontWeight = FontWeights.Bold
        flow.Blocks.Add(para)

        Dim table As New Table()

        table.CellSpacing = 10
        table.Background = Brushes.White

        ' Create the columns and add them to the table's Columns collection.
        Dim numberOfColumns As Integer = 6
        Dim x
        For x = 0 To numberOfColumns - 1
            table.Columns.Add(New TableColumn())
            ' Set alternating background colors for the columns.
            If x Mod 2 = 0 Then
                table.Columns(x).Background = Brushes.Beige
            Else
                table.Columns(x).Background = Brushes.LightSteelBlue
            End If
        Next x

        ' Create and add an empty TableRowGroup to hold the table's Rows.
        table.RowGroups.Add(New TableRowGroup())

        ' Add the first (title) row.
        table.RowGroups(0).Rows.Add(New TableRow())

        ' Alias the current working row for easy reference.
        Dim currentRow As TableRow = table.RowGroups(0).Rows(0)

        ' Global formatting for the title row.
        currentRow.Background = Brushes.Silver
        currentRow.FontSize = 40
        currentRow.FontWeight = FontWeights.Bold

        ' Add the title cell with content, 
        ' and set some additional formatting properties.
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("2004 Sales Project"))))
        currentRow.Cells(0).ColumnSpan = 6

        'Add the second (header) row.
        table.RowGroups(0).Rows.Add(New TableRow())
        currentRow = table.RowGroups(0).Rows(1)

        ' Global formatting for the header row.
        currentRow.FontSize = 18
        currentRow.FontWeight = FontWeights.Bold

        ' Add cells with content to the second row.
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("Product"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("Quarter 1"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("Quarter 2"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("Quarter 3"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("Quarter 4"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("TOTAL"))))

        ' Add the third row of data and set unique formatting.
        table.RowGroups(0).Rows.Add(New TableRow())
        currentRow = table.RowGroups(0).Rows(2)

        ' Global formatting for the row.
        currentRow.FontSize = 12
        currentRow.FontWeight = FontWeights.Normal

        ' Add cells with content to the third row.
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("Widgets"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("$50,000"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("$55,000"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("$60,000"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("$65,000"))))
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("$230,000"))))

        ' Bold the first cell.
        currentRow.Cells(0).FontWeight = FontWeights.Bold

        ' Create and add a fourth row of data to be displayed 
        ' at the bottom of the Column.
        table.RowGroups(0).Rows.Add(New TableRow())
        currentRow = table.RowGroups(0).Rows(3)

        ' Global formatting for the footer row.
        currentRow.Background = Brushes.LightGray
        currentRow.FontSize = 18
        currentRow.FontWeight = FontWeights.Normal

        ' Add a single cell with some additional formatting.
        currentRow.Cells.Add(New TableCell(New Paragraph(New Run("Projected 2004 Revenue: $810,000"))))
        currentRow.Cells(0).ColumnSpan = 6

        flow.Blocks.Add(table)

        Dim myPath As New Path
        myPath.Stroke = Brushes.Black
        myPath.Fill = Brushes.MediumSlateBlue
        myPath.StrokeThickness = 2
        myPath.HorizontalAlignment = HorizontalAlignment.Left
        myPath.VerticalAlignment = VerticalAlignment.Center

        ' Create an EllipseGeometry to describe an ellipse.
        Dim myEllipseGeometry As New EllipseGeometry
        ' Set the center of the ellipse
        myEllipseGeometry.Center = New Point(50, 50)
        ' Set the X and Y radius of the ellipse.
        myEllipseGeometry.RadiusX = 25
        myEllipseGeometry.RadiusY = 25

        ' Associate myEllipseGeometry with myPath.
        myPath.Data = myEllipseGeometry

        ' Use a BlockUIContainer object to provide a 
        '  container UI element for the block.
        Dim myBlock As New BlockUIContainer(myPath)
        flow.Blocks.Add(myBlock)

        Dim myPath2 As New Path
        myPath2.Stroke = Brushes.Black
        myPath2.Fill = Brushes.MediumSlateBlue
        myPath2.StrokeThickness = 2
        myPath2.HorizontalAlignment = HorizontalAlignment.Left
        myPath2.VerticalAlignment = VerticalAlignment.Center

        ' Create an EllipseGeometry to describe an ellipse.
        Dim myEllipseGeometry2 As New EllipseGeometry
        ' Set the center of the ellipse
        myEllipseGeometry2.Center = New Point(30, 30)
        ' Set the X and Y radius of the ellipse.
        myEllipseGeometry2.RadiusX = 55
        myEllipseGeometry2.RadiusY = 25

        ' Associate myEllipseGeometry2 with myPath2.
        myPath2.Data = myEllipseGeometry2

        ' Make a Canvas to contain my Ellipse.
        Dim myCanvas As New Canvas

        ' Insert myPath2 into the children collection of myCanvas.
        myCanvas.Children.Add(myPath2)

        ' Add the container to the flow document.
        myBlock = New BlockUIContainer(myCanvas)
        flow.Blocks.Add(myBlock)

        Dim myCanvas2 As New Canvas

        Dim p1 As New Path
        p1.Data = Geometry.Parse("m 101.12339 831.70159 c -3.673766 1.60235 -7.127946 3.26822 -10.222646 5.01367 l 34.296866 68.91406 c 4.26108 0.013 8.59098 -0.14521 12.83789 -0.4375 -1.40456 -28.15625 -15.2062 -55.47369 -36.91211 -73.49023 z")
        myCanvas2.Children.Add(p1)

        Dim p2 As New Path
        p2.Data = Geometry.Parse("m 192.43406 807.90529 c 0 0 -104.109106 15.90833 -116.672619 42.42641 -12.563513 26.51808 -1.10223 36.3712 17.172593 48.99239 18.274826 12.62119 80.021506 3.39935 81.317276 -2.0203 1.29576 -5.41965 10.0356 -20.72902 9.05269 -32.24901 -2.29479 -8.19427 -9.37871 -14.49693 -17.14239 -17.46482 -3.2576 -0.98639 -6.72187 -1.17599 -10.09304 -0.79414")
        myCanvas2.Children.Add(p2)

        myBlock = New BlockUIContainer(myCanvas2)
        flow.Blocks.Add(myBlock)

        'Create the Button.
        Dim b1 As Button
        Dim buttonString As New System.Text.StringBuilder()
        buttonString.Append("<Button xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation' " & vbCrLf & " xmlns:x='http://schemas.microsoft.com/winfx/2006/xaml' ")
        buttonString.Append(" Content='Click Me!'/>")
        b1 = DirectCast(XamlReader.Parse(buttonString.ToString()), Button)

        ' Add the button to the flow document.
        flow.Blocks.Add(New BlockUIContainer(b1))

        ' Set document
        flowDocViewer.Document = flow
    End Sub

    Public Sub LoadFlowDocumentReaderWithXAMLFile(fileName As String)

        ' Save fileName as lastFile
        My.Settings.LastFile = fileName

        ' Create file stream for reading the fileName; End Using closes it, also when loading throws
        Using xamlFileStream As New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            ' Load reader with XAML file in fileStream; ReportXamlReader refuses the types that run
            ' code while loading, as a report may come from someone else
            Dim flowDoc As FlowDocument
            Try
                flowDoc = TryCast(ReportXamlReader.Load(xamlFileStream), FlowDocument)
                If flowDoc Is Nothing Then Throw New System.IO.InvalidDataException("Die Datei enthält kein Flow-Dokument.")
            Catch ex As Exception
                ' A file that is no readable report leaves the viewer as it is
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Bericht nicht geöffnet")
                Exit Sub
            End Try
            ' Set loaded flow doc as reader document
            flowDocViewer.Document = flowDoc

            ' Set the title of the window
            Dim docTitle As String = ""
            Try
                docTitle = flowDoc.Name
            Catch ex As Exception
                docTitle = ""
            End Try
            If docTitle <> "" Then
                Me.Title = String.Format("{0} ({1}) - {2}", docTitle, fileName, My.Application.Info.Title)
            Else
                Me.Title = String.Format("{0} ({1}) - {2}", System.IO.Path.GetFileName(fileName), System.IO.Path.GetDirectoryName(fileName), My.Application.Info.Title)
            End If
        End Using
    End Sub

    Private Sub SaveFlowDocumentReaderWithXAMLFile(fileName As String)

        ' A cleared viewer has no document to save, and no file is created
        If flowDocViewer.Document Is Nothing Then Exit Sub

        ' Save fileName as lastFile
        My.Settings.LastFile = fileName

        ' Set new window title
        Me.Title = fileName

        ' Create file stream for writing the fileName; End Using closes it, also when saving throws
        Using xamlFileStream As New System.IO.FileStream(fileName, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
            ' Save file with reader document
            XamlWriter.Save(flowDocViewer.Document, xamlFileStream)
        End Using
    End Sub

    Private Sub Generate_Click(sender As Object, e As RoutedEventArgs)
        generateContents()
    End Sub

    Private Sub Debug_Styles()
        Dim enumerator1 As IDictionaryEnumerator = flowDocViewer.Document.Resources.GetEnumerator
        While enumerator1.MoveNext
            Dim de As DictionaryEntry = CType(enumerator1.Current, DictionaryEntry)
            If de.Key = "header1" Then
                Dim st As Style = CType(de.Value, Style)
            End If
        End While
    End Sub

    Private Sub SaveXAML_Click(sender As Object, e As RoutedEventArgs)

        Dim lastFile As String = My.Settings.LastFile
        Dim docFileName As String
        Dim docPath As String

        Dim saveDialog As New SaveFileDialog()
        saveDialog.Title = String.Format("{0} erstellen", DEFAULT_DOCUMENT_NAME)

        ' lastFile füllen
        Try
            docFileName = System.IO.Path.GetFileNameWithoutExtension(lastFile)
            docFileName = docFileName & DEFAULT_DOCUMENT_EXTENSION
            docPath = System.IO.Path.GetDirectoryName(lastFile)
            saveDialog.InitialDirectory = docPath
            saveDialog.FileName = docFileName
        Catch ex As Exception
            docFileName = ""
            docPath = ""
        End Try

        saveDialog.DefaultExt = DEFAULT_DOCUMENT_EXTENSION
        saveDialog.Filter = String.Format("{0} ({1})|*{1}", DEFAULT_DOCUMENT_NAME, DEFAULT_DOCUMENT_EXTENSION)

        saveDialog.OverwritePrompt = True
        If (saveDialog.ShowDialog().Value) Then
            Dim fileName As String = saveDialog.FileName
            SaveFlowDocumentReaderWithXAMLFile(fileName)
        End If
    End Sub

    Private Sub LoadXAML_Click(sender As Object, e As RoutedEventArgs)
        Dim lastFile As String = My.Settings.LastFile
        Dim docFileName As String
        Dim docPath As String

        Dim loadDialog As New OpenFileDialog()
        loadDialog.Title = String.Format("{0} öffnen", DEFAULT_DOCUMENT_NAME)
        Try
            docFileName = System.IO.Path.GetFileName(lastFile)
            docPath = System.IO.Path.GetDirectoryName(lastFile)
            loadDialog.InitialDirectory = docPath
            loadDialog.FileName = docFileName
        Catch ex As Exception
            docFileName = ""
            docPath = ""
        End Try

        loadDialog.DefaultExt = DEFAULT_DOCUMENT_EXTENSION
        loadDialog.Filter = String.Format("{0} ({1})|*{1}", DEFAULT_DOCUMENT_NAME, DEFAULT_DOCUMENT_EXTENSION)

        If (loadDialog.ShowDialog().Value) Then
            Dim filename As String = loadDialog.FileName
            LoadFlowDocumentReaderWithXAMLFile(filename)
        End If
    End Sub

    Private Sub Clear_Click(sender As Object, e As RoutedEventArgs)
        flowDocViewer.Document = Nothing
    End Sub


    Private Sub SavePDF_Click(sender As Object, e As RoutedEventArgs)

        Dim lastFile As String = My.Settings.LastFile
        Dim docFileName As String
        Dim docPath As String

        Dim myDialog As New SaveFileDialog
        myDialog.Title = "PDF-Dokument erstellen"
        ' lastFile füllen
        Try
            docFileName = System.IO.Path.GetFileNameWithoutExtension(lastFile)
            docFileName = docFileName & ".pdf"
            docPath = System.IO.Path.GetDirectoryName(lastFile)
            myDialog.InitialDirectory = docPath
            myDialog.FileName = docFileName
        Catch ex As Exception
            docFileName = ""
            docPath = ""
        End Try

        myDialog.DefaultExt = ".pdf"
        myDialog.Filter = "PDF-Documents (.pdf)|*.pdf"
        myDialog.OverwritePrompt = True
        If myDialog.ShowDialog.Value Then
            Dim fileName As String = myDialog.FileName

            Dim flwDoc As FlowDocument = flowDocViewer.Document
            flowDocViewer.Document = Nothing
            If XPSFileProcessor.SaveAsPdf(flwDoc, fileName) = 0 Then
                Select Case MsgBox(String.Format("{0}" & vbCrLf & vbCrLf & "Pfad:" & vbCrLf & "{1}", System.IO.Path.GetFileName(fileName), System.IO.Path.GetDirectoryName(fileName)), MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Erstellte PDF-Datei öffnen?")
                    Case MsgBoxResult.No
                        ' Nothing
                    Case MsgBoxResult.Yes
                        Process.Start(fileName)
                End Select
            End If
            flowDocViewer.Document = flwDoc
        End If
    End Sub

    Private Sub SaveXPS_Click(sender As Object, e As RoutedEventArgs)

        Dim lastFile As String = My.Settings.LastFile
        Dim docFileName As String
        Dim docPath As String

        ' A cleared viewer has nothing to write
        If flowDocViewer.Document Is Nothing Then Exit Sub
        Dim myDialog As New SaveFileDialog
        myDialog.Title = "XPS-Dokument erstellen"
        ' lastFile füllen
        Try
            docFileName = System.IO.Path.GetFileNameWithoutExtension(lastFile)
            docFileName = docFileName & ".xps"
            docPath = System.IO.Path.GetDirectoryName(lastFile)
            myDialog.InitialDirectory = docPath
            myDialog.FileName = docFileName
        Catch ex As Exception
            docFileName = ""
            docPath = ""
        End Try

        myDialog.DefaultExt = ".xps"
        myDialog.Filter = "XPS-Documents (.xps)|*.xps"
        myDialog.OverwritePrompt = True
        If myDialog.ShowDialog.Value Then
            Dim fileName As String = myDialog.FileName
            Dim flwDoc As FlowDocument = flowDocViewer.Document
            flowDocViewer.Document = Nothing
            XPSFileProcessor.SaveAsXps(flwDoc, fileName)
            flowDocViewer.Document = flwDoc
        End If
    End Sub

    Private Sub print_click(sender As Object, e As RoutedEventArgs)

        Dim flwDoc As FlowDocument
        Dim prtDialog As New PrintDialog()

        ' A cleared viewer has nothing to print
        If flowDocViewer.Document Is Nothing Then Exit Sub
        If Not prtDialog.ShowDialog() = False Then
            flwDoc = flowDocViewer.Document
            flowDocViewer.Document = Nothing

            Dim dpSource As DocumentPaginator = DirectCast(flwDoc, IDocumentPaginatorSource).DocumentPaginator
            dpSource = New DocumentPaginatorWrapper(dpSource)

            prtDialog.PrintDocument(dpSource, "FlowDocument")
            flowDocViewer.Document = flwDoc
        End If
    End Sub

    Private Sub flowDocViewer_SourceUpdated(sender As Object, e As DataTransferEventArgs) Handles flowDocViewer.SourceUpdated
        flowDocViewer.Zoom = 1.0
    End Sub

    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Me.Title = String.Format("{0}", My.Application.Info.Title)
    End Sub
End Class
