Imports System.ComponentModel
Imports MathNet
Imports MathNet.Numerics.LinearAlgebra
Imports AlveNo.ShearWalls
Imports Docs = System.Windows.Documents
Imports Media = System.Windows.Media

Namespace ShearWalls
Public Class Storey

    ''' <summary>
    ''' Upper bound for the absolute determinant of K at or below which calculate treats the storey
    ''' as kinematic and throws KinematicStructure: a determinant of 0.008 counts as kinematic, 0.02
    ''' does not. It is compared with the raw determinant, so the result depends on the units of the
    ''' wall stiffnesses.
    ''' </summary>
    Private Const DETERMINANT_TOLERANCE As Double = 0.01
    Private Const MINIMAL_STIFFNESS_DISPLACEMENT As Double = 100
    Private Const MINIMAL_STIFFNESS_ROTATION As Double = 50
    ''' <summary>
    ''' Share of the larger bounding-rectangle side used as a lever arm to turn the torsional
    ''' stiffness into a force-like value. With maxL = 10 m the rotational stiffness is divided by
    ''' 10 · 0.5 = 5 before calculate compares it with the two translational stiffnesses, and report
    ''' prints the same factor in its ratio line.
    ''' </summary>
    Private Const MAXL_FACTOR As Double = 0.5

    ''' <summary>
    ''' Backing field of GeometrySource; report prints its file and directory parts when it is not
    ''' empty.
    ''' </summary>
    Dim p_geometrySource As String
    Dim p_geometryEdited As Boolean

    ''' <summary>
    ''' Selects the introductory text of report. The values 1, 2 and 4 are distinct bits, and both
    ''' means the rigid analysis plus a comparison by load influence.
    ''' </summary>
    Public Enum diaphragmTypes As Byte
        rigid = 1   'Scheibe hat unendliche Steifigkeit in der Ebene
        soft = 2    'Scheibe hat keine Steifigkeit in der Ebene
        both = 4    'System wird zusätzlich mit schubweich untersucht
    End Enum

    ''' <summary>
    ''' Chooses the result layer that drawLoadCaseResults adds over the walls and loads: displaced
    ''' wall lines for displacements and eigenmode, force arrows at wall midpoints for forces, and a
    ''' colour-coded force-per-metre view with a legend for forcesExtended1.
    ''' </summary>
    Public Enum LoadCaseResultTypes As Integer
        displacements = 0
        eigenmode = 1
        forces = 2
        forcesExtended1 = 3
    End Enum

    ''' <summary>
    ''' Raised by calculate when the absolute determinant of K is at or below DETERMINANT_TOLERANCE.
    ''' HResult 1001 lets callers tell it apart from other failures, and the message carries the
    ''' determinant rounded to five significant figures.
    ''' </summary>
    Public Class KinematicStructure
        Inherits Exception

        Public Sub New(_determinant As Double)
            MyBase.New(String.Format("Das System ist kinematisch verschieblich.{0}Beim Lösen der Steifigkeitsmatrix ist die Determinante nahe 0:{0}d={1}", Environment.NewLine, WMHelper.SetSigFigs(_determinant, 5)))
            HResult = 1001
        End Sub

    End Class

    ''' <summary>
    ''' Raised by calculateLoadCases when the load case dictionary is empty; HResult 1002 identifies
    ''' it.
    ''' </summary>
    Public Class NoLoadCaseDefined
        Inherits Exception

        Public Sub New()
            MyBase.New(String.Format("Im System wurden keine Lastfälle definiert."))
            HResult = 1002
        End Sub

    End Class

    ''' <summary>
    ''' Puts the storey in an unsolved state: no walls, one placeholder load case, the kinematic
    ''' flag set and default elevation heights.
    ''' </summary>
    Public Sub New()
        ' Any exception during setup is shown in a message box and swallowed, so the constructor
        ' does not throw, but fields after the failing step keep their defaults.
        Try
            'Atributes
            _walls.Clear()
            _loadcases.Clear()
            ' The storey starts with one placeholder load case keyed "-" in the Empty group, so
            ' loadcases is not empty and calculateLoadCases does not throw NoLoadCaseDefined on a
            ' fresh object.
            Dim newLoadCase = New loadcase With {.loadCaseGroup = loadcase.LoadCaseGroups.Empty}
            _loadcases = New WMDictionary(Of String, loadcase)
            _loadcases.Add("-", newLoadCase)
            ' _changed is set so that the first read of center runs calculate; _isKinematic stays
            ' True until a calculate succeeds.
            _changed = True
            _LoadCasesCalculated = False
            _center = New Point(0, 0)
            _isKinematic = True
            GeometrySource = ""

            'heights above structure
            _h = 2.85
            _hD = 0.25
            _hA = 4.5
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the path as text; report splits it into file name and directory for one
    ''' sentence.
    ''' </summary>
    Public Property GeometrySource As String
        Get
            Return p_geometrySource
        End Get
        Set(value As String)
            p_geometrySource = value
        End Set
    End Property

    '''<summary>
    '''Height of the wall
    '''</summary>
    Public Property h As Double
        Get
            Return _h
        End Get
        Set(value As Double)
            _h = value
            ' The heights enter the load vectors, so the load cases are calculated again.
            _LoadCasesCalculated = False
        End Set
    End Property

    '''<summary>
    '''Height of the superstructure above the slab
    '''</summary>
    Public Property hA As Double
        Get
            Return _hA
        End Get
        Set(value As Double)
            _hA = value
            ' The heights enter the load vectors, so the load cases are calculated again.
            _LoadCasesCalculated = False
        End Set
    End Property

    '''<summary>
    '''Height of the slab construction
    '''</summary>
    Public Property hD As Double
        Get
            Return _hD
        End Get
        Set(value As Double)
            _hD = value
            ' The heights enter the load vectors, so the load cases are calculated again.
            _LoadCasesCalculated = False
        End Set
    End Property

    Dim _h As Double
    Dim _hD As Double
    Dim _hA As Double

    ''' <summary>
    ''' True only when the walls lie on one orthogonal grid and the principal axes coincide with x
    ''' and y. Both flags come from the last run of calculate and are not refreshed by reading these
    ''' properties.
    ''' </summary>
    Public ReadOnly Property isOrthogonal
        Get
            Return _isWallSystemOrthogonal And _isMainAxesXY
        End Get
    End Property

    Public ReadOnly Property isWallSystemOrthogonal
        Get
            Return _isWallSystemOrthogonal
        End Get
    End Property

    Public ReadOnly Property isMainAxesXY
        Get
            Return _isMainAxesXY
        End Get
    End Property

    ''' <summary>
    ''' Get or Set the wall type. if walls in the sotrey have different types, lightFrame is returned
    ''' </summary>
    Public Property WallsType As Wall.WALLTYPE
        Get
            'returns the first type or lightFrame if types differ
            Dim firstRun As Boolean = True
            ' Walks the walls once: the first wall fixes the reference type and each later wall
            ' must match it. Example: types A, A, B give lightFrame, a single wall gives its own
            ' type, and an empty storey also gives lightFrame because allTypesEqual is never set
            ' to True.
            Dim allTypesEqual As Boolean = False
            Dim firstType As Wall.WALLTYPE
            For Each w As Wall In walls
                If firstRun Then
                    firstType = w.type
                    allTypesEqual = True
                    firstRun = False
                Else
                    allTypesEqual = allTypesEqual And firstType = w.type
                End If
            Next
            If allTypesEqual Then
                Return firstType
            Else
                Return Wall.WALLTYPE.lightFrame
            End If
        End Get
        Set(value As Wall.WALLTYPE)
            ' Only walls whose type differs are changed, and _changed is set only then, so
            ' assigning the current type does not force a new stiffness solution.
            For Each w As Wall In walls
                If w.type <> value Then
                    w.type = value
                    _changed = True
                End If
            Next
        End Set
    End Property

    Public ReadOnly Property isKinematic
        Get
            Return _isKinematic
        End Get
    End Property
    ''' <summary>
    ''' Shifts every wall so the smallest x and y of the bounding rectangle become zero. Both minima
    ''' are read before the loop, so moving walls does not change the offset partway through.
    ''' Example: minima (−2, 3) move a wall from (−2, 3)–(4, 5) to (0, 0)–(6, 2). _changed is set
    ''' because K and the centre depend on the coordinates.
    ''' </summary>
    Public Sub translateToOrigin()
        Dim xMin As Double = boundingRectangle.xmin
        Dim yMin As Double = boundingRectangle.ymin

        For Each w As Wall In _walls
            w.pStart.x -= xMin
            w.pStart.y -= yMin
            w.pEnd.x -= xMin
            w.pEnd.y -= yMin
            _changed = True
        Next
    End Sub

    ''' <summary>
    ''' Determinant of K from the last calculate. It is stored before the kinematic check, so a
    ''' kinematic storey still reports it.
    ''' </summary>
    Public ReadOnly Property determinant As Double
        Get
            Return _determinant
        End Get
    End Property

    ''' <summary>
    ''' Rank of K, taken from the eigen decomposition in calculate.
    ''' </summary>
    Public ReadOnly Property rank As Long
        Get
            Return _rank
        End Get
    End Property

    ''' <summary>
    ''' Three values from calculate: the stiffness along principal axis I, along axis II and against
    ''' rotation, all at the stiffness centre. The getter returns the stored array itself, so
    ''' writing into it changes the storey's values.
    ''' </summary>
    Public ReadOnly Property CentralStiffness As Double()
        Get
            Return _CentralStiffness
        End Get
    End Property

    ''' <summary>
    ''' The same three values divided by the smallest of them, after the rotational one has been
    ''' divided by maxL · MAXL_FACTOR, so the smallest entry is 1.
    ''' </summary>
    Public ReadOnly Property CentralRelativeStiffness As Double()
        Get
            Return _CentralRelativeStiffness
        End Get
    End Property

    ''' <summary>
    ''' Smallest and largest of the two translational central stiffnesses and the rotational one
    ''' scaled by maxL · MAXL_FACTOR; maxStiffness below is the counterpart.
    ''' </summary>
    Public ReadOnly Property minStiffness As Double
        Get
            Return _minStiffness
        End Get
    End Property

    Public ReadOnly Property maxStiffness As Double
        Get
            Return _maxStiffness
        End Get
    End Property

    ''' <summary>
    ''' Larger side of the bounding rectangle at the last calculate.
    ''' </summary>
    Public ReadOnly Property maxL As Double
        Get
            Return _maxL
        End Get
    End Property

    ''' <summary>
    ''' Whether the wall type that calculate found most often defines its stiffness relative to wall
    ''' length; if so, report prints the units "-" and "-m" instead of kN and kNm.
    ''' </summary>
    Public ReadOnly Property areStiffnessesRelative As Boolean
        Get
            Return _areStiffnessesRelative
        End Get
    End Property

    ''' <summary>
    ''' Dirty flag for the stiffness solution. Wall edits set it, calculate clears it only after K
    ''' has been inverted, and center, calculateLoadCases and resultData_General recompute while it
    ''' is set.
    ''' </summary>
    Dim _changed As Boolean
    Dim _areStiffnessesRelative As Boolean
    ''' <summary>
    ''' The wall type that occurred most often at the last calculate; report names it and asks
    ''' Wall.FunctionOfLength for its stiffness formula.
    ''' </summary>
    Dim _relativeType As Wall.WALLTYPE

    Public ReadOnly Property relativeType As Wall.WALLTYPE
        Get
            Return _relativeType
        End Get
    End Property

    'Status attributes
    Dim _LoadCasesCalculated As Boolean

    Dim _walls As New List(Of Wall)
    Dim _center As Point = New Point 'center of stiffness
    Dim _alphaI As Double = 0 'rotation of shearWallSystem (I) orthogonal grid system

    ''' <summary>
    ''' True when every wall angle, rounded to five decimals, differs from the first wall's angle by
    ''' a multiple of 90°.
    ''' </summary>
    Dim _isWallSystemOrthogonal As Boolean
    Dim _isMainAxesXY As Boolean

    'The matrices
    Dim K As Matrix(Of Double) 'Overall stiffness matrix
    ''' <summary>
    ''' Flexibility matrix. calculateLoadCases multiplies it by each load vector, and calculate
    ''' reads its third row to locate the stiffness centre.
    ''' </summary>
    Dim Kinv As Matrix(Of Double) 'Overall inverse stiffness matrix
    ''' <summary>
    ''' Computed as mCᵀ·K·mC, where mC moves the reference point to the stiffness centre and turns
    ''' by _alphaI; its diagonal gives CentralStiffness.
    ''' </summary>
    Dim KI As Matrix(Of Double) 'Stiffness matrix in main directions !! only included translations in x & y !!
    Dim _determinant As Double
    Dim _isKinematic As Boolean
    Dim _rank As Long

    ''' <summary>
    ''' Declared with upper bound 2, so each array holds three entries: index 0 for axis I, 1 for
    ''' axis II and 2 for rotation.
    ''' </summary>
    Dim _CentralStiffness(2) As Double 'central stiffnes
    Dim _CentralRelativeStiffness(2) As Double 'central relative stiffnes
    Dim _minStiffness As Double 'minimum stiffness
    Dim _maxStiffness As Double 'maximum stiffness
    Dim _maxL As Double 'maxL

    Dim _Ix As Double
    Dim _Iy As Double

    ''' <summary>
    ''' Result of calculateEigenForm for the eigenvector with the smallest eigenvalue magnitude.
    ''' report draws it for kinematic storeys and for storeys with a weak direction.
    ''' </summary>
    Dim _eigenmode As New loadcase 'loadcase of the Eigenmode for kinematic structure
    ''' <summary>
    ''' The getter returns the live list, so walls added or removed through it do not set _changed;
    ''' call invalidate afterwards. The setter replaces the list and marks the storey as changed,
    ''' but keeps the walls' index values as they are.
    ''' </summary>
    Public Property walls As List(Of Wall)
        Get
            Return _walls
        End Get
        Set(value As List(Of Wall))
            _walls = value
            _changed = True
        End Set
    End Property
    ''' <summary>
    ''' Numbers each new wall one past the current count before adding it, so indices continue
    ''' 1-based: with three walls present, two added walls get 4 and 5.
    ''' </summary>
    Public Sub addWallRange(additionalWalls As List(Of Wall))
        For Each w In additionalWalls
            w.index = walls.Count + 1
            _walls.Add(w)
            _changed = True
        Next
    End Sub
    ''' <summary>
    ''' Uses the same numbering as addWallRange and returns the wall, so the caller can set further
    ''' properties such as the caption.
    ''' </summary>
    Public Function addWall(w As Wall) As Wall
        w.index = walls.Count + 1
        _walls.Add(w)
        _changed = True
        Return w
    End Function

    ''' <summary>
    ''' Builds the wall from four coordinates; its type is whatever Wall assigns by default.
    ''' </summary>
    Public Function addWall(startPointX As Double, startPointY As Double, endPointX As Double, endPointY As Double) As Wall
        Dim w = New Wall With {.pStart = New Point(startPointX, startPointY), .pEnd = New Point(endPointX, endPointY)}
        w.index = walls.Count + 1
        _walls.Add(w)
        _changed = True
        Return w
    End Function

    ''' <summary>
    ''' Same as the previous overload, but also sets the wall type.
    ''' </summary>
    Public Function addWall(startPointX As Double, startPointY As Double, endPointX As Double, endPointY As Double, type As Wall.WALLTYPE) As Wall
        Dim w = New Wall With {.pStart = New Point(startPointX, startPointY), .pEnd = New Point(endPointX, endPointY), .type = type}
        w.index = walls.Count + 1
        _walls.Add(w)
        _changed = True
        Return w
    End Function
    ''' <summary>
    ''' Replacing the load cases clears only _LoadCasesCalculated; the stiffness solution stays
    ''' valid because it does not depend on loads.
    ''' </summary>
    Public Property loadcases As WMDictionary(Of String, loadcase)
        Get
            Return _loadcases
        End Get
        Set(value As WMDictionary(Of String, loadcase))
            _loadcases = value
            _LoadCasesCalculated = False
        End Set
    End Property

    '''<summary>
    '''Boding rectangle in system
    '''</summary>
    Public ReadOnly Property boundingRectangle() As Rectangle
        Get
            'Declarations
            Dim firstPoint As Boolean = True

            'Calculation
            boundingRectangle = New Rectangle
            ' The first wall seeds all four corner values with its start point, then each wall's
            ' start and end points widen x1/y1 as minima and x2/y2 as maxima. Example: walls
            ' (0,0)–(4,0) and (1,−2)–(1,3) give x1 = 0, y1 = −2, x2 = 4, y2 = 3. The rectangle is
            ' rebuilt on every read; with no walls the new Rectangle is returned as constructed.
            For Each w As Wall In _walls
                'Determine bounding rectangle
                If firstPoint = True Then
                    boundingRectangle.x1 = w.pStart.x
                    boundingRectangle.y1 = w.pStart.y
                    boundingRectangle.x2 = w.pStart.x
                    boundingRectangle.y2 = w.pStart.y
                    firstPoint = False
                End If
                If boundingRectangle.x1 > w.pStart.x Then boundingRectangle.x1 = w.pStart.x
                If boundingRectangle.x1 > w.pEnd.x Then boundingRectangle.x1 = w.pEnd.x
                If boundingRectangle.y1 > w.pStart.y Then boundingRectangle.y1 = w.pStart.y
                If boundingRectangle.y1 > w.pEnd.y Then boundingRectangle.y1 = w.pEnd.y
                If boundingRectangle.x2 < w.pStart.x Then boundingRectangle.x2 = w.pStart.x
                If boundingRectangle.x2 < w.pEnd.x Then boundingRectangle.x2 = w.pEnd.x
                If boundingRectangle.y2 < w.pStart.y Then boundingRectangle.y2 = w.pStart.y
                If boundingRectangle.y2 < w.pEnd.y Then boundingRectangle.y2 = w.pEnd.y
            Next
        End Get
    End Property
    ''' <summary>
    ''' Draws a uniform value between fromValue and toValue and rounds it to a multiple of
    ''' roundingValue. Example: 2 to 4 with step 0.5 and Rnd = 0.37 gives 2.74; 2.74 / 0.5 = 5.48
    ''' rounds to 5, so the result is 2.5. Randomize reseeds from the system timer on each call, and
    ''' Math.Round rounds halves to the nearest even integer.
    ''' </summary>
    Private Function randomNumber(fromValue As Double, toValue As Double, Optional roundingValue As Double = 0.1) As Double
        Randomize()
        Return Math.Round((fromValue + Rnd() * (toValue - fromValue)) / roundingValue) * roundingValue
    End Function

    ''' <summary>
    ''' Fills the storey with test data: a grid of 2 m cells with one wall per cell, both ends drawn
    ''' at random inside that cell. CInt(Rnd() * 2) is 0, 1 or 2, so there are 5 to 7 columns of 5
    ''' rows, giving 25 to 35 walls.
    ''' </summary>
    Public Sub createRandomData()
        Try
            'Test data walls
            Dim nWalls As Integer
            walls.Clear()
            Dim w As Wall
            nWalls = 5 + CInt(Rnd() * 2)
            For i = 1 To nWalls
                For j = 1 To 5
                    Try
                        ' A wall whose construction throws is skipped silently, so there can be
                        ' fewer walls than cells. Captions and indices still come from the cell
                        ' position, so skipped cells leave gaps in the numbering. The index here
                        ' is zero-based, unlike in the addWall methods.
                        w = New Wall(randomNumber(0 + 2 * (i - 1), 0 + 2 * i, 0.5), randomNumber(0 + 2 * (j - 1), 0 + 2 * j, 0.5),
                                             randomNumber(0 + 2 * (i - 1), 0 + 2 * i, 0.5), randomNumber(0 + 2 * (j - 1), 0 + 2 * j, 0.5))
                        w.caption = String.Format("Scheibe {0:D2}", (i - 1) * 5 + (j - 1) + 1)
                        w.index = (i - 1) * 5 + (j - 1)
                        walls.Add(w)
                    Catch ex As Exception

                    End Try
                Next
            Next
            ' Two sets of five test load cases with random whole values up to 20 are passed to a
            ' loadcase constructor; an addition that throws is skipped.
            loadcases.Clear()
            For i = 1 To 5
                Try
                    loadcases.Add("Test" & i, New loadcase(Math.Round(Rnd() * 20), Math.Round(Rnd() * 20), Math.Round(Rnd() * 20), 0, 0))
                Catch ex As Exception
                End Try
            Next
            ' The + binds tighter than &, so 10 + i is added first and the keys are Test11 to
            ' Test15.
            For i = 1 To 5
                Try
                    loadcases.Add("Test" & 10 + i, New loadcase(Math.Round(Rnd() * 20), Math.Round(Rnd() * 20), 0, Math.Round(Rnd() * 20), 0))
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "Error creating random data")
        End Try
    End Sub

#Region "Drawing"
    ''' <summary>
    ''' Draws one load case over the wall plan: wall lines with indices, the stiffness centre, the
    ''' load arrows with their eccentric copies, a hatched eccentricity area, a moment arc, and then
    ''' the result layer chosen by resType. Wall results are looked up by GUID in lc.wallResults, so
    ''' lc must have been through calculateLoadCases or calculateEigenForm. It returns the file name
    ''' for svg, the canvas for wpf and False otherwise.
    ''' </summary>
    Public Function drawLoadCaseResults(lc As loadcase, resType As LoadCaseResultTypes, context As WMDraw.Contexts, Optional width_mm As Double = 160, Optional height_mm As Double = 120) As Object
        Dim maxForce As Double
        Dim maxForcePerLength As Double
        Dim maxMoment As Double
        Dim drawing As New WMDraw.Drawing
        Dim canvas As New System.Windows.Controls.Canvas
        Dim txt As WMDraw.Text
        Dim res As WallResult
        Dim maxLength As Double
        Dim diagonal As Double
        Dim counter As Long
        Dim penLoad As WMDraw.pen
        Dim penEccentric As WMDraw.pen
        Dim pLoad As WMDraw.Point
        Dim pLoadMin As WMDraw.Point
        Dim pLoadMax As WMDraw.Point
        Dim loadArea As WMDraw.Rectangle
        Dim F As Vector(Of Double)

        ' Both contexts fit the content proportionally into the available area; for wpf the canvas
        ' size is converted from millimetres to pixels with MM_PER_PX.
        Select Case context
            Case WMDraw.Contexts.svg
                drawing.setContext(WMDraw.Contexts.svg, New Object() {height_mm, 100, "mm"})
                drawing.ContextObject.fitHeight = True
                drawing.ContextObject.fitWidth = True
                drawing.ContextObject.fitProportional = True
            Case WMDraw.Contexts.wpf
                canvas.Width = width_mm / WMDraw.Drawing.MM_PER_PX
                canvas.Height = height_mm / WMDraw.Drawing.MM_PER_PX
                drawing.ContextObject.Item = canvas
                drawing.ContextObject.fitHeight = True
                drawing.ContextObject.fitWidth = True
                drawing.ContextObject.fitProportional = True
        End Select

        ' Wall lines are added first, each labelled with its index at the midpoint and turned to
        ' the wall angle.
        For Each w As Wall In walls
            drawing.add(New WMDraw.Line(w.pStart.x, w.pStart.y, w.pEnd.x, w.pEnd.y))
            txt = New WMDraw.Text
            txt.text = CStr(w.index)
            txt.angle = w.alphaDeg
            txt.position = New WMDraw.Point((w.pStart.x + w.pEnd.x) / 2, (w.pStart.y + w.pEnd.y) / 2)
            drawing.add(txt)
        Next

        ' Reading center runs calculate while _changed is set, and it throws for a kinematic
        ' storey. The empty Catch then leaves out the centre dot, so the eigenmode can still be
        ' drawn.
        Try
            drawing.add(New WMDraw.Point(center.x, center.y, WMDraw.Reference.model, WMDraw.PointDisplay.dot, 2, WMDraw.Reference.paper))
        Catch ex As Exception
        End Try

        ' Both load pens use the same red; the eccentric copies get lower opacity so the centric
        ' arrow stands out.
        penLoad = New WMDraw.pen
        penLoad.color = Media.Color.FromRgb(200, 10, 10)
        penLoad.opacity = 0.6
        penLoad.thickness = 20
        penEccentric = New WMDraw.pen
        penEccentric.color = Media.Color.FromRgb(200, 10, 10)
        penEccentric.opacity = 0.25
        penEccentric.thickness = 20

        ' The same call with eccentricity factors 0, −1 and +1 gives the point for the centric
        ' arrows and the two corners of the hatched eccentricity rectangle.
        ' _center is as fresh as the centre drawn above; center itself would throw again for a
        ' kinematic system (the eigenmode).
        pLoad = lc(0, 0, boundingRectangle, _center.x, _center.y)
        pLoadMin = lc(-1, -1, boundingRectangle, _center.x, _center.y)
        pLoadMax = lc(1, 1, boundingRectangle, _center.x, _center.y)
        loadArea = New WMDraw.Rectangle(pLoadMin, pLoadMax)
        loadArea.fill.setLinearHatch(Media.Color.FromRgb(200, 10, 10), 0.25, 2, 6, 45)
        drawing.add(loadArea)

        ' F is the global load vector for the centric position (eccentricity factors 0, 0).
        ' maxForce is still zero here, so it becomes the larger of |Fx| and |Fy| and both arrows
        ' share one scale; Fx = 12 and Fy = −20 give 20.
        F = lc.FG(0, 0, boundingRectangle, _center.x, _center.y, h, hD, hA)
        If maxForce = 0 Then
            maxForce = Math.Abs(F(0))
            If maxForce < Math.Abs(F(1)) Then
                maxForce = Math.Abs(F(1))
            End If
        End If

        Dim arrowX As WMDraw.ForceArrow
        ' The x arrow is drawn at the centric point, with faint copies at the lower and upper y of
        ' the eccentricity area. A copy is left out when its y equals the centric one, so zero
        ' eccentricity gives a single arrow.
        If F(0) <> 0 Then
            arrowX = New WMDraw.ForceArrow
            arrowX.Fx = F(0)
            arrowX.Fy = 0
            arrowX.maximumForce = maxForce
            With arrowX
                .tipPoint.x = pLoad.x
                .tipPoint.y = pLoad.y
                .ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                .caption = "Fx = {2:F2}"
            End With
            drawing.pen = penLoad
            drawing.add(arrowX)
            If pLoadMin.y <> pLoad.y Then
                arrowX = New WMDraw.ForceArrow
                arrowX.Fx = F(0)
                arrowX.Fy = 0
                arrowX.maximumForce = maxForce
                With arrowX
                    .tipPoint.x = pLoad.x
                    .tipPoint.y = pLoadMin.y
                    .ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                    .caption = ""
                End With
                drawing.pen = penEccentric
                drawing.add(arrowX)
            End If
            If pLoadMax.y <> pLoad.y Then
                arrowX = New WMDraw.ForceArrow
                arrowX.Fx = F(0)
                arrowX.Fy = 0
                arrowX.maximumForce = maxForce
                With arrowX
                    .tipPoint.x = pLoad.x
                    .tipPoint.y = pLoadMax.y
                    .ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                    .caption = ""
                End With
                drawing.pen = penEccentric
                drawing.add(arrowX)
            End If
        End If

        Dim arrowY As WMDraw.ForceArrow
        ' The y arrow works the same way along x, with copies at the left and right x of the
        ' eccentricity area.
        If F(1) <> 0 Then
            arrowY = New WMDraw.ForceArrow
            arrowY.Fx = 0
            arrowY.Fy = F(1)
            arrowY.maximumForce = maxForce
            With arrowY
                .tipPoint.x = pLoad.x
                .tipPoint.y = pLoad.y
                .ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                .caption = "Fy = {3:F2}"
            End With
            drawing.pen = penLoad
            drawing.add(arrowY)
            If pLoadMin.x <> pLoad.x Then
                arrowY = New WMDraw.ForceArrow
                arrowY.Fx = 0
                arrowY.Fy = F(1)
                arrowY.maximumForce = maxForce
                With arrowY
                    .tipPoint.x = pLoadMin.x
                    .tipPoint.y = pLoad.y
                    .ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                    .caption = ""
                End With
                drawing.pen = penEccentric
                drawing.add(arrowY)
            End If
            If pLoadMax.x <> pLoad.x Then
                arrowY = New WMDraw.ForceArrow
                arrowY.Fx = 0
                arrowY.Fy = F(1)
                arrowY.maximumForce = maxForce
                With arrowY
                    .tipPoint.x = pLoadMax.x
                    .tipPoint.y = pLoad.y
                    .ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                    .caption = ""
                End With
                drawing.pen = penEccentric
                drawing.add(arrowY)
            End If
        End If

        Dim momentArc As WMDraw.MomentArc
        ' The moment arc is drawn only for a non-zero Mz, and its caption is formatted here from
        ' lc.Mz.
        If lc.Mz <> 0 Then
            momentArc = New WMDraw.MomentArc
            With momentArc
                .midPoint.x = pLoad.x
                .midPoint.y = pLoad.y
                .caption = String.Format("Mz = {0:F2}", lc.Mz)
            End With
            drawing.pen = penLoad
            drawing.add(momentArc)
        End If

        ' The plan diagonal sets the displacement scale further down.
        diagonal = Math.Sqrt(boundingRectangle.Lx ^ 2 + boundingRectangle.Ly ^ 2)

        ' For both force views, this pass finds scale values over all walls: the largest resultant
        ' of the first two local forces, the longest wall, and the largest resultant per metre
        ' (skipping walls of length zero). Example: a 4 m wall with Fl = (6, 8) has a resultant of
        ' 10, or 2.5 per metre. Values left at zero are set to 1 so later divisions stay finite.
        ' This replaces the load-arrow maximum set earlier.
        Select Case resType
            Case LoadCaseResultTypes.forces, LoadCaseResultTypes.forcesExtended1
                maxForce = 0
                maxLength = 0
                maxForcePerLength = 0
                counter = 0
                For Each w As Wall In walls
                    res = lc.wallResults(w.GUID)
                    If maxForce < Math.Sqrt(res.Fl(0) ^ 2 + res.Fl(1) ^ 2) Then
                        maxForce = Math.Sqrt(res.Fl(0) ^ 2 + res.Fl(1) ^ 2)
                    End If
                    If maxLength < w.length Then
                        maxLength = w.length
                    End If
                    If w.length <> 0 AndAlso maxForcePerLength < Math.Sqrt(res.Fl(0) ^ 2 + res.Fl(1) ^ 2) / w.length Then
                        maxForcePerLength = Math.Sqrt(res.Fl(0) ^ 2 + res.Fl(1) ^ 2) / w.length
                    End If
                    If maxMoment < res.Fl(2) Then
                        maxMoment = res.Fl(2)
                    End If
                    counter += 1
                Next
                If maxForce = 0 Then maxForce = 1
                If maxLength = 0 Then maxLength = 1
                If maxForcePerLength = 0 Then maxForcePerLength = 1
        End Select

        Select Case resType
            ' For the displacement view, each wall's end displacements in its local system come
            ' from its displacement ul, with the second component changed by half the length times
            ' the rotation: ul(1) ∓ L/2·ul(2). Example: L = 4 and ul = (0.01, 0.02, 0.005) give
            ' start (0.01, 0.01) and end (0.01, 0.03).
            Case LoadCaseResultTypes.displacements, LoadCaseResultTypes.eigenmode
                Dim ulStart(walls.Count - 1, 1) As Double
                Dim ulEnd(walls.Count - 1, 1) As Double
                ' Row 0 collects the component-wise minima and row 1 the maxima of all end
                ' displacements. The array starts at zero, so zero always lies inside the range.
                Dim ulExt(1, 1) As Double
                counter = 0
                For Each w As Wall In walls
                    res = lc.wallResults(w.GUID)
                    ulStart(counter, 0) = res.ul(0)
                    ulStart(counter, 1) = res.ul(1) - w.length / 2 * res.ul(2)
                    minmax(ulExt, ulStart, counter)
                    ulEnd(counter, 0) = res.ul(0)
                    ulEnd(counter, 1) = res.ul(1) + w.length / 2 * res.ul(2)
                    minmax(ulExt, ulEnd, counter)
                    counter += 1
                Next
                ' The longer of the minimum and maximum corner vectors is drawn as 1 % of the plan
                ' diagonal: scale = maxDisplacement / (0.01·diagonal), and points move by u/scale.
                ' Example: maxDisplacement 0.002 and diagonal 20 give scale 0.01, so that
                ' displacement is drawn 0.2 long. A zero diagonal or zero displacement leaves
                ' scale at 1.
                Dim extStart As Double = Math.Sqrt(ulExt(0, 0) ^ 2 + ulExt(0, 1) ^ 2)
                Dim extEnd As Double = Math.Sqrt(ulExt(1, 0) ^ 2 + ulExt(1, 1) ^ 2)
                Dim maxDisplacement As Double = Math.Max(extStart, extEnd)
                Dim scale As Double
                If diagonal = 0 Then
                    scale = 1
                Else
                    scale = maxDisplacement / (0.01 * diagonal)
                End If
                If scale = 0 Then scale = 1

                counter = 0
                Dim uLocal As Vector(Of Double) = Vector(Of Double).Build.Dense(3)
                Dim uGlobal As Vector(Of Double)
                Dim pStartDisplaced As New Point
                Dim pEndDisplaced As New Point
                Dim penDisplacement As New WMDraw.pen
                penDisplacement.color = Media.Color.FromRgb(255, 0, 0)
                drawing.pen = penDisplacement
                counter = 0
                For Each w As Wall In walls
                    uLocal(0) = ulStart(counter, 0)
                    uLocal(1) = ulStart(counter, 1)
                    uLocal(2) = 0
                    ' calculateLoadCases maps global to local with mTRot·mTTrans, so the inverse
                    ' product mTTrans⁻¹·mTRot⁻¹ brings a local end displacement back to global.
                    ' The rotation entry is zeroed so that only the translation of each end moves
                    ' it; the displaced ends are then joined by a line.
                    uGlobal = w.mTTrans.Inverse.Multiply(w.mTRot.Inverse).Multiply(uLocal)
                    pStartDisplaced.x = w.pStart.x + uGlobal(0) / scale
                    pStartDisplaced.y = w.pStart.y + uGlobal(1) / scale
                    uLocal(0) = ulEnd(counter, 0)
                    uLocal(1) = ulEnd(counter, 1)
                    uLocal(2) = 0
                    uGlobal = w.mTTrans.Inverse.Multiply(w.mTRot.Inverse).Multiply(uLocal)
                    pEndDisplaced.x = w.pEnd.x + uGlobal(0) / scale
                    pEndDisplaced.y = w.pEnd.y + uGlobal(1) / scale
                    drawing.add(New WMDraw.Line(pStartDisplaced.x, pStartDisplaced.y, pEndDisplaced.x, pEndDisplaced.y))
                    counter += 1
                Next

            ' For the forces view, each wall's local force vector is turned back to global with
            ' the same inverse product. It is drawn as an arrow pointing at the wall midpoint,
            ' scaled against the largest resultant.
            Case LoadCaseResultTypes.forces
                Dim forcePen As New WMDraw.pen
                forcePen.color = Media.Color.FromRgb(10, 200, 10)
                forcePen.opacity = 0.6
                forcePen.thickness = 20
                drawing.pen = forcePen
                counter = 0
                For Each w As Wall In walls
                    res = lc.wallResults(w.GUID)
                    Dim Fglobal As Vector(Of Double) = w.mTTrans.Inverse.Multiply(w.mTRot.Inverse).Multiply(res.Fl)
                    Dim arrow As New WMDraw.ForceArrow
                    arrow.tipPoint = New WMDraw.Point(w.midpoint.x, w.midpoint.y)
                    arrow.Fx = Fglobal(0)
                    arrow.Fy = Fglobal(1)
                    arrow.maximumForce = maxForce
                    arrow.ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                    arrow.caption = "{0:F2} kN"
                    drawing.add(arrow)
                    counter += 1
                Next

            ' The legend has 21 colour strips for 0 to 100 % in steps of 5, placed at relative x
            ' 0.9 to 0.93 and relative y (c − 5)/100·0.3 to c/100·0.3. The strips at c = 0, 25,
            ' 50, 75 and 100 are labelled c/100·maxForcePerLength, so a maximum of 4 kN/m gives
            ' labels 0.00 to 4.00 kN/m.
            Case LoadCaseResultTypes.forcesExtended1
                Dim legendPen As WMDraw.pen
                Dim legendFill As WMDraw.fill
                Dim legendRect As WMDraw.Rectangle
                Dim legendText As WMDraw.Text
                For counter = 0 To 100 Step 5
                    legendPen = New WMDraw.pen
                    legendFill = New WMDraw.fill
                    legendRect = New WMDraw.Rectangle
                    legendText = New WMDraw.Text
                    legendPen.thickness = 0
                    legendPen.color = WMHelper.rainbowColor(counter / 100)
                    legendFill.color = WMHelper.rainbowColor(counter / 100)
                    legendRect.pen = legendPen
                    legendRect.fill = legendFill
                    legendRect.startPoint = New WMDraw.Point(0.9, (counter - 5) / 100 * 0.3, WMDraw.Reference.relative)
                    legendRect.endPoint = New WMDraw.Point(0.93, counter / 100 * 0.3, WMDraw.Reference.relative)
                    drawing.add(legendRect)
                    If counter Mod 25 = 0 Then
                        legendText.position = New WMDraw.Point(0.93, (counter + (counter - 5)) / 2 / 100 * 0.3, WMDraw.Reference.relative)
                        legendText.text = String.Format("{0:F2} kN/m", counter / 100 * maxForcePerLength)
                        drawing.add(legendText)
                    End If
                Next

                ' Each wall gets three layers. First, a band perpendicular to the wall, 7 paper
                ' units deep times resultant/maxForce. Second, a filled arrow at the midpoint
                ' coloured by resultant/maxForce. Third, a thick wall line coloured by force per
                ' metre over maxForcePerLength, matching the legend. Example: resultant 5 and
                ' maxForce 10 give a band 3.5 deep.
                Dim wallPen As New WMDraw.pen
                Dim wallFill As WMDraw.fill
                wallPen.color = Media.Color.FromRgb(10, 200, 10)
                wallPen.opacity = 0.6
                wallPen.thickness = 20
                drawing.pen = wallPen
                counter = 0
                For Each w As Wall In walls
                    res = lc.wallResults(w.GUID)
                    Dim Fglobal As Vector(Of Double) = w.mTTrans.Inverse.Multiply(w.mTRot.Inverse).Multiply(res.Fl)
                    Dim beamLoad As New WMDraw.BeamUniformLoad
                    Dim loadPen As New WMDraw.pen
                    loadPen.color = Media.Color.FromRgb(100, 250, 145)
                    loadPen.opacity = 0.8
                    loadPen.thickness = 0.2
                    wallFill = New WMDraw.fill
                    wallFill.color = Media.Color.FromArgb(100, 100, 250, 145)
                    wallFill.Brush.Opacity = 0.4
                    beamLoad.direction = WMDraw.BeamUniformLoad.loadDirectionType.perpendicular
                    beamLoad.lengthReference = WMDraw.BeamUniformLoad.loadReferenceLength.trueLength
                    With beamLoad
                        .startPoint.x = w.pStart.x
                        .startPoint.y = w.pStart.y
                        .endPoint.x = w.pEnd.x
                        .endPoint.y = w.pEnd.y
                        .drawArrows = False
                        .loadOffset = New WMDraw.size(0)
                        .loadIntensityStart = New WMDraw.size(7 * Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2) / maxForce, WMDraw.Reference.paper)
                        .loadIntensityEnd = .loadIntensityStart
                        .pen = loadPen
                        .captionMidpoint = String.Format("{0:G} kN", WMHelper.SetSigFigs(Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2), 3))
                        .fill = wallFill
                    End With
                    drawing.add(beamLoad)

                    loadPen = New WMDraw.pen
                    loadPen.color = WMHelper.rainbowColor(Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2) / maxForce)
                    loadPen.opacity = 1
                    loadPen.thickness = 6
                    Dim arrow As New WMDraw.ForceArrow
                    With arrow
                        .pen = loadPen
                        .ArrowTipType = WMDraw.ForceArrow.arrowTipTypes.filled
                        .tipPoint = New WMDraw.Point(w.midpoint.x, w.midpoint.y)
                        .offset = New WMDraw.size(-1, WMDraw.Reference.paper)
                        .Fx = Fglobal(0)
                        .Fy = Fglobal(1)
                        .maximumForce = maxForce
                        .ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                        ' Only a wall whose force per metre equals the maximum at three
                        ' significant figures gets a caption, so the governing wall or walls are
                        ' the ones labelled.
                        If WMHelper.SetSigFigs(Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2) / w.length, 3) = WMHelper.SetSigFigs(maxForcePerLength, 3) Then
                            .caption = String.Format("{0:F2} kN/m", Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2) / w.length)
                        Else
                            .caption = ""
                        End If
                    End With
                    drawing.add(arrow)

                    loadPen = New WMDraw.pen
                    loadPen.color = WMHelper.rainbowColor(Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2) / w.length / maxForcePerLength)
                    loadPen.opacity = 1
                    loadPen.thickness = 8
                    Dim wallLine As New WMDraw.Line
                    wallLine.pen = loadPen
                    wallLine.startPoint = New WMDraw.Point(w.pStart.x, w.pStart.y)
                    wallLine.endPoint = New WMDraw.Point(w.pEnd.x, w.pEnd.y)
                    drawing.add(wallLine)

                    ' The index label is added again after the coloured wall line, so it follows
                    ' that line in the drawing order.
                    txt = New WMDraw.Text
                    txt.text = CStr(w.index)
                    txt.angle = w.alphaDeg
                    txt.position = New WMDraw.Point((w.pStart.x + w.pEnd.x) / 2, (w.pStart.y + w.pEnd.y) / 2)
                    drawing.add(txt)
                    counter += 1
                Next
        End Select

        drawing.draw()
        Select Case context
            Case WMDraw.Contexts.svg
                Return drawing.FileName
            Case WMDraw.Contexts.wpf
                Return canvas
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Draws the force envelope of one load-case group: for each wall, the larger in magnitude of
    ''' its minimum and maximum force, with the name of the load case that caused it. It reads
    ''' _minFx, _maxFx and their sources, so calculateLoadCases must have filled the group for every
    ''' wall; a missing key makes the Dictionary indexer throw KeyNotFoundException. It returns the
    ''' same kind of object as drawLoadCaseResults.
    ''' </summary>
    Public Function drawExtremeResults(loadcaseGroup As loadcase.LoadCaseGroups, context As WMDraw.Contexts, Optional width_mm As Double = 160, Optional height_mm As Double = 120, Optional resType As LoadCaseResultTypes = LoadCaseResultTypes.forces) As Object
        Dim maxForce As Double
        Dim maxForcePerLength As Double
        Dim drawing As New WMDraw.Drawing
        Dim canvas As New System.Windows.Controls.Canvas
        Dim txt As WMDraw.Text
        Dim counter As Long

        Select Case context
            Case WMDraw.Contexts.svg
                drawing.setContext(WMDraw.Contexts.svg, New Object() {height_mm, 100, "mm"})
                drawing.ContextObject.fitHeight = True
                drawing.ContextObject.fitWidth = True
                drawing.ContextObject.fitProportional = True
            Case WMDraw.Contexts.wpf
                canvas.Width = width_mm / WMDraw.Drawing.MM_PER_PX
                canvas.Height = height_mm / WMDraw.Drawing.MM_PER_PX
                drawing.ContextObject.Item = canvas
                drawing.ContextObject.fitHeight = True
                drawing.ContextObject.fitWidth = True
                drawing.ContextObject.fitProportional = True
        End Select

        Try
            drawing.add(New WMDraw.Point(center.x, center.y, WMDraw.Reference.model, WMDraw.PointDisplay.dot, 2, WMDraw.Reference.paper))
        Catch ex As Exception
        End Try

        ' Finds scale values over both envelopes: the largest absolute force and, for walls longer
        ' than zero, the largest absolute force per metre. Both fall back to 1 when they are zero.
        counter = 0
        For Each w As Wall In walls
            If maxForce < Math.Abs(_minFx(loadcaseGroup)(w.GUID)) Then
                maxForce = Math.Abs(_minFx(loadcaseGroup)(w.GUID))
            End If
            If maxForce < Math.Abs(_maxFx(loadcaseGroup)(w.GUID)) Then
                maxForce = Math.Abs(_maxFx(loadcaseGroup)(w.GUID))
            End If
            If w.length > 0 Then
                If maxForcePerLength < Math.Abs(_minFx(loadcaseGroup)(w.GUID)) / w.length Then
                    maxForcePerLength = Math.Abs(_minFx(loadcaseGroup)(w.GUID)) / w.length
                End If
                If maxForcePerLength < Math.Abs(_maxFx(loadcaseGroup)(w.GUID)) / w.length Then
                    maxForcePerLength = Math.Abs(_maxFx(loadcaseGroup)(w.GUID)) / w.length
                End If
            End If
            counter += 1
        Next
        If maxForce = 0 Then maxForce = 1
        If maxForcePerLength = 0 Then maxForcePerLength = 1

        Dim diagonal As Double = Math.Sqrt(boundingRectangle.Lx ^ 2 + boundingRectangle.Ly ^ 2)
        Dim source As String

        ' The governing value is the envelope side with the larger magnitude, with a tie going to
        ' the maximum. Example: min −7 from W1 and max 5 from W2 give 7 kN (W1). Only the first
        ' local component is set and it is taken as positive. Two opposite arrows then meet at the
        ' midpoint, the second with a dot, so the force is shown acting either way.
        Select Case resType
            Case LoadCaseResultTypes.forces
                Dim forcePen As New WMDraw.pen
                forcePen.color = Media.Color.FromRgb(10, 200, 10)
                forcePen.opacity = 0.6
                forcePen.thickness = 20
                drawing.pen = forcePen
                counter = 0
                For Each w As Wall In walls
                    Dim Flocal As Vector(Of Double) = Vector(Of Double).Build.Dense(3)
                    If Math.Abs(_minFx(loadcaseGroup)(w.GUID)) > Math.Abs(_maxFx(loadcaseGroup)(w.GUID)) Then
                        Flocal(0) = Math.Abs(_minFx(loadcaseGroup)(w.GUID))
                        source = _minFxSource(loadcaseGroup)(w.GUID)
                    Else
                        Flocal(0) = Math.Abs(_maxFx(loadcaseGroup)(w.GUID))
                        source = _maxFxSource(loadcaseGroup)(w.GUID)
                    End If
                    Dim Fglobal As Vector(Of Double) = w.mTTrans.Inverse.Multiply(w.mTRot.Inverse).Multiply(Flocal)
                    Dim arrow As New WMDraw.ForceArrow
                    arrow.tipPoint = New WMDraw.Point(w.midpoint.x, w.midpoint.y)
                    arrow.Fx = Fglobal(0)
                    arrow.Fy = Fglobal(1)
                    arrow.maximumForce = maxForce
                    arrow.ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                    arrow.caption = "{0:F2} kN" & String.Format(" ({0})", source)
                    drawing.add(arrow)
                    arrow = New WMDraw.ForceArrow
                    arrow.tipPoint = New WMDraw.Point(w.midpoint.x, w.midpoint.y)
                    arrow.Fx = -Fglobal(0)
                    arrow.Fy = -Fglobal(1)
                    arrow.maximumForce = maxForce
                    arrow.ForceDirection = WMDraw.ForceArrow.forceDirections.toTipPoint
                    arrow.endPointDisplay = WMDraw.PointDisplay.dot
                    arrow.caption = ""
                    drawing.add(arrow)
                    counter += 1
                Next

            ' Same legend and colour coding as the single load case view, based on the envelope
            ' force, with a blue band and no arrow.
            Case LoadCaseResultTypes.forcesExtended1
                Dim legendPen As WMDraw.pen
                Dim legendFill As WMDraw.fill
                Dim legendRect As WMDraw.Rectangle
                Dim legendText As WMDraw.Text
                For counter = 0 To 100 Step 5
                    legendPen = New WMDraw.pen
                    legendFill = New WMDraw.fill
                    legendRect = New WMDraw.Rectangle
                    legendText = New WMDraw.Text
                    legendPen.thickness = 0
                    legendPen.color = WMHelper.rainbowColor(counter / 100)
                    legendFill.color = WMHelper.rainbowColor(counter / 100)
                    legendRect.pen = legendPen
                    legendRect.fill = legendFill
                    legendRect.startPoint = New WMDraw.Point(0.9, (counter - 5) / 100 * 0.3, WMDraw.Reference.relative)
                    legendRect.endPoint = New WMDraw.Point(0.93, counter / 100 * 0.3, WMDraw.Reference.relative)
                    drawing.add(legendRect)
                    If counter Mod 25 = 0 Then
                        legendText.position = New WMDraw.Point(0.93, (counter + (counter - 5)) / 2 / 100 * 0.3, WMDraw.Reference.relative)
                        legendText.text = String.Format("{0:F2} kN/m", counter / 100 * maxForcePerLength)
                        drawing.add(legendText)
                    End If
                Next

                Dim loadPen As WMDraw.pen
                Dim loadFill As WMDraw.fill
                counter = 0
                For Each w As Wall In walls
                    Dim Flocal As Vector(Of Double) = Vector(Of Double).Build.Dense(3)
                    If Math.Abs(_minFx(loadcaseGroup)(w.GUID)) > Math.Abs(_maxFx(loadcaseGroup)(w.GUID)) Then
                        Flocal(0) = Math.Abs(_minFx(loadcaseGroup)(w.GUID))
                        source = _minFxSource(loadcaseGroup)(w.GUID)
                    Else
                        Flocal(0) = Math.Abs(_maxFx(loadcaseGroup)(w.GUID))
                        source = _maxFxSource(loadcaseGroup)(w.GUID)
                    End If
                    Dim Fglobal As Vector(Of Double) = w.mTTrans.Inverse.Multiply(w.mTRot.Inverse).Multiply(Flocal)
                    Dim beamLoad As New WMDraw.BeamUniformLoad
                    loadPen = New WMDraw.pen
                    loadPen.color = Media.Color.FromRgb(100, 190, 250)
                    loadPen.opacity = 0.8
                    loadPen.thickness = 0.2
                    loadFill = New WMDraw.fill
                    loadFill.color = Media.Color.FromArgb(100, 100, 190, 250)
                    loadFill.Brush.Opacity = 0.4
                    beamLoad.direction = WMDraw.BeamUniformLoad.loadDirectionType.perpendicular
                    beamLoad.lengthReference = WMDraw.BeamUniformLoad.loadReferenceLength.trueLength
                    With beamLoad
                        .startPoint.x = w.pStart.x
                        .startPoint.y = w.pStart.y
                        .endPoint.x = w.pEnd.x
                        .endPoint.y = w.pEnd.y
                        .drawArrows = False
                        .loadOffset = New WMDraw.size(0)
                        .loadIntensityStart = New WMDraw.size(7 * Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2) / maxForce, WMDraw.Reference.paper)
                        .loadIntensityEnd = .loadIntensityStart
                        .pen = loadPen
                        .captionMidpoint = String.Format("{0:G} kN", WMHelper.SetSigFigs(Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2), 3))
                        .fill = loadFill
                    End With
                    drawing.add(beamLoad)

                    loadPen = New WMDraw.pen
                    loadPen.color = WMHelper.rainbowColor(Math.Sqrt(Fglobal(0) ^ 2 + Fglobal(1) ^ 2) / w.length / maxForcePerLength)
                    loadPen.opacity = 1
                    loadPen.thickness = 8
                    Dim wallLine As New WMDraw.Line
                    wallLine.pen = loadPen
                    wallLine.startPoint = New WMDraw.Point(w.pStart.x, w.pStart.y)
                    wallLine.endPoint = New WMDraw.Point(w.pEnd.x, w.pEnd.y)
                    drawing.add(wallLine)

                    txt = New WMDraw.Text
                    txt.text = CStr(w.index)
                    txt.angle = w.alphaDeg
                    txt.position = New WMDraw.Point((w.pStart.x + w.pEnd.x) / 2, (w.pStart.y + w.pEnd.y) / 2)
                    drawing.add(txt)
                    counter += 1
                Next
        End Select

        drawing.draw()
        Select Case context
            Case WMDraw.Contexts.svg
                Return drawing.FileName
            Case WMDraw.Contexts.wpf
                Return canvas
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Compares point i with the running extremes one component at a time, so the minimum x and the
    ''' minimum y can come from different walls.
    ''' </summary>
    Private Sub minmax(ul_Ext(,) As Double, ul_Point(,) As Double, i As Long)
        If ul_Ext(0, 0) > ul_Point(i, 0) Then ul_Ext(0, 0) = ul_Point(i, 0)
        If ul_Ext(0, 1) > ul_Point(i, 1) Then ul_Ext(0, 1) = ul_Point(i, 1)
        If ul_Ext(1, 0) < ul_Point(i, 0) Then ul_Ext(1, 0) = ul_Point(i, 0)
        If ul_Ext(1, 1) < ul_Point(i, 1) Then ul_Ext(1, 1) = ul_Point(i, 1)
    End Sub

    Public Function drawStructure(context As WMDraw.Contexts, Optional width_mm As Double = 160, Optional height_mm As Double = 120, Optional marginLeft_mm As Double = -1, Optional marginTop_mm As Double = -1, Optional marginRight_mm As Double = -1, Optional marginBottom_mm As Double = -1, Optional highlightIndices As List(Of Long) = Nothing, Optional drawDirection As Boolean = False, Optional drawStiffness As Boolean = False) As Object
        Dim drawing As New WMDraw.Drawing
        Dim canvas As New System.Windows.Controls.Canvas

        ' A margin of −1 means 4 % of the width or height, e.g. 6.4 mm for a width of 160 mm; all
        ' margins are then converted from millimetres to pixels.
        If marginLeft_mm = -1 Then marginLeft_mm = width_mm * 0.04
        If marginTop_mm = -1 Then marginTop_mm = height_mm * 0.04
        If marginRight_mm = -1 Then marginRight_mm = width_mm * 0.04
        If marginBottom_mm = -1 Then marginBottom_mm = height_mm * 0.04
        marginLeft_mm /= WMDraw.Drawing.MM_PER_PX
        marginTop_mm /= WMDraw.Drawing.MM_PER_PX
        marginRight_mm /= WMDraw.Drawing.MM_PER_PX
        marginBottom_mm /= WMDraw.Drawing.MM_PER_PX

        Dim txt As WMDraw.Text
        Dim savedPen As WMDraw.pen
        Dim wallPen As WMDraw.pen
        Dim directionPen As WMDraw.pen
        Dim highlightPen As WMDraw.pen
        Dim highlightDirectionPen As WMDraw.pen

        Select Case context
            Case WMDraw.Contexts.svg, WMDraw.Contexts.Single
                drawing.setContext(context, New Object() {height_mm, width_mm, "mm"})
                drawing.ContextObject.Margin.left = marginLeft_mm
                drawing.ContextObject.Margin.top = marginTop_mm
                drawing.ContextObject.Margin.right = marginRight_mm
                drawing.ContextObject.Margin.bottom = marginBottom_mm
                drawing.ContextObject.Margin.Reference = WMDraw.Reference.paper
                drawing.ContextObject.fitHeight = True
                drawing.ContextObject.fitWidth = True
                drawing.ContextObject.fitProportional = True
            Case WMDraw.Contexts.wpf
                canvas.Width = width_mm / WMDraw.Drawing.MM_PER_PX
                canvas.Height = height_mm / WMDraw.Drawing.MM_PER_PX
                drawing.ContextObject.Item = canvas
                drawing.ContextObject.Margin.left = marginLeft_mm
                drawing.ContextObject.Margin.top = marginTop_mm
                drawing.ContextObject.Margin.right = marginRight_mm
                drawing.ContextObject.Margin.bottom = marginBottom_mm
                drawing.ContextObject.Margin.Reference = WMDraw.Reference.paper
                drawing.ContextObject.fitHeight = True
                drawing.ContextObject.fitWidth = True
                drawing.ContextObject.fitProportional = True
        End Select

        wallPen = New WMDraw.pen
        wallPen.color = Media.Color.FromRgb(10, 10, 10)
        wallPen.opacity = 1
        wallPen.thickness = 0.7
        wallPen.thicknessReference = WMDraw.Reference.paper
        directionPen = New WMDraw.pen
        directionPen.color = Media.Color.FromRgb(10, 10, 10)
        directionPen.opacity = 1
        directionPen.thickness = 0.1
        directionPen.thicknessReference = WMDraw.Reference.paper
        highlightPen = New WMDraw.pen
        highlightPen.color = Media.Color.FromRgb(250, 10, 10)
        highlightPen.opacity = 1
        highlightPen.thickness = 0.7
        highlightPen.thicknessReference = WMDraw.Reference.paper
        highlightDirectionPen = New WMDraw.pen
        highlightDirectionPen.color = highlightPen.color
        highlightDirectionPen.opacity = 1
        highlightDirectionPen.thickness = 0.1
        highlightDirectionPen.thicknessReference = WMDraw.Reference.paper
        ' The drawing's own pen is saved here and restored after the wall loop, so items added
        ' after the loop use it again instead of the last wall or highlight pen.
        savedPen = drawing.pen

        Dim startMark As WMDraw.Point
        Dim xMid As Double
        Dim yMid As Double
        Dim directionArrow As WMDraw.ForceArrow
        ' Walls whose index is in highlightIndices get the red pen and a dot on their start point,
        ' which together with a direction arrow shows which end is the start; all other walls use
        ' the black wall pen.
        For Each w As Wall In walls
            If highlightIndices Is Nothing Then
                drawing.pen = wallPen
            ElseIf highlightIndices.Contains(w.index) Then
                drawing.pen = highlightPen
                startMark = New WMDraw.Point
                startMark.x = w.pStart.x
                startMark.y = w.pStart.y
                startMark.pen = drawing.pen
                startMark.display = WMDraw.PointDisplay.dot
                startMark.displaySize.Reference = WMDraw.Reference.paper
                startMark.displaySize.height = 1.2
                startMark.displaySize.width = 1.2
                drawing.add(startMark)
            Else
                drawing.pen = wallPen
            End If
            drawing.add(New WMDraw.Line(w.pStart.x, w.pStart.y, w.pEnd.x, w.pEnd.y))
            ' With drawStiffness, the midpoint carries the stiffness percentage instead, so the
            ' index label is left out.
            If Not drawStiffness Then
                txt = New WMDraw.Text
                txt.text = CStr(w.index)
                txt.angle = w.alphaDeg
                txt.position = New WMDraw.Point((w.pStart.x + w.pEnd.x) / 2, (w.pStart.y + w.pEnd.y) / 2)
                drawing.add(txt)
            End If
            ' Direction arrows are zero-force arrows at the midpoint turned to the wall angle,
            ' with a fixed head size; highlighted walls get the red variant.
            If drawDirection Then
                xMid = (w.pStart.x + w.pEnd.x) / 2
                yMid = (w.pStart.y + w.pEnd.y) / 2
                directionArrow = New WMDraw.ForceArrow(xMid, yMid, 0, w.alphaDeg, "")
                If highlightIndices IsNot Nothing AndAlso highlightIndices.Contains(w.index) Then
                    directionArrow.pen = highlightDirectionPen
                Else
                    directionArrow.pen = directionPen
                End If
                directionArrow.arrowSize.height = 3
                directionArrow.arrowSize.width = 2
                directionArrow.ArrowTipType = WMDraw.ForceArrow.arrowTipTypes.simple
                drawing.add(directionArrow)
            End If
        Next
        drawing.pen = savedPen

        ' Adds the label "S (x/y)" and a dot at the stiffness centre; for a kinematic storey,
        ' reading center throws and both are skipped.
        Try
            txt = New WMDraw.Text
            txt.text = String.Format("S ({0:F2}/{1:F2})", center.x, center.y)
            txt.position = New WMDraw.Point(center.x, center.y)
            drawing.add(txt)
            drawing.add(New WMDraw.Point(center.x, center.y, WMDraw.Reference.model, WMDraw.PointDisplay.dot, 2, WMDraw.Reference.paper))
        Catch ex As Exception
        End Try

        Dim axisI As WMDraw.Line
        Dim axisII As WMDraw.Line
        Dim axisPen As WMDraw.pen
        Dim lengthI As Double
        Dim lengthII As Double
        Try
            lengthI = boundingRectangle.xmax - center.x
            lengthII = boundingRectangle.ymax - center.y
            If lengthI > lengthII Then
                lengthI = lengthII
            Else
                lengthII = lengthI
            End If
            axisPen = New WMDraw.pen
            axisPen.color = Media.Color.FromRgb(10, 10, 10)
            axisPen.opacity = 0.7
            axisPen.thickness = 0.7
            axisPen.dashString = "10,4,2,4"
            axisI = New WMDraw.Line(center.x, center.y, center.x + lengthI * Math.Cos(_alphaI), center.y + lengthII * Math.Sin(_alphaI))
            axisII = New WMDraw.Line(center.x, center.y, center.x - lengthII * Math.Sin(_alphaI), center.y + lengthI * Math.Cos(_alphaI))
            axisI.pen = axisPen
            axisII.pen = axisPen
            drawing.add(axisI)
            drawing.add(axisII)
            txt = New WMDraw.Text
            If Math.Round(_alphaI * 180 / Math.PI, 2) Mod 90 <> 0 Then
                txt.text = "I  (" & Math.Round(_alphaI * 180 / Math.PI, 2) & "°)"
            Else
                txt.text = "I"
            End If
            txt.angle = _alphaI * 180 / Math.PI
            txt.position = New WMDraw.Point(center.x + 1.2 * lengthI * Math.Cos(_alphaI), center.y + 1.2 * lengthII * Math.Sin(_alphaI))
            drawing.add(txt)
            txt = New WMDraw.Text
            txt.text = "II"
            txt.angle = _alphaI * 180 / Math.PI
            txt.position = New WMDraw.Point(center.x - 1.2 * lengthII * Math.Sin(_alphaI), center.y + 1.2 * lengthI * Math.Cos(_alphaI))
            drawing.add(txt)
        Catch ex As Exception
        End Try

        Dim minLength As Double
        Dim firstWall As Boolean
        Dim maxWallStiffness As Double
        Dim stiffnessLine As WMDraw.Line
        Dim stiffnessPen As WMDraw.pen
        Dim dx As Double
        Dim dy As Double
        Dim wallLength As Double
        ' Each wall gets a bar along its own direction, centred on its midpoint and two thirds of
        ' the shortest wall's length long, so every bar fits inside its wall. Thickness is 10
        ' paper units times stiffness over the largest wall stiffness, and the label shows that
        ' ratio as a percentage. Example: stiffness 30 with a maximum of 40 gives thickness 7.5
        ' and "75%".
        If drawStiffness Then
            minLength = 0
            firstWall = True
            maxWallStiffness = 0
            For Each w As Wall In walls
                If firstWall Then
                    minLength = w.length
                    maxWallStiffness = w.stiffness
                    firstWall = False
                Else
                    If minLength > w.length Then minLength = w.length
                    If maxWallStiffness < w.stiffness Then maxWallStiffness = w.stiffness
                End If
            Next
            For Each w As Wall In walls
                stiffnessPen = New WMDraw.pen
                stiffnessPen.color = Media.Color.FromRgb(255, 0, 100)
                stiffnessPen.opacity = 0.2
                stiffnessPen.thicknessReference = WMDraw.Reference.paper
                stiffnessPen.thickness = 10 * w.stiffness / maxWallStiffness
                dx = w.pEnd.x - w.pStart.x
                dy = w.pEnd.y - w.pStart.y
                wallLength = Math.Sqrt(dx ^ 2 + dy ^ 2)
                dx /= wallLength
                dy /= wallLength
                stiffnessLine = New WMDraw.Line((w.pStart.x + w.pEnd.x) / 2 - dx * minLength / 3, (w.pStart.y + w.pEnd.y) / 2 - dy * minLength / 3, (w.pStart.x + w.pEnd.x) / 2 + dx * minLength / 3, (w.pStart.y + w.pEnd.y) / 2 + dy * minLength / 3)
                stiffnessLine.pen = stiffnessPen
                drawing.add(stiffnessLine)
                txt = New WMDraw.Text
                txt.text = String.Format("{0:0%}", w.stiffness / maxWallStiffness)
                txt.angle = w.alphaDeg
                txt.position = New WMDraw.Point((w.pStart.x + w.pEnd.x) / 2, (w.pStart.y + w.pEnd.y) / 2)
                drawing.add(txt)
            Next
        End If

        drawing.draw()
        Select Case context
            Case WMDraw.Contexts.svg, WMDraw.Contexts.Single
                Return drawing.FileName
            Case WMDraw.Contexts.wpf
                Return canvas
            Case Else
                Return False
        End Select
    End Function
#End Region

#Region "Report"
    ''' <summary>
    ''' Builds the calculation report in German: general text, input heights and coordinates, system
    ''' stiffness with K, K⁻¹ and KI, plan and stiffness drawings, each load case, and the group
    ''' envelopes. It does not call calculate or calculateLoadCases itself but reads their stored
    ''' results, although reading center runs calculate while _changed is set. After saving it asks
    ''' whether to open the file and returns the file name.
    ''' </summary>
    Public Function report(Optional filename As String = "") As String
        Dim counter As Integer
        ' An empty filename falls back to a fixed default path.
        If filename = "" Then
            filename = "d:\temp\test2.xaml"
        End If
        Dim w As Wall
        Dim rep As New WMReport(filename)
        rep.Name = "Wandscheibenberechnung"
        rep.CreatorModule = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        rep.CreatorVersion = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        rep.addHeading(1, "Wandscheibenberechnung")
        rep.addHeading(2, "Allgemeines")

        Dim lc As loadcase
        Dim tableData(,) As Object
        Dim table As Docs.Table
        Dim row As Docs.TableRow
        Dim rowGroup As Docs.TableRowGroup
        Dim cell As Docs.TableCell
        Dim reportCanvas As System.Windows.Controls.Canvas
        Dim reportPara As Docs.Paragraph
        Dim groups As Array
        Dim groupCaption As String
        Dim groupLoadCases As String

        ' The introduction depends on the diaphragm type; both prints the rigid text plus a
        ' sentence on the load-influence comparison.
        Select Case _stiffHorizontalDiaphragm
            Case diaphragmTypes.both
                rep.addParagraph("Das System von Scheiben im Grundriss wird nach der Steifigkeitsmethode untersucht um die Auswirkungen auf die einzelnen Scheiben zu ermitteln. Die Steifigkeit der Scheiben kann absolut oder relativ in Abhängigkeit der Länge definiert werden. Verschiebliche Systeme werden vom Programm erkannt. Die Verbindung der Wandscheibenköpfe und damit die Decken- bzw. Dachscheibe wird als starr angesehen.")
                rep.addParagraph("Zusätzlich werden Einwirkungen nach der Methode der Aufteilung nach Lasteinfluss als Vergleich angewendet.")
            Case diaphragmTypes.rigid
                rep.addParagraph("Das System von Scheiben im Grundriss wird nach der Steifigkeitsmethode untersucht um die Auswirkungen auf die einzelnen Scheiben zu ermitteln. Die Steifigkeit der Scheiben kann absolut oder relativ in Abhängigkeit der Länge definiert werden. Verschiebliche Systeme werden vom Programm erkannt. Die Verbindung der Wandscheibenköpfe und damit die Decken- bzw. Dachscheibe wird als starr angesehen.")
            Case diaphragmTypes.soft
                rep.addParagraph("Das System von Scheiben im Grundriss wird nach der Methode der Aufteilung nach Lasteinfluss untersucht um die Auswirkungen auf die einzelnen Scheiben zu ermitteln. Die Einwirkungen werden richtungsweise betrachtet und auf die einzelnen parallelebn Achsen aufgeteilt. Innerhalb der Achsen wird die Last auf die einzelnen Wandscheiben entsprechend der Einzelsteifigkeiten aufgeteilt. Verschiebliche Systeme werden vom Programm erkannt. Die Decken- bzw. Dachscheibe wird als schubweich angesehen.")
        End Select

        Dim sourceDir As String
        Dim sourceFile As String
        ' The file name is lower-cased and quoted when it contains a space; the directory is added
        ' in parentheses when there is one.
        If GeometrySource <> "" Then
            sourceFile = System.IO.Path.GetFileName(GeometrySource)
            If sourceFile.Contains(" ") Then
                sourceFile = """" & sourceFile & """"
            End If
            sourceDir = System.IO.Path.GetDirectoryName(GeometrySource)
            If sourceDir <> "" Then
                sourceDir = " (" & sourceDir & ") "
            End If
            rep.addParagraph(String.Format("Die Scheibengeometrie wurde von der Datei {0}{1} importiert.", LCase(sourceFile), sourceDir))
        End If

        rep.addHeading(2, "Aufriss")
        tableData = New Object(,) {{"Höhe der Wand", "h", h, "m"}, {"Höhe der Deckenkonstruktion", "hD", hD, "m"}, {"Höhe der aufgehenden Geschoße", "ha", hA, "m"}}
        rep.addTable(tableData, True)

        ' The coordinate table has a silver header row and one row group per wall. The first
        ' column is the running position and the second the wall's own index; the two can differ.
        rep.addHeading(2, "Koordinaten")
        table = New Docs.Table
        For colNo As Integer = 1 To 5
            table.Columns.Add(New Docs.TableColumn)
        Next
        row = New Docs.TableRow
        rowGroup = New Docs.TableRowGroup
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("i"))))
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("index"))))
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("caption"))))
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("x1"))))
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("y1"))))
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("x2"))))
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("y2"))))
        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("Typ"))))
        rowGroup.Background = Media.Brushes.Silver
        rowGroup.Rows.Add(row)
        table.RowGroups.Add(rowGroup)
        For Each w In walls
            counter += 1
            row = New Docs.TableRow
            row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(CStr(counter)))))
            cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:D}", w.index))))
            cell.TextAlignment = System.Windows.TextAlignment.Right
            row.Cells.Add(cell)
            cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(w.caption)))
            cell.TextAlignment = System.Windows.TextAlignment.Right
            row.Cells.Add(cell)
            cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:f2}", w.pStart.x))))
            cell.TextAlignment = System.Windows.TextAlignment.Right
            row.Cells.Add(cell)
            cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:f2}", w.pStart.y))))
            cell.TextAlignment = System.Windows.TextAlignment.Right
            row.Cells.Add(cell)
            cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:f2}", w.pEnd.x))))
            cell.TextAlignment = System.Windows.TextAlignment.Right
            row.Cells.Add(cell)
            cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:f2}", w.pEnd.y))))
            cell.TextAlignment = System.Windows.TextAlignment.Right
            row.Cells.Add(cell)
            cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(w.type.ToString)))
            cell.TextAlignment = System.Windows.TextAlignment.Right
            row.Cells.Add(cell)
            rowGroup = New Docs.TableRowGroup
            rowGroup.Rows.Add(row)
            table.RowGroups.Add(rowGroup)
        Next
        rep.wpfDoc.Blocks.Add(table)

        rep.addHeading(1, "Systemsteifigkeit")
        Dim eigenCanvas As System.Windows.Controls.Canvas
        Dim eigenPara As Docs.Paragraph
        Dim unitForce As String
        Dim unitMoment As String
        Dim rx As Double
        Dim ry As Double
        Dim weakDirection As String
        Dim maxRel As Double
        Dim minRel As Double
        Dim minIndex As Integer
        Dim matrixTable As Docs.Table
        Dim modeCanvas As System.Windows.Controls.Canvas
        Dim modePara As Docs.Paragraph
        ' A kinematic storey gets only a warning and the eigenmode drawing instead of stiffness
        ' results, since K has no usable inverse.
        If isKinematic Then
            rep.addParagraph("!! Die Struktur ist verschieblich !!")
            eigenCanvas = drawLoadCaseResults(_eigenmode, LoadCaseResultTypes.eigenmode, WMDraw.Contexts.wpf, 160, 100)
            eigenPara = New Docs.Paragraph
            eigenPara.Inlines.Add(eigenCanvas)
            rep.wpfDoc.Blocks.Add(eigenPara)
        Else
            ' Relative stiffnesses have no unit, so the force unit becomes "-" and the moment unit
            ' "-m".
            If areStiffnessesRelative Then
                unitForce = "-"
                unitMoment = "-m"
            Else
                unitForce = "kN"
                unitMoment = "kNm"
            End If
            rep.addHeading(2, "Steifigkeiten der einzelnen Wandscheiben")
            If areStiffnessesRelative Then
                rep.addParagraph(String.Format("Die Steifigkeiten der Wandscheiben vom Typ {0} sind als relative Werte definiert.", relativeType.ToString))
                rep.addParagraph(String.Format("Je Wandscheibe wird die Steifigkeit aus der Scheibenlänge l mit K<sub>x,i</sub>={0} ermittelt.", Wall.FunctionOfLength(relativeType)))
            Else
                rep.addParagraph("Die Steifigkeiten der Wandscheiben sind je Scheibe als absoulte Werte definiert.")
            End If

            rep.addHeading(2, "Steifigkeitszentrum und Achsrichtung")
            If isWallSystemOrthogonal Then
                rep.addParagraph("Die Wandscheiben sind in einem othogonalen Raster ausgerichtet.")
            Else
                rep.addParagraph("Die Wandscheiben sind allgemein ausgerichtet und bilden kein othogonales Raster.")
            End If
            rep.addParagraph("Das Steifigkeitszentrum ist " & String.Format("S=({0:G}/{1:G})", WMHelper.SetSigFigs(center.x, 3), WMHelper.SetSigFigs(center.y, 3)))
            If isMainAxesXY Then
                rep.addParagraph("Die Hauptachsen sind parallel zum Festgelegten x-y-Koordinatensystem.")
            Else
                rep.addParagraph(String.Format("Die Primärachse ist um {0:G}° gegenüber der x-Achse verdreht.", WMHelper.SetSigFigs(_alphaI * 180 / Math.PI, 3)))
            End If

            rep.addHeading(2, "Steifigkeiten des Scheibensystems")
            rep.addParagraph("Die angegebenen Steifigkeiten gelten in Richtung der Primärachsen und Belastung im Steifigkeitszentrum")
            ' The sub, sup and \phi; sequences are passed to WMReport as markup. Values are
            ' rounded to four significant figures, and to three in the ratio line.
            rep.addParagraph(String.Format("K<sub>I</sub> = {0} {1}, K<sub>II</sub> = {2} {3}, K<sub>I,\phi;,z</sub>={4} {5}, L<sub>max</sub>={6} m", WMHelper.SetSigFigs(CentralStiffness(0), 4), unitForce, WMHelper.SetSigFigs(CentralStiffness(1), 4), unitForce, WMHelper.SetSigFigs(CentralStiffness(2), 4), unitMoment, WMHelper.SetSigFigs(maxL, 4)))
            rep.addParagraph(String.Format("K<sub>x</sub> : K<sub>y</sub> : K<sub>\phi;,z</sub>/{3}\cdot;L<sub>max</sub> = {0} : {1} : {2}", WMHelper.SetSigFigs(CentralRelativeStiffness(0), 3), WMHelper.SetSigFigs(CentralRelativeStiffness(1), 3), WMHelper.SetSigFigs(CentralRelativeStiffness(2), 3), MAXL_FACTOR))
            Try
                ' Torsion radii are the square root of the relative rotational stiffness over each
                ' relative translational stiffness. Example: relative values 1, 2 and 4 give rx =
                ' 2 and ry ≈ 1.41.
                rx = Math.Sqrt(CentralRelativeStiffness(2) / CentralRelativeStiffness(0))
                ry = Math.Sqrt(CentralRelativeStiffness(2) / CentralRelativeStiffness(1))
                rep.addParagraph(String.Format("Torsionsradien rx = {0} und ry = {1}", WMHelper.SetSigFigs(rx, 3), WMHelper.SetSigFigs(ry, 3)))
            Catch ex As Exception
                rx = 0
                ry = 0
            End Try

            rep.addHeading(2, "Einschätzung der Steifigkeitsverhältnisse des Scheibensystems")
            weakDirection = ""
            ' Finds the smallest and largest of the three relative stiffnesses; the strict
            ' comparisons keep the lower index on ties. If the smallest is below one twentieth of
            ' the largest, its index names the weak direction. Example: 1, 30 and 25 give 1/30 ≈
            ' 0.033, so displacement in x is named and the eigenmode is drawn.
            maxRel = CentralRelativeStiffness(0)
            minRel = CentralRelativeStiffness(0)
            minIndex = 0
            For counter = 1 To 2
                If maxRel < CentralRelativeStiffness(counter) Then
                    maxRel = CentralRelativeStiffness(counter)
                End If
                If minRel > CentralRelativeStiffness(counter) Then
                    minRel = CentralRelativeStiffness(counter)
                    minIndex = counter
                End If
            Next
            If minRel / maxRel < 0.05 Then
                Select Case minIndex
                    Case 0
                        weakDirection = "Verschiebung in x-Richtung"
                    Case 1
                        weakDirection = "Verschiebung in y-Richtung"
                    Case 2
                        weakDirection = "Verdrehung um die z-Achse"
                End Select
            End If
            If weakDirection <> "" Then
                rep.addParagraph(String.Format("Die Struktur hat für {0} weniger als ein Zwanzigstel der maximalen Steifigkeit.{1}Das kann zu ungünstigem Systemverhalten und größeren Verformungen führen. Es sind sowohl zentrische als auch exzentrische Einwirkungen in beide Richtungen zu untersuchen.{1}Die Determinante für die Lösung der Steifigkeitsmatrix beträgt D={2:F0}{1}", weakDirection, Environment.NewLine, WMHelper.SetSigFigs(determinant, 5)))
                modeCanvas = drawLoadCaseResults(_eigenmode, LoadCaseResultTypes.eigenmode, WMDraw.Contexts.wpf, 160, 100)
                modePara = New Docs.Paragraph
                modePara.Inlines.Add(modeCanvas)
                rep.wpfDoc.Blocks.Add(modePara)
            Else
                rep.addParagraph(String.Format("Das Verhältnis der Steifigkeiten ist ausgewogen (die geringste Steifigkeit ist gößer als ein Zwanzigstel der größten Steifigkeit).{1}Die Determinante für die Lösung der Steifigkeitsmatrix beträgt D={2:F0}{1}", weakDirection, Environment.NewLine, WMHelper.SetSigFigs(determinant, 5)))
            End If

            ' Lists the stiffness matrix in x, y and rotation order, with values at four
            ' significant figures.
            rep.addHeading(2, "Gesamtsteifigkeitsmatrix K und inverse K<sup>-1</sup>")
            matrixTable = New Docs.Table
            For colNo As Integer = 1 To 5
                matrixTable.Columns.Add(New Docs.TableColumn)
            Next
            row = New Docs.TableRow
            rowGroup = New Docs.TableRowGroup
            row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
            row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("x", System.Windows.TextAlignment.Center)))
            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("y", System.Windows.TextAlignment.Center)))
            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("\phi;", System.Windows.TextAlignment.Center)))
            rowGroup.Background = Media.Brushes.Silver
            rowGroup.Rows.Add(row)
            matrixTable.RowGroups.Add(rowGroup)
            counter = 0
            counter += 1
            rep.addParagraph("Steifigkeitsmatrix K im x-y-Achssystem")
            For rowIdx As Integer = 0 To 2
                row = New Docs.TableRow
                If rowIdx = 0 Then
                    row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run("K"))))
                Else
                    row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
                End If
                Select Case rowIdx
                    Case 0
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("x", System.Windows.TextAlignment.Center)))
                    Case 1
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("y", System.Windows.TextAlignment.Center)))
                    Case 2
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("\phi;", System.Windows.TextAlignment.Center)))
                End Select
                For colIdx As Integer = 0 To 2
                    cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:G}", WMHelper.SetSigFigs(K(rowIdx, colIdx), 4)))))
                    cell.TextAlignment = System.Windows.TextAlignment.Right
                    row.Cells.Add(cell)
                Next
                rowGroup = New Docs.TableRowGroup
                rowGroup.Rows.Add(row)
                matrixTable.RowGroups.Add(rowGroup)
            Next
            rep.wpfDoc.Blocks.Add(matrixTable)

            ' The flexibility matrix K⁻¹, in the same layout.
            rep.addParagraph("Inverse der Steifigkeitsmatrix K<sup>-1</sup> im x-y-Achssystem")
            matrixTable = New Docs.Table
            For colNo As Integer = 1 To 4
                matrixTable.Columns.Add(New Docs.TableColumn)
            Next
            row = New Docs.TableRow
            rowGroup = New Docs.TableRowGroup
            row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
            row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("x", System.Windows.TextAlignment.Center)))
            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("y", System.Windows.TextAlignment.Center)))
            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("\phi;", System.Windows.TextAlignment.Center)))
            rowGroup.Background = Media.Brushes.Silver
            rowGroup.Rows.Add(row)
            matrixTable.RowGroups.Add(rowGroup)
            For rowIdx As Integer = 0 To 2
                row = New Docs.TableRow
                If rowIdx = 0 Then
                    row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("K<sup>-1</sup>", System.Windows.TextAlignment.Left)))
                Else
                    row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
                End If
                Select Case rowIdx
                    Case 0
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("x", System.Windows.TextAlignment.Center)))
                    Case 1
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("y", System.Windows.TextAlignment.Center)))
                    Case 2
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("\phi;", System.Windows.TextAlignment.Center)))
                End Select
                For colIdx As Integer = 0 To 2
                    cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:G}", WMHelper.SetSigFigs(Kinv(rowIdx, colIdx), 4)))))
                    cell.TextAlignment = System.Windows.TextAlignment.Right
                    row.Cells.Add(cell)
                Next
                rowGroup = New Docs.TableRowGroup
                rowGroup.Rows.Add(row)
                matrixTable.RowGroups.Add(rowGroup)
            Next
            rep.wpfDoc.Blocks.Add(matrixTable)

            ' KI is listed only when axis I, rounded to two decimals, is not a multiple of 90°.
            If Math.Round(_alphaI * 180 / Math.PI, 2) Mod 90 <> 0 Then
                rep.addParagraph("Steifigkeitsmatrix K<sub>I</sub> in Hauptachsenrichtungen I und II")
                matrixTable = New Docs.Table
                For colNo As Integer = 1 To 4
                    matrixTable.Columns.Add(New Docs.TableColumn)
                Next
                row = New Docs.TableRow
                rowGroup = New Docs.TableRowGroup
                row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
                row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("x", System.Windows.TextAlignment.Center)))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("y", System.Windows.TextAlignment.Center)))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("\phi;", System.Windows.TextAlignment.Center)))
                rowGroup.Background = Media.Brushes.Silver
                rowGroup.Rows.Add(row)
                matrixTable.RowGroups.Add(rowGroup)
                For rowIdx As Integer = 0 To 2
                    row = New Docs.TableRow
                    If rowIdx = 0 Then
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("K<sub>I</sub>", System.Windows.TextAlignment.Left)))
                    Else
                        row.Cells.Add(New Docs.TableCell(New Docs.Paragraph(New Docs.Run(""))))
                    End If
                    Select Case rowIdx
                        Case 0
                            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("x", System.Windows.TextAlignment.Center)))
                        Case 1
                            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("y", System.Windows.TextAlignment.Center)))
                        Case 2
                            row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("\phi;", System.Windows.TextAlignment.Center)))
                    End Select
                    For colIdx As Integer = 0 To 2
                        cell = New Docs.TableCell(New Docs.Paragraph(New Docs.Run(String.Format("{0:G}", WMHelper.SetSigFigs(KI(rowIdx, colIdx), 4)))))
                        cell.TextAlignment = System.Windows.TextAlignment.Right
                        row.Cells.Add(cell)
                    Next
                    rowGroup = New Docs.TableRowGroup
                    rowGroup.Rows.Add(row)
                    matrixTable.RowGroups.Add(rowGroup)
                Next
                rep.wpfDoc.Blocks.Add(matrixTable)
            End If
        End If

        ' Adds two plan drawings from drawStructure with default margins: the plain geometry, then
        ' the stiffness distribution.
        rep.addHeading(1, "Geometrie")
        reportCanvas = drawStructure(WMDraw.Contexts.wpf, 160, 100, -1, -1, -1, -1, Nothing, False, False)
        reportPara = New Docs.Paragraph
        reportPara.Inlines.Add(reportCanvas)
        rep.wpfDoc.Blocks.Add(reportPara)

        rep.addHeading(1, "Steifigkeitsverteilung")
        reportCanvas = drawStructure(WMDraw.Contexts.wpf, 160, 100, -1, -1, -1, -1, Nothing, False, True)
        reportPara = New Docs.Paragraph
        reportPara.Inlines.Add(reportCanvas)
        rep.wpfDoc.Blocks.Add(reportPara)

        rep.addHeading(1, "Lastfälle")
        Dim lcName As String
        Dim lcCanvas As System.Windows.Controls.Canvas
        Dim lcPara As Docs.Paragraph
        ' Each load case writes its own section through addToReport, followed by its
        ' forcesExtended1 drawing. That drawing reads the stored wall results, so
        ' calculateLoadCases must have run beforehand.
        If isKinematic Then
            rep.addParagraph("!! Lastfälle können bei einem verschieblichen System nicht berechnet werden !!")
        Else
            For Each lcPair As KeyValuePair(Of String, loadcase) In loadcases
                lcName = lcPair.Key
                lc = lcPair.Value
                lc.addToReport(rep, lcName, walls, boundingRectangle, center.x, center.y, h, hD, hA)
                lcCanvas = drawLoadCaseResults(lc, LoadCaseResultTypes.forcesExtended1, WMDraw.Contexts.wpf, 160, 100)
                lcPara = New Docs.Paragraph
                lcPara.Inlines.Add(lcCanvas)
                rep.wpfDoc.Blocks.Add(lcPara)
            Next
        End If

        ' Each group with an envelope gets the keys of its load cases joined by " | ", the caption
        ' of the last matching load case, a table per wall and the envelope drawing. The sign
        ' marker is \plusminus; when the governing value is positive and \minusplus; otherwise,
        ' followed by its magnitude, the magnitude per metre and the source load case.
        rep.addHeading(1, "Lastfallüberlagerung")
        rep.addParagraph("Die Lastfälle werden mit der Überlagerungsvorschrift 'ODER' | überlagert.")
        groups = [Enum].GetValues(GetType(loadcase.LoadCaseGroups))
        Dim extremeCanvas As System.Windows.Controls.Canvas
        Dim extremePara As Docs.Paragraph
        For Each grp As Object In groups
            ' After calculateLoadCases every group has a dictionary, but only groups that own load
            ' cases have entries; the count check skips the others.
            If _minFx.ContainsKey(grp) AndAlso _minFx(grp).Count > 0 Then
                groupLoadCases = ""
                groupCaption = ""
                For Each lcPair As KeyValuePair(Of String, loadcase) In loadcases
                    lc = lcPair.Value
                    If lc.loadCaseGroup = grp Then
                        If groupLoadCases <> "" Then
                            groupLoadCases &= " | "
                        End If
                        groupLoadCases &= lcPair.Key
                        groupCaption = lc.GroupCaption
                    End If
                Next
                rep.addHeading(2, String.Format("Lastfallgruppe {0}", groupCaption))
                rep.addParagraph(groupLoadCases)

                table = New Docs.Table
                row = New Docs.TableRow
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("<b>#</b>", System.Windows.TextAlignment.Center)))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("<b>idx</b>", System.Windows.TextAlignment.Center)))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("<b>l</b>", System.Windows.TextAlignment.Center)))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("<b>max F</b>", System.Windows.TextAlignment.Center)))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("<b>max F/l</b>", System.Windows.TextAlignment.Center)))
                row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags("<b>aus</b>", System.Windows.TextAlignment.Center)))
                rowGroup = New Docs.TableRowGroup
                rowGroup.Rows.Add(row)
                table.RowGroups.Add(rowGroup)
                counter = 0
                For Each w In _walls
                    counter += 1
                    row = New Docs.TableRow
                    row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("<b>{0}</b>", counter), System.Windows.TextAlignment.Right)))
                    row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("<b>{0}</b>", w.index), System.Windows.TextAlignment.Right)))
                    row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("{0:G}", WMHelper.SetSigFigsString(w.length, 4)), System.Windows.TextAlignment.Right)))
                    If Math.Abs(_minFx(grp)(w.GUID)) > Math.Abs(_maxFx(grp)(w.GUID)) Then
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("{0} {1:G}", IIf(_minFx(grp)(w.GUID) > 0, "\plusminus;", "\minusplus;"), WMHelper.SetSigFigsString(Math.Abs(_minFx(grp)(w.GUID)), 4)), System.Windows.TextAlignment.Right)))
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("{0} {1:G}", IIf(_minFx(grp)(w.GUID) > 0, "\plusminus;", "\minusplus;"), WMHelper.SetSigFigsString(Math.Abs(_minFx(grp)(w.GUID) / w.length), 4)), System.Windows.TextAlignment.Right)))
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("{0}", _minFxSource(grp)(w.GUID)), System.Windows.TextAlignment.Left)))
                    Else
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("{0} {1:G}", IIf(_maxFx(grp)(w.GUID) > 0, "\plusminus;", "\minusplus;"), WMHelper.SetSigFigsString(Math.Abs(_maxFx(grp)(w.GUID)), 4)), System.Windows.TextAlignment.Right)))
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("{0} {1:G}", IIf(_maxFx(grp)(w.GUID) > 0, "\plusminus;", "\minusplus;"), WMHelper.SetSigFigsString(Math.Abs(_maxFx(grp)(w.GUID) / w.length), 4)), System.Windows.TextAlignment.Right)))
                        row.Cells.Add(New Docs.TableCell(WMReport.paragraphFromTags(String.Format("{0}", _maxFxSource(grp)(w.GUID)), System.Windows.TextAlignment.Left)))
                    End If
                    rowGroup = New Docs.TableRowGroup
                    rowGroup.Rows.Add(row)
                    table.RowGroups.Add(rowGroup)
                Next
                rep.wpfDoc.Blocks.Add(table)

                extremeCanvas = drawExtremeResults(grp, WMDraw.Contexts.wpf, 160, 100, LoadCaseResultTypes.forcesExtended1)
                extremePara = New Docs.Paragraph
                extremePara.Inlines.Add(extremeCanvas)
                rep.wpfDoc.Blocks.Add(extremePara)
            End If
        Next

        ' Saves the report, offers to open it, and returns the file name whatever the answer.
        rep.Save()
        Dim result As String = rep.fileName
        If MsgBox(String.Format("Soll der Bericht geöffnet werden?{0}{1}", vbCrLf, rep.fileName), MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Der Berechnungsbericht wurde erstellt.") = MsgBoxResult.Yes Then
            rep.view(True)
        End If
        Return result
    End Function
#End Region

#Region "Data"
    ''' <summary>
    ''' XmlIgnore keeps this table view out of XML serialisation. The getter returns one row per
    ''' load case with twelve columns: key, group, force definition, Fx, Fy, Mz, influence height,
    ''' position type, x, y and the two relative eccentricities. Any error returns False instead.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property inputData_LoadCases As Object
        Get
            Dim ret(,) As Object
            Dim i As Integer
            Try
                ReDim ret(loadcases.Count - 1, 11)
                For Each lc As KeyValuePair(Of String, loadcase) In loadcases
                    With lc.Value
                        ret(i, 0) = lc.Key
                        ret(i, 1) = .loadCaseGroupDescription
                        ret(i, 2) = .forceDefinitionDescription
                        ret(i, 3) = .Fx
                        ret(i, 4) = .Fy
                        ret(i, 5) = .Mz
                        ret(i, 6) = .loadInfluenceHeight
                        ret(i, 7) = .loadingPostionTypeDescription
                        ret(i, 8) = .x
                        ret(i, 9) = .y
                        ret(i, 10) = .relativeLoadEccentricityX
                        ret(i, 11) = .relativeLoadEccentricityY
                    End With
                    i += 1
                Next
                Return ret
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(value As Object)
            ' Replaces all load cases, reading columns relative to the array's lower bounds so
            ' that 0- and 1-based arrays both work; the first column is the key. Only the load
            ' results are invalidated, not the stiffness solution.
            loadcases.Clear()
            _LoadCasesCalculated = False
            Dim firstColumn As Integer = LBound(value, 2)
            Dim lc As loadcase
            For i As Integer = LBound(value, 1) To UBound(value, 1)
                lc = New loadcase
                With lc
                    .loadCaseGroupDescription = value(i, firstColumn + 1)
                    .forceDefinitionDescription = value(i, firstColumn + 2)
                    .Fx = value(i, firstColumn + 3)
                    .Fy = value(i, firstColumn + 4)
                    .Mz = value(i, firstColumn + 5)
                    .loadInfluenceHeight = value(i, firstColumn + 6)
                    .x = value(i, firstColumn + 8)
                    .y = value(i, firstColumn + 9)
                    .loadingPostionTypeDescription = value(i, firstColumn + 7)
                    .relativeLoadEccentricityX = value(i, firstColumn + 10)
                    .relativeLoadEccentricityY = value(i, firstColumn + 11)
                End With
                loadcases.Add(CStr(value(i, firstColumn + 0)), lc)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Rows h, hD and hA, with the value in the second column. The setter goes through the
    ''' properties, so each assignment clears _LoadCasesCalculated.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property inputData_Elevation As Object
        Get
            Return New Object(,) {{"h", h, "m"}, {"h D", hD, "m"}, {"h a", hA, "m"}}
        End Get
        Set(value As Object)
            h = value(LBound(value, 1), LBound(value, 2) + 1)
            hD = value(LBound(value, 1) + 1, LBound(value, 2) + 1)
            hA = value(LBound(value, 1) + 2, LBound(value, 2) + 1)
        End Set
    End Property

    ''' <summary>
    ''' Seven columns per wall: index, caption, start x and y, end x and y, and type. A wall with
    ''' index 0 gets its row position plus one instead.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property inputData_Walls As Object
        Get
            Dim ret(walls.Count - 1, 6) As Object
            Dim i As Integer = 0
            For Each w As Wall In walls
                If w.index = 0 Then
                    ret(i, 0) = i + 1
                Else
                    ret(i, 0) = w.index
                End If
                ret(i, 1) = w.caption
                ret(i, 2) = w.pStart.x
                ret(i, 3) = w.pStart.y
                ret(i, 4) = w.pEnd.x
                ret(i, 5) = w.pEnd.y
                ret(i, 6) = w.type
                i += 1
            Next
            Return ret
        End Get
        Set(value As Object)
            ' Rebuilds all walls from the table. The type column is converted to an integer and
            ' parsed as WALLTYPE, falling back to lightFrame when parsing fails; index and caption
            ' are taken as given.
            walls.Clear()
            _changed = True
            Dim firstColumn As Integer = LBound(value, 2)
            Dim w As Wall
            For i As Integer = LBound(value, 1) To UBound(value, 1)
                w = New Wall(CDbl(value(i, firstColumn + 2)), CDbl(value(i, firstColumn + 3)), CDbl(value(i, firstColumn + 4)), CDbl(value(i, firstColumn + 5)))
                Dim wallType As Wall.WALLTYPE
                If [Enum].TryParse(Of Wall.WALLTYPE)(CStr(CInt(value(i, firstColumn + 6))), True, wallType) Then
                    w.type = wallType
                Else
                    w.type = Wall.WALLTYPE.lightFrame
                End If
                w.index = value(i, firstColumn + 0)
                w.caption = value(i, firstColumn + 1)
                walls.Add(w)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Runs calculate and calculateLoadCases first. A failure, such as a kinematic storey, is shown
    ''' in a message box and the property returns False.
    ''' </summary>
    Public ReadOnly Property resultData_Wall_LoadCases(Optional minMaxOnly As Boolean = True, Optional loadGroup As loadcase.LoadCaseGroups = loadcase.LoadCaseGroups.Wind) As Object
        Get
            Dim ret(,) As Object
            Try
                calculate()
                calculateLoadCases()
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
            ' With minMaxOnly, one row per wall holds the index, the governing absolute force of
            ' the group, its load case, the length and the force per metre. Example: min −6 from
            ' A, max 4 from B and length 3 give 6, A, 3, 2. A wall missing from either envelope
            ' gets 0, "", 1 and 0.
            If minMaxOnly Then
                ReDim ret(walls.Count - 1, 4)
                Dim i As Integer = 0
                For Each w As Wall In walls
                    ret(i, 0) = w.index
                    If _minFx(loadGroup).ContainsKey(w.GUID) And _maxFx(loadGroup).ContainsKey(w.GUID) Then
                        If Math.Abs(_minFx(loadGroup)(w.GUID)) > Math.Abs(_maxFx(loadGroup)(w.GUID)) Then
                            ret(i, 1) = Math.Abs(_minFx(loadGroup)(w.GUID))
                            ret(i, 2) = _minFxSource(loadGroup)(w.GUID)
                            ret(i, 3) = w.length
                            ret(i, 4) = Math.Abs(_minFx(loadGroup)(w.GUID)) / w.length
                        Else
                            ret(i, 1) = Math.Abs(_maxFx(loadGroup)(w.GUID))
                            ret(i, 2) = _maxFxSource(loadGroup)(w.GUID)
                            ret(i, 3) = w.length
                            ret(i, 4) = Math.Abs(_maxFx(loadGroup)(w.GUID)) / w.length
                        End If
                    Else
                        ret(i, 1) = 0
                        ret(i, 2) = ""
                        ret(i, 3) = 1
                        ret(i, 4) = 0
                    End If
                    i += 1
                Next
                Return ret
            Else
                ' Otherwise the first row holds the load case keys and each further row holds one
                ' wall's wallForces value per load case, so the array has one more row than there
                ' are walls.
                ReDim ret(walls.Count, loadcases.Count - 1)
                Dim rowIndex As Integer = 0
                Dim colIndex As Integer = 0
                For Each lcPair As KeyValuePair(Of String, loadcase) In loadcases
                    Dim forces As Dictionary(Of Guid, Double)
                    forces = lcPair.Value.wallForces
                    ret(0, colIndex) = lcPair.Key
                    rowIndex = 1
                    For Each w As Wall In walls
                        ret(rowIndex, colIndex) = forces(w.GUID)
                        rowIndex += 1
                    Next
                    colIndex += 1
                Next
                Return ret
            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Sets _changed before calculate, so every read rebuilds the stiffness solution and clears the
    ''' load results; a kinematic storey throws from calculate here. Returns five rows: wall count,
    ''' centre x and y, and the two rectangle sides.
    ''' </summary>
    Public ReadOnly Property resultData_General As Object
        Get
            _changed = True
            calculate()
            Dim ret(4, 3) As Object
            Dim i As Integer
            i = 0
            ret(i, 0) = "Scheiben"
            ret(i, 1) = _walls.Count
            ret(i, 2) = "Stk."
            i += 1
            ret(i, 0) = "c x"
            ret(i, 1) = center.x
            ret(i, 2) = "m"
            ret(i, 3) = "Steifigkeitszentrum"
            i += 1
            ret(i, 0) = "c y"
            ret(i, 1) = center.y
            ret(i, 2) = "m"
            ret(i, 3) = "Steifigkeitszentrum"
            i += 1
            ret(i, 0) = "L x"
            ret(i, 1) = boundingRectangle.Lx
            ret(i, 2) = "m"
            i += 1
            ret(i, 0) = "L y"
            ret(i, 1) = boundingRectangle.Ly
            ret(i, 2) = "m"
            i += 1
            Return ret
        End Get
    End Property
#Region "Calc"
    ''' <summary>
    ''' Forces both the stiffness solution and the load results to be recomputed on the next demand.
    ''' </summary>
    Public Sub invalidate()
        _changed = True
        _LoadCasesCalculated = False
    End Sub

    Public Sub calculate()
        If _changed = True Then
            ' A new stiffness solution makes the load-case results old.
            _LoadCasesCalculated = False
            'Overall global stiffness matrix
            Dim i As Integer
            ' Counts walls per type; proposedtype becomes the first type to reach the highest
            ' count, because the comparison is strict. Example: types A, B, B, A give B, since A
            ' reaches 2 only after B. relative follows that type's stiffnessRelative.
            Dim typeCount As New Dictionary(Of Wall.WALLTYPE, Int32)
            Dim maxCount As Int32
            Dim proposedtype As Wall.WALLTYPE
            Dim relative As Boolean

            'Check Existance of relative wall
            _isKinematic = True


            ' With no walls it returns before anything is solved, leaving _isKinematic True and
            ' _changed set.
            If walls.Count = 0 Then Exit Sub
            For Each w In walls
                If typeCount.ContainsKey(w.type) Then
                    typeCount(w.type) += 1
                Else
                    typeCount.Add(w.type, 1)
                End If
                If maxCount < typeCount(w.type) Then
                    maxCount = typeCount(w.type)
                    proposedtype = w.type
                    relative = w.stiffnessRelative
                End If
            Next

            Dim message As String = ""
            ' When the dominant type is relative and more than one type is present, every wall is
            ' set to that type. Otherwise only walls with relative stiffness are set to the
            ' dominant type, and walls with absolute stiffness keep their own.
            If relative = True Then
                'Make all types relative
                If typeCount.Count > 1 Then
                    For Each w In walls
                        w.type = proposedtype
                        If message = "" Then
                            message = "Scheibentypen wurde auf einen Typ mit absoluter Steifigkeit angepasst."
                        End If
                    Next
                End If
            Else
                'Make all types not-relative
                If typeCount.Count > 1 Then
                    For Each w In walls
                        If w.stiffnessRelative Then
                            w.type = proposedtype
                            If message = "" Then
                                message = "Scheibentypen wurde auf einen Typ mit absoluter Steifigkeit angepasst."
                            End If
                        End If
                    Next
                End If
            End If
            _areStiffnessesRelative = relative
            _relativeType = proposedtype

            ' K is the sum of each wall's global 3×3 stiffness kG. The orthogonality check
            ' compares each rounded wall angle with the first: 30° and 120° differ by 90, and 90
            ' Mod 90 = 0; 30° and 75° differ by 45, which clears the flag.
            K = Matrix(Of Double).Build.Dense(3, 3)
            _isWallSystemOrthogonal = True
            'global stiffness
            Dim alphaI As Double = 0
            Dim firstWall As Boolean = True
            For Each w In _walls
                K = K.Add(w.kG)
                'Check, Whether the wall directions differ 90°
                If firstWall Then
                    ' The reference angle is rounded to 5 decimals like the compared angles, so
                    ' that walls at 30° and 120° computed from coordinates still differ by 90°.
                    alphaI = Math.Round(w.alphaDeg, 5)
                    firstWall = False
                End If
                _isWallSystemOrthogonal = _isWallSystemOrthogonal And (Math.Round(w.alphaDeg, 5) - alphaI) Mod 90 = 0
            Next
            ' The determinant, the eigen decomposition and the rank are taken before the kinematic
            ' check, so they are set even when calculate then throws. Symmetricity.Unknown lets
            ' MathNet test symmetry itself.
            _determinant = K.Determinant
            Dim evd As Factorization.Evd(Of Double) = K.Evd(Symmetricity.Unknown)
            _rank = evd.Rank

            Dim minEigenValue As Double = 0
            Dim minEigenValueIndex As Integer
            For i = 0 To 2
                If i = 0 Then
                    minEigenValue = evd.EigenValues(i).Real
                    minEigenValueIndex = i
                Else
                    ' This keeps the eigenvalue of smallest magnitude. Its eigenvector is the
                    ' softest deformation of the storey, and it is drawn as the eigenmode. Example: eigenvalues 500, 20 and 3000 select
                    ' index 1. The starting value is set in the first pass, so zero is never
                    ' compared against.
                    If Math.Abs(minEigenValue) > Math.Abs(evd.EigenValues(i).Real) Then
                        minEigenValue = evd.EigenValues(i).Real
                        minEigenValueIndex = i
                    End If
                End If
            Next
            ' The eigenmode is built before the kinematic check, so report can draw it when the
            ' storey is kinematic.
            _eigenmode = calculateEigenForm(evd.EigenVectors.Column(minEigenValueIndex))

            ' Throwing leaves _changed set, so each later read of center runs calculate again and
            ' throws again.
            If Math.Abs(_determinant) <= DETERMINANT_TOLERANCE Then
                _isKinematic = True
                Throw New KinematicStructure(_determinant)
            Else
                _isKinematic = False
                Kinv = K.Inverse
                ' _changed is cleared here, before the remaining steps, so the fallback's call to
                ' calculateLoadCases does not call calculate again.
                _changed = False

                'Calculate the center of stiffness C and the weight of the individal shearWalls
                _center.x = -Kinv(2, 1) / Kinv(2, 2)
                _center.y = Kinv(2, 0) / Kinv(2, 2)
                'determine, if the walls are orthogonal to the diaphragm
                'and rotate the main axes to parells with the axes

                Dim p11 As Double = Kinv(0, 0)
                Dim p12 As Double = Kinv(0, 1)
                Dim p13 As Double = Kinv(0, 2)
                Dim p21 As Double = Kinv(1, 0)
                Dim p22 As Double = Kinv(1, 1)
                Dim p23 As Double = Kinv(1, 2)
                Dim p31 As Double = Kinv(2, 0)
                Dim p32 As Double = Kinv(2, 1)
                Dim p33 As Double = Kinv(2, 2)

                Dim tan2alpha As Double
                Dim alpha As Double
                Dim alphadegI As Double = 0

                ' When the denominator of the general formula rounds to zero, the axes follow x
                ' and y. If K(0,0) > K(1,1), tan(90°) is a very large finite number, its Atan is
                ' just under 90°, and _alphaI rounds to 180°, which is reset to 0 below. Otherwise
                ' tan 0 gives _alphaI = 90°.
                If Math.Round(Math.Abs(2 * p33 * p12 - 2 * p13 * p32), 5) = 0 Then
                    'the slope is 0 or infinite
                    'parsed to Tan as below
                    If K(0, 0) > K(1, 1) Then
                        'xAxis reaches min. stiffness
                        tan2alpha = Math.Tan(90 / 180 * Math.PI)
                    Else
                        tan2alpha = Math.Tan(0)
                    End If
                Else
                    ' A closed form in the flexibility entries, with the square root taken as
                    ' positive, which selects one of the two solutions; its denominator is the
                    ' expression tested above.
                    tan2alpha = (Math.Sqrt(p33 ^ 2 * p22 ^ 2 + (-2 * p33 * p32 * p23 - 2 * p33 ^ 2 * p11 + 2 _
                        * p13 * p33 * p31) * p22 + (4 * p33 ^ 2 * p12 - 4 * p13 * p33 * p32) * p21 + p32 ^ 2 _
                        * p23 ^ 2 + (-4 * p33 * p31 * p12 + 2 * p33 * p32 * p11 + 2 * p13 * p31 * p32) * p23 + p33 ^ 2 _
                        * p11 ^ 2 - 2 * p13 * p33 * p31 * p11 + p13 ^ 2 * p31 ^ 2) + p33 * p22 - p32 * p23 - p33 _
                        * p11 + p13 * p31) / (2 * p33 * p12 - 2 * p13 * p32)
                End If

                'calculate the angle of the main axes
                alpha = Math.Atan(tan2alpha)
                _alphaI = alpha + Math.PI / 2

                alphadegI = _alphaI * 180 / Math.PI
                alphadegI = Math.Round(alphadegI, 2)
                If alphadegI Mod 180 = 0 Then
                    If Math.Abs(Math.Round(_alphaI * 180 / Math.PI, 2)) = 180 Then
                        _alphaI = 0
                        alphadegI = 0
                    End If
                End If

                _isMainAxesXY = alphadegI Mod 90 = 0

                'Translate and rotate coordinate system to the center of stiffness
                Try
                    Dim mCTrans As Matrix(Of Double) = Matrix(Of Double).Build.Dense(3, 3)
                    mCTrans(0, 0) = 1
                    mCTrans(0, 2) = _center.y
                    mCTrans(1, 1) = 1
                    mCTrans(1, 2) = -_center.x
                    mCTrans(2, 2) = 1

                    Dim mCRot As Matrix(Of Double) = Matrix(Of Double).Build.Dense(3, 3)
                    mCRot(0, 0) = Math.Cos(-_alphaI)
                    mCRot(0, 1) = Math.Sin(-_alphaI)
                    mCRot(1, 0) = -Math.Sin(-_alphaI)
                    mCRot(1, 1) = Math.Cos(-_alphaI)
                    mCRot(2, 2) = 1

                    Dim mC As Matrix(Of Double) = mCTrans.Multiply(mCRot)

                    KI = mC.Transpose.Multiply(K).Multiply(mC)

                    _CentralStiffness(0) = KI(0, 0)
                    _CentralStiffness(1) = KI(1, 1)
                    _CentralStiffness(2) = KI(2, 2)

                Catch ex As Exception
                    'determine the central stiffness from unit load cases
                    Dim testFx As New loadcase
                    ' Fallback when the transform throws: three unit load cases at the centre are
                    ' added and solved, and each central stiffness is 1 over the matching
                    ' displacement magnitude, or infinity when that fails. Example: a displacement
                    ' of 0.002 under Fx = 1 gives a stiffness of 500.
                    testFx.Fx = 1
                    testFx.loadingPosition.x = _center.x
                    testFx.loadingPosition.y = _center.y
                    loadcases.Add("testFx", testFx)

                    Dim testFy As New loadcase
                    testFy.Fy = 1
                    testFy.loadingPosition.x = _center.x
                    testFy.loadingPosition.y = _center.y
                    loadcases.Add("testFy", testFy)

                    Dim testMz As New loadcase
                    testMz.Mz = 1
                    testMz.loadingPosition.x = _center.x
                    testMz.loadingPosition.y = _center.y
                    loadcases.Add("testMz", testMz)

                    calculateLoadCases()
                    Try
                        _CentralStiffness(0) = Math.Abs(1 / (loadcases.Item("testFx").UG(0)))
                    Catch ex0 As Exception
                        _CentralStiffness(0) = Double.PositiveInfinity
                    End Try
                    Try
                        _CentralStiffness(1) = Math.Abs(1 / loadcases.Item("testFy").UG(1))
                    Catch ex0 As Exception
                        _CentralStiffness(1) = Double.PositiveInfinity
                    End Try
                    Try
                        _CentralStiffness(2) = Math.Abs(1 / loadcases.Item("testMz").UG(2))
                    Catch ex0 As Exception
                        _CentralStiffness(2) = Double.PositiveInfinity
                    End Try

                End Try

                ' maxL is the larger rectangle side. The minimum and maximum are taken over KI,
                ' KII and the rotational stiffness divided by maxL·MAXL_FACTOR, and the relative
                ' values divide by that minimum. Example: 1000, 2000 and 25000 with maxL 10 give
                ' 25000/5 = 5000 and a minimum of 1000, so the relative values are 1, 2 and 5.
                _maxL = Math.Max(Me.boundingRectangle.Lx, Me.boundingRectangle.Ly)
                _minStiffness = Math.Min(_CentralStiffness(0), _CentralStiffness(1))
                _minStiffness = Math.Min(_minStiffness, _CentralStiffness(2) / (_maxL * MAXL_FACTOR))
                _maxStiffness = Math.Max(_CentralStiffness(0), _CentralStiffness(1))
                _maxStiffness = Math.Max(_maxStiffness, _CentralStiffness(2) / (_maxL * MAXL_FACTOR))
                _CentralRelativeStiffness(0) = _CentralStiffness(0) / _minStiffness
                _CentralRelativeStiffness(1) = _CentralStiffness(1) / _minStiffness
                _CentralRelativeStiffness(2) = _CentralStiffness(2) / (_maxL * MAXL_FACTOR) / _minStiffness
                ' These removals run on both paths, so the names testFx, testFy and testMz must
                ' not be used for real load cases.
                loadcases.Remove("testFx")
                loadcases.Remove("testFy")
                loadcases.Remove("testMz")

                'Calculate Wx und Wy
                Dim kVert As Double
                Dim kVertM1 As Double
                Dim kVertM2 As Double
                Dim wallMidpoint As Point
                ' Wx and Wy divide the sums of vertical stiffness times the squared midpoint x and
                ' y by each wall's own midpoint y or x. The coordinates are global, not relative
                ' to the stiffness centre.
                For Each w In _walls
                    kVert = w.verticalStiffness
                    wallMidpoint = w.midpoint
                    ' kVertM1 and kVertM2 are summed over all walls first, so every wall's Wx and Wy
                    ' use the totals, whatever the order of the walls.
                    kVertM1 = kVertM1 + kVert * wallMidpoint.x ^ 2
                    kVertM2 = kVertM2 + kVert * wallMidpoint.y ^ 2
                Next
                For Each w In _walls
                    wallMidpoint = w.midpoint
                    w.Wx = kVertM1 / wallMidpoint.y
                    w.Wy = kVertM2 / wallMidpoint.x
                Next

                _changed = False

            End If
        End If

    End Sub

    ''' <summary>
    ''' Treats the eigenvector as a storey displacement: each wall's local displacement is
    ''' mTRot·mTTrans·UG and its local force is kL times that, stored under the wall GUID. This is
    ''' the same path as in calculateLoadCases, but without a load.
    ''' </summary>
    Public Function calculateEigenForm(Eigenvector As Vector(Of Double)) As loadcase
        Dim res As New loadcase
        res.UG = Eigenvector

        Dim wResult As Vector(Of Double)
        Dim FL As Vector(Of Double)

        For Each w In walls
            wResult = w.mTRot.Multiply(w.mTTrans).Multiply(res.UG)
            FL = w.kL.Multiply(wResult)
            res.addResult(w.GUID, wResult, FL)
        Next
        Return res
    End Function

    ''' <summary>
    ''' If the stiffness solution is stale it runs calculate, which can throw KinematicStructure to
    ''' the caller; if nothing has changed and the loads are already done, it returns at once.
    ''' </summary>
    Public Sub calculateLoadCases()
        'calculate displacement of the storey
        If _changed = True Then
            calculate()
            _LoadCasesCalculated = False
        ElseIf _LoadCasesCalculated = True Then
            Exit Sub
        End If

        If loadcases.Count = 0 Then Throw New NoLoadCaseDefined

        ' With no walls, calculate returns with _isKinematic still True, so this exit leaves the
        ' results empty.
        If isKinematic = True Then
            Exit Sub
        End If

        Dim wResult, FL As Vector(Of Double)
        Dim loadcaseGroups As Array = [Enum].GetValues(GetType(loadcase.LoadCaseGroups))

        ' The envelopes are rebuilt from scratch, with one empty wall dictionary for every
        ' load-case group value, so lookups by group succeed even for groups without load cases.
        _minFx.Clear()
        _minFxSource.Clear()
        _maxFx.Clear()
        _maxFxSource.Clear()

        _extremeF = 0
        _extremeFWallIndex = 0
        _extremeFOverL = 0

        For Each lcg As loadcase.LoadCaseGroups In loadcaseGroups
            _minFx.Add(lcg, New Dictionary(Of Guid, Double))
            _minFxSource.Add(lcg, New Dictionary(Of Guid, String))
            _maxFx.Add(lcg, New Dictionary(Of Guid, Double))
            _maxFxSource.Add(lcg, New Dictionary(Of Guid, String))
        Next

        For Each lc As KeyValuePair(Of String, loadcase) In loadcases
            With lc.Value
                ' Each load case is solved four times, with eccentricity factors (−1,−1), (−1,1),
                ' (1,−1) and (1,1). .UG is overwritten each time, so afterwards it holds the (1,1)
                ' solution, and addResult is called once per wall and run.
                For i1 As Integer = -1 To 1 Step 2
                    For i2 As Integer = -1 To 1 Step 2
                        'i1=x; i2=y
                        'Calculate Loadcase i1 (in x-Direction) i2 (y-Direction)
                        'make sure to have an influence height
                        If .loadInfluenceHeight <= 0 Then
                            ' The default influence height is half the wall height plus the slab
                            ' and superstructure heights. Example: 2.85/2 + 0.25 + 4.5 = 6.175 m.
                            ' The load case keeps the automatic marker, so FG takes it from this
                            ' storey's heights on every run.
                            .loadInfluenceHeight = loadcase.LOAD_INFLUENCE_HEIGHT_AUTO
                        End If
                        ' F comes from FG at the current eccentricity, and UG = K⁻¹·F; each wall's
                        ' local displacement and force then follow as in calculateEigenForm.
                        .UG = Kinv.Multiply(.FG(i1, i2, boundingRectangle, center.x, center.y, h, hD, hA))
                        For Each w In walls
                            wResult = w.mTRot.Multiply(w.mTTrans).Multiply(.UG)
                            FL = w.kL.Multiply(wResult)

                            .addResult(w.GUID, wResult, FL)
                            ' _extremeF keeps the largest |FL(0)| over all walls, load cases and
                            ' eccentricities, together with the wall's list position and that
                            ' force per metre.
                            If Math.Abs(FL(0)) > _extremeF Then
                                _extremeF = Math.Abs(FL(0))
                                _extremeFWallIndex = walls.IndexOf(w)
                                _extremeFOverL = _extremeF / w.length
                            End If
                            ' Keeps, per group and wall, the smallest and largest wallForces value
                            ' so far and the key of the load case that gave it. The first value
                            ' for a wall is inserted; later values replace it only when strictly
                            ' lower or higher, so ties keep the earlier load case. Example: 3 from
                            ' A, −5 from B and 4 from C give min −5 (B) and max 4 (C).
                            If _minFx(.loadCaseGroup).ContainsKey(w.GUID) Then
                                If _minFx(.loadCaseGroup)(w.GUID) > .wallForces(w.GUID) Then
                                    _minFx(.loadCaseGroup)(w.GUID) = .wallForces(w.GUID)
                                    _minFxSource(.loadCaseGroup)(w.GUID) = lc.Key
                                End If
                            Else
                                _minFx(.loadCaseGroup).Add(w.GUID, .wallForces(w.GUID))
                                _minFxSource(.loadCaseGroup).Add(w.GUID, lc.Key)
                            End If
                            If _maxFx(.loadCaseGroup).ContainsKey(w.GUID) Then
                                If _maxFx(.loadCaseGroup)(w.GUID) < .wallForces(w.GUID) Then
                                    _maxFx(.loadCaseGroup)(w.GUID) = .wallForces(w.GUID)
                                    _maxFxSource(.loadCaseGroup)(w.GUID) = lc.Key
                                End If
                            Else
                                _maxFx(.loadCaseGroup).Add(w.GUID, .wallForces(w.GUID))
                                _maxFxSource(.loadCaseGroup).Add(w.GUID, lc.Key)
                            End If
                        Next
                    Next
                Next
            End With
        Next

        ' Set only after every load case has finished; an exception on the way leaves it False, so
        ' the next call starts over.
        _LoadCasesCalculated = True
    End Sub

    ''' <summary>
    ''' Runs calculate when the solution is stale, so it can throw KinematicStructure; callers that
    ''' must also work for kinematic storeys wrap it in Try or read _center directly.
    ''' </summary>
    Public ReadOnly Property center As Point
        Get
            If _changed Then
                calculate()
            End If
            Return _center
        End Get
    End Property

    ''' <summary>
    ''' Midpoint of the bounding rectangle; x1 = 0, x2 = 4, y1 = −2, y2 = 3 give (2, 0.5).
    ''' </summary>
    Public ReadOnly Property boundingRectangleCenter As Point
        Get
            Dim rect As Rectangle = boundingRectangle
            Return New Point((rect.x1 + rect.x2) / 2, (rect.y1 + rect.y2) / 2)
        End Get
    End Property

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Load cases keyed by name; the key serves as the label in report and result tables and as the
    ''' source name in the envelopes.
    ''' </summary>
    Dim _loadcases As New WMDictionary(Of String, loadcase)
    ''' <summary>
    ''' Diaphragm model; in this file it only selects the introductory text of report.
    ''' </summary>
    Dim _stiffHorizontalDiaphragm As diaphragmTypes = diaphragmTypes.rigid

    ''' <summary>
    ''' Envelope per load-case group, mapping group → wall GUID → smallest force, plus the key of
    ''' the load case it came from; _maxFx and _maxFxSource hold the largest.
    ''' </summary>
    Dim _minFx As New Dictionary(Of loadcase.LoadCaseGroups, Dictionary(Of Guid, Double))
    Dim _minFxSource As New Dictionary(Of loadcase.LoadCaseGroups, Dictionary(Of Guid, String))
    ''' <summary>
    ''' Largest absolute local force from the last calculateLoadCases, the list position of its
    ''' wall, and that force per metre.
    ''' </summary>
    Dim _extremeF As Double
    Dim _extremeFWallIndex As Double
    Dim _extremeFOverL As Double
    Dim _maxFx As New Dictionary(Of loadcase.LoadCaseGroups, Dictionary(Of Guid, Double))
    Dim _maxFxSource As New Dictionary(Of loadcase.LoadCaseGroups, Dictionary(Of Guid, String))
#End Region

End Class
End Namespace
