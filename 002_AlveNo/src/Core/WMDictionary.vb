' Wraps a SortedDictionary so entries stay ordered by key, and raises OnDictionaryChanged before
' each add and before each removal of a key that is present. WMDictionaryChangedEventArgs carries
' the operation, key and value to handlers. XmlSerializer can read and write the contents as Item
' elements, each holding Key and Data children. Clear swaps in a fresh inner dictionary and sets
' p_isEmpty, which Add checks and then resets on its next call. ReadXml feeds every parsed pair
' through Add, so loading fires the same events as adding by hand.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Namespace Core
Public Class WMDictionaryChangedEventArgs(Of TKey, TValue)
    Inherits EventArgs

    Public Property Type As Operation
    Public Property Key As TKey
    Public Property Value As TValue
End Class

Public Class WMDictionary(Of TKey, TValue)
    Implements IDictionary(Of TKey, TValue), IXmlSerializable

#Region "Fields"
    Const itemName As String = "Item"
    Const keyName As String = "Key"
    Const valueName As String = "Data"

    Public Delegate Sub DictionaryChanged(sender As Object, e As WMDictionaryChangedEventArgs(Of TKey, TValue))
    Public Event OnDictionaryChanged As DictionaryChanged

    Private p_innerDict As SortedDictionary(Of TKey, TValue)
    ''' <summary>
    ''' While this is True, Add first drops the lowest-sorted entry. Clear sets it, and Add and the
    ''' indexer setter reset it.
    ''' </summary>
    Private p_isEmpty As Boolean = True
    Private p_emptyKey As TKey = Nothing
    Private p_emptyValue As TValue = Nothing
#End Region

    ''' <summary>
    ''' Reads throw KeyNotFoundException for a missing key, as SortedDictionary does; writes add or
    ''' overwrite without raising OnDictionaryChanged.
    ''' </summary>
    Default Public Property Item(key As TKey) As TValue Implements IDictionary(Of TKey, TValue).Item
        Get
            Return p_innerDict(key)
        End Get
        Set(ByVal value As TValue)
            p_innerDict(key) = value
            p_isEmpty = False
        End Set
    End Property

    ''' <summary>
    ''' Returns the live key view of the current inner dictionary; because Clear replaces that
    ''' dictionary, a view taken before Clear does not see entries added afterwards.
    ''' </summary>
    ReadOnly Property Keys As ICollection(Of TKey) Implements IDictionary(Of TKey, TValue).Keys
        Get
            Return p_innerDict.Keys
        End Get
    End Property

    ''' <summary>
    ''' Copies the sorted keys into a new list on every call and returns the key's position in key
    ''' order, or -1 when absent; for keys 3, 7 and 9, asking for 7 gives 1.
    ''' </summary>
    ReadOnly Property KeyIndexOf(key As TKey) As Integer
        Get
            Return p_innerDict.Keys.ToList.IndexOf(key)
        End Get
    End Property

    ReadOnly Property Values As ICollection(Of TValue) Implements IDictionary(Of TKey, TValue).Values
        Get
            Return p_innerDict.Values
        End Get
    End Property

    ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count
        Get
            Return p_innerDict.Count
        End Get
    End Property

    ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
        Get
            Return DirectCast(p_innerDict, ICollection(Of KeyValuePair(Of TKey, TValue))).IsReadOnly
        End Get
    End Property

#Region "Constructors"
    Sub New()
        p_innerDict = New SortedDictionary(Of TKey, TValue)
    End Sub

    Sub New(emptyKey As TKey, emptyValue As TValue)
        p_emptyKey = emptyKey
        p_emptyValue = emptyValue
        p_innerDict = New SortedDictionary(Of TKey, TValue)
    End Sub

#End Region

#Region "IDictionary Implementations"
    Function ContainsKey(key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).ContainsKey
        Return p_innerDict.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Raises the event with the value still stored, before removing. When the key is the last
    ''' entry, Clear runs instead, so the inner dictionary is replaced and p_isEmpty is set again; a
    ''' missing key raises nothing and returns False.
    ''' </summary>
    Function Remove(key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).Remove
        If p_innerDict.ContainsKey(key) Then
            RaiseEvent OnDictionaryChanged(Me, New WMDictionaryChangedEventArgs(Of TKey, TValue) With {.Type = Operation.RemoveItem, .Key = key, .Value = p_innerDict(key)})
            If p_innerDict.Count = 1 Then
                Me.Clear()
                Return True
            End If
        End If
        Return p_innerDict.Remove(key)
    End Function

    Function TryGetValue(key As TKey, ByRef value As TValue) As Boolean Implements IDictionary(Of TKey, TValue).TryGetValue
        Return p_innerDict.TryGetValue(key, value)
    End Function

    ''' <summary>
    ''' Clearing the old instance first also empties any Keys or Values views callers still hold,
    ''' before a new dictionary takes its place.
    ''' </summary>
    Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
        p_innerDict.Clear()
        p_innerDict = New SortedDictionary(Of TKey, TValue)
        p_isEmpty = True
    End Sub

    Function Contains(item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
        Return p_innerDict.Contains(item)
    End Function

    Sub CopyTo(array() As KeyValuePair(Of TKey, TValue), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo
        p_innerDict.CopyTo(array, arrayIndex)
    End Sub

    Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
        Return p_innerDict.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return p_innerDict.GetEnumerator
    End Function

    ''' <summary>
    ''' The event fires before the entry is stored, so it also fires when the Add below throws
    ''' ArgumentException for a key already present.
    ''' </summary>
    Sub Add(key As TKey, value As TValue) Implements IDictionary(Of TKey, TValue).Add
        RaiseEvent OnDictionaryChanged(Me, New WMDictionaryChangedEventArgs(Of TKey, TValue) With {.Type = Operation.AddItem, .Key = key, .Value = value})
        If p_isEmpty Then
            ' With nothing stored, First throws InvalidOperationException and the empty Catch lets
            ' Add carry on.
            Try
                p_innerDict.Remove(p_innerDict.First.Key) ' For Performance....
            Catch ex As Exception

            End Try
        End If
        p_isEmpty = False
        p_innerDict.Add(key, value)
    End Sub

    Sub Add(item As KeyValuePair(Of TKey, TValue)) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add
        Me.Add(item.Key, item.Value)
    End Sub

    ''' <summary>
    ''' The event fires whenever the key is present, carrying the passed value, while the removal
    ''' itself needs both key and value to match; this path never calls Clear, so removing the last
    ''' entry leaves p_isEmpty False.
    ''' </summary>
    Function Remove(item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
        If p_innerDict.ContainsKey(item.Key) Then RaiseEvent OnDictionaryChanged(Me, New WMDictionaryChangedEventArgs(Of TKey, TValue) With {.Type = Operation.RemoveItem, .Key = item.Key, .Value = item.Value})
        Return DirectCast(p_innerDict, ICollection(Of KeyValuePair(Of TKey, TValue))).Remove(item)
    End Function
#End Region

#Region "IXmlSerializable"
    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Expects the reader on the wrapper element. A self-closing wrapper is consumed and nothing is
    ''' read. Otherwise each Item is parsed as Key then Data and handed to Add, and MoveToContent
    ''' skips whitespace before the loop checks for the wrapper's end tag.
    ''' </summary>
    Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
        Dim keySerializer As New XmlSerializer(GetType(TKey))
        Dim valueSerializer As New XmlSerializer(GetType(TValue))

        Dim wasEmpty As Boolean = reader.IsEmptyElement
        reader.Read()

        If wasEmpty Then
            Return
        End If

        Do While reader.NodeType <> XmlNodeType.EndElement
            reader.ReadStartElement(itemName)

            reader.ReadStartElement(keyName)
            Dim key As TKey = keySerializer.Deserialize(reader)
            reader.ReadEndElement()

            reader.ReadStartElement(valueName)
            Dim value As TValue = valueSerializer.Deserialize(reader)
            reader.ReadEndElement()

            Me.Add(key, value)

            reader.ReadEndElement()
            reader.MoveToContent()
        Loop

        ' Consumes the wrapper's closing tag so the caller's reader sits after this element.
        reader.ReadEndElement()
    End Sub

    ''' <summary>
    ''' Writes only the Item elements and leaves the enclosing element to the caller, as
    ''' IXmlSerializable expects; items come out in ascending key order because Keys belongs to the
    ''' sorted inner dictionary.
    ''' </summary>
    Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
        Dim keySerializer As New XmlSerializer(GetType(TKey))
        Dim valueSerializer As New XmlSerializer(GetType(TValue))

        For Each key As TKey In Me.Keys
            writer.WriteStartElement(itemName)

            writer.WriteStartElement(keyName)
            keySerializer.Serialize(writer, key)
            writer.WriteEndElement()

            writer.WriteStartElement(valueName)
            Dim v As TValue = Me.Item(key)
            ' A nested dictionary of this exact type is written through its own WriteXml inside
            ' the Data element. A Nothing value goes to the serializer.
            If v IsNot Nothing AndAlso v.GetType Is GetType(WMDictionary(Of TKey, TValue)) Then
                TryCast(v, WMDictionary(Of TKey, TValue)).WriteXml(writer)
            Else
                valueSerializer.Serialize(writer, v)
            End If
            writer.WriteEndElement()

            writer.WriteEndElement()
        Next
    End Sub
#End Region

End Class
End Namespace
