Imports System.IO
Imports System.Xml.Serialization

Public Class WMDictionaryTests
    <Fact>
    Public Sub KeysAreSortedAndAddRemoveRaiseEvents()
        ' Handler records each change event as its type name and key joined by a colon, so the
        ' sequence of events can be compared as strings.
        Dim d As New WMDictionary(Of String, Integer)
        Dim seen As New List(Of String)
        AddHandler d.OnDictionaryChanged, Sub(s, e) seen.Add(e.Type.ToString & ":" & e.Key)
        d.Add("b", 2)
        d.Add("a", 1)
        d.Add("c", 3)
        ' Keys were added as b, a, c, but they enumerate in sorted order.
        Assert.Equal({"a", "b", "c"}, d.Keys.ToArray)
        Assert.True(d.Remove("b"))
        ' Removing a missing key returns False, and the expected event list below shows it raises
        ' no event.
        Assert.False(d.Remove("x"))
        Assert.Equal({"AddItem:b", "AddItem:a", "AddItem:c", "RemoveItem:b"}, seen.ToArray)
        ' After b is removed the keys are a and c, so c sits at sorted index 1.
        Assert.Equal(1, d.KeyIndexOf("c"))
        ' Entries set through the indexer on a cleared dictionary stay when Add follows.
        d.Clear()
        d("x") = 1
        d.Add("y", 2)
        Assert.Equal({"x", "y"}, d.Keys.ToArray)
    End Sub

    <Fact>
    Public Sub XmlIsWrittenAndReadBack()
        Dim d As New WMDictionary(Of String, Double)
        d.Add("y", 2.5)
        d.Add("x", 1)
        Dim ser As New XmlSerializer(GetType(WMDictionary(Of String, Double)))
        Dim sw As New StringWriter
        ser.Serialize(sw, d)
        Dim back = DirectCast(ser.Deserialize(New StringReader(sw.ToString)), WMDictionary(Of String, Double))
        ' The deserialized dictionary still enumerates its keys in sorted order.
        Assert.Equal({"x", "y"}, back.Keys.ToArray)
        Assert.Equal(2.5, back("y"))
        Dim texts As New WMDictionary(Of String, String)
        texts.Add("empty", Nothing)
        Dim textSerializer As New XmlSerializer(GetType(WMDictionary(Of String, String)))
        Dim textWriter As New StringWriter
        textSerializer.Serialize(textWriter, texts)
        Dim textsBack = DirectCast(textSerializer.Deserialize(New StringReader(textWriter.ToString)), WMDictionary(Of String, String))
        ' A Nothing value survives the XML round trip and reads back as Nothing.
        Assert.Null(textsBack("empty"))
    End Sub
End Class
