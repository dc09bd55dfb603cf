' Stand-in for ArcObjects (ESRI.ArcGIS.Display): colours, line symbols and the display
' transformation that holds a map view's state.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Interface IColor
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor

        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Width As Double
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
    End Interface

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol

        Public Property Color As IColor = New RgbColor Implements ILineSymbol.Color
        Public Property Width As Double = 1 Implements ILineSymbol.Width
    End Class

    Public Interface IDisplayTransformation
        Property Rotation As Double
        Property ScaleRatio As Double
    End Interface

    ''' <summary>
    ''' A map view on a device of fixed pixel size at 96 dpi, map units feet: its centre, scale and
    ''' rotation. At 1:S one inch of screen shows S / 12 feet.
    ''' </summary>
    Public Class DisplayTransformation
        Implements IDisplayTransformation

        ''' <summary>
        ''' The device here is a fixed 1000 by 700 pixels at 96 dpi, and map units are feet. In
        ''' ArcObjects the device frame comes from the window and the units come from the map's
        ''' spatial reference.
        ''' </summary>
        Public Const DeviceWidth As Integer = 1000
        Public Const DeviceHeight As Integer = 700
        Public Const Dpi As Integer = 96

        Public Property Rotation As Double Implements IDisplayTransformation.Rotation
        Public Property ScaleRatio As Double = 100000 Implements IDisplayTransformation.ScaleRatio
        Public Property CenterX As Double
        Public Property CenterY As Double

        Private Shared Function FeetAcross(ByVal pixels As Integer, ByVal scale As Double) As Double
            Return pixels / Dpi * scale / 12
        End Function

        ''' <summary>The envelope the view shows; setting it centres the view on it and fits its larger side.</summary>
        Public Property VisibleBounds As IEnvelope
            Get
                Dim halfWidth As Double = FeetAcross(DeviceWidth, ScaleRatio) / 2
                Dim halfHeight As Double = FeetAcross(DeviceHeight, ScaleRatio) / 2
                Return New Envelope With {.XMin = CenterX - halfWidth, .XMax = CenterX + halfWidth,
                                          .YMin = CenterY - halfHeight, .YMax = CenterY + halfHeight}
            End Get
            Set(ByVal value As IEnvelope)
                CenterX = (value.XMin + value.XMax) / 2
                CenterY = (value.YMin + value.YMax) / 2
                Dim fit As Double = Math.Max((value.XMax - value.XMin) / FeetAcross(DeviceWidth, 1),
                                             (value.YMax - value.YMin) / FeetAcross(DeviceHeight, 1))
                If fit > 0 Then ScaleRatio = fit
            End Set
        End Property
    End Class

    Public Interface IScreenDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
    End Interface

    Public Class ScreenDisplay
        Implements IScreenDisplay

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation = New DisplayTransformation Implements IScreenDisplay.DisplayTransformation
    End Class

End Namespace
