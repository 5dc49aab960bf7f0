Imports System.Globalization
Imports System.IO

''' <summary>
''' Plays the spreadsheet that hosts part 001: creates the application by name, passes the wall,
''' load-case and height ranges (CSV files laid out like the sheet's ranges, ";" separated), prints
''' the results and, on request, writes DXF or opens a dialog.
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.WriteLine("usage: SpreadsheetHost walls.csv loadcases.csv heights.csv [dxf FILE | import | loadcases | connector]")
            Return 1
        End If
        ' A host handles the exceptions of its UI: the message is printed and the dialog stays open
        ' (here, for instance, the WPF preview that Mono cannot draw).
        AddHandler System.Windows.Forms.Application.ThreadException, Sub(sender, e) Console.WriteLine("error: " & e.Exception.Message)
        ' As the spreadsheet does it: late bound, by name.
        Dim app As Object = CreateObject("AlveNo.ShearWalls.application")
        Dim storey As Object = app.storey
        storey.inputData_Walls = range(args(0))
        storey.inputData_LoadCases = range(args(1))
        storey.inputData_Elevation = range(args(2))

        print("resultData_General", storey.resultData_General)
        print("resultData_Wall_LoadCases (Wind: index, max |F|, load case, l, F/l)", storey.resultData_Wall_LoadCases)

        Select Case If(args.Length > 3, args(3), "")
            Case "dxf"
                Call New AlveNo.ShearWalls.WM_DXF_IO().writeLayersToFile(storey, args(4))
                Console.WriteLine("DXF written: " & args(4))
            Case "import"
                Console.WriteLine("DXF import dialog: " & app.showDXFImport().ToString)
                print("walls after the dialog", app.storey.inputData_Walls)
            Case "loadcases"
                Dim dialog As New AlveNo.Form_LoadCase With {.storey = storey}
                Console.WriteLine("load-case dialog: " & dialog.ShowDialog().ToString)
                print("load cases after the dialog", storey.inputData_LoadCases)
            Case "connector"
                Call New AlveNo.Form_Connector().ShowDialog()
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' A CSV file as a 2-D range; cells that read as numbers (dot decimal) become Doubles.
    ''' </summary>
    Private Function range(file As String) As Object(,)
        Dim rows = IO.File.ReadAllLines(file).Where(Function(l) l.Trim <> "").Select(Function(l) l.Split(";"c)).ToArray
        Dim cells(rows.Length - 1, rows.Max(Function(r) r.Length) - 1) As Object
        For i = 0 To rows.Length - 1
            For j = 0 To rows(i).Length - 1
                Dim number As Double
                cells(i, j) = If(Double.TryParse(rows(i)(j), NumberStyles.Float, CultureInfo.InvariantCulture, number), CObj(number), rows(i)(j).Trim)
            Next
        Next
        Return cells
    End Function

    Private Sub print(title As String, data As Object(,))
        Console.WriteLine(title)
        For i = 0 To data.GetUpperBound(0)
            Console.WriteLine("  " & String.Join(" | ", Enumerable.Range(0, data.GetLength(1)).Select(Function(j) Convert.ToString(data(i, j), CultureInfo.InvariantCulture))))
        Next
    End Sub
End Module
