' Stand-in for ArcMap: the application and its map document, the one focus map (also the data
' view) and a page layout holding a scale bar frame and a scale text frame.
Imports System.Globalization
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework

Public Class MxDocument
    Implements IMxDocument, IDocument

    Private ReadOnly m_Maps As New Maps

    Public ReadOnly Property Map As New Map
    Public ReadOnly Property ScaleBar As ScaleBar
    Public ReadOnly Property ScaleText As New ScaleText
    Public ReadOnly Property PageLayout As IPageLayout Implements IMxDocument.PageLayout
    Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView

    Public Sub New(ByVal layoutView As Boolean)
        m_Maps.Add(Map)
        ScaleBar = New ScaleBar(Map)
        Dim layout As New ESRI.ArcGIS.Carto.PageLayout(Map)
        layout.AddElement(New MapSurroundFrame(ScaleBar))
        layout.AddElement(New MapSurroundFrame(ScaleText))
        PageLayout = layout
        ActiveView = If(layoutView, CType(layout, IActiveView), Map)
    End Sub

    Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
        Get
            Return Map
        End Get
    End Property

    Public ReadOnly Property Maps As IMaps Implements IMxDocument.Maps
        Get
            Return m_Maps
        End Get
    End Property

    ''' <summary>The map view as a line of text; in layout view with the scale bar and scale text.</summary>
    Public Function DescribeView() As String
        Dim t As DisplayTransformation = Map.Transformation
        Dim e As ESRI.ArcGIS.Geometry.IEnvelope = Map.Extent
        Dim text As String = String.Format(CultureInfo.InvariantCulture,
            "Map view: centre ({0:F4}, {1:F4}), scale 1:{2:0.####}, rotation {3:0.####}, extent ({4:F4}, {5:F4}) - ({6:F4}, {7:F4})",
            t.CenterX, t.CenterY, t.ScaleRatio, t.Rotation, e.XMin, e.YMin, e.XMax, e.YMax)
        If ActiveView Is PageLayout Then
            text &= String.Format(CultureInfo.InvariantCulture, "; scale bar division {0:0.####} {1}; scale text {2}",
                                  ScaleBar.Division, ScaleBar.Units, ScaleText.MapUnits)
        End If
        Return text
    End Function
End Class

Public Class MxApplication
    Implements IApplication

    Public ReadOnly Property MxDocument As MxDocument

    Public Sub New(ByVal layoutView As Boolean)
        MxDocument = New MxDocument(layoutView)
    End Sub

    Public ReadOnly Property Document As IDocument Implements IApplication.Document
        Get
            Return MxDocument
        End Get
    End Property
End Class
