Namespace Geom
''' <summary>
''' Represents a vector in 3d space
'''  [E 1.0 2.0 3.0]
'''  VECT.x = 1.0
'''  VECT.y = 2.0
'''  VECT.z = 3.0
''' </summary>
Public Class Vector3D

    Dim p_x, p_y, p_z As Double


    ''' <summary>
    ''' Initializes a new instance of the <see cref="Vector3D"/> class.
    ''' </summary>
    Public Sub New()
        p_x = 0.0
        p_y = 0.0
        p_z = 0.0
    End Sub

    ''' <summary>
    ''' Creates a new vector with the given components.
    ''' </summary>
    ''' <param name="x">X Component of vector.</param>
    ''' <param name="y">Y Component of vector.</param>
    ''' <param name="z">Z Component of vector.</param>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        p_x = x
        p_y = y
        p_z = z
    End Sub

    ''' <summary>
    ''' Creates a new vector that connects the two given points
    ''' </summary>
    ''' <param name="P1">First point of vector</param>
    ''' <param name="P2">Second point of vector</param>
    Public Sub New(ByVal P1 As Point3d, ByVal P2 As Point3d)
        ' Points from P1 to P2: P1 (1,1,1) and P2 (4,5,1) give (3,4,0).
        p_x = P2.x - P1.x
        p_y = P2.y - P1.y
        p_z = P2.z - P1.z
    End Sub

    Public Property x() As Double
        Get
            Return p_x
        End Get
        Set(ByVal value As Double)
            p_x = value
        End Set
    End Property

    Public Property y() As Double
        Get
            Return p_y
        End Get
        Set(ByVal value As Double)
            p_y = value
        End Set
    End Property

    Public Property z() As Double
        Get
            Return p_z
        End Get
        Set(ByVal value As Double)
            p_z = value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets Coordinate of Vector specified by Index i.
    ''' </summary>
    Default Public Property Coordinate(ByVal i As Integer) As Double
        Get
            ' An index other than 0, 1 or 2 returns 0.0 on read and is ignored on write.
            Select Case i
                Case 0
                    Return x
                Case 1
                    Return y
                Case 2
                    Return z
            End Select

        End Get
        Set(ByVal value As Double)
            Select Case i
                Case 0
                    x = value
                Case 1
                    y = value
                Case 2
                    z = value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Addition of two vectors
    ''' </summary>
    ''' <param name="vect">Vector of addition</param>
    ''' <returns>sum of vectors</returns>
    Public Function add(ByVal vect As Vector3D) As Vector3D
        ' Builds a new vector; neither this vector nor vect changes.
        Dim Vsum As New Vector3D
        Vsum.x = Me.x + vect.x
        Vsum.y = Me.y + vect.y
        Vsum.z = Me.z + vect.z
        Return Vsum
    End Function

    ''' <summary>
    ''' Subtracts two vectors
    ''' </summary>
    ''' <param name="vect">Vector to subtract</param>
    ''' <returns>Difference of the two vectors</returns>
    Public Function subtract(ByVal vect As Vector3D) As Vector3D
        Dim Vdiff As New Vector3D
        Vdiff.x = Me.x - vect.x
        Vdiff.y = Me.y - vect.y
        Vdiff.z = Me.z - vect.z
        Return Vdiff
    End Function
    ''' <summary>
    ''' Divides Vector by a factor
    ''' </summary>
    ''' <param name="value">factor to divide by</param>
    ''' <returns>Divided vector</returns>
    Public Function divide(ByVal value As Double) As Vector3D
        Dim V_Divided As New Vector3D
        ' Plain Double division: a value of 0 gives Infinity or NaN components without an
        ' exception.
        V_Divided.x = Me.x / value
        V_Divided.y = Me.y / value
        V_Divided.z = Me.z / value
        Return V_Divided
    End Function

    ''' <summary>
    ''' Scalar product of two vectors.
    ''' </summary>
    ''' <returns>Value for the dot product of the two vectors, i.e. product of both the 
    ''' length of the two vectors times the cosine of the angle between the two vectors.</returns>
    Public Function dotProduct(ByVal vector2 As Vector3D) As Double
        ' Zero when the vectors are perpendicular; (1,2,3) and (4,5,6) give 32.
        Return ((Me.x * vector2.x) + (Me.y * vector2.y) + (Me.z * vector2.z))
    End Function

    ''' <summary>
    ''' Creates a new vector that is the result of a cross product of this vector and the given vector.
    ''' </summary>
    ''' <param name="vector">Other vector</param>
    ''' <returns>Vector that is the result of the cross product.</returns>
    ''' <remarks>This vector has to be in the coordinate system of the other vector.</remarks>
    Public Function crossProduct(ByVal vector As Vector3D) As Vector3D
        Dim product As New Vector3D
        ' Right-handed: (1,0,0) x (0,1,0) = (0,0,1); swapping the operands negates the result.
        product.x = Me.y * vector.z - Me.z * vector.y
        product.y = Me.z * vector.x - Me.x * vector.z
        product.z = Me.x * vector.y - Me.y * vector.x
        Return product
    End Function
    ''' <summary>
    ''' Check if two vactors have the same direction
    ''' </summary>
    ''' <param name="vector">vector in question</param>
    ''' <returns>True if the vectors are codirectional</returns>
    ''' <remarks>Both vectors are reduced to their unit vectors</remarks>

    Public Function IsCodirectionalTo(ByVal vector As Vector3D) As Boolean
        Dim V_this As Vector3D
        Dim V_other As Vector3D
        V_this = Me.unitVector
        V_other = vector.unitVector
        ' Unit vectors are compared within 1e-6 per component, as rounding differs in the last bit.
        ' (1,0,0) and (2,0,0) both reduce to (1,0,0) and match; (-1,0,0) does not. A zero vector
        ' matches only another zero vector, because unitVector returns it unchanged.
        If Math.Abs(V_this.x - V_other.x) < 0.000001 And Math.Abs(V_this.y - V_other.y) < 0.000001 And Math.Abs(V_this.z - V_other.z) < 0.000001 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Multiplies vector with a value
    ''' </summary>
    ''' <param name="value">Factor for the multiplication</param>
    ''' <returns>Vector that is value times as long as the original one.</returns>
    Public Function multiply(ByVal value As Double) As Vector3D
        Dim V_Multiplied As New Vector3D
        V_Multiplied.x = Me.x * value
        V_Multiplied.y = Me.y * value
        V_Multiplied.z = Me.z * value
        Return V_Multiplied
    End Function

    ''' <summary>
    ''' Unit vector of a vector
    ''' </summary>
    ''' <returns>unit vector of current instance</returns>
    Public Function unitVector() As Vector3D
        Dim V As New Vector3D
        V.x = Me.x
        V.y = Me.y
        V.z = Me.z
        ' A zero-length vector comes back as a zero copy instead of dividing 0 by 0, which would
        ' give NaN components. (3,4,0) has length 5 and becomes (0.6,0.8,0).
        If V.length = 0 Then
            Return V
        End If
        Return (V.divide(V.length))
    End Function


    ''' <summary>
    ''' Length of the vector.
    ''' </summary>
    ''' <value>double</value>
    Public ReadOnly Property length() As Double
        Get
            ' (3,4,0) has length 5.
            Return Math.Sqrt(Math.Pow(x, 2) + Math.Pow(y, 2) + Math.Pow(z, 2))
        End Get
    End Property

    ''' <summary>
    ''' Angle of the vector relative to the x-axis with the z-axis 
    ''' as rotational axis.
    ''' </summary>
    ''' <value>counterclockwise positive angle in rad from -pi to pi</value>
    Public ReadOnly Property angleXY() As Double
        Get
            ' Only x and y are used, z is ignored. (0,1,z) gives pi/2, (-1,0,z) gives pi, and the
            ' zero vector gives 0.
            Return Math.Atan2(Me.y, Me.x)
        End Get
    End Property
    ''' <summary>
    ''' Casting function
    ''' </summary>
    ''' <returns>Corresponding Point</returns>
    Public Function toPoint() As Point3d
        Return New Point3d(Me.x, Me.y, Me.z)
    End Function

    ''' <summary>
    ''' addition operator
    ''' </summary>
    Public Shared Operator +(ByVal v1 As Vector3D, ByVal v2 As Vector3D) As Vector3D
        Return New Vector3D(v1.x + v2.x, v1.y + v2.y, v1.z + v2.z)
    End Operator

    ''' <summary>
    ''' subtraction operator
    ''' </summary>
    Public Shared Operator -(ByVal v1 As Vector3D, ByVal v2 As Vector3D) As Vector3D
        Return New Vector3D(v1.x - v2.x, v1.y - v2.y, v1.z - v2.z)
    End Operator

    ''' <summary>
    ''' Scales the vector by a scalar value
    ''' </summary>
    Public Shared Operator *(ByVal v1 As Vector3D, ByVal scalar As Double) As Vector3D
        Return New Vector3D(v1.x * scalar, v1.y * scalar, v1.z * scalar)
    End Operator

    ''' <summary>
    ''' divides with scalar
    ''' </summary>
    Public Shared Operator /(ByVal v1 As Vector3D, ByVal scalar As Double) As Vector3D
        ' Unlike divide, a zero scalar throws here instead of yielding Infinity or NaN.
        If (scalar = 0) Then Throw New DivideByZeroException

        Return New Vector3D(v1.x / scalar, v1.y / scalar, v1.z / scalar)
    End Operator

End Class
End Namespace
