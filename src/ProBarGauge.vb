' Draws a progress bar as a WinForms control: a 3D border or a stretched bitmap frame, a gradient
' bar whose length is Value scaled to the control width against MaxValue, optional
' background-colored gaps that cut the bar into segments, and optional overlay text. OnPaint does
' all drawing in a fixed order: frame, bar, segments, then overlay. It stores the paint Graphics
' in g before calling DrawOverlay, which reads it, so DrawOverlay only works from inside OnPaint.
' The public properties store into private fields, and most setters call Invalidate so the change
' shows on the next paint. Several inherited properties are redeclared as inert placeholders
' hidden from the designer.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Math
Imports Microsoft.VisualBasic

Public Class ProBarGauge

#Region "Class variables and Constructor"

    ''' <summary>
    ''' Held as Double so the bar length arithmetic is floating point. The Value setter keeps it
    ''' within 0 to _maxValue, but lowering MaxValue later does not re-clamp it.
    ''' </summary>
    Dim _cVal As Double = 25   'current value
    Dim _gcolor1 As Color = Color.PaleGreen
    Dim _gcolor2 As Color = Color.LimeGreen
    Dim _gradMode As GradientModeEnum = GradientModeEnum.HighLight
    Dim _segmented As Boolean = False
    ''' <summary>
    ''' Segment width and gap in pixels, read by the segment loop in OnPaint. Their setters accept
    ''' only values below the control width and half width respectively.
    ''' </summary>
    Dim _segmentSize As Double = 6
    Dim _segmentGap As Double = 1

    Dim _borderStyleID As Border3DStyle = Border3DStyle.Flat
    Dim _borderSideID As Border3DSide = Border3DSide.All
    Dim _overLayID As OverlayStyleEnum = OverlayStyleEnum.None

    Dim _roundCorners As Boolean
    ''' <summary>
    ''' Remembers the last preset chosen. Painting never reads it, only the gradient colors the
    ''' preset wrote.
    ''' </summary>
    Dim _preset As GradientPresetEnum

    Dim _maxValue As Double = 100

    ''' <summary>
    ''' Drawn only when OverlayStyle is Text. Until OverLayText is set it stays Nothing.
    ''' </summary>
    Dim _text As String
    Dim _textAlign As TextAlignEnum = TextAlignEnum.Track
    ''' <summary>
    ''' Used for the overlay text in place of the inherited Control font, which the Font property
    ''' below hides.
    ''' </summary>
    Dim _font As New Font("Tahoma", 8.25, FontStyle.Regular)
    ''' <summary>
    ''' Meaningful only while OnPaint runs: OnPaint assigns the paint Graphics here and DrawOverlay
    ''' draws with it.
    ''' </summary>
    Dim g As Graphics

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' AllPaintingInWmPaint skips the separate background-erase message, so background and bar
        ' are painted together in OnPaint.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub

#End Region

#Region "The Override OnPaint method"

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        g = e.Graphics      'set global reference to Graphics property in OnPaint event object
        Dim halfHeight As Integer
        ' Rct is the client area inset by 3 pixels on every side; a 200 by 20 control gives (3, 3,
        ' 194, 14). It bounds the background fill and sets the height of the segment gaps.
        Dim Rct As Rectangle = ClientRectangle
        Rct.Width = Rct.Width - 6
        Rct.Height = Rct.Height - 6
        Rct.X = Rct.X + 3
        Rct.Y = Rct.Y + 3

        'begin custom paint here

        If _roundCorners Then
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBilinear
            ' The bitmap is stretched over the whole client area and stands in for both the 3D
            ' border and the BackColor fill.
            e.Graphics.DrawImage(My.Resources.progRoundBG, ClientRectangle)
            'do nothing else here        
        Else
            ' The border is drawn on the full client area first, then the inset fill paints
            ' BackColor inside it without covering the 3-pixel frame.
            ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, _borderStyleID, _borderSideID)
            Using backBrush As New SolidBrush(MyBase.BackColor)
                e.Graphics.FillRectangle(backBrush, Rct)
            End Using
        End If

        ' Nothing more is drawn at zero, not even the overlay text.
        If _cVal = 0 Then Return

        halfHeight = CInt(Me.Height / 2)

        ' Example: Width 200, MaxValue 100 and Value 25 give 2 * 25 = 50, trimmed by 4 to 46.
        ' Lengths up to 6 are not trimmed, and anything under 1 becomes 1, so any nonzero value
        ' shows at least a sliver.
        Dim barLen As Double = (Me.Width / _maxValue) * _cVal
        If barLen < 1 Then barLen = 1
        If barLen > 6 Then barLen = barLen - 4

        ' HighLight is drawn as two mirrored bands. The other modes are cast straight to
        ' LinearGradientMode below, so GradientModeEnum must keep the LinearGradientMode order
        ' for those four.
        If _gradMode = GradientModeEnum.HighLight Then

            'paint the top bar accented top and botton segments here

            Dim RctBarTop As New Rectangle(2, 2, barLen, halfHeight - 2)
            ' For Height 20, halfHeight is 10. The top band covers y 2 to 9 fading color1 to
            ' color2, and the bottom band covers y 10 to 17 fading back. The 2-pixel seam at y 9
            ' in solid color2 hides the join.
            Dim RctBarBot As New Rectangle(2, halfHeight, barLen, halfHeight - 2)
            Dim RctBarSolid As New Rectangle(2, halfHeight - 1, barLen, 2)

            ' A LinearGradientBrush needs a non-empty rectangle. Height 5 rounds halfHeight to 2
            ' and gives a band height of 0, so highlight mode needs a Height of at least 6.
            Dim topBrush As New LinearGradientBrush(RctBarTop, _gcolor1, _gcolor2, LinearGradientMode.Vertical)
            Dim bottomBrush As New LinearGradientBrush(RctBarBot, _gcolor2, _gcolor1, LinearGradientMode.Vertical)
            Dim seamBrush As New SolidBrush(_gcolor2)

            ' The seam is filled last so it lies over the edges of both bands.
            e.Graphics.FillRectangle(topBrush, RctBarTop)
            e.Graphics.FillRectangle(bottomBrush, RctBarBot)
            e.Graphics.FillRectangle(seamBrush, RctBarSolid)
            topBrush.Dispose()
            bottomBrush.Dispose()
            seamBrush.Dispose()

        Else
            'Paint normal box gradient here

            Dim RctBar As New Rectangle(0, 0, barLen, Me.Height)
            ' This rectangle starts at 0,0 and spans the full Height, so in these modes the bar
            ' paints over the top and left frame, unlike the highlight bands, which start at 2.
            Dim LinGrad As New LinearGradientBrush(RctBar, _gcolor1, _gcolor2, CType(_gradMode, LinearGradientMode))   'set gradient end/start
            e.Graphics.FillRectangle(LinGrad, RctBar)
            LinGrad.Dispose()

        End If

        If _segmented = True Then

            'cut the bar up into segments if segmentation = true here

            Dim gapX As Integer = CInt(_segmentSize)
            ' With SegmentSize 6, SegmentGap 1 and barLen 46, gaps fall at x 6, 13, 20, 27, 34 and
            ' 41. The next step reaches 48 and the loop stops, so no gap is drawn past the bar
            ' end.
            While gapX < barLen
                ' Each gap is painted in BackColor from y 2, Rct.Height + 1 tall, so it erases a
                ' column of the bar to show the background through it.
                Dim gapRect As New Rectangle(gapX, 2, _segmentGap, Rct.Height + 1)
                Dim gapBrush As New SolidBrush(MyBase.BackColor)
                e.Graphics.FillRectangle(gapBrush, gapRect)
                gapBrush.Dispose()
                ' At least 1, so a size and gap of 0 still end the loop.
                gapX += Max(1, _segmentSize + _segmentGap)
            End While
        End If

        ' Drawn last so the text sits on top of the bar and the segment gaps.
        DrawOverlay()       'draw any overlay 

    End Sub

#End Region

#Region "The Private DrawOverlay Method"

    Private Sub DrawOverlay()
        'Main painting for  the TextOverlay overprinted on the bargauge

        If _overLayID = OverlayStyleEnum.None Then Return                   'do nothing if Overlay is set to none

        Dim TextSize As SizeF
        Dim textLoc As Point
        ' Reused below as the vertical offset that centers the text.
        Dim overlay As Integer = 1                              'padding offset for overlay text from border
        ' Unlike OnPaint, this length skips the minus-4 trim and the minimum of 1. It is used only
        ' by Track alignment to decide whether the text fits after the bar.
        Dim barLen As Integer = (Me.Width / _maxValue) * _cVal  'current length of the bar
        Dim overlayText As String = ""

        Select Case OverlayStyle                                'match OverLay type and set overlay text and return measure to size textrect
            Case OverlayStyleEnum.Percent
                ' Zero decimals. For example, 25 of 100 gives "25%".
                overlayText = FormatPercent(_cVal / _maxValue, 0, TriState.False, TriState.False, TriState.True)
                TextSize = g.MeasureString(overlayText, _font)
            Case OverlayStyleEnum.Value
                ' CStr of the stored Double; for example, 25 gives "25".
                overlayText = CStr(_cVal)
                TextSize = g.MeasureString(overlayText, _font)
            Case OverlayStyleEnum.Text
                overlayText = _text
                TextSize = g.MeasureString(overlayText, _font)
        End Select

        'adjust textARect Y value for vertical centering of text (approx)
        overlay = CInt((Me.Height - TextSize.Height) / 2)

        ' overlay now centers the text vertically: Height 20 and a text height of 13 give
        ' CInt(3.5) = 4. Track alignment ignores it and uses y 1.
        Select Case _textAlign                                  'handle Overlay text alignment options from OverlayTextAlign set proertyy      

            Case TextAlignEnum.Left
                textLoc = New Point(1, overlay)

            Case TextAlignEnum.Center
                ' Width 200 and text 30 wide give x 85, so the text is centered on the control
                ' regardless of bar length.
                textLoc = New Point(CInt((Me.Width / 2) - (TextSize.Width / 2)), overlay)

            Case TextAlignEnum.Right
                ' Places the text flush against the right edge of the control.
                textLoc = New Point(CInt(Me.Width - TextSize.Width), overlay)

            Case TextAlignEnum.Track                            'tag to any trackbar end emulates std. progbar % text overlays

                ' Width 200, MaxValue 100: at Value 25 with text 20 wide, 50 + 20 is under 200, so
                ' the text starts at x 55, 5 pixels past the bar's unadjusted end. At Value 95,
                ' 190 + 20 is not under 200, so the text is pinned at x 180.
                If barLen + TextSize.Width < Me.Width Then
                    textLoc = New Point(CInt(Me.Width / _maxValue * _cVal + 5), 1)
                Else
                    textLoc = New Point(CInt(Me.Width - TextSize.Width), 1)
                End If

        End Select

        ' draw the text overlay

        Using textBrush As New SolidBrush(Me.ForeColor)
            ' The text color comes from ForeColor, while the font is the control's own _font.
            g.DrawString(overlayText, _font, textBrush, textLoc)
        End Using

    End Sub

#End Region

#Region "Gauge Properties"

    ' Overridden properties and hidden base properties
#Region "Hidden inherited Control Properties"

    ''' <summary>
    ''' The getter reports True whatever is assigned, and the setter discards the value.
    ''' </summary>
    Protected Overrides Property DoubleBuffered() As Boolean
        Get
            Return True '<=== set to true or false as needed otherwise controls flicker like crazy
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Each of these declarations hides the inherited member of the same name when it is accessed
    ''' through ProBarGauge. Get returns Nothing and set discards the value, and the attributes keep
    ''' it out of the Properties window and IntelliSense.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property Padding()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set

    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property BackgroundImage()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set

    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property BackgroundImageLayout()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set

    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property ContextMenuStrip()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property RightToLeft()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property AllowDrop()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property Margin()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property MaximumSize()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Property MinimumSize()
        Get
            Return Nothing
        End Get
        Set(ByVal Value)
        End Set
    End Property

#End Region

    'Overlay Text position
    Public Enum TextAlignEnum                              '<=== Textoverlay for gauge alignment properties
        ''' <summary>
        ''' Track is the first member, so it is the enum's default value.
        ''' </summary>
        Track
        Left
        Center
        Right
    End Enum

    <Description("Sets alignment of overlay text."), Category("Appearance")> _
    Public Property TextAlign() As TextAlignEnum
        Get
            Return _textAlign
        End Get
        Set(ByVal Value As TextAlignEnum)
            _textAlign = Value
            ' Invalidate queues a repaint, so OnPaint picks up the new value on its next run.
            Invalidate()
        End Set
    End Property

    <Description("Sets the control's border style."), Category("Appearance")> _
    Public Property Font() As Font                                              '<= tweak to change this for only one font style or for custom fonts,  attributes etc
        Get
            Return _font
        End Get
        Set(ByVal Value As Font)
            _font = Value
            Invalidate()
        End Set
    End Property

    <Description("Sets the control's border style."), Category("Appearance")> _
    Public Property BorderStyle() As Border3DStyle
        Get
            Return _borderStyleID
        End Get
        Set(ByVal Value As Border3DStyle)
            _borderStyleID = Value
            Invalidate()
        End Set
    End Property

    <Description("Sets the sides of the control affected by the BorderStyle property."), Category("Appearance")> _
    Public Property BorderSides() As Border3DSide
        Get
            Return _borderSideID
        End Get
        Set(ByVal Value As Border3DSide)
            _borderSideID = Value
            Invalidate()
        End Set
    End Property

    <Description("Draws rounded corner bitmap border similar to a standard progressbar control. Overrides BorderStyle and BorderSides."), Category("Appearance")> _
    Public Property RoundCorners() As Boolean
        Get
            Return _roundCorners
        End Get
        Set(ByVal Value As Boolean)
            _roundCorners = Value
            Invalidate()
        End Set
    End Property

    Public Enum GradientPresetEnum
        None
        WindowsGreen
        BlackGlass
        BlueGlass
        Copper
        Gold
        GreenGlass
        OrangeGlass
        PlumGlass
        RedGlass
        Steel
    End Enum

    <Description("Pre-made Gradient themes."), Category("Appearance")> _
    Public Property GradientPreset() As GradientPresetEnum             '<=== add more here as you like

        Get
            Return _preset
        End Get
        Set(ByVal Value As GradientPresetEnum)
            _preset = Value
            ' The colors go through GradientColor1 and GradientColor2, so each assignment
            ' invalidates. None assigns nothing, leaving whatever colors were set before.
            Select Case Value
                Case GradientPresetEnum.None
                    'do nothing - keep custom colors
                Case GradientPresetEnum.BlackGlass
                    GradientColor1 = Color.White
                    GradientColor2 = Color.Black
                Case GradientPresetEnum.GreenGlass
                    GradientColor1 = Color.Honeydew
                    GradientColor2 = Color.DarkGreen
                Case GradientPresetEnum.OrangeGlass
                    GradientColor1 = Color.Linen
                    GradientColor2 = Color.Orange
                Case GradientPresetEnum.Copper
                    GradientColor1 = Color.MistyRose
                    GradientColor2 = Color.Brown
                Case GradientPresetEnum.Steel
                    GradientColor1 = Color.WhiteSmoke
                    GradientColor2 = Color.LightSlateGray
                Case GradientPresetEnum.PlumGlass
                    GradientColor1 = Color.LavenderBlush
                    GradientColor2 = Color.Purple
                Case GradientPresetEnum.BlueGlass
                    GradientColor1 = Color.PowderBlue
                    GradientColor2 = Color.DodgerBlue
                Case GradientPresetEnum.RedGlass
                    GradientColor1 = Color.SeaShell
                    GradientColor2 = Color.Red
                Case GradientPresetEnum.Gold
                    GradientColor1 = Color.PapayaWhip
                    GradientColor2 = Color.DarkGoldenrod
                Case GradientPresetEnum.WindowsGreen
                    GradientColor1 = Color.MintCream
                    GradientColor2 = Color.LimeGreen
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The first four keep the LinearGradientMode order, since OnPaint casts them to it.
    ''' </summary>
    Public Enum GradientModeEnum                                      '<== LinearGradientMode check here for more gradient fills
        Horizontal
        Vertical
        ForwardDiagonal
        BackWardDiagonal
        HighLight
    End Enum

    <Description("Defines the gradient directional fill for the underlying brush."), Category("Appearance")> _
    Public Property GradientMode() As GradientModeEnum                                          '<=== preview this if you change colors from code
        Get
            Return _gradMode
        End Get
        Set(ByVal Value As GradientModeEnum)
            _gradMode = Value
            Invalidate()
        End Set
    End Property

    <Description("Gets or Sets the top or left gradient blend color of the gauge."), Category("Appearance")> _
    Public Property GradientColor1() As Color                                         '<=== preview this if you change colors from code
        Get
            Return _gcolor1
        End Get
        Set(ByVal Value As Color)
            _gcolor1 = Value
            Invalidate()
        End Set
    End Property

    <Description("Gets or Sets the bottom or right gradient blend color of the gauge."), Category("Appearance")> _
    Public Property GradientColor2() As Color                                         '<=== preview this if you change colors from code
        Get
            Return _gcolor2
        End Get
        Set(ByVal Value As Color)
            _gcolor2 = Value
            Invalidate()
        End Set
    End Property

    <Description("Gets or Sets a value indicating if the control fill is continuous or segmented."), Category("Appearance")> _
    Public Property Segmented() As Boolean
        Get
            Return _segmented
        End Get
        Set(ByVal Value As Boolean)
            _segmented = Value
            Invalidate()
        End Set
    End Property

    <Description("Gets or Sets a value the size of the segment blocks in pixels painted on the control. Maximum value is control width."), Category("Appearance")> _
    Public Property SegmentSize() As Integer       ' in pixels
        Get
            Return CInt(_segmentSize)
        End Get
        Set(ByVal Value As Integer)
            ' Values not below Width are ignored without error, though the control still
            ' invalidates; with Width 100, 100 is dropped and 99 is kept. Negative values pass
            ' this check.
            If Value < Me.Width Then _segmentSize = Value
            Invalidate()
        End Set
    End Property

    <Description("Gets or Sets a value the size in pixels of the gaps seperating segment blocks painted on the control. Maximum value is 1/2 control width."), Category("Appearance")> _
    Public Property SegmentGap() As Integer       ' in pixels
        Get
            Return CInt(_segmentGap)
        End Get
        Set(ByVal Value As Integer)
            ' Uses integer division: Width 101 gives a limit of 50, so gaps up to 49 are kept.
            If Value < Me.Width \ 2 Then _segmentGap = Value
            Invalidate()
        End Set
    End Property

    Public Enum OverlayStyleEnum
        None
        Value
        Percent
        Text
    End Enum

    <Description("Integer. Gets or Sets the current value of the gauge."), Category("Behavior")> _
    Public Property OverlayStyle() As OverlayStyleEnum
        Get
            Return _overLayID
        End Get
        Set(ByVal Value As OverlayStyleEnum)
            ' Setting None makes DrawOverlay return at once, so no text is measured or drawn.
            _overLayID = Value
            Invalidate()
        End Set
    End Property

    <Description("String. Gets or Sets the current text of the control. If OverlayStyle is set to Text, this value is drawn to the control."), Category("Behavior")> _
    Public Property OverLayText() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
            Invalidate()
        End Set
    End Property

    <Description("Integer. Gets or Sets the current value of the gauge."), Category("Behavior")> _
    Public Property Value() As Integer
        Get
            ' CInt rounds, but _cVal only ever receives whole numbers from these setters, so it
            ' reads back exactly.
            Return CInt(_cVal)
        End Get
        Set(ByVal Value As Integer)
            ' Clamps into 0 to MaxValue: with MaxValue 100, -5 stores 0 and 150 stores 100.
            Select Case Value
                Case Is < 0
                    _cVal = 0
                Case Is > CInt(_maxValue)
                    _cVal = _maxValue
                Case Else
                    _cVal = Value
            End Select
            Invalidate()
        End Set
    End Property

    <Description("Integer. Gets or Sets the maximum value of the gauge."), Category("Behavior")> _
    Public Property MaxValue() As Integer
        Get
            Return CInt(_maxValue)
        End Get
        Set(ByVal Value As Integer)
            ' Zero or negative maxima become 1, so the divisions by _maxValue in OnPaint and
            ' DrawOverlay never divide by zero. The current value is not re-clamped here.
            Select Case Value
                Case Is <= 0
                    _maxValue = 1
                Case Else
                    _maxValue = Value
            End Select
            Invalidate()
        End Set
    End Property

#End Region

End Class
