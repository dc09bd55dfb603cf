' Stand-in for ArcObjects (ESRI.ArcGIS.Geometry): points, envelopes, lines and polygons over
' NetTopologySuite geometries, map units in feet.
Imports NtsGeometry = NetTopologySuite.Geometries.Geometry
Imports NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Public Interface IGeometry
        ''' <summary>
        ''' IGeometry here offers only Envelope, while the ArcObjects interface also has
        ''' GeometryType, IsEmpty, SpatialReference and Project; none of these geometries carries a
        ''' spatial reference.
        ''' </summary>
        ReadOnly Property Envelope As IEnvelope
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Sub PutCoords(ByVal x As Double, ByVal y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin As Double
        Property XMax As Double
        Property YMin As Double
        Property YMax As Double
        Sub CenterAt(ByVal p As IPoint)
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        ReadOnly Property FromPoint As IPoint
        ReadOnly Property ToPoint As IPoint
    End Interface

    Public Interface IArea
        ''' <summary>
        ''' IArea here has only Centroid, while the ArcObjects interface also gives Area and
        ''' LabelPoint.
        ''' </summary>
        ReadOnly Property Centroid As IPoint
    End Interface

    ''' <summary>
    ''' IPolygon declares no members of its own here, unlike the ArcObjects interface.
    ''' </summary>
    Public Interface IPolygon
        Inherits IGeometry
    End Interface

    Public Class Point
        Implements IPoint

        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y

        Public Sub PutCoords(ByVal x As Double, ByVal y As Double) Implements IPoint.PutCoords
            Me.X = x
            Me.Y = y
        End Sub

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Return New Envelope With {.XMin = X, .XMax = X, .YMin = Y, .YMax = Y}
            End Get
        End Property
    End Class

    Public Class Envelope
        Implements IEnvelope

        Public Property XMin As Double Implements IEnvelope.XMin
        Public Property XMax As Double Implements IEnvelope.XMax
        Public Property YMin As Double Implements IEnvelope.YMin
        Public Property YMax As Double Implements IEnvelope.YMax

        ''' <summary>Moves the envelope so that its centre is p; its size stays.</summary>
        Public Sub CenterAt(ByVal p As IPoint) Implements IEnvelope.CenterAt
            Dim halfWidth As Double = (XMax - XMin) / 2
            Dim halfHeight As Double = (YMax - YMin) / 2
            XMin = p.X - halfWidth
            XMax = p.X + halfWidth
            YMin = p.Y - halfHeight
            YMax = p.Y + halfHeight
        End Sub

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Return New Envelope With {.XMin = XMin, .XMax = XMax, .YMin = YMin, .YMax = YMax}
            End Get
        End Property
    End Class

    ''' <summary>A geometry held as a NetTopologySuite geometry.</summary>
    Public MustInherit Class NtsShape
        Implements IGeometry

        Public ReadOnly Property Geometry As NtsGeometry

        Protected Sub New(ByVal geometry As NtsGeometry)
            Me.Geometry = geometry
        End Sub

        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As NetTopologySuite.Geometries.Envelope = Geometry.EnvelopeInternal
                Return New Envelope With {.XMin = e.MinX, .XMax = e.MaxX, .YMin = e.MinY, .YMax = e.MaxY}
            End Get
        End Property

        Protected Shared Function PointOf(ByVal c As Coordinate) As IPoint
            Dim p As New Point
            p.PutCoords(c.X, c.Y)
            Return p
        End Function

        ''' <summary>Wraps a NetTopologySuite geometry in the class that fits its kind.</summary>
        Public Shared Function Wrap(ByVal geometry As NtsGeometry) As IGeometry
            If geometry Is Nothing Then Return Nothing
            If TypeOf geometry Is NetTopologySuite.Geometries.Point Then Return PointOf(geometry.Coordinate)
            If TypeOf geometry Is NetTopologySuite.Geometries.Polygon Then Return New Polygon(geometry)
            Return New Polyline(geometry)
        End Function

        ''' <summary>The NetTopologySuite geometry of a line or polygon.</summary>
        Public Shared Function Unwrap(ByVal shape As IGeometry) As NtsGeometry
            Return CType(shape, NtsShape).Geometry
        End Function
    End Class

    Public Class Polyline
        Inherits NtsShape
        Implements ICurve

        Public Sub New(ByVal geometry As NtsGeometry)
            MyBase.New(geometry)
        End Sub

        Public ReadOnly Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return PointOf(Geometry.Coordinates(0))
            End Get
        End Property

        Public ReadOnly Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Return PointOf(Geometry.Coordinates(Geometry.NumPoints - 1))
            End Get
        End Property
    End Class

    Public Class Polygon
        Inherits NtsShape
        Implements IPolygon, IArea

        Public Sub New(ByVal geometry As NtsGeometry)
            MyBase.New(geometry)
        End Sub

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return PointOf(Geometry.Centroid.Coordinate)
            End Get
        End Property
    End Class

End Namespace
