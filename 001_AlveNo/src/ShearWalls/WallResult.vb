' Holds one wall's computed results as a displacement vector ul and a force vector Fl, with
' shortcuts to the first entry of each.
Namespace ShearWalls
Public Class WallResult
    Private _guid As Guid
    Private _ul As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
    Private _Fl As MathNet.Numerics.LinearAlgebra.Vector(Of Double)

    Public Sub New()

    End Sub


    Public Property ul() As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
        Get
            Return _ul
        End Get
        Set(ByVal value As MathNet.Numerics.LinearAlgebra.Vector(Of Double))
            _ul = value
        End Set
    End Property

    Public Property Fl() As MathNet.Numerics.LinearAlgebra.Vector(Of Double)
        Get
            Return _Fl
        End Get
        Set(ByVal value As MathNet.Numerics.LinearAlgebra.Vector(Of Double))
            _Fl = value
        End Set
    End Property

    ''' <summary>
    ''' Reads entry 0 of Fl; an unset vector gives 0 instead of throwing, and ux follows the same
    ''' rule for ul.
    ''' </summary>
    Public ReadOnly Property Fx As Double
        Get
            If Not IsNothing(_Fl) Then
                Return _Fl(0)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property ux As Double
        Get
            If Not IsNothing(_ul) Then
                Return _ul(0)
            Else
                Return 0
            End If
        End Get
    End Property

End Class
End Namespace
