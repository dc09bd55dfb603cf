' Stand-in for ArcObjects (ESRI.ArcGIS.Carto): feature layers over tables, the map (which is
' also its own active view), the page layout with its scale bar and scale text, and renderers.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

#Region "Layers"
    Public Interface ILayer
        Property Name As String
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IFeatureLayer2
        Inherits IFeatureLayer
    End Interface

    Public Interface IFeatureLayerDefinition2
        Property DefinitionExpression As String
    End Interface

    Public Interface IFeatureRenderer
    End Interface

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        Property Renderer As IFeatureRenderer
    End Interface

    Public Interface ISimpleRenderer
        Property Symbol As ISymbol
    End Interface

    Public Class SimpleRenderer
        Implements ISimpleRenderer, IFeatureRenderer

        Public Property Symbol As ISymbol = New SimpleLineSymbol Implements ISimpleRenderer.Symbol
    End Class

    ''' <summary>A layer over a table; its definition expression narrows every search made through it.</summary>
    Public Class FeatureLayer
        Implements IFeatureLayer2, IFeatureLayerDefinition2, IGeoFeatureLayer, IDataset

        Public Property Name As String Implements ILayer.Name
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
        Public Property DefinitionExpression As String = "" Implements IFeatureLayerDefinition2.DefinitionExpression
        Public Property Renderer As IFeatureRenderer = New SimpleRenderer Implements IGeoFeatureLayer.Renderer

        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureLayer.Search
            Return CType(FeatureClass, Table).OpenCursor(filter, DefinitionExpression)
        End Function

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return CType(FeatureClass, IDataset).Workspace
            End Get
        End Property
    End Class

    Public Interface IEnumLayer
        Sub Reset()
        Function [Next]() As ILayer
    End Interface

    Public Class EnumLayer
        Implements IEnumLayer

        Private ReadOnly m_Layers As List(Of ILayer)
        Private m_Position As Integer

        Public Sub New(ByVal layers As IEnumerable(Of ILayer))
            m_Layers = New List(Of ILayer)(layers)
        End Sub

        Public Sub Reset() Implements IEnumLayer.Reset
            m_Position = 0
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_Position >= m_Layers.Count Then Return Nothing
            m_Position += 1
            Return m_Layers(m_Position - 1)
        End Function
    End Class
#End Region

#Region "Map and views"
    Public Interface IMap
        Sub AddLayer(ByVal layer As ILayer)
        Sub DeleteLayer(ByVal layer As ILayer)
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(ByVal index As Integer) As ILayer
        ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer
        Property MapScale As Double
    End Interface

    Public Interface IActiveView
        ReadOnly Property FocusMap As IMap
        Property Extent As IEnvelope
        ReadOnly Property ScreenDisplay As IScreenDisplay
        Sub Refresh()
    End Interface

    Public Interface IMaps
        ReadOnly Property Count As Integer
        ReadOnly Property Item(ByVal index As Integer) As IMap
    End Interface

    Public Class Maps
        Implements IMaps

        Private ReadOnly m_Maps As New List(Of IMap)

        Public Sub Add(ByVal map As IMap)
            m_Maps.Add(map)
        End Sub

        Public ReadOnly Property Count As Integer Implements IMaps.Count
            Get
                Return m_Maps.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As IMap Implements IMaps.Item
            Get
                Return m_Maps(index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A map and its data view. Extent, DisplayTransformation Rotation and ScaleRatio, and MapScale
    ''' are one state; Refresh hands it to whoever listens to Refreshed (the host prints it).
    ''' </summary>
    Public Class Map
        Implements IMap, IActiveView

        Private ReadOnly m_Layers As New List(Of ILayer)
        Private ReadOnly m_Display As New ScreenDisplay

        Public Event Refreshed As EventHandler

        Public ReadOnly Property Transformation As DisplayTransformation
            Get
                Return CType(m_Display.DisplayTransformation, DisplayTransformation)
            End Get
        End Property

        ''' <summary>Adds the layer on top, at index 0.</summary>
        Public Sub AddLayer(ByVal layer As ILayer) Implements IMap.AddLayer
            m_Layers.Insert(0, layer)
        End Sub

        Public Sub DeleteLayer(ByVal layer As ILayer) Implements IMap.DeleteLayer
            m_Layers.Remove(layer)
        End Sub

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return m_Layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_Layers(index)
            End Get
        End Property

        ''' <summary>All layers, top first; there are no group layers, so recursive changes nothing.</summary>
        Public ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                ' The uid argument is ignored and every layer comes back. In ArcObjects the UID
                ' picks out only the layers that implement the interface it names.
                Return New EnumLayer(m_Layers)
            End Get
        End Property

        Public Property MapScale As Double Implements IMap.MapScale
            Get
                Return Transformation.ScaleRatio
            End Get
            Set(ByVal value As Double)
                Transformation.ScaleRatio = value
            End Set
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return Transformation.VisibleBounds
            End Get
            Set(ByVal value As IEnvelope)
                Transformation.VisibleBounds = value
            End Set
        End Property

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_Display
            End Get
        End Property

        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent Refreshed(Me, EventArgs.Empty)
        End Sub
    End Class
#End Region

#Region "Page layout"
    Public Enum esriScaleBarResizeHint
        esriScaleBarFixed = 0
        esriScaleBarAutoDivision = 1
    End Enum

    Public Interface IElement
    End Interface

    Public Interface IMapSurround
    End Interface

    Public Interface IMapSurroundFrame
        Inherits IElement
        ReadOnly Property MapSurround As IMapSurround
    End Interface

    Public Interface IScaleBar
        Inherits IMapSurround
        Property Division As Double
        Property Units As esriUnits
        Property ResizeHint As esriScaleBarResizeHint
        Sub Refresh()
    End Interface

    Public Interface IScaleText
        Inherits IMapSurround
        Property MapUnits As esriUnits
    End Interface

    Public Interface IGraphicsContainer
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Interface IPageLayout
    End Interface

    Public Class MapSurroundFrame
        Implements IMapSurroundFrame

        Public Sub New(ByVal surround As IMapSurround)
            MapSurround = surround
        End Sub

        Public ReadOnly Property MapSurround As IMapSurround Implements IMapSurroundFrame.MapSurround
    End Class

    ''' <summary>
    ''' A scale bar. With the AutoDivision hint it keeps its bar one page inch long: Refresh sets the
    ''' division to what one inch shows at the map's scale; with the Fixed hint it keeps the division given.
    ''' </summary>
    Public Class ScaleBar
        Implements IScaleBar

        Private ReadOnly m_Map As IMap

        Public Sub New(ByVal map As IMap)
            m_Map = map
        End Sub

        Public Property Division As Double Implements IScaleBar.Division
        Public Property Units As esriUnits = esriUnits.esriFeet Implements IScaleBar.Units
        Public Property ResizeHint As esriScaleBarResizeHint = esriScaleBarResizeHint.esriScaleBarAutoDivision Implements IScaleBar.ResizeHint

        Public Sub Refresh() Implements IScaleBar.Refresh
            If ResizeHint <> esriScaleBarResizeHint.esriScaleBarAutoDivision Then Exit Sub
            Dim feetPerInch As Double = m_Map.MapScale / 12
            ' Any unit other than miles gives a division in feet here, and the map is taken to be
            ' in feet. ArcObjects converts to whatever units the scale bar is set to. At 1:120000
            ' one inch shows 10000 ft, so in miles the division is about 1.894.
            Division = If(Units = esriUnits.esriMiles, feetPerInch / 5280, feetPerInch)
        End Sub
    End Class

    Public Class ScaleText
        Implements IScaleText

        Public Property MapUnits As esriUnits = esriUnits.esriFeet Implements IScaleText.MapUnits
    End Class

    ''' <summary>The page: its map's frame and the map surround frames, walked by Reset and Next.</summary>
    Public Class PageLayout
        Implements IPageLayout, IActiveView, IGraphicsContainer

        Private ReadOnly m_Map As Map
        Private ReadOnly m_Elements As New List(Of IElement)
        Private m_Position As Integer

        Public Sub New(ByVal map As Map)
            m_Map = map
        End Sub

        Public Sub AddElement(ByVal element As IElement)
            m_Elements.Add(element)
        End Sub

        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_Position = 0
        End Sub

        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If m_Position >= m_Elements.Count Then Return Nothing
            m_Position += 1
            Return m_Elements(m_Position - 1)
        End Function

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return m_Map
            End Get
        End Property

        ''' <summary>The page shows the map's frame, so its extent and display are the map's.</summary>
        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                ' In ArcObjects a page layout has its own extent and screen display, and the
                ' extent is the part of the page in view, in page units. Here both are the map's,
                ' so setting the layout's extent moves the map.
                Return m_Map.Extent
            End Get
            Set(ByVal value As IEnvelope)
                m_Map.Extent = value
            End Set
        End Property

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_Map.ScreenDisplay
            End Get
        End Property

        Public Sub Refresh() Implements IActiveView.Refresh
            m_Map.Refresh()
        End Sub
    End Class
#End Region

End Namespace
