Namespace Geom
''' <summary>
''' A point in 3d space, the counterpart of Vector3D.
''' </summary>
Public Class Point3d
    Public Property x As Double
    Public Property y As Double
    Public Property z As Double

    Public Sub New(x As Double, y As Double, z As Double)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub
End Class
End Namespace
