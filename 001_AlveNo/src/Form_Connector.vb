''' <summary>
''' Builds five sample connectors with identical strength and stiffness values, serializes them as
''' XML into a new temporary file and shows that file's path.
''' </summary>
Public Class Form_Connector

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim connectorList As New ShearWalls.Connectors
        ' Bounds 0 to 4 are inclusive, so five connectors are made; the constructor argument i *
        ' 0.3 runs 0, 0.3, 0.6, 0.9, 1.2.
        For i As Integer = 0 To 4
            Dim connector As New ShearWalls.Connector(i * 0.3)
            connector.F_xtk = 100.0
            connector.F_xck = 50.0
            connector.F_ytk = 100.0
            connector.F_yck = 55.0
            connector.F_ztk = 100.0
            connector.F_zck = 55.0
            connector.Kser_xtk = 1200.0
            connector.Kser_xck = 1200.0
            connector.Kser_ytk = 1200.0
            connector.Kser_yck = 1200.0
            connector.Kser_ztk = 1200.0
            connector.Kser_zck = 1200.0
            connector.caption = "name_" + CStr(i)
            connector.producer = "any"
            connectorList.connectors.Add(connector)
        Next


        ' GetTempFileName creates an empty file and returns its path; the StreamWriter below
        ' overwrites it.
        Dim filename As String = System.IO.Path.GetTempFileName()

        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(ShearWalls.Connectors))
        Dim file As New System.IO.StreamWriter(filename)
        serializer.Serialize(file, connectorList)
        ' Closing flushes the buffered XML to disk before the path is shown.
        file.Close()

        MsgBox(filename)

    End Sub
End Class
