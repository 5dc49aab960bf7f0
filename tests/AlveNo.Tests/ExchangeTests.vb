Imports System.IO
Imports System.Xml.Serialization
Imports AlveNo.ShearWalls

''' <summary>
''' Part 001: DXF import and export, and the connector XML.
''' </summary>
Public Class ExchangeTests
    ''' <summary>
    ''' Joins group codes and values with CRLF, one per line as ASCII DXF expects, into a temporary
    ''' file whose path is returned; the file is not deleted.
    ''' </summary>
    Private Shared Function dxf(ParamArray pairs As String()) As String
        Dim file = Path.GetTempFileName
        System.IO.File.WriteAllText(file, String.Join(vbCrLf, pairs) & vbCrLf)
        Return file
    End Function

    <Fact>
    Public Sub ReadLayersFindsWallsPerLayerAndDrawingSize()
        ' Traced: the LINE runs from (1, 2) to (6, 2), one 5 m wall; the CIRCLE yields no wall;
        ' the closed polyline (0, 0), (4, 0), (4, 5) gives walls of 4, 5 and √41 m.
        Dim file = dxf("0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER", "70", "3",
                       "0", "LAYER", "2", "Walls", "70", "0", "0", "LAYER", "2", "Outline", "70", "0",
                       "0", "LAYER", "2", "Empty", "70", "0", "0", "ENDTAB", "0", "ENDSEC",
                       "0", "SECTION", "2", "ENTITIES",
                       "0", "LINE", "8", "Walls", "10", "1", "20", "2", "30", "0", "11", "6", "21", "2", "31", "0",
                       "0", "CIRCLE", "8", "Walls", "10", "0", "20", "0", "40", "99",
                       "0", "LWPOLYLINE", "8", "Outline", "90", "3", "70", "1",
                       "10", "0", "20", "0", "10", "4", "20", "0", "10", "4", "20", "5",
                       "0", "ENDSEC", "0", "EOF")
        Dim io As New WM_DXF_IO With {.filename = file}
        ' The return value counts the walls read: one line plus three polyline segments is 4.
        Assert.Equal(4L, io.readLayersFromFile())
        ' Without an argument only layers holding walls are listed, in file order; passing True
        ' also lists the empty ones.
        Assert.Equal({"Walls", "Outline"}, io.layerNames.ToArray)
        Assert.Contains("Empty", io.layerNames(True))
        Assert.Single(io.walls("Walls"))
        Assert.Equal(5.0, io.walls("Walls")(0).length)
        ' The closed polyline gives three walls, the last back to the first vertex.
        Assert.Equal(3, io.walls("Outline").Count)
        Assert.Equal(Math.Sqrt(41), io.walls("Outline")(2).length, 9)
        Assert.Throws(Of KeyNotFoundException)(Function() io.walls("Empty"))
        ' The expected size, 6 by 5, spans the line and polyline end points (x 0 to 6, y 0 to 5);
        ' the circle of radius 99 leaves it unchanged.
        Assert.Equal(6.0, io.dxfWidth)
        Assert.Equal(5.0, io.dxfHeight)
        ' Without lines, no layer is known to be empty.
        io.readLayersFromFile(includeLines:=False)
        ' Here layer "0", which the table does not declare, is listed first as well.
        Assert.Equal({"0", "Walls", "Outline", "Empty"}, io.layerNames.ToArray)
    End Sub

    <Fact>
    Public Sub WrittenStoreyReadsBack()
        Dim s As New Storey
        s.addWall(0, 0, 4, 0).caption = "Nord"
        s.addWall(0, 0, 0, 3).connectors = New List(Of Connector) From {New Connector(0.5)}
        Dim file = Path.GetTempFileName
        Dim writer As New WM_DXF_IO
        ' writeLayersToFile returns True when the file was written; the caption appears as text
        ' and the connector as a hatch.
        Assert.True(writer.writeLayersToFile(s, file))
        Dim text = System.IO.File.ReadAllText(file)
        Assert.Contains("Nord", text)
        Assert.Contains("HATCH", text)

        Dim back As New WM_DXF_IO With {.filename = file}
        back.readLayersFromFile()
        ' On reading back, only the wall layer yields walls, in the order they were written; the
        ' hatch layer is known but holds none.
        Assert.Equal({"WM_Wandscheiben"}, back.layerNames.ToArray)
        Assert.Contains("WM_VerbinderSchraff", back.layerNames(True))
        Assert.Equal({4.0, 3.0}, back.walls("WM_Wandscheiben").Select(Function(w) w.length).ToArray)
        Assert.Equal(4.0, back.dxfWidth)
    End Sub

    <Fact>
    Public Sub ConnectorsXmlAsFormConnectorWritesIt()
        Dim list As New Connectors
        ' The first argument is the position along the wall; F_Rxck takes the second value, 50,
        ' F_RK(2, 1) reads back 55, and Kser_xtk comes back through KSer(0, 0).
        list.connectors.Add(New Connector(0.3, 100, 50, 100, 55, 100, 55) With {.caption = "name_1", .Kser_xtk = 1200})
        Dim serializer As New XmlSerializer(GetType(Connectors))
        Dim writer As New StringWriter
        serializer.Serialize(writer, list)
        Assert.Contains("<Position_X>0.3</Position_X>", writer.ToString)
        Assert.Contains("<F_Rxck>50</F_Rxck>", writer.ToString)
        Dim back = DirectCast(serializer.Deserialize(New StringReader(writer.ToString)), Connectors)
        Dim c = back.connectors.Single
        Assert.Equal("name_1", c.caption)
        ' A producer that was never set comes back as "unknown".
        Assert.Equal("unknown", c.producer)
        Assert.Equal(55.0, c.F_RK(2, 1))
        Assert.Equal(1200.0, c.KSer(0, 0))
    End Sub

    <Fact>
    Public Sub SerializedStringReadsBackAndRefusesMalformedXml()
        Dim tags As New SerializableDictionary(Of String, String) From {{"headerLeft", "Seite {p}"}}
        Dim back As New SerializableDictionary(Of String, String)
        ' The dictionary travels as an XML string; text that is not well-formed XML makes the
        ' setter throw.
        back.serializedString = tags.serializedString
        Assert.Equal("Seite {p}", back("headerLeft"))
        Assert.ThrowsAny(Of Exception)(Sub() back.serializedString = "<Tags><Item>")
    End Sub
End Class
