''' <summary>
''' What changed in a WMDictionary: an entry was added or removed.
''' </summary>
Public Enum Operation
    AddItem
    RemoveItem
End Enum
