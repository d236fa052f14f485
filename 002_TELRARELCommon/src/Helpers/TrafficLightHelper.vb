Imports TELRAREL.Common.DAL.Constants

Namespace Helpers
    ''' <summary>
    ''' Screen colours of the traffic lights (Enums.TrafficLight ids): the light's own colour as
    ''' the background, and black or white text, whichever reads better on it.
    ''' </summary>
    Public Module TrafficLightHelper

        Public Function TrafficLightBGColour(trafficLightID As Integer) As Color
            ' CType accepts any integer without throwing, so unknown ids reach Case Else.
            Select Case CType(trafficLightID, Enums.TrafficLight)
                Case Enums.TrafficLight.Green : Return Color.FromArgb(0, 176, 80)
                Case Enums.TrafficLight.Amber : Return Color.FromArgb(255, 192, 0)
                Case Enums.TrafficLight.Red : Return Color.FromArgb(230, 0, 0)
                Case Enums.TrafficLight.Blue : Return Color.FromArgb(0, 112, 192)
                Case Enums.TrafficLight.Yellow : Return Color.Yellow
                Case Enums.TrafficLight.White : Return Color.White
                Case Enums.TrafficLight.Grey : Return Color.Gray
                Case Enums.TrafficLight.DarkGrey : Return Color.DimGray
                Case Enums.TrafficLight.Purple : Return Color.Purple
                Case Enums.TrafficLight.Brown : Return Color.SaddleBrown
                Case Enums.TrafficLight.Black : Return Color.Black
                Case Enums.TrafficLight.GreyedOut : Return Color.Gainsboro
                Case Enums.TrafficLight.Cyan : Return Color.Cyan
                Case Enums.TrafficLight.LightPurple : Return Color.Plum
                Case Enums.TrafficLight.DarkBlue : Return Color.DarkBlue
                Case Enums.TrafficLight.Teal : Return Color.Teal
                Case Enums.TrafficLight.DarkGreen : Return Color.DarkGreen
                Case Enums.TrafficLight.Magenta : Return Color.Magenta
                Case Enums.TrafficLight.Salmon : Return Color.Salmon
                Case Enums.TrafficLight.Pink : Return Color.Pink
                Case Enums.TrafficLight.Orange : Return Color.Orange
                Case Enums.TrafficLight.RoyalBlue : Return Color.RoyalBlue
                Case Enums.TrafficLight.DarkBrown : Return Color.FromArgb(92, 51, 23)
                Case Enums.TrafficLight.LightGreen : Return Color.LightGreen
                Case Enums.TrafficLight.DarkPurple : Return Color.Indigo
                Case Enums.TrafficLight.PaleBlue : Return Color.LightSteelBlue
                Case Enums.TrafficLight.Turquoise : Return Color.Turquoise
                Case Enums.TrafficLight.LightCyan : Return Color.LightCyan
                Case Enums.TrafficLight.LightTurquoise : Return Color.PaleTurquoise
                Case Enums.TrafficLight.LightBrown : Return Color.BurlyWood
                Case Enums.TrafficLight.LightBlue : Return Color.LightBlue
                ' Unlisted ids get White, which gives black text in TrafficLightFGColour.
                Case Else : Return Color.White
            End Select
        End Function

        ''' <summary>
        ''' The text colour is derived from the background, so the two stay consistent for every id.
        ''' </summary>
        Public Function TrafficLightFGColour(trafficLightID As Integer) As Color
            Dim back As Color = TrafficLightBGColour(trafficLightID)
            ' Perceived brightness (ITU-R BT.601 weights) decides between black and white text.
            Dim brightness As Double = (0.299 * back.R + 0.587 * back.G + 0.114 * back.B)
            ' The 140 threshold is on the 0–255 scale. Amber (255,192,0) gives 76.2 + 112.7 + 0 ≈
            ' 188.9, which means black text. Red (230,0,0) gives about 68.8, and Blue (0,112,192)
            ' gives 65.7 + 21.9 ≈ 87.6, both meaning white text. Gray (128,128,128) scores 128, so
            ' it also gets white.
            Return If(brightness < 140, Color.White, Color.Black)
        End Function

    End Module
End Namespace
