' Gives a volume for a Triangle base and three values iA, iB and iC: the base area times the gap
' between the largest and smallest of the three.
Namespace Geom
Public Class TriangularPrism
    Public base As Triangle
    Public iA As Double
    Public iB As Double
    Public iC As Double

    Public Sub New()
        base = New Triangle
    End Sub

    Public Sub New(a As Point, b As Point, c As Point, iA As Double, iB As Double, iC As Double)
        Me.New()
        base.A = a
        base.B = b
        base.C = c
        Me.iA = iA
        Me.iB = iB
        Me.iC = iC
    End Sub

    Public Sub New(base As Triangle, iA As Double, iB As Double, iC As Double)
        Me.New()
        Me.base = base
        Me.iA = iA
        Me.iB = iB
        Me.iC = iC
    End Sub

    Public Function Volume() As Double
        Dim Ah = Me.base.Area
        ' For iA=2, iB=5 and iC=3 the height is 3, so a base area of 4 gives 12.
        Dim height = Math.Max(iA, Math.Max(iB, iC)) - Math.Min(iA, Math.Min(iB, iC))
        Volume = Ah * height
    End Function
End Class
End Namespace
