' Wraps another DocumentPaginator so that each page it hands out is the wrapped page with a header
' line, a footer line, a fixed vector mark and, optionally, a rotated creator note drawn over it.
' The constructor reads the header and footer texts and their vertical margins from the source
' FlowDocument's resources, falling back to defaults. It also copies every resource into a
' string-keyed dictionary. GetPage fetches the inner page, draws each layer into its own
' DrawingVisual and stacks them in a ContainerVisual that becomes a new DocumentPage with the
' inner page's size and boxes. Page count, page size and source all pass through to the wrapped
' paginator, so pagination itself stays there.
Option Explicit On
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows
Public Class DocumentPaginatorWrapper
    Inherits DocumentPaginator
    ''' <summary>
    ''' The wrapped paginator; Source reads through it, so it must be set before anything asks for
    ''' Source.
    ''' </summary>
    Private m_Paginator As DocumentPaginator
    Sub New(ByVal paginator As DocumentPaginator)
        ' Assigned first because the TryCast below reads Source, which returns m_Paginator.Source.
        m_Paginator = paginator
        'Header/Footer

        Dim flwDocument As FlowDocument = TryCast(Source, FlowDocument)
        ' A string resource keyed "headerLeft" in the document overrides this default; the braces
        ' are left as they are here and handed to replacePlaceholders when each page is drawn.
        p_header.Left = CStr(getEntry(flwDocument, "headerLeft", "Seite: {p}"))
        p_header.Center = CStr(getEntry(flwDocument, "headerCenter"))
        p_header.Right = CStr(getEntry(flwDocument, "headerRight"))
        ' The numeric default travels through getEntry's String parameter, so 10 arrives as "10"
        ' and CDbl turns it into 10.0; a resource value goes through the same CDbl. The margin is
        ' in millimetres and is converted to page units in GetPage.
        p_header.verticalMargin_mm = CDbl(getEntry(flwDocument, "headerVerticalMargin", 10))

        p_footer.Left = CStr(getEntry(flwDocument, "footerLeft"))
        p_footer.Center = CStr(getEntry(flwDocument, "footerCenter"))
        ' The footer's right part defaults to a date placeholder; the other footer parts default
        ' to empty text.
        p_footer.Right = CStr(getEntry(flwDocument, "footerRight", "{d:dd.MM.yyyy}"))
        p_footer.verticalMargin_mm = CDbl(getEntry(flwDocument, "footerVerticalMargin", 10))

        'Resources auslesen
        Try
            ' The whole loop sits in one Try, so an exception partway keeps the entries already
            ' copied and drops the rest; with no FlowDocument nothing is copied.
            For Each key In flwDocument.Resources.Keys
                ' Every key is taken by its text, so a style keyed by its type is copied too; of two
                ' keys with the same text, the later one stays.
                p_resCollection(key.ToString) = flwDocument.Resources(key)
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Looks up a single resource key and returns the stored object unconverted, so the caller
    ''' chooses CStr or CDbl. A missing key, or any exception such as a Nothing document, gives
    ''' DefaultValue, which is the empty string when the caller passes none.
    ''' </summary>
    Private Function getEntry(flowDocument As FlowDocument, Key As String, Optional DefaultValue As String = "") As Object
        Try
            If flowDocument.Resources.Contains(Key) Then
                Return flowDocument.Resources(Key)
            Else
                Return DefaultValue
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Filled once in the constructor; GetPage reads it only for the creatorModule and
    ''' creatorVersion keys.
    ''' </summary>
    Private p_resCollection As New Generic.Dictionary(Of String, Object)

    ''' <summary>
    ''' Created at declaration; VB runs field initializers before the constructor body, so the
    ''' constructor can set their parts right away.
    ''' </summary>
    Private p_header As headerFooter = New headerFooter
    Private p_footer As headerFooter = New headerFooter

    ''' <summary>
    ''' GetPage reads header through this property on every call, so a replaced or edited header
    ''' affects every page rendered afterwards and overrides what came from the resources.
    ''' </summary>
    Property header As headerFooter
        Get
            Return p_header
        End Get
        Set(value As headerFooter)
            p_header = value
        End Set
    End Property

    ''' <summary>
    ''' Read by GetPage on every call, like header, so changes show on later pages.
    ''' </summary>
    Property footer As headerFooter
        Get
            Return p_footer
        End Get
        Set(value As headerFooter)
            p_footer = value
        End Set
    End Property

    ''' <summary>
    ''' Builds each page fresh from the inner page; nothing is cached, so every call to GetPage
    ''' redraws all layers.
    ''' </summary>
    Public Overrides Function GetPage(pageNumber As Integer) As DocumentPage
        ' The inner page supplies the Size, ContentBox and Visual that every layer below is placed
        ' against.
        Dim dp = m_Paginator.GetPage(pageNumber)
        Dim pageCont As New ContainerVisual
        Dim textDraw As New DrawingVisual
        Using headerContext As DrawingContext = textDraw.RenderOpen
            ' Header text uses the header's font family at a fixed size of 11 device-independent
            ' units, in black.
            Dim targetFont As New Typeface(header.FontFamily)
            ' The result is in device-independent units (1/96 inch). For example, 10 mm gives
            ' 10 · 96 / 25.4 ≈ 37.8.
            Dim vMargin = header.verticalMargin_mm * 96.0 / 10.0 / 2.54
            ' pageNumber is zero-based, while the number handed to replacePlaceholders is
            ' one-based: page index 0 is passed as 1.
            Dim ftLeft As New FormattedText(header.replacePlaceholders(header.Left, pageNumber + 1), Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, targetFont, 11, Brushes.Black)
            ftLeft.TextAlignment = TextAlignment.Left
            ' The vertical position is measured from the top of the page, not from the content
            ' box. Horizontally the left part starts at the content box's left edge.
            headerContext.DrawText(ftLeft, New Point(dp.ContentBox.Left, vMargin))

            Dim ftCenter As New FormattedText(header.replacePlaceholders(header.Center, pageNumber + 1), Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, targetFont, 11, Brushes.Black)
            ftCenter.TextAlignment = TextAlignment.Center
            ' With no MaxTextWidth set, Center alignment centres the text on the origin's x. For a
            ' content box from 96 to 720 that point is 408.
            headerContext.DrawText(ftCenter, New Point((dp.ContentBox.Left + dp.ContentBox.Right) / 2, vMargin))

            Dim ftRight As New FormattedText(header.replacePlaceholders(header.Right, pageNumber + 1), Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, targetFont, 11, Brushes.Black)
            ftRight.TextAlignment = TextAlignment.Right
            ' Right alignment puts the text's right edge on the origin, so this part ends flush
            ' with ContentBox.Right.
            headerContext.DrawText(ftRight, New Point(dp.ContentBox.Right, vMargin))
        End Using

        Dim bottomTextDraw As New DrawingVisual
        ' Footer size, matching the header's 11.
        Const fontsize As Double = 11

        ' Resource keys, looked up in the dictionary copied in the constructor.
        Const creatorModule As String = "creatorModule"
        Const creatorVersion As String = "creatorVersion"
        'Footer
        Dim lineheight = 0.0
        Using footerContext As DrawingContext = bottomTextDraw.RenderOpen()
            Dim footFont = New Typeface(footer.FontFamily)
            Dim ftLeft As New FormattedText(footer.replacePlaceholders(footer.Left, pageNumber + 1), Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, footFont, fontsize, Brushes.Black)
            ftLeft.TextAlignment = TextAlignment.Left

            Dim ftCenter As New FormattedText(footer.replacePlaceholders(footer.Center, pageNumber + 1), Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, footFont, fontsize, Brushes.Black)
            ftCenter.TextAlignment = TextAlignment.Center

            Dim ftRight As New FormattedText(footer.replacePlaceholders(footer.Right, pageNumber + 1), Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, footFont, fontsize, Brushes.Black)
            ftRight.TextAlignment = TextAlignment.Right

            ' The footer row is placed by its tallest part, so all three parts share one top edge.
            If lineheight < ftLeft.Height Then lineheight = ftLeft.Height
            If lineheight < ftCenter.Height Then lineheight = ftCenter.Height
            If lineheight < ftRight.Height Then lineheight = ftRight.Height

            ' The footer is measured up from the page's bottom edge, not the content box. On an A4
            ' page 1122.5 units high with a 10 mm margin (≈37.8) and a line height of 15, the
            ' row's top is at 1122.5 − 37.8 − 15 ≈ 1069.7, so its bottom sits 37.8 above the page
            ' edge.
            Dim vertical_pos = dp.Size.Height - footer.verticalMargin_mm * 96.0 / 10.0 / 2.54 - lineheight

            footerContext.DrawText(ftLeft, New Point(dp.ContentBox.Left, vertical_pos))
            footerContext.DrawText(ftCenter, New Point((dp.ContentBox.Left + dp.ContentBox.Right) / 2, vertical_pos))
            footerContext.DrawText(ftRight, New Point(dp.ContentBox.Right, vertical_pos))
        End Using

        ' Always created, but added to the page only when drawCreatorVersion is set below.
        Dim creatorVisual As New DrawingVisual
        Dim drawCreatorVersion As Boolean = False
        ' The mere presence of the key turns the note on; the version line also needs its own key
        ' with a non-empty value.
        If p_resCollection.ContainsKey(creatorModule) Then
            drawCreatorVersion = True
            Dim fnt = New Typeface("Arial")
            Dim txt = CStr(p_resCollection(creatorModule))
            txt &= Environment.NewLine
            If p_resCollection.ContainsKey(creatorVersion) AndAlso p_resCollection(creatorVersion) <> "" Then
                txt &= String.Format("V {0}", p_resCollection(creatorVersion))
            End If

            Using creatorContext As DrawingContext = creatorVisual.RenderOpen()
                ' Drawn in Arial at size 6, in black, independent of the header and footer fonts.
                Dim versionText As New FormattedText(txt, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, fnt, 6, Brushes.Black)
                Dim rtfRight As New RotateTransform
                ' After a −90° turn the text's height runs toward +x, so the block spans from
                ' CenterX to CenterX + height. Subtracting the height keeps its right edge at the
                ' fixed value for one line or two: a height of 14 puts the pivot at about 32.49
                ' and the right edge at about 46.49.
                rtfRight.CenterX = 46.48818897637796 - versionText.Height
                rtfRight.CenterY = 960
                ' A negative angle turns counterclockwise on screen, so the text reads from bottom
                ' to top, rising from y = 960.
                rtfRight.Angle = -90
                creatorContext.PushTransform(rtfRight)
                ' Drawing at the pivot makes the text's top-left corner the centre of rotation, so
                ' the block turns in place around that point.
                creatorContext.DrawText(versionText, New Point(rtfRight.CenterX, rtfRight.CenterY))
                creatorContext.Pop()
            End Using
        End If


        ' Holds a fixed set of filled shapes given in their own coordinate space; the transform
        ' set after drawing moves them onto the page.
        Dim iconVisual As New DrawingVisual

        Using iconContext As DrawingContext = iconVisual.RenderOpen
            ' The Shapes.Path objects only hold parsed Data and are never added to a visual tree;
            ' m3 is reused for each later shape.
            Dim m1 As New Shapes.Path
            ' Geometry.Parse reads path markup: M moves, H and V draw horizontal and vertical
            ' lines, L draws lines, C draws cubic Béziers and Z closes the figure. Each shape is
            ' filled black with no outline pen.
            m1.Data = Geometry.Parse("M 34.105 25.859 H 19.844 V 29.632 H 27.555 V 31.003 H 19.844 V 34.401 H 27.555 V 35.769 H 19.844 V 39.546 H 34.105 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m1.Data)
            Dim m2 As New Shapes.Path
            m2.Data = Geometry.Parse("M 34.105 52.362 H 26.395 V 50.995 H 34.105 V 47.593 H 26.395 V 46.226 H 34.105 V 42.452 H 19.844 V 56.14 H 34.105 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m2.Data)
            Dim m3 As New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 60.956 V 60.558 H 32.605 V 58.925 H 34.063 V 58.523 H 30.938 V 58.925 H 32.262 V 60.558 H 30.938 V 60.956 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            ' This markup has two closed figures; parsed geometry defaults to the EvenOdd fill
            ' rule, so the inner figure is left unfilled as a hole.
            m3.Data = Geometry.Parse("M 32.496 64.612 C 32.996 64.612 33.391 64.484 33.676 64.226 33.965 63.968 34.105 63.609 34.105 63.144 34.105 62.675 33.965 62.312 33.688 62.054 33.402 61.8 33.008 61.671 32.492 61.671 31.984 61.671 31.59 61.8 31.313 62.054 31.031 62.308 30.891 62.675 30.891 63.148 30.891 63.609 31.031 63.968 31.316 64.226 31.602 64.484 31.996 64.612 32.496 64.612 Z M 32.496 62.093 C 32.91 62.093 33.227 62.183 33.441 62.362 33.66 62.542 33.766 62.8 33.766 63.144 33.766 63.484 33.66 63.745 33.445 63.921 33.234 64.097 32.918 64.187 32.496 64.187 32.078 64.187 31.766 64.101 31.555 63.925 31.344 63.749 31.234 63.491 31.234 63.148 31.234 62.804 31.344 62.542 31.559 62.362 31.773 62.183 32.086 62.093 32.496 62.093 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 65.316 H 30.938 V 65.718 H 33.715 V 67.109 H 34.063 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 69.597 V 67.39 H 33.766 L 31.289 69.066 V 67.441 H 30.938 V 69.55 H 31.234 L 33.715 67.874 V 69.597 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 30.938 70.202 V 71.112 C 30.938 71.538 31 71.847 31.129 72.034 31.25 72.226 31.445 72.319 31.711 72.319 31.898 72.319 32.051 72.269 32.172 72.163 32.293 72.062 32.371 71.913 32.406 71.714 H 32.426 C 32.469 71.96 32.551 72.14 32.676 72.253 32.801 72.37 32.969 72.429 33.176 72.429 33.453 72.429 33.672 72.331 33.828 72.136 33.984 71.941 34.063 71.671 34.063 71.323 V 70.202 Z M 32.27 70.605 V 71.191 C 32.27 71.441 32.23 71.624 32.152 71.737 32.074 71.851 31.941 71.905 31.758 71.905 31.586 71.905 31.465 71.843 31.387 71.718 31.313 71.597 31.273 71.398 31.273 71.132 V 70.605 Z M 32.598 70.605 H 33.73 V 71.245 C 33.73 71.503 33.684 71.691 33.586 71.816 33.488 71.937 33.34 71.999 33.145 71.999 32.957 71.999 32.82 71.933 32.73 71.804 32.645 71.675 32.598 71.476 32.598 71.214 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 75.058 33.098 74.675 V 73.409 L 34.063 73.03 V 72.628 L 30.926 73.87 V 74.23 L 34.063 75.472 Z M 32.746 74.554 31.801 74.198 31.332 74.046 C 31.504 73.999 31.66 73.956 31.801 73.905 L 32.746 73.546 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 30.938 78.331 H 32.961 C 33.316 78.331 33.598 78.218 33.801 77.999 34.004 77.78 34.105 77.476 34.105 77.089 34.105 76.702 34.004 76.405 33.801 76.194 33.594 75.98 33.309 75.874 32.953 75.874 H 30.938 V 76.276 H 32.965 C 33.219 76.276 33.418 76.347 33.559 76.484 33.695 76.624 33.766 76.835 33.766 77.112 33.766 77.374 33.699 77.577 33.559 77.718 33.422 77.859 33.223 77.933 32.961 77.933 H 30.938 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 33.227 80.972 C 33.5 80.972 33.715 80.87 33.871 80.671 34.027 80.468 34.105 80.191 34.105 79.835 34.105 79.456 34.059 79.163 33.961 78.96 H 33.582 C 33.641 79.093 33.684 79.241 33.719 79.401 33.75 79.562 33.766 79.71 33.766 79.851 33.766 80.089 33.723 80.269 33.633 80.39 33.543 80.511 33.418 80.569 33.262 80.569 33.16 80.569 33.074 80.55 33.008 80.503 32.938 80.46 32.875 80.386 32.816 80.284 32.758 80.183 32.691 80.03 32.617 79.819 32.512 79.526 32.391 79.316 32.246 79.191 32.102 79.062 31.918 78.999 31.691 78.999 31.449 78.999 31.254 79.093 31.109 79.28 30.965 79.468 30.895 79.71 30.895 80.019 30.895 80.335 30.953 80.628 31.07 80.894 L 31.406 80.769 C 31.297 80.499 31.242 80.245 31.242 80.007 31.242 79.819 31.281 79.671 31.359 79.566 31.441 79.456 31.551 79.405 31.695 79.405 31.797 79.405 31.883 79.425 31.953 79.468 32.02 79.507 32.082 79.573 32.137 79.667 32.191 79.761 32.254 79.905 32.328 80.101 32.41 80.339 32.496 80.515 32.578 80.632 32.656 80.745 32.75 80.831 32.855 80.89 32.957 80.944 33.082 80.972 33.227 80.972 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 32.496 84.39 C 32.996 84.39 33.391 84.261 33.676 84.003 33.965 83.745 34.105 83.386 34.105 82.925 34.105 82.456 33.965 82.093 33.688 81.835 33.402 81.581 33.008 81.452 32.492 81.452 31.984 81.452 31.59 81.577 31.313 81.831 31.031 82.089 30.891 82.452 30.891 82.929 30.891 83.39 31.031 83.749 31.316 84.007 31.602 84.261 31.996 84.39 32.496 84.39 Z M 32.496 81.874 C 32.91 81.874 33.227 81.964 33.441 82.144 33.66 82.319 33.766 82.581 33.766 82.925 33.766 83.265 33.66 83.523 33.445 83.702 33.234 83.878 32.918 83.968 32.496 83.968 32.078 83.968 31.766 83.878 31.555 83.702 31.344 83.526 31.234 83.269 31.234 82.929 31.234 82.581 31.344 82.319 31.559 82.144 31.773 81.964 32.086 81.874 32.496 81.874 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 85.499 V 85.097 H 30.938 V 86.874 H 31.285 V 85.499 H 32.391 V 86.792 H 32.738 V 85.499 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 88.421 V 88.019 H 31.285 V 87.023 H 30.938 V 89.409 H 31.285 V 88.421 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 92.706 V 92.3 L 32.016 91.679 C 31.711 91.589 31.504 91.534 31.398 91.519 31.563 91.495 31.773 91.444 32.027 91.366 L 34.063 90.765 V 90.359 L 30.938 89.519 V 89.937 L 32.848 90.429 C 33.098 90.495 33.344 90.546 33.59 90.581 33.359 90.612 33.102 90.671 32.824 90.753 L 30.938 91.312 V 91.726 L 32.84 92.312 C 33.086 92.39 33.336 92.444 33.59 92.487 33.395 92.511 33.145 92.562 32.844 92.64 L 30.938 93.132 V 93.55 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 34.063 95.952 33.098 95.569 V 94.304 L 34.063 93.925 V 93.523 L 30.926 94.765 V 95.124 L 34.063 96.366 Z M 32.746 95.448 31.801 95.093 31.332 94.941 C 31.504 94.894 31.66 94.851 31.801 94.8 L 32.746 94.441 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 32.441 97.202 V 97.679 C 32.441 97.937 32.391 98.128 32.289 98.245 32.191 98.366 32.043 98.425 31.844 98.425 31.648 98.425 31.504 98.366 31.414 98.245 31.324 98.124 31.277 97.929 31.277 97.659 V 97.202 Z M 32.773 97.202 H 34.063 V 96.804 H 30.938 V 97.679 C 30.938 98.073 31.012 98.366 31.16 98.554 31.309 98.745 31.531 98.839 31.824 98.839 32.242 98.839 32.52 98.628 32.664 98.202 L 34.063 99.077 V 98.609 L 32.773 97.835 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path 'letztes Symbol
            m3.Data = Geometry.Parse("M 34.063 101.359 V 99.581 H 30.938 V 101.359 H 31.285 V 99.98 H 32.262 V 101.28 H 32.602 V 99.98 H 33.719 V 101.359 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            ' From here on the shapes lie in a second band of x values, roughly 25.5 to 29.6,
            ' beside the first band at roughly 30.9 to 34.1.
            m3.Data = Geometry.Parse("M 29.637 63.163 V 62.577 L 26.918 61.675 C 26.516 61.542 26.242 61.464 26.098 61.441 26.316 61.409 26.594 61.335 26.938 61.222 L 29.637 60.351 V 59.761 L 25.488 58.542 V 59.148 L 28.023 59.862 C 28.352 59.96 28.68 60.034 29.008 60.085 28.699 60.132 28.359 60.214 27.992 60.331 L 25.488 61.144 V 61.745 L 28.012 62.597 C 28.336 62.706 28.672 62.788 29.008 62.847 28.746 62.882 28.418 62.956 28.016 63.073 L 25.488 63.784 V 64.394 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 67.546 28.352 66.991 V 65.159 L 29.637 64.609 V 64.023 L 25.473 65.823 V 66.347 L 29.637 68.148 Z M 27.887 66.816 26.633 66.296 26.012 66.077 C 26.238 66.015 26.445 65.948 26.633 65.878 L 27.887 65.355 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 68.452 H 25.488 V 69.034 H 29.172 V 71.054 H 29.637 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 71.511 H 25.488 V 72.093 H 29.172 V 74.112 H 29.637 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 78.23 V 77.554 L 26.191 75.081 V 75.054 L 26.422 75.069 C 26.766 75.097 27.066 75.109 27.32 75.109 H 29.637 V 74.569 H 25.488 V 75.245 L 25.691 75.386 27.793 76.901 28.922 77.706 V 77.734 C 28.875 77.73 28.715 77.718 28.438 77.706 28.156 77.694 27.953 77.687 27.828 77.687 H 25.488 V 78.23 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 81.737 V 79.159 H 25.488 V 81.737 H 25.949 V 79.737 H 27.242 V 81.62 H 27.695 V 79.737 H 29.176 V 81.737 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 27.48 83.011 V 83.702 C 27.48 84.077 27.414 84.351 27.281 84.526 27.148 84.698 26.953 84.784 26.691 84.784 26.43 84.784 26.242 84.698 26.121 84.523 26 84.347 25.941 84.066 25.941 83.671 V 83.011 Z M 27.922 83.011 H 29.637 V 82.433 H 25.488 V 83.702 C 25.488 84.276 25.586 84.698 25.785 84.972 25.98 85.249 26.273 85.386 26.668 85.386 27.215 85.386 27.586 85.077 27.777 84.46 L 29.637 85.73 V 85.05 L 27.922 83.933 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 89.526 26 88.003 V 87.976 C 26.301 88.011 26.676 88.026 27.121 88.026 H 29.637 V 87.487 H 25.488 V 88.347 L 28.887 89.773 V 89.796 L 25.488 91.245 V 92.097 H 29.637 V 91.523 H 27.086 C 26.801 91.523 26.441 91.538 26.004 91.569 V 91.542 L 29.637 90.003 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 94.331 V 92.667 H 29.336 L 29.223 93.21 H 25.906 L 25.789 92.667 H 25.488 V 94.331 H 25.789 L 25.906 93.788 H 29.223 L 29.336 94.331 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 29.637 94.905 H 25.488 V 95.487 H 29.172 V 97.507 H 29.637 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
            m3 = New Shapes.Path
            m3.Data = Geometry.Parse("M 27.523 101.663 C 28.207 101.663 28.73 101.456 29.094 101.038 29.453 100.624 29.637 100.026 29.637 99.249 V 97.964 H 25.488 V 99.386 C 25.488 100.105 25.668 100.663 26.023 101.062 26.375 101.464 26.875 101.663 27.523 101.663 Z M 27.539 101.05 C 27.012 101.05 26.613 100.905 26.344 100.616 26.07 100.327 25.934 99.89 25.934 99.304 V 98.546 H 29.188 V 99.175 C 29.188 100.425 28.637 101.05 27.539 101.05 Z")
            iconContext.DrawGeometry(Brushes.Black, Nothing, m3.Data)
        End Using
        ' Scales x and y by 1.3333 and flips y around 1119, so larger y values end up higher on
        ' the page. For example (34.105, 25.859) lands at about (45.47, 1084.5) and y = 101.663 at
        ' about 983.5. The position is fixed and does not follow the page size.
        iconVisual.Transform = New MatrixTransform(1.3333333, 0, 0, -1.3333333, 0, 1119)

        Dim backgroundDraw As New DrawingVisual
        'Hintergrundfüllung für Container-Layer
        Using backgroundContext As DrawingContext = backgroundDraw.RenderOpen
            ' An alpha of 0 makes the fill invisible; it only lays a rectangle the size of the
            ' content box beneath the other layers.
            backgroundContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(0, 255, 255, 255)), Nothing, dp.ContentBox)
        End Using

        ' Later children draw over earlier ones, so the header, footer, mark and note all sit on
        ' top of the page content.
        pageCont.Children.Add(backgroundDraw)
        pageCont.Children.Add(dp.Visual)
        pageCont.Children.Add(textDraw)
        pageCont.Children.Add(bottomTextDraw)
        pageCont.Children.Add(iconVisual)
        ' Added last, only when the creatorModule resource was present.
        If drawCreatorVersion Then pageCont.Children.Add(creatorVisual)
        ' Keeps the inner page's size, bleed box and content box, so the page is laid out exactly
        ' like the wrapped one.
        Return New DocumentPage(pageCont, dp.Size, dp.BleedBox, dp.ContentBox)
    End Function

    Public Overrides ReadOnly Property IsPageCountValid As Boolean
        Get
            ' Taken straight from the wrapped paginator, since this wrapper never adds or removes
            ' pages.
            Return m_Paginator.IsPageCountValid
        End Get
    End Property

    ''' <summary>
    ''' Counts the pages on the wrapped paginator; the base class would ask for page Int32.MaxValue.
    ''' </summary>
    Public Overrides Sub ComputePageCount()
        ' Same page count as the inner paginator, so the page numbers passed to GetPage match its
        ' pages.
        m_Paginator.ComputePageCount()
    End Sub

    Public Overrides ReadOnly Property PageCount As Integer
        Get
            ' Read from the wrapped paginator, so the count matches the pages GetPage can fetch
            ' from it.
            Return m_Paginator.PageCount
        End Get
    End Property

    Public Overrides Property PageSize As System.Windows.Size
        Get
            Return m_Paginator.PageSize
        End Get
        Set(value As System.Windows.Size)
            ' The size is stored on the wrapped paginator; GetPage places everything from dp.Size,
            ' so later pages follow the new size.
            m_Paginator.PageSize = value
        End Set
    End Property

    Public Overrides ReadOnly Property Source As IDocumentPaginatorSource
        Get
            ' The constructor depends on this returning the wrapped paginator's source when it
            ' looks for a FlowDocument.
            Return m_Paginator.Source
        End Get
    End Property
End Class
