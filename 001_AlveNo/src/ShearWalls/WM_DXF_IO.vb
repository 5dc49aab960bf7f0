' Reads line geometry from a DXF drawing into walls grouped by layer, and writes a storey's walls
' out as a DXF drawing, both through the netDxf library. readLayersFromFile loads the file named
' by filename and records each layer name. If asked, it also calls readLinesForLayer for each
' layer, which turns plain lines and exploded polyline segments into Wall objects and passes each
' one to includeInBoundingBox. The layer list, the per-layer walls, the read flags, the counts and
' the box are shared state. It is cleared at the start of each read that finds the file, so set
' filename before reading; walls, layerNames, dxfWidth and dxfHeight then describe that read.
Namespace ShearWalls
Public Class WM_DXF_IO
    Private _fileName As String
    Private _layerNames As New List(Of String) ' List with Layernames
    Private _layerNamesRead As Boolean
    ''' <summary>
    ''' Per-layer count stored only during reads with includeLines; a 0 marks a layer where no line
    ''' was found, and layerNames uses it to drop such layers.
    ''' </summary>
    Private _layerInfo As New Dictionary(Of String, Int64)
    ''' <summary>
    ''' Walls per layer name; only layers that yielded at least one line get a key here.
    ''' </summary>
    Private _walls As New Dictionary(Of String, List(Of Wall))
    Private _wallsRead As New Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Holds minimum X, minimum Y, maximum X and maximum Y in indexes 0 to 3.
    ''' </summary>
    Private _boundingBox(3) As Double
    Private _boundingBox_IsFirst As Boolean ' boolean if boundingbox has been read, false is boundingbox is initialized or used, true if first object is included into bounding box

    Public Sub New
        _layerNamesRead = False
        _layerNames.Clear()
        _wallsRead.Clear()
        _walls.Clear()
        ' The first included line sets the box directly; starting from the zeros would always pull
        ' the origin into it. readLayersFromFile resets the box, so it spans the lines of the last
        ' file read.
        _boundingBox_IsFirst = True
        _boundingBox(0) = 0
        _boundingBox(1) = 0
        _boundingBox(2) = 0
        _boundingBox(3) = 0
    End Sub

    Public Property filename() As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True only when the name is new, so a layer name met twice is stored and counted
    ''' once.
    ''' </summary>
    Private Function addLayerName(ByVal layerName As String)
        If Not (_layerNames.Contains(layerName)) Then
            _layerNames.Add(layerName)
            Return True
        Else
            Return False
        End If
    End Function

    Public ReadOnly Property layerNames(Optional includeEmptyLayers As Boolean = False) As List(Of String)
        Get
            If includeEmptyLayers Then
                ' The internal list itself is returned, so changes the caller makes to it change
                ' this object's list as well.
                Return _layerNames
            Else ' Remove empty Layers from list
                Dim myLayernames As New List(Of String)

                For Each iName As String In _layerNames
                    ' _layerInfo is only filled when reading with includeLines; a layer whose lines
                    ' were not read is not known to be empty and stays in the list.
                    If Not Me._layerInfo.ContainsKey(iName) OrElse Me._layerInfo(iName) > 0 Then
                        myLayernames.Add(iName)
                    End If
                Next
                Return myLayernames
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a new AutoCAD 2000 DXF document and saves it to outFileName, returning True once Save
    ''' returns. Each wall becomes a line, an index label and, if it has one, a caption; walls with
    ''' connectors also get a hatched square with a label.
    ''' </summary>
    Public Function writeLayersToFile(ByVal myStorey As Storey, ByVal outFileName As String)
        Dim doc As New netDxf.DxfDocument(netDxf.Header.DxfVersion.AutoCad2000)

        Dim lWall As New netDxf.Tables.Layer("WM_Wandscheiben")
        Dim lWallMark As New netDxf.Tables.Layer("WM_WandscheibenBeschriftung")
        Dim lConnectorShaded As New netDxf.Tables.Layer("WM_VerbinderSchraff")
        Dim lConnector As New netDxf.Tables.Layer("WM_Verbinder")
        Dim lConnectorText As New netDxf.Tables.Layer("WM_VerbinderText")

        doc.Layers.Add(lWall)
        doc.Layers.Add(lConnectorShaded)


        For Each wall_i As Wall In myStorey.walls

            ' Add Wall Line
            Dim cWall As New netDxf.Entities.Line(New netDxf.Vector2(wall_i.pStart.x, wall_i.pStart.y), New netDxf.Vector2(wall_i.pEnd.x, wall_i.pEnd.y))
            cWall.Layer = lWall
            doc.AddEntity(cWall)

            ' Add wall mark
            Dim cWallMark As New netDxf.Entities.Text(wall_i.index, New netDxf.Vector2(wall_i.midpoint.x, wall_i.midpoint.y), 0.25)
            ' Top alignment hangs the index label below the midpoint, while the caption's bottom
            ' alignment sets it above, so the two sit on opposite sides of the wall line. Both
            ' turn with the wall angle in degrees, e.g. 90 for a wall from (0,0) to (0,5).
            cWallMark.Alignment = netDxf.Entities.TextAlignment.TopCenter
            cWallMark.Rotation = wall_i.alphaDeg
            cWallMark.Layer = lWallMark
            doc.AddEntity(cWallMark)
            ' Add caption
            If Not (wall_i.caption = "") Then
                Dim cWallCaption As New netDxf.Entities.Text(wall_i.caption, New netDxf.Vector2(wall_i.midpoint.x, wall_i.midpoint.y), 0.25)
                cWallCaption.Alignment = netDxf.Entities.TextAlignment.BottomCenter
                cWallCaption.Rotation = wall_i.alphaDeg
                cWallCaption.Layer = lWallMark
                doc.AddEntity(cWallCaption)
            End If

            ' Add connectors
            If Not (wall_i.connectors Is Nothing) AndAlso wall_i.connectors.Count > 0 Then

                ' Reached only when the connector list exists and is non-empty; AndAlso keeps
                ' Count from being read on a list that was never assigned. The square with corners
                ' (1,1) and (2,2) serves only as the hatch boundary and is not itself added to the
                ' document.
                Dim cConnector As New netDxf.Entities.LwPolyline
                cConnector.Vertexes.Add(New netDxf.Entities.LwPolylineVertex(1, 1))
                cConnector.Vertexes.Add(New netDxf.Entities.LwPolylineVertex(1, 2))
                cConnector.Vertexes.Add(New netDxf.Entities.LwPolylineVertex(2, 2))
                cConnector.Vertexes.Add(New netDxf.Entities.LwPolylineVertex(2, 1))
                cConnector.IsClosed = True
                cConnector.Layer = lConnector

                Dim cPath As New List(Of netDxf.Entities.HatchBoundaryPath)
                cPath.Add(New netDxf.Entities.HatchBoundaryPath(New List(Of netDxf.Entities.EntityObject) From {cConnector}))

                ' Solid fill in blue at transparency 50; the True argument makes the hatch
                ' associative with its boundary.
                Dim cConnectorHatch As New netDxf.Entities.Hatch(netDxf.Entities.HatchPattern.Solid, cPath, True)
                cConnectorHatch.Layer = lConnectorShaded
                cConnectorHatch.Color = netDxf.AciColor.Blue
                cConnectorHatch.Transparency = New netDxf.Transparency(50)
                doc.AddEntity(cConnectorHatch)

                ' Centred on the square's middle at (1.5,1.5) and tilted 15 degrees.
                Dim cConnectorText As New netDxf.Entities.Text("xyz-Verbinder", New netDxf.Vector2(1.5, 1.5), 0.25)
                cConnectorText.Alignment = netDxf.Entities.TextAlignment.MiddleCenter
                cConnectorText.Rotation = 15
                cConnectorText.Layer = lConnectorText
                doc.AddEntity(cConnectorText)

            End If
        Next


        doc.Save(outFileName)
        Return True
    End Function

    ''' <summary>
    ''' Returns the number of distinct layer names in the file. With includeLines False only names
    ''' are read, so the walls and per-layer counts stay empty.
    ''' </summary>
    Public Function readLayersFromFile(Optional ByVal includeLines As Boolean = True, Optional moveToOrigin As Boolean = True) As Int64
        Dim dxfLoad As netDxf.DxfDocument
        ' check if file exists
        If Not IO.File.Exists(_fileName) Then
            ' A missing file leaves earlier walls and names in place but marks the names as
            ' unread; the Try lets the message still appear, with empty parts, if the path cannot
            ' be split.
            _layerNamesRead = False
            Dim myFileName As String = ""
            Dim myFilePath As String = ""
            Try
                myFileName = IO.Path.GetFileName(_fileName)
                myFilePath = IO.Path.GetDirectoryName(_fileName)
            Catch ex As Exception
            End Try

            MsgBox(String.Format("Datei: {0}" & vbNewLine & "Verzeichnis: {1}", myFileName, myFilePath), MsgBoxStyle.OkOnly, "Datei existiert nicht")
            ' Nothing converts to 0 for the Int64 return type.
            Return Nothing
        End If
        ' Loading happens before any state is cleared, so an exception here keeps the previous
        ' read intact.
        dxfLoad = netDxf.DxfDocument.Load(_fileName)

        _layerNames.Clear()
        _walls.Clear()
        _wallsRead.Clear()
        _layerInfo.Clear()
        _layerNamesRead = False
        _boundingBox_IsFirst = True

        ' read layers
        Dim layerCounter As Int64 = 0
        ' Each layer calls readLinesForLayer, which scans every line and polyline in the document,
        ' so the work grows with layers times entities.
        For Each myLayer As netDxf.Tables.Layer In dxfLoad.Layers
            If addLayerName(myLayer.Name) Then
                layerCounter = layerCounter + 1
            End If
            If includeLines Then
                Dim myWalls As List(Of Wall) = Me.readLinesForLayer(dxfLoad, myLayer.Name)
                ' Layers without lines get a False read flag and a 0 count, but no key in _walls.
                If myWalls.Count > 0 Then
                    _walls.Add(myLayer.Name, myWalls)
                    _wallsRead.Add(myLayer.Name, True)
                    _layerInfo.Add(myLayer.Name, _walls.Count)
                Else
                    _wallsRead.Add(myLayer.Name, False)
                    _layerInfo.Add(myLayer.Name, 0)
                End If
            End If
        Next
        _layerNamesRead = True
        Return layerCounter
    End Function

    ''' <summary>
    ''' Collects each plain line on the layer, then each line segment from exploded lightweight
    ''' polylines, as walls from start to end point with Z dropped. Every collected segment also
    ''' widens the bounding box.
    ''' </summary>
    Private Function readLinesForLayer(ByRef dxfLoad As netDxf.DxfDocument, ByVal layerName As String) As List(Of Wall)
        Dim myWalls As New List(Of Wall)
        ' single lines
        For Each myLine As netDxf.Entities.Line In dxfLoad.Lines
            If myLine.Layer.Name = layerName Then
                myWalls.Add(New Wall(myLine.StartPoint.X, myLine.StartPoint.Y, myLine.EndPoint.X, myLine.EndPoint.Y))
                includeInBoundingBox(myLine)
            End If
        Next


        For Each myLwPoly As netDxf.Entities.LwPolyline In dxfLoad.LwPolylines
            ' Explode splits the polyline into separate segment entities; only those that are Line
            ' objects become walls, and the layer test is made on each segment.
            For Each myEnt As netDxf.Entities.EntityObject In myLwPoly.Explode
                If TypeOf myEnt Is netDxf.Entities.Line Then
                    Dim myLine As netDxf.Entities.Line = myEnt
                    If myLine.Layer.Name = layerName Then
                        myWalls.Add(New Wall(myLine.StartPoint.X, myLine.StartPoint.Y, myLine.EndPoint.X, myLine.EndPoint.Y))
                        includeInBoundingBox(myLine)
                    End If
                End If
            Next

        Next

        Return myWalls
    End Function
    ''' <summary>
    ''' Example: a first line from (4,1) to (0,0) sets the box to (0,0)-(4,1); a next line from
    ''' (-2,3) to (1,5) widens it to (-2,0)-(4,5), giving dxfWidth 6 and dxfHeight 5.
    ''' </summary>
    Private Sub includeInBoundingBox(ByVal myline As netDxf.Entities.Line)
        ' The first line fills the box by ordering its own two endpoints instead of comparing them
        ' with stored values.
        If _boundingBox_IsFirst Then ' has not yet been used
            If myline.StartPoint.X < myline.EndPoint.X Then
                _boundingBox(0) = myline.StartPoint.X
                _boundingBox(2) = myline.EndPoint.X
            Else
                _boundingBox(0) = myline.EndPoint.X
                _boundingBox(2) = myline.StartPoint.X
            End If
            If myline.StartPoint.Y < myline.EndPoint.Y Then
                _boundingBox(1) = myline.StartPoint.Y
                _boundingBox(3) = myline.EndPoint.Y
            Else
                _boundingBox(1) = myline.EndPoint.Y
                _boundingBox(3) = myline.StartPoint.Y
            End If
            _boundingBox_IsFirst = False
        Else 'Enlarge bounding box
            For Each myPoint As netDxf.Vector3 In {myline.StartPoint, myline.EndPoint}
                If myPoint.X < _boundingBox(0) Then
                    _boundingBox(0) = myPoint.X
                End If
                If myPoint.Y < _boundingBox(1) Then
                    _boundingBox(1) = myPoint.Y
                End If
                If myPoint.X > _boundingBox(2) Then
                    _boundingBox(2) = myPoint.X
                End If
                If myPoint.Y > _boundingBox(3) Then
                    _boundingBox(3) = myPoint.Y
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walls as a dictionary with the layer name as the Key
    ''' </summary>
    ''' <param name="layername">Layername used as the dictionary key</param>
    ''' <value>Dictionary with walls</value>
    ''' <returns>Dictionary with walls</returns>
    Public ReadOnly Property walls(ByVal layername As String) As List(Of Wall)
        Get
            ' A layer without a key, such as an empty layer or any layer after a read with
            ' includeLines False, makes the Dictionary indexer throw KeyNotFoundException.
            Return _walls(layername)
        End Get
    End Property

    ''' <summary>
    ''' Before any line has been included the box holds the zeros set in New, so width and height
    ''' are 0.
    ''' </summary>
    Public ReadOnly Property dxfWidth() As Double
        Get
            Return _boundingBox(2) - _boundingBox(0)
        End Get
    End Property

    Public ReadOnly Property dxfHeight() As Double
        Get
            Return _boundingBox(3) - _boundingBox(1)
        End Get
    End Property

End Class
End Namespace
