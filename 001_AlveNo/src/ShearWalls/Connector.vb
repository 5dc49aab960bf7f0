' Holds the data for one connector in a shear wall: its x position, name fields, a minimum x
' distance, the sizes lx, ly and lz, and two 3x2 tables of values (F_Rk and KSer) for the x, y and
' z directions. Each table cell is also exposed as its own scalar property. Only those scalar
' properties are serialized: the two array properties are XmlIgnore, so XmlSerializer writes and
' rebuilds the tables one cell at a time. The constructors chain, so every instance starts with
' zeroed tables before any values are set.
Option Explicit On
Option Strict On
Imports System.Xml.Serialization

Namespace ShearWalls

Public Class Connector
    ''' <summary>
    ''' Anzahl an Belastungsrichtungen: xt0, xc0; yt0, yc0, zt0, zc0
    ''' </summary>
    Dim _F_Rk(2, 1) As Double
    ''' <summary>
    ''' _KSer uses the same layout as _F_Rk: row 0, 1 or 2 picks x, y or z, column 0 holds the "t"
    ''' value and column 1 the "c" value, so Kser_ytk is _KSer(1, 0).
    ''' </summary>
    Dim _KSer(2, 1) As Double
    Dim _posx As Double = 0
    Dim _producer As String = "unknown"
    Dim _caption As String = "unknown"
    Dim _ax_min As Double = 0
    Dim _lx As Double = 0
    Dim _ly As Double = 0
    Dim _lz As Double = 0
    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create an instance before it assigns
    ''' the elements through the setters; the loop sets all twelve table entries to 0.
    ''' </summary>
    Public Sub New()
        'Array mit 0 füllen
        For i As Integer = 0 To 2
            For j As Integer = 0 To 1
                _F_Rk(i, j) = 0
                _KSer(i, j) = 0
            Next
        Next
    End Sub
    Public Sub New(ByVal x As Double)
        Me.New()
        Me.x = x
    End Sub
    ''' <summary>
    ''' Chains through New(x), and so through New(), so the tables are zeroed first; the six values
    ''' then go into _F_Rk through the scalar setters, while _KSer stays at 0.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal Fxtk As Double, ByVal Fxck As Double, ByVal Fytk As Double, ByVal Fyck As Double, _
                   ByVal Fztk As Double, ByVal Fzck As Double)
        Me.New(x)
        Me.F_xtk = Fxtk
        Me.F_xck = Fxck
        Me.F_ytk = Fytk
        Me.F_yck = Fyck
        Me.F_ztk = Fztk
        Me.F_zck = Fzck
    End Sub
    <XmlElement(ElementName:="Position_X")>
    Public Property x As Double
        Get
            Return _posx
        End Get
        Set(value As Double)
            _posx = value
        End Set
    End Property
    <XmlElement(ElementName:="Producer")>
    Public Property producer As String
        Get
            Return Me._producer
        End Get
        Set(value As String)
            Me._producer = value
        End Set
    End Property
    <XmlElement(ElementName:="Caption")>
    Public Property caption As String
        Get
            Return Me._caption
        End Get
        Set(value As String)
            Me._caption = value
        End Set
    End Property
    <XmlElement(ElementName:="MinDistanceX")>
    Public Property ax_min As Double
        Get
            Return Me._ax_min
        End Get
        Set(value As Double)
            Me._ax_min = value
        End Set
    End Property
    ''' <summary>
    ''' lx, ly and lz have no XmlElement attribute, so XmlSerializer writes them under their
    ''' property names.
    ''' </summary>
    Public Property lx As Double
        Get
            Return Me._lx
        End Get
        Set(value As Double)
            Me._lx = value
        End Set
    End Property
    Public Property ly As Double
        Get
            Return Me._ly
        End Get
        Set(value As Double)
            Me._ly = value
        End Set
    End Property
    Public Property lz As Double
        Get
            Return Me._lz
        End Get
        Set(value As Double)
            Me._lz = value
        End Set
    End Property
    ''' <summary>
    ''' Each scalar F_ and Kser_ property reads and writes one fixed array cell. This is how the
    ''' tables reach XML, because the array properties themselves are ignored by the serializer.
    ''' </summary>
    <XmlElement(ElementName:="F_Rxtk")>
    Public Property F_xtk As Double
        Get
            Return Me._F_Rk(0, 0)
        End Get
        Set(value As Double)
            Me._F_Rk(0, 0) = value
        End Set
    End Property
    <XmlElement(ElementName:="F_Rxck")>
    Public Property F_xck As Double
        Get
            Return Me._F_Rk(0, 1)
        End Get
        Set(value As Double)
            Me._F_Rk(0, 1) = value
        End Set
    End Property
    <XmlElement(ElementName:="F_Rytk")>
    Public Property F_ytk As Double
        Get
            Return Me._F_Rk(1, 0)
        End Get
        Set(value As Double)
            Me._F_Rk(1, 0) = value
        End Set
    End Property
    <XmlElement(ElementName:="F_Ryck")>
    Public Property F_yck As Double
        Get
            Return Me._F_Rk(1, 1)
        End Get
        Set(value As Double)
            Me._F_Rk(1, 1) = value
        End Set
    End Property
    <XmlElement(ElementName:="F_Rztk")>
    Public Property F_ztk As Double
        Get
            Return Me._F_Rk(2, 0)
        End Get
        Set(value As Double)
            Me._F_Rk(2, 0) = value
        End Set
    End Property
    <XmlElement(ElementName:="F_Rzck")>
    Public Property F_zck As Double
        Get
            Return Me._F_Rk(2, 1)
        End Get
        Set(value As Double)
            Me._F_Rk(2, 1) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns and stores the array reference itself, so writes into the returned array show up in
    ''' F_xtk to F_zck. Unlike KSer, the setter stores any array without checking its shape.
    ''' </summary>
    <XmlIgnore()>
    Public Property F_RK As Double(,)
        Get
            Return Me._F_Rk
        End Get
        Set(value As Double(,))
            Me._F_Rk = value
        End Set
    End Property
    <XmlElement(ElementName:="Kser_Rxtk")>
    Public Property Kser_xtk As Double
        Get
            Return Me._KSer(0, 0)
        End Get
        Set(value As Double)
            Me._KSer(0, 0) = value
        End Set
    End Property
    <XmlElement(ElementName:="Kser_xck")>
    Public Property Kser_xck As Double
        Get
            Return Me._KSer(0, 1)
        End Get
        Set(value As Double)
            Me._KSer(0, 1) = value
        End Set
    End Property
    <XmlElement(ElementName:="Kser_ytk")>
    Public Property Kser_ytk As Double
        Get
            Return Me._KSer(1, 0)
        End Get
        Set(value As Double)
            Me._KSer(1, 0) = value
        End Set
    End Property
    <XmlElement(ElementName:="Kser_yck")>
    Public Property Kser_yck As Double
        Get
            Return Me._KSer(1, 1)
        End Get
        Set(value As Double)
            Me._KSer(1, 1) = value
        End Set
    End Property
    <XmlElement(ElementName:="Kser_ztk")>
    Public Property Kser_ztk As Double
        Get
            Return Me._KSer(2, 0)
        End Get
        Set(value As Double)
            Me._KSer(2, 0) = value
        End Set
    End Property
    <XmlElement(ElementName:="Kser_zck")>
    Public Property Kser_zck As Double
        Get
            Return Me._KSer(2, 1)
        End Get
        Set(value As Double)
            Me._KSer(2, 1) = value
        End Set
    End Property
    <XmlIgnore()>
    Public Property KSer As Double(,)
        Get
            Return Me._KSer
        End Get
        Set(value As Double(,))
            ' Only a 3x2 array, with upper bounds 2 and 1, is accepted. A Double(3, 1), for
            ' example, fails the first test, so the assignment is skipped without error and the
            ' previous _KSer stays in place. And evaluates both UBound calls.
            If UBound(value, 1) = 2 And UBound(value, 2) = 1 Then
                Me._KSer = value
            End If
        End Set
    End Property
End Class
End Namespace
