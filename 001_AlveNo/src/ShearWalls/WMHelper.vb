Namespace ShearWalls
Public Class WMHelper
    ''' <summary>
    ''' Rounds to the given number of significant figures, e.g. 1234.5 with 3 gives 1230 and
    ''' 0.012345 with 2 gives 0.012. Zero, infinity and NaN are returned as they are.
    ''' </summary>
    Public Shared Function SetSigFigs(value As Double, digits As Integer) As Double
        If value = 0 OrElse Double.IsInfinity(value) OrElse Double.IsNaN(value) Then Return value
        Dim exponent = digits - 1 - CInt(Math.Floor(Math.Log10(Math.Abs(value))))
        If exponent >= 0 Then Return Math.Round(value * 10 ^ exponent) / 10 ^ exponent
        Return Math.Round(value / 10 ^ -exponent) * 10 ^ -exponent
    End Function

    ''' <summary>
    ''' SetSigFigs as text in the current culture, without an exponent for ordinary sizes.
    ''' </summary>
    Public Shared Function SetSigFigsString(value As Double, digits As Integer) As String
        Return SetSigFigs(value, digits).ToString()
    End Function

    ''' <summary>
    ''' A colour running through the hues from blue (0) over cyan, green and yellow to red (1);
    ''' fractions outside 0..1 are held at the ends.
    ''' </summary>
    Public Shared Function rainbowColor(fraction As Double) As System.Windows.Media.Color
        Dim hue = 4 * (1 - Math.Max(0, Math.Min(1, fraction)))
        Dim part = hue - Math.Floor(hue)
        Dim up = CByte(255 * part), down = CByte(255 * (1 - part))
        Select Case Math.Floor(hue)
            Case 0 : Return System.Windows.Media.Color.FromRgb(255, up, 0)
            Case 1 : Return System.Windows.Media.Color.FromRgb(down, 255, 0)
            Case 2 : Return System.Windows.Media.Color.FromRgb(0, 255, up)
            Case 3 : Return System.Windows.Media.Color.FromRgb(0, down, 255)
            Case Else : Return System.Windows.Media.Color.FromRgb(0, 0, 255)
        End Select
    End Function
End Class
End Namespace
