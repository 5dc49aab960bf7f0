' Describes an axis-aligned rectangle by two corner Points, which may lie in any order. The min
' and max properties sort the corners per axis, while Lx and Ly keep the sign of P2 minus P1. The
' coordinate properties read and write the fields of the stored corner objects, so changing one
' also changes the Point object held in P1 or P2.
Namespace ShearWalls
Public Class Rectangle
    Private _P1 As Point
    Private _P2 As Point
    ''' <summary>
    ''' Signed extent: P1=(5,0) and P2=(2,0) give Lx=-3, while xmax-xmin gives 3. Callers that add
    ''' Lx/2 to xmin get the midpoint only when P2 lies right of and above P1.
    ''' </summary>
    ReadOnly Property Lx() As Double
        Get
            Return _P2.x - _P1.x
        End Get
    End Property
    ReadOnly Property Ly() As Double
        Get
            Return _P2.y - _P1.y
        End Get
    End Property
    ReadOnly Property xmin() As Double
        Get
            ' When both x values are equal, either branch returns the same value, so the tie case
            ' needs no special handling.
            If _P1.x < _P2.x Then
                Return _P1.x
            Else
                Return _P2.x
            End If
        End Get
    End Property
    ReadOnly Property xmax() As Double
        Get
            If _P1.x > _P2.x Then
                Return _P1.x
            Else
                Return _P2.x
            End If
        End Get
    End Property
    ReadOnly Property ymin() As Double
        Get
            If _P1.y < _P2.y Then
                Return _P1.y
            Else
                Return _P2.y
            End If
        End Get
    End Property
    ReadOnly Property ymax() As Double
        Get
            If _P1.y > _P2.y Then
                Return _P1.y
            Else
                Return _P2.y
            End If
        End Get
    End Property
    Property x1() As Double
        Get
            Return _P1.x
        End Get
        Set(ByVal value As Double)
            _P1.x = value
        End Set
    End Property
    Property y1() As Double
        Get
            Return _P1.y
        End Get
        Set(ByVal value As Double)
            _P1.y = value
        End Set
    End Property
    Property x2() As Double
        Get
            Return _P2.x
        End Get
        Set(ByVal value As Double)
            _P2.x = value
        End Set
    End Property
    Property y2() As Double
        Get
            Return _P2.y
        End Get
        Set(ByVal value As Double)
            _P2.y = value
        End Set
    End Property
    ''' <summary>
    ''' Stores the given reference without copying it, so later x1/y1 writes change that same Point
    ''' object. A Nothing value makes the coordinate properties throw.
    ''' </summary>
    Property P1() As Point
        Get
            Return _P1
        End Get
        Set(ByVal value As Point)
            _P1 = value
        End Set
    End Property
    Property P2() As Point
        Get
            Return _P2
        End Get
        Set(ByVal value As Point)
            _P2 = value
        End Set
    End Property
    ''' <summary>
    ''' Both corners start at the origin, so a default rectangle has zero extents and its coordinate
    ''' properties never meet Nothing.
    ''' </summary>
    Sub New()
        _P1 = New Point
        _P2 = New Point
    End Sub
    Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        _P1 = New Point(x1, y1)
        _P2 = New Point(x2, y2)

    End Sub
End Class
End Namespace
