' Models a mutable 2D vector. Its arithmetic methods return new Vector instances and leave the
' receiver unchanged, while the angle and length setters rewrite x and y in place.
Namespace Geom
Public Class Vector
    Private _x As Double = 0.0
    Private _y As Double = 0.0

    Sub New()
    End Sub

    Sub New(x As Double, y As Double)
        _x = x
        _y = y
    End Sub

    Sub New(P1 As Point, P2 As Point)
        _x = P2.x - P1.x
        _y = P2.y - P1.y
    End Sub

    Public Property angle() As Double
        Get
            Return Math.Atan2(y, x)
        End Get
        Set(value As Double)
            ' Keeps the current length; a zero vector is treated as length 1, so setting the angle
            ' of (0,0) to π/2 yields about (0,1).
            Dim len As Double = length
            If len = 0 Then len = 1
            x = len * Math.Cos(value)
            y = len * Math.Sin(value)
        End Set
    End Property

    Public Property length() As Double
        Get
            Length = Math.Sqrt(x ^ 2 + y ^ 2)
        End Get
        Set(value As Double)
            ' A zero vector has no direction, so it is laid along the positive x axis. Otherwise
            ' the unit vector is scaled, so (3,4) set to length 10 becomes (6,8), and a negative
            ' value flips the direction.
            If length = 0 Then
                x = value
                y = 0
            Else
                Dim res = Me.unitVector().multiply(value)
                x = res.x
                y = res.y
            End If
        End Set
    End Property
    Public Property x() As Double
        Get
            Return _x
        End Get
        Set(value As Double)
            _x = value
        End Set
    End Property

    Public Property y() As Double
        Get
            Return _y
        End Get
        Set(value As Double)
            _y = value
        End Set
    End Property

    ''' <summary>
    ''' Plain difference of the two Atan2 angles with no wrapping, so it spans (-2π, 2π); with this
    ''' vector at 170° and v2 at -170° it gives -340° rather than 20°.
    ''' </summary>
    Public ReadOnly Property angle(v2 As Vector) As Double
        Get
            Dim a1 = v2.angle
            Dim a As Double = Me.angle
            Return a1 - a
        End Get
    End Property

    Function add(vect As Vector) As Vector
        Add = New Vector()
        Add.x = Me.x + vect.x
        Add.y = Me.y + vect.y
    End Function

    Function cross(b As Vector) As Double
        Cross = Me.x * b.y - b.x * Me.y
    End Function

    Function distance(p2 As Vector) As Double
        Distance = New Vector() With {.x = Me.x, .y = Me.y}.subtract(p2).length
    End Function

    Function divide(value As Double) As Vector
        Divide = New Vector() With {.x = Me.x / value, .y = Me.y / value}
    End Function

    Function dot(b As Vector) As Double
        Dot = Me.x * b.x + Me.y * b.y
    End Function

    Overrides Function GetHashCode() As Integer
        ' The Long literal keeps the intermediate products in Long, and each Mod leaves a
        ' magnitude below 46684437, so CInt cannot overflow.
        Return CInt((((17L * 23 + _x.GetHashCode()) Mod 46684437) * 23 + _y.GetHashCode()) Mod 46684437)
    End Function

    Function multiply(value As Double) As Vector
        Multiply = New Vector() With {.x = Me.x * value, .y = Me.y * value}
    End Function

    Function normal(Optional uniform As Boolean = True) As Vector
        Normal = New Vector()
        Normal.x = -y
        Normal.y = x
        If uniform Then
            Normal = Normal.divide(length)
        End If
    End Function

    Function project(projectToVector As Vector) As Vector
        Dim Res As Vector, Dp = x * projectToVector.x + y * projectToVector.y
        Dim Av = projectToVector.length
        ' Double division by zero would not throw, so zero length is checked explicitly. The
        ' result is the target vector times dot/|v|²: (3,4) onto (2,0) gives a dot of 6 and a
        ' factor of 1.5, so the result is (3,0).
        If Av = 0 Then Throw New DivideByZeroException("projectionToVector has zero length")
        Res = projectToVector.multiply(Dp / Av ^ 2)
        Return Res
    End Function

    Function rotate(alphaRad As Double) As Vector
        Rotate = New Vector() With {.x = Math.Cos(alphaRad) * x - Math.Sin(alphaRad) * y,
                                    .y = Math.Sin(alphaRad) * x + Math.Cos(alphaRad) * y}
    End Function

    Function sameDirection(b As Vector) As Double
        ' Converts a Boolean to Double, so a match gives -1 and a mismatch 0. The cross-product
        ' tolerance is absolute, and Math.Sign(0) differs from any non-zero sign. So (1,0) and
        ' (2,0) give -1, while (0,1) and (0.000001,1) give 0.
        SameDirection = CDbl(Math.Abs(cross(b)) <= 0.00001 And Math.Sign(x) = Math.Sign(b.x) And Math.Sign(y) = Math.Sign(b.y))
    End Function

    Function subtract(vect As Vector) As Vector
        Subtract = New Vector
        Subtract.x = Me.x - vect.x
        Subtract.y = Me.y - vect.y
    End Function

    Function toPoint() As Point
        Return New Point(x, y)
    End Function

    Function unitVector() As Vector
        UnitVector = New Vector
        UnitVector.x = x
        UnitVector.y = y
        ' A zero vector comes back as a zero copy instead of being divided by zero.
        If UnitVector.length <> 0 Then
            UnitVector = UnitVector.divide(UnitVector.length)
        End If
    End Function
End Class
End Namespace
