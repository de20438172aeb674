''' <summary>
''' Each test sets a gauge up through its public properties, as a form does, and reads what
''' DrawToBitmap paints at the default 240x20 size.
''' </summary>
Public Class ProBarGaugeTests

    ''' <summary>
    ''' The bitmap is exactly the control's size, so bitmap pixel coordinates equal control
    ''' coordinates in every assertion below.
    ''' </summary>
    Private Shared Function Render(ByVal gauge As ProBarGauge) As Bitmap
        Dim bmp As New Bitmap(gauge.Width, gauge.Height)
        gauge.DrawToBitmap(bmp, New Rectangle(0, 0, gauge.Width, gauge.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' Left and right x of the pixels painted in ForeColor Blue, or -1 when there are none.
    ''' </summary>
    Private Shared Function InkSpan(ByVal bmp As Bitmap) As Integer()
        ' Columns are scanned left to right, so span(0) is fixed at the first column holding a
        ' matching pixel and span(1) ends at the last one. The thresholds accept antialiased text
        ' pixels that are mostly blue but reject the white background, where R and G are 255.
        Dim span() As Integer = {-1, -1}
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                Dim c As Color = bmp.GetPixel(x, y)
                If c.B > 150 AndAlso c.R < 100 AndAlso c.G < 100 Then
                    If span(0) = -1 Then span(0) = x
                    span(1) = x
                End If
            Next
        Next
        Return span
    End Function

    ''' <summary>
    ''' With both gradient colours equal, every gradient mode fills one flat colour, so the tests
    ''' can compare exact ARGB values.
    ''' </summary>
    Private Shared Function Solid(ByVal barColor As Color) As ProBarGauge
        Return New ProBarGauge With {.GradientMode = ProBarGauge.GradientModeEnum.Horizontal,
            .GradientColor1 = barColor, .GradientColor2 = barColor}
    End Function

    <Fact>
    Public Sub ValueDrawsTheBarInProportionToMaxValue()
        Dim gauge As ProBarGauge = Solid(Color.Red)
        gauge.Value = 25
        Dim bmp As Bitmap = Render(gauge)
        ' A quarter of the full value puts the bar's end between x 55 and 58, so red at 55 and the
        ' white background at 58 pin the end to within a few pixels.
        Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(55, 10).ToArgb)
        Assert.Equal(Color.White.ToArgb, bmp.GetPixel(58, 10).ToArgb)
    End Sub

    <Fact>
    Public Sub ValueClampsAndMaxValueStaysPositive()
        Dim gauge As ProBarGauge = Solid(Color.Red)
        gauge.Value = 150
        ' A Value above MaxValue (100 by default, as this assertion shows) clamps to MaxValue, and
        ' one below 0 clamps to 0.
        Assert.Equal(100, gauge.Value)
        gauge.Value = -5
        Assert.Equal(0, gauge.Value)
        gauge.MaxValue = 0
        ' The smallest MaxValue the setter keeps is 1, so Value 1 then means a full bar, and x 230
        ' near the right end must be red.
        Assert.Equal(1, gauge.MaxValue)
        gauge.Value = 1
        Assert.Equal(Color.Red.ToArgb, Render(gauge).GetPixel(230, 10).ToArgb)
    End Sub

    <Fact>
    Public Sub ZeroValueDrawsNeitherBarNorOverlay()
        Dim gauge As New ProBarGauge With {.ForeColor = Color.Blue, .Value = 0,
            .OverlayStyle = ProBarGauge.OverlayStyleEnum.Percent, .TextAlign = ProBarGauge.TextAlignEnum.Left}
        Dim bmp As Bitmap = Render(gauge)
        ' The scan leaves out a 3-pixel margin at each edge and checks that no bar and no
        ' percentage text is painted inside it.
        For x As Integer = 3 To 236
            For y As Integer = 3 To 16
                Assert.Equal(Color.White.ToArgb, bmp.GetPixel(x, y).ToArgb)
            Next
        Next
    End Sub

    <Fact>
    Public Sub GradientModesFillFromColor1ToColor2InTheirDirection()
        Dim gauge As New ProBarGauge With {.GradientColor1 = Color.Red, .GradientColor2 = Color.Blue, .Value = 100}
        ' A point at each mode's start, which must be mostly GradientColor1, and one at its end.
        Dim cases(,) As Object = {
            {ProBarGauge.GradientModeEnum.Horizontal, New Point(2, 10), New Point(233, 10)},
            {ProBarGauge.GradientModeEnum.Vertical, New Point(100, 1), New Point(100, 18)},
            {ProBarGauge.GradientModeEnum.ForwardDiagonal, New Point(2, 1), New Point(233, 18)},
            {ProBarGauge.GradientModeEnum.BackWardDiagonal, New Point(233, 1), New Point(2, 18)}}
        ' Each row holds the mode, a point near its start and a point near its end: Vertical runs
        ' top to bottom, ForwardDiagonal from top left to bottom right and BackWardDiagonal from
        ' top right to bottom left.
        For i As Integer = 0 To cases.GetUpperBound(0)
            ' The Object array elements are converted late-bound to the enum and, below, to Point.
            gauge.GradientMode = cases(i, 0)
            Dim bmp As Bitmap = Render(gauge)
            Dim first As Color = bmp.GetPixel(cases(i, 1).X, cases(i, 1).Y)
            Dim last As Color = bmp.GetPixel(cases(i, 2).X, cases(i, 2).Y)
            ' CInt widens R before the subtraction; Byte minus Byte stays a Byte in Visual Basic
            ' and would overflow when B exceeds R.
            Assert.True(CInt(first.R) - first.B > 150, gauge.GradientMode.ToString & " start " & first.ToString)
            Assert.True(CInt(last.B) - last.R > 150, gauge.GradientMode.ToString & " end " & last.ToString)
        Next

        ' HighLight: bands from GradientColor1 at the top and bottom edges to a solid GradientColor2
        ' strip over the seam at y 9 and 10.
        gauge.GradientMode = ProBarGauge.GradientModeEnum.HighLight
        Dim hl As Bitmap = Render(gauge)
        Assert.Equal(Color.Blue.ToArgb, hl.GetPixel(100, 9).ToArgb)
        Assert.Equal(Color.Blue.ToArgb, hl.GetPixel(100, 10).ToArgb)
        Assert.True(hl.GetPixel(100, 2).R > 200 AndAlso hl.GetPixel(100, 17).R > 200)
        ' Red fades toward the central strip from both sides: y 5 is redder than y 7, and y 14 is
        ' redder than y 12.
        Assert.True(hl.GetPixel(100, 5).R > hl.GetPixel(100, 7).R)
        Assert.True(hl.GetPixel(100, 14).R > hl.GetPixel(100, 12).R)
    End Sub

    <Fact>
    Public Sub EachPresetSetsItsOwnColoursAndNoneKeepsThem()
        Dim gauge As New ProBarGauge With {.GradientColor1 = Color.Red, .GradientColor2 = Color.Blue,
            .GradientPreset = ProBarGauge.GradientPresetEnum.None}
        ' Preset None must leave the colours set just before it unchanged.
        Assert.Equal(Color.Red, gauge.GradientColor1)
        Assert.Equal(Color.Blue, gauge.GradientColor2)

        ' GradientColor1 and GradientColor2 of WindowsGreen through Steel, in the enum's order.
        Dim pairs() As Color = {Color.MintCream, Color.LimeGreen, Color.White, Color.Black,
            Color.PowderBlue, Color.DodgerBlue, Color.MistyRose, Color.Brown, Color.PapayaWhip,
            Color.DarkGoldenrod, Color.Honeydew, Color.DarkGreen, Color.Linen, Color.Orange,
            Color.LavenderBlush, Color.Purple, Color.SeaShell, Color.Red, Color.WhiteSmoke, Color.LightSlateGray}
        ' The integer converts implicitly to the preset enum; preset n reads pairs(2n-2) and
        ' pairs(2n-1), so preset 1 gives MintCream and LimeGreen and preset 10 gives WhiteSmoke
        ' and LightSlateGray.
        For preset As Integer = 1 To 10
            gauge.GradientPreset = preset
            Assert.Equal(pairs(2 * preset - 2), gauge.GradientColor1)
            Assert.Equal(pairs(2 * preset - 1), gauge.GradientColor2)
        Next
        ' The bar is painted in the colours the preset set: Steel's strip is LightSlateGray.
        Assert.Equal(Color.LightSlateGray.ToArgb, Render(gauge).GetPixel(20, 9).ToArgb)
    End Sub

    <Fact>
    Public Sub SegmentedCutsBackColorGapsIntoTheBar()
        Dim gauge As ProBarGauge = Solid(Color.Red)
        gauge.Value = 100
        gauge.Segmented = True
        gauge.SegmentSize = 6
        gauge.SegmentGap = 1
        Dim bmp As Bitmap = Render(gauge)
        ' With size 6 and gap 1 the pattern repeats every 7 pixels, so the gaps fall at x = 6 +
        ' 7k, up to 230 = 6 + 7 * 32. Red on both neighbours proves each gap is one pixel wide.
        For Each x As Integer In {6, 13, 20, 230}
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(x, 10).ToArgb)
            Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(x - 1, 10).ToArgb)
            Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(x + 1, 10).ToArgb)
        Next
        ' Size and gap both 0 must still finish painting, with the bar left whole.
        gauge.SegmentSize = 0
        gauge.SegmentGap = 0
        ' With zero size and gap, a segment step would not advance, so rendering runs on a worker
        ' task and Wait(10000) turns a hang into a failed assertion instead of a stuck test run.
        Dim noGaps As Task(Of Bitmap) = Task.Run(Function() Render(gauge))
        Assert.True(noGaps.Wait(10000))
        Assert.Equal(Color.Red.ToArgb, noGaps.Result.GetPixel(6, 10).ToArgb)
    End Sub

    <Fact>
    Public Sub SegmentSizeAndGapOutOfRangeAreIgnored()
        ' Setting 240 and 120 leaves the defaults 6 and 1 in place, while 239 and 119 are kept, so
        ' the accepted range ends just below 240 and 120.
        Dim gauge As New ProBarGauge With {.SegmentSize = 240, .SegmentGap = 120}
        Assert.Equal(6, gauge.SegmentSize)
        Assert.Equal(1, gauge.SegmentGap)
        gauge.SegmentSize = 239
        gauge.SegmentGap = 119
        Assert.Equal(239, gauge.SegmentSize)
        Assert.Equal(119, gauge.SegmentGap)
    End Sub

    <Fact>
    Public Sub BorderIsDrawnOnTheChosenSidesOnly()
        ' At Value 0 no bar covers the frame, so any non-white pixel on an edge comes from the
        ' border itself.
        Dim gauge As New ProBarGauge With {.Value = 0, .BorderStyle = Border3DStyle.Raised,
            .BorderSides = Border3DSide.Top}
        Dim edges() As Point = {New Point(120, 0), New Point(0, 10), New Point(239, 10), New Point(120, 19)}
        Dim bmp As Bitmap = Render(gauge)
        Assert.NotEqual(Color.White.ToArgb, bmp.GetPixel(120, 0).ToArgb)
        ' edges(0) is the top midpoint; the rest are the left, right and bottom midpoints, which
        ' must stay white while only Top is chosen.
        For Each p As Point In edges.Skip(1)
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(p.X, p.Y).ToArgb)
        Next
        gauge.BorderSides = Border3DSide.All
        bmp = Render(gauge)
        For Each p As Point In edges
            Assert.NotEqual(Color.White.ToArgb, bmp.GetPixel(p.X, p.Y).ToArgb)
        Next
    End Sub

    <Fact>
    Public Sub PercentOverlayTracksTheBarEnd()
        Dim gauge As New ProBarGauge With {.ForeColor = Color.Blue, .Value = 25,
            .OverlayStyle = ProBarGauge.OverlayStyleEnum.Percent}
        Dim span() As Integer = InkSpan(Render(gauge))
        ' The bar ends near x 56, so ink starting between 62 and 70 shows the percentage text is
        ' placed just past the bar end and not against a fixed edge.
        Assert.InRange(span(0), 62, 70)
        Assert.InRange(span(1), 70, 100)
    End Sub

    <Fact>
    Public Sub TextAlignPlacesTheOverlay()
        Dim gauge As New ProBarGauge With {.ForeColor = Color.Blue, .Value = 25,
            .OverlayStyle = ProBarGauge.OverlayStyleEnum.Text, .OverLayText = "Hello",
            .TextAlign = ProBarGauge.TextAlignEnum.Left}
        Assert.InRange(InkSpan(Render(gauge))(0), 0, 5)
        gauge.TextAlign = ProBarGauge.TextAlignEnum.Center
        Dim span() As Integer = InkSpan(Render(gauge))
        ' The ink's midpoint must lie within 5 pixels of x 120, half the 240-pixel width.
        Assert.InRange((span(0) + span(1)) \ 2, 115, 125)
        gauge.TextAlign = ProBarGauge.TextAlignEnum.Right
        span = InkSpan(Render(gauge))
        Assert.InRange(span(0), 190, 235)
        Assert.InRange(span(1), 232, 239)
        ' Track pins the text to the right edge once it no longer fits after the bar.
        gauge.TextAlign = ProBarGauge.TextAlignEnum.Track
        gauge.Value = 95
        ' At Value 95 there is no room after the bar, so Track must give the same span as Right;
        ' Assert.Equal compares the two arrays element by element.
        Assert.Equal(span, InkSpan(Render(gauge)))
    End Sub

    <Fact>
    Public Sub OverlayStyleAndFontChooseWhatIsDrawn()
        Dim gauge As New ProBarGauge With {.ForeColor = Color.Blue, .Value = 25,
            .OverlayStyle = ProBarGauge.OverlayStyleEnum.Value, .TextAlign = ProBarGauge.TextAlignEnum.Left}
        Dim valueSpan() As Integer = InkSpan(Render(gauge))
        gauge.OverlayStyle = ProBarGauge.OverlayStyleEnum.Percent
        Dim percentSpan() As Integer = InkSpan(Render(gauge))
        ' With left alignment both strings start at the same place, so "25%" must end more than 3
        ' pixels to the right of "25".
        Assert.True(percentSpan(1) > valueSpan(1) + 3, "25% is wider than 25")
        gauge.Font = New Font(gauge.Font.FontFamily, 12)
        ' Text drawn with the 12-point font must end more than 3 pixels further right than the
        ' percentage drawn before.
        Assert.True(InkSpan(Render(gauge))(1) > percentSpan(1) + 3, "a larger Font draws wider")

        gauge.OverlayStyle = ProBarGauge.OverlayStyleEnum.None
        ' -1 means InkSpan found no blue pixel, so style None draws nothing even though Value is
        ' 25.
        Assert.Equal(-1, InkSpan(Render(gauge))(0))
        gauge.OverlayStyle = ProBarGauge.OverlayStyleEnum.Text
        ' Style Text draws nothing while OverLayText still has its default value, and again once
        ' it is set to "".
        Assert.Equal(-1, InkSpan(Render(gauge))(0))
        gauge.OverLayText = ""
        Assert.Equal(-1, InkSpan(Render(gauge))(0))
    End Sub

    <Fact>
    Public Sub DesignerHidesInheritedPropertiesAndDescribesItsOwn()
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(New ProBarGauge)
        For Each name As String In {"Padding", "BackgroundImage", "BackgroundImageLayout", "ContextMenuStrip",
                "RightToLeft", "AllowDrop", "Margin", "MaximumSize", "MinimumSize"}
            ' Inherited layout and behaviour properties must report IsBrowsable False, so the
            ' designer's property grid hides them.
            Assert.False(props(name).IsBrowsable, name)
        Next
        Dim own As Integer = 0
        For Each p As PropertyDescriptor In props
            ' A ComponentType of ProBarGauge selects the properties the gauge itself declares;
            ' hidden ones drop out through IsBrowsable.
            If p.ComponentType Is GetType(ProBarGauge) AndAlso p.IsBrowsable Then
                own += 1
                Assert.Contains(p.Category, {"Appearance", "Behavior"})
                Assert.NotEmpty(p.Description)
            End If
        Next
        ' Adding or hiding a browsable property on the gauge changes this count, and each new one
        ' needs the Appearance or Behavior category and a description.
        Assert.Equal(16, own)
    End Sub

    <Fact>
    Public Sub RoundCornersPaintsTheBitmapInPlaceOfTheFrame()
        Dim gauge As ProBarGauge = Solid(Color.Red)
        gauge.BorderStyle = Border3DStyle.Raised
        gauge.RoundCorners = True
        gauge.Value = 50
        ' The resource is loaded from the control's own assembly by the base name
        ' ProGauge.Resources; GetObject returns an Object that converts implicitly to Bitmap.
        Dim art As Bitmap = New Resources.ResourceManager("ProGauge.Resources",
            GetType(ProBarGauge).Assembly).GetObject("progRoundBG")
        Dim bmp As Bitmap = Render(gauge)
        ' Both right-hand corners and x 200, past the half-length bar, must match the artwork
        ' pixel for pixel, so the bitmap is painted where the Raised border would otherwise be
        ' drawn.
        For Each p As Point In {New Point(239, 0), New Point(239, 19), New Point(200, 10)}
            Assert.Equal(art.GetPixel(p.X, p.Y).ToArgb, bmp.GetPixel(p.X, p.Y).ToArgb)
        Next
        ' Inside the bar the red fill is painted over the artwork.
        Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(50, 10).ToArgb)
    End Sub

End Class
