' Holds page header and footer settings and page margins. headerFooter keeps left, center and
' right texts with font and vertical-margin values, and replacePlaceholders fills {p...} with a
' page number and {d...} with the current time through String.Format. Margin stores either one
' value for all sides or four separate sides and raises marginChanged from each setter. It also
' reads and writes margins in the form (left;top;right;bottom).
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Class headerFooter
    Private p_Left As String
    Private p_Center As String
    Private p_Right As String
    Private p_VerticalMargin_mm As Double
    Private p_culture As CultureInfo
    Private p_emSize As Double = 11
    Private p_fontFamily As String = "Arial"
    Private p_fontColor As Windows.Media.Color = System.Windows.Media.Brushes.Black.Color

    Public Sub New()
        p_culture = CultureInfo.CurrentCulture
        p_VerticalMargin_mm = 10
    End Sub

    Public Sub New(Left As String, Center As String, Right As String)
        Me.New()
        p_Left = Left
        p_Center = Center
        p_Right = Right
    End Sub

    Public Sub New(Left As String, Center As String, Right As String, fontFamily As String, emSize As Double)
        Me.New()
        p_Left = Left
        p_Center = Center
        p_Right = Right
        p_fontFamily = fontFamily
        p_emSize = emSize
    End Sub

    Public Property Left As String
        Get
            Left = p_Left
        End Get
        Set(value As String)
            p_Left = value
        End Set
    End Property

    Public Property Center As String
        Get
            Center = p_Center
        End Get
        Set(value As String)
            p_Center = value
        End Set
    End Property

    Public Property Right As String
        Get
            Right = p_Right
        End Get
        Set(value As String)
            p_Right = value
        End Set
    End Property

    Public Property FontFamily As String
        Get
            FontFamily = p_fontFamily
        End Get
        Set(value As String)
            p_fontFamily = value
        End Set
    End Property

    Public Property emSize As Double
        Get
            emSize = p_emSize
        End Get
        Set(value As Double)
            p_emSize = value
        End Set
    End Property
    Public Property verticalMargin_mm As Double
        Get
            verticalMargin_mm = Me.p_VerticalMargin_mm
        End Get
        Set(value As Double)
            p_VerticalMargin_mm = value
        End Set
    End Property

    ''' <summary>
    ''' Fills page placeholders before date ones; page defaults to 0, and the date is taken from Now
    ''' at each call.
    ''' </summary>
    Public Function replacePlaceholders(text As String, Optional page As Long = 0)
        '{p} fuer Seitenzahl
        '{p+1}, {p-1}, {p+1.9}, {p:#00_#} fürs Formatieren
        '{d:MMM dd yyyy} oder {d:mm-dd-yyyy} für Datum
        text = replacePlaceholder(text, "p", page)
        text = replacePlaceholder(text, "d", Now)
        Return text
    End Function

    Private Function replacePlaceholder(text As String, placeholderKey As String, replacementValue As Object)
        ' Braces belonging to other keys are hidden as §...~ before formatting, so String.Format
        ' sees only {0...} slots, and are restored afterwards. For "Page {p} of {d:yyyy}" with
        ' page 3, pattern2 gives "Page {p} of §d:yyyy~" and pattern gives "Page {0} of §d:yyyy~".
        ' Formatting then gives "Page 3 of §d:yyyy~", and pattern3 restores "Page 3 of {d:yyyy}"
        ' for the date pass.
        Dim pattern As String = "(\{)(" & placeholderKey.ToLower & ")(.*?)(\})"
        Dim repl As String = "${1}0$3$4"
        Dim pattern2 As String = "(\{)([^" & placeholderKey.ToLower & "])(.*?)(\})"
        Dim repl2 As String = "§$2$3~"
        Dim pattern3 As String = "(\§)([^" & placeholderKey.ToLower & "])(.*?)(~)"
        Dim repl3 As String = "{$2$3}"
        ' Text without this key's placeholder is returned untouched, so its other braces never
        ' reach String.Format; matching is case-sensitive, so {P} is not replaced.
        If Regex.IsMatch(text, pattern) Then
            replacePlaceholder = String.Format(Regex.Replace(Regex.Replace(text, pattern2, repl2), pattern, repl), replacementValue)
            replacePlaceholder = Regex.Replace(replacePlaceholder, pattern3, repl3)
        Else
            replacePlaceholder = text
        End If
    End Function
End Class

Public Class Margin
    Private p_left As Double
    Private p_top As Double
    Private p_right As Double
    Private p_bottom As Double
    ''' <summary>
    ''' A negative p_all means the four sides hold separate values; zero or more means every side
    ''' getter returns p_all.
    ''' </summary>
    Private p_all As Double

    Public Event marginChanged()
    Public Sub New()
        p_left = 0
        p_top = 0
        p_right = 0
        p_bottom = 0
        p_all = -1
        RaiseEvent marginChanged()
    End Sub

    Public Sub New(all As Double)
        Me.all = all
        RaiseEvent marginChanged()
    End Sub

    Public Sub New(left, top, right, bottom)
        Me.left = left
        Me.top = top
        Me.right = right
        Me.bottom = bottom
        RaiseEvent marginChanged()
    End Sub

    Public Property ltrb As String
        Get
            Return ToString()
        End Get
        Set(value As String)
            ' Input must start with ( and end with ); anything else is ignored, and an empty
            ' string throws from First. One field sets all, while two to four fields set left and
            ' top and then right and bottom in order. Unspecified sides keep their values, fields
            ' beyond four are ignored, and fields convert to Double by the current culture.
            If value.First = "(" And value.Last = ")" Then
                Dim data() = value.Substring(1, value.Length - 2).Split(";")
                If data.Count = 1 Then all = data(0)
                If data.Count >= 2 Then
                    left = data(0) : top = data(1)
                    If data.Count >= 3 Then right = data(2)
                    If data.Count >= 4 Then bottom = data(3)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the effective side getters, so the output parses back through the four-field branch of
    ''' ltrb.
    ''' </summary>
    Overrides Function ToString() As String
        ToString = $"({left};{top};{right};{bottom})"
    End Function

    Public Property all As Double
        Get
            Return p_all
        End Get
        Set(value As Double)
            ' Every side also takes the value, so a later single-side setter, which resets p_all
            ' to -1, keeps the others: all=5 then left=2 gives (2;5;5;5).
            p_all = value : p_left = value : p_top = value
            p_right = value : p_bottom = value
            RaiseEvent marginChanged()
        End Set
    End Property

    Public Property left As Double
        Get
            Return IIf(p_all < 0, p_left, p_all)
        End Get
        Set(value As Double)
            p_all = -1 : p_left = value
            RaiseEvent marginChanged()
        End Set
    End Property

    Public Property top As Double
        Get
            Return IIf(p_all < 0, p_top, p_all)
        End Get
        Set(value As Double)
            p_all = -1 : p_top = value
            RaiseEvent marginChanged()
        End Set
    End Property

    Public Property right As Double
        Get
            Return IIf(p_all < 0, p_right, p_all)
        End Get
        Set(value As Double)
            p_all = -1 : p_right = value
            RaiseEvent marginChanged()
        End Set
    End Property

    Public Property bottom As Double
        Get
            Return IIf(p_all < 0, p_bottom, p_all)
        End Get
        Set(value As Double)
            p_all = -1 : p_bottom = value
            RaiseEvent marginChanged()
        End Set
    End Property
    ''' <summary>
    ''' Adds the effective left and right values, honouring all when it is set.
    ''' </summary>
    Public ReadOnly Property width As Double
        Get
            Return left + right
        End Get
    End Property
    Public ReadOnly Property height As Double
        Get
            Return top + bottom
        End Get
    End Property
End Class
