Namespace ShearWalls
''' <summary>
''' A list of connectors as one XML document (Form_Connector writes it).
''' </summary>
Public Class Connectors
    Public Property connectors As New List(Of Connector)
End Class
End Namespace
