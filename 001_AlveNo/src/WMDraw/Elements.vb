Imports Media = System.Windows.Media

Namespace WMDraw
''' <summary>
''' What a coordinate or size is measured in: model units (y up), pixels of 1/96 inch on the
''' paper, or fractions of the drawing area (y up).
''' </summary>
Public Enum Reference
    model
    paper
    relative
End Enum

Public Enum PointDisplay
    none
    dot
End Enum

''' <summary>
''' A width and height, by default in pixels of 1/96 inch on the paper.
''' </summary>
Public Class size
    Public Property width As Double
    Public Property height As Double
    Public Property Reference As Reference = Reference.paper

    Public Sub New()
    End Sub

    Public Sub New(value As Double, Optional reference As Reference = Reference.paper)
        width = value
        height = value
        Me.Reference = reference
    End Sub
End Class

''' <summary>
''' Stroke of an element. Colours are WPF colours; thickness is in pixels of 1/96 inch on the paper
''' unless thicknessReference says model units. dashString holds dash and gap lengths in multiples
''' of the thickness, e.g. "10,4,2,4".
''' </summary>
Public Class pen
    Public Property color As Media.Color = Media.Colors.Black
    Public Property opacity As Double = 1
    Public Property thickness As Double = 1
    Public Property thicknessReference As Reference = Reference.paper
    Public Property dashString As String = ""
End Class

''' <summary>
''' Area fill: a solid colour through Brush (whose Opacity counts), or parallel hatch lines.
''' </summary>
Public Class fill
    Private p_brush As Media.SolidColorBrush

    Public Property color As Media.Color
        Get
            Return Brush.Color
        End Get
        Set(value As Media.Color)
            Brush.Color = value
        End Set
    End Property

    Public ReadOnly Property Brush As Media.SolidColorBrush
        Get
            If p_brush Is Nothing Then p_brush = New Media.SolidColorBrush(Media.Colors.Transparent)
            Return p_brush
        End Get
    End Property

    Friend Property hatch As pen
    Friend Property hatchSpacing As Double
    Friend Property hatchAngle As Double

    ''' <summary>
    ''' Fills with lines of the colour and opacity, thickness and spacing in pixels of 1/96 inch on
    ''' the paper, at angleDeg counterclockwise from the x axis, instead of a solid colour.
    ''' </summary>
    Public Sub setLinearHatch(color As Media.Color, opacity As Double, thickness As Double, spacing As Double, angleDeg As Double)
        hatch = New pen With {.color = color, .opacity = opacity, .thickness = thickness}
        hatchSpacing = spacing
        hatchAngle = angleDeg
    End Sub
End Class

''' <summary>
''' Anything the drawing renders. An element added without a pen takes the drawing's current pen.
''' </summary>
Public MustInherit Class element
    Public Property pen As pen

    ''' <summary>
    ''' The model points that the drawing's extent must hold.
    ''' </summary>
    Friend Overridable Function modelPoints() As IEnumerable(Of Point)
        Return New Point() {}
    End Function

    Friend MustOverride Sub render(p As painter)
End Class

''' <summary>
''' A point; only x and y are needed to compute with it. Drawn as a dot when display is dot.
''' </summary>
Public Class Point
    Inherits element
    Public Property x As Double
    Public Property y As Double
    Public Property Reference As Reference = Reference.model
    Public Property display As PointDisplay = PointDisplay.none
    Public Property displaySize As New size(1)

    Public Sub New()
    End Sub

    Public Sub New(x As Double, y As Double, Optional reference As Reference = Reference.model)
        Me.x = x
        Me.y = y
        Me.Reference = reference
    End Sub

    Public Sub New(x As Double, y As Double, reference As Reference, display As PointDisplay, displaySize As Double, displaySizeReference As Reference)
        Me.New(x, y, reference)
        Me.display = display
        Me.displaySize = New size(displaySize, displaySizeReference)
    End Sub

    Friend Overrides Function modelPoints() As IEnumerable(Of Point)
        Return If(Reference = Reference.model, {Me}, New Point() {})
    End Function

    Friend Overrides Sub render(p As painter)
        If display = PointDisplay.dot Then p.circle(p.sheet.toPaper(Me), p.sheet.toMm(displaySize.width, displaySize.Reference) / 2, pen, pen.color, pen.opacity)
    End Sub
End Class

Public Class Line
    Inherits element
    Public Property startPoint As New Point
    Public Property endPoint As New Point

    Public Sub New()
    End Sub

    Public Sub New(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
        startPoint = New Point(x1, y1)
        endPoint = New Point(x2, y2)
    End Sub

    Friend Overrides Function modelPoints() As IEnumerable(Of Point)
        Return startPoint.modelPoints.Concat(endPoint.modelPoints)
    End Function

    Friend Overrides Sub render(p As painter)
        p.line(p.sheet.toPaper(startPoint), p.sheet.toPaper(endPoint), pen)
    End Sub
End Class

Public Class Rectangle
    Inherits element
    Public Property startPoint As New Point
    Public Property endPoint As New Point
    Public Property fill As New fill

    Public Sub New()
    End Sub

    Public Sub New(startPoint As Point, endPoint As Point)
        Me.startPoint = startPoint
        Me.endPoint = endPoint
    End Sub

    Friend Overrides Function modelPoints() As IEnumerable(Of Point)
        Return startPoint.modelPoints.Concat(endPoint.modelPoints)
    End Function

    Friend Overrides Sub render(p As painter)
        Dim a = p.sheet.toPaper(startPoint), b = p.sheet.toPaper(endPoint)
        Dim corners = {a, New Windows.Point(b.X, a.Y), b, New Windows.Point(a.X, b.Y)}
        p.polygon(corners, pen, fill.color, fill.Brush.Opacity * fill.color.A / 255)
        If fill.hatch Is Nothing OrElse fill.hatchSpacing <= 0 Then Exit Sub
        ' Hatch lines along the direction d, one every spacing across it, clipped to the box.
        Dim d As New Windows.Vector(Math.Cos(fill.hatchAngle * Math.PI / 180), -Math.Sin(fill.hatchAngle * Math.PI / 180))
        Dim n As New Windows.Vector(-d.Y, d.X)
        Dim x0 = Math.Min(a.X, b.X), x1 = Math.Max(a.X, b.X), y0 = Math.Min(a.Y, b.Y), y1 = Math.Max(a.Y, b.Y)
        Dim offsets = corners.Select(Function(c) c.X * n.X + c.Y * n.Y)
        Dim spacing = p.sheet.toMm(fill.hatchSpacing)
        Dim o = Math.Ceiling(offsets.Min / spacing) * spacing
        While o <= offsets.Max
            Dim origin = New Windows.Point(n.X * o, n.Y * o)
            Dim tMin = Double.NegativeInfinity, tMax = Double.PositiveInfinity
            For Each axis In {New Double() {origin.X, d.X, x0, x1}, New Double() {origin.Y, d.Y, y0, y1}}
                If Math.Abs(axis(1)) < 0.000000001 Then
                    If axis(0) < axis(2) OrElse axis(0) > axis(3) Then tMax = tMin
                Else
                    Dim t1 = (axis(2) - axis(0)) / axis(1), t2 = (axis(3) - axis(0)) / axis(1)
                    tMin = Math.Max(tMin, Math.Min(t1, t2))
                    tMax = Math.Min(tMax, Math.Max(t1, t2))
                End If
            Next
            If tMax > tMin Then p.line(origin + d * tMin, origin + d * tMax, fill.hatch)
            o += spacing
        End While
    End Sub
End Class

''' <summary>
''' A text centred on its position, turned by angle degrees counterclockwise.
''' </summary>
Public Class Text
    Inherits element
    Public Property text As String = ""
    Public Property angle As Double
    Public Property position As New Point

    Friend Overrides Function modelPoints() As IEnumerable(Of Point)
        Return position.modelPoints
    End Function

    Friend Overrides Sub render(p As painter)
        p.text(p.sheet.toPaper(position), text, angle, pen.color)
    End Sub
End Class

''' <summary>
''' An arrow for a force (Fx, Fy) ending at tipPoint. Its length is MAX_LENGTH millimetres for
''' maximumForce and in proportion below. The caption is a format over the force: {0} magnitude,
''' {1} angle in degrees, {2} Fx, {3} Fy.
''' </summary>
Public Class ForceArrow
    Inherits element
    Friend Const MAX_LENGTH As Double = 20

    Public Enum forceDirections
        toTipPoint
    End Enum

    Public Enum arrowTipTypes
        filled
        simple
    End Enum

    Private p_angle As Double

    Public Property Fx As Double
    Public Property Fy As Double
    Public Property maximumForce As Double
    Public Property tipPoint As New Point
    Public Property ForceDirection As forceDirections = forceDirections.toTipPoint
    Public Property caption As String = ""
    Public Property endPointDisplay As PointDisplay = PointDisplay.none
    Public Property ArrowTipType As arrowTipTypes = arrowTipTypes.filled
    Public Property arrowSize As New size With {.height = 11, .width = 8}
    ''' <summary>
    ''' Moves the arrow along its own direction; a negative offset stops it short of tipPoint.
    ''' </summary>
    Public Property offset As New size(0)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' An arrow of the given force at angleDeg, ending at (x, y). With force 0 only the tip is
    ''' drawn, pointing along angleDeg.
    ''' </summary>
    Public Sub New(x As Double, y As Double, force As Double, angleDeg As Double, caption As String)
        tipPoint = New Point(x, y)
        p_angle = angleDeg * Math.PI / 180
        Fx = force * Math.Cos(p_angle)
        Fy = force * Math.Sin(p_angle)
        Me.caption = caption
    End Sub

    Friend Overrides Function modelPoints() As IEnumerable(Of Point)
        Return tipPoint.modelPoints
    End Function

    Friend Overrides Sub render(p As painter)
        Dim force = Math.Sqrt(Fx ^ 2 + Fy ^ 2)
        Dim angle = If(force = 0, p_angle, Math.Atan2(Fy, Fx))
        Dim d As New Windows.Vector(Math.Cos(angle), -Math.Sin(angle))
        Dim length = If(maximumForce > 0, MAX_LENGTH * force / maximumForce, MAX_LENGTH)
        Dim tip = p.sheet.toPaper(tipPoint) + d * p.sheet.toMm(offset.width, offset.Reference)
        Dim tail = tip - d * length
        Dim head = p.sheet.toMm(arrowSize.height, arrowSize.Reference)
        Dim half = p.sheet.toMm(arrowSize.width, arrowSize.Reference) / 2
        Dim n As New Windows.Vector(-d.Y, d.X)
        Dim baseMid = tip - d * head
        If length > head Then p.line(tail, baseMid, pen)
        If ArrowTipType = arrowTipTypes.filled Then
            p.polygon({tip, baseMid + n * half, baseMid - n * half}, pen, pen.color, pen.opacity)
        Else
            p.line(baseMid + n * half, tip, pen)
            p.line(tip, baseMid - n * half, pen)
        End If
        If endPointDisplay = PointDisplay.dot Then p.circle(tail, half, pen, pen.color, pen.opacity)
        If caption <> "" Then p.text(tail - d * 3, String.Format(caption, force, angle * 180 / Math.PI, Fx, Fy), 0, pen.color)
    End Sub
End Class

''' <summary>
''' A counterclockwise arc of three quarters round midPoint with an arrow tip, and its caption.
''' </summary>
Public Class MomentArc
    Inherits element
    Private Const RADIUS As Double = 8
    Public Property midPoint As New Point
    Public Property caption As String = ""

    Friend Overrides Function modelPoints() As IEnumerable(Of Point)
        Return midPoint.modelPoints
    End Function

    Friend Overrides Sub render(p As painter)
        Dim c = p.sheet.toPaper(midPoint)
        Dim arc = Enumerable.Range(0, 28).Select(Function(i) c + New Windows.Vector(Math.Cos(i * Math.PI / 18), -Math.Sin(i * Math.PI / 18)) * RADIUS).ToArray
        For i = 1 To arc.Length - 1
            p.line(arc(i - 1), arc(i), pen)
        Next
        ' The arc's direction at its end, the derivative of (cos φ, −sin φ): the head points along it.
        Dim tip = arc.Last, t As New Windows.Vector(-Math.Sin(27 * Math.PI / 18), -Math.Cos(27 * Math.PI / 18))
        Dim n As New Windows.Vector(-t.Y, t.X)
        p.polygon({tip + t * 1.5, tip - t * 1.5 + n * 1, tip - t * 1.5 - n * 1}, pen, pen.color, pen.opacity)
        p.text(c + New Windows.Vector(0, -RADIUS - 3), caption, 0, pen.color)
    End Sub
End Class

''' <summary>
''' A line with a uniform load drawn beside it: a band from loadOffset to loadOffset plus the
''' intensities, perpendicular to the line on its left, filled, with the caption at its middle.
''' </summary>
Public Class BeamUniformLoad
    Inherits Line

    Public Enum loadDirectionType
        perpendicular
    End Enum

    Public Enum loadReferenceLength
        trueLength
    End Enum

    Public Property direction As loadDirectionType = loadDirectionType.perpendicular
    Public Property lengthReference As loadReferenceLength = loadReferenceLength.trueLength
    Public Property drawArrows As Boolean = True
    Public Property loadOffset As New size(0)
    Public Property loadIntensityStart As New size(0)
    Public Property loadIntensityEnd As New size(0)
    Public Property captionMidpoint As String = ""
    Public Property fill As New fill

    Friend Overrides Sub render(p As painter)
        Dim a = p.sheet.toPaper(startPoint), b = p.sheet.toPaper(endPoint)
        Dim along = b - a
        If along.Length = 0 Then Exit Sub
        along.Normalize()
        Dim n As New Windows.Vector(along.Y, -along.X)
        Dim o = p.sheet.toMm(loadOffset.height, loadOffset.Reference)
        Dim qa = p.sheet.toMm(loadIntensityStart.height, loadIntensityStart.Reference)
        Dim qb = p.sheet.toMm(loadIntensityEnd.height, loadIntensityEnd.Reference)
        Dim band = {a + n * o, b + n * o, b + n * (o + qb), a + n * (o + qa)}
        p.polygon(band, pen, fill.color, fill.Brush.Opacity * fill.color.A / 255)
        If drawArrows Then
            For Each t In {0.0, 0.25, 0.5, 0.75, 1.0}
                Dim foot = band(0) + (band(1) - band(0)) * t
                Dim q = qa + (qb - qa) * t
                If q > 1.5 Then
                    p.line(foot + n * q, foot, pen)
                    p.polygon({foot, foot + n * 1.5 + along * 0.6, foot + n * 1.5 - along * 0.6}, pen, pen.color, pen.opacity)
                End If
            Next
        End If
        If captionMidpoint <> "" Then
            p.text(a + (b - a) / 2 + n * (o + (qa + qb) / 2 + 3), captionMidpoint, Math.Atan2(-along.Y, along.X) * 180 / Math.PI, pen.color)
        End If
        p.line(a, b, pen)
    End Sub
End Class
End Namespace
