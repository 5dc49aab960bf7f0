Imports AlveNo.ShearWalls

Public Class StoreyTests
    <Fact>
    Public Sub CalculateFindsCentreOfStiffness()
        Dim s As New Storey
        s.addWall(0, 0, 4, 0)
        s.addWall(0, 0, 0, 3)
        s.addWall(4, 0, 4, 3)
        s.addWall(0, 3, 4, 3)
        s.calculate()
        Assert.Equal(2.0, s.center.x, 6)
        Assert.Equal(1.5, s.center.y, 6)
    End Sub
End Class
