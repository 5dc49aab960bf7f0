Imports System.Globalization

Namespace ShearWalls
''' <summary>
''' Evaluates an arithmetic expression with numbers (a dot as decimal sign), + - * / ^ (right
''' associative, binding tighter than a sign), parentheses and variables in braces, e.g.
''' "{length}^1.5". An unknown variable or a malformed expression throws a FormatException.
''' </summary>
Public Class wmEvaluate
    ''' <summary>
    ''' Names are matched ignoring case, so {Length} and {length} read the same value; addvariable
    ''' overwrites an existing name.
    ''' </summary>
    Private ReadOnly p_variables As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' p_text and p_pos are the parse state shared by every recursive method; evaluate resets them
    ''' on each call.
    ''' </summary>
    Private p_text As String
    Private p_pos As Integer

    Public Sub addvariable(variable As String, value As Double)
        p_variables(variable) = value
    End Sub

    Public Function evaluate(expression As String) As Double
        p_text = expression
        p_pos = 0
        ' sum is the lowest precedence level; whatever it leaves unread is an error, e.g. "2 3"
        ' stops before the 3 and throws.
        Dim result = sum()
        skipSpaces()
        If p_pos < p_text.Length Then Throw New FormatException(String.Format("Unexpected '{0}' in '{1}'", p_text(p_pos), p_text))
        Return result
    End Function

    Private Sub skipSpaces()
        While p_pos < p_text.Length AndAlso Char.IsWhiteSpace(p_text(p_pos))
            p_pos += 1
        End While
    End Sub

    ''' <summary>
    ''' Skips leading whitespace, then consumes c only if it is the next character; otherwise p_pos
    ''' stays after the spaces.
    ''' </summary>
    Private Function accept(c As Char) As Boolean
        skipSpaces()
        If p_pos < p_text.Length AndAlso p_text(p_pos) = c Then
            p_pos += 1
            Return True
        End If
        Return False
    End Function

    Private Function sum() As Double
        Dim value = product()
        ' The loop makes + and - left associative: "8-3-2" gives (8-3)-2 = 3.
        Do
            If accept("+"c) Then
                value += product()
            ElseIf accept("-"c) Then
                value -= product()
            Else
                Return value
            End If
        Loop
    End Function

    Private Function product() As Double
        Dim value = signed()
        Do
            If accept("*"c) Then
                value *= signed()
            ElseIf accept("/"c) Then
                ' Division by zero follows Double rules and yields Infinity or NaN rather than
                ' throwing.
                value /= signed()
            Else
                Return value
            End If
        Loop
    End Function

    Private Function signed() As Double
        ' A sign wraps the whole signed() call, power included, so "-2^2" gives -(2^2) = -4.
        If accept("-"c) Then Return -signed()
        If accept("+"c) Then Return signed()
        Dim value = primary()
        ' The exponent is parsed by signed() again, so "2^3^2" gives 2^9 = 512 and "2^-1" gives
        ' 0.5.
        If accept("^"c) Then Return value ^ signed()
        Return value
    End Function

    Private Function primary() As Double
        If accept("("c) Then
            Dim value = sum()
            If Not accept(")"c) Then Throw New FormatException("Missing ')' in " & p_text)
            Return value
        End If
        If accept("{"c) Then
            ' The name runs to the next "}" and is trimmed, so "{ length }" finds the variable
            ' length.
            Dim close = p_text.IndexOf("}"c, p_pos)
            If close < 0 Then Throw New FormatException("Missing '}' in " & p_text)
            Dim name = p_text.Substring(p_pos, close - p_pos).Trim
            p_pos = close + 1
            If Not p_variables.ContainsKey(name) Then Throw New FormatException("Unknown variable {" & name & "}")
            Return p_variables(name)
        End If
        skipSpaces()
        Dim start = p_pos
        ' Only digits and dots are scanned, with no exponent or sign; "1.2.3" is read whole and
        ' then fails to parse.
        While p_pos < p_text.Length AndAlso (Char.IsDigit(p_text(p_pos)) OrElse p_text(p_pos) = "."c)
            p_pos += 1
        End While
        Dim number As Double
        ' An empty substring, as in "2*" or "abc", also fails here; start in the message is a
        ' zero-based character index.
        If Not Double.TryParse(p_text.Substring(start, p_pos - start), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, number) Then
            Throw New FormatException(String.Format("Number expected at {0} in '{1}'", start, p_text))
        End If
        Return number
    End Function
End Class
End Namespace
