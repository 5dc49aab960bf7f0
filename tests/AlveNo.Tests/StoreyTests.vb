Imports AlveNo.ShearWalls

''' <summary>
''' Part 001: the storey of shear walls, its stiffness and the load cases.
''' </summary>
Public Class StoreyTests
    ''' <summary>
    ''' A 4 m x 3 m box of lightFrame walls: stiffness = length, centre (2, 1.5).
    ''' </summary>
    Private Function box() As Storey
        Dim s As New Storey
        s.addWall(0, 0, 4, 0)
        s.addWall(0, 3, 4, 3)
        s.addWall(0, 0, 0, 3)
        s.addWall(4, 0, 4, 3)
        Return s
    End Function

    <Fact>
    Public Sub CalculateGivesCentreCentralStiffnessesAndAxes()
        ' With stiffness = length, the x-walls are 4 m at y = 0 and 2 m at y = 3, and the y-walls
        ' are 3 m at x = 0 and 3 m at x = 6.
        Dim s As New Storey
        s.addWall(0, 0, 4, 0)
        s.addWall(0, 3, 2, 3)
        s.addWall(0, 0, 0, 3)
        s.addWall(6, 0, 6, 3)
        s.calculate()
        Assert.False(s.isKinematic)
        ' Centre x from the y-walls is (3·0 + 3·6) / 6 = 3; centre y from the x-walls is (4·0 +
        ' 2·3) / 6 = 1; both translational stiffnesses sum to 6.
        Assert.Equal(3.0, s.center.x, 6)
        Assert.Equal(1.0, s.center.y, 6)
        Assert.Equal(6.0, s.CentralStiffness(0), 6)
        Assert.Equal(6.0, s.CentralStiffness(1), 6)
        ' 4*1^2 + 2*2^2 + 3*3^2 + 3*3^2 about the centre.
        Assert.Equal(66.0, s.CentralStiffness(2), 6)
        Assert.True(s.isWallSystemOrthogonal)
        Assert.True(s.isOrthogonal)
        Assert.Equal(1.0, s.CentralRelativeStiffness(0), 6)
        ' The plan spans 6 m in x and 3 m in y, and maxL is the larger.
        Assert.Equal(6.0, s.maxL)
    End Sub

    <Fact>
    Public Sub UncoupledBoxStifferInYHasItsFirstAxisAlongY()
        ' 3 m x 4 m: no coupling terms, and the walls along y are the stiffer ones.
        Dim s As New Storey
        s.addWall(0, 0, 3, 0)
        s.addWall(0, 4, 3, 4)
        s.addWall(0, 0, 0, 4)
        s.addWall(3, 0, 3, 4)
        s.calculate()
        Assert.True(s.isMainAxesXY)
        ' Along x the stiffness is 3 + 3 = 6 and along y 4 + 4 = 8; CentralStiffness(0) is the
        ' larger, so the first principal axis lies along y.
        Assert.Equal(8.0, s.CentralStiffness(0), 6)
        Assert.Equal(6.0, s.CentralStiffness(1), 6)
    End Sub

    <Fact>
    Public Sub SectionModuliUseAllWallsWhateverTheirOrder()
        Dim s As New Storey, reversed As New Storey
        For Each w In box().walls
            ' The box is shifted by (1, 1) and then rebuilt in reverse order, so s.walls(0) is
            ' reversed.walls(3), and the moduli must match wall for wall.
            s.addWall(w.pStart.x + 1, w.pStart.y + 1, w.pEnd.x + 1, w.pEnd.y + 1)
        Next
        For Each w In Enumerable.Reverse(s.walls)
            reversed.addWall(w.pStart.x, w.pStart.y, w.pEnd.x, w.pEnd.y)
        Next
        s.calculate()
        reversed.calculate()
        Assert.Equal(reversed.walls(3).Wx, s.walls(0).Wx, 9)
        Assert.Equal(reversed.walls(0).Wy, s.walls(3).Wy, 9)
    End Sub

    <Fact>
    Public Sub SkewWallsAreNotOrthogonal()
        Dim s = box()
        s.addWall(1, 1, 2, 2)
        s.calculate()
        Assert.False(s.isWallSystemOrthogonal)
        Assert.False(s.isOrthogonal)
    End Sub

    <Fact>
    Public Sub RotatedBoxKeepsItsStiffnessesAlongRotatedPrincipalAxes()
        Dim c = Math.Cos(Math.PI / 6), si = Math.Sin(Math.PI / 6)
        Dim s As New Storey
        For Each w In box().walls
            ' Each end point is turned 30° about the origin: x' = x cos - y sin, y' = x sin + y
            ' cos.
            s.addWall(w.pStart.x * c - w.pStart.y * si, w.pStart.x * si + w.pStart.y * c, w.pEnd.x * c - w.pEnd.y * si, w.pEnd.x * si + w.pEnd.y * c)
        Next
        s.calculate()
        Assert.True(s.isWallSystemOrthogonal)
        Assert.False(s.isMainAxesXY)
        ' Rotation leaves the principal stiffnesses 6 and 8, in an order the test does not fix,
        ' and the torsional one 2·4·1.5² + 2·3·2² = 18 + 24 = 42; the centre (2, 1.5) turns with
        ' the walls.
        Assert.Equal({6.0, 8.0}, {Math.Round(s.CentralStiffness(0), 6), Math.Round(s.CentralStiffness(1), 6)}.OrderBy(Function(k) k).ToArray)
        Assert.Equal(42.0, s.CentralStiffness(2), 6)
        Assert.Equal(2 * c - 1.5 * si, s.center.x, 6)
    End Sub

    <Fact>
    Public Sub ParallelWallsAreKinematic()
        Dim s As New Storey
        s.addWall(0, 0, 4, 0)
        s.addWall(0, 3, 4, 3)
        ' With only walls along x nothing resists y, so calculate throws KinematicStructure with
        ' HResult 1001 and leaves isKinematic set.
        Dim ex = Assert.Throws(Of Storey.KinematicStructure)(Sub() s.calculate())
        Assert.Equal(1001, ex.HResult)
        Assert.True(s.isKinematic)
    End Sub

    <Fact>
    Public Sub PointLoadWithEccentricityGivesWallEnvelope()
        Dim s = box()
        s.loadcases.Add("W1", New loadcase(2, 1.5, 10, 0, 0))
        s.calculateLoadCases()
        ' Wind shifts the load by 10 % of Ly = 0.3 m: Mz = 3 kNm, shared by torsion 3*4*1.5/42.
        Dim data As Object(,) = s.resultData_Wall_LoadCases(True, loadcase.LoadCaseGroups.Wind)
        ' Fx = 10 at the centre splits 5 and 5 over the two x-walls; wall 0 lies 1.5 m from the
        ' centre with stiffness 4, so its torsion share is 3·4·1.5/42. Column 1 holds the value
        ' and column 2 the governing case.
        Assert.Equal(5 + 3 * 4 * 1.5 / 42, CDbl(data(0, 1)), 6)
        Assert.Equal("W1", data(0, 2))
        ' Wall 2 runs along y at x = 0, 2 m from the centre, with stiffness 3, and gets torsion
        ' only; column 4 equals column 1 divided by its 3 m length.
        Assert.Equal(3 * 3 * 2 / 42, CDbl(data(2, 1)), 6)
        Assert.Equal(CDbl(data(2, 1)) / 3, CDbl(data(2, 4)), 6)
        ' The local displacements of a wall off the origin are those the load case stored.
        Dim lc = s.loadcases("W1")
        Dim wall = s.walls(3)
        ' Wall 3, from (4, 0) to (4, 3), turns the global displacements UG into local ones, and
        ' they must equal what calculateLoadCases stored under its GUID.
        Assert.Equal(lc.wallResults(wall.GUID).ul.ToArray, wall.ul(lc.UG).ToArray)
    End Sub

    <Fact>
    Public Sub EnvelopeIsKeptPerGroupAndNamesTheGoverningLoadCase()
        Dim s = box()
        s.loadcases.Add("W1", New loadcase(2, 1.5, 10, 0, 0))
        s.loadcases.Add("W2", New loadcase(2, 1.5, -20, 0, 0))
        s.loadcases.Add("E1", New loadcase(2, 1.5, 0, 6, 0) With {.loadCaseGroup = loadcase.LoadCaseGroups.Earthquake})
        ' These results are read without calling calculateLoadCases first.
        Dim wind As Object(,) = s.resultData_Wall_LoadCases(True, loadcase.LoadCaseGroups.Wind)
        ' W2 (-20) outweighs W1 (10) by magnitude: 10 direct, plus 20·0.3 = 6 kNm of torsion
        ' shared as 6·4·1.5/42.
        Assert.Equal("W2", wind(0, 2))
        Assert.Equal(10 + 6 * 4 * 1.5 / 42, CDbl(wind(0, 1)), 6)
        Dim quake As Object(,) = s.resultData_Wall_LoadCases(True, loadcase.LoadCaseGroups.Earthquake)
        ' Earthquake: 5 % of Lx = 0.2 m, Mz = 1.2 kNm.
        Assert.Equal(1.2 * 4 * 1.5 / 42, CDbl(quake(0, 1)), 6)
        ' E1's Fy = 6 splits 3 and 3 over the y-walls; wall 0 takes only torsion, and wall 2 takes
        ' both.
        Assert.Equal(3 + 1.2 * 3 * 2 / 42, CDbl(quake(2, 1)), 6)
        Assert.Equal("E1", quake(2, 2))
        Dim all As Object(,) = s.resultData_Wall_LoadCases(False)
        ' With False the columns come as "-" and then the cases by name, E1, W1, W2, not in the
        ' order they were added.
        Assert.Equal({"-", "E1", "W1", "W2"}, Enumerable.Range(0, 4).Select(Function(i) CStr(all(0, i))).ToArray)
    End Sub

    <Fact>
    Public Sub LineAndAreaLoadsScaleWithPlanAndHeight()
        Dim s = box()
        Dim rect = s.boundingRectangle
        Dim line As New loadcase With {.forceDefinition = loadcase.forceDefinitions.lineLoad, .Fx = 2, .Fy = 1}
        ' Line loads act across the plan: Fx = 2 over Ly = 3 gives 6 and Fy = 1 over Lx = 4 gives
        ' 4; Mz about the origin, with the load at (2, 1.5), is 2·4 - 1.5·6 = -1.
        Dim f = line.FG(0, 0, rect, 2, 1.5)
        Assert.Equal(6.0, f(0), 9)
        Assert.Equal(4.0, f(1), 9)
        Assert.Equal(-2 * 3 * 1.5 + 1 * 4 * 2, f(2), 9)
        Dim area As New loadcase With {.forceDefinition = loadcase.forceDefinitions.areaLoad, .Fx = 1, .loadInfluenceHeight = loadcase.LOAD_INFLUENCE_HEIGHT_AUTO}
        ' Area loads multiply by Ly and the automatic influence height; with the default h this is
        ' 2.85/2 + 0.25 + 4.5 = 6.175, and raising h to 4.85 below gives 7.175.
        Assert.Equal(3 * (2.85 / 2 + 0.25 + 4.5), area.FG(0, 0, rect, 2, 1.5, s.h, s.hD, s.hA)(0), 9)
        s.loadcases.Add("A", area)
        s.calculateLoadCases()
        Dim data As Object(,) = s.resultData_Wall_LoadCases(True, loadcase.LoadCaseGroups.Wind)
        ' Each x-wall takes half of 3·6.175 plus its torsion share from the wind eccentricity, so
        ' it ends above half.
        Assert.True(CDbl(data(0, 1)) > 3 * 6.175 / 2)
        ' A new storey height is taken up by the automatic influence height.
        s.h = 4.85
        Dim higher As Object(,) = s.resultData_Wall_LoadCases(True, loadcase.LoadCaseGroups.Wind)
        ' There is no new calculateLoadCases call: the results are read again after h changed, and
        ' they scale by 7.175 / 6.175.
        Assert.Equal(CDbl(data(0, 1)) * 7.175 / 6.175, CDbl(higher(0, 1)), 6)
    End Sub

    <Fact>
    Public Sub LoadPositionFollowsPositionTypeAndEccentricity()
        Dim s = box()
        Dim lc As New loadcase(1, 1, 10, 0, 0)
        ' The first two arguments choose the sign of the shift: with wind's 10 %, (1, 1) moves x
        ' by +0.4 of Lx = 4, and (-1, -1) moves y by -0.3 of Ly = 3.
        Assert.Equal(1.4, lc(1, 1, s.boundingRectangle, 0, 0).x, 9)
        Assert.Equal(0.7, lc(-1, -1, s.boundingRectangle, 0, 0).y, 9)
        lc.loadingPositionType = loadcase.loadingPostionTypes.GeometricCenter
        ' GeometricCenter puts the load at the plan's middle, x = 2; StiffnessCenter starts from
        ' the given (5, 5), so y = 5 - 0.3.
        Assert.Equal(2.0, lc(0, 0, s.boundingRectangle, 0, 0).x, 9)
        lc.loadingPositionType = loadcase.loadingPostionTypes.StiffnessCenter
        Assert.Equal(4.7, lc(0, -1, s.boundingRectangle, 5, 5).y, 9)
    End Sub

    <Fact>
    Public Sub ResultDataGeneralReportsCountCentreAndPlan()
        Dim data As Object(,) = box().resultData_General
        ' Rows are wall count, centre x and y, then the plan sizes Lx and Ly.
        Assert.Equal(4, data(0, 1))
        Assert.Equal(2.0, CDbl(data(1, 1)), 6)
        Assert.Equal(1.5, CDbl(data(2, 1)), 6)
        Assert.Equal(4.0, data(3, 1))
        Assert.Equal(3.0, data(4, 1))
        ' The plan reaches x = -2 only through the end of the first wall.
        Dim s As New Storey
        s.addWall(6, 0, -2, 0)
        s.addWall(0, 0, 0, 3)
        s.addWall(4, 3, 4, 0)
        Assert.Equal(8.0, s.boundingRectangle.Lx)
        Assert.Equal(-2.0, s.boundingRectangle.xmin)
    End Sub

    <Fact>
    Public Sub InputDataRoundTrips()
        Dim s As New Storey
        ' Each row is number, caption, start x and y, end x and y, and type code; the number comes
        ' back as Long, and codes 1 and 4 come back as CLT and userdefinedStiffness.
        s.inputData_Walls = New Object(,) {{7, "A", 0, 0, 4, 0, 1}, {8, "B", 0, 0, 0, 3, 4}}
        Dim walls As Object(,) = s.inputData_Walls
        Assert.Equal(7L, walls(0, 0))
        Assert.Equal("B", walls(1, 1))
        Assert.Equal(Wall.WALLTYPE.CLT, walls(0, 6))
        Assert.Equal(Wall.WALLTYPE.userdefinedStiffness, walls(1, 6))

        ' Row: name, group, force definition, four numbers, position type, four numbers; every
        ' cell comes back as text.
        s.inputData_LoadCases = New Object(,) {{"LF1", "Erdbeben", "Linienlast", 1, 2, 3, 4, "Eigendefiniert", 5, 6, 7, 8}}
        Dim lcs As Object(,) = s.inputData_LoadCases
        Assert.Equal({"LF1", "Erdbeben", "Linienlast", "1", "2", "3", "4", "Eigendefiniert", "5", "6", "7", "8"},
                     Enumerable.Range(0, 12).Select(Function(j) CStr(lcs(0, j))).ToArray)
        Assert.Equal(loadcase.LoadCaseGroups.Earthquake, s.loadcases("LF1").loadCaseGroup)

        ' New tables after a calculation give the results of the new walls and load cases.
        Dim again = box()
        again.inputData_LoadCases = New Object(,) {{"W1", "Wind", "Punktlast", 10, 0, 0, 0, "Eigendefiniert", 2, 1.5, 0, 0}}
        ' W1 sits at the centre with no eccentricity: 10 kN splits 5 and 5 over the x-walls and 20
        ' kN gives 10, so new tables replace the old results.
        Assert.Equal(5.0, CDbl(again.resultData_Wall_LoadCases()(0, 1)), 6)
        again.inputData_LoadCases = New Object(,) {{"W1", "Wind", "Punktlast", 20, 0, 0, 0, "Eigendefiniert", 2, 1.5, 0, 0}}
        Assert.Equal(10.0, CDbl(again.resultData_Wall_LoadCases()(0, 1)), 6)
        again.inputData_Walls = New Object(,) {{1, "A", 0, 0, 4, 0, 0}, {2, "B", 0, 6, 4, 6, 0}, {3, "C", 0, 0, 0, 6, 0}, {4, "D", 4, 0, 4, 6, 0}}
        ' 4 m x 6 m: the load 1.5 m below the centre adds 30 kNm, 30*4*3/120 in the nearer wall.
        Assert.Equal(13.0, CDbl(again.resultData_Wall_LoadCases()(0, 1)), 6)

        ' Rows are label, value and unit; "h a" sets hA.
        s.inputData_Elevation = New Object(,) {{"h", 3.1, "m"}, {"h D", 0.3, "m"}, {"h a", 2, "m"}}
        Dim elevation As Object(,) = s.inputData_Elevation
        Assert.Equal(3.1, elevation(0, 1))
        Assert.Equal(2.0, s.hA)
    End Sub

    <Fact>
    Public Sub WallStiffnessFollowsType()
        Dim w As New Wall(0, 0, 4, 0)
        ' For this 4 m wall the expected stiffnesses are 4 (lightFrame), 8 (CLT) and 64
        ' (Concrete).
        Assert.Equal(4.0, w.stiffness)
        w.type = Wall.WALLTYPE.CLT
        Assert.Equal(8.0, w.stiffness, 9)
        w.type = Wall.WALLTYPE.Concrete
        Assert.Equal(64.0, w.stiffness, 9)
        w.type = Wall.WALLTYPE.userdefinedFunctionOfLength
        Assert.Equal(8.0, w.stiffness, 9)
        ' {length} is replaced by 4: 2·3²/-3 + 10 = -6 + 10 = 4; an unknown placeholder such as
        ' {width} throws FormatException.
        w.userDefinedFunctionOfLength = "2 * ({length} - 1) ^ 2 / -3 + 10"
        Assert.Equal(4.0, w.stiffness, 9)
        w.userDefinedFunctionOfLength = "{width} * 2"
        Assert.Throws(Of FormatException)(Function() w.stiffness)
        w.type = Wall.WALLTYPE.userdefinedStiffness
        ' A user-defined stiffness starts at 0; once set to 12 it stays when the type goes back to
        ' lightFrame, and kG(0, 0) of a wall along x takes all of it.
        Assert.Equal(0.0, w.stiffness)
        w.stiffness = 12
        w.type = Wall.WALLTYPE.lightFrame
        Assert.Equal(12.0, w.stiffness)
        Assert.Equal(12.0, w.kG(0, 0), 9)
    End Sub

    <Fact>
    Public Sub DescriptionsConvertBothWays()
        Dim lc As New loadcase
        ' The descriptions are German and map to the enums both ways; an unknown text throws
        ' InvalidEnumArgumentException.
        Assert.Equal({"Punktlast", "Linienlast", "Flächenlast"}, lc.forceDefinitionDescriptionArray)
        Assert.Equal("Wind", lc.loadCaseGroupDescription)
        lc.loadCaseGroupDescription = "Erdbeben"
        Assert.Equal(loadcase.LoadCaseGroups.Earthquake, lc.loadCaseGroup)
        ' Switching to earthquake sets the x eccentricity to 5 %.
        Assert.Equal(5.0, lc.relativeLoadEccentricityX)
        lc.loadingPostionTypeDescription = "Steifigkeitszentrum"
        Assert.Equal(loadcase.loadingPostionTypes.StiffnessCenter, lc.loadingPositionType)
        Assert.Equal("Mitte der Grundrissabmessungen", lc.loadingPostionTypeDescriptionArray(1))
        Assert.Throws(Of InvalidEnumArgumentException)(Sub() lc.forceDefinitionDescription = "Schneelast")
    End Sub

    <Fact>
    Public Sub LoadCaseXmlKeepsGroupAndEccentricities()
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(loadcase))
        Dim quake As New loadcase With {.loadCaseGroup = loadcase.LoadCaseGroups.Earthquake, .relativeLoadEccentricityX = 7, .relativeLoadEccentricityY = 3}
        Dim other As New loadcase With {.kmod = 0.9}
        ' Both a non-default group with its eccentricities and a default case with kmod must
        ' survive the XML round trip.
        For Each lc In {quake, other}
            Dim writer As New IO.StringWriter
            serializer.Serialize(writer, lc)
            Dim back = DirectCast(serializer.Deserialize(New IO.StringReader(writer.ToString)), loadcase)
            Assert.Equal(lc.loadCaseGroup, back.loadCaseGroup)
            Assert.Equal(lc.relativeLoadEccentricityX, back.relativeLoadEccentricityX)
            Assert.Equal(lc.relativeLoadEccentricityY, back.relativeLoadEccentricityY)
            Assert.Equal(lc.kmod, back.kmod)
        Next
    End Sub
End Class
