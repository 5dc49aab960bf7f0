' Stand-in for the netDxf library (not served by any registry here). Only the members that
' ShearWalls.WM_DXF_IO calls; Save writes and Load reads plain ASCII DXF.
Imports System.Globalization
Imports System.IO
Imports netDxf.Entities
Imports netDxf.Tables

Public Class DxfDocument
    Private ReadOnly p_entities As New List(Of EntityObject)

    ''' <summary>
    ''' Layer "0" always exists, as in every DXF drawing.
    ''' </summary>
    Public ReadOnly Property Layers As New List(Of Layer) From {New Layer("0")}

    ''' <summary>
    ''' AutoCAD 2000 (AC1015) is the one version there is to write.
    ''' </summary>
    Public Sub New(version As Header.DxfVersion)
    End Sub

    Public ReadOnly Property Lines As IEnumerable(Of Line)
        Get
            Return p_entities.OfType(Of Line)()
        End Get
    End Property

    Public ReadOnly Property LwPolylines As IEnumerable(Of LwPolyline)
        Get
            Return p_entities.OfType(Of LwPolyline)()
        End Get
    End Property

    ''' <summary>
    ''' Adds the entity; its layer joins the layer table when no layer of that name is there yet.
    ''' </summary>
    Public Sub AddEntity(entity As EntityObject)
        If findLayer(entity.Layer.Name) Is Nothing Then Layers.Add(entity.Layer)
        p_entities.Add(entity)
    End Sub

    Private Function findLayer(name As String) As Layer
        Return Layers.FirstOrDefault(Function(l) l.Name = name)
    End Function

    Public Sub Save(file As String)
        Using w As New StreamWriter(file)
            Dim pair = Sub(code As Integer, value As Object) w.Write("{0,3}{1}{2}{1}", code, vbCrLf, Convert.ToString(value, CultureInfo.InvariantCulture))
            pair(0, "SECTION") : pair(2, "HEADER")
            pair(9, "$ACADVER") : pair(1, "AC1015")
            pair(0, "ENDSEC")
            pair(0, "SECTION") : pair(2, "TABLES")
            pair(0, "TABLE") : pair(2, "LAYER") : pair(70, Layers.Count)
            For Each l In Layers
                pair(0, "LAYER") : pair(2, l.Name) : pair(70, 0) : pair(62, 7) : pair(6, "CONTINUOUS")
            Next
            pair(0, "ENDTAB") : pair(0, "ENDSEC")
            pair(0, "SECTION") : pair(2, "ENTITIES")
            For Each e In p_entities
                e.Write(pair)
            Next
            pair(0, "ENDSEC") : pair(0, "EOF")
        End Using
    End Sub

    ''' <summary>
    ''' Reads the layer table and the LINE and LWPOLYLINE entities; other entities are skipped. A
    ''' layer named by an entity but missing from the table is added.
    ''' </summary>
    Public Shared Function Load(file As String) As DxfDocument
        Dim doc As New DxfDocument(Header.DxfVersion.AutoCad2000)
        Dim lines = IO.File.ReadAllLines(file)
        Dim codes As New List(Of Integer), values As New List(Of String)
        For i = 0 To lines.Length - 2 Step 2
            codes.Add(Integer.Parse(lines(i).Trim, CultureInfo.InvariantCulture))
            values.Add(lines(i + 1).Trim)
        Next
        Dim section As String = ""
        Dim k = 0
        While k < codes.Count
            If codes(k) = 0 AndAlso values(k) = "SECTION" AndAlso k + 1 < codes.Count Then
                section = values(k + 1)
                k += 2
                Continue While
            End If
            If codes(k) = 0 AndAlso section = "TABLES" AndAlso values(k) = "LAYER" Then
                Dim name = groupValue(codes, values, k, 2)
                If name IsNot Nothing AndAlso doc.findLayer(name) Is Nothing Then doc.Layers.Add(New Layer(name))
            ElseIf codes(k) = 0 AndAlso section = "ENTITIES" AndAlso (values(k) = "LINE" OrElse values(k) = "LWPOLYLINE") Then
                Dim layerName = If(groupValue(codes, values, k, 8), "0")
                Dim layer = If(doc.findLayer(layerName), New Layer(layerName))
                Dim entity As EntityObject
                If values(k) = "LINE" Then
                    entity = New Line(New Vector2(number(codes, values, k, 10), number(codes, values, k, 20)),
                                      New Vector2(number(codes, values, k, 11), number(codes, values, k, 21)))
                Else
                    Dim poly As New LwPolyline
                    Dim x As Double
                    For j = k + 1 To codes.Count - 1
                        If codes(j) = 0 Then Exit For
                        If codes(j) = 70 Then poly.IsClosed = (CInt(values(j)) And 1) = 1
                        If codes(j) = 10 Then x = Double.Parse(values(j), CultureInfo.InvariantCulture)
                        If codes(j) = 20 Then poly.Vertexes.Add(New LwPolylineVertex(x, Double.Parse(values(j), CultureInfo.InvariantCulture)))
                    Next
                    entity = poly
                End If
                entity.Layer = layer
                doc.AddEntity(entity)
            End If
            k += 1
        End While
        Return doc
    End Function

    ''' <summary>
    ''' The value of the first group with this code inside the object that starts at index start,
    ''' or Nothing.
    ''' </summary>
    Private Shared Function groupValue(codes As List(Of Integer), values As List(Of String), start As Integer, code As Integer) As String
        For j = start + 1 To codes.Count - 1
            If codes(j) = 0 Then Exit For
            If codes(j) = code Then Return values(j)
        Next
        Return Nothing
    End Function

    Private Shared Function number(codes As List(Of Integer), values As List(Of String), start As Integer, code As Integer) As Double
        Return Double.Parse(If(groupValue(codes, values, start, code), "0"), CultureInfo.InvariantCulture)
    End Function
End Class

Namespace Header
    Public Enum DxfVersion
        AutoCad2000
    End Enum
End Namespace

Namespace Tables
    Public Class Layer
        Public ReadOnly Property Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class
End Namespace

Public Structure Vector2
    Public X As Double
    Public Y As Double

    Public Sub New(x As Double, y As Double)
        Me.X = x
        Me.Y = y
    End Sub
End Structure

Public Structure Vector3
    Public X As Double
    Public Y As Double
    Public Z As Double

    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub
End Structure

''' <summary>
''' An AutoCAD colour index.
''' </summary>
Public Class AciColor
    Public ReadOnly Property Index As Short

    Public Sub New(index As Short)
        Me.Index = index
    End Sub

    Public Shared ReadOnly Property Blue As AciColor
        Get
            Return New AciColor(5)
        End Get
    End Property
End Class

''' <summary>
''' Transparency in percent, 0 (opaque) to 90.
''' </summary>
Public Class Transparency
    Public ReadOnly Property Value As Short

    Public Sub New(value As Short)
        Me.Value = value
    End Sub
End Class
