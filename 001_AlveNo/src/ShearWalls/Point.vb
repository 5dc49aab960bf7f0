' Holds a mutable pair of Double coordinates. The parameterless constructor starts at the origin,
' and the other constructor sets both values through the properties.
Namespace ShearWalls
Public Class Point
    Private _x As Double
    Public Property x() As Double
        Get
            Return _x
        End Get
        Set(ByVal value As Double)
            _x = value
        End Set
    End Property
    Private _y As Double
    Public Property y() As Double
        Get
            Return _y
        End Get
        Set(ByVal value As Double)
            _y = value
        End Set
    End Property
    Public Sub New()
        _x = 0
        _y = 0
    End Sub
    Public Sub New(x As Double, y As Double)
        Me.x = x
        Me.y = y
    End Sub
End Class
End Namespace
