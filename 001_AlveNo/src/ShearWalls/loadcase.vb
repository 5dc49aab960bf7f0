' Describes one horizontal load case on a storey: forces Fx and Fy, a moment Mz, where they act,
' and a group that presets kmod, gammaQ, a caption and relative eccentricities. FG turns these
' values into a global load vector (force in x, force in y, moment about the origin). It gets the
' acting point from loadPositionEx for a chosen sign of eccentricity, then scales line and area
' loads by the bounding rectangle and an influence height. After a solve, the assembly stores
' displacements in UG and feeds per-wall results into addResult, keyed by wall Guid. addToReport
' then writes the load, its position, UG and the wall table into a WMReport, so it must run after
' those results exist. The description properties map the enums to the German display strings of
' their type converter, and the XmlElement orders fix the sequence in which XmlSerializer restores
' properties whose setters affect each other.
Imports AlveNo.WMDraw
Imports System.Xml.Serialization

Namespace ShearWalls
Public Class loadcase
    ''' <summary>
    ''' Marker meaning the area-load height comes from the storey heights passed to FG and
    ''' addToReport. Both methods also treat 0 the same way, so a case built by the parameterless
    ''' constructor behaves as automatic too.
    ''' </summary>
    Public Const LOAD_INFLUENCE_HEIGHT_AUTO = -1
    Private _Fx As Double
    Private _Fy As Double
    Private _Mz As Double
    Private _forceDefinition As forceDefinitions
    <ComponentModel.TypeConverter("AlveNo.TypeConverters.EnumDescriptionTypeConverter")>
    Enum forceDefinitions
        <ComponentModel.Description("Punktlast")>
        pointLoad
        <ComponentModel.Description("Linienlast")>
        lineLoad
        <ComponentModel.Description("Flächenlast")>
        areaLoad
    End Enum
    ''' <summary>
    ''' Created up front so that the x and y setters can write into it on a fresh or freshly
    ''' deserialized object.
    ''' </summary>
    Private _loadingPosition As New Point
    Private _loadingPostionType As loadingPostionTypes
    <ComponentModel.TypeConverter("AlveNo.TypeConverters.EnumDescriptionTypeConverter")>
    Enum loadingPostionTypes
        <ComponentModel.Description("Eigendefiniert")>
        Point
        <ComponentModel.Description("Mitte der Grundrissabmessungen")>
        GeometricCenter
        <ComponentModel.Description("Steifigkeitszentrum")>
        StiffnessCenter
    End Enum
    Private _hLoad As Double
    Private _loadEccentricityX As Double
    Private _loadEccentricityY As Double
    ''' <summary>
    ''' Three entries, read by addToReport as U_G,x, U_G,y and φ_z. Only assembly code can set it,
    ''' through the Friend setter.
    ''' </summary>
    Private _UG As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
    ''' <summary>
    ''' One entry per wall Guid, filled by addResult and read by addToReport and wallForces.
    ''' </summary>
    Private _wallResults As New Dictionary(Of Guid, WallResult)
    Private _loadCaseGroup As LoadCaseGroups
    <ComponentModel.TypeConverter("AlveNo.TypeConverters.EnumDescriptionTypeConverter")>
    Enum LoadCaseGroups
        <ComponentModel.Description("Wind")>
        Wind
        <ComponentModel.Description("Erdbeben")>
        Earthquake
        <ComponentModel.Description("Stabilisierungslasten")>
        Stabilising
        <ComponentModel.Description("Schrägstellung")>
        Tilting
        <ComponentModel.Description("Andere")>
        Other
        <ComponentModel.Description("Leer")>
        Empty
    End Enum
    Private _kmod As Double
    Private _gammaQ As Double
    Private _GroupCaption As String
    ''' <summary>
    ''' The group is set through its property, so the Wind presets apply: kmod 1.1, gammaQ 1.5, 10 %
    ''' eccentricity in both directions. The position defaults to the rectangle centre.
    ''' </summary>
    Public Sub New()
        loadCaseGroup = LoadCaseGroups.Wind
        loadingPositionType = loadingPostionTypes.GeometricCenter
        forceDefinition = forceDefinitions.pointLoad
    End Sub
    ''' <summary>
    ''' Me.New runs first, so the Wind presets and the GeometricCenter default are in place before
    ''' this constructor switches to a user point and marks the height as automatic.
    ''' </summary>
    Public Sub New(x As Double, y As Double, Fx As Double, Fy As Double, Mz As Double)
        Me.New()
        Me.Fx = Fx
        Me.Fy = Fy
        Me.Mz = Mz
        loadingPositionType = loadingPostionTypes.Point
        _loadingPosition = New Point
        _loadingPosition.x = x
        _loadingPosition.y = y
        loadInfluenceHeight = LOAD_INFLUENCE_HEIGHT_AUTO
    End Sub
    ''' <summary>
    ''' Writing a coordinate switches the position to a user-defined point. loadingPositionType has
    ''' a later order (3), so during deserialization the stored type is restored after x and y have
    ''' forced it to Point.
    ''' </summary>
    <XmlElement(Order:=0)>
    Property x() As Double
        Get
            Return _loadingPosition.x
        End Get
        Set(ByVal value As Double)
            loadingPositionType = loadingPostionTypes.Point
            _loadingPosition.x = value
        End Set
    End Property
    <XmlElement(Order:=1)>
    Property y() As Double
        Get
            Return _loadingPosition.y
        End Get
        Set(value As Double)
            loadingPositionType = loadingPostionTypes.Point
            _loadingPosition.y = value
        End Set
    End Property
    ''' <summary>
    ''' Replaces the Point object without changing loadingPositionType. A Nothing value makes x, y
    ''' and loadPositionEx throw.
    ''' </summary>
    <XmlElement(Order:=2)>
    Property loadingPosition() As Point
        Get
            Return _loadingPosition
        End Get
        Set(ByVal value As Point)
            _loadingPosition = value
        End Set
    End Property
    <XmlElement(Order:=3)>
    Property loadingPositionType() As loadingPostionTypes
        Get
            Return _loadingPostionType
        End Get
        Set(ByVal value As loadingPostionTypes)
            _loadingPostionType = value
        End Set
    End Property
    ''' <summary>
    ''' Not serialized, because loadingPositionType already is. Any failure of the enum's converter
    ''' during parsing is reported as InvalidEnumArgumentException, whatever the converter threw.
    ''' </summary>
    <XmlIgnore()>
    Property loadingPostionTypeDescription() As String
        Get
            Return System.ComponentModel.TypeDescriptor.GetConverter(_loadingPostionType) _
                .ConvertToString(_loadingPostionType)
        End Get
        Set(ByVal value As String)
            Try
                _loadingPostionType = System.ComponentModel.TypeDescriptor.GetConverter(_loadingPostionType) _
                    .ConvertFromString(value)
            Catch ex As System.Exception
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The display strings come in the order Enum.GetValues returns them, which matches the
    ''' ascending enum values 0 to 2, so an index into the array equals the enum value. The current
    ''' field is used only to obtain the enum's converter.
    ''' </summary>
    ReadOnly Property loadingPostionTypeDescriptionArray() As String()
        Get
            Dim values As String() = New String(System.Enum.GetValues(GetType(loadingPostionTypes)).Length - 1) {}
            Dim i As Integer = 0
            For Each value In System.Enum.GetValues(GetType(loadingPostionTypes))
                values(i) = System.ComponentModel.TypeDescriptor.GetConverter(_loadingPostionType).ConvertToString(value)
                i += 1
            Next
            Return values
        End Get
    End Property
    <XmlElement(Order:=4)>
    Property Fx() As Double
        Get
            Return _Fx
        End Get
        Set(ByVal value As Double)
            _Fx = value
        End Set
    End Property
    <XmlElement(Order:=5)>
    Property Fy() As Double
        Get
            Return _Fy
        End Get
        Set(ByVal value As Double)
            _Fy = value
        End Set
    End Property
    <XmlElement(Order:=6)>
    Property Mz() As Double
        Get
            Return _Mz
        End Get
        Set(ByVal value As Double)
            _Mz = value
        End Set
    End Property
    <XmlElement(Order:=7)>
    Property loadInfluenceHeight() As Double
        Get
            Return _hLoad
        End Get
        Set(ByVal value As Double)
            _hLoad = value
        End Set
    End Property
    <XmlElement(Order:=8)>
    Property forceDefinition() As forceDefinitions
        Get
            Return _forceDefinition
        End Get
        Set(ByVal value As forceDefinitions)
            _forceDefinition = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other description properties, this one is serialized. With order 9 it is read
    ''' after forceDefinition (order 8), so on load the display text sets _forceDefinition a second
    ''' time.
    ''' </summary>
    <XmlElement(Order:=9)>
    Property forceDefinitionDescription() As String
        Get
            Return System.ComponentModel.TypeDescriptor.GetConverter(_forceDefinition) _
                .ConvertToString(_forceDefinition)
        End Get
        Set(ByVal value As String)
            Try
                _forceDefinition = System.ComponentModel.TypeDescriptor.GetConverter(_forceDefinition) _
                    .ConvertFromString(value)
            Catch ex As System.Exception
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Same construction as loadingPostionTypeDescriptionArray: one converter string per
    ''' forceDefinitions value, in enum order.
    ''' </summary>
    ReadOnly Property forceDefinitionDescriptionArray() As String()
        Get
            Dim values As String() = New String(System.Enum.GetValues(GetType(forceDefinitions)).Length - 1) {}
            Dim i As Integer = 0
            For Each value In System.Enum.GetValues(GetType(forceDefinitions))
                values(i) = System.ComponentModel.TypeDescriptor.GetConverter(_forceDefinition).ConvertToString(value)
                i += 1
            Next
            Return values
        End Get
    End Property
    ''' <summary>
    ''' Percent of the bounding-rectangle extent. loadPositionEx divides it by 100, so the Wind
    ''' preset of 10 on Lx=12 shifts the load by 1.2 m.
    ''' </summary>
    <XmlElement(Order:=11)>
    Property relativeLoadEccentricityX() As Double
        Get
            Return _loadEccentricityX
        End Get
        Set(ByVal value As Double)
            _loadEccentricityX = value
        End Set
    End Property
    <XmlElement(Order:=12)>
    Property relativeLoadEccentricityY() As Double
        Get
            Return _loadEccentricityY
        End Get
        Set(ByVal value As Double)
            _loadEccentricityY = value
        End Set
    End Property
    ''' <summary>
    ''' Every group resets kmod, gammaQ and the caption. All groups except Other and Empty also
    ''' overwrite both eccentricities, so set eccentricities after the group. The XmlElement orders
    ''' make XmlSerializer write and read the group before the eccentricities, kmod and gammaQ.
    ''' </summary>
    <XmlElement(Order:=10)>
    Property loadCaseGroup() As LoadCaseGroups
        Get
            Return _loadCaseGroup
        End Get
        Set(ByVal value As LoadCaseGroups)
            _loadCaseGroup = value
            Select Case _loadCaseGroup
                Case LoadCaseGroups.Wind
                    _kmod = 1.1
                    _gammaQ = 1.5
                    _GroupCaption = "Wind"
                    relativeLoadEccentricityX = 10
                    relativeLoadEccentricityY = 10
                Case LoadCaseGroups.Earthquake
                    _kmod = 1.0
                    _gammaQ = 1.0
                    _GroupCaption = "Erdbeben"
                    relativeLoadEccentricityX = 5
                    relativeLoadEccentricityY = 5
                Case LoadCaseGroups.Stabilising
                    _kmod = 0.8
                    _gammaQ = 1.5
                    _GroupCaption = "Stabilisierungslasten"
                    relativeLoadEccentricityX = 0.0
                    relativeLoadEccentricityY = 0.0
                Case LoadCaseGroups.Tilting
                    _kmod = 0.8
                    _gammaQ = 1.5
                    _GroupCaption = "Schiefstellung"
                    relativeLoadEccentricityX = 0.0
                    relativeLoadEccentricityY = 0.0
                ' Reached for Other and for Empty, so Empty also gets the caption Andere and the
                ' same factors as Other.
                Case Else
                    _kmod = 0.8
                    _gammaQ = 1.5
                    _GroupCaption = "Andere"
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other two description setters, this one assigns through the loadCaseGroup
    ''' property, so choosing a group by its text applies that group's presets.
    ''' </summary>
    <XmlIgnore()>
    Property loadCaseGroupDescription() As String
        Get
            Return System.ComponentModel.TypeDescriptor.GetConverter(_loadCaseGroup) _
                .ConvertToString(_loadCaseGroup)
        End Get
        Set(value As String)
            Try
                loadCaseGroup = System.ComponentModel.TypeDescriptor.GetConverter(_loadCaseGroup) _
                    .ConvertFromString(value)
            Catch ex As System.Exception
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Display strings for all six groups, in enum order, so an index equals the enum value.
    ''' </summary>
    ReadOnly Property loadCaseGroupDescriptionArray() As String()
        Get
            Dim values As String() = New String(System.Enum.GetValues(GetType(LoadCaseGroups)).Length - 1) {}
            Dim i As Integer = 0
            For Each value In System.Enum.GetValues(GetType(LoadCaseGroups))
                values(i) = System.ComponentModel.TypeDescriptor.GetConverter(_loadCaseGroup).ConvertToString(value)
                i += 1
            Next
            Return values
        End Get
    End Property
    ''' <summary>
    ''' Setting kmod by hand to another value marks the case as Other. The field is written
    ''' directly, so gammaQ, the caption and the eccentricities stay as they are.
    ''' </summary>
    <XmlElement(Order:=13)>
    Property kmod() As Double
        Get
            Return _kmod
        End Get
        Set(value As Double)
            If value <> _kmod Then _loadCaseGroup = LoadCaseGroups.Other
            _kmod = value
        End Set
    End Property
    ''' <summary>
    ''' Same rule as kmod. For example, a Wind case whose gammaQ is set to 1.35 becomes Other while
    ''' kmod stays 1.1. Because order 14 is read after the group (order 10), a file holding Wind
    ''' with an edited gammaQ loads as Other.
    ''' </summary>
    <XmlElement(Order:=14)>
    Property gammaQ() As Double
        Get
            Return _gammaQ
        End Get
        Set(value As Double)
            If value <> _gammaQ Then _loadCaseGroup = LoadCaseGroups.Other
            _gammaQ = value
        End Set
    End Property
    ''' <summary>
    ''' Written only by the loadCaseGroup setter, which both constructors call, so it is set on any
    ''' constructed object.
    ''' </summary>
    ReadOnly Property GroupCaption() As String
        Get
            Return _GroupCaption
        End Get
    End Property
    ''' <summary>
    ''' Moment about the global origin from the stored point only, ignoring the position type and
    ''' the eccentricities. For example, Fx=10 at y=2 with Fy=0 and Mz=0 gives -20.
    ''' </summary>
    ReadOnly Property MzG() As Double
        Get
            Return Mz - Fx * y + Fy * x
        End Get
    End Property
    ''' <summary>
    ''' Acting point = base point + sign(factor) × eccentricity% / 100 × extent. The base point is
    ''' the stored point, the rectangle centre, or (cx, cy). Only the sign of a factor counts: -3
    ''' and -1 give the same shift, and 0 gives none. For example, with GeometricCenter, rectangle
    ''' (0,0)-(10,4), both eccentricities 10, factor_ex=1 and factor_ey=-1, the result is x=5+1=6
    ''' and y=2-0.4=1.6.
    ''' </summary>
    Default ReadOnly Property loadPositionEx(ByVal factor_ex As Integer, Optional ByVal factor_ey As Integer = 0,
                                     Optional ByVal boundingRectangle As Rectangle = Nothing, Optional ByVal cx As Double = 1,
                                     Optional ByVal cy As Double = 1) As WMDraw.Point
        Get
            Dim x_load As Double
            Dim y_load As Double
            ' The rectangle is read before the type is checked, so a non-Nothing boundingRectangle
            ' is required even for a user point.
            Dim Lx = boundingRectangle.Lx
            Dim Ly = boundingRectangle.Ly
            Dim xmin = boundingRectangle.xmin
            Dim ymin = boundingRectangle.ymin

            Select Case Me.loadingPositionType
                Case loadingPostionTypes.Point
                    x_load = Me.x + Math.Sign(factor_ex) * Me.relativeLoadEccentricityX / 100 * Lx
                    y_load = Me.y + Math.Sign(factor_ey) * Me.relativeLoadEccentricityY / 100 * Ly
                Case loadingPostionTypes.GeometricCenter
                    x_load = xmin + Lx / 2 + Math.Sign(factor_ex) * Me.relativeLoadEccentricityX / 100 * Lx
                    y_load = ymin + Ly / 2 + Math.Sign(factor_ey) * Me.relativeLoadEccentricityY / 100 * Ly
                Case loadingPostionTypes.StiffnessCenter
                    x_load = cx + Math.Sign(factor_ex) * Me.relativeLoadEccentricityX / 100 * Lx
                    y_load = cy + Math.Sign(factor_ey) * Me.relativeLoadEccentricityY / 100 * Ly
            End Select
            Return New WMDraw.Point(x_load, y_load)
        End Get
    End Property
    ''' <summary>
    ''' Returns the global load vector (force x, force y, moment about origin) for one eccentricity
    ''' sign pair. A missing rectangle yields a zero vector, so callers can query a case before any
    ''' geometry exists.
    ''' </summary>
    ReadOnly Property FG(Optional ByVal factor_ex As Integer = 0, Optional ByVal factor_ey As Integer = 0,
                         Optional ByVal boundingRectangle As Rectangle = Nothing, Optional ByVal cx As Double = 1,
                         Optional ByVal cy As Double = 1, Optional ByVal h As Double = 0, Optional ByVal hD As Double = 0,
                         Optional ByVal ha As Double = 0) As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
        Get
            Dim load_influence_height As Double
            Dim result As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
            If boundingRectangle Is Nothing Then
                result = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.Dense(3)
                result(0) = 0.0
                result(1) = 0.0
                result(2) = 0.0
                Return result
            End If

            Dim Lx = boundingRectangle.Lx
            Dim Ly = boundingRectangle.Ly

            ' These defaults are overwritten by each of the three forceDefinition cases, so the
            ' unshifted MzG never reaches the result for a valid enum value.
            result = MathNet.Numerics.LinearAlgebra.Vector(Of Double).Build.Dense(3)
            result(0) = Fx
            result(1) = Fy
            result(2) = MzG
            ' The moment uses this shifted point rather than the stored one, so eccentricity adds
            ' torsion. For example, Fy=5 at p.x=6 adds 30 to Mz.
            Dim p As WMDraw.Point = Me.loadPositionEx(factor_ex, factor_ey, boundingRectangle, cx, cy)
            Select Case Me.forceDefinition
                Case forceDefinitions.pointLoad
                    result(0) = Fx
                    result(1) = Fy
                    result(2) = Mz - Fx * p.y + Fy * p.x
                ' Line loads act per metre across the perpendicular extent: qx=2 over Ly=4 gives 8
                ' kN in x. The moment lever is again the shifted point p.
                Case forceDefinitions.lineLoad
                    result(0) = Fx * Ly
                    result(1) = Fy * Lx
                    result(2) = Mz - Fx * Ly * p.y + Fy * Lx * p.x
                Case forceDefinitions.areaLoad

                    ' The automatic height is computed from h, ha and hD on every call and not
                    ' written back, so a changed storey height is taken up.
                    ' E.g. h=3, ha=0.5, hD=0.2 gives 2.2.
                    If Me.loadInfluenceHeight = -1 Or Me.loadInfluenceHeight = 0 Then
                        load_influence_height = h / 2 + ha + hD
                        result(0) = Fx * Ly * load_influence_height
                        result(1) = Fy * Lx * load_influence_height
                        result(2) = Mz - Fx * Ly * load_influence_height * p.y + Fy * Lx * load_influence_height * p.x
                    Else
                        result(0) = Fx * Ly * Me.loadInfluenceHeight
                        result(1) = Fy * Lx * Me.loadInfluenceHeight
                        result(2) = Mz - Fx * Ly * Me.loadInfluenceHeight * p.y + Fy * Lx * Me.loadInfluenceHeight * p.x
                    End If

            End Select
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Not serialized; it holds solver output. addToReport indexes entries 0 to 2, so it must be
    ''' set before a report is written.
    ''' </summary>
    <XmlIgnore()>
    Property UG() As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
        Get
            Return _UG
        End Get
        Friend Set(ByVal value As MathNet.Numerics.LinearAlgebra.Vector(Of Double))
            _UG = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps an envelope per wall. The first call stores both vectors. Later calls replace ul only
    ''' when its first entry is larger in magnitude, and Fl likewise, independently, so the kept ul
    ''' and Fl can come from different calls. For example, a stored Fl(0)=-3 survives a new value of
    ''' 2 but is replaced by -4.
    ''' </summary>
    Public Sub addResult(ByVal guid As Guid, ByVal ul As MathNet.Numerics.LinearAlgebra.Vector(Of Double), ByVal Fl As MathNet.Numerics.LinearAlgebra.Vector(Of Double))
        Dim i As Integer
        If _wallResults.ContainsKey(guid) Then
            For i = 0 To 2
                If Math.Abs(_wallResults(guid).ul(0)) < Math.Abs(ul(0)) Then
                    _wallResults(guid).ul = ul
                End If
                If Math.Abs(_wallResults(guid).Fl(0)) < Math.Abs(Fl(0)) Then
                    _wallResults(guid).Fl = Fl
                End If
            Next
        Else
            Dim wallResult As New WallResult
            wallResult.ul = ul
            wallResult.Fl = Fl
            _wallResults.Add(guid, wallResult)
        End If

    End Sub
    ''' <summary>
    ''' boundingRectangle is read on entry, so it must be passed despite being optional. Every wall
    ''' in _walls also needs an entry in _wallResults, otherwise the dictionary lookup in the wall
    ''' table throws.
    ''' </summary>
    Friend Sub addToReport(rep As WMReport, ByVal lcName As String, ByVal _walls As List(Of Wall),
                           Optional ByVal boundingRectangle As Rectangle = Nothing,
                           Optional ByVal cx As Double = 0, Optional ByVal cy As Double = 0,
                           Optional ByVal h As Double = 0, Optional ByVal hD As Double = 0, Optional ByVal ha As Double = 0)
        Dim load_influence_height As Double = 0
        Dim Lx = boundingRectangle.Lx
        Dim Ly = boundingRectangle.Ly
        rep.addHeading(2, "Lastfall " & lcName)
        rep.addHeading(3, "Belastung")
        ' The group appears by its enum name through ToString, not by its German description,
        ' while the force type uses its description.
        rep.addParagraph(String.Format("Lastgruppe: {0}, {1}", loadCaseGroup.ToString, forceDefinitionDescription))
        Select Case forceDefinition
            Case forceDefinitions.pointLoad
                rep.addParagraph(String.Format("F<sub>x</sub>={0:f2} kN, " &
                                               "F<sub>y</sub>={1:f2} kN, " &
                                               "M<sub>z</sub>={2:f2} kNm", Fx, Fy, Mz))
            ' Fx and Fy are printed as kN/m, and the totals use the same products as the lineLoad
            ' case of FG, so the report matches the applied loads.
            Case forceDefinitions.lineLoad
                rep.addParagraph(String.Format("q<sub>x</sub>={0:f2} kN/m, " &
                                               "q<sub>y</sub>={1:f2} kN/m", Fx, Fy))
                rep.addParagraph(String.Format("Lasteinflussbreiten: l<sub>x</sub>={0:f2} m, " &
                                               "l<sub>y</sub>={1:f2} m", Lx, Ly))
                rep.addParagraph(String.Format("Kräfte: Q<sub>x,k</sub>={0:f2} kN, " &
                                               "Q<sub>y,k</sub>={1:f2} kN", Fx * Ly, Fy * Lx))
            Case forceDefinitions.areaLoad
                ' Same automatic rule as in FG; the marker in loadInfluenceHeight stays.
                If Me.loadInfluenceHeight = -1 Or Me.loadInfluenceHeight = 0 Then
                    load_influence_height = h / 2 + ha + hD
                Else
                    load_influence_height = Me.loadInfluenceHeight
                End If
                rep.addParagraph(String.Format("q<sub>x</sub>={0:f2} kN/m², " &
                                               "q<sub>y</sub>={1:f2} kN/m²", Fx, Fy))
                rep.addParagraph(String.Format("Lasteinflusshöhe: h<sub>load</sub>={0:f2} m", load_influence_height))
                rep.addParagraph(String.Format("Lasteinflussbreiten: l<sub>x</sub>={0:f2} m, " &
                                               "l<sub>y</sub>={1:f2} m", Lx, Ly))
                rep.addParagraph(String.Format("Kräfte: Q<sub>x,k</sub>={0:f2} kN, " &
                                               "Q<sub>y,k</sub>={1:f2} kN", Fx * Ly * load_influence_height,
                                                   Fy * Lx * load_influence_height))
        End Select

        ' The position is printed without eccentricity (factors 0). The two shifted points with
        ' factors -1 and +1 give the spread.
        rep.addHeading(3, "Position")
        Dim positionCaption = ""
        Select Case Me.loadingPositionType
            Case loadingPostionTypes.GeometricCenter
                positionCaption = "Mittelpunkt des umschriebenen Rechtecks"
            Case loadingPostionTypes.StiffnessCenter
                positionCaption = "Steifigkeitszentrum"
            Case Else
                positionCaption = "Definierter Punkt"
        End Select
        Dim p As WMDraw.Point
        Dim pLeft, pRight As WMDraw.Point
        p = Me.loadPositionEx(0, 0, boundingRectangle, cx, cy)
        pLeft = Me.loadPositionEx(-1, -1, boundingRectangle, cx, cy)
        pRight = Me.loadPositionEx(1, 1, boundingRectangle, cx, cy)

        rep.addParagraph(String.Format("{0}: x={1:f3} m, " &
                                       "y={2:f3} m", positionCaption, p.x, p.y))
        Dim s$
        ' The eccentricity line appears only when at least one eccentricity is nonzero. Δ is the
        ' distance between the two shifted points, twice the shift: e=10 on Lx=10 gives Δx=2.000
        ' m.
        If Me.relativeLoadEccentricityX <> 0 Or Me.relativeLoadEccentricityY <> 0 Then
            s = String.Format("Exzentrizität: e<sub>x</sub>={0:f3} %, " &
                                                   "e<sub>y</sub>={1:f3} %",
                                                   Me.relativeLoadEccentricityX,
                                                   Me.relativeLoadEccentricityY)
            ' With zero extent along both axes, both shifted points coincide and the Δ part is
            ' left out.
            If pLeft.x <> pRight.x Or pLeft.y <> pRight.y Then
                s &= String.Format("; \Delta;<sub>x</sub>={0:f3} m, " &
                                   "\Delta;<sub>y</sub>={1:f3} m",
                                   Math.Abs(pRight.x - pLeft.x),
                                   Math.Abs(pRight.y - pLeft.y))
            End If
            rep.addParagraph(s)
        End If
        ' The displacement table has three rows, each in its own TableRowGroup. The tags in the
        ' label text are turned into formatted runs by WMReport.paragraphFromTags.
        Dim xTable As New System.Windows.Documents.Table
        Dim tr As New System.Windows.Documents.TableRow()
        Dim trg As System.Windows.Documents.TableRowGroup
        tr.Cells.Add(New System.Windows.Documents.TableCell(WMReport.paragraphFromTags("U<sub>G,x</sub>",
                        System.Windows.TextAlignment.Left)))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run(String.Format("{0:f3}", _UG(0))))))
        trg = New System.Windows.Documents.TableRowGroup()
        trg.Rows.Add(tr)
        xTable.RowGroups.Add(trg)
        tr = New System.Windows.Documents.TableRow()
        tr.Cells.Add(New System.Windows.Documents.TableCell(WMReport.paragraphFromTags("U<sub>G,y</sub>",
                        System.Windows.TextAlignment.Left)))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run(String.Format("{0:f3}", _UG(1))))))
        trg = New System.Windows.Documents.TableRowGroup()
        trg.Rows.Add(tr)
        xTable.RowGroups.Add(trg)
        tr = New System.Windows.Documents.TableRow()
        tr.Cells.Add(New System.Windows.Documents.TableCell(WMReport.paragraphFromTags("\phi;<sub>z</sub>",
                        System.Windows.TextAlignment.Left)))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run(String.Format("{0:f3}", _UG(2))))))
        trg = New System.Windows.Documents.TableRowGroup()
        trg.Rows.Add(tr)
        xTable.RowGroups.Add(trg)
        rep.wpfDoc.Blocks.Add(xTable)

        ' The wall table has a header row, then one row per wall in list order. The running number
        ' starts at 1 and appears beside wall.index.
        xTable = New System.Windows.Documents.Table

        tr = New System.Windows.Documents.TableRow()
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run("#"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run("i"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run("l"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run("u"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run("F"))))
        tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run("F/l"))))
        trg = New System.Windows.Documents.TableRowGroup()
        trg.Rows.Add(tr)
        xTable.RowGroups.Add(trg)
        Dim lfdNr As Integer
        For Each wall In _walls
            lfdNr += 1
            tr = New System.Windows.Documents.TableRow()
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run(lfdNr))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run(wall.index))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                            New System.Windows.Documents.Run(String.Format("{0:f3}", WMHelper.SetSigFigs(wall.length, 4))))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                    New System.Windows.Documents.Run(String.Format("{0:f3}", _wallResults(wall.GUID).ux)))))
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                    New System.Windows.Documents.Run(String.Format("{0:f3}", _wallResults(wall.GUID).Fx)))))
            ' The last column divides by wall.length in Double arithmetic, so a zero length yields
            ' infinity or NaN rather than an exception. For example, 12 over 3 prints 4.000.
            tr.Cells.Add(New System.Windows.Documents.TableCell(New System.Windows.Documents.Paragraph(
                    New System.Windows.Documents.Run(String.Format("{0:f3}", WMHelper.SetSigFigs(_wallResults(wall.GUID).Fx / wall.length, 4))))))
            trg = New System.Windows.Documents.TableRowGroup()
            trg.Rows.Add(tr)
            xTable.RowGroups.Add(trg)
        Next
        rep.wpfDoc.Blocks.Add(xTable)
    End Sub
    ''' <summary>
    ''' Returns the live dictionary, so changes by a caller affect later reports and wallForces.
    ''' </summary>
    <XmlIgnore()>
    ReadOnly Property wallResults() As Dictionary(Of Guid, WallResult)
        Get
            Return _wallResults
        End Get
    End Property
    ''' <summary>
    ''' Builds a new dictionary on each call, with the same Guid keys and each result's Fx. Editing
    ''' it leaves wallResults unchanged.
    ''' </summary>
    <XmlIgnore()>
    ReadOnly Property wallForces() As Dictionary(Of Guid, Double)
        Get
            Dim tmpDict As New Dictionary(Of Guid, Double)
            For Each kvp In wallResults
                tmpDict.Add(kvp.Key, kvp.Value.Fx)
            Next
            Return tmpDict
        End Get
    End Property
End Class
End Namespace
