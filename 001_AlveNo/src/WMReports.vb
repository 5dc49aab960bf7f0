''' <summary>
''' a report in WM-style that can be exported as pdf or xps or pm-xml
''' </summary>
''' <remarks></remarks>
Public Class WMReport

    Private Const DEFAULTEXTENSION As String = ".wmReport"

#Region "Fields"
    Private p_filename As String
    Private p_fileNamePDF As String
    Private p_fileExtension As String
    Private p_saved As Boolean
    Private p_Name As String
    Private p_creatorModule As String
    Private p_creatorVersion As String
    Private _wpfdoc As Windows.Documents.FlowDocument 'contains all Paragraphs

    Private p_pageWidth As Double       ' in millimeter
    Private p_pageHeight As Double      ' in millimeter
    Private p_margin As New Margin
    Private p_header As New headerFooter
    Private p_footer As New headerFooter
#End Region

#Region "Properties"
    ''' <summary>
    ''' set or get saved-status of the report
    ''' </summary>
    Property saved As Boolean
        Get
            Return p_saved
        End Get
        Set(value As Boolean)
            p_saved = value
        End Set
    End Property

    Property fileExtension As String
        Get
            Return p_fileExtension
        End Get
        Set(value As String)
            p_fileExtension = value
            saved = False
            updateFileExtension()
        End Set
    End Property
    ''' <summary>
    ''' Does nothing while no file name is set. A name without an extension gets the current one
    ''' appended, so "calc" becomes "calc.wmReport". The comparison ignores case, so "calc.WMREPORT"
    ''' is left as it is.
    ''' </summary>
    Private Sub updateFileExtension()
        If p_filename = "" Then Exit Sub
        Dim oldExtension As String = System.IO.Path.GetExtension(p_filename)
        If oldExtension = "" Then
            p_filename = p_filename & p_fileExtension
        Else
            If LCase(oldExtension) <> LCase(p_fileExtension) Then
                p_filename = System.IO.Path.ChangeExtension(p_filename, p_fileExtension)
            End If
        End If
    End Sub

    ''' <summary>
    ''' set or get filename (without extension)
    ''' </summary>
    Property fileName As String
        Get
            Return p_filename
        End Get
        Set(value As String)
            p_filename = value
            saved = False
            updateFileExtension()
        End Set
    End Property

    ''' <summary>
    ''' get or set the flowdocument containing all textelements of this report
    ''' </summary>
    Property wpfDoc As Windows.Documents.FlowDocument
        Get
            Return _wpfdoc
        End Get
        Set(value As Windows.Documents.FlowDocument)
            ' A replacement document carries none of the styles or page settings made in the
            ' constructor. Heading, subscript and other style references resolve only if it holds
            ' the same resource keys. Setting this does not clear saved.
            _wpfdoc = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' initialize an empty report
    ''' </summary>
    ''' <param name="filename">filename(without extension)</param>  
    Sub New(filename)
        Me.wpfDoc = New Windows.Documents.FlowDocument
        ' The extension must be set before the file name. The fileName setter appends whatever
        ' extension is current, and at this point the name is still empty, so no extension is
        ' added yet.
        fileExtension = DEFAULTEXTENSION
        saved = False
        Me.fileName = filename

        ' initialize the documenten with standard-setting :

        With Me.wpfDoc
            ' default pagesize : A4
            p_pageWidth = 210.0 ' in mm
            p_pageHeight = 297.0 ' in mm

            ' default margins : top, left = 20mm, right = 10mm, bottom = 15mm

            With margin
                .left = 20.0 ' in mm
                .top = 20.0 ' in mm
                .right = 10.0 ' in mm
                .bottom = 15.0 ' in mm
            End With

            ' default header and footer
            With p_header
                .Left = "Seite {p}"
                .Center = ""
                .Right = ""
                .verticalMargin_mm = 10
            End With

            With p_footer
                .Left = ""
                .Center = ""
                .Right = "{d:dd.MM.yyyy}"
                .verticalMargin_mm = 10
            End With


            ' default font is arial 10
            .FontFamily = New Windows.Media.FontFamily("Arial")
            .FontSize = 10.0

            'standardcolumn width is 20cm so there is no columbreak 
            .ColumnWidth = 20.0 * 100 ' use 100

            ' some standard styles for text
            'define a style to adjust the font-size 
            Me.wpfDoc.Resources = New Windows.ResourceDictionary
            'heading 1 : 16pt
            Dim h1 As New Windows.Style()
            h1.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontSizeProperty, 16.0))
            h1.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontWeightProperty, Windows.FontWeights.Bold))
            Me.wpfDoc.Resources.Add("heading1", h1)
            'heading 2 : 14pt
            Dim h2 As New Windows.Style()
            h2.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontSizeProperty, 14.0))
            h2.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontWeightProperty, Windows.FontWeights.Bold))
            Me.wpfDoc.Resources.Add("heading2", h2)
            'heading 3 : 12pt
            Dim h3 As New Windows.Style()
            h3.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontSizeProperty, 12.0))
            h3.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontWeightProperty, Windows.FontWeights.Bold))
            Me.wpfDoc.Resources.Add("heading3", h3)
            'heading 4 : 10pt
            Dim h4 As New Windows.Style()
            h4.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontSizeProperty, 10.0))
            h4.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontWeightProperty, Windows.FontWeights.Bold))
            Me.wpfDoc.Resources.Add("heading4", h4)

            'subscript
            Dim sub1 As New Windows.Style()
            sub1.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontSizeProperty, 8.0))
            sub1.Setters.Add(New Windows.Setter(Windows.Documents.Inline.BaselineAlignmentProperty, Windows.BaselineAlignment.Subscript))
            Me.wpfDoc.Resources.Add("subscript", sub1)

            'superscript
            Dim sup1 As New Windows.Style()
            sup1.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontSizeProperty, 8.0))
            sup1.Setters.Add(New Windows.Setter(Windows.Documents.Inline.BaselineAlignmentProperty, Windows.BaselineAlignment.Superscript))
            Me.wpfDoc.Resources.Add("superscript", sup1)

            'bold
            Dim b1 As New Windows.Style()
            b1.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontWeightProperty, Windows.FontWeights.Bold))
            Me.wpfDoc.Resources.Add("bold", b1)

            'Italic
            Dim i1 As New Windows.Style()
            i1.Setters.Add(New Windows.Setter(Windows.Documents.TextElement.FontStyleProperty, Windows.FontStyles.Italic))
            Me.wpfDoc.Resources.Add("italic", i1)

            'Strikethrough
            Dim st1 As New Windows.Style()
            st1.Setters.Add(New Windows.Setter(Windows.Documents.Inline.TextDecorationsProperty, Windows.TextDecorations.Strikethrough))
            Me.wpfDoc.Resources.Add("strikethrough", st1)


        End With
    End Sub

    ''' <summary>
    ''' get or set the header for the report
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property header As headerFooter
        Get
            Return p_header
        End Get
        Set(value As headerFooter)
            p_header = value
            saved = False
        End Set
    End Property

    ''' <summary>
    ''' get or set the footer for the report
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property footer As headerFooter
        Get
            Return p_footer
        End Get
        Set(value As headerFooter)
            p_footer = value
            saved = False
        End Set
    End Property

    ''' <summary>
    ''' get or set the margin of the page
    ''' </summary>
    Property margin As Margin
        Get
            Return p_margin
        End Get
        Set(value As Margin)
            p_margin = value
            saved = False
        End Set
    End Property

    ''' <summary>
    ''' get or set the name of the object (for example the filename of the source-object)
    ''' </summary>
    Property Name As String
        Get
            Return p_Name
        End Get
        Set(value As String)
            p_Name = value
            saved = False
        End Set
    End Property

    Property CreatorModule As String
        Get
            Return p_creatorModule
        End Get
        Set(value As String)
            p_creatorModule = value
            saved = False
        End Set
    End Property

    Property CreatorVersion As String
        Get
            Return p_creatorVersion
        End Get
        Set(value As String)
            p_creatorVersion = value    'set the version of the model-computer at the time of saving
            saved = False
        End Set
    End Property

    ''' <summary>
    ''' get or set pageWidth in millimeter
    ''' </summary>
    Property pageWidth As Double
        Get
            Return p_pageWidth
        End Get
        Set(value As Double)
            p_pageWidth = value
            saved = False
        End Set
    End Property

    ''' <summary>
    ''' get or set pageHeight in millimeter
    ''' </summary>
    Property pageHeight As Double
        Get
            Return p_pageHeight
        End Get
        Set(value As Double)
            p_pageHeight = value
            saved = False
        End Set
    End Property

    ''' <summary>
    ''' add an headline of style 1..4
    ''' </summary>
    ''' <param name="level">1..4</param>
    ''' <param name="text">text for the heading</param>
    ''' <remarks></remarks>
    Sub addHeading(level As Integer, text As String)
        Dim p As Windows.Documents.Paragraph = paragraphFromTags(text, Windows.TextAlignment.Left)

        ' Any level other than 1, 2 or 3, including 0 and negatives, gets heading4.
        Select Case level
            Case 1
                p.SetResourceReference(Windows.FrameworkElement.StyleProperty, "heading1")
            Case 2
                p.SetResourceReference(Windows.FrameworkElement.StyleProperty, "heading2")
            Case 3
                p.SetResourceReference(Windows.FrameworkElement.StyleProperty, "heading3")
            Case Else
                p.SetResourceReference(Windows.FrameworkElement.StyleProperty, "heading4")
        End Select
        Me.wpfDoc.Blocks.Add(p)
        Me.saved = False
    End Sub

    ''' <summary>
    ''' add a paragraph of text to the report
    ''' </summary>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Sub addParagraph(text As String)
        Dim p As Windows.Documents.Paragraph = paragraphFromTags(text, Windows.TextAlignment.Left)
        Me.wpfDoc.Blocks.Add(p)
        Me.saved = False
    End Sub

    ''' <summary>
    ''' add a table from the tableArray of objects to the report
    ''' </summary>
    ''' <param name="tableArray">(row,column)data with the first row beeing the caption of the columns
    ''' the first column being the captions of the rows
    ''' double numbers are displayed as Excel-G standard format (if more than 12 digits you will see 1,23E+20)</param>
    ''' <param name="doAutoResizeColumns"></param>
    Sub addTable(tableArray(,) As Object, Optional ByVal doAutoResizeColumns As Boolean = False)

        Dim column As Long
        Dim row As Long

        'dim columns
        Dim numColumns = UBound(tableArray, 2) - LBound(tableArray, 2) + 1
        Dim numrows = UBound(tableArray, 1) - LBound(tableArray, 1) + 1

        Dim thisTable As New Windows.Documents.Table

        Dim tableRow As Windows.Documents.TableRow
        Dim tableRowGroup As Windows.Documents.TableRowGroup
        Dim tableCell As Windows.Documents.TableCell


        'do formatting of table
        thisTable.Margin = New Windows.Thickness(0, 0, 30, 0)


        'do set the text of each cell
        For row = LBound(tableArray, 1) To UBound(tableArray, 1)
            ' Each row is placed in its own TableRowGroup. The first row adds one TableColumn per
            ' column.
            tableRow = New System.Windows.Documents.TableRow

            For column = LBound(tableArray, 2) To UBound(tableArray, 2)
                If row = LBound(tableArray, 1) Then thisTable.Columns.Add(New System.Windows.Documents.TableColumn)
                ' Strings are left-aligned. Single, Double and integer types are right-aligned and
                ' formatted with "G" in the current culture, so 1.5 shows as "1,5" under a German
                ' culture.
                Select Case TypeName(tableArray(row, column))
                    Case "String"
                        tableCell = New Windows.Documents.TableCell(New Windows.Documents.Paragraph(New Windows.Documents.Run(CStr(tableArray(row, column)))))
                        tableCell.TextAlignment = Windows.TextAlignment.Left
                    Case "Double", "Single"
                        tableCell = New Windows.Documents.TableCell(New Windows.Documents.Paragraph(New Windows.Documents.Run(String.Format("{0:G}", tableArray(row, column)))))
                        tableCell.TextAlignment = Windows.TextAlignment.Right
                    Case "Long", "Integer", "Byte"
                        tableCell = New Windows.Documents.TableCell(New Windows.Documents.Paragraph(New Windows.Documents.Run(String.Format("{0:G}", tableArray(row, column)))))
                        tableCell.TextAlignment = Windows.TextAlignment.Right
                    ' Any other value, an empty cell included, gets a left-aligned cell of its own.
                    Case Else
                        tableCell = New Windows.Documents.TableCell(New Windows.Documents.Paragraph(New Windows.Documents.Run(String.Format("{0}", tableArray(row, column)))))
                End Select
                tableRow.Cells.Add(tableCell)
            Next
            tableRowGroup = New Windows.Documents.TableRowGroup
            tableRowGroup.Rows.Add(tableRow)
            thisTable.RowGroups.Add(tableRowGroup)
        Next

        'resize columns if asked for
        If doAutoResizeColumns Then
            autoresizeColumns(thisTable)
        End If

        'add table to the wpfDocument
        Me.wpfDoc.Blocks.Add(thisTable)
        Me.saved = False
    End Sub

    'from stack overflow:
    Private Sub autoresizeColumns(table As Windows.Documents.Table)
        ' Sets each column to the widest measured cell in that column. Rows with fewer cells than
        ' columns only widen the columns they reach, and columns with no cells get width 0.
        Dim colCount As Integer

        Dim columns = table.Columns
        Dim groups = table.RowGroups


        Dim rows As Windows.Documents.TableRowCollection

        colCount = columns.Count
        Dim cellCount = 0

        Dim maxWidths = New Double(colCount - 1) {}
        Dim colIndex As Integer
        Dim currentWidth As Double
        Dim textRange As Windows.Documents.TextRange

        For Each trg As Windows.Documents.TableRowGroup In groups
            rows = trg.Rows
            For rowIndex As Integer = 0 To rows.Count - 1
                Dim cells = rows(rowIndex).Cells

                ' If this table contains irregular row defintions, keep track of the logical number of columns.
                cellCount = cells.Count
                ' Calculate max width of each logical column.
                colIndex = 0
                While colIndex < colCount AndAlso colIndex < cellCount
                    Dim cell = cells(colIndex)
                    textRange = New Windows.Documents.TextRange(cell.ContentStart, cell.ContentEnd)
                    ' 19 units, about 5 mm, are added to the measured text width for the space
                    ' around the text in a cell.
                    currentWidth = getDesiredWidth(textRange) + 19
                    If currentWidth > maxWidths(colIndex) Then
                        maxWidths(colIndex) = currentWidth
                    End If
                    colIndex += 1
                End While
            Next
        Next


        ' Set the width of each column to the max width of that column.
        For colIndex = 0 To colCount - 1
            columns(colIndex).Width = New Windows.GridLength(maxWidths(colIndex))
        Next
    End Sub


    ''' <summary>
    ''' Measures the range text on a single line with the font family, style, weight and size read
    ''' from the range. The brush does not change the width.
    ''' </summary>
    Private Function getDesiredWidth(textRange As Windows.Documents.TextRange) As Double
        Dim text As String = textRange.Text
        Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim direction As Windows.FlowDirection = Windows.FlowDirection.LeftToRight

        Dim family As Windows.Media.FontFamily = TryCast(textRange.GetPropertyValue(Windows.Documents.TextElement.FontFamilyProperty), Windows.Media.FontFamily)
        Dim style As Windows.FontStyle = CType(textRange.GetPropertyValue(Windows.Documents.TextElement.FontStyleProperty), Windows.FontStyle)
        Dim weight As Windows.FontWeight = CType(textRange.GetPropertyValue(Windows.Documents.TextElement.FontWeightProperty), Windows.FontWeight)
        Dim face As New Windows.Media.Typeface(family, style, weight, Windows.FontStretches.Normal)
        Dim size As Double = CDbl(textRange.GetPropertyValue(Windows.Documents.TextElement.FontSizeProperty))
        Dim formatted As Windows.Media.FormattedText = New Windows.Media.FormattedText(text, culture, direction, face, size, Windows.Media.Brushes.Black, Nothing, Windows.Media.TextFormattingMode.Display)
        Return formatted.Width
    End Function

    ''' <summary>
    ''' construct a wpf-Paragraph with tags (subscript and sup:scripts, bold and italics)
    ''' and symbols (like alpha...)
    ''' </summary>
    ''' <param name="Text">is the text to be expanded -  containing certain tags</param>
    ''' <param name="alignment">is the alignment                for the paragraph</param>
    ''' <returns>a wpf -paragraph</returns>
    ''' <remarks></remarks>
    Shared Function paragraphFromTags(ByVal Text As String, Optional ByVal alignment As Windows.TextAlignment = Windows.TextAlignment.Left) As Windows.Documents.Paragraph
        Dim p As New Windows.Documents.Paragraph
        Dim l As New List(Of Windows.Documents.Run)
        Dim firstTagPos As Integer
        Dim textPos As Integer
        Dim thisTagpos As Integer
        Dim nextTagPos As Integer
        Dim nextTag As Integer

        Dim s1 As String
        Dim s2 As String
        Dim tagFound As Boolean

        'for symbol-replace
        Dim symbolcount As Integer = 0
        Dim symbol() As String = {Chr(92) & "alpha;", Chr(92) & "beta;", Chr(92) & "gamma;", Chr(92) & "delta;", Chr(92) & "epsilon;",
                                  Chr(92) & "eta;", Chr(92) & "lambda;", Chr(92) & "mu;", Chr(92) & "nu;", Chr(92) & "pi;",
                                  Chr(92) & "rho;", Chr(92) & "sigma;", Chr(92) & "tau;", Chr(92) & "phi;", Chr(92) & "varphi;",
                                  Chr(92) & "psi;", Chr(92) & "kappa;", Chr(92) & "cdot;", Chr(92) & "infty;", Chr(92) & "lteq;",
                                  Chr(92) & "gteq;", Chr(92) & "oplus;", Chr(92) & "cdot;", Chr(92) & "plusminus;", Chr(92) & "minusplus;",
                                  Chr(92) & "Delta;"}
        'decimal unicode https://en.wikipedia.org/wiki/Greek_alphabet
        Dim symbolUnicodeDezimal() As Long = {945, 946, 947, 948, 949,
                                              951, 955, 956, 957, 960,
                                              961, 963, 964, 966, 966,
                                              968, 1008, 183, 8734, 8804,
                                              8805, 8853, 183, 177, 8723,
                                              916}

        Dim tags() As String = {"sub", "sup", "b", "i", "strike"}
        Dim tagsStyle() As String = {"subscript", "superscript", "bold", "italic", "strikethrough"}

        'first convert "\n\r" or "\r\n" tags to newline and return character
        Dim lookFortags() As String = {"<br>", "\n\r", "\r\n", "\n", "\r"}
        Dim i As Integer

        ' The order of lookFortags matters. The two-character pairs are replaced before the single
        ' "\n" and "\r", so a pair becomes one line break and not two. These are literal backslash
        ' sequences in the text.
        For i = LBound(lookFortags) To UBound(lookFortags)
            If Text.Contains(lookFortags(i)) Then
                Text = Text.Replace(lookFortags(i), Environment.NewLine)
            End If
        Next

        '0 - do replace symbols
        For i = LBound(symbol) To UBound(symbol)
            If Text.Contains(symbol(i)) Then
                symbolcount += 1
                Text = Text.Replace(symbol(i), CStr(Convert.ToChar(symbolUnicodeDezimal(i))))
            End If
        Next


        'build the underlined and italic and subscript/superscript and bold runs

        textPos = 1
        ' Positions are 1-based, as InStr and Mid use them. Each pass picks the earliest opening
        ' tag of the five found from textPos on. The text before it becomes a plain run, and the
        ' text up to the first matching closing tag becomes a styled run.
        Do
            firstTagPos = 0
            tagFound = False
            'search all tags and remember the first one
            For i = LBound(tags) To UBound(tags)
                s1 = String.Format("<{0}>", tags(i))
                s2 = String.Format("</{0}>", tags(i))
                nextTagPos = InStr(textPos, Text, s1)
                If nextTagPos > 0 Then
                    If tagFound = False Then
                        firstTagPos = nextTagPos
                        nextTag = i
                    Else
                        If nextTagPos < firstTagPos Then
                            firstTagPos = nextTagPos
                            nextTag = i
                        End If
                    End If
                    tagFound = True
                End If

            Next
            If tagFound Then
                nextTagPos = firstTagPos
                i = nextTag
            End If
            If nextTagPos > 0 Then
                'get the related closingTag-Position
                s1 = String.Format("<{0}>", tags(i))
                s2 = String.Format("</{0}>", tags(i))
                ' Tags do not nest. A different tag inside the styled text stays in that run as
                ' literal text, because only the closing tag of the same kind is searched for.
                thisTagpos = InStr(nextTagPos, Text, s2)
                If thisTagpos > 0 Then
                    'if found the first run is the part before the tag, the second is the part inside the tag
                    Dim firstRun = New Windows.Documents.Run(Mid(Text, textPos, nextTagPos - textPos))
                    Dim secondRun = New Windows.Documents.Run(Mid(Text, nextTagPos + Len(s1), thisTagpos - nextTagPos - Len(s1)))

                    ' The style is a resource reference. It resolves only where a "subscript",
                    ' "superscript", "bold", "italic" or "strikethrough" key is reachable, as in
                    ' the document built by the constructor.
                    secondRun.SetResourceReference(Windows.FrameworkElement.StyleProperty, tagsStyle(i))
                    p.Inlines.Add(firstRun)
                    p.Inlines.Add(secondRun)
                    textPos = thisTagpos + Len(s2)
                Else
                    ' An opening tag without its closing tag ends the search; the rest of the text,
                    ' tag included, becomes the plain last run.
                    nextTagPos = 0
                End If
            End If
        Loop While textPos < Text.Length And nextTagPos > 0

        ' A text of length 1 is taken whole. An empty text adds no inline at all, and the
        ' paragraph stays empty.
        If Text.Length = 1 Then
            'when text is a single character or no text
            Dim firstRun = New Windows.Documents.Run
            firstRun.Text = Text
            p.Inlines.Add(firstRun)

        ElseIf textPos <= Text.Length Then
            'add remainder of textString to last 
            Dim firstRun = New Windows.Documents.Run(Mid(Text, textPos))

            p.Inlines.Add(firstRun)

        End If

        p.TextAlignment = alignment

        Return p
    End Function

    Sub Save()

        'Convert Windows.documents.flowdocument to xml:
        ' The element name must be an identifier, so other characters, and a leading digit, become
        ' "_" (a source file name "storey 1.xlsx" gives "storey_1_xlsx").
        If Me.Name <> "" Then Me.wpfDoc.Name = System.Text.RegularExpressions.Regex.Replace(Me.Name, "^(?=\d)|\W", "_")

        ' Millimetres are converted to WPF units of 1/96 inch: mm / 10 / 2.54 * 96. A4 width 210
        ' mm gives about 793.7 units, and height 297 mm about 1122.5.
        Me.wpfDoc.PageWidth = p_pageWidth * 96 / 10 / 2.54  'convert mm to wpf-space (96 dots/inch)
        Me.wpfDoc.PageHeight = p_pageHeight * 96 / 10 / 2.54

        With p_margin
            ' The margins use the same mm-to-unit conversion. The default 20 mm gives about 75.6
            ' units and 15 mm about 56.7.
            Me.wpfDoc.PagePadding = New System.Windows.Thickness(.left * 96 / 10 / 2.54, .top * 96 / 10 / 2.54, .right * 96 / 10 / 2.54, .bottom * 96 / 10 / 2.54)
        End With

        Me.wpfDoc.Tag = String.Format("created on {0:dd.MM.yyy} from {1}", Now, "AlveNo Holzbausoftware")

        ' add the creator
        addResourceElement("creator", "AlveNo")
        addResourceElement("creatorModule", Me.CreatorModule)
        addResourceElement("creatorVersion", Me.CreatorVersion)

        ' add the print-headers and footers 
        addResourceElement("headerLeft", p_header.Left)
        addResourceElement("headerCenter", p_header.Center)
        addResourceElement("headerRight", p_header.Right)
        addResourceElement("headerVerticalMargin", p_header.verticalMargin_mm)
        addResourceElement("footerLeft", p_footer.Left)
        addResourceElement("footerCenter", p_footer.Center)
        addResourceElement("footerRight", p_footer.Right)
        addResourceElement("footerVerticalMargin", p_footer.verticalMargin_mm)


        ' FileMode.Create overwrites an existing file. saved becomes True only after the XAML has
        ' been written and the stream closed.
        Dim fstream As New System.IO.FileStream(fileName, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
        System.Windows.Markup.XamlWriter.Save(Me.wpfDoc, fstream)

        fstream.Close()
        saved = True

        ' create the PDF-file in the same directory 
        Try
            Me.toPdf(False)
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>view the report via the </summary>
    ''' <param name="tryPdfFirst">if TRUE try to open the pdf-version of the report
    ''' </param>
    Sub view(Optional tryPdfFirst As Boolean = False)
        ' Does nothing until the report has been saved. With tryPdfFirst, it falls back to opening
        ' the report file when no PDF can be opened.
        If p_saved Then
            If tryPdfFirst = True Then
                If Not (viewPDF()) Then
                    System.Diagnostics.Process.Start(fileName)
                End If
            Else
                System.Diagnostics.Process.Start(fileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' if pdf-version is available open it in the pdf-viewer
    ''' </summary>
    ''' <returns>TRUE if pdf-version exists and was started</returns>
    Function viewPDF() As Boolean
        ' Opens the PDF only when the report is saved, a PDF path was recorded by toPdf, and that
        ' file exists on disk.
        If p_saved And p_fileNamePDF <> "" Then
            If System.IO.File.Exists(p_fileNamePDF) Then
                System.Diagnostics.Process.Start(p_fileNamePDF)
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' save the file with the last filename as pdf-version
    ''' the original report must be saved before
    ''' create the pdf-file in the same directory with the same filename
    ''' </summary>
    ''' <param name="openPDFViewer">if TRUE also open a pdf-viewer afterwards </param>
    Sub toPdf(Optional openPDFViewer As Boolean = False)
        ' Converts only a saved report, because the conversion works on the file on disk.
        If Not (p_saved) Then Exit Sub

        'do the conversion of the XML-File to a PDF - file
        ' the file must have an association active with the application-converter
        ' First try to convert the current model-file to PDF
        Dim myprocinf As New System.Diagnostics.ProcessStartInfo
        ' Uses the shell verb "topdf" on the report file. It works only where that verb is
        ' registered for the report extension.
        myprocinf.Verb = "topdf"
        myprocinf.FileName = Me.fileName

        Dim myproc As System.Diagnostics.Process

        Dim exitcode As Integer
        ' A verb that is not registered, or a start that fails or hands over to a running process
        ' (Nothing), records no PDF.
        Try
            myproc = System.Diagnostics.Process.Start(myprocinf)
            myproc.WaitForExit()
            exitcode = myproc.ExitCode
        Catch ex As Exception
            Exit Sub
        End Try
        ' The PDF path is recorded only on exit code 0. "calc.wmReport" gives "calc.pdf" in the
        ' same directory.
        If exitcode = 0 Then
            Me.p_fileNamePDF = System.IO.Path.ChangeExtension(Me.fileName, ".pdf")
            If openPDFViewer Then Me.viewPDF()
        End If


    End Sub

    Private Sub addResourceElement(key As String, value As Object)
        If TypeName(value) = "String" AndAlso value = "" Then
            ' An empty string is stored as a zero-width space. The resource then always holds a
            ' non-empty string that prints as nothing.
            value = ChrW(&H200B).ToString()
        End If
        ' Save writes these keys on every call. Updating an existing key, rather than adding it
        ' again, lets the report be saved more than once.
        If Me.wpfDoc.Resources.Contains(key) Then
            Me.wpfDoc.Resources(key) = value
        Else
            Me.wpfDoc.Resources.Add(key, value)
        End If
    End Sub

End Class


''' <summary>
''' Implements a serializable dictionary based on generic Dictionary
''' </summary>
''' <remarks>
'''   most of code is from
'''   http://www.codeproject.com/Articles/12853/Simple-Serialization-of-Generic-Dictionary
'''   introduced serializedString as public property 
''' </remarks>
<Serializable()> _
    Public Class SerializableDictionary(Of TKey, TVal)
    Inherits Dictionary(Of TKey, TVal)
    Implements System.Xml.Serialization.IXmlSerializable

    ' Default constants for name of root and item tags
    Const DEFAULT_TAG_TAG = "Tags"
    Const DEFAULT_ITEM_TAG = "Item"
    Const DEFAULT_KEY_TAG = "Key"
    Const DEFAULT_VALUE_TAG = "Value"

    ''' <summary>
    ''' constructor for the dictionary
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' get a string that represents the xml-serialized dictionary 
    ''' introduced by myself
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property serializedString As String
        Get
            'save serializable dictionary to a XML string
            Using strwrtr As New Utf8StringWriter
                ' Utf8StringWriter makes the XML declaration name UTF-8 rather than the UTF-16 of
                ' a plain StringWriter.
                Using xmlwtr As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(strwrtr)
                    Me.WriteXml(xmlwtr)
                End Using
                Return strwrtr.ToString
            End Using
        End Get
        Set(value As String)
            ' Reading adds to the existing entries without clearing them. An exception, such as
            ' malformed XML or a duplicate key, reaches the caller; the entries read before it stay.
            Using strrdr As New System.IO.StringReader(value)
                Using xmlrdr As System.Xml.XmlReader = System.Xml.XmlReader.Create(strrdr)
                    Me.ReadXml(xmlrdr)
                End Using
            End Using
        End Set
    End Property

    ''' <summary>
    ''' Item tag. By Default will be 'Item' but can be overwritten by base classes.
    ''' </summary>
    Protected Overridable ReadOnly Property ItemTagName() As String
        Get
            Return DEFAULT_ITEM_TAG
        End Get
    End Property

    ''' <summary>
    ''' Key Tag. By Default will be 'Key' but can be overwritten by base classes.
    ''' </summary>
    Protected Overridable ReadOnly Property KeyTagName() As String
        Get
            Return DEFAULT_KEY_TAG
        End Get
    End Property

    ''' <summary>
    ''' Value tag. By Default will be 'Value' but can be overwritten by base classes.
    ''' </summary>
    Protected Overridable ReadOnly Property ValueTagName() As String
        Get
            Return DEFAULT_VALUE_TAG
        End Get
    End Property

    ''' <summary>
    ''' read the dictionary from a xml-file
    ''' </summary>
    ''' <param name="reader"></param>
    ''' <remarks></remarks>
    Public Sub ReadXml(reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        Dim keySerializer As New System.Xml.Serialization.XmlSerializer(GetType(TKey))
        Dim valueSerializer As New System.Xml.Serialization.XmlSerializer(GetType(TVal))

        ' The enclosing element is consumed first. An empty one leaves the dictionary unchanged.
        ' After it the reader expects the root "Tags", whose name cannot be overridden, then
        ' Item/Key/Value elements.
        Dim wasEmpty As Boolean = reader.IsEmptyElement
        reader.Read()

        If wasEmpty Then Return

        reader.ReadStartElement(DEFAULT_TAG_TAG)
        Do While reader.NodeType <> System.Xml.XmlNodeType.EndElement
            reader.ReadStartElement(ItemTagName)
            reader.ReadStartElement(KeyTagName)
            Dim key As TKey = CType(keySerializer.Deserialize(reader), TKey)
            reader.ReadEndElement()
            reader.ReadStartElement(ValueTagName)
            Dim value As TVal = CType(valueSerializer.Deserialize(reader), TVal)
            reader.ReadEndElement()
            ' Add throws on a key that is already present, so the input must not repeat keys.
            Me.Add(key, value)
            reader.ReadEndElement()
            reader.MoveToContent()
        Loop
        reader.ReadEndElement()
    End Sub


    ''' <summary>
    ''' Writes the dictionary to XML.
    ''' </summary>
    ''' <param name="writer">XmlWriter used</param>
    Public Sub WriteXml(writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        Dim keySerializer As New System.Xml.Serialization.XmlSerializer(GetType(TKey))
        Dim valueSerializer As New System.Xml.Serialization.XmlSerializer(GetType(TVal))

        ' Writes out opening tag for root
        writer.WriteStartElement(DEFAULT_TAG_TAG)

        ' Loops through dictionary
        For Each key As TKey In Me.Keys
            writer.WriteStartElement(ItemTagName)
            writer.WriteStartElement(KeyTagName)
            keySerializer.Serialize(writer, key)
            writer.WriteEndElement()
            writer.WriteStartElement(ValueTagName)
            Dim value As TVal = Me(key)
            valueSerializer.Serialize(writer, value)
            writer.WriteEndElement()
            writer.WriteEndElement()
        Next

        ' Writes out closing tag for root
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' to comstruct a xmlschema for the dictionary not used
    ''' </summary>
    ''' <returns></returns>
    Private Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        ' Returns Nothing, as IXmlSerializable expects when no schema is supplied.
        Return Nothing
    End Function

    Private Class Utf8StringWriter
        Inherits System.IO.StringWriter
        Public Overrides ReadOnly Property Encoding() As System.Text.Encoding
            Get
                Return System.Text.Encoding.UTF8
            End Get
        End Property
    End Class


End Class

Public Class WallConstructionType
    Private _index As Integer
    Private _caption As String
    Private _description As String
    Private _stiffnessValue As Double
End Class

Public Class WMDictionaryChangedEventArgs(Of TKey, TValue)
    Inherits EventArgs

    Property Type As Operation

    Property Key As TKey

    Property Value As TValue

End Class
