''' <summary>
''' A window that hosts three gauges, each set only through the gauge's public properties.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' The client area is 280 wide so each gauge, at the 240x20 default size, leaves 20 pixels on
    ''' both sides; the y positions 20, 55 and 90 stack the gauges 15 pixels apart.
    ''' </summary>
    Public Sub New()
        Text = "ProGauge example"
        ClientSize = New Size(280, 130)
        Controls.Add(New ProBarGauge With {.Location = New Point(20, 20), .Value = 60,
            .GradientMode = ProBarGauge.GradientModeEnum.HighLight,
            .OverlayStyle = ProBarGauge.OverlayStyleEnum.Percent})
        Controls.Add(New ProBarGauge With {.Location = New Point(20, 55), .Value = 45,
            .Segmented = True, .GradientPreset = ProBarGauge.GradientPresetEnum.BlueGlass})
        Controls.Add(New ProBarGauge With {.Location = New Point(20, 90), .Value = 80,
            .RoundCorners = True, .OverlayStyle = ProBarGauge.OverlayStyleEnum.Text,
            .OverLayText = "Copying files", .TextAlign = ProBarGauge.TextAlignEnum.Center})
    End Sub

    ''' <summary>
    ''' Windows Forms controls need the UI thread to run in a single-threaded apartment, which this
    ''' attribute sets for Main.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm)
    End Sub

End Class
