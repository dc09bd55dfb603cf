' Stand-in for ArcObjects (ESRI.ArcGIS.Catalog): a layer file opened through GxLayer. The file is
' read from the folder named by the ARCMAP_LAYERS setting (the file name is the last segment of
' the path given); the path's own server is never contacted. Format: tab-separated text, the
' first line the field names, SHAPE as WKT; a column whose values are all numbers is a Double
' field, any other a String field.
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Catalog

    Public Interface IGxFile
        Property Path As String
    End Interface

    Public Interface IGxLayer
        ReadOnly Property Layer As ILayer
    End Interface

    Public Class GxLayer
        Implements IGxLayer, IGxFile

        Public Property Path As String Implements IGxFile.Path

        Public ReadOnly Property Layer As ILayer Implements IGxLayer.Layer
            Get
                Dim folder As String = Environment.GetEnvironmentVariable("ARCMAP_LAYERS")
                If String.IsNullOrEmpty(folder) Then Throw New InvalidOperationException("ARCMAP_LAYERS names no layer folder.")
                Dim fileName As String = Path.Split("\"c, "/"c).Last()
                Dim layerName As String = IO.Path.GetFileNameWithoutExtension(fileName)
                Dim data As DataTable = ReadLayerFile(IO.Path.Combine(folder, fileName), layerName)
                Return New FeatureLayer With {.Name = layerName, .FeatureClass = New Table(data, New Workspace(folder), Nothing)}
            End Get
        End Property

        Private Shared Function ReadLayerFile(ByVal file As String, ByVal name As String) As DataTable
            Dim lines As String() = IO.File.ReadAllLines(file).Where(Function(l) l.Length > 0).ToArray()
            Dim names As String() = lines(0).Split(ControlChars.Tab)
            Dim rows As String()() = lines.Skip(1).Select(Function(l) l.Split(ControlChars.Tab)).ToArray()
            Dim data As New DataTable(name)
            Dim oid As DataColumn = data.Columns.Add("OBJECTID", GetType(Integer))
            oid.AutoIncrement = True
            oid.AutoIncrementSeed = 1
            For i As Integer = 0 To names.Length - 1
                Dim column As Integer = i
                Dim type As System.Type = GetType(String)
                If names(i) = "SHAPE" Then
                    type = GetType(Object)
                ElseIf rows.All(Function(r) r(column) = "" OrElse Double.TryParse(r(column), NumberStyles.Float, CultureInfo.InvariantCulture, Nothing)) Then
                    type = GetType(Double)
                End If
                data.Columns.Add(names(i), type)
            Next
            Dim wkt As New NetTopologySuite.IO.WKTReader()
            For Each r As String() In rows
                Dim row As DataRow = data.NewRow()
                For i As Integer = 0 To names.Length - 1
                    Dim column As DataColumn = data.Columns(i + 1)
                    If column.DataType Is GetType(Object) Then
                        row(column) = NtsShape.Wrap(wkt.Read(r(i)))
                    ElseIf column.DataType Is GetType(Double) Then
                        row(column) = If(r(i) = "", CObj(DBNull.Value), Double.Parse(r(i), CultureInfo.InvariantCulture))
                    Else
                        row(column) = r(i)
                    End If
                Next
                data.Rows.Add(row)
            Next
            Return data
        End Function
    End Class

End Namespace
