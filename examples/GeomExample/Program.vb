Imports System.Globalization
Imports AlveNo.Geom

''' <summary>
''' Reads two segments "ax ay bx by cx cy dx dy" from the command line and prints what the Geom
''' calls compute for them.
''' </summary>
Module Program
    ''' <summary>
    ''' Returns 1 on a wrong argument count and 0 after printing. A non-numeric argument makes
    ''' Double.Parse throw, and nothing here catches that.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length <> 8 Then
            Console.WriteLine("usage: GeomExample ax ay bx by cx cy dx dy   (segments a-b and c-d)")
            Return 1
        End If
        ' The invariant culture reads "1.5" as one and a half on any system locale. An argument
        ' like "1,5" fails.
        Dim v = args.Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray
        Dim a As New Point(v(0), v(1)), b As New Point(v(2), v(3))
        Dim c As New Point(v(4), v(5)), d As New Point(v(6), v(7))
        Console.WriteLine("segments meet:        {0}", Tools.DoSegmentsIntersect(a, b, c, d))
        Console.WriteLine("distance of c to a-b: {0:F4}", c.pointDistanceFromSegment(a, b))
        ' Only InvalidOperationException from Intersect is caught and printed with its message.
        ' Any other exception ends the program.
        Try
            Dim p = New Line(a, b).Intersect(New Line(c, d))
            Console.WriteLine("lines cross at:       {0}", p.DefinitionString)
        Catch ex As InvalidOperationException
            Console.WriteLine("lines cross at:       none ({0})", ex.Message)
        End Try
        ' The rectangle takes a's and b's coordinates in that order, and both box tests below
        ' check c-d against it.
        Dim r As New Rectangle(a.x, a.y, b.x, b.y)
        Console.WriteLine("box a-b holds c-d:    {0}", r.ContainsSegment(c, d))
        Console.WriteLine("c-d meets box a-b:    {0}", r.DoesSegmentIntersect(c, d))
        Console.WriteLine("triangle a b c area:  {0:F4}", New Triangle(a, b, c).Area())
        Return 0
    End Function
End Module
