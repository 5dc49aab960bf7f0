' Stand-in for the netDxf library (not served by any registry here): the entities that
' ShearWalls.WM_DXF_IO creates or reads, each writing itself as ASCII DXF group pairs.
Imports netDxf.Tables

Namespace Entities
    Public MustInherit Class EntityObject
        Public Property Layer As Layer = New Layer("0")
        ''' <summary>
        ''' Color and Transparency start as Nothing in this stub, so Hatch.Write leaves out groups
        ''' 62 and 440 unless they are set; netDxf starts both at ByLayer.
        ''' </summary>
        Public Property Color As AciColor
        Public Property Transparency As Transparency

        ''' <summary>
        ''' Writes the entity through pair(code, value), starting with its 0 group and layer.
        ''' </summary>
        Friend MustOverride Sub Write(pair As Action(Of Integer, Object))
    End Class

    Public Class Line
        Inherits EntityObject
        Public Property StartPoint As Vector3
        Public Property EndPoint As Vector3

        Public Sub New()
        End Sub

        Public Sub New(startPoint As Vector2, endPoint As Vector2)
            Me.StartPoint = New Vector3(startPoint.X, startPoint.Y, 0)
            Me.EndPoint = New Vector3(endPoint.X, endPoint.Y, 0)
        End Sub

        Friend Overrides Sub Write(pair As Action(Of Integer, Object))
            pair(0, "LINE") : pair(8, Layer.Name)
            pair(10, StartPoint.X) : pair(20, StartPoint.Y) : pair(30, StartPoint.Z)
            pair(11, EndPoint.X) : pair(21, EndPoint.Y) : pair(31, EndPoint.Z)
        End Sub
    End Class

    ''' <summary>
    ''' Each value is the DXF vertical justification (group 73); all three are centred (group 72 =
    ''' 1).
    ''' </summary>
    Public Enum TextAlignment
        BottomCenter = 1
        MiddleCenter = 2
        TopCenter = 3
    End Enum

    Public Class Text
        Inherits EntityObject
        Public Property Value As String
        Public Property Position As Vector2
        Public Property Height As Double
        Public Property Rotation As Double
        Public Property Alignment As TextAlignment = TextAlignment.BottomCenter

        Public Sub New(text As String, position As Vector2, height As Double)
            Value = text
            Me.Position = position
            Me.Height = height
        End Sub

        Friend Overrides Sub Write(pair As Action(Of Integer, Object))
            pair(0, "TEXT") : pair(8, Layer.Name)
            pair(10, Position.X) : pair(20, Position.Y) : pair(30, 0)
            pair(40, Height) : pair(1, Value) : pair(50, Rotation)
            pair(72, 1) : pair(11, Position.X) : pair(21, Position.Y) : pair(31, 0)
            pair(73, CInt(Alignment))
        End Sub
    End Class

    Public Class LwPolylineVertex
        Public Property Position As Vector2

        Public Sub New(x As Double, y As Double)
            Position = New Vector2(x, y)
        End Sub
    End Class

    Public Class LwPolyline
        Inherits EntityObject
        Public ReadOnly Property Vertexes As New List(Of LwPolylineVertex)
        Public Property IsClosed As Boolean

        ''' <summary>
        ''' One line per segment on the polyline's layer, closing back to the first vertex when
        ''' IsClosed.
        ''' </summary>
        Public Function Explode() As List(Of EntityObject)
            Dim parts As New List(Of EntityObject)
            Dim n = Vertexes.Count
            For i = 0 To If(IsClosed, n - 1, n - 2)
                ' Each line takes only the polyline's layer here, whereas netDxf's Explode also
                ' carries over color, linetype, lineweight and transparency and turns bulged
                ' segments into arcs.
                parts.Add(New Line(Vertexes(i).Position, Vertexes((i + 1) Mod n).Position) With {.Layer = Layer})
            Next
            Return parts
        End Function

        Friend Overrides Sub Write(pair As Action(Of Integer, Object))
            pair(0, "LWPOLYLINE") : pair(8, Layer.Name)
            pair(90, Vertexes.Count) : pair(70, If(IsClosed, 1, 0))
            For Each v In Vertexes
                pair(10, v.Position.X) : pair(20, v.Position.Y)
            Next
        End Sub
    End Class

    Public Enum HatchPattern
        Solid
    End Enum

    ''' <summary>
    ''' A closed boundary given by polylines; their vertices are written as one polyline path.
    ''' </summary>
    Public Class HatchBoundaryPath
        Public ReadOnly Property Edges As List(Of EntityObject)

        Public Sub New(edges As List(Of EntityObject))
            Me.Edges = edges
        End Sub
    End Class

    Public Class Hatch
        Inherits EntityObject
        Public ReadOnly Property Pattern As HatchPattern
        Public ReadOnly Property BoundaryPaths As List(Of HatchBoundaryPath)
        Public ReadOnly Property Associative As Boolean

        Public Sub New(pattern As HatchPattern, paths As List(Of HatchBoundaryPath), associative As Boolean)
            Me.Pattern = pattern
            BoundaryPaths = paths
            Me.Associative = associative
        End Sub

        Friend Overrides Sub Write(pair As Action(Of Integer, Object))
            pair(0, "HATCH") : pair(100, "AcDbEntity") : pair(8, Layer.Name)
            If Color IsNot Nothing Then pair(62, Color.Index)
            ' Group 440: transparency type 2 (value) in the high byte, alpha 0..255 in the low one.
            If Transparency IsNot Nothing Then pair(440, &H2000000 Or CInt(255 * (100 - Transparency.Value) / 100))
            pair(100, "AcDbHatch") : pair(10, 0) : pair(20, 0) : pair(30, 0)
            pair(210, 0) : pair(220, 0) : pair(230, 1)
            pair(2, "SOLID") : pair(70, 1) : pair(71, If(Associative, 1, 0))
            pair(91, BoundaryPaths.Count)
            For Each path In BoundaryPaths
                ' Only LwPolyline edges reach the file in this stub and other edge entities are
                ' dropped, whereas netDxf writes lines, arcs and its other edge types as boundary
                ' edges.
                Dim vertices = path.Edges.OfType(Of LwPolyline).SelectMany(Function(p) p.Vertexes).ToList
                pair(92, 2) : pair(72, 0) : pair(73, 1) : pair(93, vertices.Count)
                For Each v In vertices
                    pair(10, v.Position.X) : pair(20, v.Position.Y)
                Next
                pair(97, 0)
            Next
            pair(75, 0) : pair(76, 1) : pair(98, 0)
        End Sub
    End Class
End Namespace
