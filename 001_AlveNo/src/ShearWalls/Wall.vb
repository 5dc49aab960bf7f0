' Models one straight shear wall between a start and an end point, with a stiffness chosen by its
' type. It builds the 3x3 matrices that place that stiffness in a global system of x translation,
' y translation and rotation. kL holds stiffness only along the wall, mTRot turns global
' components into the wall's direction, and mTTrans carries a displacement of the global origin to
' the wall's midpoint. kG chains these matrices and ul applies them to a displacement. Length,
' angle, midpoint and every matrix are recomputed from the two points on each access, so moving a
' point changes all of them together.
Imports MathNet
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.LinearAlgebra
Imports System.Xml.Serialization

Namespace ShearWalls
Public Class Wall
    ''' <summary>
    ''' Expression stored by the constructors and whenever the type is set to
    ''' userdefinedFunctionOfLength; it refers to the variable length that stiffness supplies to the
    ''' evaluator.
    ''' </summary>
    Private Const DEFAULT_USERDEFINED_FUNCTION_OF_LENGTH As String = "{length}^1.5"
    Private _pStart As Point
    Private _pEnd As Point
    Private _caption As String
    Private _index As Int64
    Private _guid As Guid
    Private _type As WALLTYPE 'attribute of the wall
    Private _stiffnessValue As Double
    ''' <summary>
    ''' When True, stiffness returns _stiffnessValue whatever the type.
    ''' </summary>
    Private _StiffnessAbsolute As Boolean
    Private _userDefinedFunctionOfLength As String
    Private _connectors As List(Of Connector)
    Private _constructionType As Integer
    Private _Wx As Double
    Private _Wy As Double

    Public Enum WALLTYPE
        lightFrame = 0
        CLT = 1
        Concrete = 2
        userdefinedFunctionOfLength = 3
        userdefinedStiffness = 4
    End Enum
    ''' <summary>
    ''' False only for userdefinedStiffness, whose value is given per wall; the length-based types
    ''' and any unlisted value count as relative.
    ''' </summary>
    Public ReadOnly Property stiffnessRelative As Boolean
        Get
            Select Case type
                Case WALLTYPE.lightFrame
                    Return True
                Case WALLTYPE.CLT
                    Return True
                Case WALLTYPE.Concrete
                    Return True
                Case WALLTYPE.userdefinedFunctionOfLength
                    Return True
                Case WALLTYPE.userdefinedStiffness
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property
    <XmlElement("Startpoint")>
    Public Property pStart() As Point
        Get
            Return _pStart
        End Get
        Set(value As Point)
            _pStart = value
        End Set
    End Property

    <XmlElement("Endpoint")>
    Public Property pEnd() As Point
        Get
            Return _pEnd
        End Get
        Set(value As Point)
            _pEnd = value
        End Set
    End Property

    Public ReadOnly Property length() As Double
        Get
            ' Example: from (0,0) to (3,4) the length is 5.
            Return Math.Sqrt((_pEnd.x - pStart.x) ^ 2 + (_pEnd.y - pStart.y) ^ 2)
        End Get
    End Property

    ''' <summary>
    ''' Wall type, defining the stiffness function
    ''' </summary>
    Public Property type() As WALLTYPE
        Get
            Return _type
        End Get
        Set(myType As WALLTYPE)
            ' Choosing the user function type resets the expression to the default, so set the
            ' type first and the expression after; the expression's own setter switches the type
            ' without this reset.
            Select Case myType
                Case WALLTYPE.userdefinedFunctionOfLength
                    _userDefinedFunctionOfLength = DEFAULT_USERDEFINED_FUNCTION_OF_LENGTH
            End Select
            _type = myType
        End Set
    End Property

    Public Property userDefinedFunctionOfLength() As String
        Get
            ' Returns Nothing for any other type, even when an expression is stored.
            If _type = WALLTYPE.userdefinedFunctionOfLength Then
                Return _userDefinedFunctionOfLength
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
            _userDefinedFunctionOfLength = value
            _type = WALLTYPE.userdefinedFunctionOfLength
        End Set
    End Property

    ''' <summary>
    ''' Global stiffness matrix with respect to the global integer system (kG)
    ''' </summary>
    Public ReadOnly Property kG() As Matrix(Of Double)
        Get
            ' kG = transpose(TTrans) * transpose(TRot) * kL * TRot * TTrans. Example: a light
            ' frame wall from (0,3) to (2,3) has alpha 0, k = 2 and midpoint (1,3). Row 0 of
            ' TTrans is [1, 0, -3], which gives kG = [[2,0,-6],[0,0,0],[-6,0,18]]. The wall
            ' resists x movement and, through its offset of 3 from the origin, rotation.
            kG = mTRot.Transpose.Multiply(kL).Multiply(mTRot)
            kG = mTTrans.Transpose.Multiply(kG).Multiply(mTTrans)
            Return kG
        End Get
    End Property

    ''' <summary>
    ''' Wall displacement in local coordinate system (ul)
    ''' </summary>
    Public Function ul(ByVal UG As MathNet.Numerics.LinearAlgebra.Vector(Of Double)) As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
        ' UG must have three entries to match the 3x3 transformation matrices.
        ' Translate, then rotate, as calculateLoadCases does: ul = mTRot * mTTrans * UG.
        ul = mTTrans.Multiply(UG)
        ul = mTRot.Multiply(ul)
        kL.Multiply(ul)
        Return ul
    End Function

    ''' <summary>
    ''' Element stiffness matrix in local coordinate system (kL)
    ''' </summary>
    Public ReadOnly Property kL() As Matrix(Of Double)
        Get
            ' Only entry (0,0), the direction along the wall, is nonzero; the wall adds no
            ' stiffness across its axis or against rotation about its midpoint.
            kL = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(3, 3)
            kL.Item(0, 0) = Me.stiffness
            Return kL
        End Get
    End Property

    ''' <summary>
    ''' Transposition matrix from midpoint to global origin (mTTrans)
    ''' </summary>
    Public ReadOnly Property mTTrans() As Matrix(Of Double)
        Get
            ' Maps an origin displacement (ux, uy, theta) to the midpoint as (ux - theta*ym, uy +
            ' theta*xm, theta). Example: for midpoint (1,3), a rotation of 0.1 alone moves the
            ' midpoint by (-0.3, 0.1).
            mTTrans = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(3, 3)
            mTTrans.Item(0, 0) = 1
            mTTrans.Item(0, 2) = -Me.midpoint.y
            mTTrans.Item(1, 1) = 1
            mTTrans.Item(1, 2) = Me.midpoint.x
            mTTrans.Item(2, 2) = 1
            Return mTTrans
        End Get
    End Property

    ''' <summary>
    ''' Angle between wall and global x-axis in rad (alpha)
    ''' </summary>
    Public ReadOnly Property alpha() As Double
        Get
            ' Atan2 returns a value in (-pi, pi]; swapping start and end changes it by pi, and a
            ' zero-length wall gives 0.
            Return Math.Atan2(_pEnd.y - _pStart.y, _pEnd.x - _pStart.x)
        End Get
    End Property

    ''' <summary>
    ''' Angle between wall and global x-axis in degree(alpha)
    ''' </summary>
    Public ReadOnly Property alphaDeg() As Double
        Get
            ' Example: a wall from (0,0) to (1,1) gives 45.
            Return 180 / Math.PI * alpha
        End Get
    End Property

    Public ReadOnly Property midpoint() As Point
        Get
            Dim myMidpoint As New Point()
            ' A new Point is built on each call, so changing the returned value does not move the
            ' wall.
            myMidpoint.x = (_pEnd.x + _pStart.x) / 2
            myMidpoint.y = (_pEnd.y + _pStart.y) / 2
            Return myMidpoint
        End Get
    End Property

    ''' <summary>
    ''' Rotation matrix from global to local coordinate system (mTRot)
    ''' </summary>
    Public ReadOnly Property mTRot() As Matrix(Of Double)
        Get
            ' Rows are the wall's unit direction (cos, sin) and its normal (-sin, cos), so row 0
            ' times a global displacement gives the component along the wall; rotation passes
            ' through unchanged.
            mTRot = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.Dense(3, 3)
            mTRot.Item(0, 0) = Math.Cos(alpha)
            mTRot.Item(0, 1) = Math.Sin(alpha)
            mTRot.Item(1, 0) = -Math.Sin(alpha)
            mTRot.Item(1, 1) = Math.Cos(alpha)
            mTRot.Item(2, 2) = 1
            Return mTRot
        End Get
    End Property
    ''' <summary>
    ''' Display text for each type's stiffness rule; stiffness does not read it and computes its
    ''' values itself.
    ''' </summary>
    Public Shared ReadOnly Property FunctionOfLength(ByVal myType As Wall.WALLTYPE) As String
        Get
            Select Case myType
                Case WALLTYPE.lightFrame
                    Return "l"
                Case WALLTYPE.CLT
                    Return "l ^ 1.5"
                Case WALLTYPE.Concrete
                    Return "l ^ 3"
                Case WALLTYPE.userdefinedFunctionOfLength
                    Return "f(l)"
                Case WALLTYPE.userdefinedStiffness
                    Return "absoult je Wand"
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    Public Property stiffness() As Double
        Get
            ' The absolute flag overrides the type, so after any assignment to stiffness the
            ' length rules stop applying until stiffnessAbsolute is set back to False.
            If _StiffnessAbsolute Then
                Return _stiffnessValue
            Else
                ' Example: for length 4, lightFrame gives 4, CLT 8 and Concrete 64.
                Select Case _type
                    Case WALLTYPE.lightFrame
                        Return Me.length
                    Case WALLTYPE.CLT
                        Return Me.length ^ 1.5
                    Case WALLTYPE.Concrete
                        Return Me.length ^ 3
                    Case WALLTYPE.userdefinedFunctionOfLength

                        ' A new evaluator on each read binds length and evaluates the stored
                        ' expression, so a changed expression takes effect on the next read.
                        Dim evaluator As New wmEvaluate
                        evaluator.addvariable(variable:="length", value:=Me.length)
                        Return evaluator.evaluate(expression:=_userDefinedFunctionOfLength)
                    Case WALLTYPE.userdefinedStiffness
                        Return _stiffnessValue
                    Case Else
                        ' Nothing converts to 0 for a Double, so an unlisted type yields zero
                        ' stiffness.
                        Return Nothing
                End Select
            End If
        End Get
        Set(value As Double)
            _stiffnessValue = value
            _StiffnessAbsolute = True
        End Set
    End Property


    Public Property stiffnessAbsolute() As Boolean
        Get
            Return _StiffnessAbsolute
        End Get
        Set(value As Boolean)
            _StiffnessAbsolute = value
        End Set
    End Property

    ''' <summary>
    ''' Equals the length for every type, independent of stiffness and the absolute flag.
    ''' </summary>
    Public ReadOnly Property verticalStiffness() As Double
        Get
            Return Me.length
        End Get
    End Property

    Public Property Wx() As Double
        Get
            Return _Wx
        End Get
        Set(value As Double)
            _Wx = value
        End Set
    End Property

    Public Property Wy() As Double
        Get
            Return _Wy
        End Get
        Set(value As Double)
            _Wy = value
        End Set
    End Property
    Public Property connectors() As List(Of AlveNo.ShearWalls.Connector)
        Get
            Return _connectors
        End Get
        Set(value As List(Of AlveNo.ShearWalls.Connector))
            _connectors = value
        End Set
    End Property

    ''' <summary>
    ''' Creates a connector at posX and appends it to the existing list; the constructors do not
    ''' create that list, so connectors must be assigned one first.
    ''' </summary>
    Public Function addConnector(ByVal posX As Double) As Connector
        addConnector = New Connector(posX)
        _connectors.Add(addConnector)
    End Function

    Public Property caption() As String
        Get
            Return _caption
        End Get
        Set(value As String)
            _caption = value
        End Set
    End Property

    Public Property index() As Int64
        Get
            Return _index
        End Get
        Set(value As Int64)
            _index = value
        End Set
    End Property

    ''' <summary>
    ''' Created once in each constructor and has no setter, so every new Wall gets a fresh identity.
    ''' </summary>
    Public ReadOnly Property GUID() As Guid
        Get
            Return _guid
        End Get
    End Property

    ''' <summary>
    ''' Both constructors start a relative light frame wall with the default expression already
    ''' stored, ready for a later switch of type.
    ''' </summary>
    Public Sub New()
        _pStart = New Point()
        _pEnd = New Point()
        _type = WALLTYPE.lightFrame
        _StiffnessAbsolute = False
        _userDefinedFunctionOfLength = DEFAULT_USERDEFINED_FUNCTION_OF_LENGTH
        _guid = Guid.NewGuid
    End Sub

    Public Sub New(ByVal startX As Double, ByVal startY As Double, ByVal endX As Double, ByVal endY As Double)
        _pStart = New Point(startX, startY)
        _pEnd = New Point(endX, endY)
        _type = WALLTYPE.lightFrame
        _StiffnessAbsolute = False
        _userDefinedFunctionOfLength = DEFAULT_USERDEFINED_FUNCTION_OF_LENGTH
        _guid = Guid.NewGuid
    End Sub


End Class
End Namespace
