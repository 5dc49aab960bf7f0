Imports System.Globalization
Imports System.IO
Imports Media = System.Windows.Media
Imports Shapes = System.Windows.Shapes

Namespace WMDraw
''' <summary>
''' svg writes an SVG file; wpf draws onto the Canvas in ContextObject.Item; Single writes the same
''' drawing as one PNG file (for a PictureBox).
''' </summary>
Public Enum Contexts
    svg
    wpf
    [Single]
End Enum

''' <summary>
''' Margins of the drawing area on the sheet, in pixels of 1/96 inch (paper) or fractions of the
''' sheet (relative).
''' </summary>
Public Class contextMargin
    Inherits Global.AlveNo.Margin
    Public Property Reference As Reference = Reference.paper
End Class

''' <summary>
''' Where a drawing goes: Item is the WPF Canvas for wpf; svg and Single take the sheet's height,
''' width and unit from setContext.
''' </summary>
Public Class context
    Public Property Item As Object
    Public Property fitWidth As Boolean
    Public Property fitHeight As Boolean
    Public Property fitProportional As Boolean
    Public ReadOnly Property Margin As New contextMargin
    Friend Property sheetHeight_mm As Double = 120
    Friend Property sheetWidth_mm As Double = 160
End Class

''' <summary>
''' Collects elements in model units and renders them fitted into the sheet less its margins.
''' </summary>
Public Class Drawing
    Friend Const MM_PER_PX As Double = 25.4 / 96
    Private ReadOnly p_elements As New List(Of element)
    Private p_context As Contexts = Contexts.wpf

    Public ReadOnly Property ContextObject As New context
    ''' <summary>
    ''' The pen that elements added without one are drawn with.
    ''' </summary>
    Public Property pen As New pen
    ''' <summary>
    ''' The SVG or PNG file that draw() wrote.
    ''' </summary>
    Public Property FileName As String

    ''' <summary>
    ''' parameters for svg and Single: {height, width, unit}, unit one of mm, cm, in, px.
    ''' </summary>
    Public Sub setContext(context As Contexts, parameters As Object())
        p_context = context
        If parameters Is Nothing OrElse parameters.Length < 2 Then Exit Sub
        Dim unit = If(parameters.Length > 2, CStr(parameters(2)), "mm")
        Dim factor As Double
        Select Case unit.ToLowerInvariant
            Case "cm" : factor = 10
            Case "in" : factor = 25.4
            Case "px" : factor = MM_PER_PX
            Case Else : factor = 1
        End Select
        ContextObject.sheetHeight_mm = CDbl(parameters(0)) * factor
        ContextObject.sheetWidth_mm = CDbl(parameters(1)) * factor
    End Sub

    Public Sub add(e As element)
        If e.pen Is Nothing Then e.pen = pen
        p_elements.Add(e)
    End Sub

    Public Sub draw()
        Dim canvas = TryCast(ContextObject.Item, System.Windows.Controls.Canvas)
        If p_context = Contexts.wpf AndAlso canvas IsNot Nothing Then
            ContextObject.sheetWidth_mm = canvas.Width * MM_PER_PX
            ContextObject.sheetHeight_mm = canvas.Height * MM_PER_PX
        End If
        Dim s As New sheet(ContextObject, p_elements.SelectMany(Function(e) e.modelPoints).ToList)
        If p_context = Contexts.svg Then
            Dim svg As New svgPainter(s)
            p_elements.ForEach(Sub(e) e.render(svg))
            FileName = tempFile(".svg")
            File.WriteAllText(FileName, svg.document(ContextObject.sheetWidth_mm, ContextObject.sheetHeight_mm))
            Exit Sub
        End If
        If p_context = Contexts.Single Then
            canvas = New System.Windows.Controls.Canvas With {.Width = ContextObject.sheetWidth_mm / MM_PER_PX,
                .Height = ContextObject.sheetHeight_mm / MM_PER_PX, .Background = Media.Brushes.White}
        End If
        If canvas Is Nothing Then Exit Sub
        Dim cp As New canvasPainter(canvas, s)
        p_elements.ForEach(Sub(e) e.render(cp))
        If p_context = Contexts.Single Then
            Dim size As New Windows.Size(canvas.Width, canvas.Height)
            canvas.Measure(size)
            canvas.Arrange(New Windows.Rect(size))
            Dim bitmap As New Media.Imaging.RenderTargetBitmap(CInt(Math.Ceiling(canvas.Width)), CInt(Math.Ceiling(canvas.Height)), 96, 96, Media.PixelFormats.Pbgra32)
            bitmap.Render(canvas)
            Dim encoder As New Media.Imaging.PngBitmapEncoder
            encoder.Frames.Add(Media.Imaging.BitmapFrame.Create(bitmap))
            FileName = tempFile(".png")
            Using stream = File.Create(FileName)
                encoder.Save(stream)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' A new file name in the temp folder; the file itself is not created.
    ''' </summary>
    Private Shared Function tempFile(extension As String) As String
        Return Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & extension)
    End Function
End Class

''' <summary>
''' Turns model, paper (pixels of 1/96 inch) and relative coordinates into millimetres on the
''' sheet (origin top left, y down). The model's extent is fitted into the sheet less its margins:
''' fitWidth and fitHeight scale each axis to fill it, fitProportional takes the smaller scale for
''' both, and the extent is centred.
''' </summary>
Friend Class sheet
    Private ReadOnly left, top, areaWidth, areaHeight As Double
    Private ReadOnly scaleX As Double = 1, scaleY As Double = 1
    Private ReadOnly xMin, yMax, shiftX, shiftY As Double

    Public Sub New(c As context, points As List(Of Point))
        Dim m = c.Margin
        Dim fx = If(m.Reference = Reference.relative, c.sheetWidth_mm, Drawing.MM_PER_PX)
        Dim fy = If(m.Reference = Reference.relative, c.sheetHeight_mm, Drawing.MM_PER_PX)
        left = m.left * fx
        top = m.top * fy
        areaWidth = c.sheetWidth_mm - (m.left + m.right) * fx
        areaHeight = c.sheetHeight_mm - (m.top + m.bottom) * fy
        If Not points.Any Then Exit Sub
        xMin = points.Min(Function(p) p.x)
        yMax = points.Max(Function(p) p.y)
        Dim w = points.Max(Function(p) p.x) - xMin, h = yMax - points.Min(Function(p) p.y)
        If c.fitWidth AndAlso w > 0 Then scaleX = areaWidth / w
        If c.fitHeight AndAlso h > 0 Then scaleY = areaHeight / h
        If c.fitProportional Then
            Dim fitted = {If(c.fitWidth AndAlso w > 0, scaleX, Double.MaxValue), If(c.fitHeight AndAlso h > 0, scaleY, Double.MaxValue)}.Min
            If fitted < Double.MaxValue Then
                scaleX = fitted
                scaleY = fitted
            End If
        End If
        shiftX = (areaWidth - w * scaleX) / 2
        shiftY = (areaHeight - h * scaleY) / 2
    End Sub

    Public Function toPaper(p As Point) As Windows.Point
        Select Case p.Reference
            Case Reference.paper
                Return New Windows.Point(p.x * Drawing.MM_PER_PX, p.y * Drawing.MM_PER_PX)
            Case Reference.relative
                Return New Windows.Point(left + p.x * areaWidth, top + (1 - p.y) * areaHeight)
            Case Else
                Return New Windows.Point(left + shiftX + (p.x - xMin) * scaleX, top + shiftY + (yMax - p.y) * scaleY)
        End Select
    End Function

    ''' <summary>
    ''' A length in millimetres on the sheet; paper lengths are given in pixels of 1/96 inch.
    ''' </summary>
    Public Function toMm(value As Double, Optional reference As Reference = Reference.paper) As Double
        Select Case reference
            Case Reference.model
                Return value * Math.Min(scaleX, scaleY)
            Case Reference.relative
                Return value * Math.Min(areaWidth, areaHeight)
            Case Else
                Return value * Drawing.MM_PER_PX
        End Select
    End Function

    Public Function thickness(p As pen) As Double
        Return toMm(p.thickness, p.thicknessReference)
    End Function
End Class

''' <summary>
''' Draws primitives given in millimetres on the sheet.
''' </summary>
Friend MustInherit Class painter
    Public MustOverride Sub line(a As Windows.Point, b As Windows.Point, p As pen)
    Public MustOverride Sub polygon(points As Windows.Point(), p As pen, fillColor As Media.Color, fillOpacity As Double)
    Public MustOverride Sub circle(c As Windows.Point, radius As Double, p As pen, fillColor As Media.Color, fillOpacity As Double)
    ''' <summary>
    ''' A text centred on position, turned by angleDeg counterclockwise.
    ''' </summary>
    Public MustOverride Sub text(position As Windows.Point, value As String, angleDeg As Double, color As Media.Color)
    Protected Const TEXT_SIZE As Double = 2.5
    Public ReadOnly Property sheet As sheet

    Protected Sub New(sheet As sheet)
        Me.sheet = sheet
    End Sub
End Class

Friend Class svgPainter
    Inherits painter
    Private ReadOnly p_body As New System.Text.StringBuilder

    Public Sub New(sheet As sheet)
        MyBase.New(sheet)
    End Sub

    Private Shared Function n(value As Double) As String
        Return value.ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function rgb(c As Media.Color) As String
        Return String.Format("rgb({0},{1},{2})", c.R, c.G, c.B)
    End Function

    Private Function stroke(p As pen) As String
        Dim width = sheet.thickness(p)
        If width <= 0 Then Return "stroke=""none"""
        Dim s = String.Format("stroke=""{0}"" stroke-opacity=""{1}"" stroke-width=""{2}""", rgb(p.color), n(p.opacity * p.color.A / 255), n(width))
        If p.dashString <> "" Then
            s &= String.Format(" stroke-dasharray=""{0}""", String.Join(",", p.dashString.Split(","c).Select(Function(d) n(Double.Parse(d, CultureInfo.InvariantCulture) * width))))
        End If
        Return s
    End Function

    Public Overrides Sub line(a As Windows.Point, b As Windows.Point, p As pen)
        p_body.AppendFormat("<line x1=""{0}"" y1=""{1}"" x2=""{2}"" y2=""{3}"" {4}/>", n(a.X), n(a.Y), n(b.X), n(b.Y), stroke(p)).AppendLine()
    End Sub

    Public Overrides Sub polygon(points As Windows.Point(), p As pen, fillColor As Media.Color, fillOpacity As Double)
        p_body.AppendFormat("<polygon points=""{0}"" fill=""{1}"" fill-opacity=""{2}"" {3}/>",
            String.Join(" ", points.Select(Function(q) n(q.X) & "," & n(q.Y))), rgb(fillColor), n(fillOpacity), stroke(p)).AppendLine()
    End Sub

    Public Overrides Sub circle(c As Windows.Point, radius As Double, p As pen, fillColor As Media.Color, fillOpacity As Double)
        p_body.AppendFormat("<circle cx=""{0}"" cy=""{1}"" r=""{2}"" fill=""{3}"" fill-opacity=""{4}"" {5}/>", n(c.X), n(c.Y), n(radius), rgb(fillColor), n(fillOpacity), stroke(p)).AppendLine()
    End Sub

    Public Overrides Sub text(position As Windows.Point, value As String, angleDeg As Double, color As Media.Color)
        p_body.AppendFormat("<text x=""{0}"" y=""{1}"" font-family=""Arial"" font-size=""{2}"" fill=""{3}"" text-anchor=""middle"" dominant-baseline=""middle"" transform=""rotate({4} {0} {1})"">{5}</text>",
            n(position.X), n(position.Y), n(TEXT_SIZE), rgb(color), n(-angleDeg), System.Security.SecurityElement.Escape(value)).AppendLine()
    End Sub

    Public Function document(width_mm As Double, height_mm As Double) As String
        Return String.Format("<svg xmlns=""http://www.w3.org/2000/svg"" width=""{0}mm"" height=""{1}mm"" viewBox=""0 0 {0} {1}"">{2}{3}</svg>{2}",
            n(width_mm), n(height_mm), Environment.NewLine, p_body)
    End Function
End Class

''' <summary>
''' Puts WPF shapes onto a Canvas, whose units are 1/96 inch.
''' </summary>
Friend Class canvasPainter
    Inherits painter
    Private Const PX_PER_MM As Double = 96 / 25.4
    Private ReadOnly p_canvas As System.Windows.Controls.Canvas

    Public Sub New(canvas As System.Windows.Controls.Canvas, sheet As sheet)
        MyBase.New(sheet)
        p_canvas = canvas
    End Sub

    ''' <summary>
    ''' The colour's own alpha is left out: opacity is the whole of it, as in the SVG output.
    ''' </summary>
    Private Shared Function brush(c As Media.Color, opacity As Double) As Media.Brush
        Return New Media.SolidColorBrush(Media.Color.FromRgb(c.R, c.G, c.B)) With {.Opacity = opacity}
    End Function

    Private Shared Function px(p As Windows.Point) As Windows.Point
        Return New Windows.Point(p.X * PX_PER_MM, p.Y * PX_PER_MM)
    End Function

    Private Sub stroke(shape As Shapes.Shape, p As pen)
        shape.Stroke = brush(p.color, p.opacity * p.color.A / 255)
        shape.StrokeThickness = sheet.thickness(p) * PX_PER_MM
        If p.dashString <> "" Then
            shape.StrokeDashArray = New Media.DoubleCollection(p.dashString.Split(","c).Select(Function(d) Double.Parse(d, CultureInfo.InvariantCulture)))
        End If
        p_canvas.Children.Add(shape)
    End Sub

    Public Overrides Sub line(a As Windows.Point, b As Windows.Point, p As pen)
        Dim pa = px(a), pb = px(b)
        stroke(New Shapes.Line With {.X1 = pa.X, .Y1 = pa.Y, .X2 = pb.X, .Y2 = pb.Y}, p)
    End Sub

    Public Overrides Sub polygon(points As Windows.Point(), p As pen, fillColor As Media.Color, fillOpacity As Double)
        stroke(New Shapes.Polygon With {.Points = New Media.PointCollection(points.Select(AddressOf px)), .Fill = brush(fillColor, fillOpacity)}, p)
    End Sub

    Public Overrides Sub circle(c As Windows.Point, radius As Double, p As pen, fillColor As Media.Color, fillOpacity As Double)
        Dim e As New Shapes.Ellipse With {.Width = 2 * radius * PX_PER_MM, .Height = 2 * radius * PX_PER_MM, .Fill = brush(fillColor, fillOpacity)}
        System.Windows.Controls.Canvas.SetLeft(e, (c.X - radius) * PX_PER_MM)
        System.Windows.Controls.Canvas.SetTop(e, (c.Y - radius) * PX_PER_MM)
        stroke(e, p)
    End Sub

    Public Overrides Sub text(position As Windows.Point, value As String, angleDeg As Double, color As Media.Color)
        Dim t As New System.Windows.Controls.TextBlock With {.Text = value, .FontFamily = New Media.FontFamily("Arial"),
            .FontSize = TEXT_SIZE * PX_PER_MM, .Foreground = brush(color, 1),
            .RenderTransformOrigin = New Windows.Point(0.5, 0.5), .RenderTransform = New Media.RotateTransform(-angleDeg)}
        t.Measure(New Windows.Size(Double.PositiveInfinity, Double.PositiveInfinity))
        System.Windows.Controls.Canvas.SetLeft(t, position.X * PX_PER_MM - t.DesiredSize.Width / 2)
        System.Windows.Controls.Canvas.SetTop(t, position.Y * PX_PER_MM - t.DesiredSize.Height / 2)
        p_canvas.Children.Add(t)
    End Sub
End Class
End Namespace
