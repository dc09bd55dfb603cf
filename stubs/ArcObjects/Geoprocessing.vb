' Stand-in for ArcObjects (ESRI.ArcGIS.Geoprocessing): the geoprocessor with the two tools the
' add-in runs, MakeRouteEventLayer_lr and MinimumBoundingGeometry_management, its "workspace"
' environment (the ARCMAP_WORKSPACE setting), its results, and GPUtilities.
Imports System.Data
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geoprocessing

    Public Interface IGeoProcessorResult
        Function GetOutput(ByVal index As Integer) As IGPValue
    End Interface

    Public Interface IGeoProcessorResult2
        Inherits IGeoProcessorResult
    End Interface

    Public Class GeoProcessorResult
        Implements IGeoProcessorResult2

        Friend ReadOnly Outputs As New List(Of String)

        Public Function GetOutput(ByVal index As Integer) As IGPValue Implements IGeoProcessorResult.GetOutput
            Return New GPString(Outputs(index))
        End Function
    End Class

    Friend Class GPString
        Implements IGPValue

        Private ReadOnly m_Text As String

        Public Sub New(ByVal text As String)
            m_Text = text
        End Sub

        Public Function GetAsText() As String Implements IGPValue.GetAsText
            Return m_Text
        End Function
    End Class

    Public Interface IGeoProcessor2
        Property OverwriteOutput As Boolean
        Property AddOutputsToMap As Boolean
        Function GetEnvironmentValue(ByVal name As String) As Object
        Function Execute(ByVal name As String, ByVal parameters As IVariantArray, ByVal trackCancel As ITrackCancel) As IGeoProcessorResult
        Function GetMessages(ByRef severity As Object) As String
    End Interface

    ''' <summary>
    ''' Runs a tool by name over the layers of ArcMap's focus map. A failed tool throws a
    ''' COMException and leaves its messages for GetMessages.
    ''' </summary>
    Public Class GeoProcessor
        Implements IGeoProcessor2

        Private ReadOnly m_Messages As New List(Of String)

        Public Property OverwriteOutput As Boolean Implements IGeoProcessor2.OverwriteOutput
        Public Property AddOutputsToMap As Boolean = True Implements IGeoProcessor2.AddOutputsToMap

        ''' <summary>
        ''' Only the workspace environment is answered, and it comes from the ARCMAP_WORKSPACE
        ''' process environment variable. Every other name gives Nothing in this stub, unlike the
        ''' ArcGIS geoprocessor, which returns the current value of each environment setting.
        ''' </summary>
        Public Function GetEnvironmentValue(ByVal name As String) As Object Implements IGeoProcessor2.GetEnvironmentValue
            If String.Equals(name, "workspace", StringComparison.OrdinalIgnoreCase) Then Return Environment.GetEnvironmentVariable("ARCMAP_WORKSPACE")
            Return Nothing
        End Function

        ''' <summary>
        ''' The severity argument is ignored here, and all messages left by the last Execute are
        ''' returned. In ArcGIS, severity selects informative, warning or error messages.
        ''' </summary>
        Public Function GetMessages(ByRef severity As Object) As String Implements IGeoProcessor2.GetMessages
            Return String.Join(Environment.NewLine, m_Messages)
        End Function

        ''' <summary>
        ''' trackCancel is never read and OverwriteOutput is never consulted, so an output of the
        ''' same name is replaced without error. ArcGIS fails in that case when overwriting is off.
        ''' A successful run here also leaves no messages.
        ''' </summary>
        Public Function Execute(ByVal name As String, ByVal parameters As IVariantArray, ByVal trackCancel As ITrackCancel) As IGeoProcessorResult Implements IGeoProcessor2.Execute
            Dim values As New List(Of String)
            For i As Integer = 0 To parameters.Count - 1
                values.Add(CStr(parameters.Element(i)))
            Next
            m_Messages.Clear()
            Try
                Dim result As New GeoProcessorResult
                Select Case name
                    Case "MakeRouteEventLayer_lr"
                        result.Outputs.Add(MakeRouteEventLayer(values))
                    Case "MinimumBoundingGeometry_management"
                        result.Outputs.Add(MinimumBoundingGeometry(values))
                    Case Else
                        Throw New InvalidOperationException("ERROR 000816: The tool " & name & " is not valid.")
                End Select
                Return result
            Catch ex As Exception
                m_Messages.Add(ex.Message)
                m_Messages.Add("Failed to execute (" & name & ").")
                Throw New COMException(ex.Message, ex)
            End Try
        End Function

        Private Shared Function FocusMap() As IMap
            Return CType(AddInHost.Application.Document, IMxDocument).FocusMap
        End Function

        Private Shared Function FindLayer(ByVal map As IMap, ByVal name As String) As IFeatureLayer
            For i As Integer = 0 To map.LayerCount - 1
                If map.Layer(i).Name = name Then Return CType(map.Layer(i), IFeatureLayer)
            Next
            Throw New InvalidOperationException("ERROR 000732: Dataset " & name & " does not exist or is not supported.")
        End Function

        ''' <summary>
        ''' in_table path, route layer, "ROUTE_FIELD LINE FROM_FIELD TO_FIELD", layer name, offset
        ''' field ("#" for none), "ERROR_FIELD" to add LOC_ERROR. The new layer reads and writes
        ''' the event table.
        ''' </summary>
        Private Function MakeRouteEventLayer(ByVal values As List(Of String)) As String
            ' The offset field in values(5) and the event type in properties(1) are ignored, so
            ' every event becomes a line event without offset. ArcGIS also builds point events and
            ' applies offsets.
            Dim map As IMap = FocusMap()
            Dim routes As IFeatureLayer = FindLayer(map, values(0))
            Dim properties As String() = values(3).Split(" "c)
            Dim source As Table = CType(GPUtilitiesClass.OpenTable(values(2)), Table)
            Dim events As New RouteEventTable(source, routes, values(1), properties(0), properties(2), properties(3),
                                              values.Count > 6 AndAlso values(6) = "ERROR_FIELD")
            Dim layerName As String = values(4)
            For i As Integer = map.LayerCount - 1 To 0 Step -1
                If map.Layer(i).Name = layerName Then map.DeleteLayer(map.Layer(i))
            Next
            If AddOutputsToMap Then map.AddLayer(New FeatureLayer With {.Name = layerName, .FeatureClass = events})
            Return layerName
        End Function

        ''' <summary>
        ''' input layer, output (in_memory/NAME), RECTANGLE_BY_WIDTH, group option NONE (one
        ''' rectangle a feature), group field, MBG_FIELDS (MBG_Width, MBG_Length, MBG_Orientation).
        ''' </summary>
        Private Function MinimumBoundingGeometry(ByVal values As List(Of String)) As String
            If values(2) <> "RECTANGLE_BY_WIDTH" OrElse values(3) <> "NONE" Then
                Throw New InvalidOperationException("ERROR 000800: Only RECTANGLE_BY_WIDTH with group option NONE is supported.")
            End If
            Dim input As IFeatureLayer = FindLayer(FocusMap(), values(0))
            Dim fields As New Fields
            fields.AddField(New Field With {.Name = "OBJECTID", .Type = esriFieldType.esriFieldTypeOID})
            fields.AddField(New Field With {.Name = "SHAPE", .Type = esriFieldType.esriFieldTypeGeometry})
            fields.AddField(New Field With {.Name = "MBG_Width", .Type = esriFieldType.esriFieldTypeDouble})
            fields.AddField(New Field With {.Name = "MBG_Length", .Type = esriFieldType.esriFieldTypeDouble})
            fields.AddField(New Field With {.Name = "MBG_Orientation", .Type = esriFieldType.esriFieldTypeDouble})
            Dim output As String = GPUtilitiesClass.InMemoryName(values(1))
            Dim data As DataTable = Table.NewData(output, fields)
            Dim cursor As IFeatureCursor = input.Search(Nothing, False)
            Dim feature As IFeature = cursor.NextFeature
            Do Until feature Is Nothing
                If feature.Shape IsNot Nothing Then data.Rows.Add(BoundingRow(data, NtsShape.Unwrap(feature.Shape)))
                feature = cursor.NextFeature
            Loop
            GPUtilitiesClass.InMemory(output) = New Table(data, Nothing, Nothing)
            Return output
        End Function

        ''' <summary>
        ''' The rectangle of least width around the shape, from NetTopologySuite's MinimumDiameter.
        ''' A straight line's rectangle has no width: it is kept as a polygon of zero area.
        ''' </summary>
        Private Shared Function BoundingRow(ByVal data As DataTable, ByVal shape As NetTopologySuite.Geometries.Geometry) As DataRow
            Dim rectangle As NetTopologySuite.Geometries.Geometry = New NetTopologySuite.Algorithm.MinimumDiameter(shape).GetMinimumRectangle()
            Dim corners As Coordinate() = rectangle.Coordinates
            If Not TypeOf rectangle Is NetTopologySuite.Geometries.Polygon Then
                corners = {corners(0), corners(corners.Length - 1), corners(corners.Length - 1), corners(0), corners(0)}
                rectangle = shape.Factory.CreatePolygon(corners)
            End If
            Dim side1 As Double = corners(0).Distance(corners(1))
            Dim side2 As Double = corners(1).Distance(corners(2))
            Dim longer As Coordinate() = If(side1 >= side2, {corners(0), corners(1)}, {corners(1), corners(2)})
            Dim azimuth As Double = Math.Atan2(longer(1).X - longer(0).X, longer(1).Y - longer(0).Y) * 180 / Math.PI
            azimuth = ((azimuth Mod 180) + 180) Mod 180
            Dim row As DataRow = data.NewRow()
            row("SHAPE") = NtsShape.Wrap(rectangle)
            row("MBG_Width") = Math.Min(side1, side2)
            row("MBG_Length") = Math.Max(side1, side2)
            row("MBG_Orientation") = azimuth
            Return row
        End Function
    End Class

    Public Class GeoProcessorClass
        Inherits GeoProcessor
    End Class

    ''' <summary>
    ''' The events of a table located on a route layer: the table's rows with a SHAPE and, when
    ''' asked, a LOC_ERROR (NO ERROR, ROUTE NOT FOUND, ZERO LENGTH EXTENT), worked out anew at every
    ''' search. A row written through it is written to the event table.
    ''' </summary>
    Friend Class RouteEventTable
        Inherits Table

        Private ReadOnly m_Source As Table
        Private ReadOnly m_Routes As IFeatureLayer
        Private ReadOnly m_RouteIdField As String
        Private ReadOnly m_EventRouteField As String
        Private ReadOnly m_FromField As String
        Private ReadOnly m_ToField As String
        Private ReadOnly m_ErrorField As Boolean

        Public Sub New(ByVal source As Table, ByVal routes As IFeatureLayer, ByVal routeIdField As String,
                       ByVal eventRouteField As String, ByVal fromField As String, ByVal toField As String, ByVal errorField As Boolean)
            MyBase.New(source.Data.Clone(), source.Workspace, Nothing)
            m_Source = source
            m_Routes = routes
            m_RouteIdField = routeIdField
            m_EventRouteField = eventRouteField
            m_FromField = fromField
            m_ToField = toField
            m_ErrorField = errorField
            Data.Columns.Add("SHAPE", GetType(Object))
            If errorField Then Data.Columns.Add("LOC_ERROR", GetType(String))
        End Sub

        Protected Friend Overrides Sub Refresh()
            Data.Clear()
            For Each sourceRow As DataRow In m_Source.Data.Rows
                Dim row As DataRow = Data.NewRow()
                For i As Integer = 0 To m_Source.Data.Columns.Count - 1
                    row(i) = sourceRow(i)
                Next
                Dim locError As String = "NO ERROR"
                row("SHAPE") = Locate(sourceRow, locError)
                If m_ErrorField Then row("LOC_ERROR") = locError
                Data.Rows.Add(row)
            Next
        End Sub

        Protected Friend Overrides Sub WriteRow(ByVal row As Feature)
            Dim oid As Integer = CInt(row.DataRow(0))
            Dim sourceRow As DataRow = m_Source.Data.Rows.Cast(Of DataRow)().First(Function(r) CInt(r(0)) = oid)
            For i As Integer = 1 To m_Source.Data.Columns.Count - 1
                sourceRow(i) = ToColumn(m_Source.Data.Columns(i), row.Values(i))
            Next
            m_Source.Save()
        End Sub

        Private Function Locate(ByVal sourceRow As DataRow, ByRef locError As String) As Object
            Dim route As IFeature = Nothing
            Dim index As Integer = m_Routes.FeatureClass.FindField(m_RouteIdField)
            Dim cursor As IFeatureCursor = m_Routes.Search(Nothing, False)
            Dim candidate As IFeature = cursor.NextFeature
            Do Until candidate Is Nothing OrElse route IsNot Nothing
                If Equals(candidate.Value(index), sourceRow(m_EventRouteField)) Then route = candidate
                candidate = cursor.NextFeature
            Loop
            If route Is Nothing Then
                locError = "ROUTE NOT FOUND"
                Return DBNull.Value
            End If
            ' Only three location errors arise in this stub. A measure range that lies partly off
            ' the route is clipped and still gives NO ERROR, whereas ArcGIS reports partial
            ' matches with LOC_ERROR codes of their own.
            Dim fromM As Double = CDbl(sourceRow(m_FromField))
            Dim toM As Double = CDbl(sourceRow(m_ToField))
            Dim line As NetTopologySuite.Geometries.Geometry = ExtractByMeasure(NtsShape.Unwrap(route.Shape), Math.Min(fromM, toM), Math.Max(fromM, toM))
            If line Is Nothing Then
                locError = "ZERO LENGTH EXTENT"
                Return DBNull.Value
            End If
            Return NtsShape.Wrap(line)
        End Function

        ''' <summary>
        ''' The parts of the route between two measures, one line a part that has length there, or
        ''' Nothing when none has (both measures in a gap between parts, or off the route).
        ''' </summary>
        Friend Shared Function ExtractByMeasure(ByVal route As NetTopologySuite.Geometries.Geometry, ByVal low As Double, ByVal high As Double) As NetTopologySuite.Geometries.Geometry
            Dim pieces As New List(Of LineString)
            For part As Integer = 0 To route.NumGeometries - 1
                Dim sequence As CoordinateSequence = CType(route.GetGeometryN(part), LineString).CoordinateSequence
                Dim points As New List(Of Coordinate)
                For i As Integer = 0 To sequence.Count - 2
                    Dim m0 As Double = sequence.GetM(i)
                    Dim m1 As Double = sequence.GetM(i + 1)
                    If m0 = m1 Then Continue For
                    Dim enter As Double = Math.Max(low, Math.Min(m0, m1))
                    Dim leave As Double = Math.Min(high, Math.Max(m0, m1))
                    If leave <= enter Then Continue For
                    Dim ends As Double() = If(m0 < m1, {enter, leave}, {leave, enter})
                    For Each m As Double In ends
                        Dim t As Double = (m - m0) / (m1 - m0)
                        Dim c As New Coordinate(sequence.GetX(i) + t * (sequence.GetX(i + 1) - sequence.GetX(i)),
                                                sequence.GetY(i) + t * (sequence.GetY(i + 1) - sequence.GetY(i)))
                        If points.Count = 0 OrElse Not points(points.Count - 1).Equals2D(c) Then points.Add(c)
                    Next
                Next
                If points.Count >= 2 Then pieces.Add(route.Factory.CreateLineString(points.ToArray()))
            Next
            If pieces.Count = 0 Then Return Nothing
            If pieces.Count = 1 Then Return pieces(0)
            Return route.Factory.CreateMultiLineString(pieces.ToArray())
        End Function
    End Class

    Public Interface IGPUtilities3
        Function OpenFeatureClassFromString(ByVal path As String) As IFeatureClass
        Function OpenTableFromString(ByVal path As String) As ITable
    End Interface

    ''' <summary>Opens a tool's output: in_memory\NAME from memory, WORKSPACE\NAME from its workspace folder.</summary>
    Public Class GPUtilitiesClass
        Implements IGPUtilities3

        Friend Shared ReadOnly InMemory As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)

        Friend Shared Function InMemoryName(ByVal path As String) As String
            Return path.Replace("/", "\")
        End Function

        Friend Shared Function OpenTable(ByVal path As String) As Table
            Dim name As String = InMemoryName(path)
            If InMemory.ContainsKey(name) Then Return InMemory(name)
            Dim split As Integer = path.LastIndexOfAny({"\"c, "/"c})
            Return CType(Workspace.Open(path.Substring(0, split)).OpenTable(path.Substring(split + 1)), Table)
        End Function

        Public Function OpenFeatureClassFromString(ByVal path As String) As IFeatureClass Implements IGPUtilities3.OpenFeatureClassFromString
            Return OpenTable(path)
        End Function

        Public Function OpenTableFromString(ByVal path As String) As ITable Implements IGPUtilities3.OpenTableFromString
            Return OpenTable(path)
        End Function
    End Class

End Namespace
